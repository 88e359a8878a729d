'   Allgemeine Logging-Exception
Public Class LogException

    Inherits Core.Exception

    ''' <summary>
    ''' PopupText is the plain exception message; PopupTitle below is a fixed German caption.
    ''' </summary>
    Public Overrides ReadOnly Property PopupText() As String
        Get
            Return Message
        End Get
    End Property

    Public Overrides ReadOnly Property PopupTitle() As String
        Get
            Return "Fehler beim Logging!"
        End Get
    End Property

    Public Sub New(ByVal Msg As String)
        MyBase.New(Msg)
    End Sub

    ''' <summary>
    ''' Wraps a causing exception as inner exception, passing both to the base type.
    ''' </summary>
    Public Sub New(ByVal Msg As String, ByVal Inner As Exception)
        MyBase.New(Msg, Inner)
    End Sub

End Class
