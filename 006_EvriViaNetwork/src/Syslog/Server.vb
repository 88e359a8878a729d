Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports EvriVia.Threading
Imports EvriVia.Logging


Namespace Syslog
''' <summary>
''' Empfängt Syslogmeldungen per UDP und meldet jede als Msg
''' </summary>
''' <remarks>Empfangen wird auf einem eigenen Thread; MsgReceived wird dort ausgelöst.</remarks>
Public Class Server
    Inherits ManagedThread
    Implements IDisposable

    Private mSocket As Socket
    Private mIsDisposed As Boolean = False


    ''' <summary>
    ''' Tritt auf, wenn eine Nachricht eingetroffen ist
    ''' </summary>
    ''' <param name="Source">Verweis auf die empfangende Serverinstanz</param>
    ''' <param name="Remote">Endpunkt, der die Daten gesendet hat</param>
    ''' <param name="M">Die empfangene Nachricht</param>
    Public Event MsgReceived(ByVal Source As Server, ByVal Remote As IPEndPoint, ByVal M As Msg)


#Region "Dispose"

    Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
        ' Closing the socket ends the blocking receive and with it the thread.
        If Not mIsDisposed Then
            Try
                mSocket.Close()
            Catch
            End Try
        End If

        mIsDisposed = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


    ''' <summary>
    ''' Zerlegt eine Meldung, wie Msg.ToString sie schreibt: "&lt;Prio&gt;Zeitstempel [Hostname ]Text".
    ''' </summary>
    ''' <remarks>Das erste Wort nach dem Zeitstempel gilt als Hostname, wenn ihm noch Text folgt und
    ''' es keinen Doppelpunkt enthält (sonst ist es das Tag eines Clients ohne Hostname). Ohne
    ''' gültige Priorität gilt User.Notice, ohne gültigen Zeitstempel die Empfangszeit.</remarks>
    Public Shared Function Parse(ByVal Remote As IPEndPoint, ByVal Text As String) As Msg
        Dim Prio As Integer
        Dim Pos As Integer = Text.IndexOf(">"c) + 1
        If Not Text.StartsWith("<") OrElse Pos < 3 OrElse Not Integer.TryParse(Text.Substring(1, Pos - 2), Prio) _
            OrElse Not Facility.InRange(Prio >> 3) Then
            Prio = Facility.User * 8 + Severity.Notice
            Pos = 0
        End If

        Dim DT As Date = Date.Now
        If Text.Length >= Pos + 16 AndAlso Timestamp.TryParse(Text.Substring(Pos, 15), DT) _
            AndAlso Text(Pos + 15) = " "c Then Pos += 16 Else DT = Date.Now

        Dim Hostname As String = ""
        Dim Blank As Integer = Text.IndexOf(" "c, Pos)
        If Blank > Pos AndAlso Text.IndexOf(":"c, Pos, Blank - Pos) < 0 Then
            Hostname = Text.Substring(Pos, Blank - Pos)
            Pos = Blank + 1
        End If

        Return New Msg(Remote, Prio >> 3, Prio And 7, DT, Hostname, Text.Substring(Pos))
    End Function


    Protected Overrides Sub ManagerThread(ByVal Param As Object)
        Dim Buffer(8191) As Byte
        Try
            Do
                Dim Remote As EndPoint = New IPEndPoint(IPAddress.Any, 0)
                Dim Count As Integer = mSocket.ReceiveFrom(Buffer, Remote)
                Dim M As Msg = Parse(Remote, Encoding.ASCII.GetString(Buffer, 0, Count))
                RaiseEvent MsgReceived(Me, Remote, M)
            Loop
        Catch E As SocketException
            ' Socket closed by Dispose
        Catch E As ObjectDisposedException
        End Try
    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Port">Der UDP-Port, auf dem empfangen wird</param>
    ''' <param name="LocalAddress">Die lokale Adresse oder Nothing für alle</param>
    Public Sub New(Optional ByVal Port As Integer = 514, Optional ByVal LocalAddress As IPAddress = Nothing)
        If LocalAddress Is Nothing Then LocalAddress = IPAddress.Any
        mSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        mSocket.Bind(New IPEndPoint(LocalAddress, Port))
        StartManagerThread()
    End Sub

End Class
End Namespace
