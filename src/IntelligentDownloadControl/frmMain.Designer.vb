Partial Class frmMain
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
    Friend WithEvents colJobTransferred As System.Windows.Forms.ColumnHeader
    Friend WithEvents colJobFiles As System.Windows.Forms.ColumnHeader
    Friend WithEvents colJobCreated As System.Windows.Forms.ColumnHeader
    Friend WithEvents colJobModified As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuJobErrorDetails As System.Windows.Forms.MenuItem
    Friend WithEvents colJobPriority As System.Windows.Forms.ColumnHeader
    Friend WithEvents colJobStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents colJobName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFileTransferred As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFileProgress As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFileLocalName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFileRemoteURL As System.Windows.Forms.ColumnHeader
    Friend WithEvents grpJobs As System.Windows.Forms.GroupBox
    Friend WithEvents lsvJobs As System.Windows.Forms.ListView
    Friend WithEvents mnuJobPriorityForeground As System.Windows.Forms.MenuItem
    Friend WithEvents grpFiles As System.Windows.Forms.GroupBox
    Friend WithEvents lsvFiles As System.Windows.Forms.ListView
    Friend WithEvents mnuJobs As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuJobAdd As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJobCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJobPriorityLow As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJobSuspendResume As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJobPriotity As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJobPriorityNormal As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJobPriorityHigh As System.Windows.Forms.MenuItem
    Friend WithEvents tmrUpdate As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.grpJobs = New System.Windows.Forms.GroupBox
        Me.lsvJobs = New System.Windows.Forms.ListView
        Me.colJobName = New System.Windows.Forms.ColumnHeader
        Me.colJobStatus = New System.Windows.Forms.ColumnHeader
        Me.colJobPriority = New System.Windows.Forms.ColumnHeader
        Me.colJobFiles = New System.Windows.Forms.ColumnHeader
        Me.colJobTransferred = New System.Windows.Forms.ColumnHeader
        Me.colJobCreated = New System.Windows.Forms.ColumnHeader
        Me.colJobModified = New System.Windows.Forms.ColumnHeader
        Me.mnuJobs = New System.Windows.Forms.ContextMenu
        Me.mnuJobAdd = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuJobSuspendResume = New System.Windows.Forms.MenuItem
        Me.mnuJobPriotity = New System.Windows.Forms.MenuItem
        Me.mnuJobPriorityHigh = New System.Windows.Forms.MenuItem
        Me.mnuJobPriorityNormal = New System.Windows.Forms.MenuItem
        Me.mnuJobPriorityLow = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.mnuJobPriorityForeground = New System.Windows.Forms.MenuItem
        Me.mnuJobErrorDetails = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuJobCancel = New System.Windows.Forms.MenuItem
        Me.grpFiles = New System.Windows.Forms.GroupBox
        Me.lsvFiles = New System.Windows.Forms.ListView
        Me.colFileRemoteURL = New System.Windows.Forms.ColumnHeader
        Me.colFileLocalName = New System.Windows.Forms.ColumnHeader
        Me.colFileProgress = New System.Windows.Forms.ColumnHeader
        Me.colFileTransferred = New System.Windows.Forms.ColumnHeader
        Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.grpJobs.SuspendLayout()
        Me.grpFiles.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpJobs
        '
        Me.grpJobs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpJobs.Controls.AddRange(New System.Windows.Forms.Control() {Me.lsvJobs})
        Me.grpJobs.Location = New System.Drawing.Point(8, 8)
        Me.grpJobs.Name = "grpJobs"
        Me.grpJobs.Size = New System.Drawing.Size(632, 288)
        Me.grpJobs.TabIndex = 0
        Me.grpJobs.TabStop = False
        Me.grpJobs.Text = "Jobs"
        '
        'lsvJobs
        '
        Me.lsvJobs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lsvJobs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colJobName, Me.colJobStatus, Me.colJobPriority, Me.colJobFiles, Me.colJobTransferred, Me.colJobCreated, Me.colJobModified})
        Me.lsvJobs.ContextMenu = Me.mnuJobs
        Me.lsvJobs.FullRowSelect = True
        Me.lsvJobs.Location = New System.Drawing.Point(8, 16)
        Me.lsvJobs.Name = "lsvJobs"
        Me.lsvJobs.Size = New System.Drawing.Size(616, 264)
        Me.lsvJobs.TabIndex = 0
        Me.lsvJobs.View = System.Windows.Forms.View.Details
        '
        'colJobName
        '
        Me.colJobName.Text = "Name"
        Me.colJobName.Width = 100
        '
        'colJobStatus
        '
        Me.colJobStatus.Text = "Status"
        Me.colJobStatus.Width = 100
        '
        'colJobPriority
        '
        Me.colJobPriority.Text = "Priority"
        '
        'colJobFiles
        '
        Me.colJobFiles.Text = "Files"
        '
        'colJobTransferred
        '
        Me.colJobTransferred.Text = "Transferred"
        Me.colJobTransferred.Width = 100
        '
        'colJobCreated
        '
        Me.colJobCreated.Text = "Created"
        Me.colJobCreated.Width = 90
        '
        'colJobModified
        '
        Me.colJobModified.Text = "Last transfer"
        Me.colJobModified.Width = 90
        '
        'mnuJobs
        '
        Me.mnuJobs.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuJobAdd, Me.MenuItem2, Me.mnuJobSuspendResume, Me.mnuJobPriotity, Me.mnuJobErrorDetails, Me.MenuItem4, Me.mnuJobCancel})
        '
        'mnuJobAdd
        '
        Me.mnuJobAdd.Index = 0
        Me.mnuJobAdd.Text = "Add job..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'mnuJobSuspendResume
        '
        Me.mnuJobSuspendResume.Index = 2
        Me.mnuJobSuspendResume.Text = "Pause"
        '
        'mnuJobPriotity
        '
        Me.mnuJobPriotity.Index = 3
        Me.mnuJobPriotity.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuJobPriorityHigh, Me.mnuJobPriorityNormal, Me.mnuJobPriorityLow, Me.MenuItem10, Me.mnuJobPriorityForeground})
        Me.mnuJobPriotity.Text = "Priority"
        '
        'mnuJobPriorityHigh
        '
        Me.mnuJobPriorityHigh.Index = 0
        Me.mnuJobPriorityHigh.RadioCheck = True
        Me.mnuJobPriorityHigh.Text = "High"
        '
        'mnuJobPriorityNormal
        '
        Me.mnuJobPriorityNormal.Index = 1
        Me.mnuJobPriorityNormal.RadioCheck = True
        Me.mnuJobPriorityNormal.Text = "Medium"
        '
        'mnuJobPriorityLow
        '
        Me.mnuJobPriorityLow.Index = 2
        Me.mnuJobPriorityLow.RadioCheck = True
        Me.mnuJobPriorityLow.Text = "Low"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 3
        Me.MenuItem10.Text = "-"
        '
        'mnuJobPriorityForeground
        '
        Me.mnuJobPriorityForeground.Index = 4
        Me.mnuJobPriorityForeground.RadioCheck = True
        Me.mnuJobPriorityForeground.Text = "Force transfer"
        '
        'mnuJobErrorDetails
        '
        Me.mnuJobErrorDetails.Index = 4
        Me.mnuJobErrorDetails.Text = "Error Details"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 5
        Me.MenuItem4.Text = "-"
        '
        'mnuJobCancel
        '
        Me.mnuJobCancel.Index = 6
        Me.mnuJobCancel.Text = "Remove"
        '
        'grpFiles
        '
        Me.grpFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFiles.Controls.AddRange(New System.Windows.Forms.Control() {Me.lsvFiles})
        Me.grpFiles.Location = New System.Drawing.Point(8, 200)
        Me.grpFiles.Name = "grpFiles"
        Me.grpFiles.Size = New System.Drawing.Size(632, 96)
        Me.grpFiles.TabIndex = 1
        Me.grpFiles.TabStop = False
        Me.grpFiles.Text = "Files"
        Me.grpFiles.Visible = False
        '
        'lsvFiles
        '
        Me.lsvFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lsvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFileRemoteURL, Me.colFileLocalName, Me.colFileProgress, Me.colFileTransferred})
        Me.lsvFiles.FullRowSelect = True
        Me.lsvFiles.Location = New System.Drawing.Point(8, 16)
        Me.lsvFiles.Name = "lsvFiles"
        Me.lsvFiles.Size = New System.Drawing.Size(616, 72)
        Me.lsvFiles.TabIndex = 0
        Me.lsvFiles.View = System.Windows.Forms.View.Details
        '
        'colFileRemoteURL
        '
        Me.colFileRemoteURL.Text = "URL"
        Me.colFileRemoteURL.Width = 200
        '
        'colFileLocalName
        '
        Me.colFileLocalName.Text = "Local file"
        Me.colFileLocalName.Width = 200
        '
        'colFileProgress
        '
        Me.colFileProgress.Text = "Progress"
        '
        'colFileTransferred
        '
        Me.colFileTransferred.Text = "Transferred"
        Me.colFileTransferred.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colFileTransferred.Width = 100
        '
        'tmrUpdate
        '
        Me.tmrUpdate.Interval = 1000
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(648, 306)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpFiles, Me.grpJobs})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Intelligent Download Control"
        Me.grpJobs.ResumeLayout(False)
        Me.grpFiles.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
