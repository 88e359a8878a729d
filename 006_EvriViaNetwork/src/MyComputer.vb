' Collects the unicast addresses of every network interface that is up and of the given type
' (Ethernet by default) into a new collection, which is empty when no interface matches.
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Collections.ObjectModel

Public NotInheritable Class MyComputer
	Public Shared Function IPs(Optional ByVal Type As NetworkInterfaceType = _
		NetworkInterfaceType.Ethernet) As Collection(Of IPAddress)
		Dim Result As New Collection(Of IPAddress)

		For Each I As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
			If I.NetworkInterfaceType = Type AndAlso I.OperationalStatus = OperationalStatus.Up Then
				For Each Address As UnicastIPAddressInformation In I.GetIPProperties.UnicastAddresses
					Result.Add(Address.Address)
				Next
			End If
		Next
		Return Result
	End Function
End Class
