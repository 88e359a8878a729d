Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.Net
Imports System.Threading
Imports EvriVia.Network.ManagedTcp
Imports EvriVia.S320.Application
Imports EvriVia.S320.Controller
Imports EvriVia.S320.Controller.Link
Imports EvriVia.S320.DataTypes
Imports EvriVia.S320.Publish
Imports EvriVia.S320Standin
Imports EvriVia.Util
Imports EvriVia.Util.Parameter

''' <summary>
''' 008 against the stand-in controller on 127.0.0.1 (ports 25000-25999: Link and display at Base,
''' Comm Base+1, NetIO Base+2, publisher Base+3; those named in Defaults keep the stand-in's default
''' port, 54492 for netio, 54493 for publish). The discovery test runs only in tests/netns.sh.
''' </summary>
Public Class S320Tests
  Private Shared ReadOnly Lo As IPAddress = IPAddress.Loopback
  Private Const Serial As String = "3200001"

  ''' <summary>
  ''' Builds the StandinController command line and starts it before returning, so each caller only
  ''' has to dispose it. Link is on Base, Comm on Base+1, NetIO on Base+2 and publish on Base+3. A
  ''' name found in Defaults by a substring test drops that port argument and leaves the Standin on
  ''' its default port. For example, Standin(25030, "netio") passes --port 25030, --comm-port 25031
  ''' and --publish-port 25033, but no --netio-port.
  ''' </summary>
  Private Shared Function Standin(Base As Integer, Optional Defaults As String = "") As StandinController
    Dim Args As New List(Of String) From {"--address", "127.0.0.1", "--port", CStr(Base), "--comm-port", CStr(Base + 1), "--serial", Serial}
    If Not Defaults.Contains("netio") Then Args.AddRange({"--netio-port", CStr(Base + 2)})
    If Not Defaults.Contains("publish") Then Args.AddRange({"--publish-port", CStr(Base + 3)})
    Dim S As New StandinController(Args.ToArray())
    S.Start()
    Return S
  End Function

  ''' <summary>
  ''' The Device gets the loopback address set directly, so no discovery is needed. Each test passes
  ''' it the same Base as the Standin it pairs with.
  ''' </summary>
  Private Shared Function NewDevice(Base As Integer) As Device
    Return New Device(Serial, Base) With {.IPAddress = Lo}
  End Function

  ''' <summary>
  ''' Polls every 20 ms. After 6 s, Assert.True(False, ...) throws, which fails the test and also
  ''' ends the loop.
  ''' </summary>
  Private Shared Sub WaitFor(Cond As Func(Of Boolean), What As String)
    Dim Until As Date = Date.UtcNow.AddSeconds(6)
    While Not Cond()
      If Date.UtcNow > Until Then Assert.True(False, What & " not seen within 6 s")
      Thread.Sleep(20)
    End While
  End Sub

  ''' <summary>
  ''' Blocks for up to 5 s on the queue. On a timeout the assertion throws, so the default Item is
  ''' never returned to a test.
  ''' </summary>
  Private Shared Function Take(Of T)(Q As BlockingCollection(Of T)) As T
    Dim Item As T = Nothing
    Assert.True(Q.TryTake(Item, 5000), "nothing arrived within 5 s")
    Return Item
  End Function

  ''' <summary>
  ''' Parameter definition lines in the text format that AddParam and InitParams read. The tests
  ''' reuse them, and in one case edit the ds field before adding.
  ''' </summary>
  Private Const RLine1 As String = "R0001 class=4 type=0 unit=2 dig=1 name=""Pressure"" ds=0 do=0"
  Private Const RLine42 As String = "R0042 class=4 type=5 unit=1 dig=2 name=""Temp"" ds=0 do=22"

