Imports EvriVia.Core
Imports EvriVia.Logging

Namespace Parameter

    Public MustInherit Class ParamList
        Inherits CoreParamList

        '*********************************************
        ' Ausnahmeklassen
        '*********************************************

        ' Oberklasse für alle Ausnahmen, die in der ParamList Module geworfen werden
        Public Class ParamBlockException : Inherits Core.Exception

            Public Sub New(ByVal Msg As String)
                MyBase.New(Msg)
            End Sub

            ' Titel des Pop-Up-Dialogs festlegen
            Public Overrides ReadOnly Property PopupTitle() As String
                Get
                    Return "Parameter Fehler"
                End Get
            End Property

            ' Text der Pop-Up-Dialogs festlegen
            Public Overrides ReadOnly Property PopupText() As String
                Get
                    Return MyBase.Message
                End Get
            End Property

        End Class

        ' Fehler werden geworfen, wenn ein Alias nicht aufgelöst werden kann
        Public Class AliasNotFoundException : Inherits ParamBlockException

            Public Sub New(ByVal [Alias] As String)
                MyBase.New("Alias " & [Alias] & " wurde nicht gefunden!")
            End Sub

        End Class

        ' Fehler werden geworfen, wenn ein Parameter nicht existiert
        Public Class ParameterNotFoundException : Inherits ParamBlockException

            Public Sub New(ByVal FullName As String)
                MyBase.New("Parameter " & FullName & " wurde nicht gefunden!")
            End Sub

            Public Sub New(ByVal Owner As String, ByVal Name As String)
                Me.New(Param.GenerateKey(Owner, Name))
            End Sub

        End Class

        '*********************************************
        ' Interne Methoden
        '*********************************************
        Protected MustOverride Function FindParam(ByVal Owner As String, ByVal Name As String) As Param

        ' Für ein Alias, den Owner zurückgeben
        Protected Overridable Function FindAlias(ByVal AliasName As String) As String
            ' Without an override there are no aliases, so every owner starting with "@" raises
            ' AliasNotFoundException.
            Return Nothing
        End Function

        ' Für ein Owner-Namen mit einem vorangestellten Klammeraffen nach einen Alias suchen
        Protected Overridable Function MapOwner(ByVal Owner As String) As String

            ' Vollqualifizierung mit Alias ?
            If Owner.StartsWith("@") Then

                ' Namen des Alias auslesen
                Dim AliasName As String = Owner.Substring(1)

                ' Owner suchen
                Owner = FindAlias(AliasName)

                ' Alias wurde nicht gefunden
                If Owner Is Nothing Then Throw New AliasNotFoundException(AliasName)

            End If

            ' Owners without a leading "@" pass through unchanged. Example: "@Main" calls
            ' FindAlias("Main") and returns the owner key it finds. Owner must not be Nothing.
            Return Owner

        End Function

        '*********************************************
        ' Statischen Klassencharakter interpolieren
        '*********************************************

        ' Vollqualifizierten Parameter-Namen splitten
        Public Shared Sub SplitName(ByVal FullName As String, _
                                    ByRef Owner As String, ByRef Name As String)

            ' Position des Punktes suchen
            Dim Pos As Integer = FullName.IndexOf("."c)

            ' Wenn der Punkt nicht gefunden wird, Fehler werfen
            If (Pos < 0) Then Throw New ParameterNotFoundException(FullName)

            ' Ansonsten den String in die Bestandteile zerlegen
            Owner = FullName.Substring(0, Pos)
            ' Splits at the first dot. "Motor.Speed" gives "Motor" and "Speed"; "A.B.C" gives "A"
            ' and "B.C". Text without a dot throws ParameterNotFoundException.
            Name = FullName.Substring(Pos + 1)

        End Sub

        '*********************************************
        ' Ab dieser Stelle wird die Klasse implementiert
        '*********************************************

        ' Parameter zur Parameterliste hinzufügen
        Public Overridable Sub AddParam(ByVal Owner As String, ByVal Name As String)

            ' Als erstes überprüfen, ob der Ownername mit einem Alias startet
            Owner = MapOwner(Owner)

            ' Parameter anhand des Builders erzeugen lassen
            Dim MyParam As Param = FindParam(Owner, Name)

            ' Wenn der Parameter nicht erzeugt werden konnte, ist das ein Fehler
            If MyParam Is Nothing Then Throw New ParameterNotFoundException(Owner, Name)

            ' Parameter zur Liste hinzufügen
            Add(MyParam)

        End Sub


        ' Parameter aus einer Liste zur Parameterliste hinzufügen
        Public Overridable Sub AddParamsFromList(ByVal List As List(Of String))

            ' Start-Logmeldung geben
            Log.WriteInfo(Me, "Parameter werden hinzugefügt")

            ' Alle Zeilen abarbeiten
            For Each Line As String In List

                ' Eine Kopie der Zeile machen und Kommentare entfernen
                Dim DefStr As String = Line
                ' "#" starts a comment anywhere in a line, so it cannot occur inside a definition.
                ' Example: "Motor.Speed   # rpm" becomes "Motor.Speed".
                Dim CommentStartPos As Integer = DefStr.IndexOf("#"c)
                If (CommentStartPos >= 0) Then DefStr = DefStr.Remove(CommentStartPos)

                ' Leerzeichen entfernen
                DefStr = DefStr.Trim()

                ' Wenn eine Zeile leer ist, diese nicht weiter untersuchen
                If DefStr.Length = 0 Then Continue For

                ' Effektiven Namen des Parameters splitten
                Dim Owner As String = Nothing
                Dim Name As String = Nothing
                ' Any of these stops the loop by throwing: a line without a dot, an unknown
                ' parameter, an unresolved alias or a duplicate key. Parameters from earlier lines
                ' stay in the list.
                SplitName(DefStr, Owner, Name)

                ' Parameter zur Liste hinzufügen
                AddParam(Owner, Name)

            Next

        End Sub

        ' Parameter aus einer Definitionsdatei zur Parameterliste hinzufügen
        Public Overridable Sub AddParamsFromFile(ByVal Name As String)

            ' Start-Logmeldung geben
            Log.WriteInfo(Me, "Parameter Definitionsdatei " & Name & " wird gelesen")

            ' Parameterliste erstellen
            Dim ParamList As New List(Of String)

            ' Alle Zeilen der Datei auslesen
            Try

                ' Datei öffnen
                Using MyStream As New IO.StreamReader(Name, System.Text.Encoding.Default)

                    ' Nachdem die Datei geöffnet werden konnte, alle Zeilen in einer temporären Liste abspeichern
                    Dim MyLine As String = MyStream.ReadLine()
                    ' The whole file is read and closed before any parameter is added, so a read
                    ' error leaves the list untouched. Encoding.Default is the system ANSI code
                    ' page.
                    While Not MyLine Is Nothing
                        ParamList.Add(MyLine)
                        MyLine = MyStream.ReadLine()
                    End While

                    ' Datei wieder schließen
                    MyStream.Close()

                End Using

            Catch e As System.Exception
                ' Fehler loggen
                Log.WriteError(Me, e.Message)
                ' Fehler melden
                Throw e
            End Try

            ' Liste an die ParamList weitergeben
            AddParamsFromList(ParamList)

        End Sub

        ' Parameter anhand des Owner und des Namens suchen
        Public Overridable Shadows Function Item(ByVal Owner As String, ByVal Name As String) As Param

            ' Shadows hides the base indexer only for calls made through ParamList; calls through
            ' a CoreParamList reference skip alias mapping. AliasNotFoundException from MapOwner
            ' is not a KeyNotFoundException, so it passes through unchanged.
            Try

                ' Wenn KeyNotFoundException nicht geworfen wird, ist alles OK
                Return MyBase.Item(Param.GenerateKey(MapOwner(Owner), Name))

                ' Wenn der Key nicht existiert, wird ein entsprechender Fehler geworfen
            Catch e As KeyNotFoundException
                ' Reported with the owner as passed in, so an alias appears as "@name".
                Throw New ParameterNotFoundException(Owner, Name)
            End Try

        End Function

        ' Parameter anhand des Index suchen
        Public Overridable Shadows Function Item(ByVal Index As Integer) As Param

            ' Aufruf an Baseclass weitergeben
            Return MyBase.Item(Index)

        End Function

        '*********************************************
        ' Öffentlicher Konstruktor zum Anlegen einer leeren Liste
        '*********************************************
        Public Sub New()

        End Sub

    End Class

End Namespace
