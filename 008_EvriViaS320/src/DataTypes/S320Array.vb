' A fixed-length array of S320 data elements, each created by the constructor. Reading and writing
' walk the elements in index order, so the array's wire form is its elements placed end to end.
Imports EvriVia.Util

Namespace DataTypes

Public Class S320Array(Of T As {New, S320Data}) : Inherits S320CompoundData
  ' <template name="S320Array">
  Public ReadOnly ElementCount As Integer
  Private mData() As T

  ' <prop name="Item" type="T" />

  Default Public ReadOnly Property Item(ByVal Index As Integer) As T
    Get
      Item = mData(Index)
    End Get
  End Property

  Public Overrides ReadOnly Property IsAtomic() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property RawSize() As Integer
    Get
      ' The size is element 0's RawSize multiplied by the count, which assumes every element is
      ' the same size. The constructor's check guarantees that element 0 exists.
      Return Me.ElementCount * mData(0).RawSize
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As RawData)
    Dim I As Integer
    For I = 0 To Me.ElementCount - 1
      mData(I).Read(Data)
    Next
  End Sub

  Public Overrides Sub Write(ByVal Data As RawData)
    Dim I As Integer
    For I = 0 To Me.ElementCount - 1
      mData(I).Write(Data)
    Next
  End Sub

  Public Sub New(ByVal ElementCount As Integer)
    ' A count of zero or less is rejected, so mData never ends up empty.
    If ElementCount <= 0 Then
      Throw New ArgumentOutOfRangeException("ElementCount", "ElementCount muß > 0 sein")
    End If
    Me.ElementCount = ElementCount
    ReDim mData(ElementCount - 1)
    Dim I As Integer
    For I = 0 To ElementCount - 1
      ' The New constraint on T lets each slot be filled with a fresh element, so Read can call
      ' into every slot without a null check.
      mData(I) = New T
    Next
  End Sub

  ' </template>
End Class

End Namespace
