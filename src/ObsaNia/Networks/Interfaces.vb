' Declares the contracts for a network provider: a connection-oriented client, a
' connection-oriented server, a connectionless peer, and the connection object the client and
' server produce. Connect returns a connection directly. ConnectAsync returns only a Boolean and
' leaves the connection to ConnectSuccess, while ConnectFailed carries the target instead. A
' server handler answers IncomingRequest through its ByRef Accept parameter. Peers and connections
' exchange plain text.
Namespace Networks

#Region "Interface-Base"

    Public Interface IConnectedNetworkProviderClient

        Function Connect(ByVal Target As INetworkConnectionInfo) As INetworkProviderConnection
        Function ConnectAsync(ByVal Target As INetworkConnectionInfo) As Boolean
        Event ConnectSuccess(ByRef Connection As INetworkProviderConnection)
        Event ConnectFailed(ByVal Target As INetworkConnectionInfo)

    End Interface

    Public Interface IConnectedNetworkProviderServer

        ''' <summary>
        ''' Where has no declared type, so it is Object and each implementation decides what it
        ''' accepts.
        ''' </summary>
        Function Listen(ByVal Where) As Boolean
        Sub StopListening()
        Delegate Sub IncomingRequestEventHandler(ByVal RequestInfo As INetworkConnectionInfo, ByRef Accept As Boolean)
        Delegate Sub ConnectedEventHandler(ByRef Connection As INetworkProviderConnection)
        Event IncomingRequest As IncomingRequestEventHandler
        Event Connected As ConnectedEventHandler

    End Interface

    Public Interface IConnectionlessNetworkProviderPeer

        Function Listen(ByVal Where) As Boolean
        Sub StopListening()
        Function SendText(ByVal Target As INetworkConnectionInfo, ByVal Text As String) As Boolean
        Event ReceivedText(ByVal Source As INetworkConnectionInfo, ByVal Text As String)

    End Interface

    ''' <summary>
    ''' Describes a connection's other end; each provider has its own kind.
    ''' </summary>
    Public Interface INetworkConnectionInfo
    End Interface

    Public Interface INetworkProviderConnection

        ReadOnly Property ConnectionInfo() As INetworkConnectionInfo
        Function SendText(ByVal Text As String) As Boolean
        Sub Disconnect()
        Event Terminated()
        Event ReceivedText(ByVal Text As String)

    End Interface

#End Region

End Namespace
