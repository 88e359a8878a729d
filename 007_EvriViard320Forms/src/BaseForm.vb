Public Class BaseForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Designer hook: Icon is serialized only when not the shared icon.
	''' </summary>
	Private Function ShouldSerializeIcon() As Boolean
		Return Me.Icon IsNot My.Resources.Resources.rd320
	End Function

	Private Sub ResetIcon()
		Me.Icon = My.Resources.Resources.rd320
	End Sub

	Public Sub New()
		ResetIcon()
	End Sub
End Class
