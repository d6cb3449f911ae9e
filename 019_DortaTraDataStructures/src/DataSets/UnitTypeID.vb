Namespace DataSets
  ''' <summary>
  ''' Values are implicit from None = 0 (Count 1, Percent 2, ...). Inserting a member shifts every
  ''' later value, so new ones belong at the end.
  ''' </summary>
  Public Enum UnitTypeID
    None
    Count ' 1 (unitless), #
    Percent ' %
    Seconds 'T
    Minutes
    Hours
    Fahrenheit 'F
    Celsius 'C
    Kelvin
    Feet 'ft
    Meters 'm
    FeetSquared '(ft)2
    MetersSquared '(m)2
    FeetCubed '(ft)3
    MetersCubed '(m)3
    Liters
    CubicFeetPerMinute
    CubicMetersPerMinute
    LitersPerMinute
    ParticlesPerCubicFoot
    ParticlesPerCubicMeter '(p/m)3
    FeetPerMinute
    MetersPerSecond
    InchesH2O
    InchesHg
    mmH2O
    mmHg
    cmHg
    Pascals 'Pa = N/m2
    Kilopascals 'kPa
    Bar
    Millibar 'mb
    Volts
    Millivolts 'mV
    Amps 'A
    Milliamps 'mA
    Ohms 'O
    Milliohms 'mO
    Milliliters 'ml
    MillilitersPerMinute
    ParticlesPerLiter 'p/l
    ParticlesPerMilliliter 'p/ml
    PartsPerBillion
    MicroSiemensPerCentimeter
    MegaOhms
    MegaOhmsCentimeter
    MicrogramsPerCubicMeter
    MicrogramsPerCubicFeet
  End Enum ' UnitTypeID
End Namespace
