// Stand-in for DirectShow's streaming core (filter graph, pins, samples), which DirectShowLib wraps.
// Frames are pushed from source filters through connected pins; decoding and encoding are handed
// on to Debian's ffmpeg/ffprobe processes.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

namespace DirectShowLib.Engine
{
    /// <summary>One video frame (bottom-up BGR24, rows padded to 4 bytes, as DirectShow's RGB24) or one block of 16-bit PCM.</summary>
    public class Frame
    {
        public bool Video;
        public byte[] Data;
        public long Time; // 100 ns units
        public StreamFormat Format;
    }

    public class StreamFormat
    {
        public bool Video = true;
        public int Width = 640, Height = 480;
        public double Fps = 25;
        public int Rate = 44100, Channels = 2;
        /// <summary>Bytes a row of a 24-bit frame takes: padded to a multiple of 4, as in a DIB.</summary>
        public int Stride { get { return (Width * 3 + 3) & ~3; } }
        public StreamFormat Clone() { return (StreamFormat)MemberwiseClone(); }

        public AMMediaType ToMediaType()
        {
            var mt = new AMMediaType();
            if (Video)
            {
                var vih = new VideoInfoHeader();
                vih.AvgTimePerFrame = Fps > 0 ? (long)Math.Round(10000000.0 / Fps) : 400000;
                vih.BmiHeader.Size = 40; vih.BmiHeader.Width = Width; vih.BmiHeader.Height = Height;
                vih.BmiHeader.Planes = 1; vih.BmiHeader.BitCount = 24; vih.BmiHeader.ImageSize = Stride * Height;
                vih.BitRate = (int)Math.Min(int.MaxValue, vih.BmiHeader.ImageSize * 8.0 * Fps);
                mt.majorType = MediaType.Video; mt.subType = MediaSubType.RGB24; mt.formatType = FormatType.VideoInfo;
                mt.fixedSizeSamples = true; mt.sampleSize = vih.BmiHeader.ImageSize;
                mt.formatSize = Marshal.SizeOf(typeof(VideoInfoHeader));
                mt.formatPtr = Marshal.AllocCoTaskMem(mt.formatSize);
                Marshal.StructureToPtr(vih, mt.formatPtr, false);
            }
            else
            {
                var w = new WaveFormatEx { wFormatTag = 1, nChannels = (short)Channels, nSamplesPerSec = Rate, wBitsPerSample = 16 };
                w.nBlockAlign = (short)(Channels * 2); w.nAvgBytesPerSec = Rate * w.nBlockAlign;
                mt.majorType = MediaType.Audio; mt.subType = MediaSubType.PCM; mt.formatType = FormatType.WaveEx;
                mt.fixedSizeSamples = true; mt.sampleSize = w.nBlockAlign;
                mt.formatSize = Marshal.SizeOf(typeof(WaveFormatEx));
                mt.formatPtr = Marshal.AllocCoTaskMem(mt.formatSize);
                Marshal.StructureToPtr(w, mt.formatPtr, false);
            }
            return mt;
        }
        public static void CopyInto(AMMediaType src, AMMediaType dst)
        {
            if (dst == null) return;
            dst.majorType = src.majorType; dst.subType = src.subType; dst.formatType = src.formatType;
            dst.fixedSizeSamples = src.fixedSizeSamples; dst.sampleSize = src.sampleSize;
            dst.formatSize = src.formatSize; dst.formatPtr = src.formatPtr;
        }
    }

    public class PinBase : IPin
    {
        public readonly FilterBase Owner;
        public readonly string Name;
        public readonly PinDirection Direction;
        /// <summary>Major type this pin takes or gives; Guid.Empty takes any.</summary>
        public Guid Major;
        public Guid Category;
        public PinBase Peer;
        public bool GotEOS;

        public PinBase(FilterBase owner, string name, PinDirection dir, Guid major)
        { Owner = owner; Name = name; Direction = dir; Major = major; }

        public StreamFormat Format
        {
            get
            {
                if (Direction == PinDirection.Input) return Peer == null ? null : Peer.Format;
                return Owner.GetOutputFormat(this);
            }
        }
        public bool IsVideo { get { var f = Format; if (f != null) return f.Video; return Major == MediaType.Video; } }

