/*
 * By-date trend of blood pressure: systolic and diastolic in the upper area "Pressure", pulse in the
 * lower area "HR", as in PressureLinearTrendByTime, with the days laid out as in LinearTrend: each
 * day holds BPMaxRecordCountByDate slots, readings fill the slots of their day in list order and the
 * gaps between readings are bridged by straight lines. Call order: constructor, setters, ExeQuery,
 * showChart, then getImage.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace PCLinkMSChart
{
    public class PressureLinearTrend : UserControl
    {
        /// <summary>
        /// The date format builds the x labels in decideX, and decideY places a reading only when
        /// its mDate equals one of those labels exactly, so data and chart must share this format.
        /// </summary>
        private string sDateFormat = "yyyy/MM/dd";
        private string sTimeFormat = "HH:mm";
        Chart_Color MSChart_Color;
        ChartPublicFunction _myPFunction;
        Font labelFont = new Font("Arial", 8);
        Font titleFont = new Font("Arial", 9, FontStyle.Bold);

        private MPUnitEnum _Para1Unit; //bp unit
        /// <summary>
        /// The Y steps come from decideRank: 20 in mmHg or 2 in Kpa for pressure, and 10 for pulse
        /// in any unit. Each sets its area's grid interval in chartInit and the rounding of its
        /// range in showChart.
        /// </summary>
        private float _BPRank;
        private float _HRRank;
        private string _BPShowUnit;
        private string _HRShowUnit;
        private bool _bShowTargetRange;

        private string _XaxisTitle;
        private string _BPYaxisTitle;
        private string _HRYaxisTitle;
        /// <summary>
        /// Offsets added to the base title positions: X, Y, width, height of the x, BP and HR titles.
        /// </summary>
        private int[] _TitleOffset = new int[12];
        /// <summary>
        /// Legend and tooltip names of systolic, diastolic and pulse.
        /// </summary>
        private string[] _SlotName = new string[3];

        /// <summary>
        /// Target bounds stay 0 until setTargetRange is called, and showChart folds them into the Y
        /// ranges even when the strips are not shown.
        /// </summary>
        private float _Sys_Target_U, _Sys_Target_L, _Dia_Target_U, _Dia_Target_L, _HR_Target_U, _HR_Target_L;
        private string str_Sys_TargetRange, str_Dia_TargetRange, str_HR_TargetRange;

        private List<BPDataStruct> _Para1DataList;
        /// <summary>
        /// Raw per-day count from BPMaxRecordCountByDate; decideX turns it into EachDateRecCount on
        /// each query.
        /// </summary>
        private int _Para1MaxRecNum;

        DateTime _StartDate;
        DateTime _EndDate;
        MPTrendAxisXEnum AxisXInterval;
        /// <summary>
        /// One date label per day from _StartDate; slot i belongs to day i / EachDateRecCount.
        /// </summary>
        private string[] XValues;
        int EachDateRecCount = 1;
        /// <summary>
        /// Total slot count, EachDateRecCount times the padded day count from decideX; it sizes
        /// YValues and bounds every slot loop.
        /// </summary>
        int axisYCount;
        /// <summary>
        /// The slots; empty ones hold NaN, or the values bridging two readings, with hasValue false.
        /// </summary>
        private BPDataStruct[] YValues;
        /// <summary>
        /// Indices of the first and last slot holding a reading, both -1 when no reading found a
        /// slot; showSeries draws line segments only between them.
        /// </summary>
        private FirstLastStruct _FirstLast;
        /// <summary>
        /// Extremes over every reading in the list, including ones that found no slot; the pressure
        /// pair spans systolic and diastolic together.
        /// </summary>
        private float _BPYMax, _BPYMin, _HRYMax, _HRYMin;

        public PressureLinearTrend(string DateFormat, string TimeFormat, Chart_Color ChartColor)
        {
            sDateFormat = DateFormat;
            sTimeFormat = TimeFormat;
            MSChart_Color = ChartColor;
            InitializeComponent();
            _myPFunction = new ChartPublicFunction();
        }

        public List<BPDataStruct> BPDataList
        {
            get { return _Para1DataList; }
            set { _Para1DataList = value; }
        }

        /// <summary>
        /// Slots per day; 0 counts as 1.
        /// </summary>
        public int BPMaxRecordCountByDate
        {
            // Stored as given and read by decideX on the next ExeQuery, so it must be set before
            // that call.
            set { _Para1MaxRecNum = value; }
        }

        public void setLegends(string sys, string dia, string pulse)
        {
            // Indexes 0, 1 and 2 match the iValue that showSeries uses for tooltips. chartInit
            // copies them into the legend, so they must be set before ExeQuery.
            _SlotName = new string[] { sys, dia, pulse };
        }

        public void setAxisTitle(string xTitle, int xTitle_Location_X, int xTitle_Location_Y, int xTitle_width, int xTitle_height,
                                string BP_Title, int BPTitle_Location_X, int BPTitle_Location_Y, int BPTitle_width, int BPTitle_height,
                                string HR_Title, int HRTitle_Location_X, int HRTitle_Location_Y, int HRTitle_width, int HRTitle_height)
        {
            _XaxisTitle = xTitle;
            _BPYaxisTitle = BP_Title;
            _HRYaxisTitle = HR_Title;
            _TitleOffset = new int[] { xTitle_Location_X, xTitle_Location_Y, xTitle_width, xTitle_height,
                                       BPTitle_Location_X, BPTitle_Location_Y, BPTitle_width, BPTitle_height,
                                       HRTitle_Location_X, HRTitle_Location_Y, HRTitle_width, HRTitle_height };
        }

        /// <summary>
        /// Lower bound before upper for each of systolic, diastolic and pulse; a lower bound above
        /// its upper one throws, as setPara1TargetRange does.
        /// </summary>
        public void setTargetRange(float mSysLow, float mSysUpper, float mDiaLow, float mDiaUpper, float mHRLow, float mHRUpper,
                                   string mSysRange, string mDiaRange, string mHRRange)
        {
            if (mSysLow > mSysUpper || mDiaLow > mDiaUpper || mHRLow > mHRUpper)
            {
                throw new Exception("Upper value is greater than low value");
            }
            _Sys_Target_L = mSysLow; _Sys_Target_U = mSysUpper;
            _Dia_Target_L = mDiaLow; _Dia_Target_U = mDiaUpper;
            _HR_Target_L = mHRLow; _HR_Target_U = mHRUpper;
            str_Sys_TargetRange = mSysRange;
            str_Dia_TargetRange = mDiaRange;
            str_HR_TargetRange = mHRRange;
        }

        /// <summary>
        /// Returns false, chart unchanged, when decideRank has no step for BP or pulse in the unit;
        /// otherwise rebuilds the chart and fills the slots that showChart draws.
        /// </summary>
        public bool ExeQuery(DateTime mStartDate, DateTime mEndDate, MPUnitEnum mBPUnit, string mBPShowUnit, string mHRShowUnit, bool mShowTargetRange)
        {
            _StartDate = mStartDate;
            _EndDate = mEndDate;
            _Para1Unit = mBPUnit;
            _BPShowUnit = mBPShowUnit;
            _HRShowUnit = mHRShowUnit;
            _bShowTargetRange = mShowTargetRange;
            // Both ranks are reset first because decideRank leaves the rank unchanged when it
            // fails. Pressure is checked first and gets a step only for mmHg or Kpa, while pulse
            // gets 10 for any unit.
            _BPRank = 0;
            _HRRank = 0;
            if (!_myPFunction.decideRank(LTParaEnum.BP, _Para1Unit, ref _BPRank) || !_myPFunction.decideRank(LTParaEnum.BP_HR, _Para1Unit, ref _HRRank))
            {
                return false;
            }
            // chartInit needs both steps for the grid intervals, and decideY needs the labels and
            // slots that decideX builds, so this order is fixed; each call rebuilds the whole
            // chart.
            chartInit();
            decideX();
            decideY();
            return true;
        }

        public byte[] getImage()
        {
            // PNG bytes of the chart as last drawn, so showChart must run first for this query's
            // data to appear.
            MemoryStream ms = new MemoryStream();
            Chart1.SaveImage(ms, ChartImageFormat.Png);
            return ms.ToArray();
        }

        /// <summary>
        /// Must follow a successful ExeQuery. With readings, each Y range covers the target bands
        /// and the readings with half a step of margin, rounded outward to the step, never below 0;
        /// without, DataDefine gives the range.
        /// </summary>
        public void showChart()
        {
            double BPMax = 0, BPMin = 0, HRMax = 0, HRMin = 0;
            // Example, step 20: systolic targets 90 to 135, diastolic 60 to 85 and readings 85 to
            // 150 give a maximum of max(160, 100, 160) = 160 and a minimum of min(80, 40, 60) =
            // 40.
            if (_Para1DataList != null && _Para1DataList.Count > 0)
            {
                BPMax = Math.Max(Math.Max(roundUp(_Sys_Target_U, _BPRank), roundUp(_Dia_Target_U, _BPRank)), roundUp(_BPYMax, _BPRank));
                BPMin = Math.Max(0, Math.Min(Math.Min(roundDown(_Sys_Target_L, _BPRank), roundDown(_Dia_Target_L, _BPRank)), roundDown(_BPYMin, _BPRank)));
                HRMax = Math.Max(roundUp(_HR_Target_U, _HRRank), roundUp(_HRYMax, _HRRank));
                HRMin = Math.Max(0, Math.Min(roundDown(_HR_Target_L, _HRRank), roundDown(_HRYMin, _HRRank)));
            }
            else if (!DataDefine.decideNoDataMinMax(LTParaEnum.BP, _Para1Unit, ref BPMax, ref BPMin)
                || !DataDefine.decideNoDataMinMax(LTParaEnum.BP_HR, _Para1Unit, ref HRMax, ref HRMin))
            {
                throw new Exception("Fail to decide Para1 no data min & max");
            }

            // The names must match those that chartInit gave the series; 0, 1 and 2 select
            // systolic, diastolic and pulse.
            showSeries("Sys", 0, _BPShowUnit);
            showSeries("Dia", 1, _BPShowUnit);
            showSeries("HR", 2, _HRShowUnit);

            // Zoom sets the visible Y range; it relies on chartInit having made each Y axis
            // zoomable with automatic bounds.
            Chart1.ChartAreas["Pressure"].AxisY.ScaleView.Zoom(BPMin, BPMax);
            Chart1.ChartAreas["HR"].AxisY.ScaleView.Zoom(HRMin, HRMax);

            // A label every day, 2 days, week or month, each day being EachDateRecCount points.
            int iDays = AxisXInterval == MPTrendAxisXEnum.day1 ? 1 : AxisXInterval == MPTrendAxisXEnum.day2 ? 2 : AxisXInterval == MPTrendAxisXEnum.week ? 7 : 30;
            foreach (var c in Chart1.ChartAreas)
            {
                c.AxisX.Interval = EachDateRecCount * iDays;
                // String X values make the chart number the points 1, 2, 3 and so on, so an offset
                // of 1 puts the first label on the first slot; 2 slots per day with weekly labels
                // gives an interval of 14 points.
                c.AxisX.IntervalOffset = 1;
                c.AxisX.LabelStyle.Angle = -30;
            }

            if (_bShowTargetRange)
            {
                ShowTargetRange();
            }
            Chart1.Invalidate();
        }

        private static double roundUp(float v, float rank)
        {
            // Half a step is added before rounding up, so the top keeps at least that margin: 130
            // with step 20 gives ceil(7) × 20 = 140, and 135 gives ceil(7.25) × 20 = 160.
            return Math.Ceiling((v + rank / 2) / rank) * rank;
        }

        private static double roundDown(float v, float rank)
        {
            // Mirror of roundUp: 80 with step 20 gives floor(3.5) × 20 = 60, and an unset bound of
            // 0 gives -20, which showChart lifts to 0.
            return Math.Floor((v - rank / 2) / rank) * rank;
        }

        /// <summary>
        /// One point per slot, labelled with its day; markers and tooltips only on readings, line
        /// only from the first reading to the last.
        /// </summary>
        private void showSeries(string SeriesName, int iValue, string sUnit)
        {
            Series s = Chart1.Series[SeriesName];
            s.Points.Clear();
            for (int i = 0; i < axisYCount; i++)
            {
                // Empty slots give NaN, and bridged slots give their interpolated value.
                float v = iValue == 0 ? YValues[i].SysValue : (iValue == 1 ? YValues[i].DiaValue : YValues[i].HRValue);
                // Integer division maps the slot to its day label: with 3 slots per day, slots 3,
                // 4 and 5 all carry the second date.
                s.Points.AddXY(XValues[i / EachDateRecCount], v);
                DataPoint myPoint = s.Points[i];
                // A point's border width styles the line segment that ends at it. Width 0 outside
                // firstIdx + 1 to lastIdx therefore draws nothing before the first reading or
                // after the last.
                myPoint.BorderWidth = (i > _FirstLast.firstIdx && i <= _FirstLast.lastIdx) ? 2 : 0;
                myPoint.MarkerSize = YValues[i].hasValue ? 10 : 0;
                if (YValues[i].hasValue)
                {
                    myPoint.ToolTip = _SlotName[iValue] + ": " + v.ToString() + " (" + sUnit + ")" + Environment.NewLine + YValues[i].mDate + " " + YValues[i].mTime;
                }
            }
        }

        private void ShowTargetRange()
        {
            Chart1.ChartAreas["Pressure"].AxisY.StripLines.Clear();
            Chart1.ChartAreas["Pressure"].AxisY.StripLines.Add(newStrip(_Sys_Target_L, _Sys_Target_U, MSChart_Color.TargetRange_1, str_Sys_TargetRange, _BPShowUnit));
            Chart1.ChartAreas["Pressure"].AxisY.StripLines.Add(newStrip(_Dia_Target_L, _Dia_Target_U, MSChart_Color.TargetRange_2, str_Dia_TargetRange, _BPShowUnit));
            Chart1.ChartAreas["HR"].AxisY.StripLines.Clear();
            Chart1.ChartAreas["HR"].AxisY.StripLines.Add(newStrip(_HR_Target_L, _HR_Target_U, MSChart_Color.TargetRange_1, str_HR_TargetRange, _HRShowUnit));
        }

        private StripLine newStrip(float fLow, float fUpper, Color color, string sRange, string sUnit)
        {
            StripLine myStripLine = new StripLine();
            // The strip starts at the lower bound and spans up to the upper one: 90 to 140 gives
            // offset 90 and width 50.
            myStripLine.IntervalOffset = fLow;
            myStripLine.StripWidth = fUpper - fLow;
            myStripLine.BackColor = color;
            myStripLine.ToolTip = sRange + " :" + fLow.ToString() + "~" + fUpper.ToString() + " " + sUnit;
            return myStripLine;
        }

        /// <summary>
        /// Sizes the slots from the date range (labels as LinearTrend.decideX) and empties them.
        /// </summary>
        private void decideX()
        {
            EachDateRecCount = _Para1MaxRecNum == 0 ? 1 : _Para1MaxRecNum;
            // Convert.ToInt32 rounds the span to the nearest whole day, halves to even, so a
            // partial day can add or drop one.
            int days = Convert.ToInt32(new TimeSpan(_EndDate.Ticks - _StartDate.Ticks).TotalDays);
            // The range is padded after its end: 9 days gives day1 and 10 days, 20 gives day2 and
            // 22, 60 gives week and 67, and 200 gives month and 230.
            if (days <= 14) { AxisXInterval = MPTrendAxisXEnum.day1; days++; }
            else if (days <= 30) { AxisXInterval = MPTrendAxisXEnum.day2; days = days + 2; }
            else if (days <= 90) { AxisXInterval = MPTrendAxisXEnum.week; days = days + 7; }
            else { AxisXInterval = MPTrendAxisXEnum.month; days = days + 30; }

            axisYCount = EachDateRecCount * days;
            // There is one label more than there are days, and the extra last label gets no slots,
            // since any slot index for it is at least axisYCount.
            XValues = new string[days + 1];
            for (int i = 0; i < XValues.Length; i++)
            {
                DateTime date = _StartDate.AddDays(i);
                XValues[i] = PublicFunction.transOSDate(date.Year, date.Month, date.Day, sDateFormat);
            }
            YValues = new BPDataStruct[axisYCount];
            for (int i = 0; i < axisYCount; i++)
            {
                // Every slot starts empty with NaN values and a blank date and time, and hasValue
                // stays at its default false.
                YValues[i].SysValue = YValues[i].DiaValue = YValues[i].HRValue = Single.NaN;
                YValues[i].mDate = YValues[i].mTime = "";
            }
        }

        /// <summary>
        /// Puts each reading in the next free slot of its day (mDate in the chart's date format),
        /// tracks the extremes of all readings, then bridges the gaps between readings.
        /// </summary>
        private void decideY()
        {
            _BPYMax = _HRYMax = 0;
            _BPYMin = _HRYMin = 999;
            int[] XCount = new int[XValues.Length];
            if (_Para1DataList != null)
            {
                foreach (BPDataStruct d in _Para1DataList)
                {
                    // The extremes are taken before the date check, so a reading outside the range
                    // or on a full day still widens the Y ranges.
                    _BPYMax = Math.Max(_BPYMax, Math.Max(d.SysValue, d.DiaValue));
                    _BPYMin = Math.Min(_BPYMin, Math.Min(d.SysValue, d.DiaValue));
                    _HRYMax = Math.Max(_HRYMax, d.HRValue);
                    _HRYMin = Math.Min(_HRYMin, d.HRValue);

                    int XValueIdx = Array.IndexOf(XValues, d.mDate);
                    // Readings whose date matches no label, or whose day already holds
                    // EachDateRecCount readings, are dropped, so list order decides which readings
                    // of a crowded day appear.
                    if (XValueIdx < 0 || XCount[XValueIdx] >= EachDateRecCount) { continue; }
                    // Example: with 2 slots per day, the second reading on the third label (index
                    // 2) goes to slot 2 × 2 + 1 = 5, and that day's count moves to 2.
                    int iSlot = EachDateRecCount * XValueIdx + XCount[XValueIdx]++;
                    if (iSlot >= axisYCount) { continue; }
                    // The slot takes the reading with its date and time for the tooltip, and
                    // hasValue marks it as real for bridging, markers and tooltips.
                    YValues[iSlot] = d;
                    YValues[iSlot].hasValue = true;
                }
            }

            _FirstLast.firstIdx = _FirstLast.lastIdx = -1;
            for (int i = 0; i < axisYCount; i++)
            {
                if (!YValues[i].hasValue) { continue; }
                // j is the previous reading's slot, -1 before the first, in which case the inner
                // loop does nothing and the leading empty slots stay NaN.
                int j = _FirstLast.lastIdx;
                for (int k = j + 1; j >= 0 && k < i; k++)
                {
                    // Linear fill between readings: systolic 120 at slot 2 and 135 at slot 5 give
                    // 125 at slot 3 and 130 at slot 4. Bridged slots keep hasValue false and a
                    // blank date.
                    float t = (float)(k - j) / (i - j);
                    YValues[k].SysValue = YValues[j].SysValue + (YValues[i].SysValue - YValues[j].SysValue) * t;
                    YValues[k].DiaValue = YValues[j].DiaValue + (YValues[i].DiaValue - YValues[j].DiaValue) * t;
                    YValues[k].HRValue = YValues[j].HRValue + (YValues[i].HRValue - YValues[j].HRValue) * t;
                }
                if (_FirstLast.firstIdx < 0) { _FirstLast.firstIdx = i; }
                _FirstLast.lastIdx = i;
            }
        }

        /// <summary>
        /// Rebuilds border, titles, the two areas (as PressureLinearTrendByTime) and the three line
        /// series on every query.
        /// </summary>
        private void chartInit()
        {
            Chart1.BorderSkin.PageColor = MSChart_Color.BorderSkinPage_Color;
            Chart1.BorderlineColor = MSChart_Color.Border_line;
            Chart1.BorderSkin.SkinStyle = MSChart_Color.Border_Skin_Style_3D ? BorderSkinStyle.Emboss : BorderSkinStyle.None;
            Chart1.BackColor = MSChart_Color.Background;
            Chart1.SuppressExceptions = true;

            Chart1.Titles.Clear();
            int[] o = _TitleOffset;
            // Positions are percentages of the chart. With zero offsets the x title sits at 80, 92
            // with size 20 by 5, and the pressure and pulse titles sit at 1, 10 and 1, 50, both 5
            // by 40.
            addTitle(_XaxisTitle, TextOrientation.Horizontal, MSChart_Color.X_axis_Title, new ElementPosition(80 + o[0], 92 + o[1], 20 + o[2], 5 + o[3]));
            addTitle(_BPYaxisTitle, TextOrientation.Rotated90, MSChart_Color.Y_axis_Title, new ElementPosition(1 + o[4], 10 + o[5], 5 + o[6], 40 + o[7]));
            addTitle(_HRYaxisTitle, TextOrientation.Rotated90, MSChart_Color.Y_axis_Title, new ElementPosition(1 + o[8], 50 + o[9], 5 + o[10], 40 + o[11]));

            // Areas and series are removed and re-added, so strips, zoom and points from an
            // earlier query do not carry over.
            Chart1.ChartAreas.Clear();
            Chart1.ChartAreas.Add("Pressure");
            Chart1.ChartAreas.Add("HR");
            Chart1.ChartAreas["HR"].AlignmentOrientation = AreaAlignmentOrientations.Vertical;
            Chart1.ChartAreas["HR"].AlignmentStyle = AreaAlignmentStyles.All;
            // Aligning the pulse area vertically with the pressure area keeps their plot areas
            // lined up, so the same slot sits at the same x in both.
            Chart1.ChartAreas["HR"].AlignWithChartArea = "Pressure";
            foreach (var c in Chart1.ChartAreas)
            {
                c.BorderColor = MSChart_Color.Border_Color;
                c.BorderDashStyle = ChartDashStyle.Solid;
                c.BackColor = MSChart_Color.Background;
                c.Position.X = 3;
                c.Position.Width = 90;

                // NaN leaves the axis bounds automatic, and Zoomable lets showChart narrow the
                // visible range with ScaleView.Zoom.
                c.AxisY.Minimum = Double.NaN;
                c.AxisY.Maximum = Double.NaN;
                c.AxisY.ScaleView.Zoomable = true;
                c.AxisY.IsLogarithmic = false;
                c.AxisY.ScrollBar.Enabled = false;
                c.AxisY.LineColor = MSChart_Color.Y_axis_Line;
                c.AxisY.MajorTickMark.LineColor = MSChart_Color.Y_axis_Line;
                c.AxisY.LabelStyle.Font = labelFont;
                c.AxisY.LabelStyle.ForeColor = MSChart_Color.Y_axis_Fore;
                c.AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
                c.AxisY.MajorGrid.LineColor = MSChart_Color.Y_axis_Line;

                c.AxisX.LineColor = MSChart_Color.X_axis_Line;
                c.AxisX.MajorTickMark.LineColor = MSChart_Color.X_axis_Line;
                c.AxisX.LabelStyle.Font = labelFont;
                c.AxisX.LabelStyle.ForeColor = MSChart_Color.X_axis_Fore;
                c.AxisX.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
                c.AxisX.MajorGrid.LineColor = MSChart_Color.X_axis_Line;
                c.AxisX.ScrollBar.Enabled = false;
                c.AxisX.IsStartedFromZero = false;
            }
            // The pressure area hides its x labels; the pulse area below carries the dates.
            Chart1.ChartAreas["Pressure"].AxisY.Interval = _BPRank;
            Chart1.ChartAreas["Pressure"].AxisX.LabelStyle.Enabled = false;
            Chart1.ChartAreas["Pressure"].AxisX.MajorTickMark.TickMarkStyle = TickMarkStyle.None;
            Chart1.ChartAreas["Pressure"].Position.Y = 2;
            Chart1.ChartAreas["Pressure"].Position.Height = 53;
            Chart1.ChartAreas["HR"].AxisY.Interval = _HRRank;
            Chart1.ChartAreas["HR"].Position.Y = 55;
            Chart1.ChartAreas["HR"].Position.Height = 35;

            // Sys, Dia and HR are the keys that showSeries looks up; the legend text comes from
            // _SlotName as set by setLegends.
            Chart1.Series.Clear();
            addSeries("Sys", "Pressure", MSChart_Color.Line_1, DataDefine.MarkerStyle_1, _SlotName[0]);
            addSeries("Dia", "Pressure", MSChart_Color.Line_2, DataDefine.MarkerStyle_2, _SlotName[1]);
            addSeries("HR", "HR", MSChart_Color.Line_3, DataDefine.MarkerStyle_3, _SlotName[2]);
        }

        private void addTitle(string sText, TextOrientation orientation, Color color, ElementPosition position)
        {
            Title myTitle = Chart1.Titles.Add(sText);
            myTitle.TextOrientation = orientation;
            myTitle.Font = titleFont;
            myTitle.ForeColor = color;
            myTitle.Position = position;
        }

        private void addSeries(string sName, string sArea, Color color, MarkerStyle marker, string sLegend)
        {
            Series lineSeries = new Series(sName);
            lineSeries.ChartType = SeriesChartType.Line;
            lineSeries.ChartArea = sArea;
            lineSeries.MarkerColor = lineSeries.Color = color;
            lineSeries.MarkerStyle = marker;
            lineSeries.MarkerSize = 10;
            lineSeries.BorderWidth = 2;
            lineSeries.LegendText = sLegend;
            Chart1.Series.Add(lineSeries);
        }

        #region Component Designer generated code
        private System.ComponentModel.IContainer components = null;
        private Chart Chart1;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates Chart1 with one legend docked at the bottom in a row; chartInit restyles the
        /// rest on every query.
        /// </summary>
        private void InitializeComponent()
        {
            Legend legend1 = new Legend();
            this.Chart1 = new Chart();
            ((System.ComponentModel.ISupportInitialize)(this.Chart1)).BeginInit();
            this.SuspendLayout();
            this.Chart1.BorderlineColor = System.Drawing.Color.FromArgb(26, 59, 105);
            this.Chart1.BorderlineDashStyle = ChartDashStyle.Solid;
            this.Chart1.BorderlineWidth = 2;
            this.Chart1.BorderSkin.SkinStyle = BorderSkinStyle.Emboss;
            legend1.Alignment = System.Drawing.StringAlignment.Center;
            legend1.BackColor = System.Drawing.Color.Transparent;
            legend1.Docking = Docking.Bottom;
            legend1.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Bold);
            legend1.ForeColor = System.Drawing.Color.Navy;
            legend1.IsTextAutoFit = false;
            legend1.LegendStyle = LegendStyle.Row;
            legend1.Name = "Lines";
            this.Chart1.Legends.Add(legend1);
            this.Chart1.Location = new System.Drawing.Point(0, 0);
            this.Chart1.Name = "chart1";
            this.Chart1.Size = new System.Drawing.Size(690, 404);
            this.Chart1.TabIndex = 0;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.Chart1);
            this.Name = "PressureLinearTrend";
            this.Size = new System.Drawing.Size(690, 404);
            ((System.ComponentModel.ISupportInitialize)(this.Chart1)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
