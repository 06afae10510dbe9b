// Stand-in for WindowsMediaLib (the .NET interop library of the Windows Media Format SDK): the
// profile manager, codec information and stream configurations PT.Media uses to set up the ASF
// writer. The codecs listed are the Windows Media codecs Debian's ffmpeg encodes (wmv2, wmav2);
// DirectShowLib's WMAsfWriter stand-in reads the bitrates from the profile.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace WindowsMediaLib
{
    public enum WMVersion { V4_0 = 0x40000, V7_0 = 0x70000, V8_0 = 0x80000, V9_0 = 0x90000 }

    namespace Defs
    {
        public static class MediaType
        {
            public static readonly Guid Video = new Guid("73646976-0000-0010-8000-00AA00389B71");
            public static readonly Guid Audio = new Guid("73647561-0000-0010-8000-00AA00389B71");
        }
        [StructLayout(LayoutKind.Sequential)]
        public class AMMediaType
        {
            public Guid majorType; public Guid subType;
            [MarshalAs(UnmanagedType.Bool)] public bool fixedSizeSamples;
            [MarshalAs(UnmanagedType.Bool)] public bool temporalCompression;
            public int sampleSize; public Guid formatType; public IntPtr unkPtr; public int formatSize; public IntPtr formatPtr;
        }
        [StructLayout(LayoutKind.Sequential)]
        public struct RECT { public int left, top, right, bottom; }
        [StructLayout(LayoutKind.Sequential, Pack = 2)]
        public struct BitmapInfoHeader
        {
            public int Size; public int Width; public int Height; public short Planes; public short BitCount;
            public int Compression; public int ImageSize; public int XPelsPerMeter; public int YPelsPerMeter; public int ClrUsed; public int ClrImportant;
        }
        [StructLayout(LayoutKind.Sequential)]
        public class VideoInfoHeader
        {
            public RECT SrcRect; public RECT TargetRect; public int BitRate; public int BitErrorRate; public long AvgTimePerFrame; public BitmapInfoHeader BmiHeader;
        }
    }

    [System.Runtime.InteropServices.Guid("98df53f4-e198-5310-b9b4-fc8c793bc36c")] public interface IWMStreamConfig
    {
        void GetStreamType(out Guid pguidStreamType);
        void GetStreamNumber(out short pwStreamNum);
        void SetStreamNumber(short wStreamNum);
        void GetBitrate(out int pdwBitrate);
        void SetBitrate(int pdwBitrate);
    }
    [System.Runtime.InteropServices.Guid("d7eb5f2b-34df-5510-b5c1-402d086b7164")] public interface IWMStreamConfig2 : IWMStreamConfig { }
    [System.Runtime.InteropServices.Guid("9cbee5c9-2243-5600-9d59-8385df2e365e")] public interface IWMMediaProps
    {
        void GetMediaType(Defs.AMMediaType pType, ref int pcbType);
        void SetMediaType(Defs.AMMediaType pType);
    }
    [System.Runtime.InteropServices.Guid("35947d78-187b-5e72-9728-3b12b5e39925")] public interface IWMProfile
    {
        void GetName(StringBuilder pwszName, ref int pcchName);
        void SetName(string pwszName);
        void GetStreamCount(out int pcStreams);
        void GetStream(int dwStreamIndex, out IWMStreamConfig ppConfig);
        void RemoveStream(IWMStreamConfig pConfig);
        void AddStream(IWMStreamConfig pConfig);
    }
    [System.Runtime.InteropServices.Guid("24f3edfa-6d8a-502c-9cca-dab55fb6363f")] public interface IWMProfileManager
    {
        void CreateEmptyProfile(WMVersion dwVersion, out IWMProfile ppProfile);
    }
    [System.Runtime.InteropServices.Guid("c2f6515a-b616-5633-9fe7-b1a578e706fb")] public interface IWMProfileManager2 : IWMProfileManager { }
    [System.Runtime.InteropServices.Guid("44bacfc7-baba-5335-b86b-893ebd00eede")] public interface IWMCodecInfo
    {
        void GetCodecInfoCount(Guid guidType, out int pcCodecs);
        void GetCodecFormatCount(Guid guidType, int dwCodecIndex, out int pcFormat);
        void GetCodecFormat(Guid guidType, int dwCodecIndex, int dwFormatIndex, out IWMStreamConfig ppIStreamConfig);
    }
    [System.Runtime.InteropServices.Guid("43159700-2cc7-5cd6-b54d-d1ebd5060139")] public interface IWMCodecInfo2 : IWMCodecInfo
    {
        void GetCodecName(Guid guidType, int dwCodecIndex, StringBuilder wszName, ref int pcchName);
        void GetCodecFormatDesc(Guid guidType, int dwCodecIndex, int dwFormatIndex, out IWMStreamConfig ppIStreamConfig, StringBuilder wszDesc, ref int pcchDesc);
    }
    [System.Runtime.InteropServices.Guid("84c8ba70-2e63-57cc-8949-8c863218e8ef")] public interface IConfigAsfWriter
    {
        [PreserveSig] int ConfigureFilterUsingProfile(IWMProfile pProfile);
        [PreserveSig] int GetCurrentProfile(out IWMProfile ppProfile);
    }

    public static class WMUtils
    {
        /// <summary>
        /// Returns the stub manager directly, whereas the SDK's function gives a profile manager
        /// that enumerates the codecs installed on the machine.
        /// </summary>
        public static void WMCreateProfileManager(out IWMProfileManager ppProfileManager) { ppProfileManager = new StubProfileManager(); }
    }

    /// <summary>One stream of a profile: kind, number, bitrate and its media type.</summary>
    public class StubStreamConfig : IWMStreamConfig2, IWMMediaProps
    {
        public Guid Type; public short Number; public int Bitrate; public Defs.AMMediaType Media;
        public void GetStreamType(out Guid g) { g = Type; }
        public void GetStreamNumber(out short n) { n = Number; }
        public void SetStreamNumber(short n) { Number = n; }
        public void GetBitrate(out int b) { b = Bitrate; }
        public void SetBitrate(int b) { Bitrate = b; }
        public void GetMediaType(Defs.AMMediaType t, ref int size)
        {
            // The incoming size is never checked, and the format pointer is shared rather than the
            // format block being copied into the caller's buffer after the structure, as the SDK
            // does.
            size = Marshal.SizeOf(typeof(Defs.AMMediaType)) + Media.formatSize;
            if (t == null) return;
            t.majorType = Media.majorType; t.subType = Media.subType; t.formatType = Media.formatType; t.sampleSize = Media.sampleSize;
            t.formatSize = Media.formatSize; t.formatPtr = Media.formatPtr;
        }
        public void SetMediaType(Defs.AMMediaType t)
        {
            if (t == null) throw new ArgumentNullException("pType");
            Media = t;
            if (t.formatPtr != IntPtr.Zero && Type == Defs.MediaType.Video)
            { var v = new Defs.VideoInfoHeader(); Marshal.PtrToStructure(t.formatPtr, v); if (v.BitRate > 0) Bitrate = v.BitRate; }
        }
    }

    public class StubProfile : IWMProfile
    {
        string name = ""; readonly List<StubStreamConfig> streams = new List<StubStreamConfig>();
        public void GetName(StringBuilder sb, ref int n) { n = name.Length + 1; if (sb != null) { sb.Length = 0; sb.Append(name); } }
        public void SetName(string s) { name = s ?? ""; }
        public void GetStreamCount(out int c) { c = streams.Count; }
        public void GetStream(int i, out IWMStreamConfig c) { if (i < 0 || i >= streams.Count) throw new ArgumentOutOfRangeException("dwStreamIndex"); c = streams[i]; }
        public void RemoveStream(IWMStreamConfig c) { if (!streams.Remove(c as StubStreamConfig)) throw new COMException("stream not in profile", unchecked((int)0xC00D002B)); }
        public void AddStream(IWMStreamConfig c) { var s = c as StubStreamConfig; if (s == null) throw new ArgumentNullException("pConfig"); streams.Add(s); }
        public StubStreamConfig StreamOf(bool video) { var g = video ? Defs.MediaType.Video : Defs.MediaType.Audio; return streams.FirstOrDefault(s => s.Type == g); }
    }

    public class StubProfileManager : IWMProfileManager2, IWMCodecInfo2
    {
        static readonly string[] videoCodecs = { "Windows Media Video 8 (wmv2)" };
        static readonly string[] audioCodecs = { "Windows Media Audio 8 (wmav2)" };
        static readonly int[] audioRates = { 32000, 64000, 96000, 128000, 160000, 192000 };
        /// <summary>
        /// The version argument is ignored, whereas the SDK creates an empty profile for the
        /// version requested.
        /// </summary>
        public void CreateEmptyProfile(WMVersion v, out IWMProfile p) { p = new StubProfile(); }
        /// <summary>
        /// The codec list is fixed at one video and one audio codec, with none for other stream
        /// types, instead of the installed codecs.
        /// </summary>
        static string[] Codecs(Guid t) { return t == Defs.MediaType.Video ? videoCodecs : t == Defs.MediaType.Audio ? audioCodecs : new string[0]; }
        public void GetCodecInfoCount(Guid t, out int c) { c = Codecs(t).Length; }
        public void GetCodecFormatCount(Guid t, int i, out int c) { Check(t, i); c = t == Defs.MediaType.Audio ? audioRates.Length : 1; }
        static void Check(Guid t, int i) { if (i < 0 || i >= Codecs(t).Length) throw new COMException("no such codec", unchecked((int)0x80070057)); }
        public void GetCodecFormat(Guid t, int i, int f, out IWMStreamConfig c)
        {
            Check(t, i); int n; GetCodecFormatCount(t, i, out n);
            if (f < 0 || f >= n) throw new COMException("no such format", unchecked((int)0x80070057));
            // Audio formats differ only by bitrate (format 2 gives 96000); the single video format
            // is fixed at 1,000,000 bps, 640×480 and 24 bits per pixel.
            var s = new StubStreamConfig { Type = t, Bitrate = t == Defs.MediaType.Audio ? audioRates[f] : 1000000 };
            var mt = new Defs.AMMediaType { majorType = t };
            if (t == Defs.MediaType.Video)
            {
                var v = new Defs.VideoInfoHeader { BitRate = s.Bitrate, AvgTimePerFrame = 400000 };
                v.BmiHeader.Size = 40; v.BmiHeader.Width = 640; v.BmiHeader.Height = 480; v.BmiHeader.Planes = 1; v.BmiHeader.BitCount = 24;
                mt.formatSize = Marshal.SizeOf(typeof(Defs.VideoInfoHeader)); mt.formatPtr = Marshal.AllocCoTaskMem(mt.formatSize);
                Marshal.StructureToPtr(v, mt.formatPtr, false);
            }
            s.Media = mt; c = s;
        }
        public void GetCodecName(Guid t, int i, StringBuilder sb, ref int n)
        { Check(t, i); var name = Codecs(t)[i]; n = name.Length + 1; if (sb != null) { sb.Length = 0; sb.Append(name); } }
        public void GetCodecFormatDesc(Guid t, int i, int f, out IWMStreamConfig c, StringBuilder sb, ref int n)
        {
            GetCodecFormat(t, i, f, out c);
            // The description is fixed text built from the bitrate (format 0 gives "32 kbps, 44
            // kHz, stereo") rather than text reported by the codec.
            var d = t == Defs.MediaType.Audio ? (audioRates[f] / 1000) + " kbps, 44 kHz, stereo" : "Variable frame size";
            n = d.Length + 1; if (sb != null) { sb.Length = 0; sb.Append(d); }
        }
    }
}
