' Models one node of a hierarchical state machine. Each State owns a StateList of child states and
' a TransList of transitions keyed by event id, plus optional entry and exit handlers and a start
' state chosen among its direct children. Dispatch looks for a firing transition in this state and
' then in each ancestor in turn. Enter runs entry handlers down the chain of start states and
' returns the innermost one, which receives later events. A child must be added through
' ChildStates before it can become StartState, since that setter checks the parent link.
Imports EvriVia.Logging

Namespace StateMachine

    Public Class State

#Region " Data "

        ''' <summary>
        ''' Null object singleton
        ''' </summary>
        Private Shared NotTriggerdResult As TransResult = New TransResult(False, Nothing, Nothing)

        Private mStateID As Integer

        ''' <summary>
        ''' Set through ParentState, which StateList.Add and Remove call; Nothing marks a root.
        ''' </summary>
        Private mParentState As State = Nothing
        Private mStartState As State = Nothing

        ''' <summary>
        ''' Both lists are created in InitState with this state as owner, so they exist for every
        ''' constructed State.
        ''' </summary>
        Private mChildStates As StateList
        Private mTransitions As TransList

#End Region

#Region " Public "

#Region " Properties "

        Public ReadOnly Property Id() As Integer
            Get
                Return mStateID
            End Get
        End Property

        Public ReadOnly Property ChildStates() As StateList
            Get
                Return mChildStates
            End Get
        End Property

        Public ReadOnly Property Transitions() As TransList
            Get
                Return mTransitions
            End Get
        End Property

        Friend Property ParentState() As State
            Get
                Return mParentState
            End Get

            Set(ByVal Val As State)
                ' Setting the parent recomputes the level of this state and, through Level, of its
                ' descendants: a root is 1, its child 2, a grandchild 3.
                If (Me Is Val) Then Throw New ArgumentException("Der Eltern-Zustand kann nicht der gleiche wie dieser Zustand sein")

                ' The parent link is stored before Level is updated, so each descendant's level is
                ' computed from the new parent.
                mParentState = Val
                If (mParentState Is Nothing) Then
                    Level = 1
                Else
                    Level = mParentState.Level + 1
                End If
            End Set
        End Property

        ''' <summary>
        ''' Legt die EntryHandler Funktion fest
        ''' </summary>
        Public WriteOnly Property EntrySub() As EntryHandler

            Set(ByVal Value As EntryHandler)
                mEntryHandler = Value
            End Set
        End Property

        ''' <summary>
        ''' Legt die ExitHandler Funktion fest
        ''' </summary>
        Public WriteOnly Property ExitSub() As ExitHandler

            Set(ByVal Value As ExitHandler)
                mExitHandler = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "State ID: " & mStateID.ToString
        End Function

        Public Property StartState() As State
            Get
                Return mStartState
            End Get

            Set(ByVal Val As State)
                If (Me Is Val) Then Throw New ArgumentException("Ein Zustand kann nicht der Startzustand von sich selbst sein!")

                ' A start state has to be a direct child, so add it to ChildStates before
                ' assigning it here; Nothing clears the start state.
                If (Val IsNot Nothing AndAlso Val.ParentState IsNot Me) Then Throw New ArgumentException("Der Startzustand ist kein direkter Kindzustand")

                mStartState = Val
            End Set
        End Property

        ''' <summary>
        ''' Depth in the hierarchy, kept in step with ParentState. Example: attaching a root that
        ''' has one child under a state of level 2 sets the root to 3 and the child to 4.
        ''' </summary>
        Friend Property Level() As Integer
            Get
                Return mLevel
            End Get

            Set(ByVal Val As Integer)
                mLevel = Val
                ' Recurses through every descendant, so the cost grows with the size of the
                ' subtree.
                For Each ChildState As State In mChildStates
                    ChildState.Level = mLevel + 1
                Next
            End Set
        End Property

#End Region
#End Region

