Imports System.Net
Imports System.Net.Sockets
Imports EvriVia.Network
Imports EvriVia.Logging

Namespace Controller

''' -----------------------------------------------------------------------------
''' <summary>
''' Diese Klasse stellt die erste Schicht (TCP) zur Kommunikation mit dem Controller
''' bereit, sie sorgt für vollständiges Senden und Empfangen.
''' </summary>
''' -----------------------------------------------------------------------------
Public MustInherit Class DeviceConnection

#Region "Asynchronous Operations"

	''' <summary>
	''' Matches the shape of Socket.ConnectAsync, SendAsync and the like. True means the operation
	''' is pending and Completed will fire later. False means it already finished and Completed will
	''' not fire.
	''' </summary>
	Protected Delegate Function SocketAsyncDelegate(ByVal Args As SocketAsyncEventArgs) As Boolean
	Protected Delegate Sub AsyncCallbackDelegate(ByVal Sender As Object, ByVal A As SocketAsyncEventArgs)

	''' <summary>
	''' Holds one socket and one SocketAsyncEventArgs per kind of operation. Each args object
	''' carries this instance as UserToken, so a completion handler can get back to the socket and
	''' the caller's data.
	''' </summary>
	Protected Class ConnData
		Implements IDisposable

		Private mOwner As DeviceConnection
		Private mUserToken As Object

		Public mSock As Socket
		Public ReadOnly Incoming As Object
		''' <summary>
		''' Each operation gets its own args object because one SocketAsyncEventArgs cannot run two
		''' operations at once. A send and a pending receive therefore need separate ones.
		''' </summary>
		Public ReadOnly ConnectEventArgs As New SocketAsyncEventArgs
		Public ReadOnly DisconnectEventArgs As New SocketAsyncEventArgs
		Public ReadOnly SendEventArgs As New SocketAsyncEventArgs
		Public ReadOnly ReceiveEventArgs As New SocketAsyncEventArgs

		Public Property UserToken() As Object
			Get
				Return mUserToken
			End Get
			Set(ByVal value As Object)
				mUserToken = value
			End Set
		End Property

		Public Property Sock() As Socket
			Get
				Return mSock
			End Get
			Protected Set(ByVal value As Socket)
				mSock = value
			End Set
		End Property

		Public Sub New(ByVal Owner As DeviceConnection, ByVal RemoteEndPoint As IPEndPoint, Optional ByVal Data As Object = Nothing)
			mOwner = Owner
			Sock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
			Incoming = Data

			ConnectEventArgs.UserToken = Me
			ConnectEventArgs.RemoteEndPoint = RemoteEndPoint
			' Completions go to the owner's abstract handlers, so the derived class sees every
			' connect, send, receive and disconnect result.
			AddHandler ConnectEventArgs.Completed, AddressOf Owner.ConnectComplete

			DisconnectEventArgs.UserToken = Me
			AddHandler DisconnectEventArgs.Completed, AddressOf Owner.DisconnectComplete

			SendEventArgs.UserToken = Me
			AddHandler SendEventArgs.Completed, AddressOf Owner.SendComplete

			ReceiveEventArgs.UserToken = Me
			' +1 um am Ende des Buffers das abschließende \0 lesen zu können
			ReceiveEventArgs.SetBuffer(New Byte(16384) {}, 0, 16384)
			AddHandler ReceiveEventArgs.Completed, AddressOf Owner.ReceiveComplete
		End Sub

		Private mIsDisposed As Boolean = False
		Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
			If Not mIsDisposed AndAlso Not Sock Is Nothing Then
				Try
					' With lingering disabled, Close returns at once instead of blocking on unsent
					' data.
					Sock.LingerState = New LingerOption(False, 0)
					Sock.Close()
				Catch
				End Try
				Sock = Nothing
			End If
			' The args objects go with the socket; disposing them again does nothing.
			ConnectEventArgs.Dispose()
			DisconnectEventArgs.Dispose()
			SendEventArgs.Dispose()
			ReceiveEventArgs.Dispose()
			' Set even when there was no socket, so later calls do nothing.
			mIsDisposed = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
	End Class

#End Region

