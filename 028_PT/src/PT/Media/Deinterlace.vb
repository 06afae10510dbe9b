Namespace PT.Media
''' <summary>
''' File name only, with no directory part.
''' </summary>
Friend Module Deinterlace
    ''' <summary>
    ''' Used to identify or search for the deinterlace filter dll
    ''' </summary>
    Friend Const DeinterlaceFilterFilename = "DeinterlaceAdvanced.ax"
End Module
End Namespace
