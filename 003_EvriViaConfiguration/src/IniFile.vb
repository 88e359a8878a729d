' Loads, edits and saves INI-style configuration by parsing a file line by line into named
' sections, each holding keyed entries whose raw text is kept as read. Typed accessors convert
' that text on demand. Reading a file clears the current sections, runs every line through the key
' and section patterns, and collects all problems into a ParseErrorList, which is thrown as one
' ParseErrorException after the stream is closed. Entries keep a reference to their section and
' their source line, and the conversion error messages quote that line. Writing walks sections and
' entries in insertion order and pads the key column to a tab stop, so values stored through
' AddOrReplaceEntry read back through the matching As-conversions.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports EvriVia.Core
Imports EvriVia.Scientific

Public Class IniFile
  '' ---------------------------------------------------------------------------
#Region " Exceptions "

  ''' <summary>
  ''' Base for the errors this class throws itself, so callers can catch IniFile.Exception once.
  ''' PopupText is the Message unchanged, and PopupTitle is a fixed German title.
  ''' </summary>
  Public Class Exception
    Inherits EvriVia.Core.Exception
    Public Sub New(ByVal Msg As String)
      MyBase.New(Msg)
    End Sub
    Public Sub New(ByVal Msg As String, ByVal Inner As System.Exception)
      MyBase.New(Msg, Inner)
    End Sub

    Public Overrides ReadOnly Property PopupText() As String
      Get
        Return Message
      End Get
    End Property
    Public Overrides ReadOnly Property PopupTitle() As String
      Get
        Return "INI Datei Fehler!"
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Raised by FindSection and FindEntry when a name is absent; the Try variants return Nothing in
  ''' that case instead.
  ''' </summary>
  Public Class KeyNotFoundException
    Inherits IniFile.Exception
    Public Sub New(ByVal Msg As String)
      MyBase.New(Msg)
    End Sub
    Public Sub New(ByVal Msg As String, ByVal Inner As System.Exception)
      MyBase.New(Msg, Inner)
    End Sub
  End Class

  ''' <summary>
  ''' Raised when an entry's text cannot be converted to the requested type or lies outside a
  ''' requested range. The message carries the key and the source line.
  ''' </summary>
  Public Class FormatException
    Inherits IniFile.Exception
    Public Sub New(ByVal Msg As String)
      MyBase.New(Msg)
    End Sub
    Public Sub New(ByVal Msg As String, ByVal Inner As System.Exception)
      MyBase.New(Msg, Inner)
    End Sub
  End Class

  ''' <summary>
  ''' One problem found while parsing. It is tied to its list so ToString can prefix the file name,
  ''' e.g. "app.ini(12): Syntaxfehler".
  ''' </summary>
  Public Class ParseError
    Public ReadOnly Owner As ParseErrorList
    Public ReadOnly Line As Integer
    Public ReadOnly Msg As String
    Public Overrides Function ToString() As String
      Return String.Format("{0}({1}): {2}", Owner.Filename, Line, Msg)
    End Function
    Public Sub New(ByVal Owner As ParseErrorList, ByVal Line As Integer, ByVal Msg As String)
      Me.Owner = Owner
      Me.Line = Line
      Me.Msg = Msg
    End Sub

  End Class

  ''' <summary>
  ''' Collects parse problems for one file in the order they were met. Read keeps going after each
  ''' problem, so a single pass reports them all.
  ''' </summary>
  Public Class ParseErrorList
    Inherits Collections.ObjectModel.Collection(Of ParseError)
    Public ReadOnly Filename As String
    Public ReadOnly Property IsEmpty() As Boolean
      Get
        Return Me.Count = 0
      End Get
    End Property
    Public ReadOnly Property NotEmpty() As Boolean
      Get
        Return Me.Count <> 0
      End Get
    End Property
    ''' <summary>
    ''' Shortcut used by the parser that wraps the line and message in a ParseError owned by this
    ''' list.
    ''' </summary>
    Public Overloads Sub Add(ByVal Line As Integer, ByVal Msg As String)
      Add(New ParseError(Me, Line, Msg))
    End Sub
    Public Sub New(ByVal Filename As String)
      Me.Filename = Filename
    End Sub
  End Class

  ''' <summary>
  ''' Thrown once after a read that found any problems. The full list stays available through
  ''' ParseErrorList, while the message holds only a sample.
  ''' </summary>
  Public Class ParseErrorException
    Inherits IniFile.Exception
    Private mParseErrorList As ParseErrorList
    Public ReadOnly Property ParseErrorList() As ParseErrorList
      Get
        Return mParseErrorList
      End Get
    End Property
    ''' <summary>
    ''' Builds the message from at most the first three errors, one per line, and appends "..." when
    ''' more exist. For five errors the message is three lines followed by "...".
    ''' </summary>
    Private Overloads Shared Function GenerateMsg(ByVal ParseErrors As ParseErrorList) As String
      Const MaxSize As Integer = 3

      Dim Size As Integer = ParseErrors.Count
      ' -- precondition
      Debug.Assert(Size > 0, "")
      If Size > MaxSize Then Size = MaxSize

      Dim i As Integer
      GenerateMsg = ""
      For i = 0 To Size - 1
        GenerateMsg &= ParseErrors.Item(i).ToString & vbCrLf
      Next i
      If ParseErrors.Count > Size Then
        GenerateMsg &= "..."
      End If

    End Function

    Public Sub New(ByVal ParseErrors As ParseErrorList)
      ' GenerateMsg is Shared because the message must exist before the base constructor runs,
      ' which is ahead of any instance state.
      MyBase.New(GenerateMsg(ParseErrors))
      mParseErrorList = ParseErrors
    End Sub
  End Class

