Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Threading

Imports EvriVia.S320.Controller
Imports EvriVia.S320.Application
Imports EvriVia.S320
Imports EvriVia.Core
Imports EvriVia.Network
Imports EvriVia.Util.Parameter
Imports EvriVia.Util
Imports EvriVia.Threading
Imports EvriVia.Configuration
Imports EvriVia.Configuration.IniFile
Imports EvriVia.Network.Syslog
Imports EvriVia.Logging

''' <summary>Allgemeiner Support für Anwendungen (Streamer und Operator)</summary>
Public NotInheritable Class Application
    ''' <summary>Besitzer-Parameterliste mit S320 Modul als Daten</summary>
    ''' <remarks>S320.Program wird als Param.Dat Felder verwendet</remarks>
    Public Class AppParamList
        Inherits ParamList

        ''' <summary>Sucht den kanonischen Namen des Parameterlisten-Besitzer-Bezeichners</summary>
        ''' <param name="AliasName">Zu sucherder Bezeichner</param>
        ''' <returns>Kanonischer Name oder Nothing</returns>
        ''' <remarks>Besitzer dürfen Aliase annehmen, die in Application.Aliases hinterlegt sind</remarks>
        Protected Overrides Function FindAlias(ByVal AliasName As String) As String
            ' A missing table and an unknown alias both give Nothing.
            If Application.Aliases Is Nothing Then
                Return Nothing
            End If

            Try
                Return Application.Aliases.Name(AliasName)
            Catch E As System.Collections.Generic.KeyNotFoundException
                Return Nothing
            End Try
        End Function

        ''' <summary>Sucht einen Parameter aus seinem Namen</summary>
        ''' <param name="Owner">Besitzer</param>
        ''' <param name="Name">Parametername</param>
        ''' <returns>Parameter</returns>
        Protected Overrides Function FindParam(ByVal Owner As String, ByVal Name As String) As Param
            For Each S In Controllers
                ' The first controller whose program key equals the owner answers, even if it
                ' has no such parameter.
                If S.Program IsNot Nothing AndAlso Owner = S.Program.Key Then
                    Return S.Program.FindParam(Name)
                End If
            Next

            Return Nothing
        End Function
    End Class

    ''' <summary>Exception zur Repräsentation fehlerbehafteter Kommandozeilen</summary>
    Public Class CmdLineException
        Inherits Core.Exception

        ''' <summary> Implementation von Exception.PopupText</summary>
        Public Overrides ReadOnly Property PopupText() As String
            Get
                Return Message
            End Get
        End Property

        ''' <summary> Implementation von Exception.PopupTitle</summary>
        Public Overrides ReadOnly Property PopupTitle() As String
            Get
                Return "Fehlerhafte Kommandozeile!"
            End Get
        End Property

        ''' Konstruktor
        ''' <param name="Msg">Meldung</param>
        Public Sub New(ByVal Msg As String)
            MyBase.New(Msg)
        End Sub

        ''' Konstruktor
        ''' <param name="Msg">Meldung</param>
        ''' <param name="Inner">Innere Exception</param>
        Public Sub New(ByVal Msg As String, ByVal Inner As System.Exception)
            MyBase.New(Msg, Inner)
        End Sub
    End Class

    ''' <summary>Repräsentation eines S320 Systems im Hauptprogramm, für die GUI, aber auch zur Konfiguration</summary>
    Public Class S320
        Implements IDisposable

        ''' <summary>Verbindungskomponenten</summary>
        <Flags()> Enum S320Connections
            ''' <summary>
            ''' Each value is one bit, combined with Or in Connections and MandatoryConnections.
            ''' ConnStateChangedEvent reports the whole set before and after a change.
            ''' </summary>
            None = 0 ''< Alle Verbindungen getrennt
            Link = 1 ''< Link-Verbindung
            Comm = 2 ''< Parameter-Verbindung
            NetIO = 4 ''< Input/Output-Verbindung
            PubSub = 8 ''< Event-Subscriptions
        End Enum

        ''' <summary>Mögliche Bezüge</summary>
        <Flags()> Enum Reachability
            None = 0 ''< nicht erreichbar
            Outgoing = 1 ''< zu erreichen
            Incoming = 2 ''< zu finden
            ''' <summary>
            ''' Both equals Outgoing Or Incoming.
            ''' </summary>
            Both = 3 ''< volle Bindung
        End Enum

        ''' <summary>Zustände der Parameteroperation</summary>
        Enum S320CommState
            Done = 0 ''< Parameteroperation beendet
            Active = 1 ''< Parameteroperation aktiv
            [Error] = 2 ''< Parameteroperation mit Fehler abgebrochen
        End Enum

        ''' <summary>Delegate für Verbindungsänderungsereignis</summary>
        ''' <param name="Source">Kontroller</param>
        ''' <param name="OldState">Alte Verbindungen</param>
        ''' <param name="NewState">Neue Verbindungen</param>
        ''' <remarks>Jedes Verbindungsereignis beinhaltet nur die Änderung einer einzigen Verbindung, der Rest muss aus den "OldState" und "NewState" Werten gewonnen werden</remarks>
        Delegate Sub ConnStateChangedDelegate(ByVal Source As S320,
                                              ByVal OldState As S320Connections, ByVal NewState As S320Connections)
        ''' <summary>Ereignis für Verbindungsstatusänderungen</summary>
        Event ConnStateChangedEvent(ByVal Source As S320,
                                    ByVal OldState As S320Connections, ByVal NewState As S320Connections)

        ''' <summary>S320 Instanzliste</summary>
        Public Shared ReadOnly Property List() As S320Collection
            Get
                Return mList
            End Get
        End Property
        ''' <summary>S320 Instanzliste</summary>
        Private Shared mList As New S320Collection

        ''' <summary>S320 Instanzname</summary>
        Public ReadOnly Property Name() As String
            Get
                Return Device.Name
            End Get
        End Property

        ''' <summary>S320 Gerät</summary>
        Public ReadOnly Property Device() As Device
            Get
                Return mDevice
            End Get
        End Property
        Private mDevice As Device

        ''' <summary>S320 Programm</summary>
        Public ReadOnly Property Program() As Program
            Get
                Return mProgram
            End Get
        End Property
        Private mProgram As Program

        ''' <summary> Status der Verbindungen</summary>
        Public ReadOnly Property Connections() As S320Connections
            Get
                Return mConnections
            End Get
        End Property

        ''' <summary>Notwendige Verbindungen</summary>
        Public Overridable Property MandatoryConnections() As S320Connections
            Get
                Return mMandatoryConnections
            End Get
            Set(ByVal Value As S320Connections)
                mMandatoryConnections = Value
            End Set
        End Property

        ''' <summary>Eingangsstatus</summary>
        Public Property Inputs() As UInteger
            Get
                Return mInputs
            End Get
            Set(ByVal Value As UInteger)
                mInputs = Value
            End Set
        End Property

        ''' <summary>Änderungsausgabedatei</summary>
        Public Property ParamFile() As String
            Get
                Return mParamFile
            End Get
            Set(ByVal Value As String)
                mParamFile = Value
            End Set
        End Property

        ''' <summary>Link-Verbindungsport</summary>
        Public Property LinkPort() As Integer
            Get
                Return mLinkPort
            End Get
            Set(ByVal Value As Integer)
                ' Link and Comm ports must be 1..65535, while the NetIO setter below also
                ' accepts 0.
                If Value <= 0 OrElse Value > 65535 Then
                    Throw New ArgumentOutOfRangeException("Val", "Wert muss im Bereich 1 .. 65535 sein")
                End If
                mLinkPort = Value
            End Set
        End Property
        ''' <summary>
        ''' AddController creates the Device with this same port number.
        ''' </summary>
        Private mLinkPort As Integer = 54490

        ''' <summary>Comm-Verbindungsport</summary>
        Public Property CommPort() As Integer
            Get
                Return mCommPort
            End Get
            Set(ByVal Value As Integer)
                If Value <= 0 OrElse Value > 65535 Then
                    Throw New ArgumentOutOfRangeException("Val", "Wert muss im Bereich 1 .. 65535 sein")
                End If
                mCommPort = Value
            End Set
        End Property
        Private mCommPort As Integer = 54491

        ''' <summary>NetIO-Verbindungsports</summary>
        Public Property NetIOPort() As Integer
            Get
                Return mNetIOPort
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 OrElse Value > 65535 Then
                    Throw New ArgumentOutOfRangeException("Val", "Wert muss im Bereich 0 .. 65535 sein")
                End If
                mNetIOPort = Value
            End Set
        End Property
        Private mNetIOPort As Integer = 54492

        ''' <summary>Log-Einrichtung</summary>
        Public ReadOnly Property LogFacility() As LogFacility
            Get
                Return mLogFacility
            End Get
        End Property
        Private mLogFacility As LogFacility

        ''' <summary> Status: Link Verbindung offen</summary>
        Public Overridable Property LinkConnected() As Boolean
            Get
                Return (mConnections And S320Connections.Link) <> S320Connections.None
            End Get
            Set(ByVal Value As Boolean)
                ChangeConnections(S320Connections.Link, Value)
            End Set
        End Property

        ''' <summary> Status: Comm Verbindung offen</summary>
        Public Overridable Property CommConnected() As Boolean
            Get
                Return (mConnections And S320Connections.Comm) <> S320Connections.None
            End Get
            Set(ByVal Value As Boolean)
                ChangeConnections(S320Connections.Comm, Value)
            End Set
        End Property

        ''' <summary> Status: NetIO Verbindung offen</summary>
        Public Overridable Property NetIOConnected() As Boolean
            Get
                Return (mConnections And S320Connections.NetIO) <> S320Connections.None
            End Get
            Set(ByVal Value As Boolean)
                ChangeConnections(S320Connections.NetIO, Value)
            End Set
        End Property

        ''' <summary> Status: PubSub Verbindung offen</summary>
        Public Overridable Property PubSubConnected() As Boolean
            Get
                Return (mConnections And S320Connections.PubSub) <> S320Connections.None
            End Get
            Set(ByVal Value As Boolean)
                ChangeConnections(S320Connections.PubSub, Value)
            End Set
        End Property

        ''' <summary>Status: Verbunden, alle obligatorischen Verbindungen offen</summary>
        Public Overridable ReadOnly Property Connected() As Boolean
            Get
                ' With MandatoryConnections None the mask is zero, so Connected is always
                ' True. Open bits beyond the mandatory ones are ignored.
                Return (mConnections And MandatoryConnections) = MandatoryConnections
            End Get
        End Property

        ''' <summary> Status: Start von Parametern tätig</summary>
        Public Overridable ReadOnly Property WriteParamActive() As Boolean
            Get
                Return mWriteParamState = S320CommState.Active
            End Get
        End Property

        ''' <summary> Status: Lesen von Parametern tätig</summary>
        Public Overridable ReadOnly Property ReadParamActive() As Boolean
            Get
                Return mReadParamState = S320CommState.Active
            End Get
        End Property

        ''' <summary> Status: Start von Parametern beendet</summary>
        ''' <remarks>Hält nach Abschluss des Starts an, bis der nächste Start beginnt</remarks>
        Public ReadOnly Property WriteParamDone() As Boolean
            Get
                Return mWriteParamState = S320CommState.Done
            End Get
        End Property

        ''' <summary> Status: Lesen von Parametern beendet</summary>
        ''' <remarks>Hält nach Abschluss des Lesens an, bis das nächste Lesen beginnt</remarks>
        Public ReadOnly Property ReadParamDone() As Boolean
            Get
                Return mReadParamState = S320CommState.Done
            End Get
        End Property

        ''' <summary> Status: Start von Parametern fehlerbehaftet beendet</summary>
        ''' <remarks>Hält nach Abschluss des Schreibens an, bis der nächste Start beginnt</remarks>
        Public Overridable ReadOnly Property WriteParamError() As Boolean
            Get
                Return mWriteParamState = S320CommState.Error
            End Get
        End Property

        ''' <summary> Status: Lesen von Parametern fehlerbehaftet beendet</summary>
        ''' <remarks>Hält nach Abschluss des Lesens an, bis das nächste Lesen beginnt</remarks>
        Public Overridable ReadOnly Property ReadParamError() As Boolean
            Get
                Return mReadParamState = S320CommState.Error
            End Get
        End Property

        ''' <summary>Eine neue Verbindung hinzufügen</summary>
        Protected Sub ChangeConnections(ByVal C As S320Connections, ByVal Active As Boolean)
            SyncLock mLock
                Dim Old As S320Connections = mConnections
                If Active Then
                    ' Setting a bit already set, or clearing one already clear, leaves
                    ' mConnections unchanged and raises no event.
                    mConnections = mConnections Or C
                Else
                    mConnections = mConnections And Not C
                End If

                If Old <> mConnections Then
                    ' The event is raised while mLock is held and only when the bits actually
                    ' changed, so handlers see changes one at a time and in order. A handler
                    ' must not wait for another thread that changes connections on this
                    ' instance, because that thread blocks on mLock.
                    RaiseEvent ConnStateChangedEvent(Me, Old, mConnections)
                End If
            End SyncLock
        End Sub

        ''' <summary>IP Adresse zu Integer</summary>
        Private Shared Function MakeIP(ByVal A As Net.IPAddress) As UInteger
            Dim B() As Byte = A.GetAddressBytes
            Return (CType(B(0), UInteger) << 24) Or (CType(B(1), UInteger) << 16) Or (CType(B(2), UInteger) << 8) Or (CType(B(3), UInteger) << 0)
        End Function

        ''' <summary> Freigabe der Belegung durch den Kontroller</summary>
        Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
            If Not mIsDisposed Then
                If Disposing Then
                    mProgram.Dispose()
                    mDevice.Dispose()
                End If

                mLogFacility = Nothing

                ' Lookups in Controllers see only instances still in this list.
                ' RemoveAllControllers relies on this removal to shrink the list it loops
                ' over.
                mList.Remove(Me)

                mIsDisposed = True
            End If
        End Sub
        'Wird durch Disposed gesetzt
        Private mIsDisposed As Boolean = False
        'Synchronisierung
        Private mLock As Object = New Object
        'Offene Verbindungen
        Private mConnections As S320Connections = S320Connections.None

        'Notwendige Verbindungen
        Private mMandatoryConnections As S320Connections

        ''' <summary>Status des letzten Ausgabebefehls</summary>
        Private mInputs As UInteger

        Protected mWriteParamState As S320CommState
        Protected mReadParamState As S320CommState

        ''' <summary>Debugging Startungsdateiname</summary>
        Private mParamFile As String = ""

        ''' <summary>Status Link abgeschlossen</summary>
        ''' <param name="Source">Originator</param>
        ''' <param name="OldState">alter Status</param>
        ''' <param name="NewState">neuer Status</param>
        Private Sub LinkStateChangedHandler(ByVal Source As Device,
                                            ByVal OldState As EvriVia.Network.ManagedTcp.Client.States, ByVal NewState As EvriVia.Network.ManagedTcp.Client.States)
            ' Any client state other than Connected clears the bit.
            LinkConnected = NewState = EvriVia.Network.ManagedTcp.Client.States.Connected
        End Sub

        ''' <summary>Status Communications Verbindung abgeschlossen</summary>
        ''' <param name="Source">Originator</param>
        ''' <param name="OldState">alter Status</param>
        ''' <param name="NewState">neuer Status</param>
        Private Sub CommStateChangedHandler(ByVal Source As Program,
                                            ByVal OldState As EvriVia.Network.ManagedTcp.Client.States, ByVal NewState As EvriVia.Network.ManagedTcp.Client.States)
            CommConnected = NewState = EvriVia.Network.ManagedTcp.Client.States.Connected
        End Sub

        ''' <summary>Status NetIO Verbindung abgeschlossen</summary>
        ''' <param name="Source">Originator</param>
        ''' <param name="OldState">alter Status</param>
        ''' <param name="NewState">neuer Status</param>
        Private Sub NetIOStateChangedHandler(ByVal Source As Program,
                                             ByVal OldState As EvriVia.Network.ManagedTcp.Client.States, ByVal NewState As EvriVia.Network.ManagedTcp.Client.States)
            NetIOConnected = NewState = EvriVia.Network.ManagedTcp.Client.States.Connected
        End Sub

        ''' <summary>S320 Duplizieren</summary>
        ''' <returns> Neue Instanz</returns>
        Public Overridable Function Clone() As S320
            ' Shallow copy. The clone shares Device, Program, LogFacility, the lock object and
            ' the event subscribers with the original, and is not added to List. Disposing
            ' either one disposes the shared Device and Program.
            Return DirectCast(MemberwiseClone(), S320) 'Flach
        End Function

        ''' <summary>Schreibvorgang starten</summary>
        Public Overridable Sub WriteModifiedParams(Optional ByVal Method As Comm.Communicator.ActivationMethod = Comm.Communicator.ActivationMethod.Activate)
            ' Active is set before the call, since the program may report the completion on its
            ' own thread before the call returns.
            mWriteParamState = S320CommState.Active
            Program.WriteModifiedParams(Method)
        End Sub

        ''' <summary>Lesevorgang starten</summary>
        Public Overridable Sub ReadParams(ByVal List As CoreParamList)
            ' As with writing, Active comes before the call.
            mReadParamState = S320CommState.Active
            Program.ReadParams(List)
        End Sub

        ''' <summary> Laufende Parameter Verbindung abbrechen</summary>
        Public Overridable Sub AbortParamOp()
            Program.AbortParamOp()
            ' Only a running operation turns into Error; Done or an earlier Error is kept.
            If mReadParamState = S320CommState.Active Then
                mReadParamState = S320CommState.Error
            End If

            If mWriteParamState = S320CommState.Active Then
                mWriteParamState = S320CommState.Error
            End If
        End Sub

        ''' <summary>Schreibvorgang beendet</summary>
        ''' <param name="HadError">Der Vorgang wurde fehlerhaft beendet</param>
        Public Overridable Sub WriteModifiedParamsComplete(ByVal HadError As Boolean)
            If Not HadError Then
                mWriteParamState = S320CommState.Done
            Else
                mWriteParamState = S320CommState.Error
            End If
        End Sub

        ''' <summary>Lesevorgang beendet</summary>
        ''' <param name="HadError">Der Vorgang wurde fehlerhaft beendet</param>
        Public Overridable Sub ReadParamsComplete(ByVal HadError As Boolean)
            If Not HadError Then
                mReadParamState = S320CommState.Done
            Else
                mReadParamState = S320CommState.Error
            End If
        End Sub

        ''' <summary>Verbinden</summary>
        Public Overridable Sub Connect()
            ' Without an address nothing is opened and the connection bits stay as they are.
            If Not Device.HasIPAddress Then Return 'Keine Verbindung, Programm nicht gefunden

            ' Only mandatory components are opened here.
            If (MandatoryConnections And S320Connections.Link) <> S320Connections.None Then Device.OpenLinkConnection(mLinkPort)
            If (MandatoryConnections And S320Connections.Comm) <> S320Connections.None Then Program.OpenCommConnection(mCommPort)
            If (MandatoryConnections And S320Connections.NetIO) <> S320Connections.None Then Program.OpenNetIOConnection(mNetIOPort)
            If (MandatoryConnections And S320Connections.PubSub) <> S320Connections.None Then Program.StartSubscriptions() : PubSubConnected = Program.SubscriptionsActive
        End Sub

        ''' <summary>Trennen</summary>
        Public Overridable Sub Disconnect()
            ' Closes every component, mandatory or not.
            Device.CloseLinkConnection()
            Program.CloseCommConnection()
            Program.CloseNetIOConnection()
            Program.StopSubscriptions()
            PubSubConnected = False
        End Sub

        ''' <summary> Erreichbarkeits-Test</summary>
        ''' <returns>Resultate</returns>
        Public Function TestReachability() As Reachability
            ' Meant for discovered devices only, since the address and netmask below are used
            ' without a check.
            Debug.Assert(Device.WasDiscovered, "")

            'Wert des Geräts
            Dim DeviceAddr As UInteger = MakeIP(Device.IPAddress)

            'IP-Mask des Geräts
            Dim Netmask As UInteger = MakeIP(Device.Netmask)

            Dim I() As System.Net.NetworkInformation.NetworkInterface _
                    = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

            'Alle physikalischen, hochgefahrenen Schnittstellen prüfen
            For Each H In I
                ' Skips interfaces that are not up, have no IPv4, or have automatic private
                ' addressing active.
                If H.OperationalStatus <> System.Net.NetworkInformation.OperationalStatus.Up OrElse Not H.Supports(System.Net.NetworkInformation.NetworkInterfaceComponent.IPv4) _
                        OrElse H.GetIPProperties.GetIPv4Properties Is Nothing OrElse H.GetIPProperties.GetIPv4Properties.IsAutomaticPrivateAddressingActive _
                        Then Continue For 'Keine IP4 Eigenschaften

                'Alle konfigurierten IP Adressen prüfen
                For Each J In H.GetIPProperties.UnicastAddresses
                    ' Only IPv4 addresses are compared, matching what MakeIP reads.
                    If J.Address.AddressFamily <> System.Net.Sockets.AddressFamily.InterNetwork Then Continue For

                    'Wert und Maske der Schnittstelle
                    Dim Addr As UInteger = MakeIP(J.Address)
                    Dim Mask As UInteger = MakeIP(J.IPv4Mask)

                    'Bezug suchen
                    Dim Reach As Reachability = Reachability.None

                    'Erreichbarkeit
                    If (DeviceAddr And Mask) = (Addr And Mask) Then Reach = Reach Or Reachability.Outgoing
                    If (DeviceAddr And Netmask) = (Addr And Netmask) Then Reach = Reach Or Reachability.Incoming

                    'Verfügbarkeit
                    If Reach <> Reachability.None Then Return Reach
                Next J
            Next H
            ' Reached only when no IPv4 address on any up interface relates to the device.
            ' Otherwise the first related address's result was already returned, even if a
            ' later address would give Both.
            Return Reachability.None
        End Function

        ''' <summary> Freigabe der Belegung durch den Kontroller</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary> S320 Instanz</summary>
        ''' <param name="D">S320 Gerät</param>
        ''' <param name="M">Notwendige Verbindungen</param>
        ''' <remarks> Das Programm wird aus dem Gerät ausgelesen</remarks>
        Public Sub New(ByVal D As Device, Optional ByVal M As S320Connections = S320Connections.None)
            mDevice = D
            mProgram = D.Program
            mLogFacility = Log.CreateFacility(Name)
            ' The overridable MandatoryConnections setter is called here, so a subclass
            ' override runs before the subclass's own field initialisers.
            MandatoryConnections = M

            'Initialisieren
            mInputs = Program.NetIOInput

            'Ereignisse
            AddHandler Device.LinkStateChanged, AddressOf LinkStateChangedHandler
            AddHandler Program.CommStateChanged, AddressOf CommStateChangedHandler
            AddHandler Program.NetIOStateChanged, AddressOf NetIOStateChangedHandler
            AddHandler Program.ReadParamsComplete, Sub(P, Err) ReadParamsComplete(Not String.IsNullOrEmpty(Err))
            AddHandler Program.WriteModifiedComplete, Sub(P, Err) WriteModifiedParamsComplete(Not String.IsNullOrEmpty(Err))

            'Status
            LinkConnected = Device.LinkConnectionState = EvriVia.Network.ManagedTcp.Client.States.Connected
            ' The current states are read only after the handlers are attached, so a change in
            ' between is not lost. Nobody can have subscribed to ConnStateChangedEvent yet, so
            ' these lines only set bits.
            CommConnected = Program.CommConnectionState = EvriVia.Network.ManagedTcp.Client.States.Connected
            NetIOConnected = Program.NetIOConnectionState = EvriVia.Network.ManagedTcp.Client.States.Connected

            'Parameter Verbindungen
            mReadParamState = S320CommState.Done
            ' Both states start as Done, so a new instance counts as finished in the
            ' collection's Done checks.
            mWriteParamState = S320CommState.Done

            ' The instance is registered only once construction gets this far. AddController
            ' applies INI attributes after this, so an attribute error leaves the controller
            ' in List.
            List.Add(Me)
        End Sub
    End Class

    ''' <summary>Repräsentation der S320 Kontroller-Instanz</summary>
    Public Class S320Collection
        Inherits ObjectModel.Collection(Of S320)

        ''' <summary>Aktive Parameteroperation</summary>
        Public ReadOnly Property WriteParamActive() As Boolean
            Get
                ' For an empty collection, the Active and Error checks report False and the
                ' Done checks report True.
                For Each S In Me
                    If S.WriteParamActive Then Return True
                Next S
                Return False
            End Get
        End Property

        ''' <summary>Aktive Parameteroperation</summary>
        Public ReadOnly Property ReadParamActive() As Boolean
            Get
                For Each S In Me
                    If S.ReadParamActive Then Return True
                Next S
                Return False
            End Get
        End Property

        ''' <summary> Start von Parametern erfolgreich durchgeführt</summary>
        Public ReadOnly Property WriteParamDone() As Boolean
            Get
                For Each S In Me
                    If Not S.WriteParamDone Then Return False
                Next S
                Return True
            End Get
        End Property

        ''' <summary> Lesen von Parametern erfolgreich durchgeführt</summary>
        Public ReadOnly Property ReadParamDone() As Boolean
            Get
                For Each S In Me
                    If Not S.ReadParamDone Then Return False
                Next S
                Return True
            End Get
        End Property

        ''' <summary> Start von Parametern endete mit einem Fehler</summary>
        Public ReadOnly Property WriteParamError() As Boolean
            Get
                For Each S In Me
                    If S.WriteParamError Then Return True
                Next S
                Return False
            End Get
        End Property

        ''' <summary> Lesen von Parametern endete mit einem Fehler</summary>
        Public ReadOnly Property ReadParamError() As Boolean
            Get
                For Each S In Me
                    If S.ReadParamError Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>Existenz-Test</summary>
        ''' <param name="Name">Kontroller Name</param>
        ''' <returns>True = ja</returns>
        Public Function Contains(ByVal Name As String) As Boolean
            Return Search(Name) IsNot Nothing
        End Function

        ''' <summary>Kontrollerdaten durch Name</summary>
        ''' <param name="Name">Kontroller Name</param>
        ''' <returns>Kontroller Data oder "Nothing", falls nicht vorhanden</returns>
        Public Function Search(ByVal Name As String) As S320
            For Each D In Me
                ' The first match wins; names are not checked for uniqueness when controllers
                ' are added.
                If D.Name = Name Then Return D
            Next D
            Return Nothing
        End Function

        ''' <summary>Kontrollerdaten durch Serienszahl</summary>
        ''' <param name="Serial">Seriennummer</param>
        ''' <returns>Kontroller Data oder "Nothing", falls nicht vorhanden</returns>
        Public Function SearchSerial(ByVal Serial As String) As S320
            For Each D In Me
                If D.Device.Serial = Serial Then Return D
            Next D
            Return Nothing
        End Function

        ''' <summary>Kontrollerdaten durch Name</summary>
        ''' <param name="Name">Kontroller Name</param>
        ''' <returns>Kontroller Data oder "Nothing", falls nicht vorhanden</returns>
        Public Function Find(ByVal Name As String) As S320
            Dim S320 As S320 = Search(Name)
            ' Still returns Nothing if the assertion returns, so callers must handle Nothing.
            If S320 Is Nothing Then Debug.AssertFailed("Keine S320 Instanz mit Name " & Name & " gefunden!")
            Return S320
        End Function

        ''' <summary>Kontrollerdaten durch Serrienszahl</summary>
        ''' <param name="Serial">Seriennummer</param>
        ''' <returns>Kontroller Data oder "Nothing", falls nicht vorhanden</returns>
        Public Function FindSerial(ByVal Serial As String) As S320
            Dim S320 As S320 = SearchSerial(Serial)
            If S320 Is Nothing Then Debug.AssertFailed("Keine S320 Instanz mit Seriennummer " & Serial & " gefunden!")
            Return S320
        End Function

        ''' <summary>Kontrollerdaten durch Programminstanz</summary>
        ''' <param name="P">Zugehöriges S320 Program</param>
        ''' <returns>Kontroller Data</returns>
        Public Function Find(ByVal P As Program) As S320
            For Each S In Me
                If S.Program Is P Then Return S
            Next S
            Debug.AssertFailed("Keine S320 Instanz zu Programm " & P.Key & " gefunden!")
            Return Nothing
        End Function

        ''' <summary>Kontrollerdaten durch Geräteinstanz</summary>
        ''' <param name="D">Zugehöriges S320 Device</param>
        ''' <returns>Kontroller Data</returns>
        Public Function Find(ByVal D As Device) As S320
            For Each S In Me
                If S.Device Is D Then Return S
            Next
            Debug.AssertFailed("Keine S320 Instanz zu Device " & D.Name & " gefunden!")
            Return Nothing
        End Function


        ''' <summary>Alle geänderten Parameter aus allen Modulen senden</summary>
        ''' <param name="Method">Aktivierungsmethode</param>
        Public Sub WriteModifiedParams(Optional ByVal Method As Comm.Communicator.ActivationMethod = Comm.Communicator.ActivationMethod.Activate)
            For Each S In Me
                S.WriteModifiedParams(Method)
            Next S
        End Sub

        ''' <summary>Parameter lesen</summary>
        ''' <param name="ParamList">Zu lesende Parameterliste</param>
        Public Sub ReadParams(ByVal ParamList As CoreParamList)
            For Each S In Me
                Dim L As New CoreParamList
                For Each P In ParamList
                    ' Parameters are split by owner. Every controller is told to read, even
                    ' with an empty list, so all of them become Active. Parameters owned by no
                    ' listed program are dropped.
                    If P.Owner Is S.Program Then L.Add(P)
                Next

                S.ReadParams(L)
            Next
        End Sub

        ''' <summary>Parameteroperation anbrechen</summary>
        Public Sub AbortParamOp()
            For Each S In Me
                S.AbortParamOp()
            Next S
        End Sub
    End Class

    ''' <summary>Ereignis bei Änderung des Haupt-Fonts</summary>
    Public Shared Event AppFontChangedEvent()

    ''' <summary>Haupt-Font</summary>
    Public Shared Property AppFont() As Drawing.Font
        Get
            Return mAppFont
        End Get
        Set(ByVal Value As Drawing.Font)
            mAppFont = Value
            ' MessageBox receives the font before the event, so handlers see it already
            ' applied.
            MessageBox.WindowFont = Value

            RaiseEvent AppFontChangedEvent()
        End Set
    End Property
    Private Shared mAppFont As Drawing.Font

    ''' <summary>Projektname</summary>
    Public Shared ReadOnly Property Project() As String
        Get
            Return mProject
        End Get
    End Property
    Private Shared mProject As String

    ''' <summary>Verzeichnis der Programmdateien</summary>
    Public Shared ReadOnly Property AppDir() As String
        Get
            Return mAppDir
        End Get
    End Property
    Private Shared mAppDir As String

    ''' <summary> Verzeichnis für permanente Dateien</summary>
    Public Shared ReadOnly Property DataDir() As String
        Get
            Return mDataDir
        End Get
    End Property
    Private Shared mDataDir As String

    ''' <summary> Verzeichnis für temporäre Dateien</summary>
    Public Shared ReadOnly Property TempDir() As String
        Get
            Return mTempDir
        End Get
    End Property
    Private Shared mTempDir As String

    ''' <summary>INI Datei</summary>
    Public Shared ReadOnly Property IniFile() As IniFile
        Get
            Return mIniFile
        End Get
    End Property
    Private Shared ReadOnly mIniFile As IniFile = New IniFile

    ''' <summary>INI Dateiname</summary>
    ''' <remarks>Die Benennung basiert immer auf dem Projektnamen</remarks>
    Public Shared ReadOnly Property IniFileName() As String
        Get
            ' Depends on AppDir and Project, so it is valid only after Startup has set them.
            ' Because the path is built from AppDir, INI entries cannot move AppDir.
            Return My.Computer.FileSystem.CombinePath(mAppDir, Project & ".ini")
        End Get
    End Property


    ''' <summary>Startoptionen</summary>
    <Flags()> Enum StartupOptions As UInteger
        None = &H0 ''< Keine zusätzliche Optionen
        UseTopLevelDir = &H1 ''< Das Verzeichnis oberhalb des Programms ist Datenverzeichnis
        NoIniFile = &H2 ''< Keine Verwendung der INI Datei
        AllowAllDataDirs = &H4 ''< Jedes Datenverzeichnis zulässig: ist es nicht anzulegen, startet das Programm trotzdem
        ReadOnlyDataDir = &H8 ''< Das Datenverzeichnis wird nur gelesen, Startup legt es nicht an
    End Enum
    Private Shared mStartupOptions As StartupOptions

    ''' <summary> Namensaliase</summary>
    Public Shared ReadOnly Property Aliases() As Aliases(Of String, String)
        Get
            Return mAliases
        End Get
    End Property
    Private Shared mAliases As New Aliases(Of String, String)

    ''' <summary>Benutzername</summary>
    Public Shared ReadOnly Property UserName() As String
        Get
            Dim Nam As String = My.User.Name
            If TypeOf My.User.CurrentPrincipal Is WindowsPrincipal Then
                ' The domain prefix is cut only for Windows principals. For example,
                ' "WORKGROUP\operator" gives "operator".
                Dim Pos As Integer = Nam.IndexOf("\"c)
                If Pos >= 0 Then Return Nam.Substring(Pos + 1)
            End If
            Return Nam
        End Get
    End Property
    ''' <summary>Hostname</summary>
    Public Shared ReadOnly Property HostName() As String
        Get
            Return My.Computer.Name
        End Get
    End Property

    ''' <summary>Kommandozeile</summary>
    Public Shared ReadOnly Property CommandLine() As Specialized.StringCollection
        Get
            Return mCommandLine
        End Get
    End Property
    Private Shared mCommandLine As New Specialized.StringCollection


    ''' <summary>Settings</summary>
    Public Shared Property Settings() As SettingsCollection
        Get
            ' Never returns Nothing; a collection is created on first use.
            If mSettings Is Nothing Then mSettings = New SettingsCollection
            Return mSettings
        End Get
        Set(ByVal Value As SettingsCollection)
            ' Assigning Nothing resets the settings to an empty collection.
            If Value Is Nothing Then
                mSettings = New SettingsCollection
            Else
                mSettings = Value
            End If
        End Set
    End Property
    'Eingelesene Settings
    Private Shared mSettings As SettingsCollection

    ''' <summary>Exception loggen</summary>
    ''' <param name="E">Exceptioj</param>
    Private Shared Sub LogException(ByVal E As System.Exception)
        Static Sep As String() = {vbCr, vbLf, vbCrLf}

        ' Splitting on CR and LF separately turns each CRLF into an empty piece, which
        ' RemoveEmptyEntries drops. Each trimmed line becomes its own error entry.
        For Each I In E.ToString.Split(Sep, StringSplitOptions.RemoveEmptyEntries)
            Log.WriteError(GetType(Application), I.Trim)
        Next
    End Sub

    ''' <summary>Relativer Name in Aufrufverzeichnis umwandeln</summary>
    ''' <param name="RelativeName">Bedingt relativer kompletter Pfad</param>
    ''' <returns>Absoluter Name</returns>
    ''' <remarks>Kommt der Name aus dem CommandLine Konfigurator, dann ist er absolut unterhalb des Programm-Aufrufverzeichnisses</remarks>
    Public Shared Function MakeFullAppPath(ByVal RelativeName As String) As String
        Return My.Computer.FileSystem.CombinePath(AppDir, RelativeName)
    End Function

    ''' <summary>Relativer Namen in Parameterverzeichnis umwandeln</summary>
    ''' <param name="RelativeName">Bedingt relativer kompletter Pfad</param>
    ''' <returns>Absoluter Name</returns>
    ''' <remarks>Kommt der Name aus dem CommandLine Konfigurator, dann ist er absolut unterhalb des Parameterverzeichnisses</remarks>
    Public Shared Function MakeFullDataPath(ByVal RelativeName As String) As String
        Return My.Computer.FileSystem.CombinePath(DataDir, RelativeName)
    End Function

    ''' <summary>Relativer Namen in Temp Verzeichnis umwandeln</summary>
    ''' <param name="RelativeName">Bedingt relativer kompletter Pfad</param>
    ''' <returns>Absoluter Name</returns>
    ''' <remarks>Kommt der Name aus dem CommandLine Konfigurator, dann ist er absolut unterhalb des Tempverzeichnisses</remarks>
    Public Shared Function MakeFullTempPath(ByVal RelativeName As String) As String
        Return My.Computer.FileSystem.CombinePath(TempDir, RelativeName)
    End Function

    ''' <summary> Min Threads des Pools anheben</summary>
    ''' <param name="IncWorkers">Zahl der Arbeitslast-Threads</param>        
    ''' <param name="IncIOComplete">Zahl der I/O Threads</param>
    ''' <remarks>Senkt die Latenzen bei vielen gleichzeitig gestarteten Ereignissen</remarks>
    Public Shared Sub IncreaseMinThreadPoolThreads(ByVal IncWorkers As Integer, Optional ByVal IncIOComplete As Integer = 0)
        Dim MinIOComplete, MinWorkers, MaxIOComplete, MaxWorkers As Integer

        ThreadPool.GetMaxThreads(MaxWorkers, MaxIOComplete)
        ThreadPool.GetMinThreads(MinWorkers, MinIOComplete)

        MinWorkers += IncWorkers
        MinIOComplete += IncIOComplete

        If MinWorkers > MaxWorkers Then MaxWorkers = MinWorkers
        If MinIOComplete > MaxIOComplete Then MaxIOComplete = MinIOComplete

        ' Max is raised before Min because SetMinThreads is refused when a minimum exceeds the
        ' current maximum. For example, min 4/4 and max 1023/1000 with IncWorkers 16 gives min
        ' 20/4 and leaves max unchanged. The Boolean results of both calls are ignored.
        ThreadPool.SetMaxThreads(MaxWorkers, MaxIOComplete)
        ThreadPool.SetMinThreads(MinWorkers, MinIOComplete)
    End Sub

    ''' <summary>Suche einer Kommandozeilenoption</summary>
    ''' <param name="Opt">Parameter</param>
    ''' <returns>Index, wenn der Parameter existiert, ansonsten -1</returns>
    ''' <remarks>Der Index kann genutzt werden, um zusätzliche Parameter (die direkt auf die Option folgen) zu extrahieren</remarks>
    Public Shared Function FindCmdLineOpt(ByVal Opt As String) As Integer
        For I As Integer = 0 To CommandLine.Count - 1
            ' Matches whole elements; only the first occurrence counts.
            If CommandLine(I) = Opt Then Return I
        Next
        Return -1
    End Function

    ''' <summary>Suche einer Kommandozeilenoption mit direktem Argument</summary>
    ''' <param name="Opt">Parameter</param>
    ''' <returns>Argument, wenn die Option mit einem korrekten direkten Argument vorhanden ist, ansonsten "null" für fehlende Option</returns>
    ''' <exception cref="Application.CmdLineException">Fehlende Option</exception>
    ''' <remarks>Die Option und das Argument müssen in eigenen Zeichenketten in der Eingabezeile stehen.
    ''' Wenn der übergebene Zugriff unterhalb des Pfades liegt, dann wird der übergebene Wert
    ''' als Verzeichnis zurückgeliefert, ist der Zugriff vollständig, dann wird ein Dateiname geliefert</remarks>
    Public Shared Function FindCmdLineOptWithArg(ByVal Opt As String) As String
        Dim Found As Integer = FindCmdLineOpt(Opt)
        If Found < 0 Then Return Nothing

        ' The element after the option is returned as is, even if it is another option. For
        ' example, "--appdir --datadir" gives "--datadir". An option that is the last element
        ' has no argument and throws.
        If Found < CommandLine.Count - 1 Then Return CommandLine(Found + 1)

        Throw New CmdLineException("Option " & Opt & " erwartet ein Argument")
    End Function

    ''' <summary>Umgebungsvariable erfragen</summary>
    ''' <param name="Var">Variablenname</param>
    ''' <returns>Wert oder Nothing, wenn fehlend oder unzulässig</returns>
    Public Shared Function GetEnv(ByVal Var As String) As String
        Try
            ' An ArgumentException, which this call raises for an unset variable among other
            ' cases, becomes Nothing.
            Return My.Application.GetEnvironmentVariable(Var)
        Catch E As ArgumentException
            Return Nothing
        End Try
    End Function

    ''' <summary>Einstellungen löschen</summary>
    Public Shared Sub ClearSettings()
        Settings = New SettingsCollection
    End Sub

    Public Delegate Sub RemovingControllerDelegate(ByVal S320 As S320)
    Public Shared Event RemovingControllerEvent(ByVal S320 As S320)

    Public Delegate Sub ControllerAddedDelegate(ByVal S320 As S320)
    Public Shared Event ControllerAddedEvent(ByVal S320 As S320)

    Public Delegate Sub ControllerRemovedDelegate(ByVal Name As String, ByVal Serial As String)
    Public Shared Event ControllerRemovedEvent(ByVal Name As String, ByVal Serial As String)

    Public Delegate Sub DiscoveryDoneDelegate(ByVal ControllersFound As Integer)
    Public Shared Event DiscoveryDoneEvent(ByVal ControllersFound As Integer)

    'Laufendes Discovery
    Private Shared mDiscoverer As Discoverer
    'Anzahl gefundener Kontroller
    Private Shared mControllersFound As Integer

    Public Shared ReadOnly Property Controllers() As S320Collection
        Get
            Return S320.List
        End Get
    End Property

    Public Shared ReadOnly Property AllControllersConnected() As Boolean
        Get
            For Each S In Controllers
                If Not S.Connected Then Return False
            Next S

            Return True
        End Get
    End Property

    ''' <summary> Ereignis-Helfer: Kontroller hinzugefügt</summary>
    ''' <param name="S320">Kontroller</param>
    Private Shared Sub OnControllerAdded(ByVal S320 As S320)
        RaiseEvent ControllerAddedEvent(S320)
    End Sub

    ''' <summary> Ereignis-Helfer: Kontroller wird entfernt</summary>
    ''' <param name="S320">Kontroller</param>
    Private Shared Sub OnRemovingController(ByVal S320 As S320)
        RaiseEvent RemovingControllerEvent(S320)
    End Sub

    ''' <summary> Ereignis-Helfer: Kontroller entfernt</summary>
    ''' <param name="Name">Kontroller Name</param>
    ''' <param name="Serial">Seriennummer</param>
    Private Shared Sub OnControllerRemoved(ByVal Name As String, ByVal Serial As String)
        RaiseEvent ControllerRemovedEvent(Name, Serial)
    End Sub

    ''' <summary>  Discoverer subscription</summary>
    ''' <param name="Source">Urhered</param>
    ''' <param name="Data">Kontroller-Daten</param>
    ''' <param name="S">Kontrollers Sender-Endpunkt</param>
    Private Shared Sub ControllerFound(ByVal Source As Discoverer,
                                                   ByVal Data As DiscoveryData, ByVal S As System.Net.IPEndPoint)
        Dim C As S320 = Controllers.SearchSerial(Data.Serial)
        ' Unknown serials and repeated answers from a controller already found are ignored, so
        ' each controller counts once.
        If C Is Nothing OrElse C.Device.WasDiscovered Then Return 'Unbekannt

        C.Device.Update(Data)
        mControllersFound += 1

        'Ende?
        If mControllersFound = Controllers.Count Then
            ' Stops the search once every listed controller has answered.
            Source.CancelDiscovery()
        End If
    End Sub

    ''' <summary> Discoverer beendet</summary>
    ''' <param name="Source">Urhered</param>
    Private Shared Sub DiscoveryDone(ByVal Source As Discoverer)
        'Fertig mit dem Discovery
        RemoveHandler mDiscoverer.ControllerFound, AddressOf ControllerFound
        RemoveHandler mDiscoverer.DiscoveryDone, AddressOf DiscoveryDone
        ' Cleared so that DiscoverControllers, which asserts mDiscoverer is Nothing, can start
        ' the next round.
        mDiscoverer = Nothing

        RaiseEvent DiscoveryDoneEvent(mControllersFound)
    End Sub

    ''' <summary> Erzeugungsdelegat</summary>
    ''' <param name="D">S320</param>
    ''' <remarks>Muss an "Startup" übergeben werden</remarks>
    Public Delegate Function GenerateS320Delegate(ByVal D As Device) As S320
    ''' <summary> Von der Anwendungsebene übergebener Erzeugungsdelegat</summary>
    Private Shared mS320Generator As GenerateS320Delegate = AddressOf GenerateS320

    ''' <summary> Anfügen von Attributen aus einer Sektion an ein bekanntes Programm</summary>
    ''' <param name="D">Kontroller</param>
    ''' <param name="AttributeSection">Zu übertragende Attribute</param>
    Private Shared Sub AssignAttributes(ByVal D As S320, ByVal AttributeSection As Section)
        If AttributeSection Is Nothing Then Return

        'Abgleich der Einträge mit den Eigenschaften des Moduls
        For Each E As Entry In AttributeSection.Entries
            Dim P As Reflection.PropertyInfo

            Try
                ' Non-public instance properties are included. Any property of the concrete
                ' S320 type, including one added by a subclass made through the generator, can
                ' therefore be set from the INI section. A lookup exception is treated as a
                ' missing attribute.
                P = D.GetType.GetProperty(E.Key, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            Catch Ex As System.Exception
                P = Nothing
            End Try

            Try
                If P Is Nothing Then Throw New IniFile.FormatException("Attribut " & E.Key & " existiert nicht.")
                If Not P.CanWrite Then Throw New IniFile.FormatException("Attribut " & E.Key & " ist read only.")

                Dim Val As Object
                Dim T As Type = P.PropertyType
                If T Is GetType(Integer) Then
                    Val = E.AsInteger
                ElseIf T Is GetType(UInteger) Then
                    ' CType checks the conversion, so a negative INI value fails with an
                    ' overflow that is reported as an attribute error.
                    Val = CType(E.AsInteger, UInteger)
                ElseIf T Is GetType(Boolean) Then
                    Val = E.AsBoolean
                ElseIf T Is GetType(Double) Then
                    Val = E.AsFloat
                ElseIf T Is GetType(String) Then
                    Val = E.AsString
                ElseIf T Is GetType(Net.IPAddress) Then
                    Val = Net.IPAddress.Parse(E.AsString)
                Else
                    Throw New IniFile.FormatException("Falscher Typ für Attribut " & E.Key)
                End If

                P.SetValue(D, Val, Nothing)
            Catch Ex As System.Exception
                Dim Msg As String
                If Ex.InnerException IsNot Nothing Then
                    Msg = Ex.InnerException.Message
                Else
                    Msg = Ex.Message
                End If
                ' SetValue wraps a setter's exception in an inner one, so the inner message is
                ' preferred. For example, LinkPort=70000 reports the range message from the
                ' LinkPort setter. The FormatExceptions thrown above are caught here too and
                ' rethrown with the line number. The first bad entry stops all remaining
                ' entries.
                Throw New IniFile.FormatException("INI Datei, Zeile " & E.Line.ToString & ": " & vbCrLf & _
                                          "Fehler beim Setzen von Attribut " & E.Key & _
                                          " für Controller " & D.Name & ":" & vbCrLf & _
                                          Msg)
            End Try
        Next E
    End Sub

    ''' <summary>Standard-Erzeugungsfunktion</summary>
    ''' <param name="D">Device</param>
    ''' <returns>S320</returns>
    Public Shared Function GenerateS320(ByVal D As Device) As S320
        Return New S320(D)
    End Function

    ''' <summary>Nach einem Controller suchen</summary>
    ''' <param name="Name">Controller Name</param>
    ''' <returns>True, wenn vorhanden</returns>
    Public Shared Function HasController(ByVal Name As String) As Boolean
        Return Controllers.Contains(Name)
    End Function

    ''' <summary>Nach einem Controller suchen</summary>
    ''' <param name="Name">Controller Name</param>
    ''' <returns>S320 oder Nothing, wenn nicht vorhanden</returns>
    Public Shared Function ControllerByName(ByVal Name As String) As S320
        Return Controllers.Search(Name)
    End Function

    ''' <summary>Nach einem Kontroller nach Seriennummer suchen</summary>
    ''' <param name="Serial">Seriennummer</param>
    ''' <returns>S320 oder Nothing, wenn nicht vorhanden</returns>
    Public Shared Function ControllerBySerial(ByVal Serial As String) As S320
        Return Controllers.SearchSerial(Serial)
    End Function

    ''' <summary>Nach einem Controller suchen</summary>
    ''' <param name="Addr">Controler IP Adresse</param>
    ''' <returns>S320 oder Nothing, wenn nicht vorhanden</returns>
    ''' <remarks>IP Adresse kann gewechselt haben!</remarks>
    Public Shared Function ControllerByAddr(ByVal Addr As Net.IPAddress) As S320
        For Each D In Controllers
            If D.Device.HasIPAddress AndAlso Addr.Equals(D.Device.IPAddress) Then Return D
        Next D
        Return Nothing
    End Function

    ''' <summary>Kontroller entdeckt?</summary>
    ''' <param name="Name">Kontrollername</param>
    ''' <returns>True, wenn entdeckt</returns>
    ''' <exception cref="IndexOutOfRangeException">Kontroller existiert nicht</exception>
    Public Shared Function WasDiscovered(ByVal Name As String) As Boolean
        Return Controllers.Find(Name).Device.WasDiscovered
    End Function

    ''' <summary>Controller discovery durchführen</summary>
    Public Shared Sub DiscoverControllers()
        ' The previous round must have ended through DiscoveryDone.
        Debug.Assert(mDiscoverer Is Nothing, "")
        mControllersFound = 0

        'Controller zurücksetzen
        For Each I In Controllers
            ' Reset first so ControllerFound accepts each controller once in this round.
            I.Device.WasDiscovered = False
        Next I

        'Discovery ausführen
        mDiscoverer = New Discoverer
        ' Handlers are attached before BeginDiscovery so no answer arrives unhandled.
        AddHandler mDiscoverer.ControllerFound, AddressOf ControllerFound
        AddHandler mDiscoverer.DiscoveryDone, AddressOf DiscoveryDone
        mDiscoverer.BeginDiscovery()
    End Sub

    ''' <summary>Hinzufügen eines Kontrollers</summary>
    ''' <param name="Name">Kontrollername</param>
    ''' <param name="Serial">Seriennummer</param>
    ''' <param name="IniSection">Zugehörige INI-Sektion zur Anpassungen</param>
    ''' <returns>Kontroller-Data Instanz</returns>
    ''' <remarks>Erzeugt, falls nötig abhängig vom existierenden Protokoll nötig, Controller-Daten Instanzen</remarks>
    Public Shared Function AddController(ByVal Name As String, ByVal Serial As String, Optional ByVal IniSection As [Section] = Nothing) As S320
        ' The Program key is set to the controller name, which AppParamList.FindParam matches
        ' against the parameter owner.
        Dim D As New Device(Serial, 54490)
        D.Program = New Program(D) 'Pseudo-Default-Programm
        D.Program.Key = Name
        D.Name = Name

        ' The generator passed to Startup decides the concrete S320 type. Its constructor adds
        ' the instance to Controllers.
        Dim S320 As S320 = mS320Generator.Invoke(D)

        'Attribute lesen
        If IniSection IsNot Nothing Then AssignAttributes(S320, IniSection)

        'Default Startup Parameter
        If S320.ParamFile <> "" Then
            ' A relative ParamFile is resolved against AppDir before parameters are loaded. An
            ' empty value means no startup parameters.
            S320.ParamFile = MakeFullAppPath(S320.ParamFile)
            S320.Program.InitParams(S320.ParamFile)
        End If

        OnControllerAdded(S320)

        Return S320
    End Function

    ''' <summary>Entfernt einen Kontroller</summary>
    ''' <param name="S320">Kontroller</param>
    Public Shared Sub RemoveController(ByVal S320 As S320)
        ' Name and serial are read before Dispose releases the Device. ControllerRemovedEvent
        ' receives only these strings.
        Dim Name As String = S320.Name
        Dim Serial As String = S320.Device.Serial

        ' Handlers of RemovingControllerEvent still see an intact instance.
        OnRemovingController(S320)

        S320.Dispose()

        OnControllerRemoved(Name, Serial)
    End Sub

    ''' <summary>Entfernt alle Kontroller</summary>
    Public Shared Sub RemoveAllControllers()
        ' Each pass removes the last entry. The loop ends only because S320.Dispose takes the
        ' instance out of S320.List, which is the collection Controllers returns.
        While Controllers.Count > 0
            RemoveController(Controllers(Controllers.Count - 1))
        End While
    End Sub

    ' Meldung für das Log in eine Zeile bringen
    Private Shared Function FilterMsg(ByVal Msg As String) As String
        ' Only tabs and CRLF pairs are replaced.
        Return Msg.Replace(vbTab, " ").Replace(vbCrLf, " ")
    End Function

    ''' <summary>Ja/Nein Anfrage</summary>
    ''' <param name="Prompt">Abfrage</param>
    ''' <param name="Title">Titelzusatz</param>
    ''' <returns>Antwort</returns>
    Public Shared Function QuestionMsgBox(ByVal Prompt As Object, Optional ByVal Title As String = Nothing) As DialogResult
        If String.IsNullOrEmpty(Title) Then
            Title = Application.Project & ": Sind Sie sicher?"
        Else
            Title = Application.Project & ": " & Title
        End If

        ' Not logged, unlike the other dialogs. DefaultButton3 makes Cancel the default.
        Return MessageBox.Show(Prompt, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton3 Or MsgBoxStyle.MsgBoxTopMost, Title)
    End Function

    ''' <summary>Informationsanzeige</summary>
    ''' <param name="Prompt">Information</param>
    ''' <param name="Title">Titelzusatz</param>
    ''' <returns>Antwort</returns>
    Public Shared Function InfoMsgBox(ByVal Prompt As Object, Optional ByVal Title As String = Nothing) As DialogResult
        ' Logged before the dialog, so the entry exists while the dialog blocks.
        Log.WriteInfo(GetType(Application), "InfoMsgBox: " & FilterMsg(Prompt.ToString))

        If String.IsNullOrEmpty(Title) Then
            Title = Application.Project & ": Information"
        Else
            Title = Application.Project & ": " & Title
        End If

        Return MessageBox.Show(Prompt, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxTopMost, Title)
    End Function

    ''' <summary>Warnungsanzeige</summary>
    ''' <param name="Prompt">Warnung</param>
    ''' <param name="Title">Titelzusatz</param>
    ''' <returns>Antwort</returns>
    Public Shared Function WarningMsgBox(ByVal Prompt As Object, Optional ByVal Title As String = Nothing) As DialogResult
        Log.WriteWarning(GetType(Application), "WarningMsgBox: " & FilterMsg(Prompt.ToString))

        If String.IsNullOrEmpty(Title) Then
            Title = Application.Project & ": Warnung!"
        Else
            Title = Application.Project & ": " & Title
        End If

        Return MessageBox.Show(Prompt, MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.MsgBoxTopMost, Title)
    End Function

    ''' <summary>Fehleraufzeichnung</summary>
    ''' <param name="Prompt">Fehler</param>
    ''' <param name="Title">Titelzusatz</param>
    ''' <returns>Antwort</returns>
    Public Shared Function ErrorMsgBox(ByVal Prompt As Object, Optional ByVal Title As String = Nothing) As DialogResult
        Log.WriteError(GetType(Application), "ErrorMsgBox: " & FilterMsg(Prompt.ToString))

        If String.IsNullOrEmpty(Title) Then
            Title = Application.Project & ": Fehler!"
        Else
            Title = Application.Project & ": " & Title
        End If

        Return MessageBox.Show(Prompt, MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.MsgBoxTopMost, Title)
    End Function

    ''' <summary>Kritische Fehleraufzeichnung</summary>
    ''' <param name="Prompt">Fehler</param>
    ''' <param name="Title">Titelzusatz</param>
    ''' <returns>Antwort</returns>
    Public Shared Function CriticalMsgBox(ByVal Prompt As Object, Optional ByVal Title As String = Nothing) As DialogResult
        Log.WriteCritical(GetType(Application), "CriticalMsgBox: " & FilterMsg(Prompt.ToString))

        If String.IsNullOrEmpty(Title) Then
            Title = Application.Project & ": Kritischer Fehler!"
        Else
            Title = Application.Project & ": " & Title
        End If

        Return MessageBox.Show(Prompt, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.MsgBoxTopMost, Title)
    End Function

    ''' <summary>Handhabung nicht abgefangener Ausnahmen</summary>
    ''' <param name="Ex">Unbehandelte Ausnahme</param>
    ''' <returns>True: Ausnahme abgewehrt, weiterverfahren<br/>
    ''' False: Ausnahme durchreichen, Programm beenden
    ''' </returns>
    ''' <remarks>Wird durch das Threading Modul gesetzt</remarks>
    Public Shared Function UnhandledException(ByVal Ex As System.Exception) As Boolean
        Log.WriteEmergency(GetType(Application), "Nicht behandelte Ausnahme!")
        LogException(Ex)

        ' Core exceptions supply their own text and title; any other exception shows its full
        ' ToString.
        Dim Cus As Core.Exception = TryCast(Ex, Core.Exception)
        If Cus IsNot Nothing Then
            CriticalMsgBox(Cus.PopupText, Cus.PopupTitle)
        Else
            CriticalMsgBox(Ex.ToString & vbCrLf, "Nicht behandelte Ausnahme!")
        End If

        ' Always True, so the program keeps running after logging and the dialog.
        Return True
    End Function

    ''' <summary>Anwendung initialisieren</summary>
    ''' <param name="CommandLine">Eingabezeile</param>
    ''' <param name="GenerateS320">S320 Generator, optional</param>
    ''' <param name="Project">Projektkennung, optional</param>
    ''' <param name="Options">Anwendungsmodus, optional</param>
    ''' <returns>True: Start Fehler</returns>
    ''' <remarks>Die Kommandozeilenparameter lauten<br/>
    ''' --appdir Name - Application-Verzeichnis neu setzen<br/>
    ''' --datadir Name - Parameter-Verzeichnis neu setzen<br/>
    ''' --tempdir Name - Temp-Verzeichnis neu setzen</remarks>
    Public Shared Function Startup(ByVal CommandLine As ObjectModel.ReadOnlyCollection(Of String),
                                   ByVal Options As StartupOptions, Optional ByVal GenerateS320 As GenerateS320Delegate = Nothing,
                                   Optional ByVal Project As String = Nothing) As Boolean
        'Unbehandelte Ausnahmen
        ManagedThread.UnhandledException = AddressOf UnhandledException

        'Übernahme der Kommandozeile
        For I As Integer = 0 To CommandLine.Count - 1
            ' Arguments are appended, not replaced. Startup is meant to run once per process,
            ' and the main thread's name below can be set only once.
            mCommandLine.Add(CommandLine(I))
        Next

        'Übernahme des Generators
        If GenerateS320 IsNot Nothing Then mS320Generator = GenerateS320

        'Projektname festlegen, falls möglich und nicht vorbesetzt
        If String.IsNullOrEmpty(Project) Then
            mProject = My.Application.Info.ProductName
        Else
            mProject = Project
        End If

        'Namen des Haupt-Threads festlegen
        Thread.CurrentThread.Name = mProject.ToUpper & " Application Main Thread"

        'Ausführungsdateiverzeichnis ermitteln
        Try
            mAppDir = FindCmdLineOptWithArg("--appdir")
            If mAppDir Is Nothing Then
                ' With UseTopLevelDir, AppDir and DataDir both default to c:\ plus the project
                ' name. For example, project "Demo" gives c:\Demo.
                If (Options And StartupOptions.UseTopLevelDir) = StartupOptions.None Then
                    mAppDir = My.Application.Info.DirectoryPath
                Else
                    mAppDir = My.Computer.FileSystem.CombinePath("c:" & System.IO.Path.DirectorySeparatorChar, mProject)
                End If
            End If

            'Parameterverzeichnis konfigurieren
            mDataDir = FindCmdLineOptWithArg("--datadir")
            If mDataDir Is Nothing Then
                If (Options And StartupOptions.UseTopLevelDir) = StartupOptions.None Then
                    ' The default data directory is %APPDATA%\<Project>. Only this default is
                    ' created when missing (not with ReadOnlyDataDir), and a failure to create it
                    ' aborts startup (not with AllowAllDataDirs).
                    mDataDir = GetEnv("APPDATA")
                    If mDataDir IsNot Nothing Then
                        mDataDir = My.Computer.FileSystem.CombinePath(mDataDir, mProject)
                    Else
                        ' Without APPDATA, the parent of the per-user application data folder
                        ' is used, without the project name.
                        mDataDir = My.Computer.FileSystem.GetParentPath(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData)
                    End If

                    If (Options And StartupOptions.ReadOnlyDataDir) = StartupOptions.None AndAlso Not My.Computer.FileSystem.DirectoryExists(mDataDir) Then
                        Try
                            My.Computer.FileSystem.CreateDirectory(mDataDir)
                        Catch Ex As System.Exception When (Options And StartupOptions.AllowAllDataDirs) <> StartupOptions.None
                        Catch Ex As System.Exception
                            CriticalMsgBox("Das Verzeichnis " & vbCrLf & vbCrLf & vbTab & mDataDir & vbCrLf & vbCrLf & "kann nicht angelegt werden. Die Fehlermeldung ist:" & vbCrLf & vbCrLf & Ex.Message)
                            Return True
                        End Try
                    End If
                Else
                    mDataDir = My.Computer.FileSystem.CombinePath("c:" & System.IO.Path.DirectorySeparatorChar, mProject)
                End If
            End If

            'Temp Ordner konfigurieren
            mTempDir = FindCmdLineOptWithArg("--tempdir")
            If mTempDir Is Nothing Then
                mTempDir = My.Computer.FileSystem.SpecialDirectories.Temp
            End If
        Catch CmdEx As CmdLineException
            ' A CmdLineException here means one of the directory options was given without an
            ' argument.
            CriticalMsgBox("Fehler beim Aufruf: " & vbCrLf & CmdEx.Message)
            Return True
        End Try

        'INI Datei öffnen
        If (Options And StartupOptions.NoIniFile) = StartupOptions.None Then
            Try
                ' A read failure ends startup with True. The Logging and LogFacilities
                ' sections below use FindSection outside any Try, so an error there leaves
                ' Startup as an exception rather than a True result.
                IniFile.Read(IniFileName, Nothing)
            Catch IniEx As System.Exception
                CriticalMsgBox("Fehler beim Lesen der INI Datei: " & vbCrLf & IniEx.Message)
                Return True
            End Try

            'Verzeichnisse aus der INI Datei
            Dim IniDirSection As [IniFile].Section = mIniFile.TryFindSection("Directories")
            If IniDirSection IsNot Nothing Then
                ' These INI values are applied after --datadir and --tempdir, so an INI entry
                ' wins over the command line. For example, --datadir D:\x with DataDir=E:\y
                ' ends as E:\y. A directory named here is not created the way the APPDATA
                ' default is.
                mDataDir = IniFile.Entry.AsString(IniDirSection.TryFindEntry("DataDir"), mDataDir)
                mTempDir = IniFile.Entry.AsString(IniDirSection.TryFindEntry("TempDir"), mTempDir)
            End If

            'Log öffnen
            Dim LogSection As [IniFile].Section = mIniFile.FindSection("Logging")
            Dim SysLogEntry As Entry = LogSection.TryFindEntry("SysLogServer")
            If SysLogEntry IsNot Nothing Then
                ' Local1 stays in use when reading SysLogFacility raises an IniFile.Exception or
                ' the value is out of range.
                Dim Facility As Integer = Syslog.Facility.Local1
                Try
                    Dim FacilityEntry As Entry = LogSection.FindEntry("SysLogFacility")
                    Facility = FacilityEntry.AsInteger

                    If Not Syslog.Facility.InRange(Facility) Then
                        Facility = Syslog.Facility.Local1
                    End If
                Catch Cfg As IniFile.Exception
                    Facility = Syslog.Facility.Local1
                End Try

                Try
                    Dim SyslogListener As New Syslog.SyslogListener(SysLogEntry.UnquotedVal, New Syslog.Facility(Facility), mProject)
                    Log.AddListener(SyslogListener)
                Catch E As System.Exception
                    ' A syslog failure only warns; the file log is still set up below.
                    WarningMsgBox("Fehler beim Aufbau der Verbindung zum SysLog-Server " & SysLogEntry.UnquotedVal & ": " & E.Message)
                End Try
            End If

            ' The log file lies under DataDir as it stands after the INI override.
            Dim LogFile As String = MakeFullDataPath(LogSection.FindEntry("FileName").UnquotedVal)
            ' FileSize is given in KiB, so the default 10240 gives 10485760 bytes. The product
            ' is Integer arithmetic, so a FileSize above 2097151 overflows.
            Dim LogSize As Integer = IniFile.Entry.AsInteger(LogSection.TryFindEntry("FileSize"), 10240) * 1024
            Dim LogCount As Integer = IniFile.Entry.AsInteger(LogSection.TryFindEntry("Backups"), 10)
            Dim FileListener As LogListener = New LogFileListener(LogFile, LogCount, LogSize)
            Log.AddListener(FileListener)

            Dim FacilitySection As [IniFile].Section = mIniFile.FindSection("LogFacilities")
            ' Each entry switches one log facility on or off by name.
            For Each E In FacilitySection.Entries
                Log.SetFacility(E.Key, E.AsBoolean)
            Next E
        End If

        Log.WriteInfo(GetType(Application), "Startup")

        'Aliases lesen und in Namensverzeichnis eingeben
        Dim AliasSection As [IniFile].Section = mIniFile.TryFindSection("Aliases")

        If AliasSection IsNot Nothing Then
            For Each A In AliasSection.Entries
                ' The key is the alias and the value is the name Aliases.Name returns;
                ' AppParamList.FindAlias reads this table.
                mAliases.Add(A.Key, A.UnquotedVal)
            Next
            Log.WriteDebug(GetType(Application), mAliases.ToString)
        Else
            Log.WriteNotice(GetType(Application), "Keine Aliase im INI File gefunden")
        End If

        'S320 Kontroller erzeugen
        Dim S320cfg As [Section] = mIniFile.TryFindSection("Controllers")
        If S320cfg IsNot Nothing Then
            Log.WriteInfo(GetType(Application), "Anzahl Controller im INI File: " & S320cfg.Entries.Count)
            ' Each entry maps a controller name to its serial. A section of the same name, if
            ' present, supplies that controller's attributes.
            For Each I In S320cfg.Entries
                'Sektion zu Kontroller finden, kann fehlen
                AddController(I.Key, I.UnquotedVal, mIniFile.TryFindSection(I.Key))
            Next I
        End If

        Log.WriteInfo(GetType(Application), "Programmeinstellungen werden gelesen")
        Dim SettingsFile As String = MakeFullDataPath("settings.xml")
        If My.Computer.FileSystem.FileExists(SettingsFile) Then
            'Einstellungen lesen
            Try
                ' A broken file is logged with its inner exception and replaced by an empty
                ' collection below. The file itself stays and is overwritten at Shutdown.
                mSettings = SettingsCollection.Load(MakeFullDataPath("settings.xml"))
            Catch Ex As System.Exception
                If Ex.InnerException IsNot Nothing Then LogException(Ex.InnerException)
                LogException(Ex)
            End Try
        Else
            Log.WriteWarning(GetType(Application), "Die Datei mit Programmeinstellungen existiert nicht: " & SettingsFile)
        End If

        ' A collection already created through the Settings property is kept if no file was
        ' loaded.
        If mSettings Is Nothing Then mSettings = New SettingsCollection

        Return False
    End Function

    ''' <summary>Anwendung initialisieren, Datenverzeichnis oberhalb des Programms</summary>
    Public Shared Function Startup(ByVal CommandLine As ObjectModel.ReadOnlyCollection(Of String), Optional ByVal GenerateS320 As GenerateS320Delegate = Nothing, Optional ByVal Project As String = Nothing) As Boolean
        ' This overload defaults to UseTopLevelDir, unlike passing StartupOptions.None.
        Return Startup(CommandLine, StartupOptions.UseTopLevelDir, GenerateS320, Project)
    End Function

    ''' <summary>Alles beenden</summary>
    Public Shared Sub Shutdown()
        'Und speichern
        Log.WriteInfo(GetType(Application), "Programmeinstellungen werden gespeichert")
        Try
            ' Save errors are logged, not rethrown, so the final log entry and Flush still
            ' run.
            mSettings.Save(MakeFullDataPath("settings.xml"))
        Catch Ex As System.Exception
            If Ex.InnerException IsNot Nothing Then LogException(Ex.InnerException)
            LogException(Ex)
        End Try

        Log.WriteInfo(GetType(Application), "Shutdown")
        Log.Flush()
    End Sub
End Class
