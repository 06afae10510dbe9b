// Stand-in for ArcGIS ESRI.ArcGIS.Carto: maps, layers, feature selection and map documents.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    /// <summary>
    /// Only two selection methods exist in this stub. ArcGIS also offers subtract, and, and xor
    /// results.
    /// </summary>
    public enum esriSelectionResultEnum
    {
        esriSelectionResultNew,
        esriSelectionResultAdd
    }

    /// <summary>
    /// These phases are numbered 0 and 1 here, whereas ArcGIS gives its draw phases distinct
    /// bit-flag values.
    /// </summary>
    public enum esriViewDrawPhase
    {
        esriViewGeography,
        esriViewGeoSelection
    }

    [Guid("06220c65-66c5-4668-82d3-f65fc1b47ad6")]
    public interface ILayer
    {
        string Name { get; set; }
        bool Visible { get; set; }
    }

    [Guid("f1eedf79-9ffc-4f48-8774-2685d3d5c50c")]
    public interface IFeatureLayer : ILayer
    {
        bool Selectable { get; set; }
        IFeatureClass FeatureClass { get; }
    }

    [Guid("605e13bb-7421-4826-96d7-d925ba3ec622")]
    public interface IFeatureSelection
    {
        void SelectFeatures(IQueryFilter filter, esriSelectionResultEnum method, bool justOne);
        ISelectionSet SelectionSet { get; }
    }

    [Guid("f2a25407-997a-4a76-8c89-9387ca7564ce")]
    public interface IEnumLayer
    {
        void Reset();
        ILayer Next();
    }

    [Guid("019cf0d7-7a73-43f6-b094-e630d374aa72")]
    public interface ISelection { }

    [Guid("ffb982c7-655d-405f-a80d-8a4060aa672a")]
    public interface IMap
    {
        int LayerCount { get; }
        /// <summary>The layers implementing the interface whose GUID is uid.Value (all when uid is null),
        /// with those inside group layers when recursive.</summary>
        IEnumLayer Layers(UID uid, bool recursive);
        /// <summary>The selected features of every feature layer, in layer order; also an IEnumFeature.</summary>
        ISelection FeatureSelection { get; }
        void ClearSelection();
        int SelectionCount { get; }
        double MapScale { get; set; }
    }

    [Guid("a704ae61-7c27-4f98-a7d0-edabab445054")]
    public interface IActiveView
    {
        IMap FocusMap { get; }
        IScreenDisplay ScreenDisplay { get; }
        void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope);
        IEnvelope Extent { get; set; }
        void Refresh();
        /// <summary>Empties the view: removes its layers.</summary>
        void Clear();
        /// <summary>Detaches the view from its window, which then draws nothing of it.</summary>
        void Deactivate();
    }

    [Guid("4d5ef5e5-ac0a-4ad3-aff2-7ca2f8c9f954")]
    public interface IMapDocument
    {
        void Open(string sDocument, string password);
        IActiveView ActiveView { get; }
        void Close();
    }

    public class GroupLayer : ILayer
    {
        internal readonly List<ILayer> Layers = new List<ILayer>();
        public string Name { get; set; }
        public bool Visible { get; set; } = true;
    }

    public class FeatureLayer : IFeatureLayer, IFeatureSelection
    {
        internal readonly FeatureTable Data = new FeatureTable();
        private SelectionSet selection;

        public FeatureLayer() { ClearSelection(); }

        public string Name { get; set; }
        public bool Visible { get; set; } = true;
        public bool Selectable { get; set; } = true;
        public ISelectionSet SelectionSet { get { return selection; } }
        public IFeatureClass FeatureClass { get { return Data; } }
        internal IEnumerable<Feature> Selected { get { return selection.Features; } }

        public void SelectFeatures(IQueryFilter filter, esriSelectionResultEnum method, bool justOne)
        {
            // Only the where clause of the filter is used. The stub ignores the geometry of a
            // spatial filter, which ArcGIS applies when selecting.
            var found = Data.Search(filter == null ? null : filter.WhereClause);
            Select(justOne ? found.Take(1) : found, method == esriSelectionResultEnum.esriSelectionResultAdd);
        }

        /// <summary>Replaces the selection, or adds to it (in table order).</summary>
        internal void Select(IEnumerable<Feature> features, bool add)
        {
            var chosen = new HashSet<Feature>(features);
            if (add) chosen.UnionWith(selection.Features);
            selection = new SelectionSet(Data, Data.Features.Where(chosen.Contains));
        }

        internal void ClearSelection() { selection = new SelectionSet(Data, new Feature[0]); }
    }

    internal sealed class LayerEnum : IEnumLayer
    {
        private readonly List<ILayer> layers;
        private int next;
        internal LayerEnum(IEnumerable<ILayer> layers) { this.layers = layers.ToList(); }
        public void Reset() { next = 0; }
        public ILayer Next() { return next < layers.Count ? layers[next++] : null; }
    }

    internal sealed class MapSelection : ISelection, IEnumFeature
    {
        private readonly List<Feature> features;
        private int next;
        internal MapSelection(IEnumerable<Feature> features) { this.features = features.ToList(); }
        public void Reset() { next = 0; }
        public IFeature Next() { return next < features.Count ? features[next++] : null; }
    }

    public class Map : IMap, IActiveView
    {
        internal readonly List<ILayer> TopLayers = new List<ILayer>();
        private readonly ScreenDisplay display = new ScreenDisplay();

        /// <summary>Raised by Refresh and PartialRefresh, for the window that shows the map.</summary>
        internal event EventHandler Invalidated;

        internal DisplayTransformation Transformation { get { return (DisplayTransformation)display.DisplayTransformation; } }
        public int LayerCount { get { return TopLayers.Count; } }
        public IMap FocusMap { get { return this; } }
        /// <summary>False once deactivated.</summary>
        internal bool Active { get; private set; } = true;
        public IScreenDisplay ScreenDisplay { get { return display; } }
        public IEnvelope Extent { get { return Transformation.VisibleBounds; } set { Transformation.VisibleBounds = value; } }
        public double MapScale { get { return Transformation.ScaleRatio; } set { Transformation.ScaleRatio = value; } }

        internal IEnumerable<ILayer> AllLayers(bool recursive)
        {
            foreach (ILayer layer in TopLayers)
            {
                yield return layer;
                if (recursive && layer is GroupLayer)
                    foreach (ILayer inner in Within((GroupLayer)layer)) yield return inner;
            }
        }

        private static IEnumerable<ILayer> Within(GroupLayer group)
        {
            foreach (ILayer layer in group.Layers)
            {
                yield return layer;
                if (layer is GroupLayer)
                    foreach (ILayer inner in Within((GroupLayer)layer)) yield return inner;
            }
        }

        public IEnumLayer Layers(UID uid, bool recursive)
        {
            var layers = AllLayers(recursive);
            if (uid != null && uid.Value != null)
            {
                // Layers match only the GUID attributes on this stub's interfaces. A UID holding
                // ArcGIS's own interface ID therefore finds no layer, and a value that is not a
                // GUID string throws.
                Guid id = new Guid(uid.Value.ToString());
                layers = layers.Where(l => l.GetType().GetInterfaces().Any(i => i.GUID == id));
            }
            return new LayerEnum(layers);
        }

        /// <summary>The envelope around the given features (default: all); null when there are none.</summary>
        internal IEnvelope FullExtent(IEnumerable<Feature> features = null)
        {
            var envelopes = (features ?? AllLayers(true).OfType<FeatureLayer>().SelectMany(l => l.Data.Features))
                               .Select(f => f.Shape.Envelope).ToList();
            if (envelopes.Count == 0) return null;
            return new Envelope(envelopes.Min(e => e.XMin), envelopes.Min(e => e.YMin),
                                envelopes.Max(e => e.XMax), envelopes.Max(e => e.YMax));
        }

        public ISelection FeatureSelection
        {
            get { return new MapSelection(AllLayers(true).OfType<FeatureLayer>().SelectMany(l => l.Selected)); }
        }

        public void ClearSelection()
        {
            foreach (FeatureLayer layer in AllLayers(true).OfType<FeatureLayer>()) layer.ClearSelection();
        }

        public int SelectionCount { get { return AllLayers(true).OfType<FeatureLayer>().Sum(l => l.SelectionSet.Count); } }

        public void Clear()
        {
            TopLayers.Clear();
            Refresh();
        }

        public void Deactivate()
        {
            Active = false;
            Refresh();
        }

        /// <summary>
        /// The phase, data and envelope are ignored, and the whole map is redrawn. ArcGIS redraws
        /// only the given phase within the given envelope.
        /// </summary>
        public void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope) { Refresh(); }

        public void Refresh()
        {
            var handler = Invalidated;
            if (handler != null) handler(this, EventArgs.Empty);
        }
    }

    public class MapDocument : IMapDocument
    {
        private Map map;

        /// <summary>
        /// The password is ignored, and the file must be this stub's XML format rather than an
        /// ArcGIS map document.
        /// </summary>
        public void Open(string sDocument, string password) { map = MapDocumentFile.Read(sDocument); }
        public IActiveView ActiveView { get { return map; } }
        public void Close() { map = null; }
    }
}
