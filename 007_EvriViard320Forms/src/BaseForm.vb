Public Class BaseForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Each read of the resource makes a new icon, so the shared icon is read once.
	''' </summary>
	Private Shared ReadOnly mDefaultIcon As System.Drawing.Icon = My.Resources.Resources.rd320

	''' <summary>
	''' Designer hook: Icon is serialized only when not the shared icon.
	''' </summary>
	Private Function ShouldSerializeIcon() As Boolean
		Return Me.Icon IsNot mDefaultIcon
	End Function

	Private Sub ResetIcon()
		Me.Icon = mDefaultIcon
	End Sub

	Public Sub New()
		ResetIcon()
	End Sub
End Class
