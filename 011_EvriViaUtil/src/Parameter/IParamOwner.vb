Namespace Parameter

''' <summary>
''' Interface für Klassen, die Parameter verwalten.
''' </summary>
Public Interface IParamOwner

    ''' <summary>
    ''' Eindeutiger Schlüssel (Name) des Parameter-Inhabers
    ''' </summary>
    Property Key() As String

    ''' <summary>
    ''' Findet einen Parameter mit dem angegebenen Namen.
    ''' </summary>
    Function FindParam(ByVal Name As String) As Param

    ''' <summary>
    ''' "Aktivieren" eines Parameters - ändert zur Laufzeit den Wert einer Instanzvariablen.
    ''' </summary>
    Sub Activate(ByVal P As Param)

End Interface

End Namespace
