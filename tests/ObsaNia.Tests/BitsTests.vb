Imports ObsaNia.BITS

Public Class BitsTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own server on a fresh port
    ''' and its own Manager.
    ''' </summary>
    Private ReadOnly mServer As New LoopbackServer
    Private ReadOnly mBits As New Manager

    ''' <summary>
    ''' Each file's URL is BaseUrl plus its name, and the server strips the leading slash from the
    ''' request path, so a name given here is looked up as the same key in mServer.Files; all local
    ''' files go into one new folder.
    ''' </summary>
    Private Function NewJob(ByVal ParamArray Names As String()) As Job
        Dim J As Job = mBits.CreateJob("test")
        Dim Folder As String = LoopbackServer.NewFolder()
        For Each Name As String In Names
            J.AddFile(mServer.BaseUrl & Name, Path.Combine(Folder, Name))
        Next
        Return J
    End Function

    <Fact>
    Public Sub JobWithTwoFilesTransfersAndCompletes()
        mServer.Files("a.txt") = Text.Encoding.ASCII.GetBytes("first file")
        mServer.Files("b.bin") = New Byte() {0, 1, 2, 3, 255}
        Dim J As Job = NewJob("a.txt", "b.bin")
        Assert.Equal(JobStates.Suspended, J.State)

        J.Resume()
        Assert.True(LoopbackServer.WaitFor(Function() J.State = JobStates.Transferred))
        Dim Progress As JobProgressInfo = J.GetProgress()
        Assert.Equal(2, Progress.FilesTransferred)
        ' The byte total is the sum of both bodies: ten ASCII bytes for "first file" plus the five
        ' given bytes makes 15.
        Assert.Equal(15L, Progress.BytesTotal)
        Assert.True(J.TransferCompletionTime >= J.CreationTime)

        ' Files is read while the job is still Transferred, and the local copies are checked only
        ' after Complete has moved it to Acknowledged.
        Dim Files As File() = J.Files
        J.Complete()
        Assert.Equal(JobStates.Acknowledged, J.State)
        Assert.Equal("first file", IO.File.ReadAllText(Files(0).LocalName))
        Assert.Equal(mServer.Files("b.bin"), IO.File.ReadAllBytes(Files(1).LocalName))
        ' Exactly two entries in the download folder means nothing besides the two downloads is
        ' left there.
        Assert.Equal(2, Directory.GetFiles(Path.GetDirectoryName(Files(0).LocalName)).Length)
    End Sub

    <Fact>
    Public Sub Http404PutsTheJobInErrorWithItsInformation()
        Dim J As Job = NewJob("missing.txt")
        J.Resume()
        Assert.True(LoopbackServer.WaitFor(Function() J.State = JobStates.Error))

        Dim Info As JobErrorInfo = J.GetErrorInformation()
        Assert.Equal(ErrorContexts.RemoteFile, Info.Context)
        ' The code is BG_E_HTTP_ERROR_BASE plus the status: &H80190000 + &H194 (404) = &H80190194,
        ' which the stub's Describe turns into "The server returned HTTP status 404 (NotFound).",
        ' hence the check for "404".
        Assert.Equal(&H80190194, Info.Code)
        Assert.Contains("404", Info.Description)
        Assert.Equal("http", Info.Protocol)
        Assert.EndsWith("missing.txt", DirectCast(Info.File, File).RemoteURL)

        ' Serving the file now and resuming the job that is in Error is expected to retry it, and
        ' once it is transferred the error information carries no description.
        mServer.Files("missing.txt") = New Byte() {42}
        J.Resume()
        Assert.True(LoopbackServer.WaitFor(Function() J.State = JobStates.Transferred))
        Assert.Null(J.GetErrorInformation().Description)
        J.Cancel()
    End Sub

    <Fact>
    Public Sub SuspendStopsAndResumeGoesOn()
        mServer.Files("c.txt") = Text.Encoding.ASCII.GetBytes("third")
        Dim J As Job = NewJob("c.txt")
        J.Resume()
        ' Suspend follows Resume at once; the 300 ms wait then checks that the job stays Suspended
        ' and does not go on by itself.
        J.Suspend()
        Assert.Equal(JobStates.Suspended, J.State)
        Threading.Thread.Sleep(300)
        Assert.Equal(JobStates.Suspended, J.State)

        J.Resume()
        Assert.True(LoopbackServer.WaitFor(Function() J.State = JobStates.Transferred))
        J.Cancel()
    End Sub

    <Fact>
    Public Sub CancelRemovesTheJobAndItsTemporaryFiles()
        mServer.Files("d.txt") = Text.Encoding.ASCII.GetBytes("fourth")
        Dim J As Job = NewJob("d.txt")
        Dim Folder As String = Path.GetDirectoryName(J.Files(0).LocalName)
        J.Resume()
        Assert.True(LoopbackServer.WaitFor(Function() J.State = JobStates.Transferred))

        J.Cancel()
        Assert.Equal(JobStates.Cancelled, J.State)
        ' Jobs(True) asks for every user's jobs, so the cancelled job must be missing whoever owns
        ' it.
        Assert.DoesNotContain(mBits.Jobs(True), Function(Other) Other.ID = J.ID)
        Assert.Empty(Directory.GetFiles(Folder))
        ' With the job gone its ID no longer resolves, and the failure is expected as a
        ' BITSException.
        Assert.Throws(Of BITSException)(Sub() mBits.Job(J.ID).Cancel())
    End Sub

    <Fact>
    Public Sub UnknownJobIdRaisesBitsExceptionWithItsDescription()
        Dim Ex As BITSException = Assert.Throws(Of BITSException)(Function() mBits.Job(Guid.NewGuid()))
        ' The message is the stub's text for BG_E_NOT_FOUND, so the description must reach the
        ' exception unchanged.
        Assert.Equal("The requested job was not found.", Ex.Message)
    End Sub

    <Fact>
    Public Sub RefusedCallsRaiseBitsException()
        Dim J As Job = mBits.CreateJob("refused")
        ' A job without files, an ftp URL, a local folder that does not exist and a second Cancel
        ' are each expected to be refused.
        Assert.Throws(Of BITSException)(Sub() J.Resume())
        Assert.Throws(Of BITSException)(Sub() J.AddFile("ftp://127.0.0.1/x", Path.Combine(Path.GetTempPath(), "x")))
        Assert.Throws(Of BITSException)(Sub() J.AddFile(mServer.BaseUrl & "x", "/no/such/folder/x"))
        J.Cancel()
        Assert.Throws(Of BITSException)(Sub() J.Cancel())
    End Sub

    <Fact>
    Public Sub ProxyListsAndSettingsKeepTheirPlaces()
        Dim J As Job = mBits.CreateJob("settings")
        J.Priority = JobPriorities.Low
        J.MinimumRetryDelay = 30
        J.NoProgressTimeout = 90
        J.ProxyUsage = ProxyUsages.Override
        ' Proxy list and bypass list get different values, so that a swap between the two would
        ' show when they are read back.
        J.ProxyList = "proxy:8080"
        J.ProxyBypassList = "<local>"
        Assert.Equal(JobPriorities.Low, J.Priority)
        Assert.Equal(30, J.MinimumRetryDelay)
        Assert.Equal(90, J.NoProgressTimeout)
        Assert.Equal(ProxyUsages.Override, J.ProxyUsage)
        Assert.Equal("proxy:8080", J.ProxyList)
        Assert.Equal("<local>", J.ProxyBypassList)
        J.Cancel()
    End Sub

End Class
