Public Class CoreTests
  <Fact>
  Public Sub IconFollowsStyleBits()
    Assert.Same(Core.MessageBox.StopIcon, Core.MessageBox.GetIcon(Core.MsgBoxStyle.Hand Or Core.MsgBoxStyle.YesNo))
    Assert.Same(Core.MessageBox.SuccessIcon, Core.MessageBox.GetIcon(Core.MsgBoxStyle.Success))
    Assert.Null(Core.MessageBox.GetIcon(Core.MsgBoxStyle.OkCancel))
  End Sub
End Class