#Region "S2, S3: Link"

  <Fact>
  Public Sub LinkSysInfoRoundTrip()
    ' VB disposes Using resources in reverse order, so the Device closes before the Standin it
    ' talks to.
    Using S = Standin(25000), D = NewDevice(25000)
      Dim States As New BlockingCollection(Of Client.States)
      AddHandler D.LinkStateChanged, Sub(Src, OldState, NewState) States.Add(NewState)
      D.OpenLinkConnection()
      Assert.Equal(Client.States.Connecting, Take(States))
      Assert.Equal(Client.States.Connected, Take(States))
      Dim Got As New BlockingCollection(Of Tuple(Of Integer, MsgData))
      ' The callback gets an error code and a MsgData; code 0 means success, and only then is the
      ' cast to SysInfoData expected to hold.
      D.LinkConnection.SysInfo(Sub(Src, Ec, Data) Got.Add(Tuple.Create(Ec, Data)))
      Dim R = Take(Got)
      Assert.Equal(0, R.Item1)
      Dim Info = DirectCast(R.Item2, SysInfoData)
      Assert.Equal(Serial, Info.Serial)
      ' LanIP equals loopback because the Standin was started with --address 127.0.0.1.
      Assert.Equal(Lo, Info.LanIP)
    End Using
  End Sub

  <Fact>
  Public Sub LinkSendStringAndSystemMessage()
    Using S = Standin(25060), D = NewDevice(25060)
      Dim Sys As New BlockingCollection(Of SendStringData), Usr As New BlockingCollection(Of SendStringData)
      ' Both handlers are attached before OpenLinkConnection, so the Info system message that
      ' arrives on connect is already queued.
      AddHandler D.LinkConnection.SystemMsg, Sub(Src, Data) Sys.Add(Data)
      AddHandler D.LinkConnection.UserMsg, Sub(Src, Data) Usr.Add(Data)
      D.OpenLinkConnection()
      Dim M = Take(Sys)
      Assert.Equal(SendStringFacility.Info, M.Facility)
      Assert.Contains(Serial, M.Message)

      Dim Replies As New BlockingCollection(Of Integer)
      ' The reply code and the echoed user message arrive on separate queues, so the test does not
      ' depend on which comes first.
      D.LinkConnection.SendString(SendStringFacility.User, "hallo", Sub(Src, Ec, Data) Replies.Add(Ec))
      Assert.Equal(MsgError.OK, Take(Replies))
      Dim U = Take(Usr)
      Assert.Equal(SendStringFacility.User, U.Facility)
      Assert.Equal("hallo", U.Message)
      ' A Graph-facility string naming R0999 is answered with InvalidData rather than OK.
      D.LinkConnection.SendString(SendStringFacility.Graph, "R0999;", Sub(Src, Ec, Data) Replies.Add(Ec))
      Assert.Equal(MsgError.InvalidData, Take(Replies))
    End Using
  End Sub

  <Fact>
  Public Sub LinkReadsOnAfterAFaultyMessage()
    ' A bare TcpListener takes the controller's place, so the test can write hand-built frames to
    ' the Device's Link connection.
    Dim L As New Sockets.TcpListener(Lo, 25090)
    L.Start()
    Try
      Using D = NewDevice(25090)
        Dim Usr As New BlockingCollection(Of String)
        AddHandler D.LinkConnection.UserMsg, Sub(Src, Data) Usr.Add(Data.Message)
        D.OpenLinkConnection()
        ' Blocks until the Device's OpenLinkConnection reaches the listener.
        Using Peer = L.AcceptTcpClient()
          ' A SendString too short for its facility, and a good one right behind it.
          Dim Bad As New Msg(MsgCode.SendString), Good As New Msg(MsgCode.SendString)
          ' One byte of payload is shorter than the U32 facility field that the good message
          ' writes first.
          Bad.WriteU8(1)
          Bad.Complete()
          Good.WriteU32(SendStringFacility.User)
          Good.WriteString("hallo")
          Good.WriteU8(0)
          Good.Complete()
          ' Both frames go out in a single write. "hallo" arriving shows that the bad frame is
          ' dropped and the following frame in the same data is still read.
          Dim Both = Bad.ToArray().Concat(Good.ToArray()).ToArray()
          Peer.GetStream().Write(Both, 0, Both.Length)
          Assert.Equal("hallo", Take(Usr))
        End Using
      End Using
    Finally
      ' Stopping the listener in Finally frees port 25090 even when an assertion fails.
      L.Stop()
    End Try
  End Sub

  <Fact>
  Public Sub GraphValuesReachReadParam()
    Using S = Standin(25010), D = NewDevice(25010), P As New Program(D)
      Assert.True(P.AddParam(RLine1.Replace("ds=0", "ds=-1")))
      Dim R = P.GetReadParam(1)
      ' UpdateType is set to Link before StartSubscriptions, and the Link connection opens only
      ' afterwards. The 1.5 expected below matches the value the publish test reads for R0001.
      R.UpdateType = UpdateType.Link
      P.StartSubscriptions()
      D.OpenLinkConnection()
      WaitFor(Function() Not R.HasError, "R0001 value")
      Assert.Equal(1.5, R.Value)
      Assert.Equal(ReadParamError.EOK, R.ErrCode)
    End Using
  End Sub

