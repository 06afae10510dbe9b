' Plays a media file or http address through a DirectShow filter graph and exposes it as a
' COM-visible player with seeking, frame counting, rate, volume, balance, snapshots and panomorph
' pan-tilt-zoom. Many public members first call InitializeFilterGraph, which builds the graph
' lazily from MediaFilePath and rebuilds it only when the loaded path or the sample-grabber
' setting no longer matches; FreeResources(False) tears it down. A built graph runs the source,
' optional MP4 demux and decoders, an optional sample grabber (sometimes behind a YUV-to-RGB
' filter) and the video mixing renderer. The grabber and renderer are handed to the overlay and
' rendering helper objects. A background thread polls every 100 ms and tracks the frame number to
' raise FrameChanged and PlaybackFinished.
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports System
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms

Imports PT.Media

Imports DirectShowLib
Imports DirectShowLib.DMO

Imports System.Threading

Namespace PT.Media
''' <summary>
''' The three GUID constants below are passed to ComClass and fix the class, interface and event
''' interface identities that COM clients bind to, so changing them leaves those clients unable to
''' find this class.
''' </summary>
<ComClass(PTPlayback.ClassId, PTPlayback.InterfaceId, PTPlayback.EventsId)> _
Public Class PTPlayback
    Implements IPTPlayback
    Implements IDisposable

    Public Const ClassId As String = "2872e50f-5b12-4615-9076-b2bd44b52d04"
    Public Const InterfaceId As String = "d699e70e-5f30-4ba5-80ea-c82125a0f4b6"
    Public Const EventsId As String = "c6b52bc3-435a-446f-b671-e3e0a4764658"

#Region "Class events"

    ''' <summary>
    ''' Raised by ThreadCheck whenever the polled frame number differs from the last one seen.
    ''' </summary>
    Public Event FrameChanged As EventHandler

    ''' <summary>
    ''' Raised once each time the polled frame reaches a positive LastFrameNumber, with that frame
    ''' count as LastFrame. It is armed again only after the frame number changes.
    ''' </summary>
    Public Event PlaybackFinished(ByVal sender As Object, ByVal LastFrame As Long, ByVal e As EventArgs)

#End Region

#Region "PRIVATE DECLARATIONS"

    ''' <summary>
    ''' The overlay and rendering helpers live as long as the instance. After each graph build they
    ''' receive the sample grabber and the mixing renderer, and they are cleared before any
    ''' teardown. Only FreeResources(True) disposes them.
    ''' </summary>
    Private mobjOverlay As PTOverlay = Nothing
    Private mobjRendering As PTRendering = Nothing

    ''' <summary>
    ''' Polling thread that runs FrameThread. It is started at the end of each successful build and
    ''' stopped by FreeResources(False).
    ''' </summary>
    Private mthdFrame As Threading.Thread = Nothing
    Private mstrPath As String = ""

    ''' <summary>
    ''' Cached audio settings. The getters refresh them from the graph and the setters clamp them.
    ''' Each build reapplies them, so they survive rebuilds and can be set before a graph exists.
    ''' </summary>
    Private mintVolume As Integer = 0
    Private mintBalance As Integer = 0
    ''' <summary>
    ''' Loop flag for FrameThread. FreeResources(False) clears it before it aborts the thread.
    ''' </summary>
    Private mbolThreadContinue As Boolean = False

    ''' <summary>
    ''' Request flag raised only for the duration of InitializeASFFilterGraph. It also stops a
    ''' second ASF fallback when rendering fails again.
    ''' </summary>
    Private mbolSetUseASFReader As Boolean = False

    ''' <summary>
    ''' Once set from the request flag this stays True for the instance, so every later graph uses
    ''' the ASF reader instead of the async or URL reader.
    ''' </summary>
    Private mbolUseASFReader As Boolean = False
    Private mbolUseOverlayFilter As Boolean = True
    Private mbolUseSampleGrabber As Boolean = True

    ''' <summary>
    ''' Set when the audio renderer was removed so that a higher rate would be accepted.
    ''' FreeResources(False) resets it. It tells the PlaybackRate setter to rebuild the graph with
    ''' audio once the rate drops to 1 or below.
    ''' </summary>
    Private mbolAudioRemoved As Boolean = False

    ''' <summary>
    ''' Updated by ThreadCheck. It is True while the graph runs and the frame number has changed
    ''' within the last few polls.
    ''' </summary>
    Private mbolPlaying As Boolean = False

#Region "DirectShow filters"

    ''' <summary>
    ''' Graph builder; Nothing means no graph exists. The control, seeking and audio interfaces used
    ''' throughout are obtained by casting this object.
    ''' </summary>
    Private migb As IGraphBuilder = Nothing
    ''' <summary>
    ''' Registers the graph in the Running Object Table while the graph exists; FreeResources
    ''' disposes it.
    ''' </summary>
    Private mRot As DsROTEntry = Nothing
    Private mifsSource As IFileSourceFilter = Nothing
    Private mvmrRenderer As IBaseFilter = Nothing
    ''' <summary>
    ''' Sample grabber spliced in front of the renderer when snapshots or panomorph video are
    ''' wanted. Its presence is what InitializeFilterGraph compares to decide whether to rebuild.
    ''' </summary>
    Private misgSnapshot As ISampleGrabber = Nothing
    Private mPanomorph As PanomorphSample = Nothing
    Private mYUVRGB As IBaseFilter = Nothing
    ''' <summary>
    ''' Module handles returned by CreateCOMFilterFromPath for filters loaded from .ax files beside
    ''' the executable. Each is freed with FreeCOMFilter only after its filter object has been
    ''' released.
    ''' </summary>
    Private mintYUVRGB As IntPtr = IntPtr.Zero

    Private mMP4Demux As IBaseFilter = Nothing
    Private mintMP4Demux As IntPtr = IntPtr.Zero
    Private mMP4Decoder As IBaseFilter = Nothing
    Private mintMP4Decoder As IntPtr = IntPtr.Zero
    Private mAACDecoder As IBaseFilter = Nothing
    Private mintAACDecoder As IntPtr = IntPtr.Zero


#End Region

    ''' <summary>
    ''' Callback that keeps the latest frame images and the overlay bitmap. It is either the grabber
    ''' callback itself or receives its frames from the panomorph sample.
    ''' </summary>
    Private msampleSnapshot As SampleGrabberCallback = Nothing

    ''' <summary>
    ''' Set at the start of Dispose, so that a ThreadCheck already queued on the UI thread does
    ''' nothing.
    ''' </summary>
    Private mbolDisposing As Boolean = False

