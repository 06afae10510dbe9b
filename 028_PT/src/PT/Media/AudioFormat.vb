Namespace PT.Media
''' <summary>
''' Types of audio formats
''' </summary>
Public Enum AudioFormat
    <Description("WAV Audio")> WAV = 0
    <Description("MP3 Audio")> MP3 = 1
    ''' <summary>
    ''' 3ivx MPEG Audio
    ''' </summary>
    <Description("3ivx Audio")> Thrivx = 2
    ''' <summary>
    ''' Vitec MPEG Audio
    ''' </summary>
    <Description("Vitec MPEG Audio")> VitecAudio = 3
    <Description("Windows Media Audio")> WindowsMedia = 4
    <Description("Vorbis Audio")> Vorbis = 5
    <Description("AAC Audio")> AAC = 6
End Enum
End Namespace
