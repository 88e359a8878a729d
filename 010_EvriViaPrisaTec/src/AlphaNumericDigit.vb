Imports System.ComponentModel

''' <summary>
''' One character cell that shows a glyph image picked by its 7-bit code and the current display
''' style. Every cell shares the same glyph bitmaps, so the Image a cell holds is an array
''' element that other cells may be showing too. It must not be disposed or changed through one
''' cell.
''' </summary>
Friend Class AlphaNumericDigit
    Inherits DisplayDigit

    ''' <summary>
    ''' Indexed by character code: element n is the glyph for code n, from 0 through 127, so the
    ''' entries must stay in the order of their resource suffixes. Exactly 128 entries are
    ''' needed because Code is masked to 7 bits and used directly as the index. The array is
    ''' built once for the type, not once per cell.
    ''' </summary>
    Private Shared SmallImages() As Bitmap = New Bitmap() { _
        New Bitmap(My.Resources.small_an_00), _
        New Bitmap(My.Resources.small_an_01), _
        New Bitmap(My.Resources.small_an_02), _
        New Bitmap(My.Resources.small_an_03), _
        New Bitmap(My.Resources.small_an_04), _
        New Bitmap(My.Resources.small_an_05), _
        New Bitmap(My.Resources.small_an_06), _
        New Bitmap(My.Resources.small_an_07), _
        New Bitmap(My.Resources.small_an_08), _
        New Bitmap(My.Resources.small_an_09), _
        New Bitmap(My.Resources.small_an_0a), _
        New Bitmap(My.Resources.small_an_0b), _
        New Bitmap(My.Resources.small_an_0c), _
        New Bitmap(My.Resources.small_an_0d), _
        New Bitmap(My.Resources.small_an_0e), _
        New Bitmap(My.Resources.small_an_0f), _
        New Bitmap(My.Resources.small_an_10), _
        New Bitmap(My.Resources.small_an_11), _
        New Bitmap(My.Resources.small_an_12), _
        New Bitmap(My.Resources.small_an_13), _
        New Bitmap(My.Resources.small_an_14), _
        New Bitmap(My.Resources.small_an_15), _
        New Bitmap(My.Resources.small_an_16), _
        New Bitmap(My.Resources.small_an_17), _
        New Bitmap(My.Resources.small_an_18), _
        New Bitmap(My.Resources.small_an_19), _
        New Bitmap(My.Resources.small_an_1a), _
        New Bitmap(My.Resources.small_an_1b), _
        New Bitmap(My.Resources.small_an_1c), _
        New Bitmap(My.Resources.small_an_1d), _
        New Bitmap(My.Resources.small_an_1e), _
        New Bitmap(My.Resources.small_an_1f), _
        New Bitmap(My.Resources.small_an_20), _
        New Bitmap(My.Resources.small_an_21), _
        New Bitmap(My.Resources.small_an_22), _
        New Bitmap(My.Resources.small_an_23), _
        New Bitmap(My.Resources.small_an_24), _
        New Bitmap(My.Resources.small_an_25), _
        New Bitmap(My.Resources.small_an_26), _
        New Bitmap(My.Resources.small_an_27), _
        New Bitmap(My.Resources.small_an_28), _
        New Bitmap(My.Resources.small_an_29), _
        New Bitmap(My.Resources.small_an_2a), _
        New Bitmap(My.Resources.small_an_2b), _
        New Bitmap(My.Resources.small_an_2c), _
        New Bitmap(My.Resources.small_an_2d), _
        New Bitmap(My.Resources.small_an_2e), _
        New Bitmap(My.Resources.small_an_2f), _
        New Bitmap(My.Resources.small_an_30), _
        New Bitmap(My.Resources.small_an_31), _
        New Bitmap(My.Resources.small_an_32), _
        New Bitmap(My.Resources.small_an_33), _
        New Bitmap(My.Resources.small_an_34), _
        New Bitmap(My.Resources.small_an_35), _
        New Bitmap(My.Resources.small_an_36), _
        New Bitmap(My.Resources.small_an_37), _
        New Bitmap(My.Resources.small_an_38), _
        New Bitmap(My.Resources.small_an_39), _
        New Bitmap(My.Resources.small_an_3a), _
        New Bitmap(My.Resources.small_an_3b), _
        New Bitmap(My.Resources.small_an_3c), _
        New Bitmap(My.Resources.small_an_3d), _
        New Bitmap(My.Resources.small_an_3e), _
        New Bitmap(My.Resources.small_an_3f), _
        New Bitmap(My.Resources.small_an_40), _
        New Bitmap(My.Resources.small_an_41), _
        New Bitmap(My.Resources.small_an_42), _
        New Bitmap(My.Resources.small_an_43), _
        New Bitmap(My.Resources.small_an_44), _
        New Bitmap(My.Resources.small_an_45), _
        New Bitmap(My.Resources.small_an_46), _
        New Bitmap(My.Resources.small_an_47), _
        New Bitmap(My.Resources.small_an_48), _
        New Bitmap(My.Resources.small_an_49), _
        New Bitmap(My.Resources.small_an_4a), _
        New Bitmap(My.Resources.small_an_4b), _
        New Bitmap(My.Resources.small_an_4c), _
        New Bitmap(My.Resources.small_an_4d), _
        New Bitmap(My.Resources.small_an_4e), _
        New Bitmap(My.Resources.small_an_4f), _
        New Bitmap(My.Resources.small_an_50), _
        New Bitmap(My.Resources.small_an_51), _
        New Bitmap(My.Resources.small_an_52), _
        New Bitmap(My.Resources.small_an_53), _
        New Bitmap(My.Resources.small_an_54), _
        New Bitmap(My.Resources.small_an_55), _
        New Bitmap(My.Resources.small_an_56), _
        New Bitmap(My.Resources.small_an_57), _
        New Bitmap(My.Resources.small_an_58), _
        New Bitmap(My.Resources.small_an_59), _
        New Bitmap(My.Resources.small_an_5a), _
        New Bitmap(My.Resources.small_an_5b), _
        New Bitmap(My.Resources.small_an_5c), _
        New Bitmap(My.Resources.small_an_5d), _
        New Bitmap(My.Resources.small_an_5e), _
        New Bitmap(My.Resources.small_an_5f), _
        New Bitmap(My.Resources.small_an_60), _
        New Bitmap(My.Resources.small_an_61), _
        New Bitmap(My.Resources.small_an_62), _
        New Bitmap(My.Resources.small_an_63), _
        New Bitmap(My.Resources.small_an_64), _
        New Bitmap(My.Resources.small_an_65), _
        New Bitmap(My.Resources.small_an_66), _
        New Bitmap(My.Resources.small_an_67), _
        New Bitmap(My.Resources.small_an_68), _
        New Bitmap(My.Resources.small_an_69), _
        New Bitmap(My.Resources.small_an_6a), _
        New Bitmap(My.Resources.small_an_6b), _
        New Bitmap(My.Resources.small_an_6c), _
        New Bitmap(My.Resources.small_an_6d), _
        New Bitmap(My.Resources.small_an_6e), _
        New Bitmap(My.Resources.small_an_6f), _
        New Bitmap(My.Resources.small_an_70), _
        New Bitmap(My.Resources.small_an_71), _
        New Bitmap(My.Resources.small_an_72), _
        New Bitmap(My.Resources.small_an_73), _
        New Bitmap(My.Resources.small_an_74), _
        New Bitmap(My.Resources.small_an_75), _
        New Bitmap(My.Resources.small_an_76), _
        New Bitmap(My.Resources.small_an_77), _
        New Bitmap(My.Resources.small_an_78), _
        New Bitmap(My.Resources.small_an_79), _
        New Bitmap(My.Resources.small_an_7a), _
        New Bitmap(My.Resources.small_an_7b), _
        New Bitmap(My.Resources.small_an_7c), _
        New Bitmap(My.Resources.small_an_7d), _
        New Bitmap(My.Resources.small_an_7e), _
        New Bitmap(My.Resources.small_an_7f)}

    ''' <summary>
    ''' Same layout and length as SmallImages. The two arrays must stay parallel so that a style
    ''' change keeps showing the same character.
    ''' </summary>
    Private Shared LargeImages() As Bitmap = New Bitmap() { _
        New Bitmap(My.Resources.large_an_00), _
        New Bitmap(My.Resources.large_an_01), _
        New Bitmap(My.Resources.large_an_02), _
        New Bitmap(My.Resources.large_an_03), _
        New Bitmap(My.Resources.large_an_04), _
        New Bitmap(My.Resources.large_an_05), _
        New Bitmap(My.Resources.large_an_06), _
        New Bitmap(My.Resources.large_an_07), _
        New Bitmap(My.Resources.large_an_08), _
        New Bitmap(My.Resources.large_an_09), _
        New Bitmap(My.Resources.large_an_0a), _
        New Bitmap(My.Resources.large_an_0b), _
        New Bitmap(My.Resources.large_an_0c), _
        New Bitmap(My.Resources.large_an_0d), _
        New Bitmap(My.Resources.large_an_0e), _
        New Bitmap(My.Resources.large_an_0f), _
        New Bitmap(My.Resources.large_an_10), _
        New Bitmap(My.Resources.large_an_11), _
        New Bitmap(My.Resources.large_an_12), _
        New Bitmap(My.Resources.large_an_13), _
        New Bitmap(My.Resources.large_an_14), _
        New Bitmap(My.Resources.large_an_15), _
        New Bitmap(My.Resources.large_an_16), _
        New Bitmap(My.Resources.large_an_17), _
        New Bitmap(My.Resources.large_an_18), _
        New Bitmap(My.Resources.large_an_19), _
        New Bitmap(My.Resources.large_an_1a), _
        New Bitmap(My.Resources.large_an_1b), _
        New Bitmap(My.Resources.large_an_1c), _
        New Bitmap(My.Resources.large_an_1d), _
        New Bitmap(My.Resources.large_an_1e), _
        New Bitmap(My.Resources.large_an_1f), _
        New Bitmap(My.Resources.large_an_20), _
        New Bitmap(My.Resources.large_an_21), _
        New Bitmap(My.Resources.large_an_22), _
        New Bitmap(My.Resources.large_an_23), _
        New Bitmap(My.Resources.large_an_24), _
        New Bitmap(My.Resources.large_an_25), _
        New Bitmap(My.Resources.large_an_26), _
        New Bitmap(My.Resources.large_an_27), _
        New Bitmap(My.Resources.large_an_28), _
        New Bitmap(My.Resources.large_an_29), _
        New Bitmap(My.Resources.large_an_2a), _
        New Bitmap(My.Resources.large_an_2b), _
        New Bitmap(My.Resources.large_an_2c), _
        New Bitmap(My.Resources.large_an_2d), _
        New Bitmap(My.Resources.large_an_2e), _
        New Bitmap(My.Resources.large_an_2f), _
        New Bitmap(My.Resources.large_an_30), _
        New Bitmap(My.Resources.large_an_31), _
        New Bitmap(My.Resources.large_an_32), _
        New Bitmap(My.Resources.large_an_33), _
        New Bitmap(My.Resources.large_an_34), _
        New Bitmap(My.Resources.large_an_35), _
        New Bitmap(My.Resources.large_an_36), _
        New Bitmap(My.Resources.large_an_37), _
        New Bitmap(My.Resources.large_an_38), _
        New Bitmap(My.Resources.large_an_39), _
        New Bitmap(My.Resources.large_an_3a), _
        New Bitmap(My.Resources.large_an_3b), _
        New Bitmap(My.Resources.large_an_3c), _
        New Bitmap(My.Resources.large_an_3d), _
        New Bitmap(My.Resources.large_an_3e), _
        New Bitmap(My.Resources.large_an_3f), _
        New Bitmap(My.Resources.large_an_40), _
        New Bitmap(My.Resources.large_an_41), _
        New Bitmap(My.Resources.large_an_42), _
        New Bitmap(My.Resources.large_an_43), _
        New Bitmap(My.Resources.large_an_44), _
        New Bitmap(My.Resources.large_an_45), _
        New Bitmap(My.Resources.large_an_46), _
        New Bitmap(My.Resources.large_an_47), _
        New Bitmap(My.Resources.large_an_48), _
        New Bitmap(My.Resources.large_an_49), _
        New Bitmap(My.Resources.large_an_4a), _
        New Bitmap(My.Resources.large_an_4b), _
        New Bitmap(My.Resources.large_an_4c), _
        New Bitmap(My.Resources.large_an_4d), _
        New Bitmap(My.Resources.large_an_4e), _
        New Bitmap(My.Resources.large_an_4f), _
        New Bitmap(My.Resources.large_an_50), _
        New Bitmap(My.Resources.large_an_51), _
        New Bitmap(My.Resources.large_an_52), _
        New Bitmap(My.Resources.large_an_53), _
        New Bitmap(My.Resources.large_an_54), _
        New Bitmap(My.Resources.large_an_55), _
        New Bitmap(My.Resources.large_an_56), _
        New Bitmap(My.Resources.large_an_57), _
        New Bitmap(My.Resources.large_an_58), _
        New Bitmap(My.Resources.large_an_59), _
        New Bitmap(My.Resources.large_an_5a), _
        New Bitmap(My.Resources.large_an_5b), _
        New Bitmap(My.Resources.large_an_5c), _
        New Bitmap(My.Resources.large_an_5d), _
        New Bitmap(My.Resources.large_an_5e), _
        New Bitmap(My.Resources.large_an_5f), _
        New Bitmap(My.Resources.large_an_60), _
        New Bitmap(My.Resources.large_an_61), _
        New Bitmap(My.Resources.large_an_62), _
        New Bitmap(My.Resources.large_an_63), _
        New Bitmap(My.Resources.large_an_64), _
        New Bitmap(My.Resources.large_an_65), _
        New Bitmap(My.Resources.large_an_66), _
        New Bitmap(My.Resources.large_an_67), _
        New Bitmap(My.Resources.large_an_68), _
        New Bitmap(My.Resources.large_an_69), _
        New Bitmap(My.Resources.large_an_6a), _
        New Bitmap(My.Resources.large_an_6b), _
        New Bitmap(My.Resources.large_an_6c), _
        New Bitmap(My.Resources.large_an_6d), _
        New Bitmap(My.Resources.large_an_6e), _
        New Bitmap(My.Resources.large_an_6f), _
        New Bitmap(My.Resources.large_an_70), _
        New Bitmap(My.Resources.large_an_71), _
        New Bitmap(My.Resources.large_an_72), _
        New Bitmap(My.Resources.large_an_73), _
        New Bitmap(My.Resources.large_an_74), _
        New Bitmap(My.Resources.large_an_75), _
        New Bitmap(My.Resources.large_an_76), _
        New Bitmap(My.Resources.large_an_77), _
        New Bitmap(My.Resources.large_an_78), _
        New Bitmap(My.Resources.large_an_79), _
        New Bitmap(My.Resources.large_an_7a), _
        New Bitmap(My.Resources.large_an_7b), _
        New Bitmap(My.Resources.large_an_7c), _
        New Bitmap(My.Resources.large_an_7d), _
        New Bitmap(My.Resources.large_an_7e), _
        New Bitmap(My.Resources.large_an_7f)}

    ''' <summary>
    ''' Starts at -1, which no masked code can equal, so the first assignment to Code always
    ''' draws a glyph, even when that value is 0.
    ''' </summary>
    Private mCode As Integer = -1

    ''' <summary>
    ''' DefaultValue tells designers and the property grid that 32 is the normal value, so a cell
    ''' left at 32 appears as unchanged. The attribute does not set anything itself; the
    ''' constructor's assignment of 32 is what makes the real starting value match it. If one of the
    ''' two is changed, the other must change with it.
    ''' </summary>
    <DefaultValue(32)> _
    Public Overrides Property Code() As Integer
        Get
            ' Returns the stored value, which has already been masked, so it can differ from what
            ' a caller assigned. After setting 200, reading Code gives 72; after setting -1, it
            ' gives 127. A caller that compares Code with its own unmasked value will see a
            ' mismatch.
            Return mCode
        End Get
        Set(ByVal value As Integer)
            ' Keeps only the low 7 bits, so the value is always a valid index into both
            ' 128-entry arrays. Higher bits are dropped, not rejected: 200 becomes 72 and -1
            ' becomes 127.
            value = value And 127
            ' Redraws only on a real change, so setting the same code again does nothing.
            If mCode <> value Then
                ' The field is written before DisplayImage is called because DisplayImage reads
                ' the code back through the Code getter to index the arrays. If the two lines were
                ' swapped, the lookup would use the previous code. On the very first assignment
                ' that previous code is -1, which is not a valid array index.
                mCode = value
                ' The redraw happens synchronously inside the setter. The new glyph is therefore
                ' already in Image when the assignment statement returns.
                DisplayImage()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Looks up the glyph for the current code in the set chosen by DisplayStyle and assigns that
    ''' shared bitmap to Image. It is called from two places: the Code setter after a change, and
    ''' OnDisplayStyleChanged after a style switch. No range check is needed because the setter
    ''' keeps Code between 0 and 127 inclusive, and both arrays hold exactly 128 entries.
    ''' </summary>
    Private Sub DisplayImage()
        ' Any style other than Small or Large leaves the current image unchanged.
        Select Case DisplayStyle
            Case S320DisplayStyle.Small
                ' Example: with code 65 in the Small style, this assigns SmallImages(65), which is
                ' the entry built from resource small_an_41 because hex 41 is 65. The same array
                ' element can be showing in every other cell that holds code 65.
                Image = SmallImages(Me.Code)
            Case S320DisplayStyle.Large
                ' Uses the same index as the Small case, so code 65 in the Large style gives
                ' LargeImages(65), built from large_an_41. This is why the two arrays must keep
                ' the same order.
                Image = LargeImages(Me.Code)
        End Select
    End Sub

    ''' <summary>
    ''' The Code setter redraws only when the code changes, so a style change has to redraw here
    ''' to swap in the glyph from the other set. The glyph is picked after the base handler has
    ''' run.
    ''' </summary>
    Protected Overrides Sub OnDisplayStyleChanged(ByVal E As System.EventArgs)
        MyBase.OnDisplayStyleChanged(E)
        ' The redraw reuses the stored code unchanged. For example, a cell holding 72 in the Small
        ' style that switches to Large shows LargeImages(72), and Code still reads 72. Calling
        ' Code's setter here instead would do nothing, because the value has not changed.
        DisplayImage()
    End Sub

    ''' <summary>
    ''' When construction finishes, Code reads 32. Image then holds glyph 32 from whichever set
    ''' matches DisplayStyle at that moment. If DisplayStyle is neither Small nor Large, Image stays
    ''' as it was, and a later style change is what fills it in.
    ''' </summary>
    Public Sub New()
        ' Every cell starts at code 32. Because mCode begins at -1, this assignment always
        ' reaches DisplayImage.
        Me.Code = 32
    End Sub

End Class
