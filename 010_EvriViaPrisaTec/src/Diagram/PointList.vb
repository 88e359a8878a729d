' Fixed-capacity ring buffer of points, indexed from the oldest point to the newest. Add writes at
' mHead and advances it, wrapping to zero. When the buffer is full, the count stays at the
' capacity and each new point overwrites the oldest one. Tail and Head derive the physical indexes
' of the oldest and newest points from mHead and mCount, and Item and the enumerator use them to
' read in logical order. Each change that alters what is shown forwards a redraw request to the
' owning graph.
Imports System.Windows
Imports EvriVia.Core

Namespace Diagram
    ''' <summary>
    ''' Represents a list of points
    ''' </summary>
    Public Class PointList
        Implements IEnumerable(Of Point)

#Region " Properties "

        Public ReadOnly Property Size() As Integer
            Get
                Return mSize
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return mCount
            End Get
        End Property

        ''' <summary>
        ''' Add never lets mCount exceed mSize, so once full the list stays full until Clear or
        ''' Resize.
        ''' </summary>
        Public ReadOnly Property IsFull() As Boolean
            Get
                Return mCount >= mSize
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return mCount = 0
            End Get
        End Property

        ''' <summary>
        ''' Physical index of the oldest point: with size 5, head 2 and count 5, the result is 2 - 5
        ''' + 5 = 2.
        ''' </summary>
        Private ReadOnly Property Tail() As Integer
            Get
                Dim Result As Integer = mHead - mCount
                If Result < 0 Then
                    Result += mSize
                End If
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' mHead points at the next free slot, so the newest point sits one slot before it,
        ''' wrapping to mSize - 1 when mHead is 0.
        ''' </summary>
        Private ReadOnly Property Head() As Integer
            Get
                Dim Result As Integer = mHead - 1
                If Result < 0 Then
                    Result += mSize
                End If
                Return Result
            End Get
        End Property

        Public ReadOnly Property First() As Point
            Get
                EvriVia.Core.Debug.Assert(Not IsEmpty, "")
                Return mBuffer(Tail)
            End Get
        End Property

        Public ReadOnly Property Last() As Point
            Get
                EvriVia.Core.Debug.Assert(Not IsEmpty, "")
                Return mBuffer(Head)
            End Get
        End Property

        ''' <summary>
        ''' Index 0 is the oldest point. With size 5 and tail 3, index 3 maps to 3 + 3 - 5 = 1.
        ''' </summary>
        Friend Default ReadOnly Property Item(ByVal Index As Integer) As Point
            Get
                If Index >= mCount Then
                    Throw New ArgumentOutOfRangeException("Index")
                End If
                Index += Tail
                If Index >= mSize Then
                    Index -= mSize
                End If
                Return mBuffer(Index)
            End Get
        End Property

#End Region

#Region " Internal variables "

        ''' <summary>
        ''' List owner
        ''' </summary>
        Private mOwner As Graph

        ''' <summary>
        ''' Point buffer
        ''' </summary>
        Private mBuffer() As Point

        ''' <summary>
        ''' Buffer size
        ''' </summary>
        Private mSize As Integer

        ''' <summary>
        ''' Offset of head and tail
        ''' </summary>
        Private mHead As Integer

        ''' <summary>
        ''' Number of items in buffer
        ''' </summary>
        Private mCount As Integer

#End Region

#Region " Internal methods "

        Friend Sub ForceRedraw()
            If Not mOwner Is Nothing Then
                mOwner.ForceRedraw()
            End If
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' The enumerator reads through Item, so it also returns points from oldest to newest.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Point) Implements IEnumerable(Of Point).GetEnumerator
            Return New PointListEnumerator(Me)
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New PointListEnumerator(Me)
        End Function

        ''' <summary>
        ''' When full, mHead equals Tail, so the write replaces the oldest point and the count stays
        ''' the same.
        ''' </summary>
        Public Sub Add(ByVal Item As Point)
            mBuffer(mHead) = Item
            mHead += 1
            If mHead >= mSize Then
                mHead = 0
            End If
            If mCount < mSize Then
                mCount += 1
            End If
            ForceRedraw()
        End Sub

        ''' <summary>
        ''' Only the indexes are reset; the old values stay in the buffer but can no longer be
        ''' reached.
        ''' </summary>
        Public Sub Clear()
            mHead = 0
            mCount = 0
            ForceRedraw()
        End Sub

        ''' <summary>
        ''' Points are copied in order starting at the oldest, so shrinking keeps the oldest
        ''' NewCount points and drops the newest.
        ''' </summary>
        Public Sub Resize(ByVal NewSize As Integer)
            '	Resize buffer
            If NewSize = mSize Then
                Exit Sub
            End If
            If NewSize <= 0 Then
                Throw New ArgumentOutOfRangeException("NewSize", "NewSize must be >= zero")
            End If
            Dim NewBuffer(NewSize) As Point
            Dim ForceRedraw As Boolean = False
            Dim NewCount As Integer = mCount
            If NewCount > NewSize Then
                NewCount = NewSize
                ForceRedraw = True
            End If
            ' The copy runs in up to two parts: first from Tail to the end of the old buffer, then
            ' from the start of the old buffer for any points that wrapped.
            Dim CopyHead As Integer = Tail
            Dim CopyLen1 As Integer = mSize - CopyHead
            If CopyLen1 > NewCount Then
                CopyLen1 = NewCount
            End If
            Array.ConstrainedCopy(mBuffer, CopyHead, NewBuffer, 0, CopyLen1)
            If NewCount > CopyLen1 Then
                Array.ConstrainedCopy(mBuffer, 0, NewBuffer, CopyLen1, NewCount - CopyLen1)
            End If
            mBuffer = NewBuffer
            mSize = NewSize
            mCount = NewCount
            ' The copied points occupy slots 0 to NewCount - 1, so the next write goes right after
            ' them, or back to slot 0 when the buffer is exactly full.
            mHead = mCount
            If mHead >= mSize Then
                mHead = 0
            End If
            If ForceRedraw Then
                Me.ForceRedraw()
            End If
        End Sub

#End Region

#Region " Constructor "

        ''' <summary>
        ''' The owner may be Nothing, in which case ForceRedraw does nothing. A size of zero or less
        ''' throws.
        ''' </summary>
        Public Sub New(ByVal Owner As Graph, Optional ByVal Size As Integer = 1000)
            If Size <= 0 Then
                Throw New ArgumentOutOfRangeException("Size", "Size must be >= zero")
            End If
            mOwner = Owner
            ReDim mBuffer(Size)
            mSize = Size
            mHead = 0
            mCount = 0
        End Sub

#End Region

    End Class

End Namespace
