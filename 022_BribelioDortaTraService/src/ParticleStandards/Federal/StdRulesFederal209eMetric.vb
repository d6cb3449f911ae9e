' Provides clean-room classification rules for metric M-classes. It combines a fixed limit table,
' built once per type, with a fallback formula 10^class × (0.5/size)^2.2 for any class and size
' pair the table lacks, and adds the sampling rules callers apply around those limits.
' ConcentrationLimit is the hub: MinSampleVolume reads it through the default indexer, and
' Classify runs its formula backwards to turn a measured concentration into a label such as
' "M3.5". Class labels are read by dropping a leading "M" and parsing the rest as a number, and
' ConcentrationLimit and MinLocations both repeat that step.
Namespace ParticleStandards.Federal
Public Class StdRulesFederal209eMetric
    Inherits StdRules

    ''' <summary>
    ''' A fixed label returned as-is, while StandardName below comes from the shared Strings
    ''' resources.
    ''' </summary>
    Public Overrides ReadOnly Property StandardTypeString As String
        Get
            Return "Federal Standard 209E (m)"
        End Get
    End Property

    Public Overrides ReadOnly Property StandardName() As String
        Get
            Return Global.DortaTra.Core.Strings.ParticleStandardTypeFederal209E_Metric
        End Get
    End Property

    Public Overrides ReadOnly Property RoomStatusHeaderName() As String
        Get
            Return Global.DortaTra.Core.Strings.ParticleStandardRoomStatus
        End Get
    End Property

