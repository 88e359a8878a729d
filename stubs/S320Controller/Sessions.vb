' Stand-in for the S320 controller device: its TCP sessions (Link, Comm and NetIO), one thread each.
Imports EvriVia.S320.Application

''' <summary>One accepted TCP connection: reads until the peer closes and hands the bytes on.</summary>
Friend MustInherit Class Session
  Protected Owner As StandinController
  Protected Sock As Socket

  Protected Overridable Sub OnOpen()
  End Sub

  Protected MustOverride Sub OnData(ByVal Data As Byte(), ByVal Count As Integer)

  Public Sub Run(ByVal State As Object)
    Dim Buf(16383) As Byte
    Try
      OnOpen()
      Do
        Dim N As Integer = Sock.Receive(Buf)
        If N = 0 Then Exit Do
        OnData(Buf, N)
      Loop
    Catch ex As SocketException
    Catch ex As ObjectDisposedException
    Finally
      Close()
    End Try
  End Sub

  Protected Sub Send(ByVal Data As Byte(), ByVal Count As Integer)
    SyncLock Sock
      Try
        Sock.Send(Data, Count, SocketFlags.None)
      Catch ex As SocketException
      Catch ex As ObjectDisposedException
      End Try
    End SyncLock
  End Sub

  Public Sub Close()
    Owner.Remove(Me)
    Sock.Close()
  End Sub

  Friend Sub Attach(ByVal Owner As StandinController, ByVal Sock As Socket)
    Me.Owner = Owner
    Me.Sock = Sock
  End Sub
End Class

''' <summary>Text lines ended by LF; bytes below a space are dropped.</summary>
Friend MustInherit Class LineSession
  Inherits Session

  Private mLine As New Text.StringBuilder

  Protected MustOverride Sub OnLine(ByVal Line As String)

  Protected Overrides Sub OnData(ByVal Data As Byte(), ByVal Count As Integer)
    For I As Integer = 0 To Count - 1
      If Data(I) = 10 Then
        OnLine(mLine.ToString())
        mLine.Clear()
      ElseIf Data(I) >= 32 Then
        mLine.Append(ChrW(Data(I)))
      End If
    Next
  End Sub

  Protected Sub SendLine(ByVal Line As String)
    Dim B As Byte() = Text.Encoding.Default.GetBytes(Line & vbLf)
    Send(B, B.Length)
  End Sub

End Class

