Imports Bribelio.DortaTra.Opc

Public Class OpcDaItemQualityTests

    ''' <summary>Only the two status bits decide; substatus and limit bits do not.</summary>
    <Theory>
    <InlineData(&HC0S, True, False, False)>
    <InlineData(&HDBS, True, False, False)>
    <InlineData(&H0S, False, True, False)>
    <InlineData(&H23S, False, True, False)>
    <InlineData(&H44S, False, False, True)>
    <InlineData(&H80S, False, False, False)>
    Public Sub StatusBitsGiveGoodBadOrUncertain(siQuality As Short, bGood As Boolean, bBad As Boolean, bUncertain As Boolean)
        ' &HDB is 11011011, so it is good because its top status bits are 11 whatever the rest is.
        ' &H80 has status bits 10, which none of the three checks accept, so all three give False.
        Dim quality As New OpcDaItemQuality(siQuality)
        Assert.Equal(bGood, quality.IsGood())
        Assert.Equal(bBad, quality.IsBad())
        Assert.Equal(bUncertain, quality.IsUncertain())
    End Sub

    <Fact>
    Public Sub EqualsComparesTheWholeValue()
        Assert.True(OpcDaItemQualities.Good.NonSpecific.Equals(New OpcDaItemQuality(&HC0S)))
        ' Two good qualities whose substatus bits differ are not equal.
        Assert.False(OpcDaItemQualities.Good.NonSpecific.Equals(OpcDaItemQualities.Good.LocalOverride))
        ' A boxed Short is not a quality, so Equals gives False for it.
        Assert.False(OpcDaItemQualities.Bad.NonSpecific.Equals(CObj(0S)))
    End Sub

End Class
