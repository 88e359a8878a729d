'   Einfachste Definition eines Facilities
Public Class LogFacility
    Private mName As String                 ' Unveränderliche Name des Facility
    Private mDebugEnabled As Boolean        ' Debug-Level eingeschaltet bzw. aus?

    '   Immer die gleiche Factility für "nicht angegeben". It is made on first use through
    '   Log.CreateFacility, not by a type initializer: that would register it under Log's lock
    '   while a thread holding the lock waits for the initializer to create a facility.
    Private Shared mDefault As LogFacility

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' Only affects entries at Log.Debug. Other levels ignore this flag in MustWrite.
    ''' </summary>
    Public Property DebugEnabled() As Boolean
        Get
            Return mDebugEnabled
        End Get
        Set(ByVal val As Boolean)
            mDebugEnabled = val
        End Set
    End Property

    Public Shared ReadOnly Property [Default]() As LogFacility
        Get
            If mDefault Is Nothing Then mDefault = Log.CreateFacility("")
            Return mDefault
        End Get
    End Property

    Public Shared Function NameFromType(ByVal Type As Type) As String
        If Type Is Nothing Then
            Throw New ArgumentNullException("Type")
        End If

        Dim Typename As String = Type.FullName
        ' Types outside this namespace keep their full name.
        If Typename.StartsWith("EvriVia.") Then
            Return Typename.Remove(0, 8)
        Else
            Return Typename
        End If
    End Function

    Public Sub New(ByVal Name As String, Optional ByVal DebugEnabled As Boolean = True)
        If Name Is Nothing Then
            Throw New ArgumentNullException("Name")
        End If

        mName = Name
        Me.DebugEnabled = DebugEnabled
        ' Every instance registers itself globally, so a second facility with an existing name
        ' throws here.
        Log.AddFacility(Me)
    End Sub

    ''' <summary>
    ''' Defaults to debug off, unlike the name constructor and CreateFacility, which default to
    ''' on.
    ''' </summary>
    Public Sub New(ByVal Type As Type, Optional ByVal DebugEnabled As Boolean = False)
        Me.New(NameFromType(Type), DebugEnabled)
    End Sub

End Class

'   Liste aller Facilities in einer KeyedCollection realisieren
Friend Class LogFacilityList

    Inherits Collections.ObjectModel.KeyedCollection(Of String, LogFacility)

    Protected Overrides Function GetKeyForItem(ByVal Item As LogFacility) As String
        Return Item.Name
    End Function

End Class