''' <summary>The Comm text protocol that Communicator speaks.</summary>
Friend Class CommSession
  Inherits LineSession

  Protected Overrides Sub OnLine(ByVal Line As String)
    For Each A As String In Owner.CommAnswer(Line)
      SendLine(A)
    Next
  End Sub

End Class

''' <summary>NetIO: each "NI $hex" line (the peer's outputs) is answered with "NO $hex" (its inputs).</summary>
Friend Class NetIOSession
  Inherits LineSession

  Protected Overrides Sub OnOpen()
    SendLine("NO $" & Owner.NetIO.ToString("X8"))
  End Sub

  Protected Overrides Sub OnLine(ByVal Line As String)
    Dim V As UInteger
    If Line.StartsWith("NI $") AndAlso UInteger.TryParse(Line.Substring(4), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, V) Then
      SendLine("NO $" & Owner.NetIOInput(V).ToString("X8"))
    End If
  End Sub

End Class

''' <summary>
''' Link: answers each request Msg (SysInfo, SendString; others with an UnknownCommand error reply),
''' echoes the strings it is sent and pushes the R values subscribed on the graph channel.
''' </summary>
Friend Class LinkSession
  Inherits Session

  Private mBuilder As New MsgBuilder
  Private mGraph As New List(Of ReadParam)

  Protected Overrides Sub OnOpen()
    Dim Peer As IPEndPoint = DirectCast(Sock.RemoteEndPoint, IPEndPoint)
    SendString(SendStringFacility.Info, "S320 " & Owner.Serial & ": Link verbunden mit " & Peer.ToString())
  End Sub

  Protected Overrides Sub OnData(ByVal Data As Byte(), ByVal Count As Integer)
    For I As Integer = 0 To Count - 1
      mBuilder.Feed(Data(I))
      If mBuilder.IsFinished Then Handle(mBuilder.Msg)
    Next
  End Sub

  Private Sub Handle(ByVal M As Msg)
    Dim Code As Byte = M.MsgCode
    Select Case Code
      Case MsgCode.SysInfo
        Dim R As New Msg(CByte(Code Or MsgCode.ReplyBit))
        SysInfo().Write(R)
        SendMsg(R)
      Case MsgCode.SendString
        Dim S As New SendStringData
        S.Read(M.GetData())
        If S.Facility = SendStringFacility.Graph Then
          Dim L As New List(Of ReadParam)
          For Each Name As String In S.Message.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            Try
              L.Add(Owner.Program.GetReadParam(Name))
            Catch ex As KeyNotFoundException
              ErrorReply(Code, MsgError.InvalidData)
              Return
            End Try
          Next
          SyncLock mGraph
            mGraph.Clear()
            mGraph.AddRange(L)
          End SyncLock
          SendMsg(New Msg(CByte(Code Or MsgCode.ReplyBit)))
          PushGraph()
        Else
          SendMsg(New Msg(CByte(Code Or MsgCode.ReplyBit)))
          SendString(S.Facility, S.Message)
        End If
      Case Else
        ErrorReply(Code, MsgError.UnknownCommand)
    End Select
  End Sub

  ''' <summary>The SysInfo reply of this controller, in the order SysInfoData reads it.</summary>
  Private Function SysInfo() As SysInfoReply
    Dim Local As IPAddress = DirectCast(Sock.LocalEndPoint, IPEndPoint).Address
    Dim M As Byte() = Owner.Mac()
    Dim R As New SysInfoReply
    R.Flags.Value = CInt(Owner.Flags())
    R.RomSize.Value = StandinController.RomSize
    R.RamSize.Value = StandinController.RamSize
    R.FreeRam.Value = StandinController.RamSize - StandinController.OSSize
    R.OSSize.Value = StandinController.OSSize
    R.TMSTime.Value = BitConverter.ToInt32(BitConverter.GetBytes(Owner.UptimeMs), 0)
    R.OSVersion = New S320CString(StandinController.OSVersion, 28)
    R.Serial = New S320CString(Owner.Serial, 20)
    R.FuncEnable.Value = Owner.FuncEnable
    R.MacAddr(0).Value = BitConverter.ToInt32(M, 0)
    R.MacAddr(1).Value = BitConverter.ToInt16(M, 4) And &HFFFF
    R.LanIP.Value = BitConverter.ToInt32(Local.GetAddressBytes(), 0)
    R.LanNetMask.Value = BitConverter.ToInt32(StandinController.Netmask(Local).GetAddressBytes(), 0)
    Return R
  End Function

  Public Sub PushGraph()
    Dim Values As String
    SyncLock mGraph
      If mGraph.Count = 0 Then Return
      Values = String.Concat(mGraph.Select(Function(R) R.Value.ToString("R", CultureInfo.InvariantCulture) & ";"))
    End SyncLock
    SendString(SendStringFacility.Graph, Values)
  End Sub

  Private Sub SendString(ByVal Facility As Integer, ByVal Text As String)
    Dim M As New Msg(MsgCode.SendString)
    M.WriteU32(CUInt(Facility))
    M.WriteString(Left(Text, 255))
    M.WriteZero(1)
    SendMsg(M)
  End Sub

  Private Sub ErrorReply(ByVal Code As Byte, ByVal ErrorCode As Integer)
    Dim M As New Msg(CByte(Code Or MsgCode.ReplyBit Or MsgCode.ErrorBit))
    M.WriteU32(CUInt(ErrorCode))
    SendMsg(M)
  End Sub

  Private Sub SendMsg(ByVal M As Msg)
    M.Complete()
    Send(M.GetBuffer(), CInt(M.Length))
  End Sub

End Class

''' <summary>
''' The SysInfo reply: the fields of SysInfoData, which only reads, in its order (S320CompoundData
''' writes them in declaration order).
''' </summary>
Friend Class SysInfoReply
  Inherits S320CompoundData
  Public Flags As New S320Integer, RomSize As New S320Integer, RamSize As New S320Integer
  Public FreeRam As New S320Integer, OSSize As New S320Integer, SPXError As New S320Integer
  Public SPXErrorAddr As New S320Array(Of S320Integer)(16)
  Public TMSTime As New S320Integer
  Public OSVersion As New S320CString(28), Serial As New S320CString(20)
  Public FuncEnable As New S320Integer
  Public MacAddr As New S320Array(Of S320Integer)(2)
  Public LanIP As New S320Integer, LanNetMask As New S320Integer
  Public DHCPState As New S320Integer, DHCPServer As New S320Integer, DHCPLeaseExpires As New S320Integer
End Class
