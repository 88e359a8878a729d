Imports System.Reflection
Imports EvriVia.Util

Namespace DataTypes

''' <summary>
''' A value with a fixed raw layout that is read from and written to a RawData.
''' </summary>
Public Interface IS320Data
  ReadOnly Property RawSize() As Integer
  Sub Read(ByVal Data As RawData)
  Sub Write(ByVal Data As RawData)
End Interface

''' <summary>
''' Base of all S320 data types. Two instances are equal by this base when they are of the same
''' type; derived types compare their values after that.
''' </summary>
Public MustInherit Class S320Data
  Implements IS320Data

  Public MustOverride ReadOnly Property IsAtomic() As Boolean
  Public MustOverride ReadOnly Property RawSize() As Integer Implements IS320Data.RawSize
  Public MustOverride Sub Read(ByVal Data As RawData) Implements IS320Data.Read
  Public MustOverride Sub Write(ByVal Data As RawData) Implements IS320Data.Write

  Public Overrides Function Equals(ByVal Obj As Object) As Boolean
    Return Obj IsNot Nothing AndAlso Obj.GetType() Is Me.GetType()
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return Me.GetType().GetHashCode()
  End Function
End Class

''' <summary>
''' A structure of S320Data fields, read and written in declaration order (base class fields
''' first). RawSize is the sum of the fields' sizes.
''' </summary>
Public MustInherit Class S320CompoundData
  Inherits S320Data

  Private Function Fields() As List(Of S320Data)
    Dim Types As New List(Of Type)
    Dim T As Type = Me.GetType()
    While T IsNot GetType(S320CompoundData)
      Types.Insert(0, T)
      T = T.BaseType
    End While
    Dim Ret As New List(Of S320Data)
    For Each T In Types
      Dim F() As FieldInfo = T.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
      Array.Sort(F, Function(A, B) A.MetadataToken.CompareTo(B.MetadataToken))
      For Each I As FieldInfo In F
        If GetType(S320Data).IsAssignableFrom(I.FieldType) Then Ret.Add(DirectCast(I.GetValue(Me), S320Data))
      Next
    Next
    Return Ret
  End Function

  Public Overrides ReadOnly Property IsAtomic() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property RawSize() As Integer
    Get
      Dim Size As Integer = 0
      For Each D As S320Data In Fields()
        Size += D.RawSize
      Next
      Return Size
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As RawData)
    For Each D As S320Data In Fields()
      D.Read(Data)
    Next
  End Sub

  Public Overrides Sub Write(ByVal Data As RawData)
    For Each D As S320Data In Fields()
      D.Write(Data)
    Next
  End Sub
End Class

''' <summary>
''' A 32-bit integer, 4 bytes little endian. Converts to Integer and, bit for bit, to UInteger.
''' </summary>
Public Class S320Integer : Inherits S320Data
  Public Value As Integer

  Public Overrides ReadOnly Property IsAtomic() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property RawSize() As Integer
    Get
      Return 4
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As RawData)
    Value = BitConverter.ToInt32(BitConverter.GetBytes(Data.ReadU32()), 0)
  End Sub

  Public Overrides Sub Write(ByVal Data As RawData)
    Data.WriteU32(CType(Me, UInteger))
  End Sub

  Public Overrides Function Equals(ByVal Obj As Object) As Boolean
    Return MyBase.Equals(Obj) AndAlso CType(Obj, S320Integer).Value = Value
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return Value
  End Function

  Public Shared Widening Operator CType(ByVal Source As S320Integer) As Integer
    Return Source.Value
  End Operator

  Public Shared Widening Operator CType(ByVal Source As S320Integer) As UInteger
    Return BitConverter.ToUInt32(BitConverter.GetBytes(Source.Value), 0)
  End Operator

  Public Sub New()
  End Sub

  Public Sub New(ByVal Value As Integer)
    Me.Value = Value
  End Sub
End Class

''' <summary>
''' A 32-bit IEEE single, 4 bytes little endian.
''' </summary>
Public Class S320Float : Inherits S320Data
  Public Value As Single

  Public Overrides ReadOnly Property IsAtomic() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property RawSize() As Integer
    Get
      Return 4
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As RawData)
    Value = BitConverter.ToSingle(BitConverter.GetBytes(Data.ReadU32()), 0)
  End Sub

  Public Overrides Sub Write(ByVal Data As RawData)
    Data.WriteU32(BitConverter.ToUInt32(BitConverter.GetBytes(Value), 0))
  End Sub

  Public Overrides Function Equals(ByVal Obj As Object) As Boolean
    Return MyBase.Equals(Obj) AndAlso CType(Obj, S320Float).Value = Value
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return Value.GetHashCode()
  End Function

  Public Shared Widening Operator CType(ByVal Source As S320Float) As Single
    Return Source.Value
  End Operator

  Public Sub New(Optional ByVal Value As Single = 0)
    Me.Value = Value
  End Sub
End Class

End Namespace
