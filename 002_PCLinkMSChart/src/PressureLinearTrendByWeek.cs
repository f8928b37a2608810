/*
 * Plots one week of blood pressure and pulse readings in a WinForms chart. Systolic and diastolic
 * values go in an upper area and pulse in a lower one, and both share an X axis of hours in the
 * week, from 0 to 168. Callers first set the slot names, target ranges, axis titles and
 * Para1DataList, then call ExeQuery. ExeQuery resets the chart, groups the readings by date, plots
 * them, builds the daily average lines and writes the weekday labels. showChart must follow
 * ExeQuery: it adds the target strips, sets the Y ranges and binds each series to its area. Fixed
 * 168-slot average arrays carry state between decideData, addAvgLine and calculateAvg.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using System.Linq;

namespace PCLinkMSChart
{
    public partial class PressureLinearTrendByWeek : System.Windows.Forms.UserControl
    {
        #region 自定義 function 參數

        /// <summary>
        /// Formats handed to the PublicFunction helpers when each reading's date and time strings
        /// are turned into a day index and an hour; the constructor replaces these defaults.
        /// </summary>
        private string sDateFormat = "yyyy/MM/dd";
        private string sTimeFormat = "HH:mm";

        #endregion

        #region 參數

        /// <summary>
        /// One font instance shared by the axis labels of both areas, and one by the titles; chartInit
        /// assigns them on every rebuild instead of creating new fonts.
        /// </summary>
        private Font labelFont = new Font("Arial", 8);
        private Font titleFont = new Font("Arial", 9, System.Drawing.FontStyle.Bold);
        /// <summary>
        /// Palette supplied to the constructor. init copies its line and average colors once, while
        /// chartInit and ShowTargetRange read border, background, title and strip colors from it on
        /// every rebuild.
        /// </summary>
        private Chart_Color MSChart_Color;
        //顯示顏色
        private string[] _SlotName;
        private string[] _HiLoName;
        /// <summary>
        /// Supplies decideRank, which ExeQuery uses to fill _BPRank and _HRRank; created in init.
        /// </summary>
        private ChartPublicFunction _myPFunction;
        private Color _color_Sys;
        private Color _color_Dia;
        private Color _color_HR;
        private Color _color_SysAvg;
        private Color _color_DiaAvg;
        private Color _color_HRAvg;

        //顯示功能
        private MPUnitEnum _Para1Unit;
        private string _XaxisTitle;
        private string _BPYaxisTitle;
        private string _HRYaxisTitle;
        /// <summary>
        /// Offsets added to the base title positions in chartInit; like ElementPosition itself they
        /// are percentages of the chart size.
        /// </summary>
        private int _xTitle_Location_X, _xTitle_Location_Y, _xTitle_width, _xTitle_height;
        private int _BPTitle_Location_X, _BPTitle_Location_Y, _BPTitle_width, _BPTitle_height;
        private int _HRTitle_Location_X, _HRTitle_Location_Y, _HRTitle_width, _HRTitle_height;

        /// <summary>
        /// Word placed between the slot name and the value in average-point tooltips, with the
        /// value and unit on the next line.
        /// </summary>
        private string _strAvg;


        /// <summary>
        /// Labels that open each target strip tooltip, before the low~high range and the unit.
        /// </summary>
        private string str_Sys_TargetRange;
        private string str_Dia_TargetRange;
        private string str_HR_TargetRange;

        //基本參數
        private bool _bBPShowTargetRange;
        /// <summary>
        /// When set, the raw systolic and diastolic connecting lines stay empty and the
        /// interpolated daily average lines are drawn instead; _bHRShowAvg does the same for pulse.
        /// </summary>
        private bool _bBPShowAvg;
        private bool _bHRShowTargetRange;
        private bool _bHRShowAvg;
        /// <summary>
        /// Target bounds stored by the setPara1TargetRange_* methods, which throw rather than store
        /// a lower bound above the upper one.
        /// </summary>
        private float _Sys_Target_U;
        private float _Sys_Target_L;
        private float _Dia_Target_U;
        private float _Dia_Target_L;
        private float _HR_Target_U;
        private float _HR_Target_L;
        /// <summary>
        /// Observed extremes of the current readings, with BP covering both systolic and diastolic
        /// values; chartInit resets them and decideData widens them reading by reading.
        /// </summary>
        private float _BPYMax;
        private float _BPYMin;
        private float _HRYMax;
        private float _HRYMin;
        /// <summary>
        /// Each rank is the Y interval of its area and the step that showChart rounds the axis
        /// limits to; ExeQuery resets both to 0 before decideRank fills them.
        /// </summary>
        private float _BPRank;
        private float _HRRank;
        private string _BPShowUnit;
        private string _HRShowUnit;


        /// <summary>
        /// Input readings, read only by decideData; null is handled as an empty week.
        /// </summary>
        private List<BPDataStruct> _Para1DataList;
        /// <summary>
        /// Readings grouped into runs of consecutive records with the same date; each group's
        /// timeLink holds the readings with their hour-of-week slot in section0. Rebuilt on every
        /// ExeQuery.
        /// </summary>
        private List<BPStandardWeekStruct> _BPDataList;
        /// <summary>
        /// Weekday labels, where index 0 labels hour 0 of the X axis; changeAxisXLabel reads
        /// indexes 0 to 6, so a list passed to setWeekList needs at least seven entries.
        /// </summary>
        private List<string> _strWeekList;
        //圖顯示參數
        private TextOrientation _Xorientation = TextOrientation.Horizontal;
        private TextOrientation _BPorientation = TextOrientation.Rotated90;
        private TextOrientation _HRorientation = TextOrientation.Rotated90;

        //平均線一個小時一個點
        private SDAvgStruct[] AvgData_Sys = new SDAvgStruct[168];
        /// <summary>
        /// Each array has 168 slots, one for every hour of the week. The AvgData arrays hold
        /// running sums and counts, but decideData only adds at slot nDay*24, so at most seven
        /// slots get readings. The AvgDataDraw arrays receive the averages from calculateAvg,
        /// together with the straight-line fill between filled slots.
        /// </summary>
        private SDAvgStruct[] AvgDataDraw_Sys = new SDAvgStruct[168];
        private SDAvgStruct[] AvgData_Dia = new SDAvgStruct[168];
        private SDAvgStruct[] AvgDataDraw_Dia = new SDAvgStruct[168];
        private SDAvgStruct[] AvgData_HR = new SDAvgStruct[168];
        private SDAvgStruct[] AvgDataDraw_HR = new SDAvgStruct[168];

        #endregion

        #region functions

        /// <summary>
        /// The palette is stored before init runs, because init reads its line and average colors;
        /// InitializeComponent creates Chart1 before any later setup touches it.
        /// </summary>
        public PressureLinearTrendByWeek(string DateFormat, string TimeFormat, Chart_Color ChartColor)
        {
            sDateFormat = DateFormat;
            sTimeFormat = TimeFormat;
            MSChart_Color = ChartColor;
            InitializeComponent();
            init();

        }

        /// <summary>
        /// The default labels run Monday to Sunday, so day index 0 is labeled Monday unless
        /// setWeekList replaces the list.
        /// </summary>
        private void init()
        {
            _myPFunction = new ChartPublicFunction();
            _strWeekList = new List<string>();
            _strWeekList.Add("Monday");
            _strWeekList.Add("Tuesday");
            _strWeekList.Add("Wednesday");
            _strWeekList.Add("Thursday");
            _strWeekList.Add("Friday");
            _strWeekList.Add("Saturday");
            _strWeekList.Add("Sunday");
            _color_Sys = MSChart_Color.Line_1;
            _color_Dia = MSChart_Color.Line_2;
            _color_HR = MSChart_Color.Line_3;
            _color_SysAvg = MSChart_Color.Avg_1;
            _color_DiaAvg = MSChart_Color.Avg_2;
            _color_HRAvg = MSChart_Color.Avg_3;
        }

        #endregion

        #region 設定顯示參數
        /// <summary>
        /// 平均線的字顯示
        /// </summary>
        public string setShowAverage
        {
            set
            {
                _strAvg = value;
            }
        }
        public List<string> setWeekList
        {
            set
            {
                _strWeekList = value;
            }
        }
        /// <summary>
        /// Takes effect only on the next ExeQuery, which reads the list into grouped form; changing
        /// it afterwards does not alter the plotted points.
        /// </summary>
        public List<BPDataStruct> Para1DataList
        {
            get
            {
                return _Para1DataList;
            }
            set
            {
                _Para1DataList = value;
            }
        }

        //目標值區
        public void setPara1TargetRange_Sys(float mTargetUpper, float mTargetLow, string mTargetRange)
        {
            // Equal bounds are accepted and give a zero-width target strip; only a lower bound
            // above the upper one throws.
            if (mTargetLow > mTargetUpper)
            {
                throw new Exception("Upper value is greater than low value");
            }
            _Sys_Target_L = mTargetLow;
            _Sys_Target_U = mTargetUpper;
            str_Sys_TargetRange = mTargetRange;
        }
        public void setPara1TargetRange_Dia(float mTargetUpper, float mTargetLow, string mTargetRange)
        {
            if (mTargetLow > mTargetUpper)
            {
                throw new Exception("Upper value is greater than low value");
            }
            _Dia_Target_L = mTargetLow;
            _Dia_Target_U = mTargetUpper;
            str_Dia_TargetRange = mTargetRange;
        }
        public void setPara1TargetRange_HR(float mTargetUpper, float mTargetLow, string mTargetRange)
        {
            if (mTargetLow > mTargetUpper)
            {
                throw new Exception("Upper value is greater than low value");
            }
            _HR_Target_L = mTargetLow;
            _HR_Target_U = mTargetUpper;
            str_HR_TargetRange = mTargetRange;

        }

        //顯示的標題
        public void setAxisTitle(string xTitle, int xTitle_Location_X, int xTitle_Location_Y, int xTitle_width, int xTitle_height
                                , string BP_Title, int BPTitle_Location_X, int BPTitle_Location_Y, int BPTitle_width, int BPTitle_height
                                , string HR_Title, int HRTitle_Location_X, int HRTitle_Location_Y, int HRTitle_width, int HRTitle_height)
        {
            // Stores the titles and offsets only; chartInit applies them when ExeQuery rebuilds
            // the chart, so call this before ExeQuery.
            _XaxisTitle = xTitle;
            _BPYaxisTitle = BP_Title;
            _HRYaxisTitle = HR_Title;
            _xTitle_Location_X = xTitle_Location_X; _xTitle_Location_Y = xTitle_Location_Y; _xTitle_width = xTitle_width; _xTitle_height = xTitle_height;
            _BPTitle_Location_X = BPTitle_Location_X; _BPTitle_Location_Y = BPTitle_Location_Y; _BPTitle_width = BPTitle_width; _BPTitle_height = BPTitle_height;
            _HRTitle_Location_X = HRTitle_Location_X; _HRTitle_Location_Y = HRTitle_Location_Y; _HRTitle_width = HRTitle_width; _HRTitle_height = HRTitle_height;

        }
        public void setAxisTitle_Orientation(PublicFunction.ChartOrientation x_orientation, PublicFunction.ChartOrientation bp_orientation, PublicFunction.ChartOrientation hr_orientation)
        {
            //文字方向
            _Xorientation = (TextOrientation)x_orientation;
            // These enum casts map by numeric value, so each ChartOrientation member has to carry
            // the number of the TextOrientation member it stands for.
            _BPorientation = (TextOrientation)bp_orientation;
            _HRorientation = (TextOrientation)hr_orientation;
        }
        #endregion

        #region 開始呼叫function

        /// <summary>
        /// Stores the display options and asks decideRank for the BP and pulse ranks; the chart is
        /// rebuilt only if both ranks are found, and otherwise false is returned with the chart
        /// untouched. Order matters. chartInit recreates the areas and series and resets the
        /// extremes. decideData fills _BPDataList and the average sums. addPoint and addAvgLine
        /// turn those into points. changeAxisXLabel labels the HR area that chartInit created.
        /// </summary>
        public bool ExeQuery(MPUnitEnum mBPUnit, string mBPShowUnit, bool mBPShowTargetRange, bool mBPShowAvg
                                                       , string mHRShowUnit, bool mHRShowTargetRange, bool mHRShowAvg)
        {
            bool ret;
            bool bchartok;
            try
            {
                _Para1Unit = mBPUnit;
                _BPRank = _HRRank = 0;
                _BPShowUnit = mBPShowUnit;
                _bBPShowTargetRange = mBPShowTargetRange;
                _bBPShowAvg = mBPShowAvg;
                _HRShowUnit = mHRShowUnit;
                _bHRShowTargetRange = mHRShowTargetRange;
                _bHRShowAvg = mHRShowAvg;
                // BP sets the Pressure area's step and BP_HR the HR area's step; both are written
                // by reference.
                if ((!_myPFunction.decideRank(LTParaEnum.BP, _Para1Unit, ref _BPRank)) ||
                    (!_myPFunction.decideRank(LTParaEnum.BP_HR, _Para1Unit, ref _HRRank)))
                {
                    bchartok = false;
                }
                else
                {
                    chartInit();
                    decideData();
                    addPoint();
                    addAvgLine();
                    showChartInfo();
                    changeAxisXLabel();
                    bchartok = true;
                }

                ret = bchartok;
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return ret;
        }
        private void showChartInfo()
        {
            // Makes the three reading series show in the legend, after addAvgLine has decided the
            // legend entries for the line and average series.
            Chart1.Series["SysPoint"].IsVisibleInLegend = Chart1.Series["DiaPoint"].IsVisibleInLegend = Chart1.Series["HRPoint"].IsVisibleInLegend = true;
        }
        /// <summary>
        /// Must run after ExeQuery, since it uses the Pressure and HR areas and the named series
        /// that chartInit creates. It adds the target strips, sets each Y view to cover both the
        /// targets and the data, binds the series to their areas and repaints.
        /// </summary>
        public void showChart()
        {

            double yBPMax = 0;
            double yBPMin = 0;
            double yHRMax = 0;
            double yHRMin = 0;

            // The BP target flag adds the Pressure strips and the HR target flag the HR strip;
            // without either no strips appear after a fresh ExeQuery, because chartInit recreated
            // the areas.
            if (_bBPShowTargetRange || _bHRShowTargetRange)
            {
                ShowTargetRange();
            }


            // With data, each limit rounds outward to a multiple of the rank, leaving at least
            // half a rank of margin. For example, with rank 20 and a systolic target of 90 to 140,
            // max = ceil((140 + 10) / 20) * 20 = 160 and min = floor((90 - 10) / 20) * 20 = 80.
            // The diastolic target and the observed extremes can only widen this range.
            if ((_Para1DataList != null) && (_Para1DataList.Count > 0))
            {
                yBPMax = Math.Ceiling((Convert.ToSingle(_Sys_Target_U + (_BPRank / 2)) / _BPRank)) * _BPRank;
                yBPMin = Math.Floor((Convert.ToSingle(_Sys_Target_L - (_BPRank / 2)) / _BPRank)) * _BPRank;

                yBPMax = DataDefine.returnMax(yBPMax, Math.Ceiling((Convert.ToSingle(_Dia_Target_U + (_BPRank / 2)) / _BPRank)) * _BPRank);
                yBPMin = DataDefine.returnMin(yBPMin, Math.Floor((Convert.ToSingle(_Dia_Target_L - (_BPRank / 2)) / _BPRank)) * _BPRank);
                yBPMax = DataDefine.returnMax(yBPMax, Math.Ceiling((Convert.ToSingle(_BPYMax + (_BPRank / 2)) / _BPRank)) * _BPRank);
                yBPMin = DataDefine.returnMin(yBPMin, Math.Floor((Convert.ToSingle(_BPYMin - (_BPRank / 2)) / _BPRank)) * _BPRank);
                // Targets or readings lower than half a rank would round below zero, so the lower
                // limit is clamped at 0.
                if (yBPMin < 0) yBPMin = 0;

                // Pulse follows the same rounding with _HRRank: rank 10 and a target of 60 to 100
                // give ceil(105 / 10) * 10 = 110 and floor(55 / 10) * 10 = 50.
                yHRMax = Math.Ceiling((Convert.ToSingle(_HR_Target_U + (_HRRank / 2)) / _HRRank)) * _HRRank;
                yHRMin = Math.Floor((Convert.ToSingle(_HR_Target_L - (_HRRank / 2)) / _HRRank)) * _HRRank;
                yHRMax = DataDefine.returnMax(yHRMax, Math.Ceiling((Convert.ToSingle(_HRYMax + (_HRRank / 2)) / _HRRank)) * _HRRank);
                yHRMin = DataDefine.returnMin(yHRMin, Math.Floor((Convert.ToSingle(_HRYMin - (_HRRank / 2)) / _HRRank)) * _HRRank);
                if (yHRMin < 0) yHRMin = 0;
            }
            else
            {
                // With no readings the limits come from the DataDefine defaults for the unit; if
                // either lookup fails the method throws before touching the axes.
                if ((!DataDefine.decideNoDataMinMax(LTParaEnum.BP, _Para1Unit, ref yBPMax, ref yBPMin)) || (!DataDefine.decideNoDataMinMax(LTParaEnum.BP_HR, _Para1Unit, ref yHRMax, ref yHRMin)))
                {
                    throw new Exception("Fail to decide Para1 no data min & max");
                }
            }
            
            // The ranges are applied as scale views; chartInit left Minimum and Maximum as NaN, so
            // the axes themselves stay automatic.
            Chart1.ChartAreas["Pressure"].AxisY.ScaleView.Zoom(yBPMin, yBPMax);
            Chart1.ChartAreas["HR"].AxisY.ScaleView.Zoom(yHRMin, yHRMax);

            // These names must match the series added in chartInit; blood pressure series draw in
            // the Pressure area and pulse series in the HR area.
            Chart1.Series["SysPoint"].ChartArea = "Pressure";
            Chart1.Series["SysLine"].ChartArea = "Pressure";
            Chart1.Series["SysAvgLine"].ChartArea = "Pressure";
            Chart1.Series["SysAvgPoint"].ChartArea = "Pressure";

            Chart1.Series["DiaPoint"].ChartArea = "Pressure";
            Chart1.Series["DiaLine"].ChartArea = "Pressure";
            Chart1.Series["DiaAvgLine"].ChartArea = "Pressure";
            Chart1.Series["DiaAvgPoint"].ChartArea = "Pressure";

            Chart1.Series["HRPoint"].ChartArea = "HR";
            Chart1.Series["HRLine"].ChartArea = "HR";
            Chart1.Series["HRAvgLine"].ChartArea = "HR";
            Chart1.Series["HRAvgPoint"].ChartArea = "HR";


            Chart1.Invalidate();
        }
        /// <summary>
        /// 顯示目標區
        /// </summary>
        private void ShowTargetRange()
        {
            // With Interval left at its default, each strip is a single band that starts at
            // IntervalOffset and is StripWidth tall, so a target of 90 to 140 gives offset 90 and
            // width 50.
            StripLine Sys_UpRange = new StripLine();
            StripLine Dia_UpRange = new StripLine();
            StripLine HR_UpRange = new StripLine();


            // Each tooltip reads as the label, " :", low~high and then the unit text.
            Sys_UpRange.ToolTip = str_Sys_TargetRange + " :" + _Sys_Target_L.ToString() + "~" + _Sys_Target_U.ToString() + " " + _BPShowUnit;
            Dia_UpRange.ToolTip = str_Dia_TargetRange + " :" + _Dia_Target_L.ToString() + "~" + _Dia_Target_U.ToString() + " " + _BPShowUnit;
            HR_UpRange.ToolTip = str_HR_TargetRange + " :" + _HR_Target_L.ToString() + "~" + _HR_Target_U.ToString() + " " + _HRShowUnit;

            //Set Sys_Up StripLine
            Sys_UpRange.IntervalOffset = _Sys_Target_L;
            Sys_UpRange.StripWidth = _Sys_Target_U - _Sys_Target_L;
            Sys_UpRange.BackColor = MSChart_Color.TargetRange_1;
            //Set Dia_Up StripLine
            Dia_UpRange.IntervalOffset = _Dia_Target_L;
            Dia_UpRange.StripWidth = _Dia_Target_U - _Dia_Target_L;
            Dia_UpRange.BackColor = MSChart_Color.TargetRange_2;
            //Set HR_Up StripLine
            HR_UpRange.IntervalOffset = _HR_Target_L;
            HR_UpRange.StripWidth = _HR_Target_U - _HR_Target_L;
            // The HR strip reuses TargetRange_1, the same color as the systolic strip.
            HR_UpRange.BackColor = MSChart_Color.TargetRange_1;

            //清除原來的target值，重畫
            Chart1.ChartAreas["Pressure"].AxisY.StripLines.Clear();
            if (_bBPShowTargetRange)
            {
                Chart1.ChartAreas["Pressure"].AxisY.StripLines.Add(Sys_UpRange);
                Chart1.ChartAreas["Pressure"].AxisY.StripLines.Add(Dia_UpRange);
            }

            Chart1.ChartAreas["HR"].AxisY.StripLines.Clear();
            if (_bHRShowTargetRange)
            {
                Chart1.ChartAreas["HR"].AxisY.StripLines.Add(HR_UpRange);
            }
        }

        /// <summary>
        /// 面板初始化
        /// </summary>
        private void chartInit()
        {

            // Max starts at 0 and min at 999 so the first reading replaces both; with no readings
            // they keep these values, and showChart then takes its no-data branch instead of using
            // them.
            _BPYMax = _HRYMax = 0;
            _BPYMin = _HRYMin = 999;

            //畫面格式初始化

            Chart1.BorderSkin.PageColor = MSChart_Color.BorderSkinPage_Color;

            Chart1.BorderlineColor = MSChart_Color.Border_line;
            if (MSChart_Color.Border_Skin_Style_3D)
            {
                Chart1.BorderSkin.SkinStyle = BorderSkinStyle.Emboss;
            }
            else
            {
                Chart1.BorderSkin.SkinStyle = BorderSkinStyle.None;
            }
            Chart1.BackColor = MSChart_Color.Background;
            // The chart then swallows nonfatal drawing errors instead of throwing them while it
            // paints.
            Chart1.SuppressExceptions = true;

            //標題初始化
            Chart1.Titles.Clear();
            Title Xtitle = Chart1.Titles.Add(_XaxisTitle);
            Xtitle.TextOrientation = _Xorientation;
            Xtitle.Font = titleFont;
            Xtitle.ForeColor = MSChart_Color.X_axis_Title;

            Title BPTitle = Chart1.Titles.Add(_BPYaxisTitle);
            BPTitle.TextOrientation = _BPorientation;
            BPTitle.Font = titleFont;
            BPTitle.ForeColor = MSChart_Color.Y_axis_Title;

            // Positions are percentages of the chart. The X title defaults to x 80, y 92, 20 wide
            // and 5 high, just below the HR area, which ends at 90; the setAxisTitle offsets shift
            // and resize it from these base values.
            Xtitle.Position = new ElementPosition(80 + _xTitle_Location_X, 92 + _xTitle_Location_Y, 20 + _xTitle_width, 5 + _xTitle_height);
            // The BP title defaults to the left edge beside the upper area (y 10 to 50), and the
            // HR title added below sits beside the lower area (y 50 to 90).
            BPTitle.Position = new ElementPosition(1 + _BPTitle_Location_X, 10 + _BPTitle_Location_Y, 5 + _BPTitle_width, 40 + _BPTitle_height);

            // Removing every area also drops the designer's Default area and any strips from an
            // earlier run, so only Pressure and HR exist afterwards.
            Chart1.ChartAreas.Clear();
            Chart1.ChartAreas.Add("Pressure");
            Chart1.ChartAreas.Add("HR");

            //設定Y軸的另一個Axis
            Chart1.ChartAreas["HR"].AlignmentOrientation = AreaAlignmentOrientations.Vertical;
            Chart1.ChartAreas["HR"].AlignmentStyle = AreaAlignmentStyles.All;
            Chart1.ChartAreas["HR"].AlignWithChartArea = "Pressure";

            Title HRTitle = Chart1.Titles.Add(_HRYaxisTitle);
            HRTitle.TextOrientation = _HRorientation;
            HRTitle.Font = titleFont;
            HRTitle.ForeColor = MSChart_Color.Y_axis_Title;
            HRTitle.Position = new ElementPosition(1 + _HRTitle_Location_X, 50 + _HRTitle_Location_Y, 5 + _HRTitle_width, 40 + _HRTitle_height);

            foreach (ChartArea ca in Chart1.ChartAreas)
            {
                ca.BorderColor = MSChart_Color.Border_Color;
                ca.AxisY.MajorTickMark.LineColor = MSChart_Color.Y_axis_Line;
                ca.AxisX.MajorTickMark.LineColor = MSChart_Color.X_axis_Line;
                ca.BackColor = MSChart_Color.Background;

                // NaN makes both limits automatic again; showChart applies the real ranges through
                // the scale view.
                ca.AxisY.Minimum = Double.NaN;
                ca.AxisY.Maximum = Double.NaN;
                ca.AxisY.ScaleView.Zoomable = true;

                ca.AxisY.IsLogarithmic = false;
                ca.AxisY.ScrollBar.Enabled = false;

                ca.AxisY.LineColor = MSChart_Color.Y_axis_Line;
                ca.AxisY.LabelStyle.Font = labelFont;
                ca.AxisY.LabelStyle.ForeColor = MSChart_Color.Y_axis_Fore;
                ca.AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
                ca.AxisY.MajorGrid.LineColor = MSChart_Color.Y_axis_Line;

                ca.AxisX.LabelStyle.ForeColor = MSChart_Color.X_axis_Fore;
                ca.AxisX.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
                ca.AxisX.LineColor = MSChart_Color.X_axis_Line;
                ca.AxisX.MajorGrid.LineColor = MSChart_Color.X_axis_Line;
                ca.AxisX.ScrollBar.Enabled = false;

                //水平軸 這裡是7天的表現方式
                ca.AxisX.Maximum = 168;
                ca.AxisX.Interval = 24;
                ca.AxisX.IsStartedFromZero = true;
            }

            //BPArea
            Chart1.ChartAreas["Pressure"].AxisY.Interval = _BPRank;
            Chart1.ChartAreas["Pressure"].AxisX.LabelStyle.Enabled = false;
            Chart1.ChartAreas["Pressure"].AxisX.MajorTickMark.TickMarkStyle = TickMarkStyle.None;

            Chart1.ChartAreas["Pressure"].Position.X = 3;
            Chart1.ChartAreas["Pressure"].Position.Y = 2;
            Chart1.ChartAreas["Pressure"].Position.Width = 90;
            Chart1.ChartAreas["Pressure"].Position.Height = 53;
            Chart1.ChartAreas["Pressure"].BorderDashStyle = ChartDashStyle.Solid;

            // Both areas start X at hour 0 so their slots line up with each other.
            Chart1.ChartAreas["Pressure"].AxisX.Minimum = 0;


            //HRArea
            Chart1.ChartAreas["HR"].AxisY.Interval = _HRRank;
            Chart1.ChartAreas["HR"].AxisX.LabelStyle.Font = labelFont;
            Chart1.ChartAreas["HR"].AxisX.LabelStyle.Enabled = true;
            Chart1.ChartAreas["HR"].AxisX.MajorTickMark.TickMarkStyle = TickMarkStyle.OutsideArea;
            Chart1.ChartAreas["HR"].Position.X = 3;
            Chart1.ChartAreas["HR"].Position.Y = 55;
            Chart1.ChartAreas["HR"].Position.Width = 90;
            Chart1.ChartAreas["HR"].Position.Height = 35;
            Chart1.ChartAreas["HR"].BorderDashStyle = ChartDashStyle.Solid;

            Chart1.ChartAreas["HR"].AxisX.Minimum = 0;

            //SYS, DIA,SysAvg,DiaAvg畫在Pressure
            //HR畫在HR
            Chart1.Series.Clear();
            Chart1.Series.Add("SysPoint");
            Chart1.Series.Add("SysLine");
            Chart1.Series.Add("DiaPoint");
            Chart1.Series.Add("DiaLine");
            Chart1.Series.Add("HRPoint");
            Chart1.Series.Add("HRLine");
            Chart1.Series.Add("SysAvgPoint");
            Chart1.Series.Add("SysAvgLine");
            Chart1.Series.Add("DiaAvgPoint");
            Chart1.Series.Add("DiaAvgLine");
            Chart1.Series.Add("HRAvgPoint");
            Chart1.Series.Add("HRAvgLine");


            Chart1.Series["SysPoint"].YAxisType = AxisType.Primary;
            Chart1.Series["SysPoint"].ChartType = SeriesChartType.Point;
            Chart1.Series["SysPoint"].MarkerStyle = DataDefine.MarkerStyle_1;
            Chart1.Series["SysPoint"].MarkerSize = 10;
            Chart1.Series["SysPoint"].MarkerColor = _color_Sys;
            Chart1.Series["SysLine"].Color = _color_Sys;
            Chart1.Series["SysLine"].ChartType = SeriesChartType.Line;
            Chart1.Series["SysLine"].MarkerSize = 0;
            Chart1.Series["SysLine"].BorderWidth = 2;
            Chart1.Series["SysAvgPoint"].ChartType = SeriesChartType.Point;
            Chart1.Series["SysAvgPoint"].MarkerStyle = DataDefine.MarkerStyle_AVG;
            Chart1.Series["SysAvgPoint"].MarkerSize = 10;
            Chart1.Series["SysAvgPoint"].MarkerColor = _color_SysAvg;
            Chart1.Series["SysAvgLine"].Color = _color_SysAvg;
            Chart1.Series["SysAvgLine"].ChartType = SeriesChartType.Line;
            Chart1.Series["SysAvgLine"].MarkerSize = 0;
            Chart1.Series["SysAvgLine"].BorderWidth = 1;


            Chart1.Series["DiaPoint"].YAxisType = AxisType.Primary;
            Chart1.Series["DiaPoint"].ChartType = SeriesChartType.Point;
            Chart1.Series["DiaPoint"].MarkerStyle = DataDefine.MarkerStyle_2;
            Chart1.Series["DiaPoint"].MarkerSize = 10;
            Chart1.Series["DiaPoint"].MarkerColor = _color_Dia;
            Chart1.Series["DiaLine"].Color = _color_Dia;
            Chart1.Series["DiaLine"].ChartType = SeriesChartType.Line;
            Chart1.Series["DiaLine"].MarkerSize = 0;
            Chart1.Series["DiaLine"].BorderWidth = 1;
            Chart1.Series["DiaAvgPoint"].ChartType = SeriesChartType.Point;
            Chart1.Series["DiaAvgPoint"].MarkerStyle = DataDefine.MarkerStyle_AVG;
            Chart1.Series["DiaAvgPoint"].MarkerSize = 10;
            Chart1.Series["DiaAvgPoint"].MarkerColor = _color_DiaAvg;
            Chart1.Series["DiaAvgLine"].Color = _color_DiaAvg;
            Chart1.Series["DiaAvgLine"].ChartType = SeriesChartType.Line;
            Chart1.Series["DiaAvgLine"].MarkerSize = 0;
            Chart1.Series["DiaAvgLine"].BorderWidth = 1;

            Chart1.Series["HRPoint"].YAxisType = AxisType.Primary;
            Chart1.Series["HRPoint"].ChartType = SeriesChartType.Point;
            Chart1.Series["HRPoint"].MarkerStyle = DataDefine.MarkerStyle_3;
            Chart1.Series["HRPoint"].MarkerSize = 10;
            Chart1.Series["HRPoint"].MarkerColor = _color_HR;
            Chart1.Series["HRLine"].Color = _color_HR;
            Chart1.Series["HRLine"].ChartType = SeriesChartType.Line;
            Chart1.Series["HRLine"].MarkerSize = 0;
            Chart1.Series["HRLine"].BorderWidth = 1;
            Chart1.Series["HRAvgPoint"].ChartType = SeriesChartType.Point;
            Chart1.Series["HRAvgPoint"].MarkerStyle = DataDefine.MarkerStyle_AVG;
            Chart1.Series["HRAvgPoint"].MarkerSize = 10;
            Chart1.Series["HRAvgPoint"].MarkerColor = _color_HRAvg;
            Chart1.Series["HRAvgLine"].Color = _color_HRAvg;
            Chart1.Series["HRAvgLine"].ChartType = SeriesChartType.Line;
            Chart1.Series["HRAvgLine"].MarkerSize = 0;
            Chart1.Series["HRAvgLine"].BorderWidth = 1;
        }
        /// <summary>
        /// 分析資料
        /// </summary>
        private void decideData()
        {
            // Gives each reading its hour-of-week slot, groups readings into runs that share a
            // date, sums values into the daily average slots and tracks the BP and pulse extremes.
            // Records need to arrive ordered by date: a date that comes back after a different one
            // opens a second group.
            BPStandardWeekStruct tmpBPStandardWeek;
            // One instance is refilled for every reading and added to the current group at the end
            // of the loop body.
            BPStandWeekTimeStruct tmpBPStandardWeekTime = new BPStandWeekTimeStruct();
            String tmpDate;
            // Starting value for the previous date, so the first record opens a group unless its
            // date equals this string.
            String tmpLastDate = "0000.00.00";

            _BPDataList = new List<BPStandardWeekStruct>();
            initAvgDataArray();
            if (_Para1DataList != null)
            {
                for (int i = 0; i < _Para1DataList.Count; i++)
                {
                    tmpBPStandardWeekTime.SysValue = _Para1DataList[i].SysValue;
                    tmpBPStandardWeekTime.DiaValue = _Para1DataList[i].DiaValue;
                    // Convert.ToInt16 throws OverflowException for values outside the Int16 range.
                    tmpBPStandardWeekTime.HRValue = Convert.ToInt16(_Para1DataList[i].HRValue);
                    tmpBPStandardWeekTime.mTime = _Para1DataList[i].mTime;
                    //OSTime
                    short nHour = (short)PublicFunction.transOSTime_Hour(_Para1DataList[i].mTime, sTimeFormat);

                    tmpDate = _Para1DataList[i].mDate;
                    // Day index for both the slot and the average arrays; it has to be 0 to 6,
                    // because AvgData_* hold 168 entries and are indexed at nDay*24.
                    short nDay = PublicFunction.decideDay(tmpDate, sDateFormat);


                    if (tmpDate != tmpLastDate)
                    {
                        tmpBPStandardWeek = new BPStandardWeekStruct();
                        tmpBPStandardWeek.mDate = tmpDate;
                        tmpBPStandardWeek.timeLink = new List<BPStandWeekTimeStruct>();
                        _BPDataList.Add(tmpBPStandardWeek);
                        tmpLastDate = tmpDate;
                    }

                    //在mmHgData的記錄
                    tmpBPStandardWeekTime.section0 = (short)(nDay * 24 + nHour);

                    //在平均線記錄
                    AvgData_Sys[nDay * 24].Avg += _Para1DataList[i].SysValue;
                    AvgData_Sys[nDay * 24].recCount += 1;

                    AvgData_Dia[nDay * 24].Avg += _Para1DataList[i].DiaValue;
                    AvgData_Dia[nDay * 24].recCount += 1;

                    AvgData_HR[nDay * 24].Avg += _Para1DataList[i].HRValue;
                    AvgData_HR[nDay * 24].recCount += 1;


                    //在最大最小值記錄
                    if (tmpBPStandardWeekTime.SysValue > _BPYMax) _BPYMax = tmpBPStandardWeekTime.SysValue;
                    if (tmpBPStandardWeekTime.SysValue < _BPYMin) _BPYMin = tmpBPStandardWeekTime.SysValue;
                    if (tmpBPStandardWeekTime.DiaValue > _BPYMax) _BPYMax = tmpBPStandardWeekTime.DiaValue;
                    if (tmpBPStandardWeekTime.DiaValue < _BPYMin) _BPYMin = tmpBPStandardWeekTime.DiaValue;

                    if (tmpBPStandardWeekTime.HRValue > _HRYMax) _HRYMax = tmpBPStandardWeekTime.HRValue;
                    if (tmpBPStandardWeekTime.HRValue < _HRYMin) _HRYMin = tmpBPStandardWeekTime.HRValue;

                    // Appends to the newest group, which is either the one just opened for this
                    // date or the run it continues.
                    _BPDataList[_BPDataList.Count - 1].timeLink.Add(tmpBPStandardWeekTime);
                }
            }
        }
        /// <summary>
        /// 在圖Series上加資料
        /// </summary>
        private void addPoint()
        {

            // Plots every reading as markers with tooltips, optionally joins them in slot order,
            // and pins each point series to both ends of the week. It reads _BPDataList from
            // decideData.
            Int32 intSectionStart;
            float _BPValue;
            float _DiaValue;
            float _HRValue;
            string _ToolTip;
            Series sysPoint = null;
            Series diaPoint = null;
            Series hrPoint = null;
            List<BPStandardWeekStruct> nData = null;

            sysPoint = Chart1.Series["SysPoint"];
            diaPoint = Chart1.Series["DiaPoint"];
            hrPoint = Chart1.Series["HRPoint"];
            nData = _BPDataList;

            // Legend text comes from the slot names: 0 systolic, 1 diastolic, 2 pulse. Fewer than
            // three entries makes this throw IndexOutOfRangeException.
            sysPoint.LegendText = _SlotName[0];
            diaPoint.LegendText = _SlotName[1];
            hrPoint.LegendText = _SlotName[2];

            List<Point_data> temp_PointList = new List<Point_data>();

            sysPoint.Points.Clear();
            diaPoint.Points.Clear();
            hrPoint.Points.Clear();
            int iPoint = 0;
            for (int i = 0; i < nData.Count; i++)
            {
                for (int j = 0; j < nData[i].timeLink.Count; j++)
                {
                    //水平軸
                    intSectionStart = nData[i].timeLink[j].section0;
                    _BPValue = nData[i].timeLink[j].SysValue;
                    // The tooltip gives the slot name, the value and the unit in parentheses, then
                    // the date and time on a second line.
                    _ToolTip = _SlotName[0] + ": " + _BPValue.ToString() + " (" + _BPShowUnit + ") ";
                    _ToolTip += System.Environment.NewLine + nData[i].mDate + " " + nData[i].timeLink[j].mTime;
                    sysPoint.Points.AddXY(intSectionStart, _BPValue);
                    sysPoint.Points[sysPoint.Points.Count - 1].ToolTip = _ToolTip;

                    _DiaValue = nData[i].timeLink[j].DiaValue;
                    _ToolTip = _SlotName[1] + ": " + _DiaValue.ToString() + " (" + _BPShowUnit + ") ";
                    _ToolTip += System.Environment.NewLine + nData[i].mDate + " " + nData[i].timeLink[j].mTime;
                    diaPoint.Points.AddXY(intSectionStart, _DiaValue);
                    diaPoint.Points[diaPoint.Points.Count - 1].ToolTip = _ToolTip;

                    _HRValue = nData[i].timeLink[j].HRValue;
                    _ToolTip = _SlotName[2] + ": " + _HRValue.ToString() + " (" + _HRShowUnit + ") ";
                    _ToolTip += System.Environment.NewLine + nData[i].mDate + " " + nData[i].timeLink[j].mTime;
                    hrPoint.Points.AddXY(intSectionStart, _HRValue);
                    hrPoint.Points[hrPoint.Points.Count - 1].ToolTip = _ToolTip;


                    // Kept so the connecting lines can be drawn in slot order once all groups have
                    // been read.
                    temp_PointList.Add(new Point_data() { iIndex = intSectionStart, Value_Sys = _BPValue, Value_Dia = _DiaValue, Value_HR = _HRValue });

                    iPoint++;
                }
            }
            // Raw lines are drawn only when averages are off. Sorting by slot matters because
            // groups follow input order, which need not follow weekday order; OrderBy is stable,
            // so readings in the same hour keep their input order.
            if (!_bBPShowAvg)
            {
                temp_PointList = temp_PointList.OrderBy(x => x.iIndex).ToList();
                foreach (Point_data post_Point in temp_PointList)
                {
                    Chart1.Series["SysLine"].Points.AddXY(post_Point.iIndex, post_Point.Value_Sys);
                    Chart1.Series["DiaLine"].Points.AddXY(post_Point.iIndex, post_Point.Value_Dia);

                }

            }
            // Sorting a second time changes nothing when the BP branch has already ordered the
            // list.
            if (!_bHRShowAvg)
            {
                temp_PointList = temp_PointList.OrderBy(x => x.iIndex).ToList();
                foreach (Point_data post_Point in temp_PointList)
                {
                    Chart1.Series["HRLine"].Points.AddXY(post_Point.iIndex, post_Point.Value_HR);
                }
            }
            //在水平軸兩端加資料
            sysPoint.Points.AddXY(0, 0);
            sysPoint.Points.AddXY(168, 0);
            sysPoint.Points[iPoint].MarkerSize = 0;
            sysPoint.Points[iPoint + 1].MarkerSize = 0;

            diaPoint.Points.AddXY(0, 0);
            diaPoint.Points.AddXY(168, 0);
            diaPoint.Points[iPoint].MarkerSize = 0;
            diaPoint.Points[iPoint + 1].MarkerSize = 0;

            hrPoint.Points.AddXY(0, 0);
            hrPoint.Points.AddXY(168, 0);
            hrPoint.Points[iPoint].MarkerSize = 0;
            hrPoint.Points[iPoint + 1].MarkerSize = 0;
        }

        /// <summary>
        ///  平均線
        /// </summary>
        private void addAvgLine()
        {
            // Builds the daily average markers and their connecting lines. Only the average lines
            // can appear in the legend, and only for groups whose flag is set; the raw lines and
            // the average markers are always hidden from it.
            Chart1.Series["SysAvgPoint"].Points.Clear();
            Chart1.Series["SysAvgLine"].Points.Clear();
            Chart1.Series["DiaAvgPoint"].Points.Clear();
            Chart1.Series["DiaAvgLine"].Points.Clear();
            Chart1.Series["HRAvgPoint"].Points.Clear();
            Chart1.Series["HRAvgLine"].Points.Clear();
            Chart1.Series["SysLine"].IsVisibleInLegend = Chart1.Series["DiaLine"].IsVisibleInLegend = Chart1.Series["HRLine"].IsVisibleInLegend = Chart1.Series["SysAvgPoint"].IsVisibleInLegend = Chart1.Series["DiaAvgPoint"].IsVisibleInLegend = Chart1.Series["HRAvgPoint"].IsVisibleInLegend = false;
            Chart1.Series["SysAvgLine"].IsVisibleInLegend = Chart1.Series["DiaAvgLine"].IsVisibleInLegend = _bBPShowAvg;
            Chart1.Series["HRAvgLine"].IsVisibleInLegend = _bHRShowAvg;
            float _avg;
            FirstLastStruct firstLast;


            if (_bBPShowAvg)
            {
                // Pass 0 handles systolic and pass 1 diastolic; calculateAvg also uses the index to
                // pick the point series, slot name and unit.
                for (int i = 0; i < 2; i++)
                {
                    if (i == 0)
                    {
                        //AvgData_Sys是原始值，AvgDataDraw_Sys是經過填補的值
                        firstLast = calculateAvg(AvgData_Sys, ref AvgDataDraw_Sys, i);
                    }
                    else
                    {
                        firstLast = calculateAvg(AvgData_Dia, ref AvgDataDraw_Dia, i);
                    }
                    // firstIdx is -1 when no slot has a reading, and then no line is drawn.
                    // Otherwise the line runs from the first filled slot to the last, through the
                    // interpolated values, and nothing is drawn outside that span.
                    if (firstLast.firstIdx >= 0)
                    {
                        for (int j = firstLast.firstIdx; j <= firstLast.lastIdx; j++)
                        {

                            if (i == 0)
                            {
                                _avg = AvgDataDraw_Sys[j].Avg;
                                Chart1.Series["SysAvgLine"].Points.AddXY(j, _avg);
                            }
                            else if (i == 1)
                            {
                                _avg = AvgDataDraw_Dia[j].Avg;
                                Chart1.Series["DiaAvgLine"].Points.AddXY(j, _avg);
                            }
                        }
                    }
                }
            }



            if (_bHRShowAvg)
            {
                // Index 2 selects the pulse series, slot name and unit inside calculateAvg.
                firstLast = calculateAvg(AvgData_HR, ref AvgDataDraw_HR, 2);
                if (firstLast.firstIdx >= 0)
                {
                    for (int j = firstLast.firstIdx; j <= firstLast.lastIdx; j++)
                    {
                        _avg = AvgDataDraw_HR[j].Avg;
                        Chart1.Series["HRAvgLine"].Points.AddXY(j, _avg);
                    }
                }
            }
        }

        /// <summary>
        /// 算出平均值
        /// </summary>
        /// <param name="AvgData"></param>
        /// <param name="AvgDataDraw"></param>
        /// <param name="iSysDiaHR"></param>
        /// <returns></returns>
        private FirstLastStruct calculateAvg(SDAvgStruct[] AvgData, ref SDAvgStruct[] AvgDataDraw, int iSysDiaHR)
        {
            // Works in two passes. First, each slot with readings gets its average and count
            // copied into AvgDataDraw and a marker with a tooltip in the matching AvgPoint series,
            // and the first and last such slots are recorded for return. Second, the empty slots
            // between filled ones are filled along a straight line so the line series has a value
            // at every slot it draws.
            bool bok;
            FirstLastStruct fls;
            float _avg;

            float slope;
            int j;
            //算出平均值，並記下起始位置
            fls.firstIdx = -1;
            fls.lastIdx = -1;
            for (int i = 0; i < AvgData.Length; i++)
            {
                if (AvgData[i].recCount > 0)
                {
                    // The average is the sum over the count before ProRound is applied; for
                    // example, two readings summing to 250 give 125.
                    _avg = ChartPublicFunction.ProRound(AvgData[i].Avg / AvgData[i].recCount, 1);
                    AvgDataDraw[i].Avg = _avg;
                    AvgDataDraw[i].recCount = AvgData[i].recCount;
                    string strTooltip;
                    //ToolTip
                    if (iSysDiaHR == 0)
                    {
                        strTooltip = _SlotName[0] + " " + _strAvg + System.Environment.NewLine + _avg.ToString() + " (" + this._BPShowUnit + ")";
                        Chart1.Series["SysAvgPoint"].Points.AddXY(i, _avg);
                        Chart1.Series["SysAvgPoint"].Points[Chart1.Series["SysAvgPoint"].Points.Count - 1].ToolTip = strTooltip;
                    }
                    else if (iSysDiaHR == 1)
                    {
                        strTooltip = _SlotName[1] + " " + _strAvg + System.Environment.NewLine + _avg.ToString() + " (" + this._BPShowUnit + ")";
                        Chart1.Series["DiaAvgPoint"].Points.AddXY(i, _avg);
                        Chart1.Series["DiaAvgPoint"].Points[Chart1.Series["DiaAvgPoint"].Points.Count - 1].ToolTip = strTooltip;
                    }
                    else
                    {
                        strTooltip = _SlotName[2] + " " + _strAvg + System.Environment.NewLine + _avg.ToString() + " (" + this._HRShowUnit + ")";
                        Chart1.Series["HRAvgPoint"].Points.AddXY(i, _avg);
                        Chart1.Series["HRAvgPoint"].Points[Chart1.Series["HRAvgPoint"].Points.Count - 1].ToolTip = strTooltip;
                    }
                    if (fls.firstIdx == -1)
                    {
                        fls.firstIdx = i;
                    }
                    fls.lastIdx = i;                 
                }
            }
            //將中間的空白點補足到LASTIDX
            if (fls.firstIdx >= 0)
            {
                // Walks the filled slots in order. From filled slot i it finds the next filled
                // slot j and steps evenly between them: with 120 at slot 0 and 130 at slot 48, the
                // slope is 10 / 48 ≈ 0.208, so slot 24 becomes 125. When no later filled slot
                // exists the loop stops, and slots after the last one keep 0.
                for (int i = fls.firstIdx; i < AvgDataDraw.Length; i++)
                {
                    bok = false;
                    if (AvgDataDraw[i].recCount > 0)
                    {
                        for (j = i + 1; j < AvgDataDraw.Length; j++)
                        {
                            if (AvgDataDraw[j].recCount > 0)
                            {
                                bok = true;
                                break;
                            }
                        }

                        if (!bok)
                        {
                            break;
                        }
                        slope = (AvgDataDraw[j].Avg - AvgDataDraw[i].Avg) / (j - i);
                        for (int k = i + 1; k < j; k++)
                        {
                            // Each value builds on the one before it, so slot k equals the start
                            // value plus slope × (k - i), up to float rounding.
                            AvgDataDraw[k].Avg = AvgDataDraw[k - 1].Avg + slope;
                        }
                        // Setting i to j - 1 lets the loop's i++ resume at j, skipping the slots
                        // that were just filled.
                        i = j - 1;
                    }
                }
            }
            return fls;
        }

        /// <summary>
        /// 平均線初始化
        /// </summary>
        private void initAvgDataArray()
        {
            // Clears the sums, counts and drawn averages of all three groups so each ExeQuery
            // starts from an empty week; otherwise calculateAvg would mix in readings from the
            // previous run.
            for (int i = 0; i < AvgData_Sys.Length; i++)
            {
                AvgData_Sys[i].Avg = 0;
                AvgData_Sys[i].recCount = 0;
                AvgDataDraw_Sys[i].Avg = 0;
                AvgDataDraw_Sys[i].recCount = 0;
            }
            for (int i = 0; i < AvgData_Dia.Length; i++)
            {
                AvgData_Dia[i].Avg = 0;
                AvgData_Dia[i].recCount = 0;
                AvgDataDraw_Dia[i].Avg = 0;
                AvgDataDraw_Dia[i].recCount = 0;
            }
            for (int i = 0; i < AvgData_HR.Length; i++)
            {
                AvgData_HR[i].Avg = 0;
                AvgData_HR[i].recCount = 0;
                AvgDataDraw_HR[i].Avg = 0;
                AvgDataDraw_HR[i].recCount = 0;
            }
        }

        /// <summary>
        /// 水平軸資料改變
        /// </summary>
        private void changeAxisXLabel()
        {
            // Replaces the HR axis numbers with weekday names. Label i spans i*24 to i*24 + 20;
            // the third, for example, covers 48 to 68, so each name sits inside its own day. Only
            // the HR area gets labels, because the Pressure area's X labels are hidden.
            double offset = 0, m_stripWidth = 20;
            Chart1.ChartAreas["HR"].AxisX.CustomLabels.Clear();
            for (int i = 0; i < 7; i++)
            {
                Chart1.ChartAreas["HR"].AxisX.CustomLabels.Add(i * 24 - offset, i * 24 + m_stripWidth, _strWeekList[i]);
            }
        }

        /// <summary>
        /// Returns fixed axis limits for a parameter and unit when there is no data. Only the
        /// listed pairs set the ref values and return true; any other combination, BP and BP_HR
        /// included, leaves both values unchanged and returns false. Exceptions are caught and also
        /// give false.
        /// </summary>
        private bool decideNoDataMinMax(LTParaEnum mPara, MPUnitEnum mUnit, ref double maxValue, ref double minValue)
        {
            bool bret = false;

            try
            {
                switch (mPara)
                {
                    #region Glu
                    case LTParaEnum.Glucose:
                        switch (mUnit)
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = DataDefine.noDataBGMax_mgdl;
                                minValue = DataDefine.noDataBGMin_mgdl;
                                bret = true;
                                break;

                            case MPUnitEnum.mmol:
                                maxValue = DataDefine.noDataBGMax_mmol;
                                minValue = DataDefine.noDataBGMin_mmol;
                                bret = true;
                                break;
                        }
                        break;
                    #endregion            

                    #region B-OHB
                    case LTParaEnum.Ketone:
                        if (mUnit == MPUnitEnum.mmol)
                        {
                            maxValue = DataDefine.noDataKetoneMax_mmol;
                            minValue = DataDefine.noDataKetoneMin_mmol;
                            bret = true;
                        }
                        break;
                    #endregion

                    #region CHOL
                    case LTParaEnum.CHOL:
                        switch (mUnit)
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = DataDefine.noDataCHOLMax_mgdl;
                                minValue = DataDefine.noDataCHOLMin_mgdl;
                                bret = true;
                                break;

                            case MPUnitEnum.mmol:
                                maxValue = DataDefine.noDataCHOLMax_mmol;
                                minValue = DataDefine.noDataCHOLMin_mmol;
                                bret = true;
                                break;
                        }
                        break;
                    #endregion

                    #region UA
                    case LTParaEnum.UA:
                        switch (mUnit)
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = DataDefine.noDataUAMax_mgdl;
                                minValue = DataDefine.noDataUAMin_mgdl;
                                bret = true;
                                break;

                            case MPUnitEnum.uM:
                                maxValue = DataDefine.noDataUAMax_uM;
                                minValue = DataDefine.noDataUAMin_uM;
                                bret = true;
                                break;
                        }
                        break;
                    #endregion

                    #region LAC
                    case LTParaEnum.LAC:
                        if (mUnit == MPUnitEnum.mmol)
                        {
                            maxValue = DataDefine.noDataLACMax_mmol;
                            minValue = DataDefine.noDataLACMin_mmol;
                            bret = true;
                        }
                        break;
                    #endregion

                    #region HGB
                    case LTParaEnum.Hb:
                        if (mUnit == MPUnitEnum.gdl)
                        {
                            maxValue = DataDefine.noDataHBMax_gdl;
                            minValue = DataDefine.noDataHBMin_gdl;
                            bret = true;
                        }
                        break;
                    #endregion

                    #region HCT
                    case LTParaEnum.HCT:
                        if (mUnit == MPUnitEnum.Percent)
                        {
                            maxValue = DataDefine.noDataHCTMax_percent;
                            minValue = DataDefine.noDataHCTMin_percent;
                            bret = true;
                        }
                        break;
                    #endregion

                    #region TEMP
                    case LTParaEnum.Irt:
                        switch (mUnit)
                        {
                            case MPUnitEnum.C:
                                maxValue = DataDefine.noDataIrtMax_C;
                                minValue = DataDefine.noDataIrtMin_C;
                                bret = true;
                                break;

                            case MPUnitEnum.F:
                                maxValue = DataDefine.noDataIrtMax_F;
                                minValue = DataDefine.noDataIrtMin_F;
                                bret = true;
                                break;
                        }
                        break;
                        #endregion

                }
            }
            catch (Exception ex)
            {
            }

            return bret;
       }

        #endregion

        #region privte class and struc

        /// <summary>
        /// Flat copy of one reading's slot and its three values; addPoint sorts a list of these by
        /// slot before drawing the connecting lines.
        /// </summary>
        internal class Point_data
        {
            internal int iIndex { get; set; }
            internal float Value_Sys { get; set; }
            internal float Value_Dia { get; set; }
            internal float Value_HR { get; set; }
        }
        #endregion

    }
}
