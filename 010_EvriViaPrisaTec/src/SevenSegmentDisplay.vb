' Builds a six-digit readout by passing six new SevenSegmentDigit instances to the base class's
' AddDigit.
Partial Friend Class SevenSegmentDisplay
    Inherits Display

    Public Sub New()
        MyBase.New()
        AddDigit(New SevenSegmentDigit)
        AddDigit(New SevenSegmentDigit)
        AddDigit(New SevenSegmentDigit)
        AddDigit(New SevenSegmentDigit)
        AddDigit(New SevenSegmentDigit)
        AddDigit(New SevenSegmentDigit)
    End Sub
End Class
