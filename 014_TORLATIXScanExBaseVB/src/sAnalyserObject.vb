''' <summary>
''' Holds one analyser object as a value: its kind, its index among objects of that kind, integer
''' millimetre sizes and an integer probability.
''' </summary>
Public Structure sAnalyserObject
    Public eType As enmAnalyserObjType
    Public iIndexOfType As Integer
    Public iDistMM As Integer
    Public iWidthMM As Integer
    Public iUnfoldMM As Integer
    Public iHeightMM As Integer
    Public iProbability As Integer
End Structure
