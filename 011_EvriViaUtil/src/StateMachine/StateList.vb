' Holds the direct children of one state and keeps the parent links consistent. Add rejects the
' owner itself, a duplicate and a state that already has a parent, then sets the child's
' ParentState, which also recomputes its level. Remove clears that link and, if the removed child
' was the owner's start state, clears StartState too, so the owner never points at a detached
' start state.
Namespace StateMachine

    Public Class StateList
        Implements ICollection

#Region "Data"

        Private mOwner As State = Nothing
        Private mStateList As ArrayList = New ArrayList
#End Region

#Region "public"

        Public Sub CopyTo(ByVal Array As System.Array, ByVal Index As Integer) Implements System.Collections.ICollection.CopyTo

            mStateList.CopyTo(Array, Index)
        End Sub

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return mStateList.Count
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

            Return mStateList.GetEnumerator
        End Function

        Public Sub Add(ByVal SubState As State)
            ' Checks run before any change, so a rejected Add leaves both the list and the child
            ' untouched.
            If (mOwner Is SubState) Then Throw New ArgumentException("Ein Zustand kann nicht Kindzustand seiner selbst sein!")

            If (mStateList.Contains(SubState)) Then Throw New ArgumentException("Der Zustand ist schon Kindzustand dieses Zustands!")

            If (SubState.ParentState IsNot Nothing) Then Throw New ArgumentException("Der Zustand ist schon Kindzustand in einem anderen Zustand!")

            ' The parent is set before the child joins the list; the ParentState setter recomputes
            ' levels for the whole subtree.
            SubState.ParentState = mOwner

            mStateList.Add(SubState)
        End Sub

        Public Sub Remove(ByVal SubState As State)
            ' Removing a state that is not a child is silently ignored.
            If (Not mStateList.Contains(SubState)) Then Return

            SubState.ParentState = Nothing
            mStateList.Remove(SubState)

            ' Without this reset, the owner's Enter would still descend into the removed state.
            If (mOwner.StartState Is SubState) Then mOwner.StartState = Nothing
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
