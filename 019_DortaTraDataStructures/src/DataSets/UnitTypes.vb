' Defines the unit symbols used to label measured values, in two parallel forms: UnitTypeStrings
' exposes each symbol as a compile-time string constant, and UnitTypes exposes the same symbols
' wrapped in Units objects through shared read-only properties. Both classes have the same members
' under the same names with the same literals. UnitTypes repeats the literals instead of reading
' the constants, so a symbol changed in one class must be changed by hand in the other to keep
' them matching. Neither class can be instantiated, so all access goes through shared members.
Namespace DataSets

''' <summary>
''' This class contains list of units.
''' </summary>
Public Class UnitTypeStrings

    ''' <summary>Unit type strings.</summary>
    Public Const None As String = ""
    ''' <summary>
    ''' Every symbol here differs from every other one even when letter case is ignored, and an
    ''' added symbol that matched an existing one in any casing would end that. Because these are
    ''' Const fields, the compiler copies their values into each assembly that references them, so a
    ''' changed symbol reaches those assemblies only after they are rebuilt.
    ''' </summary>
    Public Const Count As String = "#"
    Public Const Percent As String = "%"
    Public Const Seconds As String = "s"
    Public Const Minutes As String = "min"
    Public Const Hours As String = "hour"
    Public Const Fahrenheit As String = "F"
    Public Const Celsius As String = "C"
    Public Const Kelvin As String = "K"
    Public Const Feet As String = "ft"
    Public Const Meters As String = "m"
    Public Const FeetSquared As String = "ft^2"
    Public Const MetersSquared As String = "m^2"
    Public Const FeetCubed As String = "ft^3"
    Public Const MetersCubed As String = "m^3"
    Public Const Liters As String = "L"
    Public Const Milliliters As String = "ml"
    ''' <summary>
    ''' The flow symbols are upper-case abbreviations ("CFM", "CMM", "LPM") except
    ''' MillilitersPerMinute, which is lower case "mlpm"; code comparing symbols sees these exact
    ''' spellings.
    ''' </summary>
    Public Const CubicFeetPerMinute As String = "CFM"
    Public Const CubicMetersPerMinute As String = "CMM"
    Public Const LitersPerMinute As String = "LPM"
    Public Const MillilitersPerMinute As String = "mlpm"
    Public Const ParticlesPerCubicFoot As String = "p/f3"
    Public Const ParticlesPerCubicMeter As String = "p/m3"
    Public Const ParticlesPerLiter As String = "p/L"
    Public Const ParticlesPerMilliliter As String = "p/ml"
    Public Const FeetPerMinute As String = "ft/m"
    Public Const MetersPerSecond As String = "m/s"
    ''' <summary>
    ''' The doubled quote is the VB escape for one quote character, so the stored symbol is a quote
    ''' mark followed by H2O, four characters long; InchesHg likewise holds a quote followed by Hg.
    ''' </summary>
    Public Const InchesH2O As String = """H2O"
    Public Const InchesHg As String = """Hg"
    ''' <summary>
    ''' The stored symbol is "mmWa", whose text does not follow the member name, so looking a symbol
    ''' up by the name text would not find this value.
    ''' </summary>
    Public Const mmH2O As String = "mmWa"
    Public Const mmHg As String = "mmHg"
    Public Const cmHg As String = "cmHg"
    Public Const Pascals As String = "Pa"
    Public Const Kilopascals As String = "kPa"
    Public Const Bar As String = "Bar"
    Public Const Millibar As String = "mBar"
    Public Const Volts As String = "V"
    Public Const Millivolts As String = "mV"
    Public Const Amps As String = "A"
    Public Const Milliamps As String = "mA"
    Public Const Ohms As String = "Ohm"
    Public Const Milliohms As String = "mOhm"
    Public Const PartsPerBillion As String = "ppb"
    ''' <summary>
    ''' This literal and the two microgram ones contain the non-ASCII micro sign, so the source file
    ''' must keep an encoding that preserves it, and anything that stores or transmits these symbols
    ''' must carry characters outside ASCII.
    ''' </summary>
    Public Const MicroSiemensPerCentimeter As String = "µS/cm"
    Public Const MegaOhms As String = "MOhms"
    Public Const MegaOhmsCentimeter As String = "MOhms-cm"
    Public Const MicrogramsPerCubicMeter As String = "µg/m^3"
    Public Const MicrogramsPerCubicFeet As String = "µg/ft^3"

    ''' <summary>
    ''' The private constructor stops the class from being instantiated, so the constants are
    ''' reached only through the type name.
    ''' </summary>
    Private Sub New()
    End Sub

End Class


