''' <summary>
''' Seven-segment digit that shows one of 256 precomposed bitmaps, one for each 8-bit segment code.
''' The shared constructor builds both the small and the large tables once for the whole class,
''' drawing each lit segment's picture over a background bitmap. Setting Code masks it to a byte and
''' swaps in the matching table entry for the current DisplayStyle.
''' </summary>
Friend Class SevenSegmentDigit
    Inherits DisplayDigit
    Shared SmallImages(255) As Bitmap
    Shared LargeImages(255) As Bitmap

    Shared Sub New()
        Dim G As Graphics
        Dim G2 As Graphics
        For I As Integer = 0 To 255
            SmallImages(I) = New Bitmap(My.Resources.small_ss_bg)
            LargeImages(I) = New Bitmap(My.Resources.large_ss_bg)
            G = G.FromImage(SmallImages(I))
            G2 = G2.FromImage(LargeImages(I))
            ' Each bit selects one overlay: 1 g, 2 f, 4 e, 8 d, 16 c, 32 b, 64 a, 128 dp. For
            ' example, code 126 (2+4+8+16+32+64) lights a through f but not g or dp.
            If (I And 1) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_g), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_g), 0, 0)
            End If
            If (I And 2) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_f), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_f), 0, 0)
            End If
            If (I And 4) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_e), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_e), 0, 0)
            End If
            If (I And 8) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_d), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_d), 0, 0)
            End If
            If (I And 16) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_c), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_c), 0, 0)
            End If
            If (I And 32) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_b), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_b), 0, 0)
            End If
            If (I And 64) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_a), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_a), 0, 0)
            End If
            If (I And 128) <> 0 Then
                G.DrawImageUnscaled(New Bitmap(My.Resources.small_ss_dp), 0, 0)
                G2.DrawImageUnscaled(New Bitmap(My.Resources.large_ss_dp), 0, 0)
            End If
            G.Dispose()
            G2.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Starts at -1 so the constructor's Code = 0 counts as a change and sets the first image.
    ''' </summary>
    Private mCode As Integer = -1

    <System.ComponentModel.DefaultValue(0)> _
    Public Overrides Property Code() As Integer
        Get
            Return mCode
        End Get
        Set(ByVal value As Integer)
            ' Keeps only the low byte so the value always indexes the 0 to 255 tables; for
            ' example, 511 becomes 255.
            value = value And &HFF
            If mCode <> value Then
                mCode = value
                DisplayImage()
            End If
        End Set
    End Property

    Private Sub DisplayImage()
        Select Case DisplayStyle
            Case S320DisplayStyle.Small
                Image = SmallImages(Code)
            Case S320DisplayStyle.Large
                Image = LargeImages(Code)
        End Select
    End Sub

    Protected Overrides Sub OnDisplayStyleChanged(ByVal E As EventArgs)
        MyBase.OnDisplayStyleChanged(E)
        DisplayImage()
    End Sub

    Public Sub New()
        MyBase.New()
        Code = 0
    End Sub
End Class
