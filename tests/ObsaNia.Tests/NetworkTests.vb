Imports System.Net.Sockets
Imports ObsaNia.Networks
Imports ObsaNia.Networks.Old

Public Class NetworkTests

    <Fact>
    Public Sub TcpServerOffersClientsThatAreRefusedOrAcceptedAndTextGoesBothWays()
        Dim Server As New NetProviderTCPServer
        Dim Where As NetProviderTCPServer.ListenInfo
        ' Binding a TcpListener to port 0 lets the system choose a free loopback port. The
        ' listener is stopped right away, so the server under test can listen on that same number.
        Dim Probe As New TcpListener(Net.IPAddress.Loopback, 0)
        Probe.Start()
        Where.LocalPort = DirectCast(Probe.LocalEndpoint, Net.IPEndPoint).Port
        Probe.Stop()
        Where.LocalIP = "127.0.0.1"
        Assert.True(Server.Listen(Where, False))

        ' The IncomingRequest handler reads Accept at the moment each client is offered. Flipping
        ' Accept between the two clients decides that the first is refused and the second is
        ' accepted.
        Dim Accept As Boolean = False
        Dim Offered As Integer
        Dim Connection As TCPConnection = Nothing
        Dim Viewed As INetworkProviderConnection = Nothing
        ' IncomingRequest returns its decision through the ByRef Allow argument. Offered counts
        ' the offers, so the wait below can tell when the first client has arrived.
        AddHandler Server.IncomingRequest, Sub(Info As TCPIPConnectionInfo, ByRef Allow As Boolean)
                                               Offered += 1
                                               Allow = Accept
                                           End Sub
        AddHandler Server.Connected, Sub(ByRef C As TCPConnection) Connection = C
        ' The same Connected event is also reached through IConnectedNetworkProviderServer, with
        ' the connection typed as INetworkProviderConnection. Both handlers must receive the very
        ' same object.
        AddHandler DirectCast(Server, IConnectedNetworkProviderServer).Connected, Sub(ByRef C As INetworkProviderConnection) Viewed = C

        Dim Refused As New TcpClient("127.0.0.1", Where.LocalPort)
        ' CheckNow is called on every poll, so pending clients are processed from the test thread.
        ' The wait ends once one offer has been counted.
        Assert.True(LoopbackServer.WaitFor(Function()
                                               Server.CheckNow()
                                               Return Offered = 1
                                           End Function))
        Assert.Null(Connection)
        ' The server is expected to close a refused client, so Read returns 0 at end of stream.
        ' The 2000 ms receive timeout makes a socket that stays open throw instead of blocking the
        ' test.
        Refused.ReceiveTimeout = 2000
        Assert.Equal(0, Refused.GetStream().Read(New Byte(0) {}, 0, 1))

        Accept = True
        Dim Client As New TcpClient("127.0.0.1", Where.LocalPort)
        Assert.True(LoopbackServer.WaitFor(Function()
                                               Server.CheckNow()
                                               Return Connection IsNot Nothing
                                           End Function))
        Assert.Same(Connection, Viewed)
        ' With AutoReceive off, incoming text is delivered only when CheckForMessages is called,
        ' which the wait below does on each poll.
        Connection.AutoReceive = False

        Assert.True(Connection.SendText("hello"))
        Dim Buffer(4) As Byte
        ' The five-byte buffer matches the five characters of "hello".
        Client.GetStream().Read(Buffer, 0, 5)
        Assert.Equal("hello", Text.Encoding.ASCII.GetString(Buffer))

        Dim Received As String = ""
        ' Received is appended to rather than assigned, so the check passes whether "world"
        ' arrives in one chunk or in several.
        AddHandler Connection.ReceivedText, Sub(T) Received &= T
        Client.GetStream().Write(Text.Encoding.ASCII.GetBytes("world"), 0, 5)
        Assert.True(LoopbackServer.WaitFor(Function()
                                               Connection.CheckForMessages()
                                               Return Received = "world"
                                           End Function))

        ' A handler slower than the poll interval still gets the text in the order it was sent.
        Dim Texts As New List(Of String)
        ' This handler is added alongside the first one, so later text still goes into Received as
        ' well. The 600 ms pause on "first" outlasts the 300 ms gap before "last" is written.
        AddHandler Connection.ReceivedText, Sub(T)
                                                If T = "first" Then Threading.Thread.Sleep(600)
                                                ' Texts is locked in case the handler runs on
                                                ' another thread while the test thread reads Count.
                                                SyncLock Texts
                                                    Texts.Add(T)
                                                End SyncLock
                                            End Sub
        ' With AutoReceive on, text is delivered without calls to CheckForMessages, so the wait
        ' below only watches Texts.
        Connection.AutoReceive = True
        Client.GetStream().Write(Text.Encoding.ASCII.GetBytes("first"), 0, 5)
        ' The pause keeps the two writes apart, so "first" and "last" reach the handler as
        ' separate texts and not as one "firstlast".
        Threading.Thread.Sleep(300)
        Client.GetStream().Write(Text.Encoding.ASCII.GetBytes("last"), 0, 4)
        Assert.True(LoopbackServer.WaitFor(Function() Texts.Count = 2))
        ' If "last" were handled while "first" was still sleeping, it would have been added first
        ' and this check would fail.
        Assert.Equal({"first", "last"}, Texts)

        ' Disconnect and two calls to StopListening must all return without throwing. The second
        ' call stops a server that is already stopped.
        Connection.Disconnect()
        Server.StopListening()
        Server.StopListening()
        Refused.Close()
        Client.Close()
    End Sub

    ''' <summary>
    ''' Stands in for the LANREFEN component, which needs COM: it records what is sent and raises
    ''' the component's events on request.
    ''' </summary>
    Private Class FakeWsn
        Implements LANREFEN.WSN

        ''' <summary>
        ''' Every SendData call is appended here, so a test can compare the whole outgoing text at
        ''' once.
        ''' </summary>
        Public Sent As String = ""
        ''' <summary>
        ''' CloseConnection sets this, showing that Disconnect reached the component.
        ''' </summary>
        Public Closed As Boolean

        Public Event ConnectionRequest As LANREFEN.__WSN_ConnectionRequestEventHandler Implements LANREFEN.__WSN_Event.ConnectionRequest
        Public Event ClientConnected As LANREFEN.__WSN_ClientConnectedEventHandler Implements LANREFEN.__WSN_Event.ClientConnected
        Public Event IncomingData As LANREFEN.__WSN_IncomingDataEventHandler Implements LANREFEN.__WSN_Event.IncomingData
        Public Event ConnectionTerminated As LANREFEN.__WSN_ConnectionTerminatedEventHandler Implements LANREFEN.__WSN_Event.ConnectionTerminated

        Public Sub Receive(ByVal Text As String)
            RaiseEvent IncomingData(Text)
        End Sub

        Public Sub Terminate()
            RaiseEvent ConnectionTerminated()
        End Sub

        Public Sub SendData(ByVal DataStr As String) Implements LANREFEN.IWsnControl.SendData
            Sent &= DataStr
        End Sub

        Public Sub CloseConnection() Implements LANREFEN.IWsnControl.CloseConnection
            Closed = True
        End Sub

        ''' <summary>
        ''' These tests do not use listening or connecting. StartListening reports success and
        ''' OpenConnection reports failure, and neither does anything else.
        ''' </summary>
        Public Function StartListening(ByVal LocalPort As Integer, Optional ByVal AutoReListen As Boolean = False) As Boolean Implements LANREFEN.IWsnControl.StartListening
            Return True
        End Function

        Public Sub StopListening() Implements LANREFEN.IWsnControl.StopListening
        End Sub

        Public Function OpenConnection(ByVal RemoteHostNameOrIP As String, ByVal RemotePort As String, Optional ByVal MaxTimeout As Integer = -1) As Boolean Implements LANREFEN.IWsnControl.OpenConnection
            Return False
        End Function

        ''' <summary>
        ''' The remaining members only satisfy the interface and keep their default values.
        ''' </summary>
        Public Property LastErrorDesc As String Implements LANREFEN.IWsnControl.LastErrorDesc
        Public Property TimeOut As Integer Implements LANREFEN.IWsnControl.TimeOut
        Public ReadOnly Property LocalIP As String Implements LANREFEN.IWsnControl.LocalIP
        Public ReadOnly Property LocalHostName As String Implements LANREFEN.IWsnControl.LocalHostName
        Public ReadOnly Property Status As LANREFEN.WSNStatusConstants Implements LANREFEN.IWsnControl.Status
        Public ReadOnly Property WSStatus As Integer Implements LANREFEN.IWsnControl.WSStatus
        Public Property EnableBugfix As Boolean Implements LANREFEN.IWsnControl.EnableBugfix
        Public Property WinsockMode As Short Implements LANREFEN.IWsnControl.WinsockMode
        Public Property SimpleCommandMode As Boolean Implements LANREFEN.IWsnControl.SimpleCommandMode
        Public Property DebugLog As Boolean Implements LANREFEN.IWsnControl.DebugLog
    End Class

    <Fact>
    Public Sub WsnConnectionCarriesTextOverTheComponent()
        Dim Wsn As New FakeWsn
        ' The test reaches NPWSNConnection only through INetworkProviderConnection, so the
        ' interface events must forward the component's events.
        Dim Connection As INetworkProviderConnection = New NPWSNConnection(Wsn)
        Dim Received As String = ""
        Dim Terminated As Boolean
        AddHandler Connection.ReceivedText, Sub(T) Received &= T
        AddHandler Connection.Terminated, Sub() Terminated = True

        Assert.True(Connection.SendText("ping"))
        Assert.Equal("ping", Wsn.Sent)
        ' RaiseEvent calls the handlers on this thread, so Received and Terminated can be checked
        ' on the next line.
        Wsn.Receive("pong")
        Assert.Equal("pong", Received)
        Wsn.Terminate()
        Assert.True(Terminated)
        Connection.Disconnect()
        Assert.True(Wsn.Closed)
    End Sub

End Class
