' Generic subscription that reads its raw block into a single IS320Data object supplied by the
' caller. OnDataReceived fills Values without taking a lock. Data changes and invalidation both
' only call RaiseDataChanged under the program's writer lock, so after an invalidation Values
' still holds the last data read. The size given to the base is RawSize \ 4, at offset 0.
Imports EvriVia.S320.DataTypes
Imports EvriVia.Util

Namespace Application

    Public Class UserSubscription(Of T As {IS320Data})
        Inherits Subscribe.Subscription

#Region "Private Declarations"

        Public ReadOnly Values As T

#End Region

        Protected Overrides Overloads Sub OnDataReceived(ByVal Data As RawData)
            Values.Read(Data)
        End Sub

        Protected Overrides Sub OnDataInvalidate()
            Try
                mProgram.AcquireWriterLock(-1)
                RaiseDataChanged()
            Finally
                mProgram.ReleaseWriterLock()
            End Try
        End Sub

        Protected Overrides Sub OnDataChanged()
            Try
                mProgram.AcquireWriterLock(-1)
                RaiseDataChanged()
            Finally
                mProgram.ReleaseWriterLock()
            End Try
        End Sub

        Public Sub New(ByVal P As Program, ByVal DataSet As Integer, ByVal Values As T)
            MyBase.New(P, DataSet, 0, Values.RawSize \ 4)
            Me.Values = Values
        End Sub

    End Class

End Namespace
