Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Diagnostics
Imports System.Collections.ObjectModel


Namespace Syslog
''' <summary>
''' Stellt einen Syslog-Client dar
''' </summary>
''' <remarks></remarks>
Public Class Client
    Implements IDisposable


    ''' <summary>
    ''' Gibt das Ziel der Meldungen an
    ''' </summary>
    ''' <remarks></remarks>
    Private Class Target

        ''' <summary>
        ''' The fields are read-only, so a target cannot change after AddServer. ClearServers is the
        ''' only way to remove one.
        ''' </summary>
        Public ReadOnly Server As IPEndPoint
        Public ReadOnly Facility As Facility
        Public ReadOnly Tag As String


        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="Server">Ziel des Servers</param>
        ''' <param name="Facility">Die gewünschte Facilitykennung</param>
        ''' <param name="Tag">Die gewünschte Tagkennung</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Server As IPEndPoint, ByVal Facility As Facility, ByVal Tag As String)

            Me.Facility = Facility
            Me.Server = Server
            Me.Tag = Tag
        End Sub

    End Class


    ''' <summary>
    ''' Delegat für Übertragungsfehler
    ''' </summary>
    ''' <param name="Source">Verweis auf das meldende Client-Objekt</param>
    ''' <param name="ErrorCode">Fehlercode des Sockets</param>
    ''' <remarks></remarks>
    Public Delegate Sub ErrorNotifyDelegate(ByVal Source As Client, ByVal ErrorCode As SocketError)


    ''' <summary>
    ''' Set to Nothing by Dispose, so Send must not be called after disposing.
    ''' </summary>
    Private mSocket As Socket
    ''' <summary>
    ''' Duplicate entries are kept, and each entry receives every message.
    ''' </summary>
    Private mServerList As New Collection(Of Target)
    ''' <summary>
    ''' Empty leaves the hostname field out of the message.
    ''' </summary>
    Private mHostname As String = ""
    Private mIsDisposed As Boolean = False


#Region "Properties"

    ''' <summary>
    ''' Tritt auf, wenn ein Übertragungsfehler aufgetreten ist
    ''' </summary>
    ''' <param name="Source">Verweis auf das meldende Client-Objekt</param>
    ''' <param name="ErrorCode">Fehlercode des Sockets</param>
    ''' <remarks></remarks>
    Public Event ErrorNotify(ByVal Source As Client, ByVal ErrorCode As Net.Sockets.SocketError)


    ''' <summary>
    ''' Hostname des Senders
    ''' </summary>
    ''' <value></value>
    ''' <returns>Der Hostname des Senders</returns>
    ''' <remarks></remarks>
    Public Property Hostname() As String
        Set(ByVal value As String)
            mHostname = value
        End Set
        Get
            Return mHostname
        End Get
    End Property

#End Region


#Region "Dispose"

    ''' <summary>
    ''' Disposefunktion
    ''' </summary>
    ''' <param name="Disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
        ' Errors from Close are swallowed so that Dispose does not throw. A repeated call does
        ' nothing.
        If Not mIsDisposed AndAlso mSocket IsNot Nothing Then
            Try
                mSocket.Close()
            Catch
            End Try

            ' Auf Nothing, damit der Garbage Collector aktiv wird
            mSocket = Nothing
        End If

        mIsDisposed = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


#Region "Methoden"


    ''' <summary>
    ''' Löst das Ereignis ErrorNotify aus, sofern es definiert wurde.
    ''' </summary>
    ''' <param name="ErrorCode">Fehlercode des aufgetretenen Fehlers</param>
    ''' <remarks></remarks>
    Protected Sub OnErrorNotify(ByVal ErrorCode As SocketError)
        ' Raised synchronously on the sending thread. Without handlers the error is dropped.
        RaiseEvent ErrorNotify(Me, ErrorCode)
    End Sub


    ''' <summary>
    ''' Fügt einen Empfänger hinzu
    ''' </summary>
    ''' <param name="Server">Ziel der Meldungen</param>
    ''' <param name="Facility">Die gewünschte Facilitykennung</param>
    ''' <param name="Tag">Die gewünschte Tagkennung</param>
    ''' <remarks></remarks>
    Public Sub AddServer(ByVal Server As IPEndPoint, ByVal Facility As Facility, ByVal Tag As String)
        mServerList.Add(New Target(Server, Facility, Tag))
    End Sub


    ''' <summary>
    ''' Fügt einen Empfänger hinzu
    ''' </summary>
    ''' <param name="Server">Ziel der Meldungen</param>
    ''' <param name="Facility">Die gewünschte Facilitykennung</param>
    ''' <param name="Tag">Die gewünschte Tagkennung</param>
    ''' <remarks></remarks>
    Public Sub AddServer(ByVal Server As IPAddress, ByVal Facility As Facility, ByVal Tag As String)
        ' Port 514 is the standard syslog UDP port.
        AddServer(New IPEndPoint(Server, 514), Facility, Tag)
    End Sub


    ''' <summary>
    ''' Löscht die vorhandene Liste der Server
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearServers()
        mServerList.Clear()
    End Sub


    ''' <summary>
    ''' Eine Eintragung ins Log vornehmen.
    ''' </summary>
    ''' <param name="DT">Zeitstempel des Eintrages</param>
    ''' <param name="Severity">Der Schweregrad des Logeintrages.</param>
    ''' <param name="Msg">Der Text des Logeintrages.</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal DT As DateTime, ByVal Severity As Severity, ByVal Msg As String)
        ' With no servers added, nothing is built or sent and no error is reported.
        Dim SB As New StringBuilder

        ' An alle Empfänger senden
        For Each T As Target In mServerList

            ' The builder is reused for each target; clearing it keeps the previous target's text
            ' out.
            SB.Length = 0

            ' <FACILITY * 8> + <SEVERITY>
            SB.Append("<"c)
            ' Each target uses its own facility, so one message can carry different priorities.
            ' Facility User (1) with severity value 4 gives (1 << 3) Or 4 = 12, so the message
            ' starts with "<12>".
            SB.Append((T.Facility.Value << 3 Or Severity.Value).ToString())
            SB.Append(">"c)

            ' Zeitstempel
            SB.Append(Timestamp.ToString(DT))
            SB.Append(" "c)

            ' Hostname
            If Not String.IsNullOrEmpty(mHostname) Then
                SB.Append(mHostname)
                SB.Append(" "c)
            End If

            ' Tag
            If Not String.IsNullOrEmpty(T.Tag) Then
                ' The tag ends with a colon and no space, and the text follows directly.
                SB.Append(T.Tag)
                SB.Append(":"c)
            End If

            ' Daten
            SB.Append(Msg)

            ' Nachricht verschicken
            Try
                ' ASCII encoding turns every non-ASCII character into "?". Only SocketException is
                ' caught: it is reported and the loop continues with the remaining targets.
                mSocket.SendTo(Encoding.ASCII.GetBytes(SB.ToString()), T.Server)
            Catch E As SocketException
                OnErrorNotify(E.SocketErrorCode)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Eine Eintragung ins Log vornehmen.
    ''' </summary>
    ''' <param name="Severity">Der Schweregrad des Logeintrages.</param>
    ''' <param name="Msg">Der Text des Logeintrages.</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal Severity As Severity, ByVal Msg As String)
        Send(DateTime.UtcNow, Severity, Msg)
    End Sub


    ''' <summary>
    ''' Eine Eintragung ins Log vornehmen.
    ''' </summary>
    ''' <param name="Severity">Der Schweregrad des Logeintrages.</param>
    ''' <param name="Msg">Der Text des Logeintrages.</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal Severity As Integer, ByVal Msg As String)
        Send(New Severity(Severity), Msg)
    End Sub


    ''' <summary>
    ''' Eine neue Debugeinstellung ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendDebug(ByVal Msg As String)
        Send(Severity.Debug, Msg)
    End Sub


    ''' <summary>
    ''' Eine neue Information ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendInfo(ByVal Msg As String)
        Send(Severity.Informational, Msg)
    End Sub


    ''' <summary>
    ''' Eine neue Hinweis ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendNotice(ByVal Msg As String)
        Send(Severity.Notice, Msg)
    End Sub


    ''' <summary>
    ''' Eine neue Warnung ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendWarning(ByVal Msg As String)
        Send(Severity.Warning, Msg)
    End Sub


    ''' <summary>
    ''' Eine neue Fehlermeldung ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendError(ByVal Msg As String)
        Send(Severity.Error, Msg)
    End Sub


    ''' <summary>
    ''' Eine neue kritische Meldung ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendCritical(ByVal Msg As String)
        Send(Severity.Critical, Msg)
    End Sub


    ''' <summary>
    ''' Eine neue Alarmmeldung ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendAlert(ByVal Msg As String)
        Send(Severity.Alert, Msg)
    End Sub


    ''' <summary>
    ''' Eine neue Notfallmeldung ausgeben
    ''' </summary>
    ''' <param name="Msg"></param>
    ''' <remarks></remarks>
    Public Sub SendEmergency(ByVal Msg As String)
        Send(Severity.Emergency, Msg)
    End Sub

#End Region


#Region "Constructor"


    ''' <summary>
    ''' Konstruktor für einen Syslogclient
    ''' </summary>
    ''' <param name="Hostname">Der Hostname des Senders</param>
    ''' <remarks></remarks>
    Public Sub New(Optional ByVal Hostname As String = "")
        ' IPv4 UDP socket bound to any local address with port 0, so the system picks a free
        ' sender port. A SendTimeout of 0 means no timeout.
        mSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

        mSocket.SendTimeout = 0
        mSocket.Bind(New IPEndPoint(IPAddress.Any, 0))

        ' This constructor adds no server, so AddServer must be called before anything is sent.
        mHostname = Hostname
    End Sub


    ''' <summary>
    ''' Konstruktor für einen Syslogclient
    ''' </summary>
    ''' <param name="Server">Adresse des Serverport, dem die Daten zugesandt werden sollen</param>
    ''' <param name="Facility">Die gewünsche Facilitykennung</param>
    ''' <param name="Tag">Die gewünschte Tagkennung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Server As IPEndPoint, ByVal Facility As Facility, Optional ByVal Tag As String = "")
        mSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

        mSocket.SendTimeout = 0
        mSocket.Bind(New IPEndPoint(IPAddress.Any, 0))

        ' The hostname stays empty here, so messages carry no hostname field unless Hostname is
        ' set.
        AddServer(Server, Facility, Tag)
    End Sub


    ''' <summary>
    ''' Konstruktor für einen Syslogclient
    ''' </summary>
    ''' <param name="Server">Adresse des Serverport, dem die Daten zugesandt werden sollen</param>
    ''' <param name="Facility">Die gewünsche Facilitykennung</param>
    ''' <param name="Tag">Die gewünschte Tagkennung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Server As IPAddress, ByVal Facility As Facility, Optional ByVal Tag As String = "")
        mSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

        mSocket.SendTimeout = 0
        mSocket.Bind(New IPEndPoint(IPAddress.Any, 0))

        ' Goes through the IPAddress overload of AddServer, so the target uses port 514.
        AddServer(Server, Facility, Tag)
    End Sub

#End Region


End Class
End Namespace
