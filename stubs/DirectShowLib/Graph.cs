// Stand-in for DirectShow's filter graph manager and capture graph builder (CLSID_FilterGraph,
// CLSID_CaptureGraphBuilder2) as DirectShowLib exposes them.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using DirectShowLib.Engine;

namespace DirectShowLib
{
    public class FilterGraph : IGraphBuilder, IMediaControl, IMediaSeeking, IBasicAudio
    {
        readonly List<FilterBase> filters = new List<FilterBase>();
        FilterState state = FilterState.Stopped;
        readonly Stopwatch runClock = new Stopwatch();
        int volume, balance; double rate = 1.0;

        public IList<FilterBase> Filters { get { return filters; } }
        /// <summary>True when a renderer is in the graph, so sources play in real time.</summary>
        public bool Renders { get { return filters.Any(f => f is IRendererFilter && f.Inputs.Any(i => i.Peer != null)); } }

        public int AddFilter(IBaseFilter pFilter, string pName)
        {
            var f = pFilter as FilterBase; if (f == null) return Hr.E_POINTER;
            if (filters.Contains(f)) return Hr.S_FALSE;
            string name = pName ?? f.FilterName; int k = 1;
            while (filters.Any(x => x.FilterName == name)) name = (pName ?? f.FilterName) + " " + (++k);
            f.JoinFilterGraph(this, name); filters.Add(f); return 0;
        }
        public int RemoveFilter(IBaseFilter pFilter)
        {
            var f = pFilter as FilterBase; if (f == null || !filters.Contains(f)) return Hr.E_FAIL;
            f.Stop(); foreach (var p in f.Pins) p.Disconnect();
            filters.Remove(f); f.Graph = null; return 0;
        }
        public int EnumFilters(out IEnumFilters ppEnum) { ppEnum = new ListEnum<IBaseFilter>(filters.Cast<IBaseFilter>()); return 0; }
        public int FindFilterByName(string pName, out IBaseFilter ppFilter) { ppFilter = filters.FirstOrDefault(f => f.FilterName == pName); return ppFilter == null ? Hr.VFW_E_NOT_FOUND : 0; }
        /// <summary>
        /// The media type is ignored here, while DirectShow's ConnectDirect connects with the given
        /// type.
        /// </summary>
        public int ConnectDirect(IPin ppinOut, IPin ppinIn, AMMediaType pmt) { return ConnectPins(ppinOut as PinBase, ppinIn as PinBase); }
        /// <summary>
        /// Returns success without reconnecting the pin, whereas DirectShow schedules a
        /// reconnection.
        /// </summary>
        public int Reconnect(IPin ppin) { return 0; }
        public int Disconnect(IPin ppin) { return ppin == null ? Hr.E_POINTER : ppin.Disconnect(); }
        /// <summary>
        /// No reference clock is chosen here, unlike DirectShow, which picks a default sync source
        /// for the graph.
        /// </summary>
        public int SetDefaultSyncSource() { return 0; }
        /// <summary>
        /// Only a direct link is tried here, while DirectShow's Connect can insert intermediate
        /// filters to make the connection.
        /// </summary>
        public int Connect(IPin ppinOut, IPin ppinIn) { return ConnectPins(ppinOut as PinBase, ppinIn as PinBase); }

        /// <summary>Links an output pin to an input pin whose filter takes that kind of stream.</summary>
        public static int ConnectPins(PinBase o, PinBase i)
        {
            if (o == null || i == null) return Hr.E_POINTER;
            if (o.Direction != PinDirection.Output || i.Direction != PinDirection.Input) return Hr.E_FAIL;
            if (o.Peer != null || i.Peer != null) return Hr.VFW_E_ALREADY_CONNECTED;
            if (!i.Owner.AcceptsInput(i, o)) return Hr.VFW_E_NO_ACCEPTABLE_TYPES;
            o.Peer = i; i.Peer = o;
            i.Owner.OnConnected(i); o.Owner.OnConnected(o);
            return 0;
        }

