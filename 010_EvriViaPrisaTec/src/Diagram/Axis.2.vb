Imports System.Drawing.Drawing2D

Namespace Diagram

  ''' <summary>
  ''' Horizontal axis along the bottom of the drawing area. Its grid and marker lines run vertically
  ''' from Bottom to Top.
  ''' </summary>
  Public Class XAxis
    Inherits Axis

    Protected Overrides Sub DrawLabel(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      With Diagram
        Dim LabelSize As SizeF = .MeasureString(mLabel, LabelFont)
        Dim UnitSize As SizeF
        Dim UnitText As String
        Dim x1, x2, xG As Single
        Dim yG As Single
        ' Label and unit start 5 units right of the drawing area's right edge.
        xG = DrawingArea.Right + 5
        If ShowUnit Then
          UnitText = UnitName
          UnitSize = .MeasureString(UnitName, LabelFont)
          x1 = xG
          x2 = xG
          ' yG holds the width difference here. The narrower text is indented by half of it so the
          ' two are centred on each other. Example: a label 40 wide and a unit 20 wide give 20, so
          ' the unit starts 10 further right.
          yG = LabelSize.Width - UnitSize.Width
          If yG > 0 Then
            x2 += yG / 2
          Else
            x1 -= yG / 2
          End If
          ' The label is offset by one label height from the unit, which sits at the axis line.
          .DrawString(mLabel, LabelFont, Brush, x1, DrawingArea.Bottom + LabelSize.Height)
          .DrawString(UnitName, LabelFont, Brush, x2, DrawingArea.Bottom)
        Else
          ' Without a unit the label is offset by only half its height.
          .DrawString(mLabel, LabelFont, Brush, xG, DrawingArea.Bottom + LabelSize.Height / 2)
        End If
      End With
    End Sub

    Protected Overrides Sub DrawDivs(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      ' With mDivs of 0 the floating division does not throw, and the loop below runs zero times.
      Dim DivSize As Double = RangeSI / mDivs
      Dim i As Integer
      Dim x As Single
      Dim yg, yk As Single
      yg = DrawingArea.Bottom
      yk = DrawingArea.Top
      ' Starts at 1 because the line for i = 0 would lie on the axis. Example: range 10 with 5
      ' divisions draws lines at MinSI + 2, 4, 6, 8 and 10.
      For i = 1 To mDivs
        x = AbsPos(MinSI + i * DivSize)
        Diagram.DrawLine(Pen, x, yg, x, yk)
      Next
    End Sub

    Protected Overrides Sub DrawDivLabels(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      If mDivs <= 0 Then Exit Sub
      ' There is one label per division boundary, both ends included, so 5 divisions take up to 6
      ' labels. A shorter list leaves the upper boundaries unlabelled.
      Dim n As Integer = mDivs + 1
      If mDivLabels.Count < n Then n = mDivLabels.Count
      If n <= 0 Then Exit Sub
      Dim i As Integer
      Dim s As String
      Dim TextSize As SizeF
      Dim x As Single
      Dim DivSize As Double = RangeSI / mDivs
      For i = 0 To n - 1
        s = mDivLabels(i)
        ' An empty entry skips its boundary without shifting the later labels.
        If s.Length = 0 Then Continue For
        TextSize = Diagram.MeasureString(s, LabelFont)
        ' Centres the label horizontally on its grid line.
        x = AbsPos(MinSI + i * DivSize) - TextSize.Width / 2
        Diagram.DrawString(s, LabelFont, Brush, x, DrawingArea.Bottom - 3)
      Next
    End Sub

    Protected Overrides Sub DrawAxis( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      Dim P1 As New PointF(DrawingArea.Left, DrawingArea.Bottom)
      Dim P2 As New PointF(DrawingArea.Right, DrawingArea.Bottom)
      Diagram.DrawLine(Pen, P1, P2)
      ' An arrow size below 1 draws no arrow head.
      If mArrowSize >= 1 Then
        ' Two strokes from points behind the right end meet at the end point to form the head.
        Diagram.DrawLine(Pen, Diagram.Translate(P2, -mArrowSize, mArrowSize), P2)
        Diagram.DrawLine(Pen, Diagram.Translate(P2, -mArrowSize, -mArrowSize), P2)
      End If
    End Sub

    Protected Overrides Sub DrawMarker( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Marker As AxisMarker)
      ' Linie zeichnen
      Dim P1 As New PointF(AbsPos(Marker.ValueSI), DrawingArea.Bottom)
      Dim P2 As New PointF(AbsPos(Marker.ValueSI), DrawingArea.Top)
      ' Pen and brush are made from the marker's own colour and width and disposed right after
      ' use.
      Dim Pen As New Pen(Marker.MarkerColor, Marker.LineWidth)

      Diagram.DrawLine(Pen, P1, P2)
      Pen.Dispose()

      If Marker.Label.Length > 0 Then
        ' Text ausgeben
        Dim TextSize As SizeF
        Dim TextPoint As PointF
        Dim Brush As SolidBrush
        TextSize = Diagram.MeasureString(Marker.Label, Marker.LabelFont)
        ' This centred position is kept for any LabelAlign value not listed below.
        TextPoint = New PointF(AbsPos(Marker.ValueSI) - TextSize.Width / 2, _
          DrawingArea.Top + TextSize.Height)
        Select Case Marker.LabelAlign
          Case AxisMarker.LabelAlignment.Top
            ' Top puts the text left of the line with a 3 unit gap; Bottom puts it right of the
            ' line with a 2 unit gap.
            TextPoint.X = AbsPos(Marker.ValueSI) - TextSize.Width - 3
          Case AxisMarker.LabelAlignment.Center
            TextPoint.X = AbsPos(Marker.ValueSI) - TextSize.Width / 2
          Case AxisMarker.LabelAlignment.Bottom
            TextPoint.X = AbsPos(Marker.ValueSI) + 2
        End Select
        Brush = New SolidBrush(Marker.LabelColor)
        Diagram.DrawString(Marker.Label, Marker.LabelFont, Brush, TextPoint)
        Brush.Dispose()
      End If
    End Sub

    ''' <summary>
    ''' Linear map into the drawing area: with Left 10, Width 200 and a RelPos of 0.25 the result is
    ''' 60. The area comes from the owner's owner on every call, not from the DrawingArea passed to
    ''' the draw methods.
    ''' </summary>
    Public Overrides Function AbsPos(ByVal Val As Double) As Single
      Dim DrawingArea As AreaF
      DrawingArea = mOwner.Owner.DrawingArea
      Return DrawingArea.Left + RelPos(Val) * DrawingArea.Width
    End Function

    Public Sub New(ByVal Owner As CoordinateSystem)
      MyBase.New(Owner)
    End Sub

  End Class

  ''' <summary>
  ''' Vertical axis along the left edge. Its grid and marker lines run horizontally from Left to
  ''' Right.
  ''' </summary>
  Public Class YAxis
    Inherits Axis

    Protected Overrides Sub DrawLabel(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      With Diagram
        Dim LabelSize As SizeF = .MeasureString(mLabel, LabelFont)
        Dim x, y As Single
        x = DrawingArea.Left - LabelSize.Width / 2
        y = DrawingArea.Top + 5 + LabelSize.Height
        If ShowUnit Then
          Dim UnitText As String = UnitName
          Dim UnitSize As SizeF = .MeasureString(UnitName, LabelFont)
          Dim x2, y2 As Single
          ' The label moves one unit height further than the unit so the two lines do not overlap.
          y += UnitSize.Height
          x2 = DrawingArea.Left - UnitSize.Width / 2
          y2 = DrawingArea.Top + 5 + UnitSize.Height
          .DrawString(mLabel, LabelFont, Brush, x, y)
          .DrawString(UnitName, LabelFont, Brush, x2, y2)
        Else
          .DrawString(mLabel, LabelFont, Brush, x, y)
        End If
      End With
    End Sub

    Protected Overrides Sub DrawDivs(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      Dim DivSize As Double = RangeSI / mDivs
      Dim i As Integer
      Dim y As Single
      Dim xl, xr As Single
      xl = DrawingArea.Left
      xr = DrawingArea.Right
      ' As on the x axis, the line for i = 0 is skipped because it lies on the axis.
      For i = 1 To mDivs
        y = AbsPos(MinSI + i * DivSize)
        Diagram.DrawLine(Pen, xl, y, xr, y)
      Next
    End Sub

    Protected Overrides Sub DrawDivLabels(ByVal Diagram As Diagram, _
        ByVal DrawingArea As AreaF, ByVal Brush As System.Drawing.Brush)
      If mDivs <= 0 Then Exit Sub
      Dim n As Integer = mDivs + 1
      If mDivLabels.Count < n Then n = mDivLabels.Count
      If n <= 0 Then Exit Sub
      Dim i As Integer
      Dim s As String
      Dim TextSize As SizeF
      Dim y As Single
      Dim DivSize As Double = RangeSI / mDivs
      For i = 0 To n - 1
        s = mDivLabels(i)
        If s.Length = 0 Then Continue For
        TextSize = Diagram.MeasureString(s, LabelFont)
        ' Adding half the text height centres the label vertically on its grid line. The label is
        ' right-aligned, ending 10 units left of the axis.
        y = AbsPos(MinSI + i * DivSize) + TextSize.Height / 2
        Diagram.DrawString(s, LabelFont, Brush, DrawingArea.Left - TextSize.Width - 10, y)
      Next
    End Sub

    Protected Overrides Sub DrawAxis( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Pen As Pen)
      Dim P1 As New PointF(DrawingArea.Left, DrawingArea.Bottom)
      Dim P2 As New PointF(DrawingArea.Left, DrawingArea.Top)
      Diagram.DrawLine(Pen, P1, P2)
      ' The head sits at the top end, with one stroke from each side.
      If mArrowSize >= 1 Then
        Diagram.DrawLine(Pen, Diagram.Translate(P2, -mArrowSize, -mArrowSize), P2)
        Diagram.DrawLine(Pen, Diagram.Translate(P2, mArrowSize, -mArrowSize), P2)
      End If
    End Sub

    Protected Overrides Sub DrawMarker( _
        ByVal Diagram As Diagram, ByVal DrawingArea As AreaF, ByVal Marker As AxisMarker)
      ' Linie zeichnen
      Dim P1 As New PointF(DrawingArea.Left, AbsPos(Marker.ValueSI))
      Dim P2 As New PointF(DrawingArea.Right, AbsPos(Marker.ValueSI))
      Dim Pen As New Pen(Marker.MarkerColor, Marker.LineWidth)

      Diagram.DrawLine(Pen, P1, P2)
      Pen.Dispose()

      If Marker.Label.Length > 0 Then
        ' Text ausgeben
        Dim TextSize As SizeF
        Dim TextPoint As PointF
        Dim Brush As SolidBrush
        TextSize = Diagram.MeasureString(Marker.Label, Marker.LabelFont)
        ' Labels start at the right edge of the area. This centred offset covers LabelAlign values
        ' not listed below.
        TextPoint = New PointF(DrawingArea.Right, AbsPos(Marker.ValueSI) + TextSize.Height / 2)
        Select Case Marker.LabelAlign
          Case AxisMarker.LabelAlignment.Top
            ' Top and Bottom put the text on either side of the line with a 1 unit gap.
            TextPoint.Y = AbsPos(Marker.ValueSI) + TextSize.Height + 1
          Case AxisMarker.LabelAlignment.Center
            TextPoint.Y = AbsPos(Marker.ValueSI) + TextSize.Height / 2
          Case AxisMarker.LabelAlignment.Bottom
            TextPoint.Y = AbsPos(Marker.ValueSI) - 1
        End Select
        Brush = New SolidBrush(Marker.LabelColor)
        Diagram.DrawString(Marker.Label, Marker.LabelFont, Brush, TextPoint)
        Brush.Dispose()
      End If
    End Sub

    Public Overrides Function AbsPos(ByVal Val As Double) As Single
      Dim DrawingArea As AreaF
      DrawingArea = mOwner.Owner.DrawingArea
      ' Same linear map as the x axis, but measured from Bottom using the area's height.
      Return DrawingArea.Bottom + RelPos(Val) * DrawingArea.Height
    End Function

    Public Sub New(ByVal Owner As CoordinateSystem)
      MyBase.New(Owner)
    End Sub

  End Class

End Namespace
