Public NotInheritable Class ToolsA

#Region "Constants"

    Public Const NullChar As String = ControlChars.NullChar
    Public Const BkSlash As String = "\"
    ''' <summary>
    ''' Fills API arguments that are reserved and must be 0.
    ''' </summary>
    Public Const NoLongerUsed As Integer = 0

#End Region

#Region "Strings"

    ''' <summary>
    ''' Returns the text before the first Chr(0), or the whole text when there is none.
    ''' </summary>
    Public Shared Function GetCString(ByVal Text As String) As String
        Return GetStrFromBufferA(Text)
    End Function

    ''' <summary>
    ''' Cuts Count characters off the end; a Count beyond the length leaves an empty string.
    ''' </summary>
    Public Shared Function RCut(ByVal Text As String, ByVal Count As Integer) As String
        If Count >= Len(Text) Then Return ""
        Return Left(Text, Len(Text) - Count)
    End Function

    ''' <summary>
    ''' Splits Text at the first Separator from Start on. Without a separator, all of Text goes to
    ''' LeftPart and RightPart is empty.
    ''' </summary>
    Public Shared Sub SepStr(ByVal Text As String, ByVal Separator As String, ByRef LeftPart As String, ByRef RightPart As String, Optional ByVal Start As Integer = 1)
        Dim SepPos As Integer = InStr(Start, Text, Separator)
        If SepPos > 0 Then
            LeftPart = Left(Text, SepPos - 1)
            RightPart = Mid(Text, SepPos + Len(Separator))
        Else
            LeftPart = Text
            RightPart = ""
        End If
    End Sub

    ''' <summary>
    ''' Splits List at each Separator that stands outside a pair of Quote characters. For example,
    ''' Green=1;"Fish=a;b" gives Green=1 and "Fish=a;b", or Fish=a;b with RemoveQuotes.
    ''' </summary>
    Public Shared Function ListToCollection(ByVal List As String, ByVal Separator As String, Optional ByVal SkipEmpty As Boolean = False, Optional ByVal Quote As String = "", Optional ByVal RemoveQuotes As Boolean = False) As Specialized.StringCollection
        Dim Items As New Specialized.StringCollection
        Dim Item As String = ""
        Dim InQuotes As Boolean
        Dim Pos As Integer = 1
        Do While Pos <= Len(List)
            If Quote <> "" AndAlso Mid(List, Pos, Len(Quote)) = Quote Then
                InQuotes = Not InQuotes
                If Not RemoveQuotes Then Item &= Quote
                Pos += Len(Quote)
            ElseIf Not InQuotes AndAlso Mid(List, Pos, Len(Separator)) = Separator Then
                If Not (SkipEmpty And Item = "") Then Items.Add(Item)
                Item = ""
                Pos += Len(Separator)
            Else
                Item &= Mid(List, Pos, 1)
                Pos += 1
            End If
        Loop
        If Not (SkipEmpty And Item = "") Then Items.Add(Item)
        Return Items
    End Function

#End Region

#Region "Files"

    ''' <summary>
    ''' Replaces each character that a Windows file name can't hold with Replacement. With
    ''' AllowPath, the path separators \ and / are kept. An empty name stays empty.
    ''' </summary>
    Public Shared Function MakeValidFileName(ByVal Name As String, ByVal Replacement As String, Optional ByVal AllowPath As Boolean = False) As String
        Dim Invalid As String = "<>:""|?*"
        If Not AllowPath Then Invalid &= "\/"
        Dim Result As New Text.StringBuilder
        For Each C As Char In Name
            If Invalid.IndexOf(C) >= 0 Or AscW(C) < 32 Then
                Result.Append(Replacement)
            Else
                Result.Append(C)
            End If
        Next
        Return Result.ToString()
    End Function

    ''' <summary>
    ''' The part after the last \ or /, without its extension when RemoveExtension is set.
    ''' </summary>
    Public Shared Function GetFileNameOnly(ByVal Path As String, Optional ByVal RemoveExtension As Boolean = False) As String
        GetFileNameOnly = Mid(Path, Math.Max(InStrRev(Path, "\"), InStrRev(Path, "/")) + 1)
        If RemoveExtension And InStrRev(GetFileNameOnly, ".") > 0 Then
            GetFileNameOnly = Left(GetFileNameOnly, InStrRev(GetFileNameOnly, ".") - 1)
        End If
    End Function

    Public Shared Function GetFileContents(ByVal FileName As String) As String
        Return IO.File.ReadAllText(FileName, Text.Encoding.Default)
    End Function

    Public Shared Sub SetFileContents(ByVal FileName As String, ByVal Data As String)
        IO.File.WriteAllText(FileName, Data, Text.Encoding.Default)
    End Sub

#End Region

#Region "Drawing"

    ''' <summary>
    ''' Draws an etched line: a shadow line with a highlight line one pixel below it.
    ''' </summary>
    Public Shared Sub DrawSeparator(ByVal Graphics As Graphics, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        Graphics.DrawLine(SystemPens.ControlDark, X1, Y1, X2, Y2)
        Graphics.DrawLine(SystemPens.ControlLightLight, X1, Y1 + 1, X2, Y2 + 1)
    End Sub

#End Region

End Class
