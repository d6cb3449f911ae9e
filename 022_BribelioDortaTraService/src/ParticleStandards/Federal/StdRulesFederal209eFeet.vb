' Supplies the 209E rules in feet: limits, sampling plans and classification for particle counts
' per cubic foot. A shared table, built once per type, holds the published maximum counts.
' ConcentrationLimit reads that table and, when a class and size are not listed, falls back to a
' size-scaled class number. MinSampleVolume is built on ConcentrationLimit, MinRoomSamples relies
' on the base class calling this class's MinLocations, and Classify runs the size scaling
' backwards to pick a decade class. Apart from the shared table, every value is worked out per
' call.
Imports DortaTra
Imports DortaTra.Core

Namespace ParticleStandards.Federal
    Public Class StdRulesFederal209eFeet
        Inherits StdRules

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Runs once before the type is first used, so every instance shares one table; each Add
        ''' pairs a class, a particle size and the maximum count per cubic foot.
        ''' </summary>
        Shared Sub New()
            s_tblLimits = New ConcentrationLimitTable()

            If s_tblLimits Is Nothing = False Then
                s_tblLimits.Units = DataStructures.DataSets.UnitTypes.ParticlesPerCubicFoot

                'Add particle count values from the standard. The value is
                'the maximum particle count allowed for the class level and size specified.

                Dim typeParticleSize As DataStructures.DataSets.DataType

                ' Only sizes 0.1, 0.2, 0.3, 0.5 and 5 are listed, and not every class appears at
                ' each size; any other pair falls through to the formula in ConcentrationLimit.
                typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.1)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class10, typeParticleSize, 350)

                typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.2)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class10, typeParticleSize, 75)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class100, typeParticleSize, 750)

                typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.3)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class10, typeParticleSize, 30)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class100, typeParticleSize, 300)

                typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class10, typeParticleSize, 10)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class100, typeParticleSize, 100)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class1000, typeParticleSize, 1000)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class10000, typeParticleSize, 10000)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class100000, typeParticleSize, 100000)

                typeParticleSize = DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class1000, typeParticleSize, 7)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class10000, typeParticleSize, 70)
                s_tblLimits.Add(ClassLevelFederal209eFeet.Class100000, typeParticleSize, 700)
            End If
        End Sub

        ''' <summary>
        ''' StdRulesCollection stores the rules under this string and StdRules.Equals compares it,
        ''' so changing it changes how the standard is found and matched.
        ''' </summary>
        Public Overrides ReadOnly Property StandardTypeString As String
            Get
                Return "Federal Standard 209E (ft)"
            End Get
        End Property

        Public Overrides ReadOnly Property StandardName As String
            Get
                Return Strings.ParticleStandardTypeFederal209E_Feet
            End Get
        End Property

        Public Overrides ReadOnly Property RoomStatusHeaderName() As String
            Get
                Return Strings.ParticleStandardRoomStatus
            End Get
        End Property


        ''' <summary>
        ''' Overrides the base default of True, matching the cubic-foot units below.
        ''' </summary>
        Public Overrides Function IsMetric() As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property ConcentrationLimitTable() As ConcentrationLimitTable
            Get
                Return s_tblLimits
            End Get
        End Property
        Shared ReadOnly s_tblLimits As ConcentrationLimitTable

        ''' <summary>
        ''' Room status is not used, so the limit depends only on class and particle size. A missing
        ''' class, a data type that is not a particle count, or a size of zero or less returns -1.
        ''' </summary>
        Default Public Overrides ReadOnly Property ConcentrationLimit(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomStatus As RoomStatus,
                ByVal typeParticleSize As DataStructures.DataSets.DataType) _
                As Double
            Get
                Dim dSize As Double

                If clsLevel Is Nothing = True OrElse typeParticleSize.IsParticleCount = False Then
                    Return -1
                End If

                dSize = typeParticleSize.ToParticleSize()
                If dSize <= 0 Then Return -1

                Dim dConcentration As Double = -1

                If s_tblLimits Is Nothing = False Then
                    dConcentration = s_tblLimits.GetLimit(clsLevel, typeParticleSize)
                End If

                ' Used when the table gives a negative value: the number parsed from the class's
                ' Type string is scaled by size. Class 100 at 1.0 gives 100 × 0.5^2.2 = 100 ×
                ' 0.2176 = 21.76, kept to 3 significant digits as 21.8. At size 5 the table lists
                ' only class 1000 and up, so class 100 gives 100 × 0.1^2.2 ≈ 0.631. A parsed
                ' number of 0 or less leaves -1.
                If dConcentration < 0 AndAlso dSize > 0 Then
                    Dim dClassLevel As Double

                    dClassLevel = ExpressConvert.StringToFloat(clsLevel.Type, True)

                    If dClassLevel > 0 Then
                        'Particles greater than 0.5 microns
                        '   C(as stated in standard)/ML =
                        '   C(max # of particles/cubic ft)/ML * (0.5/Sm)**2.2
                        dClassLevel *= (0.5 / dSize) ^ 2.2

                        dConcentration = Math.RoundSignificantDigits(dClassLevel, 3)
                    End If
                End If

                Return dConcentration
            End Get
        End Property

        ''' <summary>
        ''' The area arrives in square metres and is converted with UnitsScale.M2_To_Ft2, then
        ''' divided by the square root of the class number. A missing class, or a number below 1,
        ''' counts as 1. For 1000 ft² this gives 1000 / 100 = 10 locations at class 10000 and 100
        ''' locations at class 100.
        ''' </summary>
        Public Overrides ReadOnly Property MinLocations(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomAirFlow As RoomAirFlow,
                ByVal dRoomArea As Double) _
                As Integer
            Get
                Dim dArea As Double
                Dim dClassLevel As Double
                Dim dLocations As Double

                dArea = dRoomArea * DataStructures.DataSets.UnitsScale.M2_To_Ft2  'square feet in 1 square meter 

                dClassLevel = 0
                If clsLevel Is Nothing = False Then
                    dClassLevel = ExpressConvert.StringToFloat(clsLevel.Type, True)
                End If
                If dClassLevel < 1 Then dClassLevel = 1

                dLocations = dArea / System.Math.Sqrt(dClassLevel)

                ' Unidirectional rooms are capped at one location per 25 ft², so 1000 ft² at class
                ' 100 drops from 100 locations to 40.
                If iRoomAirFlow = RoomAirFlow.Unidirectional _
                        AndAlso dLocations > dArea / 25 Then
                    dLocations = dArea / 25
                End If

                Dim iLocations As Integer

                ' The 0.001 is taken off before rounding up so that a whole number carrying
                ' floating-point noise does not gain a location; the result is then raised to at
                ' least 2.
                iLocations = Math.RoundUp(dLocations - 0.001)
                If iLocations < 2 Then iLocations = 2

                Return iLocations
            End Get
        End Property

        ''' <summary>
        ''' The base multiplies MinLocations by MinLocationSamples, which this class leaves at 1, so
        ''' the result is the location count raised to at least 5: two locations still need five
        ''' samples.
        ''' </summary>
        Public Overrides ReadOnly Property MinRoomSamples(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomAirFlow As RoomAirFlow,
                ByVal dRoomArea As Double,
                ByVal iSampledLocations As Integer) _
                As Integer
            Get
                Dim iSamples As Integer

                iSamples = MyBase.MinRoomSamples(
                        clsLevel,
                        iRoomAirFlow,
                        dRoomArea,
                        iSampledLocations)

                Return System.Math.Max(iSamples, 5)
            End Get
        End Property

        ''' <summary>
        ''' Returns the volume in cubic feet that holds 20 particles at the limit. Class 100 at 0.5
        ''' has a limit of 100, giving 0.2 ft³; class 100000 at 0.5 gives 0.0002, which is raised to
        ''' the 0.1 floor. A -1 limit is lifted to 0.001, so an unknown limit asks for 20000 ft³
        ''' rather than a negative volume.
        ''' </summary>
        Public Overrides ReadOnly Property MinSampleVolume(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomStatus As RoomStatus,
                ByVal typeParticleSize As DataStructures.DataSets.DataType) _
                As Double
            Get
                Dim dConcentration As Double

                dConcentration = Me.ConcentrationLimit(
                        clsLevel,
                        iRoomStatus,
                        typeParticleSize)

                If dConcentration < 0.001 Then dConcentration = 0.001   'Just in case the definition changes

                Dim dVolume As Double

                dVolume = 20 / dConcentration
                If dVolume < 0.100 Then dVolume = 0.100

                Return dVolume
            End Get
        End Property

        Public Overrides ReadOnly Property ConcentrationUnits() As DataStructures.DataSets.Units
            Get
                Return DataStructures.DataSets.UnitTypes.ParticlesPerCubicFoot
            End Get
        End Property

        Public Overrides ReadOnly Property SampleVolumeUnits() As DataStructures.DataSets.Units
            Get
                Return DataStructures.DataSets.UnitTypes.FeetCubed
            End Get
        End Property

        ''' <summary>
        ''' Factors are given only for 2 to 9 locations; 1, 10 or more, and negative counts return
        ''' 0, the same as the base default.
        ''' </summary>
        Public Overrides ReadOnly Property UclFactor(ByVal iLocationCount As Integer) As Double
            Get
                Select Case iLocationCount
                    Case 2
                        Return 6.31
                    Case 3
                        Return 2.92
                    Case 4
                        Return 2.35
                    Case 5
                        Return 2.13
                    Case 6
                        Return 2.02
                    Case 7
                        Return 1.94
                    Case 8
                        Return 1.9
                    Case 9
                        Return 1.86
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        Public Overrides Function Classify(
                ByVal iRoomStatus As RoomStatus,
                ByVal typeParticleSize As DataStructures.DataSets.DataType,
                ByVal dConcentration As Double) _
                As ClassLevel
            If typeParticleSize.IsParticleCount = False Then Return ClassLevel.CannotClassify
            Dim dParticleSize As Double = typeParticleSize.ToParticleSize()
            If dParticleSize <= 0 Then Return ClassLevel.CannotClassify

            ' Undoes the scaling used in ConcentrationLimit: the count is divided by
            ' UnitsScale.M3_To_Ft3 and then by (0.5/size)^2.2, giving an equivalent count at 0.5
            ' to compare with class numbers.
            Dim dClassLevel As Double = dConcentration / DataStructures.DataSets.UnitsScale.M3_To_Ft3

            'Particles greater than 0.5 microns
            '   C(as stated in standard)/ML * (Sm/0.5)**2.2 =
            '   C(measured # of particles/cubic ft)/ML
            dClassLevel /= (0.5 / dParticleSize) ^ 2.2

            Dim clsLevelReturn As ClassLevel = ClassLevel.CannotClassify

            'Classify
            Dim iClassLevel As Integer = 1

            ' Tries 1, 10, 100 and so on up to 100000 and takes the first value at or above the
            ' count. A count of 250 becomes class 1,000, and anything at or below 1, including
            ' zero and negatives, becomes class 1. Counts above 100000 are OutOfRange. The class
            ' is built from the number formatted with thousands separators.
            Do
                If dClassLevel <= iClassLevel Then
                    dClassLevel = iClassLevel
                    clsLevelReturn = New ClassLevelFederal209eFeet(ExpressConvert.FloatToUsaNumericString(dClassLevel, "#,###,###,###"))
                    Exit Do
                End If

                If iClassLevel >= 100000 Then
                    clsLevelReturn = ClassLevel.OutOfRange
                    Exit Do
                End If

                iClassLevel = iClassLevel * 10
            Loop

            Return clsLevelReturn
        End Function
    End Class
End Namespace
