' Holds the file names of the MP4 muxing and encoding filters and of the two colour-conversion
' filters.
Namespace PT.Media
Friend Module VisioForge
    'Mpeg4 (DivX)
    Friend Const VisioForgeMuxerFilename As String = "VisioForge_MP4_Filters.ax"
    ''' <summary>
    ''' The muxer and both encoders share one file.
    ''' </summary>
    Friend Const VisioForgeH264EncoderFilename As String = "VisioForge_MP4_Filters.ax"
    Friend Const VisioForgeAACEncoderFilename As String = "VisioForge_MP4_Filters.ax"

    'Used by source filters
    Friend Const VisioForgeRGB2YUVFilename As String = "VisioForge_RGB2YUV.ax"
    Friend Const VisioForgeYUV2RGBFilename As String = "VisioForge_YUV2RGB.ax"
End Module
End Namespace
