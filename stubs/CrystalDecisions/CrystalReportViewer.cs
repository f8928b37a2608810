// Stands in for the Crystal Reports viewer (CrystalDecisions.Windows.Forms.CrystalReportViewer): shows the report
// on one plain drawn page: each parameter as "label: value", the pictures of the image tables (byte[] columns),
// then the rows of the other tables.
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CrystalDecisions.ReportSource;

namespace CrystalDecisions.Windows.Forms
{
    public class CrystalReportViewer : UserControl
    {
        const int W = 800, M = 20;
        static readonly StringFormat Cell = new StringFormat(StringFormatFlags.NoWrap) { Trimming = StringTrimming.EllipsisCharacter, LineAlignment = StringAlignment.Center };
        readonly PictureBox page = new PictureBox { SizeMode = PictureBoxSizeMode.AutoSize, BackColor = Color.White, Location = new Point(M, M) };
        object source;

        public CrystalReportViewer() { AutoScroll = true; BackColor = Color.DimGray; Controls.Add(page); }

        public object ReportSource
        {
            get { return source; }
            set
            {
                source = value;
                var old = page.Image;
                // A value that is not an IReportSource, such as a report file path, leaves the
                // page empty here, unlike the Crystal Reports viewer, which also loads a report
                // from a file path.
                page.Image = Render(value as IReportSource);
                if (old != null) old.Dispose();
            }
        }

        static Bitmap Render(IReportSource r)
        {
            if (r == null) return null;
            int h;
            using (var b = new Bitmap(1, 1)) using (var g = Graphics.FromImage(b)) h = Draw(g, r);
            var bmp = new Bitmap(W, h);
            using (var g = Graphics.FromImage(bmp)) { g.Clear(Color.White); Draw(g, r); }
            return bmp;
        }

        static string Str(object v) { return Convert.ToString(v); }

        // Draws the page from the top and returns its height.
        static int Draw(Graphics g, IReportSource r)
        {
            using (var f = new Font(FontFamily.GenericSansSerif, 9f))
            using (var bold = new Font(f, FontStyle.Bold))
            {
                int lh = f.Height + 6, y = M, i = 0, cw = (W - 2 * M) / 3;
                foreach (var p in r.Parameters)
                {
                    var rc = new RectangleF(M + i % 3 * cw, y + i / 3 * lh, cw - 6, lh);
                    float nw = Math.Min(g.MeasureString(p.Name + ":", bold).Width + 4, rc.Width / 2);
                    g.DrawString(p.Name + ":", bold, Brushes.Black, new RectangleF(rc.X, rc.Y, nw, lh), Cell);
                    g.DrawString(Str(p.Value), f, Brushes.Black, new RectangleF(rc.X + nw, rc.Y, rc.Width - nw, lh), Cell);
                    i++;
                }
                y += (i + 2) / 3 * lh + M;
                var ds = r.DataSource;
                if (ds == null) return y;
                foreach (DataTable t in ds.Tables)
                {
                    var pics = t.Columns.Cast<DataColumn>().Where(c => c.DataType == typeof(byte[])).ToList();
                    foreach (DataRow row in t.Rows)
                        foreach (var c in pics)
                        {
                            var bytes = row[c] as byte[];
                            if (bytes == null) continue;
                            using (var ms = new MemoryStream(bytes))
                            using (var img = Image.FromStream(ms))
                            {
                                float s = Math.Min(1f, (W - 2f * M) / img.Width);
                                g.DrawImage(img, M, y, img.Width * s, img.Height * s);
                                y += (int)(img.Height * s) + M;
                            }
                        }
                }
                foreach (DataTable t in ds.Tables)
                {
                    int n = t.Columns.Count;
                    if (n == 0 || t.Columns.Cast<DataColumn>().Any(c => c.DataType == typeof(byte[]))) continue;
                    float w = (W - 2f * M) / n;
                    for (int k = -1; k < t.Rows.Count; k++, y += lh)
                        for (int j = 0; j < n; j++)
                        {
                            var rc = new RectangleF(M + j * w, y, w, lh);
                            if (k < 0) g.FillRectangle(Brushes.Gainsboro, rc);
                            g.DrawRectangle(Pens.Gray, rc.X, rc.Y, rc.Width, rc.Height);
                            rc.Inflate(-3, 0);
                            g.DrawString(k < 0 ? t.Columns[j].ColumnName : Str(t.Rows[k][j]), k < 0 ? bold : f, Brushes.Black, rc, Cell);
                        }
                    y += M;
                }
                return y;
            }
        }
    }
}
