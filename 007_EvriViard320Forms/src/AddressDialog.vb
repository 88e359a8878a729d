' Lets the user pick a name, either from a saved most-recent list or from a discovery dialog, and
' OK is enabled only while text is present. On close the window position is stored, and on OK the
' chosen name moves to the top of the list, which is written back to settings.
Imports System.Collections.Specialized

Public Class AddressDialog
	Private Sub NameComboBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles NameComboBox.TextChanged
		' An OK result therefore always carries a non-empty name.
		OkBtn.Enabled = (Len(NameComboBox.Text) > 0)
	End Sub

	Private Sub DiscoverButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles DiscoverButton.Click
		Dim DiscoverDlg As DiscoverDialog
		Dim ret As DialogResult
		DiscoverDlg = New DiscoverDialog
		ret = DiscoverDlg.ShowDialog
		' Any other result leaves the current text unchanged.
		If ret = DialogResult.OK Then NameComboBox.Text = DiscoverDlg.GetController
		DiscoverDlg.Dispose()
	End Sub

	Private Sub AddressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles Me.Load
		Dim i As Integer

		' An empty point means no position was saved yet, so the default location is kept.
		If Not My.Settings.AddressDialogPos.IsEmpty Then
			Me.Location = My.Settings.AddressDialogPos
		End If

		If My.Settings.LastUsedAddr IsNot Nothing Then
			For i = 0 To My.Settings.LastUsedAddr.Count - 1
				NameComboBox.Items.Add(My.Settings.LastUsedAddr.Item(i))
			Next i
			If NameComboBox.Items.Count > 0 Then NameComboBox.Text = NameComboBox.Items.Item(0).ToString
		End If
	End Sub

	Private Sub AddressDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
	Handles Me.FormClosed
		Dim addrName As String
		Dim i As Integer

		My.Settings.AddressDialogPos = Me.Location

		If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
			addrName = NameComboBox.Text
			i = NameComboBox.Items.IndexOf(addrName)

			' The cap applies only to new names: with MaxDropDownItems of 8 and 8 saved, the
			' oldest is dropped, so the list stays at 8.
			If i >= 0 Then
				' It is already in the list. Remove it and move the latest entry to the top.
				NameComboBox.Items.RemoveAt(i)

			ElseIf NameComboBox.Items.Count >= NameComboBox.MaxDropDownItems Then
				' Remove last entry.
				NameComboBox.Items.RemoveAt(NameComboBox.Items.Count - 1)
			End If
			' Insert new name at first position.
			NameComboBox.Items.Insert(0, addrName)
			NameComboBox.Text = addrName

			If My.Settings.LastUsedAddr Is Nothing Then
				My.Settings.LastUsedAddr = New System.Collections.Specialized.StringCollection
			End If

			' The list is rebuilt in display order, most recent first.
			My.Settings.LastUsedAddr.Clear()
			For i = 0 To NameComboBox.Items.Count - 1
				My.Settings.LastUsedAddr.Insert(i, NameComboBox.Items(i).ToString)
			Next
		End If
	End Sub

End Class
