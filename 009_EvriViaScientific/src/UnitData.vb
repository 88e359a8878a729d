' Models a unit of measure as a dimension plus a unit number within it, and converts values
' between that unit and the SI unit. Setting Number looks up the unit's name, factor and offset
' from the Dimension for mDimension and builds the Scaler that ToSI and FromSI use. Changing
' Dimension resets Number to 0, so name and scaler always match the current dimension.
' UnitConverter lets the designer show a Unit as "Dimension:Unit" text and write it out as a
' constructor call with Dimension and Number.
Imports System.ComponentModel

<TypeConverter(GetType(UnitConverter)), ToolboxItem(False), DesignerCategory("Code"), DesignTimeVisible(False)> _
Public Class Unit
  Private mName As String
  Private mDimension As Dimensions
  Private mNumber As Integer
  ''' <summary>
  ''' Built from the selected unit's factor and offset; Rev maps a value in this unit to SI and Fwd
  ''' maps it back.
  ''' </summary>
  Private mScaler As Scaler

  ''' <summary>Get the unit name</summary>
  Public ReadOnly Property Name() As String
    Get
      Return mName
    End Get
  End Property
  ''' <summary>Get or set the dimension for this unit</summary>
  <Description("The dimension of this unit"), _
  DefaultValue(GetType(Dimensions), "NoUnit"), _
  NotifyParentProperty(True)> _
  Public Property Dimension() As Dimensions
    Get
      Return mDimension
    End Get
    Set(ByVal Val As Dimensions)
      ' The reset runs only on an actual change, so assigning the current dimension keeps the
      ' chosen unit.
      If Val <> mDimension Then
        mDimension = Val
        'Set a valid unit Number:
        Number = 0
      End If
    End Set
  End Property
  ''' <summary>Get or set the unit number (within it's dimension)</summary>
  <Description("The unit number"), _
  DefaultValue(0), _
  NotifyParentProperty(True)> _
  Public Property Number() As Integer
    Get
      Return mNumber
    End Get
    Set(ByVal Num As Integer)
      ' The lookup uses mDimension, so the dimension must be in place before Number is set.
      Dim Dim1 As Dimension = Scientific.Dimension.ByNumber(mDimension)
      'Check that number is within range:
      If (Num < 0) Or (Num >= Dim1.UnitCount()) Then
        ' Valid numbers run from 0 to UnitCount - 1; on failure name, number and scaler keep their
        ' old values.
        Throw New ArgumentOutOfRangeException("Number", "Unit number be within range for dimension")
      End If
      'Get unit data:
      Dim Unit1 As UnitData = Dim1.UnitData(Num)
      'Setup unit:
      mNumber = Num
      mName = Unit1.Name
      ' With Factor 1000 and Offset 0, ToSI(2) gives 2 * 1000 + 0 = 2000 and FromSI(2000) gives
      ' (2000 - 0) / 1000 = 2.
      mScaler = New Scaler(Unit1.Factor, Unit1.Offset)
    End Set
  End Property
  ''' <summary>Gets if this unit is the SI unit for the dimension assigned to</summary>
  ReadOnly Property IsSI() As Boolean
    Get
      ' This checks the scaler's values, not the number, so any unit with factor exactly 1 and
      ' offset 0 counts as SI.
      If mScaler.Factor = 1 And mScaler.Offset = 0 Then Return True Else Return False
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' Gives "DimensionName:UnitName", the form that UnitConverter.ConvertFrom splits apart again.
    Return Scientific.Dimension.ByNumber(Me.Dimension).Name & ":" & Name
  End Function
  Public Overrides Function Equals(ByVal Obj As Object) As Boolean
    If Obj Is Nothing Then Return False
    'Check that obj is a Unit:
    Dim U As Unit = TryCast(Obj, Unit)
    ' Equality compares only Dimension and Number; name and scaler follow from these two.
    If U Is Nothing Then Return False
    'Check that data equals:
    Return Dimension = U.Dimension And Number = U.Number
  End Function
  Public Overrides Function GetHashCode() As Integer
    ' Dimension goes in the upper 16 bits and Number in the lower bits, e.g. Temperature (5) with
    ' number 2 gives 5 * 65536 + 2 = 327682.
    Return (Dimension << 16) + Number
  End Function
  Public Shared Operator =(ByVal Lhs As Unit, ByVal Rhs As Unit) As Boolean
    ' Two Nothing operands count as equal; a non-null Lhs passes to Equals, which returns False
    ' for a Nothing Rhs.
    If Lhs Is Nothing Then Return Rhs Is Nothing
    Return Lhs.Equals(Rhs)
  End Operator
  Public Shared Operator <>(ByVal Lhs As Unit, ByVal Rhs As Unit) As Boolean
    If Lhs Is Nothing Then Return Rhs IsNot Nothing
    Return Lhs.Equals(Rhs) = False
  End Operator

  Public Shared Function Parse(ByVal S As String) As Unit
    If S Is Nothing Then Throw New ArgumentNullException("S")
    ' Splits only at the first colon; text without a colon yields one element, so reading Words(1)
    ' fails inside the Try and ends up as a FormatException.
    Dim Words As String() = S.Split(New Char() {":"}, 2, StringSplitOptions.None)
    ' This lookup sits outside the Try, so its exceptions pass through unchanged.
    Dim Dim1 As Dimension = Scientific.Dimension.Parse(Words(0))
    Try
      ' Nothing after the colon selects unit 0, an integer selects by number, and any other text
      ' selects by name.
      If Words(1) = "" Then
        Return Dim1.UnitByNumber(0)
      Else
        Dim Num As Integer
        If Integer.TryParse(Words(1), Num) Then
          Return Dim1.UnitByNumber(Num)
        Else
          Return Dim1.UnitByName(Words(1))
        End If
      End If
    Catch ex As Exception
      ' Any failure in the unit lookup is turned into a FormatException that keeps the original
      ' message.
      Throw New FormatException(ex.Message)
    End Try
  End Function
  Public Shared Function TryParse(ByVal S As String, ByRef U As Unit) As Boolean
    Try
      ' Every exception, including the null check in Parse, turns into False with U set to
      ' Nothing.
      U = Unit.Parse(S)
      Return True
    Catch ex As Exception
      U = Nothing
      Return False
    End Try
  End Function

  Public Function ToSI(ByVal Val As Double) As Double
    ' ToSI computes Val * Factor + Offset; FromSI computes (Val - Offset) / Factor, its inverse.
    Return mScaler.Rev(Val)
  End Function
  Public Function FromSI(ByVal Val As Double) As Double
    Return mScaler.Fwd(Val)
  End Function

  Public Sub New()
    ' The field is set directly and Number is then assigned, so name and scaler are loaded even
    ' when the dimension would not count as a change.
    mDimension = Dimensions.NoUnit
    Me.Number = 0
    Return
  End Sub
  Public Sub New(ByVal D As Dimensions, ByVal Num As Integer)
    mDimension = D
    Me.Number = Num
    Return
  End Sub
