' Keeps Dimension objects indexed by each one's Name, so adding a second Dimension with the same
' name throws.
Imports System.Collections.ObjectModel

Public Class DimensionList
  Inherits KeyedCollection(Of String, Dimension)
  Protected Overrides Function GetKeyForItem(ByVal Item As Dimension) As String
    Return Item.Name
  End Function
  Public Sub New()
    Return
  End Sub
  Public Sub New(ByVal List() As Dimension)
    Dim I As Integer
    For I = LBound(List) To UBound(List)
      Me.Add(List(I))
    Next
  End Sub
End Class
