Imports System.Windows.Forms

Partial Friend Class frmPassword

    ''' <summary>
    ''' Designer setup masks the input with asterisks and shortens the prompt label.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
