' Subscription that decodes one raw data block into a list of ReadParam objects, one S320ReadParam
' record per list entry. OnDataReceived parses the data and updates every parameter under the
' program's writer lock. OnDataChanged then raises each parameter's DataChanged under a reader
' lock before the base handling runs. OnDataInvalidate marks every parameter EFAIL. The
' constructor stores the caller's list itself, not a copy.
Imports EvriVia.Util

Namespace Application

    Public Class ReadParamSubscription
        Inherits Subscribe.Subscription

#Region "Private Members"

        ''' <summary>
        ''' The subscription size is computed from this list's count at construction; items added
        ''' later are not reflected in that size.
        ''' </summary>
        Private mReadParamList As Collections.ObjectModel.Collection(Of ReadParam)

#End Region

#Region "Public Properties"

        Public ReadOnly Property ReadParamList() As Collections.ObjectModel.Collection(Of ReadParam)
            Get
                Return mReadParamList
            End Get
        End Property

        ''' <summary>Allows direct access to the vector elements</summary>
        Public Function ReadParam(ByVal Index As Integer) As ReadParam
            Return Me.mReadParamList(Index)
        End Function

#End Region

#Region "Protected Methods"

        Protected Overrides Sub OnDataChanged()
            Try
                ' A timeout of -1 waits without limit.
                mProgram.AcquireReaderLock(-1)
                For Each Param As ReadParam In mReadParamList
                    Param.OnDataChanged()
                Next
            Finally
                mProgram.ReleaseReaderLock()
            End Try
            MyBase.OnDataChanged()
        End Sub

        Protected Overrides Sub OnDataReceived(ByVal Data As RawData)
            Try
                mProgram.AcquireWriterLock(-1)
                ' Create work variables
                Dim I As Integer
                ' One record object is reused, and Read is called once per item, so the records
                ' are consumed in list order.
                Dim S As New S320ReadParam
                For I = 0 To mReadParamList.Count - 1
                    ' Obtain reference
                    Dim Item As ReadParam = mReadParamList.Item(I)
                    ' Read the data
                    S.Read(Data)
                    ' Update the item
                    Item.Update(LastDataReceived, S)
                Next
            Finally
                mProgram.ReleaseWriterLock()
            End Try
        End Sub

        Protected Overrides Sub OnDataInvalidate()
            Try
                mProgram.AcquireWriterLock(-1)
                For Each Item As ReadParam In mReadParamList
                    ' Uses the time of the last received data, not the current time, as the
                    ' invalidation timestamp.
                    Item.Invalidate(LastDataReceived, Application.ReadParamError.EFAIL)
                Next
            Finally
                mProgram.ReleaseWriterLock()
            End Try
            MyBase.OnDataInvalidate()
        End Sub

#End Region

        ''' <summary>The parameters are read in list order, one S320ReadParam each.</summary>
        Public Sub New(ByVal P As Program, ByVal DataSet As Integer, ByVal DataOffs As Integer, ByVal List As Collections.ObjectModel.Collection(Of ReadParam))
            ' In VB, \ ranks below *, so this is (Count * Size) \ 4. If Size were 32, three
            ' parameters would give 24.
            MyBase.New(P, DataSet, DataOffs, List.Count * S320ReadParam.Size \ 4)
            mReadParamList = List
        End Sub

    End Class

End Namespace
