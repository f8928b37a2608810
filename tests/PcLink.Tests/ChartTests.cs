using System;
using System.Reflection;
using System.Runtime.Serialization;
using PCLinkMSChart;
using Xunit;

public class ChartTests
{
    [Fact]
    public void ProRoundRoundsToDigits()
    {
        Assert.Equal(121.7f, ChartPublicFunction.ProRound(365f / 3, 1));
    }

    [Fact]
    public void DecideRankGivesStepOnlyForKnownPairs()
    {
        var f = new ChartPublicFunction();
        float rank = 7;
        Assert.False(f.decideRank(LTParaEnum.Ketone, MPUnitEnum.mmHg, ref rank));
        Assert.Equal(7, rank);
        double max = 0, min = 0;
        Assert.False(DataDefine.decideNoDataMinMax(LTParaEnum.Ketone, MPUnitEnum.mmHg, ref max, ref min));
    }

    [Fact]
    public void NoDataRangeOfHematocritReachesSixtyPercent()
    {
        double max = 0, min = 0;
        Assert.True(DataDefine.decideNoDataMinMax(LTParaEnum.HCT, MPUnitEnum.Percent, ref max, ref min));
        Assert.Equal(60, max);
    }

    // Every parameter and unit the glucose, blood-pressure and thermometer screens and reports pass.
    [Theory]
    [InlineData(LTParaEnum.GLU, MPUnitEnum.mg_dl)] [InlineData(LTParaEnum.BG, MPUnitEnum.mmol_l)]
    [InlineData(LTParaEnum.KET, MPUnitEnum.mmol_l)] [InlineData(LTParaEnum.CHOL, MPUnitEnum.mg_dl)]
    [InlineData(LTParaEnum.CHOL, MPUnitEnum.mmol_l)] [InlineData(LTParaEnum.UA, MPUnitEnum.mg_dl)]
    [InlineData(LTParaEnum.UA, MPUnitEnum.umol_l)] [InlineData(LTParaEnum.HYBA1C, MPUnitEnum.mmol_l)]
    [InlineData(LTParaEnum.MAU, MPUnitEnum.mg_l)] [InlineData(LTParaEnum.CREA, MPUnitEnum.CREA_mg_dl)]
    [InlineData(LTParaEnum.CRE, MPUnitEnum.mmol_l)] [InlineData(LTParaEnum.INR, MPUnitEnum.INR)]
    [InlineData(LTParaEnum.ALB, MPUnitEnum.g_dL)] [InlineData(LTParaEnum.Irt, MPUnitEnum.IRT_C)]
    [InlineData(LTParaEnum.Irt, MPUnitEnum.IRT_F)] [InlineData(LTParaEnum.BP, MPUnitEnum.mmHg_BPM)]
    [InlineData(LTParaEnum.BP, MPUnitEnum.Kpa_BPM)] [InlineData(LTParaEnum.BP_HR, MPUnitEnum.Kpa_BPM)]
    public void ScreenPairsHaveStepAndNoDataRange(LTParaEnum para, MPUnitEnum unit)
    {
        float rank = 0;
        double max = 0, min = 0;
        Assert.True(new ChartPublicFunction().decideRank(para, unit, ref rank));
        Assert.True(rank > 0);
        Assert.True(DataDefine.decideNoDataMinMax(para, unit, ref max, ref min));
        Assert.True(max > min);
    }

    // Called on an object built without constructor (that needs a working DataVisualization; the
    // setters need none) and by reflection, as this project has no System.Windows.Forms reference.
    static void Call(Type t, string method, params object[] args)
    {
        try { t.GetMethod(method).Invoke(FormatterServices.GetUninitializedObject(t), args); }
        catch (TargetInvocationException e) { throw e.InnerException; }
    }

    [Fact]
    public void TargetLowAboveUpperIsRefused()
    {
        Call(typeof(LinearTrend), "setPara1TargetRange", 180f, 70f, "");
        Assert.Throws<Exception>(() => Call(typeof(LinearTrend), "setPara1TargetRange", 70f, 180f, ""));
        Call(typeof(PressureLinearTrend), "setTargetRange", 90f, 140f, 60f, 90f, 60f, 100f, "", "", "");
        Assert.Throws<Exception>(() => Call(typeof(PressureLinearTrend), "setTargetRange", 90f, 140f, 60f, 90f, 100f, 60f, "", "", ""));
    }
}
