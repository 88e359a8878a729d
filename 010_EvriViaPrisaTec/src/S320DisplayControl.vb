' Mirrors a remote S320 panel on a Windows Forms user control that holds three seven-segment
' displays, three alphanumeric displays, five buttons and a logo. Data raised by the assigned
' DisplayConnection through NewDataEvent is moved onto the UI thread and copied into the displays
' and into each button's remote-pressed flag. Left clicks change button states only while
' connected, and holding Ctrl on the hosting form turns a click into a latched toggle.
' RaiseKeyStateChanged writes the local pressed-key mask back to the connection and raises
' KeyStateChangedEvent. DisplayStyle moves every child and the control itself between two fixed
' layouts.
Imports System.ComponentModel
Imports System.Net
Imports EvriVia.S320.Controller.Link

Public Class S320DisplayControl

    <Flags()> Public Enum Keys As Byte
        None = 0
        F1 = 1
        F2 = 2
        F3 = 4
        Right = 8
        Left = 16
    End Enum

#Region " Layout Constants "

    ''' <summary>
    ''' Holds one location for each child control plus the fixed outer size of the control for one
    ''' display style.
    ''' </summary>
    Private Class DisplayPositions
        Public SevenSegmentDisplay0Pos As Point
        Public SevenSegmentDisplay1Pos As Point
        Public SevenSegmentDisplay2Pos As Point
        Public AlphaNumericDisplay0Pos As Point
        Public AlphaNumericDisplay1Pos As Point
        Public AlphaNumericDisplay2Pos As Point
        Public F1ButtonPos As Point
        Public F2ButtonPos As Point
        Public F3ButtonPos As Point
        Public LeftButtonPos As Point
        Public RightButtonPos As Point
        Public LogoPos As Point
        Public Size As Size
    End Class

    Private Shared SmallDisplayPositions As DisplayPositions
    Private Shared LargeDisplayPositions As DisplayPositions

#Region " Designer Code "

    ''' <summary>
    ''' Large repeats the designer's layout; Small is the same layout at half scale, the size of the
    ''' small images.
    ''' </summary>
    Shared Sub New()
        ' The Small coordinates halve the Large ones and round down odd values, so F3's Y of 267
        ' becomes 133.
        LargeDisplayPositions = New DisplayPositions With { _
            .SevenSegmentDisplay0Pos = New Point(10, 10), .SevenSegmentDisplay1Pos = New Point(10, 115), _
            .SevenSegmentDisplay2Pos = New Point(10, 220), .AlphaNumericDisplay0Pos = New Point(280, 10), _
            .AlphaNumericDisplay1Pos = New Point(280, 115), .AlphaNumericDisplay2Pos = New Point(280, 220), _
            .F1ButtonPos = New Point(319, 57), .F2ButtonPos = New Point(319, 162), .F3ButtonPos = New Point(319, 267), _
            .LeftButtonPos = New Point(10, 290), .RightButtonPos = New Point(70, 290), .LogoPos = New Point(129, 320), _
            .Size = New Size(420, 380)}
        SmallDisplayPositions = New DisplayPositions With { _
            .SevenSegmentDisplay0Pos = New Point(5, 5), .SevenSegmentDisplay1Pos = New Point(5, 57), _
            .SevenSegmentDisplay2Pos = New Point(5, 110), .AlphaNumericDisplay0Pos = New Point(140, 5), _
            .AlphaNumericDisplay1Pos = New Point(140, 57), .AlphaNumericDisplay2Pos = New Point(140, 110), _
            .F1ButtonPos = New Point(159, 28), .F2ButtonPos = New Point(159, 81), .F3ButtonPos = New Point(159, 133), _
            .LeftButtonPos = New Point(5, 145), .RightButtonPos = New Point(35, 145), .LogoPos = New Point(64, 160), _
            .Size = New Size(210, 190)}
    End Sub

#End Region

#End Region

