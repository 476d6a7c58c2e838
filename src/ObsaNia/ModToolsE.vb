' Converts raw Win32 values: picks the larger Integer, takes a signed low word, cuts buffers at
' the first null and counts list-view rows.
Option Strict Off
Option Explicit On

Imports System.Math
Module ModToolsE

    Public Function ToolTipsCallBackProc(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    End Function
    Public Function max(ByRef param1 As Integer, ByRef param2 As Integer) As Integer
        If param1 > param2 Then
            max = param1
        Else
            max = param2
        End If
    End Function
    ''' <summary>
    ''' The low two bytes are copied into a zeroed Integer, and values above &amp;H7FFF become
    ''' negative. For example, &amp;H0001FFFF gives 65535 - 65536 = -1.
    ''' </summary>
    Public Function LOWORD(ByRef dwValue As Integer) As Short
        Dim wValue As Integer = LOWORD
        MoveMemory(wValue, dwValue, 2)
        If wValue > &H7FFF Then wValue = wValue - &H10000
        LOWORD = CShort(wValue)
    End Function
    Public Function GetStrFromBufferA(ByRef szA As String) As String
        'PURPOSE: Get valid string from fixed length string
        If InStr(szA, Chr(0)) Then
            GetStrFromBufferA = Left(szA, InStr(szA, Chr(0)) - 1)
        Else
            GetStrFromBufferA = szA
        End If

    End Function
    Public Function ListView_GetItemCount(ByVal hwnd As Integer)
        ListView_GetItemCount = SendMessage(hwnd, LVM_GETITEMCOUNT, 0, 0)
    End Function
    Public Sub TestIt()

    End Sub

End Module
