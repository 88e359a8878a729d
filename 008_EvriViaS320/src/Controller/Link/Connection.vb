' Runs a TCP link to a controller device. It frames the incoming bytes into messages, pairs each
' reply with the one request still waiting for it, and raises events for unsolicited string
' messages. A command builds a Msg, wraps it with its callback in a Request and sends it.
' OnSendComplete then stores that Request as the one awaiting a reply, and OnReceiveComplete feeds
' each byte into a single MsgBuilder, passing each finished message to HandleAnswer or
' HandleUnsolicitedMsg. Both the request slot and the builder carry state from one call to the
' next, so the next command should go out only after the last reply has come back. MsgCode holds
' the code constants and the reply and error bits, and MsgData is the base class for reply
' payloads, which are only ever read.
Imports System.IO
Imports System.Net.Sockets
Imports EvriVia.Util
Imports EvriVia.Logging
Imports EvriVia.Network.ManagedTcp
Imports EvriVia.S320.DataTypes

Namespace Controller.Link

  Public Class Connection
    Inherits Client

    ''' <summary>
    ''' The owning device supplies the link's Name and is told of every state change.
    ''' </summary>
    Public ReadOnly Device As Device

    ''' <summary>
    ''' ErrorCode is MsgError.OK on success, the code read from an error reply, or
    ''' MsgError.InvalidData when a reply cannot be handled. Data is Nothing unless a SysInfo call
    ''' succeeds.
    ''' </summary>
    Public Delegate Sub ReplyCallback(ByVal Source As Connection, ByVal ErrorCode As Integer, ByVal Data As MsgData)
    Public Delegate Sub CommErrorDelegate(ByVal Source As Connection, ByVal Msg As String)
    Public Delegate Sub SystemMsgDelegate(ByVal Source As Connection, ByVal Data As SendStringData)
    Public Delegate Sub UserMsgDelegate(ByVal Source As Connection, ByVal Data As SendStringData)
    Public Delegate Sub GraphMsgDelegate(ByVal Source As Connection, ByVal Msg As String)

    Public Event CommError(ByVal Source As Connection, ByVal Msg As String)
    Public Event SystemMsg(ByVal Source As Connection, ByVal Data As SendStringData)
    Public Event UserMsg(ByVal Source As Connection, ByVal Data As SendStringData)
    Public Event GraphMsg(ByVal Source As Connection, ByVal Msg As String)

    ''' <summary>
    ''' Set in OnSendComplete and cleared in OnReceiveComplete once a reply for it arrives.
    ''' </summary>
    Private mCurrentRequest As Request = Nothing
    ''' <summary>
    ''' Keeps its state across receive calls, so one message may be split over several reads, and
    ''' one read may hold several messages.
    ''' </summary>
    Private mIncoming As New MsgBuilder

    ''' <summary>
    ''' Falls back to the serial when the device name is empty: a name of "" and a serial of "A1"
    ''' give "Link-A1".
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Name() As String
      Get
        If Device Is Nothing Then Return MyBase.Name
        Dim S As String = Device.Name
        If S.Length <= 0 Then S = Device.Serial
        Return "Link-" & S
      End Get
    End Property

    Protected Overrides Sub OnStateChanged(ByVal OldState As States, ByVal NewState As States)
      Device.OnLinkStateChanged(OldState, NewState)
    End Sub

    ''' <summary>
    ''' Logs with the caller's name in front; the event carries only the text.
    ''' </summary>
    Protected Overridable Sub RaiseCommError(ByVal Caller As String, ByVal Msg As String)
      Log.WriteError(Me, Caller & ": " & Msg)
      RaiseEvent CommError(Me, Msg)
    End Sub

    Protected Overrides Sub OnSendComplete(ByVal UserToken As Object)
      MyBase.OnSendComplete(UserToken)
      ' Data sent without a Request token is not tracked as waiting for a reply.
      If UserToken Is Nothing Then Exit Sub
      Dim C As Request = DirectCast(UserToken, Request)
      ' The mismatch is only reported. The new request then replaces the old one, whose callback
      ' is never called.
      If Not mCurrentRequest Is Nothing Then RaiseCommError("OnSendComplete", "Eine Nachricht wurde versendet, ohne die Antwort auf die letzte abzuwarten")
      ' Only one request can be outstanding. The slot is filled when the send completes, not when
      ' Send is called. The controller answers every request, SendString included.
      mCurrentRequest = C
    End Sub

    ''' <summary>
    ''' Only the first Count bytes of Data are valid and fed to the builder.
    ''' </summary>
    Protected Overrides Sub OnReceiveComplete(ByVal Data() As Byte, ByVal Count As Integer)
      Dim I As Integer
      For I = 0 To Count - 1
        mIncoming.Feed(Data(I))
        If mIncoming.IsFinished Then
          Log.WriteDebug(Me, "OnReceiveComplete: Empfangene Nachricht ist vollständig")
          Dim M As Msg = mIncoming.Msg
          ' A finished message that is neither a reply nor a SendString is dropped without any
          ' report.
          If M.IsReply Then
            ' Erwartete Antwort empfangen
            If mCurrentRequest Is Nothing Then
              ' A reply with no request waiting for it is reported and then dropped.
              RaiseCommError("OnReceiveComplete", "M.IsReply aber mCurrentRequest ist leer")
            Else
              ' A reply that cannot be handled still ends its request, with InvalidData.
              If Not HandleAnswer(mCurrentRequest, M) Then mCurrentRequest.DoCallback(Me, MsgError.InvalidData, Nothing)
              ' Clearing the slot before the next byte is read lets the next reply match the next
              ' request.
              mCurrentRequest = Nothing
            End If
          ElseIf M.IsUnsolicited Then
            ' Unaufgeforderte Nachricht. A faulty one is framed all the same, so the bytes after it
            ' are read on.
            If Not HandleUnsolicitedMsg(M) Then
              RaiseCommError("OnReceiveComplete", "Fehlerhafte Nachricht empfangen")
            End If
          End If
          ' Runs after every finished message, so the next byte starts a new frame.
          mIncoming.Reset()
        Else
          ' The rest of this buffer is not fed, and the builder is not reset here.
          If mIncoming.HasError Then
            RaiseCommError("OnReceiveComplete", "Fehlerhafte Nachricht empfangen")
            Exit Sub
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Removes the reply and error bits to get back the request code. For SysInfo, a reply of 137
    ''' (128+9) and an error reply of 201 (128+64+9) both give 9. Returns False when the codes
    ''' differ or the payload cannot be read, and the caller then reports InvalidData.
    ''' </summary>
    Private Function HandleAnswer(ByVal Request As Request, ByVal Answer As Msg) As Boolean
      Dim C As Byte = CByte(Answer.MsgCode) And Not (MsgCode.ReplyBit Or MsgCode.ErrorBit)
      If Request.Msg.MsgCode <> C Then
        Log.WriteError(Me, "HandleAnswer: Antwortcode stimmt nicht mit Anfrage überein: ")
        Return False
      End If

      Dim D As RawData = Answer.GetData
      Try
        ' The payload of an error reply is a single S320Integer error code, which is passed as
        ' ErrorCode.
        If Answer.IsErrorReply Then
          Dim EC As New S320Integer
          EC.Read(D)
          Request.DoCallback(Me, EC, Nothing)
        Else
          Dim Data As MsgData = Nothing

          ' Only SysInfo has a parsed payload; every other code calls back with OK and Nothing.
          Select Case C
            Case MsgCode.SysInfo
              Data = New SysInfoData
              Data.Read(D)

          End Select

          ' This call is inside the Try, so an exception thrown by the callback is caught too.
          ' HandleAnswer then returns False, and the caller invokes the callback a second time
          ' with InvalidData.
          Request.DoCallback(Me, MsgError.OK, Data)
        End If
        Return True

      Catch
        Log.WriteError(Me, "HandleAnswer: Fehler beim Lesen der Daten")
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Only SendString messages are accepted; any other code counts as faulty.
    ''' </summary>
    Private Function HandleUnsolicitedMsg(ByVal M As Msg) As Boolean
      If M.MsgCode <> MsgCode.SendString Then Return False

      Dim Data As New SendStringData
      Try
        Data.Read(M.GetData)
      Catch
        Return False
      End Try

      ' Facilities from 0 up to User raise SystemMsg, and User and above raise UserMsg. A negative
      ' facility raises neither event but still returns True.
      Dim T As Integer = Data.Facility
      If (T >= 0) AndAlso (T < SendStringFacility.User) Then ' Systemmeldung
        RaiseEvent SystemMsg(Me, Data)

      ElseIf T >= SendStringFacility.User Then
        ' Benutzermeldung
        RaiseEvent UserMsg(Me, Data)

      End If
      ' Grafiktreiber
      If T = SendStringFacility.Graph Then RaiseEvent GraphMsg(Me, Data.Message)

      Return True
    End Function

    ''' <summary>
    ''' Passes the Request as the user token, which is how OnSendComplete learns which request is
    ''' now waiting.
    ''' </summary>
    Private Overloads Sub Send(ByVal R As Request)
      With R.Msg
        Send(.GetBuffer, 0, .Length, R)
      End With
    End Sub