#End Region

  ''' <summary>
  ''' Entries are keyed by Key with the default case-sensitive string comparison, so "Width" and
  ''' "width" are different entries. Adding a key that already exists throws.
  ''' </summary>
  Public Class EntryList
    Inherits Collections.ObjectModel.KeyedCollection(Of String, Entry)
    Protected Overrides Function GetKeyForItem(ByVal Item As Entry) As String
      Return Item.Key
    End Function
  End Class

  ''' <summary>
  ''' Holds one key and its value text exactly as found after the '=', with trailing blanks removed
  ''' and quotes kept. Every typed view is computed from that text on each call.
  ''' </summary>
  Public Class Entry
    Public ReadOnly Owner As Section
    ''' <summary>
    ''' Source line number, counted from 1 by Read, or 0 for entries created in code. It appears in
    ''' the error messages.
    ''' </summary>
    Public ReadOnly Line As Integer
    Public ReadOnly Key As String

    ''' <summary>
    ''' The setter stores the text raw without any check, so bad text only surfaces at a later
    ''' As-call.
    ''' </summary>
    Public Property Val() As String
      Get
        Return mVal
      End Get
      Set(ByVal value As String)
        mVal = value
      End Set
    End Property
    Private mVal As String

    '' ---------------------------------------------------------------------------
