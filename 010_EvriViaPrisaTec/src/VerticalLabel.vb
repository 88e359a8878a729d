Imports System.ComponentModel

Public Class VerticalLabel
    Inherits Control

#Region " --- Component Designer-generated code"

    ' Required by the Control Designer 
    Private Components As Container

    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (Components Is Nothing) Then
                Components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

#End Region

    ' Expose Text Property in Designer
    Private mLabelText As String
    <Category("Appearance") _
      , Description("The text associated with the control") _
      , DefaultValue("")> _
    Public Overrides Property Text() As String
        Get
            Return mLabelText
        End Get
        Set(ByVal Value As String)
            mLabelText = Value
            Me.Invalidate()
        End Set
    End Property

    ' TextAlign Property
    Private mLabelTextAlign As ContentAlignment = ContentAlignment.TopLeft
    <Category("Appearance") _
    , Description("Determines the position of the text within the label") _
      , DefaultValue(GetType(System.Drawing.ContentAlignment), "TopLeft")> _
    Public Property TextAlign() As ContentAlignment
        Get
            Return mLabelTextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            mLabelTextAlign = Value
            Me.Invalidate()
        End Set
    End Property

    ' We need to add an Initial Size for the control, as by default, AutoScaling is On
    ' and the designer will attempt to autoscale the control to show all the control content
    ' in our case, none.  Also, the little control was tiny!
    Private Function ShouldSerializeSize() As Boolean
        ' Size goes into designer code only when it differs from the 24 by 100 set in ResetSize;
        ' both places must keep the same numbers.
        If Size.Width = 24 AndAlso Size.Height = 100 _
        Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub ResetSize()
        Me.Size = New Size(24, 100)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        'sets control width and height
        Dim mControlWidth As Single = Size.Width
        Dim mControlHeight As Single = Size.Height
        Dim mSolidBrush As SolidBrush = New SolidBrush(Me.ForeColor) 'sets SolidBrush color = forecolor of label
        Dim mStringSize As SizeF
        Dim mLeft As Single = 0.0
        Dim mTop As Single = 0.0

        ' Moving the origin to the bottom-left and rotating 270 degrees makes x run up along the
        ' height and y run right across the width, so left/right alignment uses Height and
        ' top/bottom uses Width.
        e.Graphics.TranslateTransform(mLeft, mControlHeight)
        e.Graphics.RotateTransform(270)

        ' Measure String.
        mStringSize = e.Graphics.MeasureString(mLabelText, Me.Font)
        mLeft = 0.0          'default Left alignment
        mTop = 0.0          'default Top alignment

        ' Align text Center = Vertical Center (for Rotate 270)
        If mLabelTextAlign = ContentAlignment.BottomCenter Or mLabelTextAlign = ContentAlignment.MiddleCenter Or mLabelTextAlign = ContentAlignment.TopCenter Then
            ' With height 100 and text width 40 the text starts 30 up from the bottom.
            mLeft = (Size.Height - mStringSize.Width) / 2
        End If

        ' Align text Right
        If mLabelTextAlign = ContentAlignment.BottomRight Or mLabelTextAlign = ContentAlignment.MiddleRight Or mLabelTextAlign = ContentAlignment.TopRight Then
            ' Text longer than the height gets a negative offset and its start is cut off below
            ' the bottom edge.
            mLeft = Size.Height - mStringSize.Width
        End If

        ' Align text Middle = Horizontal Center (for Rotate 270)
        If mLabelTextAlign = ContentAlignment.MiddleLeft Or mLabelTextAlign = ContentAlignment.MiddleCenter Or mLabelTextAlign = ContentAlignment.MiddleRight Then
            ' With width 24 and text height 14 the text sits 5 in from the left.
            mTop = (Size.Width - mStringSize.Height) / 2
        End If

        ' Align text to Bottom
        If mLabelTextAlign = ContentAlignment.BottomLeft Or mLabelTextAlign = ContentAlignment.BottomCenter Or mLabelTextAlign = ContentAlignment.BottomRight Then
            mTop = Size.Width - mStringSize.Height
        End If

        ' Draw String.
        e.Graphics.DrawString(mLabelText, Me.Font, mSolidBrush, mLeft, mTop)
        mSolidBrush.Dispose()
    End Sub 'OnPaint()

    ' Must Invalidate the Control on resize to refresh and not duplicate strings when larger
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate()
    End Sub

    ' Constructor
    Public Sub New()
        MyBase.New()
        ' Sets the size that ShouldSerializeSize treats as the default.
        ResetSize()
    End Sub
End Class
