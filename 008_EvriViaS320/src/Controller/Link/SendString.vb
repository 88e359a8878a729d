' Defines the numeric facility codes for text messages and a message type that decodes one such
' message from received raw data. Read takes a facility integer first and then a C-string field of
' up to 255 bytes, so the order of the two Read calls defines the layout on the wire.
Imports EvriVia.S320.DataTypes

Namespace Controller.Link


Public NotInheritable Class SendStringFacility
  Inherits Object
  ' <enumeration name="SendStringFacility">

  Public Const Fail As Integer = 0
  ''' <summary>
  ''' The codes are plain integer constants, not an Enum, so Facility can carry any received value,
  ''' including one not listed here.
  ''' </summary>
  Public Const Critical As Integer = 5
  Public Const [Error] As Integer = 6
  Public Const Warning As Integer = 7
  Public Const Debug As Integer = 10
  Public Const SPXTerm As Integer = 11
  Public Const Info As Integer = 20
  Public Const Terminal As Integer = 50
  Public Const User As Integer = 10000
  Public Const Graph As Integer = 11000

  ' </enumeration>
End Class

Public Class SendStringData : Inherits MsgData
  ' <structure name="SendStringData">

  Private mFacility As New S320Integer
  ''' <summary>
  ''' A field size of 255 is the largest that S320CString accepts.
  ''' </summary>
  Private mMessage As New S320CString(255)

  Public ReadOnly Property Facility() As Integer
    Get
      Facility = mFacility ' <var name="Facility" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property Message() As String
    Get
      Message = mMessage ' <var name="Message" type="CString[255]" />
    End Get
  End Property

  Public Overrides Sub Read(ByVal Data As Util.RawData)
    mFacility.Read(Data)
    mMessage.Read(Data)
  End Sub

  ' </structure>
End Class

End Namespace
