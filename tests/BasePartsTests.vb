Imports EvriVia.Logging
Imports EvriVia.Util
Imports EvriVia.Util.Parameter
Imports EvriVia.Util.StateMachine
Imports EvriVia.Scientific
Imports EvriVia.Configuration

Public Class CoreTests
  <Fact>
  Public Sub MessageBoxTakesButtonsDefaultAndIconFromStyle()
    ' Style YesNoCancel with DefaultButton3 makes Cancel the default, and Cancel is also the
    ' Escape button, so the two are the same control.
    Using Box As New Core.MessageBox("Weiter?", Core.MsgBoxStyle.YesNoCancel Or Core.MsgBoxStyle.DefaultButton3 Or Core.MsgBoxStyle.Question, "Titel")
      Assert.Equal("Titel", Box.Text)
      Assert.Equal(DialogResult.Cancel, CType(Box.AcceptButton, Button).DialogResult)
      Assert.Same(Box.CancelButton, Box.AcceptButton)
      Assert.Same(Core.MessageBox.QuestionIcon, Box.Icon)
    End Using
    ' 150 characters on one line make the box wider than 500 pixels.
    Using Box As New Core.MessageBox(New String("x"c, 150), Core.MsgBoxStyle.Critical)
      Assert.True(Box.Width > 500, "a long line widens the box")
    End Using
  End Sub

  <Fact>
  Public Sub IconBitsTellHandAndSuccessApart()
    Assert.Same(Core.MessageBox.StopIcon, Core.MessageBox.GetIcon(Core.MsgBoxStyle.Hand Or Core.MsgBoxStyle.YesNo))
    Assert.Same(Core.MessageBox.SuccessIcon, Core.MessageBox.GetIcon(Core.MsgBoxStyle.Success))
    ' Bits that are not icon bits, such as TopMost or WordWrap, do not change the icon; with no
    ' icon bit at all, GetIcon returns Nothing.
    Assert.Same(Core.MessageBox.CriticalIcon, Core.MessageBox.GetIcon(Core.MsgBoxStyle.Critical Or Core.MsgBoxStyle.MsgBoxTopMost))
    Assert.Null(Core.MessageBox.GetIcon(Core.MsgBoxStyle.OkCancel Or Core.MsgBoxStyle.WordWrap))
  End Sub

  <Fact>
  Public Sub AssertNamesTheCaller()
    Core.Debug.Assert(True)
    ' The message carries only the text, while PopupText also names the place where the assertion
    ' failed.
    Dim Ex = Assert.Throws(Of Core.Debug.AssertionFailedException)(Sub() Core.Debug.Assert(False, "x"))
    Assert.Equal("Assertion fehlgeschlagen: x", Ex.Message)
    Assert.StartsWith("Assertion fehlgeschlagen in ", Ex.PopupText)
    ' PopupText of a plain Core.Exception is the full type name, a colon and the message.
    Assert.Equal("EvriVia.Core.Exception: y", New Core.Exception("y").PopupText)
  End Sub
End Class

