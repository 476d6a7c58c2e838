Imports ObsaNia
Imports ObsaNia.Shell

Public Class ShellTests

    <Fact>
    Public Sub LightweightPathHelpersWorkOnTheString()
        ' The added separator follows the path's style: a slash for the Unix path and a backslash
        ' for the drive path.
        Assert.Equal("/tmp/a/", Lightweight.LW_PathAddBackslash("/tmp/a"))
        Assert.Equal("C:\a\", Lightweight.LW_PathAddBackslash("C:\a"))
        Assert.Equal("/tmp/a", Lightweight.LW_PathRemoveBackslash("/tmp/a/"))
        ' Extension and file name come from the last segment only, so the dot in the folder "a.b"
        ' is ignored.
        Assert.Equal(".txt", Lightweight.LW_PathFindExtension("/tmp/a.b/c.txt"))
        Assert.Equal("c.txt", Lightweight.LW_PathFindFileName("/tmp/a.b/c.txt"))
        Assert.Equal("""a b""", Lightweight.LW_PathQuoteSpaces("a b"))
        Assert.Equal("/a/c", Lightweight.LW_PathCanonicalize("/a/b/../c"))
        ' 1536 / 1024 = 1.5, shown with two decimals as "1.50 KB".
        Assert.Equal("1.50 KB", Lightweight.LW_StrFormatByteSize(1536))
        ' 74000 ms is 74 s, or 1 min 14 sec. Kept to 2 significant digits, 74 becomes 70, giving
        ' "1 min 10 sec".
        Assert.Equal("1 min 10 sec", Lightweight.LW_StrFromTimeInterval(74000, 2))
        Assert.Equal("/tmp/a b/c", Lightweight.LW_PathAddAppend("/tmp/a b", "c"))
        Assert.True(Lightweight.LW_PathIsRelative("a/b"))
        Assert.False(Lightweight.LW_PathIsRelative("/a/b"))
        ' The spec holds patterns separated by semicolons, and matching ignores case, so
        ' "Report.TXT" matches "*.txt".
        Assert.True(Lightweight.LW_PathMatchSpec("Report.TXT", "*.doc;*.txt"))
    End Sub

    <Fact>
    Public Sub SpecialFoldersAreThisMachines()
        ' Expected values come from this machine's HOME and temp path. The temp path loses its
        ' trailing slash, and the recycle bin gives Nothing.
        Assert.Equal(Environment.GetEnvironmentVariable("HOME"), ShellTools.GetSpecialFolderLocation(ShellTools.ShellFolderConstants.Profile))
        Assert.Equal(Path.GetTempPath().TrimEnd("/"c), ShellTools.GetSpecialFolderLocation(ShellTools.ShellFolderConstants.Temp))
        Assert.Null(ShellTools.GetSpecialFolderLocation(ShellTools.ShellFolderConstants.RecycleBin))
        Assert.NotEqual(0, ShellTools.GetSpecialFolderPIDL(ShellTools.ShellFolderConstants.Profile))
    End Sub

    <Fact>
    Public Sub ExecStrStartsAScriptWithItsParametersInItsFolder()
        Dim Folder As String = LoopbackServer.NewFolder()
        Dim Script As String = Path.Combine(Folder, "write.sh")
        ' The script writes started.txt by a relative path, so the file lands in Folder only if
        ' ExecStr uses Folder as the working directory.
        IO.File.WriteAllText(Script, "#!/bin/sh" & vbLf & "echo ""$1"" > started.txt" & vbLf)
        ' The script needs the execute bit before it can be started directly.
        Process.Start("chmod", "+x " & Script).WaitForExit()

        Assert.True(ShellTools.ExecStr(Script, Parameters:="hello"))
        ' The test does not assume the script has finished when ExecStr returns, so it polls for
        ' the file and then for its full content.
        Assert.True(LoopbackServer.WaitFor(Function() IO.File.Exists(Path.Combine(Folder, "started.txt"))))
        Assert.True(LoopbackServer.WaitFor(Function() IO.File.ReadAllText(Path.Combine(Folder, "started.txt")) = "hello" & vbLf))
        Assert.False(ShellTools.ExecStr(Path.Combine(Folder, "missing.sh")))
    End Sub

    <Fact>
    Public Sub ToolsBReadsPlatformCursorAndTemporaryName()
        Assert.Equal(ToolsB.WindowsPlatformTypes.WinNT, ToolsB.GetWindowsPlatform())

        Dim X, Y As Integer
        ToolsB.SetMouseCursorPos(12, 34)
        ToolsB.GetMouseCursorPos(X, Y)
        Assert.Equal(12, X)
        Assert.Equal(34, Y)

        Dim Name As String = ToolsB.GenerateTempFileName("abc")
        Assert.StartsWith(Path.Combine(Path.GetTempPath(), "abc"), Name)
        Assert.True(IO.File.Exists(Name))
        IO.File.Delete(Name)
    End Sub

    <Fact>
    Public Sub PopupMenuWithSeparatorAndSubmenuReturnsTheDefaultEntry()
        Dim Menu As New SimplePopupMenu
        Menu.BackColor = Color.Red
        Menu.AddMenuItem("open", "Open")
        Menu.AddSeparator()
        Menu.AddMenuItem("more", "More")
        Menu.BeginSubmenu()
        Menu.AddMenuItem("first", "First")
        Menu.AddMenuItem("second", "Second", DefaultEntry:=True)
        ' Display throws while a submenu is still open.
        Assert.Throws(Of PopupMenuExcption)(Function() Menu.Display(IntPtr.Zero))
        Menu.CompleteSubmenu()
        ' Five items: open, the separator, more, first and second.
        Assert.Equal(5, Menu.ItemCount)
        ' With a zero window handle, Display returns the key of the entry marked DefaultEntry,
        ' even inside the submenu. Without such an entry it returns Nothing.
        Assert.Equal("second", Menu.Display(IntPtr.Zero))

        Dim Plain As New SimplePopupMenu
        ' AddMenuItem given only a single argument throws.
        Assert.Throws(Of PopupMenuExcption)(Function() Plain.AddMenuItem("empty"))
        Plain.AddMenuItem("only", "Only")
        Assert.Null(Plain.Display(IntPtr.Zero))
    End Sub

    <Fact>
    Public Sub CursorExFromAFileAndFromACursor()
        Dim FileName As String = Path.GetTempFileName()
        ' Any existing file, even an empty temporary one, gives a cursor with a non-zero handle.
        Assert.NotEqual(IntPtr.Zero, New CursorEx(FileName).ToCursor().Handle)
        Assert.Throws(Of ApplicationException)(Function() New CursorEx(FileName & ".missing"))
        Assert.Equal(Cursors.Hand.Handle, New CursorEx(Cursors.Hand).ToCursor().Handle)
    End Sub

End Class
