Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging

Namespace Diagram
	<DesignerCategory("Code")> _
	<DesignTimeVisible(False)> _
	<ToolboxItem(False)> _
	Public Class Canvas
		Inherits Component

		#Region "Felder"

		Dim mOwner As Diagram			' Das Diagramm, in dem der Canvas gezeichnet wird
		Dim mBitmap As Bitmap			' Die Bitmap oder die Grafik

		#End Region

		#Region "Properties"

		Public ReadOnly Property Bitmap As Bitmap
			Get
				Return mBitmap
			End Get
		End Property

		''' <summary>
		''' Each read creates a new Graphics on the bitmap; the caller must dispose it.
		''' </summary>
		Public ReadOnly Property Graphics As Graphics
			Get
				Dim result = System.Drawing.Graphics.FromImage (mBitmap)
				result.TextRenderingHint = TextRenderingHint.SystemDefault
				result.SmoothingMode = SmoothingMode.HighQuality
				result.InterpolationMode = InterpolationMode.HighQualityBicubic
				' Antialiased drawing, but without half-pixel offsetting.
				result.PixelOffsetMode = PixelOffsetMode.HighSpeed
				Return result
			End Get
		End Property

		#End Region

		#Region "Methoden"

		Public Sub Resize(S As Size)
			' Creates a new bitmap scaled from the current content to the new size; the old one goes.
			Dim Old As Bitmap = mBitmap
			mBitmap = New Bitmap (Me.Bitmap, S)
			Old.Dispose()
		End Sub

		#End Region

		#Region "Konstruktor"

		Public Sub New(Owner As Diagram, Width As Integer, Height As Integer)
			mOwner = Owner
			' Premultiplied ARGB is the fastest format for GDI+ to draw on.
			mBitmap = New Bitmap (Width, Height, PixelFormat.Format32bppPArgb)
		End Sub

		#End Region

	End Class
End Namespace
