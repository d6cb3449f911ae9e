Imports DortaTra.Core

Namespace DataSets
''' <summary>
''' Multiplicative factors for unit conversion, keyed by an ordered (from, to) pair. Each value is
''' rounded on its own, so a factor and its reverse are not exact reciprocals: mmH2O_To_Bar *
''' Bar_To_mmH2O = 0.0000981 * 10197.16 ≈ 1.0003.
''' </summary>
Public Class UnitsScale
    'Time

    Public Const Sec_To_Min As Double = 1 / 60
    ''' <summary>
    ''' 1/3600 is a constant expression, so it is worked out once when the code is built; 7200
    ''' seconds times this factor gives 2 hours.
    ''' </summary>
    Public Const Sec_To_Hour As Double = 1 / 3600
    Public Const Min_To_Sec As Double = 60
    Public Const Min_To_Hour As Double = 1 / 60
    Public Const Hour_To_Sec As Double = 3600
    Public Const Hour_To_Min As Double = 60

    'Temperature

    Public Const F_To_C As Double = 0.5555555556
    ''' <summary>
    ''' A rounded decimal of 5/9, while C_To_F and K_To_F are the exact 9/5, so a
    ''' Fahrenheit-to-Celsius-to-Fahrenheit round trip multiplies by 0.5555555556 * 1.8 =
    ''' 1.00000000008 rather than exactly 1.
    ''' </summary>
    Public Const F_To_K As Double = 0.5555555556
    Public Const C_To_F As Double = 9 / 5
    ''' <summary>
    ''' Each entry is a single multiplier, so Celsius-to-Kelvin and Kelvin-to-Celsius scale a value
    ''' by 1: a reading of 20 stays 20, and no 273.15 is added or removed here.
    ''' </summary>
    Public Const C_To_K As Double = 1
    Public Const K_To_F As Double = 9 / 5
    Public Const K_To_C As Double = 1

    'Distance

    Public Const Ft_To_M As Double = 0.3048
    ''' <summary>
    ''' Rounded to five decimals, so Ft_To_M * M_To_Ft = 0.3048 * 3.28083 ≈ 0.999997 rather than 1.
    ''' </summary>
    Public Const M_To_Ft As Double = 3.28083

    ''' <summary>
    ''' 0.3048 squared gives 0.09290304.
    ''' </summary>
    Public Const Ft2_To_M2 As Double = 0.09290304
    ''' <summary>
    ''' Close to 1 / 0.09290304 = 10.7639104, kept to eight decimals.
    ''' </summary>
    Public Const M2_To_Ft2 As Double = 10.76391042

    ''' <summary>
    ''' 0.3048 cubed is 0.028316846592, written here to eleven decimals; Ft3_To_L on the next line
    ''' is the same digits times 1000.
    ''' </summary>
    Public Const Ft3_To_M3 As Double = 0.02831684659
    Public Const Ft3_To_L As Double = 28.31684659
    ''' <summary>
    ''' About 1 / 0.02831684659 = 35.3146667; L_To_Ft3 below is this value divided by 1000.
    ''' </summary>
    Public Const M3_To_Ft3 As Double = 35.31466672
    ''' <summary>
    ''' M3_To_L and L_To_M3 also serve as plain 1000 and 0.001 for the milli- and kilo- prefix pairs
    ''' below, so changing them changes those entries too.
    ''' </summary>
    Public Const M3_To_L As Double = 1000
    Public Const L_To_Ft3 As Double = 0.03531466672
    Public Const L_To_M3 As Double = 0.001

    'Pressure 

    Public Const InchesH2O_To_InchesHG As Double = 0.0735559
    ''' <summary>
    ''' A literal just under 25.4, so 4 inches of water gives 101.5999992 mm of water.
    ''' </summary>
    Public Const InchesH2O_To_mmH2O As Double = 25.3999998
    Public Const InchesH2O_To_mmHG As Double = 1.8683202
    Public Const InchesH2O_To_Pascals As Double = 249.0889083
    ''' <summary>
    ''' Follows from the Pascals factor above: 249.0889083 / 100000 = 0.002490889, rounded to
    ''' 0.0024909.
    ''' </summary>
    Public Const InchesH2O_To_Bar As Double = 0.0024909

    Public Const InchesHG_To_InchesH2O As Double = 13.5951002
    Public Const InchesHG_To_mmH2O As Double = 345.3155427
    Public Const InchesHG_To_mmHG As Double = 25.3999997
    Public Const InchesHG_To_Pascals As Double = 3386.3886667
    Public Const InchesHG_To_Bar As Double = 0.0338639

    ''' <summary>
    ''' Rounded to seven decimals, while mmHG_To_InchesHG keeps eleven (0.03937007874), so the water
    ''' and mercury inch/mm pairs do not use the same factor.
    ''' </summary>
    Public Const mmH2O_To_InchesH2O As Double = 0.0393701
    Public Const mmH2O_To_InchesHG As Double = 0.0028959
    Public Const mmH2O_To_mmHG As Double = 0.0735559
    ''' <summary>
    ''' Written with the same digits as standard gravity, 9.80665, and carries more precision than
    ''' the Bar-based water factors such as mmH2O_To_Bar.
    ''' </summary>
    Public Const mmH2O_To_Pascals As Double = 9.80665
    Public Const mmH2O_To_Bar As Double = 0.0000981

    Public Const mmHG_To_InchesH2O As Double = 0.5352402
    Public Const mmHG_To_InchesHG As Double = 0.03937007874
    ''' <summary>
    ''' Holds the same mercury-to-water ratio as InchesHG_To_InchesH2O but is rounded one unit
    ''' higher in the last place (…003 against …002).
    ''' </summary>
    Public Const mmHG_To_mmH2O As Double = 13.5951003
    Public Const mmHG_To_Pascals As Double = 133.32239
    Public Const mmHG_To_Bar As Double = 0.0013332

    Public Const Pascals_To_InchesH2O As Double = 0.0040146
    Public Const Pascals_To_InchesHG As Double = 0.0002953
    Public Const Pascals_To_mmH2O As Double = 0.1019716
    Public Const Pascals_To_mmHG As Double = 0.0075006
    ''' <summary>
    ''' Pascals_To_Bar and Bar_To_Pascals are written as 0.00001 and 100000, unlike the other
    ''' rounded pressure pairs; every Kilopascals and Millibar entry built from them inherits that.
    ''' </summary>
    Public Const Pascals_To_Bar As Double = 0.00001

    Public Const Bar_To_InchesH2O As Double = 401.4630787
    Public Const Bar_To_InchesHG As Double = 29.5299831
    Public Const Bar_To_mmH2O As Double = 10197.1621298
    Public Const Bar_To_mmHG As Double = 750.0615613
    Public Const Bar_To_Pascals As Double = 100000


    ''' <summary>
    ''' Runs once, before the class is first used. Hashtable.Add throws ArgumentException on a
    ''' repeated key. That fails the type initializer, and every later use of this class then throws
    ''' TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        'Build the hashed collection of scale values
        m_hashScales = New Hashtable()
        ' All table entries are added inside this check, and Get and Contains each test the table
        ' for Nothing again before reading it.
        If m_hashScales IsNot Nothing Then
            'Concentration
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerCubicFoot, UnitTypes.ParticlesPerCubicMeter), 1 / Ft3_To_M3)
            ' A per-volume count converts opposite to the volume itself, so the factor is the
            ' reciprocal of the volume factor: 100 particles per ft3 times 1 / 28.31684659 gives
            ' about 3.53 per liter.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerCubicFoot, UnitTypes.ParticlesPerLiter), 1 / Ft3_To_L)
            ' Evaluated left to right: (1 / 28.31684659) * 1 / 1000 ≈ 0.0000353.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerCubicFoot, UnitTypes.ParticlesPerMilliliter), 1 / Ft3_To_L * 1 / 1000)

            ' 1 / 35.31466672 ≈ 0.0283168, so 1000 particles per m3 becomes about 28.3 per ft3.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerCubicMeter, UnitTypes.ParticlesPerCubicFoot), 1 / M3_To_Ft3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerCubicMeter, UnitTypes.ParticlesPerLiter), L_To_M3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerCubicMeter, UnitTypes.ParticlesPerMilliliter), L_To_M3 * 1 / 1000)

            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerLiter, UnitTypes.ParticlesPerCubicFoot), 1 / L_To_Ft3)
            ' One particle per liter is 1000 per m3, so the volume factor M3_To_L is used directly
            ' rather than its reciprocal.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerLiter, UnitTypes.ParticlesPerCubicMeter), M3_To_L)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerLiter, UnitTypes.ParticlesPerMilliliter), L_To_M3)

            ' 1 / 0.03531466672 ≈ 28.3168 particles per liter, then times 1000 gives about 28316.8
            ' per ft3 for each particle per milliliter.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerMilliliter, UnitTypes.ParticlesPerCubicFoot), 1 / L_To_Ft3 * 1000)
            ' 1000 * 1000 = 1,000,000 particles per m3 for each per milliliter.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerMilliliter, UnitTypes.ParticlesPerCubicMeter), M3_To_L * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.ParticlesPerMilliliter, UnitTypes.ParticlesPerLiter), M3_To_L)

            'Time
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Seconds, UnitTypes.Minutes), Sec_To_Min)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Seconds, UnitTypes.Hours), Sec_To_Hour)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Minutes, UnitTypes.Seconds), Min_To_Sec)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Minutes, UnitTypes.Hours), Min_To_Hour)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Hours, UnitTypes.Seconds), Hour_To_Sec)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Hours, UnitTypes.Minutes), Hour_To_Min)

            'Temperature
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Fahrenheit, UnitTypes.Celsius), F_To_C)
            ' Kelvin and Celsius degrees are the same size, so Fahrenheit converts to both with
            ' 5/9; only the offset differs.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Fahrenheit, UnitTypes.Kelvin), F_To_K)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Celsius, UnitTypes.Fahrenheit), C_To_F)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Celsius, UnitTypes.Kelvin), C_To_K)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kelvin, UnitTypes.Fahrenheit), K_To_F)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kelvin, UnitTypes.Celsius), K_To_C)

            'Distance
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Feet, UnitTypes.Meters), Ft_To_M)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Meters, UnitTypes.Feet), M_To_Ft)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.FeetSquared, UnitTypes.MetersSquared), Ft2_To_M2)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MetersSquared, UnitTypes.FeetSquared), M2_To_Ft2)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.FeetCubed, UnitTypes.MetersCubed), Ft3_To_M3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.FeetCubed, UnitTypes.Liters), Ft3_To_L)
            ' 28.31684659 * 1000 = 28316.84659 milliliters in a cubic foot.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.FeetCubed, UnitTypes.Milliliters), Ft3_To_L * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MetersCubed, UnitTypes.FeetCubed), M3_To_Ft3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MetersCubed, UnitTypes.Liters), M3_To_L)
            ' 1000 * 1000 = 1,000,000 milliliters in a cubic meter.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MetersCubed, UnitTypes.Milliliters), M3_To_L * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Liters, UnitTypes.FeetCubed), L_To_Ft3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Liters, UnitTypes.MetersCubed), L_To_M3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Liters, UnitTypes.Milliliters), M3_To_L)
            ' Evaluated left to right as (0.03531466672 * 1) / 1000 ≈ 0.0000353147 ft3 per
            ' milliliter.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Milliliters, UnitTypes.FeetCubed), L_To_Ft3 * 1 / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Milliliters, UnitTypes.MetersCubed), L_To_M3 * 1 / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Milliliters, UnitTypes.Liters), L_To_M3)

            'Flow
            m_hashScales.Add(New UnitsScalePair(UnitTypes.CubicFeetPerMinute, UnitTypes.CubicMetersPerMinute), Ft3_To_M3)
            ' Both sides are per minute, so each flow entry reuses the matching volume factor
            ' unchanged.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.CubicFeetPerMinute, UnitTypes.LitersPerMinute), Ft3_To_L)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.CubicFeetPerMinute, UnitTypes.MillilitersPerMinute), Ft3_To_L * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.CubicMetersPerMinute, UnitTypes.CubicFeetPerMinute), M3_To_Ft3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.CubicMetersPerMinute, UnitTypes.LitersPerMinute), M3_To_L)
            ' VB identifiers are case-insensitive, so these lower-case names are the same members
            ' as the capitalised ones nearby.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cubicMetersPerMinute, UnitTypes.millilitersPerMinute), M3_To_L * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.LitersPerMinute, UnitTypes.CubicFeetPerMinute), L_To_Ft3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.LitersPerMinute, UnitTypes.CubicMetersPerMinute), L_To_M3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.LitersPerMinute, UnitTypes.MillilitersPerMinute), M3_To_L)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MillilitersPerMinute, UnitTypes.CubicFeetPerMinute), L_To_Ft3 * 1 / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MillilitersPerMinute, UnitTypes.CubicMetersPerMinute), L_To_M3 * 1 / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MillilitersPerMinute, UnitTypes.LitersPerMinute), L_To_M3)
            ' Velocity 
            m_hashScales.Add(New UnitsScalePair(UnitTypes.FeetPerMinute, UnitTypes.MetersPerSecond), 0.00508)
            ' Equals M_To_Ft * 60 = 3.28083 * 60 = 196.8498, so 0.00508 * 196.8498 ≈ 0.999997
            ' rather than 1.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MetersPerSecond, UnitTypes.FeetPerMinute), 196.8498)

            'Pressure
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.InchesHg), InchesH2O_To_InchesHG)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.mmH2O), InchesH2O_To_mmH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.mmHg), InchesH2O_To_mmHG)
            ' With cmHg as the target, the mmHg factor is divided by 10; with cmHg as the source,
            ' it is multiplied by 10.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.cmHg), InchesH2O_To_mmHG / 10)

            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.Pascals), InchesH2O_To_Pascals)
            ' Pascal factor over 1000: 249.0889083 / 1000 ≈ 0.2491 kPa per inch of water.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.Kilopascals), InchesH2O_To_Pascals / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.Bar), InchesH2O_To_Bar)
            ' Bar factor times 1000: 0.0024909 * 1000 = 2.4909 millibar per inch of water.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesH2O, UnitTypes.Millibar), InchesH2O_To_Bar * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.InchesH2O), InchesHG_To_InchesH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.mmH2O), InchesHG_To_mmH2O)
            ' Constant names are case-insensitive too, so InchesHg_To_mmHg here and
            ' InchesHg_To_Bar below are the InchesHG_ constants declared above.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.mmHg), InchesHg_To_mmHg)
            ' 25.3999997 / 10 ≈ 2.54 cm of mercury per inch of mercury.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.cmHg), InchesHG_To_mmHG / 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.Pascals), InchesHG_To_Pascals)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.Kilopascals), InchesHG_To_Pascals / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.Bar), InchesHg_To_Bar)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.InchesHg, UnitTypes.Millibar), InchesHg_To_Bar * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.InchesH2O), mmH2O_To_InchesH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.InchesHg), mmH2O_To_InchesHG)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.mmHg), mmH2O_To_mmHG)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.cmHg), mmH2O_To_mmHG / 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.Pascals), mmH2O_To_Pascals)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.Kilopascals), mmH2O_To_Pascals / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.Bar), mmH2O_To_Bar)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmH2O, UnitTypes.Millibar), mmH2O_To_Bar * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.InchesH2O), mmHG_To_InchesH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.InchesHg), mmHG_To_InchesHG)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.mmH2O), mmHG_To_mmH2O)
            ' Literal 0.1 rather than a constant; cmHg to mmHg further down is the literal 10.0,
            ' so this pair multiplies to exactly 1.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.cmHg), 0.1)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.Pascals), mmHG_To_Pascals)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.Kilopascals), mmHG_To_Pascals / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.Bar), mmHG_To_Bar)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.mmHg, UnitTypes.Millibar), mmHG_To_Bar * 1000)
            ' Each cmHg row is the matching mmHg row times 10, e.g. 0.5352402 * 10 = 5.352402
            ' inches of water per cm of mercury.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.InchesH2O), mmHG_To_InchesH2O * 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.InchesHg), mmHG_To_InchesHG * 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.mmH2O), mmHG_To_mmH2O * 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.mmHg), 10.0)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.Pascals), mmHG_To_Pascals * 10)
            ' 133.32239 * 10 / 1000 = 1.3332239 kPa per cm of mercury.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.Kilopascals), mmHG_To_Pascals * 10 / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.Bar), mmHG_To_Bar * 10)
            ' 0.0013332 * 1000 * 10 = 13.332 millibar per cm of mercury.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.cmHg, UnitTypes.Millibar), mmHG_To_Bar * 1000 * 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.InchesH2O), Pascals_To_InchesH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.InchesHg), Pascals_To_InchesHG)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.mmH2O), Pascals_To_mmH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.mmHg), Pascals_To_mmHG)
            ' 0.0075006 / 10 = 0.00075006 cm of mercury per pascal.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.cmHg), Pascals_To_mmHG / 10)
            ' The 0.001 and 1000 for the kilo step come from the volume constants.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.Kilopascals), L_To_M3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.Bar), Pascals_To_Bar)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Pascals, UnitTypes.Millibar), Pascals_To_Bar * 1000)
            ' Each Kilopascals row is the Pascals row times 1000, e.g. 0.0040146 * 1000 = 4.0146
            ' inches of water per kPa.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.InchesH2O), Pascals_To_InchesH2O * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.InchesHg), Pascals_To_InchesHG * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.mmH2O), Pascals_To_mmH2O * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.mmHg), Pascals_To_mmHG * 1000)
            ' 0.0075006 * 1000 / 10 = 0.75006 cm of mercury per kPa.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.cmHg), Pascals_To_mmHG * 1000 / 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.Pascals), M3_To_L)
            ' 0.00001 * 1000 = 0.01 bar per kPa.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.Bar), Pascals_To_Bar * 1000)
            ' 0.00001 * 1000 * 1000 = 10 millibar per kilopascal.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Kilopascals, UnitTypes.Millibar), Pascals_To_Bar * 1000 * 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.InchesH2O), Bar_To_InchesH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.InchesHg), Bar_To_InchesHG)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.mmH2O), Bar_To_mmH2O)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.mmHg), Bar_To_mmHG)
            ' 750.0615613 / 10 ≈ 75.006 cm of mercury per bar.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.cmHg), Bar_To_mmHG / 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.Pascals), Bar_To_Pascals)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.Kilopascals), Bar_To_Pascals / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Bar, UnitTypes.Millibar), M3_To_L)
            ' Each Millibar row is the Bar row over 1000, e.g. 401.4630787 / 1000 ≈ 0.40146 inches
            ' of water per millibar.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.InchesH2O), Bar_To_InchesH2O / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.InchesHg), Bar_To_InchesHG / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.mmH2O), Bar_To_mmH2O / 1000)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.mmHg), Bar_To_mmHG / 1000)
            ' 750.0615613 / 1000 / 10 ≈ 0.0750062 cm of mercury per millibar.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.cmHg), Bar_To_mmHG / 1000 / 10)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.Pascals), Bar_To_Pascals / 1000)
            ' A literal one digit-run below 0.1 rather than a computed value, and Get returns it
            ' exactly as stored.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.Kilopascals), 0.09999999999999999)
            ' 1 millibar is 0.001 bar, taken from the volume constant L_To_M3.
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millibar, UnitTypes.Bar), L_To_M3)

            'Voltage
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Volts, UnitTypes.Millivolts), M3_To_L)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Millivolts, UnitTypes.Volts), L_To_M3)

            'Current
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Amps, UnitTypes.Milliamps), M3_To_L)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Milliamps, UnitTypes.Amps), L_To_M3)

            'Impedance
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Ohms, UnitTypes.Milliohms), M3_To_L)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.Milliohms, UnitTypes.Ohms), L_To_M3)

            'Mass Concentration
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MicrogramsPerCubicFeet, UnitTypes.MicrogramsPerCubicMeter), 1 / Ft3_To_M3)
            m_hashScales.Add(New UnitsScalePair(UnitTypes.MicrogramsPerCubicMeter, UnitTypes.MicrogramsPerCubicFeet), 1 / M3_To_Ft3)
        End If
    End Sub

    ''' <summary>
    ''' Only Shared members are used, so no instances are created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the factor to multiply a from-value by. Same-unit pairs and unsupported pairs both
    ''' give 1.0, so callers use Contains to tell them apart.
    ''' </summary>
    Overloads Shared Function [Get](unitsFrom As Units, unitsTo As Units) As Double
        ' Stays 1.0 unless a stored factor is found below.
        Dim scale As Double = 1.0
        If m_hashScales IsNot Nothing Then
            Dim pair As UnitsScalePair
            ' A new pair finds the stored key because Hashtable compares keys with
            ' UnitsScalePair.GetHashCode and Equals, which look at the two units, not at which
            ' instance holds them.
            pair = New UnitsScalePair(unitsFrom, unitsTo)
            If pair IsNot Nothing AndAlso m_hashScales.Contains(pair) Then
                ' DirectCast unboxes only a stored Double. A value boxed as any other type throws
                ' InvalidCastException here.
                scale = DirectCast(m_hashScales(pair), Double)
            End If
        End If
        ' Equal units usually have no entry and so fall through with 1.0, which leaves the value
        ' unchanged.
        Return scale
    End Function

    ''' <summary>
    ''' Returns True for identical units even with no table entry, which matches the 1.0 that Get
    ''' returns for them. The result depends on Units.Equals.
    ''' </summary>
    Overloads Shared Function Contains(unitsFrom As Units, unitsTo As Units) As Boolean
        ' Checked before the table, so a same-unit pair answers True without a lookup.
        If unitsFrom.Equals(unitsTo) Then
            Return True
        End If
        If m_hashScales Is Nothing Then
            Return False
        End If
        ' Built the same way as in Get, so Contains and Get agree on which pairs are in the table.
        Return m_hashScales.Contains(New UnitsScalePair(unitsFrom, unitsTo))
    End Function

    ''' <summary>
    ''' sub-class encapsulating the convert-from and convert-to pair
    ''' <seealso cref="T:UnitsScale"/>
    ''' </summary>
    Private Class UnitsScalePair

        ''' <summary>
        ''' The fields are ReadOnly, so this constructor is the only place either unit is set.
        ''' </summary>
        Public Sub New(unitsConvertFrom As Units, unitsConvertTo As Units)
            ConvertFrom = unitsConvertFrom
            ConvertTo = unitsConvertTo
        End Sub

        Public Overrides Function GetHashCode() As Integer
            ' XOR is symmetric, so (A, B) and (B, A) share a hash, and equal units hash to 0.
            ' Equals keeps the order apart.
            Return ConvertFrom.GetHashCode() Xor ConvertTo.GetHashCode()
        End Function

        ''' <summary>
        ''' Order matters: (from, to) equals (to, from) only when both units are the same. Assumes
        ''' pair is not Nothing; the Object overload filters that out.
        ''' </summary>
        Overloads Function Equals(pair As UnitsScalePair) As Boolean
            ' With (InchesH2O, Bar) against (Bar, InchesH2O) the hashes match under XOR, but this
            ' first check fails, so the reverse entry is never returned in place of the requested
            ' one.
            If Not ConvertFrom.Equals(pair.ConvertFrom) Then
                Return False
            End If
            If Not ConvertTo.Equals(pair.ConvertTo) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Hashtable calls this Object overload when it compares keys; the TypeOf test also rules
        ''' out Nothing and any non-pair object, returning False for them.
        ''' </summary>
        Overrides Function Equals(obj As Object) As Boolean
            If obj IsNot Nothing AndAlso TypeOf obj Is UnitsScalePair Then
                ' Resolves to the typed overload above, comparing both units in order.
                Return Equals(CType(obj, UnitsScalePair))
            End If
            Return False
        End Function

        ''' <summary>
        ''' Keys are hashed from these fields, so they must not change after insertion; ReadOnly
        ''' enforces that.
        ''' </summary>
        Public ReadOnly ConvertFrom As Units
        Public ReadOnly ConvertTo As Units
    End Class

    ''' <summary>
    ''' hashed collection of scale values keyed by unit pair
    ''' </summary>
    Private Shared m_hashScales As Hashtable

End Class
End Namespace
