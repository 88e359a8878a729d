Imports System.Net
Imports EvriVia.Logging


Namespace Syslog
''' <summary>
''' Leitet empfangene Nachrichten per Syslog weiter
''' </summary>
Public Class Relay
    Implements IDisposable


    ''' <summary>
    ''' The relay owns both instances from construction on: Dispose releases the client and the
    ''' server together.
    ''' </summary>
    Private mClient As Client
    Private mServer As Server

    ''' <summary>
    ''' Read on every received message, so a newly set filter applies from the next message on.
    ''' Nothing forwards everything.
    ''' </summary>
    Private mFilter As MsgFilter

    Private mIsDisposed As Boolean = False


#Region "Properties"

    ''' <summary>
    ''' Die zu Grunde liegende Serverinstanz
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Server() As Server
        Get
            Return mServer
        End Get
    End Property

    ''' <summary>
    ''' Die zu Grunde liegende Clientinstanz
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Client() As Client
        Get
            Return mClient
        End Get
    End Property

    ''' <summary>
    ''' Der zu verwendende MsgFilter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Ist der Wert Nothing, dann werden alle Nachrichten weitergeleitet, ansonsten
    ''' werden vor dem Senden die Nachrichten durch die Filterfunktionen geschickt und nur
    ''' die Nachrichten, welche die Funktion PassTrough mit True quittieren, werden 
    ''' weitergeleitet.
    ''' </remarks>
    Public Property Filter() As MsgFilter
        Get
            Return mFilter
        End Get
        Set(ByVal value As MsgFilter)
            mFilter = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Dispose-Funktion
    ''' </summary>
    ''' <param name="Disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
        ' A second call skips the release because the flag is already set.
        If Not mIsDisposed Then
            If mClient IsNot Nothing Then mClient.Dispose()
            If mServer IsNot Nothing Then mServer.Dispose()

            mClient = Nothing ' Für den Garbage Collektor
            mServer = Nothing
        End If

        mIsDisposed = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Wird ausgelöst, wenn eine Nachricht über den Server eingetroffen ist
    ''' </summary>
    ''' <param name="Source">Verweis auf die aufrufende Serverinstanz</param>
    ''' <param name="Remote">Endpunkt, der die Daten gesendet hat</param>
    ''' <param name="M">Die empfangene Nachricht</param>
    ''' <remarks></remarks>
    Private Sub MsgReceived(ByVal Source As Server, ByVal Remote As IPEndPoint, ByVal M As Msg)
        ' Only severity and text are forwarded. The original facility, timestamp and hostname are
        ' replaced by the client's own target settings when it sends.
        If mFilter Is Nothing OrElse mFilter.PassTrough(M) Then mClient.Send(M.Severity, M.Msg)
    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Server">Die zu Grunde zu legende Serverinstanz</param>
    ''' <param name="Client">Die zu Grunde zu legende Clientinstanz</param>
    ''' <param name="Filter">Die zu verwendende Filterinstanz oder Nothing</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Server As Server, ByVal Client As Client, Optional ByVal Filter As MsgFilter = Nothing)
        If Server Is Nothing Then Throw New ArgumentNullException("Server", "Server darf nicht Nothing sein")
        If Client Is Nothing Then Throw New ArgumentNullException("Client", "Client darf nicht Nothing sein")

        mServer = Server
        mClient = Client
        mFilter = Filter

        ' Subscribed last, after mClient is stored, because the handler sends through mClient.
        AddHandler mServer.MsgReceived, AddressOf MsgReceived
    End Sub

End Class
End Namespace
