' Defines the COM-visible contract for a playback object: play and pause, frame position,
' snapshots and panomorph pan/tilt/zoom control. Members marked ComVisible(False) are hidden from
' COM clients and stay usable only from .NET.
Imports System.Runtime.InteropServices
Imports System.Security

Namespace PT.Media
    <ComVisible(True), Guid("D7FD9978-C05D-4E6D-9768-6B1EFC98A3AD")>
    Public Interface IPTPlayback
        Sub ShowProperties()
        Sub PanomorphUpdatePTZDefault()
        Sub PanomorphUpdatePTZ(ByVal panValue As Single, ByVal tiltValue As Single, ByVal zoomValue As Single, ByVal Relative As Boolean)
        Property PanomorphVideo() As Boolean
        <ComVisible(False)> ReadOnly Property LastFrameNumber() As Long
        <ComVisible(False)> Property CurrentFrame() As Long
        Function Pause() As Boolean
        Function Play() As Boolean
        ''' <summary>
        ''' This overload is hidden from COM, so COM callers take snapshots only through the
        ''' overload below, which writes to a path.
        ''' </summary>
        <ComVisible(False)> Function MakeSnapshot(Optional ByVal WithOverlay As Boolean = False) As Bitmap
        Function MakeSnapshot(ByVal TargetPath As String, ByVal Type As ImageFormat, Optional ByVal Overwrite As Boolean = False, Optional ByVal WithOverlay As Boolean = False) As Boolean

        Enum ImageFormat
            BMP = 0
            EMF = 1
            GIF = 2
            ICON = 3
            JPEG = 4
            PNG = 5
            TIFF = 6
            WMF = 7
        End Enum

        ''' <summary>
        ''' The numeric order is Stopped 0, Paused 1, Running 2, which differs from the listed
        ''' order, so compare states by value.
        ''' </summary>
        Enum State
            Stopped = 0
            Running = 2
            Paused = 1
        End Enum
    End Interface
End Namespace
