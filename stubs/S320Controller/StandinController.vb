' Stand-in for the S320 controller device (no such device is at hand here). It answers the
' protocols of EvriVia.S320 with the same classes that define their layouts: discovery and remote
' display (UDP), Link, Comm and NetIO (TCP) and the publisher of R-parameter data sets.
Imports EvriVia.S320.Application
Imports EvriVia.S320.Publish

''' <summary>
''' One stand-in controller. Its state is a parameter table (a Program loaded from a parameter file),
''' the keys the remote display holds, the NetIO word and the connected Link sessions; every answer is
''' computed from that state and from what it is sent.
''' </summary>
Public Class StandinController
  Implements IDisposable

  ' Key mask bits of DisplayData.Keys.
  Private Const KeyF1 As Integer = 1, KeyF2 As Integer = 2, KeyF3 As Integer = 4, KeyRight As Integer = 8, KeyLeft As Integer = 16

  Public Address As IPAddress = IPAddress.Loopback
  Public Port As Integer = 54490
  Public CommPort As Integer = 54491
  Public NetIOPort As Integer = 54492
  Public PublishPort As Integer = EvriVia.S320.Subscribe.Subscriber.DefaultPort
  Public Serial As String = "3200001"
  Public ParamFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "params.txt")

  Private mLock As New Object
  Private mProgram As New Program
  Private mParamLines As New List(Of String)
  Private mRParams As New List(Of ReadParam)
  Private mStart As Date = Date.UtcNow
  Private mUdp As Socket
  Private mListeners As New List(Of Socket)
  Private mSessions As New List(Of Session)
  Private mPublisher As Publisher
  Private mTimer As Timer
  Private mKeys As Integer, mKeyCount As Integer, mSelected As Integer
  Private mLastKey As String = "    "
  Private mNetIO As UInteger

  ''' <summary>The parameter table; its ReadParams hold the R values this controller reports.</summary>
  Public ReadOnly Property Program() As Program
    Get
      Return mProgram
    End Get
  End Property

  Public ReadOnly Property Keys() As Integer
    Get
      Return mKeys
    End Get
  End Property

  Public ReadOnly Property NetIO() As UInteger
    Get
      Return mNetIO
    End Get
  End Property

  ''' <summary>Options: --address A --port N --comm-port N --netio-port N --publish-port N --serial S --params FILE.</summary>
  Public Sub New(ByVal Args As String())
    For I As Integer = 0 To Args.Length - 1 Step 2
      If I + 1 >= Args.Length Then Throw New ArgumentException("Wert fehlt für " & Args(I))
      Dim V As String = Args(I + 1)
      Select Case Args(I)
        Case "--address" : Address = IPAddress.Parse(V)
        Case "--port" : Port = CInt(V)
        Case "--comm-port" : CommPort = CInt(V)
        Case "--netio-port" : NetIOPort = CInt(V)
        Case "--publish-port" : PublishPort = CInt(V)
        Case "--serial" : Serial = V
        Case "--params" : ParamFile = V
        Case Else : Throw New ArgumentException("Unbekannte Option " & Args(I))
      End Select
    Next
    If Serial.Length <> 7 Then Throw New ArgumentException("Die Seriennummer hat 7 Zeichen")
  End Sub

  Public Sub Start()
    mProgram.Key = Serial
    mProgram.InitParams(ParamFile)
    mParamLines.AddRange(IO.File.ReadAllLines(ParamFile))
    For Each L As String In mParamLines
      Dim R As ReadParam = Nothing
      Try
        If L.StartsWith("R") Then R = mProgram.GetReadParam(L.Substring(0, 5))
      Catch ex As KeyNotFoundException
      End Try
      If R IsNot Nothing Then
        R.Value = R.Number * 1.5
        mRParams.Add(R)
      End If
    Next

    mUdp = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
    mUdp.EnableBroadcast = True
    mUdp.Bind(New IPEndPoint(Address, Port))
    StartThread(AddressOf UdpLoop, Nothing)
    Listen(Port, Function() New LinkSession)
    Listen(CommPort, Function() New CommSession)
    Listen(NetIOPort, Function() New NetIOSession)

    mPublisher = New Publisher(PublishPort, Address)
    For Each N As Integer In mRParams.Where(Function(R) R.DataSet >= 0).Select(Function(R) R.DataSet).Distinct()
      Dim Num As Integer = N
      mPublisher.AddDataSet(New EvriVia.S320.Publish.DataSet(Num, New ReadParamRecords(mRParams.Where(Function(R) R.DataSet = Num))))
    Next
    mTimer = New Timer(AddressOf Tick, Nothing, 500, 500)
  End Sub

  Private Shared Sub StartThread(ByVal Start As ParameterizedThreadStart, ByVal Param As Object)
    Dim T As New Thread(Start)
    T.IsBackground = True
    T.Start(Param)
  End Sub

  Private Sub Listen(ByVal ListenPort As Integer, ByVal Factory As Func(Of Session))
    Dim L As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
    L.Bind(New IPEndPoint(Address, ListenPort))
    L.Listen(8)
    SyncLock mLock
      mListeners.Add(L)
    End SyncLock
    StartThread(Sub()
                  Try
                    Do
                      Dim Sock As Socket = L.Accept()
                      Dim S As Session = Factory()
                      S.Attach(Me, Sock)
                      SyncLock mLock
                        mSessions.Add(S)
                      End SyncLock
                      StartThread(AddressOf S.Run, Nothing)
                    Loop
                  Catch ex As SocketException
                  Catch ex As ObjectDisposedException
                  End Try
                End Sub, Nothing)
  End Sub

  Friend Sub Remove(ByVal S As Session)
    SyncLock mLock
      mSessions.Remove(S)
    End SyncLock
  End Sub

  ''' <summary>Every 500 ms: R0000 counts on by 0.5 (seconds), and Link sessions push their graph values.</summary>
  Private Sub Tick(ByVal State As Object)
    SyncLock mLock
      Dim Counter As ReadParam = mRParams.Find(Function(R) R.Number = 0)
      If Counter IsNot Nothing Then Counter.Value += 0.5
    End SyncLock
    For Each S As LinkSession In Sessions.OfType(Of LinkSession)()
      S.PushGraph()
    Next
  End Sub

  Private Function Sessions() As List(Of Session)
    SyncLock mLock
      Return New List(Of Session)(mSessions)
    End SyncLock
  End Function

