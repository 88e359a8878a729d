' Enumerates four graph drawing styles: line, dots, dotted line or filled area.
Namespace Diagram
Public Enum GraphStyle
    Line
    Dots
    DottedLine
    FilledArea
End Enum
End Namespace
