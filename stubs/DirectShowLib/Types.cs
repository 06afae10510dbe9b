// Stand-in for DirectShowLib (the .NET DirectShow interop library): the types, interfaces and
// helpers that PT.Media calls. DirectShow itself is not on this machine; the filters in Filters.cs
// and Engine.cs do the work and hand decoding and encoding on to Debian's ffmpeg/ffprobe.
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace DirectShowLib
{
    public enum PinDirection { Input = 0, Output = 1 }
    public enum FilterState { Stopped = 0, Paused = 1, Running = 2 }
    public enum PinConnectedStatus { Unconnected = 0, Connected = 1 }
    [Flags]
    public enum AMSeekingSeekingFlags { NoPositioning = 0, AbsolutePositioning = 1, RelativePositioning = 2, IncrementalPositioning = 3, SeekToKeyFrame = 4, ReturnTime = 8, Segment = 16, NoFlush = 32 }
    public enum VMR9Mode { Windowed = 1, Windowless = 2, Renderless = 4 }
    public enum VMR9AspectRatioMode { None = 0, LetterBox = 1 }
    [Flags]
    public enum VMR9ProcAmpControlFlags { Brightness = 1, Contrast = 2, Hue = 4, Saturation = 8, Mask = 15 }
    public enum VideoProcAmpProperty { Brightness = 0, Contrast, Hue, Saturation, Sharpness, Gamma, ColorEnable, WhiteBalance, BacklightCompensation, Gain }
    [Flags]
    public enum VideoProcAmpFlags { None = 0, Auto = 1, Manual = 2 }
    public enum AnalogVideoStandard { None = 0, NTSC_M = 1, PAL_B = 0x10, PAL_M = 0x200 }
    public enum PhysicalConnectorType { Video_Tuner = 1, Video_Composite = 2, Video_SVideo = 3, Audio_Line = 0x1002 }

    public static class MediaType
    {
        public static readonly Guid Video = new Guid("73646976-0000-0010-8000-00AA00389B71");
        public static readonly Guid Audio = new Guid("73647561-0000-0010-8000-00AA00389B71");
        public static readonly Guid Stream = new Guid("e436eb83-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid Interleaved = new Guid("73766169-0000-0010-8000-00AA00389B71");
    }
    public static class MediaSubType
    {
        public static readonly Guid RGB24 = new Guid("e436eb7d-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB32 = new Guid("e436eb7e-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid ARGB32 = new Guid("773c9ac0-3274-11d0-b724-00aa006c1a01");
        public static readonly Guid RGB555 = new Guid("e436eb7c-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid RGB565 = new Guid("e436eb7b-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid YUY2 = new Guid("32595559-0000-0010-8000-00AA00389B71");
        public static readonly Guid I420 = new Guid("30323449-0000-0010-8000-00AA00389B71");
        public static readonly Guid PCM = new Guid("00000001-0000-0010-8000-00AA00389B71");
        public static readonly Guid Avi = new Guid("e436eb88-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid Asf = new Guid("3db80f90-9412-11d1-aded-0000f8754b99");
        public static readonly Guid MJPG = new Guid("47504A4D-0000-0010-8000-00AA00389B71");
        public static readonly Guid H264 = new Guid("34363248-0000-0010-8000-00AA00389B71");
        public static readonly Guid Null = Guid.Empty;
    }
    public static class FormatType
    {
        public static readonly Guid VideoInfo = new Guid("05589f80-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid VideoInfo2 = new Guid("f72a76A0-eb0a-11d0-ace4-0000c0cc16ba");
        public static readonly Guid WaveEx = new Guid("05589f81-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid None = new Guid("0F6417D6-C318-11D0-A43F-00A0C9223196");
        public static readonly Guid Null = Guid.Empty;
    }
    public static class FilterCategory
    {
        public static readonly Guid VideoInputDevice = new Guid("860BB310-5D01-11d0-BD3B-00A0C911CE86");
        public static readonly Guid AudioInputDevice = new Guid("33D9A762-90C8-11d0-BD43-00A0C911CE86");
        public static readonly Guid VideoCompressorCategory = new Guid("33D9A760-90C8-11d0-BD43-00A0C911CE86");
        public static readonly Guid AudioCompressorCategory = new Guid("33D9A761-90C8-11d0-BD43-00A0C911CE86");
    }
    public static class PinCategory
    {
        public static readonly Guid Capture = new Guid("fb6c4281-0353-11d1-905f-0000c0cc16ba");
        public static readonly Guid Preview = new Guid("fb6c4282-0353-11d1-905f-0000c0cc16ba");
    }
    public static class FindDirection
    {
        public static readonly Guid UpstreamOnly = new Guid("ac798be0-98e3-11d1-b3f1-00aa003761c5");
        public static readonly Guid DownstreamOnly = new Guid("ac798be1-98e3-11d1-b3f1-00aa003761c5");
    }

    [StructLayout(LayoutKind.Sequential)]
    public class AMMediaType
    {
        public Guid majorType;
        public Guid subType;
        [MarshalAs(UnmanagedType.Bool)] public bool fixedSizeSamples;
        [MarshalAs(UnmanagedType.Bool)] public bool temporalCompression;
        public int sampleSize;
        public Guid formatType;
        public IntPtr unkPtr;
        public int formatSize;
        public IntPtr formatPtr;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct DsRect
    {
        public int left, top, right, bottom;
        public DsRect(int left, int top, int right, int bottom) { this.left = left; this.top = top; this.right = right; this.bottom = bottom; }
        public DsRect(System.Drawing.Rectangle r) : this(r.Left, r.Top, r.Right, r.Bottom) { }
        public System.Drawing.Rectangle ToRectangle() { return System.Drawing.Rectangle.FromLTRB(left, top, right, bottom); }
    }
    [StructLayout(LayoutKind.Sequential)]
    public struct DsSize { public int cx, cy; }

    [StructLayout(LayoutKind.Sequential, Pack = 2)]
    public struct BitmapInfoHeader
    {
        public int Size; public int Width; public int Height; public short Planes; public short BitCount;
        public int Compression; public int ImageSize; public int XPelsPerMeter; public int YPelsPerMeter;
        public int ClrUsed; public int ClrImportant;
    }
    [StructLayout(LayoutKind.Sequential)]
    public class VideoInfoHeader
    {
        public DsRect SrcRect; public DsRect TargetRect; public int BitRate; public int BitErrorRate;
        public long AvgTimePerFrame; public BitmapInfoHeader BmiHeader;
    }
    [StructLayout(LayoutKind.Sequential, Pack = 2)]
    public class WaveFormatEx
    {
        public short wFormatTag; public short nChannels; public int nSamplesPerSec; public int nAvgBytesPerSec;
        public short nBlockAlign; public short wBitsPerSample; public short cbSize;
    }
    [StructLayout(LayoutKind.Sequential)]
    public class VideoStreamConfigCaps
    {
        public Guid guid; public AnalogVideoStandard VideoStandard; public DsSize InputSize;
        public DsSize MinCroppingSize; public DsSize MaxCroppingSize; public int CropGranularityX; public int CropGranularityY;
        public int CropAlignX; public int CropAlignY; public DsSize MinOutputSize; public DsSize MaxOutputSize;
        public int OutputGranularityX; public int OutputGranularityY; public int StretchTapsX; public int StretchTapsY;
        public int ShrinkTapsX; public int ShrinkTapsY; public long MinFrameInterval; public long MaxFrameInterval;
        public int MinBitsPerSecond; public int MaxBitsPerSecond;
    }
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct FilterInfo
    {
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] public string achName;
        public IFilterGraph pGraph;
    }
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct PinInfo
    {
        public IBaseFilter filter;
        public PinDirection dir;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] public string name;
    }
    [StructLayout(LayoutKind.Sequential)]
    public struct DsCAUUID { public int cElems; public IntPtr pElems; }
    [StructLayout(LayoutKind.Sequential)]
    public struct VMR9ProcAmpControl
    {
        public int dwSize; public VMR9ProcAmpControlFlags dwFlags; public float Brightness; public float Contrast; public float Hue; public float Saturation;
    }
    [StructLayout(LayoutKind.Sequential)]
    public struct VMR9ProcAmpControlRange
    {
        public int dwSize; public VMR9ProcAmpControlFlags dwProperty; public float MinValue; public float MaxValue; public float DefaultValue; public float StepSize;
    }

    public class DsLong
    {
        private long m_value;
        public DsLong(long value) { m_value = value; }
        public long ToInt64() { return m_value; }
        public static DsLong FromInt64(long l) { return new DsLong(l); }
        public static implicit operator long(DsLong l) { return l.m_value; }
        public static implicit operator DsLong(long l) { return new DsLong(l); }
        public override string ToString() { return m_value.ToString(); }
    }
    public class DsGuid
    {
        private Guid m_guid;
        public DsGuid(Guid g) { m_guid = g; }
        public Guid ToGuid() { return m_guid; }
        public static implicit operator Guid(DsGuid g) { return g.m_guid; }
        public static implicit operator DsGuid(Guid g) { return new DsGuid(g); }
        public static DsGuid FromGuid(Guid g) { return new DsGuid(g); }
    }

    /// <summary>
    /// Like every interface in this stub, IPersist lacks the ComImport and InterfaceType
    /// attributes. These are therefore plain managed interfaces that managed classes implement, not
    /// COM imports as in DirectShowLib. Several also declare only part of the real interface's
    /// methods; IVideoWindow, for one, keeps just three.
    /// </summary>
    [System.Runtime.InteropServices.Guid("b7755403-b27d-500f-8553-e9e3f7c8f779")] public interface IPersist { [PreserveSig] int GetClassID(out Guid pClassID); }
    [System.Runtime.InteropServices.Guid("201f0508-c361-5360-9a4c-75d751663371")] public interface IMediaFilter : IPersist
    {
        [PreserveSig] int Stop();
        [PreserveSig] int Pause();
        [PreserveSig] int Run(long tStart);
        [PreserveSig] int GetState(int dwMilliSecsTimeout, out FilterState filtState);
    }
    [System.Runtime.InteropServices.Guid("12338b70-c3a6-552a-a844-02d766dcaa6c")] public interface IBaseFilter : IMediaFilter
    {
        [PreserveSig] int EnumPins(out IEnumPins ppEnum);
        [PreserveSig] int FindPin(string Id, out IPin ppPin);
        [PreserveSig] int QueryFilterInfo(out FilterInfo pInfo);
        [PreserveSig] int JoinFilterGraph(IFilterGraph pGraph, string pName);
        [PreserveSig] int QueryVendorInfo(out string pVendorInfo);
    }
    [System.Runtime.InteropServices.Guid("ff3e44c8-ba4a-5299-a139-1e6d280f8b2c")] public interface IPin
    {
        [PreserveSig] int Connect(IPin pReceivePin, AMMediaType pmt);
        [PreserveSig] int ReceiveConnection(IPin pReceivePin, AMMediaType pmt);
        [PreserveSig] int Disconnect();
        [PreserveSig] int ConnectedTo(out IPin ppPin);
        [PreserveSig] int ConnectionMediaType(AMMediaType pmt);
        [PreserveSig] int QueryPinInfo(out PinInfo pInfo);
        [PreserveSig] int QueryDirection(out PinDirection pPinDir);
        [PreserveSig] int QueryId(out string Id);
        [PreserveSig] int QueryAccept(AMMediaType pmt);
        [PreserveSig] int EnumMediaTypes(out IEnumMediaTypes ppEnum);
        [PreserveSig] int EndOfStream();
    }
    [System.Runtime.InteropServices.Guid("5298806c-4fca-5038-ba08-a69d51a19f69")] public interface IEnumPins
    {
        [PreserveSig] int Next(int cPins, IPin[] ppPins, IntPtr pcFetched);
        [PreserveSig] int Skip(int cPins);
        [PreserveSig] int Reset();
    }
    [System.Runtime.InteropServices.Guid("9e2d8864-550f-585f-b745-3baa2705b720")] public interface IEnumFilters
    {
        [PreserveSig] int Next(int cFilters, IBaseFilter[] ppFilter, IntPtr pcFetched);
        [PreserveSig] int Skip(int cFilters);
        [PreserveSig] int Reset();
    }
    [System.Runtime.InteropServices.Guid("73af6694-55d7-5093-a901-cc3e0f3e8a5d")] public interface IEnumMediaTypes
    {
        [PreserveSig] int Next(int cMediaTypes, AMMediaType[] ppMediaTypes, IntPtr pcFetched);
        [PreserveSig] int Skip(int cMediaTypes);
        [PreserveSig] int Reset();
    }
    [System.Runtime.InteropServices.Guid("a45f559c-7fa0-57b6-9a9a-89b67f3dfbaf")] public interface IFilterGraph
    {
        [PreserveSig] int AddFilter(IBaseFilter pFilter, string pName);
        [PreserveSig] int RemoveFilter(IBaseFilter pFilter);
        [PreserveSig] int EnumFilters(out IEnumFilters ppEnum);
        [PreserveSig] int FindFilterByName(string pName, out IBaseFilter ppFilter);
        [PreserveSig] int ConnectDirect(IPin ppinOut, IPin ppinIn, AMMediaType pmt);
        [PreserveSig] int Reconnect(IPin ppin);
        [PreserveSig] int Disconnect(IPin ppin);
        [PreserveSig] int SetDefaultSyncSource();
    }
    [System.Runtime.InteropServices.Guid("50e0ea8d-dfd2-5482-8293-fc1f85fee825")] public interface IGraphBuilder : IFilterGraph
    {
        [PreserveSig] int Connect(IPin ppinOut, IPin ppinIn);
        [PreserveSig] int Render(IPin ppinOut);
        [PreserveSig] int RenderFile(string lpcwstrFile, string lpcwstrPlayList);
        [PreserveSig] int AddSourceFilter(string lpcwstrFileName, string lpcwstrFilterName, out IBaseFilter ppFilter);
        [PreserveSig] int Abort();
    }
    [System.Runtime.InteropServices.Guid("5ace5611-b1f4-5c53-97cf-d56d5222e16a")] public interface IMediaControl
    {
        [PreserveSig] int Run();
        [PreserveSig] int Pause();
        [PreserveSig] int Stop();
        [PreserveSig] int GetState(int msTimeout, out FilterState pfs);
        [PreserveSig] int StopWhenReady();
    }
    [System.Runtime.InteropServices.Guid("4ad5435d-6859-5ffe-ae54-4d8bfa98e710")] public interface IMediaSeeking
    {
        [PreserveSig] int GetDuration(out long pDuration);
        [PreserveSig] int GetStopPosition(out long pStop);
        [PreserveSig] int GetCurrentPosition(out long pCurrent);
        [PreserveSig] int SetPositions(DsLong pCurrent, AMSeekingSeekingFlags dwCurrentFlags, DsLong pStop, AMSeekingSeekingFlags dwStopFlags);
        [PreserveSig] int GetPositions(out long pCurrent, out long pStop);
        [PreserveSig] int SetRate(double dRate);
        [PreserveSig] int GetRate(out double pdRate);
    }
    [System.Runtime.InteropServices.Guid("a01f0b5b-c7db-5d4e-b027-07c512820f2e")] public interface IBasicAudio
    {
        [PreserveSig] int put_Volume(int lVolume);
        [PreserveSig] int get_Volume(out int plVolume);
        [PreserveSig] int put_Balance(int lBalance);
        [PreserveSig] int get_Balance(out int plBalance);
    }
    [System.Runtime.InteropServices.Guid("54bc5e1e-e571-5f69-8d78-702b540f6570")] public interface IVideoWindow
    {
        [PreserveSig] int put_Owner(IntPtr Owner);
        [PreserveSig] int put_Visible(int Visible);
        [PreserveSig] int SetWindowPosition(int Left, int Top, int Width, int Height);
    }
    /// <summary>Marks the DirectSound audio renderer.</summary>
    [System.Runtime.InteropServices.Guid("0227fdd2-0a5a-5f2e-9af1-2f53f6207bd0")] public interface IAMDirectSound { }
    [System.Runtime.InteropServices.Guid("d6c60eb4-8c85-5b45-ae75-73834e6d5457")] public interface ICaptureGraphBuilder2
    {
        [PreserveSig] int SetFiltergraph(IGraphBuilder pfg);
        [PreserveSig] int GetFiltergraph(out IGraphBuilder ppfg);
        [PreserveSig] int FindInterface(DsGuid pCategory, DsGuid pType, IBaseFilter pbf, Guid riid, out object ppint);
        [PreserveSig] int RenderStream(DsGuid PinCategory, DsGuid MediaType, object pSource, IBaseFilter pfCompressor, IBaseFilter pfRenderer);
        [PreserveSig] int FindPin(object pSource, PinDirection pindir, DsGuid PinCategory, DsGuid MediaType, bool fUnconnected, int ZeroBasedIndex, out IPin ppPin);
    }
    [System.Runtime.InteropServices.Guid("9a2c3df2-852e-5db5-b12d-73ad44d40dd2")] public interface IFileSourceFilter
    {
        [PreserveSig] int Load(string pszFileName, AMMediaType pmt);
        [PreserveSig] int GetCurFile(out string pszFileName, AMMediaType pmt);
    }
    [System.Runtime.InteropServices.Guid("b2bd3f79-ebb6-5420-ac60-a8944a1673e3")] public interface IFileSinkFilter
    {
        [PreserveSig] int SetFileName(string pszFileName, AMMediaType pmt);
        [PreserveSig] int GetCurFile(out string pszFileName, AMMediaType pmt);
    }
    [System.Runtime.InteropServices.Guid("d75810d3-d5db-5356-a945-c0aa0124b74e")] public interface IMediaSample
    {
        [PreserveSig] int GetPointer(out IntPtr ppBuffer);
        [PreserveSig] int GetSize();
        [PreserveSig] int GetTime(out long pTimeStart, out long pTimeEnd);
        [PreserveSig] int GetActualDataLength();
    }
    [System.Runtime.InteropServices.Guid("4ffa2c6a-8c0d-50b2-9809-a4d97dce1ca6")] public interface ISampleGrabberCB
    {
        [PreserveSig] int SampleCB(double SampleTime, IMediaSample pSample);
        [PreserveSig] int BufferCB(double SampleTime, IntPtr pBuffer, int BufferLen);
    }
    [System.Runtime.InteropServices.Guid("fc6973e8-0131-5c67-b0a3-31ce5c3cbe32")] public interface ISampleGrabber
    {
        [PreserveSig] int SetOneShot(bool OneShot);
        [PreserveSig] int SetMediaType(AMMediaType pmt);
        [PreserveSig] int GetConnectedMediaType(AMMediaType pmt);
        [PreserveSig] int SetBufferSamples(bool BufferThem);
        [PreserveSig] int GetCurrentBuffer(ref int pBufferSize, IntPtr pBuffer);
        [PreserveSig] int GetCurrentSample(out IMediaSample ppSample);
        [PreserveSig] int SetCallback(ISampleGrabberCB pCallback, int WhichMethodToCallback);
    }
    [System.Runtime.InteropServices.Guid("6f2e373f-460c-58df-bafc-3b61584b066f")] public interface IAMStreamConfig
    {
        [PreserveSig] int SetFormat(AMMediaType pmt);
        [PreserveSig] int GetFormat(out AMMediaType pmt);
        [PreserveSig] int GetNumberOfCapabilities(out int piCount, out int piSize);
        [PreserveSig] int GetStreamCaps(int iIndex, out AMMediaType ppmt, IntPtr pSCC);
    }
    [System.Runtime.InteropServices.Guid("8ffed97f-bfa7-5c2b-ba4e-fd50c2d36d9c")] public interface IAMCrossbar
    {
        [PreserveSig] int get_PinCounts(out int OutputPinCount, out int InputPinCount);
        [PreserveSig] int CanRoute(int OutputPinIndex, int InputPinIndex);
        [PreserveSig] int Route(int OutputPinIndex, int InputPinIndex);
        [PreserveSig] int get_IsRoutedTo(int OutputPinIndex, out int InputPinIndex);
        [PreserveSig] int get_CrossbarPinInfo(bool IsInputPin, int PinIndex, out int PinIndexRelated, out PhysicalConnectorType PhysicalType);
    }
    [System.Runtime.InteropServices.Guid("44a6e807-9714-5602-bb1a-ad038c09f1e8")] public interface IAMVideoProcAmp
    {
        [PreserveSig] int GetRange(VideoProcAmpProperty Property, out int pMin, out int pMax, out int pSteppingDelta, out int pDefault, out VideoProcAmpFlags pCapsFlags);
        [PreserveSig] int Set(VideoProcAmpProperty Property, int lValue, VideoProcAmpFlags Flags);
        [PreserveSig] int Get(VideoProcAmpProperty Property, out int lValue, out VideoProcAmpFlags Flags);
    }
    [System.Runtime.InteropServices.Guid("e57a26b2-2f6e-5b14-8ef5-d47531c3b6ec")] public interface IVMRFilterConfig9
    {
        [PreserveSig] int SetNumberOfStreams(int dwMaxStreams);
        [PreserveSig] int SetRenderingMode(VMR9Mode Mode);
        [PreserveSig] int GetRenderingMode(out VMR9Mode Mode);
    }
    [System.Runtime.InteropServices.Guid("d7217cbe-3865-56b3-a838-eea5e383977d")] public interface IVMRWindowlessControl9
    {
        [PreserveSig] int GetNativeVideoSize(out int lpWidth, out int lpHeight, out int lpARWidth, out int lpARHeight);
        [PreserveSig] int SetVideoPosition(DsRect lpSRCRect, DsRect lpDSTRect);
        [PreserveSig] int SetAspectRatioMode(VMR9AspectRatioMode AspectRatioMode);
        [PreserveSig] int SetVideoClippingWindow(IntPtr hwnd);
        [PreserveSig] int RepaintVideo(IntPtr hwnd, IntPtr hdc);
        [PreserveSig] int DisplayModeChanged();
        [PreserveSig] int GetCurrentImage(out IntPtr lpDib);
    }
    [System.Runtime.InteropServices.Guid("d6e27909-1abd-54ff-98b1-297157f0ec51")] public interface IVMRMixerControl9
    {
        [PreserveSig] int SetProcAmpControl(int dwStreamID, ref VMR9ProcAmpControl lpClrControl);
        [PreserveSig] int GetProcAmpControl(int dwStreamID, ref VMR9ProcAmpControl lpClrControl);
        [PreserveSig] int GetProcAmpControlRange(int dwStreamID, ref VMR9ProcAmpControlRange lpClrControl);
    }
    [System.Runtime.InteropServices.Guid("16f0bdce-2700-5799-8e72-80b00c9be5b1")] public interface ISpecifyPropertyPages { [PreserveSig] int GetPages(out DsCAUUID pPages); }

    public static class DsUtils
    {
        public static void FreeAMMediaType(AMMediaType mediaType)
        {
            if (mediaType == null) return;
            if (mediaType.formatSize != 0 && mediaType.formatPtr != IntPtr.Zero) Marshal.FreeCoTaskMem(mediaType.formatPtr);
            // DirectShowLib calls Marshal.Release on a nonzero unkPtr before clearing it, but this
            // stub only zeroes the field and never releases it. The format block is freed only
            // when formatSize and formatPtr are both nonzero.
            mediaType.formatSize = 0; mediaType.formatPtr = IntPtr.Zero; mediaType.unkPtr = IntPtr.Zero;
        }
    }

    /// <summary>Registers a graph for outside graph tools; there is no Running Object Table here.</summary>
    public class DsROTEntry : IDisposable
    {
        public DsROTEntry(IFilterGraph graph) { if (graph == null) throw new ArgumentNullException("graph"); }
        /// <summary>
        /// Dispose does nothing, because the constructor registered nothing; DirectShowLib's
        /// version revokes the graph's ROT registration here.
        /// </summary>
        public void Dispose() { }
    }

    public static class DsFindPin
    {
        /// <summary>
        /// Pins are pulled one at a time until Next returns anything but zero, and a filter whose
        /// EnumPins fails yields none. Unlike DirectShowLib's finders, none here calls
        /// Marshal.ReleaseComObject on the pins it passes over.
        /// </summary>
        static System.Collections.Generic.IEnumerable<IPin> Pins(IBaseFilter f)
        {
            if (f == null) yield break;
            IEnumPins e; if (f.EnumPins(out e) < 0) yield break;
            var a = new IPin[1];
            while (e.Next(1, a, IntPtr.Zero) == 0) yield return a[0];
        }
        public static IPin ByDirection(IBaseFilter vSource, PinDirection vDir, int iIndex)
        {
            foreach (var p in Pins(vSource)) { PinDirection d; p.QueryDirection(out d); if (d == vDir && iIndex-- == 0) return p; }
            return null;
        }
        public static IPin ByConnectionStatus(IBaseFilter vSource, PinConnectedStatus vStat, int iIndex)
        {
            foreach (var p in Pins(vSource))
            {
                IPin other; bool connected = p.ConnectedTo(out other) == 0 && other != null;
                if (connected == (vStat == PinConnectedStatus.Connected) && iIndex-- == 0) return p;
            }
            return null;
        }
        public static IPin ByCategory(IBaseFilter vSource, Guid PinCategory, int iIndex)
        {
            // DirectShowLib reads each pin's category through IKsPropertySet, but this stub reads
            // Category only from pins that are Engine.PinBase. Any other pin never matches,
            // whatever its real category.
            foreach (var p in Pins(vSource)) { var k = p as Engine.PinBase; if (k != null && k.Category == PinCategory && iIndex-- == 0) return p; }
            return null;
        }
        public static IPin ByName(IBaseFilter vSource, string vPinName)
        {
            // DirectShowLib compares vPinName with the name returned by QueryPinInfo, whereas this
            // stub compares it with the pin's QueryId result instead.
            foreach (var p in Pins(vSource)) { string id; p.QueryId(out id); if (id == vPinName) return p; }
            return null;
        }
    }
}

namespace DirectShowLib.DMO { public enum DMOCategory { AudioEffect } }
