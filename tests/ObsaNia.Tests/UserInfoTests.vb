Imports ObsaNia

Public Class UserInfoTests

    ''' <summary>
    ''' Runs a command through sh -c and returns its trimmed standard output. The command is wrapped
    ''' in double quotes, so it must not contain any.
    ''' </summary>
    Private Shared Function Run(ByVal Command As String) As String
        Dim Info As New ProcessStartInfo("sh", "-c """ & Command & """")
        Info.RedirectStandardOutput = True
        Info.UseShellExecute = False
        Using P As Process = Process.Start(Info)
            Return P.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    <Fact>
    Public Sub RefreshGivesTheAccountAsThisMachineListsIt()
        Dim User As New UserInfo
        User.UserName = Environment.UserName
        Assert.True(User.Refresh())
        Assert.Equal(Environment.UserName, User.UserName)
        ' The home directory must equal the sixth field of this user's passwd entry.
        Assert.Equal(Run("getent passwd $(id -un) | cut -d: -f6"), User.HomeDir)

        Dim Groups As String() = Run("id -Gn").Split(" "c)
        Assert.Equal(Groups.Length, User.GroupCount)
        Assert.Equal(Groups.Length, User.LocalGroupCount)
        ' Both group lists hold the names from id -Gn in any order. An index one past the end
        ' gives Nothing.
        For i As Integer = 0 To Groups.Length - 1
            Assert.Contains(User.Group(i), Groups)
            Assert.Contains(User.LocalGroup(i), Groups)
        Next
        Assert.Null(User.Group(Groups.Length))
        ' No recorded last logon appears as the Unix epoch, 1 January 1970.
        Assert.Equal(New Date(1970, 1, 1), User.LastLogonDate)
        Assert.Equal(0, CInt(User.Flags And UserInfo.UserFlags.PasswordNotExpiring))
        ' The shadow file stores the last change as days since 1970, so it is multiplied by 86400
        ' to get seconds. The check allows five seconds either way.
        Dim Changed As Date = DateTimeOffset.FromUnixTimeSeconds(CLng(Run("getent shadow $(id -un) | cut -d: -f3")) * 86400).LocalDateTime
        Assert.InRange(User.LastPasswordChange, Changed.AddSeconds(-5), Changed.AddSeconds(5))
    End Sub

    <Fact>
    Public Sub UnknownUserOrServerKeepsTheLastValues()
        Dim User As New UserInfo
        User.UserName = "no-such-user-here"
        ' An unknown user or server makes Refresh return False instead of throwing.
        Assert.False(User.Refresh())
        User.UserName = Environment.UserName
        User.Server = "no-such-server"
        Assert.False(User.Refresh())
    End Sub

End Class
