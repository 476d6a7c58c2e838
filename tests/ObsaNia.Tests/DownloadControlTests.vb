Imports IntelligentDownloadControl
Imports ObsaNia.BITS

''' <summary>
''' The download program's main window as a user works it: the job dialog, the job list that
''' refreshes every second and the jobs' popup menu.
''' </summary>
Public Class DownloadControlTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test and calls Dispose after it, so each test has its
    ''' own server, main window and empty download folder.
    ''' </summary>
    Private ReadOnly mServer As New LoopbackServer
    Private ReadOnly mMain As New frmMain
    Private ReadOnly mFolder As String = LoopbackServer.NewFolder()

    Public Sub New()
        ' The window is shown so that its list and menus are live on screen, as they are for a
        ' user.
        mMain.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is stopped after the window; its Dispose also opens the gate, so requests
        ' held by a test that reset it get answered.
        mMain.Close()
        mServer.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a job through "Add job..." with priority High.
    ''' </summary>
    Private Sub AddJob(ByVal Name As String, ByVal ParamArray Urls As String())
        ' The answer has to be set up before the click, because PerformClick returns only once the
        ' modal dialog closes; the timer behind AnswerWindow ticks inside the dialog's message
        ' loop and fills the dialog in.
        LoopbackServer.AnswerWindow(Function(F) TypeOf F Is frmJobProperties,
                                    Sub(F)
                                        With DirectCast(F, frmJobProperties)
                                            .txtName.Text = Name
                                            ' Index 1 is expected to be High, which the priority
                                            ' column check in the first test and the checked
                                            ' submenu item rely on.
                                            .cmbPriority.SelectedIndex = 1
                                            .lstFiles.Items.AddRange(Urls)
                                            .txtPath.Text = mFolder
                                            ' Setting DialogResult on a modal form closes it with
                                            ' that result, as pressing OK would.
                                            .DialogResult = DialogResult.OK
                                        End With
                                    End Sub)
        mMain.mnuJobAdd.PerformClick()
    End Sub

    ''' <summary>
    ''' Rows are found by display name, the first match wins and Nothing means no row, so each test
    ''' gives its jobs distinct names.
    ''' </summary>
    Private Function Row(ByVal Name As String) As ListViewItem
        For Each LI As ListViewItem In mMain.lsvJobs.Items
            If LI.Text = Name Then Return LI
        Next
        Return Nothing
    End Function

    Private Function RowStatus(ByVal Name As String) As String
        Dim LI As ListViewItem = Row(Name)
        If LI Is Nothing Then Return Nothing
        ' The column is found through colJobStatus.Index, so a change in the order of the window's
        ' columns leaves this working.
        Return LI.SubItems(mMain.colJobStatus.Index).Text
    End Function

    ''' <summary>
    ''' Selects the job's row alone and opens the popup menu's state, as a right click does.
    ''' </summary>
    Private Sub SelectAndPopup(ByVal Name As String)
        mMain.lsvJobs.SelectedItems.Clear()
        Row(Name).Selected = True
        ' OnPopup is not public on ContextMenu, so it is invoked by reflection; it raises the
        ' Popup event as showing the menu would, so the items are brought up to date for the
        ' selection before the test reads them.
        GetType(ContextMenu).GetMethod("OnPopup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public).Invoke(mMain.mnuJobs, New Object() {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub JobFromTheDialogIsListedTransferredAndCompleted()
        mServer.Files("report.txt") = Text.Encoding.ASCII.GetBytes("report body")
        AddJob("report job", mServer.BaseUrl & "report.txt")

        Assert.True(LoopbackServer.WaitFor(Function() Row("report job") IsNot Nothing))
        Assert.Equal("High", Row("report job").SubItems(mMain.colJobPriority.Index).Text)
        ' The test expects the row to vanish once the window has finished the job, with the file
        ' in place under its own name by then.
        Assert.True(LoopbackServer.WaitFor(Function() Row("report job") Is Nothing))
        Assert.Equal("report body", IO.File.ReadAllText(Path.Combine(mFolder, "report.txt")))
    End Sub

    <Fact>
    Public Sub UrlWithoutFileNameAsksForOneAndCancelThereCancelsTheJob()
        ' The key "folder/" matches a request for /folder/ once the leading slash is trimmed,
        ' which gives a URL that ends without a file name.
        mServer.Files("folder/") = Text.Encoding.ASCII.GetBytes("index")
        ' Registered before AddJob, this answer waits until the input box opens during the job
        ' dialog's handling; it runs on its own timer beside the one that AddJob sets up.
        LoopbackServer.AnswerWindow(Function(F) TypeOf F Is ObsaNia.frmInputBox,
                                    Sub(F)
                                        DirectCast(F, ObsaNia.frmInputBox).Input = "index.html"
                                        F.DialogResult = DialogResult.OK
                                    End Sub)
        AddJob("named job", mServer.BaseUrl & "folder/")
        Assert.True(LoopbackServer.WaitFor(Function() IO.File.Exists(Path.Combine(mFolder, "index.html"))))

        LoopbackServer.AnswerWindow(Function(F) TypeOf F Is ObsaNia.frmInputBox, Sub(F) F.DialogResult = DialogResult.Cancel)
        ' Cancelling the file name prompt is expected to cancel the whole job, so no job of that
        ' name may exist for any user.
        AddJob("cancelled job", mServer.BaseUrl & "folder/")
        Dim Bits As New Manager
        Assert.DoesNotContain(Bits.Jobs(True), Function(J) J.DisplayName = "cancelled job")
    End Sub

    <Fact>
    Public Sub PauseStopsTheJobAndResumeFinishesIt()
        mServer.Files("slow.txt") = Text.Encoding.ASCII.GetBytes("slow")
        ' With the gate reset the server holds the request, so the job is still transferring when
        ' it is paused.
        mServer.Gate.Reset()
        AddJob("paused job", mServer.BaseUrl & "slow.txt")
        Assert.True(LoopbackServer.WaitFor(Function() Row("paused job") IsNot Nothing))

        SelectAndPopup("paused job")
        ' For a running job the toggle item is expected to read Pause, and once the job is paused
        ' it reads Resume.
        Assert.Equal("Pause", mMain.mnuJobSuspendResume.Text)
        mMain.mnuJobSuspendResume.PerformClick()
        Assert.True(LoopbackServer.WaitFor(Function() RowStatus("paused job") = "Paused"))
        ' Opening the gate lets the held request finish; the file still missing 300 ms later shows
        ' that the pause held.
        mServer.Gate.Set()
        Threading.Thread.Sleep(300)
        Assert.False(IO.File.Exists(Path.Combine(mFolder, "slow.txt")))

        SelectAndPopup("paused job")
        Assert.Equal("Resume", mMain.mnuJobSuspendResume.Text)
        mMain.mnuJobSuspendResume.PerformClick()
        Assert.True(LoopbackServer.WaitFor(Function() IO.File.Exists(Path.Combine(mFolder, "slow.txt"))))
    End Sub

    <Fact>
    Public Sub PriorityChosenInTheSubmenuIsSetAndCheckedAndRemoveCancelsSelectedJobs()
        ' one.txt and two.txt are never served, but the closed gate keeps both requests waiting,
        ' so neither job reaches Error before it is cancelled.
        mServer.Gate.Reset()
        AddJob("first job", mServer.BaseUrl & "one.txt")
        AddJob("second job", mServer.BaseUrl & "two.txt")
        Assert.True(LoopbackServer.WaitFor(Function() Row("first job") IsNot Nothing And Row("second job") IsNot Nothing))

        SelectAndPopup("first job")
        ' High comes from the priority that AddJob picks in the dialog.
        Assert.True(mMain.mnuJobPriorityHigh.Checked)
        mMain.mnuJobPriorityLow.PerformClick()
        ' The popup is opened again so that the checks are worked out anew from the job's new
        ' priority.
        SelectAndPopup("first job")
        Assert.True(mMain.mnuJobPriorityLow.Checked)
        Assert.False(mMain.mnuJobPriorityHigh.Checked)
        Assert.True(LoopbackServer.WaitFor(Function() Row("first job").SubItems(mMain.colJobPriority.Index).Text = "Low"))

        ' Selecting the second row keeps the first one selected too, so Cancel acts on both jobs.
        Row("second job").Selected = True
        mMain.mnuJobCancel.PerformClick()
        Assert.True(LoopbackServer.WaitFor(Function() Row("first job") Is Nothing And Row("second job") Is Nothing))
        Dim Bits As New Manager
        ' Cancelled jobs must be gone from the list of every user's jobs, checked here for both
        ' names in each job.
        Assert.DoesNotContain(Bits.Jobs(True), Function(J) J.DisplayName = "first job" Or J.DisplayName = "second job")
    End Sub

    <Fact>
    Public Sub JobThatCannotBeCreatedShowsTheError()
        Dim Caption As String = Nothing
        LoopbackServer.AnswerWindow(Function(F) F.Text = "Error", Sub(F)
                                                                      Caption = F.Text
                                                                      F.Close()
                                                                  End Sub)
        ' A 257-character name is one more than the 256 that the stub's CreateJob accepts, so it
        ' throws E_INVALIDARG and the window is expected to show an error window titled "Error".
        AddJob(New String("x"c, 257), mServer.BaseUrl & "report.txt")
        ' Caption is read right after AddJob, so the error window is expected to have come and
        ' gone within the menu click.
        Assert.Equal("Error", Caption)
    End Sub

    <Fact>
    Public Sub ErrorDetailsOfAFailedJobAreShown()
        ' nowhere.txt is not in Files, so the server answers 404 and the job goes to Error.
        AddJob("failed job", mServer.BaseUrl & "nowhere.txt")
        Assert.True(LoopbackServer.WaitFor(Function() RowStatus("failed job") = "Error"))

        SelectAndPopup("failed job")
        Assert.True(mMain.mnuJobErrorDetails.Enabled)
        ' For a job in Error the details item is on offer while Pause/Resume is disabled.
        Assert.False(mMain.mnuJobSuspendResume.Enabled)
        Dim Caption As String = Nothing
        ' Any window besides the main one is taken to be the details window opened by the click.
        LoopbackServer.AnswerWindow(Function(F) F IsNot mMain, Sub(F)
                                                                  Caption = F.Text
                                                                  F.Close()
                                                              End Sub)
        mMain.mnuJobErrorDetails.PerformClick()
        Assert.Equal("Error information", Caption)
        ' The failed job is still the selected row, so this cancels it.
        mMain.mnuJobCancel.PerformClick()
    End Sub

End Class
