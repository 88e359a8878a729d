Imports System.Text.RegularExpressions


Namespace Syslog
''' <summary>
''' Filtert Nachrichten mit Hilfe von Regulären Ausdrücken
''' </summary>
''' <remarks></remarks>
Public Class RegExMsgFilter
    Inherits MsgFilter


    Private mRX As Regex


#Region "Properties"

    ''' <summary>
    ''' Der zu verwendende Ausdruck
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RX() As Regex
        Get
            Return mRX
        End Get
        Set(ByVal value As Regex)
            ' Nothing is rejected so that PassTrough always has an expression.
            If value Is Nothing Then Throw New ArgumentNullException("Val")

            mRX = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Liefert True zurück, wenn die Nachricht weitergeleitet werden soll
    ''' </summary>
    ''' <param name="M"></param>
    ''' <returns>Liefert true zurück, wenn die übergebene Nachricht durch den
    ''' bestimmten regulären Ausdruck passt.</returns>
    ''' <remarks></remarks>
    Overrides Function PassTrough(ByVal M As Msg) As Boolean
        ' Only the message text is searched, not the hostname or timestamp. An unanchored pattern
        ' matches anywhere in the text.
        Return mRX.Match(M.Msg).Success
    End Function


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="RX">Der zu verwendende reguläre Ausdruck</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal RX As Regex)
        If RX Is Nothing Then Throw New ArgumentNullException("RX")

        mRX = RX
    End Sub


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="RegExStr">Der zu verwendende reguläre Ausdruck als textuelle Repräsentation</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal RegExStr As String)
        ' An invalid pattern throws ArgumentException here. Nothing throws ArgumentNullException
        ' from Regex.
        mRX = New Regex(RegExStr)
    End Sub

End Class
End Namespace
