' Stand-in for the COM interfaces and types of Windows' Background Intelligent Transfer Service
' (BITS), which can't be had off Windows. Only the members that ObsaNia's BITS wrappers call;
' states, priorities, error contexts and proxy usages keep BITS' numbering.

Public Interface IBackgroundCopyManager
    Sub CreateJob(ByVal DisplayName As String, ByVal Type As BG_JOB_TYPE, ByRef pJobId As Guid, ByRef ppJob As IBackgroundCopyJob)
    Sub GetJob(ByRef jobID As Guid, ByRef ppJob As IBackgroundCopyJob)
    Sub EnumJobs(ByVal dwFlags As BG_JOB_ENUM, ByRef ppenum As IEnumBackgroundCopyJobs)
    Sub GetErrorDescription(ByVal hResult As Integer, ByVal LanguageId As UInteger, ByRef pErrorDescription As String)
End Interface

Public Interface IBackgroundCopyJob
    Sub AddFile(ByVal RemoteUrl As String, ByVal LocalName As String)
    Sub EnumFiles(ByRef pEnum As IEnumBackgroundCopyFiles)
    Sub Suspend()
    Sub [Resume]()
    Sub Cancel()
    Sub Complete()
    Sub GetId(ByRef pVal As Guid)
    Sub GetProgress(ByRef pVal As _BG_JOB_PROGRESS)
    Sub GetTimes(ByRef pVal As _BG_JOB_TIMES)
    Sub GetState(ByRef pVal As Integer)
    Sub GetError(ByRef ppError As IBackgroundCopyError)
    Sub GetOwner(ByRef pVal As String)
    Sub SetDisplayName(ByVal Val As String)
    Sub GetDisplayName(ByRef pVal As String)
    Sub SetDescription(ByVal Val As String)
    Sub GetDescription(ByRef pVal As String)
    Sub SetPriority(ByVal Val As Integer)
    Sub GetPriority(ByRef pVal As Integer)
    Sub SetMinimumRetryDelay(ByVal Seconds As UInteger)
    Sub GetMinimumRetryDelay(ByRef Seconds As UInteger)
    Sub SetNoProgressTimeout(ByVal Seconds As UInteger)
    Sub GetNoProgressTimeout(ByRef Seconds As UInteger)
    Sub SetProxySettings(ByVal ProxyUsage As BG_JOB_PROXY_USAGE, ByVal ProxyList As String, ByVal ProxyBypassList As String)
    Sub GetProxySettings(ByRef pProxyUsage As BG_JOB_PROXY_USAGE, ByRef pProxyList As String, ByRef pProxyBypassList As String)
    Sub TakeOwnership()
End Interface

Public Interface IEnumBackgroundCopyJobs
    Sub [Next](ByVal celt As UInteger, ByRef rgelt As IBackgroundCopyJob, ByRef pceltFetched As UInteger)
End Interface

Public Interface IEnumBackgroundCopyFiles
    Sub [Next](ByVal celt As UInteger, ByRef rgelt As IBackgroundCopyFile, ByRef pceltFetched As UInteger)
End Interface

Public Interface IBackgroundCopyFile
    Sub GetRemoteName(ByRef pVal As String)
    Sub GetLocalName(ByRef pVal As String)
    Sub GetProgress(ByRef pVal As _BG_FILE_PROGRESS)
End Interface

Public Interface IBackgroundCopyError
    Sub GetError(ByRef pContext As Integer, ByRef pCode As Integer)
    Sub GetFile(ByRef pVal As IBackgroundCopyFile)
    Sub GetErrorDescription(ByVal LanguageId As UInteger, ByRef pErrorDescription As String)
    Sub GetErrorContextDescription(ByVal LanguageId As UInteger, ByRef pContextDescription As String)
    Sub GetProtocol(ByRef pProtocol As String)
End Interface

Public Structure _FILETIME
    Public dwLowDateTime As UInteger
    Public dwHighDateTime As UInteger
End Structure

Public Structure _BG_JOB_TIMES
    Public CreationTime As _FILETIME
    Public ModificationTime As _FILETIME
    Public TransferCompletionTime As _FILETIME
End Structure

''' <summary>
''' A total that is not known yet has all bits set.
''' </summary>
Public Structure _BG_JOB_PROGRESS
    Public BytesTotal As ULong
    Public BytesTransferred As ULong
    Public FilesTotal As UInteger
    Public FilesTransferred As UInteger
End Structure

Public Structure _BG_FILE_PROGRESS
    Public BytesTotal As ULong
    Public BytesTransferred As ULong
    Public Completed As Integer
End Structure

Public Enum BG_JOB_ENUM
    BG_JOB_ENUM_ALLUSERS = 1
End Enum

Public Enum BG_JOB_TYPE
    ''' <summary>
    ''' Only download jobs exist here; BITS also has upload and upload-reply types.
    ''' </summary>
    BG_JOB_TYPE_DOWNLOAD = 0
End Enum

Public Enum BG_JOB_PROXY_USAGE
    BG_JOB_PROXY_USAGE_PRECONFIG = 0
    BG_JOB_PROXY_USAGE_NO_PROXY = 1
    ''' <summary>
    ''' BITS also defines an autodetect usage after Override, absent here.
    ''' </summary>
    BG_JOB_PROXY_USAGE_OVERRIDE = 2
End Enum