Public Class LoggingTests
  Private Shared Function Capture(Body As Action) As String
    Dim Mem As New MemoryStream
    Dim Listener As New StreamListener(New StreamWriter(Mem))
    Log.AddListener(Listener)
    Try
      Body()
    Finally
      Log.RemoveListener(Listener)
      ' Log is shared by every test, so a level changed by Body is set back to Debug.
      Log.Level = Log.Debug
    End Try
    ' Flushed after the listener is removed, so that every line is in the stream before its bytes
    ' are decoded.
    Listener.Flush()
    Return Text.Encoding.UTF8.GetString(Mem.ToArray)
  End Function

  <Fact>
  Public Sub FacilitiesAreNamedWithoutTheEvriViaPrefixAndSwitchDebug()
    ' The facility name is the type name without its EvriVia prefix.
    Assert.Equal("Scientific.Scaler", LogFacility.NameFromType(GetType(Scaler)))
    Log.DisableFacility("Scientific.Scaler")
    Dim Text = Capture(Sub()
                         ' A disabled facility still passes warnings; only its debug lines are
                         ' held back until EnableFacility.
                         Log.WriteWarning(New Scaler, "warn")
                         Log.WriteDebug(New Scaler, "hidden")
                         Log.EnableFacility(GetType(Scaler))
                         Log.WriteDebug(New Scaler, "shown")
                         ' From here on only errors pass, whatever the facility.
                         Log.Level = Log.Error
                         Log.WriteWarning(New Scaler, "dropped")
                       End Sub)
    Assert.Contains("WARN   Scientific.Scaler: warn", Text)
    Assert.Contains("Scientific.Scaler: shown", Text)
    Assert.DoesNotContain("hidden", Text)
    Assert.DoesNotContain("dropped", Text)
  End Sub

  <Fact>
  Public Sub FileLogRotates()
    Dim Dir = Path.Combine(Path.GetTempPath(), "evrivia-log-" & Guid.NewGuid.ToString("N"))
    IO.Directory.CreateDirectory(Dir)
    ' With these arguments, 300 lines of about 50 characters leave app.log, app.1.log and
    ' app.2.log but no app.3.log, and the newest line is in app.log.
    Dim Listener As New LogFileListener(Path.Combine(Dir, "app"), 2, 10240)
    Log.AddListener(Listener)
    Try
      For I = 1 To 300
        Log.WriteInfo("Test", "line " & I & New String("x"c, 40))
      Next
    Finally
      Log.RemoveListener(Listener)
      Listener.Dispose()
    End Try
    Assert.True(IO.File.Exists(Path.Combine(Dir, "app.log")))
    Assert.True(IO.File.Exists(Path.Combine(Dir, "app.1.log")))
    Assert.True(IO.File.Exists(Path.Combine(Dir, "app.2.log")))
    Assert.False(IO.File.Exists(Path.Combine(Dir, "app.3.log")))
    Assert.Contains("line 300", IO.File.ReadAllText(Path.Combine(Dir, "app.log")))
  End Sub
End Class

Public Class ThreadingTests
  Private Class Worker : Inherits Threading.MPThread
    Public ReadOnly Seen As New List(Of Integer)
    Public ReadOnly Finished As New System.Threading.ManualResetEvent(False)
    Private Class Item : Inherits Message
      Public Value As Integer
      ''' <summary>
      ''' Runs on the worker's own thread; a negative value throws there instead of being recorded.
      ''' </summary>
      Public Overrides Sub Execute(T As Threading.MPThread)
        If Value < 0 Then Throw New InvalidOperationException("boom")
        CType(T, Worker).Seen.Add(Value)
      End Sub
    End Class
    Public Sub Send(V As Integer)
      Post(New Item With {.Value = V})
    End Sub
    ''' <summary>
    ''' Called when the worker's thread ends normally; the events record whether that happened.
    ''' </summary>
    Protected Overrides Sub Done(Param As Object)
      Finished.Set()
    End Sub
    Public Sub Go()
      StartManagerThread()
    End Sub
  End Class

  <Fact>
  Public Sub MessagesRunInOrderUntilTerminated()
    Dim W As New Worker
    W.Go()
    W.Send(1) : W.Send(2) : W.Send(3)
    ' Dispose comes right after the three posts, yet all three run, in posting order, before Done.
    W.Dispose()
    Assert.True(W.Finished.WaitOne(5000))
    Assert.Equal(New Integer() {1, 2, 3}, W.Seen.ToArray)
  End Sub

  <Fact>
  Public Sub HandledExceptionEndsOnlyTheThread()
    Dim Caught As New System.Threading.ManualResetEvent(False)
    ' The handler is static and shared by the process, so the old one is kept and restored.
    Dim Old = EvriVia.Threading.ManagedThread.UnhandledException
    EvriVia.Threading.ManagedThread.UnhandledException = Function(Ex)
                                                           Caught.Set()
                                                           Return True
                                                         End Function
    Try
      Dim W As New Worker
      W.Go()
      W.Send(-1)
      Assert.True(Caught.WaitOne(5000))
      ' Gives Done time to run if it were going to; it must not, because the handled exception
      ' ends the thread.
      System.Threading.Thread.Sleep(200)
      Assert.False(W.Finished.WaitOne(0))
    Finally
      EvriVia.Threading.ManagedThread.UnhandledException = Old
    End Try
  End Sub
