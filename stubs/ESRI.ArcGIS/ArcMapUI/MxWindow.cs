// Stand-in for the ArcMap main window: draws the feature layers of the focus map at its extent,
// selected features in cyan, and the map scale in the status bar.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.ArcMapUI
{
    internal sealed class MxWindow : Form
    {
        private static readonly Color[] Palette = { Color.SaddleBrown, Color.SteelBlue, Color.OliveDrab, Color.DarkOrchid, Color.Gray };
        private readonly MapView view = new MapView();
        private readonly ToolStripStatusLabel scale = new ToolStripStatusLabel();
        private Map map;

        internal MxWindow()
        {
            ClientSize = new Size(800, 622);
            view.Dock = DockStyle.Fill;
            view.Paint += DrawMap;
            view.Resize += delegate { if (map != null) { map.Transformation.SetDeviceFrame(view.Width, view.Height); view.Invalidate(); } };
            var status = new StatusStrip();
            status.Items.Add(scale);
            Controls.Add(view);
            Controls.Add(status);
        }

        internal void ShowMap(MxDocument document)
        {
            if (map != null) map.Invalidated -= MapInvalidated;
            map = document.Map;
            Text = document.Title + " - ArcMap";
            IEnvelope extent = map.Extent;
            map.Transformation.SetDeviceFrame(view.Width, view.Height);
            map.Extent = extent;
            map.Invalidated += MapInvalidated;
            view.Invalidate();
        }

        private void MapInvalidated(object sender, EventArgs e) { view.Invalidate(); }

        private void DrawMap(object sender, PaintEventArgs e)
        {
            e.Graphics.Clear(Color.White);
            scale.Text = "1:" + map.MapScale.ToString("N0");
            var t = map.Transformation;
            int index = 0;
            foreach (FeatureLayer layer in map.AllLayers(true).OfType<FeatureLayer>())
            {
                Color colour = Palette[index++ % Palette.Length];
                if (!layer.Visible) continue;
                var selected = layer.Selected.ToList();
                foreach (var feature in layer.Data.Features)
                {
                    bool isSelected = selected.Contains(feature);
                    using (var pen = new Pen(isSelected ? Color.Cyan : colour, isSelected ? 3 : 1.5f))
                        Draw(e.Graphics, t, feature.Shape, pen, Color.FromArgb(60, colour));
                }
            }
        }

        private static void Draw(Graphics g, Display.DisplayTransformation t, IGeometry shape, Pen pen, Color fill)
        {
            var point = shape as IPoint;
            if (point != null)
            {
                PointF p = t.FromMapPoint(point);
                g.DrawEllipse(pen, p.X - 4, p.Y - 4, 8, 8);
                return;
            }
            var parts = ((PartsGeometry)shape).Parts.Select(part => part.Select(t.FromMapPoint).ToArray()).ToList();
            if (shape is Polygon)
            {
                using (var path = new System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Alternate))
                using (var brush = new SolidBrush(fill))
                {
                    foreach (var ring in parts) path.AddPolygon(ring);
                    g.FillPath(brush, path);
                    g.DrawPath(pen, path);
                }
            }
            else
                foreach (var line in parts) g.DrawLines(pen, line);
        }

        private sealed class MapView : Control
        {
            internal MapView() { DoubleBuffered = true; }
        }
    }
}