''' <summary>
''' This class contains list of unit types.
''' </summary>
Public Class UnitTypes

    ''' <summary>
    ''' Private for the same reason as in UnitTypeStrings: every member here is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each getter builds a new Units from its literal on every read instead of caching one, so no
    ''' instance is shared between reads or callers, and each read costs one allocation. Whether two
    ''' reads compare equal depends on how Units defines equality.
    ''' </summary>
    Public Shared ReadOnly Property None As Units
        Get
            Return New Units("")
        End Get
    End Property
    Public Shared ReadOnly Property Count As Units
        Get
            Return New Units("#")
        End Get
    End Property
    Public Shared ReadOnly Property Percent As Units
        Get
            Return New Units("%")
        End Get
    End Property
    Public Shared ReadOnly Property Seconds As Units
        Get
            Return New Units("s")
        End Get
    End Property
    Public Shared ReadOnly Property Minutes As Units
        Get
            Return New Units("min")
        End Get
    End Property
    Public Shared ReadOnly Property Hours As Units
        Get
            Return New Units("hour")
        End Get
    End Property
    Public Shared ReadOnly Property Fahrenheit As Units
        Get
            Return New Units("F")
        End Get
    End Property
    Public Shared ReadOnly Property Celsius As Units
        Get
            Return New Units("C")
        End Get
    End Property
    Public Shared ReadOnly Property Kelvin As Units
        Get
            Return New Units("K")
        End Get
    End Property
    Public Shared ReadOnly Property Feet As Units
        Get
            Return New Units("ft")
        End Get
    End Property
    Public Shared ReadOnly Property Meters As Units
        Get
            Return New Units("m")
        End Get
    End Property
    Public Shared ReadOnly Property FeetSquared As Units
        Get
            Return New Units("ft^2")
        End Get
    End Property
    Public Shared ReadOnly Property MetersSquared As Units
        Get
            Return New Units("m^2")
        End Get
    End Property
    Public Shared ReadOnly Property FeetCubed As Units
        Get
            Return New Units("ft^3")
        End Get
    End Property
    Public Shared ReadOnly Property MetersCubed As Units
        Get
            Return New Units("m^3")
        End Get
    End Property
    Public Shared ReadOnly Property Liters As Units
        Get
            Return New Units("L")
        End Get
    End Property
    Public Shared ReadOnly Property Milliliters As Units
        Get
            Return New Units("ml")
        End Get
    End Property
    Public Shared ReadOnly Property CubicFeetPerMinute As Units
        Get
            Return New Units("CFM")
        End Get
    End Property
    Public Shared ReadOnly Property CubicMetersPerMinute As Units
        Get
            Return New Units("CMM")
        End Get
    End Property
    Public Shared ReadOnly Property LitersPerMinute As Units
        Get
            Return New Units("LPM")
        End Get
    End Property
    Public Shared ReadOnly Property MillilitersPerMinute As Units
        Get
            Return New Units("mlpm")
        End Get
    End Property
    Public Shared ReadOnly Property ParticlesPerCubicFoot As Units
        Get
            Return New Units("p/f3")
        End Get
    End Property
    Public Shared ReadOnly Property ParticlesPerCubicMeter As Units
        Get
            Return New Units("p/m3")
        End Get
    End Property
    Public Shared ReadOnly Property ParticlesPerLiter As Units
        Get
            Return New Units("p/L")
        End Get
    End Property
    Public Shared ReadOnly Property ParticlesPerMilliliter As Units
        Get
            Return New Units("p/ml")
        End Get
    End Property
    Public Shared ReadOnly Property FeetPerMinute As Units
        Get
            Return New Units("ft/m")
        End Get
    End Property
    Public Shared ReadOnly Property MetersPerSecond As Units
        Get
            Return New Units("m/s")
        End Get
    End Property
    Public Shared ReadOnly Property InchesH2O As Units
        Get
            ' Same escaped literal as the InchesH2O constant: a quote character followed by H2O,
            ' four characters in all.
            Return New Units("""H2O")
        End Get
    End Property
    Public Shared ReadOnly Property InchesHg As Units
        Get
            Return New Units("""Hg")
        End Get
    End Property
    Public Shared ReadOnly Property mmH2O As Units
        Get
            ' Holds "mmWa" like its constant; the text does not follow the property name, so the
            ' two must be kept in step by hand.
            Return New Units("mmWa")
        End Get
    End Property
    Public Shared ReadOnly Property mmHg As Units
        Get
            Return New Units("mmHg")
        End Get
    End Property
    Public Shared ReadOnly Property cmHg As Units
        Get
            Return New Units("cmHg")
        End Get
    End Property
    Public Shared ReadOnly Property Pascals As Units
        Get
            Return New Units("Pa")
        End Get
    End Property
    Public Shared ReadOnly Property Kilopascals As Units
        Get
            Return New Units("kPa")
        End Get
    End Property
    Public Shared ReadOnly Property Bar As Units
        Get
            Return New Units("Bar")
        End Get
    End Property
    Public Shared ReadOnly Property Millibar As Units
        Get
            Return New Units("mBar")
        End Get
    End Property
    Public Shared ReadOnly Property Volts As Units
        Get
            Return New Units("V")
        End Get
    End Property
    Public Shared ReadOnly Property Millivolts As Units
        Get
            Return New Units("mV")
        End Get
    End Property
    Public Shared ReadOnly Property Amps As Units
        Get
            Return New Units("A")
        End Get
    End Property
    Public Shared ReadOnly Property Milliamps As Units
        Get
            Return New Units("mA")
        End Get
    End Property
    Public Shared ReadOnly Property Ohms As Units
        Get
            Return New Units("Ohm")
        End Get
    End Property
    Public Shared ReadOnly Property Milliohms As Units
        Get
            Return New Units("mOhm")
        End Get
    End Property
    Public Shared ReadOnly Property PartsPerBillion As Units
        Get
            Return New Units("ppb")
        End Get
    End Property
    Public Shared ReadOnly Property MicroSiemensPerCentimeter As Units
        Get
            ' Contains the micro sign, as do the two microgram properties below, so the same
            ' encoding rule applies as for the matching constants.
            Return New Units("µS/cm")
        End Get
    End Property
    Public Shared ReadOnly Property MegaOhms As Units
        Get
            Return New Units("MOhms")
        End Get
    End Property
    Public Shared ReadOnly Property MegaOhmsCentimeter As Units
        Get
            Return New Units("MOhms-cm")
        End Get
    End Property
    Public Shared ReadOnly Property MicrogramsPerCubicMeter As Units
        Get
            Return New Units("µg/m^3")
        End Get
    End Property
    Public Shared ReadOnly Property MicrogramsPerCubicFeet As Units
        Get
            Return New Units("µg/ft^3")
        End Get
    End Property

End Class

End Namespace
