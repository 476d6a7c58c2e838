''' <summary>
''' Lays out a wizard host form on load and routes its buttons to the wizard that owns it. Load
''' stretches the header to the full width, puts the watermark panel at the top left, and fills the
''' rest of the width with the summary area. Paint draws full-width separators under the header and
''' the watermark, using the bounds that Load set. Each button forwards to ParentWizard, so the
''' click handlers hold no logic of their own.
''' </summary>
Friend Class frmWizardHost
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This must be assigned before any button is clicked, or the handlers fail on Nothing.
    ''' </summary>
    Friend ParentWizard As Wizard       ' current wizard
    Friend PageControl As WizardPage    ' current page control

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    '** **************************************************************************************************************
    '** Events

    Private Sub frmWizardHost_Load(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) _
                                   Handles MyBase.Load

        '- sizes
        With picHeader
            .Left = 0
            .Top = 0
            .Width = Me.ClientSize.Width
        End With

        '- sizes
        With panWatermark
            .Left = 0
            .Top = 0
            .Width = Wizard.WatermarkWidth     '(162 in Visual Basic 6.0)
            .Height = Wizard.LargeClientHeight
        End With

        With picSummary
            ' Starting at the watermark's right edge makes the summary meet the watermark with no
            ' gap; with a 500-wide client and a 160-wide watermark, it spans x=160 to 500 (340
            ' wide).
            .Left = panWatermark.Left + panWatermark.Width
            .Top = panWatermark.Top
            .Width = Me.ClientSize.Width - panWatermark.Width
        End With

    End Sub

    Private Sub frmWizardHost_Paint(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.PaintEventArgs) _
                                    Handles MyBase.Paint

        ' Both endpoints share one y, so each separator is a horizontal line across the full
        ' client width.
        ToolsA.DrawSeparator(e.Graphics, 0, picHeader.Top + picHeader.Height, Me.ClientSize.Width, picHeader.Top + picHeader.Height)
        ToolsA.DrawSeparator(e.Graphics, 0, panWatermark.Top + panWatermark.Height, Me.ClientSize.Width, panWatermark.Top + panWatermark.Height)

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ParentWizard.DoHelp()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ParentWizard.DoCancel()
    End Sub

    Private Sub cmdFwd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFwd.Click
        ParentWizard.GoNext()
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        ParentWizard.GoPrevious()
    End Sub

End Class
