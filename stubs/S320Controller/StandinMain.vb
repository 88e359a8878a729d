' Stand-in for the S320 controller device: the console program that starts it.
Module StandinMain

  ''' <summary>
  ''' Starts the stand-in with the options given and runs until its standard input ends (when any
  ''' came at all; with none it waits), Ctrl+C or a signal.
  ''' </summary>
  Function Main(ByVal Args As String()) As Integer
    Dim C As StandinController
    Try
      C = New StandinController(Args)
      C.Start()
    Catch ex As Exception
      Console.Error.WriteLine("S320Controller: " & ex.Message)
      Console.Error.WriteLine("Optionen: --address A --port N --comm-port N --netio-port N --publish-port N --serial S --params FILE")
      Return 2
    End Try
    Console.WriteLine(String.Format("S320 stand-in {0} on {1}: discovery, display and Link {2}, Comm {3}, NetIO {4}, publisher {5}", _
                                    C.Serial, C.Address, C.Port, C.CommPort, C.NetIOPort, C.PublishPort))
    AddHandler Console.CancelKeyPress, Sub(S, E) C.Dispose()
    Dim Got As Boolean = False
    While Console.In.ReadLine() IsNot Nothing
      Got = True
    End While
    If Not Got Then Thread.Sleep(Timeout.Infinite)
    C.Dispose()
    Return 0
  End Function

End Module
