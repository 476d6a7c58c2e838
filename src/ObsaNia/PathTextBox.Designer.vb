Partial Class PathTextBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Private WithEvents cmdBrowse As System.Windows.Forms.Button
    Private WithEvents txtPath As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtPath
        '
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(96, 20)
        Me.txtPath.TabIndex = 0
        Me.txtPath.Text = "<Path>"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.Location = New System.Drawing.Point(112, 0)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(26, 24)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "..."
        '
        'PathTextBox
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdBrowse, Me.txtPath})
        Me.Name = "PathTextBox"
        Me.Size = New System.Drawing.Size(200, 48)
        Me.ResumeLayout(False)

    End Sub
End Class
