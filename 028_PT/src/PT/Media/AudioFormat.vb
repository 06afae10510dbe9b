Namespace PT.Media
''' <summary>
''' Types of audio formats
''' </summary>
Public Enum AudioFormat
    ''' <summary>
    ''' Vitec MPEG Audio
    ''' </summary>
    VitecAudio = 0
    ''' <summary>
    ''' 3ivx MPEG Audio
    ''' </summary>
    Thrivx = 1
End Enum
End Namespace