#End Region

#Region "S4: parameter definitions"

  <Fact>
  Public Sub InitParamsFromFileAndParamOwner()
    ' The temporary file is deleted in Finally whether or not parsing or an assertion fails.
    Dim F = Path.GetTempFileName()
    Try
      File.WriteAllLines(F, {"A0001 class=0 type=0 unit=2 min=0 max=1000 val=101.3", "B0001 class=2 min=0 max=100 val=10",
                             "C0001 class=5 type=$20 min=0 max=2999 val=42", RLine42})
      Using P As New Program
        P.InitParams(F)
        Assert.Equal("A0001", P.GetParam("A0001").Name)
        Assert.Equal(10, CInt(DirectCast(P.GetParam("B0001").Param, IntParam)))
        Assert.Equal("Temp", P.GetReadParam(42).Text)
        Dim Owner As IParamOwner = P
        ' FindParam returns the very object held by GetParam or GetReadParam (Assert.Same), finds
        ' R parameters by their full name, and returns Nothing for an unknown name.
        Assert.Same(P.GetParam("B0001").Param, Owner.FindParam("B0001"))
        Assert.Same(P.GetReadParam(42).Param, Owner.FindParam("R0042"))
        Assert.Null(Owner.FindParam("B0002"))
        ' Edit a clone, then Activate it: the program's B0001 takes the clone's value, and the
        ' clone's Modified flag is cleared.
        Dim Edit = Owner.FindParam("B0001").Clone()
        Edit.Value = New IntValue(42)
        Owner.Activate(Edit)
        Assert.Equal(42, CInt(DirectCast(P.GetParam("B0001").Param, IntParam)))
        Assert.False(Edit.Modified)
        ' A class-5 parameter takes only the number of an R parameter of its dimensions.
        Dim C = P.GetParam("C0001").Param
        C.Value = C.Parse("R0042")
        Assert.Throws(Of Param.ValidationFailedException)(Function() C.Parse("R0007"))

        File.WriteAllLines(F, {"B0002 class=2 min=0 max=100 val=1", "B0003 class=2 min=0 max=1O0 val=1", "x"})
        Dim Ex = Assert.Throws(Of Program.ParamFileException)(Sub() P.InitParams(F))
        Assert.Contains("Zeile 2", Ex.Message)
        Assert.NotNull(Owner.FindParam("B0002"))
      End Using
    Finally
      File.Delete(F)
    End Try
  End Sub

#End Region

