/*
 * Plots one day's readings on a 96-slot quarter-hour X axis, with per-hour average markers joined
 * by an interpolated line, an optional shaded target band, and a Y range snapped to the
 * parameter's step. Callers first set the series list, data list, target range, titles, legend
 * offsets and high/low names, then call ExeQuery. ExeQuery rebuilds the chart areas and series,
 * buckets readings into each series' day groups and average arrays, plots points and averages, and
 * writes the hour labels. showChart must follow it to add the band and zoom the Y axis. getImage
 * renders whatever is currently drawn.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace PCLinkMSChart
{
	/// <summary>
	/// Owns a single Chart whose areas, legend and series are rebuilt on every query. All per-query
	/// state lives in the fields below and is overwritten by each call.
	/// </summary>
	public class LinearTrendByTime : UserControl
	{
		private IContainer components;

		private string sDateFormat = "yyyy/MM/dd";

		private string sTimeFormat = "HH:mm";

		private Font labelFont = new Font("Arial", 8f);

		private Font titleFont = new Font("Arial", 9f, FontStyle.Bold);

		private TextOrientation _Xorientation = TextOrientation.Horizontal;

		private TextOrientation _Yorientation = TextOrientation.Rotated90;

		private Chart Chart1;

		/// <summary>
		/// Colour set given to the constructor; chartInit and ShowTargetRange read it on every
		/// query.
		/// </summary>
		private Chart_Color MSChart_Color;

		private ChartPublicFunction _myPFunction;

		private string radioCheckPic;

		private string radioUnCheckPic;

		private LTParaEnum _Para1;

		private MPUnitEnum _Para1Unit;

		/// <summary>
		/// Y step filled in by decideRank. It is used both as the Y axis interval and as the
		/// rounding unit for the zoom range in showChart.
		/// </summary>
		private float _Para1YRank;

		private string _Para1ShowUnit;

		private string _XaxisTitle;

		private string _Y1axisTitle;

		private int _xTitle_Location_X;

		private int _xTitle_Location_Y;

		private int _yTitle_Location_X;

		private int _yTitle_Location_Y;

		private int _xTitle_width;

		private int _xTitle_height;

		private int _yTitle_width;

		private int _yTitle_height;

		/// <summary>
		/// Legend X and width as chart-relative percentages; setLegend adds to these defaults and
		/// setSeries applies them.
		/// </summary>
		private float fLegend_X = 5f;

		private float fLegend_Width = 90f;

		/// <summary>
		/// Each entry owns three chart series named SeriesName plus "_Point", "_AvgPoint" and
		/// "_AvgLine", and receives the readings whose PSlot matches its own.
		/// </summary>
		private List<Series_infomation_Time> allSeries;

		/// <summary>
		/// addPoint reads index 0 for secondary status 1 and index 1 for status 2.
		/// </summary>
		private string[] _HiLoName;

		private bool _bShowTargetRange;

		private bool _bShowAvg;

		/// <summary>
		/// True plots midnight-to-midnight using section0 and AvgData_Gen; false plots noon-to-noon
		/// using section12 and AvgData12_Gen.
		/// </summary>
		private bool _IsNowMidnight;

		/// <summary>
		/// Extremes of the primary values, reset in chartInit, raised or lowered in decideData, and
		/// read by showChart.
		/// </summary>
		private float _P1YMax;

		private float _P1YMin;

		private float _Para1_Target_U;

		private float _Para1_Target_L;

		private string _strPara1;

		private string _strPara2;

		private string _strAvg;

		private string _strTargetRangePara1;

		/// <summary>
		/// Start minute of each quarter-hour: 0, 15, 30, 45.
		/// </summary>
		private int[] sectionArray;

		private List<MPDataStruct> _Para1DataList;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// chartInit clears ChartAreas and adds a fresh "Default" area, so the area styling set
		/// here only shows until the first successful ExeQuery.
		/// </summary>
		private void InitializeComponent()
		{
			System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
			Chart1 = new System.Windows.Forms.DataVisualization.Charting.Chart();
			((System.ComponentModel.ISupportInitialize)Chart1).BeginInit();
			SuspendLayout();
			Chart1.BorderlineColor = System.Drawing.Color.FromArgb(26, 59, 105);
			Chart1.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
			Chart1.BorderlineWidth = 2;
			Chart1.BorderSkin.BackImageTransparentColor = System.Drawing.Color.Transparent;
			Chart1.BorderSkin.BackSecondaryColor = System.Drawing.Color.FromArgb(239, 238, 238);
			Chart1.BorderSkin.PageColor = System.Drawing.Color.FromArgb(239, 238, 238);
			Chart1.BorderSkin.SkinStyle = System.Windows.Forms.DataVisualization.Charting.BorderSkinStyle.Emboss;
			chartArea.Area3DStyle.Enable3D = true;
			chartArea.Area3DStyle.Inclination = 15;
			chartArea.Area3DStyle.IsClustered = true;
			chartArea.Area3DStyle.Rotation = 10;
			chartArea.Area3DStyle.WallWidth = 0;
			chartArea.AxisX.IsInterlaced = true;
			chartArea.AxisX.LabelStyle.Font = new System.Drawing.Font("Trebuchet MS", 8.25f, System.Drawing.FontStyle.Bold);
			chartArea.AxisX.LabelStyle.IntervalOffset = 0.0;
			chartArea.AxisX.LabelStyle.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX.LabelStyle.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX.LineColor = System.Drawing.Color.FromArgb(64, 64, 64, 64);
			chartArea.AxisX.MajorGrid.Interval = 0.0;
			chartArea.AxisX.MajorGrid.IntervalOffset = 0.0;
			chartArea.AxisX.MajorGrid.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX.MajorGrid.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.FromArgb(64, 64, 64, 64);
			chartArea.AxisX.MajorTickMark.Interval = 0.0;
			chartArea.AxisX.MajorTickMark.IntervalOffset = 0.0;
			chartArea.AxisX.MajorTickMark.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX.MajorTickMark.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX2.LabelStyle.Interval = 0.0;
			chartArea.AxisX2.LabelStyle.IntervalOffset = 0.0;
			chartArea.AxisX2.LabelStyle.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX2.LabelStyle.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX2.MajorGrid.Interval = 0.0;
			chartArea.AxisX2.MajorGrid.IntervalOffset = 0.0;
			chartArea.AxisX2.MajorGrid.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX2.MajorGrid.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX2.MajorTickMark.Interval = 0.0;
			chartArea.AxisX2.MajorTickMark.IntervalOffset = 0.0;
			chartArea.AxisX2.MajorTickMark.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisX2.MajorTickMark.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY.IsStartedFromZero = false;
			chartArea.AxisY.LabelStyle.Font = new System.Drawing.Font("Trebuchet MS", 8.25f, System.Drawing.FontStyle.Bold);
			chartArea.AxisY.LabelStyle.Format = "0";
			chartArea.AxisY.LabelStyle.Interval = 0.0;
			chartArea.AxisY.LabelStyle.IntervalOffset = 0.0;
			chartArea.AxisY.LabelStyle.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY.LabelStyle.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY.LineColor = System.Drawing.Color.FromArgb(64, 64, 64, 64);
			chartArea.AxisY.MajorGrid.Interval = 0.0;
			chartArea.AxisY.MajorGrid.IntervalOffset = 0.0;
			chartArea.AxisY.MajorGrid.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY.MajorGrid.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.FromArgb(64, 64, 64, 64);
			chartArea.AxisY.MajorTickMark.Interval = 0.0;
			chartArea.AxisY.MajorTickMark.IntervalOffset = 0.0;
			chartArea.AxisY.MajorTickMark.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY.MajorTickMark.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY2.LabelStyle.Interval = 0.0;
			chartArea.AxisY2.LabelStyle.IntervalOffset = 0.0;
			chartArea.AxisY2.LabelStyle.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY2.LabelStyle.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY2.MajorGrid.Interval = 0.0;
			chartArea.AxisY2.MajorGrid.IntervalOffset = 0.0;
			chartArea.AxisY2.MajorGrid.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY2.MajorGrid.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY2.MajorTickMark.Interval = 0.0;
			chartArea.AxisY2.MajorTickMark.IntervalOffset = 0.0;
			chartArea.AxisY2.MajorTickMark.IntervalOffsetType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.AxisY2.MajorTickMark.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Auto;
			chartArea.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid;
			chartArea.Name = "Default";
			Chart1.ChartAreas.Add(chartArea);
			Chart1.Location = new System.Drawing.Point(0, 0);
			Chart1.Name = "Chart1";
			Chart1.Size = new System.Drawing.Size(690, 404);
			Chart1.TabIndex = 4;
			Chart1.Text = "   ";
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			Controls.Add(Chart1);
			base.Name = "LinearTrendByTime";
			base.Size = new System.Drawing.Size(690, 404);
			((System.ComponentModel.ISupportInitialize)Chart1).EndInit();
			ResumeLayout(false);
		}
		/// <summary>
		/// Renders the chart at its current width and height into an in-memory PNG and returns the
		/// bytes, reflecting the last ExeQuery and showChart.
		/// </summary>
		public byte[] getImage()
		{
			Chart1.Size = new Size(Chart1.Width, Chart1.Height);
			MemoryStream memoryStream = new MemoryStream();
			Chart1.SaveImage(memoryStream, ChartImageFormat.Png);
			return memoryStream.ToArray();
		}

		/// <summary>
		/// Needs at least two entries before any query whose data has secondary status 1 or 2;
		/// otherwise addPoint fails on the index.
		/// </summary>
		public void setHiLoName(string[] HiLoName)
		{
			_HiLoName = HiLoName;
		}

		/// <summary>
		/// Offsets accumulate rather than replace: two calls of setLegend(2, -10) move X from 5 to
		/// 9 and width from 90 to 70. They take effect at the next ExeQuery.
		/// </summary>
		public void setLegend(float X, float width)
		{
			fLegend_X += X;
			fLegend_Width += width;
		}

		/// <summary>
		/// Keeps the list itself, not a copy. decideData and calculateAvg write each entry's average
		/// arrays and day groups in place.
		/// </summary>
		public void setSeries(List<Series_infomation_Time> seriesList)
		{
			allSeries = seriesList;
		}

		/// <summary>
		/// TimeFormat is handed to the PublicFunction time parsing in decideData. The colour set is
		/// kept for later styling.
		/// </summary>
		public LinearTrendByTime(string DateFormat, string TimeFormat, Chart_Color ChartColor)
		{
			sDateFormat = DateFormat;
			sTimeFormat = TimeFormat;
			MSChart_Color = ChartColor;
			InitializeComponent();
			init();
		}

		/// <summary>
		/// Starts with no parameter selected and the midnight-to-midnight layout. The two image
		/// paths are built under the application's startup folder.
		/// </summary>
		private void init()
		{
			_myPFunction = new ChartPublicFunction();
			_Para1 = LTParaEnum.Non;
			_IsNowMidnight = true;
			radioCheckPic = Application.StartupPath + "\\image\\radio_checked.png";
			radioUnCheckPic = Application.StartupPath + "\\image\\radio_unchecked.png";
		}

		/// <summary>
		/// Write-only. Any value other than the two handled leaves the mode unchanged, and the
		/// change shows only after the next ExeQuery.
		/// </summary>
		public MPTimeTrendEnum TimeStyle
		{
			set
			{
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
		/// Equal bounds are accepted and give a zero-width band; only a lower bound above the upper
		/// one throws.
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
		/// Label for the primary value, shown at the start of every point tooltip and in the
		/// average tooltips.
		/// </summary>
		public string setShowP1Para
		{
			set
			{
				_strPara1 = value;
			}
		}

		/// <summary>
		/// Appended to each average line's legend text and to the average tooltips.
		/// </summary>
		public string setShowAverage
		{
			set
			{
				_strAvg = value;
			}
		}

		public string setShowP2Para
		{
			set
			{
				_strPara2 = value;
			}
		}

		/// <summary>
		/// These are offsets, not absolute positions: chartInit adds them to fixed base values. For
		/// example, the X title's X becomes 93 plus xTitle_Location_X, in chart-relative percent.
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
		/// Casts by underlying numeric value, so ChartOrientation members must line up numerically
		/// with TextOrientation.
		/// </summary>
		public void setAxisTitle_Orientation(PublicFunction.ChartOrientation x_orientation, PublicFunction.ChartOrientation y_orientation)
		{
			_Xorientation = (TextOrientation)x_orientation;
			_Yorientation = (TextOrientation)y_orientation;
		}

		/// <summary>
		/// Returns false without touching the chart when decideRank cannot supply a step. On true,
		/// the whole chart has been rebuilt, but the Y zoom and target band still wait for
		/// showChart.
		/// </summary>
		public bool ExeQuery(LTParaEnum mPara1, MPUnitEnum mPara1Unit, string mPara1ShowUnit, bool mShowTargetRange, bool mShowAvg)
		{
			_Para1YRank = 0f;
			try
			{
				_Para1 = mPara1;
				_Para1Unit = mPara1Unit;
				_Para1ShowUnit = mPara1ShowUnit;
				_bShowTargetRange = mShowTargetRange;
				_bShowAvg = mShowAvg;
				// The order matters. chartInit creates the series that addPoint and addAvgLine
				// look up by name. decideData fills sectionArray, the day groups and the sums
				// before anything is plotted.
				if (_myPFunction.decideRank(_Para1, _Para1Unit, ref _Para1YRank))
				{
					chartInit();
					decideData();
					addPoint();
					addAvgLine();
					showChartInfo();
					changeAxisXLabel();
					return true;
				}
				return false;
			}
			catch (Exception)
			{
				throw;
			}
		}

		/// <summary>
		/// Shows both the point series and the average line of every entry in the legend; the
		/// "_AvgPoint" series was hidden by addAvgLine.
		/// </summary>
		private void showChartInfo()
		{
			foreach (Series_infomation_Time seriesInfo in allSeries)
			{
				Chart1.Series[seriesInfo.SeriesName + "_Point"].IsVisibleInLegend = (Chart1.Series[seriesInfo.SeriesName + "_AvgLine"].IsVisibleInLegend = true);
			}
		}

		/// <summary>
		/// Must run after ExeQuery, because it relies on the step, data extremes and target values
		/// that the query set.
		/// </summary>
		public void showChart()
		{
			double dbMax = 0.0;
			double dbMin = 0.0;
			if (_bShowTargetRange)
			{
				ShowTargetRange();
			}
			if (_Para1DataList != null && _Para1DataList.Count > 0)
			{
				// Each bound moves half a step outward and snaps to a multiple of the step. With
				// step 20, target 70~140 and data 55~210, the target gives 160 and 60 and the data
				// gives 220 and 40. DataDefine.returnMax and returnMin merge these pairs.
				dbMax = Math.Ceiling(Convert.ToSingle((_Para1_Target_U + _Para1YRank / 2f) / _Para1YRank)) * _Para1YRank;
				dbMin = Math.Floor(Convert.ToSingle((_Para1_Target_L - _Para1YRank / 2f) / _Para1YRank)) * _Para1YRank;
				dbMax = DataDefine.returnMax(dbMax, Math.Ceiling(Convert.ToSingle((_P1YMax + _Para1YRank / 2f) / _Para1YRank)) * _Para1YRank);
				dbMin = DataDefine.returnMin(dbMin, Math.Floor(Convert.ToSingle((_P1YMin - _Para1YRank / 2f) / _Para1YRank)) * _Para1YRank);
				// The lower bound is clamped at zero, so negative readings fall outside the view.
				if (dbMin < 0.0)
				{
					dbMin = 0.0;
				}
			}
			else if (!DataDefine.decideNoDataMinMax(_Para1, _Para1Unit, ref dbMax, ref dbMin))
			{
				throw new Exception("Fail to decide Para1 no data min & max");
			}
			// Zooms the scale view to these bounds instead of setting Minimum and Maximum, which
			// chartInit left as NaN (automatic).
			Chart1.ChartAreas[0].AxisY.ScaleView.Zoom(dbMin, dbMax);
			Chart1.Invalidate();
		}

		/// <summary>
		/// With no Interval, the strip is drawn once, from the lower target to the upper one.
		/// Clearing first keeps repeated showChart calls from stacking bands.
		/// </summary>
		private void ShowTargetRange()
		{
			StripLine stripLine = new StripLine();
			stripLine.IntervalOffset = _Para1_Target_L;
			stripLine.StripWidth = _Para1_Target_U - _Para1_Target_L;
			stripLine.BackColor = MSChart_Color.TargetRange_1;
			stripLine.ToolTip = _strTargetRangePara1 + " :" + _Para1_Target_L + "~" + _Para1_Target_U + " " + _Para1ShowUnit;
			Chart1.ChartAreas[0].AxisY.StripLines.Clear();
			Chart1.ChartAreas[0].AxisY.StripLines.Add(stripLine);
		}

		/// <summary>
		/// Each hour gets a label spanning two slots either side of position i*4, centred on its
		/// tick. In noon-to-noon mode, position 0 reads "12" and position 48 reads "00".
		/// </summary>
		private void changeAxisXLabel()
		{
			double spanBefore = 2.0;
			double spanAfter = 2.0;
			Chart1.ChartAreas[0].AxisX.CustomLabels.Clear();
			int i;
			if (_IsNowMidnight)
			{
				for (i = 0; i < 24; i++)
				{
					Chart1.ChartAreas[0].AxisX.CustomLabels.Add(i * 4 - spanBefore, i * 4 + spanAfter, i.ToString("00"));
				}
				return;
			}
			for (i = 0; i < 12; i++)
			{
				Chart1.ChartAreas[0].AxisX.CustomLabels.Add(i * 4 - spanBefore, i * 4 + spanAfter, (i + 12).ToString("00"));
			}
			for (i = 12; i < 24; i++)
			{
				Chart1.ChartAreas[0].AxisX.CustomLabels.Add(i * 4 - spanBefore, i * 4 + spanAfter, (i - 12).ToString("00"));
			}
		}

		/// <summary>
		/// Resets the data extremes, restyles and rebuilds titles, the chart area and the series
		/// for a new query.
		/// </summary>
		private void chartInit()
		{
			// Sentinel starting values: the maximum starts at 0 and the minimum at 999, and
			// decideData raises or lowers them from the data.
			_P1YMax = 0f;
			_P1YMin = 999f;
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
			Chart1.SuppressExceptions = true;
			Chart1.Titles.Clear();
			Title title = new Title(_XaxisTitle);
			title.Alignment = ContentAlignment.MiddleLeft;
			title.Docking = Docking.Left;
			title.TextOrientation = _Xorientation;
			title.Font = titleFont;
			title.ForeColor = MSChart_Color.X_axis_Title;
			title.Position.Auto = false;
			title.Position.Height = 5 + _xTitle_height;
			title.Position.Width = 20 + _xTitle_width;
			title.Position.X = 93 + _xTitle_Location_X;
			title.Position.Y = 87 + _xTitle_Location_Y;
			Chart1.Titles.Add(title);
			Title title2 = new Title(_Y1axisTitle);
			title2.Alignment = ContentAlignment.BottomRight;
			title2.Docking = Docking.Bottom;
			title2.TextOrientation = _Yorientation;
			title2.Font = titleFont;
			title2.ForeColor = MSChart_Color.Y_axis_Title;
			title2.Position.Auto = false;
			title2.Position.Height = 30 + _yTitle_height;
			title2.Position.Width = 5 + _yTitle_width;
			title2.Position.X = 1 + _yTitle_Location_X;
			title2.Position.Y = 27 + _yTitle_Location_Y;
			Chart1.Titles.Add(title2);
			// Replaces the designer-made area. Anything previously attached to it, such as the
			// target strip line, is dropped until showChart adds it again.
			Chart1.ChartAreas.Clear();
			Chart1.ChartAreas.Add("Default");
			Chart1.ChartAreas[0].BorderColor = MSChart_Color.Border_Color;
			Chart1.ChartAreas[0].AxisY.MajorTickMark.LineColor = MSChart_Color.Y_axis_Line;
			Chart1.ChartAreas[0].AxisX.MajorTickMark.LineColor = MSChart_Color.X_axis_Line;
			Chart1.ChartAreas[0].BackColor = MSChart_Color.Background;
			Chart1.ChartAreas[0].Position.Auto = false;
			Chart1.ChartAreas[0].Position.X = 3f;
			Chart1.ChartAreas[0].Position.Y = 2f;
			Chart1.ChartAreas[0].Position.Width = 90f;
			Chart1.ChartAreas[0].Position.Height = 89f;
			Chart1.ChartAreas[0].AxisY.Minimum = double.NaN;
			Chart1.ChartAreas[0].AxisY.Maximum = double.NaN;
			Chart1.ChartAreas[0].AxisY.ScaleView.Zoomable = true;
			Chart1.ChartAreas[0].AxisY.IsLogarithmic = false;
			Chart1.ChartAreas[0].AxisY.ScrollBar.Enabled = false;
			Chart1.ChartAreas[0].AxisY.LineColor = MSChart_Color.Y_axis_Line;
			Chart1.ChartAreas[0].AxisY.LabelStyle.Font = labelFont;
			Chart1.ChartAreas[0].AxisY.Interval = _Para1YRank;
			Chart1.ChartAreas[0].AxisY.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
			Chart1.ChartAreas[0].AxisY.MajorGrid.LineColor = MSChart_Color.Y_axis_Line;
			Chart1.ChartAreas[0].AxisY.LabelStyle.ForeColor = MSChart_Color.Y_axis_Fore;
			Chart1.ChartAreas[0].AxisX.LabelStyle.Font = labelFont;
			Chart1.ChartAreas[0].AxisX.LabelStyle.ForeColor = MSChart_Color.X_axis_Fore;
			Chart1.ChartAreas[0].AxisX.MajorGrid.LineDashStyle = ChartDashStyle.Dash;
			Chart1.ChartAreas[0].AxisX.LineColor = MSChart_Color.X_axis_Line;
			Chart1.ChartAreas[0].AxisX.MajorGrid.LineColor = MSChart_Color.X_axis_Line;
			Chart1.ChartAreas[0].AxisX.ScrollBar.Enabled = false;
			Chart1.ChartAreas[0].AxisX.IsStartedFromZero = false;
			// The range -4 to 96 covers the 96 quarter-hour slots (0..95) with one hour of margin
			// at the left. An interval of 4 puts a grid line on every hour.
			Chart1.ChartAreas[0].AxisX.Minimum = -4.0;
			Chart1.ChartAreas[0].AxisX.Maximum = 96.0;
			Chart1.ChartAreas[0].BorderDashStyle = ChartDashStyle.Solid;
			Chart1.ChartAreas[0].AxisX.IsLogarithmic = false;
			Chart1.ChartAreas[0].AxisX.Interval = 4.0;
			// Recreates the legend and all series each time, so points from an earlier query do
			// not carry over.
			setSeries();
		}

		/// <summary>
		/// Turns each reading into a quarter-hour slot for both layouts, adds it to the hourly
		/// average sums and files it under its series' current day group.
		/// </summary>
		private void decideData()
		{
			MPStandDayStruct dayGroup = default(MPStandDayStruct);
			MPStandDayTimeStruct reading = default(MPStandDayTimeStruct);
			decideSectionArray();
			// Clears sums and counts by the length of AvgData_Gen, so the other two arrays must be
			// at least that long. The day groups of an earlier query go too.
			foreach (Series_infomation_Time seriesInfo in allSeries)
			{
				for (int i = 0; i < seriesInfo.AvgData_Gen.Length; i++)
				{
					seriesInfo.AvgData_Gen[i].Avg = 0f;
					seriesInfo.AvgData_Gen[i].recCount = 0;
					seriesInfo.AvgData12_Gen[i].Avg = 0f;
					seriesInfo.AvgData12_Gen[i].recCount = 0;
					seriesInfo.AvgDataDraw_Gen[i].Avg = 0f;
					seriesInfo.AvgDataDraw_Gen[i].recCount = 0;
				}
				seriesInfo._MPDataList_Gen.Clear();
				seriesInfo.sMDate_Gen = "0000.00.00";
			}
			if (_Para1DataList != null)
			{
				for (int i = 0; i < _Para1DataList.Count; i++)
				{
					reading.P1Value = _Para1DataList[i].PValue;
					reading.P2Value = _Para1DataList[i].SValue;
					reading.sShowPName = _Para1DataList[i].sShowPName;
					reading.sShowPUnit = _Para1DataList[i].sShowPUnit;
					reading.sShowSName = _Para1DataList[i].sShowSName;
					reading.sShowSUnit = _Para1DataList[i].sShowSUnit;
					reading.iSStatus = _Para1DataList[i].iSStatus;
					reading.mTime = _Para1DataList[i].mTime;
					// The value returned here is used as the hour index: it is multiplied by 4 for
					// the slot and shifted by 12 for the noon layout.
					short hour = (short)PublicFunction.transOSTime_Hour(_Para1DataList[i].mTime, sTimeFormat);
					addToAvgArray(hour, reading.P1Value, _Para1DataList[i].PSlot);
					// Example: hour 13 with a parsed value of 20 falls in the second quarter,
					// giving section0 = 13*4 + 1 = 53.
					reading.section0 = (short)(hour * 4 + decideOneHourSection(PublicFunction.transOSTime_Minute(reading.mTime, sTimeFormat)));
					// Rotates the hour by 12 for the noon-to-noon layout. Hour 13 becomes 1, so
					// the same reading gets section12 = 5.
					if (hour < 12)
					{
						hour += 12;
					}
					else
					{
						hour -= 12;
					}
					reading.section12 = (short)(hour * 4 + decideOneHourSection(PublicFunction.transOSTime_Minute(reading.mTime, sTimeFormat)));
					if (reading.P1Value > _P1YMax)
					{
						_P1YMax = reading.P1Value;
					}
					if (reading.P1Value < _P1YMin)
					{
						_P1YMin = reading.P1Value;
					}
					// Only the first series with a matching PSlot takes the reading. A new day
					// group starts whenever the date differs from the last date that series
					// recorded.
					foreach (Series_infomation_Time seriesInfo in allSeries)
					{
						if (_Para1DataList[i].PSlot != seriesInfo.PSlot)
						{
							continue;
						}
						string mDate;
						if ((mDate = _Para1DataList[i].mDate) != seriesInfo.sMDate_Gen)
						{
							dayGroup = default(MPStandDayStruct);
							dayGroup.mDate = mDate;
							dayGroup.timeLink = new List<MPStandDayTimeStruct>();
							seriesInfo._MPDataList_Gen.Add(dayGroup);
							seriesInfo.sMDate_Gen = mDate;
						}
						seriesInfo._MPDataList_Gen[seriesInfo._MPDataList_Gen.Count - 1].timeLink.Add(reading);
						break;
					}
				}
			}
		}

		/// <summary>
		/// Rebuilds each entry's point series from its day groups, with tooltips built from the
		/// primary value, the secondary value or high/low name, and the date and time.
		/// </summary>
		private void addPoint()
		{
			Series pointSeries = null;
			Series avgLineSeries = null;
			List<MPStandDayStruct> dayGroups = null;
			foreach (Series_infomation_Time seriesInfo in allSeries)
			{
				pointSeries = Chart1.Series[seriesInfo.SeriesName + "_Point"];
				avgLineSeries = Chart1.Series[seriesInfo.SeriesName + "_AvgLine"];
				dayGroups = seriesInfo._MPDataList_Gen;
				pointSeries.LegendText = seriesInfo.sName;
				avgLineSeries.LegendText = seriesInfo.sName + " " + _strAvg;
				pointSeries.Points.Clear();
				int pointCount = 0;
				for (int i = 0; i < dayGroups.Count; i++)
				{
					for (int j = 0; j < dayGroups[i].timeLink.Count; j++)
					{
						// Chooses the slot field that matches the current layout.
						int xValue = (!_IsNowMidnight) ? dayGroups[i].timeLink[j].section12 : dayGroups[i].timeLink[j].section0;
						float p1Value = dayGroups[i].timeLink[j].P1Value;
						string text = _strPara1 + ": " + p1Value + " (" + _Para1ShowUnit + ") ";
						// The secondary line is skipped when P2Value is NaN. Status 0 shows the
						// value and unit, statuses 1 and 2 show the high/low names, and any other
						// status adds nothing.
						if (!float.IsNaN(dayGroups[i].timeLink[j].P2Value))
						{
							if (dayGroups[i].timeLink[j].iSStatus == 0)
							{
								text = text + Environment.NewLine + dayGroups[i].timeLink[j].sShowSName + ": " + dayGroups[i].timeLink[j].P2Value + "(" + dayGroups[i].timeLink[j].sShowSUnit + ")";
							}
							else if (dayGroups[i].timeLink[j].iSStatus == 1)
							{
								text = text + Environment.NewLine + dayGroups[i].timeLink[j].sShowSName + ": " + _HiLoName[0];
							}
							else if (dayGroups[i].timeLink[j].iSStatus == 2)
							{
								text = text + Environment.NewLine + dayGroups[i].timeLink[j].sShowSName + ": " + _HiLoName[1];
							}
						}
						text = text + Environment.NewLine + dayGroups[i].mDate + " " + dayGroups[i].timeLink[j].mTime;
						pointSeries.Points.AddXY(xValue, p1Value);
						pointSeries.Points[pointSeries.Points.Count - 1].ToolTip = text;
						pointCount++;
					}
				}
				// Adds points at both ends of the slot range after the readings, so their indexes
				// are pointCount and pointCount+1. A marker size of 0 keeps them from being drawn.
				pointSeries.Points.AddXY(0.0, 0.0);
				pointSeries.Points.AddXY(96.0, 0.0);
				pointSeries.Points[pointCount].MarkerSize = 0;
				pointSeries.Points[pointCount + 1].MarkerSize = 0;
			}
		}

		/// <summary>
		/// Clears the average series. When averages are enabled, it adds markers only at slots that
		/// hold readings, and draws the line through every slot from first to last, including
		/// interpolated ones.
		/// </summary>
		private void addAvgLine()
		{
			foreach (Series_infomation_Time seriesInfo in allSeries)
			{
				Chart1.Series[seriesInfo.SeriesName + "_AvgPoint"].Points.Clear();
				Chart1.Series[seriesInfo.SeriesName + "_AvgLine"].Points.Clear();
				Chart1.Series[seriesInfo.SeriesName + "_AvgPoint"].IsVisibleInLegend = false;
				if (!_bShowAvg)
				{
					continue;
				}
				FirstLastStruct pFirstLast;
				if (_IsNowMidnight)
				{
					pFirstLast = calculateAvg(seriesInfo.AvgData_Gen, ref seriesInfo.AvgDataDraw_Gen);
				}
				else
				{
					pFirstLast = calculateAvg(seriesInfo.AvgData12_Gen, ref seriesInfo.AvgDataDraw_Gen);
				}
				// A firstIdx of -1 means no slot had readings, so nothing is drawn for this
				// entry.
				if (pFirstLast.firstIdx < 0)
				{
					continue;
				}
				int pX;
				for (pX = pFirstLast.firstIdx; pX <= pFirstLast.lastIdx; pX++)
				{
					float pY = seriesInfo.AvgDataDraw_Gen[pX].Avg;
					string text = _strPara1 + " " + _strAvg + Environment.NewLine + pY + " (" + _Para1ShowUnit + ")";
					if (seriesInfo.AvgDataDraw_Gen[pX].recCount > 0)
					{
						Chart1.Series[seriesInfo.SeriesName + "_AvgPoint"].Points.AddXY(pX, pY);
						Chart1.Series[seriesInfo.SeriesName + "_AvgPoint"].Points[Chart1.Series[seriesInfo.SeriesName + "_AvgPoint"].Points.Count - 1].ToolTip = text;
					}
					Chart1.Series[seriesInfo.SeriesName + "_AvgLine"].Points.AddXY(pX, pY);
				}
			}
		}

		/// <summary>
		/// Copies the chosen sums into AvgDataDraw and divides each filled slot's sum by its count,
		/// passing 1 to ChartPublicFunction.ProRound. It then fills the gaps between filled slots
		/// linearly and returns the first and last filled indexes, or -1 for both.
		/// </summary>
		private FirstLastStruct calculateAvg(SDAvgStruct[] avgArray, ref SDAvgStruct[] AvgDataDraw)
		{
			for (int i = 0; i < avgArray.Length; i++)
			{
				AvgDataDraw[i].recCount = avgArray[i].recCount;
				AvgDataDraw[i].Avg = avgArray[i].Avg;
			}
			FirstLastStruct result;
			result.firstIdx = -1;
			result.lastIdx = -1;
			for (int i = 0; i < AvgDataDraw.Length; i++)
			{
				if (AvgDataDraw[i].recCount > 0)
				{
					AvgDataDraw[i].Avg = ChartPublicFunction.ProRound(AvgDataDraw[i].Avg / AvgDataDraw[i].recCount, 1);
					if (result.firstIdx == -1)
					{
						result.firstIdx = i;
					}
					result.lastIdx = i;
				}
			}
			// Interpolation example: slot 4 averages 100 and slot 12 averages 120, so the step is
			// 20/8 = 2.5. Slots 5..11 then become 102.5 through 117.5.
			if (result.firstIdx >= 0)
			{
				int j;
				for (j = result.firstIdx; j < AvgDataDraw.Length; j++)
				{
					bool found = false;
					if (AvgDataDraw[j].recCount <= 0)
					{
						continue;
					}
					int next;
					for (next = j + 1; next < AvgDataDraw.Length; next++)
					{
						if (AvgDataDraw[next].recCount > 0)
						{
							found = true;
							break;
						}
					}
					// No later filled slot exists, so nothing after the last real average is
					// filled.
					if (!found)
					{
						break;
					}
					float slope = (AvgDataDraw[next].Avg - AvgDataDraw[j].Avg) / (next - j);
					for (int i = j + 1; i < next; i++)
					{
						AvgDataDraw[i].Avg = AvgDataDraw[i - 1].Avg + slope;
					}
					// Jumps to just before the next filled slot, so the loop's increment lands on
					// it and continues from there.
					j = next - 1;
				}
			}
			return result;
		}

		/// <summary>
		/// Example: minute 20 satisfies 15 &lt;= 20 &lt; 30 and returns 1. Any minute outside
		/// 0..44, including 45..59, falls through to 3.
		/// </summary>
		private short decideOneHourSection(int Minute)
		{
			short result = Convert.ToInt16(sectionArray.Length - 1);
			for (int i = 0; i < sectionArray.Length - 1; i++)
			{
				if (Minute >= sectionArray[i] && Minute < sectionArray[i + 1])
				{
					return (short)i;
				}
			}
			return result;
		}

		/// <summary>
		/// Averages are bucketed by whole hours only. Every reading in hour 13 goes to slot 52 of
		/// AvgData_Gen and slot 4 of AvgData12_Gen, whatever its minute.
		/// </summary>
		private void addToAvgArray(short mHour, float p, short Gen_AC_PC)
		{
			int slot = mHour * 4;
			foreach (Series_infomation_Time seriesInfo in allSeries)
			{
				if (seriesInfo.PSlot != Gen_AC_PC)
				{
					continue;
				}
				seriesInfo.AvgData_Gen[slot].Avg += p;
				seriesInfo.AvgData_Gen[slot].recCount++;
				if (mHour >= 12)
				{
					slot = (mHour - 12) * 4;
				}
				else
				{
					slot = (mHour + 12) * 4;
				}
				seriesInfo.AvgData12_Gen[slot].Avg += p;
				seriesInfo.AvgData12_Gen[slot].recCount++;
			}
		}

		/// <summary>
		/// ceil(60/4) = 15, giving quarter boundaries of 0, 15, 30 and 45 minutes.
		/// </summary>
		private void decideSectionArray()
		{
			int sectionLength = Convert.ToInt32(Math.Ceiling(60f / 4f));
			sectionArray = new int[4];
			for (int i = 0; i < 4; i++)
			{
				sectionArray[i] = i * sectionLength;
			}
		}

		/// <summary>
		/// Creates the legend from the accumulated offsets. For every entry it adds a marker series
		/// for readings, a marker series for real averages and a line series for the average curve,
		/// styled from the entry.
		/// </summary>
		private void setSeries()
		{
			Chart1.Series.Clear();
			Chart1.Legends.Clear();
			Legend legend = new Legend();
			legend.Alignment = StringAlignment.Center;
			legend.Docking = Docking.Bottom;
			legend.Position.Auto = false;
			legend.Position.Height = 10f;
			legend.Position.Y = 88f;
			legend.Position.X = fLegend_X;
			legend.Position.Width = fLegend_Width;
			legend.IsDockedInsideChartArea = false;
			legend.MaximumAutoSize = 5f;
			legend.Name = "Lines";
			legend.Font = labelFont;
			legend.ForeColor = Color.Navy;
			legend.BackColor = Color.Transparent;
			Chart1.Legends.Add(legend);
			foreach (Series_infomation_Time seriesInfo in allSeries)
			{
				Series series = new Series(seriesInfo.SeriesName + "_Point");
				series.YAxisType = (AxisType)seriesInfo.YAxisType;
				series.ChartType = SeriesChartType.Point;
				series.MarkerStyle = (MarkerStyle)seriesInfo.MarkStyle;
				series.MarkerSize = seriesInfo.MarkSize;
				series.MarkerColor = seriesInfo.Color_Line;
				Chart1.Series.Add(series);
				series = new Series(seriesInfo.SeriesName + "_AvgPoint");
				series.ChartType = SeriesChartType.Point;
				series.MarkerStyle = (MarkerStyle)seriesInfo.MarkStyle_Avg;
				series.MarkerSize = seriesInfo.MarkSize;
				series.MarkerColor = seriesInfo.Color_Avg;
				Chart1.Series.Add(series);
				series = new Series(seriesInfo.SeriesName + "_AvgLine");
				series.Color = seriesInfo.Color_Avg;
				series.ChartType = SeriesChartType.Line;
				series.MarkerSize = 0;
				series.BorderWidth = seriesInfo.BorderWidth;
				Chart1.Series.Add(series);
			}
		}
	}
}
