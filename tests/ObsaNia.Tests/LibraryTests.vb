Imports ObsaNia
Imports ObsaNia.CCS
Imports ObsaNia.CoolControls

Public Class LibraryTests

    <Fact>
    Public Sub CodeProfilerReportsMergedSpans()
        Dim Profiler As New CodeProfiler
        Assert.Equal("Not enough samples", Profiler.ToString())
        ' Four samples 20 ms apart; "load" and "Load" differ only in case, and the report is
        ' expected to name 'Load' in that spelling, with a count of 2 iterations, alongside
        ' 'start'.
        For Each Caption As String In New String() {"start", "load", "start", "Load"}
            Profiler.AddSample(Caption)
            Threading.Thread.Sleep(20)
        Next
        Dim Report As String = Profiler.ToString()
        Assert.Contains("Time needed for 'Load': ", Report)
        Assert.Contains(" (average over 2 iterations)", Report)
        Assert.Contains("Time needed for 'start': ", Report)
        Assert.Contains("Lengthiest process: '", Report)
        ' With DoAverage off the report says "resulting from" instead of "average over", still for
        ' 2 iterations.
        Profiler.DoAverage = False
        Assert.Contains(" (resulting from 2 iterations)", Profiler.ToString())
    End Sub

    <Fact>
    Public Sub DummyTypeBuilderMakesPropertiesWithTheirAttributes()
        Dim Builder As New DummyTypeBuilder("Person")
        Builder.AddProperty("Name", GetType(String), "The name", "Data")
        Builder.AddProperty("Age", GetType(Integer))
        ' Reading a value before Finish is expected to throw ApplicationException, and a second
        ' Finish hands back the same instance.
        Assert.Throws(Of ApplicationException)(Function() Builder("Name"))
        Dim Instance As Object = Builder.Finish()
        Assert.Same(Instance, Builder.Finish())

        ' The builder's indexer reads and writes the finished instance's properties by name.
        Builder("Name") = "Ada"
        Builder("Age") = 36
        Assert.Equal("Ada", Builder("Name"))
        Assert.Equal(36, Builder("Age"))
        ' The third AddProperty argument is expected as the text of the property's
        ' DescriptionAttribute, while Age, added with a type only, is expected to carry no
        ' attribute at all.
        Dim Described = DirectCast(Instance.GetType().GetProperty("Name").GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False)(0), ComponentModel.DescriptionAttribute)
        Assert.Equal("The name", Described.Description)
        Assert.Empty(Instance.GetType().GetProperty("Age").GetCustomAttributes(False))
    End Sub

    ''' <summary>
    ''' Tries to apply while its settings load, and marks itself dirty.
    ''' </summary>
    Private Class SettingsPage
        Inherits CCSPage

        ''' <summary>
        ''' Starts True, so a False afterwards can only come from the ApplyChanges call made during
        ''' loading.
        ''' </summary>
        Public AppliedWhileLoading As Boolean = True
        Public Applied As Integer

        Protected Overrides Function ReadSettingsInt() As Boolean
            ' ApplyChanges runs here from inside ReadSettings and is expected to refuse; mDirty is
            ' set directly to mark unsaved changes.
            AppliedWhileLoading = ApplyChanges()
            mDirty = True
            Return True
        End Function

        Protected Overrides Function ApplyChangesInt() As Boolean
            ' Counts how often ApplyChanges got through to the page's own code.
            Applied += 1
            Return True
        End Function
    End Class

    <Fact>
    Public Sub CcsPageRefusesToApplyWhileLoadingAndApplyClearsDirty()
        Dim Page As New SettingsPage
        Assert.True(Page.ReadSettings())
        Assert.False(Page.AppliedWhileLoading)
        Assert.True(Page.IsDirty)
        Assert.True(Page.ApplyChanges())
        ' One call, not two: the refused call during loading never reached ApplyChangesInt.
        Assert.Equal(1, Page.Applied)
        Assert.False(Page.IsDirty)
        ' A page that does not set Caps is expected to report None.
        Assert.Equal(CCSPageCaps.None, Page.Caps)
    End Sub

    <Fact>
    Public Sub PathTextBoxAndStarcraftButtonLayOutOnAForm()
        Using Host As New Form
            Dim PathBox As New PathTextBox
            Dim Button As New StarcraftButton
            ' The button goes below the path box, which stays at the form's top left, so the two
            ' do not overlap on screen.
            Button.Location = New Point(10, 60)
            Host.Controls.AddRange(New Control() {PathBox, Button})
            Host.Show()
            Dim Changes As Integer
            ' Counts PathChanged so that the test can tell the Text change fires it once while the
            ' Width change fires nothing.
            AddHandler PathBox.PathChanged, Sub() Changes += 1

            PathBox.Width = 300
            PathBox.Text = "/tmp"
            Dim Inner As Control = PathBox.Controls("txtPath")
            Dim Browse As Control = PathBox.Controls("cmdBrowse")
            ' The inner text box takes the width left of the browse button, the button sits right
            ' against it, and the control's height follows the text box.
            Assert.Equal(300 - Browse.Width, Inner.Width)
            Assert.Equal(Inner.Right, Browse.Left)
            Assert.Equal(Inner.Height, PathBox.Height)
            Assert.Equal("/tmp", Inner.Text)
            Assert.Equal(1, Changes)

            Button.BorderColor = Color.Blue
            ' Two DoEvents let the pending paint messages be handled, so the new border color is
            ' on screen before it is copied.
            Application.DoEvents()
            Application.DoEvents()
            ' Only the button's area is copied, to the bitmap's origin, so the pixel positions
            ' below are relative to the button; the check needs the form really visible on the
            ' desktop.
            Dim Screen As New Bitmap(Host.Width, Host.Height)
            Using G As Graphics = Graphics.FromImage(Screen)
                G.CopyFromScreen(Button.PointToScreen(Point.Empty), Point.Empty, Button.Size)
            End Using
            ' The top edge at mid width is expected in the border color, and the middle of the
            ' face in the default control color.
            Assert.Equal(Color.Blue.ToArgb(), Screen.GetPixel(Button.Width \ 2, 0).ToArgb())
            Assert.Equal(SystemColors.Control.ToArgb(), Screen.GetPixel(Button.Width \ 2, Button.Height \ 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub BrowseButtonSetsTheChosenFolderAndCancelKeepsThePath()
        Using Host As New Form
            Dim PathBox As New PathTextBox
            Host.Controls.Add(PathBox)
            Host.Show()
            PathBox.Text = "/kept"
            Dim Browse As Button = DirectCast(PathBox.Controls("cmdBrowse"), Button)
            Dim Shown As New List(Of String)
            ' Any window other than the host is taken as the folder dialog; the texts of its
            ' controls are collected and then it is cancelled.
            LoopbackServer.AnswerWindow(Function(F) F IsNot Host, Sub(F)
                                                                      For Each C As Control In F.Controls
                                                                          Shown.Add(C.Text)
                                                                      Next
                                                                      F.DialogResult = DialogResult.Cancel
                                                                  End Sub)
            Browse.PerformClick()
            Assert.Contains("Please select a folder:", Shown)
            ' Cancel leaves the path as it was.
            Assert.Equal("/kept", PathBox.Text)

            LoopbackServer.AnswerWindow(Function(F) F IsNot Host, Sub(F)
                                                                      For Each C As Control In F.Controls
                                                                          If TypeOf C Is TreeView Then
                                                                              ' Choosing the tree's first node and pressing the
                                                                              ' accept button is expected to yield the Desktop
                                                                              ' folder, so that node stands for the Desktop.
                                                                              DirectCast(C, TreeView).SelectedNode = DirectCast(C, TreeView).Nodes(0)
                                                                          End If
                                                                      Next
                                                                      DirectCast(F.AcceptButton, Button).PerformClick()
                                                                  End Sub)
            Browse.PerformClick()
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), PathBox.Text)
        End Using
    End Sub

End Class
