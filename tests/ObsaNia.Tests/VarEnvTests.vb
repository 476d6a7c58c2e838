Imports System.Runtime.Serialization.Formatters.Binary
Imports ObsaNia

Public Class VarEnvTests

    Private Shared Function Sample() As VarEnv
        Dim Env As New VarEnv
        ' Pairs are separated by semicolons, and a quoted value may contain spaces.
        Env.FromString("Green=1;Cross=2;Fish=""Spinnaker tree fish""")
        ' "a;b" contains the pair separator, so ToString must write it in a form that FromString
        ' reads back whole.
        Env.SetVal("List", "a;b")
        Return Env
    End Function

    Private Shared Sub AssertSameVariables(ByVal Expected As VarEnv, ByVal Actual As VarEnv)
        Assert.Equal(Expected.Count, Actual.Count)
        ' Names are looked up in lower case although the sample set them in mixed case. The
        ' different defaults "?" and "!" make a variable missing on either side fail the check.
        For Each Name As String In New String() {"green", "cross", "fish", "list"}
            Assert.Equal(Expected.GetVal(Name, "?"), Actual.GetVal(Name, "!"))
        Next
    End Sub

    <Fact>
    Public Sub FromStringSplitsQuotedPairsAndToStringGivesThemBack()
        Dim Env As VarEnv = Sample()
        Assert.Equal("1", Env("GREEN"))
        Assert.Equal("Spinnaker tree fish", Env.GetVal("Fish"))
        ' Known %name% references are replaced, and unknown ones such as %y% are left as written.
        Assert.Equal("1 and %y%", Env.ExpandString("%green% and %y%"))

        Dim Copy As New VarEnv
        Copy.FromString(Env.ToString())
        AssertSameVariables(Env, Copy)
    End Sub

    <Fact>
    Public Sub FileRoundTripAndSections()
        Dim Env As VarEnv = Sample()
        Dim FileName As String = Path.GetTempFileName()
        Env.ToFile(FileName)
        Dim Copy As New VarEnv
        Copy.FromFile(FileName)
        AssertSameVariables(Env, Copy)

        IO.File.WriteAllText(FileName, "[First]" & vbCrLf & "a=1" & vbCrLf & "[Second]" & vbCrLf & "b=2" & vbCrLf)
        Dim Section As New VarEnv
        ' Section names match without regard to case, so "first" loads [First] and nothing from
        ' [Second].
        Section.FromFile(FileName, "first")
        Assert.Equal("1", Section("a"))
        Assert.False(Section.Exists("b"))
        ' Loading a missing section keeps the variables already loaded, so the count stays 1.
        Section.FromFile(FileName, "missing")
        Assert.Equal(1, Section.Count)
    End Sub

    <Fact>
    Public Sub CopyFromKeepsOrOverwritesAndSerializationKeepsAll()
        Dim Env As VarEnv = Sample()
        Dim Other As New VarEnv
        Other.SetVal("green", "9")
        ' Without overwrite, CopyFrom only adds names that are missing, so green keeps 9 while
        ' cross is copied in.
        Other.CopyFrom(Env)
        Assert.Equal("9", Other("green"))
        Assert.Equal("2", Other("cross"))
        Other.CopyFrom(Env, True)
        Assert.Equal("1", Other("green"))

        Dim Prefixed As New VarEnv
        Prefixed.SetVal("green", "Keep")
        Prefixed.SetVal("p_cross", "9")
        ' The prefix " P_ " is trimmed and added to each copied name, giving p_green. The existing
        ' p_cross keeps 9, and the unprefixed green is left alone.
        Prefixed.CopyFrom(Env, False, " P_ ")
        Assert.Equal("Keep", Prefixed("green"))
        Assert.Equal("1", Prefixed("p_green"))
        Assert.Equal("9", Prefixed("p_cross"))
        Prefixed.CopyFrom(Env, True, "p_")
        Assert.Equal("2", Prefixed("p_cross"))

        Dim Stream As New MemoryStream
        Dim Formatter As New BinaryFormatter
        Formatter.Serialize(Stream, Env)
        Stream.Position = 0
        AssertSameVariables(Env, DirectCast(Formatter.Deserialize(Stream), VarEnv))
    End Sub

End Class
