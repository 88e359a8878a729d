Namespace Syslog
''' <summary>
''' Durch Kombination mehrerer Filterklassen mit AND
''' </summary>
''' <remarks>Die Kombination mit AND passiert intern durch Aufrufen der einzelnen Filteroperationen.
''' Die erste Filteroperation, die False liefert, unterbricht die weitere Auswertung. Die Operation
''' liefert daraufhin ebenfalls False.
''' Sind dagegen alle Filteroperationen mit True erfolgt, so wird die Filteroperation
''' ebenfalls mit True beendet.
''' </remarks>
Public Class SerialMsgFilter
    Inherits CombiMsgFilter

    ''' <summary>
    ''' Liefert True zurück, wenn die Nachricht weitergeleitet werden soll
    ''' </summary>
    ''' <param name="M"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function PassTrough(ByVal M As Msg) As Boolean
        ' Evaluated in insertion order, stopping at the first False. Later filters are not called,
        ' so cheap filters belong first.
        For Each Filter As MsgFilter In mFilterList

            ' Wird FALSE zurückgegeben, so ist der Test auf Erfolg erledigt.
            If Not Filter.PassTrough(M) Then Return False

        Next

        ' An empty list lets every message pass.
        Return True
    End Function


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

End Class
End Namespace
