''' <summary>
''' Range (Bereich) representiert einen Bereich zwischen distinct Comparable Objects.
''' </summary>
<Serializable()> _
Public Class Range(Of T As IComparable(Of T))
    Implements IRange(Of T)
    Implements ICloneable


#Region "data"
    ''' <summary>
    ''' Invariant kept by the setters and the constructor: mStart compares less than or equal to
    ''' mEnd.
    ''' </summary>
    Private mStart As T
    Private mEnd As T
#End Region

#Region "public"
#Region "properties"
    Public Property [End]() As T
        Get
            Return mEnd
        End Get
        Set(ByVal Val As T)
            ' Because each setter checks against the other bound, moving [1:3] to [5:8] needs End
            ' set first; setting Start to 5 while End is still 3 throws.
            If Val.CompareTo(mStart) < 0 Then
                Throw New ArgumentOutOfRangeException("Val", "End must be greater or equal than Start")
            End If
            mEnd = Val
        End Set
    End Property

    Public Property Start() As T
        Get
            Return mStart
        End Get
        Set(ByVal Val As T)
            If Val.CompareTo(mEnd) > 0 Then
                Throw New ArgumentOutOfRangeException("Val", "Start must be less or equal than End ")
            End If

            mStart = Val
        End Set
    End Property
#End Region

    Public Overrides Function ToString() As String
        ' Example: Start 1 and End 3 give "[1:3]".
        Return "[" & Me.Start.ToString & ":" & Me.End.ToString & "]"
    End Function

    Public Function Contains(ByVal Val As T) As Boolean Implements IRange(Of T).Contains
        ' Bounds are inclusive: [1:3] contains 1, 2 and 3 but not 0 or 4.
        If mStart.CompareTo(Val) > 0 OrElse mEnd.CompareTo(Val) < 0 Then Return False
        Return True
    End Function

    Public Function Overlaps(ByVal R As IRange(Of T)) As Boolean Implements IRange(Of T).Overlaps
        ' Two ranges overlap when either contains a bound of the other, bounds inclusive, so
        ' [1:3] and [3:5] overlap, and so do [1:10] and [3:5].
        If R.Contains(mStart) OrElse R.Contains(mEnd) Then Return True
        ' The reverse test needs the other range's bounds, which only a Range exposes; for any
        ' other IRange just the first check decides.
        Dim Other As Range(Of T) = TryCast(R, Range(Of T))
        If Other IsNot Nothing AndAlso (Contains(Other.Start) OrElse Contains(Other.End)) Then Return True
        Return False
    End Function

    Public Shared Function Overlaps(ByVal R1 As IRange(Of T), ByVal R2 As IRange(Of T)) As Boolean
        ' Delegates to R1's own Overlaps, so the result follows R1's implementation.
        Return R1.Overlaps(R2)
    End Function


    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Goes through the two-argument constructor, so the copy is built with the same ordered
        ' bounds.
        Return New Range(Of T)(Start, [End])
    End Function
#End Region

#Region "public High Level"
    Public Sub New()
    End Sub

    Public Sub New(ByVal Start As T, ByVal [End] As T)
        ' Equal bounds are allowed, giving a single-value range such as [2:2].
        If Start.CompareTo([End]) > 0 Then Throw New ArgumentException("Wrong order for Start and End")

        mStart = Start
        mEnd = [End]
    End Sub
#End Region
End Class
