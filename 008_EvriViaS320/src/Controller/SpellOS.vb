' Declares the SpellOS class in the Controller namespace; it has no members.
Namespace Controller
Public Class SpellOS
End Class
End Namespace
