' Stands in for PTPanoView (PT.Video), the MIRAVEL Panoramo viewer that Prisma drives: a plain
' viewer that keeps what it is given (film, owners, position) and draws nothing; both playback
' directions are available. The video and 3-D jobs (later issues) give it its work.
Namespace PT.Video
Public Class PTPanoView
    Implements IDisposable
    Public Event LocationChanged()
    Public Property AutoSave As Boolean
    Public Property ReadableUnfoldedOwner As Integer
    Public Property ReadOnlyUnfoldedOwner As Integer
    Public Property ReadableOwner As Integer
    Public Property ReadOnlyOwner As Integer
    Public Property Location As Single
    Public Property Angle As Single
    Public Property PositionDegrees As Single
    Public Property PositionHours As Single
    Public Property PanoramoPath As String = ""
    Public ReadOnly Property ReadableAvailable As Boolean = True
    Public ReadOnly Property ReadOnlyAvailable As Boolean = True
    Public ReadOnly Property CurrentNavigationString As String = ""
    Public Function HasPointCloud() As Boolean
    End Function
    Public Function OpenPointCloud(ByVal AppPath As String) As Boolean
    End Function
    Public Function Measure3D() As Boolean
    End Function
    Public Sub ProcessNavigationString(ByVal Nav As String)
    End Sub
    Public Function MakeBMP(ByVal FilePath As String, ByVal a As Boolean, ByVal b As Boolean) As Boolean
    End Function
    Public Sub InitializeReadable()
    End Sub
    Public Sub InitializeReadOnly()
    End Sub
    Public Sub Initialize3D(ByVal Key As String)
    End Sub
    Public Function ShowPanoramo() As Boolean
    End Function
    Public Sub ShowSettings()
    End Sub
    Public Function ShowUnfolded() As Boolean
    End Function
    Public Sub Resize()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
End Namespace
