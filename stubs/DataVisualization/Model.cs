// Stands in for the chart model of System.Windows.Forms.DataVisualization.Charting (areas, axes,
// series, points, strip lines, legends, titles): only what PCLinkMSChart uses; Chart.cs draws it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum ChartDashStyle { NotSet, Dash, Solid }
    public enum BorderSkinStyle { None, Emboss }
    public enum DateTimeIntervalType { Auto }
    public enum GradientStyle { None, TopBottom }
    public enum Docking { Top, Right, Bottom, Left }
    public enum LegendStyle { Table, Row }
    public enum TextOrientation { Auto, Horizontal, Rotated90, Rotated270, Stacked }
    public enum AxisType { Primary, Secondary }
    public enum MarkerStyle { None, Square, Circle, Diamond, Triangle, Cross, Star4, Star5, Star6, Star10 }
    public enum SeriesChartType { Point, Line }
    public enum ChartImageFormat { Png }
    public enum TickMarkStyle { None, OutsideArea }
    [Flags] public enum AreaAlignmentOrientations { None, Vertical }
    [Flags] public enum AreaAlignmentStyles { All = 15 }

    public class ChartNamedElement
    {
        public string Name { get; set; }
    }

    /// <summary>
    /// Unlike the library's named collections, which throw ArgumentException when an element's name
    /// is already present, Add here (inherited from List) accepts a duplicate name; only
    /// LegendCollection refuses one.
    /// </summary>
    public class NamedList<T> : List<T> where T : ChartNamedElement
    {
        public T this[string name]
        {
            get { return this.FirstOrDefault(e => e.Name == name) ?? throw new ArgumentException("No chart element named '" + name + "'."); }
        }
    }

    public class ChartAreaCollection : NamedList<ChartArea>
    {
        public ChartArea Add(string name) { var a = new ChartArea { Name = name }; Add(a); return a; }
    }

    public class SeriesCollection : NamedList<Series>
    {
        public Series Add(string name) { var s = new Series(name); Add(s); return s; }
    }

    public class LegendCollection : NamedList<Legend>
    {
        // A second legend of a name already there is refused, as in the original.
        public new void Add(Legend legend)
        {
            if (!string.IsNullOrEmpty(legend.Name) && this.Any(e => e.Name == legend.Name)) throw new ArgumentException("A chart element with the name '" + legend.Name + "' already exists in the 'LegendCollection'.");
            base.Add(legend);
        }
    }

    public class TitleCollection : NamedList<Title>
    {
        public Title Add(string text) { var t = new Title(text); Add(t); return t; }
    }

    public class ElementPosition
    {
        public ElementPosition() { }
        public ElementPosition(float x, float y, float width, float height) { X = x; Y = y; Width = width; Height = height; }
        float x, y, w, h;
        // Setting a coordinate turns automatic placement off, as in the original.
        public bool Auto { get; set; } = true;
        public float X { get { return x; } set { x = value; Auto = false; } }
        public float Y { get { return y; } set { y = value; Auto = false; } }
        public float Width { get { return w; } set { w = value; Auto = false; } }
        public float Height { get { return h; } set { h = value; Auto = false; } }
        // Percent of the chart's size, as in the original.
        internal RectangleF ToRect(SizeF s) { return new RectangleF(X * s.Width / 100, Y * s.Height / 100, Width * s.Width / 100, Height * s.Height / 100); }
    }

    public class BorderSkin
    {
        public BorderSkinStyle SkinStyle { get; set; }
        public Color PageColor { get; set; }
        public Color BackSecondaryColor { get; set; }
        public Color BackImageTransparentColor { get; set; }
    }

    public class ChartArea3DStyle
    {
        public bool Enable3D { get; set; }
        public int Inclination { get; set; }
        public bool IsClustered { get; set; }
        public int Rotation { get; set; }
        public int WallWidth { get; set; }
    }

    public class ChartArea : ChartNamedElement
    {
        public Axis AxisX { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
        public Axis AxisX2 { get; } = new Axis();
        public Axis AxisY2 { get; } = new Axis();
        public ElementPosition Position { get; set; } = new ElementPosition();
        public ChartArea3DStyle Area3DStyle { get; } = new ChartArea3DStyle();
        public Color BackColor { get; set; }
        public Color BackSecondaryColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public Color BorderColor { get; set; } = Color.Black;
        public ChartDashStyle BorderDashStyle { get; set; }
        public Color ShadowColor { get; set; }
        public string AlignWithChartArea { get; set; } = "";
        public AreaAlignmentOrientations AlignmentOrientation { get; set; } = AreaAlignmentOrientations.Vertical;
        public AreaAlignmentStyles AlignmentStyle { get; set; } = AreaAlignmentStyles.All;
    }

    public class AxisElement
    {
        public double Interval { get; set; }
        public double IntervalOffset { get; set; }
        public DateTimeIntervalType IntervalType { get; set; }
        public DateTimeIntervalType IntervalOffsetType { get; set; }
    }

    public class Grid : AxisElement
    {
        public Color LineColor { get; set; } = Color.Black;
        public ChartDashStyle LineDashStyle { get; set; } = ChartDashStyle.Solid;
    }

    public class TickMark : Grid
    {
        public TickMarkStyle TickMarkStyle { get; set; } = TickMarkStyle.OutsideArea;
    }

    public class LabelStyle : AxisElement
    {
        public bool Enabled { get; set; } = true;
        public Font Font { get; set; } = new Font("Microsoft Sans Serif", 8);
        public Color ForeColor { get; set; } = Color.Black;
        public string Format { get; set; } = "";
        public int Angle { get; set; }
    }

    public class AxisScaleView
    {
        public bool Zoomable { get; set; } = true;
        internal double Min = double.NaN, Max = double.NaN;
        public void Zoom(double viewStart, double viewEnd) { Min = viewStart; Max = viewEnd; }
    }

    public class AxisScrollBar
    {
        public bool Enabled { get; set; } = true;
    }

    public class Axis
    {
        public double Minimum { get; set; } = double.NaN;
        public double Maximum { get; set; } = double.NaN;
        public double Interval { get; set; }
        public double IntervalOffset { get; set; }
        public bool IsStartedFromZero { get; set; } = true;
        public bool IsLogarithmic { get; set; }
        public bool IsInterlaced { get; set; }
        public Color LineColor { get; set; } = Color.Black;
        public LabelStyle LabelStyle { get; set; } = new LabelStyle();
        public Grid MajorGrid { get; set; } = new Grid();
        public TickMark MajorTickMark { get; set; } = new TickMark();
        public AxisScaleView ScaleView { get; set; } = new AxisScaleView();
        public AxisScrollBar ScrollBar { get; set; } = new AxisScrollBar();
        public List<StripLine> StripLines { get; } = new List<StripLine>();
        public CustomLabelsCollection CustomLabels { get; } = new CustomLabelsCollection();
    }

    public class StripLine
    {
        public double Interval { get; set; }
        public double IntervalOffset { get; set; }
        public double StripWidth { get; set; }
        public Color BackColor { get; set; }
        public string ToolTip { get; set; } = "";
    }

    public class CustomLabel
    {
        internal double FromPosition, ToPosition;
        internal string Text;
    }

    public class CustomLabelsCollection : List<CustomLabel>
    {
        public CustomLabel Add(double fromPosition, double toPosition, string text)
        {
            var l = new CustomLabel { FromPosition = fromPosition, ToPosition = toPosition, Text = text };
            Add(l);
            return l;
        }
    }

    public class Series : ChartNamedElement
    {
        public Series(string name) { Name = name; Points = new DataPointCollection(this); }
        public DataPointCollection Points { get; }
        /// <summary>
        /// A new series defaults to Point here, whereas the library's default chart type is Column.
        /// </summary>
        public SeriesChartType ChartType { get; set; } = SeriesChartType.Point;
        public string ChartArea { get; set; } = "";
        public AxisType YAxisType { get; set; }
        public Color Color { get; set; }
        public Color MarkerColor { get; set; }
        public MarkerStyle MarkerStyle { get; set; }
        public int MarkerSize { get; set; } = 5;
        public int BorderWidth { get; set; } = 1;
        public string LegendText { get; set; } = "";
        public bool IsVisibleInLegend { get; set; } = true;
    }

    public class DataPoint
    {
        internal Series series;
        int? markerSize, borderWidth;
        internal double XValue;
        internal double[] YValues;
        internal string AxisLabel = "";
        public string ToolTip { get; set; } = "";
        public int MarkerSize { get { return markerSize ?? series?.MarkerSize ?? 5; } set { markerSize = value; } }
        public int BorderWidth { get { return borderWidth ?? series?.BorderWidth ?? 1; } set { borderWidth = value; } }
    }

    public class DataPointCollection : List<DataPoint>
    {
        readonly Series series;
        internal DataPointCollection(Series s) { series = s; }

        // A string or other non-numeric X becomes the point's axis label (X 0), as in the original.
        public int AddXY(object xValue, params object[] yValue)
        {
            var p = new DataPoint { series = series, YValues = yValue.Select(y => Convert.ToDouble(y)).ToArray() };
            if (xValue is string || xValue == null) p.AxisLabel = (string)xValue ?? "";
            else if (xValue is DateTime) p.XValue = ((DateTime)xValue).ToOADate();
            else p.XValue = Convert.ToDouble(xValue);
            Add(p);
            return Count - 1;
        }
    }

    public class Legend : ChartNamedElement
    {
        public ElementPosition Position { get; set; } = new ElementPosition();
        public StringAlignment Alignment { get; set; }
        public Docking Docking { get; set; } = Docking.Right;
        public bool IsDockedInsideChartArea { get; set; } = true;
        public float MaximumAutoSize { get; set; } = 50;
        public Font Font { get; set; } = new Font("Microsoft Sans Serif", 8);
        public Color ForeColor { get; set; } = Color.Black;
        public Color BackColor { get; set; }
        public bool IsTextAutoFit { get; set; } = true;
        public LegendStyle LegendStyle { get; set; } = LegendStyle.Table;
    }

    public class Title : ChartNamedElement
    {
        public Title(string text) { Text = text; }
        public string Text { get; set; } = "";
        public ContentAlignment Alignment { get; set; } = ContentAlignment.MiddleCenter;
        public Docking Docking { get; set; }
        public TextOrientation TextOrientation { get; set; }
        public Font Font { get; set; } = new Font("Microsoft Sans Serif", 8);
        public Color ForeColor { get; set; } = Color.Black;
        public ElementPosition Position { get; set; } = new ElementPosition();
    }
}
