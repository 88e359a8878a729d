Imports EvriVia.Util.Parameter

Namespace Application

  ''' <summary>
  ''' A configuration parameter of a program: code letter and number ("A0123") and its Param.
  ''' </summary>
  Public Class ConfigParam
    Public ReadOnly Program As Program
    Public ReadOnly Code As Char
    Public ReadOnly Number As Integer
    Public ReadOnly Param As Param

    Public ReadOnly Property Name() As String
      Get
        Return GenerateName(Code, Number)
      End Get
    End Property

    ''' <summary>For example, "A" and 123 give "A0123".</summary>
    Public Shared Function GenerateName(ByVal Code As Char, ByVal Number As Integer) As String
      Return Code & Format(Number, "0000")
    End Function

    Public Sub New(ByVal P As Program, ByVal Code As Char, ByVal Number As Integer, ByVal Param As Param)
      Me.Program = P
      Me.Code = Code
      Me.Number = Number
      Me.Param = Param
    End Sub
  End Class

  ''' <summary>
  ''' State of a ReadParam. The device's codes 0 to 6 map straight onto EOK to ECONFIG.
  ''' </summary>
  Public Enum ReadParamError
    EOK = 0
    ENOPORT = 1
    ENOTAVAIL = 2
    EOFF = 3
    EFAIL = 4
    EREL = 5
    ECONFIG = 6
    ''' <summary>No value received yet.</summary>
    ENOTREAD = -1
    ''' <summary>Invalid or missing data.</summary>
    EBADDATA = -2
  End Enum

  ''' <summary>
  ''' How a ReadParam gets its values: not at all, or over the Link graph channel.
  ''' </summary>
  Public Enum UpdateType
    NotUpdated
    Link
  End Enum

  ''' <summary>
  ''' The R parameters of one data set of a program. Each run of them that lies back to back (by
  ''' DataOffs, in 4-byte words, one S320ReadParam each) is read by one ReadParamSubscription.
  ''' </summary>
  Public Class DataSet
    Private mProgram As Program
    Private mParams As New List(Of ReadParam)
    Private mSubscriptions As List(Of ReadParamSubscription)

    Public Sub Add(ByVal R As ReadParam)
      mParams.Add(R)
      mSubscriptions = Nothing
    End Sub

    Public Sub GetSubscriptions(ByVal L As Subscribe.SubscriptionList)
      If mSubscriptions Is Nothing Then
        mSubscriptions = New List(Of ReadParamSubscription)
        Dim Words As Integer = S320ReadParam.Size \ 4
        Dim Sorted As List(Of ReadParam) = mParams.OrderBy(Function(R) R.DataOffs).ToList()
        Dim I As Integer = 0
        While I < Sorted.Count
          Dim Run As New ObjectModel.Collection(Of ReadParam)
          Do
            Run.Add(Sorted(I + Run.Count))
          Loop While I + Run.Count < Sorted.Count AndAlso Sorted(I + Run.Count).DataOffs = Sorted(I).DataOffs + Run.Count * Words
          mSubscriptions.Add(New ReadParamSubscription(mProgram, Sorted(I).DataSet, Sorted(I).DataOffs, Run))
          I += Run.Count
        End While
      End If
      For Each S As ReadParamSubscription In mSubscriptions
        L.Add(S)
      Next
    End Sub

    Public Sub New(ByVal P As Program)
      mProgram = P
    End Sub
  End Class

End Namespace