#Region " Test Functions "

    Public ReadOnly Property IsQuoted() As Boolean
      Get
        ' Quotes count only when the value both begins and ends with one, so a lone quote does not.
        ' Inner quotes are left as they are.
        Return mVal.Length >= 2 AndAlso mVal.StartsWith("""") AndAlso mVal.EndsWith("""")
      End Get
    End Property
    ''' <summary>
    ''' NumberStyles.Integer with the invariant culture allows surrounding blanks and a leading
    ''' sign. So " -12 " passes, while "1,000" and "12.0" do not.
    ''' </summary>
    Public ReadOnly Property IsInteger() As Boolean
      Get
        Dim i As Integer
        Return Integer.TryParse(mVal, NumberStyles.Integer, CultureInfo.InvariantCulture, i)
      End Get
    End Property
    ''' <summary>
    ''' As the Default property it can be written as entry(1, 10). Bounds are inclusive, and text
    ''' that is not an integer gives False instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property IsIntegerInRange(ByVal Min As Integer, ByVal Max As Integer) As Boolean
      Get
        Dim i As Integer
        If Not Integer.TryParse(mVal, NumberStyles.Integer, CultureInfo.InvariantCulture, i) Then Return False
        Return i >= Min AndAlso i <= Max
      End Get
    End Property
    ''' <summary>
    ''' Only surrounding blanks are allowed, not a sign, so "+5" and "-5" both fail. Values above
    ''' UInteger.MaxValue also fail.
    ''' </summary>
    Public ReadOnly Property IsUInteger() As Boolean
      Get
        Dim i As UInteger
        Return UInteger.TryParse(mVal, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, CultureInfo.InvariantCulture, i)
      End Get
    End Property
    Public ReadOnly Property IsUIntegerInRange(ByVal Min As UInteger, ByVal Max As UInteger) As Boolean
      Get
        Dim i As UInteger
        If Not UInteger.TryParse(mVal, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, CultureInfo.InvariantCulture, i) Then Return False
        Return i >= Min AndAlso i <= Max
      End Get
    End Property
    ''' <summary>
    ''' NumberStyles.Float with the invariant culture accepts a sign, a decimal point and an
    ''' exponent. So "1.5e3" passes but "1,5" does not.
    ''' </summary>
    Public ReadOnly Property IsFloat() As Boolean
      Get
        Dim i As Double
        Return Double.TryParse(mVal, NumberStyles.Float, CultureInfo.InvariantCulture, i)
      End Get
    End Property
    Public ReadOnly Property IsFloatInRange(ByVal Min As Double, ByVal Max As Double) As Boolean
      Get
        Dim i As Double
        If Not Double.TryParse(mVal, NumberStyles.Float, CultureInfo.InvariantCulture, i) Then Return False
        Return i >= Min AndAlso i <= Max
      End Get
    End Property
    ''' <summary>
    ''' Matches the same eight words that AsBoolean accepts, compared after upper-casing, so "yes",
    ''' "Yes" and "YES" all pass. Quoted text does not pass.
    ''' </summary>
    Public ReadOnly Property IsBoolean() As Boolean
      Get
        Select Case mVal.ToUpper()
          Case "0", "1", "FALSE", "TRUE", "OFF", "ON", "NO", "YES"
            Return True
          Case Else
            Return False
        End Select
      End Get
    End Property

#End Region

    '' ---------------------------------------------------------------------------
#Region " Value "

    ''' <summary>
    ''' Strips one outer pair of quotes when IsQuoted holds, so a stored value of "abc" (quotes
    ''' included) becomes abc. Inner quotes and unquoted text pass through unchanged.
    ''' </summary>
    Public ReadOnly Property UnquotedVal() As String
      Get
        If IsQuoted Then Return mVal.Substring(1, mVal.Length - 2)
        Return mVal
      End Get
    End Property

#End Region
    '' ---------------------------------------------------------------------------
#Region " Conversion "

    ''' <summary>
    ''' Message for a value that cannot be parsed. The caller passes the target type name in German;
    ''' the line and key come from this entry.
    ''' </summary>
    Protected Overridable Function ConversionError(ByVal ConvertTo As String) As String
      Return "Fehler in INI Datei, Zeile " & Line.ToString() & ": Wert für Schlüssel """ & Key & """ kann nicht in " & ConvertTo & " konvertiert werden."
    End Function

    Protected Overridable Function RangeError(ByVal Min As Object, ByVal Max As Object) As String
      Return "Fehler in INI Datei, Zeile " & Line.ToString() & ": Wert für Schlüssel """ & Key & """ liegt ausserhalb des gültigen Bereichs [" & Min.ToString() & " ... " & Max.ToString() & "]"
    End Function

    ''' <summary>
    ''' Any parse failure, including a value beyond the Integer range, is rethrown as
    ''' IniFile.FormatException with the original as inner exception. It uses the same styles as
    ''' IsInteger, so the two agree.
    ''' </summary>
    Public Overloads Function AsInteger() As Integer
      Try
        Return Integer.Parse(mVal, NumberStyles.Integer, CultureInfo.InvariantCulture)
      Catch ex As System.Exception
        Throw New IniFile.FormatException(ConversionError("eine Ganzzahl"), ex)
      End Try
    End Function
    ''' <summary>
    ''' Parses first, so non-numeric text reports a conversion error before any range check. Bounds
    ''' are inclusive; e.g. the range 1..10 rejects 0 and 11 with a range error naming both bounds.
    ''' </summary>
    Public Overloads Function AsIntegerInRange(ByVal Min As Integer, ByVal Max As Integer) As Integer
      AsIntegerInRange = AsInteger()
      If AsIntegerInRange < Min Or AsIntegerInRange > Max Then Throw New IniFile.FormatException(RangeError(Min, Max))
    End Function
    ''' <summary>
    ''' Uses the same styles as IsUInteger, so a sign is rejected here too.
    ''' </summary>
    Public Overloads Function AsUInteger() As UInteger
      Try
        Return UInteger.Parse(mVal, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, CultureInfo.InvariantCulture)
      Catch ex As System.Exception
        Throw New IniFile.FormatException(ConversionError("eine vorzeichenlose Ganzzahl"), ex)
      End Try
    End Function
    Public Overloads Function AsUIntegerInRange(ByVal Min As UInteger, ByVal Max As UInteger) As UInteger
      AsUIntegerInRange = AsUInteger()
      If AsUIntegerInRange < Min Or AsUIntegerInRange > Max Then Throw New IniFile.FormatException(RangeError(Min, Max))
    End Function
    Public Overloads Function AsFloat() As Double
      Try
        Return Double.Parse(mVal, NumberStyles.Float, CultureInfo.InvariantCulture)
      Catch ex As System.Exception
        Throw New IniFile.FormatException(ConversionError("eine Fließkommazahl"), ex)
      End Try
    End Function
    Public Overloads Function AsFloatInRange(ByVal Min As Double, ByVal Max As Double) As Double
      AsFloatInRange = AsFloat()
      If AsFloatInRange < Min Or AsFloatInRange > Max Then Throw New IniFile.FormatException(RangeError(Min, Max))
    End Function
    ''' <summary>
    ''' Case-insensitive like IsBoolean; the eight words split evenly between False and True. Any
    ''' other text throws rather than falling back to a default.
    ''' </summary>
    Public Overloads Function AsBoolean() As Boolean
      Select Case mVal.ToUpper
        Case "0", "FALSE", "OFF", "NO"
          Return False
        Case "1", "TRUE", "ON", "YES"
          Return True
        Case Else
          Throw New IniFile.FormatException(ConversionError("einen booleschen Wert"))
      End Select
    End Function
    ''' <summary>
    ''' Returns the text without its outer quotes, which undoes the quoting added by the String
    ''' overload of AddOrReplaceEntry.
    ''' </summary>
    Public Overloads Function AsString() As String
      Return UnquotedVal
    End Function
    ''' <summary>
    ''' Accepts exactly #RRGGBB in hex; e.g. #FF8000 gives red 255, green 128 and blue 0 with full
    ''' alpha. Any other text is passed to Color.FromName as a colour name. Because the pattern is a
    ''' Static local in an instance method, it is built on the first call for each Entry.
    ''' </summary>
    Public Overloads Function AsColor() As Drawing.Color
      Static ColorRx As New Regex("^#(?<R>[0-9a-fA-F][0-9a-fA-F])(?<G>[0-9a-fA-F][0-9a-fA-F])(?<B>[0-9a-fA-F][0-9a-fA-F])$", RegexOptions.ExplicitCapture Or RegexOptions.Compiled Or RegexOptions.CultureInvariant)
      Dim Name As String = UnquotedVal
      Dim Match As Match = ColorRx.Match(Name)
      If Match.Success Then
        Dim r As Integer = Integer.Parse(Match.Groups("R").Value, NumberStyles.AllowHexSpecifier)
        Dim g As Integer = Integer.Parse(Match.Groups("G").Value, NumberStyles.AllowHexSpecifier)
        Dim b As Integer = Integer.Parse(Match.Groups("B").Value, NumberStyles.AllowHexSpecifier)
        Return Drawing.Color.FromArgb(r, g, b)
      Else
        Return Drawing.Color.FromName(Name)
      End If
    End Function
    ''' <summary>
    ''' Calls Dimension.Parse on the unquoted text and turns whatever it throws into
    ''' IniFile.FormatException.
    ''' </summary>
    Public Overloads Function AsDimension() As Dimension
      Try
        Return Dimension.Parse(UnquotedVal)
      Catch ex As System.Exception
        Throw New IniFile.FormatException(ConversionError("eine Dimension"), ex)
      End Try
    End Function
    ''' <summary>
    ''' Calls Unit.Parse on the unquoted text and turns whatever it throws into
    ''' IniFile.FormatException.
    ''' </summary>
    Public Overloads Function AsUnit() As Unit
      Try
        Return Unit.Parse(UnquotedVal)
      Catch ex As System.Exception
        Throw New IniFile.FormatException(ConversionError("eine Einheit"), Nothing)
      End Try
    End Function

