' Runs a TCP client as a message-driven state machine on its own manager thread. Public calls and
' socket completion callbacks only enqueue Message objects, and the manager thread takes each one
' and lets it call back into the matching handler, so all handlers run on that one thread. Caller
' requests go to an external mailbox, while completion notifications and shutdown go to an
' internal mailbox. While a connect, disconnect or send is in flight, the thread reads the
' internal mailbox alone, which holds further caller requests back until that operation's
' notification arrives. State changes go through the State setter, and when the loop ends, by
' shutdown or by an exception, the socket is closed.
Imports EvriVia.Threading
Imports EvriVia.Util
Imports EvriVia.Logging
Imports System.Net
Imports System.Net.Sockets


Namespace ManagedTcp
    Partial Public Class Client
        Inherits ManagedThread
        Implements IDisposable

#Region "State"

        ''' <summary>
        ''' This enum represents the different client states.
        ''' </summary>
        ''' <history>
        ''' </history>
        Public Enum States
            ''' <summary>
            ''' Initial state of every client, and the state reached after a successful disconnect.
            ''' </summary>
            Closed
            ''' <summary>
            ''' Connecting and Disconnecting make the manager thread read only the internal queue
            ''' until the matching completion notification arrives.
            ''' </summary>
            Connecting
            Connected
            Disconnecting
            ''' <summary>
            ''' Set by EnterErrorState whenever a completion reports a socket error.
            ''' </summary>
            [Error]
        End Enum

        Protected mState As States = States.Closed

        ''' <summary>
        ''' The client's current state.
        ''' </summary>
        ''' <history>
        ''' </history>
        Public Property State() As States
            Get
                Return mState
            End Get
            Private Set(ByVal value As States)
                ' Assigning the current value does nothing: no log, no hook and no event.
                If value <> mState Then
                    Log.WriteDebug(Me, EnrichLogMsg("State change") & ": " _
                        & mState.ToString & " -> " & value.ToString)
                    Dim oldState As States
                    oldState = mState
                    mState = value
                    ' Leaving Connected for any other state drops the in-flight send flag;
                    ' otherwise the manager thread would keep reading only the internal queue and
                    ' never take caller requests such as Disconnect.
                    If mState <> States.Connected Then mSending = False
                    ' mState already holds the new value here, so the hook and then the event
                    ' handlers both see State equal to NewState; the overridable hook always runs
                    ' before subscribers.
                    OnStateChanged(oldState, value)
                    RaiseEvent StateChanged(Me, oldState, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Receives completion notifications posted from socket callbacks, plus ShutdownRequest;
        ''' the manager thread reads it in every state.
        ''' </summary>
        Private mInternalQueue As Mailbox(Of Message) = New Mailbox(Of Message)(32)

        ''' <summary>
        ''' Receives caller requests (Connect, Send, Disconnect); it is read only while no connect,
        ''' disconnect or send is pending.
        ''' </summary>
        Private mExternalQueue As Mailbox(Of Message) = New Mailbox(Of Message)(16)

        ''' <summary>
        ''' Two slots, filled in the constructors with the internal queue at index 0 and the
        ''' external queue at index 1, and passed to GetAny.
        ''' </summary>
        Private mQueueList As Mailbox(Of Message)() = New Mailbox(Of Message)(1) {}

        Private mSock As Socket

        Private mReceiveBufferSize As Integer

        ''' <summary>
        ''' Set by the shutdown handler; the loop checks it only after each message, so the thread
        ''' stops right after executing the ShutdownRequest.
        ''' </summary>
        Private mTerminateRequest As Boolean = False

        ''' <summary>
        ''' True while a send is in flight; cleared by the send-complete handler and by any state
        ''' change away from Connected.
        ''' </summary>
        Private mSending As Boolean = False

        Private mUserToken As Object = Nothing

        Private mNoDelay As Boolean

        Private mIsDisposed As Boolean = False

        ''' <summary>
        ''' Reused for every connect and disconnect; their Completed events are wired to the enqueue
        ''' callbacks in the constructors.
        ''' </summary>
        Private mConnectEventArgs As SocketAsyncEventArgs = New SocketAsyncEventArgs
        Private mDisconnectEventArgs As SocketAsyncEventArgs = New SocketAsyncEventArgs

        Private mSendEventArgs As SocketAsyncEventArgs
        Private mReceiveEventArgs As SocketAsyncEventArgs
#End Region

#Region "Events"
        Public Event ConnectionError(ByVal Source As Client, ByVal SocketError As SocketError)
        Public Delegate Sub ConnectionErrorDelegate(ByVal Source As Client, ByVal SocketError As SocketError)


        Public Event StateChanged(ByVal Source As Client, ByVal OldState As States,
                ByVal NewState As States)

        Public Delegate Sub StateChangedDelegate(ByVal Source As Client, ByVal OldState As States, ByVal NewState As States)

        Protected Delegate Sub AsyncCallbackDelegate(ByVal Sender As Object, ByVal A As SocketAsyncEventArgs)

        Protected Delegate Function SocketAsyncDelegate(ByVal Args As SocketAsyncEventArgs) As Boolean

#End Region


#Region "IDisposable Implementation"
        ''' <summary>
        ''' Dispose Method to control garbage collection and manage unmanaged ressources
        ''' </summary>
        ''' <history>
        ''' </history>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Protected Dispose Method to control garbage collection and manage unmanaged ressources.
        ''' Should be overwritten in derived classes
        ''' </summary>
        ''' <param name="Disposing">False by call of destructor, true by calling directly from user code</param>
        ''' <history>
        ''' </history>
        Protected Overloads Overridable Sub Dispose(ByVal Disposing As Boolean)
            ' The flag makes repeated Dispose calls abort the manager thread only once.
            If mIsDisposed = False Then
                AbortManagerThread()
            End If
            mIsDisposed = True
        End Sub
#End Region

#Region "Internal State"

        ''' <summary>
        ''' Close the socket directly without notifying the derived classes.
        ''' </summary>
        ''' <remarks>Will be called at the end of the manager thread.</remarks>
        ''' <history>
        ''' </history>
        Private Sub CloseSocket()
            If mSock IsNot Nothing Then
                Try
                    ' Shutdown is attempted only on a connected socket; socket and disposed-object
                    ' errors from Shutdown or Close are dropped, so they do not escape the manager
                    ' thread's Finally block.
                    If mSock.Connected Then mSock.Shutdown(SocketShutdown.Both)
                    mSock.Close()
                Catch e As SocketException
                    ' Drop exception
                Catch e As ObjectDisposedException
                    'Drop Exception. Maybe thrown by Shutdown()
                End Try
                ' Clearing the field makes a second call do nothing.
                mSock = Nothing
            End If
        End Sub

        Protected Overridable Function EnrichLogMsg(ByVal Msg As String) As String
            Dim Name As String = Me.Name
            ' Example: with Name "Srv", "State change" becomes "State change (Srv)"; an empty name
            ' leaves the text unchanged.
            If Name.Length > 0 Then
                Return Msg & " (" & Name & ")"
            Else
                Return Msg
            End If
        End Function

        Protected Overridable Sub OnStateChanged(ByVal OldState As States, ByVal NewState As States)
            ' Default implementation - do nothing
        End Sub

        Protected Overridable Sub OnError(ByVal SocketError As SocketError)
            ' A derived class that overrides this replaces only the warning log, because
            ' EnterErrorState still raises ConnectionError afterwards.
            Log.WriteWarning(Me, EnrichLogMsg("OnError") _
                & ": Socket Fehler " & SocketErrorMsg.Get(SocketError))
        End Sub

#End Region

#Region "Message and related Stuff"
        ''' <summary>
        ''' Each request or notification carries its data and, in Execute, calls the matching Handle
        ''' method of the client; Execute is called only by the manager thread, so the handlers run
        ''' one after another.
        ''' </summary>
        Public MustInherit Class Message
            Public MustOverride Sub Execute(ByVal C As Client)
        End Class

#Region "Connect"
        ''' <summary>
        ''' Built on the caller's thread by Connect and carried through the external queue.
        ''' </summary>
        Private Class ConnectRequest
            Inherits Message

            Public ReadOnly EndPoint As IPEndPoint
            Public ReadOnly NoDelay As Boolean

            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleConnectRequest(Me)
            End Sub


            Public Sub New(ByVal EndPoint As IPEndPoint, Optional ByVal NoDelay As Boolean = False)
                Me.EndPoint = EndPoint
                Me.NoDelay = NoDelay
            End Sub
        End Class

        ''' <summary>
        ''' Wraps the Completed callback of the connect args; the connected-socket constructor also
        ''' produces one directly.
        ''' </summary>
        Private Class ConnectCompleteNotification
            Inherits Message

            Public ReadOnly Sender As Object
            Public ReadOnly Args As SocketAsyncEventArgs

            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleConnectCompleteNotification(Me)
            End Sub


            Public Sub New(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
                Me.Sender = Sender
                Me.Args = Args
            End Sub
        End Class

#End Region

#Region "Disconnect"
        Private Class DisconnectRequest
            Inherits Message

            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleDisconnectRequest(Me)
            End Sub
        End Class

        Private Class DisconnectCompleteNotification
            Inherits Message

            Public ReadOnly Sender As Object
            Public ReadOnly Args As SocketAsyncEventArgs

            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleDisconnectCompleteNotification(Me)
            End Sub


            Public Sub New(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
                Me.Sender = Sender
                Me.Args = Args
            End Sub
        End Class
#End Region

#Region "Send/Receive Data"

        ''' <summary>
        ''' Keeps the caller's array by reference; it is not copied here.
        ''' </summary>
        Private Class SendRequest
            Inherits Message
            Public ReadOnly Data As Byte()
            Public ReadOnly Offset As Integer
            Public ReadOnly Size As Integer
            Public ReadOnly UserToken As Object

            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleSendRequest(Me)
            End Sub


            ''' <summary>
            ''' Whole-array form: a 10-byte array gives Offset 0 and Size 10. A Nothing array throws
            ''' here, on the caller's thread, when Length is read.
            ''' </summary>
            Public Sub New(ByVal Data As Byte(), ByVal UserToken As Object)
                Me.Data = Data
                Offset = 0
                Size = Data.Length
                Me.UserToken = UserToken
            End Sub
            ''' <summary>
            ''' Offset and Size are stored without any range check.
            ''' </summary>
            Public Sub New(ByVal Data As Byte(), ByVal Offset As Integer, ByVal Size As Integer,
                ByVal UserToken As Object)
                Me.Data = Data
                Me.Offset = Offset
                Me.Size = Size
                Me.UserToken = UserToken
            End Sub
        End Class

        Private Class SendCompleteNotification
            Inherits Message

            Public ReadOnly Sender As Object
            Public ReadOnly Args As SocketAsyncEventArgs

            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleSendCompleteNotification(Me)
            End Sub


            Public Sub New(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
                Me.Sender = Sender
                Me.Args = Args
            End Sub
        End Class

        Private Class ReceiveCompleteNotification
            Inherits Message

            Public ReadOnly Sender As Object
            Public ReadOnly Args As SocketAsyncEventArgs

            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleReceiveCompleteNotification(Me)
            End Sub


            Public Sub New(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
                Me.Sender = Sender
                Me.Args = Args
            End Sub
        End Class

#End Region

#Region "Shutdown"
        ''' <summary>
        ''' Travels through the internal queue, so it is taken even while a connect, disconnect or
        ''' send is pending.
        ''' </summary>
        Private Class ShutdownRequest
            Inherits Message
            Public Overrides Sub Execute(ByVal C As Client)
                C.HandleShutdownRequest(Me)
            End Sub
        End Class
#End Region

#End Region

#Region "Methods to be overridden by derived classes"

#End Region

#Region "Exposed Methods to be called by API user"

        ''' <summary>
        ''' Returns once the request is queued; the manager thread takes it only when no other
        ''' operation is pending.
        ''' </summary>
        Public Sub Connect(ByVal EndPoint As IPEndPoint, Optional ByVal NoDelay As Boolean = False)
            mExternalQueue.Put(New ConnectRequest(EndPoint, NoDelay))
        End Sub

        ''' <summary>
        ''' Like the other caller requests, the send is queued and executed later on the manager
        ''' thread; one send must complete before the next queued request is taken.
        ''' </summary>
        Public Sub Send(ByVal Data As Byte(), Optional ByVal UserToken As Object = Nothing)
            mExternalQueue.Put(New SendRequest(Data, UserToken))
        End Sub

        Public Sub Send(ByVal Data As Byte(), ByVal Offset As Integer, ByVal Size As Integer,
            Optional ByVal UserToken As Object = Nothing)
            mExternalQueue.Put(New SendRequest(Data, Offset, Size, UserToken))
        End Sub

        Public Sub Disconnect()
            mExternalQueue.Put(New DisconnectRequest)
        End Sub

        ''' <summary>
        ''' Unlike the other calls, Shutdown uses the internal queue, so a pending operation does
        ''' not hold it back.
        ''' </summary>
        Public Sub Shutdown()
            mInternalQueue.Put(New ShutdownRequest)
        End Sub

#End Region

#Region "Manager Thread"
        ''' <summary>
        ''' Override in derived classes. Will be called in the context of the manager thread.
        ''' </summary>
        ''' <param name="Param"></param>
        ''' <history>
        ''' </history>
        Protected Overrides Sub ManagerThread(ByVal Param As Object)
            Try
                While Not mTerminateRequest
                    ' If we're establishing or tearing down connection,
                    ' listen on internal queue only
                    Dim M As Message
                    ' Busy case: while connecting, disconnecting or sending, caller requests stay
                    ' queued until a completion notification on the internal queue clears the
                    ' condition.
                    If mState = States.Connecting OrElse mState = States.Disconnecting OrElse mSending Then
                        M = mInternalQueue.Get()
                    Else
                        ' Idle, or connected with no pending send: take the next message from
                        ' either queue.
                        M = Mailbox(Of Message).GetAny(mQueueList)
                    End If
                    Log.WriteDebug(M, EnrichLogMsg("ManagerThread") _
                        & ": Executing ...")
                    ' Execute dispatches to the handler for the message's type; an exception from
                    ' a handler ends the loop.
                    M.Execute(Me)
                End While
            Finally
                ' Runs both on normal termination after a ShutdownRequest and on any exception, so
                ' the socket is released in either case.
                CloseSocket()
            End Try
        End Sub

#Region "Internal message handling"
        ''' <summary>
        ''' Order matters: the state changes first, which also clears the send flag, then the
        ''' overridable OnError runs, then the ConnectionError event is raised.
        ''' </summary>
        Private Sub EnterErrorState(ByVal E As SocketError)
            State = States.Error
            OnError(E)
            RaiseEvent ConnectionError(Me, E)
        End Sub

        ''' <summary>
        ''' This method asynchronously invokes a common socket function.
        ''' </summary>
        ''' <param name="AsyncFunc">A delegate to asynchronously call a socket function</param>
        ''' <param name="Callback">A receipient of the method's callback</param>
        ''' <param name="Args">The event args of the socket operation</param>
        ''' <remarks>If the operation completes synchronously or throws a SocketException,
        ''' the callback is invoked directly.</remarks>
        ''' <history>
        ''' </history>
        Private Sub InvokeAsync(ByVal AsyncFunc As SocketAsyncDelegate, ByVal Callback As AsyncCallbackDelegate, ByVal Args As SocketAsyncEventArgs)
            ' SocketAsyncEventArgs-style calls return False when they finished synchronously, and
            ' then no Completed event fires, so the callback is called here instead. A
            ' SocketException is stored on the args as a SocketError, so a thrown socket error
            ' follows the same path as an asynchronous failure.
            Try
                If Not AsyncFunc.Invoke(Args) Then
                    Callback.Invoke(mSock, Args)
                End If
            Catch E As SocketException
                Args.SocketError = E.SocketErrorCode
                Callback.Invoke(mSock, Args)
            End Try
        End Sub

#Region "Connect"
        Protected Overridable Sub OnConnectComplete()
            ' Default implementation does nothing
        End Sub

        ''' <summary>
        ''' Runs on a socket thread, or directly from InvokeAsync; it only enqueues and leaves the
        ''' work to the manager thread.
        ''' </summary>
        Private Sub ConnectComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
            mInternalQueue.Put(New ConnectCompleteNotification(Sender, Args))
        End Sub

#End Region

#Region "Send"

        Protected Overridable Sub OnSendComplete(ByVal UserToken As Object)
            ' Default implementation - do nothing
        End Sub

        Private Sub SendComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
            mInternalQueue.Put(New SendCompleteNotification(Sender, Args))
        End Sub

        Private Sub HandleSendCompleteNotification(ByVal N As SendCompleteNotification)
            ' Cleared first so that, on either outcome, the manager thread reads the external
            ' queue again.
            mSending = False
            If N.Args.SocketError <> SocketError.Success Then
                EnterErrorState(N.Args.SocketError)
            Else
                OnSendComplete(mUserToken)
            End If
        End Sub
#End Region

#Region "Receive"

        Protected Overridable Sub OnReceiveComplete(ByVal Data As Byte(), ByVal Count As Integer)
            ' Default implementation - do nothing
        End Sub

        ''' <summary>
        ''' Unlike the other completion callbacks this one is Protected, so derived classes can hand
        ''' it to socket receive operations.
        ''' </summary>
        Protected Sub ReceiveComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
            mInternalQueue.Put(New ReceiveCompleteNotification(Sender, Args))
        End Sub

#End Region

#Region "Disconnect"

        Protected Overridable Sub OnDisconnectComplete()
            ' Default implementation - do nothing
        End Sub

        Private Sub DisconnectComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
            mInternalQueue.Put(New DisconnectCompleteNotification(Sender, Args))
        End Sub

        Private Sub HandleDisconnectCompleteNotification(ByVal N As DisconnectCompleteNotification)
            ' A failure enters Error instead of Closed; on success the state becomes Closed before
            ' OnDisconnectComplete runs, so the hook sees the final state.
            If N.Args.SocketError <> SocketError.Success Then
                EnterErrorState(N.Args.SocketError)
            Else
                State = States.Closed
                OnDisconnectComplete()
            End If
        End Sub

#End Region

#Region "Shutdown"
        Private Sub HandleShutdownRequest(ByVal R As ShutdownRequest)
            ' Only sets the flag; the loop exits after this message returns, and the Finally block
            ' closes the socket.
            mTerminateRequest = True
        End Sub
#End Region

#End Region
#End Region

#Region "Constructors"

        ''' <summary>
        ''' Create a client prepared to connect to a server.
        ''' </summary>
        ''' <param name="ReceiveBufferSize">The size of the receive buffer.</param>
        ''' <remarks>The socket is initially in the Closed state and can be opened using a connect
        ''' request to a server.
        ''' </remarks>
        ''' <history>
        ''' </history>
        Public Sub New(Optional ByVal ReceiveBufferSize As Integer = 16384)
            mReceiveBufferSize = ReceiveBufferSize
            ' The queue list is filled before the thread starts, because the manager thread reads
            ' it through GetAny.
            mQueueList(0) = mInternalQueue
            mQueueList(1) = mExternalQueue
            AddHandler mConnectEventArgs.Completed, AddressOf ConnectComplete
            AddHandler mDisconnectEventArgs.Completed, AddressOf DisconnectComplete

            ' Creates a new IPv4 TCP stream socket; the client starts in Closed and waits for a
            ' Connect request.
            mSock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            StartManagerThread()
        End Sub

        ''' <summary>
        ''' Create a client for an already connected socket.
        ''' </summary>
        ''' <param name="S">An already connected socket.</param>
        ''' <param name="ReceiveBufferSize">The size of the receive buffer.</param>
        ''' <history>
        ''' </history>
        Public Sub New(ByVal S As Socket, Optional ByVal ReceiveBufferSize As Integer = 16384)
            ' Takes over a socket that the caller has already connected.
            mReceiveBufferSize = ReceiveBufferSize
            mSock = S
            mQueueList(0) = mInternalQueue
            mQueueList(1) = mExternalQueue
            AddHandler mConnectEventArgs.Completed, AddressOf ConnectComplete
            AddHandler mDisconnectEventArgs.Completed, AddressOf DisconnectComplete
            StartManagerThread()
            ' Reports a successful connect through the same internal-queue path as an asynchronous
            ' connect, so the manager thread handles an accepted socket just like one it connected
            ' itself.
            mConnectEventArgs.SocketError = SocketError.Success
            ConnectComplete(mSock, mConnectEventArgs)
        End Sub

#End Region

    End Class
End Namespace
