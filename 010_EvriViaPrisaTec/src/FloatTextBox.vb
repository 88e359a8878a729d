' Turns a Windows Forms text box into an editor for one Double, with the text and the numeric
' value kept in step. Every text change is checked against a pattern built from the current
' decimal separator and the Digits count. A rejected edit is undone by restoring the last accepted
' text. An accepted edit is parsed into the stored value. The Value setter writes formatted text
' and lets that same text-change path store the number, so shown values are rounded to Digits. An
' optional unit converts to and from SI and can be shown on a linked label.
Imports System.Text.RegularExpressions

'''<summary>
''' Edit control which holds a floating point value
'''</summary>
<System.ComponentModel.DesignerCategory("Code")> _
Public Class FloatTextBox
  Inherits System.Windows.Forms.TextBox
#Region " Fields "
  Private mShowValue As Boolean = True
  Private mDigits As Integer = 2
  ''' <summary>
  ''' Kept equal to "F" followed by mDigits, so the value is formatted with a fixed number of
  ''' decimals.
  ''' </summary>
  Private mFormat As String = "F2"
  Private mRegex As Regex
  ''' <summary>
  ''' Starts as NaN, so the constructor's assignment of 0 differs from it and the first text is
  ''' written.
  ''' </summary>
  Private mValue As Double = Double.NaN
  Private mUnit As New Scientific.Unit(Scientific.Dimensions.NoUnit, 0)
  Private mUnitLabel As Label = Nothing
  ''' <summary>
  ''' Last text that matched the pattern; OnTextChanged puts it back when an edit is rejected.
  ''' </summary>
  Private mOldText As String
#End Region ' Fields »

#Region " Events "
  <System.ComponentModel.Category("Property Changed"), _
    System.ComponentModel.Description("Event raised when value of the Value property changes.")> _
  Public Event ValueChanged As System.EventHandler

  <System.ComponentModel.Description("Event raised when value of the Digits property changes."), _
    System.ComponentModel.Category("Property Changed")> _
  Public Event DigitsChanged As System.EventHandler

  <System.ComponentModel.Description("Event raised when value of the ShowValue property changes."), _
    System.ComponentModel.Category("Property Changed")> _
  Public Event ShowValueChanged As System.EventHandler
#End Region ' Events »