End Class

Public Class ConfigurationTests
  <Fact>
  Public Sub IniEntriesAreTypedAndBadLinesReportedWithTheirNumber()
    Dim Name = Path.GetTempFileName()
    IO.File.WriteAllText(Name, "; c" & vbLf & "[Main]" & vbLf & "Count = 42" & vbLf & "Ratio=2.5" & vbLf & "On = true" & vbLf &
                         "Name = ""abc""" & vbLf & "Unit = Pressure:bar" & vbLf & "Count = 1" & vbLf & "junk" & vbLf)
    Dim Ini As New IniFile
    ' Read throws after the whole file is parsed, so the good entries can still be queried
    ' afterwards.
    Dim Ex = Assert.Throws(Of IniFile.ParseErrorException)(Sub() Ini.Read(Name))
    Dim Lines = Ex.ParseErrorList.Select(Function(E) E.Line).ToArray
    Assert.Equal(New Integer() {8, 9}, Lines)
    Assert.Equal(42, Ini.FindEntry("Main", "Count").AsIntegerInRange(0, 100))
    Assert.Equal(2.5, Ini.FindEntry("Main", "Ratio").AsFloat())
    Assert.True(Ini.FindEntry("Main", "On").AsBoolean())
    Assert.Equal("abc", Ini.FindEntry("Main", "Name").UnquotedVal)
    Assert.Equal("bar", Ini.FindEntry("Main", "Unit").AsUnit().Name)
    ' 42 lies outside 0 to 10, so a FormatException is thrown.
    Assert.Throws(Of IniFile.FormatException)(Sub() Ini.FindEntry("Main", "Count").AsIntegerInRange(0, 10))
    Assert.Throws(Of IniFile.KeyNotFoundException)(Sub() Ini.FindSection("Other"))

    Ini.AddOrReplaceEntry("Main", "Count", 7)
    Ini.Write(Name)
    Dim Again As New IniFile
    ' The rewritten file reads back without parse errors and with the replaced value.
    Again.Read(Name)
    Assert.Equal(7, Again.FindEntry("Main", "Count").AsInteger())
  End Sub

  <Fact>
  Public Sub SettingsCollectionRoundTrips()
    Dim Name = Path.GetTempFileName()
    Dim C As New SettingsCollection
    C.Add(New WindowSettings("Main") With {.Location = New Drawing.Point(10, 20), .Size = New Drawing.Size(300, 200)})
    C.Save(Name)
    ' The loaded entry is still a WindowSettings, found by its name "Main".
    Dim W = CType(SettingsCollection.Load(Name)("Main"), WindowSettings)
    Assert.Equal(New Drawing.Point(10, 20), W.Location)
    Assert.Equal(New Drawing.Size(300, 200), W.Size)
  End Sub
End Class

Public Class ScientificTests
  <Fact>
  Public Sub UnitsConvertThroughSI()
    Dim C = Unit.Parse("Temperature:°C")
    ' Degrees Celsius convert to kelvin by an offset: 100 becomes 373.15.
    Assert.Equal(373.15, C.ToSI(100), 6)
    Assert.Equal(100, C.FromSI(373.15), 6)
    Dim P As New Unit(Dimensions.Pressure, 0)
    ' Number picks the unit within the dimension: 4 is bar, which converts to 100000 in SI.
    P.Number = 4
    Assert.Equal("bar", P.Name)
    Assert.Equal(100000.0, P.ToSI(1), 6)
    ' A rate of 1 per second equals 3600 per hour in SI.
    Assert.Equal(Unit.Parse("MassFlow:PPS").ToSI(1), Unit.Parse("MassFlow:PPH").ToSI(3600), 4)
    Assert.Throws(Of ArgumentOutOfRangeException)(Sub() P.Number = 999)
    Assert.Throws(Of FormatException)(Sub() Unit.Parse("Nonsense:x"))
    ' A first argument of 0 is rejected.
    Assert.Throws(Of ArgumentOutOfRangeException)(Function() New Scaler(0, 1))
  End Sub

  <Fact>
  Public Sub ScalerInvertAndCombineFollowFwd()
    Dim S1 As New Scaler(1000, 3), S2 As New Scaler(4, 10)
    Assert.Equal(S1.Rev(7), Scaler.Invert(S1).Fwd(7), 9)
    ' Clone comes first because the instance Invert and Combine change the scaler itself, while S1
    ' is still needed unchanged.
    Dim I = CType(S1.Clone(), Scaler)
    I.Invert()
    Assert.Equal(S1.Rev(7), I.Fwd(7), 9)
    ' Combine applies S1 first and then S2: for 5000, Fwd gives S2.Fwd(S1.Fwd(5000)).
    Assert.Equal(S2.Fwd(S1.Fwd(5000)), Scaler.Combine(S1, S2).Fwd(5000), 9)
    Dim C = CType(S1.Clone(), Scaler)
    C.Combine(S2)
    Assert.Equal(S2.Fwd(S1.Fwd(5000)), C.Fwd(5000), 9)
  End Sub
