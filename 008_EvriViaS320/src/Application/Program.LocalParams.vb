' Attaches the controller device and builds the parameter lists from text lines. The Device
' property moves this program's link handlers and the device's back-reference from the old device
' to the new one, then replays the current link state so graph parameters are subscribed at once
' if the link is already up. AddParam parses one line into a config parameter or, for class 4, a
' read parameter placed in the read list and possibly in a data set. Activate and FindParam look
' names up in the config list first and in the read list second.
Imports System.ComponentModel
Imports System.Globalization
Imports EvriVia.Scientific
Imports EvriVia.Util
Imports EvriVia.Util.Parameter
Imports EvriVia.S320.Controller

Namespace Application
Partial Public Class Program


#Region " Device Link "

    <DefaultValue(GetType(Device), "Nothing")> _
    Public Property Device() As Device
        Get
            Return Me.mDevice
        End Get
        Set(ByVal Value As Device)

            Try
                Me.AcquireWriterLock()

                ' Assigning the same device again does nothing.
                If Not Me.mDevice Is Value Then

                    Dim OldDevice As Device = Me.mDevice
                    Me.mDevice = Value

                    ' Event auf altem Device abmelden
                    If Not OldDevice Is Nothing Then
                        RemoveHandler OldDevice.LinkStateChanged, AddressOf Me.LinkStateChanged
                        RemoveHandler OldDevice.LinkConnection.GraphMsg, AddressOf Me.GraphMsgReceived
                        ' The old device loses its back-reference before the new one gains it.
                        OldDevice.Program = Nothing
                    End If

                    ' Status der Device Verbindung Auf Disconnected setzen
                    Me.mLinkState = Nothing

                    ' Neues Device anmelden
                    If Not Me.mDevice Is Nothing Then

                        ' Rückverweis auf Program setzen
                        Me.mDevice.Program = Me

                        ' Event auf neues Device anmelden
                        AddHandler Me.mDevice.LinkStateChanged, AddressOf Me.LinkStateChanged
                        AddHandler Me.mDevice.LinkConnection.GraphMsg, AddressOf Me.GraphMsgReceived

                        ' Wenn Status schon verbunden, dann Aktionen durchführen
                        Me.LinkStateChanged(Me.mDevice, Me.mDevice.LinkConnectionState, Me.mDevice.LinkConnectionState)
                    End If
                End If

            Finally
                Me.ReleaseWriterLock()
            End Try
        End Set
    End Property

#End Region

