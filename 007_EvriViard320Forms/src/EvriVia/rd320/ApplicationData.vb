' Holds build and version-control details as shared read-only properties that the About dialog
' shows. Each getter returns a fixed literal, so nothing is looked up at run time, and the values
' change only when this source is rewritten and rebuilt.
Imports EvriVia.rd320.Forms
Namespace Global.EvriVia.rd320

    Public NotInheritable Class ApplicationData

        Public Shared ReadOnly Property SVNRevision() As String
            Get
                Return "19739 (not modified)"
            End Get
        End Property

        Public Shared ReadOnly Property SVNRepoUrl() As String
            Get
                Return "svn://svn.example/sw/pc/dotnet/rd320/trunk/rd320"
            End Get
        End Property

        Public Shared ReadOnly Property SVNLastChangeDate() As String
            Get
                Return "2011-07-22 13:32:06"
            End Get
        End Property

        Public Shared ReadOnly Property CompileDate() As String
            Get
                Return "2011-07-22 13:33:17"
            End Get
        End Property

    End Class

End Namespace
