Imports System.Net
Imports EvriVia.S320.DataTypes
Imports EvriVia.Util
Imports EvriVia.Network.LinkLayer

Namespace Controller

''' -----------------------------------------------------------------------------
''' <summary>
''' Frame mit Ankündigungsdaten eines Controllers
''' </summary>
''' -----------------------------------------------------------------------------
Public Class DiscoveryData
	Inherits S320CompoundData

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Magic number.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mMagic As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Struktur Version
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mVersion As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Seriennummer des Controllers
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mSerial As New S320CString(20)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Betriebssystem Version
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mOSVersion As New S320CString(28)

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' 1. Teil der MAC-Adresse.
	''' Wert gehört signed hier in Network-Byteorder (big endian)
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mMacAddress0 As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' 2. Teil der MAC-Adresse.
	''' Wert gehört signed hier in Network-Byteorder (big endian)
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mMacAddress1 As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' IP-Adresse des Controllers
	''' Wert ist in Little-Endian abgelegt und gehört unsigned interpretiert!
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mLanAddr As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Netzwerksmaske des Controllers
	''' Wert ist in Little-Endian abgelegt und gehört unsigned interpretiert!
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mLanNetmask As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Funktionen die freigeschaltet sind als Bitfeld
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mFuncEnable As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Größe des ROM's, also ROM-Bänke A und B.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mRomSize As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Größe des vom S320 reservierten RAM's.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mRamSize As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Größe des freien RAM's wo wir das Betriebssystem reinladen oder booten.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mOSSize As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Systemzeit in Linux-Epoche
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mTime As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Statusflags der Box: Lauft ein Programm, Remote-Display ist verfügbar...
	''' </summary>
	''' -----------------------------------------------------------------------------
	Private mFlags As New S320Integer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Magic number.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property Magic() As UInt32
		Get
			' Raw values are exposed as UInt32 so values with the top bit set compare correctly
			' against UI constants.
			Return CType(mMagic, UInt32)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Struktur Version
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property Version() As UInt32
		Get
			Return CType(mVersion, UInt32)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Seriennummer des Controllers
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property Serial() As String
		Get
			Return CType(mSerial, String)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Betriebssystem Version
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property OSVersion() As String
		Get
			Return CType(mOSVersion, String)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' MAC-Adresse des Controllers
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property MacAddress() As MacAddress
		Get
			Return New MacAddress(CType(mMacAddress0, UInt32), CType(mMacAddress1, UInt32))
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' IP-Adresse des Controllers
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property LanAddr() As IPAddress
		Get
			Return GenerateIP(mLanAddr)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Netzwerksmaske des Controllers
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property LanNetmask() As IPAddress
		Get
			Return GenerateIP(mLanNetmask)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Funktionen die freigeschaltet sind als Bitfeld
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property FuncEnable() As UInt32
		Get
			Return CType(mFuncEnable, UInt32)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Größe des ROM's, also ROM-Bänke A und B.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property RomSize() As UInt32
		Get
			Return CType(mRomSize, UInt32)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Größe des vom S320 reservierten RAM's.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property RamSize() As UInt32
		Get
			Return CType(mRamSize, UInt32)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Größe des freien RAM's wo wir das Betriebssystem reinladen oder booten.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property OSSize() As UInt32
		Get
			Return CType(mOSSize, UInt32)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Systemzeit in Linux-Epoche
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property Time() As UInt32
		Get
			Return CType(mTime, UInt32)
		End Get
	End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Statusflags der Box: Lauft ein Programm, Remote-Display ist verfügbar...
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public ReadOnly Property Flags() As DiscoverFlags
		Get
			' Converting to the enum does not drop undefined bits; they are carried along.
			Return CType(CType(mFlags, UInt32), DiscoverFlags)
		End Get
	End Property

	Public ReadOnly Property SPXRunning() As Boolean
		Get
			' A flag counts as set when its bit is 1, whatever the other bits hold.
			Return Not ((Flags And DiscoverFlags.SPXRunning) = 0)
		End Get
	End Property

	Public ReadOnly Property HasRemoteDisplay() As Boolean
		Get
			Return Not ((Flags And DiscoverFlags.RemoteDisplay) = 0)
		End Get
	End Property

	Public ReadOnly Property SupportsLinkConnected() As Boolean
		Get
			Return Not ((Flags And DiscoverFlags.LinkConnectedSupported) = 0)
		End Get
	End Property

	''' <summary>
	''' Read independently of SupportsLinkConnected; this getter does not check it.
	''' </summary>
	Public ReadOnly Property LinkConnected() As Boolean
		Get
			Return Not ((Flags And DiscoverFlags.LinkConnected) = 0)
		End Get
	End Property

	''' <summary>
	''' Reverses the four bytes of the word. If the converted value is &amp;HC0A8010A, the swap
	''' gives &amp;H0A01A8C0, which IPAddress(Int64) reads low byte first as 192.168.1.10.
	''' </summary>
	Protected Function GenerateIP(ByVal Addr As S320Integer) As IPAddress
		Dim i As UInt32 = CType(Addr, UInt32)

		Dim v As UInt32 = ((i << 24) And &HFF000000UI) Or ((i << 8) And &HFF0000UI) Or _
			((i >> 8) And &HFF00UI) Or ((i >> 24) And &HFFUI)

		' Widening UInt32 to Int64 keeps values like &HFFFFFFFF positive, as the IPAddress
		' constructor expects.
		Return New IPAddress(CType(v, Int64))
	End Function

	''' <summary>
	''' Fields are read in wire order and Write uses the same order. A field that is added or moved
	''' must be changed in both lists.
	''' </summary>
	Public Overrides Sub Read(ByVal Data As RawData)
		mMagic.Read(Data)
		mVersion.Read(Data)
		mSerial.Read(Data)
		mOSVersion.Read(Data)

		mMacAddress0.Read(Data)
		mMacAddress1.Read(Data)
		mLanAddr.Read(Data)
		mLanNetmask.Read(Data)
		mFuncEnable.Read(Data)

		mRomSize.Read(Data)
		mRamSize.Read(Data)
		mOSSize.Read(Data)
		mTime.Read(Data)
		mFlags.Read(Data)
	End Sub

	Public Overrides Sub Write(ByVal Data As RawData)
		mMagic.Write(Data)
		mVersion.Write(Data)
		mSerial.Write(Data)
		mOSVersion.Write(Data)

		mMacAddress0.Write(Data)
		mMacAddress1.Write(Data)
		mLanAddr.Write(Data)
		mLanNetmask.Write(Data)
		mFuncEnable.Write(Data)

		mRomSize.Write(Data)
		mRamSize.Write(Data)
		mOSSize.Write(Data)
		mTime.Write(Data)
		mFlags.Write(Data)
	End Sub

	Public Sub New()
		MyBase.New()
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Prüft, ob die Daten den Feldern "Magic", "Version", "Serial" und "Flags" 
	''' gültige Werte enthalten.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Function IsValid() As Boolean
		' Rejects frames whose Magic is not this constant, whose Version is not 0, or whose serial
		' is not exactly 7 characters.
		If Not Magic = &H30333253UI _
			OrElse Not Version = 0 _
			OrElse Not Serial.Length = 7 Then
			Return False
		End If

		' Any exception from converting the flags word marks the frame invalid instead of escaping
		' to the discovery worker.
		Try
			Dim f As DiscoverFlags = Flags
		Catch ex As Exception
			Return False
		End Try

		' Addresses, sizes, time and the MAC words are not checked.
		Return True
	End Function
End Class

End Namespace
