' Plain ordered collection of coordinate systems kept by a diagram.
Imports System.Collections.ObjectModel

Namespace Diagram
	Public Class CoordinateSystemList
		Inherits Collection(Of CoordinateSystem)

	End Class
End Namespace
