// Stand-ins for the third-party DirectShow filters PT.Media creates by CLSID (VisioForge, GMFBridge,
// 3ivx, Vitec, WebM, Vorbis, LAME, MJPEG, MainConcept, GDCL, FFDShow, deinterlace). They run in
// the DirectShowLib stand-in's graph: encoders and multiplexers name the ffmpeg codec and container
// the file writer uses; decoders, demultiplexers and converters pass frames on unchanged (frames
// here are always decoded RGB24 or PCM).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DirectShowLib;
using DirectShowLib.Engine;

namespace DirectShowFilters
{
    public class TransformFilter : FilterBase
    {
        public TransformFilter(string name) : base(name) { AddPin("In", PinDirection.Input, Guid.Empty); AddPin("Out", PinDirection.Output, Guid.Empty); }
    }
    public class EncoderFilter : FilterBase, IEncoderInfo
    {
        readonly bool video; readonly string codec; readonly string[] extra;
        [Description("Bitrate in bits per second (0: encoder default).")]
        public int Bitrate { get; set; }
        public EncoderFilter(string name, bool video, string codec, params string[] extra) : base(name)
        {
            this.video = video; this.codec = codec; this.extra = extra;
            var major = video ? MediaType.Video : MediaType.Audio;
            AddPin("In", PinDirection.Input, major); AddPin("Out", PinDirection.Output, major);
        }
        [Browsable(false)] public bool VideoEncoder { get { return video; } }
        /// <summary>
        /// A real encoder filter compresses samples and offers a compressed type on its output pin.
        /// This one inherits FilterBase's pass-through, so RGB24 or PCM frames go on unchanged, and
        /// it only contributes these arguments. For example, an audio "aac" encoder with Bitrate
        /// 128000 gives -c:a aac -b:a 128000.
        /// </summary>
        public virtual string[] CodecArguments()
        {
            var a = new List<string> { video ? "-c:v" : "-c:a", codec };
            a.AddRange(extra);
            if (Bitrate > 0) { a.Add(video ? "-b:v" : "-b:a"); a.Add(Bitrate.ToString()); }
            return a.ToArray();
        }
    }
    public class MuxerFilter : FilterBase, IMuxerInfo
    {
        readonly string container;
        public MuxerFilter(string name, string container) : base(name)
        {
            this.container = container;
            AddPin("Video", PinDirection.Input, MediaType.Video); AddPin("Audio", PinDirection.Input, MediaType.Audio);
            AddPin("Out", PinDirection.Output, MediaType.Stream);
        }
        [Browsable(false)] public string ContainerFormat { get { return container; } }
        /// <summary>
        /// A real multiplexer writes its inputs interleaved into one container byte stream. Here
        /// the Stream output pin reports the first connected input's raw format, and every frame
        /// from either input goes out of it unchanged.
        /// </summary>
        public override StreamFormat GetOutputFormat(PinBase output) { var i = Inputs.FirstOrDefault(x => x.Peer != null); return i == null ? null : i.Format; }
        public override void ReceiveFrame(PinBase input, Frame f) { foreach (var o in Outputs) o.Deliver(f); }
    }

    // VisioForge MP4 filters (H.264 encoder and MP4 muxer are in PT.Media's interop part, see Interop/).
    public class VisioForgeAACEncoder : EncoderFilter, IAACEncoder
    {
        AACConfig cfg = new AACConfig { bitrate = 192000, version = 0, object_type = 2, output_type = 0 };
        public VisioForgeAACEncoder() : base("VisioForge AAC Encoder", false, "aac") { Bitrate = cfg.bitrate; }
        public int GetConfig(AACConfig c) { c.bitrate = cfg.bitrate; c.object_type = cfg.object_type; c.output_type = cfg.output_type; c.version = cfg.version; return 0; }
        public int SetConfig(AACConfig c) { cfg = new AACConfig { bitrate = c.bitrate, object_type = c.object_type, output_type = c.output_type, version = c.version }; Bitrate = c.bitrate; return 0; }
    }
    public class VisioForgeYUV2RGB : TransformFilter { public VisioForgeYUV2RGB() : base("VisioForge YUV2RGB") { } }
    public class VisioForgeRGB2YUV : TransformFilter { public VisioForgeRGB2YUV() : base("VisioForge RGB2YUV") { } }

    /// <summary>VisioForge AAC encoder configuration.</summary>
    public class AACConfig { public int version; public int object_type; public int output_type; public int bitrate; }
    [System.Runtime.InteropServices.Guid("e1f8e0b2-63eb-5449-b206-61abc95b7ed1")] public interface IAACEncoder { int GetConfig(AACConfig config); int SetConfig(AACConfig config); }

