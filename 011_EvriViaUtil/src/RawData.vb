Imports System.IO
Imports System.Security.Cryptography


''' <summary>
''' Datenstruktur zum Lesen und Schreiben von C-ähnlichen Datenstrukturen.
''' </summary>
Public Class RawData
    Inherits MemoryStream

    ''' <summary>
    ''' One hasher instance serves every RawData, so all HashValue calls share its state.
    ''' </summary>
    Private Shared HashGen As New SHA1Managed

    ''' <summary>
    ''' Erzeugt einen RawData-Datenbereich ausgehend von einem byte-Array.
    ''' </summary>
    Public Sub New(ByVal Data As Byte())
        ' publiclyVisible is True so GetBuffer works for ReadString and HashValue. The stream
        ' is writable but cannot grow beyond the given array.
        MyBase.New(Data, Data.GetLowerBound(0), Data.GetLength(0), True, True)
    End Sub

    ''' <summary>
    ''' Lesender RawData-Datenbereich mit begrenzter Größe
    ''' </summary>
    Public Sub New(ByVal Data As Byte(), ByVal Count As Integer)
        ' Count limits Length, so reads stop at Count even if the array is longer.
        MyBase.New(Data, Data.GetLowerBound(0), Count, True, True)
    End Sub

    ''' <summary>
    ''' Schreibender RawData-Datenbereich
    ''' </summary>
    Public Sub New(Optional ByVal InitialSize As Integer = 256)
        ' Only this constructor gives a growable stream for building data.
        MyBase.New(InitialSize)
    End Sub


    ''' <summary>
    ''' Liest einen U8 aus dem Inhalt der RawData an der aktuellen Cursor-Position.
    ''' </summary>
    Public Function ReadU8() As Byte
        ' ReadByte returns -1 at the end; this is turned into an exception so it never appears
        ' as byte 255.
        Dim ret As Integer = ReadByte()

        If (ret = -1) Then Throw New EndOfStreamException("Reading beyond end of data")

        Return ret
    End Function

    ''' <summary>
    ''' Liest einen U16 (little-endian) aus dem Inhalt der RawData an der aktuellen Cursor-Position.
    ''' </summary>
    Public Function ReadU16() As UInt16
        ' The first byte is the low byte: bytes 34 12 give &H1234.
        Dim ret As UInt16 = ReadU8()

        ret = ret Or (CType(ReadU8(), UInt16) << 8)
        Return ret
    End Function

    ''' <summary>
    ''' Liest einen U32 (little-endian) aus dem Inhalt der RawData an der aktuellen Cursor-Position.
    ''' </summary>
    Public Function ReadU32() As UInt32
        ' Bytes 78 56 34 12 give &H12345678.
        Dim ret As UInt32 = ReadU8()

        ret = ret Or (CType(ReadU8(), UInt32) << 8)
        ret = ret Or (CType(ReadU8(), UInt32) << 16)
        ret = ret Or (CType(ReadU8(), UInt32) << 24)
        Return ret
    End Function

    ''' <summary>
    ''' Liest einen ASCII-String der Länge Len an aktueller Cursor-Position.
    ''' </summary>
    Public Function ReadString(ByVal Len As Integer) As String
        ' GetChars reads the underlying array and does not move the stream, so Skip advances
        ' the cursor separately, and the end of data is checked here. Bytes above 127 decode as '?'.
        If Position + Len > Length Then Throw New EndOfStreamException("Reading beyond end of data")
        Dim ret As String = New String(System.Text.Encoding.ASCII.GetChars(GetBuffer(), Position, Len))

        Skip(Len)
        Return ret
    End Function

    ''' <summary>
    ''' Schreibt einen U8 in den Inhalt der RawData an der aktuellen Cursor-Position.
    ''' </summary>
    Public Sub WriteU8(ByVal V As Byte)
        WriteByte(V)
    End Sub

    ''' <summary>
    ''' Schreibt einen U16 (little-endian) in den Inhalt der RawData an der aktuellen Cursor-Position.
    ''' </summary>
    Public Sub WriteU16(ByVal V As UInt16)
        WriteByte(CType(V >> 0 And &HFF, Byte))
        WriteByte(CType(V >> 8 And &HFF, Byte))
    End Sub

    ''' <summary>
    ''' Schreibt einen U32 (little-endian) in den Inhalt der RawData an der aktuellen Cursor-Position.
    ''' </summary>
    Public Sub WriteU32(ByVal V As UInt32)
        WriteByte(CType(V >> 0 And &HFFUL, Byte))
        WriteByte(CType(V >> 8 And &HFFUL, Byte))
        WriteByte(CType(V >> 16 And &HFFUL, Byte))
        WriteByte(CType(V >> 24 And &HFFUL, Byte))
    End Sub

    ''' <summary>
    ''' Schreibt einen String in den Inhalt der RawData an der aktuellen Cursor-Position.
    ''' </summary>
    Public Sub WriteString(ByVal S As String)
        ' ASCII gives one byte per char, so S.Length equals the byte count. Non-ASCII chars
        ' are written as '?'.
        Me.Write(System.Text.Encoding.ASCII.GetBytes(S), 0, S.Length)
    End Sub

    ''' <summary>
    ''' Fügt Null-Bytes ein.
    ''' </summary>
    Public Sub WriteZero(ByVal Count As Integer)
        For i As Integer = 0 To Count - 1
            Me.WriteByte(0)
        Next
    End Sub


    ''' <summary>
    ''' Liest einen U8-Wert aus dem Inhalt der RawData.
    ''' </summary>
    Default ReadOnly Property Get8(ByVal Index As Integer) As Byte
        Get
            ' Indexed reads move Position, so later ReadXX calls continue one byte after
            ' Index.
            Me.Position = Index
            Return ReadU8()
        End Get
    End Property

    ''' <summary>
    ''' Liest einen U16-Wert aus dem Inhalt der RawData.
    ''' </summary>
    Public Function Get16(ByVal Offs As Integer) As UInt16
        Me.Position = Offs
        Return ReadU16()
    End Function

    ''' <summary>
    ''' Liest einen U32-Wert aus dem Inhalt der RawData.
    ''' </summary>
    Public Function Get32(ByVal Offs As Integer) As UInt32
        Me.Position = Offs

        Return ReadU32()
    End Function

    ''' <summary>
    ''' Liest einen U64-Wert aus dem Inhalt der RawData.
    ''' </summary>
    Public Function Get64(ByVal Offs As Integer) As UInt64
        Dim ret As UInt64

        Me.Position = Offs
        ret = ReadU32()

        ' The low word comes first: bytes 01 00 00 00 02 00 00 00 give &H0000000200000001.
        ret = ret Or (CType(ReadU32(), UInt64) << 32)

        Return ret
    End Function

    ''' <summary>
    ''' Überspringt Daten
    ''' </summary>
    Public Sub Skip(ByVal Count As Integer)
        ' MemoryStream accepts a Position beyond Length, and the next read then reports end of
        ' data. A negative result throws.
        MyBase.Position += Count
    End Sub

    ''' <summary>
    ''' Liest einen String einer festgelegten Größe aus dem Inhalt der RawData.
    ''' </summary>
    Public Function GetStr(ByVal Start As Long, ByVal Size As Integer) As String
        ' In VB, temp(Size) has Size+1 elements. Bytes not filled by Read stay 0 and so end
        ' the string.
        Dim temp(Size) As Byte
        Dim i As Integer

        Me.Position = Start
        Me.Read(temp, 0, Size)

        ' The string ends at the first zero byte, or after Size bytes if none: "AB", 0, "C"
        ' with Size 4 gives "AB".
        For i = 0 To Size - 1
            If (temp(i) = 0) Then Exit For
        Next

        Return New String(System.Text.Encoding.ASCII.GetChars(temp, 0, i))
    End Function

    ''' <summary>
    ''' Berechnet den Hash-Wert.
    ''' </summary>
    Public Function HashValue() As Byte()
        ' GetBuffer returns the whole array, whose capacity can exceed Length, so only the Length
        ' bytes that this RawData holds are hashed.
        Return HashGen.ComputeHash(GetBuffer, 0, CInt(Length))
    End Function

End Class
