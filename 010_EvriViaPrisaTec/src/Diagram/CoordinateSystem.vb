' Groups one X axis and one Y axis over a diagram and supplies the inherited defaults for their
' fonts and colours. Points are converted between axis units and SI, and from SI to drawing
' positions, by passing each coordinate to its own axis. Redraw requests from markers and axes
' pass through ForceRedraw here to the diagram. Setting Owner keeps the diagram's
' CoordinateSystemList in step with this object.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D

Namespace Diagram
	<DesignerCategory("Code")>
	<ToolboxBitmap(GetType(CoordinateSystem), "CoordinateSystem.png")>
	Public Class CoordinateSystem
		Inherits Component

		#Region "Fields"

		Private mOwner As Diagram

		Private mHidden As Boolean = false							' Sichtbarkeit
		
		''' <summary>
		''' Both axes are created with this object as their owner and cannot be replaced, since
		''' XAxis and YAxis are read-only.
		''' </summary>
		Private mXAxis As XAxis = New XAxis (Me)	' Die X-Achse
		Private mYAxis As YAxis = New YAxis (Me)	' Die Y-Achse

		Private mLabelFont As Font = nothing
		''' <summary>
		''' These colours are concrete defaults: axes whose own colours are empty inherit them here
		''' instead of getting Color.Empty.
		''' </summary>
		Private mLabelColor As Color = Color.Black
		Private mAxisColor As Color = Color.Black
		Private mDivColor As Color = Color.LightGray

		Friend Sub ForceRedraw
			If mOwner IsNot Nothing Then
				mOwner.ForceRedraw
			End If
		End Sub

		#End Region

		#Region "Properties "

		''' <summary>
		''' Moves the system between diagrams: it is removed from the old diagram's list and added
		''' to the new one, with a redraw on each side; assigning the same diagram again does
		''' nothing.
		''' </summary>
		<Description("The diagram that contains this coordinate system")> _
		<Category("Koordinatensystem")> _
		<DefaultValue("Nothing")> _
		Public Property Owner As Diagram
			Get
				Return mOwner
			End Get
			Set (Value As Diagram)
				If Value is mOwner Then Exit Property
				IF (mOwner IsNot Nothing) Then
					If (mOwner.CoordinateSystemList.Contains(Me))
						mOwner.CoordinateSystemList.Remove(Me)
						ForceRedraw
					End IF
				End If
				mOwner = Value
				IF (mOwner IsNot Nothing) Then
					If (not mOwner.CoordinateSystemList.Contains(Me))
						mOwner.CoordinateSystemList.Add(Me)
						ForceRedraw
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' Only stores the flag; Draw checks it, so the change shows at the next redraw.
		''' </summary>
		<Category("Verhalten")> _
		<Description("Disable or enable the coordinate system display")> _
		<DefaultValue(false)> _
		Public Property Hidden As Boolean
			Get
				Return mHidden
			End Get
			Set (Value As Boolean)
				mHidden = Value
			End Set
		End Property

		<Category("Koordinatensystem")> _
		<Description("The X axis")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property XAxis As XAxis
			Get
				Return mXAxis
			End Get
		End Property

		<Category("Koordinatensystem")> _
		<Description("The Y axis")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property YAxis As YAxis
			Get
				Return mYAxis
			End Get
		End Property

		''' <summary>
		''' An unset font falls back to the diagram's Font, or the system dialog font when there is
		''' no diagram; axes and markers in turn inherit from here.
		''' </summary>
		<Category("Beschriftung")> _
		<Description("The font used to draw the axis labels")> _
		<AmbientValue(GetType(Font), Nothing)> _
		Public Property LabelFont As Font
			Get
				If mLabelFont Is Nothing Then
					If mOwner is Nothing Then
						Return SystemFonts.DialogFont
					Else
						Return mOwner.Font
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

		<Description("The color of the axis labels")> _
		<Category("Beschriftung")> _
		<DefaultValue(GetType(Color), "Black")> _
		Public Property LabelColor As Color
			Get
				Return mLabelColor
			End Get
			Set(Value As Color)
				mLabelColor = Value
				ForceRedraw
			End Set
		End Property

		<Description("The color of the axis")> _
		<Category("Koordinatensystem")> _
		<DefaultValue(GetType(Color), "Black")> _
		Public Property AxisColor As Color
			Get
				Return mAxisColor
			End Get
			Set(Value As Color)
				mAxisColor = Value
				ForceRedraw
			End Set
		End Property

		<Description("The color of the divider lines")> _
		<Category("Koordinatensystem")> _
		<DefaultValue(GetType(Color), "LightGray")> _
		Public Property DivColor As Color
			Get
				Return mDivColor
			End Get
			Set(Value As Color)
				mDivColor = Value
				ForceRedraw
			End Set
		End Property

		#End Region

		#Region "Property serializers"

		Private Function ShouldSerializeLabelFont As Boolean
			Return mLabelFont IsNot Nothing
		End Function

		Private Sub ResetLabelFont
			LabelFont = Nothing
		End Sub

		#End Region

		#Region "Methods"

		Protected Overrides Sub Dispose(disposing As Boolean)
			Owner = Nothing
			MyBase.Dispose(disposing)
		End Sub

		Public Sub Hide
			Hidden = true
		End Sub

		Public Sub Show
			Hidden = false
		End Sub

		''' <summary>
		''' Converts each coordinate with its own axis unit, so X and Y can use different units.
		''' </summary>
		Public Function ToSI(C As System.Windows.Point) As System.Windows.Point
			Return New System.Windows.Point (mXAxis.ToSI(C.X), mYAxis.ToSI(C.Y))
		End Function

		Public Function FromSI(C As System.Windows.Point) As System.Windows.Point
			Return new System.Windows.Point (mXAxis.FromSI(C.X), mYAxis.FromSI(C.Y))
		End Function

		''' <summary>
		''' Expects SI coordinates, because each axis compares against its SI limits; both
		''' coordinates have to be inside, limits included.
		''' </summary>
		Public Function IsInRange(Data As System.Windows.Point) As Boolean
			If Not XAxis.IsInRange(Data.X) OrElse Not YAxis.IsInRange(Data.Y) Then Return False
			Return True
		End Function

		Public Function RelXPos(Val As Double) As Double
			Return mXAxis.RelPos(Val)
		End Function

		Public Function RelYPos(Val As Double) As Double
			Return mYAxis.RelPos(Val)
		End Function

		Public Function AbsXPos(Val As Double) As Single
			Return mXAxis.AbsPos(Val)
		End Function

		Public Function AbsYPos(Val As Double) As Single
			Return mYAxis.AbsPos(Val)
		End Function

		''' <summary>
		''' Takes SI coordinates and returns the drawing point given by the AbsPos of each axis.
		''' </summary>
		Public Function AbsPos(Data As System.Windows.Point) As PointF
			Return New PointF (mXAxis.AbsPos(Data.X), mYAxis.AbsPos(Data.Y))
		End Function

		''' <summary>
		''' Skips drawing when hidden or not attached to a diagram, since the axes read the drawing
		''' area from that diagram.
		''' </summary>
		Public Sub Draw()
			If Hidden Then Exit Sub
			if (mOwner is Nothing) Then Exit Sub

			If mXAxis IsNot Nothing Then mXAxis.Draw()
			If mYAxis IsNot Nothing Then mYAxis.Draw()
		End Sub

		#End Region

		#Region "Constructors"

		''' <summary>
		''' Parameterless constructor for the designer; Owner can be set afterwards.
		''' </summary>
		Public Sub New
		End Sub

		Public Sub New(Owner As Diagram)
			Me.Owner = Owner
		End Sub

		#End Region
	End Class
End Namespace
