' Three wire-format value types: a boolean sent as a 32-bit unsigned integer, a fixed-size
' C-string field, and a string with a 32-bit length prefix and a fixed maximum length. Each type
' reports its RawSize, reads itself from and writes itself to RawData, compares by its stored
' value, and converts implicitly to and from the plain .NET type.
Imports EvriVia.Util

Namespace DataTypes

Public Class S320Boolean : Inherits S320Data
  ' <class name="S320Boolean">
  Private mVal As Boolean = False
  Public Const Size As Integer = 4

  ' <prop name="Value" type="Boolean" />

  Public Property Value() As Boolean
    Get
      Value = mVal
    End Get
    Set(ByVal Value As Boolean)
      mVal = Value
    End Set
  End Property

  Public Overrides ReadOnly Property IsAtomic() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property RawSize() As Integer
    Get
      Return Size
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As RawData)
    ' Any nonzero 32-bit value reads as True. Writing produces only 1 or 0, so a received 5 goes
    ' back out as 1.
    mVal = Data.ReadU32 <> 0
  End Sub

  Public Overrides Sub Write(ByVal Data As RawData)
    If mVal Then
      Data.WriteU32(&H1)
    Else
      Data.WriteU32(&H0)
    End If
  End Sub

  Public Overrides Function Equals(ByVal Obj As Object) As Boolean
    ' OrElse stops at a failed base comparison, so the cast to S320Boolean and the value
    ' comparison run only after the base check passes.
    If Not MyBase.Equals(Obj) OrElse CType(Obj, S320Boolean).mVal <> mVal Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Shared Operator =(ByVal lhs As S320Boolean, ByVal rhs As Boolean) As Boolean
    ' The operators read lhs.mVal directly, so they need a non-Nothing left operand.
    Return lhs.mVal = rhs
  End Operator

  Public Shared Operator <>(ByVal lhs As S320Boolean, ByVal rhs As Boolean) As Boolean
    Return lhs.mVal <> rhs
  End Operator

  Public Shared Widening Operator CType(ByVal Source As S320Boolean) As Boolean
    Return Source.mVal
  End Operator

  Public Shared Widening Operator CType(ByVal Val As Boolean) As S320Boolean
    Return New S320Boolean(Val)
  End Operator

  Public Sub New(Optional ByVal Val As Boolean = False)
    mVal = Val
  End Sub

  ' </class>
End Class

Public Class S320CString : Inherits S320Data
  ' <class name="S320CString">
  Private mSize As Integer
  Private mVal As String

  Public Overrides ReadOnly Property IsAtomic() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property RawSize() As Integer
    Get
      Return mSize
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As RawData)
    ' Asks GetStr for mSize bytes starting at the current position of Data.
    mVal = Data.GetStr(Data.Position, mSize)
  End Sub

  Public Overrides Sub Write(ByVal Data As RawData)
    Data.WriteString(mVal)
    ' The padding equals mSize minus the text length. For "ABC" in a 20-byte field, WriteZero gets
    ' 17.
    Data.WriteZero(mSize - mVal.Length)
  End Sub

  Public Overrides Function Equals(ByVal Obj As Object) As Boolean
    If Not MyBase.Equals(Obj) OrElse CType(Obj, S320CString).mVal <> mVal Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Shared Operator =(ByVal lhs As S320CString, ByVal rhs As String) As Boolean
    Return lhs.mVal = rhs
  End Operator

  Public Shared Operator <>(ByVal lhs As S320CString, ByVal rhs As String) As Boolean
    Return lhs.mVal <> rhs
  End Operator

  Public Shared Widening Operator CType(ByVal Source As S320CString) As String
    Return Source.mVal
  End Operator

  Public Shared Widening Operator CType(ByVal Val As String) As S320CString
    ' Size is the length plus one, at least 2. Longer than 254 characters gives more than 255, and
    ' the constructor rejects that.
    Return New S320CString(Val, Math.Max(2, Val.Length + 1))
  End Operator

  Public Sub New(ByVal Val As String, Optional ByVal Size As Integer = 255)
    ' The allowed sizes are 2 to 255. Or evaluates both bounds, which is harmless here.
    If Size < 2 Or Size > 255 Then
      Throw New ArgumentException("Invalid string size")
    End If
    mSize = Size
    mVal = Val
  End Sub

  Public Sub New(Optional ByVal Size As Integer = 255)
    If Size < 2 Or Size > 255 Then
      Throw New ArgumentException("Invalid string size")
    End If
    mSize = Size
    ' Starts as an empty string, so Write works on a new instance without a value being set first.
    mVal = ""
  End Sub

  ' </class>
