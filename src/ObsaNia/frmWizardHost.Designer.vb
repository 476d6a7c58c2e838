<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizardHost
    Inherits System.Windows.Forms.Form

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.cmdUnknown = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdFwd = New System.Windows.Forms.Button
        Me.cmdBack = New System.Windows.Forms.Button
        Me.picHeader = New System.Windows.Forms.Panel
        Me.lblSubHeader = New System.Windows.Forms.Label
        Me.lblHeader = New System.Windows.Forms.Label
        Me.panWatermark = New System.Windows.Forms.Panel
        Me.picSummary = New System.Windows.Forms.Panel
        Me.lblSummaryTitle = New System.Windows.Forms.Label
        Me.lblSummaryDesc = New System.Windows.Forms.Label
        Me.picHeader.SuspendLayout()
        Me.picSummary.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdHelp
        '
        Me.cmdHelp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHelp.Location = New System.Drawing.Point(9, 327)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHelp.TabIndex = 9
        Me.cmdHelp.Text = "help"
        '
        'cmdUnknown
        '
        Me.cmdUnknown.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnknown.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnknown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnknown.Location = New System.Drawing.Point(165, 327)
        Me.cmdUnknown.Name = "cmdUnknown"
        Me.cmdUnknown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnknown.TabIndex = 8
        Me.cmdUnknown.Text = "Command1"
        Me.cmdUnknown.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(410, 327)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "cancel"
        '
        'cmdFwd
        '
        Me.cmdFwd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFwd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFwd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFwd.Location = New System.Drawing.Point(325, 327)
        Me.cmdFwd.Name = "cmdFwd"
        Me.cmdFwd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFwd.TabIndex = 6
        Me.cmdFwd.Text = "next step >"
        '
        'cmdBack
        '
        Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBack.Location = New System.Drawing.Point(250, 327)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBack.TabIndex = 5
        Me.cmdBack.Text = "< step back"
        '
        'picHeader
        '
        Me.picHeader.BackColor = System.Drawing.Color.White
        Me.picHeader.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSubHeader, Me.lblHeader})
        Me.picHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.picHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.picHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picHeader.Name = "picHeader"
        Me.picHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picHeader.Size = New System.Drawing.Size(495, 58)
        Me.picHeader.TabIndex = 10
        Me.picHeader.TabStop = True
        Me.picHeader.Visible = False
        '
        'lblSubHeader
        '
        Me.lblSubHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblSubHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSubHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSubHeader.Location = New System.Drawing.Point(43, 25)
        Me.lblSubHeader.Name = "lblSubHeader"
        Me.lblSubHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSubHeader.Size = New System.Drawing.Size(441, 27)
        Me.lblSubHeader.TabIndex = 8
        Me.lblSubHeader.Text = "Sample"
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHeader.Location = New System.Drawing.Point(22, 10)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHeader.Size = New System.Drawing.Size(463, 17)
        Me.lblHeader.TabIndex = 7
        Me.lblHeader.Text = "Sample"
        '
        'panWatermark
        '
        Me.panWatermark.AccessibleRole = System.Windows.Forms.AccessibleRole.Sound
        Me.panWatermark.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.panWatermark.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panWatermark.ForeColor = System.Drawing.Color.White
        Me.panWatermark.Location = New System.Drawing.Point(24, 128)
        Me.panWatermark.Name = "panWatermark"
        Me.panWatermark.Size = New System.Drawing.Size(64, 48)
        Me.panWatermark.TabIndex = 11
        Me.panWatermark.Visible = False
        '
        'picSummary
        '
        Me.picSummary.BackColor = System.Drawing.Color.White
        Me.picSummary.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSummaryTitle, Me.lblSummaryDesc})
        Me.picSummary.Cursor = System.Windows.Forms.Cursors.Default
        Me.picSummary.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picSummary.Location = New System.Drawing.Point(160, 8)
        Me.picSummary.Name = "picSummary"
        Me.picSummary.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picSummary.Size = New System.Drawing.Size(331, 313)
        Me.picSummary.TabIndex = 12
        Me.picSummary.TabStop = True
        Me.picSummary.Visible = False
        '
        'lblSummaryTitle
        '
        Me.lblSummaryTitle.BackColor = System.Drawing.Color.White
        Me.lblSummaryTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSummaryTitle.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummaryTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSummaryTitle.Location = New System.Drawing.Point(10, 16)
        Me.lblSummaryTitle.Name = "lblSummaryTitle"
        Me.lblSummaryTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSummaryTitle.Size = New System.Drawing.Size(305, 40)
        Me.lblSummaryTitle.TabIndex = 11
        Me.lblSummaryTitle.Text = "Welcome to the Sample Setup Wizard"
        '
        'lblSummaryDesc
        '
        Me.lblSummaryDesc.BackColor = System.Drawing.Color.White
        Me.lblSummaryDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSummaryDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSummaryDesc.Location = New System.Drawing.Point(10, 70)
        Me.lblSummaryDesc.Name = "lblSummaryDesc"
        Me.lblSummaryDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSummaryDesc.Size = New System.Drawing.Size(305, 233)
        Me.lblSummaryDesc.TabIndex = 10
        Me.lblSummaryDesc.Text = "About this wizard..."
        '
        'frmWizardHost
        '
        Me.AcceptButton = Me.cmdFwd
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(495, 361)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picSummary, Me.panWatermark, Me.picHeader, Me.cmdHelp, Me.cmdUnknown, Me.cmdCancel, Me.cmdFwd, Me.cmdBack})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWizardHost"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmWizardHost"
        Me.picHeader.ResumeLayout(False)
        Me.picSummary.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblSummaryDesc As System.Windows.Forms.Label
    Friend WithEvents cmdUnknown As System.Windows.Forms.Button
    Friend WithEvents cmdFwd As System.Windows.Forms.Button
    Friend WithEvents lblSummaryTitle As System.Windows.Forms.Label
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents panWatermark As System.Windows.Forms.Panel
    Friend WithEvents lblSubHeader As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents picSummary As System.Windows.Forms.Panel
    Friend WithEvents picHeader As System.Windows.Forms.Panel
End Class
