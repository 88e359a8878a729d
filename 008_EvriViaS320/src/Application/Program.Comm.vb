' Bridges this program's communication channels to outside listeners: the TCP connection to the
' service interface, the NetIO connection carrying 32-bit input and output words, and the
' communicator that runs parameter and request operations. Both TCP endpoints come from the
' attached device's IP address plus a per-channel default port, so a device with an address must
' be set before either connection is opened. The Friend On* methods log where useful and re-raise
' each notification as a public event whose source is this Program. Open and close calls go
' straight to the connection objects created in the constructor.
Imports System.ComponentModel
Imports EvriVia.Util.Parameter
Imports System.Globalization
Imports EvriVia.Logging

Namespace Application
Partial Public Class Program


#Region " Kommunikation mit der Oberfläche über TCP "

    ''' <summary>
    ''' Delegate types with the same signatures as the Comm events below, for callers that keep
    ''' handlers as typed values.
    ''' </summary>
    Public Delegate Sub CommStateChangedDelegate(ByVal Source As Program, ByVal OldState As Network.ManagedTcp.Client.States, ByVal NewState As Network.ManagedTcp.Client.States)
    Public Delegate Sub CommDataReceivedDelegate(ByVal Source As Program, ByVal Data As String)
    Public Delegate Sub CommDataSentDelegate(ByVal Source As Program, ByVal Data As String)

    Public Event CommStateChanged(ByVal Source As Program, ByVal OldState As Network.ManagedTcp.Client.States, ByVal NewState As Network.ManagedTcp.Client.States)

    Public Event CommDataReceived(ByVal Source As Program, ByVal Data As String)

    Public Event CommDataSent(ByVal Source As Program, ByVal Data As String)

    ''' <summary>
    ''' Exposes the connection created in the constructor; it is Nothing once Dispose has run.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property CommConnection() As Comm.Connection
        Get
            Return Me.mCommConnection
        End Get
    End Property

    ''' <summary>
    ''' Liefert den Status der Netzwerkverbindung zur S31
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property CommConnectionState() As Network.ManagedTcp.Client.States
        Get
            ' Reads the state without taking the program lock, and throws NullReferenceException
            ' after Dispose has cleared the connection.
            Return Me.mCommConnection.State
        End Get
    End Property

    ''' <summary>
    ''' Wird ausgelöst, wenn eine Zeile Text von der Service-Schnittstelle
    ''' empfangen wird.
    ''' </summary>
    Friend Sub OnCommDataReceived(ByVal Data As String)
        ' Logging comes first, so each received line reaches the debug log even when no handler is
        ' attached; RaiseEvent with no handlers does nothing.
        Log.WriteDebug(Me, "Comm In: " & Data)
        RaiseEvent CommDataReceived(Me, Data)
    End Sub

    ''' <summary>
    ''' Wird ausgelöst, wenn eine Zeile Text an die Service-Schnittstelle
    ''' gesendet wird.
    ''' </summary>
    Friend Sub OnCommDataSent(ByVal Data As String)
        Log.WriteDebug(Me, "Comm Out: " & Data)
        RaiseEvent CommDataSent(Me, Data)
    End Sub

    ''' <summary>
    ''' Passes both states through unchanged and, unlike the data notifications, writes no log
    ''' entry.
    ''' </summary>
    Friend Sub OnCommStateChanged(ByVal OldState As Network.ManagedTcp.Client.States, _
                                  ByVal NewState As Network.ManagedTcp.Client.States)
        RaiseEvent CommStateChanged(Me, OldState, NewState)
    End Sub

    ''' <summary>
    ''' Liefert cie Endpunkt des Kommunikations-Clients
    ''' </summary>
    ''' <param name="Port">Die Port-nummer. Wenn diese 0 ünergeben wird, dann wird als Default 54491 benutzt.</param>
    Protected Overridable Function CommEndpoint(Optional ByVal Port As Integer = Nothing) As Net.IPEndPoint
        ' Without a device, or without an address on it, there is no endpoint and Nothing is
        ' returned. Port defaults to Nothing, which for Integer is 0, so CommEndpoint() gives port
        ' 54491 while CommEndpoint(6000) keeps 6000.
        If Not Me.mDevice Is Nothing AndAlso Me.mDevice.HasIPAddress Then
            If Port = 0 Then
                Port = 54491
            End If
            Return New Net.IPEndPoint(Me.mDevice.IPAddress, Port)
        End If
        Return Nothing
    End Function

	''' <summary>
	''' The endpoint handed to Connect is Nothing when no device with an address is attached; the
	''' port rule of CommEndpoint applies.
	''' </summary>
	Public Overridable Sub OpenCommConnection(Optional ByVal Port As Integer = Nothing)
		Me.mCommConnection.Connect(Me.CommEndpoint(Port), False)
	End Sub

	Public Overridable Sub CloseCommConnection()
		Me.mCommConnection.Disconnect()
	End Sub

