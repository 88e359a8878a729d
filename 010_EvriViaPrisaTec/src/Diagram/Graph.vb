' Plots a series of points in a Diagram in one of four styles: line, dots, filled area, or line
' with dots. Points arrive through AddCoordinate, are converted to SI units if ConvertToSI is set,
' and are stored in a PointList ring buffer. Adding to that buffer requests a redraw from the
' owning diagram. Diagram.Draw calls Draw inside its graph clip region. Draw maps points to
' diagram coordinates through the CoordinateSystem and paints them with the owner's drawing
' helpers. Most property setters forward a redraw request through ForceRedraw, which reaches the
' diagram only while an owner is set.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows
Imports EvriVia.Core
Imports EvriVia.S320.Data
Imports EvriVia.S320.FunctionalEntity

Namespace Diagram

    ''' <summary>
    ''' The graph works as a designer component, and Diagram.AddGraph attaches it by setting Owner,
    ''' which also puts it in the diagram's GraphList.
    ''' </summary>
    <ToolboxBitmap(GetType(Graph), "Graph.png")> _
    <DesignerCategory("Code")>
    Public Class Graph
        Inherits Component
        Implements ICoordinateSink

#Region " Properties and events "
        ''' <summary>
        ''' The diagram that contains this graph
        ''' </summary>
        <DefaultValue(GetType(Diagram), "Nothing")> _
        <Category("Graph")> _
        <Description("The diagram that contains this graph")> _
        Public Property Owner() As Diagram
            Get
                Return mOwner
            End Get
            Set(ByVal value As Diagram)
                ' Leaving its diagram, for another one or for none, the graph is removed and the
                ' redraw is requested while mOwner still refers to the old diagram, so that
                ' diagram is flagged. Once mOwner is Nothing, ForceRedraw does nothing.
                If Not mOwner Is Nothing AndAlso Not mOwner Is value AndAlso mOwner.GraphList.Contains(Me) Then
                    mOwner.GraphList.Remove(Me)
                    ForceRedraw()
                End If
                ' Joining a diagram adds the graph to its list only once, so setting the same
                ' owner again does not duplicate it.
                If Not value Is Nothing Then
                    mOwner = value
                    If Not value.GraphList.Contains(Me) Then
                        value.GraphList.Add(Me)
                        ForceRedraw()
                    End If
                Else
                    mOwner = value
                    ForceRedraw()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The coordinate system that contains this graph
        ''' </summary>
        <DefaultValue(GetType(CoordinateSystem), "Nothing")> _
        <Description("The coordinate system that contains this graph")> _
        <Category("Graph")> _
        Public Property CoordinateSystem() As CoordinateSystem
            Get
                Return mCoordinateSystem
            End Get
            Set(ByVal value As CoordinateSystem)
                ' The coordinate system supplies the axes and the AbsPos mapping for drawing, and
                ' the ToSI conversions for incoming data; Draw skips the graph while it is
                ' Nothing.
                mCoordinateSystem = value
                ForceRedraw()
            End Set
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Coordinates() As PointList
            Get
                Return mCoordinates
            End Get
        End Property

        <Description("The size of the coordinate buffer")> _
        <Category("Graph")> _
        <DefaultValue(1000)> _
        Public Property BufferSize() As Integer
            Get
                Return mCoordinates.Size
            End Get
            Set(ByVal Value As Integer)
                ' The smallest accepted size is 11. Resize keeps the oldest points when shrinking
                ' and only requests a redraw when points are dropped.
                If Value <= 10 Then
                    Throw New ArgumentOutOfRangeException("BufferSize", "Buffer size too small")
                Else
                    mCoordinates.Resize(Value)
                End If
            End Set
        End Property

        <DefaultValue(GetType(Drawing.Color), "Black")> _
        <Category("Graph")> _
        <Description("The color of the graph")> _
        Public Property Color() As Drawing.Color
            Get
                Return mColor
            End Get
            Set(ByVal Value As Drawing.Color)
                If mColor <> Value Then
                    mColor = Value
                    ForceRedraw()
                End If
            End Set
        End Property

        ''' <summary>
        ''' A hidden graph keeps collecting coordinates; Draw just returns early.
        ''' </summary>
        <Description("Disable or enable the graph display")> _
        <Category("Verhalten")> _
        <DefaultValue(False)> _
        Public Property Hidden() As Boolean
            Get
                Return mHidden
            End Get
            Set(ByVal Value As Boolean)
                If mHidden <> Value Then
                    mHidden = Value
                    ForceRedraw()
                End If
            End Set
        End Property

        ''' <summary>
        ''' While set, Draw plots four sample points spread over the axis ranges in place of the
        ''' stored data.
        ''' </summary>
        <DefaultValue(False)> _
        <Category("Verhalten")> _
        <Description("Disable or enable demo mode")> _
        Public Property DemoMode() As Boolean
            Get
                Return mDemoMode
            End Get
            Set(ByVal Value As Boolean)
                mDemoMode = Value
                ForceRedraw()
            End Set
        End Property

        <DefaultValue(GetType(GraphStyle), "Line")> _
        <Category("Graph")> _
        <Description("The style of the graph")> _
        Public Property GraphStyle() As GraphStyle
            Get
                Return mGraphStyle
            End Get
            Set(ByVal Value As GraphStyle)
                If mGraphStyle <> Value Then
                    mGraphStyle = Value
                    ForceRedraw()
                End If
            End Set
        End Property

        <Description("The width of the line if style = Line")> _
        <Category("Graph")> _
        <DefaultValue(GetType(Single), "1.0")> _
        Public Property LineWidth() As Single
            Get
                Return mLineWidth
            End Get
            Set(ByVal Value As Single)
                ' Setting the current value returns before the range check. Any new value must be
                ' above 0.5 and at most 20.
                If mLineWidth <> Value Then
                    If Value <= 0.5 OrElse Value > 20 Then
                        Throw New ArgumentOutOfRangeException("Val")
                    Else
                        mLineWidth = Value
                        ForceRedraw()
                    End If
                End If
            End Set
        End Property

        <Description("The size of the dots if style = Dots")> _
        <Category("Graph")> _
        <DefaultValue(GetType(Single), "3.0")> _
        Public Property DotSize() As Single
            Get
                Return mDotSize
            End Get
            Set(ByVal Value As Single)
                ' Same rule as LineWidth: above 0.5 and up to 20, checked only when the value
                ' changes.
                If mDotSize <> Value Then
                    If Value <= 0.5 OrElse Value > 20 Then
                        Throw New ArgumentOutOfRangeException("Val")
                    Else
                        mDotSize = Value
                        ForceRedraw()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The vector is added to each point as it is drawn, so stored coordinates stay unchanged
        ''' and changing the offset moves the whole graph at once.
        ''' </summary>
        Public Property MovementVector() As Vector
            Get
                Return mMovementVector
            End Get
            Set(ByVal Value As Vector)
                If mMovementVector <> Value Then
                    mMovementVector = Value
                    ForceRedraw()
                End If
            End Set
        End Property

        ''' <summary>
        ''' By the designer naming convention, the vector is written to designer code only when it
        ''' is not the zero vector.
        ''' </summary>
        Private Function ShouldSerializeMovementVector() As Boolean
            Return Not (mMovementVector.X = 0 AndAlso mMovementVector.Y = 0)
        End Function

        ''' <summary>
        ''' The designer calls this for its Reset command; it goes through the setter, so a redraw
        ''' is requested if the vector was not zero.
        ''' </summary>
        Private Sub ResetMovementVector()
            MovementVector = New Vector(0, 0)
        End Sub

        ''' <summary>
        ''' The flag is read in AddCoordinate, so it only affects points added later; points already
        ''' stored are not converted.
        ''' </summary>
        <DefaultValue(False)> _
        <Description("Convert incoming data to SI units")> _
        <Category("Data")> _
        Public Property ConvertToSI() As Boolean
            Get
                Return mConvertToSI
            End Get
            Set(ByVal Value As Boolean)
                If mConvertToSI <> Value Then
                    mConvertToSI = Value
                    ForceRedraw()
                End If
            End Set
        End Property

#End Region

#Region " Internal variables "

        ''' <summary>
        ''' Protected, and swapped for a temporary demo list while Draw runs in design or demo mode.
        ''' </summary>
        Protected mCoordinates As PointList
        Private mColor As Drawing.Color
        Private mHidden As Boolean
        Private mDemoMode As Boolean
        Private mGraphStyle As GraphStyle
        Private mLineWidth As Single
        Private mDotSize As Single
        Private mMovementVector As Vector
        Private mConvertToSI As Boolean
        Private mCoordinateSystem As CoordinateSystem
        Private mOwner As Diagram

