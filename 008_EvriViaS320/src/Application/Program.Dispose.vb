' Releases the owned subscriber, connections and communicator once, guarded by mIsDisposed, and
' always passes on to the base Component.
Imports EvriVia.Util.Parameter
Imports EvriVia.Util
Imports EvriVia.Logging

Namespace Application
Partial Public Class Program

#Region " Shutdown "

	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)

		If Not Me.mIsDisposed Then

			If Disposing Then

				Me.mSubscriber.Dispose()
				Me.mCommConnection.Dispose()
				Me.mNetIOConnection.Dispose()
				Me.mCommCommunicator.Dispose()

			End If

			' Going through the Device property unhooks this program's handlers from the device,
			' even on the finalizer path.
			Me.Device = Nothing
			Me.mSubscriber = Nothing
			Me.mCommConnection = Nothing
			Me.mNetIOConnection = Nothing
			Me.mCommCommunicator = Nothing
			Me.mIsDisposed = True

		End If

		MyBase.Dispose(Disposing)

	End Sub

#End Region

End Class
End Namespace