End Class

Public Class S320String : Inherits S320Data
  ' <class name="S320String">
  Private mMaxLen As Integer ' <var name="MaxLen" type="Integer" />
  ''' <summary>
  ''' The setter keeps mVal no longer than mMaxLen, and Read rejects a longer length prefix.
  ''' </summary>
  Private mVal As String

  ' <prop name="Value" type="string" mode="read-write" />

  Public Property Value() As String
    Get
      Value = mVal
    End Get
    Set(ByVal Val As String)
      If Val.Length > mMaxLen Then
        Throw New ArgumentOutOfRangeException("Val.Length > MaxLen")
      End If
      mVal = Val
    End Set
  End Property

  Public Overrides ReadOnly Property IsAtomic() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property RawSize() As Integer
    Get
      ' The size is a 4-byte length prefix, mMaxLen bytes of text and one extra byte. With MaxLen
      ' 255 this gives 260.
      Return 4 + mMaxLen + 1
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As RawData)
    Dim L As UInteger = Data.ReadU32
    ' A length prefix above the maximum is refused before any text is read, so the skip below can
    ' never become negative from the received length.
    If L > mMaxLen Then
      Throw New ApplicationException("String length overflow in received data")
    End If
    mVal = Data.ReadString(CInt(L))
    ' Skipping the rest of the field moves Data to the field's end. With MaxLen 10 and a length of
    ' 3, the skip is 8, and 4 + 3 + 8 = 15, which equals RawSize.
    Data.Skip(mMaxLen - mVal.Length + 1)
  End Sub

  Public Overrides Sub Write(ByVal Data As RawData)
    Data.WriteU32(CUInt(mVal.Length))
    Data.WriteString(mVal)
    ' This mirrors Read, writing zeros instead of skipping so that the field is always RawSize
    ' bytes.
    Data.WriteZero(mMaxLen - mVal.Length + 1)
  End Sub

  Public Overrides Function Equals(ByVal Obj As Object) As Boolean
    If Not MyBase.Equals(Obj) OrElse CType(Obj, S320String).mVal <> mVal Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Shared Operator =(ByVal lhs As S320String, ByVal rhs As String) As Boolean
    Return lhs.mVal = rhs
  End Operator

  Public Shared Operator <>(ByVal lhs As S320String, ByVal rhs As String) As Boolean
    Return lhs.mVal <> rhs
  End Operator

  Public Shared Widening Operator CType(ByVal Source As S320String) As String
    Return Source.mVal
  End Operator

  Public Shared Widening Operator CType(ByVal Val As String) As S320String
    ' Conversion from a plain string always uses a maximum length of 255, so a longer string
    ' throws in the Value setter.
    Return New S320String(Val, 255)
  End Operator

  Public Sub New(ByVal Val As String, Optional ByVal MaxLen As Integer = 255)
    ' The allowed maximum lengths are 1 to 255, one lower than S320CString, because the length
    ' prefix stands in for a terminating byte.
    If MaxLen < 1 Or MaxLen > 255 Then
      Throw New ArgumentException("Invalid string size")
    End If
    mMaxLen = MaxLen
    ' Through the property, so a text longer than MaxLen is rejected here too.
    Value = Val
  End Sub

  Public Sub New(ByVal MaxLen As Integer)
    If MaxLen < 1 Or MaxLen > 255 Then
      Throw New ArgumentException("Invalid string size")
    End If
    mMaxLen = MaxLen
    mVal = ""
  End Sub

  ' </class>
End Class

End Namespace
