' Abstract base for one digit in Display, where subclasses supply the Code value that Display's
' indexer reads and writes.
Imports System.ComponentModel
Imports EvriVia.PrisaTec.Utility

Friend MustInherit Class DisplayDigit
    Inherits S320DisplayItem

    <Category("Appearance")> _
    <Description("Determines the displayed digit")> _
    Public MustOverride Property Code() As Integer

    Public Sub New()
        MyBase.New(True)
    End Sub
End Class