#End Region

    ''' <summary>
    ''' Only the helper objects are created here. No graph exists until a member that calls
    ''' InitializeFilterGraph runs with MediaFilePath set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        mobjOverlay = New PTOverlay
        mobjRendering = New PTRendering
    End Sub

#Region "PTZ (Panomorphic Pan Tilt Zoom)"

    ''' <summary>
    ''' Shows the properties dialog modally for this player. Any exception is shown in a message box
    ''' instead of propagating, and the dialog is disposed in every case.
    ''' </summary>
    Public Sub ShowProperties() Implements IPTPlayback.ShowProperties
        Dim dlgProperties As Properties = Nothing

        Try
            dlgProperties = New Properties

            dlgProperties.Playback = Me

            dlgProperties.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Error in ShowProperties." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If (dlgProperties IsNot Nothing) Then

                dlgProperties.Dispose()
            End If
            dlgProperties = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets pan and tilt to 0 and zoom to the fixed default as an absolute update; does nothing
    ''' without a panomorph sample.
    ''' </summary>
    Public Sub PanomorphUpdatePTZDefault() Implements IPTPlayback.PanomorphUpdatePTZDefault
        If mPanomorph IsNot Nothing Then

            mPanomorph.UpdatePanTiltZoom(0, 0, 158.8, False)

            ' When not running, stopping and then pausing makes the paused graph cue a frame
            ' through the grabber again, so the new view is drawn without starting playback.
            If (PlaybackState <> IPTPlayback.State.Running) Then

                DirectCast(migb, IMediaControl).Stop()
                DirectCast(migb, IMediaControl).Pause()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Passes pan, tilt, zoom and Relative unchanged to the panomorph sample, then refreshes the
    ''' still frame the same way as the default reset. It is a no-op without panomorph media.
    ''' </summary>
    Public Sub PanomorphUpdatePTZ(ByVal panValue As Single, ByVal tiltValue As Single, ByVal zoomValue As Single, ByVal Relative As Boolean) Implements IPTPlayback.PanomorphUpdatePTZ
        If mPanomorph IsNot Nothing Then

            mPanomorph.UpdatePanTiltZoom(panValue, tiltValue, zoomValue, Relative)

            If (PlaybackState <> IPTPlayback.State.Running) Then

                DirectCast(migb, IMediaControl).Stop()
                DirectCast(migb, IMediaControl).Pause()
            End If

        End If

    End Sub

#End Region

#Region "PTPlayback resample"

    ''' <summary>
    ''' Seeks to the current position so that the graph delivers the frame there again. It neither
    ''' builds the graph nor reports failure, and returns silently when the position cannot be read.
    ''' </summary>
    Public Sub Resample()
        If (migb Is Nothing) Then

            Exit Sub
        End If

        Dim hr As Int32
        Dim CurrentPosition As Long = 0

        hr = DirectCast(migb, IMediaSeeking).GetCurrentPosition(CurrentPosition)
        If hr < 0 Then

            Exit Sub
        End If

        hr = DirectCast(migb, IMediaSeeking).SetPositions(DsLong.FromInt64(CurrentPosition), _
                               AMSeekingSeekingFlags.AbsolutePositioning, _
                               Nothing, _
                               AMSeekingSeekingFlags.NoPositioning _
                               )

    End Sub

#End Region

#Region "PTPlayback public properties"

    ''' <summary>
    ''' When True, each build adds MP4 demux, H.264 and AAC decoder filters before rendering, and
    ''' removes the unused ones afterwards. Changing it does not rebuild an existing graph.
    ''' </summary>
    Private _CreateMP4Demux As Boolean = True
    Public Property CreateMP4Demux As Boolean
        Get
            Return _CreateMP4Demux

        End Get
        Set(ByVal value As Boolean)
            _CreateMP4Demux = value

        End Set
    End Property

    ''' <summary>
    ''' Transparent overlay bitmap created at the video size during the build; Nothing when no
    ''' snapshot callback exists. Reading it does not build the graph.
    ''' </summary>
    Public ReadOnly Property OverlayImage() As System.Drawing.Bitmap

        Get

            If (msampleSnapshot Is Nothing) Then

                Return Nothing
            Else

                Return msampleSnapshot.OverlayImage
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only while a panomorph sample exists for the current graph, which needs PanomorphVideo
    ''' set and a grabber that connected.
    ''' </summary>
    Public ReadOnly Property IsPanormorphMedia() As Boolean
        Get
            Return (mPanomorph IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Requests panomorph processing for the next build, and a build without video resets it to
    ''' False. Setting it does not rebuild by itself, but the next InitializeFilterGraph call does
    ''' when grabber presence must change.
    ''' </summary>
    Private _PanomorphVideo As Boolean = False
    Public Property PanomorphVideo As Boolean Implements IPTPlayback.PanomorphVideo
        Get
            Return _PanomorphVideo
        End Get
        Set(ByVal value As Boolean)

            _PanomorphVideo = value
        End Set
    End Property

    ''' <summary>
    ''' The getter builds or checks the graph first, so it reports False after a build that found no
    ''' video. The setter rebuilds when grabber presence must change, and only the setter lets build
    ''' errors propagate.
    ''' </summary>
    Public Property UseSampleGrabber As Boolean

        Get
            Try
                InitializeFilterGraph()
            Catch ex As Exception
            End Try

            Return mbolUseSampleGrabber
        End Get
        Set(ByVal value As Boolean)

            mbolUseSampleGrabber = value

            InitializeFilterGraph()
        End Set
    End Property

    ''' <summary>
    ''' The rebuild check compares only grabber presence, so changing this flag alone leaves an
    ''' existing graph as it is. A build without video clears the flag.
    ''' </summary>
    Public Property UseOverlayFilter As Boolean

        Get

            Try
                InitializeFilterGraph()
            Catch ex As Exception
            End Try

            Return mbolUseOverlayFilter
        End Get
        Set(ByVal value As Boolean)

            mbolUseOverlayFilter = value

            InitializeFilterGraph()
        End Set
    End Property

    ''' <summary>
    ''' Reflects the polling thread's estimate, not the graph state. It turns False after several
    ''' polls with an unchanged frame, even while the graph runs.
    ''' </summary>
    Public ReadOnly Property Playing() As Boolean
        Get
            Return mbolPlaying
        End Get
    End Property

    ''' <summary>
    ''' Waits up to 1000 ms for a state transition to finish. The graph's FilterState is returned
    ''' through an implicit enum conversion, so the two enums must keep the same numeric values. No
    ''' graph or any failure reports Stopped.
    ''' </summary>
    Public ReadOnly Property PlaybackState() As IPTPlayback.State
        Get

            Dim fltsState As FilterState = FilterState.Stopped

            Try
                InitializeFilterGraph()
                If (migb Is Nothing) Then

                    Return IPTPlayback.State.Stopped
                End If

                If DirectCast(migb, IMediaControl).GetState(1000, fltsState) >= 0 Then

                    Return fltsState
                End If
            Catch ex As Exception
            End Try

            Return IPTPlayback.State.Stopped
        End Get
    End Property

    Public ReadOnly Property Overlay() As PTOverlay
        Get
            Try
                InitializeFilterGraph()
            Catch ex As Exception
            End Try

            Return mobjOverlay
        End Get
    End Property

    Public ReadOnly Property Rendering() As PTRendering
        Get

            Try
                InitializeFilterGraph()
            Catch ex As Exception
            End Try

            Return mobjRendering
        End Get
    End Property

    ''' <summary>
    ''' Values are in hundredths of a decibel as IBasicAudio uses them, from 0 for full volume down
    ''' to -10000 for silence. Without a graph the cached value is returned.
    ''' </summary>
    Public Property Volume As Integer

        Get
            Dim intVolume As Integer = 0

            Try
                InitializeFilterGraph()

                If migb IsNot Nothing Then

                    If DirectCast(migb, IBasicAudio).get_Volume(intVolume) >= 0 Then

                        mintVolume = intVolume
                    End If
                End If
            Catch ex As Exception
            End Try

            Return mintVolume
        End Get

        Set(ByVal value As Integer)

            InitializeFilterGraph()

            mintVolume = value


            ' The value is clamped to -10000..0, so 500 becomes 0 and -12000 becomes -10000.
            ' Without a graph it is only cached, and the next build applies it.
            If mintVolume > 0 Then

                mintVolume = 0
            End If

            If mintVolume < (-10000) Then

                mintVolume = (-10000)
            End If

            If migb IsNot Nothing Then

                DirectCast(migb, IBasicAudio).put_Volume(mintVolume)

                ' Reads the volume back so that the cache holds what the graph accepted.
                mintVolume = Volume
            End If

        End Set

    End Property

    ''' <summary>
    ''' Muted means the volume sits at the floor of -10000.
    ''' </summary>
    Public Property Mute() As Boolean

        Get
            Try
                InitializeFilterGraph()
            Catch
            End Try

            Return (Volume <= -10000)
        End Get
        Set(ByVal value As Boolean)

            ' Static local that shadows the field of the same name. It keeps the volume from
            ' before muting so that unmuting restores it.
            Static mintVolume As Integer = 0

            InitializeFilterGraph()

            ' Only a real change acts, so muting twice does not overwrite the saved volume with
            ' -10000.
            If (Me.Mute <> value) Then

                If value Then

                    mintVolume = Volume

                    Volume = -10000
                Else

                    Volume = mintVolume
                End If
            End If

        End Set

    End Property

    ''' <summary>
    ''' Balance runs from -10000 (left only) through 0 (centred) to 10000 (right only). It is
    ''' cached, read back and reapplied after builds in the same way as Volume.
    ''' </summary>
    Public Property Balance As Integer

        Get
            Dim intBalance As Integer = 0

            Try

                InitializeFilterGraph()

                If migb IsNot Nothing Then

                    If DirectCast(migb, IBasicAudio).get_Balance(intBalance) >= 0 Then

                        mintBalance = intBalance
                    End If
                End If

            Catch ex As Exception
            End Try

            Return mintBalance
        End Get

        Set(ByVal value As Integer)

            InitializeFilterGraph()

            mintBalance = value

            ' Clamped to -10000..10000, so 12000 becomes 10000 and -15000 becomes -10000.
            If mintBalance > 10000 Then

                mintBalance = 10000
            End If

            If mintBalance < (-10000) Then

                mintBalance = (-10000)
            End If

            If migb IsNot Nothing Then

                DirectCast(migb, IBasicAudio).put_Balance(mintBalance)

                mintBalance = Balance
            End If

        End Set

    End Property

    ''' <summary>
    ''' Names of all filters in the current graph in enumeration order, building the graph first. It
    ''' is an empty array when there is no graph or the enumeration fails.
    ''' </summary>
    Public ReadOnly Property FiltersUsed() As String()
        Get
            Dim strPTFilters() As String
            Dim strFilterNames As List(Of String) = Nothing

            Dim ienumFilters As IEnumFilters = Nothing
            Dim fltFilter(0) As IBaseFilter

            Dim intFetched As IntPtr = IntPtr.Zero

            Try
                InitializeFilterGraph()

                If migb Is Nothing Then

                    Return New String() {}
                End If

                If migb.EnumFilters(ienumFilters) < 0 Then

                    Return New String() {}
                End If

                strFilterNames = New List(Of String)

                ienumFilters.Reset()
                ' Next also returns a non-negative code once the enumeration is exhausted, so the
                ' end is detected by an empty slot rather than by the return value.
                While (ienumFilters.Next(1, fltFilter, intFetched) >= 0)

                    If fltFilter Is Nothing OrElse fltFilter.GetLength(0) <= 0 Then

                        Exit While
                    End If

                    If fltFilter(0) Is Nothing Then

                        Exit While
                    End If

                    Dim finfo As New FilterInfo


                    If (fltFilter(0).QueryFilterInfo(finfo) >= 0) Then

                        strFilterNames.Add(finfo.achName)
                        ' QueryFilterInfo hands back a reference to the graph, which is released
                        ' here to keep the reference count balanced.
                        If finfo.pGraph IsNot Nothing Then

                            Marshal.ReleaseComObject(finfo.pGraph)
                        End If
                    End If

                    finfo = Nothing

                    Marshal.ReleaseComObject(fltFilter(0))

                    fltFilter(0) = Nothing
                End While

                strPTFilters = strFilterNames.ToArray

                Return strPTFilters
            Catch ex As Exception
                strPTFilters = New String() {}
            Finally
                ' Releases a filter left in the slot when an exception interrupted the loop, and
                ' always releases the enumerator.
                If fltFilter IsNot Nothing Then

                    If fltFilter(0) IsNot Nothing Then

                        Marshal.ReleaseComObject(fltFilter(0))
                    End If

                    fltFilter(0) = Nothing
                End If
                If ienumFilters IsNot Nothing Then

                    Marshal.ReleaseComObject(ienumFilters)
                End If
                ienumFilters = Nothing
            End Try

            Return strPTFilters

        End Get
    End Property

    ''' <summary>
    ''' Integer view of LastFrameNumber for COM clients. A frame count beyond the Integer range
    ''' raises an overflow that is caught, giving 0.
    ''' </summary>
    Public ReadOnly Property LastFrameNumberInteger() As Integer
        Get
            Try
                Return LastFrameNumber
            Catch
            End Try

            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Converts the duration, in 100-nanosecond units, into a frame count with the rendering
    ''' helper's average frame rate: 600,000,000 units (60 s) at 30 fps gives 1800. It returns -1
    ''' without a graph or on any failure, and does not build the graph.
    ''' </summary>
    <ComVisible(False)> _
    Public ReadOnly Property LastFrameNumber() As Long Implements IPTPlayback.LastFrameNumber
        Get
            Dim duration As Long = 0

            Try

                If migb Is Nothing Then

                    Return -1
                End If

                If (DirectCast(migb, IMediaSeeking).GetDuration(duration) < 0) Then

                    Return -1
                End If

                Return Int64.Parse(Math.Round(Double.Parse(duration) / 10000000.0 * mobjRendering.AverageFrameRate, 0))

            Catch ex As Exception
            End Try

            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Integer view of CurrentFrame for COM clients; -1 when the frame cannot be read or does not
    ''' fit.
    ''' </summary>
    Public Property CurrentFrameInteger() As Integer
        Get
            Try
                Return CurrentFrame
            Catch
            End Try

            Return -1
        End Get
        Set(ByVal value As Integer)

            CurrentFrame = value

        End Set
    End Property

    ''' <summary>
    ''' Stream position in 100-nanosecond units times the average frame rate, rounded: 50,000,000 (5
    ''' s) at 25 fps is frame 125. It returns -1 without a graph or on failure.
    ''' </summary>
    <ComVisible(False)> _
    Public Property CurrentFrame() As Long Implements IPTPlayback.CurrentFrame
        Get

            Dim position As Long = 0

            Try

                If migb Is Nothing Then

                    Return -1
                End If

                If (DirectCast(migb, IMediaSeeking).GetCurrentPosition(position) < 0) Then

                    Return -1
                End If

                Return Int64.Parse(Math.Round(Double.Parse(position) / 10000000.0 * mobjRendering.AverageFrameRate, 0))

            Catch ex As Exception
            End Try

            Return -1
        End Get
        Set(ByVal value As Long)

            Dim position As New DsLong(value)

            InitializeFilterGraph()

            If migb Is Nothing Then

                Exit Property
            End If

            ' Inverse conversion: frame 125 at 25 fps becomes 50,000,000 units. The seek moves
            ' only the current position and leaves the stop position as it is.
            position = New DsLong(Int64.Parse(Math.Round(Double.Parse(position.ToInt64()) / mobjRendering.AverageFrameRate * 10000000.0, 0)))

            DirectCast(migb, IMediaSeeking).SetPositions(position, _
                                                         AMSeekingSeekingFlags.AbsolutePositioning, _
                                                         Nothing, _
                                                         AMSeekingSeekingFlags.NoPositioning)

            ' When the graph is not running, pausing after the seek shows the frame at the new
            ' position.
            If Me.PlaybackState <> IPTPlayback.State.Running Then

                Pause()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Only stores the path. The next InitializeFilterGraph call sees that it differs from the
    ''' loaded file and rebuilds. Paths starting with http are opened through the URL reader.
    ''' </summary>
    Public Property MediaFilePath() As String

        Get
            Return mstrPath
        End Get

        Set(ByVal value As String)
            mstrPath = value
        End Set

    End Property

    ''' <summary>
    ''' The getter builds the graph first, and returns 1 without a graph or on failure.
    ''' </summary>
    Public Property PlaybackRate() As Single


        Get

            Dim dblRate As Double = 1.0#
            Dim fltRate As Single = 1.0

            Try
                InitializeFilterGraph()

                If migb Is Nothing Then

                    Return 1
                End If

                DirectCast(migb, IMediaSeeking).GetRate(dblRate)

                Single.TryParse(dblRate, fltRate)

                Return fltRate
            Catch ex As Exception
            End Try

            Return 1
        End Get


        Set(ByVal value As Single)

            Dim filAudioRenderer As IBaseFilter = Nothing

            Dim intHR As Integer = 0

            Dim fltCurrentRate As Single = 1.0

            Dim playState As IPTPlayback.State = IPTPlayback.State.Stopped
            Dim currentPosition As Long = 0

            InitializeFilterGraph()

            If migb Is Nothing Then

                Exit Property
            End If

            ' A rate of 0, or a rate equal to the current one, is ignored.
            If value = 0 Then

                Exit Property
            End If

            fltCurrentRate = PlaybackRate

            If value = fltCurrentRate Then

                Exit Property
            End If

            ' Returning to normal or slower speed after the audio renderer was dropped rebuilds
            ' the graph from scratch, which restores audio. The rate, the frame and the running or
            ' paused state are then reapplied. FreeResources resets the audio-removed flag.
            If (value <= 1) And mbolAudioRemoved Then
                playState = PlaybackState
                currentPosition = CurrentFrame

                DirectCast(Me.migb, IMediaControl).Stop()

                mobjOverlay.OverlayFilter = Nothing
                mobjRendering.VMRFilter = Nothing

                FreeResources(False)

                InitializeFilterGraph()

                If migb IsNot Nothing Then DirectCast(migb, IMediaSeeking).SetRate(Double.Parse(value))

                CurrentFrame = currentPosition
                If playState = IPTPlayback.State.Running Then Play()
                If playState = IPTPlayback.State.Paused Then Pause()

            Else

                intHR = DirectCast(migb, IMediaSeeking).SetRate(Double.Parse(value))

                ' This particular failure from SetRate is handled by removing the DirectSound
                ' audio renderer and retrying with video only. Any other result is left as it is.
                ' Without an audio renderer to remove, the setter simply returns.
                If intHR = -2147220900 Then

                    playState = PlaybackState
                    currentPosition = CurrentFrame

                    filAudioRenderer = FilterUtils.FindInterface(Me.migb, FilterUtils.Interfaces.AMDirectSound)

                    If filAudioRenderer Is Nothing Then Exit Property

                    mbolAudioRemoved = True

                    DirectCast(Me.migb, IMediaControl).Stop()

                    FilterUtils.DisconnectPins(filAudioRenderer, Me.migb)

                    Me.migb.RemoveFilter(filAudioRenderer)

                    Marshal.ReleaseComObject(filAudioRenderer)

                    filAudioRenderer = Nothing

                    intHR = DirectCast(migb, IMediaSeeking).SetRate(Double.Parse(value))

                    ' Restores the frame captured before the stop, then the earlier running or
                    ' paused state.
                    CurrentFrame = currentPosition

                    If playState = IPTPlayback.State.Running Then

                        Play()
                    ElseIf playState = IPTPlayback.State.Paused Then

                        Pause()
                    End If

                End If

            End If

        End Set

    End Property

    ''' <summary>
    ''' Clears the path and tears down the graph. With an empty path, later calls that build the
    ''' graph leave it absent until MediaFilePath is set again. Always returns True.
    ''' </summary>
    Public Function Reset() As Boolean
        mstrPath = ""

        mobjOverlay.OverlayFilter = Nothing
        mobjRendering.ProcAmpFilter = Nothing
        mobjRendering.VMRFilter = Nothing

        FreeResources(False)

        Return True
    End Function

#End Region

#Region "PTPlayback public methods"

    ''' <summary>
    ''' Builds the graph if needed. Returns False without a graph or when Pause returns a negative
    ''' code; a non-negative code, even for an unfinished transition, counts as success.
    ''' </summary>
    Public Function Pause() As Boolean Implements IPTPlayback.Pause
        Dim hr As Int32 = 0

        InitializeFilterGraph()

        If migb Is Nothing Then

            Return False
        End If

        hr = DirectCast(migb, IMediaControl).Pause()

        If (hr < 0) Then

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same contract as Pause, but runs the graph.
    ''' </summary>
    Public Function Play() As Boolean Implements IPTPlayback.Play
        Dim hr As Int32 = 0


        InitializeFilterGraph()

        If migb Is Nothing Then

            Return False
        End If

        hr = DirectCast(migb, IMediaControl).Run()

        If (hr < 0) Then

            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Make a snapshot of the current frame buffer
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)> _
    Public Function MakeSnapshot(Optional ByVal WithOverlay As Boolean = False) As System.Drawing.Bitmap Implements IPTPlayback.MakeSnapshot
        ' Returns a copy of the latest frame, flipped upright because the stored rows run
        ' bottom-up, or Nothing. Sources are tried in order: the callback's cached bitmap, then
        ' its cached raw bytes, and, only without overlay, the grabber's own buffer.
        Dim bmpSnapShot As Bitmap = Nothing

        Dim amtMedia As AMMediaType = Nothing
        Dim videoInfo As VideoInfoHeader = Nothing
        Dim pxfFormat As System.Drawing.Imaging.PixelFormat = Imaging.PixelFormat.Format24bppRgb
        Dim bolPlayWhenAcquired As Boolean = False
        Dim intBufferSize As Integer = 0

        Dim intptrImage As IntPtr = IntPtr.Zero

        Try

            InitializeFilterGraph()

            If (migb Is Nothing) Then

                Return Nothing
            End If

            If (misgSnapshot Is Nothing) Then

                Return Nothing
            End If

            ' Pausing holds the frame still while it is read. The Finally block restarts playback
            ' on every return path.
            If (PlaybackState = IPTPlayback.State.Running) Then

                bolPlayWhenAcquired = True

                Pause()
            End If

            If msampleSnapshot IsNot Nothing Then

                Dim bArr As Byte() = Nothing

                If WithOverlay Then

                    If msampleSnapshot.LastBitmapOverlayedImage IsNot Nothing Then

                        Dim bmp As System.Drawing.Bitmap = msampleSnapshot.LastBitmapOverlayedImage.Clone()
                        bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
                        Return bmp
                    Else
                        bArr = msampleSnapshot.LastOverlayedImage
                    End If
                Else

                    If (msampleSnapshot.LastBitmapImage IsNot Nothing) Then

                        Dim bmp As System.Drawing.Bitmap = msampleSnapshot.LastBitmapImage.Clone()
                        bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
                        Return bmp
                    Else

                        bArr = msampleSnapshot.LastImage
                    End If
                End If

                ' Raw bytes are copied into a new bitmap whose size and pixel format come from the
                ' grabber's connected media type. YUY2 and I420 give Nothing.
                If bArr IsNot Nothing AndAlso bArr.Length > 0 Then

                    amtMedia = New AMMediaType
                    misgSnapshot.GetConnectedMediaType(amtMedia)

                    videoInfo = New VideoInfoHeader
                    Marshal.PtrToStructure(amtMedia.formatPtr, videoInfo)

                    pxfFormat = Imaging.PixelFormat.Format24bppRgb

                    If amtMedia.subType = MediaSubType.RGB555 Then

                        pxfFormat = Imaging.PixelFormat.Format16bppRgb555
                    ElseIf amtMedia.subType = MediaSubType.ARGB32 Then

                        pxfFormat = Imaging.PixelFormat.Format32bppArgb
                    ElseIf (amtMedia.subType = MediaSubType.YUY2) Or (amtMedia.subType = MediaSubType.I420) Then

                        'unsupported
                        Return Nothing

                    End If

                    bmpSnapShot = New System.Drawing.Bitmap(videoInfo.BmiHeader.Width, _
                                                            videoInfo.BmiHeader.Height, _
                                                            pxfFormat _
                                                            )

                    Dim dstData As Imaging.BitmapData = bmpSnapShot.LockBits(New Rectangle(0, 0, bmpSnapShot.Width, bmpSnapShot.Height), Imaging.ImageLockMode.ReadWrite, pxfFormat)

                    Marshal.Copy(bArr, 0, dstData.Scan0, bArr.Length)

                    bmpSnapShot.UnlockBits(dstData)

                    bmpSnapShot.RotateFlip(RotateFlipType.RotateNoneFlipY)

                    Return bmpSnapShot.Clone

                End If

            End If

            ' With overlay requested but no cached overlay image there is nothing to fall back on.
            If WithOverlay Then

                Return Nothing
            End If

            ' The first call, with a null pointer, only asks for the buffer size. The second fills
            ' the allocated block, which SetBufferSamples(True) during the build keeps available.
            If (misgSnapshot.GetCurrentBuffer(intBufferSize, IntPtr.Zero) < 0) Then

                Return Nothing
            End If

            intptrImage = Marshal.AllocCoTaskMem(intBufferSize)

            Dim hr As Int32 = misgSnapshot.GetCurrentBuffer(intBufferSize, intptrImage)

            ' Playback resumes right after the copy. The flag is cleared so that Finally does not
            ' call Play a second time.
            If bolPlayWhenAcquired Then

                bolPlayWhenAcquired = False

                Play()
            End If

            If (hr < 0) Then

                Return Nothing
            End If

            amtMedia = New AMMediaType
            misgSnapshot.GetConnectedMediaType(amtMedia)

            videoInfo = New VideoInfoHeader
            Marshal.PtrToStructure(amtMedia.formatPtr, videoInfo)

            pxfFormat = Imaging.PixelFormat.Format24bppRgb

            If amtMedia.subType = MediaSubType.RGB555 Then

                pxfFormat = Imaging.PixelFormat.Format16bppRgb555
            ElseIf (amtMedia.subType = MediaSubType.YUY2) Or (amtMedia.subType = MediaSubType.I420) Then

                'unsupported
                Return Nothing

            End If

            ' Stride is bytes per pixel × width, rounded up to a multiple of 4: 24 bpp at 640 wide gives 1920 bytes.
            bmpSnapShot = New System.Drawing.Bitmap(videoInfo.BmiHeader.Width, _
                                                    videoInfo.BmiHeader.Height, _
                                                    ((videoInfo.BmiHeader.BitCount * videoInfo.BmiHeader.Width + 31) \ 32) * 4, _
                                                    pxfFormat, _
                                                    intptrImage _
                                                    )

            bmpSnapShot.RotateFlip(RotateFlipType.RotateNoneFlipY)

            ' A clone is returned because the local bitmap is disposed, and its pixel block freed,
            ' in Finally.
            Return bmpSnapShot.Clone

        Catch ex As Exception
            Throw
        Finally
            If (bolPlayWhenAcquired) Then

                bolPlayWhenAcquired = False

                Play()
            End If

            If (Not intptrImage.Equals(IntPtr.Zero)) Then

                Marshal.FreeCoTaskMem(intptrImage)
            End If
            intptrImage = IntPtr.Zero

            If amtMedia IsNot Nothing Then

                DsUtils.FreeAMMediaType(amtMedia)
            End If
            amtMedia = Nothing

            If bmpSnapShot IsNot Nothing Then

                bmpSnapShot.Dispose()
            End If
            bmpSnapShot = Nothing

            videoInfo = Nothing
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Saves a snapshot to TargetPath in the chosen format and returns True. Returns False for an
    ''' empty path, for no snapshot, or for an existing file without Overwrite. Other errors
    ''' propagate.
    ''' </summary>
    Public Function MakeSnapshot(ByVal TargetPath As String, ByVal Type As IPTPlayback.ImageFormat, Optional ByVal Overwrite As Boolean = False, Optional ByVal WithOverlay As Boolean = False) As Boolean Implements IPTPlayback.MakeSnapshot
        Dim bmpSnapShot As Bitmap = Nothing

        Dim imgfmt As System.Drawing.Imaging.ImageFormat = Imaging.ImageFormat.Bmp

        Try
            InitializeFilterGraph()

            If (String.IsNullOrEmpty(TargetPath)) Then

                Return False
            End If

            bmpSnapShot = MakeSnapshot(WithOverlay)

            If bmpSnapShot Is Nothing Then

                Return False
            End If

            If File.Exists(TargetPath) Then

                If Overwrite Then

                    File.Delete(TargetPath)
                Else

                    Return False
                End If

            End If

            ' This second check catches a file that still exists after the delete.
            If File.Exists(TargetPath) Then

                Return False
            End If

            ' Any value not listed keeps the BMP default.
            Select Case Type
                Case IPTPlayback.ImageFormat.BMP
                    imgfmt = Imaging.ImageFormat.Bmp

                Case IPTPlayback.ImageFormat.EMF
                    imgfmt = Imaging.ImageFormat.Emf

                Case IPTPlayback.ImageFormat.GIF
                    imgfmt = Imaging.ImageFormat.Gif

                Case IPTPlayback.ImageFormat.ICON
                    imgfmt = Imaging.ImageFormat.Icon

                Case IPTPlayback.ImageFormat.JPEG
                    imgfmt = Imaging.ImageFormat.Jpeg

                Case IPTPlayback.ImageFormat.PNG
                    imgfmt = Imaging.ImageFormat.Png

                Case IPTPlayback.ImageFormat.TIFF
                    imgfmt = Imaging.ImageFormat.Tiff

                Case IPTPlayback.ImageFormat.WMF
                    imgfmt = Imaging.ImageFormat.Wmf
            End Select

            bmpSnapShot.Save(TargetPath, imgfmt)

            bmpSnapShot.Dispose()
            bmpSnapShot = Nothing

            Return True

        Catch ex As Exception
            Throw
        Finally
            If bmpSnapShot IsNot Nothing Then

                bmpSnapShot.Dispose()
            End If
            bmpSnapShot = Nothing
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Static locals persist across polls for this instance: the last frame seen, a count of
    ''' unchanged polls while running, and whether PlaybackFinished may fire. All errors end the
    ''' poll silently.
    ''' </summary>
    Private Sub ThreadCheck()
        Static stlPrevFrames As Long = (-1)
        Static stlFrames As Long = 0

        Static bolPlaybackComplete As Boolean = True

        Dim stlLength As Long

        Try
            If mbolDisposing Then

                Exit Sub
            End If

            If migb Is Nothing Then

                Exit Sub
            End If

            ' When the frame has moved, PlaybackFinished is armed again, the unchanged-poll
            ' counter is reset if the graph runs, and FrameChanged is raised.
            If stlPrevFrames <> CurrentFrame Then

                bolPlaybackComplete = True

                If (PlaybackState = IPTPlayback.State.Running) Then
                    stlFrames = 0
                    mbolPlaying = True
                Else

                    mbolPlaying = False
                End If

                stlPrevFrames = CurrentFrame

                RaiseEvent FrameChanged(Me, New EventArgs)
            Else

                ' While the frame is unchanged and the graph runs, Playing stays True for three
                ' more polls (counter 0, 1, 2) and turns False on the fourth, about 400 ms at the
                ' 100 ms interval.
                If PlaybackState = IPTPlayback.State.Running Then

                    If (stlFrames >= 3) Then

                        mbolPlaying = False
                    Else

                        mbolPlaying = True
                        stlFrames += 1
                    End If

                Else

                    mbolPlaying = False
                End If

            End If
            Try
                stlLength = LastFrameNumber

                ' Fires when the last frame seen reaches the reported length, for example frame
                ' 1800 of 1800. A length of 0 or -1 never fires.
                If stlPrevFrames >= stlLength And stlLength > 0 Then

                    If bolPlaybackComplete Then

                        RaiseEvent PlaybackFinished(Me, stlLength, New EventArgs())

                        bolPlaybackComplete = False
                    End If
                End If
            Catch ex As Exception
            End Try

        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    'multithreading delegate
    Private Delegate Sub FrameCheckDelegate()

    'threading check procedure
    Private Sub FrameThread()
        ' Loops every 100 ms until the continue flag drops or the thread is aborted. BeginInvoke
        ' queues ThreadCheck without waiting, so the state updates and events run on the rendering
        ' helper's thread whenever it asks for marshalling.
        Try

            While mbolThreadContinue

                If migb IsNot Nothing Then

                    If mobjRendering.InvokeRequired Then

                        mobjRendering.BeginInvoke(New FrameCheckDelegate(AddressOf ThreadCheck))
                    Else

                        ThreadCheck()
                    End If
                End If

                Threading.Thread.Sleep(100)
            End While

        Catch ex As Threading.ThreadAbortException

            Exit Sub
        Catch ex As Exception
        End Try

    End Sub

    'force to use ASF Reader
    Private Sub InitializeASFFilterGraph()
        ' Raises the request flag around one build so that the graph uses the ASF reader. It is
        ' called when the normal source fails to render.
        mbolSetUseASFReader = True

        InitializeFilterGraph()

        mbolSetUseASFReader = False
    End Sub

    'graph creating
    Private Sub InitializeFilterGraph()
        ' Builds the graph for MediaFilePath, or returns at once when the existing graph already
        ' holds that path (compared without case) and its grabber presence matches
        ' UseSampleGrabber or PanomorphVideo. Otherwise the old graph is freed first. Nothing is
        ' built for an empty path, a missing local file that is not an http address, or a
        ' rendering helper without a window handle. Any failure during the build frees everything
        ' and is rethrown.
        Dim hrResult As Int32 = 0

        Dim icgbGraphCapture As ICaptureGraphBuilder2 = Nothing
        Dim ivwVideoWindow As IVideoWindow = Nothing
        Dim pinPin As IPin = Nothing
        Dim pinVMROne As IPin = Nothing
        Dim pinVMRTwo As IPin = Nothing

        Try

            If (migb IsNot Nothing) AndAlso (mifsSource IsNot Nothing) Then

                Dim strPath As String = ""

                mifsSource.GetCurFile(strPath, Nothing)

                If String.IsNullOrEmpty(strPath) OrElse (strPath.ToUpper = mstrPath.ToUpper()) Then

                    ' For example, setting UseSampleGrabber to False while a grabber exists and
                    ' PanomorphVideo is False fails both tests and forces a rebuild.
                    If (((mbolUseSampleGrabber Or PanomorphVideo) AndAlso misgSnapshot IsNot Nothing) Or (((Not mbolUseSampleGrabber) AndAlso (Not PanomorphVideo)) AndAlso (misgSnapshot Is Nothing))) Then

                        Exit Sub
                    End If
                End If

            End If

            If mbolSetUseASFReader Then

                mbolUseASFReader = True
            End If

            mobjOverlay.OverlayFilter = Nothing
            mobjRendering.VMRFilter = Nothing

            FreeResources(False)

            If String.IsNullOrEmpty(mstrPath) Then

                Exit Sub
            End If

            If Not System.IO.File.Exists(mstrPath) Then

                If Not mstrPath.StartsWith("http", System.StringComparison.CurrentCultureIgnoreCase) Then

                    Exit Sub
                End If
            End If

            ' A zero handle means there is no window for the renderer yet, so no graph is built.
            If mobjRendering.Handle = 0 Then

                Exit Sub
            End If

            'create graph builder
            Try

                migb = DirectCast(New FilterGraph, IGraphBuilder)

                mRot = New DsROTEntry(migb)

            Catch ex As Exception

                Throw New PriroDorException("Error creating playback filter graph", ex, PriroDorException.ExceptionType.DirectShow)
            End Try

            ' The source is the ASF reader once requested, the URL reader for http paths, and the
            ' async file reader otherwise.
            If (mbolUseASFReader) Then

                'add ASF Reader source filter to graph
                mifsSource = DirectCast(New WMAsfReader, IFileSourceFilter)
            Else
                If mstrPath.StartsWith("http", System.StringComparison.CurrentCultureIgnoreCase) Then

                    mifsSource = DirectCast(New URLReader, IFileSourceFilter)
                Else
                    'add Async Reader source filter to graph
                    mifsSource = DirectCast(New AsyncReader, IFileSourceFilter)
                End If
            End If

            hrResult = migb.AddFilter(DirectCast(mifsSource, IBaseFilter), mstrPath)
            If hrResult < 0 Then

                FreeResources(False)

                Exit Sub
            End If

            hrResult = mifsSource.Load(mstrPath, Nothing)
            If hrResult < 0 Then

                FreeResources(False)

                Exit Sub
            End If

            ' VMR9 is preferred. If it cannot be created, the older mixing renderer is used under
            ' the same name.
            Try
                mvmrRenderer = DirectCast(New VideoMixingRenderer9, IBaseFilter)
            Catch ex As Exception
                mvmrRenderer = DirectCast(New VideoMixingRenderer, IBaseFilter)
            End Try

            hrResult = migb.AddFilter(mvmrRenderer, "VMR9")
            If hrResult < 0 Then

                FreeResources(False)

                Exit Sub
            End If

            ' Each filter is first loaded from its .ax file next to the executable and, if that
            ' yields nothing, created from its COM registration. A filter the graph refuses is
            ' released along with its module handle. An exception becomes a DirectShow exception
            ' and aborts the build.
            If CreateMP4Demux Then

                Try

                    Dim processFileName = Process.GetCurrentProcess.Modules(0).FileName

                    mintMP4Demux = FilterUtils.CreateCOMFilterFromPath(IO.Path.Combine(IO.Path.GetDirectoryName(processFileName), "mc_demux_mp4_ds.ax"), GetType(MainConceptMP4Demux).GUID, mMP4Demux)
                    If mMP4Demux Is Nothing Then
                        mMP4Demux = DirectCast(New MainConceptMP4Demux, IBaseFilter)
                    End If

                    If mMP4Demux IsNot Nothing Then

                        hrResult = migb.AddFilter(mMP4Demux, "MP4Demux")
                        If hrResult < 0 Then
                            Marshal.ReleaseComObject(mMP4Demux)
                            mMP4Demux = Nothing

                            If mintMP4Demux <> IntPtr.Zero Then
                                FilterUtils.FreeCOMFilter(mintMP4Demux)
                                mintMP4Demux = IntPtr.Zero
                            End If
                        End If

                    End If

                Catch ex As Exception
                    Throw New PriroDorException("Unable to create MainConcept MP4 Demux", ex, PriroDorException.ExceptionType.DirectShow)
                End Try

                Try

                    Dim processFileName = Process.GetCurrentProcess.Modules(0).FileName

                    mintMP4Decoder = FilterUtils.CreateCOMFilterFromPath(IO.Path.Combine(IO.Path.GetDirectoryName(processFileName), "mc_dec_avc_ds.ax"), GetType(MainConceptH264Decoder).GUID, mMP4Decoder)
                    If mMP4Decoder Is Nothing Then
                        mMP4Decoder = DirectCast(New MainConceptH264Decoder, IBaseFilter)
                    End If

                    If mMP4Decoder IsNot Nothing Then

                        hrResult = migb.AddFilter(mMP4Decoder, "MP4Decoder")
                        If hrResult < 0 Then
                            Marshal.ReleaseComObject(mMP4Decoder)
                            mMP4Decoder = Nothing

                            If mintMP4Decoder <> IntPtr.Zero Then
                                FilterUtils.FreeCOMFilter(mintMP4Decoder)
                                mintMP4Decoder = IntPtr.Zero
                            End If
                        End If

                    End If

                Catch ex As Exception
                    Throw New PriroDorException("Unable to create MainConcept H264 Decoder", ex, PriroDorException.ExceptionType.DirectShow)
                End Try

                Try

                    Dim processFileName = Process.GetCurrentProcess.Modules(0).FileName

                    mintAACDecoder = FilterUtils.CreateCOMFilterFromPath(IO.Path.Combine(IO.Path.GetDirectoryName(processFileName), "mc_dec_aac_ds.ax"), GetType(MainConceptAACDecoder).GUID, mAACDecoder)
                    If mAACDecoder Is Nothing Then
                        mAACDecoder = DirectCast(New MainConceptAACDecoder, IBaseFilter)
                    End If

                    If mAACDecoder IsNot Nothing Then

                        hrResult = migb.AddFilter(mAACDecoder, "AACDecoder")
                        If hrResult < 0 Then
                            Marshal.ReleaseComObject(mAACDecoder)
                            mAACDecoder = Nothing

                            If mintAACDecoder <> IntPtr.Zero Then
                                FilterUtils.FreeCOMFilter(mintAACDecoder)
                                mintAACDecoder = IntPtr.Zero
                            End If
                        End If

                    End If

                Catch ex As Exception
                    Throw New PriroDorException("Unable to create MainConcept AAC Decoder", ex, PriroDorException.ExceptionType.DirectShow)
                End Try

            End If 'CreateMP4Demux

            'render the stream
            pinPin = DsFindPin.ByDirection(mifsSource, PinDirection.Output, 0)
            ' Render connects the source's first output pin, using filters already in the graph
            ' where they fit. On failure the graph is freed and, unless this is already the ASF
            ' attempt, rebuilt once with the ASF reader.
            hrResult = migb.Render(pinPin)
            If hrResult < 0 Then

                FreeResources(False)

                If Not mbolSetUseASFReader Then

                    'try using asf reader instead
                    InitializeASFFilterGraph()
                End If

                Exit Sub
            End If
            If Not (pinPin Is Nothing) Then

                Marshal.ReleaseComObject(pinPin)
            End If
            pinPin = Nothing

            ' With the ASF reader, the second output pin, when present, is rendered as well.
            If mbolUseASFReader Then

                'ASF Reader rendering
                pinPin = DsFindPin.ByDirection(mifsSource, PinDirection.Output, 1)
                If pinPin IsNot Nothing Then hrResult = migb.Render(pinPin)
                If hrResult < 0 Then

                    FreeResources(False)

                    Exit Sub
                End If
                If Not (pinPin Is Nothing) Then

                    Marshal.ReleaseComObject(pinPin)
                End If
                pinPin = Nothing
            End If

            ' Added demux and decoder filters that Render left with no connected pin are removed
            ' and freed, so the graph keeps only the filters in use.
            If mMP4Demux IsNot Nothing Then

                pinVMROne = DsFindPin.ByConnectionStatus(mMP4Demux, PinConnectedStatus.Connected, 0)
                If (pinVMROne Is Nothing) Then

                    FilterUtils.DisconnectPins(mMP4Demux, migb)

                    migb.RemoveFilter(mMP4Demux)

                    Marshal.ReleaseComObject(mMP4Demux)
                    mMP4Demux = Nothing

                    If mintMP4Demux <> IntPtr.Zero Then
                        FilterUtils.FreeCOMFilter(mintMP4Demux)
                        mintMP4Demux = IntPtr.Zero
                    End If
                Else
                    Marshal.ReleaseComObject(pinVMROne)
                    pinVMROne = Nothing
                End If
            End If
            If mMP4Decoder IsNot Nothing Then

                pinVMROne = DsFindPin.ByConnectionStatus(mMP4Decoder, PinConnectedStatus.Connected, 0)
                If (pinVMROne Is Nothing) Then

                    FilterUtils.DisconnectPins(mMP4Decoder, migb)

                    migb.RemoveFilter(mMP4Decoder)

                    Marshal.ReleaseComObject(mMP4Decoder)
                    mMP4Decoder = Nothing

                    If mintMP4Decoder <> IntPtr.Zero Then
                        FilterUtils.FreeCOMFilter(mintMP4Decoder)
                        mintMP4Decoder = IntPtr.Zero
                    End If
                Else
                    Marshal.ReleaseComObject(pinVMROne)
                    pinVMROne = Nothing
                End If
            End If
            If mAACDecoder IsNot Nothing Then

                pinVMROne = DsFindPin.ByConnectionStatus(mAACDecoder, PinConnectedStatus.Connected, 0)
                If (pinVMROne Is Nothing) Then

                    FilterUtils.DisconnectPins(mAACDecoder, migb)

                    migb.RemoveFilter(mAACDecoder)

                    Marshal.ReleaseComObject(mAACDecoder)
                    mAACDecoder = Nothing

                    If mintAACDecoder <> IntPtr.Zero Then
                        FilterUtils.FreeCOMFilter(mintAACDecoder)
                        mintAACDecoder = IntPtr.Zero
                    End If
                Else
                    Marshal.ReleaseComObject(pinVMROne)
                    pinVMROne = Nothing
                End If
            End If

            ' When the mixing renderer has no connection, a filter exposing IVideoWindow is
            ' searched for downstream of the source. If one is found, it is removed and the pin
            ' that fed it is connected to the mixing renderer instead. The build fails if that
            ' connection is refused.
            pinVMROne = DsFindPin.ByConnectionStatus(mvmrRenderer, PinConnectedStatus.Connected, 0)
            If (pinVMROne Is Nothing) Then

                icgbGraphCapture = DirectCast(New CaptureGraphBuilder2, ICaptureGraphBuilder2)

                icgbGraphCapture.SetFiltergraph(migb)
                icgbGraphCapture.FindInterface(FindDirection.DownstreamOnly, DirectShowLib.MediaType.Video, mifsSource, GetType(IVideoWindow).GUID, ivwVideoWindow)
                icgbGraphCapture.SetFiltergraph(Nothing)

                Marshal.ReleaseComObject(icgbGraphCapture)
                icgbGraphCapture = Nothing

                If Not (ivwVideoWindow Is Nothing) Then

                    'remove video window renderer from graph if it is present
                    pinVMRTwo = DsFindPin.ByConnectionStatus(ivwVideoWindow, PinConnectedStatus.Connected, 0)
                    ' ConnectedTo stores the upstream output pin in pinPin for the reconnection
                    ' below.
                    pinVMRTwo.ConnectedTo(pinPin)
                    pinVMRTwo.Disconnect()
                    pinPin.Disconnect()

                    Marshal.ReleaseComObject(pinVMRTwo)
                    pinVMRTwo = Nothing

                    FilterUtils.DisconnectPins(ivwVideoWindow, migb)

                    migb.RemoveFilter(ivwVideoWindow)

                    Marshal.ReleaseComObject(ivwVideoWindow)
                    ivwVideoWindow = Nothing


                    'connect VMR to file source
                    pinVMRTwo = DsFindPin.ByDirection(mvmrRenderer, PinDirection.Input, 0)
                    hrResult = migb.Connect(pinPin, pinVMRTwo)
                    If hrResult < 0 Then

                        Throw New PriroDorException("Unable to reconnect Video Mixing Renderer 9", PriroDorException.ExceptionType.DirectShow)
                    End If

                    Marshal.ReleaseComObject(pinVMRTwo)
                    pinVMRTwo = Nothing
                    Marshal.ReleaseComObject(pinPin)
                    pinPin = Nothing

                    'connection check
                    pinVMROne = DsFindPin.ByConnectionStatus(mvmrRenderer, PinConnectedStatus.Connected, 0)
                End If

            End If


            'connection check
            If pinVMROne IsNot Nothing Then Marshal.ReleaseComObject(pinVMROne)
            ' With the renderer connected, its input link is broken so that the grabber can be
            ' inserted: upstream pin to grabber, sometimes through the YUV-to-RGB filter, then
            ' grabber to renderer. pinPin keeps the upstream output pin.
            pinVMROne = DsFindPin.ByConnectionStatus(mvmrRenderer, PinConnectedStatus.Connected, 0)
            If (pinVMROne IsNot Nothing) Then

                pinVMROne.ConnectedTo(pinPin)
                pinVMROne.Disconnect()
                pinPin.Disconnect()

                If (mbolUseSampleGrabber Or PanomorphVideo) Then

                    'add snapshot grabber if required
                    Try

                        misgSnapshot = DirectCast(New SampleGrabber, ISampleGrabber)
                    Catch ex As Exception
                        Throw New PriroDorException("Error creating sample grabber filter", ex, PriroDorException.ExceptionType.DirectShow)
                    End Try
                    hrResult = migb.AddFilter(DirectCast(misgSnapshot, IBaseFilter), "Sample Grabber")
                    If hrResult < 0 Then

                        FreeResources(False)

                        Exit Sub
                    End If

                    ' Restricts the grabber's input to RGB24 video, so an upstream pin offering
                    ' only other formats fails the direct connection below.
                    Dim mtOne As New AMMediaType
                    mtOne.majorType = DirectShowLib.MediaType.Video
                    mtOne.subType = MediaSubType.RGB24
                    hrResult = misgSnapshot.SetMediaType(mtOne)
                    DsUtils.FreeAMMediaType(mtOne)
                    mtOne = Nothing

                    Dim bolPanorphDone As Boolean = False

                    ' For panomorph video the panomorph sample receives the buffers (mode 1, the
                    ' buffer callback) and passes its output on to the snapshot callback. If it
                    ' cannot be created or registered, the snapshot callback takes the grabber
                    ' callback itself.
                    If PanomorphVideo Then

                        Try
                            mPanomorph = New PanomorphSample(mstrPath)

                            hrResult = misgSnapshot.SetCallback(mPanomorph, 1)
                            If hrResult >= 0 Then
                                bolPanorphDone = True
                            End If

                        Catch ex As Exception
                            If mPanomorph IsNot Nothing Then
                                mPanomorph.Dispose()
                            End If

                            mPanomorph = Nothing
                        End Try


                    End If

                    'set snapshot decoder callback
                    msampleSnapshot = New SampleGrabberCallback
                    If bolPanorphDone Then
                        mPanomorph.OverlayImageCallback = msampleSnapshot
                    Else
                        hrResult = misgSnapshot.SetCallback(msampleSnapshot, 1)
                    End If

                    pinVMRTwo = DsFindPin.ByDirection(misgSnapshot, PinDirection.Input, 0)
                    hrResult = migb.Connect(pinPin, pinVMRTwo)
                    ' A refused connection is retried through a YUV-to-RGB conversion filter,
                    ' loaded from its .ax file beside the executable or else from its COM
                    ' registration. Any failure here aborts the build.
                    If hrResult < 0 Then

                        'render through a YUV 2 RGB conversion filter if the connection is broken
                        'don't want to do this to speed up the filter usually

                        Dim processFileName = Process.GetCurrentProcess.Modules(0).FileName

                        mintYUVRGB = FilterUtils.CreateCOMFilterFromPath(IO.Path.Combine(IO.Path.GetDirectoryName(processFileName), "VisioForge_YUV2RGB.ax"), GetType(VisioForgeYUV2RGB).GUID, mYUVRGB)
                        If mYUVRGB Is Nothing Then

                            Try
                                mYUVRGB = DirectCast(New VisioForgeYUV2RGB, IBaseFilter)
                            Catch ex As Exception
                                Throw New PriroDorException("Error creating VisioForge YUV2RGB filter", ex, PriroDorException.ExceptionType.DirectShow)
                            End Try
                        End If

                        If mYUVRGB Is Nothing Then

                            Throw New PriroDorException("Error creating VisioForge YUV2RGB filter", PriroDorException.ExceptionType.DirectShow)
                        End If

                        'VisioForge YUV 2 RGB filter
                        hrResult = migb.AddFilter(mYUVRGB, "YUV-RGB")

                        Dim pinIn As IPin = DsFindPin.ByDirection(mYUVRGB, PinDirection.Input, 0)
                        Dim pinOut As IPin = DsFindPin.ByDirection(mYUVRGB, PinDirection.Output, 0)

                        hrResult = migb.Connect(pinPin, pinIn)
                        If hrResult < 0 Then

                            If (pinIn IsNot Nothing) Then

                                Marshal.ReleaseComObject(pinIn)
                            End If
                            pinIn = Nothing
                            If (pinOut IsNot Nothing) Then

                                Marshal.ReleaseComObject(pinOut)
                            End If
                            pinOut = Nothing

                            Throw New PriroDorException("Error connecting YUV-RGB filter to filter", PriroDorException.ExceptionType.DirectShow)
                        End If

                        hrResult = migb.Connect(pinOut, pinVMRTwo)
                        If hrResult < 0 Then

                            If (pinIn IsNot Nothing) Then

                                Marshal.ReleaseComObject(pinIn)
                            End If
                            pinIn = Nothing
                            If (pinOut IsNot Nothing) Then

                                Marshal.ReleaseComObject(pinOut)
                            End If
                            pinOut = Nothing

                            Throw New PriroDorException("Error connecting Sample Grabber filter to YUV-RGB filter", PriroDorException.ExceptionType.DirectShow)
                        End If

                        If (pinIn IsNot Nothing) Then

                            Marshal.ReleaseComObject(pinIn)
                        End If
                        pinIn = Nothing
                        If (pinOut IsNot Nothing) Then

                            Marshal.ReleaseComObject(pinOut)
                        End If
                        pinOut = Nothing

                    End If

                    If Not (pinPin Is Nothing) Then

                        Marshal.ReleaseComObject(pinPin)
                    End If
                    pinPin = Nothing

                    If Not (pinVMRTwo Is Nothing) Then

                        Marshal.ReleaseComObject(pinVMRTwo)
                    End If
                    pinVMRTwo = Nothing

                    ' Buffering keeps the last sample for GetCurrentBuffer in MakeSnapshot.
                    ' Continuous mode keeps samples flowing rather than stopping after the first
                    ' one.
                    hrResult = misgSnapshot.SetBufferSamples(True)


                    hrResult = misgSnapshot.SetOneShot(False)


                    ' The connected format sizes a transparent overlay bitmap to the video and
                    ' sets the pixel format the callback uses. RGB555 and ARGB32 map to their GDI+
                    ' formats, and everything else to 24-bit RGB.
                    Dim mtTwo As New AMMediaType
                    Try
                        misgSnapshot.GetConnectedMediaType(mtTwo)

                        Dim videoInfo As New VideoInfoHeader
                        Marshal.PtrToStructure(mtTwo.formatPtr, videoInfo)

                        Dim pxfFormat As System.Drawing.Imaging.PixelFormat = Imaging.PixelFormat.Format24bppRgb

                        If mtTwo.subType = MediaSubType.RGB555 Then

                            pxfFormat = Imaging.PixelFormat.Format16bppRgb555
                        ElseIf mtTwo.subType = MediaSubType.ARGB32 Then

                            pxfFormat = Imaging.PixelFormat.Format32bppArgb
                        End If

                        msampleSnapshot.OverlayImageFormat = pxfFormat

                        msampleSnapshot.OverlayImage = New System.Drawing.Bitmap(videoInfo.BmiHeader.Width, videoInfo.BmiHeader.Height)

                        Using g = Graphics.FromImage(msampleSnapshot.OverlayImage)

                            g.Clear(Color.Transparent)
                        End Using

                    Catch ex As Exception
                        Throw ex
                    Finally
                        If mtTwo IsNot Nothing Then

                            DsUtils.FreeAMMediaType(mtTwo)
                            mtTwo = Nothing
                        End If

                    End Try

                    ' From here on, the grabber's output, not the upstream pin, is what connects
                    ' to the renderer.
                    pinPin = DsFindPin.ByDirection(misgSnapshot, PinDirection.Output, 0)
                End If

                ' Without a grabber, pinPin is still the upstream pin, and this simply restores
                ' the original link.
                hrResult = migb.Connect(pinPin, pinVMROne)
                If hrResult < 0 Then

                    Throw New PriroDorException("Error connecting video mixing renderer", PriroDorException.ExceptionType.DirectShow)
                End If
            Else

                ' No video reached the renderer, as with an audio-only source. Snapshot, overlay
                ' and panomorph handling are turned off, and these flags stay False for later
                ' graphs until they are set again.
                mbolUseSampleGrabber = False
                mbolUseOverlayFilter = False
                _PanomorphVideo = False

                'remove the renderer if no video is connected to it
                If mvmrRenderer IsNot Nothing Then

                    FilterUtils.DisconnectPins(mvmrRenderer, migb)
                    migb.RemoveFilter(mvmrRenderer)
                    Marshal.ReleaseComObject(mvmrRenderer)
                End If
                mvmrRenderer = Nothing
            End If

            'dispose if not needed
            If Not (pinPin Is Nothing) Then

                Marshal.ReleaseComObject(pinPin)
            End If
            pinPin = Nothing
            If Not (pinVMROne Is Nothing) Then

                Marshal.ReleaseComObject(pinVMROne)
            End If
            pinVMROne = Nothing

            ' Hands the new grabber and renderer to the helper objects and reapplies the cached
            ' audio settings. It then starts the polling thread in a single-threaded apartment.
            mobjOverlay.OverlayFilter = misgSnapshot
            mobjRendering.VMRFilter = mvmrRenderer

            Volume = mintVolume
            Balance = mintBalance

            'start frame thread
            mbolThreadContinue = True
            mthdFrame = New Threading.Thread(AddressOf FrameThread)
            mthdFrame.SetApartmentState(Threading.ApartmentState.STA)
            mthdFrame.Start()

        Catch ex As Exception

            ' On any failure the helpers drop their filter references before everything is
            ' released, and the exception then propagates to the caller.
            mobjOverlay.OverlayFilter = Nothing
            mobjRendering.VMRFilter = Nothing

            FreeResources(False)

            Throw
        Finally
            If Not (ivwVideoWindow Is Nothing) Then

                Marshal.ReleaseComObject(ivwVideoWindow)
            End If
            ivwVideoWindow = Nothing

            If Not (icgbGraphCapture Is Nothing) Then

                icgbGraphCapture.SetFiltergraph(Nothing)

                Marshal.ReleaseComObject(icgbGraphCapture)
            End If
            icgbGraphCapture = Nothing

            If Not (pinPin Is Nothing) Then

                Marshal.ReleaseComObject(pinPin)
            End If
            pinPin = Nothing

            If Not (pinVMRTwo Is Nothing) Then

                Marshal.ReleaseComObject(pinVMRTwo)
            End If
            pinVMRTwo = Nothing

            If Not (pinVMROne Is Nothing) Then

                Marshal.ReleaseComObject(pinVMROne)
            End If
            pinVMROne = Nothing

        End Try
    End Sub

    'free resources
    Private Sub FreeResources(ByVal Managed As Boolean)
        ' With Managed True only the overlay and rendering helpers are disposed; with False the
        ' graph is torn down. Teardown runs in dependency order: stop the polling thread, stop the
        ' graph, dispose the callbacks, disconnect and release each filter, drop the table entry,
        ' release the graph, and only then free the module handles. Exceptions are swallowed.
        Dim intAbort As Int32 = 0

        Try
            If (Managed) Then

                If Not (mobjOverlay Is Nothing) Then

                    mobjOverlay.OverlayFilter = Nothing

                    mobjOverlay.Dispose()
                End If
                mobjOverlay = Nothing

                If Not (mobjRendering Is Nothing) Then

                    mobjRendering.ProcAmpFilter = Nothing
                    mobjRendering.VMRFilter = Nothing

                    mobjRendering.Dispose()
                End If
                mobjRendering = Nothing

            Else
                mbolAudioRemoved = False

                'release thread
                mbolThreadContinue = False
                If Not (mthdFrame Is Nothing) Then

                    intAbort = 0
                    ' Aborts repeatedly with 10 ms pauses and gives up after 21 attempts, about
                    ' 210 ms, so teardown cannot hang on the thread.
                    While mthdFrame.IsAlive

                        mthdFrame.Abort()

                        Threading.Thread.Sleep(10)

                        intAbort += 1
                        If intAbort > 20 Then

                            Exit While
                        End If
                    End While
                End If
                mthdFrame = Nothing

                If Not (migb Is Nothing) Then

                    DirectCast(migb, IMediaControl).Stop()

                End If

                If (msampleSnapshot IsNot Nothing) Then

                    msampleSnapshot.Dispose()
                End If
                msampleSnapshot = Nothing

                If (mPanomorph IsNot Nothing) Then

                    mPanomorph.Dispose()
                End If
                mPanomorph = Nothing


                'release graph
                If Not (mYUVRGB Is Nothing) Then
                    FilterUtils.DisconnectPins(mYUVRGB, migb)
                    Marshal.ReleaseComObject(mYUVRGB)
                End If
                mYUVRGB = Nothing

                If Not (mMP4Demux Is Nothing) Then
                    FilterUtils.DisconnectPins(mMP4Demux, migb)
                    Marshal.ReleaseComObject(mMP4Demux)
                End If
                mMP4Demux = Nothing
                If Not (mMP4Decoder Is Nothing) Then
                    FilterUtils.DisconnectPins(mMP4Decoder, migb)
                    Marshal.ReleaseComObject(mMP4Decoder)
                End If
                mMP4Decoder = Nothing
                If Not (mAACDecoder Is Nothing) Then
                    FilterUtils.DisconnectPins(mAACDecoder, migb)
                    Marshal.ReleaseComObject(mAACDecoder)
                End If
                mAACDecoder = Nothing

                If Not (misgSnapshot Is Nothing) Then

                    ' Detaches the callback from the grabber before the grabber is disconnected
                    ' and released.
                    misgSnapshot.SetCallback(Nothing, 1)
                    FilterUtils.DisconnectPins(misgSnapshot, migb)

                    Marshal.ReleaseComObject(misgSnapshot)
                End If
                misgSnapshot = Nothing

                If Not (mvmrRenderer Is Nothing) Then

                    FilterUtils.DisconnectPins(mvmrRenderer, migb)

                    Marshal.ReleaseComObject(mvmrRenderer)
                End If
                mvmrRenderer = Nothing


                If Not (mifsSource Is Nothing) Then

                    FilterUtils.DisconnectPins(DirectCast(mifsSource, IBaseFilter), migb)

                    Marshal.ReleaseComObject(mifsSource)
                End If
                mifsSource = Nothing

                If Not (mRot Is Nothing) Then
                    mRot.Dispose()
                End If
                mRot = Nothing

                If Not (migb Is Nothing) Then

                    FilterUtils.DisconnectFilters(migb, True)

                    Marshal.ReleaseComObject(migb)
                End If
                migb = Nothing

                ' These module handles are freed only here, after every filter object created from
                ' them was released above.
                If mintYUVRGB <> IntPtr.Zero Then FilterUtils.FreeCOMFilter(mintYUVRGB)
                mintYUVRGB = IntPtr.Zero

                If mintMP4Demux <> IntPtr.Zero Then FilterUtils.FreeCOMFilter(mintMP4Demux)
                mintMP4Demux = IntPtr.Zero
                If mintMP4Decoder <> IntPtr.Zero Then FilterUtils.FreeCOMFilter(mintMP4Decoder)
                mintMP4Decoder = IntPtr.Zero
                If mintAACDecoder <> IntPtr.Zero Then FilterUtils.FreeCOMFilter(mintAACDecoder)
                mintAACDecoder = IntPtr.Zero
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

    Protected disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Marks disposing first so that pending polls exit. The managed helpers are disposed only when
    ''' called from Dispose(), the graph in both cases, and only on the first call.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        mbolDisposing = True

        If Not Me.disposedValue Then
            If disposing Then

                FreeResources(True)
            End If

            FreeResources(False)
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
