' Marks one value on an axis with a line and an optional label text. The value is kept in SI and
' converted through the owning axis's unit, and unset fonts and colours come from that axis.
' Setting Owner keeps the axis's MarkerList in step. Visible changes ask the axis, and through it
' the coordinate system and the diagram, to redraw.
Imports System.ComponentModel
Imports System.Drawing
Imports EvriVia.Scientific.Dimension
Imports EvriVia.Scientific

Namespace Diagram
	<DesignerCategory("Code")> _
	<DesignTimeVisible(False)> _
	Public Class AxisMarker
		Inherits Component

		#Region "Fields"

		''' <summary>
		''' Key in the owning AxisMarkerList; it has to be set before Owner, because adding to the
		''' list reads it.
		''' </summary>
		Protected mId As String	 		' ID oder Kurzname

		Protected mOwner As Axis			' Die Achse, zu der dieser Marker gehört
		Private mHidden As Boolean		' Wird dieser Marker gezeichnet?

		''' <summary>
		''' Stored in SI, so the marker stays at the same physical value when the axis unit changes.
		''' </summary>
		Protected mValueSI As Double = 0		' Der Wert, auf den sich der Marker bezieht
		Protected mLabel As String = String.Empty		' Die Beschriftung des Markers
		Protected mLabelFont As Font = Nothing			' Die Schriftart der Beschriftung
		Protected mLabelColor As Color = Color.Empty	' Die Farbe der Beschriftung
		Protected mMarkerColor As Color = Color.Empty	' Die Farbe des Markers

		Private mLineWidth As Single = 1							' Liniendicke der Achse
		Private mLabelAlign As LabelAlignment= LabelAlignment.Center	' Position der Beschriftung relativ zum Datenpunkt

		#End Region

		#Region "Properties"

		Public ReadOnly Property Id As String
			Get
				Return mId
			End Get
		End Property

		''' <summary>
		''' Moves the marker between axes: it is removed from the old axis's list and added to the
		''' new one, each with a redraw. Assigning the current owner again does nothing. Adding
		''' fails if a different marker with the same Id is already in the list.
		''' </summary>
		<Category("Marker")> _
		<Description("The axis that contains this marker")> _
		<DefaultValue(GetType(Axis), "Nothing")> _
		Public Property Owner As Axis
			Get
				Return mOwner
			End Get
			Set (Value As Axis)
				If Value Is mOwner Then Exit Property
				if (mOwner IsNot Nothing) Then
					if (mOwner.MarkerList.Contains(Me))
						mOwner.MarkerList.Remove(Me)
						ForceRedraw
					End If
				End If
				mOwner = Value
				if (mOwner IsNot Nothing) Then
					if (Not mOwner.MarkerList.Contains(Me))
						mOwner.MarkerList.Add(Me)
						ForceRedraw
					End If
				End If
			End Set
		End Property

		<Description("Disable or enable the marker display")> _
		<Category("Verhalten")> _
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
		''' Given in the axis unit when the marker has an owner, and treated as SI otherwise; it is
		''' not serialized, because ValueSI carries the saved value.
		''' </summary>
		<Description("The marker value")> _
		<Category("Marker")> _
		<DefaultValue(0.0)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Value As Double
			Get
				Return If(mOwner is Nothing, mValueSI, mOwner.Unit.FromSI(mValueSI))
			End Get
			Set (Value As Double)
				if (mOwner is Nothing)
					mValueSI = Value
				Else
					mValueSI = mOwner.Unit.ToSI(Value)
				End If
				ForceRedraw
			End Set
		End Property

		<Browsable(false)> _
		<DefaultValue(0.0)> _
		Public Property ValueSI As Double
			Get
				Return mValueSI
			End Get
			Set (Value As Double)
				mValueSI = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' Falls back to the dimensionless unit 0, the same default an Axis uses.
		''' </summary>
		<Description("The unit used for the marker")> _
		<Category("Marker")> _
		Public ReadOnly Property Unit As Unit
			Get
				Return If(mOwner IsNot Nothing, mOwner.Unit, NoUnit.Unit(0))
			End Get
		End Property

		<DefaultValue("Label")> _
		<Category("Marker")> _
		<Description("The marker's label text")> _
		Public Property Label As String
			Get
				Return mLabel
			End Get
			Set (Value As String)
				mLabel = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' An unset font means the owner axis's LabelFont, or the system dialog font when there is
		''' no owner.
		''' </summary>
		<Description("The font used to draw the axis label")> _
		<AmbientValue(GetType(Font), Nothing)> _
		<Category("Beschriftung")> _
		Public Property LabelFont As Font
			Get
				If mLabelFont Is Nothing Then
					If mOwner Is Nothing Then
						Return SystemFonts.DialogFont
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

		<Category("Aussehen")> _
		<AmbientValue(GetType(Color), "Empty")> _
		<Description("The color of the marker label")> _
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

		''' <summary>
		''' An unset colour falls back to the owner's AxisColor, so by default the marker matches
		''' the axis line.
		''' </summary>
		<AmbientValue(GetType(Color), "Empty")> _
		<Description("The color of the marker")> _
		<Category("Aussehen")> _
		Public Property MarkerColor As Color
			Get
				If mMarkerColor.IsEmpty Then
					If mOwner is Nothing Then
						Return Color.Empty
					Else
						Return mOwner.AxisColor
					End If
				Else
					Return mMarkerColor
				End If
			End Get
			Set (Value As Color)
				mMarkerColor = Value
				ForceRedraw
			End Set
		End Property

		''' <summary>
		''' Accepts widths above 0.5 up to and including 20; 0.5 itself and 20.5 are rejected.
		''' </summary>
		<Category("Aussehen")> _
		<DefaultValue(GetType(Single), "1.0")> _
		<Description("The width of the marker line")> _
		Public Property LineWidth As Single
			Get
				Return mLineWidth
			End Get
			Set (Value As Single)
				if (Value <= 0.5 OrElse Value > 20)
					Throw new ArgumentOutOfRangeException("Val")
				End If
				mLineWidth = Value
				ForceRedraw
			End Set
		End Property

		<Description("Alignment of the marker label")> _
		<Category("Aussehen")> _
		<DefaultValue(LabelAlignment.Center)> _
		Public Property LabelAlign As LabelAlignment
			Get
				Return mLabelAlign
			End Get
			Set (Value As LabelAlignment)
				mLabelAlign = Value
				ForceRedraw
			End Set
		End Property

		#End Region

		#Region "Serializer-Funktionen"

		Private Function ShouldSerializeLabel As Boolean
			Return mLabel <> String.Empty
		End Function

		Private Sub ResetLabel()
			mLabel = string.Empty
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

		Private Function ShouldSerializeMarkerColor As Boolean
			Return mMarkerColor <> Color.Empty
		End Function

		Private Sub ResetMarkerColor
			MarkerColor = Color.Empty
		End Sub

		''' <summary>
		''' Center is the default alignment, so only other alignments are saved.
		''' </summary>
		Private Function ShouldSerializeLabelAlign As Boolean
			Return mLabelAlign <> LabelAlignment.Center
		End Function

		#End Region

		#Region "Methods"

		''' <summary>
		''' Setting Owner to Nothing takes the marker out of its axis's list before disposal.
		''' </summary>
		Protected Overrides Sub Dispose(disposing As Boolean)
			Owner = Nothing
			MyBase.Dispose(disposing)
		End Sub

		Friend Sub ForceRedraw
			If mOwner IsNot Nothing Then
				mOwner.ForceRedraw
			End If
		End Sub

		Public Sub Hide
			Hidden = true
		End Sub

		Public Sub Show
			Hidden = false
		End Sub

		#End Region

		#Region "Enumerationen"

		''' <summary>
		''' Left and Right share their values with Top and Bottom, so code cannot tell those names
		''' apart; each axis reads 0, 1 and 2 as before, on or after the marker line.
		''' </summary>
		Public Enum LabelAlignment
			 Top = 0
			 Left = 0
			 Center = 1
			 Bottom = 2
			 Right = 2
		End Enum

		#End Region

		#Region "Konstruktoren"

		''' <summary>
		''' Starts hidden, unlike the constructor that takes a value, so Show has to be called
		''' before it is drawn. Id is assigned first because the Owner setter adds the marker to the
		''' keyed list.
		''' </summary>
		Public Sub New(Id as String, Owner As Axis, Color As Color, Label As String, Alignment As LabelAlignment)
			mId = Id
			Me.Owner = Owner
			Me.Value = Value
			mMarkerColor = Color
			mLabel = Label
			mLabelAlign = Alignment
			mHidden = true
		End Sub

		''' <summary>
		''' Uses the label as the Id.
		''' </summary>
		Public Sub New(Owner As Axis, Value As Double, Color As Color, Label As String, Alignment As LabelAlignment)
			MyClass.New(Label, Owner, Value, Color, Label, Alignment)
		End Sub

		''' <summary>
		''' Owner is assigned before Value, so the value is converted with that axis's unit; the
		''' marker is visible at once.
		''' </summary>
		Public Sub New(Id As String, Owner As Axis, Value As Double, Color As Color, Label As String, Alignment As LabelAlignment)
			mId = Id
			Me.Owner = Owner
			Me.Value = Value
			mMarkerColor = Color
			mLabel = Label
			mLabelAlign = Alignment
			mHidden = False
		End Sub

		#End Region
	End Class
End Namespace
