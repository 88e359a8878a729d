Namespace Syslog
''' <summary>
''' Gibt die Dienstkennung der Meldung an
''' </summary>
''' <remarks></remarks>
Public Class Facility

    ' Kernel: Kernel-Meldungen
    ' User: Meldungen auf Benutzerebene
    ' Mail: Meldungen vom Mailsystem
    ' Daemon: Systemdienst
    ' Auth: Sicherheitsmerichte/Authentifikation
    ' Syslog: Meldungen, die intern durch den Syslog-Daemon erzeugt werden.
    ' Lpr: Druck
    ' News: Meldungen vom Newssystem
    ' Uucp: UCP- Subsystem
    ' Cron: Uhr/Timer-Daemon
    ' AuthPriv: Sicherheitsmerichte/Authentifikation
    ' Ftp: FTP-Daemon
    ' Ntp: NTP-Subsystem 
    ' LogAudit: Überwachungs-Logfile
    ' LogAlert: Überwachungs-Logfile
    ' Clock: Uhr-Daemon
    ' Local0..7: Reserviert für die dienstwesenspezifische Verwendung

    Public Const Kernel As Integer = 0
    Public Const User As Integer = 1
    Public Const Mail As Integer = 2
    Public Const Daemon As Integer = 3
    Public Const Auth As Integer = 4
    Public Const Syslog As Integer = 5
    Public Const Lpr As Integer = 6
    Public Const News As Integer = 7
    Public Const Uucp As Integer = 8
    Public Const Cron As Integer = 9
    Public Const AuthPriv As Integer = 10
    Public Const Ftp As Integer = 11
    Public Const Ntp As Integer = 12
    Public Const LogAudit As Integer = 13
    Public Const LogAlert As Integer = 14
    Public Const Clock As Integer = 15
    Public Const Local0 As Integer = 16
    Public Const Local1 As Integer = 17
    Public Const Local2 As Integer = 18
    Public Const Local3 As Integer = 19
    Public Const Local4 As Integer = 20
    Public Const Local5 As Integer = 21
    Public Const Local6 As Integer = 22
    Public Const Local7 As Integer = 23

    Private mValue As Integer


