' Serves TCP on a local port. NetProviderTCPServer starts a listener and polls it on a half-second
' timer, or through CheckNow. For each pending socket it asks handlers through IncomingRequest,
' then wraps accepted sockets in a TCPConnection and raises Connected. Each TCPConnection polls
' its own socket every 200 ms, joins the waiting bytes into one ASCII string for ReceivedText, and
' raises Terminated once when it finds the socket disconnected. Every event is raised twice, once
' with its typed signature and once through the interface event.
Namespace Networks
	Public Class NetProviderTCPServer
		Implements IConnectedNetworkProviderServer

		' Networking Provider for TCP/IP acting as a Host

		Public Structure ListenInfo
			Dim LocalPort As Long
			''' <summary>
			''' When LocalIP is empty, the listener binds to every local address; otherwise the text
			''' must parse as an IP address, or IPAddress.Parse throws.
			''' </summary>
			Dim LocalIP As String
		End Structure

		Event Connected(ByRef Connection As TCPConnection)
		Private Event ICNPS_Connected(ByRef Connection As INetworkProviderConnection) Implements IConnectedNetworkProviderServer.Connected
		Event IncomingRequest(ByVal RequestInfo As TCPIPConnectionInfo, ByRef Accept As Boolean)
		Private Event ICNPS_IncomingRequest(ByVal RequestInfo As INetworkConnectionInfo, ByRef Accept As Boolean) Implements IConnectedNetworkProviderServer.IncomingRequest

		Private WithEvents mTimer As System.Timers.Timer

		Private mListener As Net.Sockets.TcpListener

		''' <summary>
		''' Listen always returns True, so bind or parse failures surface as exceptions. With
		''' AutoCheck False no polling starts, and the caller must call CheckNow itself.
		''' </summary>
		Public Function Listen(ByVal Where As ListenInfo, Optional ByVal AutoCheck As Boolean = True) As Boolean
			'Returns whether we successfully started listening
			Dim MyReturn As Boolean = True

			'init the listener
			If Where.LocalIP = "" Then
				mListener = New System.Net.Sockets.TcpListener(Where.LocalPort)
			Else
				mListener = New System.Net.Sockets.TcpListener(System.Net.IPAddress.Parse(Where.LocalIP), Where.LocalPort)
			End If
			mListener.Start()

			'init local timer
			mTimer = New System.Timers.Timer
			' System.Timers.Timer raises Elapsed on a thread-pool thread, so CheckNow and every
			' Connected handler run off the caller's thread.
			mTimer.Interval = 500 ' half a sec

			'start checking
			If AutoCheck Then mTimer.Start()

			Return MyReturn
		End Function

		''' <summary>
		''' Calling this before Listen, or a second time, does nothing. Accepted connections keep
		''' their own timers and sockets and go on running.
		''' </summary>
		Public Sub StopListening()
			If mListener Is Nothing = False Then
				mTimer.Stop()
				mListener.Stop()
				mTimer = Nothing
				mListener = Nothing

				'DO NOT DISPOSE CONNECTIONS TO THE CLIENTS
			End If
		End Sub

		Public Sub CheckNow()
			'Check if anyone's trying to connect
			While mListener.Pending
				' Pending is true only while a connection waits, so AcceptSocket returns at once
				' here instead of blocking.
				Dim RequesterSocket As System.Net.Sockets.Socket = mListener.AcceptSocket
				If RequesterSocket Is Nothing = False Then

					'allow other code to handle the connection
					Dim myAccept As Boolean = True
					' Both events share myAccept, so whatever value the last handler of either
					' event leaves decides whether the socket is kept. The request info passed is
					' Nothing.
					RaiseEvent IncomingRequest(Nothing, myAccept)
					RaiseEvent ICNPS_IncomingRequest(Nothing, myAccept)
					If myAccept = False Then
						RequesterSocket.Close()
					Else
						'the recruiter decides to accept the client
						Dim myConn As New TCPConnection(RequesterSocket)
						' The server keeps no reference to the connection, so handlers must hold
						' on to it.
						RaiseEvent Connected(myConn)
						RaiseEvent ICNPS_Connected(myConn)

						'free temp variables
						RequesterSocket = Nothing
						myConn = Nothing
					End If

				End If

			End While

		End Sub


		Private Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed
			CheckNow()
		End Sub

		''' <summary>
		''' Where must be a boxed ListenInfo, or the cast throws.
		''' </summary>
		Public Function Listen(ByVal Where As Object) As Boolean Implements IConnectedNetworkProviderServer.Listen
			Return Listen(CType(Where, ListenInfo), True)
		End Function

		Public Sub ICNPS_StopListening() Implements IConnectedNetworkProviderServer.StopListening
			StopListening()
		End Sub

	End Class

	Public Class TCPIPConnectionInfo
		Implements INetworkConnectionInfo

		Public Host As String
		Public Port As Integer

		Public Sub New()
			Host = ""
			Port = 0
		End Sub

		Public Sub New(ByVal Host As String, ByVal Port As Integer)
			Me.Host = Host
			Me.Port = Port
		End Sub

	End Class

	Public Class TCPConnection

		Implements INetworkProviderConnection
		Implements IDisposable

		Private WithEvents mTimer As System.Timers.Timer

		Event ReceivedText(ByVal Text As String)
		Private Event ICNP_ReceivedText(ByVal Text As String) Implements INetworkProviderConnection.ReceivedText
		Event Terminated()
		Private Event ICNP_Terminated() Implements INetworkProviderConnection.Terminated

		Private mSocket As System.Net.Sockets.Socket
		Private mDisconnectSignaled As Boolean

		Friend Sub New(ByRef Client As System.Net.Sockets.Socket)
			'keep the socket
			mSocket = Client

			'set it up
			mSocket.Blocking = True

			'init local timer
			mTimer = New System.Timers.Timer
			mTimer.Interval = 200
			mTimer.Start()
		End Sub

		''' <summary>
		''' This always reports an empty host and port 0; the socket's endpoints are not read.
		''' </summary>
		Public ReadOnly Property ConnectionInfo() As INetworkConnectionInfo Implements INetworkProviderConnection.ConnectionInfo
			Get
				Return New TCPIPConnectionInfo("", 0)
			End Get
		End Property

		Public Property AutoReceive() As Boolean
			Get
				Return mTimer.Enabled
			End Get
			Set(ByVal value As Boolean)
				mTimer.Enabled = value
			End Set
		End Property

		''' <summary>
		''' On a disconnected socket this raises Terminated (once) and returns False. Otherwise text
		''' goes out as ASCII, which turns characters outside ASCII into the encoder's replacement
		''' byte. The result is True only when Send took every byte, and False otherwise.
		''' </summary>
		Public Function SendText(ByVal Text As String) As Boolean
			If mSocket.Connected = False Then
				Me.SignalDisconnect()
				Return Nothing
			End If

			Dim myBuffer() As Byte = (System.Text.Encoding.ASCII.GetBytes(Text))

			Dim mySent As Integer = mSocket.Send(myBuffer)

			If mySent = myBuffer.Length Then
				Return True
			End If
		End Function

		Public Sub CheckForMessages()
			If mSocket.Connected = False Then
				Me.SignalDisconnect()
				Exit Sub
			End If

			' Data is read in 256-byte chunks while Available is nonzero, so a 600-byte backlog is
			' read as 256, 256 and 88 bytes and raised as one string. Bytes that arrive after
			' Available reaches zero wait for the next call.
			Dim myBuffer(255) As Byte
			Dim myReceived As Integer
			Dim myText As String = ""

			While Not mSocket.Available = 0
				'get the packet
				myReceived = mSocket.Receive(myBuffer)
				myText &= System.Text.ASCIIEncoding.ASCII.GetString(myBuffer, 0, myReceived)
			End While

			If myText.Length > 0 Then
				RaiseEvent ReceivedText(myText)
				RaiseEvent ICNP_ReceivedText(myText)
			End If
		End Sub

		''' <summary>
		''' Disconnect stops polling but does not raise Terminated itself.
		''' </summary>
		Public Sub Disconnect()
			mTimer.Stop()
			If mSocket.Connected Then mSocket.Close()
		End Sub
		''' <summary>
		''' Errors from stopping or closing are ignored, so Dispose may follow Disconnect.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			On Error Resume Next
			mTimer.Stop()
			mSocket.Close()
			On Error GoTo 0
		End Sub

		''' <summary>
		''' The flag makes Terminated and its interface twin fire once per connection, however many
		''' sends or checks find the socket closed.
		''' </summary>
		Private Sub SignalDisconnect()
			If mDisconnectSignaled = False Then
				mDisconnectSignaled = True
				RaiseEvent Terminated()
				RaiseEvent ICNP_Terminated()
			End If
		End Sub

		Private Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed
			' A tick that comes while the last one still reads or raises ReceivedText is skipped,
			' so one thread at a time reads the socket and the text keeps its order.
			If Not Threading.Monitor.TryEnter(mTimer) Then Exit Sub
			Try
				CheckForMessages()
			Finally
				Threading.Monitor.Exit(mTimer)
			End Try
		End Sub

		Public Function ICNP_SendText(ByVal Text As String) As Boolean Implements INetworkProviderConnection.SendText
			Return SendText(Text)
		End Function

		Public Sub ICNP_Disconnect() Implements INetworkProviderConnection.Disconnect
			Disconnect()
		End Sub
	End Class

End Namespace
