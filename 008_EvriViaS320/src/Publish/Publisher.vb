Imports System.Net
Imports System.Net.Sockets
Imports System.Timers
Imports EvriVia.Util
Imports EvriVia.Threading
Imports EvriVia.Network
Imports EvriVia.S320.Subscribe
Imports EvriVia.Logging

Namespace Publish
''' <summary>
''' Publishes data sets over one UDP socket. Socket completions, timer ticks and public calls never
''' touch DataSets or the socket directly: each posts a Message whose Execute casts the thread back
''' to Publisher and calls the matching Handle method, so all of that work runs through the base
''' MPThread's message handling.
''' </summary>
Public Class Publisher : Inherits MPThread

    Private DataSets As DataSetList
    Private mSock As Socket
    Private WithEvents mUpdateTimer As Timer
    Private mSendTimeout As TimeSpan
    Private mMinTimeBetweenUpdates As TimeSpan
    Private mRequestTimeout As TimeSpan
    ''' <summary>
    ''' One reusable receive operation. Only one ReceiveFromAsync is outstanding at a time, and its
    ''' Buffer is read in HandleReceiveCompleteMsg before the next receive starts.
    ''' </summary>
    Private mAsyncEventArgs As SocketAsyncEventArgs

    Public Property SendTimeout() As TimeSpan
        Get
            Return Me.mSendTimeout
        End Get
        Set(ByVal value As TimeSpan)
            Me.mSendTimeout = value
        End Set
    End Property
    Public Property MinTimeBetweenUpdates() As TimeSpan
        Get
            Return Me.mMinTimeBetweenUpdates
        End Get
        Set(ByVal value As TimeSpan)
            Me.mMinTimeBetweenUpdates = value
        End Set
    End Property
    Public Property RequestTimeout() As TimeSpan
        Get
            Return Me.mRequestTimeout
        End Get
        Set(ByVal value As TimeSpan)
            Me.mRequestTimeout = value
        End Set
    End Property

    Protected Sub OnTimerExpired(ByVal Sender As Object, ByVal E As ElapsedEventArgs) Handles mUpdateTimer.Elapsed
        Me.Post(New UpdateMsg)
    End Sub

    ''' <summary>
    ''' The interval is read from SendTimeout only here, so setting SendTimeout after Init leaves
    ''' the timer at its old period.
    ''' </summary>
    Protected Overrides Sub Init(ByVal Param As Object)
        mUpdateTimer.AutoReset = True
        mUpdateTimer.Interval = mSendTimeout.TotalMilliseconds
        mUpdateTimer.Start()
        ReceiveAsync()
    End Sub

    Protected Overrides Sub Done(ByVal Param As Object)
        mUpdateTimer.Dispose()
        mSock.Close()
    End Sub

    Private Sub HandleAddDataSetMsg(ByVal M As AddDataSetMsg)
        ' The back reference is set before the data set becomes visible to the receive and update
        ' handlers.
        M.DataSet.Publisher = Me
        Me.DataSets.Add(M.DataSet)
    End Sub

    Private Sub ReceiveComplete(ByVal Sender As Object, ByVal Args As SocketAsyncEventArgs)
        Me.Post(New ReceiveCompleteMsg)
    End Sub

    Private Sub ReceiveAsync()
        Try
            ' ReceiveFromAsync needs a RemoteEndPoint of the socket's family. It is reset before
            ' each call and replaced by the sender's address when a datagram arrives.
            mAsyncEventArgs.RemoteEndPoint = New IPEndPoint(IPAddress.Any, 0)
            ' False means the receive finished synchronously and Completed will not be raised, so
            ' the completion is posted here instead.
            If Not Me.mSock.ReceiveFromAsync(mAsyncEventArgs) Then ReceiveComplete(mSock, mAsyncEventArgs)
        Catch E As SocketException
            ' A throw becomes a failed completion, so the handler logs the error code and then
            ' starts the receive again.
            mAsyncEventArgs.SocketError = E.SocketErrorCode
            ReceiveComplete(mSock, mAsyncEventArgs)
        End Try
    End Sub

    Private Sub HandleReceiveCompleteMsg(ByVal M As ReceiveCompleteMsg)
        Try
            If Not mAsyncEventArgs.SocketError = SocketError.Success Then
                Log.WriteError(Me, "Fehler beim Empfang von Daten: " + SocketErrorMsg.Get(mAsyncEventArgs.SocketError))
            Else
                Dim Req As New SubscribeRequest
                ' Datagrams of any other length are dropped silently, and so are those with a bad
                ' header.
                If Not mAsyncEventArgs.BytesTransferred = Req.RawSize Then Exit Sub
                Req.Read(New RawData(mAsyncEventArgs.Buffer, mAsyncEventArgs.BytesTransferred))
                If Not Req.ValidHeader Then Exit Sub

                Dim RemoteEP As IPEndPoint = CType(mAsyncEventArgs.RemoteEndPoint, IPEndPoint)

                Dim DS As DataSet
                Try
                    ' An unknown data set number makes the list indexer throw
                    ' KeyNotFoundException, and the request is ignored.
                    DS = Me.DataSets(Req.DataSet)
                Catch E As System.Collections.Generic.KeyNotFoundException
                    Exit Sub
                End Try

                ' Offset and size arrive in 4-byte words and are kept in bytes. For example,
                ' DataOffs 3 and DataSize 2 give byte offset 12 and length 8.
                Dim Offs As Integer = Req.DataOffs * 4
                Dim Length As Integer = Req.DataSize * 4
                If Not DS.ValidSubscription(Offs, Length) Then Exit Sub
                ' A repeated request from the same endpoint for the same range only refreshes its
                ' request time; any other request starts a new subscription.
                Dim Sub_ As Subscription = DS.FindSubscription(RemoteEP, Offs, Length)
                If Sub_ Is Nothing Then
                    DS.AddSubscription(New Subscription(RemoteEP, Offs, Length))
                Else
                    Sub_.ReceivedRequest()
                End If
            End If
        Finally
            ' This runs on every path, including the early Exit Sub returns and errors, so the
            ' publisher keeps listening. It must come after all reads of the shared buffer.
            ReceiveAsync()
        End Try
    End Sub

    Private Sub HandleUpdateMsg(ByVal M As UpdateMsg)
        Dim DataSet As DataSet
        For Each DataSet In Me.DataSets
            DataSet.HandleSubscriptions(mSock)
        Next
    End Sub

    Public Sub AddDataSet(ByVal Data As DataSet)
        ' The data set is posted rather than added here, so DataSets is only changed by message
        ' handling.
        Me.Post(New AddDataSetMsg(Data))
    End Sub

    Public Sub ForceUpdate()
        Me.Post(New UpdateMsg)
    End Sub

    ''' <summary>
    ''' Publishes on UDP Port (at LocalAddress, or every local address) and starts at once. Unchanged
    ''' data are sent again after SendTimeout, changed data no faster than MinTimeBetweenUpdates, and
    ''' a subscription ends when it is not renewed within RequestTimeout.
    ''' </summary>
    Public Sub New(Optional ByVal Port As Integer = Subscriber.DefaultPort, Optional ByVal LocalAddress As IPAddress = Nothing)
        DataSets = New DataSetList
        ' Defaults are 1 s, 100 ms and 5 s. A new SendTimeout only affects the timer if it is set
        ' before Init reads it.
        mSendTimeout = TimeSpan.FromSeconds(1)
        mMinTimeBetweenUpdates = TimeSpan.FromMilliseconds(100)
        mRequestTimeout = TimeSpan.FromSeconds(5)
        mSock = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        mSock.Bind(New IPEndPoint(If(LocalAddress, IPAddress.Any), Port))
        mUpdateTimer = New Timer
        mAsyncEventArgs = New SocketAsyncEventArgs
        ' Every receive reuses this single 1500-byte buffer.
        mAsyncEventArgs.SetBuffer(New Byte(1499) {}, 0, 1500)
        AddHandler mAsyncEventArgs.Completed, AddressOf ReceiveComplete
        ' The thread is started last, so it only sees a bound socket and fully set up fields.
        StartManagerThread()
    End Sub

#Region "Message-Klassen"
    Protected Class AddDataSetMsg : Inherits Message
        Public ReadOnly DataSet As DataSet
        Public Overrides Sub Execute(ByVal T As MPThread)
            CType(T, Publisher).HandleAddDataSetMsg(Me)
        End Sub
        Public Sub New(ByVal DataSet As DataSet)
            Me.DataSet = DataSet
        End Sub
    End Class

    Protected Class ReceiveCompleteMsg : Inherits Message
        Public Overrides Sub Execute(ByVal T As MPThread)
            CType(T, Publisher).HandleReceiveCompleteMsg(Me)
        End Sub
    End Class

    Protected Class UpdateMsg : Inherits Message
        Public Overrides Sub Execute(ByVal T As MPThread)
            CType(T, Publisher).HandleUpdateMsg(Me)
        End Sub
    End Class
#End Region

End Class

End Namespace