        public void Deliver(Frame f) { var p = Peer; if (p != null) p.Owner.ReceiveFrame(p, f); }
        public void DeliverEndOfStream() { var p = Peer; if (p != null) p.Owner.ReceiveEndOfStream(p); }

        /// <summary>
        /// DirectShow's Connect honours a partial media type in pmt. This stub ignores pmt and
        /// leaves the choice to FilterGraph.ConnectPins, which receives null for any receiving pin
        /// that is not a PinBase.
        /// </summary>
        public int Connect(IPin pReceivePin, AMMediaType pmt) { return FilterGraph.ConnectPins(this, pReceivePin as PinBase); }
        /// <summary>
        /// In DirectShow an output pin calls this on the input pin while connecting, and a real
        /// input pin accepts it. Here it always fails with E_NOTIMPL.
        /// </summary>
        public int ReceiveConnection(IPin pReceivePin, AMMediaType pmt) { return Hr.E_NOTIMPL; }
        /// <summary>
        /// DirectShow's IPin::Disconnect breaks only the pin it is called on and fails with
        /// VFW_E_NOT_STOPPED while the filter is active. This one has no state check; it also
        /// clears the peer's link when the peer points back, and calls OnDisconnected on both
        /// owners.
        /// </summary>
        public int Disconnect()
        {
            var p = Peer; if (p == null) return Hr.S_FALSE;
            Peer = null; if (p.Peer == this) { p.Peer = null; p.Owner.OnDisconnected(p); }
            Owner.OnDisconnected(this); return 0;
        }
        public int ConnectedTo(out IPin ppPin) { ppPin = Peer; return Peer == null ? Hr.VFW_E_NOT_CONNECTED : 0; }
        public int ConnectionMediaType(AMMediaType pmt)
        {
            if (Peer == null) return Hr.VFW_E_NOT_CONNECTED;
            var f = Format; if (f == null) return Hr.E_FAIL;
            StreamFormat.CopyInto(f.ToMediaType(), pmt); return 0;
        }
        public int QueryPinInfo(out PinInfo pInfo) { pInfo = new PinInfo { filter = Owner, dir = Direction, name = Name }; return 0; }
        public int QueryDirection(out PinDirection pPinDir) { pPinDir = Direction; return 0; }
        public int QueryId(out string Id) { Id = Name; return 0; }
        /// <summary>
        /// Only the major type is checked, and a null pmt or a pin whose Major is Guid.Empty
        /// accepts anything. DirectShow's base-class pins instead judge the whole type through
        /// CheckMediaType; S_FALSE means refused.
        /// </summary>
        public int QueryAccept(AMMediaType pmt) { return pmt == null || Major == Guid.Empty || pmt.majorType == Major ? 0 : Hr.S_FALSE; }
        public int EnumMediaTypes(out IEnumMediaTypes ppEnum)
        {
            var list = new List<AMMediaType>();
            if (Direction == PinDirection.Output && Format != null) list.Add(Format.ToMediaType());
            else if (Major != Guid.Empty) list.Add(new AMMediaType { majorType = Major });
            ppEnum = new ListEnum<AMMediaType>(list); return 0;
        }
        public int EndOfStream() { Owner.ReceiveEndOfStream(this); return 0; }
    }

    public static class Hr
    {
        public const int S_OK = 0, S_FALSE = 1;
        public const int E_FAIL = unchecked((int)0x80004005), E_NOTIMPL = unchecked((int)0x80004001), E_POINTER = unchecked((int)0x80004003);
        public const int E_NOINTERFACE = unchecked((int)0x80004002);
        public const int VFW_E_NOT_CONNECTED = unchecked((int)0x80040209), VFW_E_ALREADY_CONNECTED = unchecked((int)0x80040204);
        public const int VFW_E_NO_ACCEPTABLE_TYPES = unchecked((int)0x80040207), VFW_E_CANNOT_RENDER = unchecked((int)0x80040218);
        public const int VFW_E_NOT_FOUND = unchecked((int)0x80040216);
    }

