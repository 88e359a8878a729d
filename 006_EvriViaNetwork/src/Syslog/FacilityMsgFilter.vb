Namespace Syslog
''' <summary>
''' Filtert Nachrichten mit einer bestimmten Dienstkennung
''' </summary>
''' <remarks></remarks>
Public Class FacilityMsgFilter
    Inherits MsgFilter


    Private mFacility As Facility


#Region "Properties"

    ''' <summary>
    ''' Die geforderte Einstufung 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Facility() As Facility
        Get
            ' Returns a separate instance, so changing its Value does not alter this filter.
            Return New Facility(CInt(mFacility))
        End Get
        Set(ByVal value As Facility)
            mFacility = value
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
        ' Exact match only, compared by value through the Facility equality operator.
        Return (Me.Facility = M.Facility)
    End Function


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Facility">Die gewünschte Facility</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Facility As Facility)
        mFacility = Facility
    End Sub

End Class
End Namespace
