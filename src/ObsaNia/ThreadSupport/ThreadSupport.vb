Option Strict On
Option Explicit On 

Imports System.Threading


Namespace ThreadSupport
''' <summary>
''' Interface class a Status must implement to receive calls
''' by worker thread classes. This again makes sure that calls
''' into the UI thread are made properly and synchronized.
''' </summary>
''' <remarks></remarks>
Public Interface IWorkerThreadWithStatusStatus
    Sub WorkerStarted(ByVal Controller As WorkerThreadWithStatusController)

    Sub ShowStatus(ByVal Text As String)

    Sub StatusChanged(ByVal Percentage As Integer)

    Sub Failed(ByVal e As System.Exception)

    Sub Completed(ByVal Cancelled As Boolean)

End Interface

''' <summary>
''' Interface class a thread worker must implement to start work in
''' a separate thread
''' </summary>
''' <remarks></remarks>
Public Interface IWorkerThreadWithStatusWorker
    Sub Initialize(ByVal Controller As WorkerThreadWithStatusController)

    Sub [Start]()
End Interface

''' <summary>
''' Helper class to start a worker in a thread and to receive
''' a status UI status object to display the progress and status.
''' </summary>
''' <remarks></remarks>
Public Class WorkerThreadWithStatusController
    Private mWorker As IWorkerThreadWithStatusWorker
    Private mStatus As Form
    Private mRunning As Boolean
    Private mRequestCanceling As Boolean
    Private mPercent As Integer

    ''' <summary>
    ''' Delegates for calling back to the main UI thread
    ''' </summary>
    ''' <remarks></remarks>
    Private Delegate Sub ShowStatusDelegate(ByVal Text As String)
    Private Delegate Sub StatusChangedDelegate(ByVal Percentage As Integer)
    Private Delegate Sub WorkerFailedDelegate(ByVal e As System.Exception)
    Private Delegate Sub WorkerCompletedDelegate(ByVal Cancelled As Boolean)


    ''' <summary>
    ''' Creates the controller and prepares a new Worker with the
    ''' specified StatusWindow to receive callbacks.
    ''' </summary>
    ''' <param name="StatusWindow"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal StatusWindow As IWorkerThreadWithStatusStatus, _
                   Optional ByVal Worker As IWorkerThreadWithStatusWorker = Nothing)
        ' Every callback is marshalled through Control.Invoke or BeginInvoke, so the status object
        ' must also be a Form. This check fails here in the constructor rather than at the first
        ' callback from the worker thread.
        If TypeOf StatusWindow Is Form = False Then Throw New Exception("The status window must be a Form object")
        Me.mStatus = DirectCast(StatusWindow, Form)
        Me.mWorker = Worker
    End Sub


    ''' <summary>
    ''' Spawns a new thread and call the Start method on the Worker
    ''' object passed. The controller connects the Status between
    ''' the Worker and Status UI.
    ''' </summary>
    ''' <param name="Worker"></param>
    ''' <remarks></remarks>
    Public Sub Start(Optional ByVal Worker As IWorkerThreadWithStatusWorker = Nothing)
        ' mRunning stays True until Completed runs, so a second Start before then throws.
        If Me.mRunning = True Then Throw New Exception("Background process is already running")

        Me.mRunning = True

        ' A worker given here replaces the one given to the constructor. One of the two must be
        ' supplied.
        If Not Worker Is Nothing Then Me.mWorker = Worker

        ' Initialize the worker object now. A Start that fails here leaves the controller free
        ' to start again.
        Try
            Me.mWorker.Initialize(Me)
        Catch
            Me.mRunning = False
            Throw
        End Try

        ' Create the thread with the function to call from
        ' the Worker object
        Dim TheThread As New System.Threading.Thread(AddressOf Me.mWorker.Start)

        ' Now notify the UI thread that the worker started and a new
        ' thread has been spawned. The Worker object will then change
        ' the UI
        DirectCast(Me.mStatus, IWorkerThreadWithStatusStatus).WorkerStarted(Me)

        ' Start the thread so it can do its job
        TheThread.Start()

    End Sub

    ''' <summary>
    ''' Call this function from UI thread to request cancel.
    ''' It can take a while before actual cancel happens, as the
    ''' worker thread object needs to periodically check for
    ''' the cancel state. If he doesn't, the thread will not
    ''' stop:
    ''' 
    '''     If Controller.CancelRequested Then Exit For
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Cancel()
        ' Cancel only sets a flag. It is ignored when no run is active, and the worker must poll
        ' CancelRequested for it to take effect.
        If Me.mRunning = False Then Exit Sub
        If Me.mRequestCanceling Then Exit Sub

        Me.mRequestCanceling = True

    End Sub

    ''' <summary>
    ''' Call this function from the worker thread to provide percentage
    ''' information. The control will make sure that the calls are
    ''' marshaled to the UI thread
    ''' </summary>
    ''' <param name="Percent"></param>
    ''' <remarks></remarks>
    Public Sub SetPercentage(ByVal Percent As Integer)
        Dim aDel As New StatusChangedDelegate(AddressOf DirectCast(Me.mStatus, IWorkerThreadWithStatusStatus).StatusChanged)
        Dim aArgs() As Object
        ReDim aArgs(0)
        aArgs(0) = Percent
        Me.mPercent = Percent
        ' BeginInvoke queues the update without waiting, so a slow UI never stalls the worker.
        ' mPercent is already set, so Percent returns the new value before the UI has handled it.
        Me.mStatus.BeginInvoke(aDel, aArgs)
    End Sub


    Public ReadOnly Property Percent() As Integer
        Get
            Return Me.mPercent
        End Get
    End Property


    ''' <summary>
    ''' Call this function from the worker thread to set a status
    ''' text. The control will make sure that the calls are
    ''' marshaled to the UI thread.
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <remarks></remarks>
    Public Sub ShowStatus(ByVal Text As String)
        Dim aDel As New ShowStatusDelegate(AddressOf DirectCast(Me.mStatus, IWorkerThreadWithStatusStatus).ShowStatus)
        Dim aArgs() As Object
        ReDim aArgs(0)
        aArgs(0) = Text
        Me.mStatus.BeginInvoke(aDel, aArgs)
    End Sub

    ''' <summary>
    ''' Call this function from the worker thread to notify the UI
    ''' thread that an error has occured. It is important that the
    ''' Status function is called with an exception - even it it is
    ''' a simple "Cancel". The completed function will automatically
    ''' checked if cancel has been requested, but marshal a wrong
    ''' cancled status if there was an error. If there was no
    ''' exception in case of a user-cancel, then defined an exception
    ''' like this:
    ''' 
    '''     Controller.Failed(New Exception("Cancelled"))
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub Failed(Optional ByVal e As Exception = Nothing)
        If e Is Nothing Then e = New Exception("Process failed.")

        Dim aDel As New WorkerFailedDelegate(AddressOf DirectCast(Me.mStatus, IWorkerThreadWithStatusStatus).Failed)
        Dim aArgs() As Object
        ReDim aArgs(0)
        aArgs(0) = e

        ' Must be synchrone or the thread will stop and exit next line
        Me.mStatus.Invoke(aDel, aArgs)
    End Sub

    Public ReadOnly Property CancelRequested() As Boolean
        Get
            ' This returns False once the run has ended, even if Cancel was called, because
            ' Completed clears both flags.
            Return Me.mRunning And Me.mRequestCanceling
        End Get
    End Property

    Public Sub Completed(Optional ByVal Canceled As Boolean = False)
        ' A call made while nothing is running does nothing, so calling Completed a second time is
        ' harmless.
        If Not Me.mRunning Then Return

        ' First tell the UI thread - it may still need to cancel the process
        ' if cancel was requested
        Dim aDel As New WorkerCompletedDelegate(AddressOf DirectCast(Me.mStatus, IWorkerThreadWithStatusStatus).Completed)
        Dim aArgs() As Object
        ReDim aArgs(0)
        aArgs(0) = Canceled
        ' Make it syncronous so we execute everything
        Me.mStatus.Invoke(aDel, aArgs)

        ' Now that the work has completed and the UI thread has
        ' maybe started cancel - we clean up
        Me.mRunning = False
        Me.mRequestCanceling = False
        Me.mWorker = Nothing

    End Sub

End Class

End Namespace
