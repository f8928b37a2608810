/*
 * Plots readings from several series as line trends over a date range on a Windows Forms chart.
 * The caller first supplies series definitions, status names, the reading list, the per-day record
 * count and the target range, then calls ExeQuery. ExeQuery styles the chart and creates a line
 * series and a marker series for each entry (chartInit, setSeries). It then sizes per-day slot
 * arrays (decideX), places each reading in its series' slots and fills the gaps between readings
 * (decideY, Link_point2point). showChart then sets the Y range, plots every slot with tooltips,
 * spaces the X labels and draws the target band, and getImage exports the rendered chart as PNG.
 * The slot arrays, XValues, EachDateRecCount and axisYCount are state that ExeQuery writes and
 * showChart reads, so ExeQuery must run first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Globalization;
using System.Threading;
using System.IO;
using System.Windows.Forms.DataVisualization.Charting;

namespace PCLinkMSChart
{
    public class LinearTrend : UserControl
    {
        /// <summary>
        /// Colour set passed to the constructor; chartInit reads it for borders, backgrounds, axes
        /// and titles, and ShowTargetRange reads it for the band colour.
        /// </summary>
        Chart_Color MSChart_Color;
        /// <summary>
        /// Created in init; ExeQuery uses its decideRank to fill _Para1YRank.
        /// </summary>
        private ChartPublicFunction _myPFunction;
        /// <summary>
        /// One date label per day starting at _StartDate, days + 1 entries, built by decideX;
        /// decideY matches reading dates against it and showSeries uses it as the X label of each
        /// slot.
        /// </summary>
        private string[] XValues;
        /// <summary>
        /// decideX sizes it to ceil(days / 7) and gives each entry zero values and the date of a
        /// seven-day step from _StartDate.
        /// </summary>
        AvgStruct[] myAvg;
        
        /// <summary>
        /// Largest and smallest PValue over all readings, set by decideY; showChart uses them to
        /// widen the Y range beyond the target band.
        /// </summary>
        private float Y1Max;
        private float Y1Min;
        
        /// <summary>
        /// Label spacing that decideX picks from the length of the date range; showChart turns it
        /// into an X interval.
        /// </summary>
        MPTrendAxisXEnum AxisXInterval;

        /*Ctrl Line Parameter & Unit*/
        LTParaEnum _Para1;
        MPUnitEnum _Para1Unit;


        short _Para1Accuracy;
        short _Para2Accuracy;

        /*Target setting*/
        float _Para1_Target_U;
        float _Para1_Target_L;

        /*Unity display name*/
        string _XaxisTitle;
        string _Y1axisTitle;
        int _xTitle_Location_X;
        int _xTitle_Location_Y;
        int _yTitle_Location_X;
        int _yTitle_Location_Y;
        int _xTitle_width;
        int _xTitle_height;
        int _yTitle_width;
        int _yTitle_height;
        string _Para1ShowUnit;

        string _strPara1;

        string _strTargetRangePara1;

        #region 新增data member 多data并行
        /// <summary>
        /// Must be set before ExeQuery, because setSeries (called from chartInit) and decideX
        /// iterate it with no null check.
        /// </summary>
        private List<Series_infomation_Linear> allSeries = null;
        public void setSeries(List<Series_infomation_Linear> seriesList)
        {
            allSeries = seriesList;
        }

        /// <summary>
        /// Index 0 is shown for readings with status 1 and index 1 for status 2; only showSeries
        /// reads it.
        /// </summary>
        private string[] _HiLoName;   //狀態名稱
        public void setHiLoName(string[] HiLoName)
        {
            _HiLoName = HiLoName;
        }

        #endregion

        private string sDateFormat = "yyyy/MM/dd";
        private string sTimeFormat = "HH:mm";
        public LinearTrend(string DateFormat, string TimeFormat, Chart_Color ChartColor)
        {
            sDateFormat = DateFormat;
            sTimeFormat = TimeFormat;
            MSChart_Color = ChartColor;
            InitializeComponent();
            init();
        }

        /// <summary>
        /// Sets both the UI culture and the formatting culture of the calling thread to findLng,
        /// which then governs how later ToString calls format the numbers in tooltips.
        /// </summary>
        private void setLang(string findLng)
        {
            CultureInfo tempCulr = new CultureInfo(findLng, true);
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(findLng);
            tempCulr = new CultureInfo(findLng, true);
            Thread.CurrentThread.CurrentCulture = tempCulr;
        }

        public short Para1Accuracy
        {
            get
            {
                return _Para1Accuracy;
            }
            set
            {
                _Para1Accuracy = value;
            }
        }

        public short Para2Accuracy
        {
            get
            {
                return _Para2Accuracy;
            }
            set
            {
                _Para2Accuracy = value;
            }
        }

        private List<MPDataStruct> _Para1DataList = null;
        public List<MPDataStruct> Para1DataList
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

        /// <summary>
        /// Number of slots reserved per day in each series; decideX copies it into EachDateRecCount
        /// and replaces 0 with 1.
        /// </summary>
        private int _Para1MaxRecNum;
        public int Para1MaxRecordCountByDate
        {
            set
            {
                _Para1MaxRecNum = value;
            }
        }

        public string setShowP1Para
        {
            set
            {
                _strPara1 = value;
            }
        }

        /// <summary>
        /// Equal bounds are accepted and give a band of zero height; mTargetRange becomes the
        /// prefix of the band tooltip.
        /// </summary>
        public void setPara1TargetRange(float mTargetUpper, float mTargetLow, string mTargetRange)
        {
            if (mTargetLow > mTargetUpper)
            {

                throw new Exception("Upper value is greater than low value");
            }
            _Para1_Target_L = mTargetLow;
            _Para1_Target_U = mTargetUpper;
            _strTargetRangePara1 = mTargetRange;
        }

        /// <summary>
        /// The offsets and sizes are added to fixed base positions in chartInit, so passing zeros
        /// keeps the default layout.
        /// </summary>
        public void setAxisTitle(string xTitle, int xTitle_Location_X, int xTitle_Location_Y, int xTitle_width, int xTitle_height,
            string y1Title, int yTitle_Location_X, int yTitle_Location_Y, int yTitle_width, int yTitle_height)
        {
            _XaxisTitle = xTitle;
            _Y1axisTitle = y1Title;
            _xTitle_Location_X = xTitle_Location_X;
            _xTitle_Location_Y = xTitle_Location_Y;
            _yTitle_Location_X = yTitle_Location_X;
            _yTitle_Location_Y = yTitle_Location_Y;
            _xTitle_width = xTitle_width;
            _xTitle_height = xTitle_height;
            _yTitle_width = yTitle_width;
            _yTitle_height = yTitle_height;
        }

        TextOrientation _Xorientation = TextOrientation.Horizontal;
        TextOrientation _Yorientation = TextOrientation.Rotated90;
   
        public void setAxisTitle_Orientation(PublicFunction.ChartOrientation x_orientation, PublicFunction.ChartOrientation y_orientation)
        {
            // The cast goes by underlying value, so each ChartOrientation member becomes the
            // TextOrientation with the same number.
            _Xorientation = (TextOrientation)x_orientation; 
            _Yorientation = (TextOrientation)y_orientation;
        }

        /// <summary>
        /// One font shared by the X and Y axis labels and the legend, and one by the axis titles.
        /// </summary>
        System.Drawing.Font labelFont = new Font("Arial", 8);
        System.Drawing.Font titleFont = new Font("Arial", 9, FontStyle.Bold);

        /// <summary>
        /// Y-axis step. It is reset to 0 on every query and filled by decideRank, and it serves as
        /// the grid interval and as the unit showChart rounds the Y range to.
        /// </summary>
        public float _Para1YRank = 0;
        

        private bool _bShowTargetRange = true;
        /// <summary>
        /// Starts a query; the caller must set the series list, Para1DataList, the record count and
        /// the target range first. Returns false and leaves the chart unchanged when decideRank
        /// gives no rank; otherwise it rebuilds the chart and leaves filled slot arrays for
        /// showChart.
        /// </summary>
        public bool ExeQuery(
            LTParaEnum mPara1, System.DateTime mStartDate, System.DateTime mEndDate,
            MPUnitEnum mPara1Unit, string mPara1ShowUnit, bool mShowTargetRange)
        {
            bool bRtn = false;
            _Para1YRank = 0;
            try
            {
                // These are stored before the helper calls because decideX reads the dates, and
                // decideY, showSeries and showChart read the parameter, unit and flag.
                _StartDate = mStartDate;
                _EndDate = mEndDate;
                _Para1 = mPara1;
                _Para1Unit = mPara1Unit;
                _Para1ShowUnit = mPara1ShowUnit;
                _bShowTargetRange = mShowTargetRange;

                /*Get Rank for Hi/Lo Data*/
                if (_myPFunction.decideRank(_Para1, _Para1Unit, ref _Para1YRank))
                {
                   
                    /*Initial Chart*/
                    chartInit();
                    /*Decide X axis*/
                    decideX();
                    /*Decide Y axis*/
                    decideY();
                    
                    bRtn = true;
                }
                else
                {
                    bRtn = false;
                }

                return bRtn;
            }
            catch (Exception ex) { throw ex; }
        }

        /// <summary>
        /// Renders the chart in its current state into an in-memory PNG and returns the bytes, so
        /// it should be called after showChart.
        /// </summary>
        public byte[] getImage()
        {
            MemoryStream ms = new MemoryStream();
            Chart1.SaveImage(ms, ChartImageFormat.Png);
            return ms.ToArray();
        }

        /// <summary>
        /// Must follow a successful ExeQuery, because it reads the slot arrays, EachDateRecCount
        /// and axisYCount built there.
        /// </summary>
        public void showChart()
        {
            double dbMax = 0;
            double dbMin = 0;

            /*Decide Y Axis Range by Para1*/
            if (_Para1DataList != null && _Para1DataList.Count > 0)
            {
                // Rounds the target upper bound up to a multiple of the rank after adding half a
                // rank of headroom. For example, upper 180 with rank 20 gives ceil(190 / 20) = 10,
                // so 200, and lower 70 gives floor(60 / 20) = 3, so 60.
                dbMax = Math.Ceiling(Convert.ToSingle(((_Para1_Target_U + _Para1YRank / 2) / _Para1YRank))) * _Para1YRank;
                dbMin = Math.Floor(Convert.ToSingle(((_Para1_Target_L - _Para1YRank / 2) / _Para1YRank))) * _Para1YRank;

                // The same rounding is applied to the data extremes and combined with the
                // target-based bounds, so a reading of 250 gives ceil(260 / 20) * 20 = 260 and
                // keeps outliers in view.
                dbMax = DataDefine.returnMax(dbMax, Math.Ceiling(Convert.ToSingle(((Y1Max + _Para1YRank / 2) / _Para1YRank))) * _Para1YRank);
                dbMin = DataDefine.returnMin(dbMin, Math.Floor(Convert.ToSingle(((Y1Min - _Para1YRank / 2) / _Para1YRank))) * _Para1YRank);

                // The visible range never starts below zero.
                if (dbMin < 0) { dbMin = 0; }
            }
            else
            {
                // With no readings, DataDefine supplies a default range for the parameter and
                // unit; if that fails, drawing stops with an exception.
                if (!DataDefine.decideNoDataMinMax(_Para1, _Para1Unit, ref dbMax, ref dbMin)) {
                    throw new Exception("Fail to decide Para1 no data min & max");
                }
            }

            // Points are cleared before replotting so that in showSeries a point's index equals
            // its slot index.
            foreach (var _series in Chart1.Series)
            {
                _series.Points.Clear();
            }
            // Only the marker series "_2" is shown in the legend, so each series gets one legend
            // entry.
            foreach (var dt in allSeries)
            {
                showSeries(dt.YValues_Gen, dt.SeriesName, dt._FirstLastList);
                Chart1.Series[dt.SeriesName].IsVisibleInLegend = false;
                Chart1.Series[dt.SeriesName + "_2"].IsVisibleInLegend = true;
            }
            // Zooming sets the visible Y range while Minimum and Maximum stay automatic.
            Chart1.ChartAreas[0].AxisY.ScaleView.Zoom(dbMin, dbMax);
            Chart1.ChartAreas[0].AxisX.LabelStyle.Angle = -30;
            Chart1.ChartAreas[0].AxisX.IntervalOffset = 1;

            // Each day takes EachDateRecCount points, so the interval counts points; with 3 slots
            // a day, the week case labels every 21st point.
            switch (AxisXInterval)
            {
                case MPTrendAxisXEnum.day1:
                    Chart1.ChartAreas[0].AxisX.Interval = EachDateRecCount;
                    break;
                case MPTrendAxisXEnum.day2:
                    Chart1.ChartAreas[0].AxisX.Interval = EachDateRecCount * 2;
                    break;
                case MPTrendAxisXEnum.week:
                    Chart1.ChartAreas[0].AxisX.Interval = EachDateRecCount * 7;
                    break;
                case MPTrendAxisXEnum.month:
                    Chart1.ChartAreas[0].AxisX.Interval = EachDateRecCount * 30;
                    break;
            }
            // ShowTargetRange clears old strip lines first, so calling this again does not stack
            // bands.
            if (_bShowTargetRange)
            {
                ShowTargetRange();
            }

            Chart1.Invalidate();
        }

        /// <summary>
        /// Adds one point per slot to the line series SeriesName, labelled with its day; YValues
        /// must have axisYCount entries, as decideX allocates.
        /// </summary>
        private void showSeries(MPDataStruct[] YValues, string SeriesName, FirstLastStruct firstLastStruct)
        {
            //--------------------画曲线---------------------------
            int XValueIdx;
            DataPoint myPoint;
            for (int slot = 0; slot < axisYCount; slot++)
            {
                // Integer division maps a slot to its day; with 3 slots per day, slot 7 falls on
                // day 2.
                XValueIdx = slot / EachDateRecCount;

                string sTitle = _strPara1 + ": " + YValues[slot].PValue.ToString() + " (" + _Para1ShowUnit + ")";
                // Status 0 adds the secondary value, and 1 or 2 add the matching _HiLoName entry;
                // status 3, which decideX gives empty slots, adds nothing.
                if (!Single.IsNaN(YValues[slot].PValue))
                {
                    if (YValues[slot].iSStatus == 0)
                    {
                        sTitle += Environment.NewLine + YValues[slot].sShowSName + ": " + YValues[slot].SValue.ToString() + "(" + YValues[slot].sShowSUnit + ")";
                    }
                    else if ((YValues[slot].iSStatus == 1))
                    {
                        sTitle += Environment.NewLine + YValues[slot].sShowSName + ": " + _HiLoName[0];
                    }
                    else if (YValues[slot].iSStatus == 2)
                    {
                        sTitle += Environment.NewLine + YValues[slot].sShowSName + ": " + _HiLoName[1];
                    }
                }

                sTitle += Environment.NewLine + YValues[slot].mDate;
                sTitle += " " + YValues[slot].mTime;
               
                Chart1.Series[SeriesName].Points.AddXY(XValues[XValueIdx], YValues[slot].PValue);
                // Only real readings get a tooltip; filled-in slots keep hasValue false and get
                // none.
                if (YValues[slot].hasValue)
                {
                    Chart1.Series[SeriesName].Points[Chart1.Series[SeriesName].Points.Count - 1].ToolTip = sTitle;
                }

                // Indexing by slot relies on showChart having cleared the series, so the point
                // just added has index slot.
                myPoint = Chart1.Series[SeriesName].Points[slot];
                // Points after the first reading, up to and including the last, get width 2 and
                // all others 0, so no line shows outside the measured span.
                if (slot > firstLastStruct.firstIdx && slot <= firstLastStruct.lastIdx)
                {
                    myPoint.BorderWidth = 2;
                }
                else
                {
                    myPoint.BorderWidth = 0;
                }

                // Markers appear only on real readings, so the filled-in points form a plain line.
                if (YValues[slot].hasValue)
                {
                    myPoint.MarkerSize = 10;
                }
                else
                {
                    myPoint.MarkerSize = 0;
                }
            }
        }

        /// <summary>
        /// Draws a band on the Y axis from the target low value to the target upper value; for
        /// example, 70 to 180 gives offset 70 and width 110.
        /// </summary>
        private void ShowTargetRange()
        {
            StripLine myStripLine = new StripLine();

            myStripLine.IntervalOffset = _Para1_Target_L;
            myStripLine.StripWidth = _Para1_Target_U - _Para1_Target_L;
            myStripLine.BackColor = MSChart_Color.TargetRange_1;
            myStripLine.ToolTip = _strTargetRangePara1 + " :" + _Para1_Target_L.ToString() + "~" + _Para1_Target_U.ToString() + " " + _Para1ShowUnit;

            Chart1.ChartAreas[0].AxisY.StripLines.Clear();
            Chart1.ChartAreas[0].AxisY.StripLines.Add(myStripLine);
        }

        #region Query Data Func.
        /// <summary>
        /// Called once from the constructor; creates the helper whose decideRank ExeQuery needs.
        /// </summary>
        private void init()
        {
            _myPFunction = new ChartPublicFunction();

            /*Para1*/
            _Para1 = LTParaEnum.Non;

            _strPara1 = string.Empty;
        }

        /// <summary>
        /// Rebuilds titles, chart area and series on every query, so settings from an earlier query
        /// do not carry over.
        /// </summary>
        private void chartInit()
        {
            // Chart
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
            Chart1.SuppressExceptions = true; /*對停用的狀態不要做示警*/

            /*X/Y Title*/
            Chart1.Titles.Clear();
            
            /*X Title*/
            Title myTitleX = new Title(_XaxisTitle);
            myTitleX.Alignment = System.Drawing.ContentAlignment.MiddleLeft;
            myTitleX.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Left;
            myTitleX.TextOrientation = _Xorientation;
            myTitleX.Font = titleFont;
            myTitleX.ForeColor = MSChart_Color.X_axis_Title;
            myTitleX.Position.Auto = false;
            // Title positions and sizes are percentages of the chart, and the offsets from
            // setAxisTitle are added to the base values; an X offset of 2 puts the X title at 95.
            myTitleX.Position.Height = 5 + _xTitle_height;
            myTitleX.Position.Width = 20 + _xTitle_width;

            myTitleX.Position.X = 93 + _xTitle_Location_X;
            myTitleX.Position.Y = 87 + _xTitle_Location_Y;
            Chart1.Titles.Add(myTitleX);
            
            /*Y1 Title*/
            Title myTitleY1 = new Title(_Y1axisTitle);
            myTitleY1.Alignment = System.Drawing.ContentAlignment.BottomRight;
            myTitleY1.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom;
            myTitleY1.TextOrientation = _Yorientation;
            myTitleY1.Font = titleFont;
            myTitleY1.ForeColor = MSChart_Color.Y_axis_Title;
            myTitleY1.Position.Auto = false;
            myTitleY1.Position.Height = 30 + _yTitle_height;
            myTitleY1.Position.Width = 5 + _yTitle_width;

            myTitleY1.Position.X = 1 + _yTitle_Location_X;
            myTitleY1.Position.Y = 27 + _yTitle_Location_Y;
            Chart1.Titles.Add(myTitleY1);
            
            // Set Series
            Chart1.ChartAreas.Clear();
            // The area is recreated, so every axis setting below is applied again from scratch on
            // each query.
            Chart1.ChartAreas.Add("Default");
            Chart1.ChartAreas[0].BorderColor = MSChart_Color.Border_Color;
            Chart1.ChartAreas[0].AxisY.MajorTickMark.LineColor = MSChart_Color.Y_axis_Line;
            Chart1.ChartAreas[0].AxisX.MajorTickMark.LineColor = MSChart_Color.X_axis_Line;
            Chart1.ChartAreas[0].BackColor = MSChart_Color.Background;
        
            // Manual placement keeps the area within 1 to 93 horizontally and 2 to 94 vertically,
            // leaving room for the titles and the legend at their fixed percentages.
            Chart1.ChartAreas[0].Position.Auto = false;
            Chart1.ChartAreas[0].Position.X = 1;
            //100 is the whole Y axis length, and leave 8% to X axis 
            Chart1.ChartAreas[0].Position.Y = 2;
            Chart1.ChartAreas[0].Position.Width = 92;
            Chart1.ChartAreas[0].Position.Height = 92;


            /*Y軸設定*/
            
            Chart1.ChartAreas[0].AxisY.Minimum = Double.NaN;
            // NaN lets the chart choose the Y limits; showChart then narrows the view by zooming.
            Chart1.ChartAreas[0].AxisY.Maximum = Double.NaN;
            Chart1.ChartAreas[0].AxisY.ScaleView.Zoomable = true;
            Chart1.ChartAreas[0].AxisY.IsLogarithmic = false;
            Chart1.ChartAreas[0].AxisY.ScrollBar.Enabled = false;
            Chart1.ChartAreas[0].AxisY.LineColor = MSChart_Color.Y_axis_Line;
            Chart1.ChartAreas[0].AxisY.LabelStyle.Font = labelFont;
            // decideRank set _Para1YRank just before ExeQuery called chartInit.
            Chart1.ChartAreas[0].AxisY.Interval = _Para1YRank;
            Chart1.ChartAreas[0].AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
            Chart1.ChartAreas[0].AxisY.MajorGrid.LineColor = MSChart_Color.Y_axis_Line;
            Chart1.ChartAreas[0].AxisY.LabelStyle.ForeColor = MSChart_Color.Y_axis_Fore;
        

            /*X軸設定*/
            Chart1.ChartAreas[0].AxisX.LabelStyle.Font = labelFont;
            Chart1.ChartAreas[0].AxisX.LabelStyle.ForeColor = MSChart_Color.X_axis_Fore;
            Chart1.ChartAreas[0].AxisX.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
            Chart1.ChartAreas[0].AxisX.LineColor = MSChart_Color.X_axis_Line;
            Chart1.ChartAreas[0].AxisX.MajorGrid.LineColor = MSChart_Color.X_axis_Line;
            Chart1.ChartAreas[0].AxisX.ScrollBar.Enabled = false;
            Chart1.ChartAreas[0].AxisX.IsStartedFromZero = false;
            Chart1.ChartAreas[0].BorderDashStyle = ChartDashStyle.Solid;

            // The series are created from allSeries here, so showChart can later address them by
            // name.
            setSeries();
        }

        TimeSpan ts;
        DateTime _StartDate;
        DateTime _EndDate;
        /// <summary>
        /// Number of slots per day in each series' array.
        /// </summary>
        int EachDateRecCount = 1; 
        /// <summary>
        /// Sizes each series' slot arrays from the date range and resets every slot to empty.
        /// </summary>
        private void decideX()
        {
            EachDateRecCount = _Para1MaxRecNum;

            /*Decide # of label by date range*/
            ts = new TimeSpan(_EndDate.Ticks - _StartDate.Ticks);
            // Whole days between start and end, rounded to the nearest day; a range from the 1st
            // to the 10th gives 9.
            days = Convert.ToInt32(ts.TotalDays);

            // Ranges up to 14 days get daily labels plus one extra day, so 9 becomes 10. Up to 30
            // days get a label every second day plus 2, up to 90 weekly labels plus 7, and longer
            // ranges monthly labels plus 30.
            if (days <= 14)
            {
                AxisXInterval = MPTrendAxisXEnum.day1;
                days++;
            }
            else if (days <= 30)
            {
                AxisXInterval = MPTrendAxisXEnum.day2;
                days = days + 2;
            }
            else if (days <= 90)
            {
                AxisXInterval = MPTrendAxisXEnum.week;
                days = days + 7;
            }
            else
            {
                AxisXInterval = MPTrendAxisXEnum.month;
                days = days + 30;
            }

            if (EachDateRecCount == 0)
            {
                EachDateRecCount = 1;
            }
   
            // With 10 days and 3 slots a day each series has 30 slots, and slots 3*d to 3*d+2
            // belong to day d.
            axisYCount = EachDateRecCount * days;

            // One more label than days, so every day index a slot can reach has a label.
            XValues = new string[days + 1];
            myAvg = new AvgStruct[Convert.ToInt32(Math.Ceiling(Convert.ToSingle(days) / 7))];
            foreach (var dt in allSeries)
            {
                dt.YValues_Gen = new MPDataStruct[axisYCount];
                dt.XCount_Gen = new int[days + 1];
                dt._FirstLastList = new FirstLastStruct();
                // Empty slots hold NaN values, no date, PSlot -1 and status 3, which showSeries
                // treats as nothing to show.
                for (int i = 0; i < axisYCount; i++)
                {
                    dt.YValues_Gen[i].hasValue = false;
                    dt.YValues_Gen[i].PValue = Single.NaN;
                    dt.YValues_Gen[i].SValue = Single.NaN;
                    dt.YValues_Gen[i].mDate = "";
                    dt.YValues_Gen[i].mTime = "";
                    dt.YValues_Gen[i].sShowPName = dt.YValues_Gen[i].sShowPUnit = dt.YValues_Gen[i].sShowSName = dt.YValues_Gen[i].sShowSUnit = string.Empty;
                    dt.YValues_Gen[i].PSlot = -1;
                    dt.YValues_Gen[i].iSStatus = 3;
                }
                // XCount_Gen counts the readings already placed on each day.
                for (int i = 0; i < dt.XCount_Gen.Length; i++)
                {
                    dt.XCount_Gen[i] = 0;
                }
            }

            DateTime date;
            for (int i = 0; i < XValues.Length; i++)
            {
                date = _StartDate.AddDays(i);
                XValues[i] = PublicFunction.transOSDate(date.Year, date.Month, date.Day, sDateFormat);
            }
            for (int i = 0; i < myAvg.Length; i++)
            {
                myAvg[i].Avg = 0;
                myAvg[i].count = 0;
                date = _StartDate.AddDays(7 * i);
                myAvg[i].mDate = PublicFunction.transOSDate(date.Year, date.Month, date.Day, sDateFormat);
            }
        }

        int axisYCount;
        int days;
        /// <summary>
        /// Places each reading in every series with the same PSlot and tracks the value extremes,
        /// then fills the gaps in each series; a reading whose PSlot matches no series still counts
        /// toward Y1Max and Y1Min.
        /// </summary>
        private void decideY()
        {
            // An empty reading list leaves these starting values, and showChart then uses its
            // no-data branch instead.
            Y1Max = 0;
            Y1Min = 999;

            /*Get Data Max/Min for Display scale*/
            int XValueIdx;
            MPDataStruct iData = new MPDataStruct();

            for (int i = 0; i < _Para1DataList.Count; i++)
            {
                iData.mDate = _Para1DataList[i].mDate;
                iData.mTime = _Para1DataList[i].mTime;
                iData.PSlot = _Para1DataList[i].PSlot;

                iData.PValue = _Para1DataList[i].PValue;
                iData.SValue = _Para1DataList[i].SValue;
                iData.sShowPName = _Para1DataList[i].sShowPName;
                iData.sShowPUnit = _Para1DataList[i].sShowPUnit;
                iData.sShowSName = _Para1DataList[i].sShowSName;
                iData.sShowSUnit = _Para1DataList[i].sShowSUnit;
                iData.iSStatus = _Para1DataList[i].iSStatus;
                if (iData.PValue > Y1Max) { Y1Max = iData.PValue; }
                if (iData.PValue < Y1Min) { Y1Min = iData.PValue; }

                // A reading is matched to its day by comparing mDate with the formatted labels, so
                // mDate must use the same sDateFormat.
                XValueIdx = 0;
                for (; XValueIdx < XValues.Length; XValueIdx++)
                {
                    if (iData.mDate == XValues[XValueIdx])
                    {
                        break;
                    }
                }
                // A reading on none of the days that have slots (outside the range, or in another
                // date format) is not placed.
                if (XValueIdx >= days) { continue; }
                foreach (var dt in allSeries)
                {
                    if (iData.PSlot == dt.PSlot)
                    {
                        // The slot is the day's first slot plus the readings already placed that
                        // day; with 3 slots a day, the second reading on day 2 goes to slot 3*2+1
                        // = 7, so readings keep their list order within a day.
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].hasValue = true;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].mDate = iData.mDate;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].mTime = iData.mTime;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].PValue = iData.PValue;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].SValue = iData.SValue;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].PSlot = iData.PSlot;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].sShowPName = iData.sShowPName;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].sShowPUnit = iData.sShowPUnit;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].sShowSName = iData.sShowSName;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].sShowSUnit = iData.sShowSUnit;
                        dt.YValues_Gen[EachDateRecCount * XValueIdx + dt.XCount_Gen[XValueIdx]].iSStatus = iData.iSStatus;
                        dt.XCount_Gen[XValueIdx] = dt.XCount_Gen[XValueIdx] + 1;
                    }
                }
            }

            /*Link Point with no value*/
            FirstLastStruct tmp;
            // Gaps are filled only after all readings are placed, because filling needs every real
            // point in a series.
            foreach (var dt in allSeries)
            {
                tmp = new FirstLastStruct();
                Link_point2point(ref dt.YValues_Gen, ref tmp);
                dt._FirstLastList = tmp;
            }
        }

        /// <summary>
        /// Fills the gaps between real readings with straight-line values and records the first and
        /// last real slot.
        /// </summary>
        private void Link_point2point(ref MPDataStruct[] YValues, ref FirstLastStruct _FirstLastList)
        {
            bool bAssignPV = false;
            float slope = 0;
            int j;
            // Stops one slot early because the last slot has no later slot to link to.
            for (int i = 0; i < YValues.Length - 1; i++)
            {
                if (YValues[i].hasValue)
                {
                    bAssignPV = false;
                    // Searches for the next slot holding a real reading.
                    for (j = i + 1; j < YValues.Length; j++)
                    {
                        if (YValues[j].hasValue)
                        {
                            bAssignPV = true;
                            break;
                        }
                    }
                    if (bAssignPV)
                    {
                        // For slots 2 (value 10) and 5 (value 16) the slope is 6 / 3 = 2, so slots
                        // 3 and 4 get 12 and 14 while keeping hasValue false.
                        slope = (YValues[j].PValue - YValues[i].PValue) / (j - i);
                        for (int k = i + 1; k < j; k++)
                        {
                            YValues[k].PValue = YValues[k - 1].PValue + slope;
                        }
                    }
                    // Jumps to j so the next pass starts at the next real reading; with no later
                    // reading, j equals the length and the loop ends.
                    i = j - 1;
                }
            }

            // If a series has no readings, neither loop assigns anything and the struct keeps its
            // values as created.
            for (int i = 0; i < this.axisYCount; i++)
            {
                if (YValues[i].hasValue)
                {
                    _FirstLastList.firstIdx = i; break;
                }
            }

            for (int i = this.axisYCount - 1; i >= 0; i--)
            {
                if (YValues[i].hasValue)
                {
                    _FirstLastList.lastIdx = i; break;
                }
            }
        }

        /// <summary>
        /// Clears all series and the legend, and adds, for each allSeries entry, a line series named
        /// SeriesName and a point series named SeriesName + "_2"; showChart relies on both names.
        /// </summary>
        private void setSeries()
        {
            Chart1.Series.Clear();
            Chart1.Legends.Clear();

            #region 设置图注
            // The legend spans the chart bottom, 5 to 95 across and 88 to 98 down, in percent.
            Legend legend = new Legend();
            legend.Position.Auto = false;
            legend.Position.Height = 10;
            legend.Position.Width = 90;
            legend.Position.X = 5;
            legend.Position.Y = 88;
            legend.Alignment = System.Drawing.StringAlignment.Center;
            legend.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Bottom;
            legend.IsDockedInsideChartArea = false;
            legend.MaximumAutoSize = 5f;
            legend.Name = "Legend1";
            legend.Font = labelFont;
            legend.ForeColor = System.Drawing.Color.Navy;
            legend.BackColor = System.Drawing.Color.Transparent;
            Chart1.Legends.Add(legend);

            #endregion

            #region 图的数据绑定
            
            foreach (var dt in allSeries)
            {
                #region 曲线绑定
                // YAxisType and MarkStyle are cast by underlying value to the chart's AxisType and
                // MarkerStyle.
                Series lineSeries = new Series(dt.SeriesName);
                lineSeries.YAxisType = (AxisType)dt.YAxisType;
                lineSeries.MarkerColor = lineSeries.Color = dt.Color_Line;
                lineSeries.MarkerStyle = (MarkerStyle)dt.MarkStyle;
                lineSeries.ChartType = SeriesChartType.Line;
                lineSeries.BorderWidth = dt.BorderWidth;
                lineSeries.MarkerSize = dt.MarkSize;
                lineSeries.LegendText = dt.sName;
                Chart1.Series.Add(lineSeries);
                #endregion

                #region marker绑定
                // Uses the same marker style, size and colour as the line, so its legend entry
                // shows the series' marker.
                Series markerSeries = new Series(dt.SeriesName + "_2");
                markerSeries.ChartType = SeriesChartType.Point;
                markerSeries.MarkerStyle = (MarkerStyle)dt.MarkStyle;
                markerSeries.MarkerSize = dt.MarkSize;
                markerSeries.MarkerColor = dt.Color_Line;
                markerSeries.LegendText = dt.sName;
                Chart1.Series.Add(markerSeries);
                #endregion
            }
            #endregion
        }
        #endregion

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
        /// Makes the chart fill the 690 x 404 control; chartInit later replaces the border colour
        /// and skin style.
        /// </summary>
        private void InitializeComponent()
        {
            this.Chart1 = new Chart();
            ((System.ComponentModel.ISupportInitialize)(this.Chart1)).BeginInit();
            this.SuspendLayout();
            // 
            // Chart1
            // 
            this.Chart1.BorderlineColor = System.Drawing.Color.FromArgb(26, 59, 105);
            this.Chart1.BorderlineDashStyle = ChartDashStyle.Solid;
            this.Chart1.BorderlineWidth = 2;
            this.Chart1.BorderSkin.SkinStyle = BorderSkinStyle.Emboss;
            this.Chart1.Location = new System.Drawing.Point(0, 0);
            this.Chart1.Name = "Chart1";
            this.Chart1.Size = new System.Drawing.Size(690, 404);
            this.Chart1.TabIndex = 0;
            this.Chart1.Text = "chart1";
            // 
            // LinearTrend
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.Chart1);
            this.Name = "LinearTrend";
            this.Size = new System.Drawing.Size(690, 404);
            ((System.ComponentModel.ISupportInitialize)(this.Chart1)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
