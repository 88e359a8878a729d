Imports EvriVia.Scientific
Imports EvriVia.Core

Namespace Parameter

    ''' <summary>
    ''' Integer parameter written as "R" plus four digits. The range check comes from IntParam.
    ''' DimSet is only stored here.
    ''' </summary>
    Public Class RParParam : Inherits IntParam

        ' Interne Variable zur Aufnahme der Dimensionsmenge
        Private mDimSet As UInteger = 0

        ' Eigenschaft zur Ermittlung der Dimensionsmenge
        Public ReadOnly Property DimSet() As UInteger
            Get
                Return mDimSet
            End Get
        End Property

        '************************************************************
        ' Unterstützung für Parametereditierdialog
        '************************************************************

        ' Referenz auf Delegate, die einen Parametereditierdialog zurückgibt
        Private Shared mParamEditDlg As ParamEditDlgDelegate = Nothing

        ' Delegate instanziieren
        Shared Sub SetParamEditDlgDelegate(ByVal F As ParamEditDlgDelegate)
            ' One delegate serves all RParParam instances and is separate from the one in
            ' IntParam. It is called on every read of ParamEditDlg, so each read gets whatever
            ' form it returns.
            mParamEditDlg = F
        End Sub

        ' Überladene Eigenschaft zur Abfrage des Parametereditierdialogs
        Public Overrides ReadOnly Property ParamEditDlg() As Windows.Forms.Form
            Get
                ' Wenn kein Delegate instanziiert ist, Nothing zurückgeben
                If mParamEditDlg Is Nothing Then Return Nothing
                ' Ansonsten Editierformular erstellen und zurückgeben
                Return mParamEditDlg()
            End Get
        End Property

        '***********************************************
        ' Zusatzmethoden
        '***********************************************

        ' Wert aus einer Zeichenkette parsen
        Public Overrides Function Parse(ByVal S As String) As ParamValue

            ' Return-Variable
            Dim R As IntValue

            ' Versuchen, Wert zu parsen
            Try

                ' Richtige Länge ?
                If (S.Length = 5) AndAlso S.StartsWith("R") Then
                    ' Testen, ob alle anderen Zeichen Ziffern sind
                    R = CType(Integer.Parse(S.Substring(1, 4)), IntValue)
                Else
                    ' Any other text is read as a plain integer, so "R0042" and "42" both give 42.
                    ' ValueToString writes 42 back as "R0042".
                    R = CType(Integer.Parse(S), IntValue)
                End If

                ' Fehler abfangen
            Catch e As System.FormatException
                ' Format and overflow errors both become ValidationFailedException, the same type
                ' a failed range check in Validate throws.
                Throw New ValidationFailedException("Ungültiges Format für einen R-Parameter")
            Catch e As System.OverflowException
                Throw New ValidationFailedException("Ungültiges Format für einen R-Parameter")
            End Try

            ' Validieren
            Validate(R)

            ' Gültigen Value-Parameter zurückgeben
            Return R

        End Function

        ' Parameter anhand des aktellen Wertes in eine Zeichenkette konvertieren
        Public Overrides Function ValueToString() As String

            ' R mit vorangestellten Nullen zurückgeben
            Return "R" + Value.ToString("0000")

        End Function

        '***********************************************
        ' Konstruktoren
        '***********************************************
        Public Sub New(ByVal Owner As IParamOwner, _
                       ByVal Name As String, _
                       ByVal Range As Range(Of Integer), _
                       ByVal DimSet As UInteger, _
                       ByVal Val As Integer)

            ' Aufruf Parameter weitergeben
            MyBase.New(Owner, Name, Range, Val)

            ' Dimensionsmenge setzen
            mDimSet = DimSet

        End Sub

    End Class

End Namespace
