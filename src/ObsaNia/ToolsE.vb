' Shared helpers that each show one modal form and turn its outcome into a return value: a
' worker-status form for a task, a text input box, a password prompt, and a password check built
' on that prompt. Each form is disposed after its dialog closes, once its result has been read.
Option Explicit On
Option Strict On

Public NotInheritable Class ToolsE
    Public Shared Function RunWorkerTaskWithStatus(ByVal Task As ObsaNia.ThreadSupport.IWorkerThreadWithStatusWorker, ByVal MainTitle As String, Optional ByVal Image As System.Drawing.Image = Nothing, Optional ByVal AllowCancel As Boolean = False, Optional ByVal ErrorHandler As SimpleErrorHandler = Nothing) As Boolean
        Dim WST As New frmWorkerStatus
        With WST
            .lblTitle.Text = MainTitle
            If Image IsNot Nothing Then .picStatus.Image = Image
            ' Without a cancel button, the progress bar is stretched to the button's right edge.
            If Not AllowCancel Then
                .cmdCancel.Visible = False
                .pbrStatus.Width = .cmdCancel.Left + .cmdCancel.Width - .pbrStatus.Left
            End If
            .fTask = Task
            .fErrHandler = ErrorHandler
            .ShowDialog()
            ' The result is read from the form after ShowDialog returns and before Dispose.
            RunWorkerTaskWithStatus = .fSuccess
            .Dispose()
        End With
    End Function

    Public Shared Function ShowInputBox(ByVal Prompt As String, Optional ByVal Title As String = Nothing, Optional ByVal DefaultResult As String = "") As String
        If Title Is Nothing Then Title = System.AppDomain.CurrentDomain.FriendlyName
        Dim IBF As New frmInputBox
        With IBF
            .Prompt = Prompt
            .Text = Title
            .Input = DefaultResult
            ' Cancel gives Nothing, which callers can tell apart from an empty entry.
            If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                ShowInputBox = Nothing
            Else
                ShowInputBox = .Input
            End If
            .Dispose()
        End With
    End Function
    Public Shared Function PromptForPassword(Optional ByVal AllowCancel As Boolean = True, Optional ByVal CustomPrompt As String = Nothing) As String
        If CustomPrompt Is Nothing Then CustomPrompt = "Please enter the required password:"
        Dim PWF As New frmPassword
        With PWF
            .AllowCancel = AllowCancel
            .Prompt = CustomPrompt
            .Text = "Password"
            If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                PromptForPassword = Nothing
            Else
                PromptForPassword = .Input
            End If
            .Dispose()
        End With
    End Function
    ''' <summary>
    ''' Prompts with the cancellable password dialog, and cancelling returns False. A MaxRetries of
    ''' -1 allows unlimited retries, and each Yes lowers any other count; with 2, the user gets the
    ''' first try plus two retries before the final message. NoErrorMessage only silences that final
    ''' message, and the retry question is shown either way.
    ''' </summary>
    Public Shared Function CheckPassword(ByVal Correct As String, Optional ByVal NoErrorMessage As Boolean = False, Optional ByVal EmptyPWMeansNoPW As Boolean = True, Optional ByVal AllowRetry As Boolean = False, Optional ByVal MaxRetries As Integer = -1) As Boolean
        If Correct = "" And EmptyPWMeansNoPW = True Then Return True
        Dim EPW As String = PromptForPassword()
        If EPW Is Nothing Then Return False
        If EPW = Correct Then
            Return True
        Else
            If AllowRetry And (MaxRetries <> 0) Then
                If MessageBox.Show("The password you entered is incorrect." & _
                                ControlChars.NewLine & ControlChars.NewLine & _
                                "Would you like to enter the password again?", "Wrong password", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    If MaxRetries <> -1 Then MaxRetries -= 1
                    Return CheckPassword(Correct, NoErrorMessage, EmptyPWMeansNoPW, AllowRetry, MaxRetries)
                Else
                    Return False
                End If
            Else
                If Not NoErrorMessage Then MessageBox.Show("The password you entered is incorrect.", "Wrong password", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Delegate given to the worker-status form as its error handler.
    ''' </summary>
    Public Delegate Sub SimpleErrorHandler(ByVal Ex As System.Exception)

End Class
