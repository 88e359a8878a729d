Imports EvriVia.Core.Debug
Imports System.Threading


''' <summary>
''' A mailbox can be used as a FIFO buffer.
''' </summary>
''' <typeparam name="T">The generic type of the Buffer single items.</typeparam>
Public Class Mailbox(Of T)
  Private mLock As New Object
  Private mSize As Integer
  Private mCount As Integer = 0
  Private mHead As Integer = 0
  Private mTail As Integer = 0
  Private mQueue() As T
  Private mFree As Semaphore
  Private mUsed As Semaphore

  ''' <summary>
  ''' Return the size of the Mailbox
  ''' </summary>
  Public ReadOnly Property Size() As Integer
    Get
      Return Me.mSize
    End Get
  End Property

  ''' <summary>
  ''' Put one single Item in the Queue
  ''' </summary>
  Public Sub Put(ByVal O As T)
    ' A slot is reserved before the lock is taken. Holding the lock while blocked would stop
    ' readers from freeing space.
    mFree.WaitOne()
    SyncLock mLock
      mQueue(mHead) = O
      mHead = mHead + 1
      If mHead >= mSize Then
        mHead = 0
      End If
      mCount = mCount + 1
    End SyncLock
    ' mUsed is released only after the item is stored, so a reader never takes an empty slot.
    mUsed.Release()
  End Sub
  ''' <summary>
  ''' Put one single Item in the Queue. If no item an be put within Timeout Milliseconds return false
  ''' </summary>
  Public Function Put(ByVal O As T, ByVal Timeout As Integer) As Boolean
    ' On timeout, no slot was reserved and the queue is left untouched.
    If Not mFree.WaitOne(Timeout, True) Then
      Return False
    End If
    SyncLock mLock
      mQueue(mHead) = O
      mHead = mHead + 1
      If mHead >= mSize Then
        mHead = 0
      End If
      mCount = mCount + 1
    End SyncLock
    mUsed.Release()
    Return True
  End Function


  ''' <summary>
  ''' Get One Item from the Queue
  ''' </summary>
  Public Function [Get]() As T
    mUsed.WaitOne()
    SyncLock mLock
      [Get] = mQueue(mTail)
      mTail = mTail + 1
      If mTail >= mSize Then
        mTail = 0
      End If
      mCount = mCount - 1
    End SyncLock
    mFree.Release()
  End Function

  ''' <summary>
  ''' Gets an Item from the Queue.
  ''' </summary>
  ''' <returns>
  ''' If the Timeout is reached, false is returned </returns>
  Public Function [Get](ByRef O As T, Optional ByVal Timeout As Integer = System.Threading.Timeout.Infinite) As Boolean
    If Not mUsed.WaitOne(Timeout, True) Then
      Return False
    End If
    SyncLock mLock
      O = mQueue(mTail)
      mTail = mTail + 1
      If mTail >= mSize Then
        mTail = 0
      End If
      mCount = mCount - 1
    End SyncLock
    mFree.Release()
    Return True
  End Function

  ''' <summary>
  ''' Waits for ever to return an Item from any one of the mailboxes
  ''' </summary>
  Public Shared Function GetAny(ByVal Mailboxes() As Mailbox(Of T)) As T
    ' Used(I) is paired with Mailboxes(I), so the index returned by WaitAny selects the mailbox.
    ' WaitHandle.WaitAny accepts at most 64 handles.
    Dim Used(Mailboxes.GetUpperBound(0)) As WaitHandle
    Dim I As Integer
    For I = Mailboxes.GetLowerBound(0) To Mailboxes.GetUpperBound(0)
      Used(I) = Mailboxes(I).mUsed
    Next

    ' When several mailboxes hold items, WaitAny returns the lowest index, so earlier mailboxes
    ' are served first.
    Dim Mb As Mailbox(Of T) = Mailboxes(WaitHandle.WaitAny(Used))

    SyncLock Mb.mLock
      GetAny = Mb.mQueue(Mb.mTail)
      Mb.mTail = Mb.mTail + 1
      If Mb.mTail >= Mb.mSize Then
        Mb.mTail = 0
      End If
      Mb.mCount = Mb.mCount - 1
    End SyncLock
    Mb.mFree.Release()
  End Function

  ''' <summary>
  ''' Waits <span class="codeph">Timeout</span> milliseconds to get items from any of the mailboxes. Returns <span class="codeph">False</span> if 
  ''' the timeout is reached
  ''' </summary>
  Public Shared Function GetAny(ByVal Mailboxes() As Mailbox(Of T), ByRef O As T, Optional ByVal Timeout As Integer = System.Threading.Timeout.Infinite) As Boolean
    Dim Used(Mailboxes.GetUpperBound(0)) As WaitHandle
    Dim I As Integer
    For I = Mailboxes.GetLowerBound(0) To Mailboxes.GetUpperBound(0)
      Used(I) = Mailboxes(I).mUsed
    Next

    ' Only one mailbox's mUsed count is taken. Items in the other mailboxes stay available.
    Dim No As Integer = WaitHandle.WaitAny(Used, Timeout, False)
    If No = WaitHandle.WaitTimeout Then
      Return False
    End If
    Dim Mb As Mailbox(Of T) = Mailboxes(No)

    SyncLock Mb.mLock
      O = Mb.mQueue(Mb.mTail)
      Mb.mTail += 1
      If Mb.mTail >= Mb.mSize Then
        Mb.mTail = 0
      End If
      Mb.mCount -= 1
    End SyncLock
    Mb.mFree.Release()

    Return True
  End Function

  ''' <summary>
  ''' New. Initializes the Mailbox
  ''' </summary>
  ''' <param name="Size">Size of the mailbox queue</param>
  Public Sub New(ByVal Size As Integer)
    If Size < 1 Then
      Throw New ArgumentOutOfRangeException("Size", "Mailbox size must be >= 1")
    End If
    mSize = Size
    ' The array has Size+1 elements, but head and tail wrap at mSize, so only indexes 0 to Size-1
    ' are used.
    ReDim mQueue(Size)
    ' mFree starts full and mUsed empty. When no call is in progress, their counts add up to Size.
    mFree = New Semaphore(Size, Size)
    mUsed = New Semaphore(0, Size)
  End Sub

End Class
