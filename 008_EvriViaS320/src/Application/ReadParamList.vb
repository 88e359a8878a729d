' Keyed collection of ReadParam objects looked up by name, such as "R0012"; adding a duplicate
' name throws.
Namespace Application

    Public Class ReadParamList
        Inherits Collections.ObjectModel.KeyedCollection(Of String, ReadParam)

        Protected Overrides Function GetKeyForItem(ByVal Item As ReadParam) As String
            Return Item.Name
        End Function

    End Class

End Namespace
