Imports EvriVia.S320.DataTypes
Imports EvriVia.Network.LinkLayer
Imports System.Net

Namespace Controller.Link

Public Class SysInfoData : Inherits MsgData
  ' <structure name="SysInfoData">

  Private mFlags As New S320Integer

  Private mRomSize As New S320Integer
  Private mRamSize As New S320Integer
  Private mFreeRam As New S320Integer
  Private mOSSize As New S320Integer
  Private mSPXError As New S320Integer
  ''' <summary>
  ''' The sixteen integers are read as one block, in index order, by S320Array.Read.
  ''' </summary>
  Private mSPXErrorAddr As New S320Array(Of S320Integer)(16)
  Private mTMSTime As New S320Integer

  Private mOSVersion As New S320CString(28)
  Private mSerial As New S320CString(20)

  Private mFuncEnable As New S320Integer

  ''' <summary>
  ''' Two integers hold the MAC address. The MacAddr getter passes element 0 and then element 1 to
  ''' MacAddress.
  ''' </summary>
  Private mMacAddr As New S320Array(Of S320Integer)(2)
  Private mLanIP As New S320Integer
  Private mLanNetMask As New S320Integer

  Private mDHCPState As New S320Integer
  Private mDHCPServer As New S320Integer
  Private mDHCPLeaseExpires As New S320Integer
  ' <var name="DHCPLeaseExpires" type="Time_t" />

  Public ReadOnly Property Flags() As UInteger
    Get
      Flags = mFlags ' <var name="Flags" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property RomSize() As Integer
    Get
      RomSize = mRomSize ' <var name="RomSize" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property RamSize() As Integer
    Get
      RamSize = mRamSize ' <var name="RamSize" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property FreeRam() As Integer
    Get
      FreeRam = mFreeRam ' <var name="FreeRam" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property OSSize() As Integer
    Get
      OSSize = mOSSize ' <var name="OSSize" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property SPXError() As Integer
    Get
      SPXError = mSPXError ' <var name="SPXError" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property SPXErrorAddr() As UInteger()
    Get
      Dim I As Integer
      ' The upper bound ElementCount - 1 gives exactly ElementCount slots. A fresh array is built
      ' on every call, so writing into the returned array does not change mSPXErrorAddr.
      Dim A(mSPXErrorAddr.ElementCount - 1) As UInteger

      For I = 0 To mSPXErrorAddr.ElementCount - 1
        A(I) = mSPXErrorAddr(I) ' <var name="SPXErrorAddr" type="Integer[16]" />
      Next

      SPXErrorAddr = A ' <var name="SPXErrorAddr" type="Integer[16]" />
    End Get
  End Property

  Public ReadOnly Property TMSTime() As UInteger
    Get
      TMSTime = mTMSTime ' <var name="TMSTime" type="TmsTime_t" />
    End Get
  End Property

  Public ReadOnly Property OSVersion() As String
    Get
      OSVersion = mOSVersion ' <var name="OSVersion" type="CString[28]" />
    End Get
  End Property

  Public ReadOnly Property Serial() As String
    Get
      Serial = mSerial ' <var name="Serial" type="CString[20]" />
    End Get
  End Property

  Public ReadOnly Property FuncEnable() As UInteger
    Get
      FuncEnable = mFuncEnable ' <var name="FuncEnable" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property MacAddr() As MacAddress
    Get
      ' A new MacAddress is built on each access from the two stored words, taken in the order 0,
      ' 1.
      MacAddr = New MacAddress(mMacAddr(0), mMacAddr(1)) ' <var name="MacAddr" type="MacAddress" />
    End Get
  End Property

  Public ReadOnly Property LanIP() As IPAddress
    Get
      ' Passing through UInteger keeps the Long within 0 to 4294967295, the range the
      ' IPAddress(Long) constructor accepts. That constructor takes the lowest byte as the first
      ' octet, so the value &H0100A8C0 yields 192.168.0.1.
      LanIP = New IPAddress(CLng(CUInt(mLanIP))) ' <var name="LanIP" type="IpAddress" />
    End Get
  End Property

  Public ReadOnly Property LanNetMask() As UInteger
    Get
      ' Unlike LanIP and DHCPServer, the net mask stays a raw UInteger and is not converted to an
      ' IPAddress.
      LanNetMask = mLanNetMask ' <var name="LanNetMask" type="IpNetMask" />
    End Get
  End Property

  Public ReadOnly Property DHCPState() As Integer
    Get
      DHCPState = mDHCPState ' <var name="DHCPState" type="Integer" />
    End Get
  End Property

  Public ReadOnly Property DHCPServer() As IPAddress
    Get
      ' This uses the same UInteger-to-Long conversion as LanIP, with the same octet order.
      DHCPServer = New IPAddress(CLng(CUInt(mDHCPServer))) ' <var name="DHCPServer" type="IpAddress" />
    End Get
  End Property

  Public ReadOnly Property DHCPLeaseExpires() As Integer
    Get
      DHCPLeaseExpires = mDHCPLeaseExpires ' <var name="DHCPLeaseExpires" type="Time_t" />
    End Get
  End Property

  ''' <summary>
  ''' Each Read pulls its field from Data in turn, so this order must match the sender's record
  ''' exactly.
  ''' </summary>
  Public Overrides Sub Read(ByVal Data As Util.RawData)
    mFlags.Read(Data)

    mRomSize.Read(Data)
    mRamSize.Read(Data)
    mFreeRam.Read(Data)
    mOSSize.Read(Data)
    mSPXError.Read(Data)
    mSPXErrorAddr.Read(Data)
    mTMSTime.Read(Data)

    mOSVersion.Read(Data)
    mSerial.Read(Data)

    mFuncEnable.Read(Data)

    mMacAddr.Read(Data)
    mLanIP.Read(Data)
    mLanNetMask.Read(Data)

    mDHCPState.Read(Data)
    mDHCPServer.Read(Data)
    mDHCPLeaseExpires.Read(Data)
  End Sub

  ' </structure>
End Class

End Namespace