End Class

Public Class UtilTests
  <Fact>
  Public Sub MailboxBlocksWhenFullAndTimesOutWhenEmpty()
    ' Capacity 1: the second Put finds the box full, waits 50 ms and returns False, and a Get on
    ' the empty box times out the same way.
    Dim M As New Mailbox(Of Integer)(1)
    Assert.True(M.Put(5, 0))
    Assert.False(M.Put(6, 50))
    Dim V As Integer
    Assert.True(M.Get(V, 0))
    Assert.Equal(5, V)
    Assert.False(M.Get(V, 50))
  End Sub

  Private Class Machine : Inherits EvriVia.Util.StateMachine.StateMachine
    Public Allowed As Boolean
    Public Log As New List(Of String)
    Public Sub New()
      Dim A As New State(1, Sub() Log.Add("enter A"), Sub() Log.Add("exit A"))
      Dim B As New State(2, New State.EntryHandler(Sub() Log.Add("enter B")))
      ' The transition fires only while Allowed is True; its action receives the event's
      ' arguments.
      Dim T As New Trans(B, Function(Args) Allowed)
      T.Actions.Add(Sub(Args) Log.Add("act " & Args(0).ToString))
      A.Transitions.Add(7, T)
      ' A is the start state of a parent, which alone handles event 8.
      Dim Parent As New State(0)
      Parent.ChildStates.Add(A)
      Parent.StartState = A
      Parent.Transitions.Add(8, New Trans(New State(3)))
      ' Starting enters the parent's start state, so the log begins with "enter A".
      InitStateMachine(Parent)
    End Sub
  End Class

  <Fact>
  Public Sub StateMachineFollowsGuardedTransitions()
    Dim M As New Machine
    Dim Done As Integer = -1
    AddHandler M.TransDone, Sub(S, E) Done = E.StateId
    ' The guard refuses, so nothing is triggered, the state stays 1 and nothing is logged.
    Assert.False(M.Execute(7, New Object() {"x"}).HasTriggered)
    Assert.Equal(1, M.CurrStateId)
    M.Allowed = True
    ' Send only queues the event, and Execute without arguments then processes it.
    M.Send(7, New Object() {"y"})
    M.Execute()
    Assert.Equal(2, M.CurrStateId)
    Assert.Equal(2, Done)
    ' The action runs between leaving A and entering B, with the arguments of the event that
    ' fired, "y" and not the refused "x".
    Assert.Equal(New String() {"enter A", "exit A", "act y", "enter B"}, M.Log.ToArray)
  End Sub

  <Fact>
  Public Sub EventThatTheStateLeavesGoesToItsParent()
    Dim M As New Machine
    Assert.True(M.Execute(8, New Object() {}).HasTriggered)
    Assert.Equal(3, M.CurrStateId)
  End Sub

  Private Class Owner : Implements IParamOwner
    Public Params As New Dictionary(Of String, Param)
    Public Activated As New List(Of String)
    Public Property Key As String Implements IParamOwner.Key
    Public Function FindParam(Name As String) As Param Implements IParamOwner.FindParam
      Return If(Params.ContainsKey(Name), Params(Name), Nothing)
    End Function
    Public Sub Activate(P As Param) Implements IParamOwner.Activate
      Activated.Add(P.Name)
    End Sub
  End Class

  Private Class OwnerParamList : Inherits ParamList
    Public Owners As New Dictionary(Of String, Owner)
    Public Names As New Dictionary(Of String, String)
    Protected Overrides Function FindParam(Owner As String, Name As String) As Param
      ' An unknown owner raises the dictionary's KeyNotFoundException.
      Return Owners(Owner).FindParam(Name)
    End Function
    Protected Overrides Function FindAlias(AliasName As String) As String
      Return If(Names.ContainsKey(AliasName), Names(AliasName), Nothing)
    End Function
  End Class

  <Fact>
  Public Sub ParamListReadsFileWithAliasesAndValidates()
    Dim O As New Owner With {.Key = "Motor"}
    O.Params("Speed") = New IntParam(O, "Speed", New Range(Of Integer)(0, 100), 10)
    O.Params("Limit") = New IntParam(O, "Limit", New Range(Of Integer)(0, 5), 1)
    Dim L As New OwnerParamList
    L.Owners("Motor") = O
    L.Names("M") = "Motor"
    Dim Name = Path.GetTempFileName()
    ' The file has a comment line, a trailing comment after the name, a blank line and an alias
    ' reference; only the two names count.
    IO.File.WriteAllLines(Name, {"# list", "Motor.Speed  # rpm", "", "@M.Limit"})
    L.AddParamsFromFile(Name)
    Assert.Equal(2, L.Count)
    Assert.Same(O.Params("Limit"), L.Item("@M", "Limit"))
    ' An unknown alias such as @X throws AliasNotFoundException.
    Assert.Throws(Of ParamList.AliasNotFoundException)(Sub() L.Item("@X", "Limit"))
    Assert.Throws(Of ParamList.ParameterNotFoundException)(Sub() L.AddParam("Motor", "Nope"))
    Dim P = L.Item("Motor", "Speed")
    P.Value = P.Parse("55")
    Assert.Equal(55, CInt(CType(P, IntParam)))
    ' 101 lies outside Speed's range 0 to 100, so Parse fails validation.
    Assert.Throws(Of Param.ValidationFailedException)(Sub() P.Parse("101"))
    ' Activate calls the owner once for each param, in list order.
    L.Activate()
    Assert.Equal(New String() {"Speed", "Limit"}, O.Activated.ToArray)
  End Sub

  <Fact>
  Public Sub RawDataIsLittleEndian()
    Dim W As New RawData
    ' Little endian: &H1234 is stored as &H34 then &H12, which is what the two single-byte reads
    ' return.
    W.WriteU16(&H1234)
    W.WriteU32(&H12345678UI)
    W.WriteString("ab")
    Dim R As New RawData(W.ToArray)
    Assert.Equal(&H34, R.ReadU8())
    Assert.Equal(&H12, R.ReadU8())
    Assert.Equal(&H12345678UI, R.ReadU32())
    Assert.Equal("ab", R.ReadString(2))
    ' Reading past the last byte throws.
    Assert.Throws(Of EndOfStreamException)(Sub() R.ReadU8())
    ' Both ends of a range belong to it, so 3 is in 1 to 3; a range whose lower bound exceeds its
    ' upper bound is rejected.
    Assert.True(New Range(Of Integer)(1, 3).Contains(3))
    Assert.Throws(Of ArgumentException)(Function() New Range(Of Integer)(3, 1))
  End Sub

  <Fact>
  Public Sub RangesOverlapAndEqualContentsHashAlike()
    Assert.True(New Range(Of Integer)(1, 10).Overlaps(New Range(Of Integer)(3, 5)))
    ' Ranges that only share an end point, 5 here, count as overlapping.
    Assert.True(New Range(Of Integer)(3, 5).Overlaps(New Range(Of Integer)(5, 8)))
    Assert.False(New Range(Of Integer)(1, 2).Overlaps(New Range(Of Integer)(3, 5)))
    Dim W As New RawData ' its buffer is longer than what it holds
    W.WriteString("ab")
    ' The hash covers only the bytes written, not the spare room in the buffer, so both objects
    ' hash alike.
    Assert.Equal(New RawData(W.ToArray).HashValue, W.HashValue)
  End Sub
End Class
