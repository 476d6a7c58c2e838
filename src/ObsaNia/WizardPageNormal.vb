Option Strict On
Option Explicit On

''' <summary>
''' Designed at 493 by 253; SetPageLayout resizes it when shown.
''' </summary>
Public Class WizardPageNormal

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
