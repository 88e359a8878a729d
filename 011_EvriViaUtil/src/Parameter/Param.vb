Imports EvriVia.Core

Namespace Parameter

    ''' <summary>
    ''' Base of all typed parameters. Without an owner the key is the bare name; otherwise it is
    ''' "OwnerKey.Name". Subclasses hold the value and must implement Value, ValueType and Parse.
    ''' </summary>
    Public MustInherit Class Param

        '*******************************************************************************
        ' Ausnahmeklassen
        '*******************************************************************************

        ' Ausnahme, die geworfen wird, wenn ein Parameter ungültig ist
        Class ValidationFailedException : Inherits Core.Exception

            ''' <summary>
            ''' Thrown both for unreadable text and for values that fail validation, so callers can
            ''' catch one type for both cases.
            ''' </summary>
            Sub New(ByVal Msg As String)
                MyBase.New(Msg)
            End Sub

        End Class

        '*******************************************************************************
        ' Delegatentypen
        '*******************************************************************************

        ' Änderung des Parameterwertes
        Public Delegate Sub ValueChangedDelegate(ByVal Param As Param)

        ' Änderung des Geändert-Status
        Public Delegate Sub ModifiedStatusChangedDelegate(ByVal Param As Param)

        ' Funktion, die ein Parametereditierdialog zurückgibt
        Public Delegate Function ParamEditDlgDelegate() As Windows.Forms.Form

        ' Zusätzliche Validierung eines Parameterwertes
        Public Delegate Sub AdditionalValidatorDelegate(ByVal P As Param, ByVal V As ParamValue)

        '*******************************************************************************
        ' Ereignisse
        '*******************************************************************************

        ' Ereignis, das signalisiert, dass ein Parameter geändert wurde
        Public Event ValueChanged(ByVal Param As Param)

        ' Ereignis, das signalisiert, dass sich der Geändert-Status geändert hat
        Public Event ModifiedStatusChanged(ByVal Param As Param)

        '*******************************************************************************
        ' Methoden, die in abgeleiteten Klassen implementiert werden müssen
        '*******************************************************************************

        ' Value-Eigenschaft für Typumwandlung in Untertypen
        Public MustOverride Property Value() As ParamValue

        ' Typ, in dem der Paramterwert gespeichert wird
        Public MustOverride ReadOnly Property ValueType() As Type

        ' Wert aus einer Zeichenkette parsen
        Public MustOverride Function Parse(ByVal S As String) As ParamValue

        '*******************************************************************************
        ' Methoden, die in abgeleiteten Klassen überschrieben werden können
        '*******************************************************************************

        ' Wert aus einer Zeichenkette parsen, dabei 
        Public Overridable Function TryParse(ByVal S As String, ByRef V As ParamValue) As Boolean

            ' Any exception from Parse gives False, including a failed range check or a failed
            ' additional validator. V is assigned only on success, so on failure the caller's
            ' value stays unchanged.
            Try
                V = Parse(S)
                Return True
            Catch e As System.Exception
                Return False
            End Try

        End Function

        ' Parameter anhand des aktellen Wertes in eine Zeichenkette konvertieren
        Public Overrides Function ToString() As String

            ' Returns the name, not the value. Use ValueToString for the value text.
            Return Name

        End Function

        ' Wert als String
        Public Overridable Function ValueToString() As String

            ' Uses ParamValue.ToString(), which means the default format in the current culture.
            ' Subclasses override this for units or fixed formats.
            Return Value.ToString()

        End Function

        ' Kopie erstellen (je nach Art des Klons muss diese nicht immer vollständig sein)
        Public Overridable Function Clone() As Param

            ' Shallow copy. The owner, the additional validator and the current event handlers are
            ' shared with the original, so a fresh clone raises its events to the same handlers.
            Return MyBase.MemberwiseClone()

        End Function

        '*******************************************************************************
        ' Implizit generierte Ereignismethoden
        '*******************************************************************************

        ' Informiert alle Empfänger des ValueChanged-Ereignisses
        Protected Overridable Sub OnValueChanged()

            ' Geändert-Status setzen
            Modified = True

            ' Alle Empfänger des ValueChanged-Ereignisses informieren
            RaiseEvent ValueChanged(Me)

        End Sub

        ' Informiert alle Empfänger des ModifiedStatusChanged-Ereignisses
        Protected Overridable Sub OnModifedStatusChanged()

            ' Alle Empfänger des ModifiedStatusChanged-Ereignisses informieren
            RaiseEvent ModifiedStatusChanged(Me)

        End Sub


        '*******************************************************************************
        ' Konstante Parameter für alle BasicTypes
        '*******************************************************************************

        ' Name des Parameters
        Private mName As String

        ' Name des Besitzer
        Private mOwner As IParamOwner = Nothing

        ' Modifiziert-Info
        Private mModified As Boolean = False

        ' Nur-Lesen-Kennzeichen
        Private mReadOnly As Boolean = False

        ' Additionaler Validator
        Private mAdditionalValidator As AdditionalValidatorDelegate = Nothing

        '*******************************************************************************
        ' Konstante Eigenschaften für alle Basic Types
        '*******************************************************************************

        ' Name des Parameters
        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        ' Name des Besitzers
        Public ReadOnly Property Owner() As IParamOwner
            Get
                ' Nothing is allowed here; Key then falls back to the bare name.
                Return mOwner
            End Get
        End Property

        ' Modifiziert-Status des Parameters
        Public Property Modified() As Boolean
            Get
                Return mModified
            End Get
            Set(ByVal Val As Boolean)
                ' Events fire only on a real change. OnValueChanged sets Modified before raising
                ' ValueChanged, so on the first change ModifiedStatusChanged fires before
                ' ValueChanged.
                If Val <> mModified Then
                    mModified = Val
                    ' Signalisieren, dass sich der Geändert-Status geändert hat
                    OnModifedStatusChanged()
                End If
            End Set
        End Property

        ' Eigenschaft zur Deklaration des Parameters als nur-lesend
        Public Property [ReadOnly]() As Boolean
            Get
                Return mReadOnly
            End Get
            Set(ByVal Val As Boolean)
                mReadOnly = Val
            End Set
        End Property

        ' Schreibeigenschaft für Fremdvalidierungsdelegate
        Public WriteOnly Property AdditionalValidator() As AdditionalValidatorDelegate
            Set(ByVal Val As AdditionalValidatorDelegate)
                ' Only one validator is kept. A new assignment replaces the old one, and Nothing
                ' removes it. Because it is a Sub, it can reject a value only by throwing.
                mAdditionalValidator = Val
            End Set
        End Property

        ' Einheit des Parameters
        Public Overridable Property Dimension() As Scientific.Dimension
            Get
                ' Base parameters have no dimension. The setter below accepts only Nothing.
                Return Nothing
            End Get
            Set(ByVal V As Scientific.Dimension)
                ' This reads as (V Is Nothing) = False, so any value other than Nothing throws.
                If V Is Nothing = False Then
                    Throw New InvalidOperationException("Der Parameter " + Key + " ist nicht einheitenbehaftet")
                End If
            End Set
        End Property

        ' Einheit des Parameters (kann nach Zuweisung nicht mehr geändert werden)
        Public Overridable Property Unit() As Scientific.Unit
            Get
                Return Nothing
            End Get
            Set(ByVal U As Scientific.Unit)
                ' Same rule as Dimension: only Nothing is accepted.
                If U Is Nothing = False Then
                    Throw New InvalidOperationException("Der Parameter " + Key + " unterstützt keine Einheit")
                End If
            End Set
        End Property

        ' Referenz auf Parametereditierdialog
        Public Overridable ReadOnly Property ParamEditDlg() As Windows.Forms.Form
            Get
                ' Nothing means this parameter type offers no edit dialog.
                Return Nothing
            End Get
        End Property

        '*******************************************************************************
        ' Statischen Klassencharakter interpolieren
        '*******************************************************************************

        ' Schlüssel generieren
        Public Shared Function GenerateKey(ByVal OwnerKey As String, ByVal ParamKey As String) As String

            ' Example: "Motor" and "Speed" give "Motor.Speed". Neither part is checked for dots,
            ' and SplitName splits at the first dot of the whole key.
            Return OwnerKey + "." + ParamKey

        End Function

        ' Eigenschaft zur Abfrage des Schlüssels
        Public ReadOnly Property Key() As String
            Get
                ' Wenn kein Owner angegeben ist, den Namen als Key verwenden
                If Owner Is Nothing Then Return Name
                ' Ansonsten den Owner-Key zusammen mit dem Namen des Parameters zurückgeben
                Return GenerateKey(Owner.Key, Name)
            End Get
        End Property

        '*******************************************************************************
        ' Konstruktoren
        '*******************************************************************************
        Sub New(ByVal Owner As IParamOwner, ByVal Name As String)
            ' Owner may be Nothing. The name must be non-empty because it is the key or part of
            ' it.
            If Name Is Nothing Then Throw New ArgumentNullException("Name")
            ' Test, dass Name nicht leer ist
            If Name = "" Then Throw New ArgumentException("Name darf nicht leer sein")
            mOwner = Owner
            mName = Name
        End Sub

        '*******************************************************************************
        ' Interne Methoden
        '*******************************************************************************
        Protected Overridable Sub Validate(ByVal V As ParamValue)

            ' Additionaler Validator
            If Not (mAdditionalValidator Is Nothing) Then
                ' Subclasses call this before their range check, so the validator also sees values
                ' that would fail the range.
                mAdditionalValidator.Invoke(Me, V)
            End If

        End Sub

        ' Parameter aktivieren
        Public Sub Activate()

            ' Aufruf an Owner weiterleiten; a parameter without an owner has nobody to tell.
            If Owner IsNot Nothing Then Owner.Activate(Me)

        End Sub

    End Class


End Namespace
