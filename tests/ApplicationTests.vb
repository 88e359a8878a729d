Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports EvriVia.Configuration
Imports EvriVia.Logging
Imports EvriVia.S320Standin
Imports EvriVia.Threading
Imports EvriVia.Util.Parameter
Imports Conn = EvriVia.Application.S320.S320Connections

''' <summary>
''' One Application.Startup per test process (it keeps its command line and aliases): an INI with two
''' controllers, an alias, attribute sections, the log file, [LogFacilities] and a syslog server on
''' 127.0.0.1. Stand-in controllers on 127.0.0.1, ports 45100-45199. Message boxes are closed by
''' CloseBoxes, and ManagedThread.UnhandledException is pointed at the log instead of a box.
''' </summary>
Public Class AppFixture
  Implements IDisposable

  ''' <summary>
  ''' A fresh directory for each test process, passed to Startup as --appdir; it holds the copied
  ''' params.txt, apptest.ini and the data directory that the INI names as DataDir.
  ''' </summary>
  Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "evrivia-app-" & Guid.NewGuid().ToString("N"))
  Public ReadOnly Logged As New ConcurrentQueue(Of String)
  Public ReadOnly Syslog As New UdpClient(New IPEndPoint(IPAddress.Loopback, 514))
  Public StartupBoxes As List(Of String)
  Public IniPorts As String
  ''' <summary>
  ''' Holds the value that Startup returns; the startup test asserts it is False.
  ''' </summary>
  Public Failed As Boolean
  Private ReadOnly Listener As New Capture With {.Q = Logged}

  ''' <summary>
  ''' Keeps only the message text and drops level and timestamp; the concurrent queue lets log
  ''' messages arrive from any thread.
  ''' </summary>
  Private Class Capture : Inherits LogListener
    Public Q As ConcurrentQueue(Of String)
    Public Overrides Sub Write(Level As Integer, Timestamp As Date, Msg As String)
      Q.Enqueue(Msg)
    End Sub
  End Class

  Public ReadOnly Property DataFile(Name As String) As String
    Get
      Return Path.Combine(Dir, "data", Name)
    End Get
  End Property

  Public Sub New()
    Directory.CreateDirectory(Path.Combine(Dir, "data"))
    ' The INI gives ParamFile=params.txt without a directory, and the startup test expects it
    ' resolved against Dir, so the file has to be there.
    File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "params.txt"), Path.Combine(Dir, "params.txt"))
    ' A settings file that already exists before Startup, so the startup test can see that Startup
    ' loaded it ("before") and that Shutdown saved it ("after").
    Dim Pre As New SettingsCollection
    Pre.Add(New Settings("before"))
    Pre.Save(DataFile("settings.xml"))
    ' ctl1 gets a NetIOPort and ctl2 does not, which matches the connection bits that each
    ' controller is later made to need. The log file goes into the data directory, and
    ' [LogFacilities] switches on the facility whose debug lines the startup test looks for.
    File.WriteAllLines(Path.Combine(Dir, "apptest.ini"), {
      "[Directories]", "DataDir=" & Path.Combine(Dir, "data"),
      "[Logging]", "FileName=apptest.log", "SysLogServer=127.0.0.1",
      "[LogFacilities]", "Application=1",
      "[Aliases]", "Main=ctl1",
      "[Controllers]", "ctl1=3200001", "ctl2=3200002",
      "[ctl1]", "LinkPort=45100", "CommPort=45101", "NetIOPort=45102", "ParamFile=params.txt",
      "[ctl2]", "LinkPort=45110", "CommPort=45111", "ParamFile=params.txt"})
    ' Added before Startup so that Startup's own messages are captured as well.
    Log.AddListener(Listener)
    Dim Args As New ObjectModel.ReadOnlyCollection(Of String)({"--appdir", Dir})
    ' Startup appends to the command line that an earlier Startup of this process left, and names its
    ' thread, which a test thread may already have: it runs on its own.
    Application.CommandLine.Clear()
    ' Any message box that Startup shows would block this thread, so CloseBoxes closes it and
    ' keeps its title; Join waits until Startup has returned.
    Dim T As New Thread(Sub() StartupBoxes = ApplicationTests.CloseBoxes(
      Sub() Failed = Application.Startup(Args, Application.StartupOptions.ReadOnlyDataDir, Nothing, "apptest")))
    T.Start()
    T.Join()
    Dim C = Application.ControllerByName("ctl1")
    IniPorts = C.LinkPort & " " & C.CommPort & " " & C.NetIOPort
    ' The host sets the connections that each controller needs.
    C.MandatoryConnections = Conn.Link Or Conn.Comm Or Conn.NetIO Or Conn.PubSub
    Application.ControllerByName("ctl2").MandatoryConnections = Conn.Link Or Conn.Comm
    ' From here on, exceptions that end a managed thread go into Logged, and returning True counts
    ' them as handled.
    ManagedThread.UnhandledException = Function(Ex)
                                         Logged.Enqueue("unhandled: " & Ex.ToString())
                                         Return True
                                       End Function
  End Sub

  ''' <summary>
  ''' Runs once, after every test of the class; it closes the socket so port 514 is free again.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    Application.RemoveAllControllers()
    Log.RemoveListener(Listener)
    Syslog.Close()
  End Sub
End Class

Public Class ApplicationTests
  Implements IClassFixture(Of AppFixture)

  Private ReadOnly F As AppFixture

  Public Sub New(Fixture As AppFixture)
    F = Fixture
  End Sub

  ''' <summary>Runs Show while a timer closes each Core.MessageBox it opens; gives their titles.</summary>
  Public Shared Function CloseBoxes(Show As Action) As List(Of String)
    ' A Windows Forms timer ticks only while its thread pumps messages, which a modal box does
    ' while it is open. That pumping is what lets the ticks close boxes that Show opens on this
    ' same thread.
    Dim Titles As New List(Of String)
    Using T As New Windows.Forms.Timer With {.Interval = 50}
      AddHandler T.Tick, Sub()
                           ' ToList takes a snapshot first, because closing a box changes
                           ' OpenForms while the loop runs.
                           For Each Box In Windows.Forms.Application.OpenForms.OfType(Of Core.MessageBox)().ToList()
                             Titles.Add(Box.Text)
                             Box.Close()
                           Next
                         End Sub
      T.Start()
      Show()
    End Using
    Return Titles
  End Function

  Friend Shared Sub WaitFor(Cond As Func(Of Boolean), What As String)
    ' Polls every 20 ms; once 8 s have passed, the failing assert throws and ends the test with
    ' the message.
    Dim Until As Date = Date.UtcNow.AddSeconds(8)
    While Not Cond()
      If Date.UtcNow > Until Then Assert.True(False, What & " not seen within 8 s")
      Thread.Sleep(20)
    End While
  End Sub

  ''' <summary>A stand-in at Base (Link), Base+1 (Comm), Base+2 (NetIO), Base+3 (publisher), and the controller pointed at it.</summary>
  Private Shared Function Standin(C As Application.S320, Base As Integer) As StandinController
    Dim S As New StandinController({"--address", "127.0.0.1", "--port", CStr(Base), "--comm-port", CStr(Base + 1),
                                    "--netio-port", CStr(Base + 2), "--publish-port", CStr(Base + 3), "--serial", C.Device.Serial})
    S.Start()
    C.Device.IPAddress = IPAddress.Loopback
    C.LinkPort = Base
    C.CommPort = Base + 1
    C.NetIOPort = Base + 2
    Return S
  End Function

  Private Shared ReadOnly Property C1 As Application.S320
    Get
      Return Application.ControllerByName("ctl1")
    End Get
  End Property

  Private Shared ReadOnly Property C2 As Application.S320
    Get
      Return Application.ControllerByName("ctl2")
    End Get
  End Property

  <Fact>
  Public Sub StartupReadsIniAndShutdownSavesSettings()
    Assert.False(F.Failed)
    Assert.Empty(F.StartupBoxes)
    Assert.Equal("3200001", C1.Device.Serial)
    Assert.Equal("45100 45101 45102", F.IniPorts)
    Assert.Equal(Path.Combine(F.Dir, "params.txt"), C1.ParamFile)
    ' ctl2 shares ctl1's params.txt, so its program has B0001 too.
    Assert.NotNull(C2.Program.FindParam("B0001"))
    Assert.Equal("ctl1", Application.Aliases.Name("Main"))
    Assert.Equal(Path.Combine(F.Dir, "data"), Application.DataDir)
    Assert.True(Application.Settings.Contains("before"))

    ' The file log, with the debug line of the facility that [LogFacilities] switched on.
    Log.Flush()
    Dim Text As String
    ' ReadWrite sharing is needed because the log listener still has the file open for writing.
    Using R As New StreamReader(New FileStream(F.DataFile("apptest.log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
      Text = R.ReadToEnd()
    End Using
    Assert.Contains("Application: Startup", Text)
    Assert.Contains("Application: Anzahl Controller im INI File: 2", Text)
    Assert.Contains(Application.Aliases.ToString(), Text)

    ' The syslog listener sends the application log to 127.0.0.1.
    F.Syslog.Client.ReceiveTimeout = 3000
    Dim Got As String = ""
    ' Other log lines may arrive first; they are skipped until the Startup line comes.
    While Not Got.Contains("Application: Startup")
      Dim From As IPEndPoint = Nothing
      Got = System.Text.Encoding.ASCII.GetString(F.Syslog.Receive(From))
    End While
    Assert.Contains("apptest", Got)

    Application.Settings.Add(New Settings("after"))
    ' Shutdown writes the settings collection back to settings.xml, and loading that file again
    ' shows the entry added after Startup.
    Application.Shutdown()
    Assert.True(SettingsCollection.Load(F.DataFile("settings.xml")).Contains("after"))
  End Sub

  <Fact>
  Public Sub BadAttributeIsReportedWithItsLine()
    Dim Ini As New IniFile
    File.WriteAllLines(Path.Combine(F.Dir, "bad.ini"), {"[ctl8]", "Colour=red", "[ctl9]", "CommPort=45191", "LinkPort=70000", "NetIOPort=45192"})
    Ini.Read(Path.Combine(F.Dir, "bad.ini"))
    Try
      Dim Ex = Assert.Throws(Of IniFile.FormatException)(Sub() Application.AddController("ctl9", "3200009", Ini.FindSection("ctl9")))
      Assert.Contains("Zeile 5", Ex.Message)
      Assert.Contains("LinkPort", Ex.Message)
      Assert.Contains("65535", Ex.Message)
      ' Entries before the bad one are set, the ones after it are not.
      Assert.Equal(45191, Application.ControllerByName("ctl9").CommPort)
      Assert.Equal(54492, Application.ControllerByName("ctl9").NetIOPort)
      Ex = Assert.Throws(Of IniFile.FormatException)(Sub() Application.AddController("ctl8", "3200008", Ini.FindSection("ctl8")))
      Assert.Contains("Zeile 2", Ex.Message)
      Assert.Contains("Colour existiert nicht", Ex.Message)
    Finally
      For Each N In {"ctl8", "ctl9"}
        ' AddController registers the controller even when an entry throws, so both are removed
        ' here to keep them out of the other tests.
        If Application.HasController(N) Then Application.RemoveController(Application.ControllerByName(N))
      Next
    End Try
  End Sub

  <Fact>
  Public Sub RegistryAddsFindsAndRemovesControllers()
    Dim Seen As New List(Of String)
    Dim Added As Application.ControllerAddedEventEventHandler = Sub(S) Seen.Add("added " & S.Name)
    ' Records whether the controller is still registered while the event runs: it still is during
    ' Removing and no longer is during Removed.
    Dim Removing As Application.RemovingControllerEventEventHandler = Sub(S) Seen.Add("removing " & S.Name & " " & Application.HasController(S.Name))
    Dim Removed As Application.ControllerRemovedEventEventHandler = Sub(N, Serial) Seen.Add("removed " & N & " " & Serial & " " & Application.HasController(N))
    AddHandler Application.ControllerAddedEvent, Added
    AddHandler Application.RemovingControllerEvent, Removing
    AddHandler Application.ControllerRemovedEvent, Removed
    Try
      Dim C = Application.AddController("ctl7", "3200007")
      C.Device.IPAddress = IPAddress.Parse("127.0.0.7")
      Assert.Same(C, Application.ControllerBySerial("3200007"))
      Assert.Same(C, Application.ControllerByAddr(IPAddress.Parse("127.0.0.7")))
      Assert.Null(Application.ControllerByAddr(IPAddress.Parse("127.0.0.8")))
      ' Controllers.Find finds the controller that owns a given program.
      Assert.Same(C, Application.Controllers.Find(C.Program))
      Application.RemoveController(C)
      Assert.False(Application.HasController("ctl7"))
      Assert.Equal({"added ctl7", "removing ctl7 True", "removed ctl7 3200007 False"}, Seen)
    Finally
      RemoveHandler Application.ControllerAddedEvent, Added
      RemoveHandler Application.RemovingControllerEvent, Removing
      RemoveHandler Application.ControllerRemovedEvent, Removed
    End Try
  End Sub

  <Fact>
  Public Sub ConnectionBitsFollowTheConnections()
    Dim Events As New ConcurrentQueue(Of String)
    ' O Xor N keeps only the bits that changed, so an event that changed two bits at once would
    ' show up as a combined number here.
    Dim H As Application.S320.ConnStateChangedEventEventHandler = Sub(S, O, N) Events.Enqueue(S.Name & ":" & CInt(O Xor N))
    AddHandler C2.ConnStateChangedEvent, H
    Try
      Using A = Standin(C1, 45120), B = Standin(C2, 45130)
        C1.Connect()
        C2.Connect()
        WaitFor(Function() Application.AllControllersConnected, "all controllers connected")
        Assert.Equal(Conn.Link Or Conn.Comm Or Conn.NetIO Or Conn.PubSub, C1.Connections)
        Assert.Equal(Conn.Link Or Conn.Comm, C2.Connections)
        ' One event per bit that changed.
        Assert.Equal({"ctl2:" & CInt(Conn.Link), "ctl2:" & CInt(Conn.Comm)}, Events.OrderBy(Function(X) X))

        ' The controller going away clears its bits.
        B.Dispose()
        WaitFor(Function() C2.Connections = Conn.None, "ctl2 bits cleared")
        Assert.False(Application.AllControllersConnected)

        C1.Disconnect()
        WaitFor(Function() C1.Connections = Conn.None, "ctl1 bits cleared")
      End Using
      ' PubSub stays clear where no subscriber runs: this controller's program has no R parameters.
      Dim C6 = Application.AddController("ctl6", "3200006")
      C6.Device.IPAddress = IPAddress.Loopback
      C6.MandatoryConnections = Conn.PubSub
      C6.Connect()
      Assert.False(C6.PubSubConnected)
      Application.RemoveController(C6)
    Finally
      RemoveHandler C2.ConnStateChangedEvent, H
      ' Also runs when an assertion failed, so no connection is left open for later tests.
      C1.Disconnect()
      C2.Disconnect()
    End Try
  End Sub

  <Fact>
  Public Sub ParamsAreReadAndWrittenAcrossControllers()
    Using A = Standin(C1, 45140), B = Standin(C2, 45150)
      Try
        C1.Connect()
        C2.Connect()
        WaitFor(Function() C1.CommConnected AndAlso C2.CommConnected, "Comm connections")
        Dim L As New Application.AppParamList
        ' "@Main" goes through the alias Main=ctl1, while "ctl2" names the controller itself; L(0)
        ' is ctl1's own param object and not a copy of it.
        L.AddParamsFromList(New List(Of String) From {"@Main.B0001", "ctl2.B0001"})
        Assert.Same(C1.Program.FindParam("B0001"), L(0))
        Assert.Throws(Of ParamList.AliasNotFoundException)(Sub() L.AddParamsFromList(New List(Of String) From {"@Nope.B0001"}))
        DirectCast(A.Program.FindParam("B0001"), IntParam).Value = New IntValue(17)
        DirectCast(B.Program.FindParam("B0001"), IntParam).Value = New IntValue(23)

        ' ReadParams only starts the reads, so the test waits for ReadParamDone before it looks at
        ' the values.
        Application.Controllers.ReadParams(L)
        WaitFor(Function() Application.Controllers.ReadParamDone, "reads done")
        Assert.Equal(17, CInt(DirectCast(L(0), IntParam)))
        Assert.Equal(23, CInt(DirectCast(L(1), IntParam)))

        L(0).Value = New IntValue(42)
        L(1).Value = New IntValue(43)
        Application.Controllers.WriteModifiedParams()
        WaitFor(Function() Application.Controllers.WriteParamDone, "writes done")
        Assert.Equal(42, CInt(DirectCast(A.Program.FindParam("B0001"), IntParam)))
        Assert.Equal(43, CInt(DirectCast(B.Program.FindParam("B0001"), IntParam)))

        ' Without its Comm connection a controller's read ends in Error; the other one's is Done.
        C2.Disconnect()
        WaitFor(Function() Not C2.CommConnected, "ctl2 Comm closed")
        Application.Controllers.ReadParams(L)
        WaitFor(Function() C1.ReadParamDone AndAlso C2.ReadParamError, "ctl1 Done, ctl2 Error")
        ' With one controller in Error, the collection as a whole reports Error and not Done.
        Assert.True(Application.Controllers.ReadParamError)
        Assert.False(Application.Controllers.ReadParamDone)
      Finally
        C1.Disconnect()
        C2.Disconnect()
      End Try
    End Using
  End Sub

  <Fact>
  Public Sub MessageBoxesAreLoggedAndTitled()
    Dim Answer As DialogResult
    Dim Handled As Boolean
    Dim Titles = CloseBoxes(Sub()
                              Application.InfoMsgBox("info text")
                              Application.WarningMsgBox("warn" & vbCrLf & "text", "Achtung")
                              Application.ErrorMsgBox("error text")
                              Application.CriticalMsgBox("critical text")
                              Answer = Application.QuestionMsgBox("sure?")
                              Handled = Application.UnhandledException(New InvalidOperationException("boom"))
                            End Sub)
    ' Every title carries the application name given to Startup; WarningMsgBox uses the title
    ' passed to it instead of its standard one.
    Assert.Equal({"apptest: Information", "apptest: Achtung", "apptest: Fehler!", "apptest: Kritischer Fehler!",
                  "apptest: Sind Sie sicher?", "apptest: Nicht behandelte Ausnahme!"}, Titles)
    ' CloseBoxes closes the question box without pressing a button, and a form closed that way
    ' returns Cancel.
    Assert.Equal(DialogResult.Cancel, Answer)
    Assert.True(Handled)
    ' The CrLf in the warning text appears as a space in the log.
    For Each Line In {"InfoMsgBox: info text", "WarningMsgBox: warn text", "ErrorMsgBox: error text", "CriticalMsgBox: critical text",
                      "Nicht behandelte Ausnahme!", "System.InvalidOperationException: boom"}
      Assert.Contains("Application: " & Line, F.Logged)
    Next
    ' The question's text is never written to the log.
    Assert.DoesNotContain(F.Logged, Function(X) X.Contains("sure?"))
  End Sub
End Class

''' <summary>A3, only inside the network namespaces of tests/netns.sh (stand-in 3200001 at 10.213.0.2).</summary>
Public Class ApplicationDiscoveryTests
  ''' <summary>
  ''' The Discovery trait lets this test be filtered out of runs that do not take place in those
  ''' namespaces.
  ''' </summary>
  <Fact, Trait("Category", "Discovery")>
  Public Sub DiscoverControllersFindsTheListedSerial()
    Dim C = Application.AddController("disc", "3200001")
    ' The event may come on another thread, so the count is handed over through a blocking
    ' collection and awaited for up to 10 s.
    Dim Found As New BlockingCollection(Of Integer)
    Dim H As Application.DiscoveryDoneEventEventHandler = Sub(N) Found.Add(N)
    AddHandler Application.DiscoveryDoneEvent, H
    Try
      Application.DiscoverControllers()
      Dim Count As Integer
      Assert.True(Found.TryTake(Count, 10000), "DiscoveryDoneEvent")
      Assert.Equal(1, Count)
      Assert.True(Application.WasDiscovered("disc"))
      ' Discovery has set the controller's address, and the connection that follows uses it.
      Assert.Equal(IPAddress.Parse("10.213.0.2"), C.Device.IPAddress)
      C.MandatoryConnections = Conn.Link Or Conn.Comm
      C.Connect()
      ApplicationTests.WaitFor(Function() C.Connected, "connected at the discovered address")
      C.Disconnect()
    Finally
      RemoveHandler Application.DiscoveryDoneEvent, H
      Application.RemoveController(C)
    End Try
  End Sub
End Class
