' Draws one axis of a coordinate system with its label, unit, grid lines, grid labels and markers,
' and maps axis values to drawing positions. The abstract Axis keeps its range in SI units and
' converts through its Unit only in Min, Max and Range. XAxis and YAxis supply the geometry by
' overriding the Draw hooks and AbsPos. Appearance setters call ForceRedraw, which passes the
' request up to the owning CoordinateSystem. Fonts and colours left unset fall back to the owner's
' values. Draw and AbsPos need an owner that itself has a Diagram, because they read the drawing
' area from it.
Imports System.Windows.Forms
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports EvriVia.PrisaTec.Diagram
Imports EvriVia.Scientific
Imports EvriVia.Scientific.Dimension

Namespace Diagram
	''' <summary>
	''' Base for both axes: it holds the state and runs the fixed drawing order in Draw, while each
	''' subclass decides where each element goes.
	''' </summary>
	<DesignTimeVisible(false)> _
	<DesignerCategory("Code")> _
	Public MustInherit Class Axis
		Inherits Component

		#Region "Fields"

		Private mHidden As Boolean = false								' Ist die Achse sichtbar?
		''' <summary>
		''' Range limits in SI units; with the default 0..1, RelPos returns its input unchanged.
		''' </summary>
		Protected mMinSI As Double = 0										' Minimalwert
		Protected mMaxSI As Double = 1										' Maximalwert
		''' <summary>
		''' The Unit setter rejects Nothing, so every conversion through this field has a unit to
		''' work with.
		''' </summary>
		Private mUnit As Unit = NoUnit.Unit(0)						' Einheit
		''' <summary>
		''' Number of equal intervals the range is split into; Draw skips grid lines and grid labels
		''' when it is zero or less.
		''' </summary>
		Protected mDivs As Integer = 10										' Anzahl Hilfslinien
		''' <summary>
		''' Texts for the interval boundaries, with index 0 at the minimum; an empty string leaves a
		''' boundary unlabelled.
		''' </summary>
		Protected mDivLabels As Collection(Of String) = New Collection(Of String)
		Protected mLabel As String = "Label"							' Achsenbeschriftung
		Protected mLabelFont As Font = Nothing						' Schriftart der Achsenbeschriftung
		Protected mLabelColor As Color = Color.Empty			' Farbe der Achsenbeschriftung
		Protected mShowUnit As Boolean = true							' [ms] anzeigen?
		Protected mAxisColor As Color = Color.Empty				' Farbe der Achse
		Protected mDivColor As Color = Color.Empty				' Farbe der Hilfslinien

		''' <summary>
		''' Length of the arrowhead strokes; values below 1 switch the arrowhead off.
		''' </summary>
		Protected mArrowSize As Single = 3								' Größe der Achsenpfeile
		Protected mOwner As CoordinateSystem							' Referenz auf das besitzende KKS
		''' <summary>
		''' Markers add themselves here through their Owner setter; Draw walks this list last.
		''' </summary>
		Protected mMarkerList As AxisMarkerList = New AxisMarkerList	' Die Liste der Marker

		#End Region

		#Region "Properties"

		''' <summary>
		''' Only stores the reference; unlike the Owner setters of markers and coordinate systems,
		''' it updates no list.
		''' </summary>
		<Category("Achse")> _
		<Description("The coordinate system that contains this axis")> _
		<DefaultValue(GetType(CoordinateSystem), "Nothing")> _
		Public Property Owner As CoordinateSystem
			Get
				Return mOwner
			End Get
			Set( value As CoordinateSystem)
				mOwner = value
			End Set
		End Property

		<Category("Verhalten")> _
		<Description("Disable or enable the axis display")> _
		<DefaultValue(false)> _
		Public Property Hidden As Boolean
			Get
				Return mHidden
			End Get
			Set (Value As Boolean)
				mHidden = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' Shown in the axis unit but not serialized; the value is saved through MinSI. For
		''' example, with a unit whose ToSI multiplies by 1000, setting Min to 2 stores 2000.
		''' </summary>
		<Category("Achse")> _
		<Description("The minimum coordinate")> _
		<DefaultValue(0.0)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Min As Double
			Get
				Return mUnit.FromSI(mMinSI)
			End Get
			Set (Value As Double)
				MinSI = mUnit.ToSI(Value)
			End Set
		End Property

		<Category("Achse")> _
		<Description("The maximum coordinate")> _
		<DefaultValue(1.0)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Max As Double
			Get
				Return mUnit.FromSI(mMaxSI)
			End Get
			Set (Value As Double)
				MaxSI = mUnit.ToSI(Value)
			End Set
		End Property

		''' <summary>
		''' Raw SI limit used by IsInRange, RelPos and the grid; a redraw is requested only when the
		''' value actually changes.
		''' </summary>
		<Browsable(false)> _
		<DefaultValue(0.0)> _
		Public Property MinSI As Double
			Get
				Return mMinSI
			End Get
			Set (Value As Double)
				if (mMinSI <> Value)
					mMinSI = Value
					ForceRedraw
				End If
			End Set
		End Property

		<Browsable(false)> _
		<DefaultValue(1.0)> _
		Public Property MaxSI As Double
			Get
				Return mMaxSI
			End Get
			Set (Value As Double)
				if (mMaxSI <> Value)
						mMaxSI = Value
						ForceRedraw
				End If
			End Set
		End Property

    ''' <summary>
    ''' Changing the unit leaves MinSI and MaxSI untouched, so the same physical range is shown in
    ''' the new unit and Min and Max read differently.
    ''' </summary>
    <Category("Achse")> _
    <Description("The unit used for the axis")> _
    Public Property Unit As Unit
			Get
				Return mUnit
			End Get
			Set (Value As Unit)
				if (Value is Nothing)
					throw new ArgumentNullException("Unit")
				End If
				mUnit = Value
				ForceRedraw
			End Set
		End Property

		<Description("Number of helper lines")> _
		<Category("Aussehen")> _
		<DefaultValue(10)> _
		Public Property Divs As Integer
			Get
				Return mDivs
			End Get
			Set (Value As Integer)
				if (mDivs <> Value) Then
					mDivs = Value
					ForceRedraw
				End If
			End Set
		End Property

		''' <summary>
		''' Assigning a new collection triggers a redraw, but edits to the returned collection
		''' itself do not request one.
		''' </summary>
		<Description("Labels of the helper lines")> _
		<NotifyParentProperty(True)> _
		<Category("Aussehen")> _
		Public Property DivLabels As Collection(Of String)
			Get
				Return mDivLabels
			End Get
			Set (Value As Collection(Of String))
				if (Value is Nothing)
					throw new ArgumentNullException("DivLabels")
				End If
				mDivLabels = Value
				ForceRedraw
			End Set
		End Property

		<Description("The axis label text")> _
		<Category("Achse")> _
		<DefaultValue("Label")> _
		Public Property Label As String
			Get
				Return mLabel
			End Get
			Set (Value As String)
				If mLabel <> Value
					mLabel = Value
					ForceRedraw
				End If
			End Set
		End Property

		''' <summary>
		''' Ambient: an unset font resolves to the owner's LabelFont, and without an owner to the
		''' system dialog font; ResetLabelFont sets the field back to Nothing to restore that
		''' fallback.
		''' </summary>
		<Description("The font used to draw the axis label")> _
		<Category("Beschriftung")> _
		<AmbientValue(GetType(Font), Nothing)> _
		Public Property LabelFont As Font
			Get
				If mLabelFont Is Nothing Then
					If mOwner is Nothing Then
						Return Drawing.SystemFonts.DialogFont
					Else
						Return mOwner.LabelFont
					End If
				Else
					Return mLabelFont
				End If
			End Get
			Set (Value As Font)
				mLabelFont = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' Empty means inherit: the owner's LabelColor is returned, or Color.Empty when there is no
		''' owner.
		''' </summary>
		<Description("The color of the axis labels")> _
		<Category("Aussehen")> _
		<AmbientValue(GetType(Color), "Empty")> _
		Public Property LabelColor As Color
			Get
				If mLabelColor.IsEmpty Then
					If mOwner is Nothing Then
						Return Color.Empty
					Else
						Return mOwner.LabelColor
					End If
				Else
					Return mLabelColor
				End If
			End Get
			Set (Value As Color)
				mLabelColor = Value
				ForceRedraw
			End Set
		End Property

		<DefaultValue(true)> _
		<Category("Aussehen")> _
		<Description("Show the unit together with the axis label?")> _
		Public Property ShowUnit As Boolean
			Get
				Return mShowUnit
			End Get
			Set (Value As Boolean)
				mShowUnit = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' Inherits the owner's AxisColor while empty, in the same way as LabelColor.
		''' </summary>
		<Description("The color of the axis")> _
		<Category("Aussehen")> _
		<AmbientValue(GetType(Color), "Empty")> _
		Public Property AxisColor As Color
			Get
				If mAxisColor.IsEmpty Then
					If mOwner is Nothing Then
						Return Color.Empty
					Else
						Return mOwner.AxisColor
					End If
				Else
					Return mAxisColor
				End If
			End Get
			Set (Value As Color)
				mAxisColor = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' Inherits the owner's DivColor while empty; Draw uses it for the grid pen.
		''' </summary>
		<Description("The color of the divider lines")> _
		<Category("Aussehen")> _
		<AmbientValue(GetType(Color), "Empty")> _
		Public Property DivColor As Color
			Get
				If mDivColor.IsEmpty Then
					If mOwner is Nothing Then
						Return Color.Empty
					Else
						Return mOwner.DivColor
					End If
				Else
					Return mDivColor
				End If
			End Get
			Set (Value As Color)
				mDivColor = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' Difference of the two converted limits rather than FromSI(RangeSI), so for a unit with
		''' an offset in its conversion the two can differ.
		''' </summary>
		<Category("Achse")> _
		<Description("The coordinate range")> _
		Public ReadOnly Property Range As Double
			Get
				Return mUnit.FromSI(mMaxSI) - mUnit.FromSI(mMinSI)
			End Get
		End Property

		<Browsable(false)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property RangeSI As Double
			Get
				Return mMaxSI - mMinSI
			End Get
		End Property

		''' <summary>
		''' Wraps the unit name in square brackets, so a unit named m gives [m]; subclasses can
		''' override the format.
		''' </summary>
		<Browsable(false)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Protected Overridable ReadOnly Property UnitName As String
			Get
				Return "[" & Unit.Name & "]"
			End Get
		End Property

		''' <summary>
		''' Replacing the list neither moves the markers nor changes their Owner.
		''' </summary>
		Public Property MarkerList As AxisMarkerList
			Get
				Return mMarkerList
			End Get
			Set
				mMarkerList = value
			End Set
		End Property

		#End Region

		#Region "Property-Serializers"

		''' <summary>
		''' The designer finds ShouldSerializeX and ResetX pairs by name; they keep unset ambient
		''' values out of the saved code and let the property grid reset them to inherit.
		''' </summary>
		Private Function ShouldSerializeDivLabels As Boolean
			Return mDivLabels.Count > 0
		End Function

		Private Sub ResetDivLabels
			mDivLabels.Clear
		End Sub

		Private Function ShouldSerializeLabelFont As Boolean
			Return mLabelFont IsNot Nothing
		End Function

		Private Sub ResetLabelFont
			LabelFont = Nothing
		End Sub

		Private Function ShouldSerializeLabelColor As Boolean
			Return mLabelColor <> Color.Empty
		End Function

		Private Sub ResetLabelColor
			LabelColor = Color.Empty
		End Sub

		Private Function ShouldSerializeAxisColor As Boolean
			Return mAxisColor <> Color.Empty
		End Function

		Private Sub ResetAxisColor
			AxisColor = Color.Empty
		End Sub

		Private Function ShouldSerializeDivColor As Boolean
			Return mDivColor <> Color.Empty
		End Function

		Private Sub ResetDivColor
			DivColor = Color.Empty
		End Sub

		''' <summary>
		''' The default is the dimensionless unit number 0, matching the field initializer and
		''' ResetUnit; any other unit is saved.
		''' </summary>
		Private Function ShouldSerializeUnit As Boolean
			Return Not (mUnit.Dimension = Dimensions.NoUnit AndAlso mUnit.Number = 0)
		End Function

		Private Sub ResetUnit
			Unit = NoUnit.Unit(0)
		End Sub

		#End Region

		#Region "Methods"

		''' <summary>
		''' Only drops the owner reference; the axis is not removed from anywhere.
		''' </summary>
		Protected Overrides Sub Dispose(disposing As Boolean)
			Owner = Nothing
			MyBase.Dispose(disposing)
		End Sub

		''' <summary>
		''' Does nothing while the axis has no owner, so changes made before attaching show only at
		''' the next draw.
		''' </summary>
		Friend Sub ForceRedraw
			If mOwner IsNot Nothing Then
				mOwner.ForceRedraw
			End If
		End Sub

		''' <summary>
		''' The order matters: label and grid first, then the axis line over the grid, and visible
		''' markers last so that they sit on top. The label brush is shared with the grid labels and
		''' disposed afterwards, and each pen is disposed after its one use.
		''' </summary>
		Public Overridable Sub Draw
			' If empty just return
			If mHidden Then Return
			If mOwner is Nothing Then Return

			' Get owner and drawing region
			Dim D As Diagram = mOwner.Owner
			Dim DrawingArea As AreaF = D.DrawingArea

			' Draw the axis label
			Dim T As New SolidBrush(LabelColor)
			DrawLabel(D, DrawingArea, T)

			' Draw the divider lines
			If (mDivs > 0)
				Dim P As New Pen(DivColor)
				DrawDivs(D, DrawingArea, P)
				P.Dispose
				DrawDivLabels(D, DrawingArea, T)
			End If

			' Dispose the brush
			T.Dispose

			' Draw the axis
			Dim Pen As Pen = New Pen(AxisColor)
			DrawAxis(D, DrawingArea, Pen)
			Pen.Dispose

			' Draw the axis markers
			For Each Marker As AxisMarker In MarkerList
				If Not Marker.Hidden
					DrawMarker(D, DrawingArea, Marker)
				End If
			Next
		End Sub

		Protected MustOverride Sub DrawLabel(Diagram As Diagram, DrawingArea As AreaF, Brush As Brush)

		Protected MustOverride Sub DrawDivs(Diagram As Diagram, DrawingArea As AreaF, Pen As Pen)

		Protected MustOverride Sub DrawDivLabels(Diagram As Diagram, DrawingArea As AreaF, Brush As Brush)

		Protected MustOverride Sub DrawAxis(Diagram As Diagram, DrawingArea As AreaF, Pen As Pen)

		Protected MustOverride Sub DrawMarker(Diagram As Diagram, DrawingArea As AreaF, Marker As AxisMarker)

		'Einheitentransformation
		Public Function ToSI(Val As Double) As Double
			Return mUnit.ToSI(Val)
		End Function

		Public Function FromSI(Val As Double) As Double
			Return mUnit.FromSI(Val)
		End Function

		''' <summary>
		''' Inclusive test against the SI limits. It is written with Not so that NaN fails both
		''' comparisons and yields False. For example, a range of 0..10 accepts 0 and 10 and rejects
		''' 10.5.
		''' </summary>
		Public Function IsInRange(Val As Double) As Boolean
			if (Not (Val >= mMinSI) OrElse Not (Val <= mMaxSI))
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Gives the position as a fraction of the SI range, not clamped to 0..1: with a range of
		''' 2..6, the value 4 gives 0.5 and 8 gives 1.5. A zero-width range gives an infinite or NaN
		''' result, for which -1 is returned. Finite results outside the Single range are clamped
		''' before narrowing.
		''' </summary>
		Public Function RelPos(Val As Double) As Single
			Dim d As Double = (Val - mMinSI) / (mMaxSI - mMinSI)
			If Double.IsInfinity(d) Or Double.IsNaN(d) Then Return -1
			If d < Single.MinValue Then Return Single.MinValue
			If d > Single.MaxValue Then Return Single.MaxValue
			Return CSng(d)
		End Function

		''' <summary>
		''' Turns an SI value into a drawing coordinate along the axis; each subclass scales RelPos
		''' by its drawing area.
		''' </summary>
		Public MustOverride Function AbsPos(Val As Double) As Single

		#End Region

		#Region "Marker-Funktionen"

		''' <summary>
		''' The AxisMarker constructor sets Owner to this axis, which adds the marker to MarkerList.
		''' This overload takes no value, and the marker starts hidden until Show is called.
		''' </summary>
		Public Overridable Function AddMarker(Id As String, Color As Color, Label As String, Alignment As AxisMarker.LabelAlignment) As AxisMarker
			Return New AxisMarker(Id, Me, Color, Label, Alignment)
		End Function

		''' <summary>
		''' The label also becomes the Id, so two markers with the same label clash in the keyed
		''' list.
		''' </summary>
		Public Overridable Function AddMarker(Value As Double, Color As Color, Label As String, Alignment As AxisMarker.LabelAlignment) As AxisMarker
			Return New AxisMarker(Me, Value, Color, Label, Alignment)
		End Function

		Public Overridable Function AddMarker(Id As String, Value As Double, Color As Color, Label As String, Alignment As AxisMarker.LabelAlignment) As AxisMarker
			Return New AxisMarker(Id, Me, Value, Color, Label, Alignment)
		End Function

		''' <summary>
		''' Looks the marker up by Id, and the value is given in the axis unit; an unknown Id makes
		''' the keyed collection's indexer throw.
		''' </summary>
		Public Overridable Sub SetMarker(Id As String, MarkValue As Double)
			MarkerList(Id).Value = MarkValue
		End Sub

		''' <summary>
		''' Empties the list without resetting each marker's Owner; a redraw is requested only when
		''' something was removed.
		''' </summary>
		Public Overridable Sub ClearMarkers()
			If (MarkerList.Count > 0)
				mMarkerList.Clear()
				ForceRedraw
			End If
		End Sub

		#End Region

		#Region "Konstruktoren"

		''' <summary>
		''' Stores the owner directly without registering anywhere; CoordinateSystem creates its
		''' axes this way.
		''' </summary>
		Public Sub New(Owner As CoordinateSystem)
			mOwner = Owner
		End Sub

		#End Region
	End Class

  ''' <summary>
  ''' Axis along the bottom edge of the drawing area; values are mapped from DrawingArea.Left across
  ''' its Width.
  ''' </summary>
  Public Class XAxis
    Inherits Axis

    ''' <summary>
    ''' Places the label 5 past DrawingArea.Right. When the unit is shown, the unit text sits at the
    ''' bottom edge and the label one label height further on, the two centred on each other;
    ''' otherwise the label alone is offset by half its height.
    ''' </summary>
    Protected Overrides Sub DrawLabel(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      With Diagram
        Dim LabelSize As SizeF = .MeasureString(mLabel, LabelFont)
        Dim UnitSize As SizeF
        Dim x1, x2, xG As Single
        Dim WidthDiff As Single
        xG = DrawingArea.Right + 5
        If ShowUnit Then
          UnitSize = .MeasureString(UnitName, LabelFont)
          x1 = xG
          x2 = xG
          ' The narrower text is indented by half of WidthDiff so the
          ' two are centred on each other. Example: a label 40 wide and a unit 20 wide give 20, so
          ' the unit starts 10 further right.
          WidthDiff = LabelSize.Width - UnitSize.Width
          ' A negative difference means the unit text is wider, so the label moves instead: widths
          ' of 20 and 40 give -20, and the label starts 10 further right.
          If WidthDiff > 0 Then
            x2 += WidthDiff / 2
          Else
            x1 -= WidthDiff / 2
          End If
          .DrawString(mLabel, LabelFont, Brush, x1, DrawingArea.Bottom + LabelSize.Height)
          .DrawString(UnitName, LabelFont, Brush, x2, DrawingArea.Bottom)
        Else
          .DrawString(mLabel, LabelFont, Brush, xG, DrawingArea.Bottom + LabelSize.Height / 2)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Draws vertical grid lines at boundaries i = 1..mDivs and skips i = 0 at the minimum. For
    ''' example, an SI range of 0..10 with 5 divisions puts lines at 2, 4, 6, 8 and 10.
    ''' </summary>
    Protected Overrides Sub DrawDivs(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      Dim DivSize As Double = RangeSI / mDivs
      Dim i As Integer
      Dim x As Single
      Dim yg, yk As Single
      yg = DrawingArea.Bottom
      yk = DrawingArea.Top
      For i = 1 To mDivs
        x = AbsPos(MinSI + i * DivSize)
        Diagram.DrawLine(Pen, x, yg, x, yk)
      Next
    End Sub

    ''' <summary>
    ''' Labels the boundaries 0..mDivs, so at most mDivs + 1 texts are used; extra entries are
    ''' ignored, and a shorter list labels only the first boundaries. Each text is centred on its
    ''' boundary, so a range of 0..10 with 5 divisions and 3 labels puts them at 0, 2 and 4.
    ''' </summary>
    Protected Overrides Sub DrawDivLabels(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      If mDivs <= 0 Then Exit Sub
      Dim n As Integer = mDivs + 1
      If mDivLabels.Count < n Then n = mDivLabels.Count
      If n <= 0 Then Exit Sub
      Dim i As Integer
      Dim s As String
      Dim TextSize As SizeF
      Dim x As Single
      Dim DivSize As Double = RangeSI / mDivs
      For i = 0 To n - 1
        s = mDivLabels(i)
        ' An empty text skips its boundary but still uses up its index, so later labels stay at
        ' their positions.
        If s.Length = 0 Then Continue For
        TextSize = Diagram.MeasureString(s, LabelFont)
        x = AbsPos(MinSI + i * DivSize) - TextSize.Width / 2
        Diagram.DrawString(s, LabelFont, Brush, x, DrawingArea.Bottom - 3)
      Next
    End Sub

    ''' <summary>
    ''' Draws the line along the bottom edge from left to right. At the right end, two strokes drawn
    ''' from points shifted by (-mArrowSize, ±mArrowSize) through Diagram.Translate form the
    ''' arrowhead.
    ''' </summary>
    Protected Overrides Sub DrawAxis( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      Dim P1 As New PointF(DrawingArea.Left, DrawingArea.Bottom)
      Dim P2 As New PointF(DrawingArea.Right, DrawingArea.Bottom)
      Diagram.DrawLine(Pen, P1, P2)
      If mArrowSize >= 1 Then
        Diagram.DrawLine(Pen, Diagram.Translate(P2, -mArrowSize, mArrowSize), P2)
        Diagram.DrawLine(Pen, Diagram.Translate(P2, -mArrowSize, -mArrowSize), P2)
      End If
    End Sub

    ''' <summary>
    ''' Draws a vertical line across the full drawing height at the marker's value. The label sits
    ''' one text height from the top edge, and LabelAlign sets its horizontal place.
    ''' </summary>
    Protected Overrides Sub DrawMarker( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Marker As AxisMarker)
      ' Linie zeichnen
      Dim P1 As New PointF(AbsPos(Marker.ValueSI), DrawingArea.Bottom)
      Dim P2 As New PointF(AbsPos(Marker.ValueSI), DrawingArea.Top)
      Dim Pen As New Pen(Marker.MarkerColor, Marker.LineWidth)

      Diagram.DrawLine(Pen, P1, P2)
      Pen.Dispose()

      If Marker.Label.Length > 0 Then
        ' Text ausgeben
        Dim TextSize As SizeF
        Dim TextPoint As PointF
        Dim Brush As SolidBrush
        TextSize = Diagram.MeasureString(Marker.Label, Marker.LabelFont)
        TextPoint = New PointF(AbsPos(Marker.ValueSI) - TextSize.Width / 2, _
          DrawingArea.Top + TextSize.Height)
        ' Top equals Left and Bottom equals Right, so here they read as: ending 3 before the line,
        ' centred on it, or starting 2 after it. Any other value keeps the centred start set
        ' above.
        Select Case Marker.LabelAlign
          Case AxisMarker.LabelAlignment.Top
            TextPoint.X = AbsPos(Marker.ValueSI) - TextSize.Width - 3
          Case AxisMarker.LabelAlignment.Center
            TextPoint.X = AbsPos(Marker.ValueSI) - TextSize.Width / 2
          Case AxisMarker.LabelAlignment.Bottom
            TextPoint.X = AbsPos(Marker.ValueSI) + 2
        End Select
        Brush = New SolidBrush(Marker.LabelColor)
        Diagram.DrawString(Marker.Label, Marker.LabelFont, Brush, TextPoint)
        Brush.Dispose()
      End If
    End Sub

    ''' <summary>
    ''' For example, a Left of 50, a Width of 200 and a value in the middle of the range (RelPos
    ''' 0.5) give 150.
    ''' </summary>
    Public Overrides Function AbsPos(ByVal Val As Double) As Single
      Dim DrawingArea As AreaF
      DrawingArea = mOwner.Owner.DrawingArea
      Return DrawingArea.Left + RelPos(Val) * DrawingArea.Width
    End Function

    Public Sub New(ByVal Owner As CoordinateSystem)
      MyBase.New(Owner)
    End Sub

  End Class

  ''' <summary>
  ''' Axis along the left edge of the drawing area; values are mapped from DrawingArea.Bottom across
  ''' its Height.
  ''' </summary>
  Public Class YAxis
    Inherits Axis

    ''' <summary>
    ''' Centres both texts on the left edge near the top. The unit goes at Top + 5 + unit height,
    ''' and the label is pushed one unit height further so that the two stack; without the unit, the
    ''' label stays at Top + 5 + label height.
    ''' </summary>
    Protected Overrides Sub DrawLabel(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      With Diagram
        Dim LabelSize As SizeF = .MeasureString(mLabel, LabelFont)
        Dim x, y As Single
        x = DrawingArea.Left - LabelSize.Width / 2
        y = DrawingArea.Top + 5 + LabelSize.Height
        If ShowUnit Then
          Dim UnitSize As SizeF = .MeasureString(UnitName, LabelFont)
          Dim x2, y2 As Single
          y += UnitSize.Height
          x2 = DrawingArea.Left - UnitSize.Width / 2
          y2 = DrawingArea.Top + 5 + UnitSize.Height
          .DrawString(mLabel, LabelFont, Brush, x, y)
          .DrawString(UnitName, LabelFont, Brush, x2, y2)
        Else
          .DrawString(mLabel, LabelFont, Brush, x, y)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Draws horizontal grid lines across the full width at boundaries 1..mDivs, with the same
    ''' interval size as the X axis.
    ''' </summary>
    Protected Overrides Sub DrawDivs(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      Dim DivSize As Double = RangeSI / mDivs
      Dim i As Integer
      Dim y As Single
      Dim xl, xr As Single
      xl = DrawingArea.Left
      xr = DrawingArea.Right
      For i = 1 To mDivs
        y = AbsPos(MinSI + i * DivSize)
        Diagram.DrawLine(Pen, xl, y, xr, y)
      Next
    End Sub

    ''' <summary>
    ''' Picks the labels as the X axis does; each text ends 10 before the left edge and is shifted
    ''' by half its height along y.
    ''' </summary>
    Protected Overrides Sub DrawDivLabels(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      If mDivs <= 0 Then Exit Sub
      Dim n As Integer = mDivs + 1
      If mDivLabels.Count < n Then n = mDivLabels.Count
      If n <= 0 Then Exit Sub
      Dim i As Integer
      Dim s As String
      Dim TextSize As SizeF
      Dim y As Single
      Dim DivSize As Double = RangeSI / mDivs
      For i = 0 To n - 1
        s = mDivLabels(i)
        If s.Length = 0 Then Continue For
        TextSize = Diagram.MeasureString(s, LabelFont)
        y = AbsPos(MinSI + i * DivSize) + TextSize.Height / 2
        Diagram.DrawString(s, LabelFont, Brush, DrawingArea.Left - TextSize.Width - 10, y)
      Next
    End Sub

    ''' <summary>
    ''' Draws the line along the left edge from bottom to top. The arrowhead at the top end is drawn
    ''' from points shifted by (-mArrowSize, -mArrowSize) and (mArrowSize, -mArrowSize).
    ''' </summary>
    Protected Overrides Sub DrawAxis( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      Dim P1 As New PointF(DrawingArea.Left, DrawingArea.Bottom)
      Dim P2 As New PointF(DrawingArea.Left, DrawingArea.Top)
      Diagram.DrawLine(Pen, P1, P2)
      If mArrowSize >= 1 Then
        Diagram.DrawLine(Pen, Diagram.Translate(P2, -mArrowSize, -mArrowSize), P2)
        Diagram.DrawLine(Pen, Diagram.Translate(P2, mArrowSize, -mArrowSize), P2)
      End If
    End Sub

    ''' <summary>
    ''' Draws a horizontal line across the drawing width at the marker's value; the label starts at
    ''' the right edge.
    ''' </summary>
    Protected Overrides Sub DrawMarker( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Marker As AxisMarker)
      ' Linie zeichnen
      Dim P1 As New PointF(DrawingArea.Left, AbsPos(Marker.ValueSI))
      Dim P2 As New PointF(DrawingArea.Right, AbsPos(Marker.ValueSI))
      Dim Pen As New Pen(Marker.MarkerColor, Marker.LineWidth)

      Diagram.DrawLine(Pen, P1, P2)
      Pen.Dispose()

      If Marker.Label.Length > 0 Then
        ' Text ausgeben
        Dim TextSize As SizeF
        Dim TextPoint As PointF
        Dim Brush As SolidBrush
        TextSize = Diagram.MeasureString(Marker.Label, Marker.LabelFont)
        TextPoint = New PointF(DrawingArea.Right, AbsPos(Marker.ValueSI) + TextSize.Height / 2)
        ' Top puts the text at the line plus one text height plus 1, Center at the line plus half
        ' a height, and Bottom at the line minus 1. Left and Right act as Top and Bottom, and any
        ' other value keeps the Center position.
        Select Case Marker.LabelAlign
          Case AxisMarker.LabelAlignment.Top
            TextPoint.Y = AbsPos(Marker.ValueSI) + TextSize.Height + 1
          Case AxisMarker.LabelAlignment.Center
            TextPoint.Y = AbsPos(Marker.ValueSI) + TextSize.Height / 2
          Case AxisMarker.LabelAlignment.Bottom
            TextPoint.Y = AbsPos(Marker.ValueSI) - 1
        End Select
        Brush = New SolidBrush(Marker.LabelColor)
        Diagram.DrawString(Marker.Label, Marker.LabelFont, Brush, TextPoint)
        Brush.Dispose()
      End If
    End Sub

    ''' <summary>
    ''' For example, a Bottom of 300, a Height of 200 and a RelPos of 0.25 give 350; the sign of
    ''' Height decides which way values run.
    ''' </summary>
    Public Overrides Function AbsPos(ByVal Val As Double) As Single
      Dim DrawingArea As AreaF
      DrawingArea = mOwner.Owner.DrawingArea
      Return DrawingArea.Bottom + RelPos(Val) * DrawingArea.Height
    End Function

    Public Sub New(ByVal Owner As CoordinateSystem)
      MyBase.New(Owner)
    End Sub

  End Class

End Namespace
