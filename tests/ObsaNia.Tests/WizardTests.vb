Imports ObsaNia

Public Class WizardTests
    Implements IDisposable

    ''' <summary>
    ''' "name" asks for a name and shares it, refusing Next while it is empty; "skip" redirects to
    ''' "summary", a SummaryExt page that finishes.
    ''' </summary>
    Private Class NamePage
        Inherits WizardPageNormal

        Public EnteredName As String = ""

        Protected Overrides Sub EnterPage(ByVal NavType As Wizard.WizardNavigationDirections)
            MyBase.EnterPage(NavType)
            ' Next stays enabled even with no name, so the refusal comes from NextPage leaving
            ' PageID unchanged.
            ParentWizard.SetButtonStateNext(True)
        End Sub

        Protected Overrides Sub NextPage(ByRef PageID As String)
            If EnteredName <> "" Then PageID = "skip"
        End Sub

        Protected Overrides Sub NavigdateFrom(ByRef NewTarget As String, ByVal Force As Boolean, ByVal NavType As Wizard.WizardNavigationDirections)
            ' This runs when the page is left, so the name is stored before SummaryPage reads it
            ' in EnterPage.
            SetGlobalVar("name", EnteredName)
        End Sub
    End Class

    Private Class SkippedPage
        Inherits WizardPageNormal

        Protected Overrides Sub NavigdateTo(ByVal ComingFrom As String, ByRef RedirectTo As String, ByVal NavType As Wizard.WizardNavigationDirections)
            ' The redirect moves the wizard straight on to summary. "skip" is never shown, so
            ' LastPageDisplayed stays "name" and Back returns there.
            RedirectTo = "summary"
        End Sub
    End Class

    Private Class SummaryPage
        Inherits WizardPageSummaryExt

        Public SharedName As String
        Public HelpShown As Boolean
        Public ReadOnly Watermark As New Bitmap(164, 313)

        Protected Overrides Sub EnterPage(ByVal NavType As Wizard.WizardNavigationDirections)
            ' The layout is switched to SummaryExt before SetWatermark, since the tests show
            ' SetWatermark is refused in the normal layout.
            ParentWizard.SetPageLayout(Wizard.WizardPageStyles.SummaryExt)
            ParentWizard.SetHeader("Summary", "Done")
            ParentWizard.SetWatermark(Watermark)
            ParentWizard.SetButtonStateHelp(True)
            ' Marking the final step turns the forward button into Finish.
            ParentWizard.SetFinalStep(True)
            SharedName = CStr(GetGlobalVar("name"))
        End Sub

        Protected Overrides Sub ShowHelp()
            HelpShown = True
        End Sub
    End Class

    Private Class TestWizard
        Inherits Wizard

        Public ReadOnly Pages As New Dictionary(Of String, WizardPage)
        Public Finished, Cancelled As Boolean

        ''' <summary>
        ''' Each page created is also kept in Pages so the tests can reach it. An unknown ID returns
        ''' Nothing, which Start turns into an ApplicationException.
        ''' </summary>
        Protected Overrides Function CreatePage(ByVal PageID As String) As WizardPage
            Select Case PageID
                Case "name" : Pages(PageID) = New NamePage
                Case "skip" : Pages(PageID) = New SkippedPage
                Case "summary" : Pages(PageID) = New SummaryPage
                Case Else : Return Nothing
            End Select
            Return Pages(PageID)
        End Function

        ''' <summary>
        ''' Returning True lets the cancel go ahead, after which OnCancel runs.
        ''' </summary>
        Protected Overrides Function BeforeCancel() As Boolean
            Return True
        End Function

        Protected Overrides Sub OnCancel()
            Cancelled = True
        End Sub

        Protected Overrides Sub OnFinish()
            Finished = True
        End Sub
    End Class

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so every test gets a fresh wizard.
    ''' </summary>
    Private ReadOnly mWizard As New TestWizard

    ''' <summary>
    ''' Closes a host window that a test left open without finishing or cancelling.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Host() IsNot Nothing Then Host().Close()
    End Sub

    Private Shared Function Host() As Form
        For Each F As Form In Application.OpenForms
            If F.GetType().Name = "frmWizardHost" AndAlso F.Visible Then Return F
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub PagesGoNextBackAndFinishWithSharedVariables()
        mWizard.Start("name")
        Dim NamePage As NamePage = DirectCast(mWizard.Pages("name"), NamePage)
        ' In the normal layout a page sits at top 60 with height 253. Under the summary layout it
        ' moves to 160 with height 153.
        Assert.Equal(60, NamePage.Top)
        Assert.Equal(253, NamePage.Height)

        Assert.Equal("WizardPageNormal", Host().Controls("picHeader").Controls("lblHeader").Text)
        Assert.Throws(Of ApplicationException)(Sub() mWizard.SetWatermark(New Bitmap(1, 1)))
        ' With no name entered, GoNext stays on the page, so summary is never created.
        mWizard.GoNext()
        Assert.False(mWizard.Pages.ContainsKey("summary"))

        NamePage.EnteredName = "Ada"
        mWizard.GoNext()
        Dim Summary As SummaryPage = DirectCast(mWizard.Pages("summary"), SummaryPage)
        Assert.Equal("name", mWizard.LastPageDisplayed)
        Assert.Equal("Ada", Summary.SharedName)
        Assert.Equal(160, Summary.Top)
        Assert.Equal(153, Summary.Height)
        Assert.Equal("Finish", Host().Controls("cmdFwd").Text)
        Assert.NotNull(Host().Controls("panWatermark").BackgroundImage)
        Assert.True(Host().Controls("cmdHelp").Visible)
        mWizard.DoHelp()
        Assert.True(Summary.HelpShown)

        ' Going back puts the name page back in the host and removes the summary page.
        mWizard.GoPrevious()
        Assert.True(Host().Controls.Contains(NamePage))
        Assert.False(Host().Controls.Contains(Summary))
        ' Forward to summary again, then Finish, which runs OnFinish and closes the host.
        mWizard.GoNext()
        mWizard.GoNext()
        Assert.True(mWizard.Finished)
        Assert.Null(Host())
    End Sub

    <Fact>
    Public Sub CancelLeavesThePageAndUnknownPagesFail()
        Assert.Throws(Of ApplicationException)(Sub() mWizard.Start(""))
        Assert.Throws(Of ApplicationException)(Sub() mWizard.Start("unknown"))
        mWizard.Start("name")
        Dim H As Form = Host()
        ' DoCancel takes the page out of the host and closes the host, while LastPageDisplayed
        ' still names the page.
        mWizard.DoCancel()
        Assert.False(H.Controls.Contains(mWizard.Pages("name")))
        Assert.Equal("name", mWizard.LastPageDisplayed)
        Assert.True(mWizard.Cancelled)
        Assert.False(mWizard.Finished)
        Assert.Null(Host())
    End Sub

    <Fact>
    Public Sub StartPageWithSummaryLayoutTakesItsWatermark()
        mWizard.Start("summary")
        Dim Summary As SummaryPage = DirectCast(mWizard.Pages("summary"), SummaryPage)
        ' Starting directly on the summary page shows that page's own Watermark object.
        Assert.Same(Summary.Watermark, Host().Controls("panWatermark").BackgroundImage)

        mWizard.GotoPage("name")
        ' Once the wizard is on a normal-layout page, SetWatermark is refused again.
        Assert.Throws(Of ApplicationException)(Sub() mWizard.SetWatermark(New Bitmap(1, 1)))
    End Sub

    <Fact>
    Public Sub HostPaintsSeparatorsUnderHeaderAndWatermark()
        mWizard.Start("name")
        Dim H As Form = Host()
        Dim Picture As New Bitmap(H.Width, H.Height)
        Dim Graphics As Graphics = Graphics.FromImage(Picture)
        Graphics.Clear(Color.White)
        ' OnPaint is invoked by reflection onto an off-screen bitmap, so the separator lines can
        ' be read back as pixels.
        H.GetType().GetMethod("OnPaint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(H, New Object() {New PaintEventArgs(Graphics, H.ClientRectangle)})
        Dim HeaderBottom As Integer = H.Controls("picHeader").Bottom
        ' Below the header comes a dark line with a light line right under it, and another dark
        ' line sits at y 313.
        Assert.Equal(SystemColors.ControlDark.ToArgb(), Picture.GetPixel(100, HeaderBottom).ToArgb())
        Assert.Equal(SystemColors.ControlLightLight.ToArgb(), Picture.GetPixel(100, HeaderBottom + 1).ToArgb())
        Assert.Equal(SystemColors.ControlDark.ToArgb(), Picture.GetPixel(100, 313).ToArgb())
    End Sub

End Class
