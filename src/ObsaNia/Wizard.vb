Option Strict On
Option Explicit On

Imports System.Windows.Forms

''' <summary>
''' Subclasses supply pages through CreatePage. Each wizard owns one host form and shows one page at
''' a time.
''' </summary>
Public MustInherit Class Wizard
    Protected Friend GlobalVars As VarEnv

    Private HostForm As frmWizardHost
    ''' <summary>
    ''' Pages are keyed by page ID, created once and reused, so a page keeps its field values
    ''' between visits. Collection keys ignore case.
    ''' </summary>
    Private mCachedPages As Collection

    'Status variables
    Private mCurrentPage As String
    ''' <summary>
    ''' ID of the page most recently left; it is updated only when leaving succeeds.
    ''' </summary>
    Private mLastPage As String
    Private mBackEnabled As Boolean
    Private mNextEnabled As Boolean
    Private mHelpEnabled As Boolean
    Private mFinalStep As Boolean
    ''' <summary>
    ''' Layout most recently set by SetPageLayout; SetWatermark checks it, because the watermark
    ''' panel reports Visible False while the host is not yet shown.
    ''' </summary>
    Private mPageStyle As WizardPageStyles

    ''' <summary>
    ''' Height of the full page area. Normal layout takes the header height plus 2 off it, and
    ''' SummaryExt takes SmallClientHeight off it, leaving 153.
    ''' </summary>
    Friend Const LargeClientHeight As Integer = 313
    Friend Const SmallClientHeight As Integer = 160
    Friend Const WatermarkWidth As Integer = 164

    Public Sub New()
        'Initialize non-Control variables
        GlobalVars = New VarEnv
        mCachedPages = New Collection

        'Initialize controls
        HostForm = New frmWizardHost
        With HostForm
            .ParentWizard = Me
            ' Title is overridable and is read here, inside the base constructor, so an override
            ' must not rely on fields set in the subclass constructor.
            .Text = Title
            .cmdCancel.Text = "Cancel"
            .cmdHelp.Text = "Help"
        End With
    End Sub
 
    Public Enum WizardNavigationDirections
        Forwards = 1
        Backwards = 2
        Jump = 3
        Finish = 4
    End Enum
    Public Enum WizardPageStyles
        Normal = 0
        Custom = 1
        Summary = 2
        SummaryExt = 3
    End Enum

    'Level 0: External functions
    Public Sub Start(ByVal StartPage As String, Optional ByVal ShowModal As Boolean = False, Optional ByVal StartPos As FormStartPosition = FormStartPosition.WindowsDefaultLocation, Optional ByVal ShowInTaskbar As Boolean = False)
        'Check if a startup page was specified
        If StartPage = "" Then Throw New ApplicationException("A start page must be specified when starting a wizard")

        'Load the starting page
        GotoPage(StartPage, False, WizardNavigationDirections.Jump)

        'Configure the UI
        HostForm.StartPosition = StartPos
        HostForm.ShowInTaskbar = ShowInTaskbar
        ' Show returns at once; ShowDialog blocks until finish or cancel hides the host.
        If Not ShowModal Then
            HostForm.Show()
        Else
            HostForm.ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' Returns False when the leaving page cancels by emptying the target. A redirect by the
    ''' arriving page recurses, so pages must never redirect to each other in a loop.
    ''' </summary>
    Public Function GotoPage(ByVal PageID As String, Optional ByVal NoValidate As Boolean = False, Optional ByVal NavType As WizardNavigationDirections = WizardNavigationDirections.Jump) As Boolean
        Dim MyResult As Boolean = True
        Dim MyPage As WizardPage
        Dim MyIndex As Integer

        'Check if a page was specified
        If PageID = "" Then Throw New ApplicationException("A page ID must be specified")

        'Inform the current page that we wish to leave
        Dim NewTarget As String
        ' There is no current page on the first call, so there is nothing to leave.
        If mCurrentPage <> "" Then
            'Check if we can return the page, or if we are redirected
            NewTarget = PageID
            LeaveCurrentPage(NoValidate, NewTarget, NavType)
            ' IDs are compared ignoring case and surrounding spaces, so "Next" and " next" do not
            ' count as a redirect.
            If Trim(LCase(PageID)) <> Trim(LCase(NewTarget)) Then
                'Yes, we have been redirected.
                PageID = NewTarget
                MyResult = False
                'Check for cancel
                If NewTarget = "" Then Return False
            End If
        End If

        'Disable or enable the UI
        DisableEnableUI(False)

        'Reset the access to all buttons, they will reset themselves
        mBackEnabled = False
        ' Cleared here; the new page sets them again through the SetButtonState calls during
        ' EnterPage.
        mNextEnabled = False
        mHelpEnabled = False
        mFinalStep = False

        'Create and load the new page if it doesn't already exist
        If Not PrepareNewPage(PageID) Then Throw New ApplicationException("Unable to load page (""" & PageID & """)")

        'Display the page
        MyPage = CType(mCachedPages.Item(PageID), WizardPage)
        ' NavigdateTo may rewrite NewTarget to redirect. At this point the page is cached and
        ' loaded but not yet attached.
        NewTarget = PageID
        MyPage.NavigdateTo(mLastPage, NewTarget, NavType)
        If Trim(LCase(PageID)) <> Trim(LCase(NewTarget)) Then
            'No just a notification, we have been redirected.
            Return GotoPage(NewTarget, NoValidate, NavType)
        Else
            ' The page is added hidden and stays hidden until SetPageLayout, called from
            ' EnterPage, positions it and sets Visible.
            HostForm.Controls.Add(MyPage)
            MyIndex = HostForm.Controls.IndexOf(MyPage)
            With HostForm.Controls.Item(MyIndex)
                .Visible = False
            End With
            HostForm.PageControl = CType(HostForm.Controls(MyIndex), WizardPage)
            ' Set only once the page is attached, so a non-empty ID always has a page for
            ' LeaveCurrentPage.
            mCurrentPage = PageID

            'Load Caption and Help settings for the Back/Next/Help/Cancel buttons
            With HostForm
                ' Defaults are restored before EnterPage, so a page's own SetFinalStep or
                ' SetButtonStateHelp wins. Cancel is re-enabled because DisableEnableUI(False)
                ' above turned it off.
                .cmdBack.Text = "< Back"
                .cmdFwd.Text = "Next >"
                .cmdHelp.Visible = False
                .cmdCancel.Enabled = True
            End With

            'Send messages to the page
            MyPage.BeforeEnterPage(NavType)
            MyPage.EnterPage(NavType)

            'Return
            Return True
        End If
    End Function
    ''' <summary>
    ''' "@" marks finish. A page returns it from NextPage; on the final step its NavigdateFrom may
    ''' swap it for a page ID to redirect, or for empty to refuse.
    ''' </summary>
    Public Sub GoNext()
        Dim NewPage As String
        Dim Result As Boolean

        'Check for the final step
        If mFinalStep Then
            'Final step -> finish or redirect
            NewPage = "@"
            ' Returns False when the target ends up empty, and the page then stays in place.
            Result = LeaveCurrentPage(False, NewPage, WizardNavigationDirections.Finish)
            If Not Result Then Exit Sub
            If NewPage <> "@" Then
                ' NoValidate is True because the page has already been left.
                GotoPage(NewPage, True, WizardNavigationDirections.Forwards)
            Else
                ' The last page has already been removed from the host when OnFinish runs.
                OnFinish()
                HostForm.Hide()
            End If
        Else
            'Not the final step
            If HostForm.PageControl Is Nothing Then Throw New ApplicationException("Cannot call ""Next"" command if no active page")
            ' NewPage starts as Nothing, which compares equal to "", so a page that sets nothing
            ' rejects Next.
            HostForm.PageControl.NextPage(NewPage)
            If NewPage = "" Then
                'Page has rejected the request
                Exit Sub
            ElseIf NewPage = "@" Then
                'Page has approved the request and issued a finish command
                mFinalStep = True
                ' Re-enters through the final-step branch above.
                GoNext()
            Else
                'Page is asking to go to another page
                GotoPage(NewPage, False, WizardNavigationDirections.Forwards)
            End If
        End If
    End Sub
    Public Sub GoPrevious()
        Dim NewPage As String
        ' PageControl is Nothing only between leaving one page and showing the next.
        If HostForm.PageControl Is Nothing Then
            'Assume that LastPageDisplayed contains the last page to show
            NewPage = mLastPage
        Else
            'Let the page decide which page to show
            HostForm.PageControl.PreviousPage(NewPage)
        End If
        ' GotoPage throws on an empty ID, so Back must stay disabled on a page that has no
        ' previous page.
        GotoPage(NewPage, False, WizardNavigationDirections.Backwards)
    End Sub
    Public Sub DoHelp()
        If Not HostForm.PageControl Is Nothing Then
            HostForm.PageControl.ShowHelp()
        End If
    End Sub
    ''' <summary>
    ''' BeforeCancel may veto. Otherwise the page gets NavigdateFrom with Force set and an empty
    ''' target, so it cannot redirect.
    ''' </summary>
    Public Sub DoCancel()
        'Check if the current page cancels the wizard
        If Not BeforeCancel() Then Exit Sub

        'Destroy the last page
        LeaveCurrentPage(True, "", WizardNavigationDirections.Finish)

        'Raise the cancel event
        OnCancel()

        'Hide the wizard
        HostForm.Hide()
    End Sub

    'Level 1 functions
    Public Sub DisableEnableUI(ByVal Enable As Boolean)
        'Disable or enable the UI
        If Not HostForm.PageControl Is Nothing Then HostForm.PageControl.DisableEnableUI(Enable)
        With HostForm
            ' Back and Next come on only when the UI is enabled and the page asked for them. Help
            ' toggles Visible rather than Enabled.
            .cmdBack.Enabled = Enable And mBackEnabled
            .cmdCancel.Enabled = Enable
            .cmdFwd.Enabled = Enable And mNextEnabled
            .cmdHelp.Visible = Enable And mHelpEnabled
        End With
    End Sub

    'Level 2 functions
    'Button access functions
    Public Sub SetButtonStateNext(ByVal Enabled As Boolean)
        ' Remembered so DisableEnableUI(True) can restore it.
        mNextEnabled = Enabled
        HostForm.cmdFwd.Enabled = Enabled
    End Sub
    Public Sub SetButtonStateBack(ByVal Enabled As Boolean)
        mBackEnabled = Enabled
        HostForm.cmdBack.Enabled = Enabled
    End Sub
    Public Sub SetButtonStateHelp(ByVal Enabled As Boolean)
        mHelpEnabled = Enabled
        HostForm.cmdHelp.Visible = Enabled
    End Sub
    Public Sub SetFinalStep(ByVal IsFinalStep As Boolean)
        mFinalStep = IsFinalStep
        If IsFinalStep Then
            ' Setting the final step also enables Next so Finish can be pressed. Clearing it
            ' leaves Next as it was.
            HostForm.cmdFwd.Text = "Finish"
        Else
            HostForm.cmdFwd.Text = "Next >"
        End If
        If IsFinalStep Then SetButtonStateNext(True)
    End Sub

    'Page adornement functions
    Public Sub SetHeader(ByVal Title As String, ByVal SubTitle As String)
        'Set the info in the current page
        With HostForm
            ' Written to both the header and summary labels, so whichever layout is showing
            ' displays the text.
            .lblHeader.Text = Title
            .lblSubHeader.Text = SubTitle
            .lblSummaryTitle.Text = Title
            .lblSummaryDesc.Text = SubTitle
        End With
    End Sub
    ''' <summary>
    ''' Throws with no active page. With a 58-pixel header, Normal gives Top 60 and Height 253.
    ''' SummaryExt gives Top 160 and Height 153. Summary hides the page; Custom keeps the full 313.
    ''' </summary>
    Public Sub SetPageLayout(ByVal PageStyle As WizardPageStyles)
        With HostForm
            If .PageControl Is Nothing Then Throw New ApplicationException("Cannot call ""SetPageLayout"" command if no active page")

            'Resize the page control
            With .PageControl
                ' Reset on every call so the += and -= below never pile up when the layout is set
                ' twice.
                .Left = 0
                .Top = 0
                .Width = HostForm.ClientSize.Width
                .Height = Wizard.LargeClientHeight
                .Visible = True
            End With

            mPageStyle = PageStyle

            'Remove any watermarks
            .panWatermark.BackgroundImage = Nothing
            .panWatermark.Visible = False
            .picSummary.Visible = False

            'Now change the page layout
            If PageStyle = WizardPageStyles.Normal Then
                'Show the header
                .picHeader.Visible = True
                'Slide down the page control
                With .PageControl
                    .Top += HostForm.picHeader.Height + 2
                End With
                'Resize the page control
                With .PageControl
                    .Height -= HostForm.picHeader.Height + 2
                End With
            Else
                'Hide the header
                .picHeader.Visible = False
            End If

            If PageStyle = WizardPageStyles.Summary Then
                'Show the watermark
                .panWatermark.Visible = True
                .picSummary.Visible = True
                .picSummary.Height = .panWatermark.Height
                'Hide the page control
                .PageControl.Visible = False
                'Done
            End If
            If PageStyle = WizardPageStyles.SummaryExt Then
                'Show the watermark
                .panWatermark.Visible = True
                .picSummary.Visible = True
                .picSummary.Height = SmallClientHeight
                'Resize the page control
                .PageControl.Left = .picSummary.Left
                .PageControl.Width = .picSummary.Width
                'Slide down the page control
                With .PageControl
                    .Top += SmallClientHeight
                End With
                'Resize the page control
                With .PageControl
                    .Height -= SmallClientHeight
                End With
                'Done
            End If

            'Set default caption
            .lblHeader.Text = Title
            .lblSubHeader.Text = Title
        End With
    End Sub
    Public Sub SetWatermark(ByRef Picture As Image)
        ' Only the Summary and SummaryExt layouts show the watermark panel.
        If mPageStyle <> WizardPageStyles.Summary AndAlso mPageStyle <> WizardPageStyles.SummaryExt Then Throw New ApplicationException("Tried to set watermark with a page style that does not allow watermarks")
        HostForm.panWatermark.BackgroundImage = Picture
    End Sub

    'Level -1: External properties
    Public ReadOnly Property LastPageDisplayed() As String
        Get
            Return mLastPage
        End Get
    End Property
    Public Overridable ReadOnly Property Title() As String
        Get
            Return "Wizard"
        End Get
    End Property

    'Level 0: Internal functions
    Protected Overridable Function BeforeCancel() As Boolean
        ' Returning False keeps the wizard open.
        Return (MsgBox("Are you sure you want to cancel this wizard?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Cancel wizard") = MsgBoxResult.Yes)
    End Function
    Protected Overridable Sub OnCancel()
        'Not implemented by default
    End Sub
    Protected Overridable Sub OnFinish()
        'Not implemented by default
    End Sub
    ''' <summary>
    ''' Requires an active page. Returns True only once the page is removed; False means the target
    ''' ended empty. With Force, the page's change of target is ignored.
    ''' </summary>
    Private Function LeaveCurrentPage(ByVal Force As Boolean, ByRef NewTarget As String, ByVal NavType As WizardNavigationDirections) As Boolean
        Dim LocalNewTarget As String

        'Initialize the variables
        With HostForm.PageControl
            LocalNewTarget = NewTarget

            'Notify that we are leaving the page, we let the current page respond via the LocalNewTarget variable
            .NavigdateFrom(LocalNewTarget, Force, NavType)

            'Now check if the page has allowed navigation
            If Not Force Then NewTarget = LocalNewTarget

            'Check for a refusal; a forced leave always goes on
            If NewTarget = "" And Not Force Then Exit Function

            'Destroy the page
            .LeavePage()
        End With
        ' Removed from the form but kept in the cache, so the same instance is reused on the next
        ' visit.
        HostForm.Controls.Remove(HostForm.PageControl)
        HostForm.PageControl = Nothing

        'Save the current page ID to the history
        mLastPage = mCurrentPage

        'Clear the current page ID to allow another page to load
        mCurrentPage = ""

        'Allow other page to continue to load
        Return True
    End Function
    ''' <summary>
    ''' Returns False when CreatePage gives Nothing, which makes GotoPage throw. LoadPage runs once
    ''' per cached page, not on every visit.
    ''' </summary>
    Private Function PrepareNewPage(ByVal PageID As String) As Boolean
        Dim NewPage As WizardPage
        ' Collection.Item throws ArgumentException for a missing key; that is the cache-miss path.
        Try
            'Attempt to load the page from the cache
            NewPage = CType(mCachedPages.Item(PageID), WizardPage)
        Catch ex As ArgumentException
            'Not found in the cache, it must be created
            'Create the page
            NewPage = CreatePage(PageID)
            If NewPage Is Nothing Then Exit Function
            'Cache the page
            mCachedPages.Add(NewPage, PageID)
            'Set a reference to the parent wizard object
            NewPage.ParentWizard = Me
            'Send a message to the page to initialize itself
            NewPage.LoadPage(PageID)
        End Try
        Return True
    End Function
    Private Function FinishWizard() As Boolean
        OnFinish()
        'Done
    End Function

    'Level -1: Page Factory
    'Must be implemented in subclasses
    Protected MustOverride Function CreatePage(ByVal PageID As String) As WizardPage
End Class
