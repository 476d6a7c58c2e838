Option Explicit On 

Imports System.Runtime.Serialization
Imports ObsaNia.ToolsA

''' <summary>
''' An environment that holds strings by key.
''' </summary>
<Serializable()> _
Public Class VarEnv
    Inherits System.Collections.DictionaryBase
    Implements ISerializable

    Private mCaseSensitive As Boolean

    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    Public Sub New()
        mCaseSensitive = False
    End Sub

    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    ''' <param name="CaseSensitive"></param>
    Public Sub New(ByVal CaseSensitive As Boolean)
        mCaseSensitive = CaseSensitive
    End Sub

    ''' <summary>
    ''' Store data for serialization
    ''' </summary>
    ''' <param name="info"></param>
    ''' <param name="context"></param>
    ''' <remarks></remarks>
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        With info
            ' Entries are written as Count plus pairs N1/V1 to Nn/Vn, numbered from 1 in
            ' enumeration order. For example, two entries give Count=2, N1, V1, N2 and V2.
            .AddValue("Count", Me.Dictionary.Count, GetType(Integer))
            Dim aId As Integer = 0
            Dim aEnum As System.Collections.IDictionaryEnumerator = Me.Dictionary.GetEnumerator

            While aEnum.MoveNext()
                Dim aPos As Collections.DictionaryEntry = aEnum.Current()
                aId += 1

                .AddValue("N" & aId.ToString(), aPos.Key, GetType(String))
                .AddValue("V" & aId.ToString(), aPos.Value, GetType(String))

            End While

            .AddValue("CaseSensitive", Me.mCaseSensitive, GetType(Boolean))
        End With
    End Sub

    ''' <summary>
    ''' Serialization deserialize constructor.
    ''' </summary>
    ''' <param name="info"></param>
    ''' <param name="context"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        With info
            Me.Dictionary.Clear()

            Dim aCnt As Integer = .GetInt32("Count")
            Dim aId As Integer

            For aId = 1 To aCnt
                ' Keys are restored exactly as they were stored, with no further trimming or
                ' lowercasing. Duplicates cannot occur because they came from a single dictionary.
                Me.Dictionary.Add(.GetString("N" & aId.ToString()), .GetString("V" & aId.ToString()))
            Next aId

            Me.mCaseSensitive = .GetBoolean("CaseSensitive")
        End With
    End Sub

    ''' <summary>
    ''' Sets a variable to a value.
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <param name="VarVal"></param>
    ''' <remarks></remarks>
    Public Overridable Overloads Sub SetVal(ByVal VarName As String, ByVal VarVal As String)
        ' When case-insensitive, keys are trimmed and lowercased, so " Name " and "name" are the
        ' same key. The same rule applies in Remove, GetVal and Exists, and a Nothing name throws.
        If Not Me.mCaseSensitive Then VarName = VarName.Trim().ToLower()

        ' The existing key is removed first because Dictionary.Add throws on a key that is already
        ' present.
        If Me.Dictionary.Contains(VarName) Then Me.Dictionary.Remove(VarName)
        Me.Dictionary.Add(VarName, VarVal)
    End Sub

    ''' <summary>
    ''' Removes a variable.
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <remarks></remarks>
    Public Overridable Overloads Sub Remove(ByVal VarName As String)
        If Not Me.mCaseSensitive Then VarName = VarName.Trim().ToLower()
        Me.Dictionary.Remove(VarName)
    End Sub


    ''' <summary>
    ''' Gets the value of variable.
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <param name="DefVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Overloads Function GetVal(ByVal VarName As String, Optional ByVal DefVal As String = "") As String
        If Not Me.mCaseSensitive Then VarName = VarName.Trim().ToLower()
        If Me.Dictionary.Contains(VarName) Then
            Return CStr(Me.Dictionary.Item(VarName))
        Else
            ' DefVal is returned only for a missing key. A key that exists with an empty value
            ' returns "".
            Return DefVal
        End If
    End Function

    ''' <summary>
    ''' Gets the value of variable.
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <param name="DefVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property VarVal(ByVal VarName As String, Optional ByVal DefVal As String = "") As String
        Get
            Return Me.GetVal(VarName, DefVal)
        End Get
    End Property

    ''' <summary>
    ''' Copies all variables from one environment to this one.
    ''' </summary>
    ''' <param name="Data2"></param>
    ''' <param name="Overwrite"></param>
    ''' <remarks></remarks>
    Public Overloads Sub CopyFrom(ByRef Data2 As VarEnv, Optional ByVal Overwrite As Boolean = False, Optional ByVal AddPrefix As String = "")
        Dim aPfx As String = Trim(AddPrefix)
        Dim aEnum As System.Collections.IDictionaryEnumerator = Data2.GetEnumerator

        While aEnum.MoveNext()
            Dim aPos As Collections.DictionaryEntry = aEnum.Current

            ' Each copy is stored under the prefix followed by its name. With Overwrite False,
            ' names already present here keep their current values.
            If Overwrite = True OrElse Not Me.Exists(aPfx & CStr(aPos.Key)) Then
                Me.SetVal(aPfx & CStr(aPos.Key), CStr(aPos.Value))
            End If
        End While
    End Sub


    ''' <summary>
    ''' Checks if variable name already exists
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Overloads Function Exists(ByVal VarName As String) As Boolean
        If Not Me.mCaseSensitive Then VarName = VarName.Trim().ToLower()
        Return Me.Dictionary.Contains(VarName)
    End Function

    ''' <summary>
    ''' Expands the variables in the text information.
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function ExpandString(ByVal Text As String, Optional ByVal PreSign As String = "%", Optional ByVal PostSign As String = "%") As String
        ' Nothing is returned unchanged.
        If Text Is Nothing Then Return Text

        Dim aEnum As System.Collections.IDictionaryEnumerator = Me.Dictionary.GetEnumerator

        While aEnum.MoveNext()
            Dim aPos As Collections.DictionaryEntry = aEnum.Current

            ' Replace is case-sensitive and keys are lowercased when mCaseSensitive is False, so
            ' placeholders must then be written in lower case. For example, with x=1, "%x% and
            ' %y%" gives "1 and %y%", and unknown names stay as they are. Keys are replaced in
            ' hashtable order, so a placeholder inside a value may or may not be expanded.
            Text = Text.Replace(PreSign & aPos.Key & PostSign, aPos.Value)

        End While

        Return Text
    End Function


    ''' <summary>
    ''' Creates environment variables from a string;
    ''' I.e. Green=1;Cross=2;Fish="Spinnaker tree fish"
    ''' </summary>
    ''' <param name="VarList"></param>
    ''' <remarks></remarks>
    Public Sub FromString(ByVal VarList As String, Optional ByVal Separator As String = ";")
        Dim aCol As System.Collections.Specialized.StringCollection = ListToCollection(VarList, Separator, True, """", True)
        Dim aId As Integer
        Dim aName As String, aVal As String

        For aId = 0 To aCol.Count - 1
            SepStr(aCol.Item(aId), "=", aName, aVal, 1)
            Me.SetVal(aName, aVal)
        Next aId
        aCol = Nothing
    End Sub

    ''' <summary>
    ''' Loads environment from file (key=value lines format).
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <param name="INISection"></param>
    ''' <remarks></remarks>
    Public Overloads Sub FromFile(ByVal FileName As String, Optional ByVal INISection As String = "")
        ' This routine assume a simple .INI format of "Variable=Value" by line
        ' It's not a complete INI file format parser.

        Dim aData As String = GetFileContents(FileName)
        Dim aPos As Integer, aEndPos As Integer

        If INISection <> "" Then
            ' The header is matched case-insensitively and must be followed directly by CRLF.
            aPos = Microsoft.VisualBasic.InStr(LCase(aData), "[" & LCase(INISection) & "]" & (ControlChars.CrLf))

            If aPos > 0 Then
                ' This skips "[", the name, "]" and CRLF, which is the name length plus 4. For
                ' "[Main]" plus CRLF at position 1, aPos becomes 9, the first character after the
                ' header.
                aPos += Len(INISection) + 4

                ' The section ends just before the next line starting with "[". When there is no
                ' such line, InStr gives 0 and the -1 makes it -1, so the section runs to the end
                ' of the data.
                aEndPos = Microsoft.VisualBasic.InStr(aPos + 1, aData, ControlChars.CrLf & "[") - 1
                If aEndPos <= 0 Then aEndPos = Len(aData)

                aData = Microsoft.VisualBasic.Mid(aData, aPos, aEndPos - aPos + 1)
            Else
                ' A missing section loads nothing and leaves the existing entries unchanged.
                Exit Sub
            End If
        End If

        ' Each CRLF-separated line is parsed like an item of FromString.
        Me.FromString(aData, ControlChars.CrLf)
    End Sub

    ''' <summary>
    ''' Convert the variables to a string;
    ''' I.e. Green=1;Cross=2;Fish="Spinnaker tree fish"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return Me.ToStringEx(";")
    End Function

    ''' <summary>
    ''' Convert the variables to a string;
    ''' I.e. Green=1;Cross=2;Fish="Spinnaker tree fish"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Overloads Function ToStringEx(Optional ByVal Seperator As String = ";") As String
        Dim aEnum As System.Collections.IDictionaryEnumerator = Me.Dictionary.GetEnumerator

        ' aText starts as Nothing, so an empty environment returns Nothing.
        Dim aText As String, aPhr As String

        While aEnum.MoveNext()
            Dim aPos As Collections.DictionaryEntry = aEnum.Current

            aPhr = CStr(aPos.Key & "=" & aPos.Value)

            ' A pair that contains the separator is wrapped in double quotes, the quote character
            ' FromString uses to keep such a pair whole.
            If InStr(aPhr, Seperator) > 0 Then aPhr = """" & aPhr & """"
            aPhr += Seperator

            aText += aPhr
        End While

        ' Every pair is followed by a separator, so the last one is surplus.
        If aText <> "" Then aText = RCut(aText, Len(Seperator))

        Return aText
    End Function

    ''' <summary>
    ''' Saves environment to a file;
    ''' Each line contains a variable=value pair.
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Public Sub ToFile(ByVal FileName As String)
        ' The extra CRLF makes the last line end with a line break as well.
        Dim aData As String = Me.ToStringEx(ControlChars.CrLf) & ControlChars.CrLf
        ToolsA.SetFileContents(FileName, aData)
    End Sub

End Class
