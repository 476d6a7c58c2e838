Partial Friend Class frmPassword
    Inherits ObsaNia.frmInputBox

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(208, 60)
        Me.cmdCancel.Visible = True
        '
        'txtInput
        '
        Me.txtInput.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtInput.Location = New System.Drawing.Point(8, 32)
        Me.txtInput.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtInput.Visible = True
        '
        'lblPrompt
        '
        Me.lblPrompt.Size = New System.Drawing.Size(288, 16)
        Me.lblPrompt.Text = "Please enter the required password:"
        Me.lblPrompt.Visible = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(112, 60)
        Me.cmdOK.Visible = True
        '
        'frmPassword
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(308, 92)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdCancel, Me.cmdOK, Me.txtInput, Me.lblPrompt})
        Me.Name = "frmPassword"
        Me.Prompt = "Please enter the required password:"
        Me.Text = "Enter password"
        Me.ResumeLayout(False)

    End Sub

End Class
