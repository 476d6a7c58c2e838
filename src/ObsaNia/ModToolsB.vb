''' <summary>
''' Small Win32 helpers that build the temp folder path with a trailing backslash, read ANSI or
''' UTF-16 text from a raw address, turn a seconds count into an OLE date number and then a Date,
''' and switch media-removal locking on a drive. GetTempPath and DeviceLock both call the
''' Lightweight path wrappers to add or strip the trailing backslash. Lightweight in turn uses
''' PointerToString to read text at addresses that shell calls return.
''' </summary>
Module ModToolsB

	Public Function GetTempPath() As String
		Dim PathLen As Int16
		Dim Tmp As String = ""
		Dim PathName As String
        ' A first call with an empty buffer returns the needed size, which counts the terminator.
        ' That size then fixes the buffer for the second call.
        PathLen = CShort(GetTempPathAPI(0, Tmp))
        PathName = Space(PathLen)
        GetTempPathAPI(PathLen, PathName)
        ' Left drops the final character of the space-filled buffer. The result is then made to
        ' end in a backslash whatever the call returned.
        GetTempPath = ObsaNia.Shell.Lightweight.LW_PathAddBackslash(Left(PathName, PathLen - 1))
    End Function

    Public Function PointerToString(ByVal lpString As Integer, Optional ByVal IsUnicode As Boolean = False) As String
        'This function takes a C-pointer to a string and returns a VB string.
        'Use the GetCString() function to convert the resultant string
        'to a VB-string.

        Dim buffer() As Byte
        Dim stringLen As Integer = 0
        ' A zero address, or text of zero length, never assigns the result, so the caller gets
        ' Nothing.
        If lpString Then
            If Not IsUnicode Then
                stringLen = lstrlenA(lpString)
                If stringLen > 0 Then
                    Dim RetStr As String = Space(stringLen)
                    CopyMemory(RetStr, lpString, stringLen)
                    PointerToString = RetStr
                End If
            Else
                ' lstrlenW counts characters, and each takes two bytes. For example, 5 characters
                ' give 10 bytes, so the buffer spans indices 0 to 9.
                stringLen = lstrlenW(lpString) * 2 'which byte array length
                If stringLen > 0 Then
                    ReDim buffer(stringLen - 1)
                    CopyMemory(buffer(0), lpString, stringLen)
                    PointerToString = System.Text.Encoding.Unicode.GetString(buffer)
                End If
            End If
        End If
    End Function

    Public Function NetTimeToVbTime(ByRef NetDate As Integer) As Double
        ' Dividing by 86400 turns seconds into days, which are added to the base 25569. For
        ' example, 43200 gives 25569.5.
        NetTimeToVbTime = CDbl(25569 + NetDate / 86400)
    End Function

    Public Function DoubleToDate(ByVal DoubleVar As Double) As Date
        DoubleToDate = Date.FromOADate(DoubleVar)
    End Function

    Public Function DeviceLock(ByRef sDrive As String, ByRef fLock As Boolean) As Boolean
        Dim iBytesReturned As Integer
        Dim iRet2 As Integer
        Dim iHandle As Integer
        Dim tAcc As PREVENT_MEDIA_REMOVAL
        ' sDrive is ByRef, so the caller's variable also loses its trailing backslash.
        sDrive = ObsaNia.Shell.Lightweight.LW_PathRemoveBackslash(sDrive)
        iHandle = CreateFile("\\.\" & sDrive, &H80000000, 0 + 2 + 1, 0, 2 + 1, 0, 0)
        If Not iHandle = -1 Then
            ' CInt(True) is -1, so Abs maps True to 1 and False to 0 for the structure's byte
            ' flag.
            tAcc.PreventMediaRemoval = CByte(Math.Abs(CInt(fLock)))
            iRet2 = DeviceIoControl(iHandle, 2967556, tAcc, Len(tAcc), 0, 0, iBytesReturned, 0)
        End If
        CloseHandle(iHandle)
        ' If the open fails, iRet2 keeps its initial 0 and the function returns False.
        DeviceLock = (iRet2 <> 0)
    End Function

End Module
