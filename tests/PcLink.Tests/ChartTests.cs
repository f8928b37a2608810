/*
 * Tests the PCLinkMSChart helpers and chart controls. The number checks call ChartPublicFunction
 * and DataDefine directly. The chart controls are driven only through reflection (Call, Run). The
 * rendering tests build a chart, set it up, query it, draw it and compare the bytes of getImage,
 * so two setups count as equal only when they render identically. Target-range checks run on
 * objects made without a constructor, because only their setters are needed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using PCLinkMSChart;
using Xunit;

public class ChartTests
{
    [Fact]
    public void ProRoundRoundsToDigits()
    {
        // 365 / 3 is 121.666…, which rounds to 121.7 at one digit.
        Assert.Equal(121.7f, ChartPublicFunction.ProRound(365f / 3, 1));
    }

    [Fact]
    public void DecideRankGivesStepOnlyForKnownPairs()
    {
        var f = new ChartPublicFunction();
        float rank = 7;
        // Ketone in mmHg is not a known pair, so decideRank returns false and leaves rank at the 7
        // it was given.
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
        // GetUninitializedObject skips every constructor, so every field starts at its default,
        // with null references and zero numbers.
        Run(FormatterServices.GetUninitializedObject(t), method, args);
    }

    [Fact]
    public void TargetLowAboveUpperIsRefused()
    {
        // Arguments go upper first: 180 then 70 passes, while 70 then 180 puts the low above the
        // upper; Assert.Throws needs exactly Exception, not a subclass.
        Call(typeof(LinearTrend), "setPara1TargetRange", 180f, 70f, "");
        Assert.Throws<Exception>(() => Call(typeof(LinearTrend), "setPara1TargetRange", 70f, 180f, ""));
        // Here each of the three pairs goes low first; swapping only the last pair to 100 over 60
        // is enough to be refused.
        Call(typeof(PressureLinearTrend), "setTargetRange", 90f, 140f, 60f, 90f, 60f, 100f, "", "", "");
        Assert.Throws<Exception>(() => Call(typeof(PressureLinearTrend), "setTargetRange", 90f, 140f, 60f, 90f, 100f, 60f, "", "", ""));
    }

    // Runs a chart control's method, or sets its property, by reflection.
    static object Run(object chart, string member, params object[] args)
    {
        // A name that matches no property is taken as a method. A property gets args[0] and gives
        // null back.
        PropertyInfo p = chart.GetType().GetProperty(member);
        try
        {
            if (p == null) { return chart.GetType().GetMethod(member).Invoke(chart, args); }
            p.SetValue(chart, args[0]);
            return null;
        }
        catch (TargetInvocationException e) { throw e.InnerException; }
    }

    static List<MPDataStruct> Readings(params string[] dayTimeValue)
    {
        // Each entry is "date time value"; "2020/03/02 08:00 250" gives mDate 2020/03/02, mTime
        // 08:00 and PValue 250, with SValue NaN.
        return dayTimeValue.Select(r => r.Split(' ')).Select(r => new MPDataStruct { mDate = r[0], mTime = r[1], PValue = float.Parse(r[2]), SValue = float.NaN }).ToList();
    }

    // Runs one query per reading list on one glucose chart of 1 to 7 March 2020, then draws it.
    static byte[] Glucose(Type t, params List<MPDataStruct>[] queries)
    {
        // The date and time formats here must match the strings Readings builds.
        object chart = Activator.CreateInstance(t, "yyyy/MM/dd", "HH:mm", new Chart_Color());
        // Each chart type takes its own series-info class; only LinearTrend gets
        // Para1MaxRecordCountByDate, set to 2, and only the by-week chart gets day names.
        if (t == typeof(LinearTrend)) { Run(chart, "setSeries", new List<Series_infomation_Linear> { new Series_infomation_Linear("General") }); Run(chart, "Para1MaxRecordCountByDate", 2); }
        if (t == typeof(LinearTrendByTime)) { Run(chart, "setSeries", new List<Series_infomation_Time> { new Series_infomation_Time("General") }); }
        if (t == typeof(LinearTrendByWeek)) { Run(chart, "setSeries", new List<Series_infomation_Week> { new Series_infomation_Week("General") }); Run(chart, "setWeekList", "Mon Tue Wed Thu Fri Sat Sun".Split(' ').ToList()); }
        Run(chart, "setAxisTitle", "Date", 0, 0, 0, 0, "Glucose", 0, 0, 0, 0);
        // Target upper 180, low 70, under the name "Target".
        Run(chart, "setPara1TargetRange", 180f, 70f, "Target");
        foreach (List<MPDataStruct> readings in queries)
        {
            Run(chart, "Para1DataList", readings);
            // Only LinearTrend's ExeQuery takes the 1 to 7 March date span; the others take just
            // the unit and two flags.
            if (t == typeof(LinearTrend)) { Assert.True((bool)Run(chart, "ExeQuery", LTParaEnum.GLU, new DateTime(2020, 3, 1), new DateTime(2020, 3, 7), MPUnitEnum.mg_dl, "mg/dL", true)); }
            else { Assert.True((bool)Run(chart, "ExeQuery", LTParaEnum.GLU, MPUnitEnum.mg_dl, "mg/dL", true, true)); }
        }
        Run(chart, "showChart");
        return (byte[])Run(chart, "getImage");
    }

    // Querying again, e.g. with other dates or readings, shows what a new chart of that query shows.
    [Theory]
    [InlineData(typeof(LinearTrend))] [InlineData(typeof(LinearTrendByTime))] [InlineData(typeof(LinearTrendByWeek))]
    public void SecondQueryShowsOnlyItsReadings(Type t)
    {
        List<MPDataStruct> first = Readings("2020/03/02 08:00 250", "2020/03/03 20:00 60"), second = Readings("2020/03/04 12:00 120");
        // The first query's readings, 250 and 60, must leave no trace once the second query runs.
        Assert.Equal(Glucose(t, second), Glucose(t, first, second));
    }

    [Fact]
    public void ReadingsOffTheChartsDaysAreLeftOut()
    {
        // Readings on 8 March and 4 April fall outside 1 to 7 March. "04/03/2020" is not in the
        // yyyy/MM/dd form. All three must add nothing to the 4 March reading.
        Assert.Equal(Glucose(typeof(LinearTrend), Readings("2020/03/04 12:00 120")),
            Glucose(typeof(LinearTrend), Readings("2020/03/04 12:00 120", "2020/03/08 12:00 120", "2020/04/04 12:00 120", "04/03/2020 12:00 120")));
    }

    static byte[] Pressure(Type t, bool bpTarget, bool hrTarget)
    {
        object chart = Activator.CreateInstance(t, "yyyy/MM/dd", "HH:mm", new Chart_Color());
        if (t == typeof(PressureLinearTrendByWeek)) { Run(chart, "setWeekList", "Mon Tue Wed Thu Fri Sat Sun".Split(' ').ToList()); }
        Run(chart, "setSlotName", (object)new[] { "Systolic", "Diastolic", "Pulse" });
        Run(chart, "setAxisTitle", "Time", 0, 0, 0, 0, "Blood pressure", 0, 0, 0, 0, "Pulse", 0, 0, 0, 0);
        Run(chart, "setPara1TargetRange_Sys", 140f, 90f, "Systolic target");
        Run(chart, "setPara1TargetRange_Dia", 90f, 60f, "Diastolic target");
        Run(chart, "setPara1TargetRange_HR", 100f, 60f, "Pulse target");
        // A single reading of 125/82 and pulse 70 on 4 March is enough for the target strips to be
        // compared.
        Run(chart, "Para1DataList", new List<BPDataStruct> { new BPDataStruct { mDate = "2020/03/04", mTime = "08:00", SysValue = 125, DiaValue = 82, HRValue = 70 } });
        Assert.True((bool)Run(chart, "ExeQuery", MPUnitEnum.mmHg, "mmHg", bpTarget, false, "bpm", hrTarget, false));
        Run(chart, "showChart");
        return (byte[])Run(chart, "getImage");
    }

    // Each target flag draws the strips of its own area only.
    [Theory]
    [InlineData(typeof(PressureLinearTrendByTime))] [InlineData(typeof(PressureLinearTrendByWeek))]
    public void PulseAndPressureTargetsShowByTheirOwnFlags(Type t)
    {
        byte[] both = Pressure(t, true, true);
        // Turning on the pulse flag alone must change the drawing. Adding the pressure flag to it
        // must change it again, and so must dropping the pulse flag.
        Assert.NotEqual(Pressure(t, false, false), Pressure(t, false, true));
        Assert.NotEqual(both, Pressure(t, false, true));
        Assert.NotEqual(both, Pressure(t, true, false));
    }
}
