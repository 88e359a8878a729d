Imports EvriVia.Logging

Namespace StateMachine

    Public MustInherit Class StateMachine

#Region " Data "

        ''' <summary>
        ''' Shared by all machines and only read in the log lines of Dispatch.
        ''' </summary>
        Public Shared EvId As Integer = 0

        Private Class StateMachineEvent
            Private mEventId As Integer
            Private mArgs As Object()

            Public Sub New(ByVal EventId As Integer, ByVal Args As Object())
                mEventId = EventId
                mArgs = Args
            End Sub

            Public ReadOnly Property Args() As Object()
                Get
                    Return mArgs
                End Get
            End Property

            Public ReadOnly Property EventId() As Integer
                Get
                    Return mEventId
                End Get
            End Property

        End Class

        Private mInitialized As Boolean = False
        ''' <summary>
        ''' This is the innermost active state, and Nothing until InitStateMachine.
        ''' </summary>
        Protected mCurrState As State = Nothing
        Private mActionResult As Object() = Nothing
        Private mEventQueue As Queue(Of StateMachineEvent) = New Queue(Of StateMachineEvent)
#End Region

#Region " Public "

#Region " Events "
        ''' <summary>
        ''' Wird ausgelöst, wenn eine Transition abgeschlossen ist
        ''' </summary>
        Public Event TransDone As TransDoneEventArgs.TransDoneDelegate
#End Region

#Region " Properties "
        ''' <summary>
        ''' Aktuelle ID des Zustandes
        ''' </summary>
        Public ReadOnly Property CurrStateId As Integer
            Get
                ' InitStateMachine must have run; before that mCurrState is Nothing.
                EvriVia.Core.Debug.Assert(mInitialized, "")
                Return mCurrState.Id
            End Get
        End Property

        ''' <summary>
        ''' Enthält Werte nachdem die Run-To-Completion Berechnung abgeschlossen wurde, sonst Null
        ''' </summary>
        Public Property ActionResult() As Object()
            Get
                Return mActionResult
            End Get

            Set(ByVal Value As Object())
                mActionResult = Value
            End Set
        End Property

#End Region

        Public Sub New()
        End Sub

#End Region

#Region "private/internal"
        Protected ReadOnly Property IsInitialized() As Boolean
            Get
                Return mInitialized
            End Get
        End Property

        ''' <summary>
        ''' Wird ausgelöst wenn eine Transition abgeschlossen wird
        ''' </summary>
        ''' <param name="E">Argumente</param>
        Protected Overridable Sub OnTransDone(ByVal E As TransDoneEventArgs)
            RaiseEvent TransDone(Me, E)
        End Sub

        ''' <summary>
        ''' initialisiert die State Machine
        ''' </summary>
        ''' <param name="StartState">Anfangszustand, von dem die Transition startet </param>
        Protected Sub InitStateMachine(ByVal StartState As State)
            If (StartState Is Nothing) Then Throw New ArgumentNullException("StartState darf nicht Nothing sein!")
            ' A machine can be initialized only once.
            If (IsInitialized) Then Throw New InvalidOperationException("Die StateMachine wurde schon initialisiert!")

            ' The flag is set before Enter, so entry handlers may call Send. They must not call
            ' Execute(EventId, Args), because mCurrState is still Nothing until Enter returns.
            mInitialized = True
            ' The current state becomes the innermost start state below StartState.
            mCurrState = StartState.Enter()
        End Sub

        ''' <summary>
        ''' Ereignis an die State Machine weiterleiten und auswerten
        ''' </summary>
        ''' <param name="EventId">Eindeutige ID des Ereignisses </param>
        ''' <param name="Args">Parameter </param>
        Public Overridable Function Execute(ByVal EventId As Integer, ByVal Args As Object()) As TransResult
            ' This dispatches at once, bypassing the queue and the initialization check;
            ' InitStateMachine must have run first.
            Dim E As StateMachineEvent = New StateMachineEvent(EventId, Args)
            Return Dispatch(E)
        End Function

        ''' <summary>
        ''' Bearbeitet die Ereignisse in der Warteschlange
        ''' </summary>
        Public Sub Execute()
            Dim NextEvent As StateMachineEvent = Nothing

            ' Events sent while the queue is being processed are also handled here in FIFO order,
            ' until the queue is empty.
            While (mEventQueue.Count > 0)

                NextEvent = mEventQueue.Dequeue
                Dispatch(NextEvent)
            End While
        End Sub

        ''' <summary>
        ''' Ereignis in Warteschlange legen.
        ''' </summary>
        ''' <param name="EventId">Eindeutige ID des Ereignisses </param>
        ''' <param name="Args">Parameter </param>
        Public Overridable Sub Send(ByVal EventId As Integer, ByVal Args As Object())
            ' Send only queues; nothing is dispatched until Execute() is called.
            If (Not IsInitialized) Then Throw New InvalidOperationException("Die State Machine ist noch nicht initialisiert")

            mEventQueue.Enqueue(New StateMachineEvent(EventId, Args))
            EvriVia.Logging.Log.WriteDebug(Me, "Event Id: " & EventId & " hinzugefügt")

        End Sub

        Private Function Dispatch(ByVal E As StateMachineEvent) As TransResult
            Dim R As TransResult
            Dim EvResult As TransDoneEventArgs

            ' Args must not be Nothing, since its Length is read here.
            EvriVia.Logging.Log.WriteDebug(Me, "[" & EvId & "] Dispatch EventId: " & E.EventId & ", Args.Length: " & E.Args.Length)
            ' It is cleared per event, so TransDone only reports values that actions store through
            ' ActionResult during this event.
            mActionResult = Nothing

            ' Transitionen auswerten
            R = mCurrState.Dispatch(E.EventId, E.Args)
            ' When no transition fires, mCurrState stays and TransDone is not raised. An internal
            ' transition returns the current state as NewState.
            If (R.HasTriggered) Then
                ' Zustand gewechselt.
                mCurrState = R.NewState

                ' Eventuell Transitions-Event ausloesen
                EvResult = New TransDoneEventArgs(mCurrState.Id, E.EventId, mActionResult, R.Error)
                ' The event is raised synchronously after mCurrState is updated, so handlers see
                ' the new state.
                OnTransDone(EvResult)

            End If

            EvriVia.Logging.Log.WriteDebug(Me, "[" & EvId & "] Done " & R.ToString)

            Return R
        End Function


#End Region

    End Class
End Namespace
