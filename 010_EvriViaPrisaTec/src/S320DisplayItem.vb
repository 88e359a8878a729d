''' <summary>
''' Base for picture-drawn panel items: it paints a single Image at the top-left corner and resizes
''' the control to that image whenever a different Image is set. Changing DisplayStyle calls the
''' overridable OnDisplayStyleChanged hook, where derived items choose their Small or Large image,
''' and then repaints. Margin, Padding, the background image properties and the Size setter are
''' shadowed, so outside code and the designer can read them but not change them.
''' </summary>
Friend MustInherit Class S320DisplayItem
    Inherits UserControl

    Private mDisplayStyle As S320DisplayStyle
    Private mImage As Image
    Private mFullImage As Boolean

    <ComponentModel.Category("Appearance")> _
    <ComponentModel.DefaultValue(GetType(S320DisplayStyle), "Large")> _
    <ComponentModel.Description("Determines the style of the item")> _
    Public Property DisplayStyle() As S320DisplayStyle
        Get
        Return mDisplayStyle
        End Get
        Set(ByVal value As S320DisplayStyle)
            If value <> mDisplayStyle Then
                mDisplayStyle = value
                OnDisplayStyleChanged(New System.EventArgs)
                Invalidate()
            End If
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Image() As Image
        Get
            Return mImage
        End Get
        Protected Set(ByVal value As Image)
            If value IsNot mImage Then
                ' Size is taken from the new image before the image is stored, so the control
                ' matches its picture. Only a different reference triggers the resize and repaint.
                Size = value.Size
                mImage = value
                Invalidate()
            End If
        End Set
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Shadows ReadOnly Property BackgroundImage() As Image
        Get
            Return MyBase.BackgroundImage
        End Get
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Shadows ReadOnly Property BackgroundImageLayout() As ImageLayout
        Get
            Return MyBase.BackgroundImageLayout
        End Get
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Shadows Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Protected Set(ByVal value As Size)
            MyBase.Size = value
        End Set
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
     <ComponentModel.Browsable(False)> _
    Public Shadows ReadOnly Property Margin() As Padding
        Get
            Return MyBase.Margin
        End Get
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <ComponentModel.Browsable(False)> _
    Public Shadows ReadOnly Property Padding() As Padding
        Get
            Return MyBase.Padding
        End Get
    End Property

    ''' <summary>
    ''' Empty hook, called after mDisplayStyle is updated and before Invalidate, so overrides
    ''' already see the new style.
    ''' </summary>
    Protected Overridable Sub OnDisplayStyleChanged(ByVal E As EventArgs)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' With FullImage set, the image is taken to cover the whole control, so the clear to
        ' BackColor is skipped.
        If Not mFullImage Then
            e.Graphics.Clear(BackColor)
        End If
        If Not Image Is Nothing Then
            e.Graphics.DrawImage(Image, 0, 0, Image.Width, Image.Height)
        End If
    End Sub

    Public Sub New(Optional ByVal FullImage As Boolean = False)
        MyBase.New()
        mDisplayStyle = S320DisplayStyle.Large
        MyBase.Margin = New Padding(0)
        MyBase.Padding = New Padding(0)
        mFullImage = FullImage
        ' Together these three styles make all drawing happen in OnPaint through an off-screen
        ' buffer, which avoids flicker.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
    End Sub
End Class
