' Holds a six-byte hardware address, built from a 64-bit value, a pair of 32-bit values or a byte
' array, and formats it as colon-separated lowercase hex.
Imports Microsoft.VisualBasic

Namespace LinkLayer
    Public Class MacAddress
        ''' <summary>
        ''' Index 0 is printed first, so the lowest-order byte from the numeric constructors becomes
        ''' the first group.
        ''' </summary>
        Private Mac(5) As Byte

        Public Shared ReadOnly None As New MacAddress(New Byte() {0, 0, 0, 0, 0, 0})
        Public Shared ReadOnly Broadcast As _
                               New MacAddress(New Byte() {255, 255, 255, 255, 255, 255})

        ''' <summary>
        ''' Pads to two lowercase digits, so 10 gives "0a".
        ''' </summary>
        Private Function HexByte(ByVal V As Byte) As String
            Dim H As String = Hex(V).ToLower
            If Len(H) = 1 Then Return "0" & H
            Return H
        End Function

        Public Overrides Function ToString() As String
            Return HexByte(Mac(0)) & ":" _
                 & HexByte(Mac(1)) & ":" _
                 & HexByte(Mac(2)) & ":" _
                 & HexByte(Mac(3)) & ":" _
                 & HexByte(Mac(4)) & ":" _
                 & HexByte(Mac(5))
        End Function

        ''' <summary>
        ''' Uses the low 48 bits, lowest byte first, so &amp;H060504030201 prints as
        ''' "01:02:03:04:05:06". Higher bits are ignored.
        ''' </summary>
        Public Sub New(ByVal V As ULong)
            Mac(0) = V >> 0 And 255
            Mac(1) = V >> 8 And 255
            Mac(2) = V >> 16 And 255
            Mac(3) = V >> 24 And 255
            Mac(4) = V >> 32 And 255
            Mac(5) = V >> 40 And 255
        End Sub

        ''' <summary>
        ''' V1 supplies the first four bytes and the low 16 bits of V2 the last two, each lowest
        ''' byte first.
        ''' </summary>
        Public Sub New(ByVal V1 As UInteger, ByVal V2 As UInteger)
            Mac(0) = V1 >> 0 And 255
            Mac(1) = V1 >> 8 And 255
            Mac(2) = V1 >> 16 And 255
            Mac(3) = V1 >> 24 And 255
            Mac(4) = V2 >> 0 And 255
            Mac(5) = V2 >> 8 And 255
        End Sub

        ''' <summary>
        ''' Keeps the given array itself rather than a copy.
        ''' </summary>
        Public Sub New(ByVal Mac() As Byte)
            Me.Mac = Mac
        End Sub
    End Class
End Namespace
