' Declares what every codec object provides: a list of named codecs, each with its formats by
' position, plus two indexes that pick the current codec and format, and a dialog. Video codecs
' add a frame rate and a kbps bitrate with read-only upper and lower limits. Audio codecs instead
' take bitrate, sample rate and channel mode from fixed enums whose numeric values are the
' quantities themselves. ICodecInternal carries the DirectShow filter that a codec object
' configures.
Imports System.ComponentModel
Imports DirectShowLib

Namespace PT.Media
    ''' <summary>
    ''' Settings shared by every audio and video codec class.
    ''' </summary>
    Public Interface ICodec
        ''' <summary>
        ''' One codec of a codec list, with its formats (sub codecs) by position.
        ''' </summary>
        Structure Codec
            Public Name As String
            Public Index As Integer
            ''' <summary>
            ''' Formats of this codec, so a format index is a position in this array.
            ''' </summary>
            Public SubCodecs() As String
        End Structure

        Sub ShowDialog()
        Property CurrentCodecIndex As Integer
        ''' <summary>
        ''' Read together with CurrentCodecIndex, since the format list it indexes belongs to the
        ''' chosen codec.
        ''' </summary>
        Property CurrentCodecFormatIndex As Integer
    End Interface

    Public Interface IVideoCodec
        Inherits ICodec
        ReadOnly Property Format As VideoFormat
        Property FrameRate As Single
        ''' <summary>Bitrate in kbps.</summary>
        Property Bitrate As Integer
        ReadOnly Property BitrateMaximum As Integer
        ReadOnly Property BitrateMinimum As Integer
        ReadOnly Property Codecs As ICodec.Codec()
    End Interface

    Public Interface IAudioCodec
        Inherits ICodec
        ''' <summary>Values are kbps.</summary>
        Enum AudioBitrate
            ''' <summary>
            ''' Each member's value is the number itself, so CInt(SixtyFour) gives 64 with no lookup
            ''' table; the Description text is only for display.
            ''' </summary>
            <Description("32 kbps")> ThirtyTwo = 32
            <Description("64 kbps")> SixtyFour = 64
            <Description("96 kbps")> NintySix = 96
            <Description("128 kbps")> OneTwentyEight = 128
            <Description("160 kbps")> OneSixty = 160
            <Description("192 kbps")> OneNintyTwo = 192
            <Description("256 kbps")> TwoFiftySix = 256
            <Description("320 kbps")> ThreeTwenty = 320
        End Enum
        ''' <summary>Values are Hz.</summary>
        Enum AudioFrequency
            ''' <summary>
            ''' Values are full Hz counts, so Eleven is 11025 and not 11.
            ''' </summary>
            <Description("8 kHz")> Eight = 8000
            <Description("11.025 kHz")> Eleven = 11025
            <Description("16 kHz")> Sixteen = 16000
            <Description("22.05 kHz")> TwentyTwo = 22050
            <Description("32 kHz")> ThirtyTwo = 32000
            <Description("44.1 kHz")> FortyFour = 44100
            <Description("48 kHz")> FortyEight = 48000
        End Enum
        ''' <summary>Values are channel counts.</summary>
        Enum AudioMode
            ''' <summary>
            ''' The value is the channel count, so Stereo converts directly to 2.
            ''' </summary>
            <Description("Mono")> Mono = 1
            <Description("Stereo")> Stereo = 2
        End Enum

        ReadOnly Property Format As AudioFormat
        Property Bitrate As AudioBitrate
        Property Frequency As AudioFrequency
        Property Mode As AudioMode
        ReadOnly Property Codecs As ICodec.Codec()
    End Interface

    ''' <summary>
    ''' The DirectShow filter a codec object configures; set by PTLive and PTTranscode.
    ''' </summary>
    Friend Interface ICodecInternal
        Property BaseFilter As IBaseFilter
    End Interface

    Friend Module EnumExtensions
        <Runtime.CompilerServices.Extension()>
        Friend Function GetEnumDescription(ByVal en As [Enum]) As String
            Return FriendFunctions.GetEnumDescription(en)
        End Function
    End Module
End Namespace
