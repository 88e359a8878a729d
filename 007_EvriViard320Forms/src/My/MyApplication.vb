' Connects the Visual Basic application framework's lifecycle events to the shared
' EvriVia.Application layer. Startup passes it the command line and data-directory options, and
' cancels the run if it returns True or throws. Shutdown and unhandled exceptions first close the
' splash screen and then hand over to that layer.
Namespace My

Partial Friend Class MyApplication

	Protected Overrides Function OnInitialize(ByVal Args As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
		' Keeps the splash visible for at least 100 milliseconds. It is set before the base call,
		' because that call is what shows the splash screen.
		MinimumSplashScreenDisplayTime = 100
		Return MyBase.OnInitialize(Args)
	End Function

    Private Sub HandleStartup(ByVal Sender As Object, ByVal E As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        Try
            If Global.EvriVia.Application.Startup(E.CommandLine, Global.EvriVia.Application.StartupOptions.AllowAllDataDirs + Global.EvriVia.Application.StartupOptions.ReadOnlyDataDir, Nothing, "rd320") Then
                ' A True result means the shared startup asked to stop, so the main form is never
                ' created.
                E.Cancel = True
            End If
        Catch ex As Exception
            Global.EvriVia.Application.UnhandledException(ex)
            E.Cancel = True
            Me.HideSplashScreen()
        End Try
    End Sub

    Private Sub HandleShutdown(ByVal Sender As Object, ByVal E As System.EventArgs) Handles Me.Shutdown
        Me.HideSplashScreen()
        Global.EvriVia.Application.Shutdown()
    End Sub

    Private Sub HandleUnhandledException(ByVal Sender As Object, ByVal E As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Me.HideSplashScreen()
        ' The shared handler's result True means handled, so the application goes on.
        E.ExitApplication = Not Global.EvriVia.Application.UnhandledException(E.Exception)
    End Sub

    Private Sub HandleStartupNextInstance(ByVal Sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        'not used - development-state hints
        e.BringToForeground = True
    End Sub

    Private Sub HandleNetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged
        'not used - add network-drive
    End Sub

End Class

End Namespace
