Imports System.Windows.Forms

Namespace CCS
Partial Public Class CCSPage
    Implements ICCSPage

    ' *** Protected variables
    Protected mDirty As Boolean
    Protected mHost As Object

    ' *** Private variables
    Private mLoading As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public WriteOnly Property Host() As Object Implements ICCSPage.Host
        Set(ByVal Value As Object)
            mHost = Value
        End Set
    End Property

    Public Overridable ReadOnly Property IsDirty() As Boolean Implements ICCSPage.IsDirty
        Get
            Return mDirty
        End Get
    End Property

    Public Overridable ReadOnly Property Caps() As CCSPageCaps Implements ICCSPage.Caps
        Get
            Return CCSPageCaps.None
        End Get
    End Property

    ' *** Store a flag and call ReadSettingsInt - this is so we can put nocheck on events (won't work if you do it in this procedure)
    Public Function ReadSettings() As Boolean Implements ICCSPage.ReadSettings
        ' The flag stays set for all of ReadSettingsInt so ApplyChanges refuses to run while
        ' controls are being filled.
        mLoading = True
        Dim Ret As Boolean = ReadSettingsInt()
        mLoading = False
        Return Ret
    End Function

    ''' <summary>
    ''' Override to load values into controls; the base just reports success.
    ''' </summary>
    Protected Overridable Function ReadSettingsInt() As Boolean
        ReadSettingsInt = True
    End Function

    Public Function ApplyChanges() As Boolean Implements ICCSPage.ApplyChanges
        ' Returns False without applying, and keeps the dirty flag, while settings are loading.
        If mLoading Then
            Return False
        Else
            ApplyChanges = ApplyChangesInt()
            ' Clears the dirty flag after ApplyChangesInt runs, whatever it returned.
            mDirty = False
        End If
    End Function

    Protected Overridable Function ApplyChangesInt() As Boolean
        ApplyChangesInt = True
    End Function

    Public Overridable Sub DisplayHelp() Implements ICCSPage.DisplayHelp
        MessageBox.Show("No help available.", "Help", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

End Class
End Namespace
