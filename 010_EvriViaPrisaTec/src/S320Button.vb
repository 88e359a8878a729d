''' <summary>
''' Two-state image button whose picture follows its state. DisplayImage picks index 0 or 1 from the
''' small or large bitmap pair, based on the inherited DisplayStyle and on whether the button is
''' pressed, locked or flagged by RemPressed. Each setter that can change that choice, and the
''' display-style hook, calls DisplayImage, so the shown picture stays in step. A State change also
''' walks up the parent chain to the nearest S320DisplayControl and asks it to raise its key-state
''' notification.
''' </summary>
Friend Class S320Button
    Inherits S320DisplayItem

    Public Enum ButtonState
        Normal = 0
        Pressed = 1
        Locked = 2
    End Enum

    Private mDisplayStyle As S320DisplayStyle
    Protected mSmallImages() As Bitmap
    Protected mLargeImages() As Bitmap
    Private mState As ButtonState
    Private mRemPressed As Boolean

    <ComponentModel.Browsable(False)> _
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property State() As ButtonState
        Get
        Return mState
        End Get
        Set(ByVal value As ButtonState)
            ' The equality check stops a repeated assignment from redrawing and from notifying the
            ' owning panel again.
            If mState <> value Then
                mState = value
                DisplayImage()
                RaiseKeyStateChanged()
            End If
        End Set
    End Property

    Public Property SmallImages() As Bitmap()
        Get
            Return mSmallImages
        End Get
        Set(ByVal value As Bitmap())
            ' The new array takes effect at once. DisplayImage reads elements 0 and 1 of it, so it
            ' needs at least two entries.
            mSmallImages = value
            DisplayImage()
        End Set
    End Property

    Public Property LargeImages() As Bitmap()
        Get
            Return mLargeImages
        End Get
        Set(ByVal value As Bitmap())
            mLargeImages = value
            DisplayImage()
        End Set
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property Owner() As S320DisplayControl
        Get
            ' Walks through every ancestor, not only the direct parent, so the button can sit
            ' inside nested containers. Returns Nothing when no S320DisplayControl encloses it.
            Dim c As Control = Me.Parent
            While Not c Is Nothing
                Dim o As S320DisplayControl = TryCast(c, S320DisplayControl)
                If Not o Is Nothing Then
                    Return o
                End If
                c = c.Parent
            End While
        Return Nothing
        End Get
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property IsPressed() As Boolean
        Get
        ' Locked counts as pressed just like Pressed, so both states show the image at index 1.
        Return State <> ButtonState.Normal
        End Get
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Property RemPressed() As Boolean
        Get
            Return mRemPressed
        End Get
        Set(ByVal value As Boolean)
            If value <> mRemPressed Then
                mRemPressed = value
                DisplayImage()
            End If
        End Set
    End Property

    Protected Overrides Sub OnDisplayStyleChanged(ByVal E As System.EventArgs)
        MyBase.OnDisplayStyleChanged(E)
        DisplayImage()
    End Sub

    Private Sub RaiseKeyStateChanged()
        Dim Panel As S320DisplayControl = Owner
        If Not Panel Is Nothing Then
            Panel.RaiseKeyStateChanged()
        End If
    End Sub

    Private Sub DisplayImage()
        Select Case DisplayStyle
            Case S320DisplayStyle.Small
                ' RemPressed is OR-ed with IsPressed, so a button in Normal state still shows its
                ' pressed image while RemPressed is True.
                If mRemPressed Or IsPressed Then
                    Image = mSmallImages(1)
                Else
                    Image = mSmallImages(0)
                End If
            Case S320DisplayStyle.Large
                If mRemPressed Or IsPressed Then
                    Image = mLargeImages(1)
                Else
                    Image = mLargeImages(0)
                End If
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        mDisplayStyle = S320DisplayStyle.Large
        ' Two-slot arrays of Nothing let DisplayImage index 0 and 1 before any real images are
        ' assigned.
        mSmallImages = New Bitmap() {Nothing, Nothing}
        mLargeImages = New Bitmap() {Nothing, Nothing}
        mState = ButtonState.Normal
        mRemPressed = False
        DisplayImage()
    End Sub
End Class
