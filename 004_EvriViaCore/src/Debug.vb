''' <summary>
''' Raises assertion failures as AssertionFailedException, recording which method called
''' AssertFailed or Assert and where in the source that call sits. Both entry points build the same
''' message and caller data. AssertFailed always throws, while Assert throws only when its condition
''' is false. The exception's PopupText then shows the calling method and location instead of the
''' message.
''' </summary>
Public NotInheritable Class Debug

  ''' <summary>
  ''' Exception here resolves to EvriVia.Core.Exception, not System.Exception, which is what lets
  ''' PopupText be overridden.
  ''' </summary>
  Public Class AssertionFailedException
    Inherits Exception

    Public ReadOnly CallingMethod As String
    Public ReadOnly CallingLoc As String

    ''' <summary>
    ''' Replaces the base wording of type name plus message with the calling method and file
    ''' location, so the message text is left only in Message.
    ''' </summary>
    Public Overrides ReadOnly Property PopupText As String
      Get
        Return "Assertion fehlgeschlagen in " & CallingMethod & vbCrLf & "Datei: " & CallingLoc
      End Get
    End Property

    Public Sub New(ByVal Msg As String, _
                   ByVal Method As String, _
                   ByVal Loc As String)
      MyBase.New(Msg)
      CallingMethod = Method
      CallingLoc = Loc
    End Sub
  End Class

  Public Shared Sub AssertFailed(Optional ByVal Msg As String = "")
    ' Frame index 1 skips this method, so the frame describes its caller. True requests file and
    ' line data, which exist only with debug symbols; without them the location reads as just
    ' "(0)".
    Dim Stack As New StackTrace(New StackFrame(1, True))
    Dim Frame As StackFrame = Stack.GetFrame(0)
    Dim Method As System.Reflection.MethodBase = Frame.GetMethod
    Dim CallingMethod As String = Method.ReflectedType.ToString + "." + _
                                  Method.Name
    Dim CallingLoc As String = Frame.GetFileName & "(" & Frame.GetFileLineNumber & ")"
    ' An empty message gets the generic text, and any other message is appended after the prefix.
    If Msg = "" Then
      Msg = "Assertion fehlgeschlagen!"
    Else
      Msg = "Assertion fehlgeschlagen: " + Msg
    End If
    Throw New AssertionFailedException(Msg, CallingMethod, CallingLoc)
  End Sub

  Public Shared Sub Assert(ByVal Condition As Boolean, Optional ByVal Msg As String = "")
    If Not Condition Then
      ' This caller lookup is repeated inline rather than calling AssertFailed, because that call
      ' would add a frame and make Assert appear as the caller.
      Dim Stack As New StackTrace(New StackFrame(1, True))
      Dim Frame As StackFrame = Stack.GetFrame(0)
      Dim Method As System.Reflection.MethodBase = Frame.GetMethod
      Dim CallingMethod As String = Method.ReflectedType.ToString + "." + _
                                    Method.Name
      Dim CallingLoc As String = Frame.GetFileName & "(" & Frame.GetFileLineNumber & ")"
      If Msg = "" Then
        Msg = "Assertion fehlgeschlagen!"
      Else
        Msg = "Assertion fehlgeschlagen: " + Msg
      End If
      Throw New AssertionFailedException(Msg, CallingMethod, CallingLoc)
    End If
  End Sub
End Class