#Region " Variables "


    Private LeftDisplays() As SevenSegmentDisplay
    Private RightDisplays() As AlphaNumericDisplay
    ''' <summary>
    ''' The order here fixes which bit of DisplayData.Keys each button reads.
    ''' </summary>
    Private Buttons() As S320Button



    ''' <summary>
    ''' Starts at Large, and the setter acts only on a change, so the Large layout from the designer
    ''' stays until Small is chosen.
    ''' </summary>
    Private mDisplayStyle As S320DisplayStyle = S320DisplayStyle.Large
    ''' <summary>
    ''' True only while the Ctrl key is held down on the hosting form, as tracked by FormKeyDown and
    ''' FormKeyUp.
    ''' </summary>
    Private mLocked As Boolean = False

#End Region

#Region " Events "

    Public Event KeyStateChangedEvent(ByVal Source As S320DisplayControl)

#End Region

#Region " Properties "

    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(GetType(S320DisplayStyle), "Large"), _
    System.ComponentModel.Description("Determines the style of the control")> _
    Public Property DisplayStyle() As S320DisplayStyle
        Get
            Return mDisplayStyle
        End Get
        Set(ByVal Value As S320DisplayStyle)
            ' Setting the current style again skips all the work below, including the refresh.
            If Value <> mDisplayStyle Then
                mDisplayStyle = Value
                SevenSegmentDisplay0.DisplayStyle = mDisplayStyle
                SevenSegmentDisplay1.DisplayStyle = mDisplayStyle
                SevenSegmentDisplay2.DisplayStyle = mDisplayStyle
                AlphaNumericDisplay0.DisplayStyle = mDisplayStyle
                AlphaNumericDisplay1.DisplayStyle = mDisplayStyle
                AlphaNumericDisplay2.DisplayStyle = mDisplayStyle
                F1Button.DisplayStyle = mDisplayStyle
                F2Button.DisplayStyle = mDisplayStyle
                F3Button.DisplayStyle = mDisplayStyle
                LeftButton.DisplayStyle = mDisplayStyle
                RightButton.DisplayStyle = mDisplayStyle
                Logo.DisplayStyle = mDisplayStyle

                ' Any value other than Large picks the small layout.
                If (mDisplayStyle = S320DisplayStyle.Large) Then
                    Me.AdjustPositions(LargeDisplayPositions)
                Else
                    Me.AdjustPositions(SmallDisplayPositions)
                End If

                Me.Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base property so that the designer default is Fixed3D, the value the constructor
    ''' sets.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("Determines the style of the controls border"), _
     System.ComponentModel.DefaultValue(GetType(System.Windows.Forms.BorderStyle), "Fixed3D")> _
     Public Overloads Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.BorderStyle)
            MyBase.BorderStyle = Value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property KeyMask() As Keys
        Get
            ' Built from the local IsPressed flags; F2 and Left pressed gives 2 Or 16 = 18.
            Dim Result As Keys = Keys.None

            If (F1Button.IsPressed) Then Result = Result Or Keys.F1
            If (F2Button.IsPressed) Then Result = Result Or Keys.F2
            If (F3Button.IsPressed) Then Result = Result Or Keys.F3
            If (RightButton.IsPressed) Then Result = Result Or Keys.Right
            If (LeftButton.IsPressed) Then Result = Result Or Keys.Left

            Return Result
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Protected ReadOnly Property Connected() As Boolean
        Get
            ' AndAlso stops the Connected call when no connection is assigned.
            Return (Not (mConnection Is Nothing)) AndAlso mConnection.Connected
        End Get
    End Property

    Private mConnection As EvriVia.S320.Controller.Link.DisplayConnection = Nothing

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Connection() As EvriVia.S320.Controller.Link.DisplayConnection
        Get
            Return mConnection
        End Get
        Set(ByVal Value As EvriVia.S320.Controller.Link.DisplayConnection)
            ' Moving the handler from the old connection to the new one means display data comes
            ' only from the current connection, and assigning the same object twice never
            ' subscribes twice.
            If Value IsNot mConnection Then
                If mConnection IsNot Nothing Then
                    RemoveHandler mConnection.NewDataEvent, AddressOf NewDisplayData
                End If

                If Value IsNot Nothing Then
                    AddHandler Value.NewDataEvent, AddressOf NewDisplayData
                End If

                mConnection = Value
            End If
        End Set

    End Property