        /// <summary>Connects an output pin to a free renderer of its kind, adding one if the graph has none.</summary>
        public int Render(IPin ppinOut)
        {
            var o = ppinOut as PinBase; if (o == null) return Hr.E_POINTER;
            bool video = o.IsVideo;
            foreach (var f in filters.Where(f => f is IRendererFilter))
                foreach (var i in f.Inputs.Where(x => x.Peer == null))
                    if ((i.Major == MediaType.Video) == video && ConnectPins(o, i) == 0) return 0;
            FilterBase r = video ? (FilterBase)new VideoRenderer() : new DSoundRender();
            AddFilter(r, video ? "Video Renderer" : "Default DirectSound Device");
            return ConnectPins(o, r.Inputs.First()) == 0 ? 0 : Hr.VFW_E_CANNOT_RENDER;
        }
        /// <summary>
        /// The playlist argument is ignored, the source is always an AsyncReader, and failed pin
        /// renders still give success.
        /// </summary>
        public int RenderFile(string f, string p) { IBaseFilter s; int hr = AddSourceFilter(f, f, out s); if (hr < 0) return hr; foreach (var o in ((FilterBase)s).Outputs.ToList()) Render(o); return 0; }
        public int AddSourceFilter(string file, string name, out IBaseFilter ppFilter)
        {
            var r = new AsyncReader(); ppFilter = null;
            int hr = r.Load(file, null); if (hr < 0) return hr;
            AddFilter(r, name); ppFilter = r; return 0;
        }
        public int Abort() { return 0; }

        ISeekableSource Seekable { get { return filters.OfType<ISeekableSource>().FirstOrDefault(); } }

        public int Run()
        {
            if (state == FilterState.Stopped) runClock.Reset();
            state = FilterState.Running; runClock.Start();
            // A filter that fails to start (a file writer whose output can't be opened) stops the graph.
            foreach (var f in filters.Where(f => !(f is ISeekableSource) && !(f is ILiveSource)).Concat(filters.Where(f => f is ISeekableSource || f is ILiveSource)).ToList())
            { int hr = f.Run(0); if (hr < 0) { Stop(); return hr; } }
            return 0;
        }
        public int Pause()
        {
            state = FilterState.Paused; runClock.Stop();
            foreach (var f in filters.ToList()) { int hr = f.Pause(); if (hr < 0) { Stop(); return hr; } }
            return 0;
        }
        public int Stop()
        {
            state = FilterState.Stopped; runClock.Stop();
            foreach (var f in filters.Where(f => f is ISeekableSource || f is ILiveSource).ToList()) f.Stop();
            foreach (var f in filters.Where(f => !(f is ISeekableSource) && !(f is ILiveSource)).ToList()) f.Stop();
            return 0;
        }
        /// <summary>
        /// Stops at once, while DirectShow pauses the graph so filters can cue data before
        /// stopping.
        /// </summary>
        public int StopWhenReady() { return Stop(); }
        /// <summary>
        /// The timeout is ignored and the state is reported immediately, so no intermediate-state
        /// result is returned.
        /// </summary>
        public int GetState(int msTimeout, out FilterState pfs) { pfs = state; return 0; }

        public int GetDuration(out long d) { var s = Seekable; d = s == null ? 0 : s.Duration; return s == null ? Hr.E_NOTIMPL : 0; }
        public int GetStopPosition(out long p) { return GetDuration(out p); }
        public int GetCurrentPosition(out long p)
        {
            var s = Seekable;
            p = s != null ? s.Position : runClock.Elapsed.Ticks;
            return 0;
        }
        /// <summary>
        /// The stop position and its flags are ignored here, unlike DirectShow, which also sets the
        /// stop point.
        /// </summary>
        public int SetPositions(DsLong cur, AMSeekingSeekingFlags curFlags, DsLong stop, AMSeekingSeekingFlags stopFlags)
        {
            var s = Seekable; if (s == null) return Hr.E_NOTIMPL;
            var kind = curFlags & (AMSeekingSeekingFlags)3;
            if (cur == null || kind == AMSeekingSeekingFlags.NoPositioning) return 0;
            long target = kind == AMSeekingSeekingFlags.RelativePositioning ? s.Position + cur.ToInt64() : cur.ToInt64();
            s.Seek(Math.Max(0, Math.Min(target, s.Duration)));
            return 0;
        }
        public int GetPositions(out long c, out long s) { GetCurrentPosition(out c); return GetDuration(out s); }
        public int SetRate(double dRate) { if (dRate <= 0) return Hr.E_FAIL; rate = dRate; var s = Seekable; if (s != null) s.Rate = dRate; return 0; }
        public int GetRate(out double r) { r = rate; return 0; }

