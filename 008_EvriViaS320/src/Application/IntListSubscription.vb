' Subscription that reads a fixed-length list of S320 integers from a data set into Values
' whenever data arrives.
Imports EvriVia.S320.DataTypes
Imports EvriVia.Util

Namespace Application

  Public Class IntListSubscription
  Inherits Subscribe.Subscription


#Region "Eigenschaften"
    Public ReadOnly Count As Integer
    Public ReadOnly Values As S320Array(Of S320Integer)
#End Region

#Region "Event-Handler überschreiben"
    Protected Overrides Sub OnDataReceived(ByVal Data As RawData)
        Try
            ' The array is refilled while the program's writer lock is held, and Finally releases
            ' the lock even if Read throws.
            mProgram.AcquireWriterLock(-1)
            Values.Read(Data)
        Finally
            mProgram.ReleaseWriterLock()
        End Try
    End Sub
#End Region

#Region "New"
    Public Sub New(ByVal P As Program, ByVal DataSet As Integer, ByVal DataOffs As Integer, ByVal Count As Integer)
        ' The base subscription is sized as one unit per integer, so Count items span Count units
        ' starting at DataOffs.
        MyBase.New(P, DataSet, DataOffs, 1 * Count)
        Me.Count = Count
        Values = New S320Array(Of S320Integer)(Count)
    End Sub
#End Region
End Class
End Namespace
