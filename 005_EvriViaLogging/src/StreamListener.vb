Imports System.IO
Imports System.Globalization

'   Generisches Empfangsobjekt: Schreibt die Einzeiler in einen Stream
Public Class StreamListener

    Inherits LogListener

    ''' <summary>
    ''' May be Nothing, in which case Write and Flush do nothing.
    ''' </summary>
    Protected mStream As StreamWriter       ' Gemeinsam genutzt von LogFileListener

    '   Disposing hinzufügen, Stream schliessen
    Public Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso (Not mStream Is Nothing) Then
            ' The listener owns the writer it was given and closes it.
            mStream.Dispose()
            mStream = Nothing
        End If

        MyBase.Dispose(Disposing)
    End Sub

    '   Stream flushen
    Public Overrides Sub Flush()
        If Not mStream Is Nothing Then
            mStream.Flush()
        End If

        MyBase.Flush()
    End Sub

    '   Erzeugt einen einzelnen Logeintrag
    Protected Overridable Function MakeLogLine(ByVal Level As Integer, ByVal Timestamp As Date, ByVal Msg As String) As String
        ' Invariant culture keeps the format fixed regardless of locale. The timestamp is the
        ' UTC value from Log.Write. Thread id 26 prints as "001A". Levels are padded to 6,
        ' e.g. "WARN  ". Requires mStream to be set, because it uses its NewLine.
        Return Timestamp.ToString("yyyy-MM-dd\ HH\:mm\:ss\.fff", CultureInfo.InvariantCulture) & " " & _
            System.Threading.Thread.CurrentThread.ManagedThreadId.ToString("X4", CultureInfo.InvariantCulture) & " " & _
            Log.LevelName(Level).PadRight(6) & " " & _
            Msg & _
            mStream.NewLine
    End Function

    Public Overrides Sub Write(ByVal Level As Integer, ByVal Timestamp As Date, ByVal Msg As String)
        ' Kein Writer da, dann nichts tun
        If (mStream Is Nothing) Then Exit Sub

        mStream.Write(MakeLogLine(Level, Timestamp, Msg))

        ' Debug-Meldungen NICHT flushen, und alles darüber mit flushen:
        '   Problem: Das Absturzdump enthält den noch ungeschriebenen Puffer und stimmt damit nicht mit dem Stand
        '   der Platte überein. Das "quellcodeskalierte" Absturzdump ist damit wesentlich genauer.
        If (Level < Log.Debug) Then
            mStream.Flush()
        End If
    End Sub

    ''' <summary>
    ''' For subclasses that open their own stream.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Sub New(ByVal Stream As StreamWriter)
        mStream = Stream
    End Sub

End Class
