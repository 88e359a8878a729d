''' <summary>
''' Shows a title, a value with its unit, and a colour-coded state. Each text setter stores its
''' field, copies it into a child box and calls Update so the box repaints at once. Value and Unit
''' both rebuild the value text as value, space, unit, so they can be set in either order: Value
''' "12.5" with Unit "V" shows "12.5 V", and an empty unit leaves a trailing space. Setting State
''' recolours the panel and both boxes: Ok is lime, Fail is red with white text, Idle is white and
''' Running is yellow. Clicks on the control or on any of its three child controls are raised again
''' as one shadowing Click event, with this control as sender.
''' </summary>
Public Class ValueDisplay
    Public Delegate Sub ClickDelegate(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Shadows Event Click(ByVal sender As Object, ByVal e As System.EventArgs)


    Private mState As States = States.Ok
    Private mTitle As String = ""
    Private mValue As String = ""
    Private mUnit As String = ""

    Public Enum States
        Ok
        Fail
        Idle
        Running
    End Enum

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

    Public Property Value() As String
        Get
            Return mValue
        End Get
        Set(ByVal value As String)
            mValue = value
            ValueBox.Text = mValue & " " & mUnit
            ValueBox.Update()
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return mUnit
        End Get
        Set(ByVal value As String)
            mUnit = value
            ValueBox.Text = mValue & " " & mUnit
            ValueBox.Update()
        End Set
    End Property

    Public Property State() As States
        Get
            Return mState
        End Get
        Set(ByVal value As States)
            mState = value
            Select Case mState
                Case States.Ok
                    TableLayoutPanel.BackColor = Color.Lime
                    TitleBox.BackColor = Color.Lime
                    ValueBox.BackColor = Color.Lime
                    TableLayoutPanel.ForeColor = Color.Black
                    TitleBox.ForeColor = Color.Black
                    ValueBox.ForeColor = Color.Black
                Case States.Fail
                    TableLayoutPanel.BackColor = Color.Red
                    TitleBox.BackColor = Color.Red
                    ValueBox.BackColor = Color.Red
                    TableLayoutPanel.ForeColor = Color.White
                    TitleBox.ForeColor = Color.White
                    ValueBox.ForeColor = Color.White
                Case States.Idle
                    TableLayoutPanel.BackColor = Color.White
                    TitleBox.BackColor = Color.White
                    ValueBox.BackColor = Color.White
                    TableLayoutPanel.ForeColor = Color.Black
                    TitleBox.ForeColor = Color.Black
                    ValueBox.ForeColor = Color.Black
                Case States.Running
                    TableLayoutPanel.BackColor = Color.Yellow
                    TitleBox.BackColor = Color.Yellow
                    ValueBox.BackColor = Color.Yellow
                    TableLayoutPanel.ForeColor = Color.Black
                    TitleBox.ForeColor = Color.Black
                    ValueBox.ForeColor = Color.Black
            End Select
        End Set
    End Property

    Private Sub ValueDisplay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click, TableLayoutPanel.Click, ValueBox.Click, TitleBox.Click
        RaiseEvent Click(Me, e)
    End Sub

End Class
