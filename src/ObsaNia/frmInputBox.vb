' Exposes an input dialog's prompt label, text box and cancel button as properties, so a caller
' sets the prompt, the starting text and whether cancelling is allowed before showing it, then
' reads Input back.
Imports System.Windows.Forms

Partial Public Class frmInputBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Property Input() As String
        Get
            Return txtInput.Text
        End Get
        Set(ByVal Value As String)
            txtInput.Text = Value
            ' Selecting all of the preset text lets the first keystroke replace it.
            txtInput.SelectAll()
        End Set
    End Property

    Public Property Prompt() As String
        Get
            Return lblPrompt.Text
        End Get
        Set(ByVal Value As String)
            lblPrompt.Text = Value
        End Set
    End Property

    Public Property AllowCancel() As Boolean
        Get
            Return cmdCancel.Enabled
        End Get
        Set(ByVal Value As Boolean)
            cmdCancel.Enabled = Value
        End Set
    End Property

End Class