#Region "Own data"

  Friend Function Flags() As DiscoverFlags
    Dim F As DiscoverFlags = DiscoverFlags.SPXRunning Or DiscoverFlags.RemoteDisplay Or DiscoverFlags.LinkConnectedSupported
    If Sessions.OfType(Of LinkSession)().Any() Then F = F Or DiscoverFlags.LinkConnected
    Return F
  End Function

  ''' <summary>One bit per service that runs: Link 1, Comm 2, NetIO 4, publisher 8, remote display 16.</summary>
  Friend ReadOnly Property FuncEnable() As Integer
    Get
      Return If(mListeners.Count = 3, 7, 0) Or If(mPublisher IsNot Nothing, 8, 0) Or If(mUdp IsNot Nothing, 16, 0)
    End Get
  End Property

  Friend ReadOnly Property UptimeMs() As UInteger
    Get
      Return CUInt((Date.UtcNow - mStart).TotalMilliseconds Mod UInteger.MaxValue)
    End Get
  End Property

  ''' <summary>A locally administered MAC address made from the serial: 02:53:xx:xx:xx:xx.</summary>
  Friend Function Mac() As Byte()
    Dim H As Integer = Serial.GetHashCode()
    Return New Byte() {2, &H53, CByte(H And 255), CByte((H >> 8) And 255), CByte((H >> 16) And 255), CByte((H >> 24) And 255)}
  End Function

  ''' <summary>The netmask of a local address, 255.0.0.0 for loopback when the system names none.</summary>
  Friend Shared Function Netmask(ByVal Local As IPAddress) As IPAddress
    For Each N As NetworkInformation.NetworkInterface In NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
      For Each U As NetworkInformation.UnicastIPAddressInformation In N.GetIPProperties().UnicastAddresses
        Try
          If U.Address.Equals(Local) AndAlso U.IPv4Mask IsNot Nothing Then Return U.IPv4Mask
        Catch ex As NotImplementedException
        End Try
      Next
    Next
    Return If(IPAddress.IsLoopback(Local), IPAddress.Parse("255.0.0.0"), IPAddress.Parse("255.255.255.0"))
  End Function

  ''' <summary>The address this controller has towards Peer (its bind address unless that is Any).</summary>
  Friend Function LocalAddressFor(ByVal Peer As IPEndPoint) As IPAddress
    If Not Address.Equals(IPAddress.Any) Then Return Address
    Using S As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
      S.Connect(Peer)
      Return DirectCast(S.LocalEndPoint, IPEndPoint).Address
    End Using
  End Function