End Class

Public Class UnitConverter
  Inherits ExpandableObjectConverter

  Public Overrides Function GetCreateInstanceSupported(ByVal Context As System.ComponentModel.ITypeDescriptorContext) As Boolean
    ' Returning False tells the designer not to rebuild a Unit from its sub-property values.
    Return False
  End Function
  Public Overrides Function CreateInstance(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal PropertyValues As System.Collections.IDictionary) As Object
    Return New Unit(PropertyValues("Dimension"), PropertyValues("Number"))
  End Function
  Public Overrides Function CanConvertFrom(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal SourceType As System.Type) As Boolean
    If SourceType Is GetType(String) Then Return True
    Return MyBase.CanConvertFrom(Context, SourceType)
  End Function
  Public Overrides Function CanConvertTo(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal DestinationType As System.Type) As Boolean
    If DestinationType Is GetType(String) Then Return True
    If DestinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then Return True
    Return MyBase.CanConvertTo(Context, DestinationType)
  End Function
  Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal Value As Object) As Object
    If Value.GetType Is GetType(String) Then
      Dim Data As String = CStr(Value)
      ' Empty text gives a default Unit, which is unit 0 of NoUnit.
      If Data.Length = 0 Then Return New Unit
      ' Needs exactly one colon, and looks up dimension and unit only by name, unlike Unit.Parse,
      ' which also accepts a unit number.
      Dim Words As String() = Split(Data, ":")
      If Words.Length <> 2 Then Throw New ArgumentException("Invalid Unit value")
      Dim Dim1 As Dimension = Dimension.ByName(Words(0))
      Return Dim1.UnitByName(Words(1))
    Else
      Return MyBase.ConvertFrom(context, culture, Value)
    End If
  End Function
  Public Overrides Function ConvertTo(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal Culture As System.Globalization.CultureInfo, ByVal Value As Object, ByVal DestinationType As System.Type) As Object
    If DestinationType Is GetType(String) Then
      ' Uses Unit.ToString, whose "Dimension:Unit" form ConvertFrom reads back.
      Return CType(Value, Unit).ToString
    ElseIf DestinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
      If Value Is Nothing Then Return Nothing
      Dim Unit1 As Unit = CType(Value, Unit)
      ' Designer serialization writes a call to New(Dimensions, Integer) with the unit's current
      ' Dimension and Number.
      Dim Cnst As Reflection.ConstructorInfo = GetType(Unit).GetConstructor(New Type() {GetType(Dimensions), GetType(Integer)})
      Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(Cnst, New Object() {Unit1.Dimension, Unit1.Number})
    End If
    Return MyBase.ConvertTo(Context, Culture, Value, DestinationType)
  End Function
