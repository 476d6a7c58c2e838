Imports System.Threading
Imports ObsaNia
Imports ObsaNia.ThreadSupport

Public Class ToolsTests

    <Fact>
    Public Sub UrlFileNameIsMadeValid()
        ' Path.GetFileName keeps "a:b?c.txt", and each character not allowed in a file name
        ' becomes "_".
        Assert.Equal("a_b_c.txt", ToolsA.MakeValidFileName(IO.Path.GetFileName("http://host/dir/a:b?c.txt"), "_", False))
        ' A URL that ends in a slash has no file name, and the empty name stays empty.
        Assert.Equal("", ToolsA.MakeValidFileName(IO.Path.GetFileName("http://host/dir/"), "_", False))
        ' The last argument decides whether backslashes are kept: False replaces them, while True
        ' leaves "dir\a" as it is.
        Assert.Equal("dir_a", ToolsA.MakeValidFileName("dir\a", "_", False))
        Assert.Equal("dir\a", ToolsA.MakeValidFileName("dir\a", "_", True))
    End Sub

    ''' <summary>
    ''' Reports status and completes as its mode says: "ok", "fail", or "cancel", which works until
    ''' cancel is requested.
    ''' </summary>
    Private Class Worker
        Implements IWorkerThreadWithStatusWorker

        Private ReadOnly mMode As String
        Private mController As WorkerThreadWithStatusController

        Public Sub New(ByVal Mode As String)
            mMode = Mode
        End Sub

        ''' <summary>
        ''' The controller is handed over before Start runs, and Start relies on mController being
        ''' set.
        ''' </summary>
        Public Sub Initialize(ByVal Controller As WorkerThreadWithStatusController) Implements IWorkerThreadWithStatusWorker.Initialize
            mController = Controller
        End Sub

        Public Sub Start() Implements IWorkerThreadWithStatusWorker.Start
            mController.ShowStatus("working")
            mController.SetPercentage(50)
            Select Case mMode
                Case "fail"
                    mController.Failed(New ApplicationException("broken"))
                Case "cancel"
                    ' The loop polls CancelRequested every 10 ms, so it ends only after a cancel
                    ' is requested from the status window.
                    While Not mController.CancelRequested
                        Thread.Sleep(10)
                    End While
            End Select
            ' Completed is called in every mode, even after Failed. Its argument is True only in
            ' cancel mode.
            mController.Completed(mMode = "cancel")
        End Sub
    End Class

    Private Shared Function IsStatusWindow(ByVal F As Form) As Boolean
        ' The status window is recognised by its type name alone.
        Return F.GetType().Name = "frmWorkerStatus"
    End Function

    <Fact>
    Public Sub TaskRunsWithItsStatusWindow()
        Assert.True(ToolsE.RunWorkerTaskWithStatus(New Worker("ok"), "Working"))

        Dim Shown As String = Nothing
        ' When the status window opens, this handler waits for the first status text and records
        ' the label and progress bar. It then clicks Cancel, which ends the cancel-mode worker's
        ' loop.
        LoopbackServer.AnswerWindow(AddressOf IsStatusWindow, Sub(F)
                                                                  LoopbackServer.WaitFor(Function() F.Controls("lblStatus").Text <> "")
                                                                  Shown = F.Controls("lblStatus").Text & " " & DirectCast(F.Controls("pbrStatus"), ProgressBar).Value
                                                                  DirectCast(F.Controls("cmdCancel"), Button).PerformClick()
                                                              End Sub)
        ' A cancelled task returns False. The recorded "working 50" shows that ShowStatus and
        ' SetPercentage(50) reached the window before the cancel.
        Assert.False(ToolsE.RunWorkerTaskWithStatus(New Worker("cancel"), "Working", AllowCancel:=True))
        Assert.Equal("working 50", Shown)
    End Sub

    <Fact>
    Public Sub FailedTaskGoesToTheErrorHandlerOrAMessageBox()
        Dim Handled As Exception = Nothing
        ' Given an ErrorHandler, the exception passed to Failed goes to that handler, and the task
        ' returns False.
        Assert.False(ToolsE.RunWorkerTaskWithStatus(New Worker("fail"), "Working", ErrorHandler:=Sub(Ex) Handled = Ex))
        Assert.Equal("broken", Handled.Message)

        Dim Caption As String = Nothing
        ' Without a handler, the failure appears in a window other than the status window,
        ' captioned with the task title. Closing that window lets the call return.
        LoopbackServer.AnswerWindow(Function(F) Not IsStatusWindow(F), Sub(F)
                                                                           Caption = F.Text
                                                                           F.Close()
                                                                       End Sub)
        Assert.False(ToolsE.RunWorkerTaskWithStatus(New Worker("fail"), "Working"))
        Assert.Equal("Working", Caption)
    End Sub

    <Fact>
    Public Sub InputBoxGivesTheTextOrNothing()
        LoopbackServer.AnswerWindow(Function(F) TypeOf F Is frmInputBox, Sub(F)
                                                                             DirectCast(F, frmInputBox).Input = "typed"
                                                                             F.DialogResult = DialogResult.OK
                                                                         End Sub)
        ' On OK the typed text is returned, not the preset.
        Assert.Equal("typed", ToolsE.ShowInputBox("Prompt", "Title", "preset"))
        LoopbackServer.AnswerWindow(Function(F) TypeOf F Is frmInputBox, Sub(F) F.DialogResult = DialogResult.Cancel)
        ' On Cancel the result is Nothing, not an empty string.
        Assert.Null(ToolsE.ShowInputBox("Prompt"))
    End Sub

    ''' <summary>
    ''' Answers the next input box with Password and OK. ThenAnswer, when given, runs inside that
    ''' answer, so the answer for the window that opens next can be registered and answers can be
    ''' chained.
    ''' </summary>
    Private Shared Sub AnswerPassword(ByVal Password As String, Optional ByVal ThenAnswer As Action = Nothing)
        LoopbackServer.AnswerWindow(Function(F) TypeOf F Is frmInputBox, Sub(F)
                                                                             DirectCast(F, frmInputBox).Input = Password
                                                                             F.DialogResult = DialogResult.OK
                                                                             If ThenAnswer IsNot Nothing Then ThenAnswer()
                                                                         End Sub)
    End Sub

    <Fact>
    Public Sub CheckPasswordPromptsAndRetries()
        ' An empty expected password passes without any prompt being answered.
        Assert.True(ToolsE.CheckPassword(""))

        AnswerPassword("secret")
        Assert.Equal("secret", ToolsE.PromptForPassword())

        ' A wrong password, Yes to the retry question, then the right one.
        AnswerPassword("wrong", Sub() LoopbackServer.AnswerWindow(Function(F) F.Text = "Wrong password",
                                                                   Sub(F)
                                                                       ' The retry question is answered Yes, and the answer
                                                                       ' for the second password prompt is registered
                                                                       ' before the next prompt appears.
                                                                       F.DialogResult = DialogResult.Yes
                                                                       AnswerPassword("secret")
                                                                   End Sub))
        Assert.True(ToolsE.CheckPassword("secret", AllowRetry:=True))

        ' No retries left: the wrong password fails after the plain error message.
        AnswerPassword("wrong", Sub() LoopbackServer.AnswerWindow(Function(F) F.Text = "Wrong password", Sub(F) F.Close()))
        ' Closing the message window is enough to dismiss it.
        Assert.False(ToolsE.CheckPassword("secret", AllowRetry:=True, MaxRetries:=0))
    End Sub

End Class
