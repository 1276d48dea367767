// Stand-in for DotSpatial.Controls.Map (DotSpatial is not served by any registry): a control that
// keeps shapefile layers and draws point and line layers plainly, with no symbology, projection
// or map tools.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DotSpatial.Data;
using DotSpatial.Topology;

namespace DotSpatial.Controls
{
    public class Map : Control
    {
        private static readonly Color[] Palette = { Color.SteelBlue, Color.Firebrick, Color.ForestGreen, Color.DarkOrange };

        public Map()
        {
            Layers = new List<IFeatureSet>();
            BackColor = Color.White;
            DoubleBuffered = true;
        }

        public List<IFeatureSet> Layers { get; private set; }

        /// <summary>Opens the shapefile and adds it as the top layer.</summary>
        public IFeatureSet AddLayer(string fileName)
        {
            IFeatureSet layer = new ShapefileDataProvider().Open(fileName);
            Layers.Add(layer);
            Invalidate();
            return layer;
        }

        public void ClearLayers()
        {
            Layers.Clear();
            Invalidate();
        }

        /// <summary>
        /// Unlike the real Map, which keeps a view extent, each paint refits all layers to the
        /// control with one scale for both axes. A one-coordinate geometry is drawn as a dot, and
        /// any other geometry as an open polyline.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            List<Coordinate> all = Layers.SelectMany(l => l.Features).SelectMany(f => f.BasicGeometry.Coordinates).ToList();
            if (all.Count == 0)
            {
                return;
            }
            double minX = all.Min(c => c.X), maxX = all.Max(c => c.X);
            double minY = all.Min(c => c.Y), maxY = all.Max(c => c.Y);
            double scale = System.Math.Min((Width - 20) / System.Math.Max(maxX - minX, 1e-9), (Height - 20) / System.Math.Max(maxY - minY, 1e-9));
            System.Func<Coordinate, PointF> toScreen = c => new PointF((float)(10 + (c.X - minX) * scale), (float)(Height - 10 - (c.Y - minY) * scale));
            for (int i = 0; i < Layers.Count; i++)
            {
                using (Pen pen = new Pen(Palette[i % Palette.Length], 2))
                using (Brush brush = new SolidBrush(pen.Color))
                {
                    foreach (IFeature feature in Layers[i].Features)
                    {
                        PointF[] points = feature.BasicGeometry.Coordinates.Select(toScreen).ToArray();
                        if (points.Length > 1)
                        {
                            e.Graphics.DrawLines(pen, points);
                        }
                        else
                        {
                            e.Graphics.FillEllipse(brush, points[0].X - 3, points[0].Y - 3, 6, 6);
                        }
                    }
                }
            }
        }
    }
}
