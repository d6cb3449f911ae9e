Imports DortaTra.DataStructures.DataSets

Public Class DataSetRulesTests

    <Fact>
    Public Sub PrefixesNameTheKindAndMediumOfParticleTypes()
        ' A bare size such as "0.5" counts as a particle count, and so does a size after the L
        ' prefix, as in "L10.0".
        Assert.True(DataType.IsParticleCount("0.5") AndAlso DataType.IsParticleCount("L10.0"))
        ' C marks a normalized count, and a leading L is allowed before it.
        Assert.True(DataType.IsNormalizedParticleCount("C0.5") AndAlso DataType.IsNormalizedParticleCount("LC0.5"))
        Assert.True(DataType.IsDifferentialParticleCount("LD2.5"))
        Assert.True(DataType.IsIAQMassConcentration("I1.0"))
        Assert.True(DataType.IsSummationParticleCount("LS0.3"))
        ' STIM and SVOL start with S but carry no size, so they are not summation counts.
        Assert.False(DataType.IsSummationParticleCount("STIM"))
        Assert.False(DataType.IsParticle("SVOL"))
        ' "L" has a prefix but no size after it, so it is not a particle count.
        Assert.False(DataType.IsParticleCount("L"))

        Assert.True(New DataType("LD2.5").IsLiquidParticle())
        Assert.True(New DataType("I1.0").IsAirborneParticle())
        ' ToParticleSize reads the number after the prefix, so "LS2.5" gives 2.5, and a type that
        ' carries no size, such as sample time, gives 0.
        Assert.Equal(2.5, New DataType("LS2.5").ToParticleSize())
        Assert.Equal(0.0, DataTypes.SampleTime.ToParticleSize())
        ' The Create functions write the size with one decimal place, so 10 becomes "10.0".
        Assert.Equal("C0.5", DataType.CreateAirborneNormalizedParticleCountType(0.5).TypeString)
        Assert.Equal("LD10.0", DataType.CreateLiquidDifferentialParticleCountType(10).TypeString)
        ' A size of zero gives an empty type string instead of "S0.0".
        Assert.Equal("", DataType.CreateSummationParticleCountType(0).TypeString)

        ' Statuses: particles take every bit, sample time only flow, service and sampler faults.
        Assert.True(New DataType("0.5").StatusApplies(StatusBits.Overflow))
        Assert.False(DataTypes.SampleTime.StatusApplies(StatusBits.Overflow))
        Assert.True(DataTypes.SampleTime.StatusApplies(StatusBits.BadFlow))
        ' Temperature takes no BadFlow bit, unlike sample time.
        Assert.False(DataTypes.Temperature.StatusApplies(StatusBits.BadFlow))
    End Sub

    <Fact>
    Public Sub ParticleTypesSortBySizeThenAirborneThenKind()
        ' The input is given out of order so that Sort has to apply every rule.
        Dim types = New String() {"LS0.5", "10.0", "S0.5", "L0.5", "I0.5", "D0.5", "C0.5", "0.5", "2.5"}.
            Select(Function(s) New DataType(s)).ToList()
        types.Sort()
        ' Sizes sort in ascending order first. Within size 0.5, airborne types (plain, C, D, I, S)
        ' come before liquid types (L, then LS).
        Assert.Equal(New String() {"0.5", "C0.5", "D0.5", "I0.5", "S0.5", "L0.5", "LS0.5", "2.5", "10.0"},
                     types.Select(Function(t) t.TypeString).ToArray())
        ' Types are compared by their numeric size, so "0.50" and "0.5" are equal.
        Assert.Equal(0, New DataType("0.5").CompareTo(New DataType("0.50")))
    End Sub

    <Fact>
    Public Sub UnitsAreTrimmedCutToEightCharactersAndAliasesMapToOneCode()
        ' The padding and lower case are removed, leaving "CFM".
        Dim cfm As New Units("  cfm  ")
        Assert.Equal("CFM", cfm.TypeString)
        Assert.Equal(UnitTypeID.CubicFeetPerMinute, cfm.TypeID)
        Assert.Equal(UnitTypeID.Seconds, New Units("SEC").TypeID)
        ' "s" and "Sec" map to the same unit code, so the two Units compare equal.
        Assert.Equal(New Units("s"), New Units("Sec"))
        Assert.Equal(UnitTypeID.MegaOhmsCentimeter, New Units("MOhms-cm").TypeID)
        ' Unknown text is kept as typed (at most eight characters) with no type.
        Dim unknown As New Units("furlongs/fortnight")
        Assert.Equal("furlongs", unknown.TypeString)
        Assert.Equal(UnitTypeID.None, unknown.TypeID)
        ' Nothing is accepted and gives no type.
        Assert.Equal(UnitTypeID.None, New Units(Nothing).TypeID)

        ' The format depends on both the unit and the data type. Raw counts and seconds show whole
        ' numbers, particles per mL show two decimals, particles per cubic foot show one, and
        ' minutes show three.
        Assert.Equal("0", UnitTypes.Count.DecimalFormat(New DataType("0.5")))
        Assert.Equal("0.00", UnitTypes.ParticlesPerMilliliter.DecimalFormat(New DataType("LC0.5")))
        Assert.Equal("0.0", UnitTypes.ParticlesPerCubicFoot.DecimalFormat(New DataType("C0.5")))
        Assert.Equal("0", UnitTypes.Seconds.DecimalFormat(DataTypes.SampleTime))
        Assert.Equal("0.000", UnitTypes.Minutes.DecimalFormat(DataTypes.SampleTime))
    End Sub

    <Fact>
    Public Sub CentimetresOfMercuryConvertToMillimetres()
        Assert.Equal(10.0, UnitsScale.Get(UnitTypes.cmHg, UnitTypes.mmHg))
    End Sub

    <Fact>
    Public Sub StatusColourFollowsTheWorstFaultFirst()
        ' Service or BadLaser gives magenta ahead of any other bit. BadFlow or BadSampler gives
        ' blue. Overflow gives orange. A threshold bit alone gives red.
        Assert.Equal(Color.Magenta, New Status(StatusBits.Service Or StatusBits.Overflow).Color)
        Assert.Equal(Color.Magenta, New Status(StatusBits.BadLaser Or StatusBits.BadFlow).Color)
        Assert.Equal(Color.Blue, New Status(StatusBits.BadFlow Or StatusBits.ThresholdHigh).Color)
        Assert.Equal(Color.Blue, New Status(StatusBits.BadSampler).Color)
        Assert.Equal(Color.Orange, New Status(StatusBits.Overflow Or StatusBits.ThresholdLow).Color)
        Assert.Equal(Color.Red, New Status(StatusBits.ThresholdLow).Color)
        Assert.Equal(Color.Black, New Status(StatusBits.None).Color)
        ' A threshold bit on its own is enough for IsBad.
        Assert.True(New Status(StatusBits.ThresholdHigh).IsBad())

        ' Copy keeps only the bits that apply to the type.
        Assert.Equal(StatusBits.BadLaser, Status.Copy(New DataType("LASV"), New Status(StatusBits.BadLaser Or StatusBits.BadFlow)).Value)
        Assert.Equal(StatusBits.None, Status.Copy(DataTypes.Temperature, New Status(StatusBits.BadFlow)).Value)
    End Sub

    <Fact>
    Public Sub ACollectionRefusesANewIdentifierWithAKeyItAlreadyHolds()
        Dim col As New ConfigDataSetCollection()
        ' Add returns True when the set is accepted.
        Assert.True(col.Add(New ConfigDataSet(1, 504, 20, 1, New DataType("0.5"), UnitTypes.Count, False)))

        ' Only the identifier differs from the set already held. Add returns False and leaves the
        ' collection unchanged.
        Assert.False(col.Add(New ConfigDataSet(2, 504, 20, 1, New DataType("0.5"), UnitTypes.Count, False)))
        Assert.Equal(1, col.Count)
        Assert.False(col.ContainsDataSetID(2))
    End Sub

End Class
