Imports System.ComponentModel

''' <summary>Represent a multi/divi and shiftplus transformation</summary>
<DesignerCategory("Code"), ToolboxItem(False), DesignTimeVisible(False)> _
Public Class Scaler
  Inherits Component
  Implements ICloneable

  ''' <summary>Divider for forward, multiplier for reverse transformation</summary>
  Private mFactor As Double
  ''' <summary>Offset for transformation</summary>
  Private mOffset As Double

  Public Sub New()
    Factor = 1
    Offset = 0
    Return
  End Sub
  Public Sub New(ByVal Factor As Double, ByVal Offset As Double)
    Me.Factor = Factor
    Me.Offset = Offset
    Return
  End Sub

  ''' <summary>Get or set the transformation offset</summary>
  Public Property Offset() As Double
    Get
      Return mOffset
    End Get
    Set(ByVal Val As Double)
      mOffset = Val
    End Set
  End Property
  ''' <summary>Get or set the divisor/multiplier</summary>
  Public Property Factor() As Double
    Get
      Return mFactor
    End Get
    Set(ByVal Val As Double)
      ' Zero is rejected because Fwd divides by Factor and Invert takes its reciprocal.
      If Val = 0 Then
        Throw New ArgumentOutOfRangeException("Val", "Scaling factor must not be zero")
      End If
      mFactor = Val
    End Set
  End Property

  ''' <summary>Clone this object</summary>
  Public Function Clone() As Object Implements System.ICloneable.Clone
    Return MyBase.MemberwiseClone()
  End Function

  ''' <summary>Transform from scaled into basic value</summary>
  Public Function Fwd(ByVal Val As Double) As Double
    ' With Factor 1000 and Offset 0, Fwd(2000) gives 2; with Factor 1 and Offset 273.15,
    ' Fwd(293.15) gives 20.
    Return (Val - Offset) / Factor
  End Function
  ''' <summary>Transform from unscaled into scaled value</summary>
  Public Function Rev(ByVal Val As Double) As Double
    ' Undoes Fwd: with Factor 1000 and Offset 0, Rev(2) gives 2000.
    Return (Val * Factor) + Offset
  End Function

  ''' <summary>Combine: X=S2(S1(X))</summary>
  Public Sub Combine(ByVal S As Scaler)
    ' Offset is multiplied by the Factor before it is multiplied itself, so these two statements
    ' must not swap.
    Offset += (S.Offset * Factor)
    Factor *= S.Factor
    Return
  End Sub
  ''' <summary>Combine: X=S2(S1(X))</summary>
  Public Shared Function Combine(ByVal S1 As Scaler, ByVal S2 As Scaler) As Scaler
    Return New Scaler((S1.Factor * S2.Factor), (S1.Offset + (S2.Offset * S1.Factor)))
  End Function

  ''' <summary>Invert scaler</summary>
  Public Sub Invert()
    'inverse function: x f + o = (x - (-o / f)) / (1 / f)
    Offset = -Offset / Factor
    ' Offset above was computed from the old Factor, so Factor is replaced only afterwards.
    Factor = 1 / Factor
    Return
  End Sub
  ''' <summary>Invert scaler</summary>
  Public Shared Function Invert(ByVal S As Scaler) As Scaler
    Return New Scaler(1 / S.Factor, -S.Offset / S.Factor)
  End Function
End Class
