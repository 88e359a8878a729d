Namespace Syslog
''' <summary>
''' Gibt die Einstufung der Meldung an
''' </summary>
''' <remarks>Ein kleinerer Wert ist schwerwiegender. Die Vergleiche ordnen nach dem Schweregrad,
''' so ist Emergency &gt; Debug.</remarks>
Public Class Severity

    Public Const Emergency As Integer = 0
    Public Const Alert As Integer = 1
    Public Const Critical As Integer = 2
    Public Const [Error] As Integer = 3
    Public Const Warning As Integer = 4
    Public Const Notice As Integer = 5
    Public Const Informational As Integer = 6
    Public Const Debug As Integer = 7

    Private mValue As Integer


    ''' <summary>
    ''' Gibt den konkreten Wert der Instanz zurück.
    ''' </summary>
    Public Property Value() As Integer
        Get
            Return mValue
        End Get
        Set(ByVal value As Integer)
            If value < Emergency OrElse value > Debug Then Throw New ArgumentOutOfRangeException("V", "Gültiger Wertebereich ist 0..7")

            mValue = value
        End Set
    End Property


    ''' <summary>
    ''' Cast zum integer-Wert
    ''' </summary>
    Public Shared Widening Operator CType(ByVal S As Severity) As Integer
        Return S.Value
    End Operator


    Public Overloads Shared Operator =(ByVal Left As Severity, ByVal Right As Severity) As Boolean
        Return (Left.Value = Right.Value)
    End Operator


    Public Overloads Shared Operator <>(ByVal Left As Severity, ByVal Right As Severity) As Boolean
        Return (Left.Value <> Right.Value)
    End Operator


    ''' <summary>
    ''' True, wenn Left höchstens so schwerwiegend ist wie Right (also den gleichen oder einen
    ''' größeren Wert hat).
    ''' </summary>
    Public Shared Operator <=(ByVal Left As Severity, ByVal Right As Severity) As Boolean
        Return (Left.Value >= Right.Value)
    End Operator


    ''' <summary>
    ''' True, wenn Left mindestens so schwerwiegend ist wie Right.
    ''' </summary>
    Public Shared Operator >=(ByVal Left As Severity, ByVal Right As Severity) As Boolean
        Return (Left.Value <= Right.Value)
    End Operator


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="V">Zu speichernder Wert</param>
    Public Sub New(ByVal V As Integer)
        Value = V
    End Sub

End Class
End Namespace