    public class ListEnum<T> : IEnumPins, IEnumFilters, IEnumMediaTypes
    {
        readonly List<T> items; int pos;
        public ListEnum(IEnumerable<T> items) { this.items = items.ToList(); }
        int NextT(int c, Array arr, IntPtr fetched)
        {
            int n = 0;
            while (n < c && pos < items.Count) arr.SetValue(items[pos++], n++);
            if (fetched != IntPtr.Zero) Marshal.WriteInt32(fetched, n);
            return n == c ? 0 : 1;
        }
        public int Next(int cPins, IPin[] ppPins, IntPtr pcFetched) { return NextT(cPins, ppPins, pcFetched); }
        public int Next(int cFilters, IBaseFilter[] ppFilter, IntPtr pcFetched) { return NextT(cFilters, ppFilter, pcFetched); }
        public int Next(int c, AMMediaType[] a, IntPtr f) { return NextT(c, a, f); }
        public int Skip(int c) { pos += c; return pos <= items.Count ? 0 : 1; }
        public int Reset() { pos = 0; return 0; }
    }

    /// <summary>A filter: pins, state and the frame path. By default a filter passes frames on unchanged.</summary>
    public class FilterBase : IBaseFilter, ISpecifyPropertyPages
    {
        public readonly List<PinBase> Pins = new List<PinBase>();
        public FilterGraph Graph;
        public string FilterName;
        public FilterState State = FilterState.Stopped;
        protected readonly object Sync = new object();

        public FilterBase(string name) { FilterName = name; }

        protected PinBase AddPin(string name, PinDirection dir, Guid major) { var p = new PinBase(this, name, dir, major); Pins.Add(p); return p; }
        public IEnumerable<PinBase> Inputs { get { return Pins.Where(p => p.Direction == PinDirection.Input); } }
        public IEnumerable<PinBase> Outputs { get { return Pins.Where(p => p.Direction == PinDirection.Output); } }

        public virtual StreamFormat GetOutputFormat(PinBase output)
        {
            foreach (var i in Inputs)
                if (i.Peer != null) { var f = i.Format; if (f != null && (output.Major == Guid.Empty || (output.Major == MediaType.Video) == f.Video)) return f; }
            return null;
        }
        public virtual void ReceiveFrame(PinBase input, Frame f)
        {
            foreach (var o in Outputs) if (o.Peer != null && (o.Major == Guid.Empty || (o.Major == MediaType.Video) == f.Video)) o.Deliver(f);
        }
        public virtual void ReceiveEndOfStream(PinBase input)
        {
            input.GotEOS = true;
            if (Inputs.Where(i => i.Peer != null).All(i => i.GotEOS))
                foreach (var o in Outputs) o.DeliverEndOfStream();
        }
        public virtual bool AcceptsInput(PinBase input, PinBase from) { return input.Major == Guid.Empty || from.Major == Guid.Empty || input.Major == (from.IsVideo ? MediaType.Video : MediaType.Audio); }
        public virtual void OnConnected(PinBase pin) { }
        public virtual void OnDisconnected(PinBase pin) { }
        public virtual void OnRun() { }
        public virtual void OnPause() { }
        public virtual void OnStop() { }
        /// <summary>Called as the filter leaves Stopped; a failure HRESULT keeps it stopped.</summary>
        public virtual int OnStarting() { return 0; }

        public int GetClassID(out Guid pClassID) { pClassID = GetType().GUID; return 0; }
        public int Stop() { foreach (var p in Pins) p.GotEOS = false; State = FilterState.Stopped; OnStop(); return 0; }
        public int Pause() { var was = State; if (was == FilterState.Stopped) { int hr = OnStarting(); if (hr < 0) return hr; } State = FilterState.Paused; if (was == FilterState.Stopped) foreach (var p in Pins) p.GotEOS = false; OnPause(); return 0; }
        /// <summary>
        /// tStart is ignored. DirectShow adds it to sample times to get stream time, whereas here
        /// StreamPump paces frames from its own stopwatch.
        /// </summary>
        public int Run(long tStart) { if (State == FilterState.Stopped) { int hr = OnStarting(); if (hr < 0) return hr; } State = FilterState.Running; OnRun(); return 0; }
        /// <summary>
        /// The timeout is ignored, and S_OK is always returned because State is set synchronously
        /// by Stop, Pause and Run. DirectShow can instead return VFW_S_STATE_INTERMEDIATE while a
        /// filter is still cueing.
        /// </summary>
        public int GetState(int ms, out FilterState s) { s = State; return 0; }
        public int EnumPins(out IEnumPins ppEnum) { ppEnum = new ListEnum<IPin>(Pins.Cast<IPin>()); return 0; }
        public int FindPin(string Id, out IPin ppPin) { ppPin = Pins.FirstOrDefault(p => p.Name == Id); return ppPin == null ? Hr.VFW_E_NOT_FOUND : 0; }
        public int QueryFilterInfo(out FilterInfo pInfo) { pInfo = new FilterInfo { achName = FilterName, pGraph = Graph }; return 0; }
        public int JoinFilterGraph(IFilterGraph pGraph, string pName) { Graph = pGraph as FilterGraph; if (pName != null) FilterName = pName; return 0; }
        public int QueryVendorInfo(out string v) { v = null; return Hr.E_NOTIMPL; }
        /// <summary>The settings page of a filter is the filter object itself (see PropertyFrame).</summary>
        public int GetPages(out DsCAUUID pPages)
        {
            pPages = new DsCAUUID { cElems = 1, pElems = Marshal.AllocCoTaskMem(16) };
            Marshal.Copy(GetType().GUID.ToByteArray(), 0, pPages.pElems, 16); return 0;
        }
        public override string ToString() { return FilterName; }

