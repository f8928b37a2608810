using PCLinkMSChart;
using Xunit;

public class ChartTests
{
    [Fact]
    public void ProRoundRoundsToDigitsHalfAwayFromZero()
    {
        Assert.Equal(121.7f, ChartPublicFunction.ProRound(365f / 3, 1));
        Assert.Equal(0.3f, ChartPublicFunction.ProRound(0.25f, 1));
    }

    [Fact]
    public void DecideRankGivesStepOnlyForKnownPairs()
    {
        var f = new ChartPublicFunction();
        float rank = 0;
        Assert.True(f.decideRank(LTParaEnum.BP, MPUnitEnum.mmHg, ref rank));
        Assert.True(rank > 0);
        rank = 7;
        Assert.False(f.decideRank(LTParaEnum.Ketone, MPUnitEnum.mmHg, ref rank));
        Assert.Equal(7, rank);
    }
}
