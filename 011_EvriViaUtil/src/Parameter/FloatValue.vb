Namespace Parameter

    ''' <summary>
    ''' Mutable wrapper around a Double. The two widening conversions let Double and FloatValue mix
    ''' freely. FloatParam.Value returns a new instance on every read, so changing that instance
    ''' does not affect the parameter.
    ''' </summary>
    Public Class FloatValue : Inherits ParamValue

        ' Interne Variable zur Aufnahme der Werte
        Protected mValue As Double

        ' Eigenschaft zum Setzen und Holen der Werte
        Public Property Value() As Double
            Get
                Return mValue
            End Get
            Set(ByVal val As Double)
                mValue = val
            End Set
        End Property

        ' Falls ein ParamWert gecastet werden kann, typ des Values zurückgeben
        Public Overrides ReadOnly Property UnderlyingType() As Type
            Get
                Return mValue.GetType()
            End Get
        End Property

        ' Cast Function
        Public Shared Widening Operator CType(ByVal V As Double) As FloatValue
            ' Every conversion creates a new object.
            Return New FloatValue(V)
        End Operator

        Public Shared Widening Operator CType(ByVal V As FloatValue) As Double
            Return V.Value
        End Operator

        ' Hilfsfunktionen der .Net Zahlenklassen überladen
        Public Overloads Overrides Function ToString(ByVal Format As String, _
                                                     ByVal fp As IFormatProvider) As String
            ' Kapseln der entsprechenden Funktion des Float-Types
            Return mValue.ToString(Format, fp)
        End Function

        ' Konstruktor
        Public Sub New(ByVal Val As Double)
            mValue = Val
        End Sub

    End Class

End Namespace
