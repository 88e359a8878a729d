Public NotInheritable Class AboutDlg

    Private Sub AboutDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Labels are padded with tabs so the values line up. Description gets one tab because its
        ' label is longer. Word wrap is off in both boxes.
        Me.ProgramTextBox.Text = _
            "Program:" & vbTab & vbTab & My.Application.Info.ProductName & vbCrLf & _
            "Copyright:" & vbTab & vbTab & My.Application.Info.Copyright & vbCrLf & _
            "Company:" & vbTab & vbTab & My.Application.Info.CompanyName & vbCrLf & _
            "Description:" & vbTab & My.Application.Info.Description

        ' Every value here comes from ApplicationData.
        Me.InfoTextBox.Text = _
            "SVN Revision:" & vbTab & ApplicationData.SVNRevision & vbCrLf & _
            "SVN Repo URL:" & vbTab & ApplicationData.SVNRepoUrl & vbCrLf & _
            "Last change: " & vbTab & ApplicationData.SVNLastChangeDate & vbCrLf & _
            "Compile date:" & vbTab & ApplicationData.CompileDate
    End Sub

End Class
