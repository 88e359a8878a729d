' Wraps one dedicated background System.Threading.Thread per instance. A subclass implements
' ManagerThread and calls a StartManagerThread overload, which names the thread, sets its priority
' and starts ThreadWrapper on it with Param. ThreadWrapper logs start and end around ManagerThread
' and treats ThreadAbortException as a normal end. It passes any other exception to the shared
' UnhandledException handler. AbortManagerThread aborts the thread once it has been started.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Threading
Imports EvriVia.Logging

Public MustInherit Class ManagedThread
  Public Delegate Function UnhandledExceptionDelegate(Ex As Exception) As Boolean

  ''' <summary>
  ''' Shared by every ManagedThread instance and subclass; Nothing means no handler, so exceptions
  ''' in ThreadWrapper are rethrown.
  ''' </summary>
  Private Shared mUnhandledException As UnhandledExceptionDelegate = Nothing

  Public Shared Property UnhandledException As UnhandledExceptionDelegate
    Get
      Return mUnhandledException
    End Get
    Set(value As UnhandledExceptionDelegate)
      mUnhandledException = value
    End Set
  End Property

  Private mManager As Thread = Nothing

  Public Overridable ReadOnly Property Name As String
    Get
      Return ""
    End Get
  End Property

  ''' <summary>
  ''' Runs on the new thread; StartManagerThread assigns mManager before Start, so mManager.Name is
  ''' set when this reads it.
  ''' </summary>
  Private Sub ThreadWrapper(Param As Object)
    Try
      Log.WriteInfo(Me, mManager.Name & ": Start")
      ManagerThread(Param)
      Log.WriteInfo(Me, mManager.Name & ": Ende")
    Catch ta As ThreadAbortException ' Ende!
      Log.WriteInfo(Me, mManager.Name & ": Ende")
    Catch Ex As Exception
      ' True from the handler means handled: the thread ends and the program goes on.
      If mUnhandledException IsNot Nothing AndAlso mUnhandledException.Invoke(Ex) Then Return
      ' With no handler, or a handler returning False, the exception leaves the thread unhandled.
      Throw Ex
    End Try
  End Sub

  Protected Sub StartManagerThread(Priority As ThreadPriority, Param As Object)
    mManager = New Thread(New ParameterizedThreadStart(AddressOf ThreadWrapper))

    ' For example, ToString "Foo" and Name "Bar" give "Foo.ManagerThread.Bar"; an empty Name gives
    ' "Foo.ManagerThread".
    Dim Name = ToString() & ".ManagerThread"
    Dim TName = Me.Name
    If TName.Length > 0 Then Name = Name & "." & TName

    mManager.Name = Name
    ' As a background thread it does not keep the process running once all foreground threads end.
    mManager.IsBackground = True
    mManager.Priority = Priority
    mManager.Start(Param)
  End Sub

  ''' <summary>
  ''' These overloads default Priority to Normal and Param to Nothing.
  ''' </summary>
  Protected Sub StartManagerThread(Param As Object)
    StartManagerThread(ThreadPriority.Normal, Param)
  End Sub

  Protected Sub StartManagerThread(Priority As ThreadPriority)
    StartManagerThread(Priority, Nothing)
  End Sub

  Protected Sub StartManagerThread()
    StartManagerThread(ThreadPriority.Normal, Nothing)
  End Sub

  Protected MustOverride Sub ManagerThread(Param As Object)

  ''' <summary>
  ''' Does nothing if no StartManagerThread overload has been called yet.
  ''' </summary>
  Protected Sub AbortManagerThread()
    If mManager IsNot Nothing Then
      mManager.Abort()
    End If
  End Sub
End Class
