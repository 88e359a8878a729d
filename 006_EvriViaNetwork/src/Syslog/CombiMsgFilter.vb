Imports System.Collections.ObjectModel

Namespace Syslog
    ''' <summary>
    ''' Kombinationsklassen für Nachrichtenfilter
    ''' </summary>
    ''' <remarks>Eine Instanz dieser Klasse kann von aussen mir beliebig vielen Filterklassen
    ''' gefüllt werden.
    ''' </remarks>
    Public MustInherit Class CombiMsgFilter
        Inherits MsgFilter

        ''' <summary>
        ''' Evaluated in insertion order. Duplicates are kept and evaluated again. Entries must not
        ''' be Nothing, since PassTrough is called on each one.
        ''' </summary>
        Protected mFilterList As New Collection(Of MsgFilter)

        Public Sub Add(ByVal Filter As MsgFilter)
            mFilterList.Add(Filter)
        End Sub


        Public Sub Clear()
            mFilterList.Clear()
        End Sub


        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <remarks>Beim Erzeugen der Instanz ist kein Nachrichtenfilter installiert</remarks>
        Public Sub New()

        End Sub


    End Class
End Namespace
