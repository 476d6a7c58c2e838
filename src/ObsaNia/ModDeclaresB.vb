Option Strict Off
Option Explicit On
''' <summary>
''' Win32 entry points for kernel32, user32, shell32, netapi32 and shlwapi. Most text entry points
''' are bound to their ANSI "A" exports. Handles, addresses and buffer pointers are all declared as
''' Integer, so every declaration here assumes a 32-bit process. The Shell.Lightweight wrappers call
''' the shlwapi declarations and size their buffers from MAX_PATH.
''' </summary>
Module ModDeclaresB

    ''' <summary>
    ''' The Windows path limit in characters, terminator included. Lightweight pads in-place buffers
    ''' up to this length and sizes its separate output buffers to it, so a result can never grow
    ''' past 260 characters.
    ''' </summary>
    Public Const MAX_PATH As Integer = 260
    ''' <summary>
    ''' Show state for nShowCmd of ShellExecute or nShow of SHELLEXECUTEINFO.
    ''' </summary>
    Public Const SW_SHOWNORMAL As Integer = 1

    '
    'kernel32
    '
    ''' <summary>
    ''' With nBufferLength 0 the result is the size needed, terminator included; otherwise it is
    ''' the length written, which ends with a backslash.
    ''' </summary>
    Public Declare Function GetTempPathAPI Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    ''' <summary>
    ''' wUnique 0 makes up a unique name and creates the file.
    ''' </summary>
    Public Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, ByVal wUnique As Integer, ByVal lpTempFileName As String) As Integer
    ''' <summary>
    ''' Takes the address of a null-terminated string and returns its length without the terminator.
    ''' lstrlenA counts ANSI bytes and lstrlenW counts UTF-16 units.
    ''' </summary>
    Public Declare Function lstrlenA Lib "kernel32" (ByVal lpString As Integer) As Integer
    Public Declare Function lstrlenW Lib "kernel32" (ByVal lpString As Integer) As Integer

    ''' <summary>
    ''' A failed open returns INVALID_HANDLE_VALUE (-1), not 0, so callers must compare against -1.
    ''' Passing 0 for lpSecurityAttributes and hTemplateFile passes null pointers.
    ''' </summary>
    Public Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    ''' <summary>
    ''' The input buffer is typed as PREVENT_MEDIA_REMOVAL, so this declaration suits only control
    ''' codes that take that structure. For those codes nInBufferSize is 1. The output buffer is an
    ''' address and may be 0. A nonzero result means success.
    ''' </summary>
    Public Declare Function DeviceIoControl Lib "kernel32" (ByVal hDevice As Integer, ByVal dwIoControlCode As Integer, ByRef lpInBuffer As PREVENT_MEDIA_REMOVAL, ByVal nInBufferSize As Integer, ByVal lpOutBuffer As Integer, ByVal nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, ByVal lpOverlapped As Integer) As Integer
    ''' <summary>
    ''' Each handle obtained from CreateFile should be closed exactly once. A second close of the
    ''' same value would act on whatever handle now has that number.
    ''' </summary>
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' A nonzero byte locks the media in the drive, and zero unlocks it again.
    ''' </summary>
    Public Structure PREVENT_MEDIA_REMOVAL
        Dim PreventMediaRemoval As Byte
    End Structure

    ''' <summary>
    ''' dwOSVersionInfoSize must hold the structure size, 148 bytes, before the call.
    ''' </summary>
    Public Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFO) As Integer

    ''' <summary>
    ''' The size to place in dwOSVersionInfoSize is five Integers (20 bytes) plus the 128-byte ANSI
    ''' string, giving 148.
    ''' </summary>
    Public Structure OSVERSIONINFO
        Dim dwOSVersionInfoSize As Integer
        Dim dwMajorVersion As Integer
        Dim dwMinorVersion As Integer
        Dim dwBuildNumber As Integer
        Dim dwPlatformId As Integer
        ''' <summary>
        ''' The service-pack text comes back in a fixed 128-character field. Because the call binds
        ''' GetVersionExA, each character occupies one byte.
        ''' </summary>
        <VBFixedString(128), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> Public szCSDVersion As String
    End Structure

    '
    'user32
    '
    Public Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
    ''' <summary>
    ''' x and y are screen coordinates, not client coordinates.
    ''' </summary>
    Public Declare Function SetCursorPos Lib "user32" (ByVal x As Integer, ByVal y As Integer) As Integer
    ''' <summary>
    ''' Converts lpPoint in place from the client area of hwnd to screen coordinates. That is the
    ''' form SetCursorPos expects.
    ''' </summary>
    Public Declare Function ClientToScreen Lib "user32" (ByVal hwnd As Integer, ByRef lpPoint As POINTAPI) As Integer
    ''' <summary>
    ''' Returns the handle of the desktop window, usable as a parent or owner hwnd.
    ''' </summary>
    Public Declare Function GetDesktopWindow Lib "user32" () As Integer

    '
    'shell32
    '
    Public Declare Function SHGetSpecialFolderPath Lib "shell32" Alias "SHGetSpecialFolderPathA" (ByVal hwndOwner As Integer, ByVal lpszPath As String, ByVal nFolder As Integer, ByVal fCreate As Integer) As Integer
    ''' <summary>
    ''' ppidl receives the address of an item ID list; 0 is returned on success.
    ''' </summary>
    Public Declare Function SHGetSpecialFolderLocation Lib "shell32" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByRef ppidl As Integer) As Integer
    ''' <summary>
    ''' A result above 32 means success; 32 or less is an error code.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' cbSize must be filled in before the call. Success is a nonzero result, unlike ShellExecute's
    ''' rule of a value above 32.
    ''' </summary>
    Public Declare Function ShellExecuteEx Lib "shell32" Alias "ShellExecuteExA" (ByRef lpExecInfo As SHELLEXECUTEINFO) As Integer

    ''' <summary>
    ''' fMask takes SEE_MASK_* flags; with SEE_MASK_IDLIST (&amp;H4) lpIDList names the item to
    ''' open instead of lpFile.
    ''' </summary>
    Public Structure SHELLEXECUTEINFO
        ''' <summary>
        ''' Fifteen 4-byte fields (Integers and string pointers) make 60 bytes in a 32-bit process.
        ''' That value belongs in cbSize.
        ''' </summary>
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim hwnd As Integer
        ''' <summary>
        ''' Nothing selects the item's default verb.
        ''' </summary>
        Dim lpVerb As String
        Dim lpFile As String
        Dim lpParameters As String
        Dim lpDirectory As String
        Dim nShow As Integer
        ''' <summary>
        ''' After the call this holds a value above 32 on success or an SE_ERR code on failure.
        ''' </summary>
        Dim hInstApp As Integer
        Dim lpIDList As Integer
        Dim lpClass As String
        Dim hkeyClass As Integer
        Dim dwHotKey As Integer
        Dim hIcon As Integer
        ''' <summary>
        ''' Filled in only when fMask includes SEE_MASK_NOCLOSEPROCESS. The handle received must
        ''' then be closed with CloseHandle.
        ''' </summary>
        Dim hProcess As Integer
    End Structure

    '
    'netapi32
    '
    ''' <summary>
    ''' servername is 0 for the local machine. bufptr receives the address of a buffer that
    ''' NetAPIBufferFree must release.
    ''' </summary>
    Public Declare Function NetUserGetInfo Lib "netapi32" (ByVal servername As Integer, ByVal username As String, ByVal level As Integer, ByRef bufptr As Integer) As Integer
    ''' <summary>
    ''' This overload takes the server name as a string. The Integer overload exists so that 0 can
    ''' be passed as a null pointer. Visual Basic picks between them by the argument's type.
    ''' </summary>
    Public Declare Function NetUserGetInfo Lib "netapi32" (ByVal servername As String, ByVal username As String, ByVal level As Integer, ByRef bufptr As Integer) As Integer
    ''' <summary>
    ''' Level 0 gives an array of addresses of the group names; an empty servername is the local
    ''' machine.
    ''' </summary>
    Public Declare Function NetUserGetGroups Lib "netapi32" (ByVal servername As String, ByVal username As String, ByVal level As Integer, ByRef bufptr As Integer, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer) As Integer
    ''' <summary>
    ''' With flags LG_INCLUDE_INDIRECT (1), groups the user belongs to through other groups are
    ''' included. If entriesread is below totalentries, prefmaxlen cut the list short.
    ''' </summary>
    Public Declare Function NetUserGetLocalGroups Lib "netapi32" (ByVal servername As String, ByVal username As String, ByVal level As Integer, ByVal flags As Integer, ByRef bufptr As Integer, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer) As Integer
    ''' <summary>
    ''' Each bufptr returned by the Net calls must be freed once. Any string addresses read from
    ''' that buffer become invalid after the free.
    ''' </summary>
    Public Declare Function NetAPIBufferFree Lib "netapi32" Alias "NetApiBufferFree" (ByVal Buffer As Integer) As Integer

    ''' <summary>
    ''' The level-3 buffer as the API lays it out: strings and the logon hours are addresses.
    ''' </summary>
    Public Structure USER_INFO_3_API
        ''' <summary>
        ''' 29 Integer fields make 116 bytes, and the order must match the API layout exactly
        ''' because the buffer is copied by position. Name, HomeDir and the other text fields hold
        ''' addresses into the same buffer, so they must be read before NetAPIBufferFree.
        ''' </summary>
        Dim Name As Integer
        Dim Password As Integer
        Dim PasswordAge As Integer
        Dim Privilege As Integer
        Dim HomeDir As Integer
        Dim Comment As Integer
        Dim Flags As Integer
        Dim ScriptPath As Integer
        Dim AuthFlags As Integer
        Dim FullName As Integer
        Dim UserComment As Integer
        Dim Parms As Integer
        Dim Workstations As Integer
        Dim LastLogon As Integer
        Dim LastLogoff As Integer
        Dim AcctExpires As Integer
        Dim MaxStorage As Integer
        ''' <summary>
        ''' The number of time units the LogonHours bitmap covers in a week. A value of 168 means
        ''' one bit per hour.
        ''' </summary>
        Dim UnitsPerWeek As Integer
        ''' <summary>
        ''' The address of the bitmap. With 168 units it is 168 / 8 = 21 bytes.
        ''' </summary>
        Dim LogonHours As Integer
        Dim BadPwCount As Integer
        Dim NumLogons As Integer
        Dim LogonServer As Integer
        Dim CountryCode As Integer
        Dim CodePage As Integer
        Dim UserID As Integer
        Dim PrimaryGroupID As Integer
        Dim Profile As Integer
        Dim HomeDirDrive As Integer
        ''' <summary>
        ''' Nonzero when the password has expired.
        ''' </summary>
        Dim PasswordExpired As Integer
    End Structure

    '
    'shlwapi: the path buffers are changed in place, so they must be large enough for the result
    '
    Public Declare Function PathAddBackslash Lib "shlwapi" Alias "PathAddBackslashA" (ByVal pszPath As String) As Integer
    ''' <summary>
    ''' Wrapping a path in quotes adds two characters, so the buffer needs at least two spare
    ''' characters beyond the text.
    ''' </summary>
    Public Declare Function PathQuoteSpaces Lib "shlwapi" Alias "PathQuoteSpacesA" (ByVal lpsz As String) As Integer
    Public Declare Function PathUnQuoteSpaces Lib "shlwapi" Alias "PathUnquoteSpacesA" (ByVal lpsz As String) As Integer
    ''' <summary>
    ''' dw is a signed 32-bit value. The result is the address of pszBuf, or 0 on failure, which is
    ''' what Lightweight tests.
    ''' </summary>
    Public Declare Function StrFormatByteSize Lib "shlwapi" Alias "StrFormatByteSizeA" (ByVal dw As Integer, ByVal pszBuf As String, ByVal cchBuf As Integer) As Integer
    ''' <summary>
    ''' Returns the number of characters written. digits limits the significant digits, so 34000 ms
    ''' with 2 digits reads as 34 seconds.
    ''' </summary>
    Public Declare Function StrFromTimeInterval Lib "shlwapi" Alias "StrFromTimeIntervalA" (ByVal pszOut As String, ByVal cchMax As Integer, ByVal dwTimeMS As Integer, ByVal digits As Integer) As Integer
    ''' <summary>
    ''' These Subs return nothing and change the buffer in place, so a raised error is the only sign
    ''' of failure.
    ''' </summary>
    Public Declare Sub PathRemoveArgs Lib "shlwapi" Alias "PathRemoveArgsA" (ByVal pszPath As String)
    Public Declare Sub PathRemoveBlanks Lib "shlwapi" Alias "PathRemoveBlanksA" (ByVal pszPath As String)
    Public Declare Sub PathRemoveExtension Lib "shlwapi" Alias "PathRemoveExtensionA" (ByVal pszPath As String)
    Public Declare Sub PathStripPath Lib "shlwapi" Alias "PathStripPathA" (ByVal pszPath As String)
    Public Declare Sub PathUndecorate Lib "shlwapi" Alias "PathUndecorateA" (ByVal pszPath As String)
    ''' <summary>
    ''' Lowercases a path only when it is entirely uppercase, and returns nonzero only in that case.
    ''' A mixed-case path gives 0 and is left unchanged.
    ''' </summary>
    Public Declare Function PathMakePretty Lib "shlwapi" Alias "PathMakePrettyA" (ByVal pszPath As String) As Integer
    ''' <summary>
    ''' Nothing for pszExt adds ".exe".
    ''' </summary>
    Public Declare Function PathAddExtension Lib "shlwapi" Alias "PathAddExtensionA" (ByVal pszPath As String, ByVal pszExt As String) As Integer
    ''' <summary>
    ''' Joins the two parts with a single backslash between them.
    ''' </summary>
    Public Declare Function PathAppend Lib "shlwapi" Alias "PathAppendA" (ByVal pszPath As String, ByVal pMore As String) As Integer
    Public Declare Function PathRenameExtension Lib "shlwapi" Alias "PathRenameExtensionA" (ByVal pszPath As String, ByVal pszExt As String) As Integer
    ''' <summary>
    ''' Replaces a leading folder with the matching %variable% name, writing the result to pszBuf.
    ''' </summary>
    Public Declare Function PathUnExpandEnvStrings Lib "shlwapi" Alias "PathUnExpandEnvStringsA" (ByVal pszPath As String, ByVal pszBuf As String, ByVal cchBuf As Integer) As Integer
    ''' <summary>
    ''' dx is a width in pixels, measured with the font selected into hDC.
    ''' </summary>
    Public Declare Function PathCompactPath Lib "shlwapi" Alias "PathCompactPathA" (ByVal hDC As Integer, ByVal pszPath As String, ByVal dx As Integer) As Integer
    ''' <summary>
    ''' cchMax counts the terminator, and the result goes to pszOut.
    ''' </summary>
    Public Declare Function PathCompactPathEx Lib "shlwapi" Alias "PathCompactPathExA" (ByVal pszOut As String, ByVal pszSrc As String, ByVal cchMax As Integer, ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' pszBuf must hold at least MAX_PATH characters.
    ''' </summary>
    Public Declare Function PathCanonicalize Lib "shlwapi" Alias "PathCanonicalizeA" (ByVal pszBuf As String, ByVal pszPath As String) As Integer
    ''' <summary>
    ''' Returns an HRESULT: 0 on success.
    ''' </summary>
    Public Declare Function PathCreateFromUrl Lib "shlwapi" Alias "PathCreateFromUrlA" (ByVal pszUrl As String, ByVal pszPath As String, ByRef pcchPath As Integer, ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' iDrive 0 to 25 maps to A to Z.
    ''' </summary>
    Public Declare Function PathBuildRoot Lib "shlwapi" Alias "PathBuildRootA" (ByVal szRoot As String, ByVal iDrive As Integer) As Integer
    ''' <summary>
    ''' Returns the address of the last character rather than a flag, and that address is nonzero
    ''' whenever the call succeeds.
    ''' </summary>
    Public Declare Function PathRemoveBackslash Lib "shlwapi" Alias "PathRemoveBackslashA" (ByVal pszPath As String) As Integer
    ''' <summary>
    ''' These three return the address of the part found; PointerToString reads it.
    ''' </summary>
    Public Declare Function PathFindExtension Lib "shlwapi" Alias "PathFindExtensionA" (ByVal pszPath As String) As Integer
    ''' <summary>
    ''' When there are no arguments, the returned address points at the terminator. The result is
    ''' therefore nonzero, and the text read from it is empty.
    ''' </summary>
    Public Declare Function PathGetArgs Lib "shlwapi" Alias "PathGetArgsA" (ByVal pszPath As String) As Integer
    Public Declare Function PathFindFileName Lib "shlwapi" Alias "PathFindFileNameA" (ByVal pszPath As String) As Integer
    ''' <summary>
    ''' Returns the icon index and truncates the string before the comma.
    ''' </summary>
    Public Declare Function PathParseIconLocation Lib "shlwapi" Alias "PathParseIconLocationA" (ByVal pszIconFile As String) As Integer
    ''' <summary>
    ''' Each of these predicates returns nonzero for true and 0 for false.
    ''' </summary>
    Public Declare Function PathIsDirectoryEmpty Lib "shlwapi" Alias "PathIsDirectoryEmptyA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsFileSpec Lib "shlwapi" Alias "PathIsFileSpecA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsLFNFileSpec Lib "shlwapi" Alias "PathIsLFNFileSpecA" (ByVal pszName As String) As Integer
    Public Declare Function PathIsNetworkPath Lib "shlwapi" Alias "PathIsNetworkPathA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsRelative Lib "shlwapi" Alias "PathIsRelativeA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsRoot Lib "shlwapi" Alias "PathIsRootA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsUNC Lib "shlwapi" Alias "PathIsUNCA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsUNCServer Lib "shlwapi" Alias "PathIsUNCServerA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsUNCServerShare Lib "shlwapi" Alias "PathIsUNCServerShareA" (ByVal pszPath As String) As Integer
    Public Declare Function PathIsURL Lib "shlwapi" Alias "PathIsURLA" (ByVal pszPath As String) As Integer
    ''' <summary>
    ''' Sets the folder's read-only or system attribute on disk. PathUnMakeSystemFolder clears it
    ''' again.
    ''' </summary>
    Public Declare Function PathMakeSystemFolder Lib "shlwapi" Alias "PathMakeSystemFolderA" (ByVal pszPath As String) As Integer
    Public Declare Function PathUnMakeSystemFolder Lib "shlwapi" Alias "PathUnmakeSystemFolderA" (ByVal pszPath As String) As Integer
    ''' <summary>
    ''' Returns nonzero when pszFile matches a wildcard pattern such as "*.txt".
    ''' </summary>
    Public Declare Function PathMatchSpec Lib "shlwapi" Alias "PathMatchSpecA" (ByVal pszFile As String, ByVal pszSpec As String) As Integer
    Public Declare Function PathIsHTMLFile Lib "shlwapi" Alias "PathIsHTMLFileA" (ByVal pszFile As String) As Integer

End Module
