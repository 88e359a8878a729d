Imports EvriVia.Util

Namespace Controller.Link

  ''' <summary>
  ''' One Link message. Layout: sync byte 2, code byte, payload length (U16, little endian), payload.
  ''' New(Code) starts the header; the payload is written after it and Complete sets the length.
  ''' </summary>
  Public Class Msg
    Inherits RawData

    Public Const Sync As Byte = 2
    Public Const HeaderSize As Integer = 4
    Public Const MaxDataLength As Integer = 4096

    Public ReadOnly Property MsgCode() As MsgCode
      Get
        Return New MsgCode(GetBuffer()(1))
      End Get
    End Property

    Public ReadOnly Property IsReply() As Boolean
      Get
        Return MsgCode.IsReply
      End Get
    End Property

    Public ReadOnly Property IsUnsolicited() As Boolean
      Get
        Return MsgCode.IsUnsolicited
      End Get
    End Property

    Public ReadOnly Property IsErrorReply() As Boolean
      Get
        Return MsgCode.IsErrorReply
      End Get
    End Property

    ''' <summary>Writes the payload length into the header.</summary>
    Public Sub Complete()
      Dim L As Integer = CInt(Length) - HeaderSize
      If L > MaxDataLength Then Throw New InvalidOperationException("Message data too long")
      GetBuffer()(2) = CByte(L And &HFF)
      GetBuffer()(3) = CByte(L >> 8)
    End Sub

    ''' <summary>The message as a RawData positioned at the start of the payload.</summary>
    Public Function GetData() As RawData
      Dim D As New RawData(GetBuffer(), CInt(Length))
      D.Position = HeaderSize
      Return D
    End Function

    ''' <summary>A new, completed SysInfo request.</summary>
    Public Shared ReadOnly Property SysInfo() As Msg
      Get
        Dim M As New Msg(Link.MsgCode.SysInfo)
        M.Complete()
        Return M
      End Get
    End Property

    Public Sub New(ByVal Code As Byte)
      MyBase.New(256)
      WriteU8(Sync)
      WriteU8(Code)
      WriteU16(0)
    End Sub

    Friend Sub New(ByVal Data() As Byte)
      MyBase.New(Data)
    End Sub
  End Class

  ''' <summary>
  ''' Collects received bytes into a Msg. A wrong sync byte or a length above MaxDataLength sets
  ''' HasError; the next Feed after an error or a finished message starts a new one.
  ''' </summary>
  Public Class MsgBuilder
    Private mBuf(Msg.HeaderSize + Msg.MaxDataLength - 1) As Byte
    Private mCount As Integer = 0
    Private mError As Boolean = False

    Private ReadOnly Property DataLength() As Integer
      Get
        Return mBuf(2) Or (CInt(mBuf(3)) << 8)
      End Get
    End Property

    Public Sub Feed(ByVal B As Byte)
      If mError OrElse IsFinished Then Reset()
      If mCount = 0 AndAlso B <> Msg.Sync Then
        mError = True
        Return
      End If
      mBuf(mCount) = B
      mCount += 1
      If mCount = Msg.HeaderSize AndAlso DataLength > Msg.MaxDataLength Then mError = True
    End Sub

    Public ReadOnly Property IsFinished() As Boolean
      Get
        Return Not mError AndAlso mCount >= Msg.HeaderSize AndAlso mCount = Msg.HeaderSize + DataLength
      End Get
    End Property

    Public ReadOnly Property HasError() As Boolean
      Get
        Return mError
      End Get
    End Property

    Public ReadOnly Property Msg() As Msg
      Get
        If Not IsFinished Then Throw New InvalidOperationException("Message not finished")
        Dim B(mCount - 1) As Byte
        Array.Copy(mBuf, B, mCount)
        Return New Msg(B)
      End Get
    End Property

    Public Sub Reset()
      mCount = 0
      mError = False
    End Sub
  End Class

  ''' <summary>
  ''' A sent message and the callback that gets its reply.
  ''' </summary>
  Public Class Request
    Public ReadOnly Msg As Msg
    Public ReadOnly Callback As Connection.ReplyCallback

    Public Sub DoCallback(ByVal Source As Connection, ByVal ErrorCode As Integer, ByVal Data As MsgData)
      If Callback IsNot Nothing Then Callback.Invoke(Source, ErrorCode, Data)
    End Sub

    Public Sub New(ByVal Msg As Msg, ByVal Callback As Connection.ReplyCallback)
      Me.Msg = Msg
      Me.Callback = Callback
    End Sub
  End Class

  ''' <summary>
  ''' Error codes of error replies.
  ''' </summary>
  Public NotInheritable Class MsgError
    Public Const OK As Integer = 0
    Public Const UnknownCommand As Integer = 1
    Public Const InvalidData As Integer = 2
    Public Const Busy As Integer = 3
    Public Const NotAvailable As Integer = 4

    Public Overloads Shared Function ToString(ByVal Code As Integer) As String
      Select Case Code
        Case OK : Return "Kein Fehler"
        Case UnknownCommand : Return "Unbekannter Befehl"
        Case InvalidData : Return "Ungültige Daten"
        Case Busy : Return "Controller beschäftigt"
        Case NotAvailable : Return "Nicht verfügbar"
        Case Else : Return "Fehler " & Code.ToString()
      End Select
    End Function
  End Class

End Namespace
