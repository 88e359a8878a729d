' Diagram control that draws coordinate systems, graphs and a centred header into an off-screen
' canvas bitmap, which each paint then copies onto the control. Callers and helpers work in
' diagram coordinates, where Y grows upwards from the bottom edge; the Transform overloads flip
' them into screen coordinates for the Graphics object G. Every appearance change only sets
' NeedRedraw. OnPaint redraws the canvas through Draw when that flag is set and otherwise shows
' the cached bitmap. Graphs call the Friend drawing helpers from inside Draw, the only place where
' G is set.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Diagram

    ''' <summary>
    ''' Represents a diagram
    ''' </summary>
    <DesignerCategory("Code")>
    <DefaultProperty("Header")>
    Partial Public Class Diagram
        Inherits Panel

#Region " Properties "

        <Description("The header string")> _
        <DefaultValue("Diagram")> _
        <Category("Diagram")> _
        Public Property Header() As String
            Get
                Return mHeader
            End Get
            Set(ByVal value As String)
                mHeader = value
                ' Like the other appearance setters, this only raises NeedRedraw and does not call
                ' Invalidate, so the new value shows at the next paint of the control.
                ForceRedraw()
            End Set
        End Property

        <Category("Diagram")> _
        <Description("The size of the header string")> _
        <DefaultValue(GetType(Single), "16.0")> _
        Public Property HeaderSize() As Single
            Get
                Return mHeaderSize
            End Get
            Set(ByVal value As Single)
                mHeaderSize = value
                ForceRedraw()
            End Set
        End Property

        <Description("The color of the header string")> _
        <Category("Diagram")> _
        <DefaultValue(GetType(Drawing.Color), "Black")> _
        Public Property HeaderColor() As Color
            Get
                Return mHeaderColor
            End Get
            Set(ByVal value As Color)
                mHeaderColor = value
                ForceRedraw()
            End Set
        End Property

        ''' <summary>
        ''' Padding is ordered left, top, right, bottom, so the default 50;50;50;40 leaves 40 pixels
        ''' below the diagram and 50 on the other three sides.
        ''' </summary>
        <Description("Space around the diagram")> _
        <Category("Diagram")> _
        <DefaultValue(GetType(Padding), "50;50;50;40")> _
        Public Property Space() As Padding
            Get
                Return mSpace
            End Get
            Set(ByVal value As Padding)
                mSpace = value
                ForceRedraw()
            End Set
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property LeftSpace() As Integer
            Get
                Return mSpace.Left
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property RightSpace() As Integer
            Get
                Return mSpace.Right
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property TopSpace() As Integer
            Get
                Return mSpace.Top
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property BottomSpace() As Integer
            Get
                Return mSpace.Bottom
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Canvas() As Canvas
            Get
                Return mCanvas
            End Get
        End Property

        Public ReadOnly Property CoordinateSystemList() As CoordinateSystemList
            Get
                Return mCoordinateSystemList
            End Get
        End Property

        Public ReadOnly Property GraphList() As Collection(Of Graph)
            Get
                Return mGraphList
            End Get
        End Property

        ''' <summary>
        ''' The area is in diagram coordinates, measured from the bottom-left corner: a 400 x 300
        ''' control with the default Space gives left 50, bottom 40, width 300 and height 210.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DrawingArea() As AreaF
            Get
                Return New AreaF(CSng(mSpace.Left), _
                                 CSng(mSpace.Bottom), _
                                 CSng(Me.Width - mSpace.Left - mSpace.Right), _
                                 CSng(Me.Height - mSpace.Bottom - mSpace.Top))
            End Get
        End Property

        Public Overrides Property Font() As Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal Value As Font)
                MyBase.Font = Value
                ForceRedraw()
            End Set
        End Property

        <DefaultValue(GetType(Drawing.Color), "White")> _
        Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)
                MyBase.BackColor = Value
                ForceRedraw()
            End Set
        End Property

        ''' <summary>
        ''' OnPaint reads this flag to choose between redrawing the canvas and reusing it, and Draw
        ''' clears it when it finishes.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property NeedRedraw() As Boolean
            Get
                Return mNeedRedraw
            End Get
            Set(ByVal value As Boolean)
                mNeedRedraw = value
            End Set
        End Property

#End Region

#Region " Internal variables "

        Private mHeader As String
        Private mHeaderSize As Single
        Private mHeaderColor As Drawing.Color
        Private mSpace As Padding
        ''' <summary>
        ''' G is assigned at the start of Draw and set to Nothing at its end, so the drawing helpers
        ''' and MeasureString work only while Draw is running.
        ''' </summary>
        Private G As Drawing.Graphics
        Private mCanvas As Canvas
        Private mCoordinateSystemList As CoordinateSystemList
        Private mGraphList As System.Collections.ObjectModel.Collection(Of Graph)
        Private mNeedRedraw As Boolean

#End Region

#Region " Methods "

        ''' <summary>
        ''' Graphs and point lists reach the diagram through this method; it only sets the flag, and
        ''' the work is done at the next OnPaint.
        ''' </summary>
        Friend Sub ForceRedraw()
            NeedRedraw = True
        End Sub

        ''' <summary>
        ''' Flips a Y value between diagram and screen coordinates; with Height 300, Y 40 becomes
        ''' 260. The same formula converts in both directions.
        ''' </summary>
        Protected Function Transform(ByVal Y As Single) As Single
            Return Height - Y
        End Function

        Protected Function Transform(ByVal X As Single, ByVal Y As Single) As PointF
            Return New PointF(X, Height - Y)
        End Function

        Protected Function Transform(ByVal P As PointF) As PointF
            Return New PointF(P.X, Height - P.Y)
        End Function

        ''' <summary>
        ''' Shifts a point by an offset and does not touch the Y orientation, so the result stays in
        ''' whatever coordinate system the input used.
        ''' </summary>
        Friend Shared Function Translate(ByVal P As PointF, ByVal X As Single, ByVal Y As Single) As PointF
            Dim M As SizeF = New SizeF(X, Y)
            Return PointF.Add(P, M)
        End Function

        Friend Shared Function Translate(ByVal P As PointF, ByVal M As SizeF) As PointF
            Return PointF.Add(P, M)
        End Function

        ''' <summary>
        ''' Centres the header horizontally between the side margins and vertically in the top
        ''' margin. The Y passed in is in diagram coordinates and becomes TopSpace \ 2 - Size.Height
        ''' \ 2 on screen: with TopSpace 50 and a 20 pixel high text the top of the text lands at
        ''' 15. The font is rebuilt from the control font, using HeaderSize as the size.
        ''' </summary>
        Protected Overridable Sub DrawHeader()
            Dim F As Font = New Font(Font.FontFamily, mHeaderSize, Font.Style)
            Dim Size As Size = MeasureString(mHeader, F)
            Dim B As Brush = New SolidBrush(mHeaderColor)
            DrawString(mHeader, F, B, LeftSpace + (Width - Space.Horizontal - Size.Width) \ 2, Height - TopSpace \ 2 + Size.Height \ 2)
            F.Dispose()
            B.Dispose()
        End Sub

        ''' <summary>
        ''' The drawing helpers take diagram coordinates and flip each Y value before passing it to
        ''' G.
        ''' </summary>
        Friend Overridable Sub DrawLine(ByVal P As Pen, ByVal P1 As PointF, ByVal P2 As PointF)
            G.DrawLine(P, Transform(P1), Transform(P2))
        End Sub

        Friend Overridable Sub DrawLine(ByVal P As Pen, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
            G.DrawLine(P, X1, Transform(Y1), X2, Transform(Y2))
        End Sub

        Friend Overridable Sub DrawString(ByVal Text As String, ByVal F As Font, ByVal B As Brush, ByVal Pos As PointF)
            G.DrawString(Text, F, B, Transform(Pos))
        End Sub

        Friend Overridable Sub DrawString(ByVal Text As String, ByVal F As Font, ByVal B As Brush, ByVal X As Single, ByVal Y As Single)
            G.DrawString(Text, F, B, X, Transform(Y))
        End Sub

        ''' <summary>
        ''' Pos is the bottom-left corner in diagram coordinates, so the screen top edge is found
        ''' from Pos.Y + S.Height.
        ''' </summary>
        Friend Overridable Sub FillRectangle(ByVal B As Brush, ByVal Pos As PointF, ByVal S As SizeF)
            G.FillRectangle(B, Pos.X, Transform(Pos.Y + S.Height), S.Width, S.Height)
        End Sub

        ''' <summary>
        ''' In a rectangle built in diagram coordinates, Bottom (Y + Height) is the highest edge,
        ''' which becomes the screen top. A rectangle at Y 77, height 6, in a 300 high control is
        ''' filled from screen Y 217.
        ''' </summary>
        Friend Overridable Sub FillRectangle(ByVal B As Brush, ByVal R As RectangleF)
            G.FillRectangle(B, R.Left, Transform(R.Bottom), R.Width, R.Height)
        End Sub

        ''' <summary>
        ''' Only the first Count points are transformed and drawn, so a caller can pass a larger
        ''' array that is only partly filled.
        ''' </summary>
        Friend Overridable Sub FillPolygon(ByVal B As Brush, ByVal Points() As PointF, ByVal Count As Integer)
            Dim TransPoints(Count - 1) As PointF
            For I As Integer = Points.GetLowerBound(0) To Count - 1
                TransPoints(I) = Transform(Points(I))
            Next
            G.FillPolygon(B, TransPoints)
        End Sub

        ''' <summary>
        ''' Measurement wraps at the control width and uses the typographic format; ToSize truncates
        ''' the fractional size to whole pixels.
        ''' </summary>
        Friend Overridable Function MeasureString(ByVal Text As String, ByVal F As Font) As Size
            Return G.MeasureString(Text, F, Me.Width, StringFormat.GenericTypographic).ToSize
        End Function

        ''' <summary>
        ''' Draws the diagram
        ''' </summary>
        Public Overridable Sub Draw()
            Dim Region As Region
            Dim CS As CoordinateSystem

            ' Order matters: the coordinate systems are drawn first without a graph clip, then the
            ' graphs inside the clip, and the header last on top.
            G = Canvas.Graphics
            G.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
            G.Clear(Me.BackColor)

            'Draw the components
            For Each CS In mCoordinateSystemList
                ' Each coordinate system draws itself, presumably through the Friend helpers,
                ' which need G to be set.
                CS.Draw()
            Next

            'Draw the graphs
            Region = G.Clip
            ' The clip rectangle is in screen coordinates, with Y growing downwards, so its top is
            ' TopSpace and its height excludes both vertical margins. Graph drawing that leaves
            ' the plot area is cut off here.
            Dim GraphClip As New Region(New Rectangle(LeftSpace, TopSpace, Width - LeftSpace - RightSpace, Height - BottomSpace - TopSpace))
            G.Clip = GraphClip
            For I As Integer = 0 To mGraphList.Count - 1
                mGraphList.Item(I).Draw()
            Next
            G.Clip = Region
            ' The clip setter keeps a copy, so both regions can go.
            GraphClip.Dispose()
            Region.Dispose()

            ' The header is drawn after the original clip is restored, so it can use the margin
            ' that the graph clip excludes.
            DrawHeader()

            G.Dispose()
            G = Nothing

            ' The flag is cleared last, so any ForceRedraw raised while the graphs draw is dropped
            ' along with the request that started this draw.
            Me.NeedRedraw = False
        End Sub

        ''' <summary>
        ''' Only sets the owner of the coordinate system; the diagram does not add it to
        ''' CoordinateSystemList here.
        ''' </summary>
        Public Sub AddCoordinateSystem(ByVal CS As CoordinateSystem)
            CS.Owner = Me
            NeedRedraw = True
        End Sub

        Public Sub RemoveCoordinateSystem(ByVal CS As CoordinateSystem)
            ' The list is walked from the end so that RemoveAt does not shift items that have not
            ' been checked yet. Every graph bound to the coordinate system is removed with it.
            Dim I As Integer = mGraphList.Count - 1
            While I >= 0
                Dim G As Graph = mGraphList.Item(I)
                If Object.ReferenceEquals(G.CoordinateSystem, CS) Then
                    mGraphList.RemoveAt(I)
                End If
                I -= 1
            End While
            mCoordinateSystemList.Remove(CS)
            NeedRedraw = True
        End Sub

        Public Sub AddGraph(ByVal G As Graph)
            G.Owner = Me
            Me.NeedRedraw = True
        End Sub

        Public Sub RemoveGraph(ByVal G As Graph)
            mGraphList.Remove(G)
            Me.NeedRedraw = True
        End Sub

#End Region

#Region " Event handlers "
        ''' <summary>
        ''' Handles resize
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            MyBase.OnResize(e)
            ' A minimised or collapsed control reports a zero size, and the canvas is left at its
            ' last valid size in that case.
            If Size.Width > 0 AndAlso Size.Height > 0 Then
                mCanvas.Resize(Size)
                NeedRedraw = True
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Paint event handler
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            ' The canvas is redrawn only when something changed; otherwise the cached bitmap is
            ' copied as it is.
            If NeedRedraw Then
                Draw()
            End If
            e.Graphics.DrawImage(mCanvas.Bitmap, New Point(0, 0))
        End Sub
#End Region

#Region " Constructor "

        Public Sub New()
            InitializeComponent()
            mHeader = "Diagram"
            mHeaderSize = 16.0F
            mHeaderColor = Drawing.Color.Black
            mSpace = New Padding(50, 50, 50, 40)
            MyBase.BackColor = Drawing.Color.White
            mCoordinateSystemList = New CoordinateSystemList
            mGraphList = New Collection(Of Graph)
            ' The canvas is created at the size the control has at construction, and OnResize
            ' adjusts it later.
            mCanvas = New Canvas(Me, Width, Height)
            mNeedRedraw = True
        End Sub

#End Region

    End Class

End Namespace
