Imports System.Net
Imports System.Threading

''' <summary>
''' An HTTP server on a free loopback port for the download tests. It serves the files added to
''' Files and answers 404 for anything else.
''' </summary>
Public Class LoopbackServer
    Implements IDisposable

    Public ReadOnly Files As New Dictionary(Of String, Byte())
    Public ReadOnly BaseUrl As String
    ''' <summary>
    ''' While reset, requests wait: a transfer stays under way.
    ''' </summary>
    Public ReadOnly Gate As New ManualResetEvent(True)
    Private mListener As New HttpListener

    Public Sub New()
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = DirectCast(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        BaseUrl = "http://127.0.0.1:" & Port & "/"
        mListener.Prefixes.Add(BaseUrl)
        mListener.Start()
        Dim Worker As New Thread(AddressOf Serve)
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    Private Sub Serve()
        While mListener.IsListening
            Dim Context As HttpListenerContext
            Try
                Context = mListener.GetContext()
            Catch
                Exit Sub
            End Try
            Gate.WaitOne()
            Dim Body As Byte() = Nothing
            SyncLock Files
                Files.TryGetValue(Context.Request.Url.AbsolutePath.TrimStart("/"c), Body)
            End SyncLock
            If Body Is Nothing Then
                Context.Response.StatusCode = 404
            Else
                Context.Response.ContentLength64 = Body.Length
                Context.Response.OutputStream.Write(Body, 0, Body.Length)
            End If
            Context.Response.Close()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Gate.Set()
        mListener.Close()
    End Sub

    ''' <summary>
    ''' Waits up to ten seconds for Condition, pumping window messages meanwhile.
    ''' </summary>
    Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        Dim Deadline As Date = Now.AddSeconds(10)
        While Now < Deadline
            If Condition() Then Return True
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return Condition()
    End Function

    Private Shared ReadOnly mAnswered As New HashSet(Of Form)

    ''' <summary>
    ''' Runs Answer on the first window that Matches once it is shown and wasn't answered yet, as
    ''' a user would answer a modal dialog.
    ''' </summary>
    Public Shared Sub AnswerWindow(ByVal Matches As Func(Of Form, Boolean), ByVal Answer As Action(Of Form))
        Dim Tmr As New Windows.Forms.Timer
        Tmr.Interval = 50
        AddHandler Tmr.Tick, Sub()
                                 For Each F As Form In Application.OpenForms
                                     If F.Visible AndAlso Not mAnswered.Contains(F) AndAlso Matches(F) Then
                                         Tmr.Stop()
                                         mAnswered.Add(F)
                                         Answer(F)
                                         Exit For
                                     End If
                                 Next
                             End Sub
        Tmr.Start()
    End Sub

    ''' <summary>
    ''' A new empty folder for downloaded files.
    ''' </summary>
    Public Shared Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "obsania-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

End Class
