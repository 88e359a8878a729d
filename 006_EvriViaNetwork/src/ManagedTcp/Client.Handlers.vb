Imports EvriVia.Logging
Imports System.Net
Imports System.Net.Sockets


Namespace ManagedTcp
    ''' <summary>
    ''' The request and completion handlers of Client. All of them run on the manager thread.
    ''' </summary>
    Partial Public Class Client

#Region "Connect"
        ''' <summary>
        ''' Every connect gets a fresh socket, so a new Connect works after a failure or a
        ''' Disconnect. A Connect while connected is ignored.
        ''' </summary>
        Private Sub HandleConnectRequest(ByVal R As ConnectRequest)
            If mState = States.Connected Then
                Log.WriteWarning(Me, EnrichLogMsg("Connect") & ": bereits verbunden")
                Return
            End If
            CloseSocket()
            mSock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            mNoDelay = R.NoDelay
            mSock.NoDelay = mNoDelay
            mConnectEventArgs.RemoteEndPoint = R.EndPoint
            State = States.Connecting
            InvokeAsync(AddressOf mSock.ConnectAsync, AddressOf ConnectComplete, mConnectEventArgs)
        End Sub

        Private Sub HandleConnectCompleteNotification(ByVal N As ConnectCompleteNotification)
            If N.Args.SocketError <> SocketError.Success Then
                EnterErrorState(N.Args.SocketError)
                Return
            End If
            ' New args per connection: a receive still pending on an earlier socket keeps its own.
            mSendEventArgs = New SocketAsyncEventArgs
            AddHandler mSendEventArgs.Completed, AddressOf SendComplete
            mReceiveEventArgs = New SocketAsyncEventArgs
            mReceiveEventArgs.SetBuffer(New Byte(mReceiveBufferSize - 1) {}, 0, mReceiveBufferSize)
            AddHandler mReceiveEventArgs.Completed, AddressOf ReceiveComplete
            State = States.Connected
            OnConnectComplete()
            StartReceive()
        End Sub
#End Region

#Region "Disconnect"
        ''' <summary>
        ''' Only a connected client disconnects; one in Error is closed at once.
        ''' </summary>
        Private Sub HandleDisconnectRequest(ByVal R As DisconnectRequest)
            If mState = States.Connected Then
                State = States.Disconnecting
                ' Shutdown and Close instead of DisconnectAsync, after which a peer under Mono does
                ' not always see the close. The completion still takes the usual path.
                Try
                    mSock.Shutdown(SocketShutdown.Both)
                Catch E As SocketException
                End Try
                CloseSocket()
                mDisconnectEventArgs.SocketError = SocketError.Success
                DisconnectComplete(Nothing, mDisconnectEventArgs)
            ElseIf mState = States.Error Then
                CloseSocket()
                State = States.Closed
            End If
        End Sub
#End Region

#Region "Send"
        ''' <summary>
        ''' A send while not connected is dropped with a warning.
        ''' </summary>
        Private Sub HandleSendRequest(ByVal R As SendRequest)
            If mState <> States.Connected Then
                Log.WriteWarning(Me, EnrichLogMsg("Send") & ": nicht verbunden, " & R.Size & " Bytes verworfen")
                Return
            End If
            mSending = True
            mUserToken = R.UserToken
            mSendEventArgs.SetBuffer(R.Data, R.Offset, R.Size)
            InvokeAsync(AddressOf mSock.SendAsync, AddressOf SendComplete, mSendEventArgs)
        End Sub
#End Region

#Region "Receive"
        Private Sub StartReceive()
            InvokeAsync(AddressOf mSock.ReceiveAsync, AddressOf ReceiveComplete, mReceiveEventArgs)
        End Sub

        ''' <summary>
        ''' Completions of an earlier connection, or after leaving Connected, are dropped. Zero
        ''' bytes mean the peer has closed: Connected goes straight to Closed.
        ''' </summary>
        Private Sub HandleReceiveCompleteNotification(ByVal N As ReceiveCompleteNotification)
            If N.Args IsNot mReceiveEventArgs OrElse mState <> States.Connected Then Return
            ' A reply may complete before the send it answers: it waits until OnSendComplete has run.
            If mSending Then
                mInternalQueue.Put(N)
                Return
            End If
            If N.Args.SocketError <> SocketError.Success Then
                EnterErrorState(N.Args.SocketError)
            ElseIf N.Args.BytesTransferred = 0 Then
                CloseSocket()
                State = States.Closed
            Else
                OnReceiveComplete(N.Args.Buffer, N.Args.BytesTransferred)
                If mState = States.Connected Then StartReceive()
            End If
        End Sub
#End Region

    End Class
End Namespace
