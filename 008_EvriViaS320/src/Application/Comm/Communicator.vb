' Drives a line-based exchange with a controller over the program's comm connection, one operation
' at a time: init, read, dump, write of modified parameters, or a free request. The public methods
' only post messages, and each message's Execute calls the matching Handle* method of this
' Communicator. A handler starts an operation only from Idle: it subscribes to the program's comm
' events, sets mState and sends the first command. Received lines and connection changes come back
' as messages and are routed by mState to one per-state method. Every operation ends through its
' *Done helper, which reports to the program, unsubscribes and returns to Idle.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.IO.IOException
Imports System.Net.Sockets
Imports System.IO
Imports EvriVia.Logging
Imports EvriVia.Network
Imports EvriVia.Network.ManagedTcp
Imports EvriVia.Threading
Imports EvriVia.Threading.MPThread
Imports EvriVia.Util
Imports EvriVia.Util.Parameter

Namespace Application.Comm
Public Class Communicator
  Inherits MPThread

  ''' <summary>
  ''' Dictionary of key=value pairs taken from one attribute string, with keys lowercased and values
  ''' kept as text until one of the As* converters parses them.
  ''' </summary>
  Public Class AttributeList
    Inherits Dictionary(Of String, String)

    ''' <summary>
    ''' Traced on a="1 B=""x y""" style input `a=1 B="x y"`: key "a" ends at the next space with
    ''' value "1", then after skipping whitespace key "b" starts a quoted value that ends at the
    ''' closing quote with "x y". An unquoted value ends at the next space and a quoted one at the
    ''' next quote.
    ''' </summary>
    Public Sub ParseAttributes(ByVal Attributes As String)
      Dim Pos As Integer = 0

      While Pos < Attributes.Length
        While Pos < Attributes.Length AndAlso Char.IsWhiteSpace(Attributes(Pos))
          Pos += 1
        End While
        ' Text left after the last pair without an '=' is ignored and parsing stops.
        Dim EqSign As Integer = Attributes.IndexOf("="c, Pos)
        If EqSign < 0 Then Return
        ' The key is not trimmed, so spaces between the key and '=' stay part of it.
        Dim Key As String = Attributes.Substring(Pos, EqSign - Pos).ToLower
        Pos = EqSign + 1
        Dim EndMark As Char = " "c
        If Pos < Attributes.Length AndAlso Attributes(Pos) = """"c Then
          EndMark = """"c
          Pos += 1
        End If
        Dim EndPos As Integer = Attributes.IndexOf(EndMark, Pos)
        ' A value with no end mark, such as an unclosed quote, runs to the end of the string.
        If EndPos = -1 Then EndPos = Attributes.Length
        ' Dictionary.Add throws ArgumentException when the same key appears twice.
        Me.Add(Key, Attributes.Substring(Pos, EndPos - Pos))
        Pos = EndPos
        ' Only the closing quote is skipped here; the space after an unquoted value is skipped by
        ' the whitespace loop on the next pass.
        If EndMark = """"c AndAlso Pos < Attributes.Length Then Pos += 1
      End While
    End Sub

    Public Function AsDouble(ByVal Attr As String) As Double
      ' Item throws KeyNotFoundException for a missing key. With the invariant culture the decimal
      ' separator is '.', so "1.5e3" gives 1500.
      Return Double.Parse(Me.Item(Attr), NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Wandelt das Attribut in ein Integer um. Wenn der Wert mit '$' beginnt, wird er als
    ''' hexadezimaler Wert interpretiert.
    ''' </summary>
    Public Function AsInteger(ByVal Attr As String) As Integer
      Dim Value As String = Me.Item(Attr)
      ' "$1F" gives 31. Hex parsing yields the two's-complement value, so "$FFFFFFFF" gives -1.
      If Value.StartsWith("$") Then
        Return Integer.Parse(Value.Substring(1), _
            NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture)
      Else
        ' Only a leading sign is allowed: "-12" parses, but " 12" or "1,000" throws
        ' FormatException.
        Return Integer.Parse(Value, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture)
      End If
    End Function

    ''' <summary>
    ''' Wandelt das Attribut in ein UInteger um. Wenn der Wert mit '$' beginnt, wird er als
    ''' hexadezimaler Wert interpretiert.
    ''' </summary>
    Public Function AsUInteger(ByVal Attr As String) As UInteger
      Dim Value As String = Me.Item(Attr)
      If Value.StartsWith("$") Then
        Return UInteger.Parse(Value.Substring(1), _
            NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture)
      Else
        ' NumberStyles.None accepts digits only, so any sign, even "+1", throws.
        Return UInteger.Parse(Value, NumberStyles.None, CultureInfo.InvariantCulture)
      End If
    End Function

  End Class

  ''' <summary>
  ''' Chooses the command that ActivateCmd sends once every modified parameter has been echoed
  ''' during a write.
  ''' </summary>
  Public Enum ActivationMethod
    Activate
    Temp
    Save
  End Enum

  ''' <summary>
  ''' Pairs a parameter with the exact text sent for it. For a read this is the name, which the
  ''' reply must start with. For a write it is the whole assignment, which the controller must echo
  ''' unchanged.
  ''' </summary>
  Private Class ParamData
    Public ReadOnly Param As Param
    Public ReadOnly Sent As String

    Public Sub New(ByVal Param As Param, ByVal Sent As String)
      Me.Param = Param
      Me.Sent = Sent
    End Sub
  End Class

#Region " Protokoll-Management "

  ''' <summary>
  ''' Index of the next entry in mReadWriteList to send.
  ''' </summary>
  Private mSendIndex As Integer
  ''' <summary>
  ''' Index of the entry whose reply is expected next. Replies are matched strictly in send order.
  ''' </summary>
  Private mRecvIndex As Integer
  ''' <summary>
  ''' Largest number of sent commands that may be unanswered at once.
  ''' </summary>
  Private mSendRecDiff As Integer = 5

  ''' <summary>
  ''' Writer that dump lines go to during Dumping. It is set from DumpParamMsg and never closed by
  ''' this class.
  ''' </summary>
  Private mDumpFile As TextWriter
  ''' <summary>
  ''' RequestData of the running request, handed back to the program with every line and on
  ''' completion.
  ''' </summary>
  Private mUserData As Object
  ''' <summary>
  ''' Lines still to collect for the running request; 0 means the program alone decides when it
  ''' ends.
  ''' </summary>
  Private mLineCount As Integer
  ''' <summary>
  ''' Collected request lines. Only created when a line count above 0 was given.
  ''' </summary>
  Private mLines As StringCollection

  ' Parameterliste, die behandelt werden soll
  Private mReadWriteList As New Collection(Of ParamData)

#End Region

#Region " Messages "

  ''' <summary>
  ''' Base of all messages handled here. Each subclass casts the executing thread to Communicator,
  ''' so these messages only work when posted to a Communicator.
  ''' </summary>
  Protected MustInherit Class CommunicatorMsg
    Inherits Message
  End Class

  Protected Class InitParamMsg : Inherits CommunicatorMsg
    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleInitParamMsg(Me)
    End Sub
  End Class

  Protected Class ReadParamMsg : Inherits CommunicatorMsg
    Public ReadOnly List As CoreParamList

    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleReadParamMsg(Me)
    End Sub

    Public Sub New(ByVal List As CoreParamList)
      Me.List = List
    End Sub
  End Class

  Protected Class DumpParamMsg : Inherits CommunicatorMsg
    Public ReadOnly Output As TextWriter

    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleDumpParamMsg(Me)
    End Sub

    Public Sub New(ByVal Output As TextWriter)
      Me.Output = Output
    End Sub
  End Class

  Protected Class WriteModifiedMsg : Inherits CommunicatorMsg
    Public ActivationMethod As ActivationMethod

    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleWriteModifiedMsg(Me)
    End Sub

    Public Sub New(ByVal ActivationMethod As ActivationMethod)
      Me.ActivationMethod = ActivationMethod
    End Sub
  End Class

  Protected Class RequestMsg : Inherits CommunicatorMsg
    Public Request As String
    Public RequestData As Object
    Public LineCount As Integer

    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleRequestMsg(Me)
    End Sub

    Public Sub New(ByVal Request As String, ByVal RequestData As Object, ByVal LineCount As Integer)
      Me.Request = Request
      Me.RequestData = RequestData
      Me.LineCount = LineCount
    End Sub
  End Class

  Protected Class AbortMsg : Inherits CommunicatorMsg
    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleAbortMsg(Me)
    End Sub
  End Class

  ''' <summary>
  ''' Carries one line received from the controller into the message path.
  ''' </summary>
  Protected Class CommReceiveMsg : Inherits CommunicatorMsg
    Public ReadOnly Msg As String

    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleCommReceiveMsg(Me)
    End Sub

    Public Sub New(ByVal Msg As String)
      Me.Msg = Msg
    End Sub
  End Class

  Protected Class CommStateChangedMsg : Inherits CommunicatorMsg
    Public ReadOnly OldState As EvriVia.Network.ManagedTcp.Client.States
    Public ReadOnly NewState As EvriVia.Network.ManagedTcp.Client.States

    Public Overrides Sub Execute(ByVal C As MPThread)
      DirectCast(C, Communicator).HandleCommStateChangedMsg(Me)
    End Sub

    Public Sub New(ByVal OldState As EvriVia.Network.ManagedTcp.Client.States, ByVal NewState As EvriVia.Network.ManagedTcp.Client.States)
      Me.OldState = OldState
      Me.NewState = NewState
    End Sub
  End Class

#End Region

#Region " Properties "

  Private mProgram As Program
  Private mCommConnection As Connection

  Private mState As States = States.Idle
  Private mActivationMethod As ActivationMethod

  ''' <summary>
  ''' Text of the activation command for mActivationMethod, which HandleWriteModifiedMsg sets before
  ''' a write starts.
  ''' </summary>
  Protected ReadOnly Property ActivateCmd() As String
    Get
      Select Case mActivationMethod
        Case ActivationMethod.Activate
          Return "ACTIVATE"
        Case ActivationMethod.Save
          Return "SAVE"
        Case ActivationMethod.Temp
          Return "TEMP"
        Case Else
          EvriVia.Core.Debug.AssertFailed("Ungültige Aktivierungsmethode: " & mActivationMethod.ToString)
          Return Nothing
      End Select
    End Get
  End Property
#End Region

#Region " Protokoll-Implementierung "

  ''' <summary>
  ''' Wraps one received line of a request for the program. The program may set Done or call
  ''' SetError to end the request before the expected line count is reached.
  ''' </summary>
  Public Class RequestData
    Public ReadOnly Msg As String
    Public ReadOnly UserData As Object
    Private mErrorMsg As String
    Private mDone As Boolean = False

    Public Property ErrorMsg() As String
      Get
        Return Me.mErrorMsg
      End Get
      Set(ByVal Value As String)
        Me.mErrorMsg = Value
      End Set
    End Property

    Public Property Done() As Boolean
      Get
        Return Me.mDone
      End Get
      Set(ByVal Value As Boolean)
        Me.mDone = Value
      End Set
    End Property

    ''' <summary>
    ''' Ends the request with this message, which Requesting passes on to RequestDone.
    ''' </summary>
    Public Sub SetError(ByVal ErrorMsg As String)
      Me.ErrorMsg = ErrorMsg
      Me.Done = True
    End Sub

    Public Sub New(ByVal Msg As String, ByVal UserData As Object)
      Me.Msg = Msg
      Me.UserData = UserData
    End Sub

  End Class

#End Region

#Region " Eigentliche Kommunikation "

  Private mCommandLine As String

  ''' <summary>
  ''' Idle is the only state in which a new operation may start. WriteDone means all assignments are
  ''' echoed and the activation reply is awaited.
  ''' </summary>
  Private Enum States
    Idle
    Initializing
    Reading
    Dumping
    Writing
    WriteDone
    Requesting
  End Enum

  ''' <summary>
  ''' Called only when leaving Idle, and undone by the *Done helper that ends the operation.
  ''' </summary>
  Private Sub AddCommHandlers()
    AddHandler mProgram.CommDataReceived, AddressOf OnCommDataReceived
    AddHandler mProgram.CommStateChanged, AddressOf OnCommStateChanged
  End Sub

  Private Sub RemoveCommHandlers()
    RemoveHandler mProgram.CommDataReceived, AddressOf OnCommDataReceived
    RemoveHandler mProgram.CommStateChanged, AddressOf OnCommStateChanged
  End Sub

  ''' <summary>
  ''' Each *Done helper reports to the program, removes the comm handlers and returns to Idle. That
  ''' is why every handler adds the handlers before it can end through one of them.
  ''' </summary>
  Private Sub InitDone(Optional ByVal ErrorMsg As String = Nothing)
    ' The program is told first, so it sees the result before the handlers are removed and the
    ' state returns to Idle.
    mProgram.OnInitParamsComplete(ErrorMsg)
    RemoveCommHandlers()
    If String.IsNullOrEmpty(ErrorMsg) Then
      Log.WriteDebug(Me, "Init done")
    Else
      Log.WriteError(Me, ErrorMsg)
    End If
    mState = States.Idle
  End Sub

  Private Sub ReadDone(Optional ByVal ErrorMsg As String = Nothing)
    mProgram.OnReadParamsComplete(ErrorMsg)
    RemoveCommHandlers()
    If String.IsNullOrEmpty(ErrorMsg) Then
      Log.WriteDebug(Me, "Read done")
    Else
      Log.WriteError(Me, ErrorMsg)
    End If
    mState = States.Idle
  End Sub

  Private Sub DumpDone(Optional ByVal ErrorMsg As String = Nothing)
    mProgram.OnDumpParamsComplete(ErrorMsg)
    RemoveCommHandlers()
    If String.IsNullOrEmpty(ErrorMsg) Then
      Log.WriteDebug(Me, "Dump done")
    Else
      Log.WriteError(Me, ErrorMsg)
    End If
    mState = States.Idle
  End Sub

  Private Sub WriteDone(Optional ByVal ErrorMsg As String = Nothing)
    ' Releases the lock taken in HandleWriteModifiedMsg. Every path after that lock, including
    ' abort and connection loss, ends here.
    mProgram.ReleaseReaderLock()
    mProgram.OnWriteModifiedComplete(ErrorMsg)
    RemoveCommHandlers()
    If String.IsNullOrEmpty(ErrorMsg) Then
      Log.WriteDebug(Me, "Write done")
    Else
      Log.WriteError(Me, ErrorMsg)
    End If
    mDumpFile = Nothing
    mState = States.Idle
  End Sub

  Private Sub RequestDone(Optional ByVal ErrorMsg As String = Nothing)
    ' mLines is Nothing when the request gave no line count.
    mProgram.OnRequestDone(New Program.RequestDoneData( _
        mLines, ErrorMsg, mUserData))
    mLines = Nothing
    RemoveCommHandlers()
    If String.IsNullOrEmpty(ErrorMsg) Then
      Log.WriteDebug(Me, "Request done")
    Else
      Log.WriteError(Me, ErrorMsg)
    End If
    mState = States.Idle
  End Sub

  ''' <summary>
  ''' Ends whatever operation is running with an abort error. In Idle nothing happens and no
  ''' completion is reported.
  ''' </summary>
  Private Sub AbortCurrentAction()
    Select Case mState

      Case States.Initializing
        InitDone("Init wurde abgebrochen")

      Case States.Reading
        ReadDone("Read wurde abgebrochen")

      Case States.Dumping
        DumpDone("Dump wurde abgebrochen")

      Case States.Writing, States.WriteDone
        WriteDone("Write wurde abgebrochen")

      Case States.Requesting
        RequestDone("Request wurde abgebrochen")

    End Select
  End Sub

  ''' <summary>
  ''' Wird aufgerufen, wenn beim Schreiben eine Antwort kommt, die vom Format her
  ''' erwartet wurde, vom Inhalt her aber nicht zu den bestehenden Befehlen passt.
  ''' D.h. die Identifier passen nicht zusammen.
  ''' </summary>
  Private Sub UnexpectedWriteAnswer(ByVal Answer As String)
    WriteDone("Unerwartete Antwort: " & Answer)
  End Sub

  Private Sub CommSend(ByVal S As String)
    mCommConnection.Send(S)
  End Sub

  ''' <summary>
  ''' Sendet solange Befehle an den Controller, bis die Anzahl der bestätigten Befehle und der
  ''' gesendetet Befehle um die Differenz SendRecDiff auseinander liegen. Das dient dazu, den
  ''' Controller nicht mit Daten zu überschwemmen.
  ''' </summary>
  Private Sub Send()
    ' Fills the window up to mSendRecDiff open commands. With the default 5, sendIndex 3,
    ' recvIndex 1 and 4 entries, 5-(3-1)=3 is clipped to 4-3=1, so one more command goes out. At
    ' the start, 0 and 0 allow 5.
    Dim SendCount As Integer = mSendRecDiff - (mSendIndex - mRecvIndex)
    If mSendIndex + SendCount > mReadWriteList.Count Then
      SendCount = mReadWriteList.Count - mSendIndex
    End If
    While SendCount > 0
      With mReadWriteList.Item(mSendIndex)
        ' senden
        CommSend(.Sent)
        mSendIndex += 1
      End With
      SendCount -= 1
    End While
  End Sub

  ''' <summary>
  ''' Each reply to DUMPPARAM is handed to the program's AddParam until "Ok" arrives. A line
  ''' AddParam rejects ends the init with a format error.
  ''' </summary>
  Private Sub Initializing(ByVal Msg As String)
    If Msg = "Ok" Then
      InitDone()
    ElseIf Not mProgram.AddParam(Msg) Then
      InitDone("Formatfehler: " & Msg)
    Else
      ' weitere Antworten abwarten...
    End If
  End Sub

  Private Sub Reading(ByVal Msg As String)
    With mReadWriteList.Item(mRecvIndex)
      ' Expects "<sent name>=<value>" with a non-empty value. For sent "P1001", "P1001=12" passes
      ' and the value is "12", while "P1001=" fails the length check and ends the read.
      If Msg.Length > .Sent.Length + 1 AndAlso _
          Msg.Substring(0, .Sent.Length) = .Sent AndAlso _
          Msg.Chars(.Sent.Length) = "="c Then
        Dim ParamValue As ParamValue
        Try
          ParamValue = ParamValue.FromString(.Param, Msg.Substring(.Sent.Length + 1))
          .Param.Value = ParamValue
          ' Only after a reply is accepted does another command go out, so at most mSendRecDiff
          ' replies are outstanding.
          mRecvIndex += 1
          If mRecvIndex >= mReadWriteList.Count Then
            ReadDone()
          Else
            Send()
          End If
        Catch ex As Exception
          ReadDone("Falsches Format für Parameter " & .Param.Key & ": " & ex.Message)
          Return
        End Try
      Else
        ReadDone("Unerwartete Antwort: " & Msg)
      End If
    End With
  End Sub

  ''' <summary>
  ''' A data line must have at least 6 characters, an uppercase letter first and four digits after
  ''' it, such as "P1234=5". It is written to the dump writer, and "Ok" ends the dump.
  ''' </summary>
  Private Sub Dumping(ByVal Msg As String)
    If Msg = "Ok" Then
      DumpDone(Nothing)
      Return
    ElseIf Msg.Length >= 6 AndAlso Char.IsUpper(Msg, 0) AndAlso _
        Char.IsDigit(Msg, 1) AndAlso Char.IsDigit(Msg, 2) AndAlso _
        Char.IsDigit(Msg, 3) AndAlso Char.IsDigit(Msg, 4) Then
      ' Parameterdaten: schreiben
      Try
        mDumpFile.WriteLine(Msg)
      Catch ex As System.IO.IOException
        ' Only IOException from the writer ends the dump with an error.
        DumpDone("Dump Dateifehler: " & ex.Message)
      End Try
    Else
      DumpDone("Unerwartete Antwort: """ & Msg & """")
    End If
  End Sub

  ''' <summary>
  ''' The controller must echo each assignment exactly. After the last echo the activation command
  ''' is sent, and the write waits for its "Ok" in WriteDone.
  ''' </summary>
  Private Sub Writing(ByVal Msg As String)
    With mReadWriteList.Item(mRecvIndex)
      If Msg = .Sent Then
        ' ok
        mRecvIndex += 1
        If mRecvIndex < mReadWriteList.Count Then
          Send()

        Else
          ' Ziel erreicht
          CommSend(ActivateCmd)
          mState = States.WriteDone
        End If

      Else
        UnexpectedWriteAnswer(Msg)

      End If
    End With
  End Sub

  Private Sub Requesting(ByVal Msg As String)
    Dim Data As New RequestData(Msg, mUserData)
    ' With a line count, lines are collected and the request is marked done when the count reaches
    ' 0. Without one, lines are only passed on.
    If mLineCount > 0 Then
      mLines.Add(Msg)
      mLineCount -= 1
      If mLineCount = 0 Then Data.Done = True
    End If
    mProgram.OnRequestDataReceived(Data)
    ' The program may have set Done or an error during OnRequestDataReceived, which ends the
    ' request here.
    If Data.Done Then
      RequestDone(Data.ErrorMsg)
    End If
  End Sub

#End Region

#Region " Message-Handling & Callbacks "

  Private Sub HandleInitParamMsg(ByVal M As Communicator.InitParamMsg)
    ' A call while another operation runs gets its own completion with this message, and the
    ' running operation goes on. Otherwise the handlers are added first, because every *Done
    ' helper removes them.
    If mState <> States.Idle Then
      mProgram.OnInitParamsComplete("Lese- oder Schreibvorgang aktiv!")
      Return
    End If
    AddCommHandlers()
    mState = States.Initializing
    If mCommConnection.State <> Client.States.Connected Then
      InitDone("Keine Comm-Verbindung!")
      Return
    End If
    CommSend("DUMPPARAM")
  End Sub

  Private Sub HandleReadParamMsg(ByVal M As Communicator.ReadParamMsg)
    ' The busy reply reports to the caller but leaves the running operation and its handlers
    ' untouched.
    If mState <> States.Idle Then
      mProgram.OnReadParamsComplete("Lese- oder Schreibvorgang aktiv!")
      Return
    End If
    AddCommHandlers()
    mState = States.Reading
    mReadWriteList.Clear()
    ' A read sends each parameter's name and matches replies against it.
    For Each Param As Param In M.List
      mReadWriteList.Add(New ParamData(Param, Param.Name))
    Next
    mSendIndex = 0
    mRecvIndex = 0
    ' An empty list completes right away without sending anything. The handlers just added are
    ' removed by ReadDone.
    If mReadWriteList.Count = 0 Then
      ReadDone(Nothing)
      Log.WriteDebug(Me, "Keine zu lesenden Parameter vorhanden")
      Return
    End If
    If mCommConnection.State <> Client.States.Connected Then
      ReadDone("Keine Comm-Verbindung!")
      Return
    End If
    Send()
  End Sub

  Private Sub HandleDumpParamMsg(ByVal M As Communicator.DumpParamMsg)
    If mState <> States.Idle Then
      mProgram.OnDumpParamsComplete("Lese- oder Schreibvorgang aktiv!")
      Return
    End If
    AddCommHandlers()
    mState = States.Dumping
    mDumpFile = M.Output
    If mCommConnection.State <> Client.States.Connected Then
      DumpDone("Keine Comm-Verbindung!")
      Return
    End If
    CommSend("DUMPPARAM")
  End Sub

  Private Sub HandleWriteModifiedMsg(ByVal M As Communicator.WriteModifiedMsg)
    If mState <> States.Idle Then
      mProgram.OnWriteModifiedComplete("Lese- oder Schreibvorgang aktiv!")
      Return
    End If
    ' The lock is taken after the busy check, so only a write that gets past it reaches WriteDone,
    ' which releases the lock.
    mProgram.AcquireReaderLock(-1)
    AddCommHandlers()
    mState = States.Writing

    mActivationMethod = M.ActivationMethod

    mReadWriteList.Clear()
    For Each Config As ConfigParam In mProgram.ConfigParamList
      Dim Param As Param = Config.Param
      ' Only modified parameters are sent, in the invariant culture that the replies are read in.
      If Param.Modified Then
        mReadWriteList.Add(New ParamData(Param, Param.Name & "=" & Param.Value.ToString(Nothing, CultureInfo.InvariantCulture)))
      End If
    Next
    mSendIndex = 0
    mRecvIndex = 0
    ' With nothing modified, the write completes at once and no activation command is sent.
    If mReadWriteList.Count = 0 Then
      WriteDone(Nothing)
      Log.WriteDebug(Me, "Keine geänderten Parameter vorhanden")
      Return
    End If
    If mCommConnection.State <> Client.States.Connected Then
      WriteDone("Keine Comm-Verbindung!")
      Return
    End If
    Send()
  End Sub

  Private Sub HandleRequestMsg(ByVal M As Communicator.RequestMsg)
    If mState <> States.Idle Then
      ' A busy request is reported with the caller's own RequestData and no lines.
      mProgram.OnRequestDone(New Program.RequestDoneData(Nothing, "Lese- oder Schreibvorgang aktiv!", M.RequestData))
      Return
    End If
    AddCommHandlers()
    mState = States.Requesting
    mLineCount = M.LineCount
    ' With no line count, mLines stays Nothing, as RequestDone left it.
    If mLineCount > 0 Then mLines = New StringCollection()
    mUserData = M.RequestData
    If mCommConnection.State <> Client.States.Connected Then
      RequestDone("Keine Comm-Verbindung!")
      Return
    End If
    CommSend(M.Request)
  End Sub

  Private Sub HandleAbortMsg(ByVal M As Communicator.AbortMsg)
    Log.WriteNotice(Me, "Abort im Zustand " & mState.ToString)
    AbortCurrentAction()
  End Sub

  ''' <summary>
  ''' Dispatches one received line by the current state. Lines arriving in Idle, such as ones
  ''' already queued when an operation ended, are dropped.
  ''' </summary>
  Private Sub HandleCommReceiveMsg(ByVal M As Communicator.CommReceiveMsg)
    Dim Rec As String = M.Msg
    Select Case mState

      Case States.Initializing
        Initializing(M.Msg)

      Case States.Reading
        Reading(M.Msg)

      Case States.Dumping
        Dumping(M.Msg)

      Case States.Writing
        Writing(M.Msg)

      Case States.WriteDone
        ' Only after the activation "Ok" are the sent parameters marked unmodified, so a failed or
        ' aborted write leaves them to be sent again by the next WriteModified.
        If Rec = "Ok" Then
          For Each D As ParamData In mReadWriteList
            D.Param.Modified = False
          Next
          WriteDone(Nothing)
        Else
          UnexpectedWriteAnswer(Rec)
        End If

      Case States.Requesting
        Requesting(M.Msg)

      Case States.Idle

      Case Else
        EvriVia.Core.Debug.AssertFailed("Ungültiger Zustand " & mState.ToString)

    End Select
  End Sub

  Private Sub HandleCommStateChangedMsg(ByVal M As Communicator.CommStateChangedMsg)
    ' Any state other than Connected ends the running operation with an error. In Idle nothing is
    ' reported.
    If M.NewState <> Client.States.Connected Then
      Select Case mState

        Case States.Initializing
          InitDone("Verbindung zum Controller ist unterbrochen")

        Case States.Reading
          ReadDone("Verbindung zum Controller ist unterbrochen")

        Case States.Dumping
          DumpDone("Verbindung zum Controller ist unterbrochen")

        Case States.Writing, States.WriteDone
          WriteDone("Verbindung zum Controller ist unterbrochen")

        Case States.Requesting
          RequestDone("Verbindung zum Controller ist unterbrochen")

      End Select
    End If
  End Sub

  Private Sub OnCommDataReceived(ByVal Source As Program, ByVal Data As String)
    ' Event callbacks only post, so replies are handled in the same message order as the
    ' operations that caused them.
    Post(New CommReceiveMsg(Data))
  End Sub

  Private Sub OnCommStateChanged(ByVal Source As Program, ByVal OldState As Client.States, ByVal NewState As Client.States)
    Post(New CommStateChangedMsg(OldState, NewState))
  End Sub

#End Region

#Region " Protected Interface "

  Protected Overrides Sub Done(ByVal Param As Object)
    ' Ends a running operation first, so the program gets its completion before the base class
    ' finishes the thread.
    AbortCurrentAction()
    MyBase.Done(Param)
  End Sub

#End Region

#Region " Public Interface "

  Public Sub WriteModified(Optional ByVal SaveMethod As ActivationMethod = ActivationMethod.Activate)
    Post(New WriteModifiedMsg(SaveMethod))
  End Sub

  Public Sub ReadParams(ByVal List As CoreParamList)
    Post(New ReadParamMsg(List))
  End Sub

  Public Sub InitParams()
    Post(New InitParamMsg())
  End Sub

  Public Sub DumpParams(ByVal Output As TextWriter)
    Post(New DumpParamMsg(Output))
  End Sub

  ''' <summary>
  ''' Leaving LineCount out gives 0. Such a request ends only when the program sets Done or an error
  ''' on a received RequestData, or on abort or connection loss.
  ''' </summary>
  Public Sub SendRequest(ByVal Request As String, ByVal RequestData As Object, Optional ByVal LineCount As Integer = Nothing)
    EvriVia.Core.Debug.Assert(LineCount >= 0, "")
    Post(New RequestMsg(Request, RequestData, LineCount))
  End Sub

  Public Sub Abort()
    Post(New AbortMsg())
  End Sub

#End Region

#Region " Konstruktor & Destruktor "

  Public Sub New(ByVal P As Program)
    MyBase.New(128)
    mProgram = P
    ' The connection is taken from the program once. The manager thread starts last, after the
    ' fields its handlers use are set.
    mCommConnection = P.CommConnection
    StartManagerThread()
  End Sub

#End Region

End Class
End Namespace