#End Region
    '' ---------------------------------------------------------------------------
#Region " Decode entry or return default value "

    ''' <summary>
    ''' These Shared helpers take the result of TryFindEntry, e.g.
    ''' AsInteger(ini.TryFindEntry("Main", "Width"), 640). The default applies only when the entry
    ''' is missing; an entry that exists but holds bad text still throws.
    ''' </summary>
    Public Overloads Shared Function AsInteger(ByVal E As IniFile.Entry, ByVal DefaultValue As Integer) As Integer
      If E Is Nothing Then Return DefaultValue
      Return E.AsInteger
    End Function
    Public Overloads Shared Function AsIntegerInRange(ByVal E As IniFile.Entry, ByVal DefaultValue As Integer, ByVal Min As Integer, ByVal Max As Integer) As Integer
      If E Is Nothing Then Return DefaultValue
      Return E.AsIntegerInRange(Min, Max)
    End Function
    Public Overloads Shared Function AsUInteger(ByVal E As IniFile.Entry, ByVal DefaultValue As UInteger) As UInteger
      If E Is Nothing Then Return DefaultValue
      Return E.AsUInteger
    End Function
    Public Overloads Shared Function AsUIntegerInRange(ByVal E As IniFile.Entry, ByVal DefaultValue As UInteger, ByVal Min As UInteger, ByVal Max As UInteger) As UInteger
      If E Is Nothing Then Return DefaultValue
      Return E.AsUIntegerInRange(Min, Max)
    End Function
    Public Overloads Shared Function AsFloat(ByVal E As IniFile.Entry, ByVal DefaultValue As Double) As Double
      If E Is Nothing Then Return DefaultValue
      Return E.AsFloat
    End Function
    Public Overloads Shared Function AsFloatInRange(ByVal E As IniFile.Entry, ByVal DefaultValue As Double, ByVal Min As Double, ByVal Max As Double) As Double
      If E Is Nothing Then Return DefaultValue
      Return E.AsFloatInRange(Min, Max)
    End Function
    Public Overloads Shared Function AsBoolean(ByVal E As IniFile.Entry, ByVal DefaultValue As Boolean) As Boolean
      If E Is Nothing Then Return DefaultValue
      Return E.AsBoolean
    End Function
    Public Overloads Shared Function AsString(ByVal E As IniFile.Entry, ByVal DefaultValue As String) As String
      If E Is Nothing Then Return DefaultValue
      Return E.AsString
    End Function
    Public Overloads Shared Function AsColor(ByVal E As IniFile.Entry, ByVal DefaultValue As Drawing.Color) As Drawing.Color
      If E Is Nothing Then Return DefaultValue
      Return E.AsColor
    End Function
    Public Overloads Shared Function AsDimension(ByVal E As IniFile.Entry, ByVal DefaultValue As Dimension) As Dimension
      If E Is Nothing Then Return DefaultValue
      Return E.AsDimension
    End Function
    Public Overloads Shared Function AsUnit(ByVal E As IniFile.Entry, ByVal DefaultValue As Unit) As Unit
      If E Is Nothing Then Return DefaultValue
      Return E.AsUnit
    End Function

#End Region
    '' ---------------------------------------------------------------------------
    Public Sub New(ByVal Owner As Section, ByVal Line As Integer, ByVal Key As String, ByVal Val As String)
      Me.Owner = Owner
      mVal = Val
      Me.Line = Line
      Me.Key = Key
    End Sub
    ''' <summary>
    ''' Used for entries created in code, which have no source line, so Line is 0.
    ''' </summary>
    Public Sub New(ByVal Owner As Section, ByVal Key As String, ByVal Val As String)
      Me.New(Owner, 0, Key, Val)
    End Sub

  End Class

  ''' <summary>
  ''' Sections keyed by Name with case-sensitive comparison and kept in insertion order, which Write
  ''' follows.
  ''' </summary>
  Public Class SectionList
    Inherits Collections.ObjectModel.KeyedCollection(Of String, Section)
    Protected Overrides Function GetKeyForItem(ByVal Item As Section) As String
      Return Item.Name
    End Function
  End Class

  ''' <summary>
  ''' A named group of entries that keeps a reference to its IniFile.
  ''' </summary>
  Public Class Section
    Public ReadOnly Owner As IniFile
    Public ReadOnly Name As String
    Public ReadOnly Entries As New EntryList
    '' ---------------------------------------------------------------------------
    Friend Sub AddEntry(ByVal Line As Integer, ByVal Key As String, ByVal Val As String)
      ' Used by Read so each entry remembers its source line. A duplicate key makes Entries.Add
      ' throw, and Read reports that as a parse error.
      Entries.Add(New Entry(Me, Line, Key, Val))
    End Sub
    ''' <summary>
    ''' Throws if the key already exists; AddOrReplaceEntry is the way to overwrite a value.
    ''' </summary>
    Public Sub AddEntry(ByVal Key As String, ByVal Val As String)
      Entries.Add(New Entry(Me, Key, Val))
    End Sub
    ''' <summary>
    ''' Stores Val.ToString() without quotes. The indexer throws when the key is missing, and that
    ''' exception is the signal to add a new entry instead.
    ''' </summary>
    Public Sub AddOrReplaceEntry(ByVal Key As String, ByVal Val As Object)
      Try
        Entries(Key).Val = Val.ToString()
      Catch ex As System.Exception
        AddEntry(Key, Val.ToString)
      End Try
    End Sub
    ''' <summary>
    ''' Formats with the invariant culture so AsInteger reads the value back whatever the current
    ''' culture is.
    ''' </summary>
    Public Sub AddOrReplaceEntry(ByVal Key As String, ByVal Val As Integer)
      Dim s As String = Val.ToString(CultureInfo.InvariantCulture)
      Try
        Entries(Key).Val = s
      Catch ex As System.Exception
        AddEntry(Key, s)
      End Try
    End Sub
    ''' <summary>
    ''' Invariant formatting keeps '.' as the decimal separator to match AsFloat, so 1.5 is stored
    ''' as 1.5 rather than 1,5 under a German culture.
    ''' </summary>
    Public Sub AddOrReplaceEntry(ByVal Key As String, ByVal Val As Double)
      Dim s As String = Val.ToString(CultureInfo.InvariantCulture)
      Try
        Entries(Key).Val = s
      Catch ex As System.Exception
        AddEntry(Key, s)
      End Try
    End Sub
    ''' <summary>
    ''' Quoting keeps leading and trailing blanks that Read would otherwise trim, so AsString
    ''' returns the text unchanged.
    ''' </summary>
    Public Sub AddOrReplaceEntry(ByVal Key As String, ByVal Val As String)
      ' -- add quotes
      Val = """" & Val & """"
      Try
        Entries(Key).Val = Val
      Catch ex As System.Exception
        AddEntry(Key, Val)
      End Try
    End Sub
    ''' <summary>
    ''' Any lookup failure becomes IniFile.KeyNotFoundException naming the section and the key.
    ''' </summary>
    Public Function FindEntry(ByVal Key As String) As Entry
      Try
        Return Entries(Key)
      Catch ex As System.Exception
        Throw New IniFile.KeyNotFoundException("Im Abschnitt [" & Name & "] der INI Datei wurde der Schlüssel """ & Key & """ nicht gefunden.")
      End Try
    End Function
    ''' <summary>
    ''' Only a missing key yields Nothing; other lookup errors propagate.
    ''' </summary>
    Public Function TryFindEntry(ByVal Key As String) As Entry
      Try
        Return Entries(Key)
      Catch ex As Collections.Generic.KeyNotFoundException
        Return Nothing
      End Try
    End Function
    ''' <summary>
    ''' Removes the entries but keeps the section itself, so existing references to it stay valid.
    ''' </summary>
    Public Sub Clear()
      Entries.Clear()
    End Sub

    '' ---------------------------------------------------------------------------
    Public Sub New(ByVal Owner As IniFile, ByVal Name As String)
      Me.Owner = Owner
      Me.Name = Name
    End Sub
  End Class

  '' ---------------------------------------------------------------------------
#Region " Reader / Writer interface "

  ''' <summary>
  ''' Sections of this file in the order they were first read or added.
  ''' </summary>
  Private mSections As New SectionList
  ''' <summary>
  ''' Counts the entries the parser accepted during Read. Read(Filename) resets it to zero before
  ''' parsing.
  ''' </summary>
  Private mTotalEntries As Integer = 0

  Public ReadOnly Property TotalEntries() As Integer
    Get
      Return mTotalEntries
    End Get
  End Property
  Public ReadOnly Property SectionCount() As Integer
    Get
      Return mSections.Count
    End Get
  End Property

  ''' <summary>
  ''' Parses the text into mSections without clearing them first. Bad lines do not throw: each
  ''' problem is added to ParseErrors with its line number, counted from 1, and parsing continues.
  ''' </summary>
  Protected Sub Read(ByVal Input As System.IO.TextReader, ByVal ParseErrors As ParseErrorList)
    Static WhiteSpace() As Char = New Char() {" "c, ControlChars.Tab}
    ' A section header is '[' name ']' with optional trailing blanks; the name cannot contain ']'.
    Static SectionRx As New Regex("^\[(?<NAME>[^\]]+)\]\s*$", RegexOptions.ExplicitCapture Or RegexOptions.Compiled Or RegexOptions.CultureInvariant)
    ' A key starts with a letter or underscore and may continue with word characters and - $ . + [
    ' ] { }. Blanks around '=' are consumed, so "Width = 10" yields key Width and value 10.
    Static KeyRx As New Regex("^(?<KEY>[a-zA-Z_][-\w_\$\.\+\[\]\{\}]*)\s*=\s*(?<VAL>.*)$", RegexOptions.ExplicitCapture Or RegexOptions.Compiled Or RegexOptions.CultureInvariant)
    Dim Line As String
    Dim CurSection As Section = Nothing
    Dim LineIdx As Integer = 0

    Dim KeyMatch As Match
    Dim SectionMatch As Match

    While True
      Line = Input.ReadLine
      If Line Is Nothing Then Exit While
      LineIdx += 1

      ' Only spaces and tabs are trimmed here. The key pattern is tried before the section
      ' pattern, and a header such as [Main] cannot match it because a key must start with a
      ' letter or underscore.
      Line = Line.TrimStart(WhiteSpace)
      If Line.Length = 0 Then ' -- empty line
      ElseIf Line.StartsWith(";") Then ' -- comment line
      ElseIf Line.StartsWith("#") Then ' -- comment line
      Else
        ' -- try parsing as a key value pair
        KeyMatch = KeyRx.Match(Line)
        If KeyMatch.Success Then
          Dim Key As String = KeyMatch.Groups.Item("KEY").Value
          Dim Val As String = KeyMatch.Groups.Item("VAL").Value

          ' Trailing blanks are dropped but quotes are kept, so UnquotedVal can strip them later.
          Val = Val.TrimEnd

          ' A key that appears before the first header has no section to go into, so it is
          ' reported instead.
          If CurSection Is Nothing Then
            ParseErrors.Add(LineIdx, "Schlüssel außerhalb eines Abschnitts")
          Else
            ' A repeated key throws from the keyed collection; the first value stays and the
            ' duplicate is reported.
            Try
              CurSection.AddEntry(LineIdx, Key, Val)
              mTotalEntries += 1
            Catch ex As System.Exception
              ParseErrors.Add(LineIdx, String.Format("Doppelter Schlüssel ""{0}"" in Abschnitt ""{1}""", Key, CurSection.Name))
            End Try
          End If
        Else
          ' -- try parsing as section name
          SectionMatch = SectionRx.Match(Line)
          If SectionMatch.Success Then
            Dim Name As String = SectionMatch.Groups.Item("NAME").Value
            ' The indexer throws for an unknown name, and that path creates the section. A
            ' repeated header is reported but still becomes current, so the keys after it join the
            ' earlier section.
            Try
              CurSection = mSections.Item(Name)
              ParseErrors.Add(LineIdx, String.Format("Doppelter Abschnitt ""{0}""", Name))
            Catch ex As System.Exception
              CurSection = New Section(Me, Name)
              mSections.Add(CurSection)
            End Try
          Else
            ParseErrors.Add(LineIdx, "Syntaxfehler")
          End If
        End If
      End If
    End While

  End Sub

  ''' <summary>
  ''' Writes each section as a separator comment, the header and a blank line, then one aligned line
  ''' per entry and a closing blank line. Values are written raw, so quotes stored by
  ''' AddOrReplaceEntry survive a round trip.
  ''' </summary>
  Protected Sub Write(ByVal Output As System.IO.TextWriter, ByVal IgnoreEmptySections As Boolean)
    For Each Section As Section In mSections
      ' Empty sections are kept unless the caller asks to skip them, so a section created by
      ' GetSection still appears as a bare header.
      If IgnoreEmptySections And Section.Entries.Count = 0 Then
        ' -- skip empty sections
      Else
        Output.WriteLine(";-----------------------------------------------------------------------------")
        Output.WriteLine("[" & Section.Name & "]")
        Output.WriteLine()

        ' -- determine name column width
        Dim NameColWidth As Integer = 0
        For Each E As Entry In Section.Entries
          If E.Key.Length > NameColWidth Then
            NameColWidth = E.Key.Length
          End If
        Next
        ' -- round up to next tabstop
        NameColWidth = ((NameColWidth + 8) \ 8) * 8

        ' The width is always larger than the longest key: a longest key of 5 gives 8, and one of
        ' 8 gives 16. So every key gets at least one blank before the '='.
        For Each E As Entry In Section.Entries
          Dim s As String = E.Key
          If s.Length < NameColWidth Then
            s = s.PadRight(NameColWidth)
          End If
          s &= "= "
          s &= E.Val
          Output.WriteLine(s)
        Next
        Output.WriteLine()
      End If
    Next
    Output.Flush()
  End Sub

#End Region
  '' ---------------------------------------------------------------------------
#Region " Read / Write File "

  ''' <summary>
  ''' Replaces all current content by clearing the sections and the entry count before the file is
  ''' opened, so a failed open leaves this object empty. Byte order marks are not used to detect the
  ''' encoding, and Encoding.Default applies when none is given.
  ''' </summary>
  Public Sub Read(ByVal Filename As String, Optional ByVal Encoding As Encoding = Nothing)
    If Encoding Is Nothing Then Encoding = System.Text.Encoding.Default
    Dim ParseErrors As New ParseErrorList(Filename)
    mSections.Clear()
    mTotalEntries = 0
    Dim Input As System.IO.TextReader = Nothing
    Try
      Input = New System.IO.StreamReader(Filename, Encoding, False)
      Me.Read(Input, ParseErrors)
    Catch ex As System.IO.IOException
      ' I/O failures, including a missing file, are rethrown as IniFile.Exception with the
      ' original as inner exception.
      Throw New IniFile.Exception(ex.Message, ex)
    Finally
      If Not Input Is Nothing Then Input.Dispose()
    End Try
    ' Parse problems are thrown only after the reader is closed, and the entries that did parse
    ' remain loaded.
    If ParseErrors.NotEmpty Then Throw New ParseErrorException(ParseErrors)
  End Sub
  ''' <summary>
  ''' Overwrites the file rather than appending to it, and wraps I/O failures in the same way as
  ''' Read.
  ''' </summary>
  Public Sub Write(ByVal Filename As String, Optional ByVal Encoding As Encoding = Nothing, Optional ByVal IgnoreEmptySections As Boolean = False)
    If Encoding Is Nothing Then Encoding = System.Text.Encoding.Default
    Dim Output As System.IO.TextWriter = Nothing
    Try
      Output = New System.IO.StreamWriter(Filename, False, Encoding)
      Me.Write(Output, IgnoreEmptySections)
    Catch ex As System.IO.IOException
      Throw New IniFile.Exception(ex.Message, ex)
    Finally
      If Not Output Is Nothing Then Output.Dispose()
    End Try
  End Sub

