' Finds controllers by sending one UDP broadcast per local IPv4 Ethernet address and collecting
' valid replies. BeginDiscovery starts a run: it bumps a run id and queues one thread-pool worker
' per address, each carrying a ThreadControl with that id. Workers pass parsed replies to
' NewController, which drops duplicates by sender address and raises ControllerFound. Each worker
' then reports to DiscoverThreadDone, and only the last worker of the current run raises
' DiscoveryDone. mLock guards all shared run state, and workers from a cancelled or superseded run
' are ignored by comparing their id.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Threading
Imports System.Collections.ObjectModel
Imports EvriVia.Logging

Namespace Controller

''' -----------------------------------------------------------------------------
''' <summary>
''' Klasse zum Suchen nach Controllern
''' </summary>
''' -----------------------------------------------------------------------------
Public Class Discoverer
	''' <summary>
	''' Guards mId, mWorkers, mDiscovering and mControllerList, which the caller's thread and every
	''' worker thread touch.
	''' </summary>
	Private mLock As New Object
	Private mId As Integer = 0
	''' <summary>
	''' Number of workers of the current run that have not yet reported back; the run ends when it
	''' reaches zero.
	''' </summary>
	Private mWorkers As Integer
	Private mDiscovering As Boolean = False

	Private Shared ReadOnly DiscoverRequest() As Byte = {AscW("S"), AscW("3"), AscW("2"), AscW("0")}

	Private Class IPAddressCollection
		Inherits KeyedCollection(Of UInt32, IPAddress)

		Public Shared Function GetKey(ByVal Item As IPAddress) As UInt32
			Dim b As Byte() = Item.GetAddressBytes()

			Return (CType(b(0), UInt32) << 24) Or (CType(b(1), UInt32) << 16) Or _
				(CType(b(2), UInt32) << 8) Or (CType(b(3), UInt32) << 0)
		End Function

		Protected Overrides Function GetKeyForItem(ByVal Item As IPAddress) As UInteger
			Return GetKey(Item)
		End Function
	End Class

	''' <summary>
	''' Sender addresses already reported in the current run, so a controller answering on several
	''' interfaces is announced once.
	''' </summary>
	Private mControllerList As New IPAddressCollection()

	''' <summary>
	''' Per-worker context; Id is the run number at queue time, so a worker can tell when its run
	''' was cancelled or replaced.
	''' </summary>
	Private Class ThreadControl
		Public ReadOnly Owner As Discoverer
		Public ReadOnly NetIF As IPAddress
		Public ReadOnly Id As Integer

		Public Function IdChanged() As Boolean
			' SyncLock is reentrant, so NewController and DiscoverThreadDone can call this while
			' already holding mLock.
			SyncLock Owner.mLock
				Return Not (Owner.mId = Id)
			End SyncLock
		End Function

		Public Sub New(ByVal Discoverer As Discoverer, ByVal NetIF As IPAddress, ByVal Id As Integer)
			Me.Owner = Discoverer
			Me.NetIF = NetIF
			Me.Id = Id
		End Sub
	End Class

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Liste aller lokalen Netzwerkinterfaces, die per Broadcast erreichbar sind
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private Shared Function GetAllLocalIPs() As IPAddressCollection
		Dim r As New IPAddressCollection()

		For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
			' Only Ethernet interfaces that are up, support IPv4 and have no automatic private
			' address are used; duplicate addresses across interfaces are added once.
			If nic.NetworkInterfaceType = NetworkInterfaceType.Ethernet AndAlso _
				nic.OperationalStatus = OperationalStatus.Up Then

				If Not nic.Supports(NetworkInterfaceComponent.IPv4) Then
					Continue For
				End If

				If nic.GetIPProperties().GetIPv4Properties().IsAutomaticPrivateAddressingActive Then
					Continue For
				End If

				For Each nic_ip As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
					If nic_ip.Address.AddressFamily = AddressFamily.InterNetwork AndAlso _
						 Not r.Contains(IPAddressCollection.GetKey(nic_ip.Address)) Then
						r.Add(nic_ip.Address)
					End If
				Next
			End If
		Next
		Return r
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Starte das Suchen auf allen möglichen lokalen Netzwerkschnittstellen
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Sub BeginDiscovery()
		' Interfaces are enumerated outside the lock. With none found, no worker is queued and the
		' run ends at once with DiscoveryDone.
		Dim Interfaces As IPAddressCollection = GetAllLocalIPs()
		Dim NetIF As IPAddress

		SyncLock mLock
			If mDiscovering Then
				Throw New InvalidOperationException("Already discovering")
			End If
			' A new id makes workers still running from an earlier run fail IdChanged, so their
			' replies and completions are dropped.
			mId += 1
			mDiscovering = True

			mControllerList.Clear()
			mWorkers = 0

			For Each NetIF In Interfaces
				ThreadPool.QueueUserWorkItem(AddressOf DiscoverThread, New ThreadControl(Me, NetIF, mId))
				mWorkers += 1
			Next
			' With no worker queued nothing would ever end the run, so it is ended here and the
			' event below is raised outside the lock.
			If Interfaces.Count = 0 Then mDiscovering = False
		End SyncLock
		If Interfaces.Count = 0 Then RaiseEvent DiscoveryDone(Me)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Breche den Suchvorgang ab, wenn die Suche läuft
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Sub CancelDiscovery()
		' Running workers are not stopped; they finish their receive loop, but NewController and
		' DiscoverThreadDone discard their output because mDiscovering is False.
		SyncLock mLock
			If Not mDiscovering Then
				Exit Sub
			End If
			mDiscovering = False
		End SyncLock

		RaiseEvent DiscoveryDone(Me)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Signalisiert ob der Suchvorgang läuft
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Function IsDiscovering() As Boolean
		SyncLock mLock
			Return mDiscovering
		End SyncLock
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Empfange neuen Controller und puffere ihn
	''' </summary>
	''' <param name="Ctrl">Suchkoordination</param>
	''' <param name="Data">Ankündigungsdaten</param>
	''' <param name="Sender">Quelle der Ankündigung</param>
	''' -----------------------------------------------------------------------------
	Private Sub NewController(ByVal Ctrl As ThreadControl, ByVal Data As DiscoveryData, ByVal Sender As IPEndPoint)
		SyncLock mLock
			If Not mDiscovering Then
				Exit Sub
			End If

			If Ctrl.IdChanged() Then
				Exit Sub
			End If

			' Keyed by the reply's source address, not by the LanAddr field inside the reply.
			If mControllerList.Contains(IPAddressCollection.GetKey(Sender.Address)) Then
				Log.WriteInfo(Me, "Duplicate controller: " & Sender.ToString())
				Exit Sub
			End If
			mControllerList.Add(Sender.Address)
		End SyncLock

		' The event is raised outside the lock and on a thread-pool thread, so handlers must
		' marshal to the UI themselves.
		Log.WriteDebug(Me, "NewController: Gefunden: " & Data.Serial & " mit IP " & Data.LanAddr.ToString & " und OS " & Data.OSVersion)
		RaiseEvent ControllerFound(Me, Data, Sender)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Wird beim Verlassen des Suchthreads aufgerufen
	''' </summary>
	''' <remarks>Nur letzter beendeter ruft Event aus</remarks>
	''' -----------------------------------------------------------------------------
	Private Sub DiscoverThreadDone(ByVal Ctrl As ThreadControl)
		SyncLock mLock
			If Not mDiscovering Then
				Exit Sub
			End If

			If Ctrl.IdChanged() Then
				Exit Sub
			End If

			' Only reached by workers of the live run, so stale workers never decrement the count
			' of the current one.
			mWorkers -= 1

			If Not mWorkers = 0 Then
				Exit Sub
			End If

			mDiscovering = False
		End SyncLock

		Log.WriteDebug(Me, "Discovery done")

		RaiseEvent DiscoveryDone(Me)
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Thread-Hauptmethode zum Suchen nach Controllern. Sendet und empfängt 
	''' Broadcast-Pakete an der angebotenen Netzwerk-Schnittstelle.
	''' </summary>
	''' <param name="State">Suchkoordination</param>
	''' -----------------------------------------------------------------------------
	Private Shared Sub DiscoverThread(ByVal State As Object)
		Dim Ctrl As ThreadControl = CType(State, ThreadControl)
		Dim Sock As Socket = Nothing

		Try
			Log.WriteInfo(Ctrl.Owner, "DiscoverThread: Start IF=" & Ctrl.NetIF.ToString())

			Sock = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

			Sock.EnableBroadcast = True
			' The receive loop ends after 500 ms with no datagram; each reply restarts that wait,
			' so a worker lives at least 500 ms after the last answer.
			Sock.ReceiveTimeout = 500 'ms
			' Binding to the interface address with port 0 sends the broadcast out of that
			' interface, and replies come back to the port the OS picked.
			Sock.Bind(New IPEndPoint(Ctrl.NetIF, 0))

			Try
				' Exit Sub here still runs the Finally block, so the worker is counted as done.
				Sock.SendTo(DiscoverRequest, New IPEndPoint(IPAddress.Broadcast, 54490))
			Catch ex As SocketException
				Log.WriteError(Ctrl.Owner, "Fehler bei SendTo: " & ex.Message)
				Exit Sub
			End Try

			While True
				' A fresh 2048-byte buffer each pass, so data from an earlier datagram cannot leak
				' into the next parse.
				Dim RawBuf(2047) As Byte
				Dim Sender As EndPoint = New IPEndPoint(IPAddress.Any, 0)
				Dim ReceivedLen As Integer

				Try
					ReceivedLen = Sock.ReceiveFrom(RawBuf, Sender)
				Catch ex As SocketException
					Select Case ex.SocketErrorCode
						' A datagram too large for the buffer is skipped and receiving continues;
						' a timeout or any other error ends the worker.
						Case SocketError.MessageSize
							Continue While
						Case SocketError.TimedOut
							Exit While
						Case Else
							Exit While
					End Select
				End Try

				Dim Data As New Util.RawData(RawBuf)
				Data.SetLength(ReceivedLen)

				Dim DiscData As New DiscoveryData
				' Replies whose length differs from the frame size are ignored before parsing;
				' IsValid then checks the parsed fields.
				If Data.Length = DiscData.RawSize Then
					DiscData.Read(Data)
					If DiscData.IsValid() Then
						Ctrl.Owner.NewController(Ctrl, DiscData, Sender)
					End If
				End If
			End While
		Finally
			' Placed in Finally so every worker closes its socket and reports completion, even after
			' an exception.
			If Sock IsNot Nothing Then Sock.Close()
			Ctrl.Owner.DiscoverThreadDone(Ctrl)
			Log.WriteInfo(Ctrl.Owner, "DiscoverThread: Ende IF=" & Ctrl.NetIF.ToString())
		End Try
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Eine der Controllerfunde wird angekündigt.
	''' </summary>
	''' <param name="Source">Auslöser</param>
	''' <param name="Data">Ankündigungsdaten</param>
	''' <param name="Sender">Quelle der Ankündigung</param>
	''' -----------------------------------------------------------------------------
	Public Delegate Sub ControllerFoundDelegate(ByVal Source As Discoverer, ByVal Data As DiscoveryData, ByVal Sender As IPEndPoint)
	''' <summary>
	''' Raised once per new sender address in a run, on a worker thread.
	''' </summary>
	Public Event ControllerFound(ByVal Source As Discoverer, ByVal D As DiscoveryData, ByVal S As IPEndPoint)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Das Suchen ist beendet
	''' </summary>
	''' <param name="Source">Auslöser</param>
	''' -----------------------------------------------------------------------------
	Public Delegate Sub DiscoveryDoneDelegate(ByVal Source As Discoverer)
	''' <summary>
	''' Raised once per run: by the last worker, by CancelDiscovery, or at once by BeginDiscovery
	''' when no interface qualifies.
	''' </summary>
	Public Event DiscoveryDone(ByVal Source As Discoverer)

	Public Sub New()
	End Sub
End Class

End Namespace
