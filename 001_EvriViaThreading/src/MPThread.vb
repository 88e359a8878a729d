' Runs a worker thread that handles posted Message objects one at a time from a bounded mailbox.
' Callers hand messages to Post, and ManagerThread takes each from the queue, logs it and calls
' its Execute with this instance. Init runs before the loop and Done after it. TerminateRequest
' ends the loop by setting mTerminateRequest, which is checked only after each Execute returns.
' Dispose posts that request instead of aborting the thread.
Option Strict On
Option Explicit On
Option Infer On

Imports EvriVia.Logging

Public Class MPThread : Inherits ManagedThread : Implements IDisposable
  Private mQueue As Util.Mailbox(Of Message)
  ''' <summary>
  ''' Set only by TerminateRequest.Execute, which runs on the worker thread; the loop condition
  ''' reads it before taking each next message.
  ''' </summary>
  Friend mTerminateRequest As Boolean = False

  Private mIsDisposed As Boolean = False

  ''' <summary>
  ''' The flag makes repeated Dispose calls post the terminate request only once; the
  ''' Disposing=False path posts nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(Disposing As Boolean)
    If Not mIsDisposed Then
      If Disposing Then
        Post(New TerminateRequest())
      End If
      mIsDisposed = True
    End If
  End Sub

  Protected Overridable Sub Init(Param As Object)
  End Sub

  Protected Overridable Sub Done(Param As Object)
  End Sub

  Protected Overrides Sub ManagerThread(Param As Object)
    Init(Param)
    Do While Not mTerminateRequest
      Dim Msg = mQueue.Get
      Dim ExecInfo = Msg.ExecInfo

      Dim MT As String = "ManagerThread:"
      ' For example, ExecInfo "x" logs "ManagerThread: x Executing ...", while an empty ExecInfo
      ' logs "ManagerThread: Executing ...".
      If ExecInfo.Length > 0 Then MT &= " " & ExecInfo
      Log.WriteDebug(Msg, MT & " Executing ...")

      Msg.Execute(Me)
    Loop
    Done(Param)
  End Sub

  ''' <summary>
  ''' Put is tried first with 0 and, if it returns False, again with 5000 after a warning; a second
  ''' failure goes to AssertFailed.
  ''' </summary>
  Protected Overridable Sub Post(M As Message)
    If Not mQueue.Put(M, 0) Then
      Log.WriteWarning(Me, "No space left in mailbox!")
      If Not mQueue.Put(M, 5000) Then
        Core.Debug.AssertFailed("Mailbox voll (Deadlock?)")
      Else
        Log.WriteWarning(Me, "Dropped message into mailbox")
      End If
    End If
  End Sub

  Public MustInherit Class Message
    Public MustOverride Sub Execute(T As MPThread)

    Public Overridable ReadOnly Property ExecInfo As String
      Get
        Return ""
      End Get
    End Property
  End Class

  Public Class TerminateRequest : Inherits Message
    Public Overrides Sub Execute(T As MPThread)
      T.mTerminateRequest = True
    End Sub
  End Class

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' MailboxSize defaults to 16 and is handed straight to the Mailbox constructor.
  ''' </summary>
  Sub New(Optional MailboxSize as Integer = 16)
    mQueue = New Util.Mailbox(Of Message)(MailboxSize)
  End Sub
End Class
