Imports EvriVia.S320.DataTypes

Namespace Publish

''' <summary>
''' A subscriber's request for a part of a data set: magic "S32S", data set number, offset and
''' size in 4-byte words, each a 4-byte integer.
''' </summary>
Public Class SubscribeRequest
  Inherits S320CompoundData

  Public Const Magic As Integer = &H53323353

  Private mMagic As New S320Integer(Magic)
  Private mDataSet As New S320Integer
  Private mDataOffs As New S320Integer
  Private mDataSize As New S320Integer

  Public ReadOnly Property ValidHeader() As Boolean
    Get
      Return mMagic.Value = Magic
    End Get
  End Property

  Public ReadOnly Property DataSet() As Integer
    Get
      Return mDataSet.Value
    End Get
  End Property

  Public ReadOnly Property DataOffs() As Integer
    Get
      Return mDataOffs.Value
    End Get
  End Property

  Public ReadOnly Property DataSize() As Integer
    Get
      Return mDataSize.Value
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(ByVal DataSet As Integer, ByVal DataOffs As Integer, ByVal DataSize As Integer)
    mDataSet.Value = DataSet
    mDataOffs.Value = DataOffs
    mDataSize.Value = DataSize
  End Sub
End Class

End Namespace
