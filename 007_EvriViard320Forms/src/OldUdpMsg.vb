' Wraps a received datagram with a copy of its sender's endpoint and decodes its bytes: single
' bytes by index, little-endian 32-bit unsigned integers, and zero-terminated ASCII strings within
' fixed-size fields.
Option Explicit On
Option Strict On

#Region " Imports Statements "

Imports System.Net.Sockets
Imports System.Net
Imports System.Text


#End Region ' Imports Statements

Public Class OldUdpMsg

#Region " Constructor and Fields "

	Public Sub New(ByVal Sender As IPEndPoint, ByVal Msg As Byte())
		' Builds a separate endpoint object from address and port rather than keeping the caller's
		' instance.
		Me.Sender = New IPEndPoint(Sender.Address, Sender.Port)
		Me.Msg = Msg
	End Sub

	Dim Sender As IPEndPoint
	Private Msg As Byte()

#End Region ' Constructor and Fields

#Region " Decoding Function "

	Default Public ReadOnly Property [Get8](ByVal Index As Integer) As Byte
		Get
			Return Msg(Index)
		End Get
	End Property

	Public Function [Get32](ByVal Offs As Integer) As UInt32
		' Little-endian: bytes 01 02 03 04 at Offs give &H04030201.
		Return Msg(Offs + 3) * &H1000000UI + Msg(Offs + 2) * &H10000UI + Msg(Offs + 1) * &H100UI + Msg(Offs + 0)
	End Function

	Shared AE As New ASCIIEncoding
	Public Function GetStr(ByVal Start As Integer, ByVal Size As Integer) As String
		Dim Len As Integer
		' Len stops at the first zero byte, or ends at Size when none occurs, so the terminator is
		' never included.
		For Len = 0 To Size - 1
			If Msg(Start + Len) = 0 Then
				Exit For
			End If
		Next Len
		Return New String(AE.GetChars(Msg, Start, Len))
	End Function

	Public Function GetSender() As IPAddress
		Return Sender.Address
	End Function

	Public Function GetLength() As Integer
		Return Msg.GetLength(0)
	End Function

#End Region ' Decoding Function

End Class
