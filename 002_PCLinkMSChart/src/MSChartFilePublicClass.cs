using System.Collections.Generic;

namespace PCLinkMSChart
{
    public enum MPUnitEnum
    {
        mgdl,
        mmol,
        uM,
        gdl,
        Percent,
        C,
        F,
        mmHg,
        Kpa,
        INR,
        // Names the VB program uses (VB ignores case, so mg_dL is mg_dl, umol_L is umol_l).
        mg_dl = mgdl,
        mmol_l = mmol,
        umol_l = uM,
        g_dL = gdl,
        IRT_C = C,
        IRT_F = F,
        mmHg_BPM = mmHg,
        Kpa_BPM = Kpa,
        // The screens pass these with MAU (test type 5, Hb) and CREA (test type 6, HCT).
        mg_l = gdl,
        CREA_mg_dl = Percent
    };

    //取值对象：先对日期索引，再对时间索引
    public struct FirstLastStruct
    {//记录日期数据对应记录的第一条和最后一条的索引值在list中的位置
        public int firstIdx;
        public int lastIdx;
    };

    public struct BPDataStruct
    {
        /// <summary>
        /// 血压类数据的缓冲结果对象
        /// </summary>
        public bool hasValue;
        public float SysValue;
        public float DiaValue;
        public float HRValue;
        public string mDate;
        public string mTime;
    };

    public struct MPDataStruct
    {
        /// <summary>
        /// 取值对象
        /// </summary>
        public bool hasValue;

        public short PSlot;
        public string sShowPName;
        public string sShowSName;
        public string sShowPUnit;
        public string sShowSUnit;
        public int iSStatus;
        public float PValue;
        public float SValue;
        public string mDate;
        public string mTime;
    };

    public struct AvgStruct
    {
        /// <summary>
        /// 值的平均值对象
        /// </summary>
        public string mDate;

        public int count;

        public float Avg;
    };

    //标准血压类的日期结构体
    public struct BPStandDayStruct
    {
        public string mDate;
        public List<BPStandDayTimeStruct> timeLink;
    };

    public struct BPStandDayTimeStruct
    {
        public string mTime;
        public float SysValue;
        public float DiaValue;
        public float HRValue;

        public short section0;
        public short section12;
    };

    public struct BPStandardWeekStruct
    {
        public string mDate;
        public short week;
        public List<BPStandWeekTimeStruct> timeLink;
    };

    public struct BPStandWeekTimeStruct
    {
        public string mTime;
        public float SysValue;
        public float DiaValue;
        public float HRValue;

        public short section0;
    };

    //标准血糖类的日期结构体
    public struct MPStandDayStruct
    {
        public string mDate;
        public List<MPStandDayTimeStruct> timeLink;
    };

    public struct MPStandDayTimeStruct
    {
        public string mTime;
        public float P1Value;
        public float P2Value;

        public short section0;
        public short section12;
        public string sShowPName;
        public string sShowSName;
        public string sShowPUnit;
        public string sShowSUnit;
        public int iSStatus;
    };

    public struct MPStandWeekTimeStruct
    {
        public string mTime;
        public float P1Value;
        public float P2Value;
        public short section0;
        public string sShowPName;
        public string sShowSName;
        public string sShowPUnit;
        public string sShowSUnit;
        public int iSStatus;
    };

    public struct MPStandWeekAvgStruct
    {
        public float P1Avg;
        public float P2Avg;
        public int count;
    };

    public struct MPStandardWeekStruct
    {
        public string mDate;
        public short week;
        public List<MPStandWeekTimeStruct> timeLink;
    };

    public enum MPTrendAxisXEnum
    {
        day1,
        day2,
        week,
        month
    };

    public enum MPTimeTrendEnum
    {
        MidnightToMidnight,//0到24点
        NoonToNoon,//12点到第二天12点
        // Names the VB program uses for the whole day from midnight.
        AccuChekStyle = MidnightToMidnight,
        ALL = MidnightToMidnight,
        Daily = MidnightToMidnight,
        Day = MidnightToMidnight,
        EveryRecord = MidnightToMidnight
    };

    public struct SDAvgStruct
    {
        /// <summary>
        /// 血糖每天平均值的结构体对象
        /// </summary>
        public short recCount; //有多少条数据

        public float Avg;
    }

    //家庭版数据列表
    public enum LTParaEnum : byte
    {
        Glucose = 0, //血糖
        Ketone = 1, //尿酮
        CHOL = 2, //胆固醇
        UA = 3, //尿酸
        LAC = 4, //乳酸
        Hb = 5, //血红蛋白
        HCT = 6, //血红压积
        BP = 7, //血压
        BP_HR = 8, //血压的心率值
        Irt = 9, //测温
        Non = 10,
        CRE = 11, //肌酐 (mmol/L)
        INR = 12, //凝血 INR
        ALB = 13, //白蛋白 (g/dL)
        // Names the VB program uses; HYBA1C, MAU and CREA chart its test types 4, 5, 6.
        GLU = Glucose,
        BG = Glucose,
        KET = Ketone,
        HYBA1C = LAC,
        MAU = Hb,
        CREA = HCT
    }

    //类型定义
    public enum MSchart_MarkerStyle
    {
        None,
        Square,
        Circle,
        Diamond,
        Triangle,
        Cross,
        Star4,
        Star5,
        Star6,
        Star10,
        Dash = Star4 //the chart has no dash marker; Star4 is used by no other slot
    }

    public enum MSchart_AxisType
    {
        Primary,
        Secondary
    }
}