#Region "S5, S6: Comm and NetIO"

  <Fact>
  Public Sub CommunicatorReadsDumpsAndWrites()
    ' The Comm thread takes its culture when the Program starts it.
    Dim Culture = CultureInfo.CurrentCulture
    ' DefaultThreadCurrentCulture is set as well, so threads started later also use de-DE, where
    ' the decimal separator is a comma. Both settings are restored in Finally.
    CultureInfo.CurrentCulture = New CultureInfo("de-DE")
    CultureInfo.DefaultThreadCurrentCulture = CultureInfo.CurrentCulture
    Try
      Using S = Standin(25020), P As New Program(NewDevice(25020))
        Dim Done As New BlockingCollection(Of String)
        AddHandler P.InitParamsComplete, Sub(Src, Err) Done.Add("init:" & Err)
        AddHandler P.ReadParamsComplete, Sub(Src, Err) Done.Add("read:" & Err)
        AddHandler P.DumpParamsComplete, Sub(Src, Err) Done.Add("dump:" & Err)
        AddHandler P.WriteModifiedComplete, Sub(Src, Err) Done.Add("write:" & Err)
        ' Without a Comm connection, InitParams reports its error through InitParamsComplete, and
        ' SendRequest reports its refusal through RequestDoneEvent with the caller's UserData
        ' handed back.
        P.InitParams()
        Assert.Equal("init:Keine Comm-Verbindung!", Take(Done))
        Dim Requests As New BlockingCollection(Of Program.RequestDoneData)
        AddHandler P.RequestDoneEvent, Sub(Src, Data) Requests.Add(Data)
        P.SendRequest("SAVE", "mine")
        Dim Refused = Take(Requests)
        Assert.Equal("Keine Comm-Verbindung!", Refused.ErrorMsg)
        Assert.Equal("mine", Refused.UserData)
        ' 25021 is the Standin's Comm port, Base+1.
        P.OpenCommConnection(25021)
        WaitFor(Function() P.CommConnectionState = Client.States.Connected, "Comm connection")

        ' Success shows up as an empty error string after the "init:" prefix.
        P.InitParams()
        Assert.Equal("init:", Take(Done))
        Dim B = DirectCast(P.GetParam("B0001").Param, IntParam)
        ' Changing the parameter inside the Standin's own Program to 17, then reading, shows the
        ' value really comes from the device.
        Dim Dev = DirectCast(S.Program.FindParam("B0001"), IntParam)
        Dev.Value = New IntValue(17)
        Dim L As New CoreParamList
        L.Add(B)
        P.ReadParams(L)
        Assert.Equal("read:", Take(Done))
        Assert.Equal(17, CInt(B))
        ' A read while another runs is refused on its own; the running one completes.
        Dim Five As New CoreParamList
        ' The five-parameter read keeps the Communicator busy, so the second ReadParams is refused
        ' at once. Its refusal therefore reaches the queue before the longer read's success.
        For Each N In {"A0001", "A0002", "B0001", "B0002", "D0001"}
          Five.Add(P.GetParam(N).Param)
        Next
        P.ReadParams(Five)
        P.ReadParams(L)
        Assert.Equal("read:Lese- oder Schreibvorgang aktiv!", Take(Done))
        Assert.Equal("read:", Take(Done))

        ' Assigning Value sets Modified. WriteModifiedParams sends only modified parameters and
        ' clears the flag once the write completes.
        B.Value = New IntValue(42)
        Assert.True(B.Modified)
        P.WriteModifiedParams(Comm.Communicator.ActivationMethod.Save)
        Assert.Equal("write:", Take(Done))
        Assert.False(B.Modified)
        Assert.Equal(42, CInt(Dev))
        ' Under de-DE a float still reaches the device with a decimal point.
        Dim A = DirectCast(P.GetParam("A0001").Param, FloatParam)
        ' Under de-DE, 250.5 would be formatted as "250,5". Reading 250.5 back from the device
        ' shows the write used invariant formatting.
        A.Value = New FloatValue(250.5)
        P.WriteModifiedParams(Comm.Communicator.ActivationMethod.Save)
        Assert.Equal("write:", Take(Done))
        Assert.Equal(250.5, CDbl(DirectCast(S.Program.FindParam("A0001"), FloatParam)))

        ' DumpParams writes the same definition-line format as the parameter file, carrying the
        ' value 42 written above.
        Dim W As New StringWriter
        P.DumpParams(W)
        Assert.Equal("dump:", Take(Done))
        Assert.Contains("B0001 class=2 min=0 max=100 val=42", W.ToString())
      End Using
    Finally
      CultureInfo.CurrentCulture = Culture
      CultureInfo.DefaultThreadCurrentCulture = Nothing
    End Try
  End Sub

  <Fact>
  Public Sub NetIOBitsBothWays()
    ' The Standin keeps its default NetIO port here, and OpenNetIOConnection is called without a
    ' port.
    Using S = Standin(25030, "netio"), P As New Program(NewDevice(25030))
      Dim Inputs As New BlockingCollection(Of UInteger)
      AddHandler P.NetIOInputChanged, Sub(Src, V) Inputs.Add(V)
      P.OpenNetIOConnection()
      WaitFor(Function() P.NetIOConnectionState = Client.States.Connected, "NetIO connection")
      ' Output bits 3 and 0 give 8 + 1 = 9. The device reports the same 9 as its inputs, and
      ' clearing bit 3 leaves 1.
      P.SetNetIOOutput(3, True)
      P.SetNetIOOutput(0, True)
      WaitFor(Function() S.NetIO = 9UI, "outputs at the device")
      WaitFor(Function() P.NetIOInput = 9UI, "inputs from the device")
      P.SetNetIOOutput(3, False)
      WaitFor(Function() P.NetIOInput = 1UI, "input bit 3 cleared")
    End Using
  End Sub