#Region "Explicit Commands"

    ''' <summary>
    ''' Sends the prebuilt Msg.SysInfo; a successful reply reaches the callback as SysInfoData.
    ''' </summary>
    Public Sub SysInfo(Optional ByVal Callback As ReplyCallback = Nothing)
      Send(New Request(Msg.SysInfo, Callback))
    End Sub

    ''' <summary>
    ''' The payload is the facility as 32 bits, then the string, then one zero byte. Complete must
    ''' run before sending. Too long a message throws before anything is built or sent.
    ''' </summary>
    Public Sub SendString(ByVal Facility As Integer, ByVal Message As String, Optional ByVal Callback As ReplyCallback = Nothing)
      If Message.Length > 255 Then Throw New ArgumentOutOfRangeException("Message", "Length must not exceed 255 chars")
      Dim M As New Msg(MsgCode.SendString)
      M.WriteU32(Facility)
      M.WriteString(Message)
      M.WriteZero(1)
      M.Complete()
      Send(New Request(M, Callback))
    End Sub

#End Region

    ''' <summary>
    ''' Device is assigned after the base constructor runs; until then Name falls back to the base
    ''' name.
    ''' </summary>
    Public Sub New(ByVal D As Device)
      MyBase.New(16384)
      Device = D
    End Sub

  End Class

  ''' <summary>
  ''' Wraps one code byte. The low values are request codes, bit 128 marks a reply and bit 64 marks
  ''' an error, so NOP (65) also counts as HasError.
  ''' </summary>
  Public Class MsgCode
    Implements IConvertible

    Public Const [Stop] As Byte = 0
    Public Const Start As Byte = 1
    Public Const SendOS As Byte = 2
    Public Const SendCfg As Byte = 3
    Public Const SendProgram As Byte = 4
    Public Const ClearPersistent As Byte = 5
    Public Const SetTime As Byte = 6
    Public Const GetCfg As Byte = 7
    Public Const GetProgram As Byte = 8
    Public Const SysInfo As Byte = 9
    Public Const SPXPassword As Byte = 10
    Public Const Reboot As Byte = 11
    Public Const Version As Byte = 12
    Public Const Persistent As Byte = 13
    Public Const GetPersistent As Byte = 14
    Public Const GetAI As Byte = 15
    Public Const SetAO As Byte = 16
    Public Const GetDI As Byte = 17
    Public Const SetDO As Byte = 18
    Public Const InitModule As Byte = 19
    Public Const InitAllModules As Byte = 20
    Public Const Terminal As Byte = 21
    Public Const SwitchBaud As Byte = 22
    Public Const WriteFile As Byte = 23
    Public Const ReadFile As Byte = 24
    Public Const DeleteFile As Byte = 25
    Public Const Directory As Byte = 26
    Public Const MoveFile As Byte = 27
    Public Const Flush As Byte = 28
    Public Const FileSysInfo As Byte = 29

    Public Const SendString As Byte = 32

    Public Const ErrorBit As Byte = 64
    Public Const NOP As Byte = 65
    Public Const ReplyBit As Byte = 128

    Private mCode As Byte
    Public Property Code() As Byte
      Get
        Return mCode
      End Get
      Set(ByVal Value As Byte)
        mCode = Value
      End Set
    End Property

    ''' <summary>
    ''' Only the exact code 32 counts; a reply to SendString (160) is a reply, not an unsolicited
    ''' message.
    ''' </summary>
    Public ReadOnly Property IsUnsolicited() As Boolean
      Get
        Return mCode = MsgCode.SendString
      End Get
    End Property

    Public ReadOnly Property IsReply() As Boolean
      Get
        Return (mCode And MsgCode.ReplyBit) <> 0
      End Get
    End Property

    Public ReadOnly Property HasError() As Boolean
      Get
        Return (mCode And MsgCode.ErrorBit) <> 0
      End Get
    End Property

    ''' <summary>
    ''' Needs both bits. 201 is an error reply, while 73 (64+9) has HasError set but is not an error
    ''' reply.
    ''' </summary>
    Public ReadOnly Property IsErrorReply() As Boolean
      Get
        Return (mCode And (MsgCode.ReplyBit Or MsgCode.ErrorBit)) = (MsgCode.ReplyBit Or MsgCode.ErrorBit)
      End Get
    End Property

#Region "IConvertible"
    ''' <summary>
    ''' Every conversion works on the code byte alone.
    ''' </summary>
    Public Function GetTypeCode() As System.TypeCode Implements System.IConvertible.GetTypeCode
      Return TypeCode.Object
    End Function
    Public Function ToBoolean(ByVal provider As System.IFormatProvider) As Boolean Implements System.IConvertible.ToBoolean
      Return Convert.ToBoolean(mCode, provider)
    End Function
    Public Function ToByte(ByVal provider As System.IFormatProvider) As Byte Implements System.IConvertible.ToByte
      Return mCode
    End Function
    Public Function ToChar(ByVal provider As System.IFormatProvider) As Char Implements System.IConvertible.ToChar
      Return Convert.ToChar(mCode, provider)
    End Function
    Public Function ToDateTime(ByVal provider As System.IFormatProvider) As System.DateTime Implements System.IConvertible.ToDateTime
      Return Convert.ToDateTime(mCode, provider)
    End Function
    Public Function ToDecimal(ByVal provider As System.IFormatProvider) As Decimal Implements System.IConvertible.ToDecimal
      Return Convert.ToDecimal(mCode, provider)
    End Function
    Public Function ToDouble(ByVal provider As System.IFormatProvider) As Double Implements System.IConvertible.ToDouble
      Return Convert.ToDouble(mCode, provider)
    End Function
    Public Function ToInt16(ByVal provider As System.IFormatProvider) As Short Implements System.IConvertible.ToInt16
      Return Convert.ToInt16(mCode, provider)
    End Function
    Public Function ToInt32(ByVal provider As System.IFormatProvider) As Integer Implements System.IConvertible.ToInt32
      Return Convert.ToInt32(mCode, provider)
    End Function
    Public Function ToInt64(ByVal provider As System.IFormatProvider) As Long Implements System.IConvertible.ToInt64
      Return Convert.ToInt64(mCode, provider)
    End Function
    Public Function ToSByte(ByVal provider As System.IFormatProvider) As SByte Implements System.IConvertible.ToSByte
      Return Convert.ToSByte(mCode, provider)
    End Function
    Public Function ToSingle(ByVal provider As System.IFormatProvider) As Single Implements System.IConvertible.ToSingle
      Return Convert.ToSingle(mCode, provider)
    End Function
    Public Function ToString(ByVal provider As System.IFormatProvider) As String Implements System.IConvertible.ToString
      Return Convert.ToString(mCode, provider)
    End Function
    Public Function ToType(ByVal conversionType As System.Type, ByVal provider As System.IFormatProvider) As Object Implements System.IConvertible.ToType
      ' The provider argument is not used here.
      Return Convert.ChangeType(mCode, conversionType)
    End Function
    Public Function ToUInt16(ByVal provider As System.IFormatProvider) As UInt16 Implements System.IConvertible.ToUInt16
      Return Convert.ToUInt16(mCode, provider)
    End Function
    Public Function ToUInt32(ByVal provider As System.IFormatProvider) As UInt32 Implements System.IConvertible.ToUInt32
      Return Convert.ToUInt32(mCode, provider)
    End Function
    Public Function ToUInt64(ByVal provider As System.IFormatProvider) As UInt64 Implements System.IConvertible.ToUInt64
      Return Convert.ToUInt64(mCode, provider)
    End Function
