// Stand-in for ArcGIS ArcMap (ESRI.ArcGIS.ArcMapUI): a new MxDocument starts an ArcMap application,
// here a window in this process that lists itself in the AppROT and draws the focus map.
using System;
using System.IO;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;

namespace ESRI.ArcGIS.ArcMapUI
{
    [Guid("577e5e7e-3160-4c1d-a1d6-c455647da760")]
    public interface IMxApplication { }

    [Guid("959e0d19-d552-449a-90ac-a03ca217aa35")]
    public interface IMxDocument
    {
        IMap FocusMap { get; }
        /// <summary>The search tolerance (3 pixels) in map units.</summary>
        double SearchTolerance { get; }
    }

    public class MxDocument : IMxDocument, IDocument
    {
        private const int SearchTolerancePixels = 3;
        private readonly MxApplication application;

        /// <summary>Starts a new ArcMap application with this (empty) document.</summary>
        public MxDocument()
        {
            Map = new Map();
            Title = "Untitled";
            application = new MxApplication(this);
        }

        internal Map Map { get; private set; }
        public IMap FocusMap { get { return Map; } }
        public IApplication Parent { get { return application; } }
        public string Title { get; private set; }

        public double SearchTolerance
        {
            get
            {
                var t = Map.Transformation;
                return SearchTolerancePixels * (t.ToMapPoint(1, 0).X - t.ToMapPoint(0, 0).X);
            }
        }

        internal void Load(string path)
        {
            Map = MapDocumentFile.Read(path);
            Title = Path.GetFileName(path);
        }
    }

    public class MxApplication : IApplication, IMxApplication, IWindowPosition
    {
        private readonly MxDocument document;
        private readonly Templates templates = new Templates();
        private readonly MxWindow window;

        internal MxApplication(MxDocument document)
        {
            this.document = document;
            window = new MxWindow();
            window.ShowMap(document);
            window.FormClosed += delegate { lock (AppROTClass.Running) AppROTClass.Running.Remove(this); };
            lock (AppROTClass.Running) AppROTClass.Running.Add(this);
        }

        public IDocument Document { get { return document; } }
        public ITemplates Templates { get { return templates; } }

        public bool Visible
        {
            get { return window.Visible; }
            set { if (value) window.Show(); else window.Hide(); }
        }

        /// <summary>Opens a map document in place of the current one; an unreadable file throws.</summary>
        public void OpenDocument(string path)
        {
            document.Load(path);
            templates.Paths.Clear();
            templates.Paths.Add(path);
            window.ShowMap(document);
        }

        public esriWindowState State
        {
            get
            {
                switch (window.WindowState)
                {
                    case System.Windows.Forms.FormWindowState.Minimized: return esriWindowState.esriWSMinimize;
                    case System.Windows.Forms.FormWindowState.Maximized: return esriWindowState.esriWSMaximize;
                    default: return esriWindowState.esriWSNormal;
                }
            }
            set
            {
                var state = value == esriWindowState.esriWSMinimize ? System.Windows.Forms.FormWindowState.Minimized
                    : value == esriWindowState.esriWSMaximize ? System.Windows.Forms.FormWindowState.Maximized
                    : System.Windows.Forms.FormWindowState.Normal;
                window.WindowState = state;
                // The window manager carries the change out after this returns; a change made at once after it
                // (minimise, then restore) would start from the old state and be lost: wait for it, a second at most.
                for (int i = 0; i < 100 && window.WindowState != state; i++) { System.Windows.Forms.Application.DoEvents(); System.Threading.Thread.Sleep(10); }
            }
        }
    }
}
