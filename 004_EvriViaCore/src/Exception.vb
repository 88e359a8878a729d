Public Class Exception
  Inherits System.Exception

  Public Sub New()
    MyBase.New
  End Sub

  Public Sub New(ByVal Msg As String)
    MyBase.New(Msg)
  End Sub

  Public Sub New(ByVal Msg As String, ByVal Inner As System.Exception)
    MyBase.New(Msg, Inner)
  End Sub

  Public Overridable ReadOnly Property PopupText As String
    Get
      ' The full type name comes before the message, e.g. "EvriVia.Core.Exception: text";
      ' subclasses override this for their own wording.
      Return Me.GetType.ToString & ": " & Message()
    End Get
  End Property

  Public Overridable ReadOnly Property PopupTitle As String
    Get
      Return "Unbehandelte Ausnahme!"
    End Get
  End Property

End Class
