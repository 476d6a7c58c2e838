''' <summary>
''' The "Add job..." dialog. After OK, frmMain reads the name, the priority index (0 to 3:
''' Foreground, High, Normal, Low), the URLs in lstFiles and the destination folder.
''' </summary>
Public Class frmJobProperties

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        cmbPriority.SelectedIndex = 2
        txtPath.Text = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        If txtURL.Text.Trim() = "" Then Exit Sub
        lstFiles.Items.Add(txtURL.Text.Trim())
        txtURL.Text = ""
    End Sub

End Class
