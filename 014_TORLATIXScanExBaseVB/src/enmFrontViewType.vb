''' <summary>
''' What the front view window shows; stored in a window layout as its number (0 in the standard
''' layouts).
''' </summary>
Public Enum enmFrontViewType
    Photo = 0
    Panorama = 1
    View3D = 2
End Enum

''' <summary>
''' Kinds of object the analyser finds in a side scan (see clsAnalyserSettings).
''' </summary>
Public Enum enmAnalyserObjType
    Joint = 0
    Lateral = 1
End Enum
