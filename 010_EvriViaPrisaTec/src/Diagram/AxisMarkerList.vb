' Keeps an axis's markers in insertion order and indexes them by each marker's Id, so a duplicate
' Id is rejected on Add.
Imports System.Collections.ObjectModel

Namespace Diagram
	Public Class AxisMarkerList
		Inherits KeyedCollection(Of String, AxisMarker)

		Protected Overloads Overrides Function GetKeyForItem(Item As AxisMarker) As String
			Return Item.Id
		End Function

		Protected Overloads Function Contains( Item AS AxisMarker) As Boolean
			Return MyBase.Contains( GetKeyForItem(Item) )
		End Function
	End Class
End Namespace
