' Holds the file name of the library providing an MPEG-4 demultiplexer.
Namespace PT.Media
Friend Module GDCL
    'Mpeg4 (DivX)
    Friend Const GDCLMPEG4DemuxFilename As String = "mp4demux.dll"
End Module
End Namespace
