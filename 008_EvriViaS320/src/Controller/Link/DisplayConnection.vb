Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports EvriVia.Util
Imports EvriVia.S320.DataTypes
Imports EvriVia.Logging

Namespace Controller.Link

  ''' <summary>
  ''' One remote display datagram (UDP, the port where discovery is answered too): magic "S32D",
  ''' 3 x 6 seven-segment masks, 3 x 4 character codes and the key mask (F1 1, F2 2, F3 4, Right 8,
  ''' Left 16). The device sends its display and lit keys; the host sends the same layout with the
  ''' keys pressed and the display left empty.
  ''' </summary>
  Public Class DisplayData
    Inherits S320CompoundData

    Public Const Magic As UInteger = &H44323353UI
    Public Const Size As Integer = 4 + 18 + 12 + 1

    Private mMagic As UInteger = Magic
    Private mLeft(17) As Byte
    Private mRight(11) As Byte
    Private mKeys As Byte

    Public Property LeftDisplayData(ByVal Row As Integer, ByVal Digit As Integer) As Byte
      Get
        Return mLeft(Row * 6 + Digit)
      End Get
      Set(ByVal value As Byte)
        mLeft(Row * 6 + Digit) = value
      End Set
    End Property

    Public Property RightDisplayData(ByVal Row As Integer, ByVal Column As Integer) As Byte
      Get
        Return mRight(Row * 4 + Column)
      End Get
      Set(ByVal value As Byte)
        mRight(Row * 4 + Column) = value
      End Set
    End Property

    Public Property Keys() As Byte
      Get
        Return mKeys
      End Get
      Set(ByVal value As Byte)
        mKeys = value
      End Set
    End Property

    Public Function IsValid() As Boolean
      Return mMagic = Magic
    End Function

    Public Overrides ReadOnly Property RawSize() As Integer
      Get
        Return Size
      End Get
    End Property

    Public Overrides Sub Read(ByVal Data As RawData)
      mMagic = Data.ReadU32()
      For Each A() As Byte In {mLeft, mRight}
        Data.Read(A, 0, A.Length)
      Next
      mKeys = Data.ReadU8()
    End Sub

    Public Overrides Sub Write(ByVal Data As RawData)
      Data.WriteU32(mMagic)
      For Each A() As Byte In {mLeft, mRight}
        Data.Write(A, 0, A.Length)
      Next
      Data.WriteU8(mKeys)
    End Sub
  End Class

  ''' <summary>
  ''' Remote display link to a device: sends the key mask every 250 ms and on each change, and
  ''' raises NewDataEvent for every display datagram the device answers with.
  ''' </summary>
  Public Class DisplayConnection
    Public Event NewDataEvent(ByVal Sender As IPAddress, ByVal Data As DisplayData)

    Private mLock As New Object
    Private mSock As Socket
    Private mTimer As Timer
    Private mKeys As Byte
    Private mFirstData As New ManualResetEvent(False)

    Public ReadOnly Property Connected() As Boolean
      Get
        Return mSock IsNot Nothing
      End Get
    End Property

    Public Property Keys() As Byte
      Get
        Return mKeys
      End Get
      Set(ByVal value As Byte)
        mKeys = value
        SendKeys(Nothing)
      End Set
    End Property

    ''' <summary>
    ''' Connects to Host (a name or an address) and waits up to 2 s for the first display data;
    ''' throws when the host is unknown or does not answer. A running connection is replaced.
    ''' </summary>
    Public Sub Connect(ByVal Host As String, ByVal Port As Integer)
      Disconnect()
      Dim Addr As IPAddress = Nothing
      If Not IPAddress.TryParse(Host, Addr) Then
        Addr = Array.Find(Dns.GetHostAddresses(Host), Function(A) A.AddressFamily = AddressFamily.InterNetwork)
        If Addr Is Nothing Then Throw New ArgumentException("Keine IPv4-Adresse für " & Host)
      End If
      Dim S As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
      S.Connect(New IPEndPoint(Addr, Port))
      SyncLock mLock
        mSock = S
        mFirstData.Reset()
        Dim T As New Thread(AddressOf ReceiveLoop)
        T.IsBackground = True
        T.Start(S)
        mTimer = New Timer(AddressOf SendKeys, Nothing, 0, 250)
      End SyncLock
      If Not mFirstData.WaitOne(2000) Then
        Disconnect()
        Throw New TimeoutException("Keine Antwort von " & Host)
      End If
    End Sub

    Public Sub Disconnect()
      SyncLock mLock
        If mTimer IsNot Nothing Then mTimer.Dispose()
        If mSock IsNot Nothing Then mSock.Close()
        mTimer = Nothing
        mSock = Nothing
      End SyncLock
    End Sub

    Private Sub SendKeys(ByVal State As Object)
      Dim D As New DisplayData
      D.Keys = mKeys
      Dim R As New RawData(D.RawSize)
      D.Write(R)
      SyncLock mLock
        If mSock Is Nothing Then Return
        Try
          mSock.Send(R.GetBuffer(), CInt(R.Length), SocketFlags.None)
        Catch ex As SocketException
          Log.WriteDebug(Me, "SendKeys: " & ex.Message)
        End Try
      End SyncLock
    End Sub

    Private Sub ReceiveLoop(ByVal State As Object)
      Dim S As Socket = DirectCast(State, Socket)
      Dim Buf(2047) As Byte
      Do
        Dim N As Integer
        Dim Sender As EndPoint = New IPEndPoint(IPAddress.Any, 0)
        Try
          N = S.ReceiveFrom(Buf, Sender)
        Catch ex As SocketException When ex.SocketErrorCode = SocketError.ConnectionRefused OrElse ex.SocketErrorCode = SocketError.ConnectionReset
          ' The device's port is not (yet) open; the next request tries again.
          Continue Do
        Catch ex As Exception
          Exit Do
        End Try
        If S IsNot mSock Then Exit Do
        Dim D As New DisplayData
        If N <> D.RawSize Then Continue Do
        D.Read(New RawData(Buf, N))
        If Not D.IsValid() Then Continue Do
        mFirstData.Set()
        RaiseEvent NewDataEvent(DirectCast(Sender, IPEndPoint).Address, D)
      Loop
    End Sub
  End Class

End Namespace
