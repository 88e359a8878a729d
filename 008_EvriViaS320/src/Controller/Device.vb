' Component describing a controller, either entered by hand or filled from network discovery:
' serial, addresses, link port, MAC, memory sizes and flags. It also owns one link connection and
' may reference one Program. Update copies a DiscoveryData record into the fields and marks the
' device as discovered, and the DiscoveryData constructor relies on it. The Program setter and the
' program's Device property keep each other in step. LinkEndpoint combines the IP address with a
' port for OpenLinkConnection. Dispose disposes the connection, detaches the program and clears
' the connection reference, after which the state properties report Closed.
Imports System.ComponentModel

Imports EvriVia.Network.LinkLayer

Namespace Controller

    ''' <summary>Representation of a physical device.</summary>
    <ToolboxBitmap(GetType(Device), "Device.png")>
    <DefaultProperty("Serial")>
    <DesignerCategory("Code")>
    Public Class Device
        Inherits Component

#Region "Public Declarations"

        Public Delegate Sub LinkStateChangedDelegate( _
            ByVal Source As Device, _
            ByVal OldState As Network.ManagedTcp.Client.States, _
            ByVal NewState As Network.ManagedTcp.Client.States)

        Public Event LinkStateChanged( _
            ByVal Source As Device, _
            ByVal OldState As Network.ManagedTcp.Client.States, _
            ByVal NewState As Network.ManagedTcp.Client.States)

#End Region

#Region "Private Declarations"

        Private mName As String = ""
        Private mTag As Object
        ''' <summary>
        ''' Created by the field initializer with Me as owner. Dispose sets it to Nothing, and from
        ''' then on HasLinkConnection is False.
        ''' </summary>
        Public mLinkConnection As New Link.Connection(Me)

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' A user-defined name for this device. 
        ''' This property is only used by user-interfaces.
        ''' </summary>
        <DefaultValue("")> <Category("Data")> <Description("The controller name.")> _
        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        ''' <summary>Applications can use this to attach some data.</summary>
        <DefaultValue(GetType(Object), "Nothing")> _
        <Description("User defined data attached to the controller object.")> _
        <Category("Data")> _
        Public Property Tag() As Object
            Get
                Return mTag
            End Get
            Set(ByVal value As Object)
                mTag = value
            End Set
        End Property

        <Browsable(False)> Public ReadOnly Property LinkConnection() As Link.Connection
            Get
                Return mLinkConnection
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property HasLinkConnection() As Boolean
            Get
                ' AndAlso keeps State from being read on a disposed device.
                Return Not LinkConnection Is Nothing AndAlso LinkConnection.State = Network.ManagedTcp.Client.States.Connected
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property LinkConnectionState() As Network.ManagedTcp.Client.States
            Get
                ' A disposed device reports Closed.
                If LinkConnection Is Nothing Then Return Network.ManagedTcp.Client.States.Closed
                Return LinkConnection.State
            End Get
        End Property

#End Region