        /// <summary>Walks upstream from an input pin and returns every filter on the way.</summary>
        public static IEnumerable<FilterBase> Upstream(PinBase input, HashSet<FilterBase> seen = null)
        {
            seen = seen ?? new HashSet<FilterBase>();
            if (input == null || input.Peer == null) yield break;
            var f = input.Peer.Owner;
            if (!seen.Add(f)) yield break;
            yield return f;
            foreach (var i in f.Inputs.ToList()) foreach (var u in Upstream(i, seen)) yield return u;
            var bridge = f as IUpstreamLink; // a bridge source continues in the other graph
            if (bridge != null && bridge.UpstreamInput != null) foreach (var u in Upstream(bridge.UpstreamInput, seen)) yield return u;
        }
    }

    /// <summary>A filter whose upstream continues elsewhere (a graph bridge).</summary>
    [System.Runtime.InteropServices.Guid("69374c27-2493-515a-8bf5-5b408c61417b")] public interface IUpstreamLink { PinBase UpstreamInput { get; } }
    /// <summary>Sources that play a file (seeking, duration, rate).</summary>
    [System.Runtime.InteropServices.Guid("5eee2d84-bd0e-5344-98a9-77bafe5eeb42")] public interface ISeekableSource
    {
        long Duration { get; }
        long Position { get; }
        void Seek(long position);
        double Rate { get; set; }
    }
    /// <summary>Filters that need frames in real time (renderers).</summary>
    [System.Runtime.InteropServices.Guid("cd7f402b-642e-5d84-8ac7-e0c63fd149b8")] public interface IRendererFilter { }
    /// <summary>An encoder names the ffmpeg codec arguments for its stream kind.</summary>
    [System.Runtime.InteropServices.Guid("93dd1f30-d2f9-5bba-b8a8-48df2fec8523")] public interface IEncoderInfo
    {
        bool VideoEncoder { get; }
        string[] CodecArguments();
    }
    /// <summary>A multiplexer names the ffmpeg container format (e.g. "mp4", "avi").</summary>
    [System.Runtime.InteropServices.Guid("4bc0cbc6-9b50-5336-9dd0-bc25f56d5846")] public interface IMuxerInfo { string ContainerFormat { get; } }

    public static class Ffmpeg
    {
        public static string Exe = "ffmpeg", Probe = "ffprobe";
        public static Process Start(string exe, IEnumerable<string> args, bool stdin, bool stdout)
        {
            var psi = new ProcessStartInfo(exe, string.Join(" ", args.Select(Quote)))
            { UseShellExecute = false, RedirectStandardInput = stdin, RedirectStandardOutput = stdout, RedirectStandardError = true, CreateNoWindow = true };
            var p = Process.Start(psi);
            var err = new System.Text.StringBuilder();
            p.ErrorDataReceived += (s, e) => { if (e.Data != null) lock (err) { if (err.Length < 20000) err.AppendLine(e.Data); } };
            p.BeginErrorReadLine();
            return p;
        }
        public static string Quote(string a) { return a.Length > 0 && a.IndexOfAny(new[] { ' ', '"', '\'', ';', '(', ')', '&' }) < 0 ? a : "\"" + a.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\""; }
        public static int Run(IEnumerable<string> args)
        {
            using (var p = Start(Exe, args, false, false)) { p.WaitForExit(); return p.ExitCode; }
        }
        public static bool ReadFully(Stream s, byte[] buf)
        {
            int got = 0;
            while (got < buf.Length) { int n = s.Read(buf, got, buf.Length - got); if (n <= 0) return false; got += n; }
            return true;
        }
    }

