/*
 * Three classes each describe one chart series: the week chart, the day chart and the 2D line
 * chart. Each has public settings for slot, colors, Y-axis position, marker and line width, plus
 * internal fields for names and computed data. Setting PSlot also rewrites SeriesName, so
 * SeriesName follows the slot only when the slot is assigned through the property. The week and
 * day constructors allocate an empty list and fixed-size arrays. The linear constructor stores
 * only the name and leaves its data fields unset.
 */
using System.Collections.Generic;
using System.Drawing;

namespace PCLinkMSChart
{
    /// <summary>
    /// 3D化週圖表數據準備
    /// </summary>
    public class Series_infomation_Week
    {


        #region PCLinkAPI屬性

        /// <summary>
        /// 項目slot
        /// </summary>
        /// <remarks>使用於設定SDAvgStruct結構之PSlot屬性值</remarks>
        private short PMeterSlotType;
        /// <summary>
        /// Writing PSlot also rebuilds SeriesName as "j" followed by the slot number, so 3 gives
        /// "j3". Writing SeriesName directly does not change the slot.
        /// </summary>
        public short PSlot
        {
            get { return PMeterSlotType; }
            set
            {
                PMeterSlotType = value;
                SeriesName = "j" + PMeterSlotType.ToString();
            }
        }


        /// <summary>
        /// 趨勢線的色彩(平滑化色彩) MSChart圖表一的趨勢線設定
        /// </summary>
        private System.Drawing.Color COLOR_Line = default_COLOR.COLOR_Line1;
        /// <summary>
        /// The default is read from default_COLOR.COLOR_Line1 when the object is built. Color is a
        /// value type, so a later change to that static does not reach instances that already
        /// exist.
        /// </summary>
        public Color Color_Line { get { return COLOR_Line; } set { COLOR_Line = value; } }

        /// <summary>
        /// 趨勢線的色彩(平均色彩) MSChart圖表二的趨勢線設定
        /// </summary>
        private System.Drawing.Color COLOR_Avg = default_COLOR.COLOR_Avg1;
        public Color Color_Avg { get { return COLOR_Avg; } set { COLOR_Avg = value; } }

        /// <summary>
        /// Y軸位置
        /// </summary>
        private MSchart_AxisType AxisType;
        /// <summary>
        /// Nothing assigns AxisType at construction, so it holds the enum's default value until
        /// set.
        /// </summary>
        public MSchart_AxisType YAxisType { get { return AxisType; } set { AxisType = value; } }

        /// <summary>
        /// 趨勢線的樣板
        /// </summary>
        private MSchart_MarkerStyle markStyle = MSchart_MarkerStyle.Triangle;
        public MSchart_MarkerStyle MarkStyle { get { return markStyle; } set { markStyle = value; } }

        /// <summary>
        /// 趨勢線的樣板大小
        /// </summary>
        private int iMarkSize = 10;
        /// <summary>
        /// No range check is made; the size is stored as given, including zero or negative values.
        /// </summary>
        public int MarkSize { get { return iMarkSize; } set { iMarkSize = value; } }

        /// <summary>
        /// 趨勢線的線寬
        /// </summary>
        private int iBorderWidth = 1;
        public int BorderWidth { get { return iBorderWidth; } set { iBorderWidth = value; } }

        /// <summary>
        /// Average趨勢線的樣板
        /// </summary>
        private MSchart_MarkerStyle markStyle_Avg = MSchart_MarkerStyle.Circle;
        public MSchart_MarkerStyle MarkStyle_Avg { get { return markStyle_Avg; } set { markStyle_Avg = value; } }
        #endregion


        #region 內部使用

        /// <summary>
        /// 項目名稱-作用於MSChart之趨勢線名稱
        /// </summary>
        /// <remarks>傳入值為一個字串</remarks>
        internal string sName = string.Empty;

        /// <summary>
        /// 項目名稱-作用於MSChart之SERIES名稱
        /// </summary>
        /// <remarks>PMeterSlotType會轉為此值</remarks>
        internal string SeriesName = string.Empty;

        /// <summary>
        /// 內部使用。趨勢線儲存數值的結構集合
        /// </summary>
        internal List<MPStandardWeekStruct> _MPDataList_Gen = null;

        /// <summary>
        /// 內部使用。趨勢線之平均值集合
        /// </summary>
        internal SDAvgStruct[] AvgData_Gen = null;

