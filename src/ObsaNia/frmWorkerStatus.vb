Imports ObsaNia.ThreadSupport

''' <summary>
''' The status window of ToolsE.RunWorkerTaskWithStatus. Once shown, it starts fTask through a
''' controller, shows the worker's status text and percentage, and closes when the worker
''' completes. fSuccess is True only when the work completed without failure or cancel.
''' </summary>
Friend Class frmWorkerStatus
    Implements IWorkerThreadWithStatusStatus

    Friend fTask As IWorkerThreadWithStatusWorker
    Friend fErrHandler As ToolsE.SimpleErrorHandler
    Friend fSuccess As Boolean

    Private mController As WorkerThreadWithStatusController
    Private mFailed As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The controller reports back through WorkerStarted, which keeps it for Cancel.
    ''' </summary>
    Private Sub frmWorkerStatus_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim Controller As New WorkerThreadWithStatusController(Me)
        Controller.Start(fTask)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The worker sees the request through CancelRequested and completes as cancelled.
        cmdCancel.Enabled = False
        mController.Cancel()
    End Sub

    Public Sub WorkerStarted(ByVal Controller As WorkerThreadWithStatusController) Implements IWorkerThreadWithStatusStatus.WorkerStarted
        mController = Controller
    End Sub

    Public Sub ShowStatus(ByVal Text As String) Implements IWorkerThreadWithStatusStatus.ShowStatus
        lblStatus.Text = Text
    End Sub

    Public Sub StatusChanged(ByVal Percentage As Integer) Implements IWorkerThreadWithStatusStatus.StatusChanged
        pbrStatus.Value = Math.Max(pbrStatus.Minimum, Math.Min(pbrStatus.Maximum, Percentage))
    End Sub

    ''' <summary>
    ''' Without an error handler the failure is shown in a message box.
    ''' </summary>
    Public Sub Failed(ByVal e As System.Exception) Implements IWorkerThreadWithStatusStatus.Failed
        mFailed = True
        If fErrHandler IsNot Nothing Then
            fErrHandler(e)
        Else
            MessageBox.Show(e.Message, lblTitle.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' A cancel that was requested counts even when the worker reports no cancel.
    ''' </summary>
    Public Sub Completed(ByVal Cancelled As Boolean) Implements IWorkerThreadWithStatusStatus.Completed
        fSuccess = Not (Cancelled Or mFailed Or mController.CancelRequested)
        Close()
    End Sub

End Class
