// Stand-in for ArcGIS map drawing: the feature layers of a map at its extent, one colour a layer,
// selected features in cyan. Used by the ArcMap window and the map control.
using System.Drawing;
using System.Linq;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    internal static class MapPainter
    {
        private static readonly Color[] Palette = { Color.SaddleBrown, Color.SteelBlue, Color.OliveDrab, Color.DarkOrchid, Color.Gray };

        internal static void Paint(Graphics g, Map map)
        {
            var t = map.Transformation;
            int index = 0;
            // Layers draw in table order, so the first layer lies beneath the rest. Each layer
            // gets a palette colour, whereas ArcGIS draws the first layer on top and uses each
            // layer's renderer.
            foreach (FeatureLayer layer in map.AllLayers(true).OfType<FeatureLayer>())
            {
                Color colour = Palette[index++ % Palette.Length];
                if (!layer.Visible) continue;
                var selected = layer.Selected.ToList();
                foreach (var feature in layer.Data.Features)
                {
                    bool isSelected = selected.Contains(feature);
                    using (var pen = new Pen(isSelected ? Color.Cyan : colour, isSelected ? 3 : 1.5f))
                        Draw(g, t, feature.Shape, pen, Color.FromArgb(60, colour));
                }
            }
        }

        private static void Draw(Graphics g, DisplayTransformation t, IGeometry shape, Pen pen, Color fill)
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
    }
}
