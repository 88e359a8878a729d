Imports System.Drawing.Drawing2D

''' <summary>
''' Ein einfaches LED Control für die schicken grossen Farbbuttons
''' </summary>
Public Class LedControl

    ''' <summary>
    ''' Definiert die möglichen LED Farben
    ''' </summary>
    Public Enum LedColors
        Red
        Green
        Blue
        Yellow
        Orange
        White
    End Enum

    ''' <summary>
    ''' Der Timer der für das Blinken der LED's zuständig ist
    ''' </summary>
    Private Shared mTimer As New Timer()

    ''' <summary>
    ''' Zustand der blinkenden LEDs (ein/aus). Zur synchronisierung des Blinkens
    ''' </summary>
    Private Shared mFlashingLedOn As Boolean = True

    ''' <summary>
    ''' Liste aller blinkenden LEDs
    ''' </summary>
    Private Shared mFlashingLeds As New List(Of LedControl)

    ''' <summary>
    ''' Lock Objekt zur syncronisierung der statischen blinkenden LEDs
    ''' </summary>
    Private Shared mLock As New Object()

    ''' <summary>
    ''' Initialisierung der statischen Member
    ''' </summary>
    Shared Sub New()
        ' The shared constructor runs once, so all instances share one Tick handler.
        AddHandler mTimer.Tick, AddressOf HandleTimerEvent
        ' Each phase lasts 800 ms, so one full on-off blink takes 1.6 s.
        mTimer.Interval = 800
    End Sub

    ''' <summary>
    ''' Farbe der LED
    ''' </summary>
    Private mLedColor As LedColors = LedColors.Red
    <System.ComponentModel.Description("LED Farbe"), System.ComponentModel.Category("LED")> _
    Public Property LedColor() As LedColors
        Get
            Return mLedColor
        End Get
        Set(ByVal value As LedColors)
            If (value = mLedColor) Then
                Return
            End If

            mLedColor = value ' Es wird ja grösstenteils bereits mit LedColor gecheckt ob sich was ändern würde
            ' There is no Case Else, so a value outside the enum keeps the previous colors.
            Select Case mLedColor
                Case LedColors.Red
                    mOnColor = mRedColors
                Case LedColors.Green
                    mOnColor = mGreenColors
                Case LedColors.Blue
                    mOnColor = mBlueColors
                Case LedColors.Yellow
                    mOnColor = mYellowColors
                Case LedColors.Orange
                    mOnColor = mOrangeColors
                Case LedColors.White
                    mOnColor = mWhiteColors
            End Select

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' An/Aus Zustand der LED
    ''' </summary>
    Private mLedOn As Boolean = True
    <System.ComponentModel.DefaultValue(True), System.ComponentModel.Description("An oder Aus Zustand der LED"), System.ComponentModel.Category("LED")> _
    Public Property [On]() As Boolean
        Get
            Return mLedOn
        End Get
        Set(ByVal value As Boolean)
            If (value = mLedOn) Then
                Return
            End If

            mLedOn = value ' Es wird ja grösstenteils bereits mit LedOn gecheckt ob sich was ändern würde
            ' The list holds only LEDs that are both on and flashing. An off LED stays dark, so it
            ' needs no ticks.
            If mLedOn AndAlso mFlash Then
                AddFlash(Me)
            ElseIf (Not mLedOn) AndAlso mFlash Then
                RemoveFlash(Me)
            End If

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Blinkende LED
    ''' </summary>
    Private mFlash As Boolean = False
    <System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("Blinkede LED"), System.ComponentModel.Category("LED")> _
    Public Property Flash() As Boolean
        Get
            Return mFlash
        End Get
        Set(ByVal value As Boolean)
            If (value = mFlash) Then
                Return
            End If

            mFlash = value ' Es wird ja grösstenteils bereits mit Flash gecheckt ob sich was ändern würde
            ' The same rule as in On: this LED joins the list only while it is on.
            If mFlash AndAlso mLedOn Then
                AddFlash(Me)
            Else
                RemoveFlash(Me)
            End If

            ' A LED that stops flashing in the dark phase is lit again.
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Ob die Eigenschaft <see cref="LedColor"/> serialisiert wird.
    ''' Das ist nur nötig, wenn sie vom Standardwert Rot abweicht.
    ''' </summary>
    ''' <returns>
    ''' True, wenn die Eigenschaft serialisiert werden soll, sonst
    ''' false.
    ''' </returns>
    Private Function ShouldSerializeLedColor() As Boolean
        ' Red matches the field's starting value, so the designer writes the color only when it
        ' differs.
        Return Not (mLedColor = LedColors.Red)
    End Function

    ''' <summary>
    ''' Setzt die Eigenschaft <see cref="LedColor"/> auf den Standardwert
    ''' zurück, der der Rot-Phase entspricht 
    ''' </summary>
    Private Sub ResetLedColor()
        mLedColor = LedColors.Red
        ' mOnColor has to be reset as well, because Paint reads it and not mLedColor.
        mOnColor = mRedColors
        Invalidate()
    End Sub

    ''' <summary>
    ''' Fügt die LED der Liste der blinkenden LEDs hinzu.
    ''' Ist die vorher leer wird auch der Timer zum blinken der LEDs starten. 
    ''' Die Methode ist threadsave.
    ''' </summary>
    Protected Shared Sub AddFlash(ByVal Led As LedControl)
        SyncLock (mLock)
            ' The check stops duplicates, so each LED is redrawn once per tick.
            If Not mFlashingLeds.Contains(Led) Then
                mFlashingLeds.Add(Led)
            End If

            ' Each add starts the timer, so it runs whenever the list is not empty.
            mTimer.Start() ' Der wird starten falls nötig
        End SyncLock
    End Sub

    ''' <summary>
    ''' Entfernt die LED aus der Liste der blinkenden LEDs.
    ''' Ist die danach (oder im nachhinein) leer wird auch der Timer zum blinken der LEDs stoppen. 
    ''' Die Methode ist threadsave.
    ''' </summary>
    Protected Sub RemoveFlash(ByVal Led As LedControl)
        SyncLock (mLock)
            If mFlashingLeds.Contains(Me) Then
                mFlashingLeds.Remove(Me)
            End If

            ' The timer stops once the last flashing LED is gone. mFlashingLedOn keeps its phase
            ' until the next start.
            If mFlashingLeds.Count = 0 Then
                mTimer.Stop() ' Der wird stoppen falls nötig
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Hier wird die LED gezeichnet. 
    ''' Z.Z. eine einfache runde LED
    ''' </summary>
    Private Sub LedControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality

        ' Platz für die LED ermitteln
        mLedSize = Math.Min(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        ' Centers a square whose side is the shorter client side. For 80x50 the size is 50 and the
        ' position is (15, 0).
        Dim LedPos As PointF = New PointF(CType(Me.ClientRectangle.Width / 2 - mLedSize / 2, Single), CType(Me.ClientRectangle.Height / 2 - mLedSize / 2, Single))

        ' LED Hintergrund
        Dim LedPath As GraphicsPath = New GraphicsPath
        LedPath.AddEllipse(LedPos.X, LedPos.Y, mLedSize, mLedSize)
        Dim blend As ColorBlend = New ColorBlend
        blend.Colors = mOnColor
        ' There must be exactly one position per color, and every color array has five. For a path
        ' gradient, position 0 is the ellipse edge and 1 is the center point, so black sits on the
        ' rim and white forms the highlight.
        blend.Positions = New Single() {0.0F, 0.1F, 0.3F, 0.8F, 1.0F}
        Dim pthGrBrush As PathGradientBrush = New PathGradientBrush(LedPath)
        pthGrBrush.WrapMode = WrapMode.Clamp
        ' Moves the highlight up and to the right, 60% across and 30% down. With a size of 50 at
        ' the origin it lands at (30, 15).
        pthGrBrush.CenterPoint = New PointF(CType(LedPos.X + mLedSize * 0.6, Single), CType(LedPos.Y + mLedSize * 0.3, Single))
        pthGrBrush.InterpolationColors = blend
        ' The path brush paints only inside the ellipse, so the corners of the square keep the
        ' transparent background.
        e.Graphics.FillRectangle(pthGrBrush, LedPos.X, LedPos.Y, mLedSize, mLedSize)
        pthGrBrush.Dispose()

        ' Davor
        If Not mLedOn OrElse mFlash AndAlso Not mFlashingLedOn Then
            ' The dark overlay goes over the colored gradient when the LED is off, or when it is
            ' flashing and the shared phase is off. AndAlso binds tighter than OrElse here.
            pthGrBrush = New PathGradientBrush(LedPath)
            pthGrBrush.WrapMode = WrapMode.Clamp
            pthGrBrush.CenterPoint = New PointF(CType(LedPos.X + mLedSize * 0.6, Single), CType(LedPos.Y + mLedSize * 0.3, Single))
            ' The edge color has alpha 120, so the colored gradient still shows through, dimmed,
            ' while the center turns gray.
            pthGrBrush.SurroundColors = New Color() {mOffColor}
            pthGrBrush.CenterColor = Color.Gray
            e.Graphics.FillRectangle(pthGrBrush, LedPos.X, LedPos.Y, mLedSize, mLedSize)
            pthGrBrush.Dispose()
        End If

        ' Aufräumen
        LedPath.Dispose()
    End Sub

    ''' <summary>
    ''' Update die einzelne blinkende LED. Wird als Callback für Invoke verwendet
    ''' </summary>
    ''' <param name="Led">Die zu updatende LED</param>
    Private Shared Sub UpdateBlinkingLed(ByVal Led As LedControl)
        ' Invalidate alone only queues a paint; Update paints at once, so all flashing LEDs change
        ' together.
        Led.Invalidate()
        Led.Update()
    End Sub 'UpdateBlinkingLed

    ''' <summary>
    ''' Updatet die Blinkenden LEDs -> Blinkland
    ''' </summary>
    ''' <param name="Sender">Der Sender (nicht relvant)</param>
    ''' <param name="E">E (nicht relevant)</param>
    Private Shared Sub HandleTimerEvent(ByVal Sender As Object, ByVal E As EventArgs)
        Dim Leds As LedControl()
        SyncLock (mLock)
            ' Flip the shared phase before any redraw, because Paint reads mFlashingLedOn and
            ' every flashing LED must show the same phase on this tick.
            mFlashingLedOn = Not mFlashingLedOn
            Leds = mFlashingLeds.ToArray()
        End SyncLock

        ' Die LEDs updaten. A copy of the list is walked outside the lock, so a LED whose thread
        ' waits in AddFlash or RemoveFlash does not block its own Invoke.
        For Each Led As LedControl In Leds
            ' Muss invoked werden
            If Led.InvokeRequired Then
                ' Invoke waits until the redraw has run on the control's own thread.
                Led.Invoke(New Action(Of LedControl)(AddressOf UpdateBlinkingLed), Led)
            Else               ' Einfach so....
                UpdateBlinkingLed(Led)
            End If
        Next
    End Sub 'HandleTimerEvent


    ''' <summary>
    ''' Die Farben für die rote Variante
    ''' </summary>
    Private mRedColors() As Color = {Color.Black, Color.DarkRed, Color.Red, Color.OrangeRed, Color.White}

    ''' <summary>
    ''' Die Farben für die grüne Variante
    ''' </summary>
    Private mGreenColors() As Color = {Color.Black, Color.DarkGreen, Color.Green, Color.PaleGreen, Color.White}

    ''' <summary>
    ''' Die Farben für die blaue Variante
    ''' </summary>
    Private mBlueColors() As Color = {Color.Black, Color.DarkBlue, Color.Blue, Color.SkyBlue, Color.White}

    ''' <summary>
    ''' Die Farben für die gelbe Variante
    ''' </summary>
    Private mYellowColors() As Color = {Color.Black, Color.DarkOrange, Color.Yellow, Color.LightYellow, Color.White}

    ''' <summary>
    ''' Die Farben für die orangene Variante
    ''' </summary>
    Private mOrangeColors() As Color = {Color.Black, Color.DarkOrange, Color.OrangeRed, Color.Orange, Color.White}

    ''' <summary>
    ''' Die Farben für die weisse Variante
    ''' </summary>
    Private mWhiteColors() As Color = {Color.Black, Color.DarkGray, Color.LightGray, Color.Gainsboro, Color.White}
    
    ''' <summary>
    ''' Der Durchmessen der LED
    ''' </summary>
    Private mLedSize As Integer = 20

    ''' <summary>
    ''' Die aktuell verwendeten Farbe des brennenden LEDs
    ''' </summary>
    Private mOnColor() As Color = mRedColors

    ''' <summary>
    ''' Die Farbe des nicht brennenden LEDs
    ''' </summary>
    Private mOffColor As Color = Color.FromArgb(120, 0, 0, 0)

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Komponenten-Designer erforderlich.
        InitializeComponent()

        ' "Doppelt hält besser" d.h. es wird nicht alles direkt neu gezeichnet
        ' vielmehr wird es dazu ein Backup erstellt.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' Double buffering lets the redraw on every tick happen without flicker.
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)

    End Sub 'New

End Class
