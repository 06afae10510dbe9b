Imports System.Runtime.InteropServices

Namespace TORVOTEC.Media
''' <summary>
''' Represents the interface exposed by the TORVOTEC Panomorph ActiveX control
''' </summary>
<ComVisible(True)>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
<Guid("9878CD10-C310-44BE-B045-BDD0F2B89A7B")> _
Partial Public Interface IRenviDex
    ''' <summary>
    ''' Gets or sets the legacy control's ActiveX window handle (hwnd) for legacy usage
    ''' </summary>
    Property UnfoldedDisplayHwnd() As Int32

    ''' <summary>
    ''' Gets or sets the legacy control's ActiveX window handle (hwnd) for legacy usage
    ''' </summary>
    Property DisplayHwnd() As Int32

    ''' <summary>
    ''' Gets or sets the control's ActiveX window handle (hwnd) for .NET usage
    ''' </summary>
    <ComVisible(False)>
    Property DisplayHandle() As IntPtr

    ''' <summary>
    ''' Gets or sets the control's ActiveX window handle (hwnd) for .NET usage
    ''' </summary>
    <ComVisible(False)>
    Property UnfoldedDisplayHandle() As IntPtr

    ''' <summary>
    ''' Plays the loaded video pipe from a given location over a given range
    ''' </summary>
    Function PlayPipe(ByVal StartLocation As Single, ByVal EndLocation As Single, Optional ByVal [Loop] As Boolean = False, Optional ByVal PlayDirectionForward As Boolean = True) As Boolean

    ''' <summary>
    ''' Plays the loaded video pipe from a given location over a given range
    ''' </summary>
    <ComVisible(False)>
    Function PlayPipe(Optional ByVal StartLocation As Single? = Nothing, Optional ByVal EndLocation As Single? = Nothing, Optional ByVal [Loop] As Boolean = False, Optional ByVal PlayDirectionForward As Boolean = True) As Boolean

    ''' <summary>
    ''' Returns a bitmap of the unfolded panomorphic view
    ''' </summary>
    <ComVisible(False)>
    Function MakeBMP() As System.Drawing.Image

    ''' <summary>
    ''' Saves a bitmap of the unfolded panomorphic view
    ''' </summary>
    Function MakeBMP(ByVal FilePath As String) As Boolean
    ''' <summary>
    ''' Loads the pipe.
    ''' </summary>
    Function LoadPipe() As Boolean


    ''' <summary>
    ''' This is the Single-precision twin for COM callers, since the Double version below is hidden
    ''' from COM.
    ''' </summary>
    Function RadiansToDegreesVB(ByVal radians As Single) As Single

    Function DegreesToRadiansVB(ByVal degrees As Single) As Single

    <ComVisible(False)>
    Function RadiansToDegrees(ByVal radians As Double) As Double

    <ComVisible(False)>
    Function DegreesToRadians(ByVal degrees As Double) As Double

    Function GetCurrentClockPosition() As Integer

    Sub SetCurrentClockPosition(ByVal Clock As Integer)

    <ComVisible(False)>
    Sub GetYawPitchRollForClockPosition(ByVal Clock As Integer, ByRef Yaw As Double, ByRef Pitch As Double, ByRef Roll As Double)

    ''' <summary>
    ''' This returns Single ByRef results for COM callers, because the Double overload above is
    ''' hidden from COM.
    ''' </summary>
    Sub GetYawPitchRollForClockPositionVB(ByVal Clock As Integer, ByRef Yaw As Single, ByRef Pitch As Single, ByRef Roll As Single)

    ''' <summary>
    ''' Halts the play of the pipe before the end location is hit.
    ''' </summary>
    Sub CancelPlay()


    ''' <summary>
    ''' Unloads the pipe but does not reset the control settings.
    ''' </summary>
    Sub UnloadPipe()

    ''' <summary>
    ''' The image formats that can be used when saving a bitmap.
    ''' </summary>
    Enum ImageFormat
        ''' <summary>
        ''' Members take implicit values 0 to 7 in this order, and COM callers pass the numbers, so
        ''' new members belong at the end.
        ''' </summary>
        BMP
        EMF
        GIF
        ICON
        JPEG
        PNG
        TIFF
        WMF
    End Enum

    ''' <summary>
    ''' The types of fog formats.
    ''' </summary>
    Enum FogFormat
        ''' <summary>
        ''' None is 0, the default for an unset field; the order fixes the numbers COM callers pass.
        ''' </summary>
        None
        Exponential
        ExponentialSq
        Linear
    End Enum

    ''' <summary>
    ''' Specifies the pixel format of the image.
    ''' </summary>
    Enum PixelFormat
        ''' <summary>
        ''' These values equal those of the same names in System.Drawing.Imaging.PixelFormat, so a
        ''' direct cast keeps their meaning; changing one breaks that match.
        ''' </summary>
        DontCare = &H0
        [Format16bppRgb555] = &H21005
        [Format16bppRgb565] = &H21006
        [Format24bppRgb] = &H21808
        [Format32bppArgb] = &H26200A
        [Format32bppRgb] = &H22009
    End Enum

End Interface
End Namespace
