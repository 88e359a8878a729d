' Shows a terminal for a Program's communication link: incoming text, and sent text while echo is
' on, is appended to OutputWindow, and Enter in InputLine sends the typed line through the
' Program's CommConnection. Assigning Program moves the three Comm event handlers from the old
' instance to the new one and sets the LED and input state from the connection's current state.
' Events raised off the UI thread are posted back to it with BeginInvoke. Sent lines also go into
' a small history that the Up and Down keys walk through, tracked by mCurrent, and the output box
' is trimmed to BufferedLines lines before each append.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Windows.Forms
Imports EvriVia.S320.Application
Imports EvriVia.Network.ManagedTcp.Client
Imports System.ComponentModel

Public Class CommWindowControl
#Region " Private Declarations "
    ''' <summary>
    ''' Set through the Program property, which detaches the handlers from the previous instance
    ''' before attaching them to the next one.
    ''' </summary>
    Private mProgram As Program

    Private mCommState As States

    Private mEcho As Boolean = False
    ''' <summary>
    ''' Upper limit on lines kept in OutputWindow; the BufferedLines setter only accepts 4 to 30000.
    ''' </summary>
    Private mBufferedLines As Integer = 100

    ''' <summary>
    ''' Index into mLines of the history entry shown in InputLine; -1 means none is shown, so the
    ''' next Up starts at the newest entry and the next Down at the oldest.
    ''' </summary>
    Private mCurrent As Integer = -1
    ''' <summary>
    ''' Cap on history entries in mLines; AddLine drops the oldest entry once the cap is reached.
    ''' </summary>
    Private mMaxLines As UInt32 = 50
    Private mLines As New System.Collections.Specialized.StringCollection
#End Region

#Region " Public Properties "
    Public Property Program() As Program
        Get
            Return mProgram
        End Get
        Set(ByVal value As Program)
            ' Returning on the same instance keeps the handlers from being attached twice. Nothing
            ' goes on, so that a control made without a Program shows Error.
            If value Is mProgram AndAlso value IsNot Nothing Then Exit Property
            ' Detach from the previous Program first so its events no longer reach this control.
            If mProgram IsNot Nothing Then
                RemoveHandler mProgram.CommDataReceived, AddressOf CommDataReceived
                RemoveHandler mProgram.CommDataSent, AddressOf CommDataSent
                RemoveHandler mProgram.CommStateChanged, AddressOf CommStateChanged
            End If
            mProgram = value
            If mProgram IsNot Nothing Then
                AddHandler mProgram.CommDataReceived, AddressOf CommDataReceived
                AddHandler mProgram.CommDataSent, AddressOf CommDataSent
                AddHandler mProgram.CommStateChanged, AddressOf CommStateChanged
                ' Take the connection's present state at once rather than waiting for the next
                ' change event.
                SetCommState(mProgram.CommConnectionState)
            Else
                SetCommState(States.Error)
            End If
        End Set
    End Property
    Public Property Echo() As Boolean
        Get
            Return mEcho
        End Get
        Set(ByVal value As Boolean)
            mEcho = value
            ' The menu item names the action a click performs, so it shows the opposite of the
            ' current setting.
            If mEcho Then
                EchoMenuItem.Text = "Echo off"
            Else
                EchoMenuItem.Text = "Echo on"
            End If
        End Set
    End Property
    Public Property BufferedLines() As Integer
        Get
            Return mBufferedLines
        End Get
        Set(ByVal value As Integer)
            ' Accepts 4 to 30000 inclusive; any other value throws and the old value is kept.
            If value > 3 AndAlso value <= 30000 Then
                mBufferedLines = value
            Else
                Throw New ArgumentOutOfRangeException("Val", "Ungültiger Wert für BufferedLines")
            End If
        End Set
    End Property

    <AmbientValue(GetType(Font), Nothing), Category("Appearance"), Description("The font used for terminal in- and output")> Public Property TerminalFont() As Font
        Get
            ' With no font set explicitly, the output window's own font is reported.
            If mTerminalFont Is Nothing Then
                Return OutputWindow.Font
            Else
                Return mTerminalFont
            End If
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' Nothing is stored as is, so ShouldSerializeTerminalFont sees no explicit font, while
            ' both boxes get Lucida Console 9.75 pt.
            mTerminalFont = value
            If value Is Nothing Then
                value = New Font(New FontFamily("Lucida Console"), 9.75!, FontStyle.Regular, GraphicsUnit.Point)
            End If
            OutputWindow.Font = value
            InputLine.Font = value
        End Set
    End Property
    ''' <summary>
    ''' Designer pattern: the font is written to designer code only when set explicitly, and
    ''' ResetTerminalFont returns both boxes to the default font.
    ''' </summary>
    Private Function ShouldSerializeTerminalFont() As Boolean
        Return mTerminalFont IsNot Nothing
    End Function
    Private Sub ResetTerminalFont()
        TerminalFont = Nothing
    End Sub
    Private mTerminalFont As System.Drawing.Font

