' Holds the file names of the MPEG-4 demultiplexer, AAC decoder and H.264 decoder filters.
Namespace PT.Media
Friend Module MainConcept
    'Mpeg4 (DivX)
    Friend Const MainConceptMP4DemuxFilename As String = "mc_demux_mp4_ds.ax"

    'Audio
    Friend Const MainConceptAACDecoderFilename As String = "mc_dec_aac_ds.ax"

    'Video
    Friend Const MainConceptH264DecoderFilename As String = "mc_dec_avc_ds.ax"
End Module
End Namespace
