' Stand-in for a BITS download job, its files and its error object. Resume transfers the files on a
' worker thread, each into a temporary file beside its local name; Complete moves them to their
' local names, and Cancel deletes them.

Imports System.IO
Imports System.Net
Imports System.Threading

Friend Enum BG_JOB_STATE
    BG_JOB_STATE_QUEUED
    BG_JOB_STATE_CONNECTING
    BG_JOB_STATE_TRANSFERRING
    BG_JOB_STATE_SUSPENDED
    BG_JOB_STATE_ERROR
    BG_JOB_STATE_TRANSIENT_ERROR
    BG_JOB_STATE_TRANSFERRED
    BG_JOB_STATE_ACKNOWLEDGED
    BG_JOB_STATE_CANCELLED
End Enum

Friend Enum BG_ERROR_CONTEXT
    BG_ERROR_CONTEXT_NONE
    BG_ERROR_CONTEXT_UNKNOWN
    BG_ERROR_CONTEXT_GENERAL_QUEUE_MANAGER
    BG_ERROR_CONTEXT_QUEUE_MANAGER_NOTIFICATION
    BG_ERROR_CONTEXT_LOCAL_FILE
    BG_ERROR_CONTEXT_REMOTE_FILE
    BG_ERROR_CONTEXT_GENERAL_TRANSPORT
End Enum