#End Region

#Region " Kommunikation mit der S31 über Controller Link "

#End Region

#Region " Kommunikation mit der S31 über NetIO "

    ''' <summary>
    ''' Delegate types matching the NetIO events; input and output travel as whole 32-bit words, not
    ''' single bits.
    ''' </summary>
    Public Delegate Sub NetIOStateChangedDelegate(ByVal Source As Program, ByVal OldState As Network.ManagedTcp.Client.States, ByVal NewState As Network.ManagedTcp.Client.States)
	Public Delegate Sub NetIOInputChangedDelegate(ByVal Source As Program, ByVal Input As UInt32)
	Public Delegate Sub NetIOOutputChangedDelegate(ByVal Source As Program, ByVal Output As UInt32)

    Public Event NetIOStateChanged(ByVal Source As Program, ByVal OldState As Network.ManagedTcp.Client.States, ByVal NewState As Network.ManagedTcp.Client.States)
	Public Event NetIOInputChanged(ByVal Source As Program, ByVal Input As UInt32)
	Public Event NetIOOutputChanged(ByVal Source As Program, ByVal Output As UInt32)

	''' <summary>
	''' Exposes the NetIO connection from the constructor; it is Nothing after Dispose.
	''' </summary>
	<Browsable(False)> _
	Public ReadOnly Property NetIOConnection() As NetIO.Connection
		Get
			Return Me.mNetIOConnection
		End Get
	End Property

	' Liefert cie Endpunkt des NetIO-Clients
	Protected Function NetIOEndpoint(Optional ByVal Port As Integer = Nothing) As Net.IPEndPoint
		If Not Me.mDevice Is Nothing AndAlso Me.mDevice.HasIPAddress Then
			' Same rule as CommEndpoint, with 54492 as the default port. Unlike CommEndpoint, this
			' function is not overridable.
			If Port = 0 Then Port = 54492
			Return New Net.IPEndPoint(Me.mDevice.IPAddress, Port)
		End If
		Return Nothing
	End Function

	Friend Sub OnNetIOInputChanged(ByVal Input As UInt32)
		' X8 with the invariant culture always gives eight upper-case hex digits, so an input of
		' 255 is logged as $000000FF.
		Log.WriteDebug(Me, "NetIO Input: $" & Input.ToString("X8", CultureInfo.InvariantCulture))
		RaiseEvent NetIOInputChanged(Me, Input)
	End Sub

	Friend Sub OnNetIOOutputChanged(ByVal Output As UInt32)
		Log.WriteDebug(Me, "NetIO Output: $" & Output.ToString("X8", CultureInfo.InvariantCulture))
		RaiseEvent NetIOOutputChanged(Me, Output)
	End Sub

	Friend Sub OnNetIOStateChanged(ByVal OldState As Network.ManagedTcp.Client.States, _
																 ByVal NewState As Network.ManagedTcp.Client.States)
		RaiseEvent NetIOStateChanged(Me, OldState, NewState)
	End Sub

	Public Overridable Sub OpenNetIOConnection(Optional ByVal Port As Integer = Nothing)
		' Uses NetIOEndpoint, so OpenNetIOConnection() connects to port 54492 of the device
		' address.
		Me.mNetIOConnection.Connect(Me.NetIOEndpoint(Port), False)
	End Sub

	Public Overridable Sub CloseNetIOConnection()
		Me.mNetIOConnection.Disconnect()
	End Sub

	''' <summary>
	''' Changes one output bit through the connection; Bit is passed on unchecked, so its valid
	''' range is whatever NetIO.Connection accepts.
	''' </summary>
	Public Overridable Sub SetNetIOOutput(ByVal Bit As Integer, ByVal Val As Boolean)
		Me.mNetIOConnection.SetOutput(Bit, Val)
	End Sub

#End Region

#Region " Events for Communicator "

	''' <summary>
	''' The four completion events report the outcome of the communicator's parameter operations
	''' through ErrorMsg; the On* raisers default it to Nothing when called without an argument.
	''' </summary>
	Public Delegate Sub InitParamsCompleteDelegate(ByVal Source As Program, ByVal ErrorMsg As String)
	Public Delegate Sub ReadParamsCompleteDelegate(ByVal Source As Program, ByVal ErrorMsg As String)
	Public Delegate Sub DumpParamsCompleteDelegate(ByVal Source As Program, ByVal ErrorMsg As String)
	Public Delegate Sub WriteModifiedCompleteDelegate(ByVal Source As Program, ByVal ErrorMsg As String)

	Public Delegate Sub RequestDataReceivedDelegate(ByVal Source As Program, ByVal RequestData As Application.Comm.Communicator.RequestData)
	''' <summary>
	''' RequestDone carries a RequestDoneData, which holds the response lines, an error text and a
	''' UserData object.
	''' </summary>
	Public Delegate Sub RequestDoneDelegate(ByVal Source As Program, ByVal Data As Program.RequestDoneData)

	Public Event InitParamsComplete(ByVal Source As Program, ByVal ErrorMsg As String)
	Public Event ReadParamsComplete(ByVal Source As Program, ByVal ErrorMsg As String)
	Public Event DumpParamsComplete(ByVal Source As Program, ByVal ErrorMsg As String)
	Public Event WriteModifiedComplete(ByVal Source As Program, ByVal ErrorMsg As String)

	Public Event RequestDataReceivedEvent(ByVal Source As Program, ByVal RequestData As Application.Comm.Communicator.RequestData)
	Public Event RequestDoneEvent(ByVal Source As Program, ByVal Data As Program.RequestDoneData)

	''' <summary>
	''' These raisers are Overridable, so a derived class in the same assembly can act on an outcome
	''' before or instead of raising the event.
	''' </summary>
	Friend Overridable Sub OnInitParamsComplete(Optional ByVal ErrorMsg As String = Nothing)
		RaiseEvent InitParamsComplete(Me, ErrorMsg)
	End Sub

	Friend Overridable Sub OnReadParamsComplete(Optional ByVal ErrorMsg As String = Nothing)
		RaiseEvent ReadParamsComplete(Me, ErrorMsg)
	End Sub

	Friend Overridable Sub OnDumpParamsComplete(Optional ByVal ErrorMsg As String = Nothing)
		RaiseEvent DumpParamsComplete(Me, ErrorMsg)
	End Sub

	Friend Overridable Sub OnWriteModifiedComplete(Optional ByVal ErrorMsg As String = Nothing)
		RaiseEvent WriteModifiedComplete(Me, ErrorMsg)
	End Sub

	Friend Overridable Sub OnRequestDataReceived(ByVal Data As Application.Comm.Communicator.RequestData)
		RaiseEvent RequestDataReceivedEvent(Me, Data)
	End Sub

	Friend Overridable Sub OnRequestDone(ByVal Data As Program.RequestDoneData)
		RaiseEvent RequestDoneEvent(Me, Data)
	End Sub

#End Region


End Class
End Namespace
