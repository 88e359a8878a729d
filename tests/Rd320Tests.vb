Imports System.Drawing
Imports System.Threading
Imports EvriVia.rd320.Forms
Imports EvriVia.S320.Controller.Link
Imports EvriVia.S320Standin

''' <summary>
''' rd320 (007) through its own forms under Xvfb, against the stand-in controller on 127.0.0.1.
''' rd320 connects to the fixed port 54490, so the stand-in answers there.
''' </summary>
Public Class Rd320Tests
    ''' <summary>
    ''' A hidden control created on the forms' thread; Invoke and BeginInvoke use its handle to
    ''' reach that thread.
    ''' </summary>
    Private Shared mUi As Control

    ''' <summary>
    ''' The rd320 settings are one shared instance, so values saved by one test, such as the display
    ''' style, are what the next window reads.
    ''' </summary>
    Private Shared ReadOnly Property Settings() As EvriVia.rd320.Forms.My.MySettings
        Get
            Return EvriVia.rd320.Forms.My.MySettings.Default
        End Get
    End Property
    ''' <summary>
    ''' The latest display data delivered to the open main window's connection; OpenMain resets it
    ''' for each window.
    ''' </summary>
    Private Shared mLast As DisplayData

    ''' <summary>Runs F on the one thread with a message loop that holds the forms of these tests.</summary>
    Private Shared Function OnUi(Of T)(ByVal F As Func(Of T)) As T
        ' The thread is started on first use only; later calls reuse it.
        If mUi Is Nothing Then
            Dim Ready As New ManualResetEvent(False)
            Dim Th As New Thread(Sub()
                                     mUi = New Control
                                     mUi.CreateControl()
                                     ' Reading Handle makes the handle exist before Ready is set,
                                     ' so Invoke from the test thread cannot run ahead of it.
                                     Dim H As IntPtr = mUi.Handle
                                     Ready.Set()
                                     ' A message loop with no main form; nothing here ends it, and
                                     ' IsBackground keeps it from holding the process open.
                                     Global.System.Windows.Forms.Application.Run()
                                 End Sub)
            Th.IsBackground = True
            ' Windows Forms and modal dialogs need a single-threaded apartment.
            Th.SetApartmentState(ApartmentState.STA)
            Th.Start()
            Ready.WaitOne()
        End If
        ' Invoke blocks until F has run on the forms' thread and hands its result back.
        Return DirectCast(mUi.Invoke(F), T)
    End Function

    Private Shared Sub OnUi(ByVal A As Action)
        ' Wraps the action in a function so the generic OnUi does the marshalling.
        OnUi(Function()
                 A()
                 Return True
             End Function)
    End Sub

    ''' <summary>Runs A on the forms' thread without waiting for it (A may open a modal dialog).</summary>
    Private Shared Sub Later(ByVal A As Action)
        ' Calls OnUi only to make sure the thread and mUi exist before BeginInvoke.
        OnUi(Function() True)
        ' BeginInvoke returns at once, so a modal dialog opened by A cannot block the test thread,
        ' which keeps polling through OnUi.
        mUi.BeginInvoke(A)
    End Sub

    ''' <summary>
    ''' Evaluates Cond on the forms' thread every 50 ms and returns False after Ms milliseconds
    ''' instead of failing, leaving the assertion to the caller.
    ''' </summary>
    Private Shared Function WaitFor(ByVal Cond As Func(Of Boolean), Optional ByVal Ms As Integer = 5000) As Boolean
        Dim Sw As Stopwatch = Stopwatch.StartNew()
        Do
            If OnUi(Cond) Then Return True
            If Sw.ElapsedMilliseconds > Ms Then Return False
            Thread.Sleep(50)
        Loop
    End Function

    Private Shared Function Standin() As StandinController
        ' No link port is passed, so the StandinController's own setting applies to it; the other
        ' three ports are fixed for these tests.
        Dim S As New StandinController(New String() {"--address", "127.0.0.1", "--comm-port", "55491", "--netio-port", "55489", "--publish-port", "55492"})
        S.Start()
        Return S
    End Function

    ''' <summary>The main window as rd320 opens it with Args on its command line.</summary>
    Private Shared Function OpenMain(ByVal ParamArray Args() As String) As MainForm
        mLast = Nothing
        ' CommandLine is global and read when MainForm is created, so it is replaced before the
        ' constructor runs.
        EvriVia.Application.CommandLine.Clear()
        EvriVia.Application.CommandLine.AddRange(Args)
        Dim F As MainForm = OnUi(Function() New MainForm)
        ' The handler is attached before Show, so the first data after connecting is caught.
        AddHandler F.S320Display.Connection.NewDataEvent, Sub(A, D) mLast = D
        ' Shown connects or opens the address dialog; that must not hold up the caller.
        Later(AddressOf F.Show)
        Return F
    End Function

    ''' <summary>
    ''' Runs Test on the main window opened with Args, the stand-in running when S is given. The window
    ''' disconnects before it closes, so display data still on its way reaches a window that is there.
    ''' </summary>
    Private Shared Sub WithMain(ByVal S As StandinController, ByVal Args() As String, ByVal Test As Action(Of MainForm))
        Try
            Dim F As MainForm = OpenMain(Args)
            Try
                Test(F)
            Finally
                ' Disconnecting first and waiting 300 ms lets display data still in transit arrive
                ' while the window exists; only then is it closed and disposed.
                OnUi(Sub() F.DisconnectMenuItem.PerformClick())
                Thread.Sleep(300)
                OnUi(Sub()
                         F.Close()
                         F.Dispose()
                     End Sub)
            End Try
        Finally
            ' The StandinController is disposed even when opening the window or the test fails.
            If S IsNot Nothing Then S.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' As the only command line argument, the address makes rd320 connect without the address
    ''' dialog.
    ''' </summary>
    Private Shared ReadOnly Local() As String = {"127.0.0.1"}

    Private Shared Function Dialog(Of T As Form)() As T
        Dim D As T = Nothing
        Assert.True(WaitFor(Function()
                                ' Looks through the open forms on the forms' thread and takes the
                                ' first of type T, waiting until it is visible.
                                D = Global.System.Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                Return D IsNot Nothing AndAlso D.Visible
                            End Function))
        Return D
    End Function

    ''' <summary>True when the display controls show D: digits, characters and key lamps.</summary>
    Private Shared Function Shows(ByVal F As MainForm, ByVal D As DisplayData) As Boolean
        If D Is Nothing Then Return False
        ' Each of the three rows has six seven-segment digits and four characters, and each must
        ' equal the matching entry of D.
        For I As Integer = 0 To 2
            Dim L As Object = F.S320Display.Controls("SevenSegmentDisplay" & I)
            Dim R As Object = F.S320Display.Controls("AlphaNumericDisplay" & I)
            For J As Integer = 0 To 5
                If L(J) <> D.LeftDisplayData(I, J) Then Return False
            Next
            For J As Integer = 0 To 3
                If R(J) <> D.RightDisplayData(I, J) Then Return False
            Next
        Next
        ' The names are in bit order of Keys: F1 is bit 0 and LeftButton bit 4, so Keys = 16 means
        ' LeftButton.
        Dim Names() As String = {"F1Button", "F2Button", "F3Button", "RightButton", "LeftButton"}
        For I As Integer = 0 To 4
            Dim B As Object = F.S320Display.Controls(Names(I))
            ' A lamp must be lit exactly when its bit is set.
            If B.RemPressed <> ((D.Keys And (1 << I)) <> 0) Then Return False
        Next
        Return True
    End Function

    ''' <summary>A left mouse button going Down or Up on one of the display's keys.</summary>
    Private Shared Sub Mouse(ByVal F As MainForm, ByVal Key As String, ByVal Down As Boolean)
        OnUi(Sub()
                 Dim B As Control = F.S320Display.Controls(Key)
                 Dim M As String = If(Down, "OnMouseDown", "OnMouseUp")
                 ' The method is taken from Control, but reflection calls a virtual method by the
                 ' object's type, so the button's override runs.
                 GetType(Control).GetMethod(M, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(B, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
             End Sub)
    End Sub

    Private Shared Sub CtrlKey(ByVal F As MainForm, ByVal Down As Boolean)
        OnUi(Sub()
                 Dim M As String = If(Down, "OnKeyDown", "OnKeyUp")
                 ' Down and up carry the same key data, Ctrl, raised on the form itself.
                 GetType(Control).GetMethod(M, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, New Object() {New KeyEventArgs(Keys.ControlKey Or Keys.Control)})
             End Sub)
    End Sub

    <Fact>
    Public Sub StartsWithTheShippedIniAndSavesOnQuit()
        ' A new, uniquely named data directory keeps this run from reading the settings or log of
        ' another.
        Dim DataDir As String = Path.Combine(Path.GetTempPath(), "rd320-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(DataDir)
        ' --appdir is set to the folder that holds the rd320 assembly.
        Dim AppDir As String = Path.GetDirectoryName(New Uri(GetType(MainForm).Assembly.CodeBase).LocalPath)
        ' The global handler is kept here and put back after the run, so later tests have it
        ' again.
        Dim Handler As EvriVia.Threading.ManagedThread.UnhandledExceptionDelegate = EvriVia.Threading.ManagedThread.UnhandledException
        EvriVia.Application.CommandLine.Clear()
        ' As in rd320, where one thread runs it all, the settings are saved by the application
        ' that runs on this thread.
        GetType(EvriVia.rd320.Forms.My.MySettings).GetField("addedHandler", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
        Using S As StandinController = Standin()
            Dim App As EvriVia.rd320.Forms.My.MyApplication = Nothing
            ' The application runs on its own STA thread with the address argument, so it connects
            ' at start.
            Dim Th As New Thread(Sub()
                                     App = EvriVia.rd320.Forms.My.MyProject.Application
                                     App.Run(New String() {"127.0.0.1", "--appdir", AppDir, "--datadir", DataDir})
                                 End Sub)
            Th.IsBackground = True
            Th.SetApartmentState(ApartmentState.STA)
            Th.Start()
            Dim F As MainForm = Nothing
            Dim Sw As Stopwatch = Stopwatch.StartNew()
            ' Polls until the main form exists and its title names the address, reading Text on
            ' the application's thread; startup and connect get 60 s.
            Do Until F IsNot Nothing AndAlso CStr(F.Invoke(Function() F.Text)) = "rd320 - 127.0.0.1"
                Assert.True(Sw.ElapsedMilliseconds < 60000, "rd320 did not connect")
                Thread.Sleep(100)
                F = Global.System.Windows.Forms.Application.OpenForms.OfType(Of MainForm)().FirstOrDefault()
            Loop
            ' Startup has been written to the log in the data directory by now.
            Assert.Contains("Startup", File.ReadAllText(Path.Combine(DataDir, "rd320.log")))
            ' An unhandled exception is shown; the handler's True means handled, so rd320 goes on.
            Dim E As New ApplicationServices.UnhandledExceptionEventArgs(True, New InvalidOperationException("rd320 test exception"))
            ' OnUnhandledException is protected, so it is called by reflection, queued on the
            ' application's thread.
            F.BeginInvoke(New Action(Sub() GetType(ApplicationServices.WindowsFormsApplicationBase).GetMethod("OnUnhandledException", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(App, New Object() {E})))
            Dim Box As EvriVia.Core.MessageBox = Dialog(Of EvriVia.Core.MessageBox)()
            Box.Invoke(Sub() Box.Close())
            ' Once the box is closed, the handler sets ExitApplication to False.
            Assert.True(WaitFor(Function() Not E.ExitApplication))
            ' Disconnects and pauses before closing, as WithMain does.
            F.Invoke(Sub() F.DisconnectMenuItem.PerformClick())
            Thread.Sleep(300)
            F.Invoke(Sub()
                         ' The position set before Close is what the saved settings must hold
                         ' after the application ends.
                         F.Location = New Point(37, 41)
                         F.Close()
                     End Sub)
            ' Closing the main form ends App.Run, so the thread must finish within 10 s.
            Assert.True(Th.Join(10000))
        End Using
        EvriVia.Threading.ManagedThread.UnhandledException = Handler
        ' The settings file and the log both go to the data directory; the log keeps the test
        ' exception and the shutdown.
        Assert.True(File.Exists(Path.Combine(DataDir, "settings.xml")))
        Dim Log As String = File.ReadAllText(Path.Combine(DataDir, "rd320.log"))
        Assert.Contains("rd320 test exception", Log)
        Assert.Contains("Shutdown", Log)
        ' Reload reads the saved settings back, so WindowPos must be the position set before
        ' closing.
        Settings.Reload()
        Assert.Equal(New Point(37, 41), Settings.WindowPos)
    End Sub

    <Fact>
    Public Sub ConnectByArgumentShowsTheDevicesDisplay()
        WithMain(Standin(), Local,
                 Sub(F)
                     ' Once connected, the title names the address and the display must match the
                     ' latest data received.
                     Assert.True(WaitFor(Function() F.Text = "rd320 - 127.0.0.1" AndAlso Shows(F, mLast)))
                     OnUi(Sub() F.DisconnectMenuItem.PerformClick())
                     ' Or evaluates both sides, so neither the connection nor the Disconnect
                     ' button may still be active.
                     Assert.False(OnUi(Function() F.S320Display.Connection.Connected Or F.DisconnectButton.Enabled))
                 End Sub)
    End Sub

    <Fact>
    Public Sub KeyClicksReachTheDeviceAndCtrlLocksAKey()
        Dim S As StandinController = Standin()
        WithMain(S, Local,
                 Sub(F)
                     ' Waits for the first display data, so the connection is up before any key is
                     ' pressed.
                     Assert.True(WaitFor(Function() mLast IsNot Nothing))
                     ' The stand-in lights the lamps of the keys it holds.
                     Mouse(F, "F1Button", True)
                     ' Pressing F1 sets bit 0 at the device, and the data it sends back lights the
                     ' F1 lamp.
                     Assert.True(WaitFor(Function() S.Keys = 1 AndAlso mLast.Keys = 1 AndAlso Shows(F, mLast)))
                     Mouse(F, "F1Button", False)
                     Assert.True(WaitFor(Function() S.Keys = 0))
                     CtrlKey(F, True)
                     Mouse(F, "LeftButton", True)
                     Mouse(F, "LeftButton", False)
                     CtrlKey(F, False)
                     ' A locked key raises no later event to wait for, so a fixed pause comes
                     ' before checking that LeftButton, bit 4, is still held.
                     Thread.Sleep(600)
                     Assert.Equal(16, S.Keys)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SizeSmallAndLargeResizeDisplayAndWindow()
        WithMain(Standin(), Local,
                 Sub(F)
                     OnUi(Sub()
                              F.LargeSizeMenuItem.PerformClick()
                              If Not F.ShowButtonsMenuItem.Checked Then F.ShowButtonsMenuItem.PerformClick()
                          End Sub)
                     ' The client area must fit the display with its margins and the menu, plus
                     ' the button row and its margins when buttons are shown.
                     Dim Fits As Func(Of Boolean, Boolean) =
                         Function(Buttons) F.ClientSize = New Size(F.S320Display.Width + F.S320Display.Margin.Horizontal,
                             F.S320Display.Height + F.S320Display.Margin.Vertical + F.MainMenu.Height + If(Buttons, F.CloseButton.Height + F.CloseButton.Margin.Vertical, 0))
                     Assert.True(OnUi(Function() F.S320Display.Size = New Size(420, 380) AndAlso F.CloseButton.Visible AndAlso Fits(True)))
                     OnUi(Sub() F.SmallSizeMenuItem.PerformClick())
                     ' Small hides the buttons and disables their menu item, so the window must
                     ' shrink to the display and menu.
                     Assert.True(OnUi(Function() F.S320Display.Width < 420 AndAlso F.S320Display.Height < 380 AndAlso Not F.CloseButton.Visible AndAlso
                                          Not F.ShowButtonsMenuItem.Enabled AndAlso Fits(False)))
                     ' The chosen size is in the shared settings at once.
                     Assert.Equal(EvriVia.PrisaTec.S320DisplayStyle.Small, Settings.DisplayStyle)
                 End Sub)
        ' The next window opens in the style saved last.
        WithMain(Standin(), Local,
                 Sub(G)
                     Assert.True(WaitFor(Function() G.S320Display.Width < 420 AndAlso G.SmallSizeMenuItem.Checked))
                     ' Switching back to Large leaves Large as the saved style for later windows.
                     OnUi(Sub() G.LargeSizeMenuItem.PerformClick())
                 End Sub)
    End Sub

    <Fact>
    Public Sub AddressDialogKeepsTheLastAddressesNewestFirst()
        ' The address history is set before the window opens; with no arguments rd320 opens the
        ' address dialog.
        Settings.LastUsedAddr = New Specialized.StringCollection
        Settings.LastUsedAddr.AddRange(New String() {"localhost", "127.0.0.2"})
        WithMain(Standin(), New String() {},
                 Sub(F)
                     Dim D As AddressDialog = Dialog(Of AddressDialog)()
                     OnUi(Sub()
                              ' The dialog preselects the first, newest address, and an empty name
                              ' disables OK.
                              Assert.Equal("localhost", D.NameComboBox.Text)
                              D.NameComboBox.Text = ""
                              Assert.False(D.OkBtn.Enabled)
                              D.NameComboBox.Text = "127.0.0.1"
                              D.OkBtn.PerformClick()
                          End Sub)
                     Assert.True(WaitFor(Function() F.Text = "rd320 - 127.0.0.1"))
                     ' A newly used address goes to the front, and the others keep their order.
                     Assert.Equal(New String() {"127.0.0.1", "localhost", "127.0.0.2"}, Settings.LastUsedAddr.Cast(Of String)())

                     ' Later, because Connect opens the modal dialog on the forms' thread.
                     Later(Sub() F.ConnectButton.PerformClick())
                     D = Dialog(Of AddressDialog)()
                     OnUi(Sub()
                              Assert.Equal("127.0.0.1", D.NameComboBox.Text)
                              D.NameComboBox.Text = "localhost"
                              D.OkBtn.PerformClick()
                          End Sub)
                     Assert.True(WaitFor(Function() F.Text = "rd320 - localhost"))
                     ' An address already in the list moves to the front instead of being added
                     ' twice.
                     Assert.Equal(New String() {"localhost", "127.0.0.1", "127.0.0.2"}, Settings.LastUsedAddr.Cast(Of String)())
                 End Sub)
    End Sub

    <Fact>
    Public Sub AFailedConnectShowsTheErrorAndLogsIt()
        ' Log lines are collected in memory through a listener for the whole run.
        Dim Ms As New MemoryStream
        Dim L As New EvriVia.Logging.StreamListener(New StreamWriter(Ms))
        EvriVia.Logging.Log.AddListener(L)
        Try
            ' Without a StandinController nothing answers on the address, so the connect fails and
            ' a message box names the address.
            WithMain(Nothing, Local,
                     Sub(F)
                         Dim Box As EvriVia.Core.MessageBox = Dialog(Of EvriVia.Core.MessageBox)()
                         Dim Prompt As String = OnUi(Function() Box.Controls.Find("TextBox", True)(0).Text)
                         OnUi(Sub() Box.Close())
                         Assert.Contains("127.0.0.1", Prompt)
                         ' The title stays rd320 with no address, and Disconnect stays disabled.
                         Assert.False(OnUi(Function() F.Text <> "rd320" Or F.DisconnectButton.Enabled))
                     End Sub)
        Finally
            EvriVia.Logging.Log.RemoveListener(L)
        End Try
        ' Flushing the writer puts buffered log text into the stream before it is read as UTF-8.
        L.Flush()
        Assert.Contains("ErrorMsgBox: Fehler beim Herstellen der Verbindung zu 127.0.0.1", Global.System.Text.Encoding.UTF8.GetString(Ms.ToArray()))
    End Sub

    <Fact, Trait("Category", "Discovery")>
    Public Sub DiscoverListsTheStandinAndFillsTheAddress()
        ' Only inside the network namespaces of tests/netns.sh, with the stand-in at 10.213.0.2.
        Dim A As AddressDialog = OnUi(Function() New AddressDialog)
        ' ShowDialog is modal, so it is started with Later and the dialog is then awaited by its
        ' type.
        Later(Sub() A.ShowDialog())
        Dialog(Of AddressDialog)()
        Later(Sub() A.DiscoverButton.PerformClick())
        Dim D As DiscoverDialog = Dialog(Of DiscoverDialog)()
        ' Discovery is given up to 10 s for the button to be enabled again with an entry in the
        ' list.
        Assert.True(WaitFor(Function() D.DiscoverBtn.Enabled AndAlso D.ControllerListView.Items.Count > 0, 10000))
        OnUi(Sub()
                 Dim C As DiscoverDialog.DiscoveredController = D.ControllerListView.Items.Cast(Of DiscoverDialog.DiscoveredController)().Single()
                 ' The first subitem is skipped; the other columns are expected to hold the
                 ' address, 3200001 and the description text.
                 Assert.Equal(New String() {"10.213.0.2", "3200001", "S320 stand-in 1.0"}, C.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(1).Select(Function(I) I.Text))
                 Assert.Same(D.ControllerListView.Groups(0), C.Group)
                 C.Selected = True
                 ' Confirming the selected entry closes the dialog and writes its address into the
                 ' address dialog.
                 D.OkBtn.PerformClick()
             End Sub)
        Assert.True(WaitFor(Function() Not D.Visible AndAlso A.NameComboBox.Text = "10.213.0.2"))
        ' The column widths are saved, four of them.
        Assert.Equal(4, Settings.DiscoverDialogHeaderWidths.Count)
        OnUi(Sub() A.CancelBtn.PerformClick())
    End Sub

End Class