#End Region

#Region "S7, S8: publish/subscribe and remote display"

  <Fact>
  Public Sub SubscriptionReceivesPublishedDataAndIsInvalidatedWhenDataStop()
    ' The Standin is not in a Using block because the test disposes it halfway through to stop the
    ' published data. Finally disposes it a second time.
    Dim S = Standin(25040, "publish")
    Try
      Using P As New Program(NewDevice(25040))
        P.AddParam(RLine1)
        P.AddParam(RLine42)
        Dim R1 = P.GetReadParam(1), R42 = P.GetReadParam(42)
        Dim Changed As Integer = 0
        ' Interlocked keeps the count correct if DataChanged runs on a thread other than the
        ' test's.
        AddHandler R42.DataChanged, Sub(R) Interlocked.Increment(Changed)
        P.StartSubscriptions()
        WaitFor(Function() Not R1.HasError AndAlso Not R42.HasError, "published values")
        Assert.Equal(1.5, R1.Value)
        Assert.Equal(63.0, R42.Value)
        Assert.Equal("Temp", R42.Text)
        Assert.True(Changed > 0)

        Dim FailSeen As Boolean = False
        AddHandler R42.DataChanged, Sub(R) If R.ErrCode = ReadParamError.EFAIL Then FailSeen = True
        S.Dispose()
        ' Once the data stops, both read parameters move to EFAIL, DataChanged reports it, and
        ' R1's value drops to 0.0.
        WaitFor(Function() R1.ErrCode = ReadParamError.EFAIL AndAlso R42.ErrCode = ReadParamError.EFAIL, "invalidation")
        WaitFor(Function() FailSeen, "DataChanged with EFAIL")
        Assert.Equal(0.0, R1.Value)
        P.StopSubscriptions()
        Dim Record As New S320ReadParam With {.Val = 1.5F, .Digits = 1, .Desc = "Pressure"}
        ' Update returns True only when the record changes the parameter. From EFAIL and 0.0, the
        ' first 1.5 record is a change; the identical second one is not.
        Assert.True(R1.Update(Date.UtcNow, Record))
        Assert.False(R1.Update(Date.UtcNow, Record))
      End Using
    Finally
      S.Dispose()
    End Try
  End Sub

  <Fact>
  Public Sub PublisherResendsUnchangedDataOnlyAfterSendTimeout()
    ' Talks to a Publisher directly over UDP. The client binds to an ephemeral loopback port,
    ' which becomes the subscriber's address.
    Using Pub As New Publisher(25080, Lo), Sock As New Sockets.UdpClient(New IPEndPoint(Lo, 0))
      ' Data set 1 holds a single S320Integer, which is why the one packet received below is 4
      ' bytes long.
      Pub.AddDataSet(New EvriVia.S320.Publish.DataSet(1, New S320Integer(5)))
      Dim Req As New RawData(16)
      ' The arguments fill DataSet, DataOffs and DataSize in that order, as the round trip in
      ' DataTypesKeepTheirLayout shows.
      Call New SubscribeRequest(1, 0, 1).Write(Req)
      Sock.Send(Req.ToArray(), CInt(Req.Length), New IPEndPoint(Lo, 25080))
      ' The timeout makes Receive throw after 3 s instead of hanging when nothing is published.
      Sock.Client.ReceiveTimeout = 3000
      Dim From As IPEndPoint = Nothing
      Assert.Equal(4, Sock.Receive(From).Length)
      ' Five forced updates with unchanged data send nothing within 300 ms, so Available stays 0.
      For I = 1 To 5
        Pub.ForceUpdate()
      Next
      Thread.Sleep(300)
      Assert.Equal(0, Sock.Available)
    End Using
  End Sub

  <Fact>
  Public Sub DisplayConnectionDeliversDisplayAndSendsKeys()
    Using S = Standin(25050)
      Dim C As New DisplayConnection
      Dim Got As New BlockingCollection(Of DisplayData)
      AddHandler C.NewDataEvent, Sub(Sender, D) Got.Add(D)
      ' The display shares the Link port, Base.
      C.Connect("localhost", 25050)
      Try
        Assert.True(C.Connected)
        Assert.Equal(0, Take(Got).Keys)
        ' The key reaches the device first. Frames are then drained until one reports Keys = 1 or
        ' 5 s pass, and Take fails on its own if frames stop arriving.
        C.Keys = 1 ' F1
        WaitFor(Function() S.Keys = 1, "key at the device")
        Dim D As DisplayData, Until As Date = Date.UtcNow.AddSeconds(5)
        Do
          D = Take(Got)
        Loop Until D.Keys = 1 OrElse Date.UtcNow > Until
        ' Row 1 of the right display starts with 'F' once F1 is pressed, and position (1, 5) of
        ' the left display is non-zero.
        Assert.Equal(AscW("F"c), CInt(D.RightDisplayData(1, 0)))
        Assert.NotEqual(0, CInt(D.LeftDisplayData(1, 5)))
      Finally
        C.Disconnect()
      End Try
      Assert.False(C.Connected)
      ' A second Disconnect does not throw. Connecting to a port with no listener throws
      ' TimeoutException and leaves Connected False.
      C.Disconnect()
      Assert.Throws(Of TimeoutException)(Sub() C.Connect("127.0.0.1", 25059))
      Assert.False(C.Connected)
    End Using
  End Sub