#End Region

#Region " Form Control Methods "

    Private Sub Button_MouseDown(ByVal Sender As Object, ByVal E As System.Windows.Forms.MouseEventArgs) Handles RightButton.MouseDown, LeftButton.MouseDown, F3Button.MouseDown, F2Button.MouseDown, F1Button.MouseDown
        ' Or evaluates both sides, which is harmless here; right or middle clicks and any click
        ' while disconnected leave the button unchanged.
        If (E.Button <> System.Windows.Forms.MouseButtons.Left) _
            Or (Not Connected) Then Exit Sub

        With DirectCast(Sender, S320Button)
            ' With Ctrl held, a click on a Normal button sets Locked, and MouseUp leaves it there;
            ' a Ctrl-click on a Locked button sets Pressed, and the following MouseUp returns it
            ' to Normal, which releases the latch.
            If (mLocked) Then
                If (.State = S320Button.ButtonState.Locked) Then
                    .State = S320Button.ButtonState.Pressed
                Else
                    .State = S320Button.ButtonState.Locked
                End If
            Else
                .State = S320Button.ButtonState.Pressed
            End If
        End With
    End Sub

    Private Sub Button_MouseUp(ByVal Sender As Object, ByVal E As System.Windows.Forms.MouseEventArgs) Handles RightButton.MouseUp, LeftButton.MouseUp, F3Button.MouseUp, F2Button.MouseUp, F1Button.MouseUp
        If (E.Button <> System.Windows.Forms.MouseButtons.Left) _
            Or (Not Connected) Then Exit Sub

        With DirectCast(Sender, S320Button)
            ' Only a momentary press is released here, so a Locked button stays down after the
            ' mouse goes up.
            If (.State = S320Button.ButtonState.Pressed) Then
                .State = S320Button.ButtonState.Normal
            End If
        End With
    End Sub

    ''' <summary>
    ''' The form whose KeyDown and KeyUp events are currently hooked, kept so the handlers can be
    ''' removed when the control moves to another form.
    ''' </summary>
    Private mForm As Form = Nothing

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        MyBase.OnParentChanged(e)
        HookForm()
    End Sub

    ''' <summary>
    ''' The control may join its panel before the panel joins the form; once the handle exists the
    ''' control sits on its form.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        HookForm()
    End Sub

    ''' <summary>
    ''' FindForm can return Nothing while the control is not yet on a form; returning early on the
    ''' same form prevents double subscription when both the parent-changed and handle-created paths
    ''' call this.
    ''' </summary>
    Private Sub HookForm()
        Dim Form As Form = Me.FindForm

        If (Form Is mForm) Then Exit Sub

        If (Not (mForm Is Nothing)) Then
            RemoveHandler mForm.KeyDown, AddressOf FormKeyDown
            RemoveHandler mForm.KeyUp, AddressOf FormKeyUp
        End If

        mForm = Form

        If (Not (mForm Is Nothing)) Then
            AddHandler mForm.KeyDown, AddressOf FormKeyDown
            AddHandler mForm.KeyUp, AddressOf FormKeyUp
            ' KeyPreview lets the form see Ctrl presses even when a child control has focus.
            mForm.KeyPreview = True
        End If
    End Sub


    Friend Sub RaiseKeyStateChanged()
        ' The mask is sent to the connection before handlers of the event run, so they see the
        ' state already written.
        If (Not (mConnection Is Nothing)) Then mConnection.Keys = KeyMask
        RaiseEvent KeyStateChangedEvent(Me)
    End Sub

    ''' <summary>
    ''' Setting MinimumSize and MaximumSize to the same value pins the control to the layout's size,
    ''' so it cannot be resized away from the child positions.
    ''' </summary>
    Private Sub AdjustPositions(ByVal Pos As DisplayPositions)
        With Pos
            Me.SevenSegmentDisplay0.Location = .SevenSegmentDisplay0Pos
            Me.SevenSegmentDisplay1.Location = .SevenSegmentDisplay1Pos
            Me.SevenSegmentDisplay2.Location = .SevenSegmentDisplay2Pos

            Me.AlphaNumericDisplay0.Location = .AlphaNumericDisplay0Pos
            Me.AlphaNumericDisplay1.Location = .AlphaNumericDisplay1Pos
            Me.AlphaNumericDisplay2.Location = .AlphaNumericDisplay2Pos

            Me.F1Button.Location = .F1ButtonPos
            Me.F2Button.Location = .F2ButtonPos
            Me.F3Button.Location = .F3ButtonPos

            Me.LeftButton.Location = .LeftButtonPos
            Me.RightButton.Location = .RightButtonPos

            Me.Logo.Location = .LogoPos

            Me.MinimumSize = .Size
            Me.MaximumSize = .Size
            Me.Size = .Size

        End With
    End Sub

