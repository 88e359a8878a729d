' Program subclass that is offered as a designer toolbox component; both constructors call
' AddParams after the base constructor runs.
Imports EvriVia.S320.DataTypes

Namespace Application
<System.ComponentModel.ToolboxItem(True), System.ComponentModel.DesignerCategory("Code")> Public Class LMF_6_3
  Inherits Program

#Region "Parameter"
  ''' <summary>
  ''' Hook for registering parameters; as shown, it adds none.
  ''' </summary>
  Protected Sub AddParams()
  End Sub
#End Region

#Region "New"
  Public Sub New()
    MyBase.New()
    AddParams()
  End Sub
  Public Sub New(ByVal D As Controller.Device)
    MyBase.New(D)
    AddParams()
  End Sub
#End Region

End Class
End Namespace