#End Region

#Region "S1: discovery (only inside the network namespaces of tests/netns.sh)"

  <Fact, Trait("Category", "Discovery")>
  Public Sub DiscovererFindsStandinInNamespace()
    ' Broadcasts only where netns.sh has set up the caller's side.
    Assert.Contains(IPAddress.Parse("10.213.0.1"), NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().SelectMany(
                    Function(N) N.GetIPProperties().UnicastAddresses.Select(Function(U) U.Address)))
    ' DiscoveryDone is awaited first; only after that is the found controller taken from the
    ' queue.
    Dim Disc As New Discoverer
    Dim Found As New BlockingCollection(Of DiscoveryData)
    Dim Done As New ManualResetEvent(False)
    AddHandler Disc.ControllerFound, Sub(Src, Dd, Sender) Found.Add(Dd)
    AddHandler Disc.DiscoveryDone, Sub(Src) Done.Set()
    Disc.BeginDiscovery()
    Assert.True(Done.WaitOne(5000), "DiscoveryDone")
    Dim Data = Take(Found)
    Assert.Equal(Serial, Data.Serial)
    Assert.Equal(IPAddress.Parse("10.213.0.2"), Data.LanAddr)
    Assert.True(Data.HasRemoteDisplay)
    ' A Device built from DiscoveryData takes its discovered link state and SPX flag from that
    ' data.
    Dim D As New Device(Data)
    Assert.Equal(DiscoveredLinkStates.Disconnected, D.DiscoveredLinkState)
    Assert.True(D.DiscoveredSPXRunning)
  End Sub

  ' Only in a network namespace that has no interface but its loopback (tests/run.sh).
  <Fact, Trait("Category", "NoInterface")>
  Public Sub DiscoveryWithoutAnInterfaceEndsAtOnce()
    ' With only loopback present, discovery signals DiscoveryDone within 2 s and IsDiscovering is
    ' False afterwards.
    Dim Disc As New Discoverer
    Dim Done As New ManualResetEvent(False)
    AddHandler Disc.DiscoveryDone, Sub(Src) Done.Set()
    Disc.BeginDiscovery()
    Assert.True(Done.WaitOne(2000), "DiscoveryDone")
    Assert.False(Disc.IsDiscovering())
  End Sub

#End Region

