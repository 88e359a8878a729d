Namespace Diagram

    Partial Class Diagram

        ''' <summary>
        ''' Installs component
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Private Sub InitializeComponent()
            SuspendLayout()
            ResumeLayout(False)
        End Sub

    End Class

End Namespace
