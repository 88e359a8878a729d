Imports EvriVia.Util.Parameter
Imports EvriVia.S320.Application
Imports EvriVia.Logging

Namespace Application
Partial Public Class Program

    ''' <summary>
    ''' Holt einen Parameter aus der Parameterliste.
    ''' </summary>
    ''' <param name="Name">Name des Parameters.</param>
    ''' <returns>Der Parameter</returns>
    ''' <remarks>Wenn der Parameter nicht in der Liste ist, wird eine KeyNotFoundException geworfen.</remarks>
    Public Function GetParam(ByVal Name As String) As ConfigParam
        Return Me.mConfigParamList(Name)
    End Function

    ''' <summary>
    ''' Holt einen R-Parameter aus der R-Parameterliste.
    ''' </summary>
    ''' <param name="Number">Nummer des R-Parameters.</param>
    ''' <returns>Der Parameter</returns>
    ''' <remarks>Wenn der Parameter nicht in der Liste ist, wird eine KeyNotFoundException geworfen.</remarks>
    Public Function GetReadParam(ByVal Number As Integer) As ReadParam
        ' Looking up by number is the same as looking up the name from
        ' ReadParam.GenerateName(Number).
        Return Me.mReadParamList(ReadParam.GenerateName(Number))
    End Function

    ''' <summary>
    ''' Holt einen R-Parameter aus der R-Parameterliste.
    ''' </summary>
    ''' <param name="Name">Name des R-Parameters.</param>
    ''' <returns>Der Parameter</returns>
    ''' <remarks>Wenn der Parameter nicht in der Liste ist, wird eine KeyNotFoundException geworfen.</remarks>
    Public Function GetReadParam(ByVal Name As String) As ReadParam
        Return Me.mReadParamList(Name)
    End Function

    ''' <summary>
    ''' Validiert einen R-Parameter
    ''' </summary>
    ''' <param name="P">Der R-Parameter</param>
    ''' <param name="V">Dimension und Nummer des R-Parameters
    ''' <value><see cref="RParParam"/></value></param>
    Private Sub ValidateRParParam(ByVal P As Param, ByVal V As ParamValue)

        ' Erweiterte Validierung eines R-Parameter-Parameters:
        ' * Der referenzierte R-Parameter muss existieren
        ' * Der referenzierte R-Parameter muss passende Dimension haben

        Dim C As RParParam = DirectCast(P, RParParam)

        ' V must be an IntValue; any other type throws InvalidCastException.
        Dim N As Integer = DirectCast(V, IntValue).Value

        Dim R As ReadParam
        Try
            ' Der referenzierte R-Parameter muss existieren
            R = Me.GetReadParam(N)
        Catch ex As KeyNotFoundException
            Throw New Util.Parameter.Param.ValidationFailedException("R-Parameter existiert nicht")
        End Try

        ' Der referenzierte R-Parameter muss passende Dimension haben
        Dim DimFlag As UInteger = CUInt(1) << CInt(R.Unit.Dimension)
        ' Each dimension is one bit of DimSet. For example, dimension 3 gives 1 << 3 = 8, so
        ' DimSet needs bit 3. For a UInteger the shift count wraps at 32.
        If (C.DimSet And DimFlag) = 0 Then
            Throw New Util.Parameter.Param.ValidationFailedException("Der R-Parameter hat die falsche Dimension")
        End If

    End Sub

#Region " Hinzufügen von Parametern und R-Parametern "

    ''' <summary>Hinzufügen eines Parameters</summary>
    Protected Sub AddParam(ByVal P As ConfigParam)
        Try
            Me.AcquireWriterLock()
            ' The writer lock keeps readers from seeing the list while it changes.
            Me.mConfigParamList.Add(P)
        Finally
            Me.ReleaseWriterLock()
        End Try
    End Sub

#End Region

#Region " Lesen von Parameter-Datei "

    ''' <summary>
    ''' Initialisierung der Parameter-Objekte
    ''' </summary>
    ''' <param name="S">Text-Reader, Aufruf-Parameter</param>
    Public Sub InitParams(ByVal S As IO.TextReader)

        Log.WriteInfo(Me, Me.Key & ": Lese Parameter")

        Dim LineCount As Integer = 0
        Do
            Dim Line As String = S.ReadLine()
            If Line Is Nothing Then Exit Do

            LineCount += 1
            ' Lines are counted from 1, and the first rejected line aborts with a
            ' ParamFileException that names it. Parameters added from earlier lines stay in the
            ' lists. A blank line is too short and is rejected.
            If Not Me.AddParam(Line) Then
                Throw New ParamFileException(String.Concat("Fehler beim Lesen der Parameter für ", Me.Key, ": Formatfehler in Zeile ", LineCount.ToString()))
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Initialisierung der Parameter-Objekte
    ''' </summary>
    ''' <param name="Filename">Name der Parameterdatei</param>
    ''' <exception cref="ParamFileException">Fehler beim Lesen der Parameter</exception>
    Public Sub InitParams(ByVal Filename As String)

        ' Parameter laden
        Log.WriteInfo(Me, Me.Key & ": Lese Parameter aus " & Filename)
        Dim SR As IO.TextReader
        Try
            ' Encoding.Default is the system ANSI code page. Only IOException is wrapped in
            ' ParamFileException; other errors from opening propagate unchanged.
            SR = My.Computer.FileSystem.OpenTextFileReader(Filename, System.Text.Encoding.Default)
        Catch ex As IO.IOException
            Dim Msg As String = String.Concat("Fehler beim Lesen der Parameter für ", Me.Key, ": ", ex.Message)
            Log.WriteError(Me, Msg)
            Throw New ParamFileException(Msg)
        End Try
        Try
            Me.InitParams(SR)
        Finally
            SR.Dispose()
        End Try

    End Sub

#End Region

#Region " Read and Write S31 Params "

    Public Sub InitParams()
        Me.mCommCommunicator.InitParams()
    End Sub

    Public Sub ReadParams(ByVal List As CoreParamList)
        Me.mCommCommunicator.ReadParams(List)
    End Sub

    Public Sub DumpParams(ByVal Output As System.IO.TextWriter)
        Me.mCommCommunicator.DumpParams(Output)
    End Sub

    Public Sub WriteModifiedParams(Optional ByVal Method As Comm.Communicator.ActivationMethod = Application.Comm.Communicator.ActivationMethod.Activate)
        Me.mCommCommunicator.WriteModified(Method)
    End Sub

#End Region

#Region " S31 Requests "

    Public Sub SendRequest(ByVal Request As String, ByVal UserData As Object, Optional ByVal LineCount As Integer = Nothing)
        ' An omitted LineCount arrives as 0.
        Me.mCommCommunicator.SendRequest(Request, UserData, LineCount)
    End Sub

    Public Sub SendRequest(ByVal Request As String, Optional ByVal LineCount As Integer = Nothing)
        Me.mCommCommunicator.SendRequest(Request, Nothing, LineCount)
    End Sub

#End Region

#Region " Abort "

    Public Sub AbortParamOp()
        Me.mCommCommunicator.Abort()
    End Sub

#End Region

End Class
End Namespace
