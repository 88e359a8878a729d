' Defines a string-valued parameter and its value holder. StringParam keeps the current string and
' an optional maximum length. Values enter and leave it wrapped in StringValue objects. Each new
' value passes through Validate, which runs the base checks and then the length limit, before it
' is stored and OnValueChanged is raised. Parse turns text into a validated StringValue without
' storing it, so a caller assigns that result through Value to change the parameter. The
' conversion and comparison operators let a StringParam stand where a String is expected.
Namespace Parameter

    ''' <summary>
    ''' Parameter vom Type String.
    ''' </summary>
    Public Class StringParam
        Inherits Param

        ' Parameter-Wert
        Private mValue As String

        ' maximale Länge des Strings
        Private mMaxLen As Integer


        ' Variable Eingenschaften
        Public Overrides Property Value() As ParamValue
            Get
                ' Each read builds a new wrapper, so changing the returned StringValue does not
                ' change this parameter.
                Return New StringValue(mValue)
            End Get

            Set(ByVal V As ParamValue)
                ' V must be a StringValue; any other ParamValue fails this conversion before
                ' anything is stored.
                Dim SV As StringValue = V

                ' An unchanged value returns early, so it is neither validated again nor reported
                ' through OnValueChanged.
                If (SV.Value = mValue) Then Return

                ' Validation runs before the assignment, so a rejected value throws and the old
                ' string stays in place.
                Validate(SV)
                mValue = SV.Value
                OnValueChanged()
            End Set
        End Property

        ''' <summary>
        ''' Zero, the default when the constructor gets no MaxLen, turns the length check in
        ''' Validate off.
        ''' </summary>
        Public ReadOnly Property MaxLen() As Integer
            Get
                Return mMaxLen
            End Get
        End Property


        ''' <summary>
        ''' Lets a StringParam be assigned to a String variable without a cast; the stored string is
        ''' handed out as is.
        ''' </summary>
        Public Shared Shadows Widening Operator CType(ByVal V As StringParam) As String
            Return V.mValue
        End Operator


        ''' <summary>
        ''' Every comparison operator below compares the stored strings with VB string semantics, so
        ''' ordering follows the project's Option Compare setting. Each comes in three forms so that
        ''' either side may be a plain String.
        ''' </summary>
        Public Shared Shadows Operator <(ByVal lhs As StringParam, ByVal rhs As String) As Boolean
            Return lhs.mValue < rhs
        End Operator

        Public Shared Shadows Operator <(ByVal lhs As String, ByVal rhs As StringParam) As Boolean
            Return lhs < rhs.mValue
        End Operator


        Public Shared Shadows Operator <(ByVal lhs As StringParam, ByVal rhs As StringParam) As Boolean
            Return lhs.mValue < rhs.mValue
        End Operator

        Public Shared Shadows Operator >=(ByVal lhs As StringParam, ByVal rhs As String) As Boolean
            Return lhs.mValue >= rhs
        End Operator

        Public Shared Shadows Operator >=(ByVal lhs As String, ByVal rhs As StringParam) As Boolean
            Return lhs >= rhs.mValue
        End Operator


        Public Shared Shadows Operator >=(ByVal lhs As StringParam, ByVal rhs As StringParam) As Boolean
            Return lhs.mValue >= rhs.mValue
        End Operator

        Public Shared Shadows Operator <=(ByVal lhs As StringParam, ByVal rhs As String) As Boolean
            Return lhs.mValue <= rhs
        End Operator

        Public Shared Shadows Operator <=(ByVal lhs As String, ByVal rhs As StringParam) As Boolean
            Return lhs <= rhs.mValue
        End Operator


        Public Shared Shadows Operator <=(ByVal lhs As StringParam, ByVal rhs As StringParam) As Boolean
            Return lhs.mValue <= rhs.mValue
        End Operator

        Public Shared Shadows Operator >(ByVal lhs As StringParam, ByVal rhs As String) As Boolean
            Return lhs.mValue > rhs
        End Operator

        Public Shared Shadows Operator >(ByVal lhs As String, ByVal rhs As StringParam) As Boolean
            Return lhs > rhs.mValue
        End Operator


        Public Shared Shadows Operator >(ByVal lhs As StringParam, ByVal rhs As StringParam) As Boolean
            Return lhs.mValue > rhs.mValue
        End Operator


        Public Shared Shadows Operator <>(ByVal lhs As StringParam, ByVal rhs As String) As Boolean
            Return lhs.mValue <> rhs
        End Operator

        Public Shared Shadows Operator <>(ByVal lhs As String, ByVal rhs As StringParam) As Boolean
            Return lhs <> rhs.mValue
        End Operator


        Public Shared Shadows Operator <>(ByVal lhs As StringParam, ByVal rhs As StringParam) As Boolean
            Return lhs.mValue <> rhs.mValue
        End Operator

        Public Shared Shadows Operator =(ByVal lhs As StringParam, ByVal rhs As String) As Boolean
            Return lhs.mValue = rhs
        End Operator

        Public Shared Shadows Operator =(ByVal lhs As String, ByVal rhs As StringParam) As Boolean
            Return lhs = rhs.mValue
        End Operator


        Public Shared Shadows Operator =(ByVal lhs As StringParam, ByVal rhs As StringParam) As Boolean
            Return lhs.mValue = rhs.mValue
        End Operator


        ''' <summary>
        ''' Legt fest, welche Funktion benutzt werden soll, um einen Editierdialog zu erzeugen
        ''' </summary>
        ''' <remarks>Diese Funktion sollte unbedingt in Sub New der abgeleiteten Klasse aufgerufen werden</remarks>
        Public Shared Sub SetParamEditDlgDelegate(ByVal F As ParamEditDlgDelegate)
            mParamEditDlg = F
        End Sub

        ''' <summary>
        ''' Shared by all StringParam instances, so the last delegate set decides the edit dialog
        ''' for every string parameter.
        ''' </summary>
        Private Shared mParamEditDlg As ParamEditDlgDelegate = Nothing


        Protected Overrides Sub Validate(ByVal V As ParamValue)
            MyBase.Validate(V)
            ' Example: with MaxLen 5, "abcde" passes and "abcdef" (length 6) throws
            ' ValidationFailedException; a MaxLen of zero or below never rejects by length.
            If (mMaxLen > 0 AndAlso (CType(V, StringValue).Value.Length > mMaxLen)) Then Throw New ValidationFailedException("String ist zu lang - maximale Länge ist " & mMaxLen.ToString & " Zeichen")

        End Sub

        Public Overrides Function Parse(ByVal S As String) As ParamValue
            Dim NewVal As StringValue = New StringValue(S)

            ' Bad text surfaces here as an exception, so a caller learns of it before assigning
            ' anything.
            Validate(NewVal)
            Return NewVal
        End Function

        Public Overrides ReadOnly Property ParamEditDlg() As System.Windows.Forms.Form
            Get
                ' The form comes from the shared delegate; when none was set, no edit dialog is
                ' offered and Nothing is returned.
                If (mParamEditDlg IsNot Nothing) Then Return mParamEditDlg()

                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                ' The stored value may be Nothing, so the type is named, not taken from it.
                Return GetType(String)
            End Get
        End Property

        ''' <summary>
        ''' MaxLen is stored before the default value is validated, because Validate reads mMaxLen.
        ''' </summary>
        Public Sub New(ByVal Owner As IParamOwner, ByVal Name As String, ByVal Val As String, Optional ByVal MaxLen As Integer = Nothing)
            MyBase.New(Owner, Name)

            ' Default-Werte einstellen
            mMaxLen = MaxLen

            ' Default-Wert validieren
            Validate(New StringValue(Val))
            ' Assigned directly rather than through Value, so construction raises no
            ' OnValueChanged.
            mValue = Val
        End Sub


    End Class


    ''' <summary>
    ''' Wertebehälter für StringParam-Parameter.
    ''' </summary>
    Public Class StringValue
        Inherits ParamValue

        ''' <summary>
        ''' Plain mutable holder; checks such as the length limit happen in StringParam, not here.
        ''' </summary>
        Protected mValue As String

        ''' <summary>
        ''' Der Wert als String.
        ''' </summary>
        Public Property Value() As String
            Get
                Return mValue
            End Get

            Set(ByVal Val As String)
                mValue = Val
            End Set
        End Property

        Public Overrides ReadOnly Property UnderlyingType() As System.Type
            Get
                Return mValue.GetType()
            End Get
        End Property


        ''' <summary>
        ''' Wraps a string in a new StringValue, so a String can be supplied where a StringValue is
        ''' declared.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal V As String) As StringValue
            Return New StringValue(V)
        End Operator

        Public Shared Widening Operator CType(ByVal V As StringValue) As String
            Return V.Value
        End Operator

        Public Overrides Function ToString(ByVal Format As String, ByVal fp As System.IFormatProvider) As String
            Return mValue.ToString(fp)
        End Function

        Public Sub New(ByVal Val As String)
            mValue = Val
        End Sub

    End Class
End Namespace
