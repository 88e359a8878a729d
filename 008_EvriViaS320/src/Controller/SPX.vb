' Declares the SPX class in the Controller namespace; it has no members.
Namespace Controller
Public Class SPX
End Class
End Namespace