Friend Class BackgroundCopyJob
    Implements IBackgroundCopyJob

    Private Const UnknownSize As ULong = ULong.MaxValue

    Private mID As Guid = Guid.NewGuid()
    Private mDisplayName As String
    Private mDescription As String = ""
    Private mState As BG_JOB_STATE = BG_JOB_STATE.BG_JOB_STATE_SUSPENDED
    Private mPriority As Integer = 2
    ''' <summary>
    ''' Only stored and read back; this stub never retries a failed transfer on its own, whereas
    ''' BITS waits at least this delay before it retries after a transient error.
    ''' </summary>
    Private mMinimumRetryDelay As UInteger = 600
    Private mNoProgressTimeout As UInteger = 1209600
    Private mProxyUsage As BG_JOB_PROXY_USAGE = BG_JOB_PROXY_USAGE.BG_JOB_PROXY_USAGE_PRECONFIG
    Private mProxyList As String
    Private mProxyBypassList As String
    ''' <summary>
    ''' Holds the user name, where BITS reports a job's owner through GetOwner as the owner's SID
    ''' string.
    ''' </summary>
    Private mOwner As String = Environment.UserName
    Private mCreationTime As Date = Now
    Private mModificationTime As Date = mCreationTime
    Private mTransferCompletionTime As Date
    Private mFiles As New List(Of BackgroundCopyFile)
    Private mError As BackgroundCopyError
    ''' <summary>
    ''' Counts the transfers started; a worker whose number is no longer current stops.
    ''' </summary>
    Private mRun As Integer

    Public Sub New(ByVal DisplayName As String)
        mDisplayName = DisplayName
    End Sub

    Friend ReadOnly Property ID() As Guid
        Get
            Return mID
        End Get
    End Property

    Friend ReadOnly Property Owner() As String
        Get
            Return mOwner
        End Get
    End Property

    ''' <summary>
    ''' Fails with BG_E_INVALID_STATE once the job is acknowledged or cancelled.
    ''' </summary>
    Private Sub CheckOpen()
        If mState = BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED Or mState = BG_JOB_STATE.BG_JOB_STATE_CANCELLED Then
            Throw BackgroundCopyManager.Failure(BackgroundCopyManager.BG_E_INVALID_STATE)
        End If
    End Sub

    Private Sub SetState(ByVal State As BG_JOB_STATE)
        mState = State
        mModificationTime = Now
    End Sub

    ''' <summary>
    ''' Takes http, https and file URLs, and a local name whose folder exists.
    ''' </summary>
    Public Sub AddFile(ByVal RemoteUrl As String, ByVal LocalName As String) Implements IBackgroundCopyJob.AddFile
        Dim Url As Uri = Nothing
        If Not Uri.TryCreate(RemoteUrl, UriKind.Absolute, Url) Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.E_INVALIDARG)
        If Url.Scheme <> Uri.UriSchemeHttp And Url.Scheme <> Uri.UriSchemeHttps And Url.Scheme <> Uri.UriSchemeFile Then
            Throw BackgroundCopyManager.Failure(BackgroundCopyManager.BG_E_PROTOCOL_NOT_AVAILABLE)
        End If
        If LocalName = "" OrElse Not Path.IsPathRooted(LocalName) Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.E_INVALIDARG)
        If Not Directory.Exists(Path.GetDirectoryName(LocalName)) Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.E_PATH_NOT_FOUND)
        SyncLock Me
            CheckOpen()
            If mState = BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.BG_E_INVALID_STATE)
            mFiles.Add(New BackgroundCopyFile(RemoteUrl, LocalName))
            mModificationTime = Now
        End SyncLock
    End Sub

    Public Sub EnumFiles(ByRef pEnum As IEnumBackgroundCopyFiles) Implements IBackgroundCopyJob.EnumFiles
        SyncLock Me
            pEnum = New ItemEnumerator(New List(Of BackgroundCopyFile)(mFiles))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts or goes on with the transfer, also after an error. Files already transferred are
    ''' kept; the others start again.
    ''' </summary>
    Public Sub [Resume]() Implements IBackgroundCopyJob.Resume
        SyncLock Me
            CheckOpen()
            If mFiles.Count = 0 Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.BG_E_EMPTY)
            If mState = BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.BG_E_INVALID_STATE)
            If mState <> BG_JOB_STATE.BG_JOB_STATE_SUSPENDED And mState <> BG_JOB_STATE.BG_JOB_STATE_ERROR Then Exit Sub
            mError = Nothing
            mRun += 1
            SetState(BG_JOB_STATE.BG_JOB_STATE_QUEUED)
            Dim Run As Integer = mRun
            Dim Worker As New Thread(Sub() Transfer(Run))
            ' A background thread ends with the process, so the transfer stops when the program
            ' exits, unlike BITS, whose service goes on transferring the job after its program has
            ' closed.
            Worker.IsBackground = True
            Worker.Start()
        End SyncLock
    End Sub

    Public Sub Suspend() Implements IBackgroundCopyJob.Suspend
        SyncLock Me
            CheckOpen()
            If mState = BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.BG_E_INVALID_STATE)
            mRun += 1
            SetState(BG_JOB_STATE.BG_JOB_STATE_SUSPENDED)
        End SyncLock
    End Sub

    Public Sub Cancel() Implements IBackgroundCopyJob.Cancel
        SyncLock Me
            CheckOpen()
            mRun += 1
            For Each F As BackgroundCopyFile In mFiles
                F.DeleteTemporary()
            Next
            SetState(BG_JOB_STATE.BG_JOB_STATE_CANCELLED)
        End SyncLock
        BackgroundCopyManager.Forget(Me)
    End Sub

    ''' <summary>
    ''' Moves the transferred files to their local names, drops the unfinished ones and
    ''' acknowledges the job.
    ''' </summary>
    Public Sub Complete() Implements IBackgroundCopyJob.Complete
        SyncLock Me
            CheckOpen()
            mRun += 1
            For Each F As BackgroundCopyFile In mFiles
                If F.Completed Then
                    If File.Exists(F.LocalName) Then File.Delete(F.LocalName)
                    File.Move(F.TemporaryName, F.LocalName)
                Else
                    F.DeleteTemporary()
                End If
            Next
            SetState(BG_JOB_STATE.BG_JOB_STATE_ACKNOWLEDGED)
        End SyncLock
        BackgroundCopyManager.Forget(Me)
    End Sub

    Public Sub GetId(ByRef pVal As Guid) Implements IBackgroundCopyJob.GetId
        pVal = mID
    End Sub

    Public Sub GetProgress(ByRef pVal As _BG_JOB_PROGRESS) Implements IBackgroundCopyJob.GetProgress
        pVal = New _BG_JOB_PROGRESS
        SyncLock Me
            For Each F As BackgroundCopyFile In mFiles
                pVal.FilesTotal += 1UI
                If F.Completed Then pVal.FilesTransferred += 1UI
                pVal.BytesTransferred += F.BytesTransferred
                If F.BytesTotal = UnknownSize Or pVal.BytesTotal = UnknownSize Then
                    pVal.BytesTotal = UnknownSize
                Else
                    pVal.BytesTotal += F.BytesTotal
                End If
            Next
        End SyncLock
    End Sub

    Public Sub GetTimes(ByRef pVal As _BG_JOB_TIMES) Implements IBackgroundCopyJob.GetTimes
        pVal.CreationTime = ToFileTime(mCreationTime)
        pVal.ModificationTime = ToFileTime(mModificationTime)
        pVal.TransferCompletionTime = ToFileTime(mTransferCompletionTime)
    End Sub

    ''' <summary>
    ''' A time not reached yet is a zero FILETIME.
    ''' </summary>
    Private Shared Function ToFileTime(ByVal Value As Date) As _FILETIME
        Dim Ticks As Long = 0
        If Value <> Date.MinValue Then Ticks = Value.ToFileTime()
        ToFileTime.dwLowDateTime = CUInt(Ticks And &HFFFFFFFFL)
        ToFileTime.dwHighDateTime = CUInt(Ticks >> 32)
    End Function

    Public Sub GetState(ByRef pVal As Integer) Implements IBackgroundCopyJob.GetState
        pVal = mState
    End Sub

    ''' <summary>
    ''' Nothing while the job has no error.
    ''' </summary>
    Public Sub GetError(ByRef ppError As IBackgroundCopyError) Implements IBackgroundCopyJob.GetError
        ppError = mError
    End Sub

    Public Sub GetOwner(ByRef pVal As String) Implements IBackgroundCopyJob.GetOwner
        pVal = mOwner
    End Sub

    Public Sub TakeOwnership() Implements IBackgroundCopyJob.TakeOwnership
        mOwner = Environment.UserName
        mModificationTime = Now
    End Sub

    Public Sub SetDisplayName(ByVal Val As String) Implements IBackgroundCopyJob.SetDisplayName
        mDisplayName = Val
        mModificationTime = Now
    End Sub

    Public Sub GetDisplayName(ByRef pVal As String) Implements IBackgroundCopyJob.GetDisplayName
        pVal = mDisplayName
    End Sub

    Public Sub SetDescription(ByVal Val As String) Implements IBackgroundCopyJob.SetDescription
        mDescription = Val
        mModificationTime = Now
    End Sub

    Public Sub GetDescription(ByRef pVal As String) Implements IBackgroundCopyJob.GetDescription
        pVal = mDescription
    End Sub

    Public Sub SetPriority(ByVal Val As Integer) Implements IBackgroundCopyJob.SetPriority
        If Val < 0 Or Val > 3 Then Throw BackgroundCopyManager.Failure(BackgroundCopyManager.E_INVALIDARG)
        ' The priority is kept but never orders or throttles transfers here, while BITS schedules
        ' its jobs by it.
        mPriority = Val
        mModificationTime = Now
    End Sub

    Public Sub GetPriority(ByRef pVal As Integer) Implements IBackgroundCopyJob.GetPriority
        pVal = mPriority
    End Sub

    Public Sub SetMinimumRetryDelay(ByVal Seconds As UInteger) Implements IBackgroundCopyJob.SetMinimumRetryDelay
        ' Stored as given, with no lower bound; BITS raises a delay under 60 seconds to 60.
        mMinimumRetryDelay = Seconds
    End Sub

    Public Sub GetMinimumRetryDelay(ByRef Seconds As UInteger) Implements IBackgroundCopyJob.GetMinimumRetryDelay
        Seconds = mMinimumRetryDelay
    End Sub

    Public Sub SetNoProgressTimeout(ByVal Seconds As UInteger) Implements IBackgroundCopyJob.SetNoProgressTimeout
        ' Stored only; no timeout ever moves this stub's job to the Error state, unlike BITS.
        mNoProgressTimeout = Seconds
    End Sub

    Public Sub GetNoProgressTimeout(ByRef Seconds As UInteger) Implements IBackgroundCopyJob.GetNoProgressTimeout
        Seconds = mNoProgressTimeout
    End Sub

    ''' <summary>
    ''' Nothing is checked here, whereas BITS fails with E_INVALIDARG when proxy lists come with the
    ''' preconfigured or no-proxy usage, or when an override has no proxy list.
    ''' </summary>
    Public Sub SetProxySettings(ByVal ProxyUsage As BG_JOB_PROXY_USAGE, ByVal ProxyList As String, ByVal ProxyBypassList As String) Implements IBackgroundCopyJob.SetProxySettings
        mProxyUsage = ProxyUsage
        mProxyList = ProxyList
        mProxyBypassList = ProxyBypassList
    End Sub

    Public Sub GetProxySettings(ByRef pProxyUsage As BG_JOB_PROXY_USAGE, ByRef pProxyList As String, ByRef pProxyBypassList As String) Implements IBackgroundCopyJob.GetProxySettings
        pProxyUsage = mProxyUsage
        pProxyList = mProxyList
        pProxyBypassList = mProxyBypassList
    End Sub

    Private Function IsCurrent(ByVal Run As Integer) As Boolean
        Return Run = mRun
    End Function

    ''' <summary>
    ''' The worker of one Resume: Connecting, Transferring, then Transferred, or Error at the first
    ''' failure. It stops as soon as Suspend, Cancel or Complete makes its run stale.
    ''' </summary>
    Private Sub Transfer(ByVal Run As Integer)
        Dim Buffer(65535) As Byte
        Dim Files As List(Of BackgroundCopyFile)
        SyncLock Me
            Files = New List(Of BackgroundCopyFile)(mFiles)
        End SyncLock
        For Each F As BackgroundCopyFile In Files
            If F.Completed Then Continue For
            SyncLock Me
                If Not IsCurrent(Run) Then Exit Sub
                SetState(BG_JOB_STATE.BG_JOB_STATE_CONNECTING)
            End SyncLock
            Try
                Dim Request As WebRequest = WebRequest.Create(F.RemoteName)
                If mProxyUsage = BG_JOB_PROXY_USAGE.BG_JOB_PROXY_USAGE_NO_PROXY Then
                    Request.Proxy = Nothing
                ElseIf mProxyUsage = BG_JOB_PROXY_USAGE.BG_JOB_PROXY_USAGE_OVERRIDE Then
                    Request.Proxy = New WebProxy(mProxyList, True, If(mProxyBypassList, "").Split(" "c, ";"c))
                End If
                Using Response As WebResponse = Request.GetResponse(), Input As Stream = Response.GetResponseStream()
                    Dim Output As FileStream
                    SyncLock Me
                        If Not IsCurrent(Run) Then Exit Sub
                        F.BytesTotal = If(Response.ContentLength >= 0, CULng(Response.ContentLength), UnknownSize)
                        F.BytesTransferred = 0
                        ' FileMode.Create starts the temporary file over, so a resumed file is
                        ' fetched again from its first byte, whereas BITS carries on from the
                        ' bytes it already has when the server allows ranges.
                        Output = New FileStream(F.TemporaryName, FileMode.Create)
                        SetState(BG_JOB_STATE.BG_JOB_STATE_TRANSFERRING)
                    End SyncLock
                    Using Output
                        Dim Count As Integer = Input.Read(Buffer, 0, Buffer.Length)
                        While Count > 0
                            Output.Write(Buffer, 0, Count)
                            SyncLock Me
                                If Not IsCurrent(Run) Then Exit Sub
                                F.BytesTransferred += CULng(Count)
                            End SyncLock
                            Count = Input.Read(Buffer, 0, Buffer.Length)
                        End While
                    End Using
                End Using
                SyncLock Me
                    If Not IsCurrent(Run) Then Exit Sub
                    F.BytesTotal = F.BytesTransferred
                    F.Completed = True
                End SyncLock
            Catch Ex As Exception When TypeOf Ex Is WebException Or TypeOf Ex Is IOException Or TypeOf Ex Is UnauthorizedAccessException
                SyncLock Me
                    If Not IsCurrent(Run) Then Exit Sub
                    mError = BackgroundCopyError.FromException(Ex, F)
                    ' Every failure goes straight to the Error state; this stub never uses the
                    ' transient error state, in which BITS retries by itself until the no-progress
                    ' timeout passes.
                    SetState(BG_JOB_STATE.BG_JOB_STATE_ERROR)
                End SyncLock
                Exit Sub
            End Try
        Next
        SyncLock Me
            If Not IsCurrent(Run) Then Exit Sub
            SetState(BG_JOB_STATE.BG_JOB_STATE_TRANSFERRED)
            mTransferCompletionTime = mModificationTime
        End SyncLock
    End Sub

End Class

Friend Class BackgroundCopyFile
    Implements IBackgroundCopyFile

    Friend ReadOnly RemoteName As String
    Friend ReadOnly LocalName As String
    ''' <summary>
    ''' Where the transfer writes, in the local name's folder.
    ''' </summary>
    Friend ReadOnly TemporaryName As String
    Friend BytesTotal As ULong = ULong.MaxValue
    Friend BytesTransferred As ULong
    Friend Completed As Boolean

    Public Sub New(ByVal RemoteName As String, ByVal LocalName As String)
        Me.RemoteName = RemoteName
        Me.LocalName = LocalName
        TemporaryName = Path.Combine(Path.GetDirectoryName(LocalName), "BIT" & Guid.NewGuid().ToString("N").Substring(0, 4).ToUpper() & ".tmp")
    End Sub

    Friend Sub DeleteTemporary()
        If File.Exists(TemporaryName) Then File.Delete(TemporaryName)
    End Sub

    Public Sub GetRemoteName(ByRef pVal As String) Implements IBackgroundCopyFile.GetRemoteName
        pVal = RemoteName
    End Sub

    Public Sub GetLocalName(ByRef pVal As String) Implements IBackgroundCopyFile.GetLocalName
        pVal = LocalName
    End Sub

    Public Sub GetProgress(ByRef pVal As _BG_FILE_PROGRESS) Implements IBackgroundCopyFile.GetProgress
        pVal.BytesTotal = BytesTotal
        pVal.BytesTransferred = BytesTransferred
        pVal.Completed = If(Completed, 1, 0)
    End Sub
