' Carries the outcome of a completed transition: the id of the state now current, the id of the
' event that caused it, a result object and any error. The constructor fixes every value, and all
' four are exposed read-only.
Namespace StateMachine

    Public Class TransDoneEventArgs

#Region " Data "

        Private mStateId As Integer
        Private mEventId As Integer
        Private mResult As Object = Nothing
        Private mError As Exception = Nothing

#End Region

#Region " Public "

        ''' <summary>
        ''' Signature of StateMachine's TransDone event: the sender plus these arguments.
        ''' </summary>
        Public Delegate Sub TransDoneDelegate(ByVal Sender As Object, ByVal E As TransDoneEventArgs)

        Public Event TransDone(ByVal Sender As Object, ByVal E As TransDoneEventArgs)

#Region " Properties "
        Public ReadOnly Property StateId() As Integer
            Get
                Return mStateId
            End Get
        End Property

        Public ReadOnly Property [Event]() As Integer
            Get
                Return mEventId
            End Get
        End Property

        Public ReadOnly Property Result() As Object
            Get
                Return mResult
            End Get
        End Property

        Public ReadOnly Property [Error]() As Exception
            Get
                Return mError
            End Get
        End Property

#End Region

#End Region

#Region "high level"
        ''' <summary>
        ''' Shorthand for a transition that ended without an error, so Error is Nothing.
        ''' </summary>
        Public Sub New(ByVal StateID As Integer, ByVal EventID As Integer, ByVal Result As Object)
            Me.New(StateID, EventID, Result, Nothing)
        End Sub

        Public Sub New(ByVal StateId As Integer, ByVal [Event] As Integer, ByVal Result As Object, ByVal [Error] As Exception)
            mStateId = StateId
            mEventId = [Event]
            mResult = Result
            mError = [Error]
        End Sub
#End Region

    End Class

End Namespace
