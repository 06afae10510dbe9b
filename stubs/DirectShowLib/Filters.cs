// Stand-ins for DirectShow's stock filters as DirectShowLib names them (file sources, renderers,
// sample grabber, tees, AVI mux, file writer, ASF writer), the capture devices of this machine
// (ffmpeg's test sources) and DES MediaDet. Decoding and encoding go through ffmpeg.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;
using System.Windows.Forms;
using DirectShowLib.Engine;

namespace DirectShowLib
{
    /// <summary>Plays a media file: one output pin per stream (video first), decoded by ffmpeg.</summary>
    public class AsyncReader : FilterBase, IFileSourceFilter, ISeekableSource
    {
        string file; MediaInfo info; StreamPump vpump, apump; PinBase vpin, apin; double rate = 1.0;
        public AsyncReader() : base("File Source") { }
        public int Load(string pszFileName, AMMediaType pmt)
        {
            info = MediaInfo.Probe(pszFileName); if (info == null) return Hr.VFW_E_NOT_FOUND;
            file = pszFileName; Pins.Clear();
            if (info.HasVideo) { vpin = AddPin("Video", PinDirection.Output, MediaType.Video); vpump = new StreamPump(this, vpin, from => Open(from, true), false) { Duration = Duration }; }
            if (info.HasAudio) { apin = AddPin("Audio", PinDirection.Output, MediaType.Audio); apump = new StreamPump(this, apin, from => Open(from, false), false) { Duration = Duration }; }
            return 0;
        }
        FrameReader Open(long from, bool video)
        {
            var a = new List<string>();
            if (from > 0) a.AddRange(new[] { "-ss", (from / 1e7).ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) });
            a.AddRange(new[] { "-i", file });
            return new FrameReader(a, (video ? vpin : apin).Format);
        }
        public int GetCurFile(out string f, AMMediaType pmt) { f = file; return file == null ? Hr.E_FAIL : 0; }
        public override StreamFormat GetOutputFormat(PinBase output)
        {
            if (info == null) return null;
            return output == vpin ? new StreamFormat { Video = true, Width = info.Width, Height = info.Height, Fps = info.Fps }
                                  : new StreamFormat { Video = false, Rate = info.Rate, Channels = info.Channels };
        }
        public long Duration { get { return info == null ? 0 : (long)(info.Duration * 1e7); } }
        public long Position { get { return vpump != null && vpin.Peer != null ? vpump.Position : apump != null ? apump.Position : 0; } }
        public double Rate { get { return rate; } set { rate = value; if (vpump != null) vpump.Rate = value; if (apump != null) apump.Rate = value; } }
        public void Seek(long position)
        {
            foreach (var p in new[] { vpump, apump }) if (p != null) { if (State != FilterState.Stopped && Connected(p)) p.Start(position); else p.Position = position; }
        }
        bool Connected(StreamPump p) { return p == vpump ? vpin.Peer != null : apin.Peer != null; }
        void StartPumps() { foreach (var p in new[] { vpump, apump }) if (p != null && Connected(p) && !p.Alive) p.Start(p.Position); }
        public override void OnRun() { StartPumps(); if (vpump != null) vpump.Wake(); if (apump != null) apump.Wake(); }
        public override void OnPause() { StartPumps(); }
        public override void OnStop() { foreach (var p in new[] { vpump, apump }) if (p != null) { long pos = p.Position; p.Stop(); p.Position = pos; } }
    }
    public class URLReader : AsyncReader { }
    public class WMAsfReader : AsyncReader { }

    /// <summary>Video renderer: draws each frame into its clipping window (windowless mode).</summary>
    public class VideoMixingRenderer9 : FilterBase, IRendererFilter, IVMRFilterConfig9, IVMRWindowlessControl9, IVMRMixerControl9
    {
        Control window; Rectangle dest; bool letterBox; Bitmap last; readonly object imgLock = new object();
        VMR9ProcAmpControl amp = new VMR9ProcAmpControl { Brightness = 0, Contrast = 1, Hue = 0, Saturation = 1 };
        public VideoMixingRenderer9() : base("Video Mixing Renderer 9") { AddPin("VMR Input0", PinDirection.Input, MediaType.Video); }
        /// <summary>
        /// SetNumberOfStreams accepts any count, but the filter keeps its single input pin, unlike
        /// DirectShow's VMR-9, which creates that many mixer inputs.
        /// </summary>
        public int SetNumberOfStreams(int n) { return 0; }
        /// <summary>
        /// The requested mode is ignored and windowless is always reported, whereas DirectShow's
        /// VMR-9 reports the mode that was set, which is windowed by default.
        /// </summary>
        public int SetRenderingMode(VMR9Mode m) { return 0; }
        public int GetRenderingMode(out VMR9Mode m) { m = VMR9Mode.Windowless; return 0; }
        public int GetNativeVideoSize(out int w, out int h, out int arw, out int arh)
        {
            var f = Inputs.First().Format; w = f == null ? 0 : f.Width; h = f == null ? 0 : f.Height; arw = w; arh = h;
            return f == null ? Hr.VFW_E_NOT_CONNECTED : 0;
        }
        /// <summary>
        /// The source rectangle is ignored here, while DirectShow's VMR-9 crops the video to it
        /// before scaling into the destination.
        /// </summary>
        public int SetVideoPosition(DsRect src, DsRect dst) { dest = dst.ToRectangle(); Repaint(); return 0; }
        public int SetAspectRatioMode(VMR9AspectRatioMode m) { letterBox = m == VMR9AspectRatioMode.LetterBox; Repaint(); return 0; }
        public int SetVideoClippingWindow(IntPtr hwnd) { window = hwnd == IntPtr.Zero ? null : Control.FromHandle(hwnd); return window == null && hwnd != IntPtr.Zero ? Hr.E_FAIL : 0; }
        public int RepaintVideo(IntPtr hwnd, IntPtr hdc) { Repaint(); return 0; }
        public int DisplayModeChanged() { return 0; }
        /// <summary>
        /// GetCurrentImage gives E_NOTIMPL in this stub, unlike DirectShow's VMR-9, which returns a
        /// DIB of the frame being shown.
        /// </summary>
        public int GetCurrentImage(out IntPtr dib) { dib = IntPtr.Zero; return Hr.E_NOTIMPL; }
        public int SetProcAmpControl(int id, ref VMR9ProcAmpControl c)
        {
            if ((c.dwFlags & VMR9ProcAmpControlFlags.Brightness) != 0) amp.Brightness = c.Brightness;
            if ((c.dwFlags & VMR9ProcAmpControlFlags.Contrast) != 0) amp.Contrast = c.Contrast;
            if ((c.dwFlags & VMR9ProcAmpControlFlags.Hue) != 0) amp.Hue = c.Hue;
            if ((c.dwFlags & VMR9ProcAmpControlFlags.Saturation) != 0) amp.Saturation = c.Saturation;
            Repaint(); return 0;
        }
        public int GetProcAmpControl(int id, ref VMR9ProcAmpControl c) { var f = c.dwFlags; c = amp; c.dwFlags = f == 0 ? VMR9ProcAmpControlFlags.Mask : f; return 0; }
        public int GetProcAmpControlRange(int id, ref VMR9ProcAmpControlRange r)
        {
            switch (r.dwProperty)
            {
                case VMR9ProcAmpControlFlags.Brightness: r.MinValue = -100; r.MaxValue = 100; r.DefaultValue = 0; r.StepSize = 1; break;
                case VMR9ProcAmpControlFlags.Contrast: r.MinValue = 0; r.MaxValue = 2; r.DefaultValue = 1; r.StepSize = 0.01f; break;
                case VMR9ProcAmpControlFlags.Hue: r.MinValue = -180; r.MaxValue = 180; r.DefaultValue = 0; r.StepSize = 1; break;
                case VMR9ProcAmpControlFlags.Saturation: r.MinValue = 0; r.MaxValue = 2; r.DefaultValue = 1; r.StepSize = 0.01f; break;
                default: return Hr.E_FAIL;
            }
            return 0;
        }
        public override void ReceiveFrame(PinBase input, Frame f)
        {
            var fmt = f.Format; if (fmt == null || !f.Video) return;
            var bmp = new Bitmap(fmt.Width, fmt.Height, PixelFormat.Format24bppRgb);
            var d = bmp.LockBits(new Rectangle(0, 0, fmt.Width, fmt.Height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
            int row = fmt.Width * 3;
            for (int y = 0; y < fmt.Height; y++) Marshal.Copy(f.Data, (fmt.Height - 1 - y) * fmt.Stride, d.Scan0 + y * d.Stride, row);
            bmp.UnlockBits(d);
            Bitmap old; lock (imgLock) { old = last; last = bmp; }
            if (old != null) old.Dispose();
            Repaint();
        }
        public Bitmap LastFrame { get { lock (imgLock) return last == null ? null : (Bitmap)last.Clone(); } }
        void Repaint()
        {
            var w = window; if (w == null || w.IsDisposed || !w.IsHandleCreated) return;
            try { w.BeginInvoke((MethodInvoker)(() => Draw(w))); } catch { }
        }
        void Draw(Control w)
        {
            lock (imgLock)
            {
                if (last == null || w.IsDisposed) return;
                var r = dest.Width > 0 && dest.Height > 0 ? dest : w.ClientRectangle;
                if (letterBox)
                {
                    double s = Math.Min((double)r.Width / last.Width, (double)r.Height / last.Height);
                    int ww = (int)(last.Width * s), hh = (int)(last.Height * s);
                    r = new Rectangle(r.X + (r.Width - ww) / 2, r.Y + (r.Height - hh) / 2, ww, hh);
                }
                using (var g = w.CreateGraphics())
                using (var ia = new ImageAttributes())
                {
                    float c = amp.Contrast, b = amp.Brightness / 255f, sat = amp.Saturation;
                    float lr = 0.299f * (1 - sat), lg = 0.587f * (1 - sat), lb = 0.114f * (1 - sat);
                    ia.SetColorMatrix(new ColorMatrix(new[] {
                        new[] { c * (lr + sat), c * lr, c * lr, 0, 0 }, new[] { c * lg, c * (lg + sat), c * lg, 0, 0 },
                        new[] { c * lb, c * lb, c * (lb + sat), 0, 0 }, new[] { 0f, 0, 0, 1, 0 }, new[] { b, b, b, 0, 1 } }));
                    g.DrawImage(last, r, 0, 0, last.Width, last.Height, GraphicsUnit.Pixel, ia);
                }
            }
        }
    }
    public class VideoMixingRenderer : VideoMixingRenderer9 { }

    /// <summary>The plain video renderer Render adds when the graph has no other.</summary>
    public class VideoRenderer : FilterBase, IRendererFilter, IVideoWindow
    {
        public VideoRenderer() : base("Video Renderer") { AddPin("Input", PinDirection.Input, MediaType.Video); }
        /// <summary>
        /// Frames are discarded and the IVideoWindow calls below ignore their arguments, so nothing
        /// is shown, unlike DirectShow's video renderer, which draws into its own window.
        /// </summary>
        public override void ReceiveFrame(PinBase input, Frame f) { }
        public int put_Owner(IntPtr o) { return 0; }
        public int put_Visible(int v) { return 0; }
        public int SetWindowPosition(int l, int t, int w, int h) { return 0; }
    }
    /// <summary>Audio renderer; there is no sound device here, so samples are dropped.</summary>
    public class AudioRender : DSoundRender { }
    public class DSoundRender : FilterBase, IRendererFilter, IAMDirectSound
    {
        public DSoundRender() : base("Default DirectSound Device") { AddPin("Audio Input pin (rendered)", PinDirection.Input, MediaType.Audio); }
        public override void ReceiveFrame(PinBase input, Frame f) { }
    }

    class GrabberSample : IMediaSample
    {
        readonly IntPtr p; readonly int n; readonly long t;
        public GrabberSample(IntPtr p, int n, long t) { this.p = p; this.n = n; this.t = t; }
        public int GetPointer(out IntPtr b) { b = p; return 0; }
        public int GetSize() { return n; }
        public int GetTime(out long s, out long e) { s = t; e = t; return 0; }
        public int GetActualDataLength() { return n; }
    }

    /// <summary>Hands each frame to a callback and keeps the last one when asked to buffer.</summary>
    public class SampleGrabber : FilterBase, ISampleGrabber
    {
        ISampleGrabberCB cb; int cbMethod; bool buffer, oneShot; byte[] last; readonly PinBase input;
        public SampleGrabber() : base("SampleGrabber")
        {
            input = AddPin("Input", PinDirection.Input, MediaType.Video);
            AddPin("Output", PinDirection.Output, Guid.Empty);
        }
        public int SetOneShot(bool o) { oneShot = o; return 0; }
        /// <summary>
        /// Only the major type is matched and the subtype and format are ignored, unlike
        /// DirectShow's Sample Grabber, which accepts only connections that match them.
        /// </summary>
        public int SetMediaType(AMMediaType pmt) { if (pmt != null && pmt.majorType != Guid.Empty) input.Major = pmt.majorType; return 0; }
        public int GetConnectedMediaType(AMMediaType pmt) { return input.ConnectionMediaType(pmt); }
        public int SetBufferSamples(bool b) { buffer = b; return 0; }
        /// <summary>
        /// When the caller's buffer is too small, this stub copies as much as fits and succeeds,
        /// where DirectShow's Sample Grabber gives E_OUTOFMEMORY.
        /// </summary>
        public int GetCurrentBuffer(ref int size, IntPtr p)
        {
            var l = last; if (l == null) return Hr.E_FAIL;
            if (p == IntPtr.Zero) { size = l.Length; return 0; }
            Marshal.Copy(l, 0, p, Math.Min(size, l.Length)); return 0;
        }
        public int GetCurrentSample(out IMediaSample s) { s = null; return Hr.E_NOTIMPL; }
        public int SetCallback(ISampleGrabberCB c, int which) { cb = c; cbMethod = which; return 0; }
        public override void ReceiveFrame(PinBase inPin, Frame f)
        {
            var c = cb;
            if (c != null)
            {
                IntPtr p = Marshal.AllocCoTaskMem(f.Data.Length);
                try
                {
                    Marshal.Copy(f.Data, 0, p, f.Data.Length);
                    if (cbMethod == 1) c.BufferCB(f.Time / 1e7, p, f.Data.Length); else c.SampleCB(f.Time / 1e7, new GrabberSample(p, f.Data.Length, f.Time));
                    var copy = new byte[f.Data.Length]; Marshal.Copy(p, copy, 0, copy.Length);
                    f = new Frame { Video = f.Video, Data = copy, Time = f.Time, Format = f.Format };
                }
                catch { }
                finally { Marshal.FreeCoTaskMem(p); }
            }
            if (buffer) last = f.Data;
            // In one-shot mode this stub only stops passing frames downstream once one is
            // buffered, and the callback above still fires for every frame. Without
            // SetBufferSamples(true) it never stops. DirectShow's Sample Grabber halts the graph
            // after the first sample.
            if (oneShot && last != null) return;
            base.ReceiveFrame(inPin, f);
        }
    }

    /// <summary>Infinite pin tee: one input, a new output for every connection.</summary>
    public class InfTee : FilterBase
    {
        public InfTee() : base("Infinite Pin Tee Filter") { AddPin("Input", PinDirection.Input, Guid.Empty); AddPin("Output1", PinDirection.Output, Guid.Empty); }
        public override void OnConnected(PinBase pin)
        {
            if (pin.Direction == PinDirection.Output && Outputs.All(o => o.Peer != null)) AddPin("Output" + (Outputs.Count() + 1), PinDirection.Output, Guid.Empty);
        }
    }
    public class SmartTee : FilterBase
    {
        public SmartTee() : base("Smart Tee")
        {
            AddPin("Input", PinDirection.Input, Guid.Empty);
            AddPin("Capture", PinDirection.Output, Guid.Empty).Category = PinCategory.Capture;
            AddPin("Preview", PinDirection.Output, Guid.Empty).Category = PinCategory.Preview;
        }
    }

    /// <summary>AVI multiplexer: takes any number of streams, one new input per connection.</summary>
    public class AviDest : FilterBase, IMuxerInfo
    {
        public AviDest() : base("AVI Mux") { AddPin("Input 01", PinDirection.Input, Guid.Empty); AddPin("AVI Out", PinDirection.Output, MediaType.Stream); }
        public string ContainerFormat { get { return "avi"; } }
        public override void OnConnected(PinBase pin)
        {
            if (pin.Direction == PinDirection.Input && Inputs.All(i => i.Peer != null))
            { var p = new PinBase(this, "Input " + (Inputs.Count() + 1).ToString("00"), PinDirection.Input, Guid.Empty); Pins.Insert(Inputs.Count(), p); }
        }
        public override StreamFormat GetOutputFormat(PinBase output) { var i = Inputs.FirstOrDefault(x => x.Peer != null); return i == null ? null : i.Format; }
        /// <summary>
        /// Frames pass through unchanged rather than being interleaved into an AVI byte stream as
        /// DirectShow's AVI Mux does. The container is chosen later by FileSinkBase, which reads
        /// ContainerFormat from upstream.
        /// </summary>
        public override void ReceiveFrame(PinBase input, Frame f) { foreach (var o in Outputs) o.Deliver(f); }
    }

    /// <summary>
    /// Writes what reaches it into a file with ffmpeg: the codecs come from the encoder filters
    /// upstream, the container from the multiplexer (or the file name). Video goes to ffmpeg as it
    /// arrives; audio beside video is kept in a side file and joined when the stream ends.
    /// </summary>
    public class FileSinkBase : FilterBase, IFileSinkFilter
    {
        protected string fileName;
        System.Diagnostics.Process proc; Stream pipe; string mainTarget, audioRaw; FileStream audioOut;
        StreamFormat vfmt, afmt; bool wantVideo, wantAudio, begun, finished;
        public FileSinkBase(string name) : base(name) { }
        public int SetFileName(string f, AMMediaType pmt) { fileName = f; return 0; }
        public int GetCurFile(out string f, AMMediaType pmt) { f = fileName; return 0; }
        public string LastError;

        protected virtual string Container
        {
            get
            {
                foreach (var i in Inputs) foreach (var u in Upstream(i)) { var m = u as IMuxerInfo; if (m != null) return m.ContainerFormat; }
                return null;
            }
        }
        string[] CodecArgs(bool video)
        {
            foreach (var i in Inputs) foreach (var u in Upstream(i)) { var e = u as IEncoderInfo; if (e != null && e.VideoEncoder == video) return e.CodecArguments(); }
            var own = this as IEncoderInfo; if (own != null && own.VideoEncoder == video) return own.CodecArguments();
            return ExtraCodecArgs(video);
        }
        protected virtual string[] ExtraCodecArgs(bool video) { return video ? new[] { "-c:v", "rawvideo", "-pix_fmt", "bgr24" } : new[] { "-c:a", "pcm_s16le" }; }
        static bool Kind(PinBase input, bool video)
        {
            foreach (var u in Upstream(input))
                foreach (var o in u.Outputs) if (!u.Inputs.Any() || u is IUpstreamLink) { var f = o.Format; if (f != null && f.Video == video) return true; if (f == null && o.Major == (video ? MediaType.Video : MediaType.Audio)) return true; }
            return false;
        }
        void Begin()
        {
            begun = true; finished = false; proc = null; pipe = null; audioOut = null; vfmt = afmt = null;
            var inputs = Inputs.Where(i => i.Peer != null).ToList();
            wantVideo = inputs.Any(i => Kind(i, true)); wantAudio = inputs.Any(i => Kind(i, false));
            mainTarget = fileName;
            if (wantVideo && wantAudio) { mainTarget = fileName + ".video" + Path.GetExtension(fileName); audioRaw = fileName + ".audio.raw"; }
        }
        List<string> OutArgs(string target)
        {
            var a = new List<string>(); var c = Container; if (c != null) a.AddRange(new[] { "-f", c });
            a.Add(target); return a;
        }
        public override void ReceiveFrame(PinBase input, Frame f)
        {
            lock (Sync)
            {
                if (finished || string.IsNullOrEmpty(fileName) || State == FilterState.Stopped) return;
                if (!begun) Begin();
                try
                {
                    if (f.Video || !wantVideo)
                    {
                        if (proc == null)
                        {
                            var a = new List<string> { "-y", "-v", "error" };
                            if (f.Video) { vfmt = f.Format; a.AddRange(new[] { "-f", "rawvideo", "-pix_fmt", "bgr24", "-s", vfmt.Width + "x" + vfmt.Height, "-r", vfmt.Fps.ToString(System.Globalization.CultureInfo.InvariantCulture), "-i", "pipe:0", "-vf", "vflip" }); a.AddRange(CodecArgs(true)); a.Add("-an"); }
                            else { afmt = f.Format; a.AddRange(new[] { "-f", "s16le", "-ar", afmt.Rate.ToString(), "-ac", afmt.Channels.ToString(), "-i", "pipe:0" }); a.AddRange(CodecArgs(false)); a.Add("-vn"); }
                            a.AddRange(OutArgs(mainTarget));
                            proc = Ffmpeg.Start(Ffmpeg.Exe, a, true, false); pipe = proc.StandardInput.BaseStream;
                        }
                        if (f.Video && (f.Format.Width != vfmt.Width || f.Format.Height != vfmt.Height)) return;
                        if (!f.Video || f.Format.Stride == f.Format.Width * 3) pipe.Write(f.Data, 0, f.Data.Length);
                        else for (int y = 0; y < f.Format.Height; y++) pipe.Write(f.Data, y * f.Format.Stride, f.Format.Width * 3);
                    }
                    else
                    {
                        if (audioOut == null) { afmt = f.Format; audioOut = new FileStream(audioRaw, FileMode.Create); }
                        audioOut.Write(f.Data, 0, f.Data.Length);
                    }
                }
                catch (Exception ex) { LastError = ex.Message; }
            }
        }
        public override void ReceiveEndOfStream(PinBase input)
        {
            input.GotEOS = true;
            if (Inputs.Where(i => i.Peer != null).All(i => i.GotEOS)) Finish();
        }
        public override void OnRun() { lock (Sync) if (!begun) Begin(); }
        public override void OnStop() { Finish(); }
        /// <summary>Opens the output as DirectShow's file writer does on leaving Stopped: a path that can't be created fails.</summary>
        public override int OnStarting()
        {
            if (string.IsNullOrEmpty(fileName)) return 0;
            try { using (new FileStream(fileName, FileMode.Create)) { } return 0; }
            catch (Exception ex) { LastError = ex.Message; return ex.HResult < 0 ? ex.HResult : Hr.E_FAIL; }
        }

        /// <summary>Closes ffmpeg's input, waits for the file, and joins a kept audio stream.</summary>
        public void Finish()
        {
            lock (Sync)
            {
                if (!begun || finished) { begun = false; return; }
                finished = true;
                try { if (pipe != null) pipe.Close(); } catch { }
                if (proc != null) { proc.WaitForExit(120000); proc.Dispose(); }
                if (audioOut != null) audioOut.Close();
                if (wantVideo && wantAudio)
                {
                    bool haveV = File.Exists(mainTarget), haveA = audioOut != null && File.Exists(audioRaw);
                    if (haveV && haveA)
                    {
                        var a = new List<string> { "-y", "-v", "error", "-i", mainTarget, "-f", "s16le", "-ar", afmt.Rate.ToString(), "-ac", afmt.Channels.ToString(), "-i", audioRaw, "-map", "0:v", "-map", "1:a", "-c:v", "copy" };
                        a.AddRange(CodecArgs(false)); a.Add("-shortest"); a.AddRange(OutArgs(fileName));
                        Ffmpeg.Run(a);
                    }
                    else if (haveV) File.Copy(mainTarget, fileName, true);
                    try { File.Delete(mainTarget); } catch { }
                    try { File.Delete(audioRaw); } catch { }
                }
                proc = null; pipe = null; audioOut = null; begun = false;
            }
        }
    }

    public class FileWriter : FileSinkBase
    {
        public FileWriter() : base("File writer") { AddPin("in", PinDirection.Input, Guid.Empty); }
    }

    /// <summary>Windows Media ASF writer: video and audio inputs, codecs from its profile.</summary>
    public class WMAsfWriter : FileSinkBase, WindowsMediaLib.IConfigAsfWriter
    {
        WindowsMediaLib.IWMProfile profile;
        public WMAsfWriter() : base("WM ASF Writer")
        {
            AddPin("Audio Input 01", PinDirection.Input, MediaType.Audio);
            AddPin("Video Input 01", PinDirection.Input, MediaType.Video);
        }
        protected override string Container { get { return "asf"; } }
        protected override string[] ExtraCodecArgs(bool video)
        {
            int bitrate = video ? 1000000 : 128000;
            var p = profile as WindowsMediaLib.StubProfile;
            if (p != null) { var s = p.StreamOf(video); if (s != null && s.Bitrate > 0) bitrate = s.Bitrate; }
            return video ? new[] { "-c:v", "wmv2", "-pix_fmt", "yuv420p", "-b:v", bitrate.ToString() } : new[] { "-c:a", "wmav2", "-b:a", bitrate.ToString() };
        }
        public int ConfigureFilterUsingProfile(WindowsMediaLib.IWMProfile p) { profile = p; return 0; }
        public int GetCurrentProfile(out WindowsMediaLib.IWMProfile p) { p = profile; return profile == null ? Hr.E_FAIL : 0; }
    }

    /// <summary>The capture devices of this machine: a test camera and a test microphone fed by ffmpeg's test sources.</summary>
    public class DsDevice : IDisposable
    {
        public readonly IMoniker Mon; readonly string name, path;
        public DsDevice(IMoniker mon, string name, string path) { Mon = mon; this.name = name; this.path = path; }
        public string Name { get { return name; } }
        public string DevicePath { get { return path; } }
        public Guid ClassID { get { return typeof(DsDevice).GUID; } }
        public static DsDevice[] GetDevicesOfCat(Guid cat)
        {
            // Only these two fixed devices exist, and any other category gives an empty array,
            // whereas DirectShow enumerates the devices and filters installed in that category.
            if (cat == FilterCategory.VideoInputDevice) return new[] { Make("PT Test Camera", "@device:sw:ptstub\\camera", true) };
            if (cat == FilterCategory.AudioInputDevice) return new[] { Make("PT Test Microphone", "@device:sw:ptstub\\microphone", false) };
            return new DsDevice[0];
        }
        static DsDevice Make(string n, string p, bool video) { return new DsDevice(new DeviceMoniker(n, p, video), n, p); }
        public void Dispose() { }
    }

    class DeviceMoniker : IMoniker
    {
        readonly string name, path; readonly bool video;
        public DeviceMoniker(string n, string p, bool v) { name = n; path = p; video = v; }
        public void BindToObject(IBindCtx pbc, IMoniker pmkToLeft, ref Guid riidResult, out object ppvResult)
        { ppvResult = video ? (object)new VideoCaptureDevice(name) : new AudioCaptureDevice(name); }
        public void GetDisplayName(IBindCtx pbc, IMoniker pmkToLeft, out string ppszDisplayName) { ppszDisplayName = path; }
        public void GetClassID(out Guid pClassID) { pClassID = typeof(DeviceMoniker).GUID; }
        public int IsDirty() { return 1; }
        public void Load(IStream pStm) { throw new NotSupportedException(); }
        public void Save(IStream pStm, bool fClearDirty) { throw new NotSupportedException(); }
        public void GetSizeMax(out long pcbSize) { pcbSize = 0; }
        public void BindToStorage(IBindCtx pbc, IMoniker pmkToLeft, ref Guid riid, out object ppvObj) { throw new NotSupportedException(); }
        public void Reduce(IBindCtx pbc, int dwReduceHowFar, ref IMoniker ppmkToLeft, out IMoniker ppmkReduced) { ppmkReduced = this; }
        public void ComposeWith(IMoniker pmkRight, bool fOnlyIfNotGeneric, out IMoniker ppmkComposite) { throw new NotSupportedException(); }
        public void Enum(bool fForward, out IEnumMoniker ppenumMoniker) { ppenumMoniker = null; }
        public int IsEqual(IMoniker pmkOtherMoniker) { var o = pmkOtherMoniker as DeviceMoniker; return o != null && o.path == path ? 0 : 1; }
        public void Hash(out int pdwHash) { pdwHash = path.GetHashCode(); }
        public int IsRunning(IBindCtx pbc, IMoniker pmkToLeft, IMoniker pmkNewlyRunning) { return 1; }
        public void GetTimeOfLastChange(IBindCtx pbc, IMoniker pmkToLeft, out System.Runtime.InteropServices.ComTypes.FILETIME pFileTime) { pFileTime = new System.Runtime.InteropServices.ComTypes.FILETIME(); }
        public void Inverse(out IMoniker ppmk) { throw new NotSupportedException(); }
        public void CommonPrefixWith(IMoniker pmkOther, out IMoniker ppmkPrefix) { throw new NotSupportedException(); }
        public void RelativePathTo(IMoniker pmkOther, out IMoniker ppmkRelPath) { throw new NotSupportedException(); }
        public void ParseDisplayName(IBindCtx pbc, IMoniker pmkToLeft, string pszDisplayName, out int pchEaten, out IMoniker ppmkOut) { throw new NotSupportedException(); }
        public int IsSystemMoniker(out int pdwMksys) { pdwMksys = 0; return 1; }
    }

    /// <summary>Capture pin of the test camera; its formats are RGB24 frame sizes.</summary>
    public class CapturePin : PinBase, IAMStreamConfig
    {
        static readonly Size[] sizes = { new Size(320, 240), new Size(640, 480), new Size(720, 576) };
        readonly VideoCaptureDevice dev;
        public CapturePin(VideoCaptureDevice d) : base(d, "Capture", PinDirection.Output, MediaType.Video) { dev = d; Category = PinCategory.Capture; }
        public int SetFormat(AMMediaType pmt)
        {
            if (pmt == null || pmt.formatPtr == IntPtr.Zero) return Hr.E_POINTER;
            if (Peer != null) return Hr.VFW_E_ALREADY_CONNECTED;
            var vih = new VideoInfoHeader(); Marshal.PtrToStructure(pmt.formatPtr, vih);
            if (vih.BmiHeader.Width <= 0 || vih.BmiHeader.Height <= 0) return Hr.E_FAIL;
            dev.Format.Width = vih.BmiHeader.Width; dev.Format.Height = Math.Abs(vih.BmiHeader.Height);
            if (vih.AvgTimePerFrame > 0) dev.Format.Fps = 1e7 / vih.AvgTimePerFrame;
            return 0;
        }
        public int GetFormat(out AMMediaType pmt) { pmt = dev.Format.ToMediaType(); return 0; }
        public int GetNumberOfCapabilities(out int count, out int size) { count = sizes.Length; size = Marshal.SizeOf(typeof(VideoStreamConfigCaps)); return 0; }
        public int GetStreamCaps(int i, out AMMediaType pmt, IntPtr scc)
        {
            pmt = null; if (i < 0 || i >= sizes.Length) return Hr.S_FALSE;
            pmt = new StreamFormat { Width = sizes[i].Width, Height = sizes[i].Height, Fps = 30 }.ToMediaType();
            if (scc != IntPtr.Zero)
            {
                var c = new VideoStreamConfigCaps { guid = FormatType.VideoInfo, VideoStandard = AnalogVideoStandard.None, MinFrameInterval = 333333, MaxFrameInterval = 2000000 };
                c.InputSize.cx = c.MinOutputSize.cx = c.MaxOutputSize.cx = sizes[i].Width; c.InputSize.cy = c.MinOutputSize.cy = c.MaxOutputSize.cy = sizes[i].Height;
                Marshal.StructureToPtr(c, scc, false);
            }
            return 0;
        }
    }

    public class VideoCaptureDevice : FilterBase, ILiveSource, IAMVideoProcAmp
    {
        public readonly StreamFormat Format = new StreamFormat { Width = 640, Height = 480, Fps = 30 };
        readonly StreamPump pump; readonly Dictionary<VideoProcAmpProperty, int> amp = new Dictionary<VideoProcAmpProperty, int>();
        public VideoCaptureDevice(string name) : base(name)
        {
            var pin = new CapturePin(this); Pins.Add(pin);
            pump = new StreamPump(this, pin, from => new FrameReader(new[] { "-re", "-f", "lavfi", "-i", "testsrc2=size=" + Format.Width + "x" + Format.Height + ":rate=" + Format.Fps.ToString(System.Globalization.CultureInfo.InvariantCulture) }, Format), true);
        }
        public override StreamFormat GetOutputFormat(PinBase output) { return Format; }
        public override void OnRun() { if (!pump.Alive) pump.Start(0); pump.Wake(); }
        public override void OnPause() { if (!pump.Alive) pump.Start(0); }
        public override void OnStop() { pump.Stop(); }
        static readonly int[,] ranges = { { 0, 255, 1, 128 }, { 0, 255, 1, 128 }, { -180, 180, 1, 0 }, { 0, 255, 1, 128 } };
        public int GetRange(VideoProcAmpProperty p, out int min, out int max, out int step, out int def, out VideoProcAmpFlags flags)
        {
            min = max = step = def = 0; flags = VideoProcAmpFlags.Manual; int k = (int)p; if (k > 3) return Hr.E_NOTIMPL;
            min = ranges[k, 0]; max = ranges[k, 1]; step = ranges[k, 2]; def = ranges[k, 3]; return 0;
        }
        /// <summary>
        /// The stored values are only echoed back by Get and do not change the generated test
        /// frames, unlike a camera's proc amp.
        /// </summary>
        public int Set(VideoProcAmpProperty p, int v, VideoProcAmpFlags f) { if ((int)p > 3) return Hr.E_NOTIMPL; amp[p] = v; return 0; }
        public int Get(VideoProcAmpProperty p, out int v, out VideoProcAmpFlags f)
        {
            f = VideoProcAmpFlags.Manual; v = 0; if ((int)p > 3) return Hr.E_NOTIMPL;
            if (!amp.TryGetValue(p, out v)) v = ranges[(int)p, 3]; return 0;
        }
    }

    public class AudioCaptureDevice : FilterBase, ILiveSource
    {
        public readonly StreamFormat Format = new StreamFormat { Video = false, Rate = 44100, Channels = 2 };
        readonly StreamPump pump;
        public AudioCaptureDevice(string name) : base(name)
        {
            var pin = AddPin("Capture", PinDirection.Output, MediaType.Audio); pin.Category = PinCategory.Capture;
            pump = new StreamPump(this, pin, from => new FrameReader(new[] { "-re", "-f", "lavfi", "-i", "sine=frequency=440:sample_rate=" + Format.Rate }, Format), true);
        }
        public override StreamFormat GetOutputFormat(PinBase output) { return Format; }
        public override void OnRun() { if (!pump.Alive) pump.Start(0); pump.Wake(); }
        public override void OnPause() { if (!pump.Alive) pump.Start(0); }
        public override void OnStop() { pump.Stop(); }
    }
}

namespace DirectShowLib.DES
{
    [System.Runtime.InteropServices.Guid("33b29cc4-2c0f-568f-9fae-389d5e27410b")] public interface IMediaDet
    {
        [PreserveSig] int get_OutputStreams(out int pVal);
        [PreserveSig] int get_CurrentStream(out int pVal);
        [PreserveSig] int put_CurrentStream(int newVal);
        [PreserveSig] int get_StreamType(out Guid pVal);
        [PreserveSig] int get_StreamLength(out double pVal);
        [PreserveSig] int get_Filename(out string pVal);
        [PreserveSig] int put_Filename(string newVal);
        [PreserveSig] int GetBitmapBits(double StreamTime, out int pBufferSize, IntPtr pBuffer, int Width, int Height);
        [PreserveSig] int get_FrameRate(out double pVal);
        [PreserveSig] int get_StreamMediaType(AMMediaType pVal);
    }

    /// <summary>Media detector: stream list and a still frame of a file, through ffprobe/ffmpeg.</summary>
    public class MediaDet : IMediaDet
    {
        string file; MediaInfo info; int current;
        public int put_Filename(string f) { info = MediaInfo.Probe(f); if (info == null) return Hr.VFW_E_NOT_FOUND; file = f; current = 0; return 0; }
        public int get_Filename(out string f) { f = file; return 0; }
        public int get_OutputStreams(out int n) { n = info == null ? 0 : (info.HasVideo ? 1 : 0) + (info.HasAudio ? 1 : 0); return 0; }
        public int get_CurrentStream(out int v) { v = current; return 0; }
        /// <summary>
        /// Any index is accepted without checking it against the stream count, whereas DES MediaDet
        /// rejects an out-of-range stream with E_INVALIDARG.
        /// </summary>
        public int put_CurrentStream(int v) { current = v; return 0; }
        bool CurrentIsVideo { get { return info != null && info.HasVideo && current == 0; } }
        public int get_StreamType(out Guid g) { g = CurrentIsVideo ? MediaType.Video : MediaType.Audio; return info == null ? Hr.E_FAIL : 0; }
        public int get_StreamLength(out double v) { v = info == null ? 0 : info.Duration; return 0; }
        public int get_FrameRate(out double v) { v = info == null ? 0 : info.Fps; return 0; }
        public int get_StreamMediaType(AMMediaType pmt)
        {
            if (info == null) return Hr.E_FAIL;
            var f = CurrentIsVideo ? new StreamFormat { Width = info.Width, Height = info.Height, Fps = info.Fps } : new StreamFormat { Video = false };
            StreamFormat.CopyInto(f.ToMediaType(), pmt); return 0;
        }
        /// <summary>Gives a BITMAPINFOHEADER followed by the bottom-up 24-bit pixels of the frame at StreamTime.</summary>
        public int GetBitmapBits(double t, out int size, IntPtr buf, int w, int h)
        {
            int stride = (w * 3 + 3) & ~3;
            size = 40 + stride * h; if (buf == IntPtr.Zero) return 0; if (info == null) return Hr.E_FAIL;
            byte[] px;
            using (var r = new FrameReader(new[] { "-ss", t.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture), "-i", file, "-frames:v", "1" }, new StreamFormat { Width = w, Height = h })) px = r.Next();
            if (px == null) return Hr.E_FAIL;
            var bih = new BitmapInfoHeader { Size = 40, Width = w, Height = h, Planes = 1, BitCount = 24, ImageSize = stride * h };
            Marshal.StructureToPtr(bih, buf, false);
            Marshal.Copy(px, 0, buf + 40, px.Length); return 0;
        }
    }
}
