' Represents one transition of the state machine, registered on a source state through
' TransList.Add under an event id. When the source or one of its descendants receives that event,
' State.Dispatch calls Trigger. Trigger first asks the optional guard and then runs the action
' list. Without a target the transition is internal and the machine stays in the state that got
' the event. With the source as its own target only the actions run. Otherwise the source's exit
' handler, the actions and the target's entry chain run in that order. Trigger returns a
' TransResult naming the state that handles the next events.
Imports EvriVia.Logging

Namespace StateMachine

    Public Class Trans

    
#Region "Data"
        ''' <summary>
        ''' Shared result for a guard that rejects: HasTriggered False, with no state and no error.
        ''' </summary>
        Private Shared ReadOnly NotTriggeredResult As TransResult = New TransResult(False, Nothing, Nothing)

        Private mSource As State = Nothing
        ''' <summary>
        ''' Nothing makes the transition internal: actions run but the state does not change.
        ''' </summary>
        Private mTarget As State = Nothing
        Private mValidCheck As State.ValidCheckHandler = Nothing
        Private mActions As New ActionList

        Private ResultException As Exception = Nothing

#End Region

#Region "public"
        ''' <summary>
        ''' Startzustand <br/>
        ''' wird vom StateMachine bearbeitet, sollte nicht manuel verändert werden
        ''' </summary>
        Public Property Source() As State
            Get
                Return mSource
            End Get

            Set(ByVal Value As State)
                ' TransList.Add sets this to its owner and accepts a transition only while Source
                ' is still Nothing.
                mSource = Value
            End Set
        End Property

        ''' <summary>
        ''' gibt die Auswerte-Funktion zurück
        ''' </summary>

        Public ReadOnly Property ValidCheck() As State.ValidCheckHandler
            Get
                Return mValidCheck
            End Get
        End Property

        ''' <summary>
        ''' Endzustand
        ''' </summary>
        Public Property Target() As State
            Get
                Return mTarget
            End Get

            Set(ByVal Value As State)
                mTarget = Value
            End Set

        End Property

        Public ReadOnly Property Actions() As ActionList
            Get
                Return mActions
            End Get
        End Property

        ''' <summary>
        ''' Zeichenkette, wo die Transition den Start- und Endzustaden bezeichnet
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Example: a source with id 3 and no target gives "Transition Quelle: State ID: 3,
            ' Ziel: Nothing".
            Dim RetVal As String = "Transition"

            If (mSource IsNot Nothing) Then
                RetVal = RetVal & " Quelle: " & mSource.ToString
            Else
                RetVal = RetVal & " Quelle: Nothing"
            End If

            If (mTarget IsNot Nothing) Then
                RetVal = RetVal & ", Ziel: " & mTarget.ToString
            Else
                RetVal = RetVal & ", Ziel: Nothing"
            End If

            Return RetVal
        End Function

#End Region

#Region "internal/private"

        Friend Function Trigger(ByVal Origin As State, ByVal Args As Object()) As TransResult
            ' Internal transitions keep Origin, the state that received the event, as the state
            ' that handles the next events.
            Dim HandlingState As State = Origin

            ResultException = Nothing
            ' Testen, ob die Transition auch wirklich ausgelöst wird
            If (Not ShouldTrigger(Args)) Then Return NotTriggeredResult
            ' Aktionen durchführen
            If (mTarget Is Nothing) Then
                PerformActions(Args) ' interne transitions
            ElseIf (mSource Is mTarget) Then
                PerformActions(Args) ' externe transitions
                ' Self transition: no exit or entry handler runs, and the machine moves to the
                ' source even when the event arrived in a child.
                HandlingState = mTarget
            Else
                ' Only the source's exit handler runs here; if the event came from a descendant,
                ' that descendant's own exit handler is not called.
                mSource.Exit() ' Exit Aktion
                PerformActions(Args) ' Aktion
                ' Enter returns the innermost start state below the target, which becomes the new
                ' current state.
                HandlingState = mTarget.Enter() ' Erstes Child-Element des neuen Zustands wird aktiviert
            End If

            Return New TransResult(True, HandlingState, ResultException)
        End Function

        ''' <summary>
        ''' Auszuwertende Ereignisse
        ''' </summary>
        Private Function ShouldTrigger(ByVal Args As Object()) As Boolean
            Dim RetVal As Boolean = True

            ' Without a guard, every event with this id fires the transition.
            If (mValidCheck IsNot Nothing AndAlso Not mValidCheck(Args)) Then RetVal = False
            Return RetVal
        End Function

        Private Sub PerformActions(ByVal Args As Object())
            ResultException = Nothing
            EvriVia.Logging.Log.WriteDebug(Me, ToString() & ", Aktionen ausführen")
            ' An exception from an action stops the remaining actions and propagates out of
            ' Trigger; for an external transition the source's exit handler has already run by
            ' then.
            For Each Action As State.ActionHandler In mActions
                EvriVia.Logging.Log.WriteDebug(Me, "Aktion: " & Action.Method.ToString)
                Action(Args)
            Next
        End Sub

        ''' <summary>
        ''' Transition
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "High Level"

        Public Sub New(ByVal Target As State)
            Me.New(Target, Nothing)
        End Sub

        Public Sub New(ByVal ValidCheck As State.ValidCheckHandler)
            Me.New(Nothing, ValidCheck)
        End Sub

        Public Sub New(ByVal Target As State, ByVal ValidCheck As State.ValidCheckHandler)
            mValidCheck = ValidCheck
            mTarget = Target

            EvriVia.Logging.Log.WriteDebug(Me, "Neue Transition: " & ToString)
        End Sub

#End Region

    End Class

End Namespace
