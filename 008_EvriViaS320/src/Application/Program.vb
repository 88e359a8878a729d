' Declares the component's shared state and its thread-safety helpers: the attached device, the
' parameter lists, ten data sets, the subscriber and connections, and one ReaderWriterLock that
' the partial files take around list changes. NetIO accessors fall back to neutral values once
' Dispose has cleared the connection, and Key supplies the identifier used in log and error texts.
Imports System.ComponentModel
Imports EvriVia.Util.Parameter
Imports EvriVia.S320.Controller

Namespace Application
<ToolboxItem(False)> _
<System.Drawing.ToolboxBitmap(GetType(Program), "Program.png")> _
<DesignerCategory("Code")> _
Partial Public Class Program
    Inherits Component
    Implements IParamOwner

    ''' <summary>
    ''' Thrown by InitParams for unreadable files or malformed lines; PopupText shows the message
    ''' under a fixed title.
    ''' </summary>
    Public Class ParamFileException
        Inherits EvriVia.Core.Exception

        Public Overrides ReadOnly Property PopupText() As String
            Get
                Return Me.Message
            End Get
        End Property

        Public Overrides ReadOnly Property PopupTitle() As String
            Get
                Return "Parameterdatei Fehler!"
            End Get
        End Property

        Public Sub New(ByVal Msg As String)
            MyBase.New(Msg)
        End Sub

        Public Sub New(ByVal Msg As String, ByVal Inner As Exception)
            MyBase.New(Msg, Inner)
        End Sub

    End Class

    ''' <summary>
    ''' Result of one request, raised through RequestDoneEvent; the public fields are set once in
    ''' the constructor.
    ''' </summary>
    Public Class RequestDoneData
        Public Lines As System.Collections.Specialized.StringCollection

        Public ErrorMsg As String

        Public UserData As Object

        Public Sub New(ByVal Lines As System.Collections.Specialized.StringCollection, _
                       ByVal ErrorMsg As String, ByVal UserData As Object)
            Me.Lines = Lines
            Me.ErrorMsg = ErrorMsg
            Me.UserData = UserData
        End Sub

    End Class


	' Device vom Controller, auf das sich das Prog. bezieht
	Private mDevice As Device
	' Key des Controllers in einer CollectionContoller
	Private mKey As String = Nothing
	' Verbindungszustand zum Controller
	Private mLinkState As Network.ManagedTcp.Client.States = Network.ManagedTcp.Client.States.Closed

	' Liste aller Parameter
	Private mDataSets() As DataSet = {New DataSet(Me), New DataSet(Me), New DataSet(Me), New DataSet(Me), New DataSet(Me), _
	                                  New DataSet(Me), New DataSet(Me), New DataSet(Me), New DataSet(Me), New DataSet(Me)}
	' Liste aller Subscriptios, die von Aussen registriert werden
	Private mUserSubscriptions As ObjectModel.Collection(Of Subscribe.Subscription)
	' Liste der Parameter-Objekte
	Private mConfigParamList As ConfigParamList
	' Liste der R-Parameter-Objekte
	Private mReadParamList As ReadParamList
	' Liste der Parameter, die auf der Grafikseite dargestellt werden
	Private mGraphParamList As ReadParamList
	' Sperre für Daten, die in mehreren Threads zugänlich sind
	Private mLock As System.Threading.ReaderWriterLock

	''' <summary>
	''' Owned objects created in the constructor; Dispose disposes them and sets them to Nothing.
	''' </summary>
	Private mSubscriber As Subscribe.Subscriber
	Private mCommConnection As Comm.Connection
	Private mNetIOConnection As NetIO.Connection
	Private mCommCommunicator As Comm.Communicator
	''' <summary>
	''' Guards Dispose so a repeated call only reaches the base class.
	''' </summary>
	Private mIsDisposed As Boolean

    <Browsable(False)> _
    Public ReadOnly Property NetIOConnectionState() As Network.ManagedTcp.Client.States
        Get
            Try
                Me.AcquireReaderLock()
                ' After Dispose this returns Nothing, the enum's zero value.
                If Me.mNetIOConnection Is Nothing Then
                    Return Nothing
                Else
                    Return Me.mNetIOConnection.State
                End If
            Finally
                Me.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public ReadOnly Property NetIOInput() As UInt32
        Get
            Try
                Me.AcquireReaderLock()
                ' Reads 0 after Dispose; Output behaves the same, and its setter ignores writes
                ' then.
                If Me.mNetIOConnection Is Nothing Then
                    Return 0
                Else
                    Return Me.mNetIOConnection.Input
                End If
            Finally
                Me.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public Property NetIOOutput() As UInt32
        Get
            Try
                Me.AcquireReaderLock()
                If Me.mNetIOConnection Is Nothing Then
                    Return 0
                Else
                    Return Me.mNetIOConnection.Output
                End If
            Finally
                Me.ReleaseReaderLock()
            End Try
        End Get
        Set(ByVal Value As UInt32)
            Try
                Me.AcquireWriterLock()
                If Not Me.mNetIOConnection Is Nothing Then
                    Me.mNetIOConnection.Output = Value
                End If
            Finally
                Me.ReleaseWriterLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' A timeout of -1 waits forever; ReaderWriterLock throws ApplicationException when a finite
    ''' timeout expires. The same thread may take the writer lock again while holding it, and each
    ''' acquire needs its own release.
    ''' </summary>
    Public Sub AcquireWriterLock(Optional ByVal Timeout As Integer = -1)
        Me.mLock.AcquireWriterLock(Timeout)
    End Sub

    Public Sub ReleaseWriterLock()
        Me.mLock.ReleaseWriterLock()
    End Sub

    ''' <summary>
    ''' Calling this while holding the writer lock raises the writer count instead, so the matching
    ''' release still pairs correctly.
    ''' </summary>
    Public Sub AcquireReaderLock(Optional ByVal Timeout As Integer = -1)
        Me.mLock.AcquireReaderLock(Timeout)
    End Sub

    Public Sub ReleaseReaderLock()
        Me.mLock.ReleaseReaderLock()
    End Sub

    Public Property Key() As String Implements IParamOwner.Key
        Get
            ' An explicitly set key wins; otherwise the device serial is used, or "" without a
            ' device. Setting Nothing restores this fallback.
            If Me.mKey Is Nothing Then
                If Me.mDevice Is Nothing Then
                    Return ""
                Else
                    Return Me.mDevice.Serial
                End If
            Else
                Return Me.mKey
            End If
        End Get
        Set(ByVal Val As String)
            Me.mKey = Val
        End Set
    End Property

End Class
End Namespace
