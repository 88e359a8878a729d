' Keyed collection of ConfigParam items, looked up by each item's Name, so adding a second item
' with the same name is rejected.
Imports System.Collections.ObjectModel

Namespace Application

  Public Class ConfigParamList
  Inherits KeyedCollection(Of String, ConfigParam)

    Protected Overrides Function GetKeyForItem(ByVal Item As ConfigParam) As String
      Return Item.Name
    End Function

    Public Sub New()
    End Sub

  End Class
End Namespace
