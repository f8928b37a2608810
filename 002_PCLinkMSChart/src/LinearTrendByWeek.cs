/*
 * Plots one week of readings on an X axis running from 0 to 168, with one unit per hour and 24
 * units per day. Callers first use the setter methods to supply the series list, labels, target
 * range, titles and legend. They then call ExeQuery, which rebuilds the chart area and series and
 * sorts each reading into its series by slot and into an hourly position by weekday and hour. It
 * then plots the points with tooltips and, if asked, interpolated daily averages. showChart must
 * come after ExeQuery, because it uses the Y interval and the data extremes that ExeQuery leaves
 * in fields to shade the target band and set the visible Y range; getImage then renders the result
 * as PNG bytes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace PCLinkMSChart
{
    public partial class LinearTrendByWeek : UserControl
    {
        /// <summary>
        /// Series descriptions supplied through setSeries. Every chart-building step loops over
        /// this list, so it must be set before ExeQuery. Each entry also carries the buffers
        /// (_MPDataList_Gen, AvgData_Gen, AvgDataDraw_Gen) that decideData fills and that addPoint
        /// and addAvgLine read.
        /// </summary>
        private List<Series_infomation_Week> allSeries;
        
        /// <summary>
        /// Texts for out-of-range secondary values in point tooltips: element 0 is shown for status
        /// 1 and element 1 for status 2. The array needs two entries whenever such readings exist.
        /// </summary>
        private string[] _HiLoName;

        /// <summary>
        /// Formats passed to PublicFunction to turn each reading's date into a weekday index and
        /// its time into an hour of day.
        /// </summary>
        private string sDateFormat = "yyyy/MM/dd";
        private string sTimeFormat = "HH:mm";

        /// <summary>
        /// One shared font for the label text on both axes and the legend, and one for the axis
        /// titles.
        /// </summary>
        private Font labelFont = new Font("Arial", 8f);
        private Font titleFont = new Font("Arial", 9, FontStyle.Bold);

        private ChartPublicFunction _myPFunction;

        /// <summary>
        /// Parameter and unit from the last ExeQuery. They select the Y interval and, in showChart,
        /// the fixed fallback range used when there is no data.
        /// </summary>
        private LTParaEnum _Para1= LTParaEnum.Non;
        private MPUnitEnum _Para1Unit;

        private bool _bShowTargetRange = false;
        private bool _bShowAvg = false;
             
        /// <summary>
        /// Parameter name shown in point and average tooltips.
        /// </summary>
        private string _strPara1;//param1                 
                            
        private string _strTargetRangePara1;//param1TargetRange                                    
         
        private string _XaxisTitle;//xaxisTitle           
        private string _Y1axisTitle;//y1axisTitle           
                     
        /// <summary>
        /// Offsets added to the fixed base positions of the axis titles in chartInit, in percent of
        /// the chart.
        /// </summary>
        private int _xTitle_Location_X = 0;//xTitle_Location_X
        private int _xTitle_Location_Y = 0;//xTitle_Location_Y
        private int _yTitle_Location_X = 0;//yTitle_Location_X
        private int _yTitle_Location_Y = 0;//yTitle_Location_Y
        private int _xTitle_width = 0;//xTitle_width
        private int _xTitle_height = 0;//xTitle_height
        private int _yTitle_width = 0;//yTitle_width
        private int _yTitle_height = 0;//yTitle_height
         
        private string _Para1ShowUnit;
        private string _strAvg;

        /// <summary>
        /// Target band bounds. showChart always includes them in the Y range, even when the band is
        /// not drawn, and both stay 0 until setPara1TargetRange is called.
        /// </summary>
        private float _Para1_Target_L;//param1TargetRange
        private float _Para1_Target_U;//param1TargetRange
         
        /// <summary>
        /// Largest and smallest reading matched to a series in the last ExeQuery. chartInit resets
        /// them to 0 and 999 so the first reading replaces them. As a result the max stays 0 if
        /// every reading is negative, and the min stays 999 if every reading is above 999.
        /// </summary>
        private float _P1YMax = 0;        
        private float _P1YMin = 0;            
         
        /// <summary>
        /// Y axis interval filled in by ChartPublicFunction.decideRank. showChart also rounds the
        /// range bounds to multiples of it.
        /// </summary>
        private float _Para1YRank = 0;//param1YRank      
        private TextOrientation _Xorientation = TextOrientation.Horizontal;
        private TextOrientation _Yorientation = TextOrientation.Rotated90;

        /// <summary>
        /// Legend left edge and width in percent of the chart. setLegend adds to these values
        /// rather than replacing them.
        /// </summary>
        private float fLegend_X = 5;
        private float fLegend_Width = 90;

        /// <summary>
        /// Raw readings to plot. Null or empty is allowed; showChart then falls back to a fixed
        /// range for the parameter and unit.
        /// </summary>
        private List<MPDataStruct> _Para1DataList;
            
        /// <summary>
        /// Names for the seven X axis labels. Label i covers hours i*24 to i*24+20, so entry 0 must
        /// name the day that decideDay returns as index 0.
        /// </summary>
        private List<string> _strWeekList;

        /// <summary>
        /// Colour set that supplies every colour chartInit applies, plus the target band colour.
        /// </summary>
        private Chart_Color MSChart_Color;

        /// <summary>
        /// The formats and colours are stored before the designer code runs. init then creates the
        /// helper and the default Monday-first day names, which setWeekList can replace later.
        /// </summary>
        public LinearTrendByWeek(string DateFormat, string TimeFormat, Chart_Color ChartColor)
        {
            sDateFormat = DateFormat;
            sTimeFormat = TimeFormat;
            MSChart_Color = ChartColor;
            InitializeComponent();
            init();
        }

        private void init()
        {
            _Para1 = LTParaEnum.Non;

            _myPFunction = new ChartPublicFunction();

            _strWeekList = new List<string>();
            _strWeekList.Add("Monday");_strWeekList.Add("Tuesday");_strWeekList.Add("Wednesday");_strWeekList.Add("Thursday");_strWeekList.Add("Friday");_strWeekList.Add("Saturday");_strWeekList.Add("Sunday");
        }

        /// <summary>
        /// setShowP1Para and setShowY1Para both write _strPara1, so whichever is set last supplies
        /// the parameter name in tooltips.
        /// </summary>
        public string setShowP1Para
        {
            set
            {
                _strPara1 = value;
            }
        }

        public string setShowAverage
        {
            set
            {
                _strAvg = value;
            }
        }

        /// <summary>
        /// Replaces the whole list; the new names appear when changeAxisXLabel runs in the next
        /// ExeQuery.
        /// </summary>
        public List<string> setWeekList
        {
            set
            {
                _strWeekList = value;
            }
        }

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

        public string setShowY1Para
        {
            set
            {
                _strPara1 = value;
            }
        }

        /// <summary>
        /// Equal bounds are accepted and give a zero-height band. Only a lower bound above the
        /// upper bound throws, and it throws before any field changes.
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
        /// The offsets take effect at the next ExeQuery, where they are added to base positions in
        /// percent of the chart. For example, xTitle_Location_X = 2 places the X title at 93 + 2 =
        /// 95.
        /// </summary>
        public void setAxisTitle(string xTitle, int xTitle_Location_X, int xTitle_Location_Y, int xTitle_width, int xTitle_height, string y1Title, int yTitle_Location_X, int yTitle_Location_Y, int yTitle_width, int yTitle_height)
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

        /// <summary>
        /// The values are cast by number, so each PublicFunction.ChartOrientation member must share
        /// its numeric value with the matching TextOrientation member.
        /// </summary>
        public void setAxisTitle_Orientation(PublicFunction.ChartOrientation x_orientation, PublicFunction.ChartOrientation y_orientation)
        {
            _Xorientation = (TextOrientation)x_orientation;
            _Yorientation = (TextOrientation)y_orientation;
        }

        /// <summary>
        /// Each call adds to the current values, so calling setLegend(2, 0) twice moves the legend
        /// from X = 5 to X = 9. The values are read when setSeries builds the legend during
        /// ExeQuery.
        /// </summary>
        public void setLegend(float X, float width)
        {
            fLegend_X = fLegend_X + X;
            fLegend_Width = fLegend_Width + width;
        }

        /// <summary>
        /// Returns false, with the chart untouched, when decideRank cannot give a Y interval for
        /// the parameter and unit. Otherwise it runs the build steps in a fixed order: chartInit
        /// resets the area and creates the series, decideData fills the buffers that addPoint and
        /// addAvgLine read, and the day labels come last, once the new axis exists.
        /// </summary>
        public Boolean ExeQuery(LTParaEnum mPara1, MPUnitEnum mPara1Unit,string mPara1ShowUnit,bool mShowTargetRange,bool mShowAvg)
        {
            Boolean r_FirstCheck = false;

            // Cleared first so that a failed decideRank does not leave the interval from an
            // earlier call.
            _Para1YRank = 0;

            try
            {
                _Para1 = mPara1;
                _Para1Unit = mPara1Unit;
                _Para1ShowUnit = mPara1ShowUnit;
                _bShowTargetRange = mShowTargetRange;
                _bShowAvg = mShowAvg;

                if (_myPFunction.decideRank(_Para1, _Para1Unit, ref _Para1YRank)) //Y軸間隔
                {
                    chartInit();                                             

                    decideData();

                    addPoint();

                    addAvgLine();

                    showChartInfo();

                    changeAxisXLabel();
                                        
                    r_FirstCheck = true;
                }
                else
                {
                    r_FirstCheck = false;
                }

                return r_FirstCheck;
            }
            catch (Exception error)
            {
                // Any failure reaches the caller as an exception rather than as a false result.
                throw error;
            }
        }

        /// <summary>
        /// 顯示線段相關資訊
        /// </summary>
        private void showChartInfo()
        {
            // Runs after addAvgLine has hidden each _AvgPoint series from the legend. Each series
            // therefore gets one legend entry for its points and one for its average line, and the
            // average-line entry shows even when averages are turned off.
            foreach (Series_infomation_Week seriesInfo in allSeries)
            {
                Chart1.Series[seriesInfo.SeriesName + "_Point"].IsVisibleInLegend =
                Chart1.Series[seriesInfo.SeriesName + "_AvgLine"].IsVisibleInLegend = true;
            }
        }

        /// <summary>
        /// Requires ExeQuery first, because it uses the Y interval and the data minimum and maximum
        /// that ExeQuery computed.
        /// </summary>
        public void showChart()
        {
            double r_Max_axis_Y_L = 0;
            double r_Min_axis_Y_L = 0;

            if (_bShowTargetRange)
            {
                ShowTargetRange();
            }

            if (_Para1DataList != null && _Para1DataList.Count > 0)
            {
                // Each target bound is padded by half an interval and rounded outward to a
                // multiple of the interval. With interval 50 and target 70 to 180, max = ceil((180
                // + 25) / 50) * 50 = 250 and min = floor((70 - 25) / 50) * 50 = 0.
                r_Max_axis_Y_L = Math.Ceiling((float)((_Para1_Target_U + _Para1YRank / 2) / _Para1YRank)) * _Para1YRank;
                r_Min_axis_Y_L = Math.Floor((float)((_Para1_Target_L - _Para1YRank / 2) / _Para1YRank)) * _Para1YRank;

                // The range is widened in the same way to cover the data. A top reading of 320
                // gives ceil(345 / 50) * 50 = 350, which replaces 250.
                r_Max_axis_Y_L = DataDefine.returnMax(r_Max_axis_Y_L, Math.Ceiling((float)((_P1YMax + _Para1YRank / 2) / _Para1YRank)) * _Para1YRank);
                r_Min_axis_Y_L = DataDefine.returnMin(r_Min_axis_Y_L, Math.Floor((float)((_P1YMin - _Para1YRank / 2) / _Para1YRank)) * _Para1YRank);
                
                // A negative lower bound is cut to 0.
                if (r_Min_axis_Y_L < 0)
                {
                    r_Min_axis_Y_L = 0;
                }
            }
            else
            {
                // With no readings the range comes from DataDefine's fixed values for the
                // parameter and unit; an unsupported pair throws.
                if (!DataDefine.decideNoDataMinMax(_Para1, _Para1Unit, ref r_Max_axis_Y_L, ref r_Min_axis_Y_L))
                {
                    throw new Exception("Fail to decide Para1 no data min & max");
                }
            }

            // The view is zoomed instead of setting Minimum and Maximum, which chartInit leaves as
            // NaN for automatic scaling.
            Chart1.ChartAreas[0].AxisY.ScaleView.Zoom(r_Min_axis_Y_L, r_Max_axis_Y_L);

            Chart1.Invalidate();
        }

        /// <summary>
        /// Renders the chart as it currently stands, so call it after showChart to include the Y
        /// range and the target band.
        /// </summary>
        public byte[] getImage()
        {
            Chart1.Size = new Size(Chart1.Width, Chart1.Height);
            System.IO.MemoryStream iRet = new System.IO.MemoryStream();
            Chart1.SaveImage(iRet, ChartImageFormat.Png);
            return iRet.ToArray();
        }

        public void setHiLoName(string[] HiLoName)
        {
            _HiLoName = HiLoName;
        }

        public void setSeries(List<Series_infomation_Week> seriesList)
        {
            allSeries = seriesList;
        }

        /// <summary>
        /// 顯示色條
        /// </summary>
        private void ShowTargetRange()
        {
            // The strip starts at the lower bound and is as tall as the band. Clearing the strips
            // first keeps a single band when showChart is called again.
            StripLine r_StripLine = new StripLine();

            r_StripLine.IntervalOffset = _Para1_Target_L; //色條位置
            r_StripLine.StripWidth = _Para1_Target_U - _Para1_Target_L; //色條寬度
            r_StripLine.BackColor = MSChart_Color.TargetRange_1;
            r_StripLine.ToolTip = _strTargetRangePara1 + " :" + _Para1_Target_L.ToString() + "~" + _Para1_Target_U.ToString() + " " + _Para1ShowUnit;

            Chart1.ChartAreas[0].AxisY.StripLines.Clear();
            Chart1.ChartAreas[0].AxisY.StripLines.Add(r_StripLine);
        }

        /// <summary>
        /// 初始化Chart區
        /// </summary>
        private void chartInit()//初始化檢查 會跟著預設
        {
            // Sentinel values for the min and max tracking in decideData.
            _P1YMax = 0;
            _P1YMin = 999;

            Chart1.BorderSkin.PageColor = MSChart_Color.BorderSkinPage_Color;//chart背景色
           
            Chart1.BorderlineColor = MSChart_Color.Border_line;

            if (MSChart_Color.Border_Skin_Style_3D)
                Chart1.BorderSkin.SkinStyle = BorderSkinStyle.Emboss;
            else
                Chart1.BorderSkin.SkinStyle = BorderSkinStyle.None;
            
            Chart1.BackColor = MSChart_Color.Background;
            Chart1.SuppressExceptions = true;

            #region Title設置(圖表名稱)
            // Titles are cleared so that repeated runs do not stack copies.
            Chart1.Titles.Clear();

            //Axis Title
            Title xTitle = new Title(_XaxisTitle);
            xTitle.Alignment = System.Drawing.ContentAlignment.MiddleLeft;
            xTitle.Docking = Docking.Left;
            xTitle.TextOrientation = _Xorientation;

            xTitle.Font = titleFont;
            xTitle.ForeColor = MSChart_Color.X_axis_Title;

            // With Auto off, the position values are percentages of the chart. The base numbers
            // here plus the setAxisTitle offsets give the final title boxes.
            xTitle.Position.Auto = false;
            xTitle.Position.Height = 5 + _xTitle_height;
            xTitle.Position.Width = 20 + _xTitle_width;
            xTitle.Position.X = 93 + _xTitle_Location_X;
            xTitle.Position.Y = 87 + _xTitle_Location_Y;//調整Chart1 X軸資訊keyin位置

            Chart1.Titles.Add(xTitle);            

            Title yTitle = new Title(_Y1axisTitle);
            yTitle.Alignment = System.Drawing.ContentAlignment.BottomRight;
            yTitle.Docking = Docking.Bottom;
            yTitle.TextOrientation = _Yorientation;

            yTitle.Font = titleFont;
            yTitle.ForeColor = MSChart_Color.Y_axis_Title;

            yTitle.Position.Auto = false;
            yTitle.Position.Height = 30 + _yTitle_height;
            yTitle.Position.Width = 5 + _yTitle_width;
            yTitle.Position.X = 1 + _yTitle_Location_X;
            yTitle.Position.Y = 27 + _yTitle_Location_Y;//調整Chart1 Y軸資訊keyin位置

            Chart1.Titles.Add(yTitle);

            yTitle = null;
            #endregion

            #region Chart1_ChartAreas設定(線條及色調設定)
            // The area created by the designer is replaced with a fresh one, so only the
            // properties set below apply to it.
            Chart1.ChartAreas.Clear();
            Chart1.ChartAreas.Add("Default");

            Chart1.ChartAreas[0].BorderColor = MSChart_Color.Border_Color;
            Chart1.ChartAreas[0].AxisY.MajorTickMark.LineColor = MSChart_Color.Y_axis_Line;//調整Chart1_Y軸線段顏色
            Chart1.ChartAreas[0].AxisX.MajorTickMark.LineColor = MSChart_Color.X_axis_Line;//調整Chart1_X軸線段顏色

            Chart1.ChartAreas[0].BackColor = MSChart_Color.Background;
            
            Chart1.ChartAreas[0].Position.Auto = false;
            Chart1.ChartAreas[0].Position.X = 3.0f;
            Chart1.ChartAreas[0].Position.Y = 2.0f;
            Chart1.ChartAreas[0].Position.Width = 90.0f;
            Chart1.ChartAreas[0].Position.Height = 89.0f;//x y w h 為比例大小 調整chart1 襯底位置及範圍

            // NaN lets the chart choose the bounds itself; showChart later narrows the view by
            // zooming.
            Chart1.ChartAreas[0].AxisY.Minimum = double.NaN;//讓y軸自動調整minimum
            Chart1.ChartAreas[0].AxisY.Maximum = double.NaN;//讓y軸自動調整maximun
            Chart1.ChartAreas[0].AxisY.ScaleView.Zoomable = true;
            Chart1.ChartAreas[0].AxisY.IsLogarithmic = false;//使用對數
            Chart1.ChartAreas[0].AxisY.ScrollBar.Enabled = false;
            Chart1.ChartAreas[0].AxisY.LineColor = MSChart_Color.Y_axis_Line; //調整Chart1_Y軸線段顏色
            Chart1.ChartAreas[0].AxisY.LabelStyle.Font = labelFont; //調整Chart1_Y軸字型大小
            Chart1.ChartAreas[0].AxisY.Interval = _Para1YRank; //Y軸間隔            
            Chart1.ChartAreas[0].AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash;//Y輔助線ChartDashStyle.Dot                
            Chart1.ChartAreas[0].AxisY.MajorGrid.LineColor = MSChart_Color.Y_axis_Line; //調整Chart1 Y軸線條顏色 //與增生線相同                
            Chart1.ChartAreas[0].AxisY.LabelStyle.ForeColor = MSChart_Color.Y_axis_Fore; //調整 Chart1 Y軸座標字體顏色(指Y軸之數字顏色範例0.5.10)                

            Chart1.ChartAreas[0].AxisX.LabelStyle.Font = labelFont; //調整Chart1_X軸字型大小
            Chart1.ChartAreas[0].AxisX.LabelStyle.ForeColor = MSChart_Color.X_axis_Fore; //調整Chart1 X軸座標字體顏色(指X軸之文字顏色範例2.反應值(mg/dL))
            Chart1.ChartAreas[0].AxisX.MajorGrid.LineDashStyle = ChartDashStyle.Dash;                
            Chart1.ChartAreas[0].AxisX.MajorGrid.LineColor = MSChart_Color.X_axis_Line; //調整Chart1 X軸線條顏色 //與增生線相同                
            Chart1.ChartAreas[0].AxisX.LineColor = MSChart_Color.X_axis_Line; //調整Chart1_X軸線段顏色

            Chart1.ChartAreas[0].AxisX.ScrollBar.Enabled = false;
            Chart1.ChartAreas[0].AxisX.IsStartedFromZero = true;
            // 168 hours cover seven days. With an interval of 24, each grid line marks the start
            // of a day, which is also where decideData places that day's average.
            Chart1.ChartAreas[0].AxisX.Minimum = 0;
            Chart1.ChartAreas[0].AxisX.Maximum = 168;
            Chart1.ChartAreas[0].AxisX.ScaleView.Zoomable = true;

            Chart1.ChartAreas[0].BorderDashStyle = ChartDashStyle.Solid;//chart區域邊線

            Chart1.ChartAreas[0].AxisX.IsLogarithmic = false;//使用對數
            Chart1.ChartAreas[0].AxisX.Interval = 24;
            #endregion

            // The series and legend are rebuilt on every run, so points from an earlier call never
            // remain.
            setSeries();
        }

        /// <summary>
        /// 初始化線條
        /// </summary>
        private void setSeries()
        {
            // Clearing removes every series and its points, and the legend, before three new
            // series are created per entry. Their names are SeriesName plus a suffix, so
            // SeriesName must differ between entries.
            Chart1.Series.Clear();
            Chart1.Legends.Clear();

            #region Legend設置(圖例)
            Legend r_Legend = new Legend();
            r_Legend.Alignment = StringAlignment.Center;
            r_Legend.Docking = Docking.Bottom;
            r_Legend.Position.Auto = false;
            r_Legend.Position.Height = 10;
            r_Legend.Position.Y = 88;
            r_Legend.Position.X = fLegend_X;
            r_Legend.Position.Width = fLegend_Width;
            r_Legend.IsDockedInsideChartArea = false;
            r_Legend.MaximumAutoSize = 5;
            r_Legend.Name = "Lines";
            r_Legend.Font = labelFont;
            r_Legend.ForeColor = Color.Navy;
            r_Legend.BackColor = Color.Transparent;

            Chart1.Legends.Add(r_Legend);
            #endregion
             
            // Each entry gets its three series here; later steps look them up by name, not by
            // index.
            foreach (Series_infomation_Week seriesInfo in allSeries)
            {
                setPointSeries(seriesInfo);
                
                setAvgPointSeries(seriesInfo);
                
                setAvgLineSeries(seriesInfo);
            }   
        }

        /// <summary>
        /// 實際線條匯入
        /// </summary>
        private void setPointSeries(Series_infomation_Week _SeriesInfo)
        {
            Series _newSeries_Top = new Series(_SeriesInfo.SeriesName + "_Point");
            // The casts rely on the numbers stored in the series info matching MS Chart's AxisType
            // and MarkerStyle values.
            _newSeries_Top.YAxisType = (AxisType)_SeriesInfo.YAxisType;
            _newSeries_Top.ChartType = SeriesChartType.Point;
            _newSeries_Top.MarkerStyle = (MarkerStyle)_SeriesInfo.MarkStyle;
            _newSeries_Top.MarkerSize = _SeriesInfo.MarkSize;
            _newSeries_Top.MarkerColor = _SeriesInfo.Color_Line;
            
            Chart1.Series.Add(_newSeries_Top);
        }

        /// <summary>
        /// 平均線條圖標匯入
        /// </summary>
        private void setAvgPointSeries(Series_infomation_Week _SeriesInfo)
        {
            // Holds one marker for each hourly bucket that has readings. addAvgLine keeps this
            // series out of the legend.
            Series _newSeries_Top = new Series(_SeriesInfo.SeriesName + "_AvgPoint");
            _newSeries_Top.ChartType = SeriesChartType.Point;
            _newSeries_Top.MarkerStyle = (MarkerStyle)_SeriesInfo.MarkStyle_Avg;
            _newSeries_Top.MarkerSize = _SeriesInfo.MarkSize;
            _newSeries_Top.MarkerColor = _SeriesInfo.Color_Avg;

            Chart1.Series.Add(_newSeries_Top);
        }

        /// <summary>
        /// 平均線條匯入
        /// </summary>
        private void setAvgLineSeries(Series_infomation_Week _SeriesInfo)
        {
            // A marker size of 0 keeps the interpolated line free of markers; the bucket markers
            // come from the _AvgPoint series instead.
            Series _newSeries_Top = new Series(_SeriesInfo.SeriesName + "_AvgLine");
            _newSeries_Top.Color = _SeriesInfo.Color_Avg;
            _newSeries_Top.ChartType = SeriesChartType.Line;
            _newSeries_Top.MarkerSize = 0;
            _newSeries_Top.BorderWidth = _SeriesInfo.BorderWidth;

            Chart1.Series.Add(_newSeries_Top);
        }

        /// <summary>
        /// 取得線條資料
        /// </summary>
        private void decideData()
        {
            MPStandardWeekStruct r_MPStandWeekStruct;
            MPStandWeekTimeStruct mPStandWeekTimeStruct = new MPStandWeekTimeStruct();

            string r_strModelDate_L="";
            Int16 iTempWeekIdx;

            Int16 r_iDateSection;
                                    
            int iD=0;

            foreach (Series_infomation_Week seriesInfo in allSeries)
            {
                // Both buffers are cleared using the length of AvgData_Gen, so AvgDataDraw_Gen
                // must be at least as long. The date groups of an earlier query go too.
                for (iD = 0; iD < seriesInfo.AvgData_Gen.Length; iD++)
                {
                    seriesInfo.AvgData_Gen[iD].Avg = 0;
                    seriesInfo.AvgData_Gen[iD].recCount = 0;

                    seriesInfo.AvgDataDraw_Gen[iD].Avg = 0;
                    seriesInfo.AvgDataDraw_Gen[iD].recCount = 0;
                }
                seriesInfo._MPDataList_Gen.Clear();
                seriesInfo.sMDate_Gen = "0000.00.00";
            }
            
            // A null list leaves every buffer empty, so each point series gets only the two anchor
            // points.
            if (_Para1DataList != null)
            {
                for (int iLG = 0; iLG < _Para1DataList.Count; iLG++)
                {
                    // The reading's fields are copied into the time record before the series
                    // search. Only readings that match a series are stored.
                    mPStandWeekTimeStruct.P1Value = _Para1DataList[iLG].PValue;

                    // Hour of day parsed from the time string; it becomes the offset within the
                    // day.
                    r_iDateSection = (Int16)PublicFunction.transOSTime_Hour(_Para1DataList[iLG].mTime, sTimeFormat);

                    mPStandWeekTimeStruct.P2Value = _Para1DataList[iLG].SValue;
                    mPStandWeekTimeStruct.sShowPName = _Para1DataList[iLG].sShowPName;
                    mPStandWeekTimeStruct.sShowPUnit = _Para1DataList[iLG].sShowPUnit;
                    mPStandWeekTimeStruct.sShowSName = _Para1DataList[iLG].sShowSName;
                    mPStandWeekTimeStruct.sShowSUnit = _Para1DataList[iLG].sShowSUnit;
                    mPStandWeekTimeStruct.iSStatus = _Para1DataList[iLG].iSStatus;
                    mPStandWeekTimeStruct.mTime = _Para1DataList[iLG].mTime;

                    foreach (Series_infomation_Week seriesInfo in allSeries)
                    {
                        // A reading goes to the first series with the same PSlot. Readings with no
                        // matching slot are dropped and do not affect the Y range.
                        if (_Para1DataList[iLG].PSlot == seriesInfo.PSlot)
                        {
                            r_strModelDate_L = _Para1DataList[iLG].mDate;

                            iTempWeekIdx = PublicFunction.decideDay(r_strModelDate_L, sDateFormat);

                            // A new date group opens whenever the date differs from the last one
                            // added to this series. Readings must therefore arrive grouped by
                            // date; a date that appears again later opens a second group.
                            if (r_strModelDate_L != seriesInfo.sMDate_Gen)
                            {
                                r_MPStandWeekStruct = new MPStandardWeekStruct();

                                r_MPStandWeekStruct.mDate = r_strModelDate_L;
                                r_MPStandWeekStruct.timeLink = new List<MPStandWeekTimeStruct>();

                                seriesInfo._MPDataList_Gen.Add(r_MPStandWeekStruct);

                                seriesInfo.sMDate_Gen = r_strModelDate_L;
                            }

                            // Position on the weekly axis: day index 2 and hour 14 give 2 * 24 +
                            // 14 = 62.
                            mPStandWeekTimeStruct.section0 = (Int16)((iTempWeekIdx * 24) + r_iDateSection);

                            // Sums go into the bucket at the start of the day, not the reading's
                            // hour, so each series has at most seven average points, at 0, 24, and
                            // so on up to 144. day * 24 must stay within the array.
                            seriesInfo.AvgData_Gen[iTempWeekIdx * 24].Avg = seriesInfo.AvgData_Gen[iTempWeekIdx * 24].Avg + _Para1DataList[iLG].PValue;
                            seriesInfo.AvgData_Gen[iTempWeekIdx * 24].recCount++;

                            // The extremes are tracked across all series for showChart.
                            if (mPStandWeekTimeStruct.P1Value > _P1YMax)
                            {
                                _P1YMax = mPStandWeekTimeStruct.P1Value;
                            }

                            if (mPStandWeekTimeStruct.P1Value < _P1YMin)
                            {
                                _P1YMin = mPStandWeekTimeStruct.P1Value;
                            }

                            // Appended to the group opened most recently, which is the group for
                            // this date.
                            seriesInfo._MPDataList_Gen[seriesInfo._MPDataList_Gen.Count - 1].timeLink.Add(mPStandWeekTimeStruct);

                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 讀取線條資料並進行繪圖
        /// </summary>
        private void addPoint()
        {
            int r_iX;
            int r_iPointIdx;
            float r_fY;
            string r_strText;

            Series r_SeriesTmp;
            Series r_SeriesTmp_Avg;
            List<MPStandardWeekStruct> ResMPDataList;

            int iC = 0;
            int iD = 0;
            foreach (Series_infomation_Week seriesInfo in allSeries)
            {
                r_SeriesTmp = null;
                r_SeriesTmp_Avg = null;

                ResMPDataList = null;

                // Series are fetched by the names setSeries gave them; a missing name throws.
                r_SeriesTmp = Chart1.Series[seriesInfo.SeriesName + "_Point"];
                r_SeriesTmp_Avg = Chart1.Series[seriesInfo.SeriesName + "_AvgLine"];

                ResMPDataList = seriesInfo._MPDataList_Gen;

                r_SeriesTmp.LegendText = seriesInfo.sName;
                r_SeriesTmp_Avg.LegendText = seriesInfo.sName + " " + _strAvg;

                // Only the point series is cleared here; the average series are cleared in
                // addAvgLine.
                Chart1.Series[seriesInfo.SeriesName + "_Point"].Points.Clear();

                // Counts the readings added, so the two anchor points added afterwards can be
                // found by index.
                r_iPointIdx = 0;

                for (iC = 0; iC < ResMPDataList.Count; iC++)
                {
                    for (iD = 0; iD < ResMPDataList[iC].timeLink.Count; iD++)
                    {
                        r_iX = ResMPDataList[iC].timeLink[iD].section0;

                        r_fY = ResMPDataList[iC].timeLink[iD].P1Value;

                        // The tooltip starts with the parameter name, value and unit, for example
                        // "Glucose: 120 (mg/dL)".
                        r_strText = _strPara1 + ": " + Convert.ToString(r_fY) + " (" + _Para1ShowUnit + ")";

                        // The secondary line appears only when P2Value is a number. Status 0 shows
                        // the value, statuses 1 and 2 show the high and low texts from _HiLoName,
                        // and any other status adds nothing.
                        if (!float.IsNaN(ResMPDataList[iC].timeLink[iD].P2Value))
                        {
                            if (ResMPDataList[iC].timeLink[iD].iSStatus == 0)//參數2正常才寫入資料
                            {
                                r_strText = r_strText + Environment.NewLine + ResMPDataList[iC].timeLink[iD].sShowSName + ": " + Convert.ToString(ResMPDataList[iC].timeLink[iD].P2Value) + "(" + ResMPDataList[iC].timeLink[iD].sShowSUnit + ")";
                            }
                            else if (ResMPDataList[iC].timeLink[iD].iSStatus == 1)//High
                            {
                                r_strText = r_strText + Environment.NewLine + ResMPDataList[iC].timeLink[iD].sShowSName + ": " + _HiLoName[0];
                            }
                            else if (ResMPDataList[iC].timeLink[iD].iSStatus == 2)//Lo
                            {
                                r_strText = r_strText + Environment.NewLine + ResMPDataList[iC].timeLink[iD].sShowSName + ": " + _HiLoName[1];
                            }
                        }

                        // The last tooltip line is the group's date followed by the reading's
                        // time.
                        r_strText = r_strText + Environment.NewLine + ResMPDataList[iC].mDate + " " + ResMPDataList[iC].timeLink[iD].mTime;
                                                
                        r_SeriesTmp.Points.AddXY(r_iX, r_fY);
                        r_SeriesTmp.Points[r_SeriesTmp.Points.Count - 1].ToolTip = r_strText;

                        r_iPointIdx++;
                    }
                }

                // Two points at hours 0 and 168 with value 0 and no marker give the series points
                // at both ends of the week without drawing anything. After r_iPointIdx readings
                // they sit at indexes r_iPointIdx and r_iPointIdx + 1.
                r_SeriesTmp.Points.AddXY(0, 0);
                r_SeriesTmp.Points.AddXY(168, 0);

                r_SeriesTmp.Points[r_iPointIdx].MarkerSize = 0;
                r_SeriesTmp.Points[r_iPointIdx + 1].MarkerSize = 0;
            }
        }
        
        /// <summary>
        /// 繪製平均線條
        /// </summary>
        private void addAvgLine()
        {
            float fAvgDataY;
            FirstLastStruct r_FirstLast;
            int i;

            foreach (Series_infomation_Week seriesInfo in allSeries)
            {
                //平均線條重繪
                Chart1.Series[seriesInfo.SeriesName + "_AvgPoint"].Points.Clear();
                Chart1.Series[seriesInfo.SeriesName + "_AvgLine"].Points.Clear();

                Chart1.Series[seriesInfo.SeriesName + "_AvgPoint"].IsVisibleInLegend = false;

                if (_bShowAvg)
                {
                    // calculateAvg adds the bucket markers and fills AvgDataDraw_Gen, including the
                    // interpolated values between filled buckets.
                    r_FirstLast = calculateAvg(seriesInfo.AvgData_Gen, ref seriesInfo.AvgDataDraw_Gen, seriesInfo.SeriesName);

                    // firstIdx stays -1 when no bucket has readings, and then nothing is drawn.
                    if (r_FirstLast.firstIdx >= 0)
                    {
                        // Adds one line point per hour from the first filled bucket to the last.
                        // Averages at 0 and 48 give 49 points, so the line follows the
                        // interpolation; nothing is drawn before the first bucket or after the
                        // last.
                        for (i = r_FirstLast.firstIdx; i <= r_FirstLast.lastIdx; i++)
                        {
                            fAvgDataY = seriesInfo.AvgDataDraw_Gen[i].Avg;

                            Chart1.Series[seriesInfo.SeriesName + "_AvgLine"].Points.AddXY(i, fAvgDataY);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 計算平均值
        /// </summary>
        private FirstLastStruct calculateAvg(SDAvgStruct[] AvgData, ref SDAvgStruct[] AvgDataDraw, string sName)
        {
            Boolean r_Ok;

            FirstLastStruct r_FirstLast;

            float fAvgDataY;

            string r_str;

            int i;
            int j;
            float r_SlopeStep_fAvgDataY = 0;
            
            // First and last indexes of buckets that have readings, or -1 for both when there are
            // none.
            r_FirstLast.firstIdx = -1;
            r_FirstLast.lastIdx = -1;

            for (int idx = 0; idx < AvgData.Length; idx++)
            {
                // Only buckets with readings are averaged. Empty buckets keep the 0 set by
                // decideData until the interpolation below fills the ones lying between filled
                // buckets.
                if (AvgData[idx].recCount > 0)
                {
                    // The mean is rounded to one decimal place: a sum of 365 over 3 readings gives
                    // 121.7.
                    fAvgDataY = ChartPublicFunction.ProRound(AvgData[idx].Avg / AvgData[idx].recCount, 1);
                    AvgDataDraw[idx].Avg = fAvgDataY;
                    AvgDataDraw[idx].recCount = AvgData[idx].recCount;
                    
                    r_str = _strPara1 + " " + _strAvg + Environment.NewLine + Convert.ToString(fAvgDataY) + " (" + _Para1ShowUnit + ")";

                    // Every filled bucket gets a marker on the _AvgPoint series, with a tooltip
                    // showing the average, even though the line is built separately.
                    Chart1.Series[sName + "_AvgPoint"].Points.AddXY(idx, fAvgDataY);
                    Chart1.Series[sName + "_AvgPoint"].Points[Chart1.Series[sName + "_AvgPoint"].Points.Count - 1].ToolTip = r_str;
                    
                    if (r_FirstLast.firstIdx == -1)
                    {
                        r_FirstLast.firstIdx = idx;
                    }
                    r_FirstLast.lastIdx = idx;
                }
            }

            // Linear interpolation. From each filled bucket i the loop finds the next filled
            // bucket j, fills the buckets between them in even steps, then continues from j.
            if (r_FirstLast.firstIdx >= 0)
            {
                for (i = r_FirstLast.firstIdx; i < AvgDataDraw.Length; i++)
                {
                    r_Ok = false;

                    if (AvgDataDraw[i].recCount > 0)
                    {
                        // Searches forward for the next bucket that has readings.
                        for (j = i + 1; j < AvgDataDraw.Length; j++)
                        {
                            if (AvgDataDraw[j].recCount > 0)
                            {
                                r_Ok = true;
                                break;
                            }
                        }

                        // If no later bucket has readings, i is the last one and interpolation
                        // ends.
                        if (r_Ok == false)
                        {
                            break;
                        }

                        // Example: 100 at bucket 0 and 130 at bucket 24 give a step of 30 / 24 =
                        // 1.25, so bucket 1 becomes 101.25 and bucket 23 becomes 128.75.
                        r_SlopeStep_fAvgDataY = (AvgDataDraw[j].Avg - AvgDataDraw[i].Avg) / (j - i);

                        for (int k = i + 1; k < j; k++)
                        {
                            // Each value builds on the one before it, so float rounding can add up
                            // slightly by bucket j - 1.
                            AvgDataDraw[k].Avg = AvgDataDraw[k - 1].Avg + r_SlopeStep_fAvgDataY;
                        }

                        // Setting i to j - 1 lets the loop's increment land exactly on j, the next
                        // filled bucket.
                        i = j - 1;
                    }
                }
            }

            return r_FirstLast;
        }

        private void changeAxisXLabel()
        {
            double r_start;
            double r_end;

            r_start = 0;
            // Each label spans 20 of the day's 24 hours, starting at the day's first hour.
            r_end = 20;
                        
            Chart1.ChartAreas[0].AxisX.CustomLabels.Clear();

            for (int i = 0; i <7; i++)
            {
                // _strWeekList needs at least seven names; a shorter list throws here.
                Chart1.ChartAreas[0].AxisX.CustomLabels.Add((i * 24) - r_start, (i * 24) + r_end, _strWeekList[i]);         
            }            
        }

        /// <summary>
        /// Gives a fixed Y range for each parameter and unit pair. Any pair not listed leaves both
        /// values unchanged and returns false.
        /// </summary>
        private Boolean decideNoDataMinMax(LTParaEnum mPara, MPUnitEnum mUnit, ref double maxValue, ref double minValue)
        {
            Boolean r_Ok = false;
            try
            {
                switch (mPara)
                {
                    case LTParaEnum.Glucose:
                        switch (mUnit) 
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = DataDefine.noDataBGMax_mgdl; minValue = DataDefine.noDataBGMin_mgdl; r_Ok = true;
                                break;
                            case MPUnitEnum.mmol:
                                maxValue = DataDefine.noDataBGMax_mmol; minValue = DataDefine.noDataBGMin_mmol; r_Ok = true;
                                break;                            
                        }
                        break;                    
                    case LTParaEnum.Ketone:
                        if (mUnit == MPUnitEnum.mmol)
                        {
                            maxValue = DataDefine.noDataKetoneMax_mmol; minValue = DataDefine.noDataKetoneMin_mmol; r_Ok = true;
                        }
                        break;
                    case LTParaEnum.CHOL:
                        switch (mUnit) 
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = DataDefine.noDataCHOLMax_mgdl; minValue = DataDefine.noDataCHOLMin_mgdl; r_Ok = true;
                                break;
                            case MPUnitEnum.mmol:
                                maxValue = DataDefine.noDataCHOLMax_mmol; minValue = DataDefine.noDataCHOLMin_mmol; r_Ok = true;
                                break;
                        }
                        break;
                    case LTParaEnum.UA:
                        switch (mUnit) 
                        {
                            case MPUnitEnum.mgdl:
                                maxValue = DataDefine.noDataUAMax_mgdl; minValue = DataDefine.noDataUAMin_mgdl; r_Ok = true;
                                break;
                            case MPUnitEnum.uM:
                                maxValue = DataDefine.noDataUAMax_uM; minValue = DataDefine.noDataUAMin_uM; r_Ok = true;
                                break;
                        }
                        break;
                    case LTParaEnum.LAC:
                        if (mUnit == MPUnitEnum.mmol)
                        {
                            maxValue = DataDefine.noDataLACMax_mmol; minValue = DataDefine.noDataLACMin_mmol; r_Ok = true;
                        }
                        break;
                    case LTParaEnum.Hb:
                        if (mUnit == MPUnitEnum.gdl)
                        {
                            maxValue = DataDefine.noDataHBMax_gdl; minValue = DataDefine.noDataHBMin_gdl; r_Ok = true;
                        }
                        break;
                    case LTParaEnum.HCT:
                        if (mUnit == MPUnitEnum.Percent)
                        {
                            maxValue = DataDefine.noDataHCTMax_percent; minValue = DataDefine.noDataHCTMin_percent; r_Ok = true;
                        }
                        break;
                    case LTParaEnum.Irt:
                        switch (mUnit)
                        {
                            case MPUnitEnum.C:
                                maxValue = DataDefine.noDataIrtMax_C; minValue = DataDefine.noDataIrtMin_C; r_Ok = true;
                                break;
                            case MPUnitEnum.F:
                                maxValue = DataDefine.noDataIrtMax_F; minValue = DataDefine.noDataIrtMin_F; r_Ok = true;
                                break;
                        }
                        break;

                }
            }
            catch (Exception)
            {
            }

            return r_Ok;
        }
    }
}
