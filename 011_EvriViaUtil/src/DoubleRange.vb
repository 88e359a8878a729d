' Holds a Start and End pair of doubles through the base Range(Of Double) and makes it both
' serializable and editable in designers. Binary serialization writes named "Start" and "End"
' entries, and the deserialization constructor reads them back by the same names. The converter
' parses text of the form "[a:b]", turns a range into a string through its ToString, and emits an
' InstanceDescriptor for the (Double, Double) constructor so designer code can recreate the value.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection

''' <summary>
''' Provides a distance.
''' </summary>
<Serializable(), TypeConverter(GetType(DoubleRangeConverter))>
Public Class DoubleRange
  Inherits Range(Of Double)
  Implements System.Runtime.Serialization.ISerializable

  ''' <summary>
  ''' These entry names must stay identical to the ones read by the deserialization constructor, or
  ''' deserialization will not find them.
  ''' </summary>
  Public Sub GetObjectData(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
    Info.AddValue("Start", Me.Start)
    Info.AddValue("End", Me.End)
  End Sub

  Public Sub New()
    MyBase.New(0, 0)
  End Sub

  Public Sub New(ByVal Info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(Info.GetDouble("Start"), Info.GetDouble("End"))
  End Sub

  Public Sub New(ByVal Start As Double, ByVal [End] As Double)
    MyBase.New(Start, [End])
  End Sub

End Class

''' <summary>
''' Converts a DoubleRange to and from a String.
''' </summary>
Friend Class DoubleRangeConverter
  Inherits System.ComponentModel.ExpandableObjectConverter
  ''' <summary>
  ''' Returning True makes edits to the expanded Start or End properties produce a new range built
  ''' by CreateInstance.
  ''' </summary>
  Public Overrides Function GetCreateInstanceSupported(ByVal Context As System.ComponentModel.ITypeDescriptorContext) As Boolean
    Return True
  End Function

  Public Overrides Function CreateInstance(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal PropertyValues As System.Collections.IDictionary) As Object
    ' Both values are converted with CDbl, so any property value CDbl accepts is turned into a
    ' Double.
    Return New DoubleRange(CDbl(PropertyValues("Start")), CDbl(PropertyValues("End")))
  End Function

  Public Overrides Function CanConvertFrom(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal SourceType As System.Type) As Boolean
    If SourceType Is GetType(String) Then
      Return True
    Else
      Return MyBase.CanConvertFrom(Context, SourceType)
    End If
  End Function

  Public Overrides Function CanConvertTo(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal DestinationType As System.Type) As Boolean
    If DestinationType Is GetType(String) Then
      Return True
    ElseIf DestinationType Is GetType(InstanceDescriptor) Then
      Return True
    Else
      Return MyBase.CanConvertTo(Context, DestinationType)
    End If
  End Function

  Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal Value As Object) As Object
    If Value.GetType Is GetType(String) Then
      Dim S As String = Value
      ' An empty string becomes the range 0 to 0 rather than an error.
      If S.Length = 0 Then
        Return New DoubleRange(0, 0)
      Else
        If Not (S.StartsWith("[") AndAlso S.EndsWith("]")) Then
          Throw New ArgumentException("Invalid DoubleRange value")
        End If
        ' For "[1.5:3]" the brackets are stripped to "1.5:3", which splits into "1.5" and "3" and
        ' gives DoubleRange(1.5, 3). Input such as "[1:2:3]" splits into three parts and is
        ' rejected.
        Dim V() As String = Split(S.Substring(1, S.Length - 2), ":")
        If V.Length <> 2 Then
          Throw New ArgumentException("Invalid DoubleRange value")
        End If
        Return New DoubleRange(CDbl(V(0)), CDbl(V(1)))
      End If
    Else
      Return MyBase.ConvertFrom(context, culture, Value)
    End If
  End Function

  Public Overrides Function ConvertTo(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal Culture As System.Globalization.CultureInfo, ByVal Value As Object, ByVal DestinationType As System.Type) As Object
    If DestinationType Is GetType(string) Then
      Return CType(Value, DoubleRange).ToString
    ElseIf DestinationType Is GetType(InstanceDescriptor) Then
      If Value Is Nothing Then Return Nothing
      With CType(Value, DoubleRange)
        ' The constructor is looked up by its two Double parameters, and the argument array passes
        ' Start first and End second to match their order.
        Dim ConstructorInfo As ConstructorInfo = GetType(DoubleRange).GetConstructor(New Type() {GetType(Double), GetType(Double)})
        Return New InstanceDescriptor(ConstructorInfo, New Object() {.Start, .End})
      End With
    Else
      Return MyBase.ConvertTo(Context, Culture, Value, DestinationType)
    End If
  End Function

End Class