#Region "Properties"

    ''' <summary>
    ''' Gibt den konkreten Wert der Instanz zurück.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Value() As Integer
        Get
            Return mValue
        End Get
        Set(ByVal value As Integer)
            ' Every assignment, including the one in the constructor, goes through this check.
            If Not InRange(value) Then Throw New ArgumentOutOfRangeException("V", "Gültiger Wertebereich ist 0..23")

            mValue = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Prüft, ob der übergebene Wert im gültigen Wertebereich liegt.
    ''' </summary>
    ''' <param name="Value">Zu prüfender Wert</param>
    ''' <returns>Liefert True zurück, wenn der Wertebereich zulässig ist, ansonsten False.</returns>
    ''' <remarks></remarks>
    Public Shared Function InRange(ByVal Value As Integer) As Boolean
        ' Only the bounds are tested; every value between them has a name.
        If Value < Kernel OrElse Value > Local7 Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Wandelt den übergebenen Wert in eine textuelle Repräsentation um.
    ''' </summary>
    ''' <param name="Value">Wert, welcher in eine textuelle Form gewandelt werden soll</param>
    ''' <returns>Eine Stringrepräsentation von <paramref name="Value">Value</paramref></returns>
    ''' <remarks>Liegt der Wert in <paramref name="Value">Value</paramref> nicht im 
    ''' gültigen Wertebereich, so wird die Ausnahme ArgumentOutOfRangeException geworfen.</remarks>
    Public Shared Function Name(ByVal Value As Integer) As String

        ' Each case returns the constant's own name. The Else branch throws for anything else.
        Select Case Value
            Case Kernel
                Return "Kernel"
            Case User
                Return "User"
            Case Mail
                Return "Mail"
            Case Daemon
                Return "Daemon"
            Case Auth
                Return "Auth"
            Case Syslog
                Return "Syslog"
            Case Lpr
                Return "Lpr"
            Case News
                Return "News"
            Case Uucp
                Return "Uucp"
            Case Cron
                Return "Cron"
            Case AuthPriv
                Return "AuthPriv"
            Case Ftp
                Return "Ftp"
            Case Ntp
                Return "Ntp"
            Case LogAudit
                Return "LogAudit"
            Case LogAlert
                Return "LogAlert"
            Case Clock
                Return "Clock"
            Case Local0
                Return "Local0"
            Case Local1
                Return "Local1"
            Case Local2
                Return "Local2"
            Case Local3
                Return "Local3"
            Case Local4
                Return "Local4"
            Case Local5
                Return "Local5"
            Case Local6
                Return "Local6"
            Case Local7
                Return "Local7"
            Case Else
                Throw New ArgumentOutOfRangeException("Value", "Gültiger Wertebereich ist 0..23")
        End Select
    End Function


    ''' <summary>
    ''' Wandelt die Instanz in eine textuelle Repräsentation um.
    ''' </summary>
    ''' <returns>Eine Stringrepräsentation der aktuellen Instanz.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return Name(mValue)
    End Function


    ''' <summary>
    ''' Cast von einem Integerwert in die Klasse Facility.
    ''' </summary>
    ''' <param name="Val">Zu castender Wert</param>
    ''' <returns>Facility-Instanz mit dem Wert <paramref name="Val">Val</paramref></returns>
    ''' <remarks>Wird versucht, eine Facility-Instanz auf diese Art zu erzeugen, so
    ''' wird beim Prüfen und bei Werten außerhalb des Wertebereichs eine Exception
    ''' geworfen.</remarks>
    Public Shared Narrowing Operator CType(ByVal Val As Integer) As Facility
        ' Values outside 0..23 throw ArgumentOutOfRangeException, which is why this conversion is
        ' Narrowing.
        Return New Facility(Val)
    End Operator


    ''' <summary>
    ''' Cast zum integer-Wert
    ''' </summary>
    ''' <param name="S">Die auf den Wert zu wandelnde Facility</param>
    ''' <returns>Der Wert der Facility</returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal S As Facility) As Integer
        ' This conversion always succeeds, so it is Widening. S must not be Nothing.
        Return S.Value
    End Operator


    ''' <summary>
    ''' Prüft, ob Left == Right ist
    ''' </summary>
    ''' <param name="Left">Erster Wert</param>
    ''' <param name="Right">Zweiter Wert</param>
    ''' <returns>True, wenn die Objekte gleich sind, ansonsten False.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator =(ByVal Left As Facility, ByVal Right As Facility) As Boolean
        ' Compares values, not references. Neither operand may be Nothing, so null tests need Is
        ' Nothing.
        Return (Left.Value = Right.Value)
    End Operator


    ''' <summary>
    ''' Prüft, ob Left != Right ist
    ''' </summary>
    ''' <param name="Left">Erster Wert</param>
    ''' <param name="Right">Zweiter Wert</param>
    ''' <returns>True, wenn die Objekte nicht gleich sind, ansonsten False.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator <>(ByVal Left As Facility, ByVal Right As Facility) As Boolean
        Return (Left.Value <> Right.Value)
    End Operator


    ''' <summary>
    ''' Prüft, ob Left == Right ist
    ''' </summary>
    ''' <param name="Left">Erster Wert</param>
    ''' <param name="Right">Zweiter Wert</param>
    ''' <returns>True, wenn die Objekte gleich sind, ansonsten False.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator =(ByVal Left As Facility, ByVal Right As Integer) As Boolean
        ' Allows comparing a Facility with the integer constants, e.g. F = Facility.Local0.
        Return (Left.Value = Right)
    End Operator


    ''' <summary>
    ''' Prüft, ob Left != Right ist
    ''' </summary>
    ''' <param name="Left">Erster Wert</param>
    ''' <param name="Right">Zweiter Wert</param>
    ''' <returns>True, wenn die Objekte nicht gleich sind, ansonsten False.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Operator <>(ByVal Left As Facility, ByVal Right As Integer) As Boolean
        Return (Left.Value <> Right)
    End Operator


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="V">Zu speichernder Facility-Wert</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal V As Integer)
        ' Assigned through the property so that the range check applies.
        Value = V
    End Sub


End Class
End Namespace
