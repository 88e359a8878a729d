''' <summary>
''' A Display whose constructor fills it with four AlphaNumericDigit instances through the inherited
''' AddDigit.
''' </summary>
Friend Class AlphaNumericDisplay
	Inherits Display

	Public Sub New()
		For Index As Integer = 0 To 3
			AddDigit(New AlphaNumericDigit)
		Next
	End Sub

End Class
