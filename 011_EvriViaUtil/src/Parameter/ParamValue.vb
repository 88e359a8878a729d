Imports System
Imports System.Globalization

Namespace Parameter

    ''' <summary>
    ''' Typed value passed between parameters and callers. FromString parses with the invariant
    ''' culture, so the decimal separator is always a dot. Unlike the Parse methods of the
    ''' parameters, it does no unit conversion and no range validation.
    ''' </summary>
    Public MustInherit Class ParamValue
        Implements IFormattable

        ' Typ des ParamValues zurückgeben
        Public MustOverride ReadOnly Property UnderlyingType() As Type

        ' Falls ein ParamWert gecastet werden kann, die Zeichenkette so umwandeln
        Public MustOverride Overloads Function ToString(ByVal Format As String, _
                                                        ByVal fp As IFormatProvider) As String _
                                                        Implements IFormattable.ToString

        ' Parameterwerte von String zu ParamValue konvertieren (geht im Moment nur für numerische Parameter)
        Public Shared Function FromString(ByVal P As Param, ByVal V As String) As ParamValue

            ' Valuetype ermitteln
            Dim MyType As Type = P.ValueType

            ' Doubletyp
            If MyType Is GetType(Double) Then Return New FloatValue(Double.Parse(V, NumberStyles.Float, CultureInfo.InvariantCulture))

            ' Integertyp
            If MyType Is GetType(Integer) Then Return New IntValue(Integer.Parse(V, NumberStyles.Integer, CultureInfo.InvariantCulture))

            ' Stringtyp
            If (MyType Is GetType(String)) Then

                ' Wenn ein String-Parameter in Hochkommata eingeschlossen ist, diese entfernen
                If V.Length >= 2 AndAlso V.StartsWith("""") AndAlso V.EndsWith("""") Then
                    ' Quotes are removed only when the text both starts and ends with one. A
                    ' quoted abc gives abc; abc with only a trailing quote, or a lone quote, stays
                    ' as it is.
                    Return New StringValue(V.Substring(1, V.Length - 2))
                End If

                ' Ansonsten den String direkt zurückgeben
                Return New StringValue(V)

            End If

            ' Ansonsten war der Typ unbekannt
            Throw New InvalidOperationException("Unbekannter Datentyp """ & MyType.ToString() & """ für Parameter " & P.Key)

        End Function

        ' Falls ein ParamWert gecastet werden kann, die Zeichenkette so umwandeln
        Public Overridable Overloads Function ToString(ByVal Format As String) As String
            ' A Nothing provider means the current culture.
            Return ToString(Format, Nothing)
        End Function

        ' Falls ein ParamWert gecastet werden kann, die Zeichenkette so umwandeln
        Public Overrides Function ToString() As String
            ' Default format in the current culture; for example, 1.5 prints as "1,5" under a
            ' German culture.
            Return ToString(Nothing, Nothing)
        End Function

    End Class

End Namespace
