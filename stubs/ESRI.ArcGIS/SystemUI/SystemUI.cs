// Stand-in for ArcGIS ESRI.ArcGIS.SystemUI: the command and tool contracts of toolbar items.
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.SystemUI
{
    [Guid("36b9b0a4-8c1e-4d6f-9b2a-5e7c3d1f0a86")]
    public interface ICommand
    {
        string Name { get; }
        string Caption { get; }
        /// <summary>Hands the command the control it works on (the toolbar's buddy).</summary>
        void OnCreate(object hook);
        void OnClick();
    }

    /// <summary>A command that, as the map's current tool, takes the mouse on the map.
    /// Buttons 1 left, 2 right, 4 middle; shift 1 Shift, 2 Ctrl, 4 Alt.</summary>
    [Guid("7d2e4f6a-1b3c-4e5d-8f9a-0b1c2d3e4f57")]
    public interface ITool
    {
        void OnMouseDown(int button, int shift, int x, int y);
        void OnMouseMove(int button, int shift, int x, int y);
        void OnMouseUp(int button, int shift, int x, int y);
    }
}
