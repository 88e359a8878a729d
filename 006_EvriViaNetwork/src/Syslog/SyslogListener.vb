Imports System.Net
Imports EvriVia.Logging

Namespace Syslog
''' <summary>
''' Adapts LogListener by sending every written entry through its own Client, which has exactly one
''' target set up in the constructor.
''' </summary>
Public Class SyslogListener
    Inherits LogListener

    Private mClient As Client


    ''' <summary>
    ''' Gibt eine neue Logeinstellung aus
    ''' </summary>
    ''' <param name="Level"></param>
    ''' <param name="Timestamp"></param>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Overrides Sub Write(ByVal Level As Integer, ByVal Timestamp As Date, ByVal Msg As String)
        ' Level becomes the severity value; the facility and tag come from the client's target.
        mClient.Send(Timestamp, New Severity(Level), Msg)
    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Server">Adresse des Serverport, dem die Daten zugesandt werden sollen</param>
    ''' <param name="Facility">Die gewünsche Facilitykennung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Server As IPAddress, ByVal Facility As Facility)
        ' Without a port, the client sends to port 514.
        mClient = New Client(Server, Facility)
    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Server">Adresse des Serverport, dem die Daten zugesandt werden sollen</param>
    ''' <param name="Facility">Die gewünsche Facilitykennung</param>
    ''' <param name="Tag">Die gewünschte Tagkennung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Server As IPEndPoint, ByVal Facility As Facility, Optional ByVal Tag As String = "")
        mClient = New Client(Server, Facility, Tag)
    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Server">Adresse des Serverport, dem die Daten zugesandt werden sollen</param>
    ''' <param name="Facility">Die gewünsche Facilitykennung</param>
    ''' <param name="Tag">Die gewünschte Tagkennung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Server As String, ByVal Facility As Facility, Optional ByVal Tag As String = "")

        Dim RemoteHost As IPHostEntry
        Dim RemoteAddress As IPAddress

        ' Only the first resolved address is used. A failed lookup throws from this constructor.
        RemoteHost = Dns.GetHostEntry(Server)
        RemoteAddress = RemoteHost.AddressList(0)

        mClient = New Client(RemoteAddress, Facility, Tag)
    End Sub

End Class
End Namespace