#Region "Properties from DiscoveryData"

        Private mSerial As String
        ''' <summary>
        ''' IPAddress.None marks "not set"; HasIPAddress and ShouldSerializeIPAddress compare
        ''' against it.
        ''' </summary>
        Private mIPAddress As System.Net.IPAddress = System.Net.IPAddress.None
        Private mNetmask As System.Net.IPAddress = System.Net.IPAddress.None
        Private mLinkPort As Integer
        Private mMac As Network.LinkLayer.MacAddress
        Private mRom As UInteger = 0
        Private mRam As UInteger = 0
        Private mWasDiscovered As Boolean = False
        Private mDiscoverFlags As DiscoverFlags = DiscoverFlags.None

        ''' <summary>The serial number of the controller device.</summary>
        <Category("Data")> <Description("The serial number of the controller device.")> _
        <DefaultValue("")> _
        Public Property Serial() As String
            Get
                ' Only Nothing is shown as "unknown"; an empty serial, as set by the parameterless
                ' constructor, is returned as "".
                If mSerial Is Nothing Then Return "unknown"
                Return mSerial
            End Get
            Set(ByVal value As String)
                mSerial = value
            End Set
        End Property

        ''' <summary>The device's IP address.</summary>
        <Description("The IP address of the controller device.")> _
        <TypeConverter(GetType(Util.IPAddressConverter)), Category("Data")> _
        Public Property IPAddress() As System.Net.IPAddress
            Get
                Return mIPAddress
            End Get
            Set(ByVal value As System.Net.IPAddress)
                mIPAddress = value
            End Set
        End Property

        ''' <summary>
        ''' The netmask of the device
        ''' </summary>
        <Description("The netmask of the controller device.")> _
        <TypeConverter(GetType(Util.IPAddressConverter)), Category("Data")> _
        Public Property Netmask() As System.Net.IPAddress
            Get
                Return mNetmask
            End Get
            Set(ByVal value As System.Net.IPAddress)
                mNetmask = value
            End Set
        End Property

        ''' <summary>
        ''' The TCP port of the S320 Link Port.
        ''' </summary>
        <Description("The TCP port number of the link port.")> _
        <Category("Data")> <DefaultValue(54490)> _
        Public Property LinkPort() As Integer
            Get
                Return mLinkPort
            End Get
            Set(ByVal value As Integer)
                mLinkPort = value
            End Set
        End Property

        ''' <summary>The device's MAC address</summary>
        <Browsable(False)> Public Property MacAddress() As Network.LinkLayer.MacAddress
            Get
                Return mMac
            End Get
            Set(ByVal Value As Network.LinkLayer.MacAddress)
                mMac = Value
            End Set
        End Property

        <DefaultValue(GetType(UInteger), "0")> _
        <Browsable(False)> Public Property Rom() As UInteger
            Get
                Return mRom
            End Get
            Set(ByVal value As UInteger)
                mRom = value
            End Set
        End Property

        <Browsable(False)> <DefaultValue(GetType(UInteger), "0")> _
        Public Property Ram() As UInteger
            Get
                Return mRam
            End Get
            Set(ByVal value As UInteger)
                mRam = value
            End Set
        End Property

        <Browsable(False)> <DefaultValue(False)> _
        Public Property WasDiscovered() As Boolean
            Get
                Return mWasDiscovered
            End Get
            Set(ByVal value As Boolean)
                mWasDiscovered = value
            End Set
        End Property

        ''' <summary>
        ''' ShouldSerializeX and ResetX are found by name by the designer's property descriptors, so
        ''' they must keep these exact names.
        ''' </summary>
        Public Function ShouldSerializeIPAddress() As Boolean
            Return Not mIPAddress.Equals(System.Net.IPAddress.None)
        End Function

        Private Sub ResetIPAddress()
            Me.IPAddress = System.Net.IPAddress.None
        End Sub

        Public Function ShouldSerializeNetmask() As Boolean
            Return Not mNetmask.Equals(System.Net.IPAddress.None)
        End Function

        Private Sub ResetNetmask()
            Me.Netmask = System.Net.IPAddress.None
        End Sub

        ''' <summary>
        ''' Returns Nothing when no IP address is set. A port of 0 means the LinkPort property is
        ''' used.
        ''' </summary>
        Public Function LinkEndpoint(Optional ByVal Port As Integer = 0) As System.Net.IPEndPoint
            If Me.HasIPAddress Then
                If Port = 0 Then Port = Me.LinkPort
                Return New System.Net.IPEndPoint(Me.IPAddress, Port)
            End If
            Return Nothing
        End Function

#End Region

        ''' <summary>
        ''' The program that runs on the device. 
        ''' Is set by the program's Device property.
        ''' </summary>
        <Category("Data")> <Description("The program that runs on the device.")> <DefaultValue(GetType(Application.Program), "Nothing")> _
        Public Property Program() As Application.Program
            Get
                Return mProgram
            End Get
            Set(ByVal Value As Application.Program)
                ' Assigning mProgram before touching either program means that any call back into
                ' this setter with the same value returns here at once.
                If mProgram Is Value Then Return
                Dim old As Application.Program = mProgram
                mProgram = Value
                ' The old program is detached before the new one is attached.
                If old IsNot Nothing Then old.Device = Nothing
                If mProgram IsNot Nothing Then mProgram.Device = Me
            End Set
        End Property

        <Browsable(False)> _
        Public Property DiscoverFlags() As DiscoverFlags
            Get
                Return mDiscoverFlags
            End Get
            Friend Set(ByVal value As DiscoverFlags)
                mDiscoverFlags = value
            End Set
        End Property

        Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
            ' The flag keeps a second Dispose from disposing the connection again.
            If Not mIsDisposed Then
                ' The connection is disposed only on an explicit dispose, but the references are
                ' cleared in both cases.
                If Disposing Then mLinkConnection.Dispose()
                Program = Nothing
                mLinkConnection = Nothing
                mIsDisposed = True
            End If
            MyBase.Dispose(Disposing)
        End Sub

#Region "Convenience Methods"

        ''' <summary>
        ''' Friend, so code outside this assembly cannot raise LinkStateChanged.
        ''' </summary>
        Friend Sub OnLinkStateChanged(ByVal OldState As Network.ManagedTcp.Client.States, ByVal NewState As Network.ManagedTcp.Client.States)
            RaiseEvent LinkStateChanged(Me, OldState, NewState)
        End Sub

        Public Sub OpenLinkConnection(Optional ByVal Port As Integer = 0)
            If Port = 0 Then Port = Me.LinkPort
            ' Disconnecting first allows a reconnect from any state. Without an IP address the
            ' endpoint passed to Connect is Nothing.
            LinkConnection.Disconnect()
            LinkConnection.Connect(Me.LinkEndpoint(Port), False)
        End Sub

        Public Overridable Sub CloseLinkConnection()
            LinkConnection.Disconnect()
        End Sub

        ''' <summary>Implicit definition of HasData based on Not Equals(DefaultValue).</summary>
        Public Function HasIPAddress() As Boolean
            Return Not Me.mIPAddress.Equals(System.Net.IPAddress.None)
        End Function

        ''' <returns>Serial</returns>
        Public Overrides Function ToString() As String
            Return Serial
        End Function

        Private mProgram As Application.Program = Nothing

        ''' <param name="Data">The discovery data of the device.</param>
        Public Sub Update(ByVal Data As DiscoveryData)
            mSerial = Data.Serial
            mIPAddress = Data.LanAddr
            mNetmask = Data.LanNetmask
            ' Discovery never changes the port; the value already set is kept.
            mLinkPort = Me.LinkPort
            mMac = Data.MacAddress
            mRom = Data.RomSize
            mRam = Data.RamSize
            mDiscoverFlags = Data.Flags
            mWasDiscovered = True
        End Sub

        Public Function DiscoveredSPXRunning() As Boolean
            ' Any non-zero result of the flag test converts to True.
            Return (DiscoverFlags And DiscoverFlags.SPXRunning)
        End Function

        Public Function DiscoveredLinkState() As DiscoveredLinkStates
            ' If the device doesn't report link support, the LinkConnected bit is ignored and the
            ' state is Unknown.
            If (DiscoverFlags And DiscoverFlags.LinkConnectedSupported) = 0 Then Return DiscoveredLinkStates.Unknown
            If (DiscoverFlags And DiscoverFlags.LinkConnected) = 0 Then Return DiscoveredLinkStates.Disconnected
            Return DiscoveredLinkStates.Connected
        End Function

        Public Sub New()
            ' The serial is "", so Serial returns "" rather than "unknown".
            Me.New("", 54490)
        End Sub

        Private mIsDisposed As Boolean = False

        ''' <param name="Serial">Initializes the Serial property.</param>
        Public Sub New(ByVal Serial As String, Optional ByVal LinkPort As Integer = 54490)
            MyBase.New()
            mSerial = Serial
            mLinkPort = LinkPort
            ' The DiscoveryData constructor skips this line; there Update sets the MAC instead.
            Me.mMac = Network.LinkLayer.MacAddress.None
        End Sub

        ''' <param name="Data">The discovery data of the device.</param>
        Public Sub New(ByVal Data As DiscoveryData,
                       Optional ByVal LinkPort As Integer = 54490)
            MyBase.New()
            ' Must come before Update, because Update copies LinkPort back into mLinkPort.
            mLinkPort = LinkPort
            Update(Data)
        End Sub

#End Region

    End Class

End Namespace
