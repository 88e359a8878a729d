' Holds the ordered action delegates that a transition runs when it fires. Trans enumerates the
' list in insertion order and calls each delegate with the event arguments.
Namespace StateMachine

    Public Class ActionList
        Implements ICollection

        ''' <summary>
        ''' Untyped list; Add accepts only ActionHandler delegates, which Trans relies on when it
        ''' casts each item during enumeration.
        ''' </summary>
        Private mActions As New ArrayList

        Public Sub CopyTo(ByVal Array As System.Array, ByVal Index As Integer) Implements System.Collections.ICollection.CopyTo
            mActions.CopyTo(Array, Index)
        End Sub

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return mActions.Count
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return mActions.GetEnumerator()
        End Function


        Public Sub Add(ByVal Action As State.ActionHandler)
            ' Duplicates are kept, so a handler added twice runs twice.
            mActions.Add(Action)
        End Sub

        Public Sub Remove(ByVal Action As State.ActionHandler)
            ' Removes the first equal delegate only; a handler that is not in the list is ignored.
            mActions.Remove(Action)
        End Sub

    End Class

End Namespace
