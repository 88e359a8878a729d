Imports System.Net
Imports System.Net.Sockets
Imports EvriVia.Util
Imports EvriVia.S320.Application
Imports EvriVia.S320.Publish

Namespace Subscribe

''' <summary>
''' A part of a device's data set (offset and size in 4-byte words) that a Subscriber requests on
''' its own UDP socket. The device sends the whole data set; this part is read from DataOffs on.
''' </summary>
Public MustInherit Class Subscription
  Implements IDisposable

  Public Event DataChanged(ByVal Source As Subscription)

  Protected mProgram As Program
  Public ReadOnly DataSet As Integer
  Public ReadOnly DataOffs As Integer
  Public ReadOnly DataSize As Integer
  ''' <summary>
  ''' Each subscription owns its UDP socket: SendRequest sends from it and Subscriber.Run reads this
  ''' subscription's data set from it.
  ''' </summary>
  Private mSocket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
  ''' <summary>
  ''' Starts at construction, so the timeout is measured from creation until Restart or Receive
  ''' moves it on.
  ''' </summary>
  Private mLastDataReceived As DateTime = DateTime.UtcNow
  ''' <summary>
  ''' Set by CheckTimeout and cleared by Receive, so OnDataInvalidate runs once per period without
  ''' data, not on every check.
  ''' </summary>
  Private mInvalidated As Boolean = False

  Public ReadOnly Property Socket() As Socket
    Get
      Return mSocket
    End Get
  End Property

  Public ReadOnly Property LastDataReceived() As DateTime
    Get
      Return mLastDataReceived
    End Get
  End Property

  ''' <summary>
  ''' When called, Data.Position already points at DataOffs * 4, and Receive has checked that the
  ''' DataSize words from there are present; OnDataChanged follows right after.
  ''' </summary>
  Protected MustOverride Sub OnDataReceived(ByVal Data As RawData)

  Protected Overridable Sub OnDataChanged()
    RaiseDataChanged()
  End Sub

  ''' <summary>Invalidation is a data change: it goes through the overridable OnDataChanged.</summary>
  Protected Overridable Sub OnDataInvalidate()
    OnDataChanged()
  End Sub

  ''' <summary>
  ''' Kept separate from OnDataChanged so that an override can still raise the event, or skip it.
  ''' </summary>
  Protected Sub RaiseDataChanged()
    RaiseEvent DataChanged(Me)
  End Sub

  Friend Sub SendRequest(ByVal Device As IPEndPoint)
    ' 16 bytes hold the four 4-byte integers of SubscribeRequest: magic, data set, offset and
    ' size.
    Dim R As New RawData(16)
    Call New SubscribeRequest(DataSet, DataOffs, DataSize).Write(R)
    Try
      ' A failed send is ignored; Subscriber.Run sends the request again after RenewInterval.
      mSocket.SendTo(R.GetBuffer(), CInt(R.Length), SocketFlags.None, Device)
    Catch ex As SocketException
    End Try
  End Sub

  ''' <summary>Takes a received data set; one too short for this part is ignored.</summary>
  Friend Sub Receive(ByVal Data As RawData)
    ' Example: DataOffs 3 and DataSize 2 need (3 + 2) * 4 = 20 bytes, so a 16-byte data set is
    ' dropped; the timestamp is not updated, so the timeout still applies.
    If Data.Length < (DataOffs + DataSize) * 4 Then Exit Sub
    mLastDataReceived = DateTime.UtcNow
    mInvalidated = False
    Data.Position = DataOffs * 4
    OnDataReceived(Data)
    OnDataChanged()
  End Sub

  ''' <summary>Invalidates once when no data came for Timeout.</summary>
  Friend Sub CheckTimeout(ByVal Timeout As TimeSpan)
    ' Example with Timeout 3 s: the last data came 3.2 s ago, so this invalidates; later calls
    ' exit at once until Receive clears mInvalidated.
    If mInvalidated OrElse DateTime.UtcNow - mLastDataReceived < Timeout Then Exit Sub
    mInvalidated = True
    OnDataInvalidate()
  End Sub

  Friend Sub Restart()
    ' Called by Subscriber.Start, so a subscription that got no data while the subscriber was
    ' stopped is not invalidated as soon as it starts.
    mLastDataReceived = DateTime.UtcNow
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Subscriber.Run catches the ObjectDisposedException that a closed socket causes in Select or
    ' Receive.
    mSocket.Close()
  End Sub

  Public Sub New(ByVal P As Program, ByVal DataSet As Integer, ByVal DataOffs As Integer, ByVal DataSize As Integer)
    mProgram = P
    Me.DataSet = DataSet
    Me.DataOffs = DataOffs
    Me.DataSize = DataSize
    ' Port 0 lets the system pick a free local port.
    mSocket.Bind(New IPEndPoint(IPAddress.Any, 0))
  End Sub
