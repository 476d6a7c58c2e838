Option Strict On
Option Explicit On

''' <summary>
''' Its 153 height is 313 minus SmallClientHeight 160, the SummaryExt page area.
''' </summary>
Public Class WizardPageSummaryExt

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
