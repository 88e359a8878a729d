Imports System
Imports System.Collections.ObjectModel
Imports EvriVia.Util.Parameter

Namespace Parameter

    ''' <summary>
    ''' Keyed collection of parameters indexed by their full key. Adding a second parameter with the
    ''' same key makes Add throw. The key is read when the parameter is inserted, so a parameter
    ''' whose owner key changes afterwards is no longer found under its new key.
    ''' </summary>
    Public Class CoreParamList
        Inherits KeyedCollection(Of String, Param)
        Implements ICloneable

        '*******************************************************************************
        ' Methode zum Extrahieren des Keys aus einem Eintrag
        '*******************************************************************************
        Protected Overrides Function GetKeyForItem(ByVal Item As Param) As String

            ' Den Key zurückgeben
            Return Item.Key

        End Function

        '*******************************************************************************
        ' Einträge aus einer anderen Parameterliste in diese Parameterliste kopieren
        '*******************************************************************************
        Public Shared Sub AddClonedEntries(ByVal Source As CoreParamList, ByVal Target As CoreParamList)

            ' Parameter im Mode Clone-And-Add aus der Quelle in das Ziel kopieren
            For Each MyParam As Param In Source
                ' Each clone is a shallow copy (see Param.Clone). If Target already holds a key,
                ' Add throws, and the clones added before it stay in Target.
                Target.Add(MyParam.Clone())
            Next

        End Sub

        '*******************************************************************************
        ' Einträge aus einer anderen Parameterliste in diese Parameterliste kopieren
        '*******************************************************************************
        Public Sub AddClonedEntries(ByVal Source As CoreParamList)

            ' Duplicate keys throw here just as they do in the shared overload.
            AddClonedEntries(Source, Me)

        End Sub

        '*******************************************************************************
        ' Parameterliste kopieren
        '*******************************************************************************
        Public Overridable Function Clone() As Object Implements ICloneable.Clone

            ' Eine neue Parameterliste erzeugen
            Dim MyCloneList As New CoreParamList()

            ' Einträge in den Mode Clone-And-Add kopieren
            AddClonedEntries(Me, MyCloneList)

            ' Klon zurückgeben
            Return MyCloneList

        End Function

        '*******************************************************************************
        ' Parameter aktivieren
        '*******************************************************************************
        Public Overridable Sub Activate()

            ' Every parameter needs an owner, because Param.Activate forwards the call to it.
            For Each MyParam As Param In Me
                MyParam.Activate()
            Next

        End Sub

    End Class

End Namespace
