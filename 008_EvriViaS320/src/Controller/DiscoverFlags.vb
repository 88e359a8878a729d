Namespace Controller

''' <summary>
''' Status flags a controller announces in its DiscoveryData.
''' </summary>
<Flags()> Public Enum DiscoverFlags As UInteger
  None = 0
  SPXRunning = 1
  RemoteDisplay = 2
  LinkConnected = 4
  ''' <summary>Set when the controller reports LinkConnected at all.</summary>
  LinkConnectedSupported = 8
End Enum

''' <summary>
''' Link state as the discovery data tell it.
''' </summary>
Public Enum DiscoveredLinkStates
  Unknown
  Disconnected
  Connected
End Enum

End Namespace
