Option Strict On
Option Explicit On

Imports System.Windows.Forms

''' <summary>
''' Base for all pages. The wizard caches each instance, so fields persist across visits.
''' </summary>
Public Class WizardPage
    ''' <summary>
    ''' This page's own back target. It is kept on a Backwards arrival, so stepping back twice walks
    ''' the chain instead of bouncing between two pages.
    ''' </summary>
    Private mLastPage As String

    Protected Friend ParentWizard As Wizard
    Protected DefaultNextPage As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Friend Overridable Sub LoadPage(ByVal MyPageID As String)
        'Base implementation: do nothing
    End Sub
    ''' <summary>
    ''' Records the previous page on every non-Backwards arrival. Back is enabled only when one is
    ''' known, so the first page shown has none.
    ''' </summary>
    Friend Sub BeforeEnterPage(ByVal NavType As Wizard.WizardNavigationDirections)
        'Base implementation: don't allow people to go back after jump
        If NavType <> Wizard.WizardNavigationDirections.Backwards Then
            mLastPage = ParentWizard.LastPageDisplayed
        End If
        'Determine if we have a page below us to go back to
        'Allow use to go back to the page we came from
        If mLastPage <> "" Then ParentWizard.SetButtonStateBack(True)
    End Sub
    ''' <summary>
    ''' Overrides that pick another style must call SetPageLayout before SetHeader, because
    ''' SetPageLayout resets the header.
    ''' </summary>
    Protected Friend Overridable Sub EnterPage(ByVal NavType As Wizard.WizardNavigationDirections)
        'Base implementation:
        'Restore the page layout
        ParentWizard.SetPageLayout(Wizard.WizardPageStyles.Normal)
        'Set the header to the name of the page
        ParentWizard.SetHeader(MyBase.Name, "")
    End Sub
    Protected Friend Overridable Sub LeavePage()
        'Base implementation: do nothing
    End Sub
    Protected Friend Overridable Sub NavigdateTo(ByVal ComingFrom As String, ByRef RedirectTo As String, ByVal NavType As Wizard.WizardNavigationDirections)
        'Base implementation: do nothing
    End Sub
    Protected Friend Overridable Sub NavigdateFrom(ByRef NewTarget As String, ByVal Force As Boolean, ByVal NavType As Wizard.WizardNavigationDirections)
        'Base implementation: do nothing
    End Sub
    Protected Friend Overridable Sub DisableEnableUI(ByVal Enable As Boolean)
        'Base implementation: disable or enable controls on the page
        'NOTE: Originally, the boolean parameter was "WorkingMode", and the behavior was opposite.
        'To avoid compatiblity problems, we just reversed the boolean values in the code.
        Dim MyCtrl As Control
        ' Covers only direct child controls. A control that throws is skipped so the rest are
        ' still set.
        For Each MyCtrl In Me.Controls
            Try
                MyCtrl.Enabled = Enable
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' An empty ID rejects Next; "@" finishes.
    ''' </summary>
    Protected Friend Overridable Sub NextPage(ByRef PageID As String)
        'Asks the page which page to display next
        'Base implementation: send back the value that was sent to SetButtonStateNext
        PageID = DefaultNextPage
    End Sub
    Protected Friend Overridable Sub PreviousPage(ByRef PageID As String)
        'Asks the page which page to display previously
        'Base implementation: go back to the last page in the history
        PageID = mLastPage
    End Sub
    ''' <summary>
    ''' Reachable only while SetButtonStateHelp(True) keeps Help visible.
    ''' </summary>
    Protected Friend Overridable Sub ShowHelp()
        'The user has requested help
        'Base implementation: no help available
        '(Must be overridden when SetButtonStateHelp (from Wizard class) is called with "True")
        MsgBox("No help is available on this topic.", MsgBoxStyle.Information, ParentWizard.Title)
    End Sub

    Protected Function GetGlobalVar(ByVal VarName As String, Optional ByVal DefVal As String = "") As Object
        ' ParentWizard is set only after the wizard caches the page; before that nothing is read
        ' or stored.
        If ParentWizard Is Nothing Then
            'Design-time stuff
            Return Nothing
        Else
            Return ParentWizard.GlobalVars.GetVal(VarName, DefVal)
        End If
    End Function
    Protected Sub SetGlobalVar(ByVal VarName As String, ByVal VarVal As String)
        If ParentWizard Is Nothing Then
            'Design-time stuff
        Else
            ParentWizard.GlobalVars.SetVal(VarName, VarVal)
        End If
    End Sub
End Class
