' Maps event ids to the transitions a single state reacts to. Each id holds an ArrayList of Trans
' in the order they were added, and State.Dispatch walks that list until one fires. Adding a
' transition binds it to the owning state by setting its Source.
Namespace StateMachine

    Public Class TransList
        Implements ICollection

#Region "Data"
        Private mOwner As State = Nothing
        Private mTransTable As Hashtable = New Hashtable
#End Region

#Region "public"
        ''' <summary>
        ''' Returns the ArrayList for EventId, or Nothing when no transition was added for it,
        ''' because the Hashtable indexer yields Nothing for a missing key.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal EventId As Integer) As ICollection
            Get
                Return mTransTable.Item(EventId)
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                ' Counts event ids, not transitions. Example: Add(5, t1), Add(5, t2), Add(7, t3)
                ' gives Count 2, and Item(5) holds t1 then t2.
                Return mTransTable.Count
            End Get
        End Property

        Public Sub CopyTo(ByVal DestArray As System.Array, ByVal Index As Integer) Implements System.Collections.ICollection.CopyTo
            mTransTable.CopyTo(DestArray, Index)
        End Sub

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Enumerates DictionaryEntry pairs of event id and transition list, not single Trans
            ' objects.
            Return mTransTable.GetEnumerator
        End Function

        ''' <summary>
        ''' Hinzufügen von Transition
        ''' </summary>
        Public Sub Add(ByVal EventId As Integer, ByVal Trans As Trans)
            Dim L As ArrayList

            ' Testen, ob die Transition bereits einem Zustand hinzugefügt wurde
            If (Trans.Source IsNot Nothing) Then _
                Throw New InvalidOperationException("Diese Zustandsänderung wurde schon einem anderen Zustand hinzugefügt!")

            ' Ereignis festlegen
            Trans.Source = mOwner

            ' Transition-Liste erzeugen, wenn nicht vorhanden
            If (mTransTable.Item(EventId) Is Nothing) Then
                L = New ArrayList
                mTransTable.Add(EventId, L)
            Else
                L = mTransTable.Item(EventId)
            End If

            ' Transition der Liste hinzufügen
            L.Add(Trans)
        End Sub

        ''' <summary>
        ''' Ereignis löschen
        ''' </summary>
        Public Sub Remove(ByVal EventId As Integer)
            ' Removing an id that has no transitions does nothing.
            If (mTransTable.Item(EventId) Is Nothing) Then Return

            ' Drops every transition for this event at once; their Source stays set to the owner,
            ' so TransList.Add will not accept them again.
            mTransTable.Remove(EventId)
        End Sub

#End Region

#Region "Internal/Private"
#Region "High Level"
        Public Sub New(ByVal Owner As State)
            mOwner = Owner
        End Sub
#End Region

#End Region

    End Class

End Namespace
