Namespace PT.Media
    ''' <summary>
    ''' The slider of the Properties dialog; ValueChanged is raised when the user or code moves it.
    ''' </summary>
    Public Class PTTrackbar
        Inherits TrackBar

        ''' <summary>The dialog gives the sliders a transparent background.</summary>
        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub
    End Class
End Namespace
