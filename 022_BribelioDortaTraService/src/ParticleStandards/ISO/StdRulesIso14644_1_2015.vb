' Provides clean-room classification rules in which limits come only from a fixed table, and the
' number of sampling locations comes from an area lookup list. Both shared collections are filled
' once in the Shared Sub New: the limit table first, then PopulateMinSampleLookupTable.
' ConcentrationLimit feeds MinSampleVolume through the default indexer. Classify does not use the
' table; it still applies the formula 10^class × (0.1/size)^2.08 to turn a measured concentration
' into a class string.
Namespace ParticleStandards.ISO
''' <summary>
''' Particle Usage Requirements per ISO 14644-1:2015
''' </summary>
Public Class StdRulesIso14644_1_2015
    Inherits StdRules

    ''' <summary>
    ''' StandardTypeString and StandardName return the same resource string.
    ''' </summary>
    Public Overrides ReadOnly Property StandardTypeString As String
        Get
            Return Global.DortaTra.Core.Strings.ParticleStandardTypeIso14644_1_2015
        End Get
    End Property

    Public Overrides ReadOnly Property StandardName() As String
        Get
            Return Global.DortaTra.Core.Strings.ParticleStandardTypeIso14644_1_2015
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
    ''' Looks up the table only, with no formula fallback, and rounds the stored value to three
    ''' significant digits and then to a whole number. A missing class, a non-count type or a size
    ''' that is not positive returns -1 before the table is touched. Room status is ignored.
    ''' </summary>
    Default Public Overrides ReadOnly Property ConcentrationLimit(ByVal clsLevel As ClassLevel, ByVal iRoomStatus As RoomStatus, ByVal typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType) As Double
        Get
            If (clsLevel Is Nothing) OrElse (Not typeParticleSize.IsParticleCount) Then Return -1
            If typeParticleSize.ToParticleSize() <= 0.0 Then Return -1

            ' Pairs not in the table, such as class 2 at 0.5 µm or class 5 at 5.0 µm, return
            ' whatever GetLimit yields for a missing entry, after the same rounding.
            Return Math.Round(Math.RoundSignificantDigits(Me.ConcentrationLimitTable.GetLimit(clsLevel, typeParticleSize), 3))
        End Get
    End Property
    ''' <summary>
    ''' A shared limit table in particles per cubic meter, filled once by the Shared Sub New.
    ''' </summary>
    Private Shared s_tblLimits As ConcentrationLimitTable = New ConcentrationLimitTable
    ''' <summary>
    ''' Compared with the table in the other ISO rules, this one has no class 2 row at 0.5 µm and no
    ''' class 3 row at 1.0 µm, and its 5.0 µm rows start at class 6. The remaining values are the
    ''' same.
    ''' </summary>
    Shared Sub New()
        If Not s_tblLimits Is Nothing Then
            s_tblLimits.Units = Global.DortaTra.DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter

            Dim typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.1)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class2, typeParticleSize, 100)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class3, typeParticleSize, 1000)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class4, typeParticleSize, 10000)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class5, typeParticleSize, 100000)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class6, typeParticleSize, 1000000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.2)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class2, typeParticleSize, 24)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class3, typeParticleSize, 237)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class4, typeParticleSize, 2370)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class5, typeParticleSize, 23700)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class6, typeParticleSize, 237000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.3)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class2, typeParticleSize, 10)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class3, typeParticleSize, 102)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class4, typeParticleSize, 1020)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class5, typeParticleSize, 10200)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class6, typeParticleSize, 102000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.5)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class3, typeParticleSize, 35)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class4, typeParticleSize, 352)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class5, typeParticleSize, 3520)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class6, typeParticleSize, 35200)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class7, typeParticleSize, 352000)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class8, typeParticleSize, 3520000)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class9, typeParticleSize, 35200000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(1.0)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class4, typeParticleSize, 83)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class5, typeParticleSize, 832)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class6, typeParticleSize, 8320)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class7, typeParticleSize, 83200)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class8, typeParticleSize, 832000)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class9, typeParticleSize, 8320000)

            typeParticleSize = Global.DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(5.0)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class6, typeParticleSize, 293)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class7, typeParticleSize, 2930)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class8, typeParticleSize, 29300)
            s_tblLimits.Add(ClassLevelIso14644_1_2015.Class9, typeParticleSize, 293000)
        End If

        ' This call runs after the limit table is filled and outside the Nothing check. The lookup
        ' list is created by a shared field initializer, which runs before this body, so it
        ' already exists here. Calling this a second time would append duplicate entries.
        PopulateMinSampleLookupTable()
    End Sub
