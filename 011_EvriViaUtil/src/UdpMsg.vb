Imports System.Net


''' <summary>
''' UDP-Telegramm, das empfangen wurde. Enthält Absender und Telegramminhalt.
''' </summary>
Public Class UdpMsg
    Inherits RawData

    Private Sender As IPEndPoint = Nothing

    Public Sub New(ByVal Sender As IPEndPoint, ByVal Msg As Byte())
        ' The datagram bytes back a fixed-size stream for reading with the RawData methods.
        MyBase.New(Msg)

        ' Absender abspeichern
        Me.Sender = Sender
    End Sub

    Public Function GetSender() As IPAddress
        ' Sender must not be Nothing here.
        Return Sender.Address
    End Function

End Class
