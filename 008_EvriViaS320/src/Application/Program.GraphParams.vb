' Keeps the graph read parameters in step with the device link. When the link connects, the names
' in the graph list are sent as one semicolon-separated string, and each reply message is split
' back into values matched to the list by position. Link loss or a failed send invalidates every
' graph parameter with an error code. All list updates happen under the writer lock, and
' afterwards OnGraphDataChanged runs under a reader lock to notify each parameter and then the
' GraphDataChanged listeners.
Imports System.Globalization
Imports EvriVia.Util.Parameter
Imports EvriVia.S320.Application
Imports EvriVia.S320.Controller
Imports EvriVia.Logging

Namespace Application
Partial Public Class Program

#Region " Events for Grafikseite "

    Public Delegate Sub GraphDataChangedDelegate(ByVal Source As Program)

    Public Event GraphDataChanged(ByVal Source As Program)

    ''' <summary>
    ''' Iterates mGraphParamList without a Nothing check; every caller in this class reaches it only
    ''' when the list exists.
    ''' </summary>
    Protected Overridable Sub OnGraphDataChanged()
        Me.AcquireReaderLock()
        Try
            Dim Param As ReadParam
            For Each Param In Me.mGraphParamList
                Param.OnDataChanged()
            Next
            RaiseEvent GraphDataChanged(Me)
        Finally
            Me.ReleaseReaderLock()
        End Try
    End Sub

#End Region

