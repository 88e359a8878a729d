Imports System
Imports System.Net.Sockets
Imports EvriVia.Util
Imports EvriVia.S320.Subscribe
Imports System.Collections.ObjectModel

Namespace Subscribe
''' <summary>
''' Holds subscriptions keyed by their Socket, so adding a second subscription with the same socket
''' throws ArgumentException.
''' </summary>
Public Class SubscriptionList : Inherits KeyedCollection(Of Socket, Subscription)

    Protected Overrides Function GetKeyForItem(ByVal S As Subscription) As Socket
        Return S.Socket
    End Function

End Class
End Namespace
