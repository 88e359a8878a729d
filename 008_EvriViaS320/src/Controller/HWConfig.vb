Namespace Controller

''' -----------------------------------------------------------------------------
''' <summary>
''' Enthält die Konfiguration der Hardware, also des Controllers und der DMR-Steckkarten
''' </summary>
''' -----------------------------------------------------------------------------
Public Class HWConfig
End Class

End Namespace
