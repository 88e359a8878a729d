' Drives a 32-bit digital I/O word over the inherited TCP client as text lines. Each output
' change, each connect and each keep-alive tick sends the whole output word as "NI $" followed by
' eight hex digits and an LF. Each incoming line is parsed as an unsigned number and becomes
' Input, which notifies the Program only when the value changes or when it is the first value
' after a connect. mLock serializes output updates, sending and the parsing of received data.
Imports System.Globalization
Imports System.Threading
Imports EvriVia.Logging
Imports EvriVia.Network.ManagedTcp

Namespace Application.NetIO

  Public Class Connection
  Inherits Client

#Region "Eigenschaften"
  Private mLock As New Object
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
      If mProgram Is Nothing Then Return MyBase.Name
      Return "NetIO-" & mProgram.Key
    End Get
  End Property

  Private mInput As UInteger = 0
  Public Property Input() As UInteger
    Get
      Return mInput
    End Get
    Protected Set(ByVal value As UInteger)
      ' mFirstReceive lets the first value after a connect through even if it equals the stored
      ' one, so the Program hears the peer's state.
      If mFirstReceive OrElse (value <> mInput) Then
        mFirstReceive = False
        mInput = value
        If mProgram Is Nothing Then Exit Property
        mProgram.OnNetIOInputChanged(value)
      End If
    End Set
  End Property

  Private mOutput As UInteger = 0
  Public Property Output() As UInteger
    Get
      Return mOutput
    End Get
    Set(ByVal value As UInteger)
      ' Exit Property inside SyncLock still releases the lock; an unchanged value sends nothing.
      SyncLock (mLock)
        If value = mOutput Then Exit Property
        mOutput = value
        Send()
      End SyncLock
    End Set
  End Property

  Private mFirstReceive As Boolean = True
#End Region

#Region "Interne Subs"
  Protected Overrides Sub OnStateChanged(ByVal OldState As States, ByVal NewState As States)
    mProgram.OnNetIOStateChanged(OldState, NewState)
  End Sub

  ''' <summary>
  ''' Called on a timer thread; it resends the current output only while the connection is up.
  ''' </summary>
  Private Sub KeepAlive(ByVal State As Object)
    If mState = States.Connected Then Send()
  End Sub

#End Region

#Region "Daten-Eingabe/-Ausgabe"
  Public Overridable Sub SetOutput(ByVal Bit As Integer, ByVal BitVal As Boolean)
    If (Bit < 0) OrElse (Bit > 31) Then _
      Throw New System.ArgumentOutOfRangeException("Bit", "Ungültige Bit-Nummer")
    ' E.g. Bit 3 gives B = 8; with Output = &H1 and BitVal True, V = &H9, and with BitVal False
    ' that bit is cleared. Monitor locks are reentrant, so the Output setter can take mLock again
    ' from inside this block.
    Dim B As UInteger = 1UI << Bit
    Dim V As UInteger
    SyncLock (mLock)
      V = Output And (Not B)
      If BitVal Then V = V Or B
      Output = V
    End SyncLock
  End Sub

  Protected Overrides Sub OnConnectComplete()
    ' Resetting the flag makes the next received value get reported, and pushing the output brings
    ' the peer into line right after connecting.
    mFirstReceive = True
    Send()
  End Sub
  Protected Overrides Sub OnSendComplete(ByVal UserToken As Object)
    ' The token is the output word captured at send time, so the Program is told the value that
    ' was actually sent.
    If Not mProgram Is Nothing Then mProgram.OnNetIOOutputChanged(CType(UserToken, UInteger))
  End Sub
  Private Overloads Sub Send()
    SyncLock (mLock)
      ' E.g. mOutput = 255 produces "NI $000000FF" followed by an LF.
      Dim S As String = "NI $" & Format(mOutput, "X8") & vbLf
      Send(System.Text.Encoding.Default.GetBytes(S), 0, S.Length, mOutput)
    End SyncLock
  End Sub

  Private mIncoming As String = ""
  Protected Overrides Sub OnReceiveComplete(ByVal Data() As Byte, ByVal Count As Integer)
    Dim StrF As NumberStyles
    Dim V As UInteger
    SyncLock (mLock)
      For n As Integer = 0 To Count - 1
        If Data(n) < Asc(" "c) Then
          If Data(n) = 10 Then
            Log.WriteDebug(Me, "Empfangen: """ & mIncoming & """")
            StrF = NumberStyles.AllowLeadingWhite
            ' E.g. "NO $0000001F", "0x1F" and "1Fh" all parse as 31, while a line with no marker
            ' is read as decimal; only the first matching hex marker is removed.
            If mIncoming.StartsWith("NO ") Then mIncoming = mIncoming.Remove(0, 3)
            If mIncoming.StartsWith("$") Then
              mIncoming = mIncoming.Remove(0, 1)
              StrF = StrF Or NumberStyles.AllowHexSpecifier
            ElseIf mIncoming.StartsWith("0x") Then
              mIncoming = mIncoming.Remove(0, 2)
              StrF = StrF Or NumberStyles.AllowHexSpecifier
            ElseIf mIncoming.EndsWith("h") Then
              mIncoming = mIncoming.Remove(mIncoming.Length - 1, 1)
              StrF = StrF Or NumberStyles.AllowHexSpecifier
            End If
            If UInteger.TryParse(mIncoming, StrF, Nothing, V) Then
              Input = V
            Else
              ' A line that fails to parse is logged and leaves Input unchanged.
              Log.WriteError(Me, "Ungültiges Format in empfangenem String """ & mIncoming & """")
            End If
            mIncoming = ""
          End If
        ElseIf mIncoming.Length < 255 Then
          mIncoming &= ChrW(Data(n))
        End If
      Next n
    End SyncLock

  End Sub
#End Region

#Region "Sonstiges"
  Private mKeepAlive As System.Threading.Timer
#End Region

#Region "New"
  Public Sub New(ByVal P As Program, Optional ByVal KeepAliveTime As Double = -1)
    MyBase.New(16384)
    mProgram = P
    ' With the default of -1, no timer is created; otherwise the value is taken as seconds in
    ' [2,1000] and converted to milliseconds, e.g. 2.5 gives 2500 for both the first delay and the
    ' period.
    If KeepAliveTime >= 0 Then
      If (KeepAliveTime < 2) OrElse (KeepAliveTime > 1000) Then _
        Throw New ArgumentOutOfRangeException("KeepAlive", "KeepAlive muß in [2,1000] sein")
      Dim K As UInteger = CUInt(KeepAliveTime * 1000)
      mKeepAlive = New System.Threading.Timer(AddressOf KeepAlive, Nothing, K, K)
    End If

  End Sub
#End Region

End Class 'Connection
End Namespace
