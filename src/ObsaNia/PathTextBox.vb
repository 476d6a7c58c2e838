' A user control that pairs a path text box with a browse button, which opens a folder picker.
' Text, colour, AllowDrop and font settings are passed through to the two inner controls, so the
' control keeps no path state of its own. FitSize lays out both controls whenever the control or
' the text box changes size. Every change to the text box's text raises PathChanged, whether the
' text is typed, set through Text or picked with the button.
Option Explicit On
Option Strict On

Public Class PathTextBox
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Overrides Property Text() As String
        Get
            Return txtPath.Text
        End Get
        Set(ByVal Value As String)
            txtPath.Text = Value
        End Set
    End Property
    Public Property TextboxBackColor() As System.Drawing.Color
        Get
            Return txtPath.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            txtPath.BackColor = Value
        End Set
    End Property
    Public Property TextboxForeColor() As System.Drawing.Color
        Get
            Return txtPath.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            txtPath.ForeColor = Value
        End Set
    End Property
    Public Property ButtonBackColor() As System.Drawing.Color
        Get
            Return cmdBrowse.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            cmdBrowse.BackColor = Value
        End Set
    End Property
    Public Property ButtonForeColor() As System.Drawing.Color
        Get
            Return cmdBrowse.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            cmdBrowse.ForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens the picker at the desktop, limited to file-system folders. On Cancel the text stays as
    ''' it was; otherwise the new path goes into the text box, and its TextChanged handler then
    ''' raises PathChanged.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim BFF As New BrowseForFolder
        With BFF
            .Description = "Please select a folder:"
            .StartPath = BrowseForFolder.Locations.Desktop
            .Style = BrowseForFolder.Styles.RestrictToFilesystem
            If .ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
            txtPath.Text = .Path
        End With
    End Sub

    ''' <summary>
    ''' Makes the control exactly as tall as the text box and splits the width between the two
    ''' controls. With a control width of 200 and a 24-pixel button, the text box spans 0 to 176 and
    ''' the button starts at 176, as tall as the control.
    ''' </summary>
    Private Sub FitSize()
        Dim SavedH As Integer = txtPath.Height
        Height = SavedH
        With txtPath
            .Location = New Point(0, 0)
            .Width = Width - cmdBrowse.Width
        End With
        With cmdBrowse
            .Left = txtPath.Left + txtPath.Width
            .Top = 0
            .Height = Height
        End With
    End Sub

    Public Event PathChanged()
    ''' <summary>
    ''' This handler and the text box's SizeChanged handler both call FitSize, so a font change that
    ''' alters the text box height also resizes the whole control.
    ''' </summary>
    Private Sub PathTextBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        FitSize()
    End Sub
    Private Sub txtPath_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPath.SizeChanged
        FitSize()
    End Sub

    Public Overrides Property AllowDrop() As Boolean
        Get
            Return txtPath.AllowDrop
        End Get
        Set(ByVal Value As Boolean)
            txtPath.AllowDrop = Value
        End Set
    End Property

    ''' <summary>
    ''' The button keeps the control's font style with bold added, while the text box takes the font
    ''' unchanged.
    ''' </summary>
    Private Sub PathTextBox_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        txtPath.Font = Font
        cmdBrowse.Font = New System.Drawing.Font(Font, Font.Style Or FontStyle.Bold)
    End Sub

    Private Sub txtPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPath.TextChanged
        RaiseEvent PathChanged()
    End Sub
End Class
