Imports System.Net
Imports EvriVia.Core
Imports EvriVia.Network

Imports EvriVia.PrisaTec
Imports EvriVia.S320.Controller
Imports EvriVia.S320.Controller.Link

''' <summary>
''' Orders DiscoverDialog.DiscoveredController items by one column, in the direction chosen through
''' Column and ReverseOrder.
''' </summary>
Public Class DiscoveredControllerComparer
    Implements IComparer

    ''' <summary>
    ''' Column index. Compare also uses it directly as the SubItems index for non-address columns.
    ''' </summary>
    Private mColumn As Integer
    ''' <summary>
    ''' Compare applies this last by negating its result. SortOrder.None leaves the result
    ''' unchanged, so items sort as ascending.
    ''' </summary>
    Private mOrder As SortOrder

    Public Property Column() As Integer
        Get
            Return (mColumn)
        End Get
        Set
            ' A new column always starts ascending. Setting the same column keeps the order,
            ' so ReverseOrder can flip it.
            If mColumn <> Value Then
                mColumn = Value
                mOrder = SortOrder.Ascending
            End If
        End Set
    End Property

    Public ReadOnly Property Order() As SortOrder
        Get
            Return (mOrder)
        End Get
    End Property

    Public Sub ReverseOrder()
        ' SortOrder.None is left unchanged.
        Select Case mOrder
            Case SortOrder.Ascending
                mOrder = SortOrder.Descending
            Case SortOrder.Descending
                mOrder = SortOrder.Ascending
        End Select
    End Sub

    ''' <summary>
    ''' Both arguments must be DiscoverDialog.DiscoveredController, or DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal Left As Object, ByVal Right As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim itemA As DiscoverDialog.DiscoveredController = DirectCast(Left, DiscoverDialog.DiscoveredController)
        Dim itemB As DiscoverDialog.DiscoveredController = DirectCast(Right, DiscoverDialog.DiscoveredController)
        Dim Result As Integer

        Dim bytesA() As Byte
        Dim bytesB() As Byte
        Dim i As Integer

        Select Case Column
            Case DiscoverDialog.DiscoveredController.Columns.Address
                bytesA = itemA.IPAddress.GetAddressBytes()
                bytesB = itemB.IPAddress.GetAddressBytes()
                ' bytesB is indexed with bytesA's bounds, so both addresses need the same byte
                ' count.
                For i = bytesA.GetLowerBound(0) To bytesA.GetUpperBound(0)
                    Result = CInt(bytesA(i)) - CInt(bytesB(i))
                    If Result <> 0 Then
                        Exit For
                    End If
                Next
            Case Else
                ' Other columns use String.Compare on the subitem text at mColumn, which is
                ' culture-sensitive and case-sensitive.
                Result = String.Compare(itemA.SubItems(mColumn).Text, itemB.SubItems(mColumn).Text)
        End Select

        ' Negating only flips the sign, so equal items still return 0.
        If mOrder = SortOrder.Descending Then
            Result = -Result
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Unlike the Column setter, the constructor keeps the given order instead of resetting it to
    ''' ascending.
    ''' </summary>
    Public Sub New(ByVal Column As Integer, Optional ByVal Order As SortOrder = SortOrder.Ascending)
        mColumn = Column
        mOrder = Order
    End Sub
End Class
