Imports System.Globalization

Namespace Syslog
''' <summary>
''' Zeitstempel einer Syslogmeldung im Format "Mmm dd hh:mm:ss" (BSD-Syslog, ohne Jahr)
''' </summary>
''' <remarks></remarks>
Public Class Timestamp

    Private mValue As Date


    ''' <summary>
    ''' Der Tag wird mit einem Leerzeichen aufgefüllt: 5. Dezember 09:03:07 gibt "Dec  5 09:03:07".
    ''' </summary>
    Public Overloads Shared Function ToString(ByVal D As Date) As String
        Return D.ToString("MMM ", CultureInfo.InvariantCulture) & D.Day.ToString().PadLeft(2) _
            & D.ToString(" HH:mm:ss", CultureInfo.InvariantCulture)
    End Function


    Public Overrides Function ToString() As String
        Return ToString(mValue)
    End Function


    ''' <summary>
    ''' Liest den Text, den ToString schreibt; das fehlende Jahr ist das laufende.
    ''' </summary>
    Public Shared Function TryParse(ByVal S As String, ByRef D As Date) As Boolean
        Return Date.TryParseExact(S, "MMM d HH:mm:ss", CultureInfo.InvariantCulture, _
            DateTimeStyles.AllowInnerWhite, D)
    End Function


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="D">Zeitpunkt</param>
    Public Sub New(ByVal D As Date)
        mValue = D
    End Sub

End Class
End Namespace
