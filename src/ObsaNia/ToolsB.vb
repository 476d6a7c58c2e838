' Reads the Windows platform and mouse position, moves the cursor and builds temporary file names
' through thin Win32 wrappers.
Imports ObsaNia.Shell

Public NotInheritable Class ToolsB


#Region "Windows Platform Subs and Functions"

    Public Enum WindowsPlatformTypes
        Win32s = 0
        Win32 = 1
        WinNT = 2
    End Enum

    Public Shared Function GetWindowsPlatform() As WindowsPlatformTypes
        Dim tmpSuccess As Int32
        Dim VerInfo As OSVERSIONINFO

        ' GetVersionEx needs the structure size set first. If the call fails the result stays 0,
        ' which reads as Win32s.
        VerInfo.dwOSVersionInfoSize = Len(VerInfo)
        tmpSuccess = GetVersionEx(VerInfo)
        If tmpSuccess Then
            GetWindowsPlatform = VerInfo.dwPlatformId
        End If
    End Function

    Public Shared Sub GetMouseCursorPos(ByRef X As Integer, ByRef Y As Integer)
        Dim tmpSuccess As Integer
        Dim CursorPos As POINTAPI
        tmpSuccess = GetCursorPos(CursorPos)
        X = CursorPos.X
        Y = CursorPos.Y
    End Sub

    Public Shared Sub SetMouseCursorPos( _
        ByVal X As Integer, _
            ByVal Y As Integer, _
                Optional ByVal hWnd As Integer = -1)
        Dim tmpSuccess As Integer
        Dim CursorPos As POINTAPI
        CursorPos.X = X
        CursorPos.Y = Y
        ' A value of -1 means X and Y are screen coordinates. Otherwise they are client
        ' coordinates, so client (10, 20) in a window whose client area starts at screen (100,
        ' 200) becomes (110, 220).
        If hWnd <> -1 Then
            tmpSuccess = ClientToScreen(hWnd, CursorPos)
        End If
        tmpSuccess = SetCursorPos(CursorPos.X, CursorPos.Y)
    End Sub

#End Region


#Region "Getting Names"
    Public Shared Function GenerateTempFileName(ByVal AppName As String) As String
        Dim tmpLength As Int32
        Dim tmpPath As String = GetTempPath()
        ' The buffer leaves 256 characters beyond the temp path for the generated name. The result
        ' is cut before the first NullChar.
        tmpLength = Len(tmpPath) + 256
        GenerateTempFileName = Space(tmpLength)
        GetTempFileName(tmpPath, AppName, NoLongerUsed, GenerateTempFileName)
        GenerateTempFileName = Left(GenerateTempFileName, _
        InStr(GenerateTempFileName, NullChar) - 1)
    End Function

#End Region



End Class