    // 3ivx
    public class VideoEncoder3ivx : EncoderFilter { public VideoEncoder3ivx() : base("3ivx D4 Video Encoder", true, "mpeg4", "-pix_fmt", "yuv420p") { } }
    public class AudioEncoder3ivx : EncoderFilter { public AudioEncoder3ivx() : base("3ivx D4 Audio Encoder", false, "aac") { } }
    public class Muxer3ivx : MuxerFilter { public Muxer3ivx() : base("3ivx D4 Media Muxer", "mp4") { } }

    // WebM / Vorbis
    public class WebMVideoEncoder : EncoderFilter { public WebMVideoEncoder() : base("WebM VP8 Encoder Filter", true, "libvpx", "-pix_fmt", "yuv420p", "-b:v", "1M") { } }
    public class WebMMuxer : MuxerFilter { public WebMMuxer() : base("WebM Muxer Filter", "webm") { } }
    public class VorbisEncoder : EncoderFilter { public VorbisEncoder() : base("Vorbis Encoder", false, "libvorbis") { } }

    /// <summary>LAME MP3 encoder: reads its settings from the registry key the codec classes write.</summary>
    public class LAME : EncoderFilter
    {
        const string Key = @"HKEY_CURRENT_USER\Software\GNU\LAME MPEG Layer III Audio Encoder Filter";
        public LAME() : base("LAME Audio Encoder", false, "libmp3lame") { }
        public override string[] CodecArguments()
        {
            var a = new List<string> { "-c:a", "libmp3lame" };
            object br = Microsoft.Win32.Registry.GetValue(Key, "Bitrate", null), sr = Microsoft.Win32.Registry.GetValue(Key, "Sample Rate", null), sm = Microsoft.Win32.Registry.GetValue(Key, "Stereo Mode", null);
            if (br is int && (int)br > 0) { a.Add("-b:a"); a.Add((int)br + "k"); }
            if (sr is int && (int)sr > 0) { a.Add("-ar"); a.Add(sr.ToString()); }
            if (sm is int && (int)sm == 3) { a.Add("-ac"); a.Add("1"); }
            return a.ToArray();
        }
    }

    public class MJPEG : EncoderFilter { public MJPEG() : base("MJPEG Compressor", true, "mjpeg", "-pix_fmt", "yuvj420p", "-q:v", "3") { } }

    // Vitec MPEG
    [System.Runtime.InteropServices.Guid("4683ff0c-0cea-53fe-adf5-b84c5d41ac8b")] public interface IDirectEnc
    {
        void LoadVideoEncoderPropertiesFromRegistry();
        void SaveVideoEncoderPropertiesToRegistry();
        void InputTypeDefined();
        void get_EncoderSetting(out bool a, out uint b, out uint c, out float d, out float e, out uint f, out bool g, out bool h, out bool i, out bool j);
        void put_EncoderSetting(bool a, uint b, uint c, uint d, bool e, bool f, bool g, bool h);
        void get_VideoSetting(out int a, out int b, out bool c, out int d, out bool e, out uint f, out int bitrate, out int h, out int i, out int j, out int k);
        void put_VideoSetting(int a, int b, int c, uint d, int bitrate, int f, int g, int h, int i);
    }
    public class VitecVideoEncoder : EncoderFilter, IDirectEnc
    {
        bool[] flags = new bool[4]; uint[] sizes = new uint[3]; int[] video = new int[9]; uint decomp;
        public VitecVideoEncoder() : base("Vitec MPEG Video Encoder", true, "mpeg2video", "-pix_fmt", "yuv420p") { }
        public void LoadVideoEncoderPropertiesFromRegistry() { }
        public void SaveVideoEncoderPropertiesToRegistry() { }
        public void InputTypeDefined() { }
        public void get_EncoderSetting(out bool a, out uint b, out uint c, out float d, out float e, out uint f, out bool g, out bool h, out bool i, out bool j)
        { a = flags[0]; b = sizes[0]; c = sizes[1]; d = 0; e = 25; f = sizes[2]; g = flags[1]; h = flags[2]; i = flags[3]; j = false; }
        public void put_EncoderSetting(bool a, uint b, uint c, uint d, bool e, bool f, bool g, bool h) { flags = new[] { a, e, f, g }; sizes = new[] { b, c, d }; }
        public void get_VideoSetting(out int a, out int b, out bool c, out int d, out bool e, out uint f, out int bitrate, out int h, out int i, out int j, out int k)
        { a = video[0]; b = video[1]; c = false; d = video[2]; e = false; f = decomp; bitrate = Bitrate / 1000; h = video[5]; i = video[6]; j = video[7]; k = video[8]; }
        public void put_VideoSetting(int a, int b, int c, uint d, int bitrate, int f, int g, int h, int i)
        { video = new[] { a, b, c, 0, bitrate, f, g, h, i }; decomp = d; Bitrate = bitrate * 1000; }
    }
    [System.Runtime.InteropServices.Guid("b3a6a765-e035-5b7b-999d-200b926ad544")] public interface IAudioDecoderProperties
    {
        void LoadAudioEncoderPropertiesFromRegistry();
        void SaveAudioEncoderPropertiesToRegistry();
        bool VCDFlag { get; set; }
        int MPEGLayer { get; set; }
        int SampleRate { get; set; }
        int Bitrate { get; set; }
        int ChannelMode { get; set; }
    }
    public class VitecAudioEncoder : EncoderFilter, IAudioDecoderProperties
    {
        public VitecAudioEncoder() : base("Vitec MPEG Audio Encoder", false, "mp2") { SampleRate = 44100; MPEGLayer = 2; }
        public void LoadAudioEncoderPropertiesFromRegistry() { }
        public void SaveAudioEncoderPropertiesToRegistry() { }
        public bool VCDFlag { get; set; }
        public int MPEGLayer { get; set; }
        public int SampleRate { get; set; }
        int kbps;
        int IAudioDecoderProperties.Bitrate { get { return kbps; } set { kbps = value; Bitrate = value * 1000; } }
        public int ChannelMode { get; set; }
        public override string[] CodecArguments()
        {
            var a = base.CodecArguments().ToList();
            if (SampleRate > 0) { a.Add("-ar"); a.Add(SampleRate.ToString()); }
            return a.ToArray();
        }
    }
    public class VitecMuxer : MuxerFilter { public VitecMuxer() : base("Vitec MPEG Muxer", "mpeg") { } }
    public class VitecFileWriter : FileSinkBase, IMuxerInfo
    {
        public VitecFileWriter() : base("Vitec File Writer") { AddPin("Video", PinDirection.Input, Guid.Empty); AddPin("Audio", PinDirection.Input, Guid.Empty); }
        public string ContainerFormat { get { return "mpeg"; } }
        protected override string Container { get { return base.Container ?? "mpeg"; } }
    }

