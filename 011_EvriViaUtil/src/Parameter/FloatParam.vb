Imports EvriVia.Scientific
Imports EvriVia.Core

Namespace Parameter

    ''' <summary>
    ''' Number parameter stored in SI units. The unit affects only text: Parse converts user input
    ''' to SI, and ValueToString converts back. Value, the Double conversion and all operators work
    ''' on the SI value; Range and the constructor value are SI values too. The Value setter accepts
    ''' only a FloatValue; any other ParamValue throws InvalidCastException. An unchanged value
    ''' returns early without validation or events. Otherwise the setter validates, stores and
    ''' raises ValueChanged.
    ''' </summary>
    Public Class FloatParam : Inherits Param

        ' Interner Container zum Einspeichern des Parameters
        Private mValue As Double

        ' Wertebereich des Parameters
        Private mRange As Range(Of Double)

        ' Einheit des Parameters
        Private mDimension As Dimension = Nothing

        ' Einheit des Parameters
        Private mUnit As Unit = Nothing

        ' Anzahl der darzustellenden Nachkommastellen
        Private mPrecision As Integer = 6

        '************************************************************
        ' Unterstützung für Parametereditierdialog
        '************************************************************

        ' Referenz auf Delegate, die einen Parametereditierdialog zurückgibt
        Private Shared mParamEditDlg As ParamEditDlgDelegate = Nothing

        ' Delegate instanziieren
        Shared Sub SetParamEditDlgDelegate(ByVal F As ParamEditDlgDelegate)
            ' One delegate serves all FloatParam instances. It is called on every read of
            ' ParamEditDlg.
            mParamEditDlg = F
        End Sub

        ' Überladene Eigenschaft zur Abfrage des Parametereditierdialogs
        Public Overrides ReadOnly Property ParamEditDlg() As Windows.Forms.Form
            Get
                ' Wenn kein Delegate instanziiert ist, Nothing zurückgeben
                If mParamEditDlg Is Nothing Then Return Nothing
                ' Ansonsten Editierformular erstellen und zurückgeben
                Return mParamEditDlg()
            End Get
        End Property

        ' Datentyp, der von Value zurückgegeben wird
        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                ' Always Double, which ParamValue.FromString uses to pick FloatValue.
                Return mValue.GetType
            End Get
        End Property

        '*************************************************************************************
        ' Eigenschaft zum Setzen und Holen des Wertes
        '*************************************************************************************
        Public Overrides Property Value() As ParamValue

            Get

                ' Den Wert in Form einer ParamValue generieren und zurückgeben (in User-Einheiten)
                Return New FloatValue(mValue)

            End Get

            Set(ByVal val As ParamValue)

                ' Wert in einen FloatValue casten (Castoperator erzwingen)
                Dim NewVal As FloatValue = val

                ' Nur setzen, wenn der Wert unterschiedlich ist
                If (NewVal.Value = mValue) Then Return

                ' Wert validieren
                Validate(NewVal)

                ' Wert kopieren
                mValue = NewVal.Value

                ' Signalisieren, dass sich der Wert geändert hat
                OnValueChanged()

            End Set

        End Property

        ' Einheit des Parameters
        Public Overrides Property Dimension() As Dimension

            ' Eigenschaft zum Abfragen der Dimension
            Get
                ' The dimension can be set only once. Assigning the current one is ignored; any
                ' other value throws once a dimension exists. Setting it also selects the first
                ' unit of that dimension.
                Return mDimension
            End Get

            ' Kann die Dimension nur einmal festlegen
            Set(ByVal Val As Dimension)

                ' Kann die Dimension nur einmal setzen
                If Not (mDimension Is Val) Then

                    ' Fehler werfen, wenn die Dimension bereits festgelegt wurde
                    If (Not mDimension Is Nothing) Then Throw New InvalidOperationException("Der Parameter ist bereits einheitenbehaftet")

                    ' Dimension zuweisen
                    mDimension = Val

                    ' Aktuelle Basiseinheit setzen
                    mUnit = mDimension.Unit(0)

                End If

            End Set

        End Property

        ' Einheit des Parameters
        Public Overrides Property Unit() As Unit

            ' Eigenschaft zum Abfragen der Einheit
            Get
                ' Setting a unit also fixes the dimension if none is set yet. A unit of another
                ' dimension throws.
                Return mUnit
            End Get

            ' Einheit festlegen
            Set(ByVal val As Unit)

                ' Die Dimension einstellen, falls sie noch nicht festgelegt wurde
                If (mDimension Is Nothing) Then mDimension = Dimension.ByNumber(val.Dimension)

                ' Prüfen, dass die Dimensionen übereinstimmen
                If (val.Dimension <> mDimension.Number) Then
                    Throw New InvalidOperationException(String.Format("Einheit ({0}) passt nicht zur Größe des Parameters ({1})", val.Name, mDimension.Name))
                End If

                ' Einheit setzen
                mDimension = Dimension.ByNumber(val.Dimension)
                ' The stored SI value is kept, so changing the unit changes only the displayed
                ' number.
                mUnit = val

            End Set

        End Property

        ' Eigenschaft zum Setzen der Anzahl der Nachkommastellen,
        ' mit der der Parameter dargestellt wird
        Public Property Precision() As Integer

            ' Eigenschaft zum Abfragen
            Get
                Return mPrecision
            End Get

            ' Eigenschaft zum Einstellen
            Set(ByVal Val As Integer)
                ' Allowed range is 0 to 20, the number of mantissa digits after the point in
                ' ValueToString.
                If (Val < 0) Then
                    Throw New ArgumentOutOfRangeException("Val", "Precision darf nicht negativ sein")
                End If
                If (Val > 20) Then
                    Throw New ArgumentOutOfRangeException("Val", "Maximal zulässiger Wert für Precision ist 20")
                End If
                mPrecision = Val
            End Set

        End Property

        ' Konvertierung auf SI-Einheiten durchführen
        Protected Function ToSI(ByVal V As Double) As Double

            ' Without a unit, user units and SI are the same.
            If (mUnit Is Nothing) Then Return V
            Return mUnit.ToSI(V)

        End Function

        ' Konvertierung von SI-Einheiten auf User-Einheiten durchführen
        Protected Function FromSI(ByVal V As Double) As Double

            If (mUnit Is Nothing) Then Return V
            Return mUnit.FromSI(V)

        End Function

        ''' <summary>
        ''' The additional validator runs first, then the range check on the SI value. Only the
        ''' error message converts the range to user units. Example: with a unit whose FromSI
        ''' multiplies by 1000, the SI range 0 to 0.5 is reported as 0 to 500 plus the unit name.
        ''' </summary>
        Protected Overrides Sub Validate(ByVal V As ParamValue)

            ' Basisklasse aufrufen
            MyBase.Validate(V)

            ' Prüfen, ob Wert im Wertebereich liegt
            If mRange.Contains(CType(V, FloatValue)) = False Then
                ' Für Textausgaben den Range in User-Einheiten umrechnen
                Dim UserRange As New Range(Of Double)(FromSI(mRange.Start), FromSI(mRange.End))
                Dim UnitStr As String = ""
                If (mUnit Is Nothing = False) Then UnitStr = " " + mUnit.Name
                Throw New ValidationFailedException("Wert liegt nicht im Bereich " + UserRange.ToString() + UnitStr)
            End If

        End Sub

        ' Methode zum Parsen einer Zeichenkette
        Public Overrides Function Parse(ByVal S As String) As ParamValue

            ' Return-Variable
            Dim R As FloatValue

            ' Versuchen, Wert zu parsen
            Try
                ' Parses in the current culture, so the decimal separator follows the thread
                ' culture. The result is converted to SI before validation. The parsed value is
                ' only returned; it must still be assigned to Value, which validates it again.
                R = New FloatValue(ToSI(Double.Parse(S)))

                ' Fehler abfangen
            Catch e As System.FormatException
                ' FormatException and OverflowException become ValidationFailedException, like a
                ' failed range check, so callers catch one type.
                Throw New ValidationFailedException("Zeichenkette ist keine Fließkommazahl")
            Catch e As System.OverflowException
                Throw New ValidationFailedException("Wert liegt außerhalb des darstellbaren Zahlenbereichs")
            End Try

            ' Validieren
            Validate(R)

            ' Gültigen Value-Parameter zurückgeben
            Return R

        End Function

        ' Parameter anhand des aktellen Wertes in eine Zeichenkette konvertieren
        Public Overrides Function ValueToString() As String

            ' Tempörare Variable erstellen und Wert zurückschreiben
            Dim V As Double = mValue

            ' Wert in User-Einheiten umrechnen
            If (mUnit Is Nothing = False) Then V = mUnit.FromSI(V)

            ' Format zur Konvertierung des Parameters mit der richtigen Anzahl
            ' an Stellen vorbereiten
            Dim Fmt As String = "0."
            ' Builds "0." plus Precision times "#" plus "E00"; for the default of 6 that is
            ' "0.######E00". 1500 then prints as "1.5E03" and 0.0025 as "2.5E-03". Trailing zeros
            ' are dropped, and the exponent has at least two digits.
            Fmt = Fmt.PadRight(mPrecision + Fmt.Length, "#"c) + "E00"

            ' Konvertieren und zurückgeben
            Return V.ToString(Fmt, Globalization.CultureInfo.InvariantCulture())

        End Function

        '***********************************************
        ' Casts auf numerische Datentypen (Lesen bzw. Vergleichen OK)
        '***********************************************

        ' Cast auf doulbe
        Public Shared Widening Operator CType(ByVal V As FloatParam) As Double
            ' Yields the SI value without unit conversion.
            Return V.mValue
        End Operator

        ' Vergleichsoperatoren
        Public Shared Operator <(ByVal lhs As FloatParam, ByVal rhs As Double) As Boolean
            ' Comparisons use the SI value and ignore units, so a Double operand must be in SI as
            ' well. Equality is exact floating-point equality.
            Return lhs.mValue < rhs
        End Operator
        Public Shared Operator <(ByVal lhs As Double, ByVal rhs As FloatParam) As Boolean
            Return lhs < rhs.mValue
        End Operator
        Public Shared Operator <(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Boolean
            Return lhs.mValue < rhs.mValue
        End Operator
        Public Shared Operator >=(ByVal lhs As FloatParam, ByVal rhs As Double) As Boolean
            Return lhs.mValue >= rhs
        End Operator
        Public Shared Operator >=(ByVal lhs As Double, ByVal rhs As FloatParam) As Boolean
            Return lhs >= rhs.mValue
        End Operator
        Public Shared Operator >=(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Boolean
            Return lhs.mValue >= rhs.mValue
        End Operator
        Public Shared Operator <=(ByVal lhs As FloatParam, ByVal rhs As Double) As Boolean
            Return lhs.mValue <= rhs
        End Operator
        Public Shared Operator <=(ByVal lhs As Double, ByVal rhs As FloatParam) As Boolean
            Return lhs <= rhs.mValue
        End Operator
        Public Shared Operator <=(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Boolean
            Return lhs.mValue <= rhs.mValue
        End Operator
        Public Shared Operator >(ByVal lhs As FloatParam, ByVal rhs As Double) As Boolean
            Return lhs.mValue > rhs
        End Operator
        Public Shared Operator >(ByVal lhs As Double, ByVal rhs As FloatParam) As Boolean
            Return lhs > rhs.mValue
        End Operator
        Public Shared Operator >(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Boolean
            Return lhs.mValue > rhs.mValue
        End Operator
        Public Shared Operator <>(ByVal lhs As FloatParam, ByVal rhs As Double) As Boolean
            Return lhs.mValue <> rhs
        End Operator
        Public Shared Operator <>(ByVal lhs As Double, ByVal rhs As FloatParam) As Boolean
            Return lhs <> rhs.mValue
        End Operator
        Public Shared Operator <>(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Boolean
            Return lhs.mValue <> rhs.mValue
        End Operator
        Public Shared Operator =(ByVal lhs As FloatParam, ByVal rhs As Double) As Boolean
            Return lhs.mValue = rhs
        End Operator
        Public Shared Operator =(ByVal lhs As Double, ByVal rhs As FloatParam) As Boolean
            Return lhs = rhs.mValue
        End Operator
        Public Shared Operator =(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Boolean
            Return lhs.mValue = rhs.mValue
        End Operator

        ' Arithmetische Operatoren
        Public Shared Operator +(ByVal lhs As FloatParam, ByVal rhs As Double) As Double
            ' Results are plain Double values in SI. The parameter itself never changes.
            Return lhs.mValue + rhs
        End Operator
        Public Shared Operator +(ByVal lhs As Double, ByVal rhs As FloatParam) As Double
            Return lhs + rhs.mValue
        End Operator
        Public Shared Operator +(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Double
            Return lhs.mValue + rhs.mValue
        End Operator
        Public Shared Operator -(ByVal lhs As FloatParam, ByVal rhs As Double) As Double
            Return lhs.mValue - rhs
        End Operator
        Public Shared Operator -(ByVal lhs As Double, ByVal rhs As FloatParam) As Double
            Return lhs - rhs.mValue
        End Operator
        Public Shared Operator -(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Double
            Return lhs.mValue - rhs.mValue
        End Operator
        Public Shared Operator *(ByVal lhs As FloatParam, ByVal rhs As Double) As Double
            Return lhs.mValue * rhs
        End Operator
        Public Shared Operator *(ByVal lhs As Double, ByVal rhs As FloatParam) As Double
            Return lhs * rhs.mValue
        End Operator
        Public Shared Operator *(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Double
            Return lhs.mValue * rhs.mValue
        End Operator
        Public Shared Operator /(ByVal lhs As FloatParam, ByVal rhs As Double) As Double
            ' Division by zero gives Infinity or NaN, not an exception.
            Return lhs.mValue / rhs
        End Operator
        Public Shared Operator /(ByVal lhs As Double, ByVal rhs As FloatParam) As Double
            Return lhs / rhs.mValue
        End Operator
        Public Shared Operator /(ByVal lhs As FloatParam, ByVal rhs As FloatParam) As Double
            Return lhs.mValue / rhs.mValue
        End Operator

        '***********************************************
        ' Konstruktoren
        '***********************************************

        ' Konstruktor ohne Einheiten
        Public Sub New(ByVal Owner As IParamOwner, _
                       ByVal Name As String, _
                       ByVal Val As Double)
            ' Default range is -1E38 to 1E38.
            Me.New(Owner, Name, Nothing, New Range(Of Double)(-1.0E+38, 1.0E+38), Val)
        End Sub

        ' Konstruktor ohne Einheiten, aber mit vorgegebenen Range
        Public Sub New(ByVal Owner As IParamOwner, _
                       ByVal Name As String, _
                       ByVal Range As Range(Of Double), _
                       ByVal Val As Double)
            Me.New(Owner, Name, Nothing, Range, Val)
        End Sub

        ' Konstruktor aufrufen
        Public Sub New(ByVal Owner As IParamOwner, _
                       ByVal Name As String, _
                       ByVal U As Unit, _
                       ByVal Range As Range(Of Double), _
                       ByVal Val As Double)

            ' Basisklasse aufrufen
            MyBase.New(Owner, Name)

            ' Einheit des Parameters festlegen
            If U Is Nothing Then

                ' Wenn keine Einheit explizit angegeben ist, implizit keine Dimension festlegen
                mUnit = Nothing
                ' Without a unit there is also no dimension; both can be set later. The validation
                ' at the end runs before any AdditionalValidator can be assigned, so only the
                ' range is checked. An out-of-range Val throws, and no parameter is created.
                mDimension = Nothing

            Else

                ' Die Einheit des Parameters setzen
                mUnit = U

                ' Die Dimension bestimmen
                mDimension = Dimension.ByNumber(U.Dimension)

            End If

            ' Wertebereich festlegen
            mRange = Range

            ' Vor der Zuweisung validieren
            Validate(New FloatValue(Val))

            ' Validierter Parameter festlegen
            mValue = Val

        End Sub

    End Class

End Namespace
