Imports System
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports EvriVia.Util
Imports EvriVia.S320.Subscribe
Imports System.Collections.ObjectModel

Namespace Publish
''' <summary>
''' Holds one subscriber endpoint and byte range, with the times of its last request and last send
''' and the hash of the data last sent to it.
''' </summary>
Class Subscription
    Private EndPoint As IPEndPoint
    Private DataOffs As Integer, DataSize As Integer
    Private LastRequestReceived As Date
    ''' <summary>
    ''' MinValue marks "never sent". TimeSinceLastDataSent turns it into TimeSpan.MaxValue, so a new
    ''' subscription is already past any interval.
    ''' </summary>
    Private LastDataSent As Date = Date.MinValue
    Private HashValue() As Byte

    Friend Sub ReceivedRequest()
        Me.LastRequestReceived = Date.UtcNow
    End Sub

    Friend Function Match(ByVal EndPoint As IPEndPoint, ByVal DataOffs As Integer, ByVal DataSize As Integer) As Boolean
        ' All three values must be equal. IPEndPoint equality compares both address and port, so
        ' the same host on another port is a separate subscription.
        If Not Me.EndPoint.Equals(EndPoint) OrElse Not Me.DataOffs = DataOffs OrElse Not Me.DataSize = DataSize Then
            Return False
        Else
            Return True
        End If
    End Function

    Friend Function TimeSinceLastRequest() As TimeSpan
        Return (Date.UtcNow - Me.LastRequestReceived)
    End Function

    Friend Function TimeSinceLastDataSent() As TimeSpan
        If Me.LastDataSent.Equals(Date.MinValue) Then
            Return TimeSpan.MaxValue
        Else
            Return Date.UtcNow - Me.LastDataSent
        End If
    End Function

    Friend Function DataChanged(ByVal NewHash() As Byte) As Boolean
        ' A change is reported whenever either hash is missing, so the first send and a data set
        ' without a hash always count as changed.
        If HashValue Is Nothing OrElse NewHash Is Nothing OrElse Not HashValue.SequenceEqual(NewHash) Then
            Return True
        Else
            Return False
        End If
    End Function

    Friend Sub SendData(ByVal Sock As Socket, ByVal Data As RawData, ByVal Hash() As Byte)
        Try
            Sock.SendTo(Data.getBuffer, Data.Length, SocketFlags.None, Me.EndPoint)
            ' Hash and time are updated only after SendTo returns. After a SocketException they
            ' stay as they were, so the data still looks unsent or changed on the next pass.
            Me.HashValue = Hash
            Me.LastDataSent = Date.UtcNow
        Catch E As SocketException

        End Try
    End Sub

    Friend Sub New(ByVal EndPoint As IPEndPoint, ByVal DataOffs As Integer, ByVal DataSize As Integer)
        Me.EndPoint = EndPoint
        Me.DataOffs = DataOffs
        Me.DataSize = DataSize
        ' The request timeout starts counting when the subscription is created.
        Me.ReceivedRequest()
    End Sub
End Class

Class SubscriptionList
    Inherits Collection(Of Subscription)

    Public Function Find(ByVal EndPoint As IPEndPoint, ByVal DataOffs As Integer, ByVal DataSize As Integer) As Subscription
        Dim Subs As Subscription
        For Each Subs In Me
            If Subs.Match(EndPoint, DataOffs, DataSize) Then Return Subs
        Next

        Return Nothing
    End Function
End Class
End Namespace
