Namespace Syslog
''' <summary>
''' Filtert Nachrichten nach ihrer Einstufung
''' </summary>
''' <remarks></remarks>
Public Class SeverityMsgFilter
    Inherits MsgFilter


    Private mSeverity As Severity
    ''' <summary>
    ''' False unless the constructor is given True.
    ''' </summary>
    Private mExact As Boolean


#Region "Properties"

    ''' <summary>
    ''' Die geforderte Einstufung 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Severity() As Severity
        Get
            ' Returns a separate instance, so changing it does not alter this filter.
            Return New Severity(CInt(mSeverity))
        End Get
        Set(ByVal value As Severity)
            mSeverity = value
        End Set
    End Property


    ''' <summary>
    ''' Bestimmt, ob die geforderte Einstufung exakt passen muss
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Ist der Wert False, dann werden generell nur Meldungen gefiltert, deren 
    ''' Einstufung höher oder gleich der geforderten Einstufung ist. Ist der Wert True, dann
    ''' müssen Meldungen exakt die geforderte Einstufung haben.
    ''' </remarks>
    Public Property Exact() As Boolean
        Get
            Return mExact
        End Get
        Set(ByVal value As Boolean)
            mExact = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Liefert True zurück, wenn die Nachricht weitergeleitet werden soll
    ''' </summary>
    ''' <param name="M"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function PassTrough(ByVal M As Msg) As Boolean
        ' In exact mode only equal severities pass.
        If mExact Then Return (Me.Severity = M.Severity)

        ' Otherwise the result depends on the Severity comparison operator: a message passes when
        ' the stored severity compares less than or equal to its own.
        Return (Me.Severity <= M.Severity)
    End Function


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Severity">Die gewünschte Einstufung</param>
    ''' <param name="Exact">Gibt an, ob Nachrichten Exakt oder auch aller höhere Einstufungen</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Severity As Severity, Optional ByVal Exact As Boolean = False)
        mSeverity = Severity
        mExact = Exact
    End Sub

End Class
End Namespace
