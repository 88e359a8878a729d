Imports System.Drawing
Imports System.Globalization
Imports EvriVia.PrisaTec
Imports EvriVia.Scientific
Imports EvriVia.S320.Application
Imports EvriVia.S320.Controller
Imports EvriVia.S320.Controller.Link
Imports EvriVia.S320Standin
Imports Dia = EvriVia.PrisaTec.Diagram

Public Class PrisaTecTests
  ''' <summary>
  ''' Renders the control into a bitmap of its own size without showing it, so pixel colours can be
  ''' checked.
  ''' </summary>
  Private Shared Function Snapshot(C As Control) As Bitmap
    Dim B As New Bitmap(C.Width, C.Height)
    C.DrawToBitmap(B, New Rectangle(0, 0, C.Width, C.Height))
    Return B
  End Function

  Private Shared Function Child(C As Control, Name As String) As Control
    ' Searches all nested controls by name and takes the first match; a missing name throws
    ' instead of returning Nothing.
    Return C.Controls.Find(Name, True)(0)
  End Function

  ' Calls a protected On... method, as a key or a mouse click on the control would.
  Private Shared Sub Raise(C As Control, Method As String, E As EventArgs)
    ' Looks the method up on the control's runtime type with NonPublic, which also finds protected
    ' methods inherited from Control, and invokes it with E.
    C.GetType().GetMethod(Method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(C, {E})
  End Sub

  Private Shared Sub WaitFor(Cond As Func(Of Boolean), What As String)
    ' Polls Cond and pumps this thread's message queue between checks, so work posted to controls
    ' created on the test thread can run.
    Dim Until As Date = Date.UtcNow.AddSeconds(6)
    While Not Cond()
      Assert.True(Date.UtcNow < Until, What & " not seen within 6 s")
      System.Windows.Forms.Application.DoEvents()
      System.Threading.Thread.Sleep(20)
    End While
  End Sub

  ' The stand-in controller on 127.0.0.1: Link and display at Base, Comm Base+1, NetIO Base+2,
  ' publisher Base+3 (this class uses 35000-35999).
  Private Shared Function Standin(Base As Integer) As StandinController
    ' Each test passes its own Base, so the four ports of one StandinController never clash with
    ' another test's.
    Dim S As New StandinController({"--address", "127.0.0.1", "--port", CStr(Base), "--comm-port", CStr(Base + 1),
                                    "--netio-port", CStr(Base + 2), "--publish-port", CStr(Base + 3)})
    S.Start()
    Return S
  End Function

  ' A 400 x 300 diagram whose drawing area (50..350, 40..250 upward) shows 0..10 on both axes.
  Private Shared Function NewDiagram(ByRef CS As Dia.CoordinateSystem) As Dia.Diagram
    Dim D As New Dia.Diagram With {.Size = New Size(400, 300)}
    CS = New Dia.CoordinateSystem
    CS.XAxis.MaxSI = 10
    CS.YAxis.MaxSI = 10
    D.AddCoordinateSystem(CS)
    Return D
  End Function

  Private Shared Function Pixel(D As Dia.Diagram, CS As Dia.CoordinateSystem, X As Double, Y As Double) As Integer
    ' AbsXPos and AbsYPos count y upward while bitmap rows count down, hence Height minus y; in
    ' the area of NewDiagram, (5, 5) lands at x 50 + 150 = 200 and y 40 + 105 = 145, which is row
    ' 300 - 145 = 155.
    Return D.Canvas.Bitmap.GetPixel(CInt(CS.AbsXPos(X)), D.Height - CInt(CS.AbsYPos(Y))).ToArgb
  End Function

  <Fact>
  Public Sub DiagramDrawsThePointsAddedToAGraph()
    Dim CS As Dia.CoordinateSystem = Nothing
    Using D = NewDiagram(CS)
      Dim G As New Dia.Graph With {.CoordinateSystem = CS, .Color = Color.Red, .LineWidth = 3}
      D.AddGraph(G)
      G.AddCoordinate(0, 0)
      G.AddCoordinate(10, 10)
      ' Adding points only marks the diagram for redrawing; nothing reaches the canvas until Draw
      ' runs.
      Assert.True(D.NeedRedraw)
      D.Draw()
      ' The line from (0, 0) to (10, 10) passes through (5, 5), while (2.5, 7.5) lies well off it
      ' on the white background.
      Assert.Equal(Color.Red.ToArgb, Pixel(D, CS, 5, 5))
      Assert.Equal(Color.White.ToArgb, Pixel(D, CS, 2.5, 7.5))
      ' After the resize, Draw must place the line for the new width, so (5, 5) maps to another
      ' pixel and is still red.
      D.Size = New Size(600, 300)
      D.Draw()
      Assert.Equal(Color.Red.ToArgb, Pixel(D, CS, 5, 5))
      ' Moved to another diagram, the graph is no longer drawn here.
      Using Other As New Dia.Diagram
        Other.AddGraph(G)
        D.Draw()
        Assert.NotEqual(Color.Red.ToArgb, Pixel(D, CS, 5, 5))
      End Using
    End Using
  End Sub

  <Fact>
  Public Sub AxisMarkersAreFoundByIdAndDrawnAtTheirValue()
    Dim CS As Dia.CoordinateSystem = Nothing
    Using D = NewDiagram(CS)
      ' The marker starts at 2.0 on the x axis; SetMarker then moves it to 7.0 by its id.
      Dim M = CS.XAxis.AddMarker("limit", 2.0, Color.Blue, "", Dia.AxisMarker.LabelAlignment.Center)
      M.LineWidth = 3
      ' Added without a value, this marker starts Hidden.
      CS.YAxis.AddMarker("later", Color.Green, "", Dia.AxisMarker.LabelAlignment.Top)
      Assert.Same(M, CS.XAxis.MarkerList("limit"))
      Assert.True(CS.YAxis.MarkerList("later").Hidden)
      CS.XAxis.SetMarker("limit", 7.0)
      D.Draw()
      ' A vertical marker three pixels wide at x = 7 covers the pixel halfway up.
      Assert.Equal(Color.Blue.ToArgb, Pixel(D, CS, 7, 5.5))
      ' With the axes set only by MaxSI, FromSI returns the point unchanged.
      Assert.Equal(New System.Windows.Point(0.25, 7.5), CS.FromSI(New System.Windows.Point(0.25, 7.5)))
    End Using
  End Sub

  <Fact>
  Public Sub LedShowsItsColourAndGoesDarkWhenOff()
    Using L As New LedControl With {.Size = New Size(40, 40), .LedColor = LedControl.LedColors.Green}
      ' Samples the centre of the 40 x 40 control; the lit colour's channel must exceed each other
      ' channel by more than 40.
      Dim OnPx = Snapshot(L).GetPixel(20, 20)
      Assert.True(OnPx.G > OnPx.R + 40 AndAlso OnPx.G > OnPx.B + 40, OnPx.ToString)
      L.LedColor = LedControl.LedColors.Red
      Dim RedPx = Snapshot(L).GetPixel(20, 20)
      Assert.True(RedPx.R > RedPx.G + 40, RedPx.ToString)
      L.On = False
      Dim OffPx = Snapshot(L).GetPixel(20, 20)
      ' Switching off must lower the red channel by more than 30 below the lit red.
      Assert.True(OffPx.R < RedPx.R - 30, OffPx.ToString)
      ' A LED that stops flashing is redrawn, whatever the phase of the blink.
      L.On = True
      L.Flash = True
      ' Creating the handle is needed because Invalidate raises Invalidated only on a control that
      ' has one.
      L.CreateControl()
      Dim Redrawn As Boolean = False
      AddHandler L.Invalidated, Sub(S, E) Redrawn = True
      L.Flash = False
      Assert.True(Redrawn)
    End Using
  End Sub

  <Fact>
  Public Sub FloatTextBoxShowsValueWithItsDigitsAndUnit()
    Dim Culture = CultureInfo.CurrentCulture
    ' The invariant culture fixes the decimal point as a dot; the Finally block puts the caller's
    ' culture back.
    CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
    Try
      Using T As New FloatTextBox, L As New Label
        T.Value = 1.234
        ' Before Digits is set, 1.234 shows as 1.23, and Value reads back that rounded number.
        Assert.Equal("1.23", T.Text)
        Assert.Equal(1.23, T.Value)
        T.Digits = 3
        ' Three digits show the stored 1.23 with a trailing zero, not the original 1.234.
        Assert.Equal("1.230", T.Text)
        T.UnitLabel = L
        T.Unit = New Unit(Dimensions.Length, 2)
        ' The unit's text goes into the assigned label; 1.23 mm is 0.00123 in SI, compared to 9
        ' decimals.
        Assert.Equal("mm", L.Text)
        Assert.Equal(0.00123, T.ValueInSI, 9)
        T.ShowValue = False
        ' With ShowValue False the text is empty although a value is set.
        Assert.Equal("", T.Text)
      End Using
      ' Numbers take the number separator, whatever the currency one is.
      Dim Money = CType(CultureInfo.InvariantCulture.Clone(), CultureInfo)
      ' Only the currency separator differs from the invariant culture, so 1.23 shows that the
      ' number separator is used.
      Money.NumberFormat.CurrencyDecimalSeparator = ","
      CultureInfo.CurrentCulture = Money
      Using T As New FloatTextBox With {.Value = 1.234}
        Assert.Equal("1.23", T.Text)
      End Using
    Finally
      CultureInfo.CurrentCulture = Culture
    End Try
  End Sub

  <Fact>
  Public Sub ValueDisplaysShowTitleValueUnitAndStateColours()
    Using V As New ValueDisplay With {.Title = "Druck", .Value = "12.5", .Unit = "bar", .State = ValueDisplay.States.Fail}
      Assert.Equal("Druck", Child(V, "TitleBox").Text)
      ' Value and unit are joined by one space, and the Fail state colours the value box red.
      Assert.Equal("12.5 bar", Child(V, "ValueBox").Text)
      Assert.Equal(Color.Red, Child(V, "ValueBox").BackColor)
    End Using
    Using T As New TwoValuesDisplay With {.Title = "Zeit", .TopValue = "3", .TopUnit = "s", .BottomUnit = "ms"}
      ' States are given top, then bottom; the title box is red while the bottom half fails and
      ' yellow once only Working remains.
      T.SetState(TwoValuesDisplay.States.Working, TwoValuesDisplay.States.Fail)
      Assert.Equal("3 s", Child(T, "TopValueBox").Text)
      ' An empty bottom value still leaves the space before the unit.
      Assert.Equal(" ms", Child(T, "BottomValueBox").Text)
      Assert.Equal(Color.Yellow, Child(T, "TopValueBox").BackColor)
      Assert.Equal(Color.Red, Child(T, "TitleBox").BackColor)
      T.SetState(TwoValuesDisplay.States.Working, TwoValuesDisplay.States.Idle)
      Assert.Equal(Color.Yellow, Child(T, "TitleBox").BackColor)
    End Using
  End Sub
  <Fact>
  Public Sub ReadParamDisplayShowsTheReadingOrItsError()
    Dim CultureBefore = CultureInfo.CurrentCulture
    CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
    Try
      ' Reads parameter 42 in volts with 3 digits; until Update is called, a display shows the
      ' ENOTREAD error.
      Dim R As New ReadParam(New Program, 42, New Unit(Dimensions.Voltage, 0), 3, "Spannung")
      Using Unread As New ReadParamDisplay(R)
        Assert.Equal(ReadParamError.ENOTREAD.ToString, Unread.Text)
        Assert.Equal(Color.LightCoral, Unread.BackColor)
      End Using
      R.Update(Date.Now, 12.5)
      Using D As New ReadParamDisplay(R)
        ' A display created after the reading shows it at once: 12.5 with three digits.
        Assert.Equal("12.500", D.Text)
        D.Unit = New Unit(Dimensions.Voltage, 1)
        D.ShowUnit = True
        D.Digits = 1
        R.Update(Date.Now, 0.25)
        ' OnDataChanged makes the open display refresh; with its millivolt unit and Digits 1, 0.25
        ' V shows as 250.0 mV.
        R.OnDataChanged()
        Assert.Equal("250.0 mV", D.Text)
        ' Invalidate turns the reading into the EFAIL error, shown in LightCoral like an unread
        ' value.
        R.Invalidate(Date.Now)
        R.OnDataChanged()
        Assert.Equal(ReadParamError.EFAIL.ToString, D.Text)
        Assert.Equal(Color.LightCoral, D.BackColor)
      End Using
    Finally
      CultureInfo.CurrentCulture = CultureBefore
    End Try
  End Sub

  <Fact>
  Public Sub S320DisplayResizesAndShowsDisplayData()
    Using C As New S320DisplayControl
      ' Small is 210 x 190 and Large exactly twice that; child sizes and positions follow the
      ' style.
      C.DisplayStyle = S320DisplayStyle.Small
      Assert.Equal(New Size(210, 190), C.Size)
      Assert.Equal(New Size(22, 30), Child(C, "SevenSegmentDisplay2").Controls(5).Size)
      C.DisplayStyle = S320DisplayStyle.Large
      Assert.Equal(New Size(420, 380), C.Size)
      Assert.Equal(New Point(280, 115), Child(C, "AlphaNumericDisplay1").Location)
      ' Keys = 2 sets bit 1, the F2 key; bit 0, for F1, stays clear.
      Dim D As New DisplayData With {.Keys = 2}
      ' The first index picks the display row and the second the position, so LeftDisplayData(1,
      ' 5) lands in SevenSegmentDisplay1 digit 5 and RightDisplayData(2, 0) in
      ' AlphaNumericDisplay2 character 0.
      D.LeftDisplayData(1, 5) = &H7E
      D.RightDisplayData(2, 0) = AscW("A")
      C.UpdateDisplay(D)
      ' Late binding through Object reaches the displays' indexers and the buttons' RemPressed
      ' without naming their types.
      Dim Seg As Object = Child(C, "SevenSegmentDisplay1")
      Dim Chars As Object = Child(C, "AlphaNumericDisplay2")
      Assert.Equal(&H7E, Seg(5))
      Assert.Equal(0, Seg(4))
      Assert.Equal(AscW("A"), Chars(0))
      Dim F2 As Object = Child(C, "F2Button")
      Dim F1 As Object = Child(C, "F1Button")
      Assert.True(F2.RemPressed)
      Assert.False(F1.RemPressed)
    End Using
  End Sub
  <Fact>
  Public Sub CtrlClickLocksAKeyThatReachesTheDevice()
    Dim Link As New DisplayConnection
    ' The control goes into a panel on a shown form, so its handles exist and the form's key
    ' events can be raised below.
    Using S = Standin(35010), F As New Form, P As New Panel, C As New S320DisplayControl
      P.Controls.Add(C)
      F.Controls.Add(P)
      F.Show()
      Try
        Link.Connect("127.0.0.1", 35010)
        C.Connection = Link
        Dim F1 As Control = Child(C, "F1Button")
        Dim Click As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)
        ' Holding Ctrl on the form while F1 is clicked locks the key: KeyMask keeps F1 after the
        ' mouse button is released, and the StandinController reports it held.
        Raise(F, "OnKeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        Raise(F1, "OnMouseDown", Click)
        Raise(F1, "OnMouseUp", Click)
        Raise(F, "OnKeyUp", New KeyEventArgs(Keys.ControlKey))
        Assert.Equal(S320DisplayControl.Keys.F1, C.KeyMask)
        WaitFor(Function() S.Keys = S320DisplayControl.Keys.F1, "the locked F1 at the stand-in")
        ' A second, plain click on the locked key releases it, both locally and at the device.
        Raise(F1, "OnMouseDown", Click)
        Raise(F1, "OnMouseUp", Click)
        Assert.Equal(S320DisplayControl.Keys.None, C.KeyMask)
        WaitFor(Function() S.Keys = 0, "F1 released at the stand-in")
      Finally
        ' The connection is detached before it is closed, and DoEvents lets work already posted to
        ' the control run before it is disposed.
        C.Connection = Nothing
        Link.Disconnect()
        System.Windows.Forms.Application.DoEvents()
      End Try
    End Using
  End Sub

  <Fact>
  Public Sub CommWindowSendsATypedLineAndShowsTheAnswer()
    Using S = Standin(35000), P As New Program(New Device("3200001", 35000) With {.IPAddress = Net.IPAddress.Loopback}),
          F As New Form, W As New CommWindowControl(P)
      F.Controls.Add(W)
      F.Show()
      Dim Input As Control = Child(W, "InputLine")
      ' The input line stays disabled until the comm connection is up.
      Assert.False(Input.Enabled)
      ' A buffer of one line is refused as out of range.
      Assert.Throws(Of ArgumentOutOfRangeException)(Sub() W.BufferedLines = 1)
      ' Comm uses Base + 1 of the StandinController started at 35000.
      P.OpenCommConnection(35001)
      WaitFor(Function() Input.Enabled, "the connected state")
      Input.Text = "B0001"
      ' Enter sends the typed line and clears the input; the answer then appears in the output
      ' window.
      Raise(Input, "OnKeyPress", New KeyPressEventArgs(ChrW(Keys.Enter)))
      Assert.Equal("", Input.Text)
      WaitFor(Function() Child(W, "OutputWindow").Text.Contains("B0001=10"), "the answer")
      P.CloseCommConnection()
      WaitFor(Function() Not Input.Enabled, "the closed state")
    End Using
  End Sub
End Class
