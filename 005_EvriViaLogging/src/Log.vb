Imports System.Threading
Imports System.Collections.ObjectModel

'   Der Logger bietet keine Filterfunktion, d.h. es können
'   keine per Konfigurationsdatei aktivierten Logs nachträglich
'   einfach per Programmänderung verhindert werden. Dazu müssen die
'   zugehörigen Logeinträge konsequent geändert werden. Umgekehrt
'   ist das Einschalten von Logs per Code jederzeit möglich.
'
'   Unterstützte Log-Ebenen sind Fehler, Warnung, Info und Debug
Public NotInheritable Class Log

#Region "Kompatibilität zu Syslog"

    ''' <summary>
    ''' Syslog severities: lower numbers are more severe. Level and MustWrite keep every entry
    ''' whose number is at most the current Level.
    ''' </summary>
    Public Const Emergency As Integer = 0
    Public Const Alert As Integer = 1
    Public Const Critical As Integer = 2
    Public Const [Error] As Integer = 3
    Public Const Warning As Integer = 4
    Public Const Notice As Integer = 5
    Public Const Info As Integer = 6
    Public Const Debug As Integer = 7

#End Region

#Region "Statische Felder und Eigenschaften"

    ''' <summary>
    ''' Guards mListeners, mFacilityList and mFacilityMap. Monitor locks are re-entrant, so a
    ''' listener that logs again from its Write (as LogFileListener does when rotating) does not
    ''' deadlock.
    ''' </summary>
    Private Shared mLock As New Object
    Private Shared mListeners As New Collection(Of LogListener)
    Private Shared mLevel As Integer = Log.Debug
    Private Shared mFacilityList As New LogFacilityList
    Private Shared mFacilityMap As New Dictionary(Of Object, LogFacility)
    ''' <summary>
    ''' Fires once at start, then every 5000 ms on a pool thread. Debug entries are not flushed
    ''' on write, so at worst they reach the disk about 5 s later.
    ''' </summary>
    Private Shared mFlushTimer As New Timer(AddressOf FlushListeners, Nothing, 0, 5000)

    '   Globale Eigenschaft, welches Level ins Log geschrieben wird
    '   Beim Beenden der Klasse verbleibt diese auf dem Level das gerade aktiv war
    Public Shared Property Level() As Integer
        Get
            Return mLevel
        End Get
        Set(ByVal val As Integer)
            ' Only 0..7 (Emergency..Debug) is accepted. Setting Warning (4) keeps levels 0..4
            ' and drops Notice, Info and Debug.
            If (val < Log.Emergency) Or (val > Log.Debug) Then
                Throw New ArgumentOutOfRangeException("Val", "Gültiger Bereich ist 0..7")
            End If

            mLevel = val
        End Set
    End Property

    '   Eigenschaft zum Abfragen des im Debug-Level verwendeten Facility
    Public Shared ReadOnly Property DefaultFacility() As LogFacility
        Get
            Return LogFacility.Default
        End Get
    End Property

#End Region

#Region "Konstruktor"

    Private Sub New()
        '   Wir brauchen das Teil nicht instanzieren
    End Sub

#End Region

#Region "Lokale Hilfsfunktionen"

    Private Shared Sub FlushListeners(ByVal O As Object)
        ' Holds the same lock as Write, so a flush never overlaps a write on another thread.
        SyncLock mLock
            For Each lis As LogListener In mListeners
                lis.Flush()
            Next
        End SyncLock
    End Sub

#End Region

#Region "Facility-Verwaltung"

    '   Neues Facility erzeugen, alternativer Name, wenn das immer wiederkehrende Geraffel nervt
    Public Shared Function CreateFacility(ByVal Name As String) As LogFacility
        ' The lookup and the creation run under one lock, so two threads asking for the same
        ' new name get one instance. The constructor registers itself via AddFacility, which
        ' re-enters this lock on the same thread.
        SyncLock mLock
            Try
                ' The KeyedCollection indexer throws KeyNotFoundException for unknown names,
                ' which is what the Catch relies on.
                Return mFacilityList(Name)
            Catch ex As KeyNotFoundException
                ' Facilities created here have debug output switched on.
                Return New LogFacility(Name, True)
            End Try
        End SyncLock
    End Function

    '   Facility nach Objekttyp erzeugen. Name bilden wie bei LogFacility
    Public Shared Function CreateFacility(ByVal Type As Type) As LogFacility
        Return CreateFacility(LogFacility.NameFromType(Type))
    End Function

    '   Facility nach Objekt erzeugen, benutzt wieder den Objekttyp
    '   Wenn O ein Type-Objekt ist, wird das andere CreateFacility benutzt
    Public Shared Function CreateFacility(ByVal O As Object) As LogFacility
        Dim Type As Type = TryCast(O, Type)
        Dim Res As LogFacility = Nothing

        ' A Type passed as an object is treated as that type, not as an instance of
        ' System.Type.
        If Type IsNot Nothing Then
            Return CreateFacility(Type)
        Else
            SyncLock mLock
                ' An explicit MapFacility entry takes precedence over the name derived from
                ' the object's type. Dictionary rejects Nothing as a key, so O must not be
                ' Nothing.
                If mFacilityMap.TryGetValue(O, Res) Then
                    Return Res
                End If
            End SyncLock
            Return CreateFacility(O.GetType())
        End If
    End Function

    '   Namen des Log-Levels für ein numerisches Level ausgeben
    Public Shared Function LevelName(ByVal Level As Integer) As String
        Select Case Level
            Case Log.Emergency
                Return "EMERG"
            Case Log.Alert
                Return "ALERT"
            Case Log.Critical
                Return "CRIT"
            Case Log.Error
                Return "ERROR"
            Case Log.Warning
                Return "WARN"
            Case Log.Notice
                Return "NOTICE"
            Case Log.Info
                Return "INFO"
            Case Log.Debug
                Return "DEBUG"
            Case Else
                ' Out-of-range values are still rendered, e.g. 9 gives "INV(9)".
                Return "INV(" & Level.ToString & ")"
        End Select
    End Function

    '   Facility ein/ausschalten nach Namen
    Public Shared Sub SetFacility(ByVal Facility As String, ByVal Enabled As Boolean)
        SyncLock mLock
            ' An unknown name is created and registered here, so a switch set before the
            ' component first logs still applies later. DisableFacility("X") leaves "X"
            ' registered with debug off.
            CreateFacility(Facility).DebugEnabled = Enabled
        End SyncLock
    End Sub

    '   Facility ein/ausschalten nach Typ
    Public Shared Sub SetFacility(ByVal Type As Type, ByVal Enabled As Boolean)
        SyncLock mLock
            CreateFacility(Type).DebugEnabled = Enabled
        End SyncLock
    End Sub

    '   Facility ein/ausschalten nach Objekt
    Public Shared Sub SetFacility(ByVal Obj As Object, ByVal Enabled As Boolean)
        SyncLock mLock
            CreateFacility(Obj).DebugEnabled = Enabled
        End SyncLock
    End Sub

    Public Shared Sub EnableFacility(ByVal Facility As String)
        SetFacility(Facility, True)
    End Sub

    Public Shared Sub EnableFacility(ByVal Type As Type)
        SetFacility(Type, True)
    End Sub

    Public Shared Sub EnableFacility(ByVal Obj As Object)
        SetFacility(Obj, True)
    End Sub

    Public Shared Sub DisableFacility(ByVal Facility As String)
        SetFacility(Facility, False)
    End Sub

    Public Shared Sub DisableFacility(ByVal Type As Type)
        SetFacility(Type, False)
    End Sub

    Public Shared Sub DisableFacility(ByVal Obj As Object)
        SetFacility(Obj, False)
    End Sub

#End Region

#Region "Facility-Mapping"

    '   Map eine Objekt-Instanz einem bestimmten Facility zu.
    '   Es kann nur ein Mapping für jedes Objekt geben!
    Public Shared Sub MapFacility(ByVal Obj As Object, ByVal Facility As LogFacility)
        ' Each object may have only one mapping. Nothing here removes entries, so every mapped
        ' object stays referenced by the map.
        If Obj Is Nothing Then
            Throw New ArgumentNullException("Obj")
        ElseIf Facility Is Nothing Then
            Throw New ArgumentNullException("Facility")
        End If

        SyncLock mLock
            If mFacilityMap.ContainsKey(Obj) Then
                Throw New ArgumentException("Duplicate object instance in MapFacility")
            End If
            mFacilityMap.Add(Obj, Facility)
        End SyncLock
    End Sub

#End Region

#Region "Listener-Verwaltung"

    '   Neues Facility eintragen
    Friend Shared Sub AddFacility(ByVal Facility As LogFacility)
        If Facility Is Nothing Then
            Throw New ArgumentNullException("Facility")
        End If

        SyncLock mLock
            ' LogFacilityList is keyed by Name and throws ArgumentException for a name that is
            ' already registered.
            mFacilityList.Add(Facility)
        End SyncLock
    End Sub

    '   Neuen Listener eintragen
    Public Shared Sub AddListener(ByVal Listener As LogListener)
        SyncLock mLock
            ' Duplicates are accepted: a listener added twice receives every entry twice.
            ' Remove takes out one occurrence.
            mListeners.Add(Listener)
        End SyncLock
    End Sub

    '   Listern löschen
    Public Shared Sub RemoveListener(ByVal Listener As LogListener)
        SyncLock mLock
            mListeners.Remove(Listener)
        End SyncLock
    End Sub

    '   Alle Listener flushen
    Public Shared Sub Flush()
        FlushListeners(Nothing)
    End Sub

#End Region

#Region "Log schreiben"

    '   Schreibt einen Logeintrag
    Public Shared Sub Write(ByVal Facility As LogFacility, ByVal Level As Integer, ByVal Msg As String)
        ' Taken in UTC before the lock, so entries from concurrent threads can reach listeners
        ' out of timestamp order.
        Dim TS As DateTime = DateTime.UtcNow


        '   Facility-Name in die Nachricht einbauen.
        '   Die Default-Facility kennt keinen Namen, das gibt sonst hässlichen Müll!
        If Facility.Name.Length > 0 Then
            ' Example: facility "Net" and message "connected" give "Net: connected". Facility
            ' must not be Nothing.
            Msg = Facility.Name & ": " & Msg
        End If

        '   Listener benachrichtigen
        SyncLock mLock
            ' Listeners run synchronously under the lock while the list is being enumerated. A
            ' listener must not call AddListener or RemoveListener from Write, because
            ' changing the collection during For Each throws.
            For Each lis As LogListener In mListeners
                If lis.MustWrite(Facility, Level) Then
                    lis.Write(Level, TS, Msg)
                End If
            Next
        End SyncLock
    End Sub

    '   Schreibt einen Logeintrag, wobei das Facility aus einem Objekt hervorgeht
    Public Shared Sub Write(ByVal Obj As Object, ByVal Level As Integer, ByVal Msg As String)
        Write(CreateFacility(Obj), Level, Msg)
    End Sub

    '   Alle Standard-Levels abdecken
    Public Shared Sub WriteDebug(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Debug, Msg)
    End Sub

    Public Shared Sub WriteDebug(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Debug, Msg)
    End Sub

    Public Shared Sub WriteInfo(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Info, Msg)
    End Sub

    Public Shared Sub WriteInfo(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Info, Msg)
    End Sub

    Public Shared Sub WriteNotice(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Notice, Msg)
    End Sub

    Public Shared Sub WriteNotice(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Notice, Msg)
    End Sub

    Public Shared Sub WriteWarning(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Warning, Msg)
    End Sub

    Public Shared Sub WriteWarning(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Warning, Msg)
    End Sub

    Public Shared Sub WriteError(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Error, Msg)
    End Sub

    Public Shared Sub WriteError(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Error, Msg)
    End Sub

    Public Shared Sub WriteCritical(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Critical, Msg)
    End Sub

    Public Shared Sub WriteCritical(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Critical, Msg)
    End Sub

    Public Shared Sub WriteAlert(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Alert, Msg)
    End Sub

    Public Shared Sub WriteAlert(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Alert, Msg)
    End Sub

    Public Shared Sub WriteEmergency(ByVal Facility As LogFacility, ByVal Msg As String)
        Write(Facility, Log.Emergency, Msg)
    End Sub

    Public Shared Sub WriteEmergency(ByVal Obj As Object, ByVal Msg As String)
        Write(CreateFacility(Obj), Log.Emergency, Msg)
    End Sub

#End Region

End Class
