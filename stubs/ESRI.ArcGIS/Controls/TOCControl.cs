// Stand-in for the ArcGIS Engine table-of-contents control (ESRI.ArcGIS.Controls.AxTOCControl): the
// layers of its buddy map control as a tree, a check box each for the layer's visibility.
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;

namespace ESRI.ArcGIS.Controls
{
    public class AxTOCControl : Control, ISupportInitialize
    {
        private readonly TreeView tree = new TreeView { CheckBoxes = true, Dock = DockStyle.Fill };
        private AxMapControl buddy;
        private bool filling;

        public AxTOCControl()
        {
            Controls.Add(tree);
            tree.AfterCheck += LayerChecked;
        }

        public AxHost.State OcxState { get; set; }
        /// <summary>The buddy map's view; null without a buddy.</summary>
        public IActiveView ActiveView { get { return buddy == null ? null : buddy.ActiveView; } }

        public void BeginInit() { }

        public void EndInit()
        {
            buddy = AxToolbarControl.FindBuddy(this, OcxState);
            if (buddy != null) buddy.OnMapReplaced += delegate { Update(); };
            Update();
        }

        /// <summary>Lists the layers of the buddy's map again (none while its view is deactivated).</summary>
        public new void Update()
        {
            filling = true;
            tree.Nodes.Clear();
            if (buddy != null && buddy.FocusMap.Active)
                foreach (ILayer layer in buddy.FocusMap.TopLayers) Add(tree.Nodes, layer);
            tree.ExpandAll();
            filling = false;
        }

        private static void Add(TreeNodeCollection nodes, ILayer layer)
        {
            TreeNode node = nodes.Add(layer.Name);
            node.Tag = layer;
            node.Checked = layer.Visible;
            var group = layer as GroupLayer;
            if (group != null)
                foreach (ILayer inner in group.Layers) Add(node.Nodes, inner);
        }

        private void LayerChecked(object sender, TreeViewEventArgs e)
        {
            if (filling) return;
            ((ILayer)e.Node.Tag).Visible = e.Node.Checked;
            buddy.ActiveView.Refresh();
        }
    }
}
