' Lays out a row of digit controls left to right inside a user control. Each digit sits at the
' summed width of the digits before it. The control is sized to the total width and the height of
' the tallest digit. AddDigit appends digits one at a time, and setting DisplayStyle applies the
' style to every digit and repositions them all. The default indexer reads or writes a digit's
' code by its position.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports EvriVia.PrisaTec.Utility

Friend Class Display
    Inherits UserControl

#Region "Data"
    Private mDigits As New Collection(Of DisplayDigit)
    Private mDisplayStyle As S320DisplayStyle = S320DisplayStyle.Large
#End Region

#Region "Properties"
    ''' <summary>
    ''' Index is zero-based in the order digits were added through AddDigit.
    ''' </summary>
    Default Public Property Code(ByVal Index As Integer) As Integer
        Get
            Return mDigits(Index).Code
        End Get

        Set(ByVal value As Integer)
            mDigits(Index).Code = value
        End Set
    End Property

    Public ReadOnly Property Digits() As Integer
        Get
            Return mDigits.Count
        End Get
    End Property

    <DefaultValue(GetType(S320DisplayStyle), "Large")> _
    <Category("Appearance")> _
    <Description("Determines the style of the digits")> _
    Public Property DisplayStyle() As S320DisplayStyle
        Get
            Return mDisplayStyle
        End Get

        Set(ByVal value As S320DisplayStyle)
            If value <> mDisplayStyle Then
                mDisplayStyle = value

                'Apply the style to all digits
                'and calculate the width of the control
                Dim X As Integer = 0
                ' Positions are rebuilt because the new style can change each digit's width; with
                ' widths 20 and 30, the digits land at X 0 and 20 and the control is 50 wide.
                For I As Integer = 0 To mDigits.Count - 1
                    With mDigits(I)
                        .DisplayStyle = mDisplayStyle
                        .Location = New Point(X, 0)
                        X += .Width
                    End With
                Next

                Size = New Size(X, CalcHeight())
            End If
        End Set
    End Property
#End Region

#Region "Methods"
    Private Function CalcWidth() As Integer
        Dim Width As Integer = 0

        For I As Integer = 0 To mDigits.Count - 1
            Width += mDigits(I).Width
        Next

        Return Width
    End Function

    Private Function CalcHeight() As Integer
        Dim Height As Integer = 0

        For I As Integer = 0 To mDigits.Count - 1
            With mDigits(I)
                ' Only the tallest digit counts, and with no digits the height stays 0.
                If .Height > Height Then
                    Height = .Height
                End If
            End With
        Next

        Return Height
    End Function

    Friend Sub AddDigit(ByVal D As DisplayDigit)
        Controls.Add(D)
        ' CalcWidth runs before D joins mDigits, so it gives the offset just past the existing
        ' digits.
        D.Location = New Point(CalcWidth, 0)
        mDigits.Add(D)
        Size = New Size(CalcWidth(), CalcHeight())
    End Sub
#End Region
End Class
