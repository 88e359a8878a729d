'   Abstraktes Empfangsobjekt
Public MustInherit Class LogListener

    Implements IDisposable

    Private mIsDisposed As Boolean = False

    Public MustOverride Sub Write(ByVal Level As Integer, ByVal Timestamp As Date, ByVal Msg As String)

    ''' <summary>
    ''' Flushes only on the first call with Disposing True; later calls or Disposing False just set
    ''' the flag.
    ''' </summary>
    Public Overridable Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso (Not mIsDisposed) Then
            Flush()
        End If

        mIsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overridable Sub Flush()
    End Sub

    ''' <summary>
    ''' Log.Write asks each listener before writing: levels above Log.Level are dropped, e.g. Level
    ''' 6 drops Debug (7); Debug entries also need the facility's DebugEnabled.
    ''' </summary>
    Public Overridable Function MustWrite(ByVal Facility As LogFacility, ByVal Level As Integer) As Boolean
        '   Level zu hoch? Dann gar nicht erst schreiben
        If (Level > Log.Level) Then
            Return False
        End If

        '   Debuglevel abfragen
        If (Level = Log.Debug) AndAlso (Not Facility.DebugEnabled) Then
            Return False
        End If

        Return True
    End Function

End Class
