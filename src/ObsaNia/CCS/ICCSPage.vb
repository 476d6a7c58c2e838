' Contract for a settings page: it reports unsaved changes and capabilities, receives a host,
' loads settings, applies changes and shows help.
Option Strict On
Option Explicit On

Namespace CCS
Public Interface ICCSPage
    ReadOnly Property IsDirty() As Boolean
    ReadOnly Property Caps() As CCSPageCaps
    WriteOnly Property Host() As Object
    Function ReadSettings() As Boolean
    Function ApplyChanges() As Boolean
    Sub DisplayHelp()
End Interface
End Namespace
