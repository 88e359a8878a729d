Imports System.Collections.ObjectModel

Namespace Controller

''' -----------------------------------------------------------------------------
''' <summary>
''' Liste von Controllern
''' </summary>
''' -----------------------------------------------------------------------------
Public Class DeviceList
	Inherits Collection(Of Device)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Index des Controllers mit der angegebenen Seriennummer finden, oder -1 wenn
	''' nicht gefunden.
	''' </summary>
	''' <param name="Serial">Seriennummer</param>
	''' -----------------------------------------------------------------------------
	Public Function FindSerialIndex(ByVal Serial As String) As Integer
		' Linear scan from index 0, so with duplicate serials the lowest index wins. An empty list
		' returns -1.
		Dim i As Integer = 0

		For i = 0 To Count - 1
			If Item(i).Serial = Serial Then
				Return i
			End If
		Next

		Return -1
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Den Controller mit der angegebenen Seriennummer finden, oder Nothing wenn er 
	''' nicht gefunden wurde.
	''' </summary>
	''' <param name="Serial">Seriennummer</param>
	''' -----------------------------------------------------------------------------
	Public Function FindSerial(ByVal Serial As String) As Device
		' Same first-match rule as FindSerialIndex. Nothing means no entry matched.
		Dim i As Integer = FindSerialIndex(Serial)
		If i >= 0 Then
			Return Item(i)
		End If
		Return Nothing
	End Function

End Class

End Namespace
