// Stand-in for ArcGIS ESRI.ArcGIS.Framework: the desktop application contract and the table of
// running applications (AppROT). The applications run in this process (see ArcMapUI).
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.Framework
{
    public enum esriWindowState
    {
        esriWSNormal,
        esriWSMinimize,
        esriWSMaximize
    }

    [Guid("5575b0b5-e67f-4d5a-81c4-3301e74f7d66")]
    public interface IApplication
    {
        bool Visible { get; set; }
        void OpenDocument(string path);
        /// <summary>The documents and templates loaded, by path.</summary>
        ITemplates Templates { get; }
        IDocument Document { get; }
    }

    [Guid("c8c2731b-3678-4c48-b18f-556692fb7e82")]
    public interface IDocument
    {
        IApplication Parent { get; }
        string Title { get; }
    }

    [Guid("78a1bbf0-9636-4e98-ac08-3f8330af69de")]
    public interface ITemplates
    {
        int Count { get; }
        string this[int index] { get; }
    }

    [Guid("dfc770e5-2e34-41ab-924f-da789594377d")]
    public interface IWindowPosition
    {
        esriWindowState State { get; set; }
    }

    [Guid("a7c27713-5ff8-448e-91bd-0e42e385ee79")]
    public interface IAppROT
    {
        int Count { get; }
        IApplication this[int index] { get; }
    }

    public class Templates : ITemplates
    {
        internal readonly List<string> Paths = new List<string>();
        public int Count { get { return Paths.Count; } }
        public string this[int index] { get { return Paths[index]; } }
    }

    /// <summary>The running applications, each added when it starts and removed when it ends.</summary>
    public class AppROTClass : IAppROT
    {
        internal static readonly List<IApplication> Running = new List<IApplication>();

        public int Count { get { lock (Running) return Running.Count; } }
        public IApplication this[int index] { get { lock (Running) return Running[index]; } }
    }
}