        // Volume and balance belong to the audio renderer; there is no sound output here, so the
        // graph keeps the values within DirectShow's ranges.
        public int put_Volume(int v) { if (v > 0 || v < -10000) return Hr.E_FAIL; volume = v; return 0; }
        public int get_Volume(out int v) { v = volume; return 0; }
        public int put_Balance(int b) { if (b > 10000 || b < -10000) return Hr.E_FAIL; balance = b; return 0; }
        public int get_Balance(out int b) { b = balance; return 0; }
    }

    /// <summary>Capture devices that produce frames in real time.</summary>
    [System.Runtime.InteropServices.Guid("84601525-a4dc-55fc-ad70-b3378424c902")] public interface ILiveSource { }

    public class CaptureGraphBuilder2 : ICaptureGraphBuilder2
    {
        FilterGraph graph;
        public int SetFiltergraph(IGraphBuilder pfg) { graph = pfg as FilterGraph; return 0; }
        public int GetFiltergraph(out IGraphBuilder g) { g = graph; return graph == null ? Hr.E_FAIL : 0; }

        /// <summary>Looks on the filter itself, its pins, then up- or downstream for an object with the interface.</summary>
        public int FindInterface(DsGuid pCategory, DsGuid pType, IBaseFilter pbf, Guid riid, out object ppint)
        {
            ppint = null; var f = pbf as FilterBase; if (f == null) return Hr.E_POINTER;
            Func<object, bool> has = o => o != null && o.GetType().GetInterfaces().Any(t => t.GUID == riid);
            Guid dir = pCategory == null ? Guid.Empty : pCategory.ToGuid();
            if (dir != FindDirection.UpstreamOnly && dir != FindDirection.DownstreamOnly)
            {
                if (has(f)) { ppint = f; return 0; }
                foreach (var p in f.Pins) if (has(p)) { ppint = p; return 0; }
            }
            var seen = new HashSet<FilterBase> { f };
            var queue = new Queue<FilterBase>(); queue.Enqueue(f);
            while (queue.Count > 0)
            {
                var cur = queue.Dequeue();
                var next = dir == FindDirection.UpstreamOnly ? cur.Inputs.Where(i => i.Peer != null).Select(i => i.Peer.Owner)
                         : cur.Outputs.Where(o => o.Peer != null).Select(o => o.Peer.Owner);
                if (dir != FindDirection.UpstreamOnly && dir != FindDirection.DownstreamOnly)
                    next = cur.Pins.Where(p => p.Peer != null).Select(p => p.Peer.Owner);
                foreach (var n in next.ToList())
                {
                    if (!seen.Add(n)) continue;
                    if (has(n)) { ppint = n; return 0; }
                    queue.Enqueue(n);
                }
            }
            return Hr.E_NOINTERFACE;
        }
        /// <summary>
        /// The category, type and compressor arguments are ignored, so no compression filter is
        /// inserted between source and renderer.
        /// </summary>
        public int RenderStream(DsGuid cat, DsGuid type, object pSource, IBaseFilter comp, IBaseFilter rend)
        {
            var src = pSource as FilterBase; if (src == null || graph == null) return Hr.E_POINTER;
            var o = src.Outputs.FirstOrDefault(p => p.Peer == null); if (o == null) return Hr.E_FAIL;
            var r = rend as FilterBase;
            if (r == null) return graph.Render(o);
            return FilterGraph.ConnectPins(o, r.Inputs.FirstOrDefault(i => i.Peer == null));
        }
        /// <summary>
        /// The media type argument is not used to filter pins here, unlike DirectShow.
        /// </summary>
        public int FindPin(object pSource, PinDirection dir, DsGuid cat, DsGuid type, bool unconnected, int idx, out IPin ppPin)
        {
            ppPin = null; var f = pSource as FilterBase; if (f == null) return Hr.E_POINTER;
            ppPin = f.Pins.Where(p => p.Direction == dir && (!unconnected || p.Peer == null) && (cat == null || p.Category == cat.ToGuid())).Skip(idx).FirstOrDefault();
            return ppPin == null ? Hr.VFW_E_NOT_FOUND : 0;
        }
    }
}