#Region "ClassificationLimits"
    ''' <summary>
    ''' Exposes the shared table filled in the Shared Sub New below, so every instance returns the
    ''' same object.
    ''' </summary>
    Public Overrides ReadOnly Property ConcentrationLimitTable() As ConcentrationLimitTable
        Get
            Return s_tblLimits
        End Get
    End Property

    ''' <summary>
    ''' Looks in the table first and uses the formula, rounded to three significant digits, only
    ''' when the table yields a negative value. For example, M3 at 1.0 µm has no table row, so it
    ''' becomes 1000 × 0.5^2.2 ≈ 217.6, rounded to 218. Room status is accepted but never consulted,
    ''' and -1 means no limit could be produced.
    ''' </summary>
    Default Public Overrides ReadOnly Property ConcentrationLimit(ByVal clsLevel As ClassLevel, ByVal iRoomStatus As RoomStatus, ByVal typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType) As Double
        Get
            ' A missing class, or a data type that is not a particle count, gives -1 before any
            ' lookup.
            If (clsLevel Is Nothing) OrElse (Not typeParticleSize.IsParticleCount) Then Return -1
            Dim dSizeMicrons = typeParticleSize.ToParticleSize()
            ' Rejecting zero or negative sizes here also keeps the division in the fallback
            ' formula away from zero.
            If dSizeMicrons <= 0.0 Then Return -1

            Dim dLimit As Double = -1
            If Not s_tblLimits Is Nothing Then dLimit = s_tblLimits.GetLimit(clsLevel, typeParticleSize)
            If dLimit < 0 Then
                Try
                    Dim sClass As String = clsLevel.Type
                    ' Labels such as "M2.5" carry a prefix, and removing it lets "2.5" parse as
                    ' the class number.
                    If sClass.StartsWith("M") Then sClass = sClass.Substring(1)
                    Dim dClass As Double = Global.DortaTra.Core.ExpressConvert.StringToFloat(sClass, True)
                    ' A class that parses to zero or less leaves dLimit at -1.
                    If (dClass > 0) And (dSizeMicrons > 0) Then
                        dLimit = (10 ^ dClass) * ((0.5 / dSizeMicrons) ^ 2.2)
                        dLimit = Math.RoundSignificantDigits(dLimit, 3)
                    End If
                Catch ex As Exception
                    ' Any exception while parsing or computing is logged and swallowed, so the
                    ' caller still gets a number, which is -1 if the failure came before the
                    ' formula assigned a value.
                    Logging.DiagnosticServices.Log(ex)
                End Try
            End If
            Return dLimit
        End Get
    End Property
    ''' <summary>
    ''' Shared by all instances, this table is filled once by the Shared Sub New the first time the
    ''' type is used, with limits in particles per cubic meter keyed by class and particle size.
    ''' </summary>
    Private Shared s_tblLimits As ConcentrationLimitTable = New ConcentrationLimitTable
    ''' <summary>
    ''' Rows exist only for the pairs listed: 0.1 µm covers M1.5 to M3, 0.2 and 0.3 µm cover M1.5 to
    ''' M4, 0.5 µm covers M1.5 to M7, and 5.0 µm covers M4.5 to M7. Any other pair is left to the
    ''' formula in ConcentrationLimit, and where a row exists its value takes precedence over the
    ''' formula.
    ''' </summary>
    Shared Sub New()
        If Not s_tblLimits Is Nothing Then
            s_tblLimits.Units = Global.DortaTra.DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

            Dim typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.1)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM1_5, typeParticleSize, 1240)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2, typeParticleSize, 3500)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2_5, typeParticleSize, 12400)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM3, typeParticleSize, 35000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.2)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM1_5, typeParticleSize, 265)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2, typeParticleSize, 757)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2_5, typeParticleSize, 2650)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM3, typeParticleSize, 7570)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM3_5, typeParticleSize, 26500)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM4, typeParticleSize, 75700)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.3)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM1_5, typeParticleSize, 106)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2, typeParticleSize, 309)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2_5, typeParticleSize, 1060)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM3, typeParticleSize, 3090)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM3_5, typeParticleSize, 10600)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM4, typeParticleSize, 30900)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM1_5, typeParticleSize, 35.3)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2, typeParticleSize, 100)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM2_5, typeParticleSize, 353)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM3, typeParticleSize, 1000)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM3_5, typeParticleSize, 3530)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM4, typeParticleSize, 10000)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM4_5, typeParticleSize, 35300)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM5, typeParticleSize, 100000)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM5_5, typeParticleSize, 353000)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM6, typeParticleSize, 1000000)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM6_5, typeParticleSize, 3530000)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM7, typeParticleSize, 10000000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM4_5, typeParticleSize, 247)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM5, typeParticleSize, 618)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM5_5, typeParticleSize, 2470)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM6, typeParticleSize, 6180)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM6_5, typeParticleSize, 24700)
            s_tblLimits.Add(ClassLevelFederal209eMetric.ClassM7, typeParticleSize, 61800)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Computes area × 64 / √(10^class) and rounds it up. For area 100 and class M3 that is 6400 /
    ''' 31.62 ≈ 202.4, giving 203. With unidirectional flow the value is capped at area / 2.32 ≈
    ''' 43.1, giving 44. A missing class, or one that does not parse to a positive number, leaves
    ''' dClass at 0 and skips the formula.
    ''' </summary>
    Public Overrides ReadOnly Property MinLocations(ByVal clsLevel As ClassLevel, iRoomAirFlow As RoomAirFlow, ByVal dRoomArea As Double) As Integer
        Get
            Dim sClass As String
            Dim dClass As Double = 0
            If Not clsLevel Is Nothing Then
                If clsLevel.Type.StartsWith("M") Then
                    sClass = clsLevel.Type.Substring(1)
                Else
                    sClass = clsLevel.Type
                End If
                dClass = Global.DortaTra.Core.ExpressConvert.StringToFloat(sClass, True)
            End If

            Dim dMinimum As Double = 0
            If dClass > 0 Then
                dMinimum = dRoomArea * 64.0 / System.Math.Sqrt((10 ^ dClass))

                If (iRoomAirFlow = RoomAirFlow.Unidirectional) Then
                    If dMinimum > (dRoomArea / 2.32) Then dMinimum = dRoomArea / 2.32
                End If
            End If
            Dim i = CInt(Math.RoundUp(dMinimum - 0.001))  'eg. 3.0000000001 should still round to 3
            ' Small rooms or high class numbers can drive the result to 0 or 1, and this raises it
            ' to 2.
            If i < 2 Then i = 2
            Return i
        End Get
    End Property

    ''' <summary>
    ''' Takes whatever the base class requires and raises it to at least 5 samples.
    ''' </summary>
    Public Overrides ReadOnly Property MinRoomSamples(clsLevel As ClassLevel, iRoomAirFlow As RoomAirFlow, dRoomArea As Double, iSampledLocations As Integer) As Integer
        Get
            Return System.Math.Max(MyBase.MinRoomSamples(clsLevel, iRoomAirFlow, dRoomArea, iSampledLocations), 5)
        End Get
    End Property

    ''' <summary>
    ''' Gives the air volume expected to hold 20 particles at the class limit. The per-cubic-meter
    ''' limit is converted with UnitsScale.M3_To_Ft3 and then divided into 20, so a lower limit
    ''' means a longer sample. Any limit at or below 0.001, including the -1 returned for an unknown
    ''' class or size, is treated as 0.001 and yields 20000. The result never drops below 0.1.
    ''' </summary>
    Public Overrides ReadOnly Property MinSampleVolume(ByVal clsLevel As ClassLevel, ByVal iRoomStatus As RoomStatus, ByVal typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType) As Double
        Get
            Dim dConcentration = Me(clsLevel, iRoomStatus, typeParticleSize) 'Units are particles per cubic meter

            dConcentration = dConcentration / Global.DortaTra.DataStructures.DataSets.UnitsScale.M3_To_Ft3
            'Sample size for each location is not less than the reciprocal of the critaria times 0.35, but not less 
            'than 100 liters, but the sample size may need to be increased if acceptable counting occurs
            'Air sample volume must be adequate to permit statistically valid counting, and not less than 1 cubic
            '  foot (28 liters per location

            If dConcentration < 0.001 Then dConcentration = 0.001
            Dim dVolume = (20 / dConcentration) 'the air volume to sample so that you expect 20 hits
            If dVolume < 0.1 Then dVolume = 0.1
            Return dVolume 'in units of ft^3, as the reports compare it
        End Get
    End Property

    Public Overrides ReadOnly Property SampleVolumeUnits() As Global.DortaTra.DataStructures.DataSets.Units
        Get
            Return Global.DortaTra.DataStructures.DataSets.UnitTypes.MetersCubed
        End Get
    End Property

    ''' <summary>
    ''' Gives a factor only for 2 through 9 locations, and the factor shrinks as the count grows.
    ''' Any other count, including 1 or 10 and above, returns 0.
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

    ''' <summary>
    ''' Inverts the limit formula: dividing the concentration by (0.5/size)^2.2 leaves 10^class,
    ''' whose base-10 log is rounded up to the next 0.5. For 1500 counts at 0.5 µm the ratio is 1500
    ''' and its log is 3.18, so the result is M3.5. Room status is not used.
    ''' </summary>
    Public Overrides Function Classify(iRoomStatus As Bribelio.DortaTra.Service.ParticleStandards.RoomStatus,
                                       typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType,
                                       dConcentration As Double) As Bribelio.DortaTra.Service.ParticleStandards.ClassLevel

        ' Anything other than a particle-count type, or a size that is not positive, cannot be
        ' classified.
        If Not typeParticleSize.IsParticleCount() Then Return ClassLevel.CannotClassify

        Dim dParticleSize As Double = typeParticleSize.ToParticleSize()
        If dParticleSize <= 0 Then Return ClassLevel.CannotClassify

        Dim dClass = dConcentration / ((0.5 / dParticleSize) ^ 2.2)
        ' A ratio of 10 or less, including zero concentration, becomes class 1 instead of its log.
        ' This also keeps log10 away from zero and negatives.
        If dClass <= 10 Then
            dClass = 1
        Else
            dClass = System.Math.Log10(dClass)
        End If
        ' Subtracting 0.0001 first means a log that sits on a step, or a hair above it such as
        ' 3.00000001, stays at 3.0 instead of moving up to 3.5.
        dClass = Math.RoundUpToIncrement(dClass - 0.0001, 0.5)    'round up to nearest 0.5

        ' Ratios above 10^7 have no label. No lower bound is needed, because small ratios were
        ' already forced to 1.
        If dClass > 7 Then
            Return ClassLevel.OutOfRange
        End If

        ' The label is "M" plus a US-style number with one decimal place, so 3.5 becomes "M3.5"
        ' and 1 becomes "M1.0".
        Return New ClassLevelFederal209eMetric("M" & Global.DortaTra.Core.ExpressConvert.FloatToUsaNumericString(dClass, "0.0"))
    End Function

End Class
End Namespace
