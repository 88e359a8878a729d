Imports System.Net


Namespace Syslog
''' <summary>
''' Beschreibt eine Syslogmeldung mit allen seinen Bestandteilen
''' </summary>
''' <remarks></remarks>
Public Class Msg


    ''' <summary>
    ''' Nothing when the constructor without a source is used. HostMsgFilter reads it, so such
    ''' messages must not reach that filter.
    ''' </summary>
    Private mSource As IPEndPoint
    Private mFacility As Facility
    Private mSeverity As Severity
    Private mTimestamp As Timestamp
    Private mHostname As String
    Private mMsg As String


#Region "Properties"

    ''' <summary>
    ''' Der Absender der Nachricht
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Source() As IPEndPoint
        Get
            Return mSource
        End Get
    End Property


    ''' <summary>
    ''' Die Dienstkennung der Nachricht
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Facility() As Facility
        Get
            Return mFacility
        End Get
    End Property


    ''' <summary>
    ''' Die Einstufung der Nachricht
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Severity() As Severity
        Get
            Return mSeverity
        End Get
    End Property


    ''' <summary>
    ''' Der Zeitstempel der Nachricht
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Timestamp() As Timestamp
        Get
            Return mTimestamp
        End Get
    End Property


    ''' <summary>
    ''' Der Hostname der Nachricht
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Hostname() As String
        Get
            Return mHostname
        End Get
    End Property


    ''' <summary>
    ''' Die Meldung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Msg() As String
        Get
            Return mMsg
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Stringrepräsentation der Daten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String


        ' Dienstkennung und Einstufung
        Dim Prio As Integer = (Me.Facility.Value << 3) Or Me.Severity.Value
        ' The facility is shifted left by three and combined with the severity. Local0 (16) with
        ' severity value 3 gives 131, so the text starts with "<131>".
        Dim Res As String = "<" & Prio.ToString() & ">"

        ' The timestamp is always followed by one space. Without a hostname, the message text
        ' follows it directly.
        Res &= Me.Timestamp.ToString() & " "

        ' Falls ein Hostname vorhanden ist, so wird er eingetragen
        If Not String.IsNullOrEmpty(Hostname) Then Res &= Hostname & " "

        Return Res & Msg

    End Function


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Facility">Die Dienstkennung</param>
    ''' <param name="Severity">Die Einstufung</param>
    ''' <param name="Timestamp">Der Zeitstempel</param>
    ''' <param name="Hostname">Der Hostname</param>
    ''' <param name="Msg">Die Meldung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Facility As Integer, ByVal Severity As Integer, ByVal Timestamp As Date, ByVal Hostname As String, ByVal Msg As String)

        ' A facility outside 0..23 throws here, not later when filtering.
        mFacility = New Facility(Facility)
        mSeverity = New Severity(Severity)
        mTimestamp = New Timestamp(Timestamp)

        mHostname = Hostname
        mMsg = Msg
    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="Source">Der Absenderpunkt</param>
    ''' <param name="Facility">Die Dienstkennung</param>
    ''' <param name="Severity">Die Einstufung</param>
    ''' <param name="Timestamp">Der Zeitstempel</param>
    ''' <param name="Hostname">Der Hostname</param>
    ''' <param name="Msg">Die Meldung</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Source As IPEndPoint, ByVal Facility As Integer, ByVal Severity As Integer, ByVal Timestamp As Date, ByVal Hostname As String, ByVal Msg As String)

        mSource = Source

        mFacility = New Facility(Facility)
        mSeverity = New Severity(Severity)
        mTimestamp = New Timestamp(Timestamp)

        mHostname = Hostname
        mMsg = Msg
    End Sub

End Class
End Namespace
