' A read-only, right-aligned text box that shows the current value of a ReadParam reading and
' updates itself whenever that reading raises DataChanged. Assigning ReadParam moves the event
' subscription from the old reading to the new one and renders at once. DataChanged either shows
' the error code in the error colours, or converts the SI value into the display unit and formats
' it with a fixed number of decimals. The unit and the digit count fall back to the reading's own
' when they are not set on the control. Many inherited TextBox properties are shadowed as
' read-only and hidden from the designer, and Dispose drops the event subscription.
Imports EvriVia.S320.Application
Imports EvriVia.Scientific


''' <summary>
''' Makes the project open this class in the code editor rather than on a design surface.
''' </summary>
<System.ComponentModel.DesignerCategory("Code")> _
Public Class ReadParamDisplay
    Inherits TextBox

#Region "Properties"

    ''' <summary>
    ''' The reading currently subscribed to. While it is Nothing, nothing updates Text, so the last
    ''' rendered text stays.
    ''' </summary>
    Private mReadParam As EvriVia.S320.Application.ReadParam
    ''' <summary>
    ''' Hidden from the designer and not serialized, so it can only be assigned in code or through
    ''' the constructor.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Property ReadParam() As EvriVia.S320.Application.ReadParam
        Get
            Return mReadParam
        End Get
        Set(ByVal Val As EvriVia.S320.Application.ReadParam)
            ' Assigning the same instance again returns early, so the handler is never attached
            ' twice, which would render twice per change.
            If mReadParam Is Val Then Return
            If Not mReadParam Is Nothing Then
                ' The old reading is unsubscribed first, so it no longer writes into this control
                ' and its delegate list stops referencing it.
                RemoveHandler mReadParam.DataChanged, AddressOf DataChanged
            End If
            mReadParam = Val
            If Not mReadParam Is Nothing Then
                AddHandler mReadParam.DataChanged, AddressOf DataChanged
                ' Renders immediately, so Text matches the new reading without waiting for its
                ' next change. Assigning Nothing leaves Text as it was.
                DataChanged(mReadParam)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Explicit display unit. When it is Nothing, the unit of the reading is used.
    ''' </summary>
    Private mUnit As EvriVia.Scientific.Unit = Nothing
    <System.ComponentModel.Category("Aussehen"), _
     System.ComponentModel.DefaultValue(GetType(EvriVia.Scientific.Unit), "Nothing"), _
     System.ComponentModel.Description("Einheit, in der der Wert dargestellt wird")> _
    Public Overloads Property Unit() As EvriVia.Scientific.Unit
        Get
            ' Resolution order is the explicit unit, then the reading's unit, then Nothing. With
            ' Nothing, DataChanged shows the raw SI value and never appends a unit name.
            If Not mUnit Is Nothing Then Return mUnit

            If Not mReadParam Is Nothing Then Return mReadParam.Unit
            Return Nothing
        End Get
        Set(ByVal Val As EvriVia.Scientific.Unit)
            ' Does not re-render; the new unit takes effect at the next DataChanged.
            mUnit = Val
        End Set
    End Property

    ''' <summary>
    ''' Only has an effect when a unit resolves. It also waits for the next DataChanged.
    ''' </summary>
    Private mShowUnit As Boolean = False
    <System.ComponentModel.Description("Gibt an, ob die Einheit zum Zahlenwert angezeigt werden soll"), _
     System.ComponentModel.DefaultValue(GetType(Boolean), "False"), _
     System.ComponentModel.Category("Aussehen")> _
    Public Property ShowUnit() As Boolean
        Get
            Return mShowUnit
        End Get
        Set(ByVal Val As Boolean)
            mShowUnit = Val
        End Set
    End Property

    ''' <summary>
    ''' -1 means the decimal count is taken from the reading's Digits at render time.
    ''' </summary>
    Private mDigits As Integer = -1
    <System.ComponentModel.Description("Anzahl Nachkommastellen. Wenn Wert < 0 wird Anzahl aus Read-Parameter übernommen"), _
     System.ComponentModel.DefaultValue(GetType(Integer), "-1"), _
     System.ComponentModel.Category("Aussehen")> _
    Public Property Digits() As Integer
        Get
            Return mDigits
        End Get
        Set(ByVal Val As Integer)
            ' Only -1 through 6 are accepted. DataChanged treats every negative value as "use the
            ' reading's digits", but only -1 can get here.
            If (Val < -1) OrElse (Val > 6) Then Throw New ArgumentOutOfRangeException("Val", "Wert muss zwischen -1 und 6 liegen")
            mDigits = Val
        End Set
    End Property

    ''' <summary>
    ''' Redeclared only to attach a Right default, which matches what the constructor sets, so the
    ''' designer does not serialize Right as a change.
    ''' </summary>
    <System.ComponentModel.Description("Indicates how the text should be aligned for edit controls"), _
     System.ComponentModel.DefaultValue(GetType(System.Windows.Forms.HorizontalAlignment), "Right"), _
     System.ComponentModel.Category("Appearance")> _
    Public Overloads Property TextAlign() As System.Windows.Forms.HorizontalAlignment
        Get
            Return MyBase.TextAlign
        End Get
        Set(ByVal Val As System.Windows.Forms.HorizontalAlignment)
            MyBase.TextAlign = Val
        End Set
    End Property

    ''' <summary>
    ''' The Standard colours are applied when ErrorMode is cleared. Changing them does not recolour
    ''' the control until ErrorMode is assigned again.
    ''' </summary>
    Private mStandardForeColor As Color = Color.FromKnownColor(KnownColor.WindowText)
    <System.ComponentModel.DefaultValue(GetType(Color), "WindowText"), _
     System.ComponentModel.Description("Vordergrundfarbe bei normalem Wert"), _
     System.ComponentModel.Category("Aussehen")> _
    Public Property StandardForeColor() As Color
        Get
            Return mStandardForeColor
        End Get
        Set(ByVal Val As Color)
            mStandardForeColor = Val
        End Set
    End Property

    Private mStandardBackColor As Color = Color.FromKnownColor(KnownColor.Control)
    <System.ComponentModel.DefaultValue(GetType(Color), "Control"), _
     System.ComponentModel.Description("Hintergrundfarbe bei normalem Wert"), _
     System.ComponentModel.Category("Aussehen")> _
     Public Property StandardBackColor() As Color
        Get
            Return mStandardBackColor
        End Get
        Set(ByVal Val As Color)
            mStandardBackColor = Val
        End Set
    End Property

    ''' <summary>
    ''' The Error colours are applied when ErrorMode is set, under the same rule as the Standard
    ''' colours.
    ''' </summary>
    Private mErrorForeColor As Color = Color.FromKnownColor(KnownColor.WindowText)
    <System.ComponentModel.DefaultValue(GetType(Color), "WindowText"), _
     System.ComponentModel.Description("Vordergrundfarbe bei fehlerbehaftetem Wert"), _
     System.ComponentModel.Category("Aussehen")> _
    Public Property ErrorForeColor() As Color
        Get
            Return mErrorForeColor
        End Get
        Set(ByVal Val As Color)
            mErrorForeColor = Val
        End Set
    End Property

    Private mErrorBackColor As Color = Color.LightCoral
    <System.ComponentModel.DefaultValue(GetType(Color), "LightCoral"), _
     System.ComponentModel.Description("Hintergrundfarbe bei fehlerbehaftetem Wert"), _
     System.ComponentModel.Category("Aussehen")> _
    Public Property ErrorBackColor() As Color
        Get
            Return mErrorBackColor
        End Get
        Set(ByVal Val As Color)
            mErrorBackColor = Val
        End Set
    End Property

    ''' <summary>
    ''' True while the last rendered reading carried an error code.
    ''' </summary>
    Private mErrorMode As Boolean = False
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ErrorMode() As Boolean
        Get
            Return mErrorMode
        End Get
        Set(ByVal Val As Boolean)
            ' Colours are reapplied on every assignment, even an unchanged one, so this is also
            ' how edited colour properties become visible. It writes through MyBase because
            ' ForeColor and BackColor are shadowed read-only below.
            mErrorMode = Val
            If mErrorMode Then
                MyBase.ForeColor = ErrorForeColor
                MyBase.BackColor = ErrorBackColor
            Else
                MyBase.ForeColor = StandardForeColor
                MyBase.BackColor = StandardBackColor
            End If
        End Set
    End Property

    ' Versteckte und nicht änderbare Eigenschaften
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property AcceptsReturn() As Boolean
        Get
            ' Shadows hides the base setter only when the control is reached through this type.
            ' Code holding it as a TextBox, or using MyBase, can still change these values.
            Return MyBase.AcceptsReturn
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property AcceptsTab() As Boolean
        Get
            Return MyBase.AcceptsTab
        End Get
    End Property


    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property AutoCompleteMode() As System.Windows.Forms.AutoCompleteMode
        Get
            Return MyBase.AutoCompleteMode
        End Get
    End Property


    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property AutoCompleteSource() As System.Windows.Forms.AutoCompleteSource
        Get
            Return MyBase.AutoCompleteSource
        End Get
    End Property

    ''' <summary>
    ''' Background colour is driven solely by ErrorMode and the Standard/Error colour properties.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
    End Property


    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property CharacterCasing() As System.Windows.Forms.CharacterCasing
        Get
            Return MyBase.CharacterCasing
        End Get
    End Property

    ''' <summary>
    ''' Foreground colour is driven the same way as BackColor.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property MaxLength() As Integer
        Get
            Return MyBase.MaxLength
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property Multiline() As Boolean
        Get
            Return MyBase.Multiline
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property PasswordChar() As Char
        Get
            Return MyBase.PasswordChar
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property [ReadOnly]() As Boolean
        Get
            ' Forced True in the constructor, so the user cannot edit the displayed value.
            Return MyBase.ReadOnly
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
            Return MyBase.RightToLeft
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property ScrollBars() As System.Windows.Forms.ScrollBars
        Get
            Return MyBase.ScrollBars
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property TabStop() As Boolean
        Get
            ' Forced False in the constructor, so tabbing skips this display.
            Return MyBase.TabStop
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property WordWrap() As Boolean
        Get
            Return MyBase.WordWrap
        End Get
    End Property
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Shadows ReadOnly Property UseSystemPasswordChar() As Boolean
        Get
            Return MyBase.UseSystemPasswordChar()
        End Get
    End Property

