Imports ObsaNia.Shell

Public Class ShellTests

    <Fact>
    Public Sub LightweightPathHelpersWorkOnTheString()
        Assert.Equal("/tmp/a/", Lightweight.LW_PathAddBackslash("/tmp/a"))
        Assert.Equal("C:\a\", Lightweight.LW_PathAddBackslash("C:\a"))
        Assert.Equal("/tmp/a", Lightweight.LW_PathRemoveBackslash("/tmp/a/"))
        Assert.Equal(".txt", Lightweight.LW_PathFindExtension("/tmp/a.b/c.txt"))
        Assert.Equal("c.txt", Lightweight.LW_PathFindFileName("/tmp/a.b/c.txt"))
        Assert.Equal("""a b""", Lightweight.LW_PathQuoteSpaces("a b"))
        Assert.Equal("/a/c", Lightweight.LW_PathCanonicalize("/a/b/../c"))
        Assert.Equal("1.50 KB", Lightweight.LW_StrFormatByteSize(1536))
        Assert.Equal("1 min 10 sec", Lightweight.LW_StrFromTimeInterval(74000, 2))
    End Sub

End Class