#End Region

#Region " Private Methods "
    Protected Sub AddLine(ByVal Line As String)
        'Remove an earlier occurrence of Line
        For I As Integer = mLines.Count - 1 To 0 Step -1
            If mLines(I) = Line Then
                mLines.RemoveAt(I)
                Exit For
            End If
        Next

        ' With 50 entries already stored, the oldest at index 0 is removed before the new one is
        ' added, so the count never exceeds mMaxLines.
        If mLines.Count >= mMaxLines Then
            mLines.RemoveAt(0)
        End If

        mLines.Add(Line)
    End Sub
    Protected Function GetLine(ByVal Index As Integer) As String
        ' Out-of-range indices, including -1 on an empty history, yield an empty string, so the
        ' key handlers need no bounds checks.
        If Index >= 0 And Index < mLines.Count Then
            Return mLines(Index)
        Else
            Return ""
        End If
    End Function

    Protected Overridable Sub SetCommState(ByVal State As States)
        ' Only Connected enables InputLine; green marks closed (off) or connected (on), orange the
        ' transitions, and red an error.
        Select Case State
            Case States.Closed
                ToolTip.SetToolTip(Led, "Closed")
                Led.LedColor = LedControl.LedColors.Green
                Led.On = False
                InputLine.Enabled = False
            Case States.Connected
                ToolTip.SetToolTip(Led, "Connected")
                Led.LedColor = LedControl.LedColors.Green
                Led.On = True
                InputLine.Enabled = True
            Case States.Connecting
                ToolTip.SetToolTip(Led, "Connecting")
                Led.LedColor = LedControl.LedColors.Orange
                Led.On = True
                InputLine.Enabled = False
            Case States.Disconnecting
                ToolTip.SetToolTip(Led, "Disconnecting")
                Led.LedColor = LedControl.LedColors.Orange
                Led.On = True
                InputLine.Enabled = False
            Case States.Error
                ToolTip.SetToolTip(Led, "Error")
                Led.LedColor = LedControl.LedColors.Red
                Led.On = True
                InputLine.Enabled = False
            ' Any other States value throws instead of leaving the display unchanged.
            Case Else
                Throw New NotImplementedException("Unbekannter Verbindungsstatus")
        End Select

    End Sub
    Protected Overridable Sub AppendOutput(ByVal Line As String)
        OutputWindow.SuspendLayout()
        Dim L As Integer = OutputWindow.Lines.GetLength(0)
        If L >= mBufferedLines Then
            Dim SourceIndex As Integer = L - mBufferedLines + 1
            Dim DestLength As Integer = mBufferedLines - 2
            Dim NewLines(DestLength) As String
            Array.ConstrainedCopy(OutputWindow.Lines, SourceIndex, NewLines, 0, mBufferedLines - 1)
            OutputWindow.Lines = NewLines
        End If
        OutputWindow.AppendText(Line + vbCrLf)
        OutputWindow.ResumeLayout()
    End Sub