#End Region

    ''' <summary>
    ''' Holds pairs of (largest area, minimum locations) in ascending area order. MinLocations takes
    ''' the first pair whose area is at least the room area, so the keys must stay ascending.
    ''' </summary>
    Private Shared s_cleanRoomMinSampleLookupTable As New List(Of KeyValuePair(Of Integer, Integer))
    ''' <summary>
    ''' Called only from the Shared Sub New, once per type.
    ''' </summary>
    Private Shared Sub PopulateMinSampleLookupTable()
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(2, 1))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(4, 2))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(6, 3))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(8, 4))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(10, 5))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(24, 6))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(28, 7))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(32, 8))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(36, 9))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(52, 10))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(56, 11))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(64, 12))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(68, 13))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(72, 14))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(76, 15))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(104, 16))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(108, 17))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(116, 18))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(148, 19))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(156, 20))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(192, 21))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(232, 22))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(276, 23))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(352, 24))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(436, 25))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(636, 26))
        s_cleanRoomMinSampleLookupTable.Add(New KeyValuePair(Of Integer, Integer)(1000, 27))
    End Sub

    ''' <summary>
    ''' Scans in order for the first key that is not below the room area. Area 20 falls into the 24
    ''' entry and gives 6, area 24 also gives 6, and area 24.5 moves to the 28 entry and gives 7. An
    ''' area of 0 or below hits the first entry and gives 1. Class and air flow are ignored.
    ''' </summary>
    Public Overrides ReadOnly Property MinLocations(ByVal clsLevel As ClassLevel, iRoomAirFlow As RoomAirFlow, ByVal dRoomArea As Double) As Integer
        Get
            Dim iMinimum As Integer = -1
            For ndx = 0 To (s_cleanRoomMinSampleLookupTable.Count - 1)
                Dim kvpMinSampleSizes As KeyValuePair(Of Integer, Integer) = s_cleanRoomMinSampleLookupTable(ndx)
                If kvpMinSampleSizes.Key >= dRoomArea Then
                    iMinimum = kvpMinSampleSizes.Value
                    ' Pushing ndx to Count makes the For test fail after Next, so the first match
                    ' is kept instead of being overwritten by later, larger keys that also satisfy
                    ' the test.
                    ndx = s_cleanRoomMinSampleLookupTable.Count    'Kick-us out of the loop
                End If
            Next

            ' Above 1000 the count scales at 27 per 1000, rounded up, so area 1500
            ' gives 40.5 and then 41.
            If iMinimum < 0 Then iMinimum = CInt(System.Math.Ceiling(27 * (dRoomArea / 1000)))

            Return System.Math.Max(iMinimum, 1)
        End Get
    End Property

    ''' <summary>
    ''' We almost always use the min locations, unless you're classifying a single location alone
    ''' and want to see if it's purer than a given room... in that case, just use the subsets of the 
    ''' minimum locations specified in the standard.
    ''' </summary>
    Public Overrides ReadOnly Property MinRoomSamples(clsLevel As ClassLevel, iRoomAirFlow As RoomAirFlow, dRoomArea As Double, iSampledLocations As Integer) As Integer
        Get
            ' Constant regardless of class, air flow, area or sampled locations.
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Applies the same expected-20-particle rule as the other ISO rules, but the limit now comes
    ''' from the table. A -1 from ConcentrationLimit, or a limit below 1, is floored to 1 per m³,
    ''' giving 20000 L. Class 6 at 5.0 µm gives 20 / 293 × 1000 ≈ 68.259 L before the cubic-foot
    ''' conversion.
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
    ''' Gives the same one-decimal factors for 2 to 9 locations, and other counts return 0.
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
    ''' Uses the formula rather than the table, so a concentration gets a class even for size and
    ''' class pairs the table omits. For example, 100 counts at 1.0 µm divided by 0.1^2.08 ≈ 0.00832
    ''' gives about 12000, whose log is 4.08, so the result is "4.1".
    ''' </summary>
    Public Overrides Function Classify(iRoomStatus As Bribelio.DortaTra.Service.ParticleStandards.RoomStatus,
                                       typeParticleSize As Global.DortaTra.DataStructures.DataSets.DataType,
                                       dConcentration As Double) As Bribelio.DortaTra.Service.ParticleStandards.ClassLevel
        If Not typeParticleSize.IsParticleCount() Then Return ClassLevel.CannotClassify

        Dim dParticleSize As Double = typeParticleSize.ToParticleSize()
        ' A size that is not positive would make the divisor below meaningless, so it is rejected
        ' first.
        If dParticleSize <= 0 Then Return ClassLevel.CannotClassify

        Dim dClass = dConcentration / ((0.1 / dParticleSize) ^ 2.08)
        ' A ratio of 10 or less, including zero concentration, becomes class 1 instead of its log.
        ' This also keeps log10 away from zero and negatives.
        If dClass <= 10 Then
            dClass = 1
        Else
            dClass = System.Math.Log10(dClass)
        End If
        ' The 0.0001 nudge stops a log sitting exactly on a tenth from moving up a step, so a
        ' ratio of 100000 stays at class 5.0.
        dClass = Math.RoundUpToIncrement(dClass - 0.0001, 0.1)    'round up to nearest 0.1

        ' Ratios above 10^9 have no class label.
        If dClass > 9 Then
            Return ClassLevel.OutOfRange
        End If

        ' The class string has one decimal and no prefix, and is wrapped in this standard's own
        ' class level type.
        Return New ClassLevelIso14644_1_2015(dClass.ToString("0.0"))
    End Function

End Class
End Namespace
