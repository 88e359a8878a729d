' Holds one R-parameter: its value and error code, description text, unit and digit count, wrapped
' around a FloatParam that Initialize creates. Every constructor goes through Initialize, which
' checks the number (0–2999) and builds mParam before any property can use it. New data arrives
' through the two Update overloads or through Invalidate. Each of these returns whether anything
' changed and stamps LastUpdate, but none raises DataChanged, so the owner must call OnDataChanged
' afterwards. A parameter that enters an error state has its value set to 0. DataSet and DataOffs
' can be changed later only if the parameter has no Program.
Imports EvriVia.Scientific
Imports EvriVia.Util.Parameter

Namespace Application

    Public Class ReadParam

#Region "Public Declarations"

        Public Delegate Sub DataChangedDelegate(ByVal R As ReadParam)

        ''' <summary>
        ''' Raised only from OnDataChanged, never by Update, Invalidate or the property setters.
        ''' </summary>
        Public Event DataChanged(ByVal R As ReadParam)

#End Region

#Region "Private Declarations"

        Private mNumber As Integer
        Private mProgram As Program
        ''' <summary>
        ''' Starts as ENOTREAD, so HasError is True until the first good update arrives.
        ''' </summary>
        Private mErrCode As ReadParamError = Application.ReadParamError.ENOTREAD
        Private mParam As FloatParam
        ''' <summary>
        ''' The 19-character limit is checked only in the Text setter; Initialize and Update assign
        ''' this field directly.
        ''' </summary>
        Private mText As String = ""
        Private mDigits As Integer = 0
        Private mUpdateType As UpdateType = UpdateType.NotUpdated
        ''' <summary>
        ''' The LastUpdate setter converts to UTC, but Update and Invalidate store the timestamp
        ''' exactly as it is passed in.
        ''' </summary>
        Private mLastUpdate As DateTime = DateTime.UtcNow
        ''' <summary>
        ''' Constructors that take no data set put -1 here.
        ''' </summary>
        Private mDataSet As Integer
        Private mDataOffs As Integer

#End Region

#Region "Public Properties"

        ''' <summary>The R-Parameter number.</summary>
        Public ReadOnly Property Number() As Integer
            Get
                Return mNumber
            End Get
        End Property

        ''' <summary>The formatted R-Parameter name.</summary>
        Public Overridable ReadOnly Property Name() As String
            Get
                ' Number 7 gives "R0007".
                Return GenerateName(mNumber)
            End Get
        End Property

        Public ReadOnly Property Program() As Program
            Get
                Return mProgram
            End Get
        End Property

        Public Property ErrCode() As ReadParamError
            Get
                Return mErrCode
            End Get
            Set(ByVal value As ReadParamError)
                mErrCode = value
                ' Any assignment zeroes the value, including an assignment of EOK.
                mParam.Value = New FloatValue(0)
            End Set
        End Property

        Public ReadOnly Property HasError() As Boolean
            Get
                ' ENOTREAD and every other non-EOK code count as errors.
                Return mErrCode <> ReadParamError.EOK
            End Get
        End Property

        Public ReadOnly Property Param() As FloatParam
            Get
                Return mParam
            End Get
        End Property


        Public Property Value() As Double
            Get
                Return CDbl(mParam)
            End Get
            Set(ByVal value As Double)
                ' In an error state the write happens even if the value is unchanged, and it
                ' clears the error. For example, a parameter in EFAIL with value 0 that is set to
                ' 0 becomes EOK.
                If mParam <> value OrElse mErrCode <> ReadParamError.EOK Then
                    mParam.Value = New FloatValue(value)
                    mErrCode = ReadParamError.EOK
                End If
            End Set
        End Property

        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                If value.Length > 19 Then Throw New ArgumentException("Text length must not exceed 19 chars")
                mText = value
            End Set
        End Property

        Public ReadOnly Property CleanText() As String
            Get
                ' A VB Static local in an instance member is kept per instance, so each ReadParam
                ' compiles this pattern once. The pattern matches a backslash, an optional '-',
                ' '!' or space, digits, then U or P.
                Static R As New System.Text.RegularExpressions.Regex("\\[-! ]?\d+[UP]")
                ' A count of -1 replaces every match, and Trim strips only the ends. "Temp \-3P
                ' deg" becomes "Temp  deg" with both inner spaces kept.
                Return Trim(R.Replace(mText, "", -1))
            End Get
        End Property

        Public Property Unit() As Unit
            Get
                Return mParam.Unit
            End Get
            Set(ByVal value As Unit)
                mParam.Unit = value
            End Set
        End Property

        Public Property Digits() As Integer
            Get
                Return mDigits
            End Get
            Set(ByVal value As Integer)
                ' Zero is allowed; only negative values are rejected.
                If value < 0 Then Throw New ArgumentOutOfRangeException("Digits", "Number of fractional digits must be zero or positive")
                mDigits = value
            End Set
        End Property

        Public Property UpdateType() As UpdateType
            Get
                Return mUpdateType
            End Get
            Set(ByVal value As UpdateType)
                If mUpdateType = value Then Return
                mUpdateType = value
            End Set
        End Property

        Public Property LastUpdate() As DateTime
            Get
                Return mLastUpdate
            End Get
            Set(ByVal value As DateTime)
                mLastUpdate = value.ToUniversalTime
            End Set
        End Property

        Public Property DataSet() As Integer
            Get
                Return mDataSet
            End Get
            Set(ByVal Value As Integer)
                ' Only a parameter constructed with a Nothing program can have its DataSet changed
                ' afterwards.
                If Not mProgram Is Nothing Then Throw New InvalidOperationException("Cannot change DataSet if program is assigned")
                mDataSet = Value
            End Set
        End Property

        Public Property DataOffs() As Integer
            Get
                Return mDataOffs
            End Get
            Set(ByVal Value As Integer)
                If Not mProgram Is Nothing Then Throw New InvalidOperationException("Cannot change DataOffs if program is assigned")
                mDataOffs = Value
            End Set
        End Property

#End Region

#Region "Public Methods"

        Public Shared Function GenerateName(ByVal Number As Integer) As String
            ' Numbers up to 2999 always fit the four-digit pattern.
            Return "R" & Format(Number, "0000")
        End Function

        ''' <summary>
        ''' Callers run this after a batch of Update or Invalidate calls to notify listeners once
        ''' per parameter.
        ''' </summary>
        Public Overridable Sub OnDataChanged()
            RaiseEvent DataChanged(Me)
        End Sub

        ''' <returns>The formatted R-Parameter name.</returns>
        Public Overrides Function ToString() As String
            Return Name
        End Function

        ''' <summary>Updates the R-Parameter</summary>
        ''' <param name="Timestamp">Timestamp of the update</param>
        ''' <param name="P">New parameter data</param>
        ''' <returns>True if any of the R-Parameter data changed, False otherwise.</returns>
        Public Overridable Function Update(ByVal Timestamp As DateTime, ByVal P As S320ReadParam) As Boolean
            Dim Result As Boolean = False
            ' Invalid data moves the parameter into EBADDATA once. Later invalid records return
            ' False and only refresh the timestamp.
            If P.IsValid Then
                ' The device's raw error number is cast straight into the enum.
                Dim e As ReadParamError = CType(P.ErrCode, ReadParamError)
                If e <> mErrCode Then
                    mErrCode = e
                    Result = True
                End If
                If mErrCode = ReadParamError.EOK Then
                    ' The comparison runs before the overwrite, so Result reflects the old value.
                    If mParam <> P.Val Then Result = True
                    mParam.Value = New FloatValue(P.Val)
                Else
                    ' In an error state the device value is ignored and replaced by 0.
                    mParam.Value = New FloatValue(0)
                End If
                If mText <> P.Desc Then
                    mText = P.Desc
                    Result = True
                End If
                ' The dimension is looked up on every valid update, even when nothing else
                ' changes.
                Dim D As Dimension = Dimension.ByNumber(P.Dimension)
                ' Or evaluates both sides. If the device keeps unit number 2 but switches
                ' dimension, the unit is replaced by unit 2 of the new dimension.
                If mParam.Unit.Number <> P.Unit Or mParam.Dimension.Number <> P.Dimension Then
                    mParam.Unit = D.Unit(P.Unit)
                    Result = True
                End If
                If mDigits <> P.Digits Then
                    mDigits = P.Digits
                    Result = True
                End If
            ElseIf mErrCode <> ReadParamError.EBADDATA Then
                mErrCode = ReadParamError.EBADDATA
                mParam.Value = New FloatValue(0)
                Result = True
            End If
            ' The timestamp is stamped whether or not anything changed.
            mLastUpdate = Timestamp
            Return Result
        End Function

        ''' <summary>Updates short data</summary>
        ''' <param name="Timestamp">Timestamp of the update</param>
        ''' <param name="Val">New parameter value</param>
        ''' <returns>True if any of the R-Parameter data changed, False otherwise.</returns>
        Public Overridable Function Update(ByVal Timestamp As DateTime, ByVal Val As Double) As Boolean
            ' A parameter that is EOK with value 5 and receives 5 returns False and only gets a
            ' new timestamp. A parameter in EFAIL that receives 0 returns True and becomes EOK.
            Dim Result As Boolean = mErrCode <> ReadParamError.EOK OrElse mParam <> Val
            If Result Then
                mParam.Value = New FloatValue(Val)
                mErrCode = ReadParamError.EOK
            End If
            mLastUpdate = Timestamp
            Return Result
        End Function

        Public Function Invalidate(ByVal Timestamp As DateTime, Optional ByVal ErrorCode As ReadParamError = ReadParamError.EFAIL) As Boolean
            Dim Result As Boolean = False
            ' Returns True only on the first change into ErrorCode. Repeated calls just refresh
            ' LastUpdate.
            If mErrCode <> ErrorCode Then
                mErrCode = ErrorCode
                mParam.Value = New FloatValue(0)
                Result = True
            End If
            mLastUpdate = Timestamp
            Return Result
        End Function