#Region "delegates"

        Public Delegate Sub EntryHandler()

        Public Delegate Sub ExitHandler()

        ''' <summary>
        ''' Guard that a Trans calls with the event arguments; returning False keeps that transition
        ''' from firing.
        ''' </summary>
        Public Delegate Function ValidCheckHandler(ByVal Args As Object()) As Boolean

        ''' <summary>
        ''' Action that a Trans runs with the event arguments while the transition fires.
        ''' </summary>
        Public Delegate Sub ActionHandler(ByVal Args As Object())

#End Region

#Region "Internal/Private"

        Private mEntryHandler As State.EntryHandler = Nothing
        Private mExitHandler As State.ExitHandler = Nothing
        Private mLevel As Integer

#Region "Konstruktur"

        ''' <summary>
        ''' Konstruktur. Für Instantiierung innerhalb Statemachine und für tiefere Vererbung.
        ''' </summary>
        Private Sub InitState(ByVal StateID As Integer)
            mStateID = StateID

            mChildStates = New StateList(Me)
            mTransitions = New TransList(Me)

            ' A new state counts as a root until StateList.Add links it to a parent.
            mLevel = 1
        End Sub

#End Region

        ''' <summary>
        ''' Ereignis auswerten
        ''' </summary>
        ''' <param name="EventID">EreignisId </param>
        ''' <param name="Args">Übergabewert</param>
        Friend Function Dispatch(ByVal EventID As Integer, ByVal Args As Object()) As TransResult
            ' This state's own transitions are searched first, then its parents' in turn.
            Return Dispatch(Me, EventID, Args)
        End Function

        ''' <summary>
        ''' Origin stays the state that first received the event, so a targetless transition found
        ''' in an ancestor still reports Origin as the handling state.
        ''' </summary>
        Private Function Dispatch(ByVal Origin As State, ByVal EventID As Integer, ByVal Args As Object()) As TransResult
            Dim R As TransResult = State.NotTriggerdResult

            ' The TransList indexer yields Nothing for an event id without transitions, hence this
            ' check before the loop.
            If (mTransitions(EventID) IsNot Nothing) Then
                ' Transitions for the same event are tried in the order they were added; the first
                ' whose guard passes fires, and the rest are skipped.
                For Each T As Trans In mTransitions(EventID)
                    R = T.Trigger(Origin, Args)
                    If (R.HasTriggered) Then Exit For
                Next
            End If

            ' An event that none of them handles goes on to the parent state, with the same Origin. If
            ' none fired up to the root, R reports HasTriggered False.
            If (Not R.HasTriggered AndAlso mParentState IsNot Nothing) Then R = mParentState.Dispatch(Origin, EventID, Args)
            Return R
        End Function

        ''' <summary>
        ''' Zustandseintritt
        ''' </summary>
        Friend Sub Entry()
            ' Called from Enter, so the log line precedes the entry handler of each state on the
            ' start-state chain.
            EvriVia.Logging.Log.WriteDebug(Me, "Eintritt " & ToString)

            ' Eintrittsroutine ausführen
            If (mEntryHandler IsNot Nothing) Then mEntryHandler()
        End Sub

        ''' <summary>
        ''' Zustandsaustritt
        ''' </summary>
        Friend Sub [Exit]()
            EvriVia.Logging.Log.WriteDebug(Me, "Exit " & ToString)
            ' Austrittsroutine ausführen
            If (mExitHandler IsNot Nothing) Then mExitHandler()


        End Sub

        ''' <summary>
        ''' Initialisert die Statemachine
        ''' </summary>
        Friend Function Enter() As State
            ' Example: if A has start state B and B has start state C, A.Enter runs the entry
            ' handlers of A, B and C in that order and returns C.
            Dim HandlingState As State = Me

            ' Eintrittsroutine ausführen
            Entry()

            ' Starstate initial anspringen
            If (mStartState IsNot Nothing) Then HandlingState = mStartState.Enter()
            Return HandlingState
        End Function

#End Region

#Region "Public High Level"

        Public Sub New(ByVal StateID As Integer)
            Me.New(StateID, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal StateId As Integer, ByVal EntryHandler As State.EntryHandler)
            Me.New(StateId, EntryHandler, Nothing)
        End Sub

        Public Sub New(ByVal StateId As Integer, ByVal ExitHandler As State.ExitHandler)
            Me.New(StateId, Nothing, ExitHandler)
        End Sub

        ''' <summary>
        ''' The three shorter constructors end here; InitState then sets the id, creates the child
        ''' and transition lists and starts at level 1.
        ''' </summary>
        Public Sub New(ByVal StateId As Integer, ByVal EntryHandler As State.EntryHandler, ByVal ExitHandler As State.ExitHandler)
            mEntryHandler = EntryHandler
            mExitHandler = ExitHandler

            InitState(StateId)
            EvriVia.Logging.Log.WriteDebug(Me, Me.ToString & " angelegt")
        End Sub

#End Region

    End Class

End Namespace