#Region "States"

	Public Enum States
		Closed = 0
		Connecting
		Connected
		Disconnecting
		[Error]
	End Enum

	Protected mState As States = States.Closed
	Protected mConnData As ConnData = Nothing
	Protected mErrorMsg As String = ""
	Protected mErrorCode As SocketError = SocketError.Success

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Event, das bei Änderungen des Connection-Status' ausgelöst wird
	''' </summary>
	''' <param name="Source">Verursachendes Objekt</param>
	''' <param name="NewState">Neuer Zustand</param>
	''' -----------------------------------------------------------------------------
	Public Delegate Sub StateChangedDelegate(ByVal Source As DeviceConnection, ByVal NewState As States)
	Public Event StateChanged(ByVal Source As DeviceConnection, ByVal NewState As States)

	Public Property State() As States
		Get
			Return mState
		End Get
		Protected Set(ByVal value As States)
			' Assigning the current state is a no-op: no log line and no event.
			If value <> mState Then
				' Leaving Error wipes message and code, so ErrorMsg and ErrorCode only describe an
				' active Error state.
				If mState = States.Error Then
					mErrorMsg = ""
					mErrorCode = SocketError.Success
				End If
				Log.WriteDebug(Me, "State change: " & mState.ToString & " -> " & value.ToString)
				Dim old As States = mState
				mState = value
				' OnStateChanged runs after mState holds the new value, so handlers reading State
				' already see it.
				OnStateChanged(old, value)
			End If
		End Set
	End Property

	Public ReadOnly Property ErrorMsg() As String
		Get
			Return mErrorMsg
		End Get
	End Property

	Public ReadOnly Property ErrorCode() As SocketError
		Get
			Return mErrorCode
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' StateChanged Event auslösen. 
	''' </summary>
	''' <param name="OldState">Alter State</param>
	''' <param name="NewState">Neuer State</param>
	''' <remarks>Abgeleitete Klassen sollten immer die Basis-Methode aufrufen um 
	''' Subclasses das Ändern von State-Übergängen zu ermöglichen.</remarks>
	''' -----------------------------------------------------------------------------
	Protected Overridable Sub OnStateChanged(ByVal OldState As States, ByVal NewState As States)
		' Raised synchronously on whichever thread set State, which can be a socket completion
		' thread. Windows Forms handlers must marshal to the UI thread themselves.
		RaiseEvent StateChanged(Me, NewState)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Setzt die Connection in den Error-Status und speichert Fehlermeldung und ErrorCode 
	''' </summary>
	''' <param name="ErrorCode">Errorcode zu SocketError</param>
	''' -----------------------------------------------------------------------------
	Protected Sub EnterErrorState(ByVal ErrorCode As SocketError)
		Dim Msg As String = SocketErrorMsg.Get(ErrorCode)
		Log.WriteError(Me, "Entering Error state: " & Msg)
		' Connection objects are released before the state changes. Message and code are stored
		' before State, so StateChanged handlers already see them.
		DisposeConnData()
		mErrorMsg = Msg
		mErrorCode = ErrorCode
		State = States.Error
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Setzt die Connection in den Error-Status und speichert Fehlermeldung
	''' </summary>
	''' <param name="ErrorMsg">Fehlermeldung</param>
	''' -----------------------------------------------------------------------------
	Protected Sub EnterErrorState(ByVal ErrorMsg As String)
		Log.WriteError(Me, "Entering Error state: " & ErrorMsg)
		DisposeConnData()
		mErrorMsg = ErrorMsg
		' ErrorCode here is the property, not a parameter, so the code stored earlier is kept
		' unchanged.
		mErrorCode = ErrorCode
		State = States.Error
	End Sub

	Public Shared Function StateName(ByVal State As States) As String
		Select Case State
			Case States.Closed
				Return "Closed"
			Case States.Connected
				Return "Connected"
			Case States.Connecting
				Return "Connecting"
			Case States.Disconnecting
				Return "Disconnecting"
			Case States.Error
				Return "Error"
		End Select

		' Reached only for values outside the enum, e.g. CType(7, States).
		Throw New ArgumentException("Invalid state", "State")
	End Function

