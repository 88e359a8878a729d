Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports EvriVia.Logging
Imports EvriVia.Network
Imports EvriVia.Network.Syslog

Public Class NetworkTests
  ''' <summary>
  ''' Every endpoint in these tests is on the loopback address, so the fixed ports 15000 to 15020
  ''' used below only need to be free on this host.
  ''' </summary>
  Private Shared ReadOnly Lo As IPAddress = IPAddress.Loopback

  ''' <summary>
  ''' Takes the next item from a queue filled by handlers on other threads, in the order they were
  ''' added, and fails the test if nothing arrives within 5 seconds.
  ''' </summary>
  Private Shared Function [Next](Of T)(Q As BlockingCollection(Of T)) As T
    Dim Item As T = Nothing
    Assert.True(Q.TryTake(Item, 5000), "nothing arrived within 5 s")
    Return Item
  End Function

  ''' <summary>
  ''' Starts a syslog server on the given loopback port whose handler queues each received Msg, so a
  ''' test can take the messages in arrival order with Next.
  ''' </summary>
  Private Shared Function Receiver(Port As Integer, Got As BlockingCollection(Of Msg)) As Syslog.Server
    Dim S As New Syslog.Server(Port, Lo)
    AddHandler S.MsgReceived, Sub(Src, Remote, M) Got.Add(M)
    Return S
  End Function

  <Fact>
  Public Sub SyslogClientSendsThroughFilteringRelayToServer()
    ' A message goes from Sender to the relay's server on 15000, through the Warning filter, then
    ' through the relay's client to the final server on 15001, which reports facility Local0.
    Dim Got As New BlockingCollection(Of Msg)
    Using Final = Receiver(15001, Got),
          R As New Relay(New Syslog.Server(15000, Lo), New Syslog.Client(New IPEndPoint(Lo, 15001), New Facility(Facility.Local0)),
                         New SeverityMsgFilter(New Severity(Severity.Warning))),
          Sender As New Syslog.Client(New IPEndPoint(Lo, 15000), New Facility(Facility.User), "app")
      ' Debug is below the Warning threshold, so the first message expected at the final server is
      ' the error, not the debug line.
      Sender.SendDebug("quiet")
      Sender.SendError("disk full")
      Dim M = [Next](Got)
      ' The client's tag is joined to the text with a colon.
      Assert.Equal("app:disk full", M.Msg)
      Assert.Equal(Severity.Error, M.Severity.Value)
      Assert.Equal(Facility.Local0, M.Facility.Value)
      ' A message sent with a time of its own carries that time.
      Using Direct As New Syslog.Client(New IPEndPoint(Lo, 15001), New Facility(Facility.User), "app")
        Direct.Send(New Date(2026, 3, 5, 9, 3, 7), New Severity(Severity.Error), "stamped")
      End Using
      ' The timestamp prints in syslog form, the day padded to two characters with a space and no
      ' year.
      Assert.Equal("Mar  5 09:03:07", [Next](Got).Timestamp.ToString)
    End Using
  End Sub

  <Fact>
  Public Sub SyslogListenerSendsLogLinesToServer()
    Dim Got As New BlockingCollection(Of Msg)
    Using Rx = Receiver(15002, Got)
      Dim L As New SyslogListener(New IPEndPoint(Lo, 15002), New Facility(Facility.Local1), "rd320")
      Log.AddListener(L)
      Try
        Log.WriteError(Log.CreateFacility("NetTest"), "disk full")
        ' Log is shared by the whole process, so other lines may reach the server first; the loop
        ' skips them until this test's line arrives or 5 seconds pass, and each wait is also
        ' bounded by Next.
        Dim M As Msg, Until As Date = Date.UtcNow.AddSeconds(5)
        Do
          M = [Next](Got)
        Loop Until M.Msg.Contains("disk full") OrElse Date.UtcNow > Until
        ' The listener's tag comes first, then the name given to CreateFacility, each followed by
        ' a colon.
        Assert.Equal("rd320:NetTest: disk full", M.Msg)
        Assert.Equal(Severity.Error, M.Severity.Value)
        Assert.Equal(Facility.Local1, M.Facility.Value)
      Finally
        ' Removing the listener in Finally keeps it from getting the log lines of later tests.
        Log.RemoveListener(L)
      End Try
    End Using
  End Sub

  <Fact>
  Public Sub ServerParsesWhatMsgWrites()
    Dim Sent As New Msg(Facility.Local3, Severity.Critical, New Date(2026, 3, 5, 9, 3, 7), "plc7", "T:x y")
    Assert.Equal("<154>Mar  5 09:03:07 plc7 T:x y", Sent.ToString)
    Dim M = Syslog.Server.Parse(New IPEndPoint(Lo, 1), Sent.ToString)
    ' Parsing the written text and writing it again must give the same string, so Parse and
    ' ToString agree on each field.
    Assert.Equal(Sent.ToString, M.ToString)
    Assert.Equal("plc7", M.Hostname)
    ' Without a hostname field, everything after the timestamp is taken as the message.
    Assert.Equal("T:x y", Syslog.Server.Parse(Nothing, "<154>Mar  5 09:03:07 T:x y").Msg)
    ' In the syslog priority the facility is the quotient by 8 and the severity the remainder, so
    ' 122 gives facility 15 and severity 2; facility 15 prints as Clock.
    Assert.Equal("Clock", Syslog.Server.Parse(Nothing, "<122>Mar  5 09:03:07 T:x y").Facility.ToString)
  End Sub

  <Fact>
  Public Sub FiltersPassBySeverityAndSubnet()
    ' Builds a User-facility message that differs only in severity and sender address, the two
    ' properties the filters below are tested on.
    Dim Make = Function(Sev As Integer, Host As String) New Msg(New IPEndPoint(IPAddress.Parse(Host), 514), Facility.User, Sev, Date.Now, "", "m")
    Dim AtLeast As New SeverityMsgFilter(New Severity(Severity.Warning))
    ' A Warning threshold passes Warning and the more severe Error, and rejects the less severe
    ' Notice.
    Assert.True(AtLeast.PassTrough(Make(Severity.Error, "1.2.3.4")))
    Assert.True(AtLeast.PassTrough(Make(Severity.Warning, "1.2.3.4")))
    Assert.False(AtLeast.PassTrough(Make(Severity.Notice, "1.2.3.4")))
    ' With the second argument True, the same threshold rejects an Error message that the plain
    ' filter passes.
    Assert.False(New SeverityMsgFilter(New Severity(Severity.Warning), True).PassTrough(Make(Severity.Error, "1.2.3.4")))

    Dim Subnet As New HostMsgFilter(IPAddress.Parse("192.168.1.0"), &HFFFFFF00UI)
    Assert.True(Subnet.PassTrough(Make(Severity.Debug, "192.168.1.77")))
    Assert.False(Subnet.PassTrough(Make(Severity.Debug, "192.168.2.77")))
    ' A mask whose one bits have a gap, as FF00FF00 has, is expected to make the setter throw.
    Assert.Throws(Of ArgumentException)(Sub() Subnet.Netmask = &HFF00FF00UI)
  End Sub

  <Fact>
  Public Sub HelpersNameMacAddressesAndSocketErrors()
    ' The bytes of the 48-bit value print lowest first: 00 from the low byte, then 1a, 2b and so
    ' on up to 5e.
    Assert.Equal("00:1a:2b:3c:4d:5e", New LinkLayer.MacAddress(&H5E4D3C2B1A00UL).ToString)
    ' Each text starts with the numeric socket error code; ConnectionRefused is followed by a
    ' description, AccessDenied by its enumeration name.
    Assert.Equal("10061: Connection refused", SocketErrorMsg.Get(SocketError.ConnectionRefused))
    Assert.Equal("10013: AccessDenied", SocketErrorMsg.Get(SocketError.AccessDenied))
  End Sub

  ''' <summary>
  ''' Records each callback and state change as a string in Events, so the test can check their
  ''' order.
  ''' </summary>
  Private Class Peer
    Inherits ManagedTcp.Client
    Public ReadOnly Events As New BlockingCollection(Of String)
    Protected Overrides Sub OnReceiveComplete(Data() As Byte, Count As Integer)
      Events.Add("Data " & Encoding.ASCII.GetString(Data, 0, Count))
    End Sub
    Protected Overrides Sub OnSendComplete(UserToken As Object)
      Events.Add("Sent " & CStr(UserToken))
    End Sub
    Public Sub New()
      ' Handlers may run on the client's own threads, and the BlockingCollection lets the test
      ' thread wait for their entries.
      AddHandler StateChanged, Sub(S, OldState, NewState) Events.Add(NewState.ToString)
      AddHandler ConnectionError, Sub(S, E) Events.Add("ConnectionError " & E.ToString)
    End Sub
  End Class

  ''' <summary>Echoes what it receives; the accepted connections are handed to the test.</summary>
  Private Class EchoServer
    Inherits ManagedTcp.Server
    Public ReadOnly Accepted As New BlockingCollection(Of ManagedTcp.Client)
    Private Class Echo
      Inherits ManagedTcp.Client
      Protected Overrides Sub OnReceiveComplete(Data() As Byte, Count As Integer)
        ' Copies only the first Count bytes, since Data may be longer than what this receive
        ' delivered.
        Dim Copy(Count - 1) As Byte
        Array.Copy(Data, Copy, Count)
        Send(Copy)
      End Sub
      Public Sub New(S As Socket)
        MyBase.New(S)
      End Sub
    End Class
    Protected Overrides Sub OnIncomingConnection(S As Socket)
      ' Each accepted socket becomes an echoing client, queued so the test can reach the server's
      ' end of a connection.
      Accepted.Add(New Echo(S))
    End Sub
    Public Sub New(Port As Integer)
      MyBase.New(Port, Lo)
    End Sub
  End Class

  <Fact>
  Public Sub ManagedTcpClientAndServerExchangeBytesAndSeeThePeerClose()
    Using Srv As New EchoServer(15010), C As New Peer
      C.Connect(New IPEndPoint(Lo, 15010))
      Assert.Equal("Connecting", [Next](C.Events))
      Assert.Equal("Connected", [Next](C.Events))
      ' The token given to Send comes back in OnSendComplete, which is how this send is recognised
      ' in the events.
      C.Send(Encoding.ASCII.GetBytes("hello"), "tok")
      Assert.Equal("Sent tok", [Next](C.Events))
      Assert.Equal("Data hello", [Next](C.Events))

      ' Closing the server's end must reach the client as Closed, with no further event such as
      ' Error within 300 ms.
      Using Remote = [Next](Srv.Accepted)
        Remote.Disconnect()
        Assert.Equal("Closed", [Next](C.Events))
        Dim Extra As String = Nothing
        Assert.False(C.Events.TryTake(Extra, 300), "after the peer closed: " & Extra)
      End Using

      ' A refused connect ends in Error; a new Connect works after it and after a Disconnect.
      C.Connect(New IPEndPoint(Lo, 15011))
      Assert.Equal("Connecting", [Next](C.Events))
      ' Nothing listens on 15011, so the connect is refused: the state goes to Error and
      ' ConnectionError then reports the socket error.
      Assert.Equal("Error", [Next](C.Events))
      Assert.Equal("ConnectionError ConnectionRefused", [Next](C.Events))
      C.Connect(New IPEndPoint(Lo, 15010))
      Assert.Equal("Connecting", [Next](C.Events))
      Assert.Equal("Connected", [Next](C.Events))
      C.Disconnect()
      Assert.Equal("Disconnecting", [Next](C.Events))
      Assert.Equal("Closed", [Next](C.Events))
      C.Connect(New IPEndPoint(Lo, 15010))
      Assert.Equal("Connecting", [Next](C.Events))
      Assert.Equal("Connected", [Next](C.Events))
      ' Disposes the echo connections of the later connects, which were queued but never taken;
      ' the first one was disposed by its Using block.
      For Each A In Srv.Accepted
        A.Dispose()
      Next
    End Using
  End Sub

  ''' <summary>
  ''' Frames Cmd between the ASCII control characters STX (2) and ETX (3), then reads the answer
  ''' byte by byte up to ETX, dropping any STX; the end of the stream also ends the answer.
  ''' </summary>
  Private Shared Function AKCall(S As NetworkStream, Cmd As String) As String
    Dim Out = Encoding.ASCII.GetBytes(ChrW(2) & Cmd & ChrW(3))
    S.Write(Out, 0, Out.Length)
    Dim Answer As New StringBuilder
    Do
      Dim B = S.ReadByte()
      If B < 0 OrElse B = 3 Then Return Answer.ToString
      If B <> 2 Then Answer.Append(ChrW(B))
    Loop
  End Function

  <Fact>
  Public Sub AKCommandsAreAnsweredAndALostClientLeavesRemoteMode()
    ' Each mode change is queued as the new RemoteMode value.
    Dim Modes As New BlockingCollection(Of Boolean)
    Using Srv As New AK.Server(15020, Lo)
      AddHandler Srv.ModeChangeCompleteEvent, Sub(S, D) Modes.Add(D.RemoteMode)
      Using Tcp As New TcpClient
        Tcp.Connect(Lo, 15020)
        Tcp.ReceiveTimeout = 5000
        Dim S = Tcp.GetStream
        ' The first SREM gets a plain answer; the same command repeated gets the suffix BS, and an
        ' unknown command is echoed as ???? with the suffix SE.
        Assert.Equal(" SREM 0", AKCall(S, " SREM K0"))
        Assert.Equal(" SREM 0 BS", AKCall(S, " SREM K0"))
        Assert.Equal(" ???? 0 SE", AKCall(S, " XXXX K0"))
        Assert.True([Next](Modes))
      End Using
      ' Closing the TCP client makes the server leave remote mode, and a new client is then
      ' answered as the first one was.
      Assert.False([Next](Modes))
      Using Tcp As New TcpClient
        Tcp.Connect(Lo, 15020)
        Tcp.ReceiveTimeout = 5000
        Assert.Equal(" SREM 0", AKCall(Tcp.GetStream, " SREM K0"))
      End Using
    End Using
  End Sub
End Class