#End Region

#Region "UDP: discovery and remote display"

  Private Shared ReadOnly DiscoverRequest As Byte() = Text.Encoding.ASCII.GetBytes("S320")

  Private Sub UdpLoop(ByVal State As Object)
    Dim Buf(2047) As Byte
    Do
      Dim Sender As EndPoint = New IPEndPoint(IPAddress.Any, 0)
      Dim N As Integer
      Try
        N = mUdp.ReceiveFrom(Buf, Sender)
      Catch ex As SocketException When ex.SocketErrorCode = SocketError.ConnectionReset OrElse ex.SocketErrorCode = SocketError.MessageSize
        Continue Do
      Catch ex As Exception
        Exit Do
      End Try
      Dim Reply As RawData = Nothing
      Try
        If N = DiscoverRequest.Length AndAlso Buf.Take(N).SequenceEqual(DiscoverRequest) Then
          Reply = New RawData(128)
          Discovery(DirectCast(Sender, IPEndPoint)).Write(Reply)
        Else
          Dim D As New DisplayData
          If N = D.RawSize Then
            D.Read(New RawData(Buf, N))
            If D.IsValid() Then
              Reply = New RawData(64)
              Display(D.Keys).Write(Reply)
            End If
          End If
        End If
        If Reply IsNot Nothing Then mUdp.SendTo(Reply.GetBuffer(), CInt(Reply.Length), SocketFlags.None, Sender)
      Catch ex As SocketException
      End Try
    Loop
  End Sub

  Private Function Discovery(ByVal Peer As IPEndPoint) As DiscoveryReply
    Dim Local As IPAddress = LocalAddressFor(Peer)
    Dim M As Byte() = Mac()
    Dim D As New DiscoveryReply
    D.Serial = New S320CString(Serial, 20)
    D.OSVersion = New S320CString(OSVersion, 28)
    D.Mac0.Value = BitConverter.ToInt32(M, 0)
    D.Mac1.Value = BitConverter.ToInt16(M, 4) And &HFFFF
    D.LanAddr.Value = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(Local.GetAddressBytes(), 0))
    D.LanNetmask.Value = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(Netmask(Local).GetAddressBytes(), 0))
    D.FuncEnable.Value = FuncEnable
    D.RomSize.Value = RomSize
    D.RamSize.Value = RamSize
    D.OSSize.Value = OSSize
    D.Time.Value = CInt((Date.UtcNow - New Date(1970, 1, 1)).TotalSeconds)
    D.Flags.Value = CInt(Flags())
    Return D
  End Function

  Friend Const OSVersion As String = "S320 stand-in 1.0"
  Friend Const RomSize As Integer = 4194304, RamSize As Integer = 16777216, OSSize As Integer = 1048576

  ''' <summary>
  ''' Applies the keys a remote display holds (each newly pressed key acts once: Left/Right select the
  ''' R parameter shown, F1/F2 add/subtract 1, F3 sets it to 0) and returns the display: row 0 the
  ''' selected R value, row 1 the key presses and the last key, row 2 the NetIO word; held keys lit.
  ''' </summary>
  Friend Function Display(ByVal Keys As Integer) As DisplayData
    Dim D As New DisplayData
    SyncLock mLock
      Dim Pressed As Integer = Keys And Not mKeys
      mKeys = Keys
      For Each K As KeyValuePair(Of Integer, String) In New Dictionary(Of Integer, String) From {{KeyF1, "F1"}, {KeyF2, "F2"}, {KeyF3, "F3"}, {KeyRight, "RGHT"}, {KeyLeft, "LEFT"}}
        If (Pressed And K.Key) = 0 Then Continue For
        mKeyCount += 1
        mLastKey = K.Value
        If mRParams.Count = 0 Then Continue For
        Dim R As ReadParam = mRParams(mSelected)
        Select Case K.Key
          Case KeyRight : mSelected = (mSelected + 1) Mod mRParams.Count
          Case KeyLeft : mSelected = (mSelected + mRParams.Count - 1) Mod mRParams.Count
          Case KeyF1 : R.Value += 1
          Case KeyF2 : R.Value -= 1
          Case KeyF3 : R.Value = 0
        End Select
      Next
      If mRParams.Count > 0 Then
        Dim R As ReadParam = mRParams(mSelected)
        SetRow(D, 0, R.Value.ToString("F" & R.Digits, CultureInfo.InvariantCulture), "R" & (R.Number Mod 1000).ToString("000"))
      End If
      SetRow(D, 1, CStr(mKeyCount Mod 1000000), mLastKey)
      SetRow(D, 2, CStr(mNetIO Mod 1000000UI), "IO")
      D.Keys = CByte(mKeys)
    End SyncLock
    Return D
  End Function

  ' Seven-segment masks of 0 to 9 (bit 0 g, 1 f, 2 e, 3 d, 4 c, 5 b, 6 a, 7 dp).
  Private Shared ReadOnly Segments As Byte() = {&H7E, &H30, &H6D, &H79, &H33, &H5B, &H5F, &H70, &H7F, &H7B}

  ''' <summary>Number text right-aligned on the 6 digits (too long shows dashes), Label on the 4 characters.</summary>
  Private Shared Sub SetRow(ByVal D As DisplayData, ByVal Row As Integer, ByVal Number As String, ByVal Label As String)
    Dim Masks As New List(Of Byte)
    For Each C As Char In Number
      If C = "."c AndAlso Masks.Count > 0 Then
        Masks(Masks.Count - 1) = Masks(Masks.Count - 1) Or CByte(128)
      Else
        Masks.Add(If(Char.IsDigit(C), Segments(AscW(C) - 48), CByte(1)))
      End If
    Next
    If Masks.Count > 6 Then Masks = Enumerable.Repeat(CByte(1), 6).ToList()
    For I As Integer = 0 To Masks.Count - 1
      D.LeftDisplayData(Row, 6 - Masks.Count + I) = Masks(I)
    Next
    Label = Label.PadRight(4)
    For I As Integer = 0 To 3
      D.RightDisplayData(Row, I) = CByte(AscW(Label(I)) And 127)
    Next
  End Sub

#End Region

#Region "NetIO and Comm state"

  ''' <summary>The outputs a NetIO peer sends are wired back to its inputs (and shown on display row 2).</summary>
  Friend Function NetIOInput(ByVal Outputs As UInteger) As UInteger
    SyncLock mLock
      mNetIO = Outputs
      Return mNetIO
    End SyncLock
  End Function

  ''' <summary>The answer lines of the Comm text protocol to one command line.</summary>
  Friend Function CommAnswer(ByVal Line As String) As IEnumerable(Of String)
    Select Case Line
      Case "DUMPPARAM"
        Return mParamLines.Select(AddressOf DumpLine).Concat({"Ok"}).ToList()
      Case "ACTIVATE", "SAVE", "TEMP"
        Return {"Ok"}
    End Select
    Dim Eq As Integer = Line.IndexOf("="c)
    Dim P As Parameter.Param = mProgram.FindParam(If(Eq < 0, Line, Line.Substring(0, Eq)))
    If P Is Nothing Then Return {"Error: unbekannt: " & Line}
    If Eq < 0 Then Return {Line & "=" & ValueText(P)}
    Try
      P.Value = Parameter.ParamValue.FromString(P, Line.Substring(Eq + 1))
    Catch ex As Exception
      Return {"Error: " & ex.Message}
    End Try
    Return {Line}
  End Function

  Private Shared Function ValueText(ByVal P As Parameter.Param) As String
    Dim S As String = P.Value.ToString(Nothing, CultureInfo.InvariantCulture)
    If P.ValueType Is GetType(String) Then S = """" & S & """"
    Return S
  End Function

  ''' <summary>A line of the parameter file with the current value in its val attribute.</summary>
  Private Function DumpLine(ByVal Line As String) As String
    Dim P As Parameter.Param = If(Line.Length >= 5, mProgram.FindParam(Line.Substring(0, 5)), Nothing)
    If P Is Nothing Then Return Line
    Return Text.RegularExpressions.Regex.Replace(Line, "(?<=\s)val=(""[^""]*""|\S*)", Function(M) "val=" & ValueText(P))
  End Function

#End Region

  Public Sub Dispose() Implements IDisposable.Dispose
    If mTimer IsNot Nothing Then mTimer.Dispose()
    If mUdp IsNot Nothing Then mUdp.Close()
    If mPublisher IsNot Nothing Then mPublisher.Dispose()
    For Each L As Socket In mListeners
      L.Close()
    Next
    For Each S As Session In Sessions()
      S.Close()
    Next
    mProgram.Dispose()
  End Sub

End Class

''' <summary>
''' The R parameters of one data set as the publisher sends them: one S320ReadParam each at its
''' DataOffs (in 4-byte words).
''' </summary>
Friend Class ReadParamRecords
  Implements IS320Data

  Private mParams As List(Of ReadParam)

  Public ReadOnly Property RawSize() As Integer Implements IS320Data.RawSize
    Get
      Return If(mParams.Count = 0, 0, mParams.Max(Function(R) R.DataOffs) * 4 + S320ReadParam.Size)
    End Get
  End Property

  Public Sub Read(ByVal Data As RawData) Implements IS320Data.Read
    Throw New NotSupportedException()
  End Sub

  Public Sub Write(ByVal Data As RawData) Implements IS320Data.Write
    Dim Start As Long = Data.Position
    Data.WriteZero(RawSize)
    For Each R As ReadParam In mParams
      Dim S As New S320ReadParam
      S.Val = CSng(R.Value)
      S.ErrCode = 0
      S.Dimension = R.Unit.Dimension
      S.Unit = R.Unit.Number
      S.Digits = R.Digits
      S.Desc = R.Text
      Data.Position = Start + R.DataOffs * 4
      S.Write(Data)
    Next
    Data.Position = Start + RawSize
  End Sub

  Public Sub New(ByVal Params As IEnumerable(Of ReadParam))
    mParams = Params.ToList()
  End Sub
End Class

''' <summary>
''' The discovery answer: the fields of DiscoveryData in its order, which has no way to set them
''' (S320CompoundData writes them in declaration order).
''' </summary>
Friend Class DiscoveryReply
  Inherits S320CompoundData
  Public Magic As New S320Integer(&H30333253), Version As New S320Integer
  Public Serial As New S320CString(20), OSVersion As New S320CString(28)
  Public Mac0 As New S320Integer, Mac1 As New S320Integer, LanAddr As New S320Integer, LanNetmask As New S320Integer
  Public FuncEnable As New S320Integer, RomSize As New S320Integer, RamSize As New S320Integer, OSSize As New S320Integer
  Public Time As New S320Integer, Flags As New S320Integer
End Class
