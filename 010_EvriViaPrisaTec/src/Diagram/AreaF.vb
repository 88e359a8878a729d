' A value type for a rectangle in floating-point coordinates, stored as a location point plus a
' size. Its edges are derived on demand from those two fields. After construction only the width
' and height can be changed, and hit testing and equality read the same two fields.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing

Namespace Diagram
    Public Structure AreaF
        Private mLocation As PointF
        Private mSize As SizeF

        ''' <summary>
        ''' Bottom is the location's Y and Top adds the height, so the location is the lower corner
        ''' when Y grows upward; Left and Right follow the usual X order.
        ''' </summary>
        Public ReadOnly Property Bottom() As Single
            Get
                Return mLocation.Y
            End Get
        End Property
        Public ReadOnly Property Top() As Single
            Get
                Return mLocation.Y + mSize.Height
            End Get
        End Property
        Public ReadOnly Property Left() As Single
            Get
                Return mLocation.X
            End Get
        End Property
        Public ReadOnly Property Right() As Single
            Get
                Return mLocation.X + mSize.Width
            End Get
        End Property

        ''' <summary>
        ''' Resizing keeps the location fixed, so Right and Top move while Left and Bottom stay
        ''' where they are.
        ''' </summary>
        Public Property Width() As Single
            Get
                Return mSize.Width
            End Get
            Set(ByVal value As Single)
                mSize.Width = value
            End Set
        End Property
        Public Property Height() As Single
            Get
                Return mSize.Height
            End Get
            Set(ByVal value As Single)
                mSize.Height = value
            End Set
        End Property

        ''' <summary>
        ''' Both edges are inclusive on each axis, so the area (0, 0, 10, 5) contains (10, 5). With
        ''' a negative width or height, no X or Y value passes the test.
        ''' </summary>
        Public Function Contains(ByVal X As Single, ByVal Y As Single) As Boolean
            If X >= mLocation.X AndAlso X <= (mLocation.X + mSize.Width) AndAlso _
               Y >= mLocation.Y AndAlso Y <= (mLocation.Y + mSize.Height) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function Contains(ByVal P As PointF) As Boolean
            If P.X >= mLocation.X AndAlso P.X <= (mLocation.X + mSize.Width) AndAlso _
               P.Y >= mLocation.Y AndAlso P.Y <= (mLocation.Y + mSize.Height) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Overrides Function Equals(ByVal Obj As Object) As Boolean
            If Obj Is Nothing Then Return False
            ' Only another AreaF can compare equal; location and size must match exactly, with no
            ' tolerance for floating-point rounding.
            If Obj.GetType IsNot Me.GetType Then Return False

            Dim A As AreaF = CType(Obj, AreaF)
            If A.mLocation <> mLocation OrElse A.mSize <> mSize Then Return False
            Return True
        End Function
        Public Function Empty() As Boolean
            ' An area counts as empty when either dimension is zero, e.g. (0, 0, 10, 0); an area
            ' with negative sizes is not empty.
            If mSize.Width <> 0 AndAlso mSize.Height <> 0 Then Return False
            Return True
        End Function

        Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single)
            ' Me.New() zero-initialises the structure before the fields are assigned.
            Me.New()
            mLocation.X = X
            mLocation.Y = Y
            mSize.Width = Width
            mSize.Height = Height
        End Sub
        Public Sub New(ByVal Location As PointF, ByVal Size As SizeF)
            Me.New()
            mLocation = Location
            mSize = Size
        End Sub

    End Structure

End Namespace