#Region " Properties "
  <System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Description("Determines if a value is displayed or if the field is empty"), _
    System.ComponentModel.Category("Appearance")> _
  Public Property ShowValue() As Boolean
    Get
      Return mShowValue
    End Get
    Set(ByVal value As Boolean)
      ' The flag is set before the text is written. Clearing the text while hidden therefore skips
      ' validation and keeps mValue. Showing again reformats and re-parses it.
      If mShowValue <> value Then
        mShowValue = value
        If mShowValue Then
          MyBase.Text = mValue.ToString(mFormat)
        Else
          MyBase.Text = ""
        End If
        Me.OnShowValueChanged(New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>
  ''' How many trailing digits should we display
  ''' </summary>
  <System.ComponentModel.DefaultValue(2), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("The number of trailing digits to display")> _
  Public Property Digits() As Integer
    Get
      Return mDigits
    End Get
    Set(ByVal value As Integer)
      ' The assert limits Digits to 0 through 20. The pattern is rebuilt before the text is
      ' rewritten, so the new text is checked against the new decimal count.
      If value <> mDigits Then
        Core.Debug.Assert(value >= 0 And value <= 20, "")
        mDigits = value
        mFormat = "F" & mDigits.ToString()
        Me.BuildRegex()
        If Me.ShowValue Then
          MyBase.Text = mValue.ToString(mFormat)
        End If
        Me.OnDigitsChanged(New EventArgs())
      End If
    End Set
  End Property

  <System.ComponentModel.DefaultValue(0.0), _
    System.ComponentModel.Description("The value to be displayed"), _
    System.ComponentModel.Category("Data")> _
  Public Property Value() As Double
    Get
      Return mValue
    End Get
    Set(ByVal value As Double)
      If value <> mValue Then
        ' While shown, only the text is set and OnTextChanged parses it back into mValue. With
        ' Digits 2, assigning 3.14159 writes "3.14" and stores 3.14.
        If Me.ShowValue Then
          MyBase.Text = value.ToString(mFormat)
        Else
          ' While hidden, the value is stored unrounded because no text is written.
          mValue = value
        End If
        Me.OnValueChanged(New EventArgs())
      End If
    End Set
  End Property

  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> _
  Public Property ValueInSI() As Double
    Get
      ' With no unit, the value is treated as already being in SI. Otherwise the conversion is
      ' left to the unit.
      If mUnit Is Nothing Then Return mValue
      Return mUnit.ToSI(mValue)
    End Get
    Set(ByVal value As Double)
      If mUnit Is Nothing Then
        Me.Value = value
      Else
        Me.Value = mUnit.FromSI(value)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Redeclared so the designer's default of Right matches what the constructor sets.
  ''' </summary>
  <System.ComponentModel.DefaultValue(GetType(System.Windows.Forms.HorizontalAlignment), "Right"),
    System.ComponentModel.Category("Appearance"),
    System.ComponentModel.Description("Indicates how the text should be aligned for edit controls")>
  Public Overloads Property TextAlign() As System.Windows.Forms.HorizontalAlignment
    Get
      Return MyBase.TextAlign
    End Get
    Set(ByVal value As System.Windows.Forms.HorizontalAlignment)
      MyBase.TextAlign = value
    End Set
  End Property

  <System.ComponentModel.Category("Data"), _
    System.ComponentModel.DefaultValue(GetType(Scientific.Unit), "NoUnit:-"), _
    System.ComponentModel.Description("Specifies the unit used to convert to and from SI")> _
  Public Property Unit() As Scientific.Unit
    Get
      Return mUnit
    End Get
    Set(ByVal value As Scientific.Unit)
      ' The linked label is kept in step with the unit's name, or emptied when the unit is
      ' Nothing. Setting either property refreshes the label.
      mUnit = value
      If mUnitLabel IsNot Nothing Then _
        mUnitLabel.Text = If(mUnit Is Nothing, "", mUnit.Name)
    End Set
  End Property

  <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(GetType(System.Windows.Forms.Label), "Nothing"), _
    System.ComponentModel.Description("Specifies an optional label that displays the unit")> _
  Public Property UnitLabel() As Label
    Get
      Return mUnitLabel
    End Get
    Set(ByVal value As Label)
      mUnitLabel = value
      If mUnitLabel IsNot Nothing Then _
        mUnitLabel.Text = If(mUnit Is Nothing, "", mUnit.Name)
    End Set
  End Property
#End Region ' Properties »

#Region " Hidden, inherited properties. "
  ''' <summary>
  ''' Read-only redeclaration, so callers typed as FloatTextBox and the designer cannot assign the
  ''' text. The value is set through Value instead.
  ''' </summary>
  <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public Overloads ReadOnly Property Text() As String
    Get
      Return MyBase.Text
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
  System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property CharacterCasing() As System.Windows.Forms.CharacterCasing
    Get
      Return MyBase.CharacterCasing
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
        System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property MaxLength() As Integer
    Get
      Return MyBase.MaxLength
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
  System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property Multiline() As Boolean
    Get
      Return MyBase.Multiline
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
        System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property PasswordChar() As Char
    Get
      Return MyBase.PasswordChar
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property RightToLeft() As System.Windows.Forms.RightToLeft
    Get
      Return MyBase.RightToLeft
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
  System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property ScrollBars() As System.Windows.Forms.ScrollBars
    Get
      Return MyBase.ScrollBars
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
        System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property WordWrap() As Boolean
    Get
      Return MyBase.WordWrap
    End Get
  End Property

  <System.ComponentModel.Browsable(False), _
  System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property UseSystemPasswordChar() As Boolean
    Get
      Return MyBase.UseSystemPasswordChar
    End Get
  End Property
#End Region ' Hidden, inherited properties. »

#Region " methods. "
  ''' <summary>
  ''' Create a regex to check for numbers
  ''' </summary>
  Private Sub BuildRegex()
    Dim sb As New System.Text.StringBuilder()
    ' Every part is optional so half-typed input such as "", "-" or "12." still matches while the
    ' user is typing.
    sb.Append("^[+-]?\d{0,15}")
    If mDigits > 0 Then
      ' The separator comes from the current culture and is escaped because "." is a regex
      ' metacharacter. With Digits 2 and "." this gives ^[+-]?\d{0,15}\.?\d{0,2}$. With Digits 0,
      ' no separator is accepted.
      sb.Append(Regex.Escape(System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
      sb.Append("?\d{0,")
      sb.Append(mDigits.ToString())
      sb.Append("}")
    End If
    sb.Append("$")
    mRegex = New Regex(sb.ToString(), RegexOptions.CultureInvariant Or _
      RegexOptions.Compiled Or RegexOptions.CultureInvariant)
  End Sub

  Protected Overridable Sub OnValueChanged(ByVal E As EventArgs)
    RaiseEvent ValueChanged(Me, E)
  End Sub

  Protected Overridable Sub OnDigitsChanged(ByVal E As EventArgs)
    RaiseEvent DigitsChanged(Me, E)
  End Sub

  Protected Overridable Sub OnShowValueChanged(ByVal E As EventArgs)
    RaiseEvent ShowValueChanged(Me, E)
  End Sub

  Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
    MyBase.OnTextChanged(e)
    ' While the value is hidden, the text is neither validated nor parsed.
    If Not Me.ShowValue Then Exit Sub
    Dim m As Match
    m = mRegex.Match(Me.Text)
    ' The caret position is saved because assigning the text moves it. Restoring the text raises
    ' this handler again, and that run accepts the old text.
    If Not m.Success Then
      Dim selstart As Integer = Me.SelectionStart
      MyBase.Text = mOldText
      Me.SelectionStart = selstart
    Else
      ' Partial entries such as "-" or "" match the pattern but fail to parse, so they count as 0.
      ' Typed edits update mValue here without raising ValueChanged.
      If Not Double.TryParse(Me.Text, mValue) Then
        mValue = 0.0
      End If
      ' Only text that matched the pattern becomes the new fallback.
      mOldText = Me.Text
    End If
  End Sub

  Protected Overrides Sub OnValidated(ByVal e As System.EventArgs)
    MyBase.OnValidated(e)
    ' On leaving the control, the text is rewritten in canonical form, so "3." becomes "3.00" and
    ' "-" becomes "0.00" with Digits 2.
    If Me.ShowValue Then MyBase.Text = mValue.ToString(mFormat)
  End Sub

#End Region ' methods »

#Region " constructor/destructor. "
  Public Sub New()
    MyBase.New()
    Me.TextAlign = Windows.Forms.HorizontalAlignment.Right
    ' The pattern must exist before Value is set, because that assignment raises OnTextChanged,
    ' which uses mRegex.
    Me.BuildRegex()
    Me.Value = 0
    ' The text was already recorded by OnTextChanged; this repeats it once construction is done.
    Me.mOldText = Me.Text
  End Sub
#End Region ' constructor/destructor »

End Class
