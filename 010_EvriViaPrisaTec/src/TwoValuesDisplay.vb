''' <summary>
''' Control that shows a title above two value/unit readouts, each coloured by its own status, plus
''' a title and frame colour that sums up both. The value and unit setters rebuild the box text as
''' value, a space, then unit, and force an immediate repaint. SetState stores both statuses,
''' colours each box, then combines them to colour the title and the surrounding table. Clicks on
''' the table or on any of its three boxes come out as one Click event.
''' </summary>
Public Class TwoValuesDisplay

    ''' <summary>
    ''' The values are distinct bits, so SetState can OR two of them together and test each one with
    ''' And.
    ''' </summary>
    Public Enum States As Integer
        Idle = 1
        Working = 2
        Ok = 4
        Fail = 8
    End Enum
    ''' <summary>
    ''' Both statuses report Ok until SetState is called, and the box colours change only inside
    ''' SetState.
    ''' </summary>
    Private mTopState As States = States.Ok
    Private mBottomState As States = States.Ok
    Private mTitle As String = ""
    Private mTopValue As String = ""
    Private mTopUnit As String = ""
    Private mBottomValue As String = ""
    Private mBottomUnit As String = ""

    Public Delegate Sub ClickDelegate(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Event Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
            TitleBox.Text = mTitle
            TitleBox.Update()
        End Set
    End Property

    Public Property TopValue() As String
        Get
            Return mTopValue
        End Get
        Set(ByVal value As String)
            mTopValue = value
            ' The value setter and the unit setter both rebuild the same text, so either can be
            ' set first. An empty unit leaves a trailing space.
            TopValueBox.Text = mTopValue + " " + mTopUnit
            ' Update repaints the box at once instead of waiting for the next paint message.
            TopValueBox.Update()
        End Set
    End Property

    Public Property BottomValue() As String
        Get
            Return mBottomValue
        End Get
        Set(ByVal value As String)
            mBottomValue = value
            BottomValueBox.Text = mBottomValue + " " + mBottomUnit
            BottomValueBox.Update()
        End Set
    End Property

    Public Property TopUnit() As String
        Get
            Return mTopUnit
        End Get
        Set(ByVal value As String)
            mTopUnit = value
            TopValueBox.Text = mTopValue + " " + mTopUnit
            TopValueBox.Update()
        End Set
    End Property

    Public Property BottomUnit() As String
        Get
            Return mBottomUnit
        End Get
        Set(ByVal value As String)
            mBottomUnit = value
            BottomValueBox.Text = mBottomValue + " " + mBottomUnit
            BottomValueBox.Update()
        End Set
    End Property

    Public ReadOnly Property TopState() As States
        Get
            Return mTopState
        End Get
    End Property

    Public ReadOnly Property BottomState() As States
        Get
            Return mBottomState
        End Get
    End Property

    Public Sub SetState(ByVal Top As States, ByVal Bottom As States)
        Dim All As Integer
        mTopState = Top
        mBottomState = Bottom

        Select Case mTopState
            Case States.Ok
                TopValueBox.BackColor = Color.Lime
                TopValueBox.ForeColor = Color.Black
            Case States.Fail
                TopValueBox.BackColor = Color.Red
                TopValueBox.ForeColor = Color.White
            Case States.Idle
                TopValueBox.BackColor = Color.White
                TopValueBox.ForeColor = Color.Black
            Case States.Working
                TopValueBox.BackColor = Color.Yellow
                TopValueBox.ForeColor = Color.Black
        End Select

        Select Case mBottomState
            Case States.Ok
                BottomValueBox.BackColor = Color.Lime
                BottomValueBox.ForeColor = Color.Black
            Case States.Fail
                BottomValueBox.BackColor = Color.Red
                BottomValueBox.ForeColor = Color.White
            Case States.Idle
                BottomValueBox.BackColor = Color.White
                BottomValueBox.ForeColor = Color.Black
            Case States.Working
                BottomValueBox.BackColor = Color.Yellow
                BottomValueBox.ForeColor = Color.Black
        End Select

        ' The OR keeps the bits of both statuses, and the tests run in the order Fail, Ok,
        ' Working, Idle. For example, Top Working (2) and Bottom Idle (1) give 3, which has
        ' neither the 8 nor the 4 bit, so the title turns yellow. Top Ok (4) and Bottom Fail (8)
        ' give 12, which turns red.
        All = mTopState Or mBottomState
        ' The Integer result is non-zero exactly when that bit is set, and VB converts a non-zero
        ' value to True for the If.
        If All And States.Fail Then
            TitleBox.BackColor = Color.Red
            TitleBox.ForeColor = Color.White
            TableLayoutPanel.BackColor = Color.Red
        ElseIf All And States.Ok Then
            TitleBox.BackColor = Color.Lime
            TitleBox.ForeColor = Color.Black
            TableLayoutPanel.BackColor = Color.Lime
        ElseIf All And States.Working Then
            TitleBox.BackColor = Color.Yellow
            TitleBox.ForeColor = Color.Black
            TableLayoutPanel.BackColor = Color.Yellow
        ElseIf All And States.Idle Then
            TitleBox.BackColor = Color.White
            TitleBox.ForeColor = Color.Black
            TableLayoutPanel.BackColor = Color.White
        End If

    End Sub

    Private Sub TwoValuesDisplay_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TableLayoutPanel.MouseClick, BottomValueBox.MouseClick, TitleBox.MouseClick, TopValueBox.MouseClick
        ' Passes Me rather than the child control as sender, so handlers see the whole display
        ' whichever part was clicked.
        RaiseEvent Click(Me, e)
    End Sub
End Class
