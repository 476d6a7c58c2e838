''' <summary>
''' Gathers shared helpers: Win32 declarations for checking paths, positioning windows, moving or
''' deleting files and reading or writing INI files. It also wraps Application.DoEvents, looks up
''' resource strings, and reads separators and symbols from the current thread's culture. The file
''' and INI declarations bind to the ANSI "A" entry points, so string arguments are marshalled as
''' ANSI.
''' </summary>
Module ModToolsA

    ' Flags for MoveFileEx
    Public Const MOVEFILE_COPY_ALLOWED As Int32 = 2
    ''' <summary>
    ''' Bit flags combined with Or in the dwFlags argument.
    ''' </summary>
    Public Const MOVEFILE_DELAY_UNTIL_REBOOT As Int32 = 4
    Public Const MOVEFILE_REPLACE_EXISTING As Int32 = 1

    ' API functions to check paths and modify windows
    ' (e.g. resizing or steering)
    Declare Function PathFileExists Lib "Shlwapi.dll" _
        Alias "PathFileExistsA" _
        (ByVal pszPath As String) As Int32

    ''' <summary>
    ''' Window handles are passed as Int32; a nonzero result means success.
    ''' </summary>
    Declare Function SetWindowPos Lib "user32" _
    (ByVal hwnd As Int32, ByVal hWndInsertAfter As Int32, _
     ByVal x As Int32, ByVal y As Int32, ByVal cX As Int32, _
     ByVal cY As Int32, ByVal wFlags As Int32) As Int32

    ' API functions to move and delete files
    Declare Function MoveFileEx Lib "kernel32" _
    Alias "MoveFileExA" _
    (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, _
     ByVal dwFlags As Int32) As Int32

    ''' <summary>
    ''' Declares MoveFileExA again with the destination typed as Int32, so 0 passes a null new name;
    ''' with MOVEFILE_DELAY_UNTIL_REBOOT, Windows deletes the file at the next restart.
    ''' </summary>
    Declare Function DeleteFileEx Lib "kernel32" _
    Alias "MoveFileExA" _
    (ByVal lpExistingFileName As String, ByVal lpNull As Int32, _
     ByVal dwFlags As Int32) As Int32

    ' API functions to write and read ini-files
    Declare Function GetPrivateProfileString Lib "kernel32" _
    Alias "GetPrivateProfileStringA" _
    (ByVal lpSectionName As String, ByVal lpKeyName As String, _
     ByVal lpDefault As String, ByVal lpReturnedString As String, _
     ByVal nSize As Int32, ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Creates the file or section when it does not exist; a nonzero result means success.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" _
    Alias "WritePrivateProfileStringA" _
    (ByVal lpSectionName As String, ByVal lpKeyName As String, _
     ByVal lpString As String, ByVal lpFileName As String) As Int32

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    Function GRS(ByVal ID As String) As String
        Dim _
        rmString As New Resources.ResourceManager _
        ("MFSTLa.Strings", System.Reflection.Assembly.GetExecutingAssembly())
        ' If GetString throws, the error is swallowed and GRS returns Nothing; a missing key also
        ' yields Nothing.
        On Error Resume Next
        GRS = rmString.GetString(ID)
        On Error GoTo 0
    End Function

    Public Function GetDecimalSeparator() As String
        ' Follows the thread's culture, e.g. "," under de-DE but "." under en-US.
        Return System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function

    Public Function GetListSeparator() As String
        ' The list separator is ";" under de-DE and "," under en-US.
        Return System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
    End Function

    Public Function GetPercentageSign() As String
        Return System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.PercentSymbol
    End Function

End Module