#Region "Rules: Link framing and data types"

  ''' <summary>
  ''' MsgBuilder takes one byte per Feed call, so whole frames are pushed through it byte by byte.
  ''' </summary>
  Private Shared Sub FeedAll(B As MsgBuilder, Bytes As Byte())
    For Each X As Byte In Bytes
      B.Feed(X)
    Next
  End Sub

  <Fact>
  Public Sub MsgBuilderFramesMessagesAndRejectsBadFrames()
    Dim M As New Msg(MsgCode.SysInfo Or MsgCode.ReplyBit Or MsgCode.ErrorBit)
    M.WriteU32(3)
    M.Complete()
    Dim B As New MsgBuilder
    ' A frame split after byte 5 stays unfinished until the remaining bytes arrive.
    FeedAll(B, M.ToArray().Take(5).ToArray())
    Assert.False(B.IsFinished)
    FeedAll(B, M.ToArray().Skip(5).ToArray())
    Assert.True(B.IsFinished)
    ' IsErrorReply holds because both ReplyBit and ErrorBit are set. The check at the end shows
    ' ErrorBit alone is not enough.
    Assert.True(B.Msg.IsErrorReply)
    Assert.Equal(3UI, B.Msg.GetData().ReadU32())

    B.Feed(&H55) ' no sync byte
    Assert.True(B.HasError)
    ' No Reset is needed after the bad byte: the builder picks up the next complete frame on its
    ' own.
    FeedAll(B, Msg.SysInfo.ToArray()) ' the next frame is taken again
    Assert.True(B.IsFinished)
    Assert.True(B.Msg.MsgCode = MsgCode.SysInfo)
    Assert.False(B.Msg.IsReply)

    B.Reset()
    ' The error appears as soon as the length field is read, before any payload bytes are fed.
    FeedAll(B, {Msg.Sync, MsgCode.SendString, &HFF, &HFF}) ' longer than MaxDataLength
    Assert.True(B.HasError)

    ' A message is unsolicited only while ReplyBit is clear.
    Assert.True(New Msg(MsgCode.SendString).IsUnsolicited)
    Assert.False(New Msg(MsgCode.SendString Or MsgCode.ReplyBit).IsUnsolicited)
    Assert.False(New Msg(MsgCode.SysInfo Or MsgCode.ErrorBit).IsErrorReply)
    Assert.Equal("Unbekannter Befehl", MsgError.ToString(MsgError.UnknownCommand))
  End Sub

  <Fact>
  Public Sub DataTypesKeepTheirLayout()
    Dim R As New RawData(64)
    Dim I As New S320Integer(-2)
    I.Write(R)
    Call New S320Float(1.5F).Write(R)
    ' Layout is little-endian: -2 is FE FF FF FF, and 1.5 as an IEEE single is 3FC00000, stored as
    ' 00 00 C0 3F.
    Assert.Equal(New Byte() {&HFE, &HFF, &HFF, &HFF, 0, 0, &HC0, &H3F}, R.ToArray())
    ' Converting to UInteger keeps the bit pattern, so -2 becomes &HFFFFFFFE.
    Assert.Equal(&HFFFFFFFEUI, CType(I, UInteger))
    ' Position goes back to 0 so the same buffer can be read from the start.
    R.Position = 0
    Dim I2 As New S320Integer, F2 As New S320Float
    I2.Read(R)
    F2.Read(R)
    Assert.Equal(-2, CInt(I2))
    Assert.Equal(1.5F, CSng(F2))

    Assert.Equal(96, New DiscoveryData().RawSize)
    ' The shared Size constant must agree with an instance's RawSize.
    Assert.Equal(New S320ReadParam().RawSize, S320ReadParam.Size)
    Dim Req As New SubscribeRequest(3, 11, 22)
    Dim W As New RawData(16)
    Req.Write(W)
    Assert.Equal(16, Req.RawSize)
    Dim Back As New SubscribeRequest
    Back.Read(New RawData(W.ToArray()))
    ' A request read back from its own 16 bytes passes the header check and restores all three
    ' fields.
    Assert.True(Back.ValidHeader)
    Assert.Equal({3, 11, 22}, {Back.DataSet, Back.DataOffs, Back.DataSize})

    Assert.True(New S320Boolean(True).Equals(New S320Boolean(True)))
    Assert.False(New S320Boolean(True).Equals(New S320Boolean(False)))
    ' Equals also compares the type, so an S320String and an S320CString with the same text and
    ' size are not equal.
    Assert.False(New S320String("a", 5).Equals(New S320CString("a", 5)))
    Assert.True(New S320Integer(7).Equals(New S320Integer(7)))
    Dim Empty As S320CString = ""
    Assert.Equal(2, Empty.RawSize)
    ' Six characters do not fit a size of 5, so the constructor throws.
    Assert.Throws(Of ArgumentOutOfRangeException)(Function() New S320String("abcdef", 5))
  End Sub

#End Region

End Class
