Imports Bribelio.DortaTra.Service.ParticleStandards
Imports Bribelio.DortaTra.Service.ParticleStandards.British
Imports Bribelio.DortaTra.Service.ParticleStandards.EU
Imports Bribelio.DortaTra.Service.ParticleStandards.Federal
Imports Bribelio.DortaTra.Service.ParticleStandards.ISO
Imports DortaTra.DataStructures.DataSets

''' <summary>
''' Each test builds rules objects directly and reads limits, counts and classes from them; none of
''' these tests uses the database.
''' </summary>
Public Class StandardsTests

    ''' <summary>
    ''' Returns the airborne particle count type for a size d in µm.
    ''' </summary>
    Private Shared Function Size(d As Double) As DataType
        Return DataType.CreateAirborneParticleCountType(d)
    End Function

    ''' <summary>
    ''' Joins the Type text of each level in enumeration order, so the result shows how a table
    ''' sorts its levels.
    ''' </summary>
    Private Shared Function Names(levels As IEnumerable) As String
        Return String.Join(",", levels.Cast(Of ClassLevel).Select(Function(c) c.Type))
    End Function

    <Fact>
    Public Sub LimitTableRefusesBadEntriesKeepsTheFirstAndSortsLevelsWithSpecialsLast()
        Dim tbl As New ConcentrationLimitTable()
        ' Add returns False for a Nothing level, for a data type that is not an airborne particle
        ' count (sample time or liquid count) and for a negative limit.
        Assert.False(tbl.Add(Nothing, Size(0.5), 1))
        Assert.False(tbl.Add(New ClassLevelIso14644_1("5"), DataTypes.SampleTime, 1))
        Assert.False(tbl.Add(New ClassLevelIso14644_1("5"), DataType.CreateLiquidParticleCountType(0.5), 1))
        Assert.False(tbl.Add(New ClassLevelIso14644_1("5"), Size(0.5), -1))
        ' A zero limit is accepted.
        Assert.True(tbl.Add(New ClassLevelIso14644_1("10"), Size(0.5), 0))
        ' A second entry for the same level and size is refused, so GetLimit still returns the
        ' first value, 0.
        Assert.False(tbl.Add(New ClassLevelIso14644_1("10"), Size(0.5), 7))
        Assert.Equal(0.0, tbl.GetLimit(New ClassLevelIso14644_1("10"), Size(0.5)))
        ' A level and size pair that has no entry gives −1.
        Assert.Equal(-1.0, tbl.GetLimit(New ClassLevelIso14644_1("10"), Size(5.0)))
        ' These four results are not checked. Together with the class 10 entry they make five
        ' level and size entries.
        tbl.Add(ClassLevel.CannotClassify, Size(0.5), 1)
        tbl.Add(ClassLevel.OutOfRange, Size(0.5), 1)
        tbl.Add(ClassLevelIso14644_1.Class9, Size(0.5), 1)
        tbl.Add(ClassLevelIso14644_1.Class2, Size(5.0), 1)
        Assert.Equal(5, tbl.Count)
        ' Numeric order: 9 before 10, as a string sort would not give.
        Assert.Equal("2,9,10,OutOfRange,CannotClassify", Names(tbl.ClassLevels))

        ' Stored class texts come back as levels of the standard's own kind; the specials by name.
        Assert.Same(ClassLevel.CannotClassify, StdServices.MakeClassLevel("ISO 14644-1", "CannotClassify"))
        Assert.Same(ClassLevel.OutOfRange, StdServices.MakeClassLevel("ISO 14644-1", "OutOfRange"))
        Assert.IsType(Of ClassLevelIso14644_1)(StdServices.MakeClassLevel("ISO 14644-1", "7"))
        ' Rules are looked up by their own type string, and the 2015 rules build levels of the
        ' 2015 kind.
        Dim std2015 As StdRules = StdServices.StandardRules(New StdRulesIso14644_1_2015().StandardTypeString)
        Assert.IsType(Of ClassLevelIso14644_1_2015)(StdServices.MakeClassLevel(std2015.StandardTypeString, "7"))
        Assert.Equal(8, StdServices.StandardTypeStrings.Count)
    End Sub

    <Fact>
    Public Sub Iso14644_1And2015()
        Dim iso As New StdRulesIso14644_1()
        ' 10^N × (0.1/D)^2.08 cut to 3 significant digits.
        Assert.Equal(3520.0, iso(ClassLevelIso14644_1.Class5, RoomStatus.AtRest, Size(0.5)))
        ' Class 5 gives 100000 × 0.2^2.08 ≈ 100000 × 0.03517 ≈ 3517, kept as 3520. Fractional
        ' class 5.5 uses the same formula: 316228 × 0.03517 ≈ 11121, kept as 11100.
        Assert.Equal(11100.0, iso(New ClassLevelIso14644_1("5.5"), RoomStatus.AtRest, Size(0.5)))
        ' Data types that are not particle counts have no limit and give −1.
        Assert.Equal(-1.0, iso(ClassLevelIso14644_1.Class5, RoomStatus.AtRest, DataTypes.SampleTime))
        ' The table holds only the whole classes 2 to 9, even though the formula also yields
        ' limits for fractional classes.
        Assert.Equal("2,3,4,5,6,7,8,9", Names(iso.ConcentrationLimitTable.ClassLevels))
        ' A room area of 10 needs 4 locations, and an area of 1 needs 1.
        Assert.Equal(4, iso.MinLocations(ClassLevelIso14644_1.Class5, RoomAirFlow.Unidirectional, 10))
        Assert.Equal(1, iso.MinLocations(ClassLevelIso14644_1.Class5, RoomAirFlow.Unidirectional, 1))
        ' One location gives 3 room samples and six locations give 6, which is the larger of 3 and
        ' the location count in both cases.
        Assert.Equal(3, iso.MinRoomSamples(ClassLevelIso14644_1.Class5, RoomAirFlow.Unidirectional, 10, 1))
        Assert.Equal(6, iso.MinRoomSamples(ClassLevelIso14644_1.Class5, RoomAirFlow.Unidirectional, 10, 6))
        ' Volumes in ft³: 5.682 L, and the 2 L floor.
        Assert.Equal(0.20066, iso.MinSampleVolume(ClassLevelIso14644_1.Class5, RoomStatus.AtRest, Size(0.5)), 5)
        ' Class 8 allows about 3,520,000 per m³, so 20 particles would need only about 0.0057 L.
        ' The 2 L floor applies instead: 2 / 28.317 = 0.07063 ft³.
        Assert.Equal(0.07063, iso.MinSampleVolume(ClassLevelIso14644_1.Class8, RoomStatus.AtRest, Size(0.5)), 5)
        ' The factor is 6.3 for two locations and 0 for ten.
        Assert.Equal(6.3, iso.UclFactor(2))
        Assert.Equal(0.0, iso.UclFactor(10))
        ' The class number from the formula is rounded up to the next tenth. 3500 / 0.03517 ≈
        ' 99,530 gives N ≈ 4.998, shown as "5.0"; 3600 gives N ≈ 5.010, shown as "5.1".
        Assert.Equal("5.0", iso.Classify(RoomStatus.AtRest, Size(0.5), 3500).Type)
        Dim cls51 As ClassLevel = iso.Classify(RoomStatus.AtRest, Size(0.5), 3600)
        Assert.Equal("5.1", cls51.Type)
        ' Fractional classes sort between whole classes, and 5.1 ranks above class 5 whichever
        ' side calls CompareTo.
        Assert.True(cls51.CompareTo(ClassLevelIso14644_1.Class5) > 0 AndAlso ClassLevelIso14644_1.Class5.CompareTo(cls51) < 0)
        ' A count beyond every class gives the shared OutOfRange instance.
        Assert.Same(ClassLevel.OutOfRange, iso.Classify(RoomStatus.AtRest, Size(0.5), 10000000000.0))
        Assert.Same(ClassLevel.CannotClassify, iso.Classify(RoomStatus.AtRest, DataTypes.SampleTime, 1))
        ' Below the class 1 limit of 10 per m³ at 0.1 µm the room is class 1, never below.
        Assert.Equal("1.0", iso.Classify(RoomStatus.AtRest, Size(0.1), 5).Type)

        Dim iso15 As New StdRulesIso14644_1_2015()
        Assert.Equal(3520.0, iso15(ClassLevelIso14644_1_2015.Class5, RoomStatus.AtRest, Size(0.5)))
        ' Table only: no class 2 at 0.5 µm, no class 5 at 5.0 µm.
        Assert.Equal(-1.0, iso15(ClassLevelIso14644_1_2015.Class2, RoomStatus.AtRest, Size(0.5)))
        Assert.Equal(-1.0, iso15(ClassLevelIso14644_1_2015.Class5, RoomStatus.AtRest, Size(5.0)))
        Assert.Equal("2,3,4,5,6,7,8,9", Names(iso15.ConcentrationLimitTable.ClassLevels))
        ' Nothing is accepted as the class here. Areas of 2, 5, 1000 and 1500 give 1, 3, 27 and 41
        ' locations.
        Assert.Equal(1, iso15.MinLocations(Nothing, RoomAirFlow.Unidirectional, 2))
        Assert.Equal(3, iso15.MinLocations(Nothing, RoomAirFlow.Unidirectional, 5))
        Assert.Equal(27, iso15.MinLocations(Nothing, RoomAirFlow.Unidirectional, 1000))
        Assert.Equal(41, iso15.MinLocations(Nothing, RoomAirFlow.Unidirectional, 1500))
        ' At the required 27 locations, one room sample is enough.
        Assert.Equal(1, iso15.MinRoomSamples(Nothing, RoomAirFlow.Unidirectional, 1000, 27))
        Assert.Equal(0.20066, iso15.MinSampleVolume(ClassLevelIso14644_1_2015.Class5, RoomStatus.AtRest, Size(0.5)), 5)
        ' The room class keeps the higher of two sizes' classes.
        Dim clsA As ClassLevel = iso15.Classify(RoomStatus.AtRest, Size(0.5), 3520)
        ' 40000 / 0.03517 ≈ 1,137,000 gives N ≈ 6.056, which rounds up to "6.1".
        Dim clsB As ClassLevel = iso15.Classify(RoomStatus.AtRest, Size(0.5), 40000)
        ' Classify on the 2015 rules returns levels of the 2015 kind.
        Assert.IsType(Of ClassLevelIso14644_1_2015)(clsA)
        Assert.Equal("6.1", clsB.Type)
        Assert.Equal("1.0", iso15.Classify(RoomStatus.AtRest, Size(0.1), 5).Type)
        Assert.True(clsB.CompareTo(clsA) > 0 AndAlso clsA.CompareTo(clsB) < 0)
    End Sub

    <Fact>
    Public Sub EuGmp2003And2009AtRestAndInOperation()
        ' Both variables are typed as the base StdRules, so every call below goes through its
        ' members.
        Dim gmp09 As StdRules = New StdRulesEuGmpAnnex1_2009()
        Dim gmp03 As StdRules = New StdRulesEuGmpAnnex1_2003()
        ' Through the base type the status still picks its own table: no grade D in operation.
        Assert.Equal("A,B,C,D", Names(gmp09.ConcentrationLimitTable(RoomStatus.AtRest).ClassLevels))
        Assert.Equal("A,B,C", Names(gmp09.ConcentrationLimitTable(RoomStatus.Operational).ClassLevels))
        ' At rest, grade A allows 20 particles of 5.0 µm per m³ and grade B allows 29.
        Assert.Equal(20.0, gmp09.ConcentrationLimit(ClassLevelEuGmp.GradeA, RoomStatus.AtRest, Size(5.0)))
        Assert.Equal(29.0, gmp09.ConcentrationLimit(ClassLevelEuGmp.GradeB, RoomStatus.AtRest, Size(5.0)))
        Assert.Equal(352000.0, gmp09.ConcentrationLimit(ClassLevelEuGmp.GradeB, RoomStatus.Operational, Size(0.5)))
        Assert.Equal(1.0, gmp03.ConcentrationLimit(ClassLevelEuGmp.GradeA, RoomStatus.Operational, Size(5.0)))
        Assert.Equal(3500.0, gmp03.ConcentrationLimit(ClassLevelEuGmp.GradeB, RoomStatus.AtRest, Size(0.5)))

        Assert.Equal("A", gmp09.Classify(RoomStatus.AtRest, Size(0.5), 3000).Type)
        ' 25 is above grade A's 20 but within grade B's 29, so the grade is B.
        Assert.Equal("B", gmp09.Classify(RoomStatus.AtRest, Size(5.0), 25).Type)
        Assert.Equal("B", gmp09.Classify(RoomStatus.Operational, Size(5.0), 2500).Type)
        ' 3,000,000 at rest falls in grade D. In operation there is no grade D, so the same count
        ' is C, and 4,000,000 is out of range.
        Assert.Equal("D", gmp09.Classify(RoomStatus.AtRest, Size(0.5), 3000000).Type)
        Assert.Equal("C", gmp09.Classify(RoomStatus.Operational, Size(0.5), 3000000).Type)
        Assert.Same(ClassLevel.OutOfRange, gmp09.Classify(RoomStatus.Operational, Size(0.5), 4000000))
        Assert.Equal("C", gmp03.Classify(RoomStatus.AtRest, Size(0.5), 300000).Type)

        Assert.Equal(3, gmp09.MinLocations(ClassLevelEuGmp.GradeB, RoomAirFlow.Unidirectional, 5))
        Assert.Equal(41, gmp09.MinLocations(ClassLevelEuGmp.GradeB, RoomAirFlow.Unidirectional, 1500))
        Assert.Equal(1, gmp09.MinRoomSamples(ClassLevelEuGmp.GradeB, RoomAirFlow.Unidirectional, 100, 5))
        Assert.Equal(1, gmp03.MinLocations(ClassLevelEuGmp.GradeB, RoomAirFlow.Unidirectional, 100))
        ' Volumes in ft³: grade A 1 m³; 20 particles at the limit with a 2 L floor; 2003 without floor.
        Assert.Equal(35.31466672, gmp09.MinSampleVolume(ClassLevelEuGmp.GradeA, RoomStatus.Operational, Size(0.5)), 6)
        Assert.Equal(0.20066, gmp09.MinSampleVolume(ClassLevelEuGmp.GradeB, RoomStatus.AtRest, Size(0.5)), 5)
        Assert.Equal(0.07063, gmp09.MinSampleVolume(ClassLevelEuGmp.GradeC, RoomStatus.Operational, Size(5.0)), 5)
        ' The 2003 rules have no floor, so the volume can be tiny: 0.00202 ft³ is about 0.057 L.
        Assert.Equal(0.00202, gmp03.MinSampleVolume(ClassLevelEuGmp.GradeC, RoomStatus.AtRest, Size(0.5)), 5)
        ' The 2003 rules require 1 m³ in total for each grade B location and nothing for grade C.
        Assert.Equal(35.31466672, gmp03.MinLocationSampleVolumeTotal(ClassLevelEuGmp.GradeB), 6)
        Assert.Equal(0.0, gmp03.MinLocationSampleVolumeTotal(ClassLevelEuGmp.GradeC))
        Assert.Equal(60, gmp09.MinSampleTime)
        ' With three locations the factor is 2.9.
        Assert.Equal(2.9, gmp09.UclFactor(3))
    End Sub

    <Fact>
    Public Sub Federal209eMetricAndFeet()
        Dim fedM As New StdRulesFederal209eMetric()
        ' The limit for M3 at 0.5 µm, 1000 per m³, comes straight from the table.
        Assert.Equal(1000.0, fedM(ClassLevelFederal209eMetric.ClassM3, RoomStatus.AtRest, Size(0.5)))
        ' Off the table: 10^M × (0.5/D)^2.2 to 3 significant digits.
        Assert.Equal(218.0, fedM(ClassLevelFederal209eMetric.ClassM3, RoomStatus.AtRest, Size(1.0)))
        ' The same class and area need 12 locations with non-unidirectional flow but only 5 with
        ' unidirectional flow.
        Assert.Equal(12, fedM.MinLocations(ClassLevelFederal209eMetric.ClassM3_5, RoomAirFlow.Nonunidirectional, 10))
        Assert.Equal(5, fedM.MinLocations(ClassLevelFederal209eMetric.ClassM3_5, RoomAirFlow.Unidirectional, 10))
        Assert.Equal(2, fedM.MinLocations(ClassLevelFederal209eMetric.ClassM7, RoomAirFlow.Nonunidirectional, 1))
        ' The room sample count is 12 where 12 locations are needed, and 5 where only 2 locations
        ' are needed.
        Assert.Equal(12, fedM.MinRoomSamples(ClassLevelFederal209eMetric.ClassM3_5, RoomAirFlow.Nonunidirectional, 10, 0))
        Assert.Equal(5, fedM.MinRoomSamples(ClassLevelFederal209eMetric.ClassM7, RoomAirFlow.Nonunidirectional, 1, 0))
        ' ft³: 20 / (1000 / 35.31 per ft³), and the 0.1 ft³ floor.
        Assert.Equal(0.7063, fedM.MinSampleVolume(ClassLevelFederal209eMetric.ClassM3, RoomStatus.AtRest, Size(0.5)), 4)
        ' M7's limit is high enough that 20 particles need less than the floor, so the result is
        ' 0.1 ft³.
        Assert.Equal(0.1, fedM.MinSampleVolume(ClassLevelFederal209eMetric.ClassM7, RoomStatus.AtRest, Size(0.5)))
        ' A count exactly at the limit stays in that class. One particle more moves the room to
        ' the next half class, M3.5.
        Dim clsM As ClassLevel = fedM.Classify(RoomStatus.AtRest, Size(0.5), 1000)
        Assert.Equal(0, clsM.CompareTo(ClassLevelFederal209eMetric.ClassM3))
        Assert.Equal("M3.5", fedM.Classify(RoomStatus.AtRest, Size(0.5), 1001).Type)
        ' Very low counts land in the cleanest class, M1.0.
        Assert.Equal("M1.0", fedM.Classify(RoomStatus.AtRest, Size(0.5), 2).Type)
        Assert.Same(ClassLevel.OutOfRange, fedM.Classify(RoomStatus.AtRest, Size(0.5), 20000000))

        Dim fedF As New StdRulesFederal209eFeet()
        Assert.False(fedF.IsMetric)
        Assert.Equal(100.0, fedF(ClassLevelFederal209eFeet.Class100, RoomStatus.AtRest, Size(0.5)))
        ' Feet classes scale the same way: 100 × 0.2176 ≈ 21.76, kept as 21.8 per ft³.
        Assert.Equal(21.8, fedF(ClassLevelFederal209eFeet.Class100, RoomStatus.AtRest, Size(1.0)))
        ' The value 7.0 comes from the table for class 1000 at 5.0 µm.
        Assert.Equal(7.0, fedF(ClassLevelFederal209eFeet.Class1000, RoomStatus.AtRest, Size(5.0)))
        ' The level Type texts contain thousands separators, so the joined list reads "1,000" and
        ' so on; the order runs from 10 up to 100,000.
        Assert.Equal("10,100,1,000,10,000,100,000", Names(fedF.ConcentrationLimitTable.ClassLevels))
        Assert.Equal(108, fedF.MinLocations(ClassLevelFederal209eFeet.Class100, RoomAirFlow.Nonunidirectional, 100))
        Assert.Equal(44, fedF.MinLocations(ClassLevelFederal209eFeet.Class100, RoomAirFlow.Unidirectional, 100))
        Assert.Equal(5, fedF.MinRoomSamples(ClassLevelFederal209eFeet.Class100000, RoomAirFlow.Nonunidirectional, 1, 0))
        ' 20 particles at 100 per ft³ need 0.2 ft³. Class 100,000 needs less than the 0.1 ft³
        ' floor.
        Assert.Equal(0.2, fedF.MinSampleVolume(ClassLevelFederal209eFeet.Class100, RoomStatus.AtRest, Size(0.5)))
        Assert.Equal(0.1, fedF.MinSampleVolume(ClassLevelFederal209eFeet.Class100000, RoomStatus.AtRest, Size(0.5)))
        ' Input per m³: 3530 per m³ is 99.96 per ft³.
        Assert.Equal(0, fedF.Classify(RoomStatus.AtRest, Size(0.5), 3530).CompareTo(ClassLevelFederal209eFeet.Class100))
        ' A zero count gives class "1", which is not among the table levels listed above.
        Assert.Equal("1", fedF.Classify(RoomStatus.AtRest, Size(0.5), 0).Type)
        Assert.Same(ClassLevel.OutOfRange, fedF.Classify(RoomStatus.AtRest, Size(0.5), 10000000000.0))
    End Sub

    <Fact>
    Public Sub British5295()
        Dim bs As New StdRulesBritish5295()
        Assert.Equal(35.0, bs.ConcentrationLimit(ClassLevelBritish5295.ClassC, RoomStatus.AtRest, Size(0.5)))
        ' Class F has no limit at 0.3 µm, so the result is −1.
        Assert.Equal(-1.0, bs.ConcentrationLimit(ClassLevelBritish5295.ClassF, RoomStatus.AtRest, Size(0.3)))
        Assert.Equal(200.0, bs.ConcentrationLimit(ClassLevelBritish5295.ClassG, RoomStatus.AtRest, Size(5)))
        ' There are ten classes, from C to M, with no I.
        Assert.Equal("C,D,E,F,G,H,J,K,L,M", Names(bs.ConcentrationLimitTable.ClassLevels))
        Assert.Equal(10, bs.MinLocations(ClassLevelBritish5295.ClassC, RoomAirFlow.Unidirectional, 100))
        Assert.Equal(4, bs.MinLocations(ClassLevelBritish5295.ClassH, RoomAirFlow.Unidirectional, 100))
        Assert.Equal(20, bs.MinLocations(ClassLevelBritish5295.ClassK, RoomAirFlow.Unidirectional, 1000))
        ' Samples per location fall as the class gets less clean: 20 for C, 10 for D, 5 for G and
        ' 1 for H.
        Assert.Equal(20, bs.MinLocationSamples(ClassLevelBritish5295.ClassC))
        Assert.Equal(10, bs.MinLocationSamples(ClassLevelBritish5295.ClassD))
        Assert.Equal(5, bs.MinLocationSamples(ClassLevelBritish5295.ClassG))
        Assert.Equal(1, bs.MinLocationSamples(ClassLevelBritish5295.ClassH))
        ' Class C in 100 m² needs 10 locations with 20 samples each, which makes 200 samples for
        ' the room.
        Assert.Equal(200, bs.MinRoomSamples(ClassLevelBritish5295.ClassC, RoomAirFlow.Unidirectional, 100, 0))
        Assert.Equal(1.0, bs.MinSampleVolume(ClassLevelBritish5295.ClassC, RoomStatus.AtRest, Size(0.5)))
        Assert.Equal(0.848, bs.MinFlowRate)
        ' 300 exceeds class C's limit of 35 at 0.5 µm, so the room falls to D.
        Assert.Equal("D", bs.Classify(RoomStatus.AtRest, Size(0.5), 300).Type)
        ' No particles at all gives the cleanest class, C.
        Assert.Equal("C", bs.Classify(RoomStatus.AtRest, Size(5), 0).Type)
        ' F has no 0.3 µm limit and is passed over.
        Assert.Equal("G", bs.Classify(RoomStatus.AtRest, Size(0.3), 50000).Type)
    End Sub

End Class
