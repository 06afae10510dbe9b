// Stand-in for the ArcGIS Engine control commands that a toolbar can hold: feature selection on the
// buddy map (select by click or box, zoom to the selection) and the full extent.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Controls
{
    internal abstract class MapCommand : ICommand
    {
        protected AxMapControl MapControl { get; private set; }
        public abstract string Name { get; }
        public abstract string Caption { get; }
        public void OnCreate(object hook) { MapControl = hook as AxMapControl; }
        public abstract void OnClick();

        /// <summary>A new command of the given name; null for a name not known here.</summary>
        internal static ICommand Create(string name)
        {
            // Only these three commands exist here. Any other ArcGIS Engine command name gives
            // null, where the real toolbar can host many more built-in commands.
            switch (name)
            {
                case SelectFeaturesTool.CommandName: return new SelectFeaturesTool();
                case ZoomToSelectedCommand.CommandName: return new ZoomToSelectedCommand();
                case FullExtentCommand.CommandName: return new FullExtentCommand();
                default: return null;
            }
        }
    }

    /// <summary>Selects the features of visible, selectable layers under a click (3 pixels round it) or
    /// inside a dragged box; with Shift they are added to the selection.</summary>
    internal sealed class SelectFeaturesTool : MapCommand, ITool
    {
        internal const string CommandName = "ControlToolsFeatureSelection_SelectFeatures";
        private const int Tolerance = 3;
        private System.Drawing.Point? down;

        public override string Name { get { return CommandName; } }
        public override string Caption { get { return "Select Features"; } }
        public override void OnClick() { if (MapControl != null) MapControl.CurrentTool = this; }

        public void OnMouseDown(int button, int shift, int x, int y)
        {
            if (button == 1) down = new System.Drawing.Point(x, y);
        }

        public void OnMouseMove(int button, int shift, int x, int y)
        {
            if (down == null) return;
            MapControl.Band = Box(down.Value, x, y);
            MapControl.Invalidate();
        }

        public void OnMouseUp(int button, int shift, int x, int y)
        {
            if (down == null) return;
            Rectangle r = Box(down.Value, x, y);
            down = null;
            MapControl.Band = Rectangle.Empty;
            if (r.Width < Tolerance && r.Height < Tolerance) r = new Rectangle(x - Tolerance, y - Tolerance, 2 * Tolerance, 2 * Tolerance);
            Select(MapControl.FocusMap, r, (shift & 1) != 0);
            MapControl.RaiseSelectionChanged();
        }

        internal static void Select(Map map, Rectangle pixels, bool add)
        {
            var t = map.Transformation;
            IPoint a = t.ToMapPoint(pixels.Left, pixels.Bottom), b = t.ToMapPoint(pixels.Right, pixels.Top);
            var box = new Envelope(a.X, a.Y, b.X, b.Y);
            foreach (FeatureLayer layer in map.AllLayers(true).OfType<FeatureLayer>().Where(l => l.Visible && l.Selectable))
                layer.Select(layer.Data.Features.Where(f => Relation.Hits(f.Shape, box)), add);
        }

        private static Rectangle Box(System.Drawing.Point from, int x, int y)
        {
            return Rectangle.FromLTRB(Math.Min(from.X, x), Math.Min(from.Y, y), Math.Max(from.X, x), Math.Max(from.Y, y));
        }
    }

    /// <summary>Shows the selected features, with a tenth more room round them.</summary>
    internal sealed class ZoomToSelectedCommand : MapCommand
    {
        internal const string CommandName = "ControlToolsFeatureSelection_ZoomToSelected";
        public override string Name { get { return CommandName; } }
        public override string Caption { get { return "Zoom To Selected Features"; } }

        public override void OnClick()
        {
            if (MapControl == null) return;
            Map map = MapControl.FocusMap;
            IEnvelope extent = map.FullExtent(map.AllLayers(true).OfType<FeatureLayer>().SelectMany(l => l.Selected));
            if (extent == null) return;
            extent.Expand(1.1, 1.1, true);
            map.Extent = extent;
            map.Refresh();
        }
    }

    internal sealed class FullExtentCommand : MapCommand
    {
        internal const string CommandName = "ControlToolsMapNavigation_FullExtent";
        public override string Name { get { return CommandName; } }
        public override string Caption { get { return "Full Extent"; } }

        public override void OnClick()
        {
            if (MapControl == null || MapControl.FocusMap.FullExtent() == null) return;
            MapControl.FocusMap.Extent = MapControl.FocusMap.FullExtent();
            MapControl.FocusMap.Refresh();
        }
    }
}
