' Holds an Integer parameter whose allowed range is fixed at construction. The Value getter wraps
' the stored number in a new IntValue, while the setter returns early on an equal value and
' otherwise runs Validate before storing and calling OnValueChanged, which sets Modified and
' raises ValueChanged. Parse turns text into an already validated IntValue but does not store it;
' the caller still has to assign Value. The constructor validates the start value before assigning
' it, so an out-of-range start value throws and no parameter is created. The operators let calling
' code read, compare and compute with the parameter as if it were an Integer.
Imports EvriVia.Scientific
Imports EvriVia.Core

Namespace Parameter

    ''' <summary>
    ''' RParParam derives from this class and reuses its range check and operators, overriding only
    ''' Parse, ValueToString and the edit dialog.
    ''' </summary>
    Public Class IntParam : Inherits Param

        ' Interner Container zum Einspeichern des Parameters
        Private mValue As Integer

        ' Wertebereich des Parameters
        Private mRange As Range(Of Integer)

        ' Eigenschaft zur Abfrage des Wertebereichs
        Public ReadOnly Property Range() As Range(Of Integer)
            Get
                ' mRange is assigned only in the constructor and this class has no setter for the
                ' range, so callers get the result of Clone on the stored range, not the field
                ' reference.
                Return mRange.Clone()
            End Get
        End Property

        '************************************************************
        ' Unterstützung für Parametereditierdialog
        '************************************************************

        ' Referenz auf Delegate, die einen Parametereditierdialog zurückgibt
        Private Shared mParamEditDlg As ParamEditDlgDelegate = Nothing

        ' Delegate instanziieren
        Shared Sub SetParamEditDlgDelegate(ByVal F As ParamEditDlgDelegate)
            ' The delegate is shared by every IntParam. RParParam declares its own shared field
            ' and overrides ParamEditDlg, so setting this delegate does not change the dialog of R
            ' parameters. Each read of ParamEditDlg invokes the delegate again.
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
                ' Always gives the Integer type, which ParamValue.FromString uses to choose
                ' invariant-culture integer parsing into an IntValue.
                Return mValue.GetType
            End Get
        End Property

        '*************************************************************************************
        ' Eigenschaft zum Setzen und Holen des Wertes
        '*************************************************************************************
        Public Overrides Property Value() As ParamValue

            Get

                ' Den Wert in Form einer ParamValue generieren und zurückgeben (in User-Einheiten)
                Return New IntValue(mValue)

            End Get

            Set(ByVal val As ParamValue)

                ' Wert in einen IntValue casten (Castoperator erzwingen)
                Dim NewVal As IntValue = val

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

        ''' <summary>
        ''' The additional validator registered on Param runs first, then the range check, so either
        ''' one can reject the value. The Value setter, Parse and the constructor all call this
        ''' before anything is stored.
        ''' </summary>
        Protected Overrides Sub Validate(ByVal V As ParamValue)

            ' Basisklasse aufrufen
            MyBase.Validate(V)

            ' Prüfen, ob Wert im Wertebereich liegt
            If mRange.Contains(CType(V, IntValue)) = False Then
                ' Unlike FloatParam, the range is shown as stored, because an integer parameter
                ' carries no unit to convert into.
                Throw New ValidationFailedException("Wert liegt nicht im Bereich " + mRange.ToString())
            End If

        End Sub

        ' Methode zum Parsen einer Zeichenkette
        Public Overrides Function Parse(ByVal S As String) As ParamValue

            ' Return-Variable
            Dim R As IntValue

            ' Versuchen, Wert zu parsen
            Try
                ' Integer.Parse uses the current culture here, whereas FromString uses the
                ' invariant culture. A null string raises ArgumentNullException, which is not
                ' caught here; Param.TryParse turns it into False.
                R = New IntValue(Integer.Parse(S))

                ' Fehler abfangen
            Catch e As System.FormatException
                ' Text such as 2.5 or abc ends up here.
                Throw New ValidationFailedException("Zeichenkette ist keine Ganzzahl")
            Catch e As System.OverflowException
                ' Text such as 3000000000, beyond the Integer range, ends up here rather than in
                ' the range check.
                Throw New ValidationFailedException("Wert liegt außerhalb des darstellbaren Zahlenbereichs")
            End Try

            ' Validieren
            Validate(R)

            ' Gültigen Value-Parameter zurückgeben
            Return R

        End Function

        '***********************************************
        ' Casts auf numerische Datentypen (Lesen bzw. Vergleichen OK)
        '***********************************************

        ' Cast auf Integer
        Public Shared Widening Operator CType(ByVal V As IntParam) As Integer
            ' Reads the field directly, so no IntValue is created and no validation takes place.
            Return V.mValue
        End Operator

        ' Vergleichsoperatoren
        Public Shared Operator <(ByVal lhs As IntParam, ByVal rhs As Integer) As Boolean
            ' The comparison operators compare stored numbers only, so two different IntParam
            ' objects holding 5 are equal under = even though they are separate instances.
            Return lhs.mValue < rhs
        End Operator
        Public Shared Operator <(ByVal lhs As Integer, ByVal rhs As IntParam) As Boolean
            Return lhs < rhs.mValue
        End Operator
        Public Shared Operator <(ByVal lhs As IntParam, ByVal rhs As IntParam) As Boolean
            Return lhs.mValue < rhs.mValue
        End Operator
        Public Shared Operator >=(ByVal lhs As IntParam, ByVal rhs As Integer) As Boolean
            Return lhs.mValue >= rhs
        End Operator
        Public Shared Operator >=(ByVal lhs As Integer, ByVal rhs As IntParam) As Boolean
            Return lhs >= rhs.mValue
        End Operator
        Public Shared Operator >=(ByVal lhs As IntParam, ByVal rhs As IntParam) As Boolean
            Return lhs.mValue >= rhs.mValue
        End Operator
        Public Shared Operator <=(ByVal lhs As IntParam, ByVal rhs As Integer) As Boolean
            Return lhs.mValue <= rhs
        End Operator
        Public Shared Operator <=(ByVal lhs As Integer, ByVal rhs As IntParam) As Boolean
            Return lhs <= rhs.mValue
        End Operator
        Public Shared Operator <=(ByVal lhs As IntParam, ByVal rhs As IntParam) As Boolean
            Return lhs.mValue <= rhs.mValue
        End Operator
        Public Shared Operator >(ByVal lhs As IntParam, ByVal rhs As Integer) As Boolean
            Return lhs.mValue > rhs
        End Operator
        Public Shared Operator >(ByVal lhs As Integer, ByVal rhs As IntParam) As Boolean
            Return lhs > rhs.mValue
        End Operator
        Public Shared Operator >(ByVal lhs As IntParam, ByVal rhs As IntParam) As Boolean
            Return lhs.mValue > rhs.mValue
        End Operator
        Public Shared Operator <>(ByVal lhs As IntParam, ByVal rhs As Integer) As Boolean
            Return lhs.mValue <> rhs
        End Operator
        Public Shared Operator <>(ByVal lhs As Integer, ByVal rhs As IntParam) As Boolean
            Return lhs <> rhs.mValue
        End Operator
        Public Shared Operator <>(ByVal lhs As IntParam, ByVal rhs As IntParam) As Boolean
            Return lhs.mValue <> rhs.mValue
        End Operator
        Public Shared Operator =(ByVal lhs As IntParam, ByVal rhs As Integer) As Boolean
            Return lhs.mValue = rhs
        End Operator
        Public Shared Operator =(ByVal lhs As Integer, ByVal rhs As IntParam) As Boolean
            Return lhs = rhs.mValue
        End Operator
        Public Shared Operator =(ByVal lhs As IntParam, ByVal rhs As IntParam) As Boolean
            Return lhs.mValue = rhs.mValue
        End Operator

        ' Arithmetische Operatoren
        Public Shared Operator +(ByVal lhs As IntParam, ByVal rhs As Integer) As Integer
            ' The result is a plain Integer. It is neither stored nor checked against the
            ' parameter's range, so 90 plus 20 gives 110 even when the range ends at 100.
            Return lhs.mValue + rhs
        End Operator
        Public Shared Operator +(ByVal lhs As Integer, ByVal rhs As IntParam) As Integer
            Return lhs + rhs.mValue
        End Operator
        Public Shared Operator +(ByVal lhs As IntParam, ByVal rhs As IntParam) As Integer
            Return lhs.mValue + rhs.mValue
        End Operator
        Public Shared Operator -(ByVal lhs As IntParam, ByVal rhs As Integer) As Integer
            Return lhs.mValue - rhs
        End Operator
        Public Shared Operator -(ByVal lhs As Integer, ByVal rhs As IntParam) As Integer
            Return lhs - rhs.mValue
        End Operator
        Public Shared Operator -(ByVal lhs As IntParam, ByVal rhs As IntParam) As Integer
            Return lhs.mValue - rhs.mValue
        End Operator
        Public Shared Operator *(ByVal lhs As IntParam, ByVal rhs As Integer) As Integer
            Return lhs.mValue * rhs
        End Operator
        Public Shared Operator *(ByVal lhs As Integer, ByVal rhs As IntParam) As Integer
            Return lhs * rhs.mValue
        End Operator
        Public Shared Operator *(ByVal lhs As IntParam, ByVal rhs As IntParam) As Integer
            Return lhs.mValue * rhs.mValue
        End Operator
        ''' <summary>
        ''' VB's / on integers gives a Double, so 7 / 2 yields 3.5. A divisor of zero gives infinity
        ''' or NaN instead of an exception.
        ''' </summary>
        Public Shared Operator /(ByVal lhs As IntParam, ByVal rhs As Integer) As Double
            Return lhs.mValue / rhs
        End Operator
        Public Shared Operator /(ByVal lhs As Integer, ByVal rhs As IntParam) As Double
            Return lhs / rhs.mValue
        End Operator
        Public Shared Operator /(ByVal lhs As IntParam, ByVal rhs As IntParam) As Double
            Return lhs.mValue / rhs.mValue
        End Operator
        ''' <summary>
        ''' Integer division truncates toward zero, so 7 \ 2 gives 3 and -7 \ 2 gives -3. A zero
        ''' divisor raises DivideByZeroException.
        ''' </summary>
        Public Shared Operator \(ByVal lhs As IntParam, ByVal rhs As Integer) As Integer
            Return lhs.mValue \ rhs
        End Operator
        Public Shared Operator \(ByVal lhs As Integer, ByVal rhs As IntParam) As Integer
            Return lhs \ rhs.mValue
        End Operator
        Public Shared Operator \(ByVal lhs As IntParam, ByVal rhs As IntParam) As Integer
            Return lhs.mValue \ rhs.mValue
        End Operator

        '***********************************************
        ' Konstruktoren
        '***********************************************

        ' Konstruktor aufrufen
        Public Sub New(ByVal Owner As IParamOwner, _
                       ByVal Name As String, _
                       ByVal Range As Range(Of Integer), _
                       ByVal Val As Integer)

            ' Basisklasse aufrufen
            MyBase.New(Owner, Name)

            ' Wertebereich festlegen
            mRange = Range

            ' Vor der Zuweisung validieren
            Validate(New IntValue(Val))

            ' Validierter Parameter festlegen
            mValue = Val

        End Sub

    End Class

End Namespace
