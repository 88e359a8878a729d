Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization
Imports System.Net
Imports System.Reflection

''' <summary>
''' Lets text edit IPAddress properties and lets designer code serialization rebuild an IPAddress
''' value as a constructor call.
''' </summary>
Public Class IPAddressConverter
  Inherits System.ComponentModel.TypeConverter

  Public Overrides Function CanConvertFrom(ByVal Context As ITypeDescriptorContext, ByVal SourceType As System.Type) As Boolean
    ' Only an exact String type is accepted here; any other source type is decided by the base
    ' converter.
    If SourceType Is GetType(String) Then
      Return True
    Else
      Return MyBase.CanConvertFrom(Context, SourceType)
    End If
  End Function

  Public Overrides Function CanConvertTo(ByVal Context As ITypeDescriptorContext, ByVal DestinationType As Type) As Boolean
    ' Conversion to String is not listed here because the base TypeConverter already reports it.
    If DestinationType Is GetType(InstanceDescriptor) Then
      Return True
    Else
      Return MyBase.CanConvertTo(Context, DestinationType)
    End If
  End Function

  Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal Value As Object) As Object
    If Value.GetType Is GetType(String) Then
      Dim S As String = Value
      If S.Length = 0 Then
        ' Empty text gives a fresh IPAddress holding the bytes of IPAddress.None rather than the
        ' shared None instance.
        Return New IPAddress(IPAddress.None.GetAddressBytes)
      Else
        ' Parse throws FormatException for text that is not a valid IPv4 or IPv6 address.
        Return IPAddress.Parse(S)
      End If
    Else
      Return MyBase.ConvertFrom(context, culture, Value)
    End If
  End Function

  Public Overrides Function ConvertTo(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal Culture As System.Globalization.CultureInfo, ByVal Value As Object, ByVal DestinationType As System.Type) As Object
    If DestinationType Is GetType(String) Then
      ' The culture argument is ignored; the address's own ToString gives the text.
      Return CType(Value, IPAddress).ToString
    ElseIf DestinationType Is GetType(InstanceDescriptor) Then
      If Value Is Nothing Then Return Nothing
      Dim IP As IPAddress = CType(Value, IPAddress)
      ' The Byte() constructor accepts 4 bytes for IPv4 and 16 for IPv6, so both round-trip
      ' through designer code.
      Dim ConstructorInfo As ConstructorInfo = GetType(IPAddress).GetConstructor(New Type() {GetType(Byte())})
      Return New InstanceDescriptor(ConstructorInfo, New Object() {IP.GetAddressBytes})
    Else
      ' Any other destination type is handled by the base converter.
      Return MyBase.ConvertTo(Context, Culture, Value, DestinationType)
    End If
  End Function

End Class