#End Region

    ''' <summary>
    ''' Widening both ways lets MsgCode values and Byte constants mix freely, as in
    ''' CByte(Answer.MsgCode) and the comparisons with constants.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal Source As MsgCode) As Byte
      Return Source.mCode
    End Operator
    Public Shared Widening Operator CType(ByVal Source As Byte) As MsgCode
      Return New MsgCode(Source)
    End Operator

    ''' <summary>
    ''' Compares only against a Byte, using the byte conversion.
    ''' </summary>
    Public Shared Operator =(ByVal lhs As MsgCode, ByVal rhs As Byte) As Boolean
      Return CType(lhs, Byte) = rhs
    End Operator
    Public Shared Operator <>(ByVal lhs As MsgCode, ByVal rhs As Byte) As Boolean
      Return CType(lhs, Byte) <> rhs
    End Operator

    ''' <summary>
    ''' The code defaults to 0, the same value as Stop.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal Code As Byte)
      mCode = Code
    End Sub
  End Class

  ''' <summary>
  ''' Reply payloads are only read, so Write always throws.
  ''' </summary>
  Public MustInherit Class MsgData
    Inherits S320CompoundData

    Public Overrides Sub Write(ByVal Data As EvriVia.Util.RawData)
      Throw New InvalidOperationException("Invalid call to MsgData.Write")
    End Sub

  End Class

End Namespace