#End Region

#Region "Initialization"

        Public Sub Initialize(ByVal P As Program, _
                              ByVal Number As Integer, _
                              ByVal Unit As Unit, _
                              ByVal Digits As Integer, _
                              ByVal Text As String, _
                              ByVal DataSet As Integer, _
                              ByVal DataOffs As Integer)
            ' The check runs before any field is assigned.
            If Number < 0 Or Number > 2999 Then Throw New ArgumentOutOfRangeException("Number", "The number of an R-Parameter must be between 0 and 2999")
            mProgram = P
            mNumber = Number
            ' Goes through the Digits property so that a negative count is rejected.
            Me.Digits = Digits
            mText = Text
            mDataSet = DataSet
            mDataOffs = DataOffs
            ' Must run after mNumber is set, because Name is built from it. The accepted range is
            ' -10^28 to 10^38, and the start value is 0.
            mParam = New FloatParam(P, Name, Unit, New Util.Range(Of Double)(-10 ^ 28, 10 ^ 38), 0)
        End Sub

        Public Sub New(ByVal P As Program, ByVal Number As Integer)
            MyBase.New()
            ' Passes DataSet -1 and offset 0, and skips the 0–9 data set check that the data set
            ' constructors apply.
            Initialize(P, Number, Nothing, 0, "", -1, 0)
        End Sub

        ''' <param name="Number">Number of the parameter</param>
        ''' <exception cref="ArgumentOutOfRangeException">if the Number is out of range.</exception>
        Public Sub New(ByVal P As Program, ByVal Number As Integer, ByVal Unit As Unit, ByVal Digits As Integer, ByVal Text As String)
            MyBase.New()
            Initialize(P, Number, Unit, Digits, Text, -1, 0)
        End Sub

        ''' <param name="Number">Number of the parameter</param>
        ''' <param name="DataSet">Data set number.</param>
        ''' <param name="DataOffs">Data set offset.</param>
        ''' <exception cref="ArgumentOutOfRangeException">if the Number is out of range.</exception>
        Public Sub New(ByVal P As Program, ByVal Number As Integer, ByVal DataSet As Integer, ByVal DataOffs As Integer)
            MyBase.New()
            ' This check runs before Initialize, so a bad DataSet throws before the number is
            ' checked.
            If DataSet < 0 Or DataSet > 9 Then Throw New ArgumentOutOfRangeException("DataSet", "The data set of an R-Parameter must be between 0 and 9")
            ' No parameter is named Digits here, so this passes the Digits property, which is
            ' still 0 at this point.
            Initialize(P, Number, Nothing, Digits, "", DataSet, DataOffs)
        End Sub

        ''' <summary>
        ''' Creates a new ReadParam class with the specified number.
        ''' </summary>
        ''' <param name="Number">Number of the parameter</param>
        ''' <exception cref="ArgumentOutOfRangeException">if the Number is out of range.</exception>
        Public Sub New(ByVal P As Program, ByVal Number As Integer, ByVal Unit As Unit, ByVal Digits As Integer, ByVal Text As String, ByVal DataSet As Integer, ByVal DataOffs As Integer)
            MyBase.New()
            If DataSet < 0 Or DataSet > 9 Then Throw New ArgumentOutOfRangeException("DataSet", "The data set of an R-Parameter must be between 0 and 9")
            Initialize(P, Number, Unit, Digits, Text, DataSet, DataOffs)
        End Sub

#End Region

    End Class

End Namespace
