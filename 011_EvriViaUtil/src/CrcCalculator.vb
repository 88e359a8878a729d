''' <summary>
''' Calculates a Crc.
''' </summary>
Public MustInherit Class CrcCalculator
  ''' <summary>
  ''' Each overload takes a CRC value and returns a UInt32, so one call's result can feed the next
  ''' call.
  ''' </summary>
  Public MustOverride Function Calc(ByVal CRC As UInt32, ByVal B As Byte) As UInt32
  Public MustOverride Function Calc(ByVal CRC As UInt32, ByVal Data() As Byte) As UInt32
  Public MustOverride Function Calc(ByVal CRC As UInt32, ByVal Data() As Byte, ByVal Start As Integer, ByVal Count As Integer) As UInt32
End Class