#Region " ConfigParamList "

    ''' <summary>Die Config-Parameter, zur Änderung über die Oberfläche</summary>
    Public ReadOnly Property ConfigParamList() As ObjectModel.ReadOnlyCollection(Of ConfigParam)
        Get
            ' ReadOnlyCollection wraps the list rather than copying it, so parameters added later
            ' appear through a wrapper returned earlier.
            Return New ObjectModel.ReadOnlyCollection(Of ConfigParam)(Me.mConfigParamList)
        End Get
    End Property

#End Region

	Private Function ParseAttributes(ByVal Attributes As String) As Dictionary(Of String, String)
		Dim Ret As New Dictionary(Of String, String)

		' Static keeps one compiled regex per Program instance instead of building it on each
		' call.
		Static AttrRegEx As New Text.RegularExpressions.Regex( _
				"^\s?(?<ATTR>[A-Za-z]+)=(?<VAL>(""[^""]*""|[^\s]*))", _
				Text.RegularExpressions.RegexOptions.CultureInvariant Or _
				Text.RegularExpressions.RegexOptions.Compiled Or _
				Text.RegularExpressions.RegexOptions.ExplicitCapture)

		Dim Matches As Text.RegularExpressions.MatchCollection
		' The pattern is anchored with ^ and has no Multiline option, so at most the pair at the
		' start is found: " Type=3 min=0" gives only key "type" with value "3". A quoted value
		' keeps its quote characters.
		Matches = AttrRegEx.Matches(Attributes)

		For Each Match As Text.RegularExpressions.Match In Matches
			Ret.Add(Match.Groups("ATTR").Value.ToLower, Match.Groups("VAL").Value)
		Next

		Return Ret
	End Function

	''' <summary>
	''' Expects a capital letter, four digits, a space, then attributes: "P0012 class=2 min=0 max=10
	''' val=5" gives Code P, Number 12 and an integer parameter ranging 0 to 10 with value 5.
	''' Returns False for a short line, a bad letter or a missing separator.
	''' </summary>
	Public Function AddParam(ByVal Line As String) As Boolean

		' Testen, ob die Zeile lang genug ist
		If Line.Length < 6 Then
			Return False
		End If

		' Testen, ob hinter dem Code ein Leerzeichen ist
		If Line.Chars(5) <> " "c Then
			Return False
		End If

		' Pruefen, ob der erste Buchstabe ein Buchstabe aus A bis Z ist
		Dim Code As Char = Line.Chars(0)
		If Code < "A"c OrElse Code > "Z"c Then
			Return False
		End If

		' Die Nummer lesen
		Dim Number As Integer = Integer.Parse(Line.Substring(1, 4), NumberStyles.None, CultureInfo.InvariantCulture)

		Dim AttributeList As New Application.Comm.Communicator.AttributeList
		AttributeList.ParseAttributes(Line.Substring(6))

		Dim aName As String = ConfigParam.GenerateName(Code, Number)
		Try
			' Class values outside 0 to 6 add nothing and still return True. Only FormatException
			' from attribute conversion is turned into False.
			Select Case AttributeList.AsInteger("class")
				Case 0
					Dim D As Dimension = Dimension.ByNumber(AttributeList.AsInteger("type"))
					Dim U As Unit = D.Unit(AttributeList.AsInteger("unit"))
					Dim Rng As Range(Of Double) = New Range(Of Double)(AttributeList.AsDouble("min"), AttributeList.AsDouble("max"))
					Dim V As Double = AttributeList.AsDouble("val")
					Me.AddParam(New ConfigParam(Me, Code, Number, New FloatParam(Me, aName, U, Rng, V)))
				Case 1
					Dim D As Double = AttributeList.AsDouble("val")
					Me.AddParam(New ConfigParam(Me, Code, Number, New FloatParam(Me, aName, D)))
				Case 2
					' Classes 2 and 3 build identical integer parameters.
					Dim Rng As Range(Of integer) = New Range(Of integer)(AttributeList.AsInteger("min"), AttributeList.AsInteger("max"))
					Dim V As Integer = AttributeList.AsInteger("val")
					Me.AddParam(New ConfigParam(Me, Code, Number, New IntParam(Me, aName, Rng, V)))
				Case 3
					Dim Rng As Range(Of integer) = New Range(Of integer)(AttributeList.AsInteger("min"), AttributeList.AsInteger("max"))
					Dim V As Integer = AttributeList.AsInteger("val")
					Me.AddParam(New ConfigParam(Me, Code, Number, New IntParam(Me, aName, Rng, V)))
				Case 4
                    Dim PD As Integer
                    Dim D As Dimension = Dimension.ByNumber(AttributeList.AsInteger("type"))
                    Dim U As Unit = D.Unit(AttributeList.AsInteger("unit"))
                    PD = AttributeList.AsInteger("dig")
					' Decimal digits outside 0 to 6 fall back to 0, so dig=9 gives 0.
					If PD < 0 Or PD > 6 Then PD = 0
					Dim n As String = AttributeList("name")
					Dim DataSet As Integer = AttributeList.AsInteger("ds")
                    Dim DataOffs As Integer = AttributeList.AsInteger("do")
                    ' A negative ds leaves the read parameter outside every data set.
                    If DataSet >= 0 Then
                        Me.AddReadParam(New ReadParam(Me, Number, U, PD, n, DataSet, DataOffs))
                    Else
                        Me.AddReadParam(New ReadParam(Me, Number, U, PD, n))
                    End If
            Case 5
                    Dim T As UInteger = AttributeList.AsUInteger("type")
                    Dim Rng As Range(Of integer) = New Range(Of integer)(AttributeList.AsInteger("min"), AttributeList.AsInteger("max"))
                    Dim V As Integer = AttributeList.AsInteger("val")
                    ' The validator also checks that the referenced read parameter exists and has
                    ' a permitted dimension.
                    Me.AddParam(New ConfigParam(Me, Code, Number, New RParParam(Me, aName, Rng, T, V) With {.AdditionalValidator = AddressOf ValidateRParParam}))
                Case 6
                    Dim V As String = AttributeList("val")
                    Me.AddParam(New ConfigParam(Me, Code, Number, New StringParam(Me, aName, V, 0)))
            End Select
        Catch ex As FormatException
            Return False
        End Try


        Return True
    End Function

    Protected Sub AddReadParam(ByVal R As ReadParam)
        Try
            Me.AcquireWriterLock()
            Me.mReadParamList.Add(R)
            ' mDataSets holds ten sets, so an index of 10 or more throws IndexOutOfRangeException
            ' after R is already in the read list.
            If R.DataSet >= 0 Then
                Me.mDataSets(R.DataSet).Add(R)
            End If
        Finally
            Me.ReleaseWriterLock()
        End Try
    End Sub

#Region " Methoden zur Parameterverwaltung "

    ''' <summary>
    ''' The config list is tried first. On KeyNotFoundException the read list is used, and a name
    ''' missing there too throws from inside the Catch. When P is the stored instance itself nothing
    ''' changes; otherwise its value is copied in and P is marked unmodified.
    ''' </summary>
    Public Sub Activate(ByVal P As Param) Implements IParamOwner.Activate
        Try
            Dim K As Param = Me.mConfigParamList(P.Name).Param
            If K IsNot P Then
                K.Value = P.Value
                P.Modified = False
            End If
        Catch ex As KeyNotFoundException
            Dim K As Param = Me.mReadParamList(P.Name).Param
            If K IsNot P Then
                K.Value = P.Value
                P.Modified = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Config names take precedence over read names; any failure of the second lookup yields
    ''' Nothing.
    ''' </summary>
    Public Function FindParam(ByVal Name As String) As Param Implements IParamOwner.FindParam
        Try
            Return Me.mConfigParamList(Name).Param
        Catch ex As KeyNotFoundException
            Try
                Return Me.mReadParamList(Name).Param
            Catch
                Return Nothing
            End Try
        End Try
    End Function

#End Region

End Class
End Namespace
