' Wraps one BITS file object held in mBCF and exposes its local path, remote URL and progress.
' Each getter calls the COM object again and passes any COMException to
' Manager.RaiseBitsException.
Imports ObsaNia.Support.BITS

Namespace BITS

    Public Class File
        Private mBCF As IBackgroundCopyFile
        Friend Sub New(ByVal FileObj As IBackgroundCopyFile)
            mBCF = FileObj
        End Sub
        Public ReadOnly Property LocalName() As String
            Get
                Try
                    mBCF.GetLocalName(LocalName)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
        End Property
        Public ReadOnly Property RemoteURL() As String
            Get
                Try
                    mBCF.GetRemoteName(RemoteURL)
                Catch Ex As Runtime.InteropServices.COMException
                    Manager.RaiseBitsException(Ex)
                End Try
            End Get
        End Property
        Public Function GetProgress() As FileProgressInfo
            Dim FP As _BG_FILE_PROGRESS
            Try
                mBCF.GetProgress(FP)
            Catch Ex As Runtime.InteropServices.COMException
                Manager.RaiseBitsException(Ex)
            End Try
            Try
                ' BytesTotal is converted to Long. If the value is too large for Long, CLng throws
                ' OverflowException and the total is reported as -1.
                GetProgress.BytesTotal = CLng(FP.BytesTotal)
            Catch Ex As OverflowException
                GetProgress.BytesTotal = -1
            End Try
            GetProgress.BytesTransferred = CLng(FP.BytesTransferred)
            ' The service reports completion as a number, and any nonzero value becomes True.
            GetProgress.Completed = FP.Completed <> 0
        End Function
    End Class

End Namespace
