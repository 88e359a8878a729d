' Holds the outcome of dispatching one event: whether a transition fired, the state that will
' handle the next events, and any error. StateMachine reads NewState only when HasTriggered is
' True.
Namespace StateMachine

    ''' <summary>
    ''' status eines Zustandes
    ''' </summary>
    Public Class TransResult

        Private mHasTriggered As Boolean
        Private mNewState As State
        Private mError As Exception = Nothing

        Public ReadOnly Property HasTriggered() As Boolean
            Get
                Return mHasTriggered
            End Get
        End Property

        ''' <summary>
        ''' Nothing in the not-triggered result. After a firing it is the target's innermost start
        ''' state, the source itself, or for an internal transition the state that received the
        ''' event.
        ''' </summary>
        Public ReadOnly Property NewState() As State
            Get
                Return mNewState
            End Get
        End Property

        Public ReadOnly Property [Error]() As Exception
            Get
                Return mError
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim RetVal As String = "Triggered: " & mHasTriggered.ToString

            ' Example: "Triggered: True, NewState: State ID: 4, Error: Nothing".
            If (mNewState Is Nothing) Then
                RetVal = RetVal & ", NewState: Nothing"
            Else
                RetVal = RetVal & ", NewState: " & mNewState.ToString
            End If

            If (mError Is Nothing) Then
                RetVal = RetVal & ", Error: Nothing"
            Else
                RetVal = RetVal & ", Error: " & mError.Message
            End If

            Return RetVal
        End Function

#Region "High Level"

        Public Sub New(ByVal HasTriggered As Boolean, ByVal NewState As State, ByVal [Error] As Exception)
            mHasTriggered = HasTriggered
            mNewState = NewState
            mError = [Error]
        End Sub
#End Region

    End Class

End Namespace
