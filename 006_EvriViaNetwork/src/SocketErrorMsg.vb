' Turns a SocketError into a log-friendly string. The string holds the numeric code, a colon and a
' space, then a fixed English description for the common cases, or the enum's own name for any
' other value. It is a pure lookup with no state, and the client's OnError uses it for its warning
' log.
Imports System.Net.Sockets

Public NotInheritable Class SocketErrorMsg
	Public Shared Function [Get](ByVal E As SocketError) As String
		Dim Msg As String

		' CInt gives the numeric code, so the prefix is present for every value, including values
		' with no matching case.
		Msg = CInt(E).ToString & ": "

		Select Case E
			Case SocketError.InvalidArgument
				Msg &= "Invalid argument"
			Case SocketError.TooManyOpenSockets	' EMFILE
				Msg &= "Too many open files"

			Case SocketError.WouldBlock   ' EWOULDBLOCK
				Msg &= "Resource temporarily unavailable"

			Case SocketError.InProgress   ' EINPROGRESS
				Msg &= "Operation now in progress"

			Case SocketError.AlreadyInProgress    ' EALREADY
				Msg &= "Operation already in progress"

			Case SocketError.NotSocket			' ENOTSOCK
				Msg &= "Socket operation on nonsocket"

			Case SocketError.DestinationAddressRequired	' EDESTADDRREQ
				Msg &= "Destination address required"

			Case SocketError.MessageSize      ' EMSGSIZE
				Msg &= "Message too long"

			Case SocketError.ProtocolType	' EPROTOTYPE
				Msg &= "Protocol wrong type for socket"

			Case SocketError.ProtocolOption   ' ENOPROTOOPT
				Msg &= "Bad protocol option"

			Case SocketError.ProtocolNotSupported ' EPROTONOSUPPORT
				Msg &= "Protocol not supported"

			Case SocketError.SocketNotSupported	' ESOCKTNOSUPPORT
				Msg &= "Socket type not supported"

			Case SocketError.OperationNotSupported    ' EOPNOTSUPP
				Msg &= "Operation not supported"

			Case SocketError.ProtocolFamilyNotSupported   ' EPFNOSUPPORT
				Msg &= "Protocol familiy not supported"

			Case SocketError.AddressFamilyNotSupported    ' EAFNOSUPPORT
				Msg &= "Address family not supported by protocol family"

			Case SocketError.AddressAlreadyInUse  ' EADDRINUSE
				Msg &= "Address already in use"

			Case SocketError.AddressNotAvailable  ' EADDRNOTAVAIL
				Msg &= "The specified address is not available from the " & _
				  "local computer"

			Case SocketError.NetworkDown  ' ENETDOWN
				Msg &= "Network is down"

			Case SocketError.NetworkUnreachable   ' ENETUNREACH
				Msg &= "Network is unreachable"

			Case SocketError.NetworkReset ' ENETRESET
				Msg &= "Network dropped connection on reset"

			Case SocketError.ConnectionAborted    ' ECONNABORTED
				Msg &= "Software caused connection abort"

			Case SocketError.ConnectionReset  ' ECONNRESET
				Msg &= "Connection reset by peer"

			Case SocketError.NoBufferSpaceAvailable   ' ENOBUFS
				Msg &= "No buffer space available"

			Case SocketError.IsConnected      ' EISCONN
				Msg &= "Socket is already connected"

			Case SocketError.NotConnected     ' ENOTCONN
				Msg &= "Socket is not connected"

			Case SocketError.Shutdown     ' ESHUTDOWN
				Msg &= "Cannot send after socket shutdown"

			' These cases compare against raw integer values cast to SocketError and otherwise
			' behave like the named cases.
			Case CType(10059, SocketError)	' ETOOMANYREFS
				Msg &= "Too many references"

			Case SocketError.TimedOut     ' ETIMEDOUT
				Msg &= "Connection timed out"

			Case SocketError.ConnectionRefused    ' ECONNREFUSED
				Msg &= "Connection refused"

			Case CType(10062, SocketError)	' ELOOP
				Msg &= "Cannot translate name"

			Case CType(10063, SocketError)	' ENAMETOOLONG
				Msg &= "Name too long"

			Case SocketError.HostDown     ' EHOSTDOWN
				Msg &= "Host is down"

			Case SocketError.HostUnreachable  ' EHOSTUNREACH
				Msg &= "No route to host"

			Case SocketError.SystemNotReady   ' WSASYSNOTREADY 
				Msg &= "Network subsystem is unavailable"

			Case SocketError.Disconnecting    ' WSAEDISCON
				Msg &= "Graceful shutdown in progress"


			' Unmatched codes get the enum name. A value with no named member prints as its
			' number, so the digits then appear twice, once in the prefix and once here.
			Case Else
				Msg &= E.ToString
		End Select

		Return Msg
	End Function
End Class
