Imports System.IO

Public Class LogFileListener

    Inherits StreamListener

    Private mPath As String             ' Pfad zu Logdateien
    Private mBaseName As String         ' Extensionsloser Dateiname
    Private mExt As String              ' Extension inkl. Punkt am Anfang
    Private mBakFiles As Int32          ' Wieviele alte Log-Files
    Private mMaxSize As Int64           ' Maximale Dateigrösse für Rotation
    ''' <summary>
    ''' Starts from the existing file's byte length. Afterwards each line adds its character
    ''' count.
    ''' </summary>
    Private mFileSize As Int64          ' Aktuelle Dateigrösse in Bytes (Zeichen)

    '   Mit Ziffer erzeugen, bei Null Basisname
    Protected Overridable Function MakeFilename(Optional ByVal NumFile As Integer = 0) As String
        ' Example: base "app", extension ".log": 0 gives app.log, 3 gives app.3.log, both in
        ' mPath.
        Dim Res As String = mPath & Path.DirectorySeparatorChar & mBaseName
        If NumFile > 0 Then
            Res = Res & "." & NumFile.ToString
        End If
        Return Res & mExt
    End Function

    '   Alte Backupdateien rotieren
    Protected Overridable Sub ShiftFiles()
        Dim Msg As String = ""                  ' Neue Nachricht speichern, vorher alte weg

        Try
            ' Vorhandenen Logger schliessen und löschen
            If (mStream IsNot Nothing) Then
                ' The open file must be closed before it can be renamed.
                mStream.Dispose()
                mStream = Nothing
            End If

            Try
                ' Die alten mit Nummer umbenennen
                Dim Dst As String = MakeFilename(mBakFiles)
                ' Runs from the highest number down so no file is overwritten before it has
                ' moved. With 3 backups: app.2→app.3 (the old app.3 is lost), app.1→app.2,
                ' app.log→app.1. Missing numbers are skipped.
                For i As Int32 = mBakFiles - 1 To 0 Step -1
                    Dim Name As String = MakeFilename(i)
                    If My.Computer.FileSystem.FileExists(Name) Then
                        My.Computer.FileSystem.MoveFile(Name, Dst, True)
                    End If
                    Dst = Name
                Next

            Catch ex As IOException
                ' A rename failure does not stop rotation. The message is logged once the new
                ' file is open.
                Msg = "Fehler beim Rotieren der Logs: " & ex.Message
            End Try

            ' Neuen schreibfähigen Stream anlegen
            mStream = New StreamWriter(MakeFilename(0), False)
            mFileSize = 0

            ' Und eine Eintragung reinmachen, hähä
            Log.WriteInfo(Me, "Logdateien wurden rotiert")

        Catch ex As Exception
            ' A stream exists, so logging can go on. Without one, the LogException escapes
            ' through Write and Log.Write to the caller.
            If mStream IsNot Nothing Then
                mFileSize = 0
                Log.WriteCritical(Me, "Fehler beim Schliessen des Logfiles: " & ex.Message)
            Else
                '   Konnte nicht mehr geöffnet werden, Logging kann nicht weitergeführt werden
                Throw New LogException("Fehler beim Anlegen der Logdatei: " & ex.Message)
            End If
        End Try

        ' Jetzt noch das Zeug mit den Fehlern loggen
        If Msg <> "" Then
            Log.WriteError(Me, Msg)
        End If
    End Sub

    Public Overrides Sub Write(ByVal Level As Integer, ByVal Timestamp As Date, ByVal Msg As String)
        If mStream Is Nothing Then Return

        Dim Line As String = MakeLogLine(Level, Timestamp, Msg)
        mStream.Write(Line)

        ' Debug-Meldungen NICHT flushen
        If (Level < Log.Debug) Then
            mStream.Flush()
        End If

        ' Checked after writing, so the line that crosses the limit stays in the file that
        ' becomes app.1. Example: MaxSize 10240, size 10200, a 60-char line gives 10260 and
        ' triggers rotation.
        mFileSize += Line.Length

        ' Wenn's zu groß wurde: Bakfiles rotieren
        If (mFileSize > mMaxSize) Then
            ShiftFiles()
        End If
    End Sub

    ''' <summary>
    ''' Defaults: 10 backups and 10485760 bytes (10 × 1024 × 1024).
    ''' </summary>
    Public Sub New(ByVal BaseName As String, Optional ByVal NumFiles As Int32 = 10, Optional ByVal MaxSize As Int32 = 10485760)
        If (NumFiles < 1) Or (NumFiles > 100) Then
            Throw New ArgumentOutOfRangeException("NumFiles", "Wertebereich ist 1..100")
        End If

        If (MaxSize < 10240) Then
            Throw New ArgumentOutOfRangeException("MaxSize", "Wert darf nicht kleiner als 10KB sein")
        End If

        mBakFiles = NumFiles
        mMaxSize = MaxSize

        '   Komplett-Pfad und Extension muss ermittelt werden
        Dim Path As String = IO.Path.GetFullPath(BaseName)
        ' Without an extension ".log" is used, so "app" becomes app.log. The path is resolved
        ' against the current directory.
        mExt = IO.Path.GetExtension(Path)
        If String.IsNullOrEmpty(mExt) Then
            mExt = ".log"
        End If

        mBaseName = IO.Path.GetFileNameWithoutExtension(Path)
        If String.IsNullOrEmpty(mBaseName) Then
            Throw New ArgumentException("Ungültiger Dateiname")
        End If

        mPath = IO.Path.GetDirectoryName(Path)

        '   Logfile öffnen
        Dim Fn As String = MakeFilename()
        Try
            ' Append mode, so a restart continues the existing file and its size counts toward
            ' rotation.
            mStream = New StreamWriter(Fn, True)

        Catch ex As Exception
            mStream = Nothing
            Throw New LogException("Fehler beim Öffnen des Logfiles """ & Fn & """: " & ex.Message)
        End Try
        mFileSize = mStream.BaseStream.Length

        '   Eine Eintragung reinmachen, hähä
        Log.WriteInfo(Me, "Logfile opened")
    End Sub

End Class