    /// <summary>What ffprobe reports about a media file.</summary>
    public class MediaInfo
    {
        public bool HasVideo, HasAudio;
        public int Width, Height, Rate = 44100, Channels = 2;
        public double Fps = 25, Duration;
        public static MediaInfo Probe(string path)
        {
            var args = new[] { "-v", "error", "-show_entries", "stream=codec_type,width,height,avg_frame_rate,r_frame_rate,sample_rate,channels:format=duration", "-of", "flat", path };
            string text;
            using (var p = Ffmpeg.Start(Ffmpeg.Probe, args, false, true)) { text = p.StandardOutput.ReadToEnd(); p.WaitForExit(); if (p.ExitCode != 0) return null; }
            var mi = new MediaInfo();
            var streams = new Dictionary<string, Dictionary<string, string>>();
            foreach (var line in text.Split('\n'))
            {
                int eq = line.IndexOf('='); if (eq < 0) continue;
                string key = line.Substring(0, eq), val = line.Substring(eq + 1).Trim().Trim('"');
                if (key == "format.duration") { double.TryParse(val, NumberStyles.Float, CultureInfo.InvariantCulture, out mi.Duration); continue; }
                var parts = key.Split('.'); if (parts.Length != 4) continue;
                Dictionary<string, string> d; if (!streams.TryGetValue(parts[2], out d)) streams[parts[2]] = d = new Dictionary<string, string>();
                d[parts[3]] = val;
            }
            foreach (var d in streams.Values)
            {
                string t; d.TryGetValue("codec_type", out t);
                if (t == "video" && !mi.HasVideo)
                {
                    mi.HasVideo = true; int.TryParse(d["width"], out mi.Width); int.TryParse(d["height"], out mi.Height);
                    double fps = Rational(d.ContainsKey("avg_frame_rate") ? d["avg_frame_rate"] : null);
                    if (fps <= 0 || fps > 240) fps = Rational(d.ContainsKey("r_frame_rate") ? d["r_frame_rate"] : null);
                    if (fps > 0 && fps <= 240) mi.Fps = fps;
                }
                else if (t == "audio" && !mi.HasAudio) { mi.HasAudio = true; }
            }
            return mi.HasVideo || mi.HasAudio ? mi : null;
        }
        static double Rational(string s)
        {
            if (string.IsNullOrEmpty(s)) return 0;
            var p = s.Split('/'); double a, b = 1;
            if (!double.TryParse(p[0], NumberStyles.Float, CultureInfo.InvariantCulture, out a)) return 0;
            if (p.Length > 1 && (!double.TryParse(p[1], NumberStyles.Float, CultureInfo.InvariantCulture, out b) || b == 0)) return 0;
            return a / b;
        }
    }