#End Region

#Region "Routinen"

    ''' <summary>
    ''' Handler for the reading's DataChanged event; it is also called directly when a reading is
    ''' assigned. The reading may raise the event on a non-UI thread.
    ''' </summary>
    Protected Sub DataChanged(ByVal P As ReadParam)
        If InvokeRequired Then
            ' BeginInvoke re-queues the same call on the UI thread without blocking the raising
            ' thread. P's values are read only when the queued call runs, so they show the
            ' reading's state at that moment.
            BeginInvoke(New ReadParam.DataChangedDelegate(AddressOf DataChanged), New Object() {P})
            Return
        End If
        ' Any code other than EOK switches to the error colours before the text is written.
        ErrorMode = (P.ErrCode <> ReadParamError.EOK)
        Dim Res As String
        If ErrorMode Then
            ' The text shows the name of the error code instead of a number.
            Res = P.ErrCode.ToString
        Else
            Dim V As Double = P.Value
            Dim U As EvriVia.Scientific.Unit = Unit
            ' The value is taken to be in SI units and is converted only when a display unit
            ' resolves.
            If Not U Is Nothing Then V = U.FromSI(V)
            Dim Digits As Integer = mDigits
            ' This local hides the Digits property. A negative setting falls back to the reading's
            ' digit count.
            If Digits < 0 Then Digits = P.Digits
            ' The format uses the current culture. For example, with V = 3.14159 and Digits = 2,
            ' "F2" gives "3.14", and with ShowUnit and a unit named "bar" the text becomes "3.14
            ' bar".
            Res = V.ToString("F" + Digits.ToString)
            If mShowUnit AndAlso Not U Is Nothing Then Res = Res & " " & U.Name
        End If
        Text = Res
    End Sub

    ''' <summary>
    ''' Removes the handler so the reading no longer keeps this control alive or calls into it after
    ''' disposal. Finally makes sure base disposal runs even if the removal throws.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing Then
                If Not mReadParam Is Nothing Then RemoveHandler mReadParam.DataChanged, AddressOf DataChanged
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

#End Region

#Region "Konstruktion"

    Public Sub New()
        ' The parameterless form, used by the designer, starts with no reading.
        MyClass.New(Nothing)
    End Sub

    Public Sub New(ByVal ReadParam As EvriVia.S320.Application.ReadParam)
        MyBase.New()
        ' ErrorMode comes first, so that the ReadParam set below can show its error. A reading
        ' passed here is subscribed and its current value written to Text during construction.
        ErrorMode = False
        Me.ReadParam = ReadParam
        ' The base properties are written directly because the shadowed versions above have no
        ' setter.
        MyBase.AcceptsReturn = False
        MyBase.AcceptsTab = False
        MyBase.ReadOnly = True
        MyBase.TabStop = False
        ' Right matches the DefaultValue declared on TextAlign.
        MyBase.TextAlign = HorizontalAlignment.Right
    End Sub

#End Region

End Class
