Namespace Application

    ''' <summary>
    ''' One read-parameter record. The field order in Read and Write is the data layout.
    ''' </summary>
    Public Class S320ReadParam
        Inherits DataTypes.S320CompoundData

#Region "Private Members"

        ''' <summary>
        ''' Every field wrapper is created when the object is built, and Read and Write work on
        ''' these same objects. One instance can therefore be filled, read back and reused without
        ''' new allocations. Only the float gets an explicit starting value of 0.
        ''' </summary>
        Private mVal As New DataTypes.S320Float(0)
        Private mError As New DataTypes.S320Integer
        Private mDim As New DataTypes.S320Integer
        Private mUnit As New DataTypes.S320Integer
        Private mDigits As New DataTypes.S320Integer
        ''' <summary>
        ''' The text field is the last one read and written, so it ends the record.
        ''' </summary>
        Private mDesc As New DataTypes.S320String(19)

        ''' <summary>
        ''' Must equal the bytes consumed by Read.
        ''' </summary>
        Public Const Size As Integer = 44

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Returns the fixed constant rather than adding up the field sizes, so it stays correct
        ''' only while Size matches the fields.
        ''' </summary>
        Public Overrides ReadOnly Property RawSize() As Integer
            Get
                Return Size
            End Get
        End Property

        ''' <summary>
        ''' The getter converts the wrapper with CSng, and the setter updates the existing wrapper
        ''' in place, so the next Write emits the new value.
        ''' </summary>
        Public Property Val() As Single
            Get
                Return CSng(mVal)
            End Get
            Set(ByVal value As Single)
                mVal.Value = value
            End Set
        End Property

        ''' <summary>
        ''' The setter does no range check, so a value outside IsValid's 0..6 can be stored and
        ''' written.
        ''' </summary>
        Public Property ErrCode() As Integer
            Get
                Return CInt(mError)
            End Get
            Set(ByVal value As Integer)
                mError.Value = value
            End Set
        End Property

        ''' <summary>
        ''' IsValid uses this value as the index into the dimension table, so changing it can make a
        ''' stored Unit invalid.
        ''' </summary>
        Public Property Dimension() As Integer
            Get
                Return CInt(mDim)
            End Get
            Set(ByVal value As Integer)
                mDim.Value = value
            End Set
        End Property

        Public Property Unit() As Integer
            Get
                Return CInt(mUnit)
            End Get
            Set(ByVal value As Integer)
                mUnit.Value = value
            End Set
        End Property

        Public Property Digits() As Integer
            Get
                Return CInt(mDigits)
            End Get
            Set(ByVal value As Integer)
                mDigits.Value = value
            End Set
        End Property

        Public Property Desc() As String
            Get
                Return CStr(mDesc)
            End Get
            Set(ByVal value As String)
                mDesc.Value = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The order must match Write and the record layout. Reordering shifts every later field.
        ''' </summary>
        Public Overrides Sub Read(ByVal RawData As Util.RawData)
            mVal.Read(RawData)
            mError.Read(RawData)
            mDim.Read(RawData)
            mUnit.Read(RawData)
            mDigits.Read(RawData)
            mDesc.Read(RawData)
        End Sub

        ''' <summary>
        ''' Mirrors Read field for field, so writing a record and reading it back yields the same
        ''' values.
        ''' </summary>
        Public Overrides Sub Write(ByVal RawData As Util.RawData)
            mVal.Write(RawData)
            mError.Write(RawData)
            mDim.Write(RawData)
            mUnit.Write(RawData)
            mDigits.Write(RawData)
            mDesc.Write(RawData)
        End Sub

        Public Function IsValid() As Boolean
            ' The dimension is checked before the unit, because the valid unit range comes from
            ' that dimension. Accepted ranges are error 0..6 and digits 0..5.
            If ErrCode < 0 OrElse ErrCode > 6 Then Return False
            If Dimension < 0 OrElse Dimension >= EvriVia.Scientific.Dimension.Count Then Return False
            If Unit < 0 OrElse Unit >= EvriVia.Scientific.Dimension.ByNumber(Dimension).UnitCount Then Return False
            If Digits < 0 OrElse Digits > 5 Then Return False
            Return True
        End Function

#End Region

        ''' <summary>
        ''' Only calls the base constructor; the field initializers supply the defaults.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
