' Shared wrappers around shell path and string functions. Each one copies the VB string into a
' buffer the native call can read or rewrite, calls it with error trapping on, and returns either
' the rewritten buffer through GetCString or a Boolean. Most of them handle a failing or raising
' call by returning the input string, a fixed text or False instead of throwing. Calls that return
' an address inside the buffer are read back with PointerToString from ModToolsB. No member keeps
' state, so calls can run in any order.
Option Strict On
Option Explicit On

Namespace Shell
	''' <summary>
	''' Every member is Shared and works only on its arguments and local buffers.
	''' </summary>
	Public Class Lightweight
        Public Shared Function LW_PathAddBackslash(ByVal PathStr As String) As String
            Dim intRet As Integer
            ' Padding to MAX_PATH characters leaves room for the backslash the call writes in
            ' place. The padding is built before trapping starts, so an input longer than MAX_PATH
            ' makes New String throw to the caller.
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            ' Trapping covers only the native call. If it raises, the assignment never happens,
            ' intRet stays 0, and the input is returned unchanged.
            On Error Resume Next
            intRet = PathAddBackslash(sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathQuoteSpaces(ByVal PathStr As String) As String
            Dim intRet As Integer
            ' Quoting a path adds two characters, so the buffer needs spare room up to MAX_PATH.
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            intRet = PathQuoteSpaces(sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathUnQuoteSpaces(ByVal PathStr As String) As String
            Dim intRet As Integer
            ' Removing quotes only shortens the text in place, so a single terminator is enough.
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathUnQuoteSpaces(sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function

        Public Shared Function LW_StrFormatByteSize(ByVal Bytes As Integer) As String
            Dim intRet As Integer
            ' 100 characters hold the formatted size, and Len passes that capacity to the call.
            Dim sBuffer As String = New String(Chr(0), 100)
            On Error Resume Next
            intRet = StrFormatByteSize(Bytes, sBuffer, Len(sBuffer))
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sBuffer)
            Else
                ' This fallback text is built from the raw count, so 1234 gives "1234 bytes".
                Return CStr(Bytes) & " bytes"
            End If
        End Function
        Public Shared Function LW_StrFromTimeInterval(ByVal IntervalMS As Integer, ByVal digits As Integer) As String
            Dim intRet As Integer
            Dim sBuffer As String = New String(Chr(0), 100)
            On Error Resume Next
            ' IntervalMS and digits go to the call unchanged, and the buffer capacity again comes
            ' from Len.
            intRet = StrFromTimeInterval(sBuffer, Len(sBuffer), IntervalMS, digits)
            On Error GoTo 0
            If intRet <> 0 Then
                ' Trim removes spaces around the formatted interval. On failure the raw count is
                ' used, so 1500 gives "1500 ms".
                Return Trim(GetCString(sBuffer))
            Else
                Return CStr(IntervalMS) & " ms"
            End If
        End Function
        Public Shared Function LW_PathRemoveArgs(ByVal PathStr As String) As String
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            ' This call gives back no value, so success is judged by Err.Number. Trapping
            ' therefore stays on until after that test.
            PathRemoveArgs(sPath)
            If Err.Number = 0 Then
                LW_PathRemoveArgs = GetCString(sPath)
            Else
                LW_PathRemoveArgs = PathStr
            End If
            ' The reset comes after the Err test because an On Error statement clears Err.
            On Error GoTo 0
        End Function
        Public Shared Function LW_PathRemoveBlanks(ByVal PathStr As String) As String
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            ' Same Err-based pattern as LW_PathRemoveArgs. The call only shortens the text in the
            ' padded buffer.
            PathRemoveBlanks(sPath)
            If Err.Number = 0 Then
                LW_PathRemoveBlanks = GetCString(sPath)
            Else
                LW_PathRemoveBlanks = PathStr
            End If
            On Error GoTo 0
        End Function
        Public Shared Function LW_PathRemoveExtension(ByVal PathStr As String) As String
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            ' Same Err-based pattern. A path without an extension comes back unchanged from the
            ' buffer.
            PathRemoveExtension(sPath)
            If Err.Number = 0 Then
                LW_PathRemoveExtension = GetCString(sPath)
            Else
                LW_PathRemoveExtension = PathStr
            End If
            On Error GoTo 0
        End Function
        Public Shared Function LW_PathStripPath(ByVal PathStr As String) As String
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            ' Same Err-based pattern. The buffer is rewritten in place, and any raised error
            ' returns PathStr.
            PathStripPath(sPath)
            If Err.Number = 0 Then
                LW_PathStripPath = GetCString(sPath)
            Else
                LW_PathStripPath = PathStr
            End If
            On Error GoTo 0
        End Function
        Public Shared Function LW_PathUndecorate(ByVal PathStr As String) As String
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            ' Same Err-based pattern. The input is rewritten inside its own padded buffer.
            PathUndecorate(sPath)
            If Err.Number = 0 Then
                LW_PathUndecorate = GetCString(sPath)
            Else
                LW_PathUndecorate = PathStr
            End If
            On Error GoTo 0
        End Function
        Public Shared Function LW_PathMakePretty(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            ' The call rewrites the text in place at the same length, so only a terminator is
            ' added.
            intRet = PathMakePretty(sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function

        Public Shared Function LW_PathAddExtension(ByVal PathStr As String, ByVal Extension As String) As String
            Dim intRet As Integer
            ' The path is padded so the extension can be appended in place. Extension is passed as
            ' its own copy.
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            Dim sExt As String = Extension
            On Error Resume Next
            intRet = PathAddExtension(sPath, sExt)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathAddAppend(ByVal PathStr As String, ByVal More As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            Dim sMore As String = More
            On Error Resume Next
            ' More is joined onto the path inside the padded buffer. A zero result returns PathStr
            ' unchanged.
            intRet = PathAppend(sPath, sMore)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathRenameExtension(ByVal PathStr As String, ByVal NewExt As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            Dim sExt As String = NewExt
            On Error Resume Next
            ' The new extension replaces the old one inside the padded buffer. Failure returns the
            ' original path.
            intRet = PathRenameExtension(sPath, sExt)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathUnExpandEnvStrings(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            ' The input is only read. The rewritten path goes to a separate MAX_PATH buffer whose
            ' length is passed as capacity.
            Dim sBuffer As String = New String(Chr(0), MAX_PATH)
            On Error Resume Next
            intRet = PathUnExpandEnvStrings(sPath, sBuffer, Len(sBuffer))
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sBuffer)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathCompactPathPixels(ByVal PathStr As String, ByVal hDC As Integer, ByVal MaxWidth As Integer) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            ' hDC and MaxWidth go to the call as is, and the path is shortened in place within the
            ' padded buffer.
            intRet = PathCompactPath(hDC, sPath, MaxWidth)
            On Error GoTo 0
            ' Both branches return the buffer, so on failure the caller gets the padded input
            ' through GetCString rather than PathStr itself.
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return GetCString(sPath)
            End If
        End Function
        Public Shared Function LW_PathCompactPathChars(ByVal PathStr As String, ByVal MaxWidth As Integer) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            Dim sOutPath As String = New String(Chr(0), MAX_PATH)
            On Error Resume Next
            ' The shortened text is written to sOutPath, with MaxWidth as the character limit and
            ' 0 for the last argument. The input buffer is not changed.
            intRet = PathCompactPathEx(sOutPath, sPath, MaxWidth, 0)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sOutPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathCanonicalize(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sOutPath As String = New String(Chr(0), MAX_PATH)
            Dim sPath As String = PathStr
            On Error Resume Next
            ' The input is passed as given, and the result goes to a separate MAX_PATH output
            ' buffer.
            intRet = PathCanonicalize(sOutPath, sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sOutPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathCreateFromUrl(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            Dim sOutPath As String = New String(Chr(0), MAX_PATH)
            On Error Resume Next
            intRet = PathCreateFromUrl(sPath, sOutPath, Len(sOutPath), 0)
            On Error GoTo 0
            ' Here a zero return counts as success, the reverse of the other wrappers, since this
            ' call reports a status code rather than a true/false value.
            If intRet = 0 Then
                Return GetCString(sOutPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathBuildRoot(ByVal DriveNumber As Integer) As String
            Dim intRet As Integer
            ' Four characters fit a root such as C:\ plus its terminator.
            Dim sOutPath As String = New String(Chr(0), 4)
            On Error Resume Next
            intRet = PathBuildRoot(sOutPath, DriveNumber)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sOutPath)
            Else
                ' Failure gives an empty string, because no input string exists to fall back on.
                Return ""
            End If
        End Function
        Public Shared Function LW_PathRemoveBackslash(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & New String(Chr(0), MAX_PATH - Len(PathStr))
            On Error Resume Next
            ' The trailing backslash is removed in place. DeviceLock in ModToolsB relies on this
            ' to clean the drive string before opening the device.
            intRet = PathRemoveBackslash(sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(sPath)
            Else
                Return PathStr
            End If
        End Function
        Public Shared Function LW_PathFindExtension(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            ' The call returns an address inside the string rather than a new string.
            ' PointerToString reads single-byte text from that address.
            intRet = PathFindExtension(sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(PointerToString(intRet, False))
            Else
                ' A zero address means nothing was found, and the result is an empty string.
                Return ""
            End If
        End Function
        Public Shared Function LW_PathGetArgs(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            ' Same address-returning pattern as LW_PathFindExtension, read back as single-byte
            ' text.
            intRet = PathGetArgs(sPath)
            On Error GoTo 0
            If intRet <> 0 Then
                Return GetCString(PointerToString(intRet, False))
            Else
                Return ""
            End If
        End Function
        Public Shared Sub LW_PathParseIconLocation(ByVal CombinedStr As String, ByRef IconFile As String, ByRef IconIndex As Integer)
            Dim sPath As String = CombinedStr & Chr(0)
            On Error Resume Next
            ' The return value becomes the icon index, and the buffer keeps only the file part, so
            ' "icons.dll,3" gives IconFile "icons.dll" and IconIndex 3. If the call raises,
            ' IconIndex keeps the caller's value and IconFile gets the input.
            IconIndex = PathParseIconLocation(sPath)
            On Error GoTo 0
            IconFile = GetCString(sPath)
        End Sub
        Public Shared Function LW_PathIsDirectoryEmpty(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            ' All the predicates below share one shape: a terminated copy is tested, nonzero means
            ' True, and a raised error leaves intRet 0 and so gives False.
            intRet = PathIsDirectoryEmpty(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsFileSpec(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsFileSpec(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsLFNFileSpec(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsLFNFileSpec(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsNetworkPath(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsNetworkPath(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsRelative(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsRelative(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsRoot(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsRoot(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsUNC(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsUNC(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsUNCServer(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsUNCServer(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsUNCServerShare(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsUNCServerShare(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsURL(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            intRet = PathIsURL(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathMakeSystemFolder(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            ' This acts on the folder on disk, not just on the string. True means the call
            ' reported success.
            intRet = PathMakeSystemFolder(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathUnMakeSystemFolder(ByVal PathStr As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            On Error Resume Next
            ' Also changes the folder on disk, the reverse of LW_PathMakeSystemFolder, and returns
            ' True on reported success.
            intRet = PathUnMakeSystemFolder(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathMatchSpec(ByVal PathStr As String, ByVal PatternSpec As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = PathStr & Chr(0)
            Dim sPattern As String = PatternSpec & Chr(0)
            On Error Resume Next
            ' Both path and pattern get a terminator. A nonzero match result means True.
            intRet = PathMatchSpec(sPath, sPattern)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathIsHTMLFile(ByVal Filename As String) As Boolean
            Dim intRet As Integer
            Dim sPath As String = Filename & Chr(0)
            On Error Resume Next
            intRet = PathIsHTMLFile(sPath)
            On Error GoTo 0
            Return (intRet <> 0)
        End Function
        Public Shared Function LW_PathFindFileName(ByVal PathStr As String) As String
            Dim intRet As Integer
            Dim sPath As String = PathStr
            On Error Resume Next
            ' No terminator is added here. A raised error switches to GetFileNameOnly on the
            ' original string.
            intRet = PathFindFileName(sPath)
            If Err.Number <> 0 Then
                ' The reset is repeated here because Exit Function would skip the later one.
                On Error GoTo 0
                LW_PathFindFileName = GetFileNameOnly(PathStr, False)
                Exit Function
            End If
            On Error GoTo 0
            If intRet <> 0 Then
                LW_PathFindFileName = GetCString(PointerToString(intRet, False))
            Else
                ' A zero address returns the whole input unchanged.
                LW_PathFindFileName = PathStr
            End If
        End Function
    End Class
End Namespace