End Class

''' <summary>
''' Requests the program's subscriptions from its device, renews them every RenewInterval, hands
''' received data to them and invalidates them when no data came for DataTimeout.
''' </summary>
Public Class Subscriber
  Implements IDisposable

  ''' <summary>
  ''' The device port that requests are sent to.
  ''' </summary>
  Public Const DefaultPort As Integer = 54493
  Public Shared RenewInterval As TimeSpan = TimeSpan.FromSeconds(1)
  ''' <summary>
  ''' Shared by all subscribers; at the defaults, three renewals pass before a silent subscription
  ''' is invalidated.
  ''' </summary>
  Public Shared DataTimeout As TimeSpan = TimeSpan.FromSeconds(3)

  Private mProgram As Program
  ''' <summary>
  ''' Guards mThread and replacement of mList; Run takes a copy of the list under this lock on each
  ''' pass.
  ''' </summary>
  Private mLock As New Object
  Private mList As New SubscriptionList
  Private mThread As System.Threading.Thread

  Public ReadOnly Property IsActive() As Boolean
    Get
      ' Stop clears mThread at once, so IsActive is False before the old thread has finished its
      ' current pass.
      Return mThread IsNot Nothing
    End Get
  End Property

  Public Property SubscriptionList() As SubscriptionList
    Get
      Return mList
    End Get
    Set(ByVal value As SubscriptionList)
      SyncLock mLock
        ' New subscriptions are requested only when Run next sends, up to RenewInterval later.
        mList = value
      End SyncLock
    End Set
  End Property

  Public Sub Start()
    SyncLock mLock
      ' Start while already running does nothing.
      If mThread IsNot Nothing Then Exit Sub
      For Each S As Subscription In mList
        S.Restart()
      Next
      mThread = New System.Threading.Thread(AddressOf Run)
      mThread.IsBackground = True
      ' The thread gets itself as its argument; Run exits when mThread no longer refers to it, so
      ' after Stop and Start the old thread ends and only the new one goes on.
      mThread.Start(mThread)
    End SyncLock
  End Sub

  Public Sub [Stop]()
    SyncLock mLock
      mThread = Nothing
    End SyncLock
  End Sub

  Private Sub Run(ByVal Me_ As Object)
    ' MinValue makes the first pass send the requests at once.
    Dim NextRequest As DateTime = DateTime.MinValue
    ' 65536 bytes, the largest UDP datagram a read can return.
    Dim Buf(65535) As Byte
    Do
      Dim L As List(Of Subscription)
      SyncLock mLock
        If mThread IsNot Me_ Then Exit Do
        L = mList.ToList()
      End SyncLock
      Dim D As Controller.Device = mProgram.Device
      ' With no device or no IP address, nothing is sent and NextRequest stays as it was, so
      ' sending is tried again on each pass; receiving and timeout checks still go on.
      If DateTime.UtcNow >= NextRequest AndAlso D IsNot Nothing AndAlso D.HasIPAddress Then
        For Each S As Subscription In L
          S.SendRequest(New IPEndPoint(D.IPAddress, DefaultPort))
        Next
        NextRequest = DateTime.UtcNow + RenewInterval
      End If
      Dim Readable As List(Of Socket) = L.Select(Function(S) S.Socket).ToList()
      If Readable.Count = 0 Then
        ' With no subscriptions there is nothing to read or time out; the sleep keeps the loop
        ' from spinning.
        System.Threading.Thread.Sleep(100)
        Continue Do
      End If
      Try
        ' Select keeps only the sockets with data in Readable and waits at most 100000 µs (100
        ' ms), so the stop check and the renewal time are looked at about ten times a second.
        Socket.Select(Readable, Nothing, Nothing, 100000)
      Catch ex As ObjectDisposedException
        Continue Do
      End Try
      For Each S As Subscription In L
        If Not Readable.Contains(S.Socket) Then Continue For
        Try
          ' One datagram per ready socket per pass; a receive error skips only this subscription.
          Dim N As Integer = S.Socket.Receive(Buf)
          S.Receive(New RawData(Buf, N))
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
      Next
      For Each S As Subscription In L
        ' Runs for every subscription on each pass, after receiving, so data that arrived in this
        ' pass counts first.
        S.CheckTimeout(DataTimeout)
      Next
    Loop
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Only stops the thread; the subscriptions and their sockets are not disposed here.
    [Stop]()
  End Sub

  Public Sub New(ByVal P As Program)
    mProgram = P
  End Sub
End Class

End Namespace
