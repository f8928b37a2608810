/*
 * Holds shared chart settings: static marker styles, fixed section counts and default Y-axis
 * bounds for each measured parameter and unit, plus a Chart_Color class whose instances carry a
 * full set of chart colors with defaults. decideNoDataMinMax picks the bound pair for a parameter
 * and unit. It merges that pair into the caller's current range through returnMax and returnMin,
 * so the range can only grow. Its return value reports whether the parameter and unit pair was
 * recognized. Chart_Color keeps each color in a private field behind a plain get/set property,
 * with no validation and no state shared between instances.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace PCLinkMSChart
{
    /// <summary>
    /// Only static members live here, so callers reach the marker styles, the constants and the
    /// three range helpers through the class name without creating an instance.
    /// </summary>
    public class DataDefine
    {
        /// <summary>
        /// These four fields are static but not readonly, so assigning one changes the style for
        /// every later reader in the process. MarkerStyle_AVG is a separate fourth style, apart
        /// from the three numbered ones.
        /// </summary>
        public static MarkerStyle MarkerStyle_1 = MarkerStyle.Triangle;
        public static MarkerStyle MarkerStyle_2 = MarkerStyle.Square;
        public static MarkerStyle MarkerStyle_3 = MarkerStyle.Diamond;
        public static MarkerStyle MarkerStyle_AVG = MarkerStyle.Circle;

        /// <summary>
        /// SENS-1500 Mapping 表格化報告的分段時間 : 1 天 = 四等分
        /// </summary>
        public const short MP_StandardDay_TimeSection = 24 * 60 / 360;

        /// <summary>
        /// SENS-1500 Mapping 表格化報告的分段時間 : 1 週 = 7*24 等分
        /// </summary>
        public const short MP_StandardWeek_DaySection = 24;

        #region 無資料時的Y軸設定
        //ex: BG = 0 ~ 11 mmol/L
        public const int noDataBGMax_mgdl = 200;
        /// <summary>
        /// The mg/dL and mmol/L Glucose bounds are independent pairs; decideNoDataMinMax chooses
        /// between them only by the unit argument, so the caller must pass the unit the data is
        /// drawn in.
        /// </summary>
        public const int noDataBGMin_mgdl = 0;
        public const int noDataBGMax_mmol = 11;
        public const int noDataBGMin_mmol = 0;


        //ex: Ketone = 0 ~ 5 mmol/L
        public const int noDataKetoneMax_mmol = 5;
        /// <summary>
        /// Ketone has only an mmol/L pair, so for Ketone decideNoDataMinMax ignores any other unit
        /// and returns false.
        /// </summary>
        public const int noDataKetoneMin_mmol = 0;

        //ex: CHOL = 0 ~ 5 mmol/L
        public const int noDataCHOLMax_mgdl = 250;
        /// <summary>
        /// The CHOL mg/dL upper bound is 250 and the mmol/L bound is 5; the pairs are separate
        /// constants, so changing one unit's range does not adjust the other.
        /// </summary>
        public const int noDataCHOLMin_mgdl = 0;
        public const int noDataCHOLMax_mmol = 5;
        public const int noDataCHOLMin_mmol = 0;


        //ex: UA = 0 ~ 10 mg/dL
        public const int noDataUAMax_mgdl = 10;
        /// <summary>
        /// UA has an mg/dL pair and a uM pair; the uM pair is used only when the unit argument is
        /// MPUnitEnum.uM.
        /// </summary>
        public const int noDataUAMin_mgdl = 0;
        public const int noDataUAMax_uM = 590;
        public const int noDataUAMin_uM = 0;

        //ex: LAC = 0 ~ 10 mmol/L
        public const int noDataLACMax_mmol = 10;
        public const int noDataLACMin_mmol = 0;

        //ex: Hb = 5 ~ 20 g/dl
        public const int noDataHBMax_gdl = 20;
        /// <summary>
        /// Hb is one of the pairs with a non-zero lower bound, so the merged minimum is at most 5.
        /// A caller minimum of 8 becomes 5, while a caller minimum of 3 stays 3.
        /// </summary>
        public const int noDataHBMin_gdl = 5;

        //ex: HCT = 40 ~ 60 %
        public const int noDataHCTMax_percent = 60;
        /// <summary>
        /// The HCT lower bound of 40 works the same way: any caller minimum above 40 is pulled down
        /// to 40, and any lower one is kept.
        /// </summary>
        public const int noDataHCTMin_percent = 40;

        //ex: IRT = 30 ~ 40 ℃
        public const int noDataIrtMax_C = 40;
        /// <summary>
        /// Temperature has a Celsius pair and a Fahrenheit pair, selected by MPUnitEnum.C or
        /// MPUnitEnum.F respectively.
        /// </summary>
        public const int noDataIrtMin_C = 30;
        public const int noDataIrtMax_F = 104;//40 ℃
        public const int noDataIrtMin_F = 86;//30 ℃

        //ex: BP = 60 ~ 150 mmHg
        public const int noDataBPMax_mmhg = 150;
        /// <summary>
        /// Blood pressure keeps an mmHg pair and a kPa pair; the kPa pair is chosen for
        /// MPUnitEnum.Kpa.
        /// </summary>
        public const int noDataBPMin_mmhg = 60;
        public const int noDataBPMax_kpa = 20;//20 kPa
        public const int noDataBPMin_kpa = 8;//8 kPa

        //ex: HR = 50 ~ 100 次/分
        public const int noDataHRMax = 100;
        /// <summary>
        /// The HR pair carries no unit suffix because the BP_HR case in decideNoDataMinMax applies
        /// it whatever unit is passed.
        /// </summary>
        public const int noDataHRMin = 50;

        //ex: CRE = 0 ~ 1 mmol/L, INR = 0 ~ 5, ALB = 0 ~ 6 g/dL
        public const int noDataCREMax_mmol = 1;
        /// <summary>
        /// CRE, INR and ALB each have a single pair, applied only for their one matching unit:
        /// mmol, INR and gdl respectively.
        /// </summary>
        public const int noDataCREMin_mmol = 0;
        public const int noDataINRMax = 5;
        public const int noDataINRMin = 0;
        public const int noDataALBMax_gdl = 6;
        public const int noDataALBMin_gdl = 0;

        /// <summary>
        /// 判斷該項目Y軸範圍
        /// </summary>
        /// <param name="mPara">項目</param>
        /// <param name="mUnit">單位</param>
        /// <param name="maxValue">Y軸最大值</param>
        /// <param name="minValue">Y軸最小值</param>
        /// <returns></returns>
        internal static bool decideNoDataMinMax(LTParaEnum mPara, MPUnitEnum mUnit, ref double maxValue, ref double minValue)
        {

            // Stays false unless a case matches the parameter and also accepts the unit; in that
            // case maxValue and minValue are left exactly as they were passed in.
            bool bResult = false;
            try
            {
                // Each case merges rather than replaces, giving the union of the caller's range
                // and the default pair. For example, Glucose in mmol with maxValue 8 and minValue
                // 3 becomes 11 and 0; with maxValue 15 and minValue 2 it becomes 15 and 0.
                switch (mPara)
                {
                    case LTParaEnum.Glucose:
                        // Units other than mgdl and mmol reach default, so Glucose then returns
                        // false with the range untouched.
                        switch (mUnit)
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = returnMax(maxValue, noDataBGMax_mgdl);
                                minValue = returnMin(minValue, noDataBGMin_mgdl);
                                bResult = true;
                                break;
                            case MPUnitEnum.mmol:
                                maxValue = returnMax(maxValue, noDataBGMax_mmol);
                                minValue = returnMin(minValue, noDataBGMin_mmol);
                                bResult = true;
                                break;
                            default: break;
                        }
                        break;
                    case LTParaEnum.Ketone:
                        // Parameters with a single unit use an if instead of a switch; any other
                        // unit skips straight to break with bResult still false.
                        if (mUnit == MPUnitEnum.mmol)
                        {
                            maxValue = returnMax(maxValue, noDataKetoneMax_mmol);
                            minValue = returnMin(minValue, noDataKetoneMin_mmol);
                            bResult = true;
                        }
                        break;
                    case LTParaEnum.CHOL:
                        switch (mUnit)
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = returnMax(maxValue, noDataCHOLMax_mgdl);
                                minValue = returnMin(minValue, noDataCHOLMin_mgdl);
                                bResult = true;
                                break;
                            case MPUnitEnum.mmol:
                                maxValue = returnMax(maxValue, noDataCHOLMax_mmol);
                                minValue = returnMin(minValue, noDataCHOLMin_mmol);
                                bResult = true;
                                break;
                            default: break;
                        }
                        break;
                    case LTParaEnum.UA:
                        switch (mUnit)
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = returnMax(maxValue, noDataUAMax_mgdl);
                                minValue = returnMin(minValue, noDataUAMin_mgdl);
                                bResult = true;
                                break;
                            // UA in uM merges the 0 to 590 pair into the caller's range.
                            case MPUnitEnum.uM:
                                maxValue = returnMax(maxValue, noDataUAMax_uM);
                                minValue = returnMin(minValue, noDataUAMin_uM);
                                bResult = true;
                                break;
                            default: break;
                        }
                        break;
                    case LTParaEnum.LAC:
                        if (mUnit == MPUnitEnum.mmol)
                        {
                            maxValue = returnMax(maxValue, noDataLACMax_mmol);
                            minValue = returnMin(minValue, noDataLACMin_mmol);
                            bResult = true;
                        }
                        break;
                    case LTParaEnum.Hb:
                        if (mUnit == MPUnitEnum.gdl)
                        {
                            maxValue = returnMax(maxValue, noDataHBMax_gdl);
                            minValue = returnMin(minValue, noDataHBMin_gdl);
                            bResult = true;
                        }
                        break;
                    case LTParaEnum.HCT:
                        if (mUnit == MPUnitEnum.Percent)
                        {
                            maxValue = returnMax(maxValue, noDataHCTMax_percent);
                            minValue = returnMin(minValue, noDataHCTMin_percent);
                            bResult = true;
                        }
                        break;
                    case LTParaEnum.Irt:
                        switch (mUnit)
                        {
                            case MPUnitEnum.C:
                                maxValue = returnMax(maxValue, noDataIrtMax_C);
                                minValue = returnMin(minValue, noDataIrtMin_C);
                                bResult = true;
                                break;
                            case MPUnitEnum.F:
                                maxValue = returnMax(maxValue, noDataIrtMax_F);
                                minValue = returnMin(minValue, noDataIrtMin_F);
                                bResult = true;
                                break;
                            default: break;
                        }
                        break;
                    case LTParaEnum.BP:
                        switch (mUnit)
                        {
                            case MPUnitEnum.Kpa:
                                maxValue = returnMax(maxValue, noDataBPMax_kpa);
                                minValue = returnMin(minValue, noDataBPMin_kpa);
                                bResult = true;
                                break;
                            case MPUnitEnum.mmHg:
                                maxValue = returnMax(maxValue, noDataBPMax_mmhg);
                                minValue = returnMin(minValue, noDataBPMin_mmhg);

                                bResult = true;
                                break;
                            default: break;
                        }
                        break;
                    // BP_HR checks no unit, so this branch always merges the 50 to 100 pair and
                    // returns true.
                    case LTParaEnum.BP_HR:
                        maxValue = returnMax(maxValue, noDataHRMax);
                        minValue = returnMin(minValue, noDataHRMin);
                        bResult = true;
                        break;
                    case LTParaEnum.CRE:
                        if (mUnit == MPUnitEnum.mmol)
                        {
                            maxValue = returnMax(maxValue, noDataCREMax_mmol);
                            minValue = returnMin(minValue, noDataCREMin_mmol);
                            bResult = true;
                        }
                        break;
                    case LTParaEnum.INR:
                        if (mUnit == MPUnitEnum.INR)
                        {
                            maxValue = returnMax(maxValue, noDataINRMax);
                            minValue = returnMin(minValue, noDataINRMin);
                            bResult = true;
                        }
                        break;
                    case LTParaEnum.ALB:
                        if (mUnit == MPUnitEnum.gdl)
                        {
                            maxValue = returnMax(maxValue, noDataALBMax_gdl);
                            minValue = returnMin(minValue, noDataALBMin_gdl);
                            bResult = true;
                        }
                        break;
                    // A parameter without its own case returns false and leaves both values
                    // unchanged.
                    default: break;
                }
            }
            catch (Exception) { }
            // If anything inside the try throws, the empty catch swallows it and returns whatever
            // bResult held at that moment.
            return bResult;
        }

        /// <summary>
        /// 其值為最小值
        /// </summary>
        /// <param name="Value1"></param>
        /// <param name="Value2"></param>
        /// <returns></returns>
        internal static double returnMin(double Value1, double Value2)
        {
            // Value1 is returned unless it is strictly greater than Value2, so equal inputs return
            // Value1. A NaN in either argument makes the comparison false: NaN in Value1 is
            // returned, while NaN in Value2 is dropped in favour of Value1.
            if (Value1 - Value2 > 0) { return Value2; }
            return Value1;
        }

        /// <summary>
        /// 其值為最大值
        /// </summary>
        /// <param name="Value1"></param>
        /// <param name="Value2"></param>
        /// <returns></returns>
        internal static double returnMax(double Value1, double Value2)
        {
            // For example, returnMax(8, 11) computes -3, which is not above 0, so 11 is returned.
            // With NaN the outcome reverses from returnMin: NaN in Value1 is dropped in favour of
            // Value2, and NaN in Value2 is returned.
            if (Value1 - Value2 > 0) { return Value1; }
            return Value2;
        }
        #endregion
    }

    /// <summary>
    /// PCLink全圖表之顏色設定
    /// </summary>
    public class Chart_Color
    {
        /// <summary>
        /// 邊緣外框是否啟動3D
        /// </summary>
        private bool BorderSkinStyle = true;
        /// <summary>
        /// 邊緣外框是否啟動3D
        /// </summary>
        public bool Border_Skin_Style_3D { get { return BorderSkinStyle; } set { BorderSkinStyle = value; } }

        /// <summary>
        /// 指定頁面相對於整個影像的背景色彩
        /// </summary>
        private System.Drawing.Color BorderSkinPageColor = System.Drawing.Color.White;
        /// <summary>
        /// 指定頁面相對於整個影像的背景色彩
        /// </summary>
        public System.Drawing.Color BorderSkinPage_Color { get { return BorderSkinPageColor; } set { BorderSkinPageColor = value; } }

        /// <summary>
        /// 圖表區域的背景色彩
        /// </summary>
        private System.Drawing.Color BorderlineColor = System.Drawing.Color.Navy;
        /// <summary>
        /// 圖表區域的背景色彩
        /// </summary>
        public System.Drawing.Color Border_line { get { return BorderlineColor; } set { BorderlineColor = value; } }

        /// <summary>
        /// 圖表區域的背景外框線色彩
        /// </summary>
        private System.Drawing.Color BorderColor = System.Drawing.Color.Navy;
        /// <summary>
        /// 圖表區域的背景外框線色彩
        /// </summary>
        public System.Drawing.Color Border_Color { get { return BorderColor; } set { BorderColor = value; } }

        #region 座標軸色彩

        /// <summary>
        /// X軸名稱色彩
        /// </summary>
        private System.Drawing.Color COLOR_Title_X = System.Drawing.Color.Navy;
        /// <summary>
        /// X軸名稱色彩
        /// </summary>
        public System.Drawing.Color X_axis_Title { get { return COLOR_Title_X; } set { COLOR_Title_X = value; } }

        /// <summary>
        /// Y軸名稱色彩
        /// </summary>
        private System.Drawing.Color COLOR_Title_Y = System.Drawing.Color.Navy;
        /// <summary>
        /// Y軸名稱色彩
        /// </summary>
        public System.Drawing.Color Y_axis_Title { get { return COLOR_Title_Y; } set { COLOR_Title_Y = value; } }

        /// <summary>
        /// X軸軸線色彩
        /// </summary>
        private System.Drawing.Color COLOR_Line_X = System.Drawing.Color.Navy;
        /// <summary>
        /// X軸軸線色彩
        /// </summary>
        public System.Drawing.Color X_axis_Line { get { return COLOR_Line_X; } set { COLOR_Line_X = value; } }

        /// <summary>
        /// Y軸軸線色彩
        /// </summary>
        private System.Drawing.Color COLOR_Line_Y = System.Drawing.Color.Navy;
        /// <summary>
        /// Y軸軸線色彩
        /// </summary>
        public System.Drawing.Color Y_axis_Line { get { return COLOR_Line_Y; } set { COLOR_Line_Y = value; } }

        /// <summary>
        /// X軸標籤色彩
        /// </summary>
        private System.Drawing.Color COLOR_Fore_X = System.Drawing.Color.Navy;
        /// <summary>
        /// X軸標籤色彩
        /// </summary>
        public System.Drawing.Color X_axis_Fore { get { return COLOR_Fore_X; } set { COLOR_Fore_X = value; } }

        /// <summary>
        /// Y軸標籤色彩
        /// </summary>
        private System.Drawing.Color COLOR_Fore_Y = System.Drawing.Color.Navy;
        /// <summary>
        /// Y軸標籤色彩
        /// </summary>
        public System.Drawing.Color Y_axis_Fore { get { return COLOR_Fore_Y; } set { COLOR_Fore_Y = value; } }

        #endregion

        /// <summary>
        /// 背景色彩
        /// </summary>
        //背景灰色
        private System.Drawing.Color COLOR_BACK = System.Drawing.Color.FromArgb(239, 238, 238);
        /// <summary>
        /// 背景色彩
        /// </summary>
        public System.Drawing.Color Background { get { return COLOR_BACK; } set { COLOR_BACK = value; } }

        /// <summary>
        /// 項目1之average色彩
        /// </summary>
        private System.Drawing.Color COLOR_P1Avg = System.Drawing.Color.FromArgb(0, 128, 192);
        /// <summary>
        /// 項目1之average色彩
        /// </summary>
        public System.Drawing.Color Avg_1 { get { return COLOR_P1Avg; } set { COLOR_P1Avg = value; } }

        /// <summary>
        /// 項目2之average色彩
        /// </summary>
        private System.Drawing.Color COLOR_P2Avg = System.Drawing.Color.FromArgb(194, 41, 137);
        /// <summary>
        /// 項目2之average色彩
        /// </summary>
        public System.Drawing.Color Avg_2 { get { return COLOR_P2Avg; } set { COLOR_P2Avg = value; } }

        /// <summary>
        /// 項目3之average色彩
        /// </summary>
        private System.Drawing.Color COLOR_P3Avg = System.Drawing.Color.FromArgb(242, 121, 0);
        /// <summary>
        /// 項目3之average色彩
        /// </summary>
        public System.Drawing.Color Avg_3 { get { return COLOR_P3Avg; } set { COLOR_P3Avg = value; } }

        /// <summary>
        /// 項目1之列線範圍色彩
        /// </summary>
        private System.Drawing.Color COLOR_P1ALL = System.Drawing.Color.FromArgb(0, 0, 160);
        /// <summary>
        /// 項目1之列線範圍色彩
        /// </summary>
        public System.Drawing.Color Line_1 { get { return COLOR_P1ALL; } set { COLOR_P1ALL = value; } }

        /// <summary>
        /// 項目2之列線範圍色彩
        /// </summary>
        private System.Drawing.Color COLOR_P2ALL = System.Drawing.Color.FromArgb(113, 23, 115);
        /// <summary>
        /// 項目2之列線範圍色彩
        /// </summary>
        public System.Drawing.Color Line_2 { get { return COLOR_P2ALL; } set { COLOR_P2ALL = value; } }

        /// <summary>
        /// 項目3之列線範圍色彩
        /// </summary>
        private System.Drawing.Color COLOR_P3ALL = System.Drawing.Color.FromArgb(174, 87, 0);
        /// <summary>
        /// 項目3之列線範圍色彩
        /// </summary>
        public System.Drawing.Color Line_3 { get { return COLOR_P3ALL; } set { COLOR_P3ALL = value; } }

        /// <summary>
        /// 項目9之目標範圍色彩
        /// </summary>
        private System.Drawing.Color COLOR_Target = System.Drawing.Color.FromArgb(80, 226, 105);
        /// <summary>
        /// 項目9之目標範圍色彩
        /// </summary>
        public System.Drawing.Color TargetRange_1 { get { return COLOR_Target; } set { COLOR_Target = value; } }

        /// <summary>
        /// 項目10之目標範圍色彩
        /// </summary>
        private System.Drawing.Color COLOR_Target1 = System.Drawing.Color.FromArgb(255, 255, 192);
        /// <summary>
        /// 項目10之目標範圍色彩
        /// </summary>
        public System.Drawing.Color TargetRange_2 { get { return COLOR_Target1; } set { COLOR_Target1 = value; } }

    }
}
