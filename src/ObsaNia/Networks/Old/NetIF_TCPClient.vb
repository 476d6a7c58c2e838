' Implements the same server and connection interfaces over a LANREFEN.WSN component instead of
' sockets. NPWSNServer forwards the component's connection requests and client-connected events,
' and each NPWSNConnection relays sending, closing, incoming data and termination for the
' component it is given. The server hands every connection its own single component, so all
' connections from one server receive the same IncomingData and ConnectionTerminated events.
Namespace Networks.Old
	Public Class NPWSNServer
		Implements IConnectedNetworkProviderServer

		Private WithEvents mWSN As LANREFEN.WSN

		Public Event Connected(ByRef Connection As INetworkProviderConnection) Implements IConnectedNetworkProviderServer.Connected
		Public Event IncomingRequest(ByVal RequestInfo As INetworkConnectionInfo, ByRef Accept As Boolean) Implements IConnectedNetworkProviderServer.IncomingRequest


		''' <summary>
		''' Any failure creating the component is swallowed, which leaves mWSN as Nothing.
		''' </summary>
		Public Sub New()
			Try
				mWSN = New LANREFEN.WSNClass
			Catch
			End Try
		End Sub

		Public Overloads Function Listen(ByVal Where As Object) As Boolean Implements IConnectedNetworkProviderServer.Listen
			' Here Where must convert to an integer port, not a ListenInfo as in the TCP server.
			Dim myPort As Integer = CType(Where, Integer)
			Return mWSN.StartListening(myPort, True)
		End Function

		Public Sub StopListening() Implements IConnectedNetworkProviderServer.StopListening
			mWSN.StopListening()
		End Sub

		Private Sub mWSN_ConnectionRequest(ByVal hostname As String, ByVal HostIP As String, ByRef Accept As Boolean) Handles mWSN.ConnectionRequest
			' The component reports no port, so the info carries 0, and Accept flows back to the
			' component by reference.
			RaiseEvent IncomingRequest(New NPWSNInfo(hostname, HostIP, 0), Accept)
		End Sub

		Private Sub mWSN_ClientConnected() Handles mWSN.ClientConnected
			' Each client gets a new wrapper around the server's own component.
			RaiseEvent Connected(New NPWSNConnection(mWSN))
		End Sub

	End Class
	Public Class NPWSNInfo
		Implements INetworkConnectionInfo

		Public HostName As String
		Public HostIP As String
		Public Port As Integer

		Public Sub New(ByVal Hostname As String, ByVal HostIP As String, ByVal Port As Integer)
			Me.HostName = Hostname
			Me.Port = Port
			Me.HostIP = HostIP
		End Sub

	End Class

	Public Class NPWSNConnection
		Implements INetworkProviderConnection

		Friend WithEvents mWSN As LANREFEN.WSN

		Public Event Terminated() Implements INetworkProviderConnection.Terminated
		Public Event ReceivedText(ByVal Text As String) Implements INetworkProviderConnection.ReceivedText

		Public Sub New(ByVal WSN As LANREFEN.WSN)
			mWSN = WSN
		End Sub

		''' <summary>
		''' The component reports no details of the other end, so this is always an empty info.
		''' </summary>
		Public ReadOnly Property ConnectionInfo() As INetworkConnectionInfo Implements INetworkProviderConnection.ConnectionInfo
			Get
				Return New NPWSNInfo("", "", 0)
			End Get
		End Property

		''' <summary>
		''' SendData reports no result, so this always returns True.
		''' </summary>
		Public Function SendText(ByVal Text As String) As Boolean Implements INetworkProviderConnection.SendText
			mWSN.SendData(Text)
			Return True
		End Function

		Public Sub Disconnect() Implements INetworkProviderConnection.Disconnect
			' Closing goes through the shared component, so it affects every wrapper holding it.
			mWSN.CloseConnection()
		End Sub

		Private Sub mWSN_IncomingData(ByVal DataStr As String) Handles mWSN.IncomingData
			RaiseEvent ReceivedText(DataStr)
		End Sub

		Private Sub mWSN_ConnectionTerminated() Handles mWSN.ConnectionTerminated
			RaiseEvent Terminated()
		End Sub
	End Class

End Namespace
