' Lists the output video formats, each with a display caption in a Description attribute, and the
' image formats.
Imports System.ComponentModel

Namespace PT.Media
    Public Enum VideoFormat
        <Description("AVI Video")> AVI = 0
        <Description("3ivx Video")> Thrivx
        <Description("Vitec MPEG-1 Video")> VitecMPEG1
        <Description("Vitec MPEG-2 Video")> VitecMPEG2
        <Description("Windows Media Video")> WindowsMedia
        <Description("WebM VP8 Video")> WebMVP8 ' Windows only
        <Description("MJPEG Video")> MJPEG
        <Description("H.264 Video")> H264 ' Windows only

    End Enum


    ''' <summary>
    ''' These numbers differ from IPTPlayback.ImageFormat: Png is 4 here but 5 there, so casting 4
    ''' across by value gives JPEG.
    ''' </summary>
    Public Enum ImageFormat
        Bmp = 0
        Gif = 1
        Jpeg = 2
        Png = 4
        Tiff = 8
        Wmf = 16
    End Enum
End Namespace
