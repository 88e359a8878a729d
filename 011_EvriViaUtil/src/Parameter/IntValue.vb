Namespace Parameter

    ''' <summary>
    ''' Mutable wrapper around an Integer. The two widening conversions let Integer and IntValue mix
    ''' freely, for example in RParParam.Parse. IntParam.Value returns a new instance on every read,
    ''' so changing that instance does not affect the parameter.
    ''' </summary>
    Public Class IntValue : Inherits ParamValue

        ' Interne Variable zur Aufnahme der Werte
        Protected mValue As Integer

        ' Eigenschaft zum Setzen und Holen der Werte
        Public Property Value() As Integer
            Get
                Return mValue
            End Get
            Set(ByVal val As Integer)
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
        Public Shared Widening Operator CType(ByVal V As Integer) As IntValue
            ' Every conversion creates a new object.
            Return New IntValue(V)
        End Operator

        Public Shared Widening Operator CType(ByVal V As IntValue) As Integer
            Return V.Value
        End Operator

        ' Hilfsfunktionen der .Net Zahlenklassen überladen
        Public Overloads Overrides Function ToString(ByVal Format As String, _
                                                     ByVal fp As IFormatProvider) As String
            ' Kapseln der entsprechenden Funktion des Integer-Types
            Return mValue.ToString(Format, fp)
        End Function

        ' Konstruktor
        Public Sub New(ByVal Val As Integer)
            mValue = Val
        End Sub

    End Class

End Namespace
