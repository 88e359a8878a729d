''' <summary>
''' Style bits of MessageBox: buttons in bits 0 to 3, icon in bits 4 to 7, default button in bits 8
''' to 11, and the usual Visual Basic flags above; adds Hand, Success, WordWrap and MsgBoxTopMost.
''' </summary>
<Flags()> _
Public Enum MsgBoxStyle As Integer
  OkOnly = 0
  OkCancel = 1
  AbortRetryIgnore = 2
  YesNoCancel = 3
  YesNo = 4
  Critical = &H10
  Question = &H20
  Exclamation = &H30
  Information = &H40
  Hand = &H50
  Success = &H60
  DefaultButton3 = &H200
  WordWrap = &H2000
  MsgBoxSetForeground = &H10000
  MsgBoxTopMost = &H40000
  MsgBoxRight = &H80000
  MsgBoxRtlReading = &H100000
End Enum
