// Stands in for System.Windows.Forms.DataVisualization.Charting.Chart: keeps the model of Model.cs
// and hands drawing (OnPaint) and SaveImage to ZedGraph: areas as panes with their axes, intervals,
// custom labels and strip lines; series as curves with markers; titles and the first legend, given the rows it needs.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using ZedGraph;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public class Chart : Control, ISupportInitialize
    {
        static readonly Color[] Palette = { Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10), Color.FromArgb(5, 100, 146) };

        public Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
        }

        public ChartAreaCollection ChartAreas { get; } = new ChartAreaCollection();
        public SeriesCollection Series { get; } = new SeriesCollection();
        public LegendCollection Legends { get; } = new LegendCollection();
        public TitleCollection Titles { get; } = new TitleCollection();
        /// <summary>
        /// BorderSkin is kept but never drawn here, unlike the Chart control, which draws its frame
        /// styles.
        /// </summary>
        public BorderSkin BorderSkin { get; } = new BorderSkin();
        public Color BorderlineColor { get; set; }
        public ChartDashStyle BorderlineDashStyle { get; set; }
        public int BorderlineWidth { get; set; } = 1;
        /// <summary>
        /// SuppressExceptions is stored and never read here, so errors while drawing are not held
        /// back as the Chart control does when it is set.
        /// </summary>
        public bool SuppressExceptions { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnPaint(PaintEventArgs e) { Draw(e.Graphics, ClientSize); }

        // Point and strip line tooltips as drawn last: pixel area and text.
        readonly List<KeyValuePair<RectangleF, string>> tips = new List<KeyValuePair<RectangleF, string>>();
        readonly ToolTip tip = new ToolTip();
        string shown;

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var t = tips.Where(k => k.Key.Contains(e.Location)).Select(k => k.Value).FirstOrDefault();
            if (t != shown) tip.SetToolTip(this, shown = t);
        }

        public void SaveImage(Stream imageStream, ChartImageFormat format)
        {
            using (var b = new Bitmap(Math.Max(1, Width), Math.Max(1, Height)))
            {
                using (var g = Graphics.FromImage(b)) Draw(g, b.Size);
                // The format argument is ignored and the image is always PNG, unlike the Chart
                // control, which writes the format asked for.
                b.Save(imageStream, ImageFormat.Png);
            }
        }

        static FontSpec Spec(Font f, Color c)
        {
            var s = new FontSpec(f.FontFamily.Name, f.SizeInPoints * 4 / 3, c, f.Bold, f.Italic, f.Underline);
            s.Border.IsVisible = false;
            s.Fill.IsVisible = false;
            return s;
        }

        static RectangleF Dock(Docking d, SizeF s, float part)
        {
            switch (d)
            {
                case Docking.Top: return new RectangleF(0, 0, s.Width, s.Height * part);
                case Docking.Bottom: return new RectangleF(0, s.Height * (1 - part), s.Width, s.Height * part);
                case Docking.Left: return new RectangleF(0, 0, s.Width * part, s.Height);
                default: return new RectangleF(s.Width * (1 - part), 0, s.Width * part, s.Height);
            }
        }

        static SymbolType Symbol(MarkerStyle m)
        {
            switch (m)
            {
                case MarkerStyle.None: return SymbolType.None;
                case MarkerStyle.Square: return SymbolType.Square;
                case MarkerStyle.Circle: return SymbolType.Circle;
                case MarkerStyle.Diamond: return SymbolType.Diamond;
                case MarkerStyle.Triangle: return SymbolType.Triangle;
                case MarkerStyle.Cross: return SymbolType.Plus;
                // The four star styles share one star shape and any unlisted style becomes a dash,
                // while the Chart control draws each style with its own shape.
                case MarkerStyle.Star4: case MarkerStyle.Star5: case MarkerStyle.Star6: case MarkerStyle.Star10: return SymbolType.Star;
                default: return SymbolType.HDash;
            }
        }

        static void SetAxis(ZedGraph.Axis z, Axis a, double min, double max)
        {
            z.Title.IsVisible = false;
            z.Color = a.LineColor;
            var sc = z.Scale;
            if (!double.IsNaN(a.ScaleView.Min)) { min = a.ScaleView.Min; max = a.ScaleView.Max; }
            if (!double.IsNaN(a.Minimum)) min = a.Minimum;
            if (!double.IsNaN(a.Maximum)) max = a.Maximum;
            if (!double.IsNaN(min)) sc.Min = min;
            if (!double.IsNaN(max)) sc.Max = max;
            if (a.Interval > 0)
            {
                sc.MajorStep = sc.MinorStep = a.Interval;
                if (!double.IsNaN(min)) sc.BaseTic = min + a.IntervalOffset;
            }
            if (a.LabelStyle.Format != "") sc.Format = a.LabelStyle.Format;
            var f = a.LabelStyle.Font;
            sc.FontSpec.Family = f.FontFamily.Name;
            sc.FontSpec.Size = f.SizeInPoints * 4 / 3;
            sc.FontSpec.IsBold = f.Bold;
            sc.FontSpec.FontColor = a.LabelStyle.ForeColor;
            sc.IsVisible = a.LabelStyle.Enabled;
            // The major grid is drawn on every axis here, taking only its color and dash from the
            // axis, while the Chart control can turn it off.
            z.MajorGrid.IsVisible = true;
            z.MajorGrid.IsZeroLine = false;
            z.MajorGrid.Color = a.MajorGrid.LineColor;
            z.MajorGrid.DashOn = 4;
            // Only Dash is told apart; every other dash style draws a solid grid, unlike the
            // dotted and mixed styles of the Chart control.
            z.MajorGrid.DashOff = a.MajorGrid.LineDashStyle == ChartDashStyle.Dash ? 4 : 0;
            z.MajorTic.Color = a.MajorTickMark.LineColor;
            z.MajorTic.IsOpposite = z.MajorTic.IsInside = false;
            z.MajorTic.IsOutside = a.MajorTickMark.TickMarkStyle == TickMarkStyle.OutsideArea;
            z.MinorTic.IsAllTics = false;
        }

        void AddSeries(GraphPane p, Series s, Color pal)
        {
            var pts = s.Points;
            bool indexed = pts.All(q => q.XValue == 0);
            Func<int, double> X = i => indexed ? i + 1 : pts[i].XValue;
            Func<int, double> Y = i => pts[i].YValues[0];
            Color line = s.Color.IsEmpty ? pal : s.Color, mark = s.MarkerColor.IsEmpty ? line : s.MarkerColor;
            // Only Line series get connecting lines, and other types get markers only, so column,
            // bar or area series show as markers or not at all, unlike the Chart control.
            if (s.ChartType == SeriesChartType.Line)
            {
                // The segment into a point is drawn with that point's BorderWidth; 0 leaves a gap.
                PointPairList run = null;
                for (int i = 1; i < pts.Count; i++)
                {
                    int w = pts[i].BorderWidth;
                    if (w <= 0) { run = null; continue; }
                    if (run == null || p.CurveList.Last() is LineItem l && l.Line.Width != w)
                    {
                        run = new PointPairList { { X(i - 1), Y(i - 1) } };
                        var c = p.AddCurve("", run, line, SymbolType.None);
                        c.Line.Width = w;
                        c.Label.IsVisible = false;
                    }
                    run.Add(X(i), Y(i));
                }
            }
            var ms = s.MarkerStyle == MarkerStyle.None && s.ChartType == SeriesChartType.Point ? MarkerStyle.Circle : s.MarkerStyle;
            if (ms == MarkerStyle.None) return;
            foreach (var grp in Enumerable.Range(0, pts.Count).Where(i => pts[i].MarkerSize > 0).GroupBy(i => pts[i].MarkerSize))
            {
                var c = p.AddCurve("", grp.Select(X).ToArray(), grp.Select(Y).ToArray(), mark, Symbol(ms));
                c.Line.IsVisible = false;
                c.Label.IsVisible = false;
                c.Symbol.Size = grp.Key;
                c.Symbol.Fill = new Fill(mark);
            }
        }

        GraphPane AreaPane(ChartArea a, RectangleF r)
        {
            var p = new GraphPane(r, "", "", "") { IsFontsScaled = false, IsPenWidthScaled = false };
            p.Title.IsVisible = p.Legend.IsVisible = p.Border.IsVisible = p.Fill.IsVisible = false;
            p.Margin.All = 2;
            p.Margin.Left = r.Width * 0.05f;
            p.Chart.Fill = a.BackColor.IsEmpty ? new Fill(Color.Transparent) : a.BackGradientStyle == GradientStyle.TopBottom ? new Fill(a.BackColor, a.BackSecondaryColor, 90f) : new Fill(a.BackColor);
            p.Chart.Border.Color = a.BorderColor;
            p.Chart.Border.IsVisible = a.BorderDashStyle != ChartDashStyle.NotSet;
            var mine = Series.Where(s => s.ChartArea == a.Name || s.ChartArea == "" && a == ChartAreas[0]).ToList();
            for (int i = 0; i < mine.Count; i++) AddSeries(p, mine[i], Palette[Series.IndexOf(mine[i]) % Palette.Length]);
            p.CurveList.Reverse();
            // Series whose X values are all 0 are plotted by index 1..n and labelled with their points' axis labels.
            var idx = mine.FirstOrDefault(s => s.Points.Count > 0 && s.Points.All(q => q.XValue == 0));
            SetAxis(p.XAxis, a.AxisX, idx == null ? double.NaN : 0, idx == null ? double.NaN : idx.Points.Count + 1);
            SetAxis(p.YAxis, a.AxisY, double.NaN, double.NaN);
            p.XAxis.Scale.FontSpec.Angle = -a.AxisX.LabelStyle.Angle;
            p.XAxis.Scale.IsPreventLabelOverlap = a.AxisX.LabelStyle.Angle == 0;
            if (a.AxisX.CustomLabels.Count > 0) p.XAxis.ScaleFormatEvent += (gp, ax, v, i) => " ";
            else if (idx != null)
                p.XAxis.ScaleFormatEvent += (gp, ax, v, i) =>
                {
                    int n = (int)Math.Round(v) - 1;
                    return Math.Abs(v - n - 1) < 1e-6 && n >= 0 && n < idx.Points.Count ? idx.Points[n].AxisLabel : "";
                };
            return p;
        }

        // Adds what needs the pane's scale: custom X labels and Y strip lines.
        static void Decorate(GraphPane p, ChartArea a)
        {
            if (a.AxisX.LabelStyle.Enabled)
                foreach (var cl in a.AxisX.CustomLabels)
                {
                    double x = (cl.FromPosition + cl.ToPosition) / 2;
                    if (x < p.XAxis.Scale.Min || x > p.XAxis.Scale.Max) continue;
                    var t = new TextObj(cl.Text, x, 1 + 6 / p.Chart.Rect.Height, CoordType.XScaleYChartFraction, AlignH.Center, AlignV.Top);
                    t.FontSpec = Spec(a.AxisX.LabelStyle.Font, a.AxisX.LabelStyle.ForeColor);
                    p.GraphObjList.Add(t);
                }
            foreach (var sl in a.AxisY.StripLines)
            {
                // Each strip line fills one band from IntervalOffset to IntervalOffset plus
                // StripWidth, while the Chart control also repeats the band every Interval when
                // Interval is set.
                var b = new BoxObj(0, sl.IntervalOffset + sl.StripWidth, 1, sl.StripWidth, Color.Empty, sl.BackColor);
                b.Location.CoordinateFrame = CoordType.XChartFractionYScale;
                b.Border.IsVisible = false;
                b.ZOrder = ZOrder.E_BehindCurves;
                b.IsClippedToChartRect = true;
                p.GraphObjList.Add(b);
            }
        }

        void Draw(Graphics g, Size size)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            var mp = new MasterPane("", new RectangleF(0, 0, size.Width, size.Height)) { IsFontsScaled = false, IsPenWidthScaled = false };
            mp.Title.IsVisible = false;
            mp.Fill = new Fill(BackColor);
            mp.Border = new Border(BorderlineDashStyle != ChartDashStyle.NotSet, BorderlineColor, BorderlineWidth);
            var lg = Legends.FirstOrDefault();
            GraphPane lp = null;
            float top = size.Height;
            if (lg != null)
            {
                var box = lg.Position.Auto ? Dock(lg.Docking, size, 0.1f) : lg.Position.ToRect(size);
                lp = new GraphPane(new RectangleF(box.X, 0, box.Width, size.Height), "", "", "") { IsFontsScaled = false, IsPenWidthScaled = false };
                lp.Title.IsVisible = lp.Border.IsVisible = lp.Fill.IsVisible = lp.XAxis.IsVisible = lp.YAxis.IsVisible = false;
                lp.Chart.Border.IsVisible = lp.Chart.Fill.IsVisible = false;
                lp.Margin.All = 0;
                lp.Legend.Position = LegendPos.BottomCenter;
                lp.Legend.Border.IsVisible = false;
                lp.Legend.Fill = new Fill(lg.BackColor.IsEmpty ? Color.Transparent : lg.BackColor);
                lp.Legend.FontSpec = Spec(lg.Font, lg.ForeColor);
                for (int i = 0; i < Series.Count; i++)
                {
                    var s = Series[i];
                    if (!s.IsVisibleInLegend) continue;
                    Color line = s.Color.IsEmpty ? Palette[i % Palette.Length] : s.Color, mark = s.MarkerColor.IsEmpty ? line : s.MarkerColor;
                    var ms = s.MarkerStyle == MarkerStyle.None && s.ChartType == SeriesChartType.Point ? MarkerStyle.Circle : s.MarkerStyle;
                    var c = lp.AddCurve(s.LegendText != "" ? s.LegendText : s.Name, new PointPairList(), line, Symbol(ms));
                    c.Line.IsVisible = s.ChartType == SeriesChartType.Line;
                    c.Line.Width = s.BorderWidth;
                    c.Symbol.Size = Math.Min(s.MarkerSize, 10);
                    c.Symbol.Fill = new Fill(mark);
                    c.Symbol.Border.Color = mark;
                }
                // The legend gets the rows its entries need (ZedGraph leaves out a legend its box cannot hold),
                // upward from its box's bottom or from the top of a placed title in the rows' way; the areas
                // give up what it covers, as for a docked legend.
                float need = size.Height - lp.CalcChartRect(g).Height + 2, bottom = box.Bottom;
                var lr = lp.Legend.Rect;
                foreach (var tr in Titles.Where(t => !t.Position.Auto).Select(t => t.Position.ToRect(size)))
                    if (tr.Left < lr.Right && tr.Right > lr.Left && tr.Top < box.Bottom && tr.Top > box.Bottom - need) bottom = Math.Min(bottom, tr.Top);
                top = bottom - need;
                lp.Rect = need > box.Height || bottom < box.Bottom ? new RectangleF(box.X, top, box.Width, need) : box;
            }
            var auto = ChartAreas.Where(a => a.Position.Auto).ToList();
            var panes = new Dictionary<ChartArea, GraphPane>();
            foreach (var a in ChartAreas)
            {
                int k = auto.IndexOf(a);
                var r = k < 0 ? a.Position.ToRect(size) : new RectangleF(size.Width * 0.02f, size.Height * (0.02f + 0.96f * k / auto.Count), size.Width * 0.96f, size.Height * 0.96f / auto.Count);
                if (r.Bottom > top && r.Top < top) r.Height = top - r.Top;
                var p = panes[a] = AreaPane(a, r);
                p.AxisChange(g);
                mp.Add(p);
            }
            foreach (var a in ChartAreas)
            {
                var t = ChartAreas.FirstOrDefault(o => o.Name == a.AlignWithChartArea);
                // Only the vertical alignment orientation is honoured here, by narrowing both plot
                // rectangles to the horizontal span they share; the Chart control also aligns
                // horizontally.
                if (t == null || (a.AlignmentOrientation & AreaAlignmentOrientations.Vertical) == 0) continue;
                RectangleF r1 = panes[a].Chart.Rect, r2 = panes[t].Chart.Rect;
                float l = Math.Max(r1.Left, r2.Left), w = Math.Min(r1.Right, r2.Right) - l;
                panes[a].Chart.Rect = new RectangleF(l, r1.Top, w, r1.Height);
                panes[t].Chart.Rect = new RectangleF(l, r2.Top, w, r2.Height);
                panes[a].Chart.IsRectAuto = panes[t].Chart.IsRectAuto = false;
            }
            tips.Clear();
            foreach (var a in ChartAreas)
            {
                var p = panes[a];
                Decorate(p, a);
                foreach (var s in Series.Where(s => s.ChartArea == a.Name || s.ChartArea == "" && a == ChartAreas[0]))
                    for (int i = 0; i < s.Points.Count; i++)
                    {
                        var q = s.Points[i];
                        var c = p.GeneralTransform(s.Points.All(o => o.XValue == 0) ? i + 1 : q.XValue, q.YValues[0], CoordType.AxisXYScale);
                        if (q.ToolTip != "" && p.Chart.Rect.Contains(c)) tips.Add(new KeyValuePair<RectangleF, string>(new RectangleF(c.X - 5, c.Y - 5, 10, 10), q.ToolTip));
                    }
                foreach (var sl in a.AxisY.StripLines.Where(l => l.ToolTip != ""))
                {
                    PointF t = p.GeneralTransform(0, sl.IntervalOffset + sl.StripWidth, CoordType.XChartFractionYScale), b = p.GeneralTransform(1, sl.IntervalOffset, CoordType.XChartFractionYScale);
                    tips.Add(new KeyValuePair<RectangleF, string>(RectangleF.FromLTRB(t.X, t.Y, b.X, b.Y), sl.ToolTip));
                }
            }
            foreach (var t in Titles)
            {
                var r = t.Position.Auto ? Dock(t.Docking, size, 0.08f) : t.Position.ToRect(size);
                int al = (int)t.Alignment;
                bool rot = t.TextOrientation == TextOrientation.Rotated90 || t.TextOrientation == TextOrientation.Rotated270;
                var h = rot || (al & 0x222) != 0 ? AlignH.Center : (al & 0x111) != 0 ? AlignH.Left : AlignH.Right;
                var v = rot || al >= 16 && al < 256 ? AlignV.Center : al < 16 ? AlignV.Top : AlignV.Bottom;
                float x = h == AlignH.Left ? r.Left : h == AlignH.Right ? r.Right : r.Left + r.Width / 2;
                float y = v == AlignV.Top ? r.Top : v == AlignV.Bottom ? r.Bottom : r.Top + r.Height / 2;
                var o = new TextObj(t.Text, x / size.Width, y / size.Height, CoordType.PaneFraction, h, v) { FontSpec = Spec(t.Font, t.ForeColor) };
                o.FontSpec.Angle = t.TextOrientation == TextOrientation.Rotated90 ? -90 : t.TextOrientation == TextOrientation.Rotated270 ? 90 : 0;
                mp.GraphObjList.Add(o);
            }
            if (lp != null) mp.Add(lp);
            mp.Draw(g);
        }
    }
}
