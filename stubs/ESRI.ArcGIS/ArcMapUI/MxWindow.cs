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
    /// <summary>
    /// The window holds only a map view and a status bar here. ArcMap's main window also has
    /// toolbars, a table of contents and a layout view, and none of these exist in this stub.
    /// </summary>
    internal sealed class MxWindow : Form
    {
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
            MapPainter.Paint(e.Graphics, map);
        }

        private sealed class MapView : Control
        {
            internal MapView() { DoubleBuffered = true; }
        }
    }
}