#End Region
  '' ---------------------------------------------------------------------------
#Region " Section "

  ''' <summary>
  ''' Throws IniFile.KeyNotFoundException for an unknown name, whereas TryFindSection returns
  ''' Nothing and GetSection creates the section.
  ''' </summary>
  Public Overridable Function FindSection(ByVal Name As String) As Section
    Try
      Return mSections(Name)
    Catch ex As Collections.Generic.KeyNotFoundException
      Throw New IniFile.KeyNotFoundException("Abschnitt """ & Name & """ wurde nicht im INI File gefunden", ex)
    End Try
  End Function

  Public Function TryFindSection(ByVal Name As String) As Section
    Try
      Return mSections(Name)
    Catch ex As Collections.Generic.KeyNotFoundException
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Returns the existing section or appends a new empty one. Every AddOrReplaceEntry overload here
  ''' goes through it, so writing to an unknown section creates that section.
  ''' </summary>
  Public Overridable Function GetSection(ByVal Name As String) As Section
    Try
      Return mSections(Name)
    Catch ex As Collections.Generic.KeyNotFoundException
      Dim S As New Section(Me, Name)
      mSections.Add(S)
      Return S
    End Try
  End Function

  ''' <summary>
  ''' An existing section is emptied in place rather than replaced. It keeps its position in the
  ''' written file, and any held reference sees the cleared entries.
  ''' </summary>
  Public Overridable Function GetEmptySection(ByVal Name As String) As Section
    Try
      Dim S As Section = mSections(Name)
      S.Clear()
      Return S
    Catch ex As Collections.Generic.KeyNotFoundException
      Dim S As New Section(Me, Name)
      mSections.Add(S)
      Return S
    End Try
  End Function

#End Region
  '' ---------------------------------------------------------------------------
#Region " Entry "

  ''' <summary>
  ''' A missing section and a missing key each raise IniFile.KeyNotFoundException, with different
  ''' messages.
  ''' </summary>
  Public Overridable Function FindEntry(ByVal Section As String, ByVal Key As String) As Entry
    Return FindSection(Section).FindEntry(Key)
  End Function

  ''' <summary>
  ''' Returns Nothing when either the section or the key is absent, which suits the Shared AsX
  ''' helpers on Entry that take a default.
  ''' </summary>
  Public Function TryFindEntry(ByVal Section As String, ByVal Key As String) As Entry
    Dim S As Section = TryFindSection(Section)
    If S IsNot Nothing Then
      Return S.TryFindEntry(Key)
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Each overload gets the section through GetSection and leaves formatting to the matching
  ''' Section overload. So the type of Val chosen at compile time decides the quoting and culture.
  ''' </summary>
  Public Sub AddOrReplaceEntry(ByVal Section As String, ByVal Key As String, ByVal Val As Object)
    GetSection(Section).AddOrReplaceEntry(Key, Val)
  End Sub
  Public Sub AddOrReplaceEntry(ByVal Section As String, ByVal Key As String, ByVal Val As Integer)
    GetSection(Section).AddOrReplaceEntry(Key, Val)
  End Sub
  Public Sub AddOrReplaceEntry(ByVal Section As String, ByVal Key As String, ByVal Val As Double)
    GetSection(Section).AddOrReplaceEntry(Key, Val)
  End Sub
  Public Sub AddOrReplaceEntry(ByVal Section As String, ByVal Key As String, ByVal Val As String)
    GetSection(Section).AddOrReplaceEntry(Key, Val)
  End Sub

#End Region
  '' ---------------------------------------------------------------------------
#Region " Merge "
  ''' <summary>
  ''' Removes all sections, so a following Write produces no sections.
  ''' </summary>
  Public Sub Clear()
    mSections.Clear()
  End Sub
#End Region
End Class
