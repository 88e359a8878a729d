''' <summary>
''' Span of comparable values that answers membership and overlap queries.
''' </summary>
Public Interface IRange(Of T As IComparable(Of T))

    Function Contains(ByVal Val As T) As Boolean

    Function Overlaps(ByVal R As IRange(Of T)) As Boolean
End Interface