        /// <summary>
        /// 內部使用。趨勢線之平均值集合，主要在繪圖用。注意：此集合中含有平均值的前後數值
        /// </summary>
        internal SDAvgStruct[] AvgDataDraw_Gen = null;

        /// <summary>
        /// 內部使用。設定時間刻度的陣列
        /// </summary>
        internal string sMDate_Gen = "0000.00.00";


        #endregion

        /// <summary>
        /// Creates an empty list and two arrays of 168 entries (7 × 24) each; the array elements
        /// start at their default value until the computing code writes them.
        /// </summary>
        public Series_infomation_Week(string sTmp)
        {
            sName = sTmp;
            _MPDataList_Gen = new List<MPStandardWeekStruct>();
            // AvgData_Gen and AvgDataDraw_Gen are distinct arrays of equal length, so a write to
            // one never shows in the other.
            AvgData_Gen = new SDAvgStruct[168];
            AvgDataDraw_Gen = new SDAvgStruct[168];
            sMDate_Gen = "0000.00.00";
        }
    }

    /// <summary>
    /// 3D化日圖表數據準備
    /// </summary>
    public class Series_infomation_Time
    {

        #region PCLinkAPI屬性

        /// <summary>
        /// 項目slot
        /// </summary>
        /// <remarks>使用於設定SDAvgStruct結構之PSlot屬性值</remarks>
        private short PMeterSlotType;
        public short PSlot
        {
            get { return PMeterSlotType; }
            set
            {
                PMeterSlotType = value;
                SeriesName = "j" + PMeterSlotType.ToString();
            }
        }


        /// <summary>
        /// 趨勢線的色彩(平滑化色彩) MSChart圖表一的趨勢線設定
        /// </summary>
        private System.Drawing.Color COLOR_Line = default_COLOR.COLOR_Line1;
        public Color Color_Line { get { return COLOR_Line; } set { COLOR_Line = value; } }

        /// <summary>
        /// 趨勢線的色彩(平均色彩) MSChart圖表二的趨勢線設定
        /// </summary>
        private System.Drawing.Color COLOR_Avg = default_COLOR.COLOR_Avg1;
        public Color Color_Avg { get { return COLOR_Avg; } set { COLOR_Avg = value; } }

        /// <summary>
        /// Y軸位置
        /// </summary>
        private MSchart_AxisType AxisType;
        public MSchart_AxisType YAxisType { get { return AxisType; } set { AxisType = value; } }

        /// <summary>
        /// 趨勢線的樣板
        /// </summary>
        private MSchart_MarkerStyle markStyle = MSchart_MarkerStyle.Triangle;
        public MSchart_MarkerStyle MarkStyle { get { return markStyle; } set { markStyle = value; } }

        /// <summary>
        /// 趨勢線的樣板大小
        /// </summary>
        private int iMarkSize = 10;
        public int MarkSize { get { return iMarkSize; } set { iMarkSize = value; } }

        /// <summary>
        /// 趨勢線的線寬
        /// </summary>
        private int iBorderWidth = 1;
        public int BorderWidth { get { return iBorderWidth; } set { iBorderWidth = value; } }

        /// <summary>
        /// Average趨勢線的樣板
        /// </summary>
        private MSchart_MarkerStyle markStyle_Avg = MSchart_MarkerStyle.Circle;
        public MSchart_MarkerStyle MarkStyle_Avg { get { return markStyle_Avg; } set { markStyle_Avg = value; } }
        #endregion


        #region 內部使用

        /// <summary>
        /// 項目名稱-作用於MSChart之趨勢線名稱
        /// </summary>
        /// <remarks>傳入值為一個字串</remarks>
        internal string sName = string.Empty;

        /// <summary>
        /// 項目名稱-作用於MSChart之SERIES名稱
        /// </summary>
        /// <remarks>PMeterSlotType會轉為此值</remarks>
        internal string SeriesName = string.Empty;

        /// <summary>
        /// 內部使用。趨勢線儲存數值的結構集合
        /// </summary>
        internal List<MPStandDayStruct> _MPDataList_Gen;

        /// <summary>
        /// 內部使用。趨勢線之平均值集合
        /// </summary>
        internal SDAvgStruct[] AvgData_Gen = null;

        /// <summary>
        /// 內部使用。趨勢線之平均值集合，主要做過時模式繪製
        /// </summary>
        internal SDAvgStruct[] AvgData12_Gen = null;

