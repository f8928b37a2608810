/*
 * Builds a two-panel Windows Forms chart of blood-pressure and pulse readings, placed by time of
 * day on a 96-slot quarter-hour axis. ExeQuery drives the work: chartInit rebuilds the areas and
 * series and resets the value extremes, decideData groups readings by date and sums them per hour,
 * addPoint and addAvgLine fill the series, and changeAxisXLabel writes the hour labels. showChart
 * then sets the y ranges, the target strips and the area of each series, so it must follow a
 * successful ExeQuery. Slot names, target ranges, titles and the time style are set beforehand
 * through the setters and are read during that pass.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace PCLinkMSChart
{
    public class PressureLinearTrendByTime : System.Windows.Forms.UserControl
    {
        #region New Define
        /// <summary>
        /// Format strings from the constructor. sTimeFormat is passed to PublicFunction whenever a
        /// reading's hour and quarter are worked out.
        /// </summary>
        private string sDateFormat = "yyyy/MM/dd";
        private string sTimeFormat = "HH:mm";
        /// <summary>
        /// Palette from the constructor. init, chartInit, setSeries and ShowTargetRange all read
        /// colours from it, so it has to be set before init runs.
        /// </summary>
        Chart_Color MSChart_Color;
        Font labelFont = new Font("Arial", 8);
        Font titleFont = new Font("Arial", 9, FontStyle.Bold);
        #endregion

        #region ###### Chart Color ######
        /// <summary>
        /// Helper created in init. Its decideRank fills the two rank values by ref in ExeQuery.
        /// </summary>
        ChartPublicFunction _myPFunction;

        /// <summary>
        /// Series colours copied from the palette in init. setSeries applies them each time the
        /// series are rebuilt.
        /// </summary>
        Color _color_Sys;
        Color _color_Dia;
        Color _color_HR;
        Color _color_SysAvg;
        Color _color_DiaAvg;
        Color _color_HRAvg;
        #endregion

        #region ### private variable ###

        /// <summary>
        /// Unit passed to decideRank in ExeQuery and to DataDefine.decideNoDataMinMax in showChart.
        /// </summary>
        private MPUnitEnum _Para1Unit; //bp unit
        /// <summary>
        /// Y-axis steps for the pressure and pulse areas. They become the grid interval in
        /// chartInit and the rounding step for the axis bounds in showChart.
        /// </summary>
        private float _BPRank;
        private float _HRRank;
        private string _BPShowUnit;
        private string _HRShowUnit;

        /// <summary>
        /// Title texts and offsets stored by setAxisTitle and applied in chartInit. Each offset is
        /// added to a fixed base position measured in percent of the chart.
        /// </summary>
        private string _XaxisTitle;
        private string _BPYaxisTitle;
        private string _HRYaxisTitle;
        
        /// <summary>
        /// The x title starts horizontal and the two y titles start rotated, until
        /// setAxisTitle_Orientation replaces them.
        /// </summary>
        TextOrientation _Xorientation = TextOrientation.Horizontal;
        TextOrientation _BPorientation = TextOrientation.Rotated90;
        TextOrientation _HRorientation = TextOrientation.Rotated90;

        private int _xTitle_Location_X;
        private int _xTitle_Location_Y;
        private int _xTitle_width;
        private int _xTitle_height;

        private int _BPTitle_Location_X;
        private int _BPTitle_Location_Y;
        private int _BPTitle_width;
        private int _BPTitle_height;

        private int _HRTitle_Location_X;
        private int _HRTitle_Location_Y;
        private int _HRTitle_width;
        private int _HRTitle_height;

        /// <summary>
        /// _SlotName is read at indices 0, 1 and 2 (systolic, diastolic, pulse) by addPoint and
        /// addAvgLine without checks, so it must hold three entries before ExeQuery.
        /// </summary>
        private string[] _SlotName;
        private string[] _HiLoName;

        /// <summary>
        /// Display flags copied in ExeQuery. The BP and HR target flags gate the strips of their own
        /// areas in ShowTargetRange; the BP average flag gates addAvgLine, for all three measures.
        /// </summary>
        private bool _bBPShowTargetRange; //bp Show Target Range
        private bool _bBPShowAvg;
        /// <summary>
        /// True plots the day from 00 to 24. False shifts it so that x = 0 is 12:00 and the
        /// midnight hour sits at x = 48.
        /// </summary>
        private bool _IsNowMidnight;//0~24 or 12~12

        private bool _bHRShowTargetRange;
        private bool _bHRShowAvg;

        /// <summary>
        /// Extremes of the plotted readings. chartInit resets them to 0 and 999 so the first
        /// reading replaces both, decideData updates them, and showChart widens them into axis
        /// bounds. Systolic and diastolic share the BP pair.
        /// </summary>
        private float _BPYMax; //BP Max
        private float _BPYMin; //BP Min

        private float _HRYMax; //HR max
        private float _HRYMin; //HR min

        /// <summary>
        /// Target bounds from the setPara1TargetRange methods. They place the strips in
        /// ShowTargetRange and seed the axis bounds in showChart.
        /// </summary>
        private float _Sys_Target_U; //Sys Target upper
        private float _Sys_Target_L; //Sys Target lower

        private float _Dia_Target_U; //Dia Target upper
        private float _Dia_Target_L; //Dia Target lower

        private float _HR_Target_U; //HR Target upper
        private float _HR_Target_L; //HR Target lower

        /// <summary>
        /// Word appended to the slot names in the average legend texts and tooltips.
        /// </summary>
        private string _strAvg;

        //########### Show in Chart ###########
        private string str_Sys_TargetRange;
        /// <summary>
        /// Labels placed at the front of each target strip's tooltip.
        /// </summary>
        private string str_Dia_TargetRange;
        private string str_HR_TargetRange;
        //########### Show in Chart ###########

        //分割時間用
        private int[] sectionArray;

        //平均値を計算するためのレイアウト。１２時間用
        SDAvgStruct[] AvgData_Sys = new SDAvgStruct[96];
        /// <summary>
        /// Quarter-hour slots for the average lines, 96 per array. AvgData_* use the midnight
        /// layout and AvgData12_* the noon layout. Avg holds a running sum and recCount the number
        /// of readings until calculateAvg divides them. AvgDataDraw_* receive the divided and
        /// interpolated values that are plotted.
        /// </summary>
        SDAvgStruct[] AvgData12_Sys = new SDAvgStruct[96];
        SDAvgStruct[] AvgDataDraw_Sys = new SDAvgStruct[96];

        SDAvgStruct[] AvgData_Dia = new SDAvgStruct[96];
        SDAvgStruct[] AvgData12_Dia = new SDAvgStruct[96];
        SDAvgStruct[] AvgDataDraw_Dia = new SDAvgStruct[96];

        SDAvgStruct[] AvgData_HR = new SDAvgStruct[96];
        SDAvgStruct[] AvgData12_HR = new SDAvgStruct[96];
        SDAvgStruct[] AvgDataDraw_HR = new SDAvgStruct[96];

        /// <summary>
        /// Readings supplied through Para1DataList, and the same readings grouped by decideData
        /// into runs that share a date, for addPoint.
        /// </summary>
        private List<BPDataStruct> _Para1DataList;
        private List<BPStandDayStruct> _BPDataList;

        #endregion

        #region Get Image

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The single chart control that holds both areas. It is created in InitializeComponent.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.Chart Chart1;

        /// <summary>
        /// Renders the chart as it currently stands into an in-memory PNG and returns the bytes.
        /// Call it after ExeQuery and showChart so the image holds the plotted data and ranges.
        /// </summary>
        public byte[] getImage()
        {
            
            Chart1.Size = new System.Drawing.Size(Chart1.Width, Chart1.Height);

            MemoryStream mStream = new MemoryStream();

            Chart1.SaveImage(mStream, ChartImageFormat.Png);

            return mStream.ToArray();
        }
#endregion

        public void setHiLoName(params string[] HiLoName)
        {
            _HiLoName = HiLoName;
        }

        public void setSlotName(params string[] SlotName)
        {
            _SlotName = SlotName;
        }

        #region constructor

        /// <summary>
        /// The formats and palette are stored before InitializeComponent and init run, because init
        /// reads its colours from MSChart_Color.
        /// </summary>
        public PressureLinearTrendByTime(string DateFormat, string TimeFormat, Chart_Color ChartColor)
        {
            sDateFormat = DateFormat;
            sTimeFormat = TimeFormat;
            MSChart_Color = ChartColor;
            InitializeComponent();
            init();
        }

        #endregion

        #region public method

        /// <summary>
        /// Creates the rank helper, defaults to the midnight-to-midnight day and copies the six
        /// series colours out of the palette.
        /// </summary>
        private void init()
        {
            _myPFunction = new ChartPublicFunction();
            _IsNowMidnight = true;

            _color_Sys = MSChart_Color.Line_1;
            _color_Dia = MSChart_Color.Line_2;
            _color_HR  =  MSChart_Color.Line_3;
            _color_SysAvg = MSChart_Color.Avg_1;
            _color_DiaAvg = MSChart_Color.Avg_2;
            _color_HRAvg = MSChart_Color.Avg_3;
        }

        /// <summary>
        /// Write-only. Any value other than the two cases leaves the layout unchanged. It takes
        /// effect on the next ExeQuery, which picks section0 or section12 positions, the matching
        /// average arrays and the matching hour labels.
        /// </summary>
        public MPTimeTrendEnum TimeStyle
        {
            set {
                switch (value)
                {
                    case MPTimeTrendEnum.MidnightToMidnight:
                        _IsNowMidnight = true;                        
                        break;
                    case MPTimeTrendEnum.NoonToNoon:
                        _IsNowMidnight = false;
                        break;
                }
            }
        }

        /// <summary>
        /// set Para1 Target Range
        /// </summary>
        /// <param name="mTargetUpper"></param>
        /// <param name="mTargetLow"></param>
        /// <param name="mTargetRange"></param>
        public void setPara1TargetRange_Sys(float mTargetUpper, float mTargetLow, string mTargetRange)
        {
            // Throws when the lower bound is above the upper one; equal bounds pass and give a
            // zero-width strip. The values are only stored here and are used later by
            // ShowTargetRange and showChart.
            if (mTargetLow > mTargetUpper)
            {
                throw new Exception("Upper value is greater than low value");
            }

            _Sys_Target_L = mTargetLow;
            _Sys_Target_U = mTargetUpper;
            str_Sys_TargetRange = mTargetRange;
        }

        /// <summary>
        /// Same check as the systolic setter. This band is drawn in the pressure area beside the
        /// systolic band, and it also widens the shared pressure axis.
        /// </summary>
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

        /// <summary>
        /// Same check again. This band is drawn in the pulse area and seeds the pulse axis bounds.
        /// </summary>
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

        /// <summary>
        /// Readings to plot. Null is accepted: decideData then builds no runs, and showChart falls
        /// back to the no-data ranges.
        /// </summary>
        public List<BPDataStruct> Para1DataList
        {
            get { return _Para1DataList; }
            set { _Para1DataList = value; }
        }

        /// <summary>
        /// 設定Avg文字
        /// </summary>
        public string setShowAverage
        {
            // Read when addPoint and addAvgLine build the legend texts and tooltips, so it must be
            // set before ExeQuery.
            set { _strAvg = value; }
        }

        /// <summary>
        /// 設定XY軸標題
        /// </summary>
        /// <param name="xTitle"></param>
        /// <param name="BP_Title"></param>
        /// <param name="HR_Title"></param>
        public void setAxisTitle(string xTitle, int xTitle_Location_X, int xTitle_Location_Y, int xTitle_width, int xTitle_height,
                                string BP_Title,int BPTitle_Location_X, int BPTitle_Location_Y, int BPTitle_width, int BPTitle_height,
                                string HR_Title,int HRTitle_Location_X, int HRTitle_Location_Y, int HRTitle_width, int HRTitle_height)
        {
            // Only stores the values; chartInit reads them on the next ExeQuery. For example, zero
            // offsets leave the x title at 80,92 with a size of 20 by 5 percent.
            _XaxisTitle = xTitle;
            _BPYaxisTitle = BP_Title;
            _HRYaxisTitle = HR_Title;

            _xTitle_Location_X = xTitle_Location_X;
            _xTitle_Location_Y = xTitle_Location_Y;
            _xTitle_width = xTitle_width;
            _xTitle_height = xTitle_height;

            _BPTitle_Location_X = BPTitle_Location_X;
            _BPTitle_Location_Y = BPTitle_Location_Y;
            _BPTitle_width = BPTitle_width;
            _BPTitle_height = BPTitle_height;

            _HRTitle_Location_X = HRTitle_Location_X;
            _HRTitle_Location_Y = HRTitle_Location_Y;
            _HRTitle_width = HRTitle_width;
            _HRTitle_height = HRTitle_height;
        }

        /// <summary>
        /// 設定XY軸標題方向
        /// </summary>
        /// <param name="x_orientation"></param>
        /// <param name="bp_orientation"></param>
        /// <param name="hr_orientation"></param>
        public void setAxisTitle_Orientation(PublicFunction.ChartOrientation x_orientation, PublicFunction.ChartOrientation bp_orientation, PublicFunction.ChartOrientation hr_orientation)
        {
            // The project's ChartOrientation values are cast straight to the charting
            // TextOrientation, so the mapping goes by numeric value.
            _Xorientation = (TextOrientation)x_orientation;
            _BPorientation = (TextOrientation)bp_orientation;
            _HRorientation = (TextOrientation)hr_orientation;
        }

        /// <summary>
        /// Returns false without changing the chart when either rank lookup fails. Otherwise it
        /// rebuilds everything in a fixed order. chartInit must come first because it creates the
        /// areas and the nine series that later steps address by name, and it resets the extremes
        /// that decideData updates. addAvgLine depends on the hour sums that decideData fills.
        /// </summary>
        public bool ExeQuery(MPUnitEnum mBPUnit, string mBPShowUnit, bool mBPShowTargetRange, bool mBPShowAvg,
                             string mHRShowUnit, bool mHRShowTargetRange, bool mHRShowAvg)
        {
            bool mReturn = false;

            try
            {
                _Para1Unit = mBPUnit;
                // Both ranks are reset to 0 before decideRank fills them by ref.
                _BPRank = 0;
                _HRRank = 0;
                _BPShowUnit = mBPShowUnit;
                _bBPShowTargetRange = mBPShowTargetRange;
                _bBPShowAvg = mBPShowAvg;
                _HRShowUnit = mHRShowUnit;
                _bHRShowTargetRange = mHRShowTargetRange;
                _bHRShowAvg = mHRShowAvg;

                if (_myPFunction.decideRank(LTParaEnum.BP, _Para1Unit, ref _BPRank) && _myPFunction.decideRank(LTParaEnum.BP_HR, _Para1Unit, ref _HRRank))
                {
                    chartInit();
                    decideData();

                    addPoint();
                    addAvgLine();

                    showChartInfo();

                    changeAxisXLabel();

                    mReturn = true;
                }
                else
                {
                    mReturn = false;
                }

                return mReturn;
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        private void showChartInfo()
        {
            // Shows the point series and average-line series in the legend. addAvgLine keeps the
            // average point series out of it.
            Chart1.Series["SysPoint"].IsVisibleInLegend = Chart1.Series["SysAvgLine"].IsVisibleInLegend = Chart1.Series["DiaPoint"].IsVisibleInLegend = Chart1.Series["DiaAvgLine"].IsVisibleInLegend = Chart1.Series["HRPoint"].IsVisibleInLegend = Chart1.Series["HRAvgLine"].IsVisibleInLegend = true;
        }

        /// <summary>
        /// Must run after ExeQuery, which creates the "Pressure" and "HR" areas and the series used
        /// here, and fills the ranks, extremes and flags this method reads. With readings present,
        /// each bound gets half a rank of margin and is then rounded outward to a multiple of the
        /// rank. Without readings, DataDefine.decideNoDataMinMax supplies the ranges, and a failure
        /// there throws.
        /// </summary>
        public void showChart()
        {
            double BPMax = 0;
            double BPMin = 0;

            double HRMax = 0;
            double HRMin = 0;

            if (_bBPShowTargetRange || _bHRShowTargetRange)
            {
                ShowTargetRange();
            }

            if (_Para1DataList != null && _Para1DataList.Count > 0)
            {
                // Example with rank 10: an upper target of 135 gives ceil((135 + 5) / 10) × 10 =
                // 140, and a lower target of 90 gives floor((90 − 5) / 10) × 10 = 80. A bound
                // already on the grid still gains a step, so 140 gives 150.
                BPMax = Math.Ceiling((float)(_Sys_Target_U + _BPRank / 2f) / _BPRank) * _BPRank;
                BPMin = Math.Floor((float)(_Sys_Target_L - _BPRank / 2f) / _BPRank) * _BPRank;

                double DiaMax = Math.Ceiling((float)(_Dia_Target_U + _BPRank / 2f) / _BPRank) * _BPRank;
                double DiaMin = Math.Floor((float)(_Dia_Target_L - _BPRank / 2f) / _BPRank) * _BPRank;

                // The diastolic band bounds, and then the rounded reading extremes, are combined
                // into the same pair through DataDefine.returnMax and returnMin.
                BPMax = DataDefine.returnMax(BPMax, DiaMax);
                BPMin = DataDefine.returnMin(BPMin, DiaMin);

                BPMax = DataDefine.returnMax(BPMax, Math.Ceiling((_BPYMax + _BPRank / 2) / _BPRank) * _BPRank);
                BPMin = DataDefine.returnMin(BPMin, Math.Floor((_BPYMin - _BPRank / 2) / _BPRank) * _BPRank);

                // Rounding down with the margin can go below zero, so the lower bound is held at
                // 0. For example, rank 10 and a minimum of 3 gives floor(−0.2) × 10 = −10.
                if (BPMin < 0)
                {
                    BPMin = 0;
                }

                // Same rounding for pulse with its own rank. Only the pulse target band and the
                // pulse readings feed this axis.
                HRMax = Math.Ceiling((_HR_Target_U + _HRRank / 2) / _HRRank) * _HRRank;
                HRMin = Math.Floor((_HR_Target_L - _HRRank / 2) / _HRRank) * _HRRank;

                HRMax = DataDefine.returnMax(HRMax, Math.Ceiling((_HRYMax + _HRRank / 2) / _HRRank) * _HRRank);
                HRMin = DataDefine.returnMin(HRMin, Math.Floor((_HRYMin - _HRRank / 2) / _HRRank) * _HRRank);

                if (HRMin < 0)
                {
                    HRMin = 0;
                }
            }
            else
            {
                if (!DataDefine.decideNoDataMinMax(LTParaEnum.BP ,_Para1Unit, ref BPMax, ref BPMin)
                    || !DataDefine.decideNoDataMinMax(LTParaEnum.BP_HR, _Para1Unit, ref HRMax, ref HRMin))
                {
                    throw new Exception("Fail to decide Para1 no data min & max");
                }
            }

            // ScaleView.Zoom sets the visible y range of each area to the computed bounds.
            Chart1.ChartAreas["Pressure"].AxisY.ScaleView.Zoom(BPMin, BPMax);
            Chart1.ChartAreas["HR"].AxisY.ScaleView.Zoom(HRMin, HRMax);
            
            // Each series is bound to its area by name here: the systolic and diastolic series go
            // to the pressure area, the pulse series to the lower area.
            Chart1.Series["SysPoint"].ChartArea = "Pressure";
            Chart1.Series["SysAvgLine"].ChartArea = "Pressure";
            Chart1.Series["SysAvgPoint"].ChartArea = "Pressure";

            Chart1.Series["DiaPoint"].ChartArea = "Pressure";
            Chart1.Series["DiaAvgLine"].ChartArea = "Pressure";
            Chart1.Series["DiaAvgPoint"].ChartArea = "Pressure";
            
            Chart1.Series["HRPoint"].ChartArea = "HR";
            Chart1.Series["HRAvgLine"].ChartArea = "HR";
            Chart1.Series["HRAvgPoint"].ChartArea = "HR";
            
            // Invalidate queues a repaint so the new ranges and strips appear.
            Chart1.Invalidate();
        }
        #endregion


        /// <summary>
        /// show target range
        /// </summary>
        private void ShowTargetRange()
        {
            // One strip per band. With the StripLine interval left at 0, each strip is drawn once,
            // from IntervalOffset upward by StripWidth. A systolic target of 90 to 135 gives
            // offset 90 and width 45, with a tooltip such as "label :90~135 unit".
            StripLine stripLineSys = new StripLine();
            StripLine stripLineDia = new StripLine();
            StripLine stripLineHR = new StripLine();

            stripLineSys.ToolTip = str_Sys_TargetRange + " :" + _Sys_Target_L.ToString() + "~" + _Sys_Target_U.ToString() + " " + _BPShowUnit;
            stripLineDia.ToolTip = str_Dia_TargetRange + " :" + _Dia_Target_L.ToString() + "~" + _Dia_Target_U.ToString() + " " + _BPShowUnit;
            stripLineHR.ToolTip = str_HR_TargetRange + " :" + _HR_Target_L.ToString() + "~" + _HR_Target_U.ToString() + " " + _HRShowUnit;

            stripLineSys.IntervalOffset = _Sys_Target_L;
            stripLineSys.StripWidth = (_Sys_Target_U - _Sys_Target_L);
            stripLineSys.BackColor = MSChart_Color.TargetRange_1;

            stripLineDia.IntervalOffset = _Dia_Target_L;
            stripLineDia.StripWidth = (_Dia_Target_U - _Dia_Target_L);
            stripLineDia.BackColor = MSChart_Color.TargetRange_2;

            stripLineHR.IntervalOffset = _HR_Target_L;
            stripLineHR.StripWidth = (_HR_Target_U - _HR_Target_L);
            stripLineHR.BackColor = MSChart_Color.TargetRange_1;

            // Clearing first stops repeated showChart calls from stacking strips. Both pressure
            // bands go on the pressure y axis and the pulse band goes on the lower area, each
            // under its own target flag.
            Chart1.ChartAreas["Pressure"].AxisY.StripLines.Clear();
            if (_bBPShowTargetRange)
            {
                Chart1.ChartAreas["Pressure"].AxisY.StripLines.Add(stripLineSys);
                Chart1.ChartAreas["Pressure"].AxisY.StripLines.Add(stripLineDia);
            }

            Chart1.ChartAreas["HR"].AxisY.StripLines.Clear();
            if (_bHRShowTargetRange)
            {
                Chart1.ChartAreas["HR"].AxisY.StripLines.Add(stripLineHR);
            }
        }

        /// <summary>
        /// change label of x-axis
        /// </summary>
        private void changeAxisXLabel()
        {
            // Each hour label spans two units on either side of its tick at x = hour × 4, so "05"
            // covers 18 to 22 and centres on tick 20. In the noon layout, the first loop labels
            // slots 0 to 11 as 12 to 23 and the second labels slots 12 to 23 as 00 to 11, which
            // matches the section12 and AvgData12 shift.
            int CLabel = 2, CLabel2= 2;

            // Both areas get the same labels, although chartInit disables the label style of the
            // pressure area's x axis.
            Chart1.ChartAreas["Pressure"].AxisX.CustomLabels.Clear();
            Chart1.ChartAreas["HR"].AxisX.CustomLabels.Clear();
            
            if (_IsNowMidnight)
            {
                for (int i = 0; i < 24; i++)
                {
                    Chart1.ChartAreas["Pressure"].AxisX.CustomLabels.Add((i * 4 - CLabel), i * 4 + CLabel2, i.ToString("00"));
                    Chart1.ChartAreas["HR"].AxisX.CustomLabels.Add((i * 4 - CLabel), i * 4 + CLabel2, i.ToString("00"));
                }
            }
            else
            {
                for (int i = 0; i < 12; i++)
                {
                    Chart1.ChartAreas["Pressure"].AxisX.CustomLabels.Add((i * 4 - CLabel), i * 4 + CLabel2, (i + 12).ToString("00"));
                    Chart1.ChartAreas["HR"].AxisX.CustomLabels.Add((i * 4 - CLabel), i * 4 + CLabel2, (i + 12).ToString("00"));
                }

                for (int i = 12; i < 24; i++)
                {
                    Chart1.ChartAreas["Pressure"].AxisX.CustomLabels.Add((i * 4 - CLabel), i * 4 + CLabel2,(i - 12).ToString("00"));
                    Chart1.ChartAreas["HR"].AxisX.CustomLabels.Add((i * 4 - CLabel), i * 4 + CLabel2, (i - 12).ToString("00"));
                }
            }
        }

        /// <summary>
        /// 初始化
        /// </summary>
        private void chartInit()
        {
            // Sentinels: the maximum starts at 0 and the minimum at 999, so the first reading in
            // decideData replaces both. With no readings they stay as set, and showChart then uses
            // the no-data ranges instead.
            _BPYMax = _HRYMax = 0;
            _BPYMin = _HRYMin = 999;

            //########### General ###########
            Chart1.ChartAreas.Clear();

            //########### border & background ###########
            Chart1.BorderSkin.PageColor = MSChart_Color.BorderSkinPage_Color;
            Chart1.BorderlineColor = MSChart_Color.Border_line;
            // The embossed frame is used only when the palette asks for a 3D border.
            if (MSChart_Color.Border_Skin_Style_3D)
            {
                Chart1.BorderSkin.SkinStyle = BorderSkinStyle.Emboss;
            }
            else
            {
                Chart1.BorderSkin.SkinStyle = BorderSkinStyle.None;
            }
            Chart1.BackColor = MSChart_Color.Background;
            
            //########### ChartArea ###########
            Chart1.SuppressExceptions = true;

            //Pressure   (NewRepSys Chart Area)
            Chart1.ChartAreas.Add("Pressure");

            // Titles are cleared and re-added on every rebuild, so changes made through
            // setAxisTitle appear on the next ExeQuery.
            Chart1.Titles.Clear();

            Title xTitle = Chart1.Titles.Add(_XaxisTitle);
            xTitle.TextOrientation = _Xorientation;
            xTitle.Font = titleFont;
            xTitle.ForeColor = MSChart_Color.X_axis_Title;
            
            Title BPTitle = Chart1.Titles.Add(_BPYaxisTitle);
            BPTitle.TextOrientation = _BPorientation;
            BPTitle.Font = titleFont;
            BPTitle.ForeColor = MSChart_Color.Y_axis_Title;

            // With all offsets at 0, the x title sits at 80,92 with a size of 20 by 5, and the
            // pressure title at 1,10 with a size of 5 by 40, beside the upper area.
            xTitle.Position = new ElementPosition(80 + _xTitle_Location_X, 92 + _xTitle_Location_Y, 20 + _xTitle_width, 5 + _xTitle_height);
            BPTitle.Position = new ElementPosition(1 + _BPTitle_Location_X, 10 + _BPTitle_Location_Y, 5 + _BPTitle_width, 40 + _BPTitle_height);
            
            //HR(HeartRate Chart Area)
            Chart1.ChartAreas.Add("HR");

            // Aligns the pulse area vertically with the pressure area so the two x axes line up
            // slot for slot.
            Chart1.ChartAreas["HR"].AlignmentOrientation = AreaAlignmentOrientations.Vertical;
            Chart1.ChartAreas["HR"].AlignmentStyle = AreaAlignmentStyles.All;
            Chart1.ChartAreas["HR"].AlignWithChartArea = "Pressure";

            Title HRTitle = Chart1.Titles.Add(_HRYaxisTitle);
            HRTitle.TextOrientation = _HRorientation;
            HRTitle.Font = titleFont;
            HRTitle.ForeColor = MSChart_Color.Y_axis_Title;
            // The pulse title starts at y 50, beside the lower area, which begins at 55.
            HRTitle.Position = new ElementPosition(1 + _HRTitle_Location_X, 50 + _HRTitle_Location_Y, 5 + _HRTitle_width, 40 + _HRTitle_height);

            foreach (var c in Chart1.ChartAreas)
            {
                //color
                c.BorderColor = MSChart_Color.Border_Color;
                c.AxisY.MajorTickMark.LineColor = MSChart_Color.Y_axis_Line;
                c.AxisX.MajorTickMark.LineColor = MSChart_Color.X_axis_Line;
                c.BackColor = MSChart_Color.Background;

                // NaN lets the axis choose its own limits; the visible range is set later by the
                // ScaleView.Zoom calls in showChart.
                c.AxisY.Minimum = Double.NaN;
                c.AxisY.Maximum = Double.NaN;
                c.AxisY.ScaleView.Zoomable = true;
                c.AxisY.IsLogarithmic = false;
                c.AxisY.ScrollBar.Enabled = false;

                //AxisY setting
                c.AxisY.LineColor = MSChart_Color.Y_axis_Line;
                c.AxisY.LabelStyle.Font = labelFont;
                c.AxisY.LabelStyle.ForeColor = MSChart_Color.Y_axis_Fore;
                c.AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
                c.AxisY.MajorGrid.LineColor = MSChart_Color.Y_axis_Line;

                //AxisX setting
                c.AxisX.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
                c.AxisX.LineColor = MSChart_Color.X_axis_Line;
                c.AxisX.MajorGrid.LineColor = MSChart_Color.X_axis_Line;

                c.AxisX.ScrollBar.Enabled = false;
                c.AxisX.LabelStyle.ForeColor = MSChart_Color.X_axis_Fore;
            }

            #region Pressure
            // The x axis runs from −4 to 96 in quarter-hour slots, with a grid line every 4 slots,
            // one per hour. The −4 margin keeps slot 0 off the left edge. The pressure area hides
            // its x labels, and the pulse area below carries the hour labels.
            Chart1.ChartAreas["Pressure"].AxisY.Interval = _BPRank;//y軸間隔
            Chart1.ChartAreas["Pressure"].AxisX.Interval = 4;//x軸間隔

            Chart1.ChartAreas["Pressure"].AxisX.LabelStyle.Enabled = false;//x label enabled
            Chart1.ChartAreas["Pressure"].AxisX.MajorTickMark.TickMarkStyle = TickMarkStyle.None;

            // Areas are placed by hand in percent: pressure from y 2 with height 53, pulse from y
            // 55 with height 35. This leaves the bottom for the x title and the legend.
            Chart1.ChartAreas["Pressure"].Position.X = 3;
            Chart1.ChartAreas["Pressure"].Position.Y = 2;
            Chart1.ChartAreas["Pressure"].Position.Width = 90;
            Chart1.ChartAreas["Pressure"].Position.Height = 53;

            Chart1.ChartAreas["Pressure"].BorderDashStyle = ChartDashStyle.Solid;
            Chart1.ChartAreas["Pressure"].AxisX.Minimum = -4;
            Chart1.ChartAreas["Pressure"].AxisX.Maximum = 96;

            Chart1.ChartAreas["Pressure"].AxisX.IsLogarithmic = false;
            Chart1.ChartAreas["Pressure"].AxisX.IsStartedFromZero = false;
            #endregion

            #region  HR
            Chart1.ChartAreas["HR"].AxisY.Interval = _HRRank;
            Chart1.ChartAreas["HR"].AxisX.Interval = 4;

            Chart1.ChartAreas["HR"].AxisX.LabelStyle.Font = labelFont;
            Chart1.ChartAreas["HR"].AxisX.LabelStyle.Enabled = true;//x label enabled

            Chart1.ChartAreas["HR"].AxisX.MajorTickMark.TickMarkStyle = TickMarkStyle.OutsideArea;

            Chart1.ChartAreas["HR"].Position.X = 3;
            Chart1.ChartAreas["HR"].Position.Y = 55;
            Chart1.ChartAreas["HR"].Position.Width = 90;
            Chart1.ChartAreas["HR"].Position.Height = 35;

            Chart1.ChartAreas["HR"].BorderDashStyle = ChartDashStyle.Solid;
            Chart1.ChartAreas["HR"].AxisX.Minimum = -4;
            Chart1.ChartAreas["HR"].AxisX.Maximum = 96;

            Chart1.ChartAreas["HR"].AxisX.IsLogarithmic = false;
            Chart1.ChartAreas["HR"].AxisX.IsStartedFromZero = false;
            #endregion

            // Runs after the areas exist. It clears and recreates the series that the rest of
            // ExeQuery fills.
            setSeries();
        }

        private void decideData()
        {
            // Walks the readings once, in list order. For each reading it adds to the hour sums,
            // computes both x positions, updates the extremes and appends the reading to the
            // current date run.
            BPStandDayStruct tmpStand;
            BPStandDayTimeStruct tmpTime = new BPStandDayTimeStruct();
            string sLastDate, TmpDate;
            // The sentinel date makes the first reading open a run. After that, a new run starts
            // whenever the date differs from the previous reading's, so an unsorted list can yield
            // several runs for one date.
            sLastDate = TmpDate = "0000.00.00";

            // decideSectionArray must run before the loop because decideOneHourSection reads
            // sectionArray. The sums are reset on every call so a previous query does not carry
            // over.
            _BPDataList = new List<BPStandDayStruct>();

            //找出切割點
            decideSectionArray();
            //init AveData
            initAvgDataArray();

            if (_Para1DataList != null)
            {
                short sHour;
                for (int i = 0; i < _Para1DataList.Count; i++)
                {
                    tmpTime.SysValue = _Para1DataList[i].SysValue;
                    tmpTime.DiaValue = _Para1DataList[i].DiaValue;
                    tmpTime.HRValue = _Para1DataList[i].HRValue;

                    tmpTime.mTime = _Para1DataList[i].mTime;
                    // The hour indexes the 96-slot arrays as hour × 4, so it has to fall between 0
                    // and 23.
                    sHour = (short)PublicFunction.transOSTime_Hour(_Para1DataList[i].mTime, sTimeFormat);

                    //加入平均資料
                    addToAvgArray(sHour, tmpTime.SysValue ,tmpTime.DiaValue, tmpTime.HRValue);

                    //find section
                    tmpTime.section0 = (short)(sHour * 4 + decideOneHourSection(PublicFunction.transOSTime_Minute(tmpTime.mTime, sTimeFormat )));

                    // section0 is hour × 4 plus the quarter: hour 08 with a minute value of 37
                    // gives 8 × 4 + 2 = 34. The hour is then moved by twelve for the noon layout,
                    // so 08 becomes 20 and section12 becomes 82, 13 becomes 01, and 00 becomes 12.
                    if (sHour < 12)
                        sHour = (short)(sHour + 12);
                    else
                        sHour = (short)(sHour - 12);

                    tmpTime.section12 = (short)(sHour * 4 + decideOneHourSection(PublicFunction.transOSTime_Minute(tmpTime.mTime, sTimeFormat)));

                    // Systolic and diastolic update one shared min/max pair because they share the
                    // pressure axis.
                    if (tmpTime.SysValue > _BPYMax) { _BPYMax = tmpTime.SysValue; }
                    if (tmpTime.DiaValue > _BPYMax) { _BPYMax = tmpTime.DiaValue; }

                    if (tmpTime.SysValue < _BPYMin) { _BPYMin = tmpTime.SysValue; }
                    if (tmpTime.DiaValue < _BPYMin) { _BPYMin = tmpTime.DiaValue; }

                    if (tmpTime.HRValue > _HRYMax) { _HRYMax = tmpTime.HRValue; }
                    if (tmpTime.HRValue < _HRYMin) { _HRYMin = tmpTime.HRValue; }

                    TmpDate = _Para1DataList[i].mDate;
                    if (TmpDate != sLastDate)
                    {
                        tmpStand = new BPStandDayStruct();
                        tmpStand.mDate = TmpDate;
                        tmpStand.timeLink = new List<BPStandDayTimeStruct>();
                        _BPDataList.Add(tmpStand);

                        sLastDate = TmpDate;
                    }

                    // The reading always goes into the last run, which the branch above has just
                    // opened whenever the date changed.
                    _BPDataList[_BPDataList.Count - 1].timeLink.Add(tmpTime);
                }
            }
        }

        /// <summary>
        /// 將資料顯示出來
        /// </summary>
        private void addPoint()
        {
            // Plots each reading at section0 or section12 depending on the time style, one point
            // per measure, with a tooltip holding the name, value, unit, date and time. i counts
            // the real points, so the two extra points added after the loop sit at indices i and i
            // + 1 in each point series.
            int TimeSec;
            float Sys, Dia, HR;
            string mToolTip;
            
            Series SysPoint = null;
            Series SysAvgLine = null;

            Series DiaPoint = null;
            Series DiaAvgLine = null;

            Series HRPoint = null;
            Series HRAvgLine = null;

            List<BPStandDayStruct> BPDataList = null;

            SysPoint = Chart1.Series["SysPoint"];
            SysAvgLine = Chart1.Series["SysAvgLine"];

            DiaPoint = Chart1.Series["DiaPoint"];
            DiaAvgLine = Chart1.Series["DiaAvgLine"];

            HRPoint = Chart1.Series["HRPoint"];
            HRAvgLine = Chart1.Series["HRAvgLine"];

            BPDataList = _BPDataList;

            // The legend texts for the average lines add the average word after each slot name.
            SysPoint.LegendText = _SlotName[0];
            SysAvgLine.LegendText = _SlotName[0] + " " + _strAvg;

            DiaPoint.LegendText = _SlotName[1];
            DiaAvgLine.LegendText = _SlotName[1] + " " + _strAvg;

            HRPoint.LegendText = _SlotName[2];
            HRAvgLine.LegendText = _SlotName[2] + " " + _strAvg;

            //Clear Point
            SysPoint.Points.Clear();
            DiaPoint.Points.Clear();
            HRPoint.Points.Clear();


            int i = 0;
            for (int j = 0; j < BPDataList.Count; j++)
            {
                for (int k = 0; k < BPDataList[j].timeLink.Count; k++)
                {
                    if (_IsNowMidnight)
                    {
                        TimeSec = BPDataList[j].timeLink[k].section0;
		            }
                    else
                    {
                        TimeSec = BPDataList[j].timeLink[k].section12;
                    }

                    ////Sys #############
                    Sys = BPDataList[j].timeLink[k].SysValue;

                    mToolTip = _SlotName[0]+": " + Sys.ToString() + " (" + _BPShowUnit + ") ";

                    mToolTip +=Environment.NewLine+ BPDataList[j].mDate + " " + BPDataList[j].timeLink[k].mTime;

                    // X is the quarter-hour slot, 0 to 95, so readings from the same quarter stack
                    // in one column whatever their date.
                    SysPoint.Points.AddXY(TimeSec, Sys);
                    SysPoint.Points[SysPoint.Points.Count - 1].ToolTip = mToolTip;

                    ///Dis ##############
                    Dia = BPDataList[j].timeLink[k].DiaValue;

                    mToolTip = _SlotName[1] + ": " + Dia.ToString() + " (" + _BPShowUnit + ") ";

                    mToolTip += Environment.NewLine + BPDataList[j].mDate + " " + BPDataList[j].timeLink[k].mTime;

                    DiaPoint.Points.AddXY(TimeSec, Dia);
                    DiaPoint.Points[DiaPoint.Points.Count - 1].ToolTip = mToolTip;

                    ///HR ################
                    HR = BPDataList[j].timeLink[k].HRValue;

                    mToolTip = _SlotName[2] + ": " + HR.ToString() + " (" + _HRShowUnit + ") ";

                    mToolTip += Environment.NewLine + BPDataList[j].mDate + " " + BPDataList[j].timeLink[k].mTime;

                    HRPoint.Points.AddXY(TimeSec, HR);
                    HRPoint.Points[HRPoint.Points.Count - 1].ToolTip = mToolTip;
                    i++;
                }
            }

            //Add DummyData
            SysPoint.Points.AddXY(0, 0);
            // Each point series also gets points at x 0 and x 96 with y 0. Their marker size is
            // set to 0 so they draw no marker.
            SysPoint.Points.AddXY(96, 0);

            SysPoint.Points[i].MarkerSize = 0;
            SysPoint.Points[i + 1].MarkerSize = 0;

            DiaPoint.Points.AddXY(0, 0);
            DiaPoint.Points.AddXY(96, 0);

            DiaPoint.Points[i].MarkerSize = 0;
            DiaPoint.Points[i + 1].MarkerSize = 0;

            HRPoint.Points.AddXY(0, 0);
            HRPoint.Points.AddXY(96, 0);

            HRPoint.Points[i].MarkerSize = 0;
            HRPoint.Points[i + 1].MarkerSize = 0;
        }

        /// <summary>
        /// Rebuilds the average series. For each measure, calculateAvg fills the matching AvgDataDraw
        /// array from the midnight or noon sums and returns the first and last slots that hold
        /// readings. Between those slots every slot gets a line point, interpolated where empty.
        /// The marker series gets a point only where readings exist, so the line is continuous and
        /// the markers show the actual hourly means.
        /// </summary>
        private void addAvgLine()
        {
            //#######################################
            Chart1.Series["SysAvgPoint"].Points.Clear();
            Chart1.Series["SysAvgLine"].Points.Clear();

            Chart1.Series["DiaAvgPoint"].Points.Clear();
            Chart1.Series["DiaAvgLine"].Points.Clear();

            Chart1.Series["HRAvgPoint"].Points.Clear();
            Chart1.Series["HRAvgLine"].Points.Clear();
            //################ set Avg Point show or not #####################

            Chart1.Series["SysAvgPoint"].IsVisibleInLegend = Chart1.Series["DiaAvgPoint"].IsVisibleInLegend = Chart1.Series["HRAvgPoint"].IsVisibleInLegend = false;

            // One flag covers the systolic, diastolic and pulse averages.
            if (_bBPShowAvg)
            {
                int TimeSec;
                float AvgValue;
                FirstLastStruct tmpFL = new FirstLastStruct();
                string mToolTip;

                for (int Sys_Dia_HR = 0; Sys_Dia_HR < 3; Sys_Dia_HR++)
                {
                    if (_IsNowMidnight)
                    {
                        if (Sys_Dia_HR == 0)
                            tmpFL = calculateAvg(AvgData_Sys, ref AvgDataDraw_Sys, Sys_Dia_HR);
                        else if (Sys_Dia_HR == 1)
                            tmpFL = calculateAvg(AvgData_Dia, ref AvgDataDraw_Dia, Sys_Dia_HR);
                        else if (Sys_Dia_HR == 2)
                            tmpFL = calculateAvg(AvgData_HR, ref AvgDataDraw_HR, Sys_Dia_HR);
                    }
                    else
                    {
                        if (Sys_Dia_HR == 0)
                            tmpFL = calculateAvg(AvgData12_Sys, ref AvgDataDraw_Sys, Sys_Dia_HR);
                        else if (Sys_Dia_HR == 1)
                            tmpFL = calculateAvg(AvgData12_Dia, ref AvgDataDraw_Dia, Sys_Dia_HR);
                        else if (Sys_Dia_HR == 2)
                            tmpFL = calculateAvg(AvgData12_HR, ref AvgDataDraw_HR, Sys_Dia_HR);
                    }
                    
                    // firstIdx stays −1 when no slot has readings, and then nothing is added for
                    // that measure.
                    if (tmpFL.firstIdx >= 0)
                    {
                        for (int i = tmpFL.firstIdx; i <= tmpFL.lastIdx; i++)
                        {
                            TimeSec = i;

                            if (Sys_Dia_HR == 0)
                            {
                                AvgValue = AvgDataDraw_Sys[i].Avg;
                                mToolTip = _SlotName[0] + " " + _strAvg + Environment.NewLine + AvgValue.ToString() + " (" + _BPShowUnit + ")";
                            }
                            else if (Sys_Dia_HR == 1) 
                            {
                                AvgValue = AvgDataDraw_Dia[i].Avg;
                                mToolTip = _SlotName[1] + " " + _strAvg + Environment.NewLine + AvgValue.ToString() + " (" + _BPShowUnit + ")";
                            }
                            else
                            {
                                AvgValue = AvgDataDraw_HR[i].Avg;
                                mToolTip = _SlotName[2] + " " + _strAvg + Environment.NewLine + AvgValue.ToString() + " (" + _HRShowUnit + ")";
                            }

                            if (Sys_Dia_HR == 0)
                            {
                                //Sys Avg
                                if (AvgDataDraw_Sys[i].recCount > 0)
                                {
                                    Chart1.Series["SysAvgPoint"].Points.AddXY(TimeSec, AvgValue);
                                    Chart1.Series["SysAvgPoint"].Points[Chart1.Series["SysAvgPoint"].Points.Count - 1].ToolTip = mToolTip;
                                }
                                Chart1.Series["SysAvgLine"].Points.AddXY(TimeSec, AvgValue);

                            }
                            else if (Sys_Dia_HR == 1)
                            {
                                //Dia Avg
                                if (AvgDataDraw_Dia[i].recCount > 0)
                                {
                                    Chart1.Series["DiaAvgPoint"].Points.AddXY(TimeSec, AvgValue);
                                    Chart1.Series["DiaAvgPoint"].Points[Chart1.Series["DiaAvgPoint"].Points.Count - 1].ToolTip = mToolTip;
                                }
                                Chart1.Series["DiaAvgLine"].Points.AddXY(TimeSec, AvgValue);

                            }
                            else if (Sys_Dia_HR == 2)
                            {
                                //HR Avg
                                if (AvgDataDraw_HR[i].recCount > 0)
                                {
                                    Chart1.Series["HRAvgPoint"].Points.AddXY(TimeSec, AvgValue);
                                    Chart1.Series["HRAvgPoint"].Points[Chart1.Series["HRAvgPoint"].Points.Count - 1].ToolTip = mToolTip;
                                }
                                Chart1.Series["HRAvgLine"].Points.AddXY(TimeSec, AvgValue);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies the sums into the draw array, divides each filled slot by its count (rounded to
        /// one decimal), and records the first and last filled slots. It then fills the gaps by
        /// straight-line interpolation: 120 at slot 32 and 130 at slot 40 give Dif = 10 / 8 = 1.25,
        /// so slots 33 to 39 run from 121.25 to 128.75. Slots before the first and after the last
        /// filled slot keep 0 and are not plotted.
        /// </summary>
        private FirstLastStruct calculateAvg(SDAvgStruct[] avgArray, ref SDAvgStruct[] AvgDataDraw ,int iSys_Dia_HR)
        {
            // Clears the draw array for this measure. AvgDataDraw is that same field passed by
            // ref, so the reset and the copy below act on one array.
            initAvgDataDrawArray(iSys_Dia_HR);
            
            FirstLastStruct outFL = new FirstLastStruct();
            int i, j;
            bool bGo;
            float Dif = 0;

            for (int k = 0; k < avgArray.Length; k++)
            {
                AvgDataDraw[k].recCount = avgArray[k].recCount;
                AvgDataDraw[k].Avg = avgArray[k].Avg;
            }

            outFL.firstIdx = -1;
            outFL.lastIdx = -1;
            for (int k = 0; k < AvgDataDraw.Length; k++)
            {
                if (AvgDataDraw[k].recCount > 0)
                {
                    AvgDataDraw[k].Avg = ChartPublicFunction.ProRound(AvgDataDraw[k].Avg / AvgDataDraw[k].recCount, 1);

                    if (outFL.firstIdx == -1)
                        outFL.firstIdx = k;

                    outFL.lastIdx = k;
                }
            }

            if (outFL.firstIdx >= 0)
            {
                // Setting i to j − 1 lets the loop's increment land on the next filled slot. When
                // no later filled slot exists the loop stops and leaves the tail untouched.
                for (i = outFL.firstIdx; i < AvgDataDraw.Length; i++)
                {
                    bGo = false;
                    if (AvgDataDraw[i].recCount > 0)
                    {
                        for (j = i + 1; j < AvgDataDraw.Length; j++)
                        {
                            if (AvgDataDraw[j].recCount > 0)
                            {
                                bGo = true;
                                break;
                            }
                        }

                        if (!bGo)
                            break;

                        Dif = (AvgDataDraw[j].Avg - AvgDataDraw[i].Avg) / (j - i);
                        for (int k = i + 1; k < j; k++)
                        {
                            // Each gap slot adds Dif to its left neighbour, so slot k ends at
                            // Avg[i] + (k − i) × Dif and the sequence meets Avg[j] at j.
                            AvgDataDraw[k].Avg = AvgDataDraw[k - 1].Avg + Dif;
                        }

                        i = j - 1;
                    }
                }
            }

            return outFL;
        }

        /// <summary>
        /// Zeroes the draw array chosen by index: 0 is systolic, 1 is diastolic, and any other
        /// value is pulse.
        /// </summary>
        private void initAvgDataDrawArray(int Sys_Dia_HR)
        {
            int iAvgLen;
            if (Sys_Dia_HR == 0)
            {
                iAvgLen = AvgData_Sys.Length;
                for (int i = 0; i < iAvgLen; i++)
                {
                    AvgDataDraw_Sys[i].Avg = 0;
                    AvgDataDraw_Sys[i].recCount = 0;
                }
            }else if (Sys_Dia_HR == 1)
            {
                iAvgLen = AvgData_Dia.Length;

                for (int i = 0; i < iAvgLen; i++)
                {
                    AvgDataDraw_Dia[i].Avg = 0;
                    AvgDataDraw_Dia[i].recCount = 0;
                }
            }
            else
            {
                iAvgLen = AvgData_HR.Length;

                for (int i = 0; i < iAvgLen; i++)
                {
                    AvgDataDraw_HR[i].Avg = 0;
                    AvgDataDraw_HR[i].recCount = 0;
                }
            }

            
        }

        /// <summary>
        /// Returns the quarter whose band holds the value. With sectionArray {0, 15, 30, 45}: 0–14
        /// gives 0, 15–29 gives 1, 30–44 gives 2. Anything else, including 45 and above or negative
        /// values, falls through to 3.
        /// </summary>
        private short decideOneHourSection(int Minute)
        {
            short maxSections = Convert.ToInt16(sectionArray.Length - 1);

            int tmpValue = Minute;
            for (short i = 0; i < sectionArray.Length - 1; i++)
            {
                if (tmpValue >= sectionArray[i] && tmpValue < sectionArray[i + 1])
                {
                    return i;
                }
            }

            return maxSections;
        }

        /// <summary>
        /// avgArray中加入資料
        /// </summary>
        /// <param name="mHour"></param>
        /// <param name="Sys"></param>
        /// <param name="Dia"></param>
        /// <param name="HR"></param>
        private void addToAvgArray(short mHour, float Sys, float Dia, float HR)
        {
            // Adds the reading into the hour's first quarter slot, hour × 4, so only slots 0, 4, …
            // 92 ever hold sums; calculateAvg fills the slots between. The noon arrays take the same
            // reading shifted by twelve hours, so hour 14 goes to slot 8 and hour 3 to slot 60.
            int tmpIdx;
            tmpIdx = mHour * 4;

            AvgData_Sys[tmpIdx].Avg += Sys;
            AvgData_Sys[tmpIdx].recCount++;
            AvgData_Dia[tmpIdx].Avg += Dia;
            AvgData_Dia[tmpIdx].recCount++;
            AvgData_HR[tmpIdx].Avg += HR;
            AvgData_HR[tmpIdx].recCount++;

            //12 Hour 
            if (mHour >= 12)
                tmpIdx = (mHour - 12) * 4;
            else
                tmpIdx = (mHour + 12) * 4;

            AvgData12_Sys[tmpIdx].Avg += Sys;
            AvgData12_Sys[tmpIdx].recCount++;
            AvgData12_Dia[tmpIdx].Avg += Dia;
            AvgData12_Dia[tmpIdx].recCount++;
            AvgData12_HR[tmpIdx].Avg += HR;
            AvgData12_HR[tmpIdx].recCount++;
        }

        /// <summary>
        /// 決定區域值
        /// </summary>
        private void decideSectionArray()
        {
            // Splitting 60 minutes into 4 bands gives a band width of ceil(60 / 4) = 15.
            // sectionArray becomes {0, 15, 30, 45}, the lower edges of the quarters that
            // decideOneHourSection tests.
            int sectionCount = Convert.ToInt32(Math.Ceiling(60f / 4f));

            sectionArray = new int[4];
            for (int i = 0; i < 4; i++)
            {
                sectionArray[i] = (i * sectionCount);
            }
        }

        private void initAvgDataArray()
        {
            // Resets the sums and counts of both layouts so a new query starts from empty slots.
            for (int i = 0; i < AvgData_Sys.Length; i++)
            {
                AvgData_Sys[i].Avg = 0;
                AvgData_Sys[i].recCount = 0;
                AvgData12_Sys[i].Avg = 0;
                AvgData12_Sys[i].recCount = 0;
            }

            for (int i = 0; i < AvgData_Dia.Length; i++)
            {
                AvgData_Dia[i].Avg = 0;
                AvgData_Dia[i].recCount = 0;
                AvgData12_Dia[i].Avg = 0;
                AvgData12_Dia[i].recCount = 0;
            }
            for (int i = 0; i < AvgData_HR.Length; i++)
            {
                AvgData_HR[i].Avg = 0;
                AvgData_HR[i].recCount = 0;
                AvgData12_HR[i].Avg = 0;
                AvgData12_HR[i].recCount = 0;
            }
        }

        #region ###### Chart Set ######
        private void setSeries()
        {
            // Rebuilds all nine series by name. The names are the keys used by addPoint,
            // addAvgLine, showChartInfo and showChart, so a rename must be made in all of them.
            // Raw readings are point series with distinct marker styles. Averages use a shared
            // average marker plus a one-pixel line in the same colour.
            Chart1.Series.Clear();
            Chart1.Series.Add("SysPoint");
            Chart1.Series.Add("DiaPoint");
            Chart1.Series.Add("HRPoint");
            Chart1.Series.Add("SysAvgPoint");
            Chart1.Series.Add("SysAvgLine");
            Chart1.Series.Add("DiaAvgPoint");
            Chart1.Series.Add("DiaAvgLine");
            Chart1.Series.Add("HRAvgPoint");
            Chart1.Series.Add("HRAvgLine");
            
        #region SysPoint
            Chart1.Series["SysPoint"].YAxisType = System.Windows.Forms.DataVisualization.Charting.AxisType.Primary;
            Chart1.Series["SysPoint"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;

            Chart1.Series["SysPoint"].MarkerStyle = DataDefine.MarkerStyle_1;
            Chart1.Series["SysPoint"].MarkerSize = 10;

            Chart1.Series["SysPoint"].MarkerColor = _color_Sys;
            #endregion

            ///############################################################
            #region SysAvgPoint

            Chart1.Series["SysAvgPoint"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;

            Chart1.Series["SysAvgPoint"].MarkerStyle = DataDefine.MarkerStyle_AVG;
            Chart1.Series["SysAvgPoint"].MarkerSize = 10;
            
            Chart1.Series["SysAvgPoint"].MarkerColor = _color_SysAvg;

            #endregion

            #region SysAvgLine
            Chart1.Series["SysAvgLine"].Color = _color_SysAvg;
            Chart1.Series["SysAvgLine"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;

            // Marker size 0 leaves the average series a plain line; the separate average point
            // series marks the slots that hold actual readings.
            Chart1.Series["SysAvgLine"].MarkerSize = 0;
            

            Chart1.Series["SysAvgLine"].BorderWidth = 1;
            #endregion
///#########################################################################

            #region DiaPoint
            Chart1.Series["DiaPoint"].YAxisType = System.Windows.Forms.DataVisualization.Charting.AxisType.Primary;
            Chart1.Series["DiaPoint"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;

            Chart1.Series["DiaPoint"].MarkerStyle = DataDefine.MarkerStyle_2;
            Chart1.Series["DiaPoint"].MarkerSize = 10;

            Chart1.Series["DiaPoint"].MarkerColor = _color_Dia;
            #endregion
            
            ///############################################################
            #region DiaAvgPoint

            Chart1.Series["DiaAvgPoint"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;

            Chart1.Series["DiaAvgPoint"].MarkerStyle = DataDefine.MarkerStyle_AVG;
            Chart1.Series["DiaAvgPoint"].MarkerSize = 10;

            Chart1.Series["DiaAvgPoint"].MarkerColor = _color_DiaAvg;

            #endregion

            #region DiaAvgLine
            Chart1.Series["DiaAvgLine"].Color = _color_DiaAvg;
            Chart1.Series["DiaAvgLine"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;

            Chart1.Series["DiaAvgLine"].MarkerSize = 0;

            Chart1.Series["DiaAvgLine"].BorderWidth = 1;
            #endregion


            #region HRPoint
            Chart1.Series["HRPoint"].YAxisType = System.Windows.Forms.DataVisualization.Charting.AxisType.Primary;
            Chart1.Series["HRPoint"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;

            Chart1.Series["HRPoint"].MarkerStyle = DataDefine.MarkerStyle_3;
            Chart1.Series["HRPoint"].MarkerSize = 10;

            Chart1.Series["HRPoint"].MarkerColor = _color_HR;
            #endregion

            ///############################################################
            #region HRAvgPoint

            Chart1.Series["HRAvgPoint"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;

            Chart1.Series["HRAvgPoint"].MarkerStyle = DataDefine.MarkerStyle_AVG;
            Chart1.Series["HRAvgPoint"].MarkerSize = 10;

            Chart1.Series["HRAvgPoint"].MarkerColor = _color_HRAvg;

            #endregion

            #region HRAvgLine
            Chart1.Series["HRAvgLine"].Color = _color_HRAvg;
            Chart1.Series["HRAvgLine"].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;

            Chart1.Series["HRAvgLine"].MarkerSize = 0;

            Chart1.Series["HRAvgLine"].BorderWidth = 1;
            #endregion
        }

        #endregion

        #region ### 元件設計 ###
        /// <summary>
        /// Disposes the component container when disposing, then the base control, which also
        /// disposes its child chart.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets up one chart at 0,0, sized 690 by 404, with a bottom-row legend named "Lines". The
        /// 3D area "ChartArea1" set up here is removed when chartInit clears the areas, and
        /// chartInit also replaces the border colours from the palette.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea1 = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
            System.Windows.Forms.DataVisualization.Charting.Legend legend1 = new System.Windows.Forms.DataVisualization.Charting.Legend();
            this.Chart1 = new System.Windows.Forms.DataVisualization.Charting.Chart();
            ((System.ComponentModel.ISupportInitialize)(this.Chart1)).BeginInit();
            this.SuspendLayout();
            // 
            // Chart1
            // 
            this.Chart1.BorderlineColor = System.Drawing.Color.FromArgb(((int)(((byte)(26)))), ((int)(((byte)(59)))), ((int)(((byte)(105)))));
            this.Chart1.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
            this.Chart1.BorderlineWidth = 2;
            this.Chart1.BorderSkin.BackImageTransparentColor = System.Drawing.Color.Transparent;
            this.Chart1.BorderSkin.BackSecondaryColor = System.Drawing.Color.FromArgb(((int)(((byte)(239)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.Chart1.BorderSkin.PageColor = System.Drawing.Color.FromArgb(((int)(((byte)(239)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.Chart1.BorderSkin.SkinStyle = System.Windows.Forms.DataVisualization.Charting.BorderSkinStyle.Emboss;
            chartArea1.Area3DStyle.Enable3D = true;
            chartArea1.Area3DStyle.Inclination = 15;
            chartArea1.Area3DStyle.IsClustered = true;
            chartArea1.Area3DStyle.Rotation = 10;
            chartArea1.Area3DStyle.WallWidth = 0;
            chartArea1.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
            chartArea1.Name = "ChartArea1";
            this.Chart1.ChartAreas.Add(chartArea1);
            legend1.Alignment = System.Drawing.StringAlignment.Center;
            legend1.BackColor = System.Drawing.Color.Transparent;
            legend1.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom;
            legend1.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Bold);
            legend1.ForeColor = System.Drawing.Color.Navy;
            legend1.IsTextAutoFit = false;
            legend1.LegendStyle = System.Windows.Forms.DataVisualization.Charting.LegendStyle.Row;
            legend1.Name = "Lines";
            this.Chart1.Legends.Add(legend1);
            this.Chart1.Location = new System.Drawing.Point(0, 0);
            this.Chart1.Name = "chart1";
            this.Chart1.Size = new System.Drawing.Size(690, 404);
            this.Chart1.TabIndex = 0;
            // 
            // PressureLinearTrendByTime
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.Chart1);
            this.Name = "PressureLinearTrendByTime";
            this.Size = new System.Drawing.Size(690, 404);
            ((System.ComponentModel.ISupportInitialize)(this.Chart1)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