#End Region

#Region " Internal methods "

        ''' <summary>
        ''' Clearing Owner first removes the graph from its diagram and flags that diagram; the
        ''' later CoordinateSystem change then has no owner to notify.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Owner = Nothing
            CoordinateSystem = Nothing
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Point lists and setters call this; without an owner the request is dropped.
        ''' </summary>
        Friend Sub ForceRedraw()
            If Not mOwner Is Nothing Then
                mOwner.ForceRedraw()
            End If
        End Sub

        ''' <summary>
        ''' Hide the graph
        ''' </summary>
        Public Sub Hide()
            Hidden = True
        End Sub

        ''' <summary>
        ''' Show the graph
        ''' </summary>
        Public Sub Show()
            Hidden = False
        End Sub

        ''' <summary>
        ''' Draws a line
        ''' </summary>
        Protected Overridable Sub DrawLine(ByVal XAxis As Axis, ByVal YAxis As Axis)
            ' Joins each point to the one before it, so n points give n - 1 segments and a single
            ' point draws nothing. Points are not range checked here; the clip region set by
            ' Diagram.Draw cuts off segments that leave the plot area.
            Dim First As Boolean = True
            Dim PreviousPoint As Windows.Point
            Dim Pen As New Pen(mColor, mLineWidth)
            Pen.SetLineCap(LineCap.Round, LineCap.Round, DashCap.Round)
            For Each lPoint As Windows.Point In mCoordinates
                ' lPoint is a copy of the stored structure, so the offset never reaches the
                ' buffer.
                lPoint += mMovementVector
                If Not First Then
                    First = False
                    Dim AP1 As PointF = mCoordinateSystem.AbsPos(PreviousPoint)
                    Dim AP2 As PointF = mCoordinateSystem.AbsPos(lPoint)
                    mOwner.DrawLine(Pen, AP1, AP2)
                Else
                    First = False
                End If
                PreviousPoint = lPoint
            Next
            Pen.Dispose()
        End Sub

        ''' <summary>
        ''' Draws dots
        ''' </summary>
        Protected Overridable Sub DrawDots(ByVal XAxis As Axis, ByVal YAxis As Axis)
            ' Points outside the coordinate system range are skipped, unlike in DrawLine.
            Dim Brush As New SolidBrush(mColor)
            For Each lPoint As Windows.Point In mCoordinates
                lPoint += mMovementVector
                If Not mCoordinateSystem.IsInRange(lPoint) Then
                    Continue For
                End If
                Dim AP As PointF = mCoordinateSystem.AbsPos(lPoint)
                Dim R As RectangleF = New RectangleF(AP, New SizeF(0.0F, 0.0F))
                ' Inflating a zero-size rectangle by DotSize gives a square of side 2 x DotSize
                ' centred on the point: at (100, 80) with DotSize 3 it spans 97 to 103 and 77 to
                ' 83.
                R.Inflate(mDotSize, mDotSize)
                mOwner.FillRectangle(Brush, R)
            Next
            Brush.Dispose()
        End Sub

        Protected Overridable Sub DrawFilledArea(ByVal XAxis As Axis, ByVal YAxis As Axis)
            ' The polygon needs one extra point at each end of the data plus a closing point, so
            ' Count + 3 slots are used out of Count + 4 allocated. Four data points give 7 polygon
            ' points.
            Dim Points(mCoordinates.Count + 3) As PointF
            Dim PointsIndex As Integer = 0
            Dim Brush As New SolidBrush(mColor)
            For Each lPoint As Windows.Point In mCoordinates
                lPoint += mMovementVector
                ' Before the first data point, a point is placed on the X axis baseline
                ' (YAxis.MinSI), so the fill starts at the bottom of the plot.
                If PointsIndex = 0 Then
                    Points(PointsIndex).X = XAxis.AbsPos(lPoint.X)
                    Points(PointsIndex).Y = YAxis.AbsPos(YAxis.MinSI)
                    PointsIndex += 1
                End If
                Points(PointsIndex).X = XAxis.AbsPos(lPoint.X)
                Points(PointsIndex).Y = YAxis.AbsPos(lPoint.Y)
                PointsIndex += 1
            Next
            ' After the data, the outline drops to the baseline below the last X and closes back
            ' at the first point. An empty list draws nothing.
            If PointsIndex > 0 Then
                Points(PointsIndex).X = Points(PointsIndex - 1).X
                Points(PointsIndex).Y = YAxis.AbsPos(YAxis.MinSI)
                PointsIndex += 1
                Points(PointsIndex) = Points(0)
                PointsIndex += 1
                mOwner.FillPolygon(Brush, Points, PointsIndex)
            End If
            Brush.Dispose()
        End Sub

        ''' <summary>
        ''' Draws the graph
        ''' </summary>
        Public Overridable Sub Draw()
            ' Diagram.Draw calls this while its Graphics object and clip are set; the owner's
            ' helpers depend on both.
            If Hidden Then
                Return
            End If
            If mCoordinateSystem Is Nothing Then
                Return
            End If
            Dim XAxis As Axis = mCoordinateSystem.XAxis
            Dim YAxis As Axis = mCoordinateSystem.YAxis
            Dim SourceCoordinates As PointList = mCoordinates
            ' The real buffer is set aside and a ten-slot list holds four points from the axis
            ' minimum to the axis maximum. Each Add there flags the owner, but Diagram.Draw clears
            ' that flag after the graphs are drawn.
            If DesignMode Or DemoMode Then
                '	Put in some demo data
                mCoordinates = New PointList(Me, 10)
                Dim XRange As Double = XAxis.RangeSI
                Dim YRange As Double = YAxis.RangeSI
                mCoordinates.Add(New Windows.Point(XAxis.MinSI, YAxis.MinSI))
                mCoordinates.Add(New Windows.Point(XAxis.MinSI + XRange * 0.5, YAxis.MinSI + YRange * 0.666))
                mCoordinates.Add(New Windows.Point(XAxis.MinSI + XRange * 0.666, YAxis.MinSI + YRange * 0.5))
                mCoordinates.Add(New Windows.Point(XAxis.MaxSI, YAxis.MaxSI))
            End If
            ' DottedLine draws the line first and then the dots over it. Any style without a case
            ' here throws.
            Select Case GraphStyle
                Case GraphStyle.Line
                    DrawLine(XAxis, YAxis)
                    Exit Select
                Case GraphStyle.Dots
                    DrawDots(XAxis, YAxis)
                    Exit Select
                Case GraphStyle.FilledArea
                    DrawFilledArea(XAxis, YAxis)
                    Exit Select
                Case GraphStyle.DottedLine
                    DrawLine(XAxis, YAxis)
                    DrawDots(XAxis, YAxis)
                    Exit Select
                Case Else
                    Throw New NotImplementedException("GraphType " & GraphStyle.ToString & " is not implemented")
            End Select
            ' The stored data is put back, so demo points never mix with real coordinates.
            If DesignMode Or DemoMode Then
                '	Restore the original coordinates
                mCoordinates = SourceCoordinates
            End If
        End Sub

        ''' <summary>
        ''' With ConvertToSI set, each value goes through its own axis's ToSI, so a coordinate
        ''' system must be assigned first. Once the buffer is full, the oldest point is overwritten.
        ''' </summary>
        Public Sub AddCoordinate(ByVal X As Double, ByVal Y As Double) Implements ICoordinateSink.AddCoordinate
            If mConvertToSI Then
                X = mCoordinateSystem.XAxis.ToSI(X)
                Y = mCoordinateSystem.YAxis.ToSI(Y)
            End If
            mCoordinates.Add(New Windows.Point(X, Y))
        End Sub

        ''' <summary>
        ''' Same as the two-value overload, but the whole point is converted by the coordinate
        ''' system's ToSI.
        ''' </summary>
        Public Sub AddCoordinate(ByVal C As Windows.Point) Implements ICoordinateSink.AddCoordinate
            If mConvertToSI Then
                mCoordinates.Add(mCoordinateSystem.ToSI(C))
            Else
                mCoordinates.Add(C)
            End If
        End Sub
#End Region

#Region " Constructor "

        ''' <summary>
        ''' The defaults for buffer size, color, line width and dot size match the DefaultValue
        ''' attributes on the properties.
        ''' </summary>
        Public Sub New()
            mCoordinates = New PointList(Me, 1000)
            mColor = Drawing.Color.Black
            mLineWidth = 1.0F
            mDotSize = 3.0F
        End Sub

#End Region

    End Class

End Namespace