#Region " Anmeldung der graphischen R-Paremeter "

    ''' <summary>
    ''' Joins the names with a trailing separator, so names A and B give "A;B;", and an empty or
    ''' absent list gives an empty string.
    ''' </summary>
    Private ReadOnly Property GraphParamString() As String
        Get
            Dim Cnt As Integer
            Dim Ret As String
            Dim Param As ReadParam

            Cnt = 0
            Ret = ""
            If Not Me.mGraphParamList Is Nothing Then
                For Each Param In Me.mGraphParamList
                    Ret &= Param.Name & ";"
                    Cnt += 1
                Next
            End If

            ' Mehr als 6 geht nicht
            EvriVia.Core.Debug.Assert(Cnt <= 6, "")

            Return Ret
        End Get
    End Property

    ''' <summary>
    ''' Serves as the completion callback of SubscribeGraphParams; an OK code returns at once.
    ''' </summary>
    Protected Overridable Sub GraphMsgError(ByVal Source As Link.Connection, ByVal ErrorCode As Integer, ByVal Data As Link.MsgData)
        If ErrorCode = Link.MsgError.OK Then Exit Sub
        Log.WriteError(Me, "GraphMsgError: " & Link.MsgError.ToString(ErrorCode))
        ' Without a list there is nothing to invalidate.
        If Me.mGraphParamList Is Nothing Then Exit Sub
        ' Wenn die Angefordete R-Param-Liste ungültig ist, dann den Status aller R-Params ungültig setzen.
        Dim Time As DateTime = DateTime.UtcNow
        Me.AcquireWriterLock()
        Try
            Dim Param As ReadParam
            For Each Param In Me.mGraphParamList
                ' One timestamp, taken before locking, is shared by every invalidated parameter.
                Param.Invalidate(Time, ReadParamError.EFAIL)
            Next
        Finally
            Me.ReleaseWriterLock()
        End Try
        ' Notification follows only after the writer lock is released.
        Me.OnGraphDataChanged()
    End Sub


    Protected Overridable Sub SubscribeGraphParams()
        ' Needs mDevice and its LinkConnection to exist; if StartSubscriptions has not built the
        ' graph list yet, the sent string is empty.
        Me.Device.LinkConnection.SendString(Link.SendStringFacility.Graph, Me.GraphParamString, AddressOf Me.GraphMsgError)
    End Sub

    ' Wird ausgeltöst, wenn sich der Status der Verbindung zum Device ändert.
    Protected Overridable Sub LinkStateChanged(ByVal Source As Device, ByVal OldState As Network.ManagedTcp.Client.States, ByVal NewState As Network.ManagedTcp.Client.States)
        ' Exit Sub inside the Try still runs Finally, so the lock is released on every path. The
        ' Device setter calls this while it already holds the writer lock; ReaderWriterLock lets
        ' the same thread take the writer lock again.
        Dim Invalidated As Boolean = False
        Me.AcquireWriterLock()
        Try

            ' Verbindung zu falschem Device?
            If Not Source Is Me.mDevice Then
                Exit Sub
            End If

            ' Wenn jetzt eine Verbindung besteht, dann die Graph-Parameter anmelden.
            If NewState = Network.ManagedTcp.Client.States.Connected Then
                ' Every Connected notification resubscribes, including the one the Device setter
                ' sends with equal old and new states.
                Me.mLinkState = NewState
                Me.SubscribeGraphParams()
                Exit Sub
            End If

            ' Wenn keine Verbindung besteht, dann die R-Parameter ungültig setzen.
            If Me.mLinkState = Network.ManagedTcp.Client.States.Connected AndAlso NewState <> Network.ManagedTcp.Client.States.Connected _
                    AndAlso Not Me.mGraphParamList Is Nothing Then
                ' Invalidation happens only on the step away from Connected as recorded in
                ' mLinkState: with Connected recorded and Closed arriving, all parameters become
                ' ENOTAVAIL and the recorded state turns Closed, so a second Closed changes
                ' nothing.
                Dim Time As DateTime = DateTime.UtcNow
                Dim Param As ReadParam
                For Each Param In Me.mGraphParamList
                    Param.Invalidate(Time, ReadParamError.ENOTAVAIL)
                Next
                Invalidated = True
            End If
            Me.mLinkState = NewState

        Finally
            Me.ReleaseWriterLock()
        End Try

        If Invalidated Then Me.OnGraphDataChanged()
    End Sub

    ' Wird ausgelöst, wenn ein Grafikparameter-Wert-Datensatz empfangen wird.
    Protected Overridable Sub GraphMsgReceived(ByVal Source As Link.Connection, ByVal Msg As String)

        ' Taken once, so all values from one message share a timestamp. The split below drops
        ' empty entries, so a trailing separator adds nothing and "1.5;;2" yields two values.
        Dim Time As DateTime = DateTime.UtcNow

        ' Empfangenen Text in die einzelnen Werte zerlegen
        Dim Values() As String = Msg.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

        Dim ParamsUpdated As Boolean = False

        Me.AcquireWriterLock()
        Try
            If Not Me.mGraphParamList Is Nothing Then

                ' Anzahl Werte empfangen
                Dim Cnt As Integer = Values.GetUpperBound(0) + 1

                ' Wir können keine Werte ergänzen, die nicht vorhanden sind
                If Cnt <> Me.mGraphParamList.Count Then
                    Log.WriteWarning(Me, String.Format("Falsche Anzahl an Parametern. Ist = {0}, Soll = {1}", Cnt, Me.mGraphParamList.Count))
                    ' A count mismatch leaves every parameter unchanged and raises no change
                    ' event.
                    Exit Sub
                End If

                ' Die einzelnen Werte durchlaufen
                Dim I As Integer
                For I = Values.GetLowerBound(0) To Values.GetUpperBound(0)

                    ' The i-th value belongs to the i-th list entry, the same order
                    ' GraphParamString used for the names.
                    Dim P As ReadParam = Me.mGraphParamList(I)
                    Dim V As Double

                    ' Parsing is culture-invariant, so "1.5" is a value while "1,5" falls through
                    ' to the error tokens and is logged as invalid.
                    If [Double].TryParse(Values(I), NumberStyles.Float, CultureInfo.InvariantCulture, V) Then

                        ' Gewöhnlicher R-Parameter-Wert
                        P.Update(Time, V)
                    Else

                        Select Case Values(I)
                            ' ENODATA maps to the same error code as ENOTAVAIL.
                            Case "ENODATA"
                                P.Invalidate(Time, ReadParamError.ENOTAVAIL)
                            Case "ENOPORT"
                                P.Invalidate(Time, ReadParamError.ENOPORT)
                            Case "ENOTAVAIL"
                                P.Invalidate(Time, ReadParamError.ENOTAVAIL)
                            Case "EOFF"
                                P.Invalidate(Time, ReadParamError.EOFF)
                            Case "EFAIL"
                                P.Invalidate(Time, ReadParamError.EFAIL)
                            Case "EREL"
                                P.Invalidate(Time, ReadParamError.EREL)
                            Case "ECONFIG"
                                P.Invalidate(Time, ReadParamError.ECONFIG)
                            Case Else
                                ' An unknown token leaves that parameter untouched, yet the
                                ' message still counts as an update.
                                Log.WriteError(Me, "Ungültiger Wert für R-Parameter: """ & Values(I) & """")
                        End Select

                    End If

                Next

                ParamsUpdated = True

            End If
        Finally
            Me.ReleaseWriterLock()
        End Try

        If ParamsUpdated Then
            Me.OnGraphDataChanged()
        End If

    End Sub


#End Region

End Class
End Namespace