End Class

#Region "Enum Dimensions"
''' <summary>Available unit dimensions</summary>
<TypeConverter(GetType(EnumConverter))> _
Public Enum Dimensions
  ''' <summary>Differential pressure</summary>
  Pressure
  ''' <summary>Volume flow</summary>
  VolFlow
  ''' <summary>Mass flow</summary>
  MassFlow
  ''' <summary>Density</summary>
  Density
  ''' <summary>Dynamic viscosity</summary>
  Viscosity
  ''' <summary>Temperature</summary>
  Temperature
  ''' <summary>Pressure change</summary>
  PressureChange
  ''' <summary>Time</summary>
  Time
  ''' <summary>Volume</summary>
  Volume
  ''' <summary>Mass</summary>
  Mass
  ''' <summary>Unitless (ratio)</summary>
  NoUnit
  ''' <summary>Electrical voltage</summary>
  Voltage
  ''' <summary>Electrical current</summary>
  Current
  ''' <summary>Electrical resistance</summary>
  Resistance
  ''' <summary>Length</summary>
  Length
  ''' <summary>Speed</summary>
  Speed
  ''' <summary>Acceleration</summary>
  Acceleration
  ''' <summary>User defined unit: does not affect value</summary>
  UserDef
  ''' <summary>Force</summary>
  Force
  ''' <summary>Energy</summary>
  Energy
  ''' <summary>Power</summary>
  Power
  ''' <summary>Frequency</summary>
  Frequency
  ''' <summary>Torque</summary>
  Torque
End Enum
#End Region

''' <summary>Represent unit data via factor and offset</summary>
Public Structure UnitData
  ''' <summary>The units name</summary>
  Dim Name As String
  ''' <summary>The unit factor (multiplier)</summary>
  Dim Factor As Double
  ''' <summary>The unit offset</summary>
  Dim Offset As Double
End Structure
