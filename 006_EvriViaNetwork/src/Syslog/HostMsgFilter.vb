Imports System.Net
Imports System.Diagnostics


Namespace Syslog
''' <summary>
''' Filtert Nachrichten nach ihrem Absender
''' </summary>
''' <remarks></remarks>
Public Class HostMsgFilter
    Inherits MsgFilter


    ''' <summary>
    ''' Both values hold the address with its first byte highest, so 192.168.1.0 is &amp;HC0A80100
    ''' and the mask 255.255.255.0 is &amp;HFFFFFF00.
    ''' </summary>
    Private mAddress As UInteger
    Private mNetmask As UInteger


#Region "Properties"

    ''' <summary>
    ''' Die Zielhostadresse
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Address() As UInteger
        Get
            Return mAddress
        End Get
        Set(ByVal value As UInteger)
            mAddress = value
        End Set
    End Property


    ''' <summary>
    ''' Die zu testende Netzmaske
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Netmask() As UInteger
        Get
            Return mNetmask
        End Get
        Set(ByVal value As UInteger)
            ' Accepts only masks whose inverse is a run of low one-bits. For 0xFFFFFF00 the
            ' inverse is 0xFF, plus one is 0x100, and the AND gives 0. For 0xFF00FF00 the inverse
            ' is 0x00FF00FF, plus one is 0x00FF0100, and the AND gives 0x00FF0000, so that mask is
            ' rejected.
            If (((Not value) + 1) And (Not value)) <> 0 Then Throw New ArgumentException("Netzmaske ist ungültig")

            mNetmask = value
        End Set
    End Property

#End Region


#Region "Funktionen"

    Private Shared Function ToUInt32(ByVal A As IPAddress) As UInteger
        Dim B As Byte() = A.GetAddressBytes()
        Return (CUInt(B(0)) << 24) Or (CUInt(B(1)) << 16) Or (CUInt(B(2)) << 8) Or B(3)
    End Function


    ''' <summary>
    ''' Dient zum Prüfen, ob die Nachricht zum Client weitergeleitet werden soll
    ''' </summary>
    ''' <param name="M">Zu prüfende Nachricht</param>
    ''' <returns>Wird true zurückgegeben, so wird die Nachrichten weitergeleitet. False bedeutet,
    ''' das die Nachricht verworfen wird.
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function PassTrough(ByVal M As Msg) As Boolean
        ' Only IPv4 senders fit the 32-bit comparison. Source must not be Nothing.
        Trace.Assert(M.Source.AddressFamily = Sockets.AddressFamily.InterNetwork)

        Dim Value As UInteger = ToUInt32(M.Source.Address)

        ' Passes when all bits selected by the mask agree. The default mask of all ones requires
        ' the exact address.
        Return ((Value And mNetmask) = (mAddress And mNetmask))
    End Function

#End Region


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Address">Die zu prüfende Adresse oder Subnetadresse</param>
    ''' <param name="Netmask">Die anzuwendende Netzmaske</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Address As UInt32, Optional ByVal Netmask As UInt32 = UInt32.MaxValue)

        Me.Address = Address
        ' Set through the property so the mask check also applies in the constructor.
        Me.Netmask = Netmask

    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Address">Die zu prüfende Adresse oder Subnetadresse</param>
    ''' <param name="Netmask">Die anzuwendende Netzmaske</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Address As IPAddress, Optional ByVal Netmask As UInt32 = UInt32.MaxValue)

        Trace.Assert(Address.AddressFamily = Sockets.AddressFamily.InterNetwork)

        Me.Address = ToUInt32(Address)
        Me.Netmask = Netmask

    End Sub

End Class
End Namespace