#End Region

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Initiert das Öffnen einer Verbindung
	''' </summary>
	''' <param name="EndPoint">Verbindungsziel</param>
	''' <remarks>Unterklassen sollen hier die Erzeugung ihrer benötigten Verbindungsobjekt vornehmen.</remarks>
	''' -----------------------------------------------------------------------------
	Public MustOverride Sub Connect(ByVal EndPoint As IPEndPoint)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Initiiert die Trennung der Verbindung
	''' </summary>
	''' <remarks>Unterklassen müssen das Connected-Event auslösen, wenn die Trennung beendet ist,
	''' ggf. muss vorher noch der Controller dazu bewegt werden, erst ein Disconnect-Frame
	''' zu schicken, z.B. nach Ordnungsgemäß gestopptem Lauf.</remarks>
	''' -----------------------------------------------------------------------------
	Public MustOverride Sub Disconnect()

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Verwerfen des Verbindungsobjekts initiieren
	''' </summary>
	''' <remarks>Nach dem Aufruf der Disconnect-Methode immer aufzurufen!</remarks>
	''' -----------------------------------------------------------------------------
	Protected Sub DisposeConnData()
		' Requires mConnData to be set. A second call without a new ConnData fails on Nothing.
		mConnData.Dispose()
		mConnData = Nothing
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Behandlung der Beendigung der Verbindung
	''' </summary>
	''' <param name="Sender">Verursachendes Objekt</param>
	''' <param name="Args">Argumente</param>
	''' <remarks>Hier nur Event auslösen. Fehler immer als solche signalisieren!</remarks>
	''' -----------------------------------------------------------------------------
	Protected MustOverride Sub DisconnectComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Behandlung des (erfolg-, fehl- oder teilweisen) Sendens
	''' </summary>
	''' <param name="Sender">Verursachendes Objekt</param>
	''' <param name="Args">Argumente</param>
	''' <remarks>Bei unvollständigem Senden muss erneut Senden aufgerufen werden.</remarks>
	''' -----------------------------------------------------------------------------
	Protected MustOverride Sub SendComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Behandlung des Empfangs von Daten
	''' </summary>
	''' <param name="Sender">Verursachendes Objekt</param>
	''' <param name="Args">Argumente</param>
	''' <remarks>Es muss der Empfang der nächsten Daten gestartet werden.</remarks>
	''' -----------------------------------------------------------------------------
	Protected MustOverride Sub ReceiveComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Behandlung des Verbindungsaufbaus
	''' </summary>
	''' <param name="Sender">Verursachendes Objekt</param>
	''' <param name="Args">Argumente</param>
	''' -----------------------------------------------------------------------------
	Protected MustOverride Sub ConnectComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Hilfsmethode für asynchrone Socketoperationen
	''' </summary>
	''' <param name="AsyncFunc">Socketmethode die True zurück gibt, falls asynchron</param>
	''' <param name="Callback">Aufzurufende Callback-Methode bei "synchroner" Ausführung</param>
	''' <param name="Args">Zu übergebende Argumente</param>
	''' <remarks>
	'''   Um zu verhindern, dass bei einer asynchronen Operation (Rückgabe Wert von true) von
	'''   Socketmethoden die Callback doppelt aufgerufen werden, weil die Socket-Funktion vor
	'''   Rückgabe auf dem gleichen Thread die Callback bereits aufgerufen hat,
	'''   hier ErrorCode aufbereiten und Callback nur bei Rückgabe Wert false aufrufen.
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Protected Sub InvokeAsync(ByVal AsyncFunc As SocketAsyncDelegate, ByVal Callback As AsyncCallbackDelegate, ByVal Args As SocketAsyncEventArgs)
		Try
			' The handler is called here only when the operation completed synchronously. When the
			' call returns True the Completed event delivers it instead, so the handler never runs
			' twice.
			If Not AsyncFunc.Invoke(Args) Then
				' mConnData must still be set here because it supplies the Sender argument.
				Callback.Invoke(mConnData.Sock, Args)
			End If
		Catch ex As SocketException
			' A failure to start the operation is reported through the same handler as a failed
			' completion, with the socket error copied into Args.
			Args.SocketError = ex.SocketErrorCode
			Callback.Invoke(mConnData.Sock, Args)
		End Try
	End Sub

	Public Sub New()
	End Sub
End Class

End Namespace
