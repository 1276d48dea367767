// Stand-in for System.Windows.Forms.DataVisualization.Charting: Mono's copy throws
// NotImplementedException as soon as a chart area, title or series is added. This chart draws each
// series as a plain line over its area, with the title and the axis titles.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum SeriesChartType
    {
        Line,
        /// <summary>
        /// Only two types exist here, and OnPaint draws both as straight segments, while the real
        /// Spline type draws a smoothed curve.
        /// </summary>
        Spline
    }

    public class DataPoint
    {
        public DataPoint(double xValue, double yValue)
        {
            XValue = xValue;
            YValue = yValue;
        }

        public double XValue { get; private set; }
        /// <summary>
        /// The real DataPoint keeps its Y values in a YValues array; this stub keeps a single
        /// YValue.
        /// </summary>
        public double YValue { get; private set; }
    }

    public class Axis
    {
        public string Title { get; set; } = "";
    }

    public class ChartArea
    {
        public string Name { get; set; } = "";
        public Axis AxisX { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
    }

    public class Title
    {
        public string Text { get; set; } = "";
    }

    public class Series
    {
        public string Name { get; set; } = "";
        public string ChartArea { get; set; } = "";
        public int BorderWidth { get; set; } = 1;
        /// <summary>
        /// Defaults to Line here; the real Series defaults to Column.
        /// </summary>
        public SeriesChartType ChartType { get; set; } = SeriesChartType.Line;
        public List<DataPoint> Points { get; } = new List<DataPoint>();
    }

    public class SeriesCollection : List<Series>
    {
        public Series Add(string name)
        {
            Series series = new Series { Name = name };
            Add(series);
            return series;
        }
    }

    public class ChartAreaCollection : List<ChartArea>
    {
        public ChartArea Add(string name)
        {
            ChartArea area = new ChartArea { Name = name };
            Add(area);
            return area;
        }
    }

    public class TitleCollection : List<Title>
    {
        public Title Add(string text)
        {
            Title title = new Title { Text = text };
            Add(title);
            return title;
        }
    }

    public class Chart : Control
    {
        private static readonly Color[] Palette = { Color.Firebrick, Color.SteelBlue, Color.ForestGreen, Color.DarkOrange };

        public Chart()
        {
            BackColor = Color.White;
            DoubleBuffered = true;
        }

        public SeriesCollection Series { get; } = new SeriesCollection();
        public ChartAreaCollection ChartAreas { get; } = new ChartAreaCollection();
        public TitleCollection Titles { get; } = new TitleCollection();

        /// <summary>Redraws at once with the points added so far.</summary>
        public new void Update()
        {
            Invalidate();
            base.Update();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            Rectangle plot = new Rectangle(50, 25, Math.Max(Width - 130, 10), Math.Max(Height - 60, 10));
            if (Titles.Count > 0)
            {
                g.DrawString(Titles[0].Text, Font, Brushes.Black, plot.Left, 5);
            }
            g.DrawRectangle(Pens.Gray, plot);
            if (ChartAreas.Count > 0)
            {
                g.DrawString(ChartAreas[0].AxisX.Title, Font, Brushes.Black, plot.Left + plot.Width / 2 - 30, plot.Bottom + 15);
                g.DrawString(ChartAreas[0].AxisY.Title, Font, Brushes.Black, 2, plot.Top + plot.Height / 2);
            }
            // Every series shares one plot rectangle and one scale taken from all points, whatever
            // its ChartArea says, and only the first title and first area are drawn; the real
            // chart lays out each area and title separately.
            List<DataPoint> all = Series.SelectMany(s => s.Points).ToList();
            if (all.Count == 0)
            {
                return;
            }
            double minX = all.Min(p => p.XValue), maxX = all.Max(p => p.XValue);
            double minY = all.Min(p => p.YValue), maxY = all.Max(p => p.YValue);
            g.DrawString(maxY.ToString("0.###"), Font, Brushes.Black, 2, plot.Top);
            g.DrawString(minY.ToString("0.###"), Font, Brushes.Black, 2, plot.Bottom - 12);
            g.DrawString(maxX.ToString("0.###"), Font, Brushes.Black, plot.Right - 20, plot.Bottom + 2);
            Func<DataPoint, PointF> toScreen = p => new PointF(
                (float)(plot.Left + (p.XValue - minX) / Math.Max(maxX - minX, 1e-9) * plot.Width),
                (float)(plot.Bottom - (p.YValue - minY) / Math.Max(maxY - minY, 1e-9) * plot.Height));
            for (int i = 0; i < Series.Count; i++)
            {
                using (Pen pen = new Pen(Palette[i % Palette.Length], Series[i].BorderWidth))
                {
                    PointF[] points = Series[i].Points.Select(toScreen).ToArray();
                    if (points.Length > 1)
                    {
                        g.DrawLines(pen, points);
                    }
                    g.DrawLine(pen, plot.Right + 8, plot.Top + 8 + i * 16, plot.Right + 24, plot.Top + 8 + i * 16);
                    g.DrawString(Series[i].Name, Font, Brushes.Black, plot.Right + 26, plot.Top + 1 + i * 16);
                }
            }
        }
    }
}