    /// <summary>
    /// Reads frames from an ffmpeg process: video as bottom-up BGR24 frames, audio as 16-bit PCM
    /// blocks of a tenth of a second.
    /// </summary>
    public class FrameReader : IDisposable
    {
        Process proc; Stream output; readonly StreamFormat fmt; readonly int size;
        public FrameReader(IEnumerable<string> inputArgs, StreamFormat format)
        {
            fmt = format;
            var args = new List<string> { "-v", "error", "-nostdin" };
            args.AddRange(inputArgs);
            if (fmt.Video) { args.AddRange(new[] { "-an", "-vf", "vflip", "-f", "rawvideo", "-pix_fmt", "bgr24", "-s", fmt.Width + "x" + fmt.Height, "pipe:1" }); size = fmt.Width * fmt.Height * 3; }
            else { args.AddRange(new[] { "-vn", "-f", "s16le", "-ac", fmt.Channels.ToString(), "-ar", fmt.Rate.ToString(), "pipe:1" }); size = fmt.Rate / 10 * fmt.Channels * 2; }
            proc = Ffmpeg.Start(Ffmpeg.Exe, args, false, true);
            output = proc.StandardOutput.BaseStream;
        }
        public byte[] Next()
        {
            var buf = new byte[size];
            if (fmt.Video)
            {
                if (!Ffmpeg.ReadFully(output, buf)) return null;
                if (fmt.Stride == fmt.Width * 3) return buf;
                var padded = new byte[fmt.Stride * fmt.Height];
                for (int y = 0; y < fmt.Height; y++) Buffer.BlockCopy(buf, y * fmt.Width * 3, padded, y * fmt.Stride, fmt.Width * 3);
                return padded;
            }
            int got = 0; while (got < size) { int n = output.Read(buf, got, size - got); if (n <= 0) break; got += n; }
            if (got == 0) return null;
            if (got < size) Array.Resize(ref buf, got);
            return buf;
        }
        public void Dispose()
        {
            try { if (proc != null && !proc.HasExited) proc.Kill(); } catch { }
            try { if (proc != null) proc.Dispose(); } catch { }
            proc = null;
        }
    }

    /// <summary>
    /// Pushes one stream of a source out of a pin on its own thread. Paused: one frame is cued and
    /// the thread waits; Running: frames are paced in real time (times the rate) when the graph
    /// renders, or sent as fast as they come when it does not (transcoding).
    /// </summary>
    public class StreamPump
    {
        readonly FilterBase owner; readonly PinBase pin; readonly Func<long, FrameReader> open; readonly bool live;
        Thread thread; volatile bool stop; public long Position; public double Rate = 1.0;
        readonly object gate = new object(); bool cueDone;
        public long Duration = -1;

        public StreamPump(FilterBase owner, PinBase pin, Func<long, FrameReader> open, bool live)
        { this.owner = owner; this.pin = pin; this.open = open; this.live = live; }

        public bool Alive { get { return thread != null && thread.IsAlive; } }
        public void Start(long from)
        {
            Stop(); stop = false; Position = from; cueDone = false;
            thread = new Thread(Loop) { IsBackground = true, Name = owner.FilterName + " pump" };
            thread.Start();
        }
        public void Stop()
        {
            stop = true; lock (gate) Monitor.PulseAll(gate);
            var t = thread; if (t != null && t != Thread.CurrentThread) t.Join(3000);
            thread = null;
        }
        public void Wake() { lock (gate) Monitor.PulseAll(gate); }

        void Loop()
        {
            var fmt = pin.Format; if (fmt == null) return;
            long start = Position; long frameTicks = fmt.Video ? (long)(10000000.0 / Math.Max(1, fmt.Fps)) : 1000000;
            using (var reader = open(start))
            {
                var clock = Stopwatch.StartNew(); long clockBase = start; long n = 0;
                while (!stop)
                {
                    lock (gate)
                        while (!stop && (owner.State == FilterState.Stopped || (owner.State == FilterState.Paused && cueDone)))
                        { Monitor.Wait(gate, 200); clock.Restart(); clockBase = Position; }
                    if (stop) break;
                    var data = reader.Next();
                    if (data == null)
                    {
                        if (Duration > 0) Position = Duration;
                        pin.DeliverEndOfStream();
                        break;
                    }
                    long t = start + n * frameTicks;
                    n++;
                    bool paced = live || (owner.Graph != null && owner.Graph.Renders);
                    // In DirectShow a source only stamps samples, and the renderer waits on the
                    // graph's reference clock; here the source thread itself sleeps, at most 1000
                    // ms per frame. Example: at 25 fps frameTicks is 400000, so frame 50 has t =
                    // clockBase + 20,000,000. With Rate 2 that frame is due 1000 ms after the
                    // stopwatch restart.
                    if (paced && owner.State == FilterState.Running)
                    {
                        double due = (t - clockBase) / 10000.0 / Math.Max(0.01, Rate);
                        double wait = due - clock.Elapsed.TotalMilliseconds;
                        if (wait > 1) Thread.Sleep((int)Math.Min(wait, 1000));
                    }
                    Position = t;
                    pin.Deliver(new Frame { Video = fmt.Video, Data = data, Time = t, Format = fmt });
                    if (owner.State == FilterState.Paused) cueDone = true;
                }
            }
        }
    }
}
