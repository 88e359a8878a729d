' Contract for any receiver of 2D coordinates, passed as two Doubles or a WPF Point.
Namespace Diagram
Public Interface ICoordinateSink
    Sub AddCoordinate(ByVal X As Double, ByVal Y As Double)
    Sub AddCoordinate(ByVal C As System.Windows.Point)
End Interface
End Namespace
