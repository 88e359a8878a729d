Namespace Syslog
''' <summary>
''' Durch Kombination mehrerer Filterklassen mit OR
''' </summary>
''' <remarks>Die Kombination mit OR passiert intern durch Aufrufen der einzelnen Filteroperationen.
''' Die erste Filteroperation, die True liefert, unterbricht die weitere Auswertung. Die Operation
''' liefert daraufhin ebenfalls True.
''' Sind dagegen alle Filteroperationen mit False erfolgt, so wird die Filteroperation
''' ebenfalls mit False beendet.
''' </remarks>
Public Class ParallelMsgFilter
    Inherits CombiMsgFilter

    ''' <summary>
    ''' Liefert True zurück, wenn die Nachricht weitergeleitet werden soll
    ''' </summary>
    ''' <param name="M"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function PassTrough(ByVal M As Msg) As Boolean
        ' Evaluated in insertion order, stopping at the first True. Later filters are not called,
        ' so cheap filters belong first.
        For Each Filter As MsgFilter In mFilterList

            ' Wird TRUE zurückgegeben, so ist der Test auf Erfolg erledigt.
            If Filter.PassTrough(M) Then Return True

        Next

        ' An empty list lets no message pass.
        Return False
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
