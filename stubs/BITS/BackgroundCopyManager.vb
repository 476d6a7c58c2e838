' Stand-in for BITS' BackgroundCopyManager class. Jobs live in this process, in one list that every
' manager object shares, and last as long as the process. Failures are COMExceptions that carry
' BITS' HRESULTs, and GetErrorDescription gives their text.

Imports System.Runtime.InteropServices

Public Class BackgroundCopyManager
    Implements IBackgroundCopyManager

    Friend Const BG_E_NOT_FOUND As Integer = &H80200001
    Friend Const BG_E_INVALID_STATE As Integer = &H80200002
    Friend Const BG_E_EMPTY As Integer = &H80200003
    Friend Const BG_E_PROTOCOL_NOT_AVAILABLE As Integer = &H80200005
    Friend Const BG_E_HTTP_ERROR_BASE As Integer = &H80190000
    Friend Const E_FAIL As Integer = &H80004005
    Friend Const E_INVALIDARG As Integer = &H80070057
    Friend Const E_FILE_NOT_FOUND As Integer = &H80070002
    Friend Const E_PATH_NOT_FOUND As Integer = &H80070003
    Friend Const E_ACCESS_DENIED As Integer = &H80070005
    Friend Const E_NAME_NOT_RESOLVED As Integer = &H80072EE7
    Friend Const E_CANNOT_CONNECT As Integer = &H80072EFD

    ''' <summary>
    ''' The jobs of this process, shared by all managers; acknowledged and cancelled jobs leave it.
    ''' </summary>
    Private Shared ReadOnly mJobs As New List(Of BackgroundCopyJob)

    Public Sub CreateJob(ByVal DisplayName As String, ByVal Type As BG_JOB_TYPE, ByRef pJobId As Guid, ByRef ppJob As IBackgroundCopyJob) Implements IBackgroundCopyManager.CreateJob
        ' Type is ignored here, so every job is made alike, where BITS makes an upload or
        ' upload-reply job when one is asked for.
        If DisplayName Is Nothing OrElse DisplayName.Length > 256 Then Throw Failure(E_INVALIDARG)
        Dim NewJob As New BackgroundCopyJob(DisplayName)
        SyncLock mJobs
            mJobs.Add(NewJob)
        End SyncLock
        NewJob.GetId(pJobId)
        ppJob = NewJob
    End Sub

    Public Sub GetJob(ByRef jobID As Guid, ByRef ppJob As IBackgroundCopyJob) Implements IBackgroundCopyManager.GetJob
        Dim ID As Guid = jobID
        SyncLock mJobs
            ppJob = mJobs.Find(Function(J) J.ID = ID)
        End SyncLock
        If ppJob Is Nothing Then Throw Failure(BG_E_NOT_FOUND)
    End Sub

    ''' <summary>
    ''' Without BG_JOB_ENUM_ALLUSERS only the current user's jobs are listed.
    ''' </summary>
    Public Sub EnumJobs(ByVal dwFlags As BG_JOB_ENUM, ByRef ppenum As IEnumBackgroundCopyJobs) Implements IBackgroundCopyManager.EnumJobs
        ' No privilege check is made here: BITS refuses the all-users flag to callers who are not
        ' administrators, while this stub lists everyone's jobs for any caller.
        Dim AllUsers As Boolean = (dwFlags And BG_JOB_ENUM.BG_JOB_ENUM_ALLUSERS) <> 0
        SyncLock mJobs
            ppenum = New ItemEnumerator(mJobs.FindAll(Function(J) AllUsers OrElse J.Owner = Environment.UserName))
        End SyncLock
    End Sub

    ''' <summary>
    ''' LanguageId is ignored and the text is always English, where BITS describes the error in the
    ''' requested language.
    ''' </summary>
    Public Sub GetErrorDescription(ByVal hResult As Integer, ByVal LanguageId As UInteger, ByRef pErrorDescription As String) Implements IBackgroundCopyManager.GetErrorDescription
        pErrorDescription = Describe(hResult)
    End Sub

    Friend Shared Sub Forget(ByVal Job As BackgroundCopyJob)
        SyncLock mJobs
            mJobs.Remove(Job)
        End SyncLock
    End Sub

    Friend Shared Function Failure(ByVal hResult As Integer) As COMException
        Return New COMException(Describe(hResult), hResult)
    End Function

    Friend Shared Function Describe(ByVal hResult As Integer) As String
        Select Case hResult
            Case BG_E_NOT_FOUND : Return "The requested job was not found."
            Case BG_E_INVALID_STATE : Return "The requested action is not allowed in the current job state."
            Case BG_E_EMPTY : Return "There are no files attached to this job."
            Case BG_E_PROTOCOL_NOT_AVAILABLE : Return "No protocol handler is available for the remote file name."
            Case E_FAIL : Return "Unspecified error."
            Case E_INVALIDARG : Return "The parameter is incorrect."
            Case E_FILE_NOT_FOUND : Return "The system cannot find the file specified."
            Case E_PATH_NOT_FOUND : Return "The system cannot find the path specified."
            Case E_ACCESS_DENIED : Return "Access is denied."
            Case E_NAME_NOT_RESOLVED : Return "The server name or address could not be resolved."
            Case E_CANNOT_CONNECT : Return "A connection with the server could not be established."
        End Select
        Dim HttpStatus As Integer = hResult - BG_E_HTTP_ERROR_BASE
        If HttpStatus >= 100 And HttpStatus <= 599 Then
            Return "The server returned HTTP status " & HttpStatus & " (" & CType(HttpStatus, Net.HttpStatusCode).ToString() & ")."
        End If
        Return "Unknown error 0x" & Hex(hResult) & "."
    End Function

End Class

''' <summary>
''' Hands out the jobs or files of a list one at a time; pceltFetched is 0 past the end.
''' </summary>
Friend Class ItemEnumerator
    Implements IEnumBackgroundCopyJobs, IEnumBackgroundCopyFiles

    Private mItems As System.Collections.IList
    Private mIndex As Integer

    Public Sub New(ByVal Items As System.Collections.IList)
        mItems = Items
    End Sub

    Private Function Fetch(ByVal celt As UInteger, ByRef pceltFetched As UInteger) As Object
        pceltFetched = 0
        ' At most one item is handed out per call whatever celt asks for, where the Next of BITS
        ' fills up to celt items.
        If celt = 0 Or mIndex >= mItems.Count Then Return Nothing
        mIndex += 1
        pceltFetched = 1
        Return mItems(mIndex - 1)
    End Function

    Public Sub NextJob(ByVal celt As UInteger, ByRef rgelt As IBackgroundCopyJob, ByRef pceltFetched As UInteger) Implements IEnumBackgroundCopyJobs.Next
        Dim Item As Object = Fetch(celt, pceltFetched)
        If Item IsNot Nothing Then rgelt = DirectCast(Item, IBackgroundCopyJob)
    End Sub

    Public Sub NextFile(ByVal celt As UInteger, ByRef rgelt As IBackgroundCopyFile, ByRef pceltFetched As UInteger) Implements IEnumBackgroundCopyFiles.Next
        Dim Item As Object = Fetch(celt, pceltFetched)
        If Item IsNot Nothing Then rgelt = DirectCast(Item, IBackgroundCopyFile)
    End Sub
End Class
