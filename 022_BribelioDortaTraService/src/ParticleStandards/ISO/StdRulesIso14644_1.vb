' Provides clean-room classification rules whose class numbers carry no prefix, with limits
' computed from 10^class × (0.1/size)^2.08. ConcentrationLimit always uses that formula. The
' shared table built in the Shared Sub New is only handed out through ConcentrationLimitTable, for
' callers that want the listed values. MinSampleVolume reads the limit through the default
' indexer, and Classify inverts the same formula to turn a measured concentration into a class
' string such as "4.5".
Namespace ParticleStandards.ISO
''' <summary>
''' Iso14644-1 standard
''' </summary>
Public Class StdRulesIso14644_1
    Inherits StdRules

    Public Overrides ReadOnly Property StandardTypeString As String
        Get
            Return "ISO 14644-1"
        End Get
    End Property

    Public Overrides ReadOnly Property StandardName() As String
        Get
            Return Global.DortaTra.Core.Strings.ParticleStandardTypeIso14644_1
        End Get
    End Property

    Public Overrides ReadOnly Property RoomStatusHeaderName() As String
        Get
            Return Global.DortaTra.Core.Strings.ParticleStandardRoomState
        End Get
    End Property

#Region "ClassificationLimits"
    Public Overrides ReadOnly Property ConcentrationLimitTable() As ConcentrationLimitTable
        Get
            Return s_tblLimits
        End Get
    End Property

    ''' <summary>
    ''' Computes the limit directly and never consults the table. For class 5 at 0.5 µm, 10^5 ×
    ''' 0.2^2.08 ≈ 3518, which is rounded to three significant digits as 3520 and then to a whole
    ''' number. The property returns -1 for a missing class, a non-count type, a size that is not
    ''' positive or a class that parses to zero or less. Room status is ignored.
    ''' </summary>
    Default Public Overrides ReadOnly Property ConcentrationLimit(ByVal clsLevel As ClassLevel, ByVal iRoomStatus As RoomStatus, ByVal typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType) As Double
        Get
            If (clsLevel Is Nothing) OrElse (Not typeParticleSize.IsParticleCount) Then Return -1
            Dim dSizeMicrons = typeParticleSize.ToParticleSize()
            If dSizeMicrons <= 0.0 Then Return -1

            ' The class label is parsed as it stands, because it has no prefix to strip.
            Dim dClass As Double = Global.DortaTra.Core.ExpressConvert.StringToFloat(clsLevel.Type, True)
            If dClass <= 0 Then Return -1

            Dim dLimit As Double = (10 ^ dClass) * ((0.1 / dSizeMicrons) ^ 2.08)
            ' The final rounding to whole particles can turn very small limits into 0. For
            ' example, class 2 at 5.0 µm gives 100 × 0.02^2.08 ≈ 0.03, which rounds to 0.
            Return Math.Round(Math.RoundSignificantDigits(dLimit, 3))
        End Get
    End Property
    ''' <summary>
    ''' Shared by all instances and filled once by the Shared Sub New, with values in particles per
    ''' cubic meter.
    ''' </summary>
    Private Shared s_tblLimits As ConcentrationLimitTable = New ConcentrationLimitTable
    ''' <summary>
    ''' Sizes cover different class ranges: 0.1 to 0.3 µm list classes 2 to 6, 0.5 µm lists 2 to 9,
    ''' 1.0 µm lists 3 to 9, and 5.0 µm lists 5 to 9.
    ''' </summary>
    Shared Sub New()
        If Not s_tblLimits Is Nothing Then
            s_tblLimits.Units = Global.DortaTra.DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

            Dim typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType
            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.1)
            s_tblLimits.Add(ClassLevelIso14644_1.Class2, typeParticleSize, 100)
            s_tblLimits.Add(ClassLevelIso14644_1.Class3, typeParticleSize, 1000)
            s_tblLimits.Add(ClassLevelIso14644_1.Class4, typeParticleSize, 10000)
            s_tblLimits.Add(ClassLevelIso14644_1.Class5, typeParticleSize, 100000)
            s_tblLimits.Add(ClassLevelIso14644_1.Class6, typeParticleSize, 1000000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.2)
            s_tblLimits.Add(ClassLevelIso14644_1.Class2, typeParticleSize, 24)
            s_tblLimits.Add(ClassLevelIso14644_1.Class3, typeParticleSize, 237)
            s_tblLimits.Add(ClassLevelIso14644_1.Class4, typeParticleSize, 2370)
            s_tblLimits.Add(ClassLevelIso14644_1.Class5, typeParticleSize, 23700)
            s_tblLimits.Add(ClassLevelIso14644_1.Class6, typeParticleSize, 237000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.3)
            s_tblLimits.Add(ClassLevelIso14644_1.Class2, typeParticleSize, 10)
            s_tblLimits.Add(ClassLevelIso14644_1.Class3, typeParticleSize, 102)
            s_tblLimits.Add(ClassLevelIso14644_1.Class4, typeParticleSize, 1020)
            s_tblLimits.Add(ClassLevelIso14644_1.Class5, typeParticleSize, 10200)
            s_tblLimits.Add(ClassLevelIso14644_1.Class6, typeParticleSize, 102000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
            s_tblLimits.Add(ClassLevelIso14644_1.Class2, typeParticleSize, 4)
            s_tblLimits.Add(ClassLevelIso14644_1.Class3, typeParticleSize, 35)
            s_tblLimits.Add(ClassLevelIso14644_1.Class4, typeParticleSize, 352)
            s_tblLimits.Add(ClassLevelIso14644_1.Class5, typeParticleSize, 3520)
            s_tblLimits.Add(ClassLevelIso14644_1.Class6, typeParticleSize, 35200)
            s_tblLimits.Add(ClassLevelIso14644_1.Class7, typeParticleSize, 352000)
            s_tblLimits.Add(ClassLevelIso14644_1.Class8, typeParticleSize, 3520000)
            s_tblLimits.Add(ClassLevelIso14644_1.Class9, typeParticleSize, 35200000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(1.0)
            s_tblLimits.Add(ClassLevelIso14644_1.Class3, typeParticleSize, 8)
            s_tblLimits.Add(ClassLevelIso14644_1.Class4, typeParticleSize, 83)
            s_tblLimits.Add(ClassLevelIso14644_1.Class5, typeParticleSize, 832)
            s_tblLimits.Add(ClassLevelIso14644_1.Class6, typeParticleSize, 8320)
            s_tblLimits.Add(ClassLevelIso14644_1.Class7, typeParticleSize, 83200)
            s_tblLimits.Add(ClassLevelIso14644_1.Class8, typeParticleSize, 832000)
            s_tblLimits.Add(ClassLevelIso14644_1.Class9, typeParticleSize, 8320000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
            s_tblLimits.Add(ClassLevelIso14644_1.Class5, typeParticleSize, 29)
            s_tblLimits.Add(ClassLevelIso14644_1.Class6, typeParticleSize, 293)
            s_tblLimits.Add(ClassLevelIso14644_1.Class7, typeParticleSize, 2930)
            s_tblLimits.Add(ClassLevelIso14644_1.Class8, typeParticleSize, 29300)
            s_tblLimits.Add(ClassLevelIso14644_1.Class9, typeParticleSize, 293000)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Area 30 gives √30 ≈ 5.48, rounded up to 6, and area 0 gives the floor of 1. Class and air
    ''' flow are ignored.
    ''' </summary>
    Public Overrides ReadOnly Property MinLocations(ByVal clsLevel As ClassLevel, iRoomAirFlow As RoomAirFlow, ByVal dRoomArea As Double) As Integer
        Get
            'Rule 1a:
            'N = sqrt(area) rounded up. 

            Return System.Math.Max(CInt(Math.RoundUp(System.Math.Sqrt(dRoomArea) - 0.001)), 1)   'eg. 1.000000000001 should still round to 1
        End Get
    End Property

    ''' <summary>
    ''' Class, air flow and area are not consulted. Only the sampled-location count decides the
    ''' result, and a count of one or zero falls to 3.
    ''' </summary>
    Public Overrides ReadOnly Property MinRoomSamples(clsLevel As ClassLevel, iRoomAirFlow As RoomAirFlow, dRoomArea As Double, iSampledLocations As Integer) As Integer
        Get
            'Rule1
            'For the Clean Room (mode 1) S = 3.  For Clean Zone (mode 2), S=2.
            'Therefore, S = 3 for all cases
            If iSampledLocations > 1 Then
                Return iSampledLocations
            Else
                Return 3
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gives the volume expected to hold 20 particles. The limit is floored at 1 per m³, 20 / limit
    ''' is turned into liters (× 1000), raised to at least 2 L, rounded to three decimals and
    ''' converted to cubic feet with UnitsScale.L_To_Ft3. Class 5 at 0.5 µm gives 20 / 3520 × 1000 ≈
    ''' 5.682 L. Class 9 at 0.5 µm would need far less than 2 L, so the 2 L floor applies. A -1 or 0
    ''' limit is floored to 1, giving 20000 L.
    ''' </summary>
    Public Overrides ReadOnly Property MinSampleVolume(ByVal clsLevel As ClassLevel, ByVal iRoomStatus As RoomStatus, ByVal typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType) As Double
        Get
            Dim dConcentration = Me(clsLevel, iRoomStatus, typeParticleSize) 'Units are particles per cubic meter

            'Sample size for each location is not less than the reciprocal of the critaria times 0.35, but not less 
            'than 100 liters,  for a type A test, but the sample size may need to be increased if acceptable counting 
            'occurs
            'Air sample volume must be adequate to permit statistically valid counting, and not less than 1 cubic
            'foot (28 liters) per location

            If dConcentration < 1.0 Then dConcentration = 1.0
            Dim dVolume_L = Math.RoundToDecimalPlace(System.Math.Max((20 / dConcentration * 1000), 2), 3)  'the liters of air needed to sample so that you expect 20 hits
            Return dVolume_L * Global.DortaTra.DataStructures.DataSets.UnitsScale.L_To_Ft3
        End Get
    End Property

    ''' <summary>
    ''' A fixed value, independent of class or room.
    ''' </summary>
    Public Overrides ReadOnly Property MinSampleTime() As Integer
        Get
            Return 1 * 60
        End Get
    End Property

    ''' <summary>
    ''' Gives factors at one decimal place for 2 to 9 locations, and any other count returns 0.
    ''' </summary>
    Public Overrides ReadOnly Property UclFactor(ByVal iLocationCount As Integer) As Double
        Get
            Select Case iLocationCount
                Case 2 : Return 6.3
                Case 3 : Return 2.9
                Case 4 : Return 2.4
                Case 5 : Return 2.1
                Case 6 : Return 2.0
                Case 7 : Return 1.9
                Case 8 : Return 1.9
                Case 9 : Return 1.9
                Case Else : Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Inverts the limit formula: the concentration divided by (0.1/size)^2.08 is 10^class, and its
    ''' log is rounded up to the next 0.1. For 1000 counts at 0.5 µm the ratio is about 28400 and
    ''' its log is 4.45, so the class string is "4.5". Room status is not used.
    ''' </summary>
    Public Overrides Function Classify(iRoomStatus As Bribelio.DortaTra.Service.ParticleStandards.RoomStatus,
                                       typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType,
                                       dConcentration As Double) As Bribelio.DortaTra.Service.ParticleStandards.ClassLevel
        If Not typeParticleSize.IsParticleCount() Then Return ClassLevel.CannotClassify

        Dim dParticleSize As Double = typeParticleSize.ToParticleSize()
        If dParticleSize <= 0 Then Return ClassLevel.CannotClassify

        Dim dClass = dConcentration / ((0.1 / dParticleSize) ^ 2.08)
        ' A ratio of 10 or less, including zero concentration, becomes class 1 instead of its log.
        If dClass <= 10 Then
            ' Setting 1 here means the Log10 below only ever sees ratios above 10.
            dClass = 1
        Else
            dClass = System.Math.Log10(dClass)
        End If
        ' The 0.0001 nudge keeps a log that sits on a step, or a hair above it, from rising to the
        ' next tenth.
        dClass = Math.RoundUpToIncrement(dClass - 0.0001, 0.1)    'round up to nearest 0.1

        ' Ratios above 10^9 have no class label.
        If dClass > 9 Then
            Return ClassLevel.OutOfRange
        End If

        ' The class string has one decimal and no prefix, for example "4.5" or "1.0".
        Return New ClassLevelIso14644_1(dClass.ToString("0.0"))
    End Function

End Class
End Namespace
