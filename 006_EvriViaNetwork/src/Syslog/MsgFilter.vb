Namespace Syslog
''' <summary>
''' Basisklasse aller Nachrichtenfilter
''' </summary>
''' <remarks></remarks>
Public MustInherit Class MsgFilter

    ''' <summary>
    ''' Liefert True zurück, wenn die Nachricht weitergeleitet werden soll
    ''' </summary>
    ''' <param name="M">Zu prüfende Nachricht</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function PassTrough(ByVal M As Msg) As Boolean

End Class
End Namespace
