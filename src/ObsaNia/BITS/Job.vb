' Wraps one BITS job object held in mBCJ and turns its COM calls into .NET properties and methods.
' Every member queries the service again, so nothing is cached except the job ID, which is read
' once in the constructor. COMExceptions are handed to Manager.RaiseBitsException.
' OverflowException from integer conversions reaches the caller, except for BytesTotal in
' GetProgress. Error details, progress and the job's files come back as JobErrorInfo,
' JobProgressInfo and File wrappers built from further COM objects. The error object and the file
' enumerator are released once they have been read.
Imports ObsaNia.Support.BITS

Namespace BITS

    Public Class Job
        Private mBCJ As IBackgroundCopyJob
        Private mID As Guid
        Friend Sub New(ByVal JobObj As IBackgroundCopyJob)
            mBCJ = JobObj
            ' The ID is fetched once here, since the ID property only returns mID.
            mBCJ.GetId(mID)
        End Sub

        Public ReadOnly Property ID() As Guid
            Get
                Return mID
            End Get
        End Property

        Public Sub AddFile(ByVal RemoteURL As String, ByVal LocalName As String)
            Try
                ' The URL and local path go to the service unchecked, and any rejection arrives as
                ' a COMException.
                mBCJ.AddFile(RemoteURL, LocalName)
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
        End Sub

        Public Property DisplayName() As String
            Get
                Try
                    mBCJ.GetDisplayName(DisplayName)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    mBCJ.SetDisplayName(Value)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        Public Property Description() As String
            Get
                Try
                    mBCJ.GetDescription(Description)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    mBCJ.SetDescription(Value)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The service works in unsigned seconds, converted here to and from Integer.
        ''' </summary>
        Public Property MinimumRetryDelay() As Integer
            Get
                Try
                    Dim tmp As UInt32
                    mBCJ.GetMinimumRetryDelay(tmp)
                    ' CInt throws OverflowException for delays above 2147483647 seconds. This
                    ' Catch does not handle it, so the caller receives it.
                    MinimumRetryDelay = CInt(tmp)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    ' A negative Value makes CUInt throw OverflowException, not COMException, so
                    ' the caller receives it directly.
                    Dim tmp As UInt32 = CUInt(Value)
                    mBCJ.SetMinimumRetryDelay(tmp)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        Public Property NoProgressTimeout() As Integer
            Get
                Try
                    Dim tmp As UInt32
                    mBCJ.GetNoProgressTimeout(tmp)
                    ' As with MinimumRetryDelay, a timeout above 2147483647 makes CInt throw
                    ' OverflowException, which this handler does not catch.
                    NoProgressTimeout = CInt(tmp)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    ' A negative Value fails in CUInt with OverflowException, which this Catch
                    ' does not handle.
                    Dim tmp As UInt32 = CUInt(Value)
                    mBCJ.SetNoProgressTimeout(tmp)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        Public Property Priority() As JobPriorities
            Get
                Try
                    ' No mapping is done: the number the service writes lands directly in the
                    ' JobPriorities result.
                    mBCJ.GetPriority(Priority)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As JobPriorities)
                Try
                    mBCJ.SetPriority(Value)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        Public ReadOnly Property State() As JobStates
            Get
                Try
                    ' Each read is a new COM call, and the service's number becomes the JobStates
                    ' value without mapping.
                    mBCJ.GetState(State)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
        End Property

        Public ReadOnly Property FinalState() As Boolean
            Get
                ' State is queried once per call. Only Acknowledged and Cancelled count as final;
                ' Transferred, for example, returns False.
                Select Case State
                    Case JobStates.Acknowledged, JobStates.Cancelled : Return True
                    Case Else : Return False
                End Select
            End Get
        End Property

        Public Property ProxyUsage() As ProxyUsages
            Get
                Dim List, ByPassList As String
                Try
                    ' Only the usage value is returned. The two string outputs are filled because
                    ' GetProxySettings returns all three values at once, and they are then
                    ' discarded.
                    mBCJ.GetProxySettings(ProxyUsage, ByPassList, List)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As ProxyUsages)
                Try
                    ' SetProxySettings takes the usage and both strings together. The current
                    ' settings are therefore read first and written back with only the usage
                    ' replaced.
                    Dim List, ByPassList As String, CurValue As BG_JOB_PROXY_USAGE
                    mBCJ.GetProxySettings(CurValue, ByPassList, List)
                    mBCJ.SetProxySettings(Value, ByPassList, List)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        Public Property ProxyList() As String
            Get
                Try
                    Dim List, ByPassList As String, CurValue As BG_JOB_PROXY_USAGE
                    ' Of the three values GetProxySettings fills, only List is returned.
                    mBCJ.GetProxySettings(CurValue, List, ByPassList)
                    ProxyList = List
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    Dim List, ByPassList As String, CurValue As BG_JOB_PROXY_USAGE
                    ' The current settings are read first so that the usage and the untouched
                    ' string are written back unchanged alongside Value.
                    mBCJ.GetProxySettings(CurValue, ByPassList, List)
                    mBCJ.SetProxySettings(CurValue, Value, List)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        Public Property ProxyBypassList() As String
            Get
                Try
                    Dim List, ByPassList As String, CurValue As BG_JOB_PROXY_USAGE
                    ' Of the three values read, only ByPassList is returned.
                    mBCJ.GetProxySettings(CurValue, List, ByPassList)
                    ProxyBypassList = ByPassList
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    Dim List, ByPassList As String, CurValue As BG_JOB_PROXY_USAGE
                    ' As in the ProxyList setter, the current settings are read first so that
                    ' everything except Value is written back as it was.
                    mBCJ.GetProxySettings(CurValue, ByPassList, List)
                    mBCJ.SetProxySettings(CurValue, ByPassList, Value)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Set
        End Property

        Public ReadOnly Property OwnerSID() As String
            Get
                Try
                    mBCJ.GetOwner(OwnerSID)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Joins the two unsigned 32-bit halves into 100-nanosecond ticks. For example, high 1 and
        ''' low 5 give 4294967301. Both halves widen to Long, so their sign is never misread.
        ''' </summary>
        Private Function FileTimeToDate(ByVal FT As _FILETIME) As Date
            Dim lTmpHI As Long = CLng(FT.dwHighDateTime)
            Dim lTmpLO As Long = CLng(FT.dwLowDateTime)
            ' Date.FromFileTime gives local time, so the result depends on the machine's time
            ' zone. A tick count outside its range throws ArgumentOutOfRangeException, which
            ' callers do not catch because they handle only COMException.
            Return Date.FromFileTime(lTmpHI * 4294967296L + lTmpLO)
        End Function

        Public ReadOnly Property CreationTime() As Date
            Get
                Try
                    Dim JT As _BG_JOB_TIMES
                    ' Each of the three time properties calls GetTimes on its own. Reading all
                    ' three makes three separate service calls, taken at different moments.
                    mBCJ.GetTimes(JT)
                    CreationTime = FileTimeToDate(JT.CreationTime)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
        End Property

        Public ReadOnly Property ModificationTime() As Date
            Get
                Try
                    Dim JT As _BG_JOB_TIMES
                    mBCJ.GetTimes(JT)
                    ModificationTime = FileTimeToDate(JT.ModificationTime)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
        End Property

        Public ReadOnly Property TransferCompletionTime() As Date
            Get
                Try
                    Dim JT As _BG_JOB_TIMES
                    mBCJ.GetTimes(JT)
                    TransferCompletionTime = FileTimeToDate(JT.TransferCompletionTime)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
        End Property

        Public Sub TakeOwnership()
            Try
                mBCJ.TakeOwnership()
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
        End Sub

        Public Sub [Resume]()
            Try
                ' Resume, Suspend, Cancel and Complete only forward the call to the service. No
                ' state check is made here, and any refusal from the service arrives as a
                ' COMException.
                mBCJ.[Resume]()
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
        End Sub

        Public Sub Suspend()
            Try
                mBCJ.Suspend()
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
        End Sub

        Public Sub Cancel()
            Try
                mBCJ.Cancel()
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
        End Sub
        Public Sub Complete()
            Try
                mBCJ.Complete()
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
        End Sub
        Public Function GetErrorInformation() As JobErrorInfo
            Dim BCE As IBackgroundCopyError
            Try
                ' If BCE is still Nothing after GetError, the function returns at once.
                mBCJ.GetError(BCE)
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
            If BCE Is Nothing Then
                ' JobErrorInfo is a Structure, so Nothing here gives its default value, not a
                ' null. Context is None, Code is 0, and every string and File field is Nothing.
                Return Nothing
            Else
                ' The current UI culture's LCID picks the language of the two descriptions. For
                ' example, a culture with LCID 1033 passes 1033UI.
                Dim lCurCtx As UInt32 = CUInt(System.Threading.Thread.CurrentThread.CurrentUICulture.LCID)
                Dim BCF As IBackgroundCopyFile
                Try
                    ' Context and Code are written straight into the result fields, and each of
                    ' the following calls fills one more field.
                    BCE.GetError(GetErrorInformation.Context, GetErrorInformation.Code)
                    BCE.GetErrorDescription(lCurCtx, GetErrorInformation.Description)
                    BCE.GetErrorContextDescription(lCurCtx, GetErrorInformation.ContextDescription)
                    BCE.GetProtocol(GetErrorInformation.Protocol)
                    ' A COMException from GetFile is swallowed, which leaves BCF as Nothing and
                    ' File unset. Failures in the four calls above still go to RaiseBitsException.
                    Try
                        BCE.GetFile(BCF)
                    Catch Ex As Runtime.InteropServices.COMException
                    End Try
                    ' File is typed Object in JobErrorInfo and receives a BITS.File wrapper that
                    ' keeps BCF, so BCF is not released here.
                    If Not BCF Is Nothing Then GetErrorInformation.File = New File(BCF)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
                ' Only BCE is released, and only when it is a COM object. By this point the error
                ' details have already been copied into the result.
                If System.Runtime.InteropServices.Marshal.IsComObject(BCE) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(BCE)
                Return GetErrorInformation
            End If
        End Function
        Public Function GetProgress() As JobProgressInfo
            Dim JP As _BG_JOB_PROGRESS
            Try
                mBCJ.GetProgress(JP)
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
            Try
                ' Same rule as File.GetProgress: a total beyond the range of Long is reported as
                ' -1.
                GetProgress.BytesTotal = CLng(JP.BytesTotal)
            Catch Ex As OverflowException
                GetProgress.BytesTotal = -1
            End Try
            GetProgress.BytesTransferred = CLng(JP.BytesTransferred)
            ' The file counts are converted with CInt and have no OverflowException guard like
            ' BytesTotal.
            GetProgress.FilesTotal = CInt(JP.FilesTotal)
            GetProgress.FilesTransferred = CInt(JP.FilesTransferred)
        End Function

        Public ReadOnly Property Files() As File()
            Get
                Dim BCFiles As IEnumBackgroundCopyFiles
                Try
                    mBCJ.EnumFiles(BCFiles)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try

                Dim BCF As IBackgroundCopyFile
                Dim NF As System.UInt32
                Dim One As System.UInt32 = 1UI
                ' tmpFiles(-1) creates an empty array, so a job without files returns a
                ' zero-length array rather than Nothing.
                Dim tmpFiles(-1) As File
                While True
                    Try
                        ' Files are fetched one at a time. NF receives how many came back, and the
                        ' loop ends when it is not 1. For a job with two files, Next yields 1, 1,
                        ' then 0, leaving two elements.
                        BCFiles.Next(One, BCF, NF)
                        If NF.Equals(One) Then
                            ' The array grows by one slot per file with ReDim Preserve, copying
                            ' the existing elements each time.
                            ReDim Preserve tmpFiles(UBound(tmpFiles) + 1)
                            tmpFiles(UBound(tmpFiles)) = New File(BCF)
                        Else
                            Exit While
                        End If
                    Catch Ex As Runtime.InteropServices.COMException
                        Manager.RaiseBitsException(Ex)
                    End Try
                End While
                ' The enumerator is released once the loop ends, while the File wrappers keep
                ' their own references to each BCF.
                If System.Runtime.InteropServices.Marshal.IsComObject(BCFiles) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(BCFiles)
                Return tmpFiles
            End Get
        End Property
    End Class

End Namespace
