Public Class LifeExpectancyTests
    ' The start builds the IRS tables that the required minimum distributions divide by.
    <Fact> Public Sub StartBuildsTheIrsTablesAtTheirBounds()
        BuildLifeExpectancyArrays()
        Assert.Equal(82.4D, IRAsSingleLifeExpectancy(0))
        Assert.Equal(17D, IRAsSingleLifeExpectancy(70))
        Assert.Equal(17D, BestGuessLifeExpectancy(70))
        Assert.Equal(27.4D, IRAsNonSpouseLifeExpectancy(70))
        Assert.Equal(11.4D, IRAsNonSpouseLifeExpectancy(90))
        Assert.True(UBound(IRAsNonSpouseLifeExpectancy) >= UBound(IRAsSingleLifeExpectancy))
        ' Joint table: owner 80 with a beneficiary ten years younger equals the uniform table at 80.
        Assert.Equal(IRAsNonSpouseLifeExpectancy(80), IRAsWithSpouseLifeExpectancy(80, 70))
    End Sub
End Class
