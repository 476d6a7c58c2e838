' Lists and controls the download jobs this program has queued with the Windows Background
' Intelligent Transfer Service, through the BITS wrapper imported from ObsaNia. A job is marked as
' ours by writing IDC_Sig into its Description when it is created. On each timer tick, UpdateJobs
' matches the manager's job list against mJobItems: tagged jobs not yet shown get a row, shown
' jobs are refreshed through UpdateJob, and rows whose job is gone are removed. Menu handlers find
' a job from the selected row through SelectedJob, then pause, resume, cancel, reprioritise or
' show its errors. mnuJobAdd_Click builds a new job from the frmJobProperties dialog.
Imports ObsaNia


Public Class frmMain

    ''' <summary>
    ''' UpdateJobs compares this text for exact equality, so jobs created under any other wording
    ''' stop being listed.
    ''' </summary>
    Public Const IDC_Sig As String = "This download was created with SeldeNia Intelligent Download Control."

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mBITS As BITS.Manager
    ''' <summary>
    ''' Maps each job ID to its row in lsvJobs, one entry per listed job. It is the only link from a
    ''' row back to its job.
    ''' </summary>
    Private mJobItems As Hashtable


    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' If either object cannot be created, the Catch runs before the timer is started, so
            ' no refresh ever runs against a missing manager.
            mBITS = New BITS.Manager
            mJobItems = New Hashtable
            tmrUpdate.Start()

        Catch ex As Exception
            MessageBox.Show("Unable to initialize BITS. " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lsvFiles.Enabled = False
            lsvJobs.Enabled = False

        End Try

    End Sub

    Private Sub UpdateJobs()
        Dim BI As BITS.Job
        Dim LI As ListViewItem
        ' This is a snapshot of the IDs shown on the last pass. Each ID seen again is removed from
        ' it, so whatever is left at the end belongs to a job the manager no longer lists, for
        ' example one that was cancelled.
        Dim JIC As ArrayList = New ArrayList(mJobItems.Keys)
        Dim i As Integer

        For Each BI In mBITS.Jobs(False)
            ' Filter out only those jobs used by this application

            If BI.Description = IDC_Sig Then
                If mJobItems.ContainsKey(BI.ID) Then
                    JIC.Remove(BI.ID)

                    UpdateJob(BI, mJobItems(BI.ID))
                    ' A job that reaches Transferred is completed on this tick, so finished files
                    ' are handed over without user action.
                    If BI.State = BITS.JobStates.Transferred Then CompleteJob(BI)
                Else
                    LI = New ListViewItem
                    mJobItems.Add(BI.ID, LI)
                    lsvJobs.Items.Add(LI)

                    ' A new ListViewItem already holds one subitem, its own text, so after this
                    ' loop it holds Columns.Count + 1. That makes every SubItems(i) that UpdateJob
                    ' writes exist.
                    For i = 0 To lsvJobs.Columns.Count - 1
                        LI.SubItems.Add("?")
                    Next
                    UpdateJob(BI, LI)
                End If
            End If
        Next

        ' These rows belong to jobs that vanished. Each one leaves both the ListView and
        ' mJobItems, so the two stay in step.
        For i = 0 To JIC.Count - 1
            LI = mJobItems(JIC.Item(i))
            lsvJobs.Items.Remove(LI)
            mJobItems.Remove(JIC.Item(i))
        Next

    End Sub

    Private Sub UpdateJob(ByVal J As BITS.Job, ByVal LI As ListViewItem)
        Dim P As BITS.JobProgressInfo = J.GetProgress
        Dim i, Progress As Integer
        Dim str As String
        Dim CH As ColumnHeader

        ' A nonzero total converts to True. For example, 512 of 2048 bytes gives 51200 / 2048 =
        ' 25. With a zero total, Progress stays 0.
        If P.BytesTotal Then Progress = CInt((P.BytesTransferred * 100) / P.BytesTotal)

        ' Columns are matched by reference, not by position, so reordering them keeps the right
        ' values in place. A cell is written only when its text changes.
        For i = 0 To lsvJobs.Columns.Count - 1

            CH = lsvJobs.Columns.Item(i)
            If CH Is colJobName Then
                LI.Text = J.DisplayName
            Else

                ' str
                If CH Is colJobStatus Then
                    str = GetJobStatusString(J.State)
                ElseIf CH Is colJobPriority Then
                    str = GetJobPriorityString(J.Priority)
                ElseIf CH Is colJobFiles Then
                    str = P.FilesTransferred.ToString & " / " & P.FilesTotal.ToString
                ElseIf CH Is colJobTransferred Then
                    ' Continuing the 512 of 2048 example, the cell reads "25%  (512 / 2048)
                    ' bytes". A total of -1 shows only "512 bytes", and a zero total shows "?
                    ' bytes".
                    If P.BytesTotal <> 0 And P.BytesTotal <> -1 Then
                        str = Progress.ToString & "%" & "  (" & P.BytesTransferred.ToString & " / " & P.BytesTotal.ToString & ")"
                    ElseIf P.BytesTotal = 0 Then
                        str = "?"
                    ElseIf P.BytesTotal = -1 Then
                        str = P.BytesTransferred.ToString
                    End If
                    str = str & " bytes"

                ElseIf CH Is colJobCreated Then
                    str = J.CreationTime.ToShortDateString() & " " & J.CreationTime.ToShortTimeString()
                ElseIf CH Is colJobModified Then
                    str = J.ModificationTime.ToShortDateString() & " " & J.ModificationTime.ToShortTimeString()
                Else
                    str = "?"
                End If

                ' Set
                If str <> LI.SubItems(i).Text Then LI.SubItems(i).Text = str
            End If

        Next

    End Sub

    ''' <summary>
    ''' Transferred is shown as "Completing" because UpdateJobs calls CompleteJob on the same tick.
    ''' Acknowledged is shown as "Completed".
    ''' </summary>
    Private Function GetJobStatusString(ByVal S As BITS.JobStates) As String

        Select Case S
            Case BITS.JobStates.Acknowledged
                GetJobStatusString = "Completed"

            Case BITS.JobStates.Cancelled
                GetJobStatusString = "Cancelled"

            Case BITS.JobStates.Connecting
                GetJobStatusString = "Connecting"

            Case BITS.JobStates.Error
                GetJobStatusString = "Error"

            Case BITS.JobStates.Queued
                GetJobStatusString = "On Queue"

            Case BITS.JobStates.Suspended
                GetJobStatusString = "Paused"

            Case BITS.JobStates.Transferred
                GetJobStatusString = "Completing"

            Case BITS.JobStates.Transferring
                GetJobStatusString = "Transferring"

            Case BITS.JobStates.TransientError
                GetJobStatusString = "Waiting"

            Case Else
                GetJobStatusString = "Unknown"

        End Select

    End Function

    ''' <summary>
    ''' Listed in the same order as the cmbPriority indices 0 to 3 used in mnuJobAdd_Click, with
    ''' Foreground shown as "Highest".
    ''' </summary>
    Private Function GetJobPriorityString(ByVal P As BITS.JobPriorities) As String

        Select Case P
            Case BITS.JobPriorities.Foreground
                GetJobPriorityString = "Highest"

            Case BITS.JobPriorities.High
                GetJobPriorityString = "High"

            Case BITS.JobPriorities.Normal
                GetJobPriorityString = "Normal"

            Case BITS.JobPriorities.Low
                GetJobPriorityString = "Low"

            Case Else
                GetJobPriorityString = "Unknown"

        End Select

    End Function

    Private Sub ShowError(ByVal Ex As Exception)

        ShowError(Ex.Message)

    End Sub

    Private Sub ShowError(ByVal Text As String)

        MessageBox.Show(Text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

    ''' <summary>
    ''' Searches mJobItems for the entry whose row is the first selected item. It returns Nothing
    ''' when no entry matches, and also when the lookup throws, which includes the case of no
    ''' selection. Handlers that use the result directly depend on their own Try to report a
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property SelectedJob() As BITS.Job
        Get
            ' Retrieve selected item from the ListView

            Dim LI As ListViewItem
            Dim DE As DictionaryEntry
            Dim E As IDictionaryEnumerator = mJobItems.GetEnumerator

            Do While E.MoveNext()
                DE = E.Current
                Try
                    LI = DE.Value

                    If LI Is lsvJobs.SelectedItems(0) Then
                        ' We found our selected job, retrieve it
                        Return mBITS.Job(DE.Key)
                    End If
                Catch ex As Exception
                    ' Most likely it's an invalid handle
                    Return Nothing
                End Try

            Loop
            ' Should never happen
            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' This runs from the timer tick as well, so a failure shows a message box rather than escaping
    ''' into the tick.
    ''' </summary>
    Private Sub CompleteJob(ByVal J As BITS.Job)

        Try
            J.Complete()

        Catch ex As Exception
            ShowError("Error completing job '" & J.DisplayName & "': " & ex.Message)

        End Try

    End Sub

    Private Sub mnuJobs_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuJobs.Popup

        ' With nothing selected, the items keep whatever enabled state the previous popup left
        ' them.
        If lsvJobs.SelectedItems.Count = 0 Then Exit Sub

        Dim M As Boolean

        ' True if more than one item is selected
        M = lsvJobs.SelectedItems.Count > 1

        ' Priority and pause/resume act through SelectedJob, which sees only the first selected
        ' row. For that reason they are turned off when more than one row is selected.
        mnuJobPriotity.Enabled = Not M
        mnuJobSuspendResume.Enabled = Not M
        mnuJobErrorDetails.Enabled = False

        If Not M Then

            Dim J As BITS.Job
            J = Me.SelectedJob
            If J Is Nothing Then Exit Sub

            ' Priorities
            mnuJobPriorityForeground.Checked = False
            mnuJobPriorityHigh.Checked = False
            mnuJobPriorityNormal.Checked = False
            mnuJobPriorityLow.Checked = False

            Select Case J.Priority
                Case BITS.JobPriorities.Foreground
                    mnuJobPriorityForeground.Checked = True
                Case BITS.JobPriorities.High
                    mnuJobPriorityHigh.Checked = True
                Case BITS.JobPriorities.Normal
                    mnuJobPriorityNormal.Checked = True
                Case BITS.JobPriorities.Low
                    mnuJobPriorityLow.Checked = True
            End Select

            ' Pause/Resume
            If J.State = BITS.JobStates.Suspended Then
                mnuJobSuspendResume.Text = "Resume"
            Else
                mnuJobSuspendResume.Text = "Pause"
            End If

            ' The error state overrides the settings above, leaving only the error details and
            ' cancel items usable.
            If J.State = BITS.JobStates.Error Then
                ' If an error occurred, disable suspending and enable the errors menu
                mnuJobPriotity.Enabled = False
                mnuJobSuspendResume.Enabled = False
                mnuJobErrorDetails.Enabled = True
            End If

        End If

    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdate.Tick
        ' The timer waits while a tick runs, so an error box that the tick shows is not shown
        ' again by the next tick.
        tmrUpdate.Stop()
        Try
            UpdateJobs()
        Finally
            tmrUpdate.Start()
        End Try
    End Sub

    Private Sub mnuJobAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuJobAdd.Click
        Dim frm As frmJobProperties
        Dim i As Integer
        Dim url As String
        Dim local As String
        Dim J As BITS.Job

        ' Stopping the timer keeps refreshes from running while the modal dialog is open and the
        ' job is being built. Every exit, including each Exit Sub, passes through the Finally that
        ' starts it again.
        tmrUpdate.Stop()

        Try
            frm = New frmJobProperties

            With frm
                If .ShowDialog() <> DialogResult.OK Then
                    Exit Sub
                End If

                Try
                    'Create job
                    J = mBITS.CreateJob(.txtName.Text)

                    ' Set properties
                    J.Description = IDC_Sig

                    ' Any other index, such as -1 for no choice, leaves the job's default priority
                    ' unchanged.
                    Select Case .cmbPriority.SelectedIndex
                        Case 0
                            J.Priority = BITS.JobPriorities.Foreground
                        Case 1
                            J.Priority = BITS.JobPriorities.High
                        Case 2
                            J.Priority = BITS.JobPriorities.Normal
                        Case 3
                            J.Priority = BITS.JobPriorities.Low

                    End Select

                    ' Configure proxy
                    J.ProxyUsage = BITS.ProxyUsages.Preconfig

                    ' Add files
                    For i = 0 To .lstFiles.Items.Count - 1
                        url = .lstFiles.Items.Item(i)
                        ' The local name is the text after the URL's last slash, so
                        ' ".../dir/a.zip" gives "a.zip". A URL ending in a slash yields an empty
                        ' name, which triggers the prompt below.
                        local = ToolsA.MakeValidFileName(IO.Path.GetFileName(url), "_", False)

                        ' This loop is to make sure that the file name is valid.
                        While local = ""
                            ' The prompt repeats while the answer is empty. A result of Nothing is
                            ' treated as the user cancelling.
                            local = ToolsE.ShowInputBox("Please enter a valid local file name for the URL """ & url & """:", "Valid file name required", local)
                            If local Is Nothing Then
                                ' If the user cancels the dialog, then cancel the job
                                J.Cancel()
                                ' Cancelling the job discards any files already added to it, so no
                                ' partial job is left behind.
                                Exit Sub
                            End If
                        End While
                        ' Each file is saved in the folder chosen in the dialog, under the name
                        ' found above.
                        J.AddFile(url, IO.Path.Combine(.txtPath.Text, local))
                    Next
                    ' Everything's set up, now resume (start) the job.
                    J.Resume()

                Catch ex As Exception

                    ' J is still Nothing if CreateJob itself threw, so only a job that was
                    ' actually created gets cancelled.
                    If Not J Is Nothing Then J.Cancel()

                    ShowError(ex)
                    Exit Sub
                End Try
            End With

        Finally
            If Not frm Is Nothing Then frm.Dispose()
            tmrUpdate.Start()

        End Try

    End Sub

    Private Sub mnuJobSuspendResume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuJobSuspendResume.Click
        Try
            ' SelectedJob is looked up afresh on each access. Every state except Suspended leads
            ' to Suspend.
            Select Case Me.SelectedJob.State
                Case BITS.JobStates.Suspended
                    Me.SelectedJob.Resume()
                Case Else
                    Me.SelectedJob.Suspend()
            End Select

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub mnuJobErrorDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuJobErrorDetails.Click
        Try
            Dim ErrInfo As BITS.JobErrorInfo
            Dim T As String
            ' If no job is found, the resulting exception is caught below and shown as an error.
            ErrInfo = Me.SelectedJob.GetErrorInformation
            T = ""

            T = T & "Context: " & ErrInfo.ContextDescription & vbCrLf
            T = T & "Error: " & ErrInfo.Description & vbCrLf
            T = T & "File: ?" & vbCrLf
            T = T & "Protocol: " & ErrInfo.Protocol & vbCrLf

            MessageBox.Show(T, "Error information", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ShowError(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Cancels every selected job; the next refresh drops their rows.
    ''' </summary>
    Private Sub mnuJobCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuJobCancel.Click
        Dim DE As DictionaryEntry

        ' Unlike the other handlers, this one walks every selected row. A failure on one job is
        ' shown and the loop carries on with the rest.
        For Each DE In mJobItems
            If CType(DE.Value, ListViewItem).Selected Then
                Try
                    mBITS.Job(DE.Key).Cancel()

                Catch ex As Exception
                    ShowError(ex)

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' One handler serves all four menu items. Any sender that is not one of the first three is
    ''' treated as Low.
    ''' </summary>
    Private Sub mnuJobPriority_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuJobPriorityForeground.Click, mnuJobPriorityHigh.Click, mnuJobPriorityNormal.Click, mnuJobPriorityLow.Click
        Try
            If sender Is mnuJobPriorityForeground Then
                Me.SelectedJob.Priority = BITS.JobPriorities.Foreground
            ElseIf sender Is mnuJobPriorityHigh Then
                Me.SelectedJob.Priority = BITS.JobPriorities.High
            ElseIf sender Is mnuJobPriorityNormal Then
                Me.SelectedJob.Priority = BITS.JobPriorities.Normal
            Else
                Me.SelectedJob.Priority = BITS.JobPriorities.Low
            End If

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
