' Example: what a host program does with EvriVia.Application, run against the stand-in controller
' (stubs/S320Controller). Startup with ControllerExample.ini, discover the listed controller (or
' connect to --address A), read and write a parameter, show a NetIO bit and a subscribed value, Shutdown.
Imports EvriVia.S320.Application

Module Program

  ''' <summary>
  ''' Polls Cond every 50 ms; after 10 s a TimeoutException carrying What ends the program instead
  ''' of letting it hang.
  ''' </summary>
  Private Sub Wait(Cond As Func(Of Boolean), What As String)
    Dim Until As Date = Date.UtcNow.AddSeconds(10)
    While Not Cond()
      If Date.UtcNow > Until Then Throw New TimeoutException(What)
      Threading.Thread.Sleep(50)
    End While
  End Sub

  Function Main(Args As String()) As Integer
    ' A True result from Startup ends the program with exit code 1.
    If EvriVia.Application.Startup(New ObjectModel.ReadOnlyCollection(Of String)(Args), EvriVia.Application.StartupOptions.None, Nothing, "ControllerExample") Then Return 1
    Dim Controllers = EvriVia.Application.Controllers
    Dim S = Controllers(0)
    ' The host chooses the connections that Connect opens and Connected waits for.
    S.MandatoryConnections = EvriVia.Application.S320.S320Connections.Link Or EvriVia.Application.S320.S320Connections.Comm Or
                             EvriVia.Application.S320.S320Connections.NetIO Or EvriVia.Application.S320.S320Connections.PubSub

    Dim Address As String = EvriVia.Application.FindCmdLineOptWithArg("--address")
    If Address Is Nothing Then
      Dim Found As Integer = -1
      ' Found stays -1 until DiscoveryDoneEvent passes the number found, which is what the Wait
      ' below polls for.
      AddHandler EvriVia.Application.DiscoveryDoneEvent, Sub(N) Found = N
      EvriVia.Application.DiscoverControllers()
      Wait(Function() Found >= 0, "discovery")
      Console.WriteLine("discovered: " & Found)
    Else
      S.Device.IPAddress = Net.IPAddress.Parse(Address)
    End If
    ' Exit code 2 when neither discovery nor --address gave the device an IP address.
    If Not S.Device.HasIPAddress Then Console.WriteLine(S.Name & " not found") : Return 2

    S.Connect()
    Wait(Function() S.Connected, "connection")
    Console.WriteLine(S.Name & " (" & S.Device.Serial & ") at " & S.Device.IPAddress.ToString() & ": " & S.Connections.ToString())

    Dim L As New EvriVia.Application.AppParamList
    L.AddParamsFromList(New List(Of String) From {"@Demo.B0001"})
    Controllers.ReadParams(L)
    Wait(Function() Not Controllers.ReadParamActive, "read")
    Console.WriteLine("read  B0001 = " & L(0).ValueToString() & If(Controllers.ReadParamDone, "", " (error)"))
    ' The value is read back as text, converted to an integer and incremented, e.g. "41" becomes
    ' "42", then parsed into a new value; this marks the parameter as modified for
    ' WriteModifiedParams.
    L(0).Value = L(0).Parse(CStr(CInt(L(0).ValueToString()) + 1))
    Controllers.WriteModifiedParams()
    Wait(Function() Not Controllers.WriteParamActive, "write")
    Console.WriteLine("wrote B0001 = " & L(0).ValueToString() & If(Controllers.WriteParamDone, "", " (error)"))

    S.Program.SetNetIOOutput(0, True)
    ' 1UI masks bit 0 of the input word; the wait succeeds once the device reports input 0 as set
    ' after output 0 was set.
    Wait(Function() (S.Program.NetIOInput And 1UI) <> 0, "NetIO input")
    Console.WriteLine("NetIO output 0 set, input 0 = 1 (inputs $" & S.Program.NetIOInput.ToString("X8") & ")")

    Dim R As ReadParam = S.Program.GetReadParam(1)
    ' Waits until R parameter 1 has a value without an error from its subscription.
    Wait(Function() Not R.HasError, "subscribed value")
    Console.WriteLine("subscribed " & R.Name & " (" & R.Text & ") = " & R.Value.ToString())

    ' The connections are closed before Shutdown ends the application layer.
    S.Disconnect()
    EvriVia.Application.Shutdown()
    Return 0
  End Function

End Module
