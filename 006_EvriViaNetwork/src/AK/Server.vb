' Runs a single-client TCP command server for a framed text protocol on its own MPThread message
' loop. A nested Listener and Connection turn socket callbacks into posted Message objects, and
' each message's Execute calls back into the server. As a result, parsing, replies and mode
' changes all happen in the server's message handling rather than in the socket callbacks.
' NewReceiveChar assembles received bytes into frames, NewMsg checks the header and uses
' reflection to call a HandleXXXX method named after the four-letter command, and the returned
' reply is framed and sent back. The SREM and SMAN commands switch remote mode,
' RequestRemoteModeInhibit can block it, and losing the connection always drops it.
Imports EvriVia.Util
Imports EvriVia.Logging
Imports EvriVia.Network.ManagedTcp
Imports EvriVia.Threading
Imports System
Imports System.Text
Imports System.Net.Sockets
Imports System.Reflection

Namespace AK

    Public Class Server
        Inherits MPThread

#Region "Public Stuff ---------------------------------------------------------------------"

        ''' <summary>
        ''' The backing field is Shared, so setting this on any instance changes the start code for
        ''' every Server in the process. Send frames outgoing replies with this property, and
        ''' NewReceiveChar looks for the same shared field.
        ''' </summary>
        Public Overridable Property StartCode() As Byte
            Get
                Return mStartCode
            End Get
            Set(ByVal Value As Byte)
                mStartCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored in a shared field like StartCode, it ends every sent frame and triggers
        ''' processing of a received one.
        ''' </summary>
        Public Overridable Property EndCode() As Byte
            Get
                Return mEndCode
            End Get
            Set(ByVal Value As Byte)
                mEndCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Leading character of every reply that Answer builds, also shared by all instances.
        ''' </summary>
        Public Overridable Property DontCare() As Byte
            Get
                Return mDontCare
            End Get
            Set(ByVal Value As Byte)
                mDontCare = Value
            End Set
        End Property

        Public Class ModeChangeCompleteData
            Public ReadOnly RemoteMode As Boolean
            Public Sub New(ByVal RemoteMode As Boolean)
                Me.RemoteMode = RemoteMode
            End Sub
        End Class

        ''' <summary>
        ''' Result of a RemoteModeInhibitRequest. Inhibit is the inhibit state after the request,
        ''' RemoteMode is the mode at that moment, and Reason is non-empty only when an inhibit was
        ''' refused.
        ''' </summary>
        Public Class RemoteModeInhibitData
            Public ReadOnly RemoteMode As Boolean
            Public ReadOnly Inhibit As Boolean
            Public ReadOnly Reason As String
            Public Sub New(ByVal Inhibit As Boolean, _
                           ByVal RemoteMode As Boolean, _
                           Optional ByVal Reason As String = "")
                Me.Inhibit = Inhibit
                Me.RemoteMode = RemoteMode
                Me.Reason = Reason
            End Sub
        End Class

        Public Delegate Sub ModeChangeCompleteDelegate(ByVal Source As Server, ByVal Data As ModeChangeCompleteData)
        Public Event ModeChangeCompleteEvent(ByVal Source As Server, ByVal Data As ModeChangeCompleteData)

        Public Delegate Sub RemoteModeInhibitDelegate(ByVal Source As Server, ByVal Data As RemoteModeInhibitData)
        Public Event RemoteModeInhibitEvent(ByVal Source As Server, ByVal Data As RemoteModeInhibitData)

#End Region

#Region "Internals ------------------------------------------------------------------------"

        Private Shared mStartCode As Byte = 2
        Private Shared mEndCode As Byte = 3
        Private Shared mDontCare As Byte = 32

        Private mListener As Listener
        Private mConnection As Connection
        ''' <summary>
        ''' Characters collected for the current frame, or stray characters received between frames.
        ''' </summary>
        Private mMessage As String = ""
        ''' <summary>
        ''' True while waiting for a start code between frames, and False while inside a frame. It
        ''' starts False, but each accepted connection sets it True.
        ''' </summary>
        Private mIdle As Boolean = False

        Private mAlarmCode As Integer = 0
        Protected Overridable ReadOnly Property ErrorStatus() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Reading this has a side effect. While ErrorStatus is non-zero, each read advances a
        ''' counter 1, 2, ... 9 and then wraps back to 1, and a read with ErrorStatus zero resets
        ''' it. Consecutive replies during an error therefore carry changing alarm numbers. With the
        ''' base ErrorStatus the value is always 0.
        ''' </summary>
        Protected Overridable ReadOnly Property AlarmStatus() As Integer
            Get
                If ErrorStatus = 0 Then
                    mAlarmCode = 0
                    Return 0
                Else
                    mAlarmCode += 1
                    If mAlarmCode > 9 Then mAlarmCode = 1
                    Return mAlarmCode
                End If
            End Get
        End Property

        Private mRemoteMode As Boolean = False
        Public Property RemoteMode() As Boolean
            Get
                Return mRemoteMode
            End Get
            Private Set(ByVal Value As Boolean)
                ' Only a real change raises ModeChangeCompleteEvent, so an SMAN or a connection
                ' drop while already local raises nothing.
                If mRemoteMode = Value Then Return
                mRemoteMode = Value
                RaiseEvent ModeChangeCompleteEvent(Me, New ModeChangeCompleteData(mRemoteMode))
            End Set
        End Property

        Private mRemoteModeInhibit As Boolean = False
        Protected Property RemoteModeInhibit() As Boolean
            Get
                Return mRemoteModeInhibit
            End Get
            Set(ByVal Value As Boolean)
                mRemoteModeInhibit = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds the reply body without framing: the DontCare character, the command, a space, the
        ''' alarm status and, when Message is not empty, a space and Message. For example, command
        ''' "SMAN" with an empty message and no error yields DontCare followed by "SMAN 0". Every
        ''' call reads AlarmStatus exactly once.
        ''' </summary>
        Protected Function Answer(ByVal AKCmd As String, ByVal Message As String) As String
            Return ChrW(mDontCare) & AKCmd & " " & AlarmStatus.ToString & _
                           If(Message.Length > 0, " " & Message, "")
        End Function
        Protected Function EmptyAnswer(ByVal AKCmd As String) As String
            Return Answer(AKCmd, "")
        End Function

        Protected Function SyntaxError(ByVal AKCmd As String) As String
            Return Answer(AKCmd, "SE")
        End Function
        Protected Function NotAvailable(ByVal AKCmd As String) As String
            Return Answer(AKCmd, "NA")
        End Function
        Protected Function OffLine(ByVal AKCmd As String) As String
            Return Answer(AKCmd, "OF")
        End Function
        Protected Function DataFailure(ByVal AKCmd As String) As String
            Return Answer(AKCmd, "DF")
        End Function
        Protected Function Busy(ByVal AKCmd As String) As String
            Return Answer(AKCmd, "BS")
        End Function

        Protected Overridable Function IsValidChannel(ByVal AKCmd As String, _
                                                      ByVal Channel As Char) As Boolean
            Return Channel = "0"c
        End Function
        ''' <summary>
        ''' Uses reflection to find an instance method, public or not, named "Handle" plus the four
        ''' command characters, taking exactly (Char, String) and returning String. Subclasses add
        ''' commands just by declaring such methods. A lookup exception, a missing method or a
        ''' different return type all yield Nothing, which NewMsg answers with a syntax error.
        ''' </summary>
        Protected Overridable Function FindHandler(ByVal AKCmd As String) As MethodInfo
            Dim MethodName As String = "Handle" & AKCmd
            Try
                Dim Method As MethodInfo = Me.GetType().GetMethod(MethodName, _
                                              BindingFlags.ExactBinding Or _
                                              BindingFlags.Public Or _
                                              BindingFlags.NonPublic Or _
                                              BindingFlags.Instance, _
                                              Nothing, _
                                              CallingConventions.Any, _
                                              New Type() {GetType(Char), GetType(String)}, _
                                              Nothing)
                If Method Is Nothing Then Return Nothing
                If Method.ReturnType IsNot GetType(String) Then Return Nothing
                Return Method
            Catch e As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Wraps the reply in start and end codes and sends it as bytes in the system default
        ''' encoding.
        ''' </summary>
        Private Sub Send(ByVal Msg As String)
            Msg = Chr(StartCode) & Msg & Chr(EndCode)
            mConnection.Send(Encoding.Default.GetBytes(Msg), 0, Msg.Length, Msg)
        End Sub

        ''' <summary>
        ''' Logs and clears any partial or stray text so the next frame starts empty.
        ''' </summary>
        Private Sub DiscardMessage()
            If mMessage <> "" Then
                Log.WriteWarning(Me, "Nachricht mit " & mMessage.Length.ToString & " Zeichen wird verworfen")
                mMessage = ""
            End If
        End Sub

        ''' <summary>
        ''' Expects a frame with one leading character, four command characters at positions 1 to 4,
        ''' " K" at 5 and 6, a channel digit at 7, and optionally a space and data from 8 on. For
        ''' example, "xASTF K0" calls HandleASTF with channel "0"c and empty data, while "xASTF K0
        ''' 12" passes " 12" with the leading space. Every outcome returns a reply string for
        ''' sending.
        ''' </summary>
        Private Function NewMsg(ByVal Msg As String) As String
            Log.WriteDebug(Me, "Empfangen: """ & Msg & """")
            Dim Answer As String = ""
            ' The frame is too short to hold a header, so there is no command to echo and "????"
            ' is used instead.
            If Msg.Length < 8 Then
                Answer = SyntaxError("????")
            Else
                Dim AKCmd As String = Msg.Substring(1, 4)
                Dim Method As MethodInfo = FindHandler(AKCmd)
                If Method Is Nothing Then
                    Log.WriteError(Me, "Kein Handler für Kommando " & AKCmd)
                    Answer = SyntaxError("????")
                Else
                    Dim Channel As Char = Msg(7)
                    ' Header errors echo the command, and a well-formed channel that
                    ' IsValidChannel rejects gets NA instead of SE.
                    If Msg.Substring(5, 2) <> " K" OrElse Not Char.IsDigit(Channel) Then
                        Answer = SyntaxError(AKCmd)
                    ElseIf Not IsValidChannel(AKCmd, Channel) Then
                        Answer = NotAvailable(AKCmd)
                    ElseIf Msg.Length > 8 AndAlso Msg(8) <> " "c Then
                        Answer = SyntaxError(AKCmd)
                    Else
                        ' The handler receives the data with its leading space, and the value it
                        ' returns becomes the reply.
                        Answer = Method.Invoke(Me, New Object() {Channel, Msg.Substring(8)})
                    End If
                End If
            End If
            Log.WriteDebug(Me, "Sende: """ & Answer & """")
            Return Answer
        End Function

        ''' <summary>
        ''' Frame state machine fed one byte at a time. Between frames, up to 256 characters are
        ''' kept only so DiscardMessage can log them when the next start code arrives. Inside a
        ''' frame, an end code processes the frame, replies and returns to idle. A repeated start
        ''' code throws away what was collected but stays inside the frame. Text beyond 1024
        ''' characters is silently dropped while the frame continues.
        ''' </summary>
        Private Sub NewReceiveChar(ByVal B As Byte)
            If mIdle Then
                If B = mStartCode Then
                    mIdle = False
                    DiscardMessage()
                ElseIf mMessage.Length < 256 Then
                    mMessage = mMessage & ChrW(B)
                End If
            Else
                If B = mEndCode Then
                    Send(NewMsg(mMessage))
                    mMessage = ""
                    mIdle = True
                ElseIf B = mStartCode Then
                    Log.WriteError(Me, "STX innerhalb empfangener Nachricht. Nachricht wird verworfen!")
                    mMessage = ""
                ElseIf mMessage.Length < 1024 Then
                    mMessage = mMessage & ChrW(B)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only one client is served at a time. The first connection is wrapped in a Connection and
        ''' the parser is reset to idle, and any further connection attempt is shut down and closed
        ''' at once.
        ''' </summary>
        Private Sub HandleConnectNotification(ByVal M As ConnectNotification)
            If mConnection Is Nothing Then
                Log.WriteNotice(Me, "Neue AK Verbindung von " & _
                                    M.Sock.RemoteEndPoint.ToString)
                mConnection = New Connection(Me, M.Sock)
                mIdle = True : DiscardMessage()
            Else
                Log.WriteNotice(Me, "Doppelter Verbindungsversuch von " & _
                                    M.Sock.RemoteEndPoint.ToString)
                Try
                    M.Sock.Shutdown(SocketShutdown.Both)
                Catch e As SocketException
                    Log.WriteError(Me, "Fehler beim Schliessen des Sockets: " & e.Message)
                Finally
                    ' Close sits in Finally so the socket is closed even when Shutdown fails.
                    M.Sock.Close()
                End Try
            End If
        End Sub

        Private Class ConnectNotification
            Inherits Message
            Public ReadOnly Sock As Socket
            Public Overrides Sub Execute(ByVal T As MPThread)
                CType(T, Server).HandleConnectNotification(Me)
            End Sub
            Public Sub New(ByVal S As Socket)
                Sock = S
            End Sub
        End Class
        ''' <summary>
        ''' Runs the listening socket and posts each accepted socket to the owner, where
        ''' HandleConnectNotification decides whether to keep it.
        ''' </summary>
        Protected Class Listener
            Inherits ManagedTcp.Server

            Private mOwner As Server
            Protected Overrides Sub OnIncomingConnection(ByVal S As Socket)
                mOwner.Post(New ConnectNotification(S))
            End Sub

            Public Sub New(ByVal Owner As Server, _
                           ByVal Port As Integer, _
                           Optional ByVal LocalAddress As Net.IPAddress = Nothing)
                MyBase.New(Port, LocalAddress)
                mOwner = Owner
            End Sub
        End Class

        ''' <summary>
        ''' Wraps the accepted socket and forwards state changes and received data to the owner as
        ''' posted messages.
        ''' </summary>
        Protected Class Connection
            Inherits ManagedTcp.Client

            Private mOwner As Server

            Protected Overrides Sub OnStateChanged(ByVal OldState As States, ByVal NewState As States)
                ' The base constructor runs before mOwner is assigned, so a state change reported
                ' during construction is ignored here.
                If mOwner Is Nothing Then Return
                mOwner.Post(New StateChangeNotification(OldState, NewState))
            End Sub

            Protected Overrides Sub OnReceiveComplete(ByVal Data() As Byte, ByVal Count As Integer)
                ' Copies exactly Count bytes into a new array, so the posted message holds its own
                ' data apart from the buffer passed in. A Count of zero gives an empty array.
                Dim D(Count - 1) As Byte
                Array.Copy(Data, D, Count)
                mOwner.Post(New ReceiveNotification(D, Count))
            End Sub

            Public Sub New(ByVal Owner As Server, ByVal S As Socket)
                MyBase.New(S, 256)
                mOwner = Owner
            End Sub
        End Class

        Private Class RemoteModeInhibitRequest
            Inherits Message

            Public ReadOnly Inhibit As Boolean

            Public Overrides Sub Execute(ByVal T As MPThread)
                CType(T, Server).HandleRemoteModeInhibitRequest(Me)
            End Sub

            Public Sub New(ByVal Inhibit As Boolean)
                Me.Inhibit = Inhibit
            End Sub
        End Class

        Private Class StateChangeNotification
            Inherits Message

            Public ReadOnly OldState As Client.States
            Public ReadOnly NewState As Client.States
            Public Overrides Sub Execute(ByVal T As MPThread)
                CType(T, Server).HandleStateChangeNotification(Me)
            End Sub
            Public Sub New(ByVal OldState As Client.States, ByVal NewState As Client.States)
                Me.OldState = OldState
                Me.NewState = NewState
            End Sub
        End Class

        Private Class ReceiveNotification
            Inherits Message

            Public ReadOnly Data() As Byte
            Public ReadOnly Count As Integer
            Public Overrides Sub Execute(ByVal T As MPThread)
                CType(T, Server).HandleReceiveNotification(Me)
            End Sub
            Public Sub New(ByVal Data() As Byte, ByVal Count As Integer)
                Me.Data = Data
                Me.Count = Count
            End Sub
        End Class

        Private Sub HandleReceiveNotification(ByVal M As ReceiveNotification)
            For I As Integer = 0 To M.Count - 1
                NewReceiveChar(M.Data(I))
            Next
        End Sub
        ''' <summary>
        ''' An inhibit is granted only while not in remote mode; otherwise the state is left as it
        ''' was and Reason is set. A release always clears the inhibit. The event reports the
        ''' resulting state in every case, so callers learn the outcome only through
        ''' RemoteModeInhibitEvent.
        ''' </summary>
        Private Sub HandleRemoteModeInhibitRequest(ByVal M As RemoteModeInhibitRequest)
            Dim Reason As String = ""
            If M.Inhibit Then
                If RemoteMode Then
                    Reason = "Remote Mode aktiv"
                Else
                    RemoteModeInhibit = True
                End If
            Else
                RemoteModeInhibit = False
            End If
            RaiseEvent RemoteModeInhibitEvent(Me, New RemoteModeInhibitData(RemoteModeInhibit, _
                                                                            RemoteMode, _
                                                                            Reason))
        End Sub
        Private Sub HandleStateChangeNotification(ByVal M As StateChangeNotification)
            ' A lost client may report more than one such change; only the first finds a connection.
            If M.NewState <> Client.States.Connected AndAlso mConnection IsNot Nothing Then
                Log.WriteNotice(Me, "Verbindung besteht nicht mehr")
                mConnection.Dispose()
                mConnection = Nothing
                DiscardMessage()
                mIdle = True
                ' Setting this to False raises ModeChangeCompleteEvent if the client had remote
                ' mode.
                RemoteMode = False
            End If
        End Sub

#End Region

#Region "Public Interface -----------------------------------------------------------------"

        ''' <summary>
        ''' Status query that allows no data. The reply carries ErrorStatus after the alarm status,
        ''' for example DontCare followed by "ASTF 0 0" when there is no error.
        ''' </summary>
        Protected Overridable Function HandleASTF(ByVal Channel As Char, _
                                                  ByVal Data As String) As String
            If Data.Length > 0 Then Return DataFailure("ASTF")
            Return Answer("ASTF", ErrorStatus.ToString)
        End Function

        Protected Function HandleSMAN(ByVal Channel As Char, _
                                      ByVal Data As String) As String
            If Data.Length > 0 Then Return DataFailure("SMAN")
            ' Leaving remote mode while already local is answered with OF.
            If Not RemoteMode Then Return OffLine("SMAN")
            RemoteMode = False
            Return EmptyAnswer("SMAN")
        End Function

        Protected Function HandleSREM(ByVal Channel As Char, _
                                      ByVal Data As String) As String
            If Data.Length > 0 Then Return DataFailure("SREM")
            ' Entering remote mode is refused with BS if already remote or while an inhibit is in
            ' force.
            If RemoteMode Then Return Busy("SREM")
            If RemoteModeInhibit Then Return Busy("SREM")
            RemoteMode = True
            Return EmptyAnswer("SREM")
        End Function

#End Region

#Region "Lifetime Management ---------------------------------------------------------------"

        Protected Overridable Overloads Sub Initialize(ByVal Port As Integer, _
                             Optional ByVal LocalAddress As Net.IPAddress = Nothing)
            mListener = New Listener(Me, Port, LocalAddress)
            StartManagerThread()
        End Sub

        ''' <summary>
        ''' "any" binds to all local addresses; any other text is resolved through DNS and the first
        ''' returned address is used. Lookup failures reach the caller as exceptions from
        ''' Dns.GetHostEntry.
        ''' </summary>
        Protected Overridable Overloads Sub Initialize(ByVal Port As Integer, _
                                                       ByVal LocalAddress As String)
            Dim Address As Net.IPAddress
            If LocalAddress = "any" Then
                Address = Net.IPAddress.Any
            Else
                Dim H As Net.IPHostEntry = Net.Dns.GetHostEntry(LocalAddress)
                Address = H.AddressList(0)
            End If
            Initialize(Port, Address)
        End Sub

        ''' <summary>
        ''' Creates the server without a listener and passes 16 to the base constructor. A subclass
        ''' must call Initialize to start listening and start the manager thread.
        ''' </summary>
        Protected Sub New()
            MyBase.New(16)
        End Sub

        ''' <summary>
        ''' Starts listening on Port at once and starts the manager thread, passing 32 to the base
        ''' constructor.
        ''' </summary>
        Public Sub New(ByVal Port As Integer, _
                       Optional ByVal LocalAddress As Net.IPAddress = Nothing)
            MyBase.New(32)
            mListener = New Listener(Me, Port, LocalAddress)
            StartManagerThread()
        End Sub

        ''' <summary>
        ''' Only posts the request; the outcome arrives later through RemoteModeInhibitEvent.
        ''' </summary>
        Public Sub RequestRemoteModeInhibit(ByVal Inhibit As Boolean)
            Post(New RemoteModeInhibitRequest(Inhibit))
        End Sub

#End Region

    End Class
End Namespace
