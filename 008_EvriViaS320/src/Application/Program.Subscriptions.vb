' Builds the two lists the program subscribes with, and starts or stops the subscriber. The
' subscription list combines user subscriptions with those each data set reports; it is rebuilt
' under the writer lock whenever user subscriptions change while the subscriber runs.
' StartSubscriptions also rebuilds the graph list from read parameters updated over the link,
' capped at six, and sends it to the device when a link connection exists.
Imports EvriVia.Util.Parameter
Imports EvriVia.S320.Application
Imports EvriVia.S320.Controller
Imports EvriVia.S320.Subscribe
Imports EvriVia.Logging

Namespace Application
Partial Public Class Program


#Region " Verwaltung der Subscriber "

	Protected Overridable Function GenerateSubscriptionList() As SubscriptionList
        ' Liste aller Subscriptios zusammenstellen, die von aussen und innen registriert wurden
        Dim L As New SubscriptionList

		' Die Subscriptions von Aussen dazu nehmen
		For Each Subscription As Subscription In Me.mUserSubscriptions
			L.Add(Subscription)
		Next

		' Alle Datesets durchsuchen, nach Subscriptions fragen und dazunehmen
		For Each [Set] As DataSet In Me.mDataSets
			' Data-set subscriptions come after the user ones and are gathered afresh each time.
			[Set].GetSubscriptions(L)
		Next

		Return L
	End Function

    Protected Overridable Function GenerateGraphParamList() As ReadParamList
        Dim Ret As New ReadParamList

        For Each Param As ReadParam In Me.mReadParamList
            If Param.UpdateType = UpdateType.Link Then
                Ret.Add(Param)
            End If
        Next

        ' More than six throws before the caller assigns the result, so mGraphParamList keeps its
        ' previous contents.
        If Ret.Count > 6 Then
            Throw New InvalidOperationException("Zu viele Parameter in GraphParamList")
        End If

        Return Ret
    End Function

#End Region

#Region " Verwaltung der Subscriptions "

	''' <summary>Eine Subscription von aussen hinzufügen</summary>
	Public Sub AddUserSubscription(ByVal S As Subscribe.Subscription)
		Me.AcquireWriterLock()
		Try
			Me.mUserSubscriptions.Add(S)
			' While the subscriber is stopped, the subscription is only stored and takes effect at
			' the next StartSubscriptions.
			If Me.mSubscriber.IsActive Then
				Me.mSubscriber.SubscriptionList = Me.GenerateSubscriptionList()
			End If
		Finally
			Me.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>Alle Objekte abmelden, die von Aussen registriert wurden.</summary>
	Public Sub ClearUserSubscriptions()
		Me.AcquireWriterLock()
		Try
			Me.mUserSubscriptions.Clear()
			' Data-set subscriptions stay in the rebuilt list.
			If Me.mSubscriber.IsActive Then
				Me.mSubscriber.SubscriptionList = Me.GenerateSubscriptionList()
			End If
		Finally
			Me.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>Der Subscriber läuft (StartSubscriptions mit mindestens einer Subscription)</summary>
	Public ReadOnly Property SubscriptionsActive() As Boolean
		Get
			Return Me.mSubscriber.IsActive
		End Get
	End Property

	''' <summary>Alle Subscriptions starten</summary>
	Public Sub StartSubscriptions()
		Try
			Me.AcquireWriterLock()
			' Without a device or an address it only warns; Exit Sub still runs Finally and
			' releases the lock.
			If Me.Device Is Nothing Then
				Log.WriteWarning(Me, "StartSubscriptions: Programm hat kein Controller Device")
				Exit Sub
			End If
			If Not Me.Device.HasIPAddress Then
				Log.WriteWarning(Me, "StartSubscriptions: Controller " & Me.Device.Name & " hat keine gültige IP Adresse")
				Exit Sub
			End If

			' GraphParamList neu generieren und anmelden
			Me.mGraphParamList = Me.GenerateGraphParamList()
			' Without a link connection the list is sent later, when LinkStateChanged sees the
			' link connect.
			If Me.mGraphParamList.Count > 0 AndAlso Me.Device.HasLinkConnection Then
				Me.SubscribeGraphParams()
			End If

			' SubscriptionList neu generieren und anmelden
			Dim L As SubscriptionList = Me.GenerateSubscriptionList()
			' An empty list stops the subscriber rather than starting it with nothing.
			If L.Count > 0 Then
				Me.mSubscriber.SubscriptionList = L
				Me.mSubscriber.Start()
			Else
				Me.mSubscriber.Stop()
			End If
		Finally
			Me.ReleaseWriterLock()
		End Try
	End Sub

	''' <summary>Alle Subscriptions abmelden</summary>
	Public Sub StopSubscriptions()
		' Alle Objekte abmelden
		Me.mSubscriber.Stop()
	End Sub

#End Region

#Region " Constructor "

	Public Sub New()
		Me.New(Nothing)
	End Sub

	''' <summary>
	''' All members, including the lock, must exist before Device is assigned, because the setter
	''' takes the lock and may subscribe graph parameters. New() leaves the program without a
	''' device.
	''' </summary>
	Public Sub New(ByVal D As Device)
            Me.mUserSubscriptions = New ObjectModel.Collection(Of Subscription)
            Me.mConfigParamList = New ConfigParamList
            Me.mReadParamList = New ReadParamList
            Me.mLock = New System.Threading.ReaderWriterLock
            Me.mSubscriber = New Subscriber(Me)
            Me.mCommConnection = New Comm.Connection(Me)
            Me.mNetIOConnection = New NetIO.Connection(Me, 5.0)
            Me.mCommCommunicator = New Comm.Communicator(Me)
            Me.mIsDisposed = False
            Me.Device = D
        End Sub


#End Region


End Class
End Namespace
