''' <summary>
''' Shows a modal dialog in place of the standard message box. Both constructors pass prompt, icon,
''' MsgBoxStyle flags and title to Initialize, which adds the buttons, picks the default button,
''' sets the text alignment and resizes the form to fit the text. The shared icon, font and
''' window-icon properties are read by every dialog built afterwards, so they must be set before a
''' box is constructed. Show creates a box, runs it with ShowDialog, disposes it and returns the
''' DialogResult. AddButton keeps mButtons and mButtonWidth current, so Initialize can then give
''' every button the widest width.
''' </summary>
Public Class MessageBox

  ''' <summary>
  ''' These defaults come from the assembly resources, and GetIcon hands them out by style, so
  ''' replacing one through its property changes every box created afterwards.
  ''' </summary>
  Private Shared mCriticalIcon As System.Drawing.Icon = My.Resources.Critical
  Private Shared mQuestionIcon As System.Drawing.Icon = My.Resources.Question
  Private Shared mExclamationIcon As System.Drawing.Icon = My.Resources.Exclamation
  Private Shared mInformationIcon As System.Drawing.Icon = My.Resources.Information
  Private Shared mStopIcon As System.Drawing.Icon = My.Resources.StopSign
  Private Shared mSuccessIcon As System.Drawing.Icon = My.Resources.Success
  ''' <summary>
  ''' Nothing means no override is set. Boxes without a style icon then keep the form's own icon,
  ''' and buttons and form keep the designer font.
  ''' </summary>
  Private Shared mWindowIcon As System.Drawing.Icon = Nothing
  Private Shared mWindowFont As System.Drawing.Font = Nothing

  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
  Public Shared Property CriticalIcon As System.Drawing.Icon
    Get
      Return mCriticalIcon
    End Get
    Set(ByVal value As System.Drawing.Icon)
      mCriticalIcon = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public Shared Property QuestionIcon As System.Drawing.Icon
    Get
      Return mQuestionIcon
    End Get
    Set(ByVal value As System.Drawing.Icon)
      mQuestionIcon = value
    End Set
  End Property

  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
  Public Shared Property ExclamationIcon As System.Drawing.Icon
    Get
      Return mExclamationIcon
    End Get
    Set(ByVal value As System.Drawing.Icon)
      mExclamationIcon = value
    End Set
  End Property

  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
  Public Shared Property InformationIcon As System.Drawing.Icon
    Get
      Return mInformationIcon
    End Get
    Set(ByVal value As System.Drawing.Icon)
      mInformationIcon = value
    End Set
  End Property

  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
  Public Shared Property StopIcon As System.Drawing.Icon
    Get
      Return mStopIcon
    End Get
    Set(ByVal value As System.Drawing.Icon)
      mStopIcon = value
    End Set
  End Property

  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
  Public Shared Property SuccessIcon As System.Drawing.Icon
    Get
      Return mSuccessIcon
    End Get
    Set(ByVal value As System.Drawing.Icon)
      mSuccessIcon = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public Shared Property WindowIcon As System.Drawing.Icon
    Get
      Return mWindowIcon
    End Get
    Set(ByVal value As System.Drawing.Icon)
      mWindowIcon = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public Shared Property WindowFont As System.Drawing.Font
    Get
      Return mWindowFont
    End Get
    Set(ByVal value As System.Drawing.Font)
      mWindowFont = value
    End Set
  End Property

  ''' <summary>
  ''' The window is brought to the front only when MsgBoxSetForeground was given. mForeground is set
  ''' at the end of Initialize, before the form can be shown.
  ''' </summary>
  Protected Overrides Sub OnShown(ByVal e As EventArgs)
    MyBase.OnShown(e)
    If mForeground Then
      Activate()
    End If
  End Sub

  ''' <summary>
  ''' Num is a zero-based index into mButtons in the order the buttons were added. An index past the
  ''' last button is ignored and leaves no accept button, e.g. DefaultButton3 with OkCancel.
  ''' </summary>
  Private Sub SetAcceptButton(ByVal Num As Integer)
    If mButtons.Count > Num Then
      Dim Btn As Button = mButtons(Num)
      AcceptButton = Btn
      Btn.Select()
    End If
  End Sub

  ''' <summary>
  ''' This expects the button row to already hold its two outer filler columns; each button goes
  ''' into the column just before the last one.
  ''' </summary>
  Public Sub AddButton(ByVal Text As String, ByVal Result As DialogResult)
    Dim Btn As New Button
    If Not WindowFont Is Nothing Then
      Btn.Font = WindowFont
    End If
    Btn.Text = Text
    ' The width is the text width plus the horizontal margin plus 2 pixels, and never less than
    ' 75. For example, text measuring 40 with margins of 3 on each side gives 48, which is raised
    ' to 75.
    Dim w As Integer = TextRenderer.MeasureText(Text, Btn.Font).Width + _
                       Btn.Margin.Horizontal + 2
    If w < 75 Then
      w = 75
    End If
    ' The height fills the button row minus the vertical margin, and anchoring on all four sides
    ' lets the cell stretch the button.
    Btn.Size = New System.Drawing.Size(w, _
                                       ButtonTableLayout.Height - Btn.Margin.Vertical)
    Btn.Location = New System.Drawing.Point(Btn.Margin.Left, Btn.Margin.Top)
    Btn.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or _
                 AnchorStyles.Left Or AnchorStyles.Right
    Btn.DialogResult = Result
    ' A Cancel result becomes the form's CancelButton, so Escape returns Cancel; if several
    ' buttons return Cancel, the last one added wins.
    If Btn.DialogResult = DialogResult.Cancel Then
      CancelButton = Btn
    End If
    ' Starting from two 50% columns, the first button inserts an AutoSize column at index 1 and
    ' goes into it, giving 50%, button, 50%. The next button goes in at index 2, so the buttons
    ' stay in order, centred between the fillers.
    Dim Style As ColumnStyle = New ColumnStyle(SizeType.AutoSize)
    ButtonTableLayout.ColumnStyles.Insert(ButtonTableLayout.ColumnCount - 1, _
                                          Style)
    ButtonTableLayout.Controls.Add(Btn, _
                                   ButtonTableLayout.ColumnCount - 1, _
                                   0)
    ButtonTableLayout.ColumnCount += 1
    mButtons.Add(Btn)
    ' This tracks the widest button so far; Initialize later applies that width to all buttons.
    If (Btn.Width > mButtonWidth) Then
      mButtonWidth = Btn.Width
    End If
  End Sub

  ''' <summary>
  ''' Called once from each constructor. Layout is suspended until the end so that the many size
  ''' changes below are applied together.
  ''' </summary>
  Protected Sub Initialize(ByVal Prompt As Object, _
                           ByVal Icon As System.Drawing.Icon, _
                           ByVal Buttons As MsgBoxStyle, _
                           ByVal Title As Object)
    InitializeComponent()
    SuspendLayout()
    If Not WindowFont Is Nothing Then
      Font = WindowFont
    End If
    ' A Nothing title falls back to the application's product name; any other object is shown
    ' through ToString.
    If Not Title Is Nothing Then
      Text = Title.ToString
    Else
      Text = My.Application.Info.ProductName
    End If

    With ButtonTableLayout.ColumnStyles
      .Clear()
      .Add(New ColumnStyle(SizeType.Percent, 50.0))
      .Add(New ColumnStyle(SizeType.Percent, 50.0))
    End With
    ButtonTableLayout.ColumnCount = 2
    ' The low four bits choose the button set, and a value without a case here adds no buttons.
    Select Case Buttons And &HF
      Case MsgBoxStyle.AbortRetryIgnore
        AddButton("Abbrechen", DialogResult.Abort)
        AddButton("Wiederholen", DialogResult.Retry)
        AddButton("Ignorieren", DialogResult.Ignore)
      Case MsgBoxStyle.OkCancel
        AddButton("Ok", DialogResult.OK)
        AddButton("Abbrechen", DialogResult.Cancel)
      Case MsgBoxStyle.YesNo
        AddButton("Ja", DialogResult.Yes)
        AddButton("Nein", DialogResult.No)
      Case MsgBoxStyle.YesNoCancel
        AddButton("Ja", DialogResult.Yes)
        AddButton("Nein", DialogResult.No)
        AddButton("Abbrechen", DialogResult.Cancel)
      Case MsgBoxStyle.OkOnly
        AddButton("Ok", DialogResult.OK)
    End Select

    ' With an icon, the picture column is sized to the bitmap plus padding and 6 pixels, and the
    ' icon also becomes the window icon. Without one, the first column collapses to zero width,
    ' and WindowIcon is used if it is set.
    If Not Icon Is Nothing Then
      With PictureBox
        .Image = Icon.ToBitmap()
        .Width = .Image.Width + .Padding.Horizontal + 6
      End With
      Me.Icon = Icon
    Else
      PictureBox.Hide()
      MainTableLayoutPanel.ColumnStyles(0).SizeType = SizeType.Absolute
      MainTableLayoutPanel.ColumnStyles(0).Width = 0
      If Not WindowIcon Is Nothing Then
        Me.Icon = WindowIcon
      End If
    End If

    ' Bits &HF00 choose the default button: 0 gives the first, &H100 the second and DefaultButton3
    ' the third.
    Select Case Buttons And &HF00
      Case 0
        SetAcceptButton(0)
      Case &H100
        SetAcceptButton(1)
      Case MsgBoxStyle.DefaultButton3
        SetAcceptButton(2)
    End Select

    Dim Btn As Button
    ' This must run after all buttons exist, so that mButtonWidth already holds the widest width.
    For Each Btn In mButtons
      Btn.Width = mButtonWidth
    Next

    ' The masked value converts to Boolean, so any nonzero result counts as the flag being set.
    If Buttons And MsgBoxStyle.MsgBoxRight Then
      TextBox.TextAlign = HorizontalAlignment.Right
    End If
    If Buttons And MsgBoxStyle.MsgBoxRtlReading Then
      TextBox.RightToLeft = RightToLeft.Yes
    End If
    ' Without WordWrap the text keeps its unwrapped lines, and the form grows by however much the
    ' text's preferred size exceeds the box in each direction.
    If (Buttons And MsgBoxStyle.WordWrap) = 0 Then
      TextBox.WordWrap = False
      TextBox.Text = Prompt.ToString
      Dim Size As System.Drawing.Size = TextBox.PreferredSize
      If Size.Width > TextBox.Width Then
        ' The form grows by the overflow, e.g. a preferred width of 500 against a 333-wide box
        ' adds 167; past a MaximumSize that is set (0 is none) a scrollbar is used instead.
        Dim w As Integer = Width + Size.Width - TextBox.Width
        If MaximumSize.Width > 0 AndAlso w > MaximumSize.Width Then
          TextBox.ScrollBars = TextBox.ScrollBars Or ScrollBars.Horizontal
          Width = MaximumSize.Width
        Else
          Width = w
        End If
      End If
      ' Height follows the same rule as width, switching to a vertical scrollbar past a
      ' MaximumSize height that is set.
      If Size.Height > TextBox.Height Then
        Dim h As Integer = Height + Size.Height - TextBox.Height
        If MaximumSize.Height > 0 AndAlso h > MaximumSize.Height Then
          TextBox.ScrollBars = TextBox.ScrollBars Or ScrollBars.Vertical
          Height = MaximumSize.Height
        Else
          Height = h
        End If
      End If
    Else
      TextBox.WordWrap = True
      TextBox.Text = Prompt.ToString
      ' This estimates the wrapped line count as one per text line plus one spare, with extra
      ' lines added below for each line wider than the box.
      Dim Num As Integer = TextBox.Lines.Length + 1
      Dim Line As String

      For Each Line In TextBox.Lines
        Dim w As Integer = TextRenderer.MeasureText(Line, TextBox.Font).Width
        ' A line too wide for the box gets 30 pixels of slack and adds its width divided by the
        ' box width. For example, a 700-pixel line in a 333-wide box adds 730 \ 333 = 2 lines.
        If w > TextBox.Width Then
          w += 30
          Num += w \ TextBox.Width
        End If
      Next
      ' More than 35 estimated lines are capped at 35, and a vertical scrollbar is added.
      If Num > 35 Then
        TextBox.ScrollBars = TextBox.ScrollBars Or ScrollBars.Vertical
        Num = 35
      End If

      ' The needed height is PreferredHeight per line times the line count; the form only grows
      ' here and never shrinks.
      Dim h As Integer = TextBox.PreferredHeight * Num
      If h > TextBox.Height Then
        Height += (h - TextBox.Height)
      End If
    End If

    ' Stored for OnShown, which runs after Initialize has returned.
    mForeground = Not (Buttons And MsgBoxStyle.MsgBoxSetForeground) = 0
    ResumeLayout()
  End Sub

  ''' <summary>
  ''' Bits &amp;HF0 pick the icon from the shared properties, so later changes to those properties
  ''' take effect here. A style with no matching bits gives Nothing, and Initialize then hides the
  ''' picture.
  ''' </summary>
  Public Shared Function GetIcon(ByVal Style As MsgBoxStyle) As System.Drawing.Icon
    Select Case Style And &HF0
      Case MsgBoxStyle.Critical
        Return CriticalIcon
      Case MsgBoxStyle.Question
        Return QuestionIcon
      Case MsgBoxStyle.Exclamation
        Return ExclamationIcon
      Case MsgBoxStyle.Information
        Return InformationIcon
      Case MsgBoxStyle.Hand
        Return StopIcon
      Case MsgBoxStyle.Success
        Return SuccessIcon
      Case Else
        Return Nothing
    End Select
  End Function

  Public Shared Function Show(ByVal Prompt As Object, _
                              Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                              Optional ByVal Title As Object = Nothing) As System.Windows.Forms.DialogResult
    Dim Box As New MessageBox(Prompt, Buttons, Title)
    ' The return value is assigned before Dispose, so the box is released before Show returns its
    ' DialogResult.
    Show = Box.ShowDialog()
    Box.Dispose()
  End Function

  Public Shared Function Show(ByVal Prompt As Object, _
                              ByVal Icon As System.Drawing.Icon, _
                              Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                              Optional ByVal Title As Object = Nothing) As System.Windows.Forms.DialogResult
    Dim Box As New MessageBox(Prompt, Icon, Buttons, Title)
    Show = Box.ShowDialog()
    Box.Dispose()
  End Function

  Public Sub New(ByVal Prompt As Object, _
                 Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                 Optional ByVal Title As Object = Nothing)
    ' The icon is derived from the icon bits of the same Buttons style through GetIcon.
    Initialize(Prompt, GetIcon(Buttons), Buttons, Title)
  End Sub

  Public Sub New(ByVal Prompt As Object, _
                 ByVal Icon As System.Drawing.Icon, _
                 Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                 Optional ByVal Title As Object = Nothing)
    Initialize(Prompt, Icon, Buttons, Title)
  End Sub

  ''' <summary>
  ''' Holds the buttons in the order added. SetAcceptButton indexes into this list, and Initialize
  ''' widens every entry to mButtonWidth.
  ''' </summary>
  Protected mButtons As Collections.ObjectModel.Collection(Of Button) _
    = New Collections.ObjectModel.Collection(Of Button)
  Protected mButtonWidth As Integer = 0
  Protected mForeground As Boolean = False

End Class
