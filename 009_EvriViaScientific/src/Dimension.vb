' Keeps a fixed catalogue of physical dimensions and hands out Dimension and Unit values looked up
' by number or by name. Each dimension has a table of named units, and each unit is described by a
' Factor and an Offset. The shared UnitData arrays are built first and then wrapped into one
' Dimension each in mDimensionList, where an entry's position doubles as its Dimensions value. The
' shared properties, ByNumber, ByName, Parse and GetUnit all read from that single list. Instances
' come only from the private constructor, so every Dimension is one of the list entries. The only
' contents changed after start-up are the user-defined unit slots, which SetUserDef overwrites in
' place for every caller.
Imports System.ComponentModel

''' <summary>
''' These attributes keep the Component-derived class out of the designer's visible surfaces, since
''' its instances are fixed shared entries rather than items a form would host.
''' </summary>
<Browsable(False), DesignTimeVisible(False), DesignerCategory("Code")> _
Public NotInheritable Class Dimension
    Inherits Component

#Region " private Data "

    ''' <summary>
    ''' Index 0 of this table, Pa, has Factor 1 and Offset 0, and every other shown table also
    ''' starts with such an entry. The other Factors give the size of one unit in Pa, for example
    ''' kPa 1.0E+03 and bar 1.0E+05. An entry's position is its unit number, so UnitByNumber(13)
    ''' here yields psi, and inserting an entry in the middle renumbers every later unit. psi and
    ''' lb/i² share a Factor but remain separate entries, each found by its own name.
    ''' </summary>
    Private Shared ReadOnly mPressureData() As UnitData = {New UnitData With {.Name = "Pa", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "hPa", .Factor = 1.0E+02, .Offset = 0}, New UnitData With {.Name = "kPa", .Factor = 1.0E+03, .Offset = 0}, _
                                                           New UnitData With {.Name = "mbar", .Factor = 1.0E+02, .Offset = 0}, New UnitData With {.Name = "bar", .Factor = 1.0E+05, .Offset = 0}, New UnitData With {.Name = "at", .Factor = 9.8067E+04, .Offset = 0}, _
                                                           New UnitData With {.Name = "atm", .Factor = 1.01325E+05, .Offset = 0}, New UnitData With {.Name = "inHG @0°C", .Factor = 3.3863881E+03, .Offset = 0}, _
                                                           New UnitData With {.Name = "inWC @4°C", .Factor = 2.4908889E+02, .Offset = 0}, New UnitData With {.Name = "lb/i²", .Factor = 6.8947567E+03, .Offset = 0}, _
                                                           New UnitData With {.Name = "lb/f²", .Factor = 4.7880183E+01, .Offset = 0}, New UnitData With {.Name = "mmHG @0°C", .Factor = 1.3332237E+02, .Offset = 0}, _
                                                           New UnitData With {.Name = "mmWC @4°C", .Factor = 9.80667, .Offset = 0}, New UnitData With {.Name = "psi", .Factor = 6.8947567E+03, .Offset = 0}, _
                                                           New UnitData With {.Name = "Torr", .Factor = 1.3332237E+02, .Offset = 0}, New UnitData With {.Name = "mmWC @20°C", .Factor = 9.78931, .Offset = 0}, _
                                                           New UnitData With {.Name = "inWC @20°C", .Factor = 2.48648E+02, .Offset = 0}}
    ''' <summary>
    ''' Each per-minute and per-hour entry is the per-second Factor divided by 60 or 3600. For
    ''' example, m³/h is 1/3600 ≈ 2.777778E-04, stored rounded to seven significant digits.
    ''' </summary>
    Private Shared ReadOnly mVolFlowData() As UnitData = {New UnitData With {.Name = "m³/s", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "m³/min", .Factor = 1.666667E-02, .Offset = 0}, New UnitData With {.Name = "m³/h", .Factor = 2.777778E-04, .Offset = 0}, _
                                                          New UnitData With {.Name = "l/s", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "l/min", .Factor = 1.666667E-05, .Offset = 0}, New UnitData With {.Name = "l/h", .Factor = 2.777778E-07, .Offset = 0}, _
                                                          New UnitData With {.Name = "cm³/s", .Factor = 1.0E-06, .Offset = 0}, New UnitData With {.Name = "cm³/min", .Factor = 1.666667E-08, .Offset = 0}, New UnitData With {.Name = "cm³/h", .Factor = 2.777778E-10, .Offset = 0}, _
                                                          New UnitData With {.Name = "CFS", .Factor = 2.8317E-02, .Offset = 0}, New UnitData With {.Name = "CFM", .Factor = 4.7195E-04, .Offset = 0}, New UnitData With {.Name = "CFH", .Factor = 7.8658E-06, .Offset = 0}, _
                                                          New UnitData With {.Name = "CIS", .Factor = 1.6387E-05, .Offset = 0}, New UnitData With {.Name = "CIM", .Factor = 2.7312E-07, .Offset = 0}, New UnitData With {.Name = "CIH", .Factor = 4.5519E-09, .Offset = 0}}
    Private Shared ReadOnly mMassFlowData() As UnitData = {New UnitData With {.Name = "kg/s", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "kg/m", .Factor = 1.666667E-02, .Offset = 0}, New UnitData With {.Name = "kg/h", .Factor = 2.777778E-04, .Offset = 0}, _
                                                           New UnitData With {.Name = "g/s", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "g/min", .Factor = 1.666667E-05, .Offset = 0}, New UnitData With {.Name = "g/h", .Factor = 2.777778E-07, .Offset = 0}, _
                                                           New UnitData With {.Name = "PPS", .Factor = 4.5359E-01, .Offset = 0}, New UnitData With {.Name = "PPM", .Factor = 7.5598E-03, .Offset = 0}, New UnitData With {.Name = "PPH", .Factor = 1.25997E-04, .Offset = 0}}
    Private Shared ReadOnly mDensityData() As UnitData = {New UnitData With {.Name = "kg/m³", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "g/m³", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "lbcf", .Factor = 1.60185E+01, .Offset = 0}, _
                                                          New UnitData With {.Name = "lbci", .Factor = 2.7679906E+04, .Offset = 0}}
    Private Shared ReadOnly mViscosityData() As UnitData = {New UnitData With {.Name = "Pa*s", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "µPoi", .Factor = 1.0E-07, .Offset = 0}, New UnitData With {.Name = "cPoi", .Factor = 1.0E-03, .Offset = 0}, _
                                                            New UnitData With {.Name = "lbis", .Factor = 1.7858268E+01, .Offset = 0}}
    ''' <summary>
    ''' Only this table uses non-zero Offsets, so these units are not related by a Factor ratio
    ''' alone. Reading a value as value × Factor + Offset, both 0 °C (0 × 1 + 273.15) and 32 °F (32
    ''' × 0.55555556 + 255.37222) come to about 273.15, the same kelvin value. °R keeps the °F
    ''' factor but has no offset.
    ''' </summary>
    Private Shared ReadOnly mTemperatureData() As UnitData = {New UnitData With {.Name = "°K", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "°C", .Factor = 1, .Offset = 2.7315E+02}, New UnitData With {.Name = "°F", .Factor = 0.55555556, .Offset = 2.5537222E+02}, _
                                                              New UnitData With {.Name = "°R", .Factor = 0.55555556, .Offset = 0}}
    ''' <summary>
    ''' The PSI rates derive from the psi Factor, 6894.7567 Pa. Dividing by 60 gives PSIm =
    ''' 114.9126117, and dividing by 3600 gives PSIh = 1.915210195.
    ''' </summary>
    Private Shared ReadOnly mPressureChangeData() As UnitData = {New UnitData With {.Name = "Pa/s", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Pa/min", .Factor = 1.666667E-02, .Offset = 0}, New UnitData With {.Name = "Pa/h", .Factor = 2.777778E-04, .Offset = 0}, _
                                                                 New UnitData With {.Name = "mbar/s", .Factor = 1.0E+02, .Offset = 0}, New UnitData With {.Name = "mbar/min", .Factor = 1.666667E+00, .Offset = 0}, New UnitData With {.Name = "mbar/h", .Factor = 2.777778E-02, .Offset = 0}, _
                                                                 New UnitData With {.Name = "bar/s", .Factor = 1.0E+05, .Offset = 0}, New UnitData With {.Name = "bar/min", .Factor = 1.666667E+03, .Offset = 0}, New UnitData With {.Name = "bar/h", .Factor = 2.777778E+01, .Offset = 0}, _
                                                                 New UnitData With {.Name = "PSIs", .Factor = 6.8947567E+03, .Offset = 0}, New UnitData With {.Name = "PSIm", .Factor = 114.9126117, .Offset = 0}, New UnitData With {.Name = "PSIh", .Factor = 1.915210195, .Offset = 0}}
    ''' <summary>
    ''' Sub-second units have Factors below 1, so ms is 1.0E-03 s, while day is 24 × 3600 = 8.64E+04
    ''' s.
    ''' </summary>
    Private Shared ReadOnly mTimeData() As UnitData = {New UnitData With {.Name = "s", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "min", .Factor = 6.0E+01, .Offset = 0}, New UnitData With {.Name = "h", .Factor = 3.6E+03, .Offset = 0}, _
                                                       New UnitData With {.Name = "day", .Factor = 8.64E+04, .Offset = 0}, New UnitData With {.Name = "ms", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "µs", .Factor = 1.0E-06, .Offset = 0}}
    Private Shared ReadOnly mVolumeData() As UnitData = {New UnitData With {.Name = "m³", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "l", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "cm³", .Factor = 1.0E-06, .Offset = 0}, _
                                                         New UnitData With {.Name = "CF", .Factor = 2.8317E-02, .Offset = 0}, New UnitData With {.Name = "CI", .Factor = 1.6387E-05, .Offset = 0}, New UnitData With {.Name = "mm³", .Factor = 1.0E-09, .Offset = 0}}
    Private Shared ReadOnly mMassData() As UnitData = {New UnitData With {.Name = "kg", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "g", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "lb", .Factor = 4.5359E-01, .Offset = 0}, _
                                                       New UnitData With {.Name = "t", .Factor = 1.0E+03, .Offset = 0}}
    ''' <summary>
    ''' This table scales dimensionless numbers against the plain "-" entry. For example, 50 % has
    ''' Factor 1.0E-02 and corresponds to 0.5. The Humidity property also returns the dimension
    ''' built on this table.
    ''' </summary>
    Private Shared ReadOnly mNoUnitData() As UnitData = {New UnitData With {.Name = "-", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "%", .Factor = 1.0E-02, .Offset = 0}, New UnitData With {.Name = "E+03", .Factor = 1.0E+03, .Offset = 0}, _
                                                         New UnitData With {.Name = "E+06", .Factor = 1.0E+06, .Offset = 0}, New UnitData With {.Name = "E-03", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "E-06", .Factor = 1.0E-06, .Offset = 0}}
    Private Shared ReadOnly mVoltageData() As UnitData = {New UnitData With {.Name = "V", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "mV", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "µV", .Factor = 1.0E-06, .Offset = 0}}
    Private Shared ReadOnly mCurrentData() As UnitData = {New UnitData With {.Name = "A", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "mA", .Factor = 1.0E-03, .Offset = 0}, New UnitData With {.Name = "µA", .Factor = 1.0E-6, .Offset = 0}}
    Private Shared ReadOnly mResistanceData() As UnitData = {New UnitData With {.Name = "Ω", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "mΩ", .Factor = 1.0E-3, .Offset = 0}, New UnitData With {.Name = "kΩ", .Factor = 1.0E+3, .Offset = 0}, _
                                                             New UnitData With {.Name = "MΩ", .Factor = 1.0E+6, .Offset = 0}}
    Private Shared ReadOnly mLengthData() As UnitData = {New UnitData With {.Name = "m", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "cm", .Factor = 1.0E-02, .Offset = 0}, New UnitData With {.Name = "mm", .Factor = 1.0E-03, .Offset = 0}, _
                                                         New UnitData With {.Name = "km", .Factor = 1.0E+03, .Offset = 0}, New UnitData With {.Name = "feet", .Factor = 0.30480061, .Offset = 0}, New UnitData With {.Name = "inch", .Factor = 2.5400051E-02, .Offset = 0}, _
                                                         New UnitData With {.Name = "yard", .Factor = 0.91440184, .Offset = 0}, New UnitData With {.Name = "mile", .Factor = 1609.344, .Offset = 0}, New UnitData With {.Name = "µm", .Factor = 1.0E-06, .Offset = 0}}
    ''' <summary>
    ''' m/min is written as the expression 1 / 60, so its Double value is computed once at
    ''' initialization instead of being a rounded literal like km/h.
    ''' </summary>
    Private Shared ReadOnly mSpeedData() As UnitData = {New UnitData With {.Name = "m/s", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "m/min", .Factor = 1 / 60, .Offset = 0}, New UnitData With {.Name = "km/h", .Factor = 2.7777780E-01, .Offset = 0}, _
                                                        New UnitData With {.Name = "km/s", .Factor = 1.0E+03, .Offset = 0}, New UnitData With {.Name = "in/s", .Factor = 2.5400050E-02, .Offset = 0}, New UnitData With {.Name = "ftps", .Factor = 3.0480061E-01, .Offset = 0}, _
                                                        New UnitData With {.Name = "ydps", .Factor = 9.1440180E-01, .Offset = 0}, New UnitData With {.Name = "mps", .Factor = 1.609344E+03, .Offset = 0}, New UnitData With {.Name = "mpm", .Factor = 2.68224E+01, .Offset = 0}, _
                                                        New UnitData With {.Name = "mph", .Factor = 4.4704E-01, .Offset = 0}, New UnitData With {.Name = "knot", .Factor = 5.1444439E-01, .Offset = 0}, New UnitData With {.Name = "cm/s", .Factor = 1.0E-02, .Offset = 0}, _
                                                        New UnitData With {.Name = "mm/s", .Factor = 1.0E-03, .Offset = 0}}
    ''' <summary>
    ''' ChrW(&amp;HB2) appends the superscript-two character, giving the same look as the literal ²
    ''' used in the other tables.
    ''' </summary>
    Private Shared ReadOnly mAccelerationData() As UnitData = {New UnitData With {.Name = "m/s" & ChrW(&HB2), .Factor = 1, .Offset = 0}, New UnitData With {.Name = "ft/s" & ChrW(&HB2), .Factor = 3.0480061E-01, .Offset = 0}}
    ''' <summary>
    ''' Usr0 to Usr9 are ten placeholder slots, all with Factor 1 and Offset 0. The array's bounds,
    ''' 0 to 9, are exactly the range SetUserDef accepts. SetUserDef replaces these entries in
    ''' place, so the names and factors seen later can differ from these starting values.
    ''' </summary>
    Private Shared ReadOnly mUserDefData() As UnitData = {New UnitData With {.Name = "Usr0", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Usr1", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Usr2", .Factor = 1, .Offset = 0}, _
                                                          New UnitData With {.Name = "Usr3", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Usr4", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Usr5", .Factor = 1, .Offset = 0}, _
                                                          New UnitData With {.Name = "Usr6", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Usr7", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Usr8", .Factor = 1, .Offset = 0}, _
                                                          New UnitData With {.Name = "Usr9", .Factor = 1, .Offset = 0}}

    Private Shared ReadOnly mForceData() As UnitData = {New UnitData With {.Name = "N", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "dyne", .Factor = 1.0E-05, .Offset = 0}, New UnitData With {.Name = "kN", .Factor = 1.0E+03, .Offset = 0}, _
                                                        New UnitData With {.Name = "lbf", .Factor = 4.44822, .Offset = 0}, New UnitData With {.Name = "pdl", .Factor = 1.38255E-01, .Offset = 0}}
    Private Shared ReadOnly mEnergyData() As UnitData = {New UnitData With {.Name = "J", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Ws", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "Wh", .Factor = 3.6E+03, .Offset = 0}, _
                                                         New UnitData With {.Name = "kWh", .Factor = 3.6E+06, .Offset = 0}, New UnitData With {.Name = "MWh", .Factor = 3.6E+09, .Offset = 0}, New UnitData With {.Name = "cal", .Factor = 4.1868, .Offset = 0}, _
                                                         New UnitData With {.Name = "kcal", .Factor = 4.1868E+03, .Offset = 0}, New UnitData With {.Name = "btu", .Factor = 1.05506E+03, .Offset = 0}}
    ''' <summary>
    ''' btum and btuh reuse the btu Factor from the energy table, divided by 60 and 3600. The two
    ''' tables stay consistent only if both 1.05506E+03 literals are edited together.
    ''' </summary>
    Private Shared ReadOnly mPowerData() As UnitData = {New UnitData With {.Name = "W", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "kW", .Factor = 1.0E+03, .Offset = 0}, New UnitData With {.Name = "MW", .Factor = 1.0E+06, .Offset = 0}, _
                                                        New UnitData With {.Name = "c/s", .Factor = 4.1868, .Offset = 0}, New UnitData With {.Name = "kcal/h", .Factor = 1.163, .Offset = 0}, New UnitData With {.Name = "btum", .Factor = 1.05506E+03 / 60, .Offset = 0}, _
                                                        New UnitData With {.Name = "btuh", .Factor = 1.05506E+03 / 3600, .Offset = 0}}
    Private Shared ReadOnly mFrequencyData() As UnitData = {New UnitData With {.Name = "Hz", .Factor = 1, .Offset = 0}, New UnitData With {.Name = "kHz", .Factor = 1.0E+03, .Offset = 0}, New UnitData With {.Name = "MHz", .Factor = 1.0E+06, .Offset = 0}, _
                                                            New UnitData With {.Name = "1/min", .Factor = 1 / 60, .Offset = 0}, New UnitData With {.Name = "1/h", .Factor = 1 / 3600, .Offset = 0}}
    ''' <summary>
    ''' This table has a single entry, so the only unit number UnitByNumber accepts for Torque is 0.
    ''' </summary>
    Private Shared ReadOnly mTorqueData() As UnitData = {New UnitData With {.Name = "Nm", .Factor = 1, .Offset = 0}}
    ''' <summary>
    ''' Shared initializers run in textual order, so this list must stay below every table it
    ''' references. Declared earlier, it would be built from arrays that are still Nothing. Each
    ''' entry's position must equal its Dimensions value, because the properties and ByNumber index
    ''' this array directly by that value. The 23 entries here set Count.
    ''' </summary>
    Private Shared ReadOnly mDimensionList() As Dimension = {New Dimension(Dimensions.Pressure, "Pressure", mPressureData), _
                                                             New Dimension(Dimensions.VolFlow, "VolFlow", mVolFlowData), _
                                                             New Dimension(Dimensions.MassFlow, "MassFlow", mMassFlowData), _
                                                             New Dimension(Dimensions.Density, "Density", mDensityData), _
                                                             New Dimension(Dimensions.Viscosity, "Viscosity", mViscosityData), _
                                                             New Dimension(Dimensions.Temperature, "Temperature", mTemperatureData), _
                                                             New Dimension(Dimensions.PressureChange, "PressureChange", mPressureChangeData), _
                                                             New Dimension(Dimensions.Time, "Time", mTimeData), _
                                                             New Dimension(Dimensions.Volume, "Volume", mVolumeData), _
                                                             New Dimension(Dimensions.Mass, "Mass", mMassData), _
                                                             New Dimension(Dimensions.NoUnit, "NoUnit", mNoUnitData), _
                                                             New Dimension(Dimensions.Voltage, "Voltage", mVoltageData), _
                                                             New Dimension(Dimensions.Current, "Current", mCurrentData), _
                                                             New Dimension(Dimensions.Resistance, "Resistance", mResistanceData), _
                                                             New Dimension(Dimensions.Length, "Length", mLengthData), _
                                                             New Dimension(Dimensions.Speed, "Speed", mSpeedData), _
                                                             New Dimension(Dimensions.Acceleration, "Acceleration", mAccelerationData), _
                                                             New Dimension(Dimensions.UserDef, "UserDef", mUserDefData), _
                                                             New Dimension(Dimensions.Force, "Force", mForceData), _
                                                             New Dimension(Dimensions.Energy, "Energy", mEnergyData), _
                                                             New Dimension(Dimensions.Power, "Power", mPowerData), _
                                                             New Dimension(Dimensions.Frequency, "Frequency", mFrequencyData), _
                                                             New Dimension(Dimensions.Torque, "Torque", mTorqueData)}

#End Region

#Region " shared Properties "

    ''' <summary>
    ''' Each shared property returns the list entry at its Dimensions value, so repeated calls give
    ''' the same instance and the instances can be compared by reference. Torque has no property of
    ''' its own and is reached through ByNumber, ByName or Parse.
    ''' </summary>
    Public Shared ReadOnly Property Pressure() As Dimension
        Get
            Return mDimensionList(Dimensions.Pressure)
        End Get
    End Property

    Public Shared ReadOnly Property VolFlow() As Dimension
        Get
            Return mDimensionList(Dimensions.VolFlow)
        End Get
    End Property

    Public Shared ReadOnly Property MassFlow() As Dimension
        Get
            Return mDimensionList(Dimensions.MassFlow)
        End Get
    End Property

    Public Shared ReadOnly Property Density() As Dimension
        Get
            Return mDimensionList(Dimensions.Density)
        End Get
    End Property

    Public Shared ReadOnly Property Viscosity() As Dimension
        Get
            Return mDimensionList(Dimensions.Viscosity)
        End Get
    End Property

    Public Shared ReadOnly Property Temperature() As Dimension
        Get
            Return mDimensionList(Dimensions.Temperature)
        End Get
    End Property

    Public Shared ReadOnly Property PressureChange() As Dimension
        Get
            Return mDimensionList(Dimensions.PressureChange)
        End Get
    End Property

    Public Shared ReadOnly Property Time() As Dimension
        Get
            Return mDimensionList(Dimensions.Time)
        End Get
    End Property

    Public Shared ReadOnly Property Volume() As Dimension
        Get
            Return mDimensionList(Dimensions.Volume)
        End Get
    End Property

    Public Shared ReadOnly Property Mass() As Dimension
        Get
            Return mDimensionList(Dimensions.Mass)
        End Get
    End Property

    Public Shared ReadOnly Property NoUnit() As Dimension
        Get
            Return mDimensionList(Dimensions.NoUnit)
        End Get
    End Property

    ''' <summary>
    ''' This returns the NoUnit entry itself, so Humidity Is NoUnit holds and its Name and ToString
    ''' are "NoUnit".
    ''' </summary>
    Public Shared ReadOnly Property Humidity() As Dimension
        Get
            Return mDimensionList(Dimensions.NoUnit)
        End Get
    End Property

    Public Shared ReadOnly Property Voltage() As Dimension
        Get
            Return mDimensionList(Dimensions.Voltage)
        End Get
    End Property

    Public Shared ReadOnly Property Current() As Dimension
        Get
            Return mDimensionList(Dimensions.Current)
        End Get
    End Property

    Public Shared ReadOnly Property Resistance() As Dimension
        Get
            Return mDimensionList(Dimensions.Resistance)
        End Get
    End Property

    Public Shared ReadOnly Property Length() As Dimension
        Get
            Return mDimensionList(Dimensions.Length)
        End Get
    End Property

    Public Shared ReadOnly Property Speed() As Dimension
        Get
            Return mDimensionList(Dimensions.Speed)
        End Get
    End Property

    Public Shared ReadOnly Property Acceleration() As Dimension
        Get
            Return mDimensionList(Dimensions.Acceleration)
        End Get
    End Property

    Public Shared ReadOnly Property UserDef() As Dimension
        Get
            Return mDimensionList(Dimensions.UserDef)
        End Get
    End Property

    Public Shared ReadOnly Property Force() As Dimension
        Get
            Return mDimensionList(Dimensions.Force)
        End Get
    End Property

    Public Shared ReadOnly Property Energy() As Dimension
        Get
            Return mDimensionList(Dimensions.Energy)
        End Get
    End Property

    Public Shared ReadOnly Property Power() As Dimension
        Get
            Return mDimensionList(Dimensions.Power)
        End Get
    End Property
    Public Shared ReadOnly Property Frequency() As Dimension
        Get
            Return mDimensionList(Dimensions.Frequency)
        End Get
    End Property

    ''' <summary>
    ''' Computed as upper bound + 1, which is 23 for this list. The numbers ByNumber accepts run
    ''' from 0 to Count - 1.
    ''' </summary>
    Public Shared ReadOnly Property Count() As Int32
        Get
            Return mDimensionList.GetUpperBound(0) + 1
        End Get
    End Property
#End Region

#Region " Shared "

    ''' <summary>
    ''' Accepts either a dimension number or a dimension name and turns every lookup failure into a
    ''' FormatException.
    ''' </summary>
    Public Shared Function Parse(ByVal S As String) As Dimension
        ' This check sits outside the Try, so a Nothing argument keeps its ArgumentNullException
        ' instead of being rewrapped as a FormatException.
        If (S Is Nothing) Then Throw New ArgumentNullException("S")
        Try
            Dim N As Integer
            ' Integer.TryParse with its default style allows surrounding whitespace and a sign. So
            ' " 5" selects list index 5, "-1" reaches ByNumber and fails there, and "Pressure"
            ' falls through to the name search.
            If Integer.TryParse(S, N) Then Return ByNumber(N)
            Return ByName(S)

        Catch ex As Exception
            ' The IndexOutOfRangeException from ByNumber and the KeyNotFoundException from ByName
            ' both end up here. Only their message text is carried into the new exception, not the
            ' exception itself.
            Throw New FormatException(ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Any exception from Parse, including the ArgumentNullException for Nothing, is caught. In
    ''' every failing case D is set to Nothing and the result is False.
    ''' </summary>
    Public Shared Function TryParse(ByVal S As String, ByRef D As Dimension) As Boolean
        Try
            D = Parse(S)
            Return True

        Catch ex As Exception
            D = Nothing
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Replaces one user-defined unit, and the change is seen by every later lookup through
    ''' UserDef, GetUnit or ByNumber.
    ''' </summary>
    Public Shared Sub SetUserDef(ByVal Num As Integer, ByVal Data As UnitData)
        ' The With block works on the shared array behind UserDef. Being ReadOnly fixes only which
        ' array the field refers to, so its elements can still be replaced here.
        With UserDef.mUnitData
            ' The bounds come from the array itself, 0 to 9 for ten slots, so the check follows
            ' the table if slots are added or removed.
            If (Num < .GetLowerBound(0) OrElse Num > .GetUpperBound(0)) Then _
                Throw New ArgumentOutOfRangeException("Num", "Index außerhalb gültiger Grenzen")
            ' Slot 0 must keep Factor 1 and Offset 0, like index 0 of every other table. Slots 1
            ' to 9 accept any values.
            If (Num = 0) Then If (Data.Factor <> 1 OrElse Data.Offset <> 0) Then _
                Throw New ArgumentException("Einheit mit Index 0 ist SI Einheit")
            ' The new entry is written into the shared array in place. Because the UserDef
            ' dimension holds a reference to this same array, the change takes effect at once.
            .SetValue(Data, Num)
        End With
    End Sub

    ''' <summary>
    ''' Works in two steps, and each step raises a different error. An unknown dimension number
    ''' throws IndexOutOfRangeException from the array. A bad unit number throws
    ''' KeyNotFoundException from UnitByNumber. For example, GetUnit(0, 2) yields the unit at index
    ''' 2 of whichever dimension sits at list position 0.
    ''' </summary>
    Public Shared Function GetUnit(ByVal D As Int32, ByVal U As Int32) As Unit
        Return ByNumber(D).Unit(U)
    End Function

    ''' <summary>
    ''' This behaves the same as the Int32 overload but takes the enum value directly.
    ''' </summary>
    Public Shared Function GetUnit(ByVal D As Dimensions, ByVal U As Int32) As Unit
        Return ByNumber(D).Unit(U)
    End Function

    ''' <summary>
    ''' Indexes the list without its own range check. A negative number or one at or above Count
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function ByNumber(ByVal Num As Int32) As Dimension
        Return mDimensionList(Num)
    End Function

    ''' <summary>
    ''' The Dimensions value is used directly as the array index, which relies on the enum values
    ''' matching the list order.
    ''' </summary>
    Public Shared Function ByNumber(ByVal Num As Dimensions) As Dimension
        Return mDimensionList(Num)
    End Function

    ''' <summary>
    ''' Scans the list in order and returns the first Dimension whose Name equals the argument. The
    ''' = comparison follows the project's Option Compare setting.
    ''' </summary>
    Public Shared Function ByName(ByVal Name As String) As Dimension
        Dim D As Dimension
        For Each D In mDimensionList
            If (D.Name = Name) Then Return D
        Next
        ' Reached only after every entry has been checked, so the message names the string that
        ' was searched for.
        Throw New KeyNotFoundException("Es gibt keine Dimension mit Namen " & Name)
    End Function

#End Region

#Region " class "

    ''' <summary>
    ''' This number is passed into every Unit built below, so a Unit refers to its dimension by
    ''' number rather than by object.
    ''' </summary>
    Private mNumber As Dimensions
    Private mName As String
    ''' <summary>
    ''' Holds a reference to one of the shared tables, not a copy, which is why changes made by
    ''' SetUserDef show up here.
    ''' </summary>
    Private mUnitData() As UnitData

#Region " public Prpperties "

    ''' <summary>
    ''' Delegates to UnitByNumber, so it has the same range check and the same KeyNotFoundException
    ''' on a bad index.
    ''' </summary>
    Public ReadOnly Property [Unit](ByVal Num As Int32) As Unit
        Get
            Return UnitByNumber(Num)
        End Get
    End Property

    Public ReadOnly Property Number() As Dimensions
        Get
            Return Me.mNumber
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return Me.mName
        End Get
    End Property


    ''' <summary>
    ''' Default indexer for use inside the assembly, as in D(3). Unlike UnitByNumber it has no range
    ''' check, so a bad index throws IndexOutOfRangeException from the array.
    ''' </summary>
    Default Friend ReadOnly Property UnitData(ByVal Num As Int32) As UnitData
        Get
            Return Me.mUnitData(Num)
        End Get
    End Property


#End Region

#Region " public Methods "


    ''' <summary>
    ''' Scans the table in order and builds a Unit from this dimension's number and the matching
    ''' index. For example, Pressure.UnitByName("psi") gives index 13. If two entries shared a name,
    ''' only the first could be found this way.
    ''' </summary>
    Public Function UnitByName(ByVal Name As String) As Unit
        Dim I As Int32
        For I = LBound(mUnitData) To UBound(mUnitData)
            If (Me.mUnitData(I).Name = Name) Then Return New Unit(mNumber, I)
        Next
        Throw New KeyNotFoundException("Es gibt keine Einheit namens " & Name & " für die Dimension " & Me.mName)
    End Function

    ''' <summary>
    ''' The bounds come from LBound and UBound of the table. Or evaluates both comparisons, which
    ''' does no harm here. For example, Temperature has four units, so 4 is rejected and 3 (°R) is
    ''' accepted.
    ''' </summary>
    Public Function UnitByNumber(ByVal Num As Integer) As Unit
        If (Num < LBound(mUnitData) Or Num > UBound(mUnitData)) Then Throw New KeyNotFoundException("Es gibt keine Einheit mit der Nummer " & Num & " für die Dimension " & mName)
        Return New Unit(mNumber, Num)
    End Function

    ''' <summary>
    ''' Returning Name lets ByName(D.ToString()) find the same instance again. Parse round-trips the
    ''' same way.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Computed as upper bound + 1, for example 17 for Pressure. Valid unit numbers run from 0 to
    ''' UnitCount - 1.
    ''' </summary>
    Public Function UnitCount() As Int32
        Return mUnitData.GetUpperBound(0) + 1
    End Function

#End Region

#Region " construction and Destruction "

    ''' <summary>
    ''' Private, so the shared list is the only place instances are created. The Data array is
    ''' stored by reference, which is what links each Dimension to its shared table.
    ''' </summary>
    Private Sub New(ByVal Number As Dimensions, ByVal Name As String, ByVal Data() As UnitData)
        Me.mNumber = Number
        Me.mName = Name
        Me.mUnitData = Data

    End Sub
#End Region

#End Region

End Class
