' Declares four picture adjustments, each read and written as a Single and each paired with a
' read-only record of its support and limits.
Namespace PT.Media
    Public Interface IPTProcAmp
        Enum ProcAmpType
            Brightness = 0
            Contrast = 1
            Saturation = 2
            ''' <summary>
            ''' Hue is 4 and 3 is unused, so a table indexed by this value needs five slots.
            ''' </summary>
            Hue = 4
        End Enum

        ''' <summary>
        ''' Min, Max, Default and Step describe one adjustment, and they mean something only when
        ''' IsSupported is True.
        ''' </summary>
        Structure ProcAmpInfo
            Public IsSupported As Boolean
            Public [Min] As Single
            Public [Max] As Single
            Public [Default] As Single
            Public [Step] As Single
        End Structure

        Property Brightness As Single
        Property Contrast As Single
        Property Hue As Single
        Property Saturation As Single
        ''' <summary>
        ''' Each Info property gives the bounds for the same-named property above.
        ''' </summary>
        ReadOnly Property BrightnessInfo As ProcAmpInfo
        ReadOnly Property ContrastInfo As ProcAmpInfo
        ReadOnly Property HueInfo As ProcAmpInfo
        ReadOnly Property SaturationInfo As ProcAmpInfo

    End Interface
End Namespace
