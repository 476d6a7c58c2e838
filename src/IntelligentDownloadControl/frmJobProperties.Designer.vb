Partial Class frmJobProperties
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents cmbPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblFiles As System.Windows.Forms.Label
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lstFiles As System.Windows.Forms.ListBox
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents txtPath As ObsaNia.PathTextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblPriority = New System.Windows.Forms.Label
        Me.cmbPriority = New System.Windows.Forms.ComboBox
        Me.lblFiles = New System.Windows.Forms.Label
        Me.txtURL = New System.Windows.Forms.TextBox
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.lstFiles = New System.Windows.Forms.ListBox
        Me.lblPath = New System.Windows.Forms.Label
        Me.txtPath = New ObsaNia.PathTextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 11)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(88, 16)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(104, 8)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(304, 20)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = "New download"
        '
        'lblPriority
        '
        Me.lblPriority.Location = New System.Drawing.Point(8, 39)
        Me.lblPriority.Name = "lblPriority"
        Me.lblPriority.Size = New System.Drawing.Size(88, 16)
        Me.lblPriority.TabIndex = 2
        Me.lblPriority.Text = "Priority:"
        '
        'cmbPriority
        '
        Me.cmbPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPriority.Items.AddRange(New Object() {"Force transfer", "High", "Medium", "Low"})
        Me.cmbPriority.Location = New System.Drawing.Point(104, 36)
        Me.cmbPriority.Name = "cmbPriority"
        Me.cmbPriority.Size = New System.Drawing.Size(152, 21)
        Me.cmbPriority.TabIndex = 3
        '
        'lblFiles
        '
        Me.lblFiles.Location = New System.Drawing.Point(8, 67)
        Me.lblFiles.Name = "lblFiles"
        Me.lblFiles.Size = New System.Drawing.Size(88, 16)
        Me.lblFiles.TabIndex = 4
        Me.lblFiles.Text = "URLs:"
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(104, 64)
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(240, 20)
        Me.txtURL.TabIndex = 5
        Me.txtURL.Text = ""
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(352, 62)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(56, 24)
        Me.cmdAdd.TabIndex = 6
        Me.cmdAdd.Text = "Add"
        '
        'lstFiles
        '
        Me.lstFiles.Location = New System.Drawing.Point(104, 92)
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.Size = New System.Drawing.Size(304, 82)
        Me.lstFiles.TabIndex = 7
        '
        'lblPath
        '
        Me.lblPath.Location = New System.Drawing.Point(8, 187)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(88, 16)
        Me.lblPath.TabIndex = 8
        Me.lblPath.Text = "Save to folder:"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(104, 184)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(304, 24)
        Me.txtPath.TabIndex = 9
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(232, 220)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(84, 24)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(324, 220)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 24)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        '
        'frmJobProperties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(416, 252)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdCancel, Me.cmdOK, Me.txtPath, Me.lblPath, Me.lstFiles, Me.cmdAdd, Me.txtURL, Me.lblFiles, Me.cmbPriority, Me.lblPriority, Me.txtName, Me.lblName})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmJobProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add job"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
