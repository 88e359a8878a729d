Namespace Diagram
    ''' <summary>
    ''' Yields the points of a PointList oldest first, reading through its indexer.
    ''' </summary>
    Public Class PointListEnumerator
        Implements IEnumerator(Of System.Windows.Point)

#Region " Internal variables "

        ''' <summary>
        ''' Owner
        ''' </summary>
        Private mOwner As PointList

        ''' <summary>
        ''' Current index
        ''' </summary>
        Private mIndex As Integer

        ''' <summary>
        ''' Number of remaining points
        ''' </summary>
        Private mLeft As Integer

        ''' <summary>
        ''' Current item
        ''' </summary>
        Dim mCurrent As System.Windows.Point

#End Region

#Region " Methods (IEnumerator) "

        ''' <summary>
        ''' Disposes this object
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns the current item
        ''' </summary>
        Public ReadOnly Property Current() As System.Windows.Point Implements System.Collections.Generic.IEnumerator(Of System.Windows.Point).Current
            Get
                ' Current is only valid after a successful MoveNext. Before that, and after the
                ' end, mIndex is -1.
                If mIndex < 0 Then
                    Throw New InvalidOperationException("No current element")
                Else
                    Return mCurrent
                End If
            End Get
        End Property

        Private ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                If mIndex < 0 Then
                    Throw New InvalidOperationException("No current element")
                Else
                    Return mCurrent
                End If
            End Get
        End Property

        ''' <summary>
        ''' Moves the enumerator to the next element
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' The number of points is taken at Reset, so the enumeration yields exactly that many
            ' items.
            If mLeft = 0 Then
                mIndex = -1
                Return False
            Else
                mIndex += 1
                ' The index is relative to the oldest point, so the order follows the list
                ' indexer.
                mCurrent = mOwner(mIndex)
                mLeft -= 1
                Return True
            End If
        End Function

        ''' <summary>
        ''' Resets this enumerator
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            ' Resetting resamples the list count, so points added since then are included.
            mIndex = -1
            mLeft = mOwner.Count
        End Sub

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Returns a new instance of the enumerator
        ''' </summary>
        Friend Sub New(ByVal Owner As PointList)
            mOwner = Owner
            Reset()
        End Sub

#End Region

#Region " Methods (IDisposable pattern) "
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        ''' <summary>
        ''' Performs the actual dispose. Do not call directly.
        ''' </summary>
        ''' <param name="disposing">Indicates whether or not unmanaged resources should be disposed.</param>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The enumerator holds no resources; this only records that Dispose was called.
            If Not Me.disposedValue Then
            End If
            Me.disposedValue = True
        End Sub

#End Region

    End Class

End Namespace