#End Region

#Region " Events "

    Protected Overridable Sub CommStateChanged(ByVal Source As Program, ByVal OldState As Network.ManagedTcp.Client.States, ByVal NewState As Network.ManagedTcp.Client.States)
        ' Program events may come from another thread; BeginInvoke posts the same call with the
        ' same arguments to the UI thread without blocking the sender, and the Else branch then
        ' does the work there.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Program.CommStateChangedDelegate(AddressOf CommStateChanged), New Object() {Source, OldState, NewState})
        Else
            Me.SetCommState(NewState)
        End If
    End Sub
    Protected Overridable Sub CommDataReceived(ByVal Source As EvriVia.S320.Application.Program, ByVal Data As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Program.CommDataReceivedDelegate(AddressOf CommDataReceived), New Object() {Source, Data})
        Else
            AppendOutput(Data)
        End If
    End Sub
    Protected Overridable Sub CommDataSent(ByVal Source As EvriVia.S320.Application.Program, ByVal Data As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Program.CommDataSentDelegate(AddressOf CommDataSent), New Object() {Source, Data})
        Else
            ' Sent text is shown only while Echo is on.
            If Echo Then AppendOutput(Data)
        End If
    End Sub

    Private Sub InputLine_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles InputLine.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                ' Up walks toward older entries: from no selection it starts at the newest, and
                ' past the oldest it wraps back to the newest. With three entries, four presses
                ' show indices 2, 1, 0, 2.
                If mCurrent < 0 Then
                    mCurrent = mLines.Count - 1
                Else
                    mCurrent -= 1
                    If mCurrent < 0 Then mCurrent = mLines.Count - 1
                End If
                InputLine.Text = GetLine(mCurrent)
                InputLine.SelectionStart = InputLine.TextLength
                ' Marking the key handled stops the TextBox from also processing the arrow key.
                e.Handled = True
            Case System.Windows.Forms.Keys.Down
                ' Down walks toward newer entries: from no selection it starts at the oldest, and
                ' past the newest it wraps to index 0.
                If mCurrent < 0 Then
                    mCurrent = 0
                Else
                    mCurrent += 1
                    If mCurrent >= mLines.Count Then mCurrent = 0
                End If
                InputLine.Text = GetLine(mCurrent)
                InputLine.SelectionStart = InputLine.TextLength
                e.Handled = True
        End Select
    End Sub

    Private Sub InputLine_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles InputLine.KeyPress
        Select Case e.KeyChar
            Case ChrW(System.Windows.Forms.Keys.Enter)
                ' Text is sent even when empty, but only non-empty lines enter the history.
                If mProgram IsNot Nothing Then mProgram.CommConnection.Send(InputLine.Text)
                If InputLine.TextLength > 0 Then AddLine(InputLine.Text)
                InputLine.Clear()
                ' Reset so the next Up starts again from the newest entry.
                mCurrent = -1
            Case ChrW(System.Windows.Forms.Keys.Escape)
                'Clear buffered Text:
                InputLine.Text = ""
                mCurrent = -1
            ' Typing any other character leaves the history position, so the next Up or Down
            ' starts again from the newest or oldest end.
            Case Else
                'Erase Current Shown buffered line
                mCurrent = -1
        End Select
    End Sub

    Private Sub EchoMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EchoMenuItem.Click
        Echo = Not Echo
    End Sub



    Public Sub New()
        ' Delegates to New(Nothing), so a control made this way starts with no Program.
        Me.New(Nothing)
    End Sub
    Public Sub New(ByVal P As Program)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' This assignment must follow InitializeComponent, since SetCommState touches Led, ToolTip
        ' and InputLine.
        Program = P
        ' Assigning the current value back runs the setter, so EchoMenuItem's text matches mEcho
        ' from the start.
        Me.Echo = Echo
    End Sub


#End Region

End Class