End Class

Friend Class BackgroundCopyError
    Implements IBackgroundCopyError

    Private mContext As BG_ERROR_CONTEXT
    Private mCode As Integer
    Private mFile As BackgroundCopyFile

    Private Sub New(ByVal Context As BG_ERROR_CONTEXT, ByVal Code As Integer, ByVal File As BackgroundCopyFile)
        mContext = Context
        mCode = Code
        mFile = File
    End Sub

    ''' <summary>
    ''' An HTTP status, a server that can't be reached or a missing remote file is the remote
    ''' side's; a folder that can't be written is the local file's.
    ''' </summary>
    Friend Shared Function FromException(ByVal Ex As Exception, ByVal File As BackgroundCopyFile) As BackgroundCopyError
        Dim WebEx As WebException = TryCast(Ex, WebException)
        If WebEx Is Nothing Then
            If TypeOf Ex Is UnauthorizedAccessException Then Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_LOCAL_FILE, BackgroundCopyManager.E_ACCESS_DENIED, File)
            If TypeOf Ex Is DirectoryNotFoundException Then Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_LOCAL_FILE, BackgroundCopyManager.E_PATH_NOT_FOUND, File)
            Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_LOCAL_FILE, BackgroundCopyManager.E_FAIL, File)
        End If
        If TypeOf WebEx.Response Is HttpWebResponse Then
            Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_REMOTE_FILE, BackgroundCopyManager.BG_E_HTTP_ERROR_BASE + CInt(DirectCast(WebEx.Response, HttpWebResponse).StatusCode), File)
        End If
        Select Case WebEx.Status
            Case WebExceptionStatus.NameResolutionFailure
                Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_GENERAL_TRANSPORT, BackgroundCopyManager.E_NAME_NOT_RESOLVED, File)
            Case WebExceptionStatus.ConnectFailure
                Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_GENERAL_TRANSPORT, BackgroundCopyManager.E_CANNOT_CONNECT, File)
        End Select
        If TypeOf WebEx.InnerException Is FileNotFoundException Or TypeOf WebEx.InnerException Is DirectoryNotFoundException Then
            Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_REMOTE_FILE, BackgroundCopyManager.E_FILE_NOT_FOUND, File)
        End If
        Return New BackgroundCopyError(BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_GENERAL_TRANSPORT, BackgroundCopyManager.E_FAIL, File)
    End Function

    Public Sub GetError(ByRef pContext As Integer, ByRef pCode As Integer) Implements IBackgroundCopyError.GetError
        pContext = mContext
        pCode = mCode
    End Sub

    Public Sub GetFile(ByRef pVal As IBackgroundCopyFile) Implements IBackgroundCopyError.GetFile
        pVal = mFile
    End Sub

    ''' <summary>
    ''' LanguageId is ignored and the text comes from Describe in a single language, whereas BITS
    ''' uses it to choose the language of the description.
    ''' </summary>
    Public Sub GetErrorDescription(ByVal LanguageId As UInteger, ByRef pErrorDescription As String) Implements IBackgroundCopyError.GetErrorDescription
        pErrorDescription = BackgroundCopyManager.Describe(mCode)
    End Sub

    ''' <summary>
    ''' LanguageId is ignored here as well; the context texts are fixed strings.
    ''' </summary>
    Public Sub GetErrorContextDescription(ByVal LanguageId As UInteger, ByRef pContextDescription As String) Implements IBackgroundCopyError.GetErrorContextDescription
        Select Case mContext
            Case BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_LOCAL_FILE : pContextDescription = "The error occurred while processing the local file."
            Case BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_REMOTE_FILE : pContextDescription = "The error occurred while processing the remote file."
            Case BG_ERROR_CONTEXT.BG_ERROR_CONTEXT_GENERAL_TRANSPORT : pContextDescription = "The error occurred in the transport layer."
            Case Else : pContextDescription = "The error context is unknown."
        End Select
    End Sub

    Public Sub GetProtocol(ByRef pProtocol As String) Implements IBackgroundCopyError.GetProtocol
        pProtocol = New Uri(mFile.RemoteName).Scheme
    End Sub
End Class