        /// <summary>
        /// 內部使用。趨勢線之平均值集合，主要在繪圖用。注意：此集合中含有平均值的前後數值
        /// </summary>
        internal SDAvgStruct[] AvgDataDraw_Gen = null;

        /// <summary>
        /// 內部使用。設定時間刻度的陣列
        /// </summary>
        internal string sMDate_Gen = "0000.00.00";

        #endregion

        /// <summary>
        /// The day series gets three arrays of 96 entries (24 × 4) instead of the week's two arrays
        /// of 168.
        /// </summary>
        public Series_infomation_Time(string sTmp)
        {
            sName = sTmp;
            _MPDataList_Gen = new List<MPStandDayStruct>();
            AvgData_Gen = new SDAvgStruct[96];
            // AvgData12_Gen exists only on the day series and is sized like the other two arrays.
            AvgData12_Gen = new SDAvgStruct[96];
            AvgDataDraw_Gen = new SDAvgStruct[96];
            sMDate_Gen = "0000.00.00";
        }
    }

    /// <summary>
    /// 2DLine圖表數據準備
    /// </summary>
    public class Series_infomation_Linear
    {

        #region PCLinkAPI屬性

        /// <summary>
        /// 項目slot
        /// </summary>
        /// <remarks>使用於設定SDAvgStruct結構之PSlot屬性值</remarks>
        private short PMeterSlotType;
        public short PSlot
        {
            get { return PMeterSlotType; }
            set
            {
                PMeterSlotType = value;
                // As in the other two classes, the slot setter is the only place SeriesName is
                // derived.
                SeriesName = "j" + PMeterSlotType.ToString();
            }
        }


        /// <summary>
        /// 趨勢線的色彩(平滑化色彩) MSChart圖表一的趨勢線設定
        /// </summary>
        private System.Drawing.Color COLOR_Line = default_COLOR.COLOR_Line1;
        public Color Color_Line { get { return COLOR_Line; } set { COLOR_Line = value; } }

        /// <summary>
        /// 趨勢線的色彩(平均色彩) MSChart圖表二的趨勢線設定
        /// </summary>
        private System.Drawing.Color COLOR_Avg = default_COLOR.COLOR_Avg1;
        public Color Color_Avg { get { return COLOR_Avg; } set { COLOR_Avg = value; } }

        /// <summary>
        /// Y軸位置
        /// </summary>
        private MSchart_AxisType AxisType;
        public MSchart_AxisType YAxisType { get { return AxisType; } set { AxisType = value; } }

        /// <summary>
        /// 趨勢線的樣板
        /// </summary>
        private MSchart_MarkerStyle markStyle = MSchart_MarkerStyle.Triangle;
        public MSchart_MarkerStyle MarkStyle { get { return markStyle; } set { markStyle = value; } }

        /// <summary>
        /// 趨勢線的樣板大小
        /// </summary>
        private int iMarkSize = 10;
        public int MarkSize { get { return iMarkSize; } set { iMarkSize = value; } }

        /// <summary>
        /// 趨勢線的線寬
        /// </summary>
        private int iBorderWidth = 1;
        public int BorderWidth { get { return iBorderWidth; } set { iBorderWidth = value; } }

        #endregion


        #region 內部使用

        /// <summary>
        /// 項目名稱-作用於MSChart之趨勢線名稱
        /// </summary>
        /// <remarks>傳入值為一個字串</remarks>
        internal string sName = string.Empty;

        /// <summary>
        /// 項目名稱-作用於MSChart之SERIES名稱
        /// </summary>
        /// <remarks>PMeterSlotType會轉為此值</remarks>
        internal string SeriesName = string.Empty;

        /// <summary>
        /// 內部使用。趨勢線儲存數值的結構集合
        /// </summary>
        internal MPDataStruct[] YValues_Gen = null;

        /// <summary>
        /// 內部使用。趨勢線之所屬時間次數計算集合
        /// </summary>
        internal int[] XCount_Gen = null;

        /// <summary>
        /// Unlike the other working data this field is public, and the constructor does not set it.
        /// </summary>
        public FirstLastStruct _FirstLastList;

        #endregion

        /// <summary>
        /// Stores only the name; YValues_Gen and XCount_Gen stay null, so whatever fills them must
        /// run before anything reads them.
        /// </summary>
        public Series_infomation_Linear(string sTmp)
        {
            sName = sTmp;
        }
    }
}
