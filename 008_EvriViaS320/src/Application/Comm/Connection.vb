' Exchanges newline-terminated text lines with a remote peer over the inherited TCP client on
' behalf of a Program. Outgoing strings are encoded with the system default encoding, and the
' string itself is passed as the send token so completion can report the text back. Incoming bytes
' are gathered into one line until an LF arrives, and the line is then handed to the Program.
' Connection state changes are forwarded to the Program as they happen.
Imports EvriVia.Network.ManagedTcp
Imports EvriVia.Logging

Namespace Application.Comm

  Public Class Connection
  Inherits Client

#Region "Eigenschaften"
  Private mProgram As Program
  Public Property Program() As Program
    Get
      Return mProgram
    End Get
    Friend Set(ByVal value As Program)
      mProgram = value
    End Set
  End Property
  Public Overrides ReadOnly Property Name() As String
    Get
      ' Until a Program is attached, the name falls back to the base client's name.
      If mProgram Is Nothing Then Return MyBase.Name
      Return "Comm-" & mProgram.Key
    End Get
  End Property
#End Region

#Region "Interne Subs"
  Protected Overrides Sub OnStateChanged(ByVal OldState As States, ByVal NewState As States)
    mProgram.OnCommStateChanged(OldState, NewState)
  End Sub
  Protected Overrides Sub OnSendComplete(ByVal UserToken As Object)
    ' Static, so the trim set is built once and shared by all calls; any trailing mix of CR and LF
    ' is stripped, e.g. "abc" & vbCrLf reports "abc".
    Static Strp As Char() = New Char() {vbLf, vbCr}
    Dim S As String = CStr(UserToken)
    mProgram.OnCommDataSent(S.TrimEnd(Strp))
  End Sub
#End Region

#Region "Öffentliche Subs"
  Public Overloads Sub Send(ByVal S As String)
    ' The appended LF is what the receiving side needs to recognise the end of the line.
    If Not S.EndsWith(vbLf) Then S &= vbLf
    Dim Bytes As Byte() = System.Text.Encoding.Default.GetBytes(S)
    Send(Bytes, 0, Bytes.Length, S)
  End Sub
  Private mIncoming As String = "" ' Warning: Threadsafety!
  Protected Overrides Sub OnReceiveComplete(ByVal Data() As Byte, ByVal Count As Integer)
    For n As Integer = 0 To Count - 1
      ' Bytes below space are dropped, except LF, which completes the line.
      If Data(n) < Asc(" "c) Then
        If Data(n) = 10 Then
          Log.WriteDebug(Me, "Received """ & mIncoming & """")
          mProgram.OnCommDataReceived(mIncoming)
          mIncoming = "" ' Warning: Threadsafety!
        End If
      ElseIf mIncoming.Length < 255 Then
        ' Printable bytes are added only while the line is under 255 characters, so a longer line
        ' is truncated rather than split.
        mIncoming &= ChrW(Data(n))
      End If
    Next n
  End Sub
#End Region

#Region "New"
  Public Sub New(ByVal P As Program)
    MyBase.New(16384)
    mProgram = P
  End Sub
#End Region

End Class 'Connection
End Namespace
