' Declares the enums and structures the BITS wrappers return. Job passes JobStates, JobPriorities,
' ProxyUsages and ErrorContexts straight through its COM calls without mapping. Each member's
' number, counted from 0 in declaration order, is therefore the value exchanged with the service.
Namespace BITS
    Public Enum JobStates
        Queued
        Connecting
        Transferring
        Suspended
        [Error]
        TransientError
        Transferred
        Acknowledged
        Cancelled
    End Enum

    Public Enum JobPriorities
        Foreground
        High
        Normal
        Low
    End Enum

    Public Enum ProxyUsages
        Preconfig
        NoProxy
        Override
    End Enum

    Public Enum ErrorContexts
        None
        Unknown
        GeneralQueueManager
        QueueManagerNotification
        LocalFile
        RemoteFile
        Transport
    End Enum

    Public Structure JobProgressInfo
        ''' <summary>
        ''' BytesTotal is -1 when the service's total does not fit in a Long.
        ''' </summary>
        Public BytesTotal As Int64
        Public BytesTransferred As Int64
        Public FilesTotal As Int32
        Public FilesTransferred As Int32
    End Structure

    Public Structure FileProgressInfo
        Public BytesTotal As Int64
        Public BytesTransferred As Int64
        Public Completed As Boolean
    End Structure

    Public Structure JobErrorInfo
        Public Context As ErrorContexts
        Public Code As Int32
        Public ContextDescription As String
        Public Description As String
        Public File As Object
        Public Protocol As String
    End Structure

End Namespace