#End Region

#Region " Form Action Methods "

    ''' <summary>
    ''' Lets UpdateDisplay be called through Control.Invoke from another thread.
    ''' </summary>
    Public Delegate Sub WriteDisplayDelegate(ByVal Data As EvriVia.S320.Controller.Link.DisplayData)

    Private Sub NewDisplayData(ByVal Sender As System.Net.IPAddress, ByVal Data As DisplayData)
        ' NewDataEvent may fire off the UI thread; Invoke blocks until UpdateDisplay has run on
        ' the control's thread. The sender address is not used.
        If (Me.InvokeRequired) Then
            Me.Invoke(New WriteDisplayDelegate(AddressOf UpdateDisplay), New Object() {Data})
        Else
            Me.UpdateDisplay(Data)
        End If
    End Sub

    Private Sub FormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' ControlKey covers both the left and right Ctrl keys.
        If (e.KeyCode = System.Windows.Forms.Keys.ControlKey) Then
            mLocked = True
        End If

    End Sub

    Private Sub FormKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyCode = System.Windows.Forms.Keys.ControlKey) Then
            mLocked = False
        End If
    End Sub

    ''' <summary>
    ''' Copies one code per digit into each display, taking the count from the display's own Digits,
    ''' so LeftDisplayData and RightDisplayData need at least that many columns for rows 0 to 2.
    ''' </summary>
    Public Sub UpdateDisplay(ByVal D As EvriVia.S320.Controller.Link.DisplayData)
        For I As Integer = 0 To 2
            With LeftDisplays(I)
                For J As Integer = 0 To .Digits - 1
                    .Code(J) = D.LeftDisplayData(I, J)
                Next
            End With

            With RightDisplays(I)
                For J As Integer = 0 To .Digits - 1
                    .Code(J) = D.RightDisplayData(I, J)
                Next
            End With
        Next

        For I As Integer = LBound(Buttons) To UBound(Buttons)
            Buttons(I).RemPressed = Not ((D.Keys And (1 << I)) = 0)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' The arrays are built after InitializeComponent because the child controls exist only from
    ''' then on.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        LeftDisplays = New SevenSegmentDisplay() {SevenSegmentDisplay0, SevenSegmentDisplay1, SevenSegmentDisplay2}
        RightDisplays = New AlphaNumericDisplay() {AlphaNumericDisplay0, AlphaNumericDisplay1, AlphaNumericDisplay2}
        Buttons = New S320Button() {F1Button, F2Button, F3Button, RightButton, LeftButton}

        ' Matches the DefaultValue of Fixed3D declared on the BorderStyle property.
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    End Sub

End Class
