// Stand-in for the ArcGIS Engine map control (ESRI.ArcGIS.Controls.AxMapControl): shows the focus map
// of a map document (see Carto/MapDocumentFile.cs) and hands the mouse to its current tool.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Controls
{
    /// <summary>
    /// This is a plain Windows Forms control here, whereas ArcGIS's map control is an ActiveX
    /// control hosted through AxHost. BeginInit and EndInit do nothing, and this class never reads
    /// OcxState. LoadMxFile takes only a path, whereas ArcGIS's version also takes an optional map
    /// name or index and a password.
    /// </summary>
    public class AxMapControl : Control, ISupportInitialize
    {
        private Map map;

        public AxMapControl()
        {
            DoubleBuffered = true;
            DocumentFilename = "";
            Replace(new Map());
        }

        public AxHost.State OcxState { get; set; }
        public IMap Map { get { return map; } }
        public IActiveView ActiveView { get { return map; } }
        /// <summary>The map document last loaded; "" before any.</summary>
        public string DocumentFilename { get; private set; }
        public ITool CurrentTool { get; set; }
        /// <summary>A rectangle a tool drags, drawn over the map; empty when none.</summary>
        internal Rectangle Band { get; set; }

        public event EventHandler OnSelectionChanged;
        public event IMapControlEvents2_Ax_OnMapReplacedEventHandler OnMapReplaced;

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Opens a map document in place of the map; an unreadable file throws.</summary>
        public void LoadMxFile(string mxPath)
        {
            Replace(MapDocumentFile.Read(mxPath));
            DocumentFilename = mxPath;
            var handler = OnMapReplaced;
            if (handler != null) handler(this, new IMapControlEvents2_OnMapReplacedEvent(map));
        }

        public void ClearLayers() { map.Clear(); }

        internal Map FocusMap { get { return map; } }

        internal void RaiseSelectionChanged()
        {
            map.Refresh();
            var handler = OnSelectionChanged;
            if (handler != null) handler(this, EventArgs.Empty);
        }

        private void Replace(Map next)
        {
            if (map != null) map.Invalidated -= MapInvalidated;
            IEnvelope extent = next.Extent;
            next.Transformation.SetDeviceFrame(Width, Height);
            next.Extent = extent;
            next.Invalidated += MapInvalidated;
            map = next;
            Invalidate();
        }

        private void MapInvalidated(object sender, EventArgs e) { Invalidate(); }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            map.Transformation.SetDeviceFrame(Width, Height);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (map.Active) MapPainter.Paint(e.Graphics, map);
            if (!Band.IsEmpty)
                using (var pen = new Pen(Color.Black) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dash })
                    e.Graphics.DrawRectangle(pen, Band);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (CurrentTool != null) CurrentTool.OnMouseDown(Button(e.Button), Shift(), e.X, e.Y);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (CurrentTool != null) CurrentTool.OnMouseMove(Button(e.Button), Shift(), e.X, e.Y);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (CurrentTool != null) CurrentTool.OnMouseUp(Button(e.Button), Shift(), e.X, e.Y);
        }

        internal static int Button(MouseButtons buttons)
        {
            return ((buttons & MouseButtons.Left) != 0 ? 1 : 0) | ((buttons & MouseButtons.Right) != 0 ? 2 : 0) | ((buttons & MouseButtons.Middle) != 0 ? 4 : 0);
        }

        internal static int Shift()
        {
            Keys keys = ModifierKeys;
            return ((keys & Keys.Shift) != 0 ? 1 : 0) | ((keys & Keys.Control) != 0 ? 2 : 0) | ((keys & Keys.Alt) != 0 ? 4 : 0);
        }
    }
}
