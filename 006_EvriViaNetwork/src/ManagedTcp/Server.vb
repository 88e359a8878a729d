Imports EvriVia.Threading
Imports EvriVia.Logging
Imports System.Net
Imports System.Net.Sockets


Namespace ManagedTcp
    ''' <summary>
    ''' Listens on a TCP port and accepts on its own manager thread. Each accepted socket is handed
    ''' to OnIncomingConnection on that thread.
    ''' </summary>
    Public Class Server
        Inherits ManagedThread
        Implements IDisposable

        Private mSock As Socket
        Private mIsDisposed As Boolean = False

        ''' <summary>
        ''' Override in derived classes. The default closes the socket again.
        ''' </summary>
        Protected Overridable Sub OnIncomingConnection(ByVal S As Socket)
            S.Close()
        End Sub

        Protected Overrides Sub ManagerThread(ByVal Param As Object)
            Try
                Do
                    Dim S As Socket = mSock.Accept()
                    Log.WriteDebug(Me, "Verbindung von " & S.RemoteEndPoint.ToString)
                    OnIncomingConnection(S)
                Loop
            Catch E As SocketException
                ' The listening socket was closed by Dispose.
            Catch E As ObjectDisposedException
            End Try
        End Sub

#Region "IDisposable Implementation"
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overloads Overridable Sub Dispose(ByVal Disposing As Boolean)
            ' Closing the listening socket ends the blocking Accept and with it the thread.
            If mIsDisposed = False Then mSock.Close()
            mIsDisposed = True
        End Sub
#End Region

        ''' <summary>
        ''' Without LocalAddress the server listens on all interfaces.
        ''' </summary>
        Public Sub New(ByVal Port As Integer, Optional ByVal LocalAddress As IPAddress = Nothing)
            If LocalAddress Is Nothing Then LocalAddress = IPAddress.Any
            mSock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            mSock.Bind(New IPEndPoint(LocalAddress, Port))
            mSock.Listen(8)
            StartManagerThread()
        End Sub
    End Class
End Namespace
