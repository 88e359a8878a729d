' Splash form that shows the build revision and compile date from ApplicationData.
Option Explicit On


Public NotInheritable Class SplashScreen

    Public Sub New()
        Me.InitializeComponent()
        Me.SVNRevLabel.Text = ApplicationData.SVNRevision
        Me.CompileDateLabel.Text = ApplicationData.CompileDate
    End Sub
End Class
