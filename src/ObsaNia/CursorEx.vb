''' <summary>
''' Holds a Win32 cursor handle, either loaded from a file through user32 or taken from an existing
''' Cursor, and hands it out as a WinForms Cursor; the file constructor throws on a zero handle, and
''' ToCursor clears the stored handle after wrapping it.
''' </summary>
Public Class CursorEx
    ' *** Load a cursor
    Private Declare Function LoadCursorFromFile Lib "user32" Alias "LoadCursorFromFileA" (ByVal lpFileName As String) As Integer
    Private Declare Function DestroyCursor Lib "user32" (ByVal hCursor As Integer) As Integer

    Private mHCursor As Integer

    Public Sub New(ByVal FileName As String)
        mHCursor = LoadCursorFromFile(FileName)
        If mHCursor = 0 Then Throw New ApplicationException("Unable to create cursor from the specified file")
    End Sub

    Public Sub New(ByVal FromCursor As Cursor)
        mHCursor = FromCursor.Handle.ToInt32
    End Sub

    Public Function ToCursor() As Cursor
        Dim Ret As New Cursor(New IntPtr(mHCursor))
        mHCursor = 0

        Return Ret
    End Function
End Class