    // Decoders, demultiplexers and converters.
    public class MainConceptMP4Demux : TransformFilter { public MainConceptMP4Demux() : base("MainConcept MP4 Demultiplexer") { } }
    public class MainConceptH264Decoder : TransformFilter { public MainConceptH264Decoder() : base("MainConcept H.264 Decoder") { } }
    public class MainConceptAACDecoder : TransformFilter { public MainConceptAACDecoder() : base("MainConcept AAC Decoder") { } }
    public class GDCLMPEG4Demux : TransformFilter { public GDCLMPEG4Demux() : base("GDCL MPEG-4 Demultiplexor") { } }
    public class FFDShowVideoDecoder : TransformFilter { public FFDShowVideoDecoder() : base("ffdshow Video Decoder") { } }
    public class FFDShowRawVideoFilter : TransformFilter { public FFDShowRawVideoFilter() : base("ffdshow raw video filter") { } }
    public class DeinterlaceFilter : TransformFilter { public DeinterlaceFilter() : base("Deinterlace Advanced") { } }

    /// <summary>GMFBridge's sink (in the source graph): forwards frames to the bridged source while bridged.</summary>
    public class BridgeSink : FilterBase
    {
        public BridgeSource Target;
        public readonly bool Video;
        public BridgeSink(bool video) : base("GMFBridge Sink") { Video = video; AddPin("Input", PinDirection.Input, video ? MediaType.Video : MediaType.Audio); }
        /// <summary>
        /// GMFBridge can either discard or block samples while a sink is not bridged, as chosen
        /// when the stream is added. This stub always drops the frame when Target is null.
        /// </summary>
        public override void ReceiveFrame(PinBase input, Frame f) { var t = Target; if (t != null) t.Push(f); }
    }
    /// <summary>GMFBridge's source (in the render or capture graph).</summary>
    public class BridgeSource : FilterBase, IUpstreamLink
    {
        readonly BridgeSink sink;
        public BridgeSource(BridgeSink sink) : base("GMFBridge Source") { this.sink = sink; AddPin("Output", PinDirection.Output, sink.Video ? MediaType.Video : MediaType.Audio); }
        public PinBase UpstreamInput { get { return sink.Inputs.First(); } }
        public override StreamFormat GetOutputFormat(PinBase output) { var f = sink.Inputs.First().Format; return f ?? new StreamFormat { Video = sink.Video }; }
        public void Push(Frame f) { if (State == FilterState.Running) Outputs.First().Deliver(f); }
    }
}
