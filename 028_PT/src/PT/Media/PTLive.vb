' Captures live video and audio through DirectShow, with one source graph that always holds the
' capture devices and separate graphs that are fed from it. In PreviewAndCapture mode, bridge
' controllers pass the video and audio to a capture graph (encoder, muxer, file writer) and, when
' UsePreviewGraph is on, pass the video to a preview graph that ends in a VMR9 renderer. Otherwise
' the renderer is added to the source graph itself. CreateSource must run before CreatePreview or
' CreateCapture, because both read the bridge controllers and sink filters it stores in fields.
' Recording and pausing connect or disconnect the bridges while the graphs keep running, and a
' worker thread compares the recorded time with MaxRecordingTime. Property setters that change
' devices, filters or codecs tear down and rebuild the graphs they affect.
Imports System.Drawing.Imaging
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms

Imports DirectShowLib

Namespace PT.Media
''' <summary>
''' Class used for preview, record from audio and/or video device.
''' </summary>
''' <remarks>When the class is instantiated, preview is run.  When a codec is selected for the video or audio, recording can start.  When changing properties, such as source or codecs, the manager automatically adapts the filtergraph.</remarks>
<ComClass(PTLive.ClassId, PTLive.InterfaceId, PTLive.EventsId)> _
Public Class PTLive
    Implements IDisposable

#Region "COM GUIDs"
    ''' <summary>
    ''' These three GUIDs are passed to the ComClass attribute and fix the COM identity of the
    ''' class, its default interface and its event interface. Changing any of them breaks COM
    ''' clients that were registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "5ddb820c-1a79-4a8b-abb6-c8558d2832d3"
    Public Const InterfaceId As String = "189b89b0-de6b-4f47-9660-01484ef21246"
    Public Const EventsId As String = "307547df-0795-4a94-a4c8-8663fe405a42"
#End Region

    ''' <summary>
    ''' Shared by RecordingState and PreviewState. RecordingState reports only Stopped, Paused or
    ''' Recording, from the stored field. PreviewState maps the live DirectShow filter state to
    ''' Stopped, Paused or Previewing.
    ''' </summary>
    Public Enum GraphState
        ''' <summary>None of the recording or preview graphs run.</summary>
        Stopped
        ''' <summary>The recording or preview graphs are paused.</summary>
        Paused
        ''' <summary>The preview graph is running.</summary>
        Previewing
        ''' <summary>The recording graph is running.</summary>
        Recording
    End Enum
    ''' <summary>
    ''' Fixed at construction. In PreviewOnly mode no bridge controllers are created,
    ''' StartRecording, PauseRecording, StopRecording and the codec setters return early, and the
    ''' renderer is fed straight from tee output 0 in the source graph.
    ''' </summary>
    Public Enum LiveMode
        ''' <remarks>Automatically starts preview.</remarks>
        PreviewAndCapture
        ''' <remarks>Only preview is activated.</remarks>
        PreviewOnly
    End Enum
    ''' <summary>Represents the available recording types.</summary>
    <Flags()> _
    Public Enum RecordingType
        ''' <summary>No recording is configured.</summary>
        None = 0
        ''' <summary>Only video recording is configured.</summary>
        Video = 1
        ''' <summary>Only audio recording is configured.</summary>
        Audio = 2
    End Enum
    ''' <summary>Represents the dependencies.</summary>
    <Flags()> _
    Public Enum Dependency
        ''' <summary>No dependency.</summary>
        None = 0
        ''' <summary><see cref="GMFBridge">GMFBridge</see></summary>
        GMFBridge = 1
        ''' <summary>Vitec Video filter</summary>
        VitecVideo = 2
        ''' <summary>Vitec Audio filter</summary>
        VitecAudio = 4
        ''' <summary>Vitec Muxer filter</summary>
        VitecMuxer = 8
        ''' <summary>Vitec File Writer filter</summary>
        VitecWriter = 16
        ''' <summary>3ivx Video filter</summary>
        ThrivxVideo = 32
        ''' <summary>3ivx Audio filter</summary>
        ThrivxAudio = 64
        ''' <summary>3ivx Muxer filter</summary>
        ThrivxMuxer = 128
        ''' <summary>LAME filter</summary>
        Lame = 256
        ''' <summary>VisioForgeOverlay</summary>
        Overlay = 512
        ''' <summary>VisioForge H264 encoding filter</summary>
        VisioForgeH264Encoder = 1024
        ''' <summary>VisioForge AAC encoding filter</summary>
        VisioForgeAACEncoder = 2048
        ''' <summary>VisioForge MP4 muxer filter</summary>
        VisioForgeMuxer = 4096
        ''' <summary>VisioForge YUV2RGB filter</summary>
        VisioFrogeYUV2RGB = 8192
        ''' <summary>VisioForge RGB2YUV filter</summary>
        VisioFrogeRGB2YUV = 16384
    End Enum

#Region "Declarations Media"

    ''' <summary>Occurs when the recording limit has been reached.  See <see cref="MaxRecordingTime"/></summary>
    Public Event RecordingLimitReached()

    ''' <summary>
    ''' Read by almost every method to choose between the bridged multi-graph layout and the single
    ''' source graph. Only the constructors assign it.
    ''' </summary>
    Private menuLiveMode As LiveMode = LiveMode.PreviewAndCapture
    ''' <summary>
    ''' Read by CreateSource. When set, a deinterlace filter is inserted right after the device's
    ''' output pin. Any failure to create or connect it removes only that filter, and the chain
    ''' continues from the previous pin.
    ''' </summary>
    Private mbolUseDeinterlaceFilter As Boolean = True
    ''' <summary>
    ''' True selects SmartTee and False selects InfTee for the video splitter. Output 0 goes to the
    ''' encoding bridge sink. Output 1 goes to the preview bridge sink, or to the renderer when
    ''' there is no preview graph. In PreviewOnly mode output 0 goes to the renderer.
    ''' </summary>
    Private mbolUseSmartTee As Boolean = True
    ''' <summary>
    ''' When set, CreateSource adds a sample grabber in the source graph. Its callback object
    ''' (msampleSnapshot) is what MakeSnapshot without PreviewOverlay and the OverlayImage property
    ''' read from.
    ''' </summary>
    Private mbolUseOverlayFilter As Boolean = True
    ''' <summary>
    ''' When set, CreatePreview adds a second sample grabber just before the renderer. Its callback
    ''' backs MakeSnapshot with PreviewOverlay and the OverlayPreviewImage property.
    ''' </summary>
    Private mbolUsePreviewOverlayFilter As Boolean = False
    ''' <summary>
    ''' Target file for recording. RecordingPath, CreateCapture and StartRecording pass it to the
    ''' writer. StopRecording and DestroyCapture set an empty file name on the writer but leave this
    ''' field unchanged.
    ''' </summary>
    Private mstrRecordingPath As String = ""
    ''' <summary>
    ''' Only meaningful while mfgCapture exists. RecordingState reports Stopped whenever the capture
    ''' graph is gone, whatever this field holds.
    ''' </summary>
    Private mgsRecordingState As GraphState = GraphState.Stopped
    ''' <summary>
    ''' Both values are in the capture graph's 100-nanosecond position units. The pause value holds
    ''' the position at the last pause or resume, and the delta sums all paused time, so recorded
    ''' time = position − delta. Example: pause at 50,000,000 and resume at 80,000,000, so delta =
    ''' 30,000,000; at position 100,000,000 the recorded time is 70,000,000 (7 s).
    ''' </summary>
    Private mlngDeltaValue As Long = 0
    Private mlngPauseValue As Long = 0
    ''' <summary>
    ''' Cached renderer volume in the IBasicAudio range, from 0 (full) down to -10000 (silent).
    ''' RenderVolume clamps values into this range before sending them.
    ''' </summary>
    Private mintVolume As Integer = 0
    ''' <summary>
    ''' Limit in seconds. Any value of zero or less disables the limit: StartRecording then starts
    ''' no watcher thread, and MaxRecordingThread exits on its first pass.
    ''' </summary>
    Private msngMaxRecordingTime As Single = -1

    ''' <summary>
    ''' Set by ReleaseThread before it aborts the watcher, and checked on every 50 ms pass of
    ''' MaxRecordingThread. StartRecording clears it before starting a new watcher.
    ''' </summary>
    Private mbolAbortThread As Boolean = False

    ''' <summary>
    ''' Codec objects, either assigned by the caller or defaulted and replaced inside CreateCapture.
    ''' Each one's BaseFilter holds the DirectShow filter built for it, which DestroyCapture
    ''' releases and sets back to Nothing.
    ''' </summary>
    Private mivcVideoCodec As IVideoCodec = Nothing
    Private miacAudioCodec As IAudioCodec = Nothing

    ''' <summary>
    ''' Device wrappers. The setters point each device's Live property back at this instance and
    ''' clear it, and the crossbar, before disposing a replaced device.
    ''' </summary>
    Private mobjVideoDevice As PTCaptureDevice = Nothing
    Private mobjAudioDevice As PTCaptureDevice = Nothing

    ''' <summary>
    ''' Helper objects that receive filter references: the overlay grabber for PTOverlay, and the
    ''' proc-amp and VMR9 filters for PTRendering. DestroySource and DestroyPreview clear those
    ''' references before releasing the filters.
    ''' </summary>
    Private mobjOverlay As PTOverlay = Nothing
    Private mobjRendering As PTRendering = Nothing

    ''' <summary>
    ''' Worker thread that watches the recording limit. It exists only while a recording with a
    ''' positive MaxRecordingTime runs, and ReleaseThread sets the field back to Nothing.
    ''' </summary>
    Private mthdMaxRecording As Threading.Thread = Nothing

    ''' <summary>
    ''' The source graph holds the devices. The DsROTEntry registers it in the running object table,
    ''' and it is disposed before the graph itself is released.
    ''' </summary>
    Private mfgSource As IGraphBuilder = Nothing
    Private mrotSource As DsROTEntry = Nothing

    ''' <summary>
    ''' Device filters bound from the monikers, plus the crossbar found upstream of the video
    ''' device. DestroySource releases all three.
    ''' </summary>
    Private mibfVideoDevice As IBaseFilter = Nothing
    Private mibfAudioDevice As IBaseFilter = Nothing
    ''' <summary>
    ''' Passed to the video device wrapper's Crossbar property, so that the device's pin selection
    ''' can drive the crossbar.
    ''' </summary>
    Private mixbVideoCrossbar As IAMCrossbar = Nothing

    ''' <summary>
    ''' Sample grabbers for the source graph and the preview chain. Both request RGB24 video and use
    ''' their callback objects in buffer mode (SetCallback with 1).
    ''' </summary>
    Private mibfOverlay As IBaseFilter = Nothing
    Private mibfPreviewOverlay As IBaseFilter = Nothing

    ''' <summary>
    ''' Callback objects that keep the last frame, an overlaid copy and an overlay bitmap. Each is
    ''' disposed together with its grabber.
    ''' </summary>
    Private msampleSnapshot As SampleGrabberCallback = Nothing
    Private msamplePreviewSnapshot As SampleGrabberCallback = Nothing

    ''' <summary>
    ''' RGB2YUV converter (added after the overlay grabber only for H264 recording), and the video
    ''' and audio tees. All of them live in the source graph.
    ''' </summary>
    Private mibfRGB2YUV As IBaseFilter = Nothing
    Private mibfTee As IBaseFilter = Nothing
    ''' <summary>
    ''' InfTee that splits the audio to the renderer and the encoding sink. It exists only when
    ''' RenderAudio was on while CreateSource ran.
    ''' </summary>
    Private mibfAudioTee As IBaseFilter = Nothing

    ''' <summary>
    ''' Audio renderer in the source graph. RenderVolume and RenderMute work only while it exists.
    ''' </summary>
    Private mibfAudioRenderer As IBaseFilter = Nothing

    ''' <summary>
    ''' Bridge sink filters inside the source graph. Each one is the near end of a bridge whose far
    ''' end is a source filter in the capture graph or the preview graph.
    ''' </summary>
    Private mibfVideoEncodingSink As IBaseFilter = Nothing
    Private mibfAudioEncodingSink As IBaseFilter = Nothing
    Private mibfVideoPreviewingSink As IBaseFilter = Nothing

    ''' <summary>
    ''' Each IntPtr holds a module handle returned when a filter is created from a file next to the
    ''' executable. A non-zero handle is freed with FilterUtils.FreeCOMFilter only after the filter
    ''' made from it has been released.
    ''' </summary>
    Private mRGBYUV As IntPtr = IntPtr.Zero
    Private mibfDeinterlace As IBaseFilter = Nothing
    Private mintDeinterlace As IntPtr = IntPtr.Zero
    Private mibfYUVRGB1 As IBaseFilter = Nothing
    Private mintYUVRGB1 As IntPtr = IntPtr.Zero

    Private mibfYUVRGB2 As IBaseFilter = Nothing
    Private mintYUVRGB2 As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Preview graph and its ROT entry. They exist only in PreviewAndCapture mode with
    ''' UsePreviewGraph on.
    ''' </summary>
    Private mfgPreview As IGraphBuilder = Nothing
    Private mrotPreview As DsROTEntry = Nothing

    ''' <summary>
    ''' Far end of the preview bridge, inserted into mfgPreview by CreatePreview.
    ''' </summary>
    Private mibfVideoPreviewingSource As IBaseFilter = Nothing


    ''' <summary>
    ''' VMR9 renderer. It lives in the preview graph, or in the source graph in the single-graph
    ''' layout. Its presence is part of CreatePreview's reuse check.
    ''' </summary>
    Private mvmrRenderer As VideoMixingRenderer9 = Nothing

    ''' <summary>
    ''' Capture graph and its ROT entry, built by CreateCapture and torn down by DestroyCapture.
    ''' </summary>
    Private mfgCapture As IGraphBuilder = Nothing
    Private mrotCapture As DsROTEntry = Nothing

    ''' <summary>
    ''' Far ends of the encoding bridges inside the capture graph. StartRecording checks that each
    ''' one is either fully built together with its sink and controller, or entirely absent.
    ''' </summary>
    Private mibfVideoEncodingSource As IBaseFilter = Nothing
    Private mibfAudioEncodingSource As IBaseFilter = Nothing

    ''' <summary>
    ''' Encoder filters and module handles. They stay Nothing for formats whose codec filter is the
    ''' muxer or the writer itself (AVI, WAV, Windows Media).
    ''' </summary>
    Private mibfVideoEncoder As IBaseFilter = Nothing
    Private mintVideoEncoder As IntPtr = IntPtr.Zero
    Private mibfAudioEncoder As IBaseFilter = Nothing
    Private mintAudioEncoder As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Muxer filter. For AVI it is the same object as the video codec's BaseFilter, and for WAV
    ''' with MJPEG it is shared with the audio codec.
    ''' </summary>
    Private mibfMuxer As IBaseFilter = Nothing
    Private mintMuxer As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' File sink. For Windows Media it is the ASF writer that is also the codec's BaseFilter;
    ''' otherwise it is a separate writer filter.
    ''' </summary>
    Private mifsWriter As IFileSinkFilter = Nothing


    ''' <summary>
    ''' Bridge controllers and their module handles. BridgeGraphs(sink, source) joins a sink filter
    ''' to its source filter, and BridgeGraphs(Nothing, Nothing) separates them. Recording, pausing
    ''' and preview are switched this way without rebuilding any graph.
    ''' </summary>
    Private migmfVideoEncoding As IGMFBridgeController = Nothing
    Private mintVideoEncoding As IntPtr = IntPtr.Zero
    Private migmfAudioEncoding As IGMFBridgeController = Nothing
    Private mintAudioEncoding As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Preview bridge. It is created only when UsePreviewGraph is on in PreviewAndCapture mode, at
    ''' the time CreateSource runs.
    ''' </summary>
    Private migmfVideoPreviewing As IGMFBridgeController = Nothing
    Private mintVideoPreviewing As IntPtr = IntPtr.Zero

    ''' <summary>Creates a new instance of PTLive.</summary>
    Public Sub New()
        ' No graph is built here. The first StartPreview or StartRecording builds the source graph
        ' through CreateSource, once devices have been assigned.
        MyBase.New()
        mobjOverlay = New PTOverlay
        mobjRendering = New PTRendering
    End Sub

    ''' <summary>Creates a new instance of PTLive.</summary>
    Public Sub New(ByVal Mode As LiveMode)
        MyBase.New()
        ' The mode chosen here stays for the object's lifetime, because no member assigns
        ' menuLiveMode afterwards.
        menuLiveMode = Mode
        mobjOverlay = New PTOverlay
        mobjRendering = New PTRendering
    End Sub
#End Region

#Region "Methods Media"

    ''' <summary>Shows the properties dialog.</summary>
    Public Sub ShowProperties()
        Dim frmAVConfig As Properties = Nothing

        Try
            ' The dialog receives this instance through its Live property and is shown modally.
            ' Any exception is shown in a message box instead of being rethrown, and the form is
            ' disposed on every path.
            frmAVConfig = New Properties
            frmAVConfig.Live = Me
            frmAVConfig.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Error in ShowProperties." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not frmAVConfig Is Nothing Then
                frmAVConfig.Dispose()
            End If
            frmAVConfig = Nothing
        End Try
    End Sub

    ''' <summary>Starts recording.</summary>
    Public Function StartRecording() As Boolean
        Try
            ' Recording needs the bridged layout, so PreviewOnly mode returns False without
            ' touching any graph.
            If Not menuLiveMode = LiveMode.PreviewAndCapture Then
                Return False
            End If
            ' Returns True at once if the source graph already exists. Otherwise it builds and
            ' runs the graph, creating the encoding bridges and sinks that CreateCapture depends
            ' on.
            If Not CreateSource Then
                Return False
            End If
            ' Returns False when a selected device lacks its bridge or sink. It reuses an existing
            ' capture graph when all its parts are present.
            If Not CreateCapture Then
                Return False
            End If

            If mfgCapture Is Nothing Then
                Throw New PriroDorException("Capture graph not created properly", PriroDorException.ExceptionType.DirectShow)
            End If

            ' Null means all three parts of a stream are absent, and Nothing means at least one is
            ' absent. A stream is consistent when it is either complete or entirely missing.
            Dim VideoNull As Boolean = (mibfVideoEncodingSink Is Nothing) And (mibfVideoEncodingSource Is Nothing) And (migmfVideoEncoding Is Nothing)
            Dim AudioNull As Boolean = (mibfAudioEncodingSink Is Nothing) And (mibfAudioEncodingSource Is Nothing) And (migmfAudioEncoding Is Nothing)
            Dim VideoNothing As Boolean = (mibfVideoEncodingSink Is Nothing) Or (mibfVideoEncodingSource Is Nothing) Or (migmfVideoEncoding Is Nothing)
            Dim AudioNothing As Boolean = (mibfAudioEncodingSink Is Nothing) Or (mibfAudioEncodingSource Is Nothing) Or (migmfAudioEncoding Is Nothing)
            ' Throws when neither stream is complete, or when a stream is only partly built.
            ' Example: a video-only setup has complete video and absent audio (AudioNothing and
            ' AudioNull both True), so it passes. An audio sink without its source filter gives
            ' AudioNothing True and AudioNull False, so it throws.
            If ((VideoNothing And AudioNothing) Or (VideoNothing And (Not VideoNull)) Or (AudioNothing And (Not AudioNull))) Then
                Throw New PriroDorException("Capture graph not created properly", PriroDorException.ExceptionType.DirectShow)
            End If

            ' The path is applied again just before running, so a RecordingPath change made after
            ' the graph was built still takes effect. mifsWriter is non-null here, because
            ' CreateCapture calls SetFileName on it before returning True.
            mifsWriter.SetFileName(mstrRecordingPath, Nothing)
            ' The capture graph is running before BridgeGraphs connects it to the source graph.
            ' Only then do samples start crossing into the encoders.
            If (CType(mfgCapture, IMediaControl).Run() < 0) Then
                Throw New PriroDorException("Capture graph could not run", PriroDorException.ExceptionType.DirectShow)
            End If
            ' Each bridge is connected only if its controller exists, which covers video-only,
            ' audio-only and combined recording.
            If (Not migmfVideoEncoding Is Nothing) Then
                migmfVideoEncoding.BridgeGraphs(mibfVideoEncodingSink, mibfVideoEncodingSource)
            End If
            If (Not migmfAudioEncoding Is Nothing) Then
                migmfAudioEncoding.BridgeGraphs(mibfAudioEncodingSink, mibfAudioEncodingSource)
            End If

            ' Position bookkeeping restarts at zero for each recording. CurrentVideoFrame and
            ' MaxRecordingThread subtract mlngDeltaValue from the graph position.
            mgsRecordingState = GraphState.Recording
            mlngDeltaValue = 0
            mlngPauseValue = 0

            ' Any earlier watcher is stopped first, and the abort flag is cleared afterwards.
            ' ReleaseThread sets it to True, and a new thread that saw True would exit on its
            ' first pass.
            If msngMaxRecordingTime > 0 Then
                ReleaseThread(mthdMaxRecording, mbolAbortThread)
                mbolAbortThread = False
                mthdMaxRecording = New Threading.Thread(AddressOf MaxRecordingThread)
                mthdMaxRecording.Start()
            End If
            Return True
        Catch ex As System.Exception
            ' Any failure tears down the capture graph and rethrows. DestroyCapture begins with
            ' StopRecording, which stops only if the state already says Recording or Paused.
            DestroyCapture()
            Throw
        End Try
    End Function

    ''' <summary>Pauses the current recording.  It can also be used to resume after a pause.</summary>
    Public Function PauseRecording() As Boolean
        Try
            If Not menuLiveMode = LiveMode.PreviewAndCapture Then
                Return False
            End If

            If mfgCapture Is Nothing Then
                Return False
            End If
            ' Pausing needs at least one bridge filter and at least one bridge controller.
            ' Otherwise there is nothing to disconnect and False is returned.
            If ((mibfVideoEncodingSink Is Nothing) And (mibfVideoEncodingSource Is Nothing) And (mibfAudioEncodingSink Is Nothing) And (mibfAudioEncodingSource Is Nothing)) Then
                Return False
            End If
            If ((migmfAudioEncoding Is Nothing) And (migmfVideoEncoding Is Nothing)) Then
                Return False
            End If

            ' CurrentRecordingType is None (0) when no device is assigned.
            If CurrentRecordingType <= 0 Then
                Return False
            End If

            ' Toggles between the two states. From Paused the bridges are reconnected and
            ' recording resumes; from Recording they are disconnected. Any other state returns
            ' False. The capture graph itself is never paused, and the time spent disconnected is
            ' accounted for in mlngDeltaValue.
            If mgsRecordingState = GraphState.Paused Then
                If Not (migmfAudioEncoding Is Nothing) And Not (mibfAudioEncodingSink Is Nothing) And Not (mibfAudioEncodingSource Is Nothing) Then
                    migmfAudioEncoding.BridgeGraphs(mibfAudioEncodingSink, mibfAudioEncodingSource)
                End If
                If Not (migmfVideoEncoding Is Nothing) And Not (mibfVideoEncodingSink Is Nothing) And Not (mibfVideoEncodingSource Is Nothing) Then
                    migmfVideoEncoding.BridgeGraphs(mibfVideoEncodingSink, mibfVideoEncodingSource)
                End If
                Dim lngResult As Long = 0
                ' If the position cannot be read, the bridges that were just reconnected are
                ' disconnected again. The object stays Paused and the method returns False.
                If (CType(mfgCapture, IMediaSeeking).GetCurrentPosition(lngResult) < 0) Then
                    If Not (migmfAudioEncoding Is Nothing) And Not (mibfAudioEncodingSink Is Nothing) And Not (mibfAudioEncodingSource Is Nothing) Then
                        migmfAudioEncoding.BridgeGraphs(Nothing, Nothing)
                    End If
                    If Not (migmfVideoEncoding Is Nothing) And Not (mibfVideoEncodingSink Is Nothing) And Not (mibfVideoEncodingSource Is Nothing) Then
                        migmfVideoEncoding.BridgeGraphs(Nothing, Nothing)
                    End If
                    Return False
                End If
                ' The paused interval is added to the delta. Example: paused at 20,000,000 and
                ' resumed at 35,000,000 adds 15,000,000 (1.5 s), so time reported afterwards
                ' excludes that interval.
                mlngDeltaValue += (lngResult - mlngPauseValue)
                mlngPauseValue = lngResult
                mgsRecordingState = GraphState.Recording
            ElseIf mgsRecordingState = GraphState.Recording Then
                ' Disconnecting a bridge needs only its controller, unlike resuming, which also
                ' needs both bridge filters.
                If Not (migmfAudioEncoding Is Nothing) Then
                    migmfAudioEncoding.BridgeGraphs(Nothing, Nothing)
                End If
                If Not (migmfVideoEncoding Is Nothing) Then
                    migmfVideoEncoding.BridgeGraphs(Nothing, Nothing)
                End If
                Dim lngResult As Long = 0
                ' If the pause position cannot be read, the bridges are reconnected so that
                ' recording simply continues, and the method returns False.
                If (CType(mfgCapture, IMediaSeeking).GetCurrentPosition(lngResult) < 0) Then
                    If Not (migmfAudioEncoding Is Nothing) And Not (mibfAudioEncodingSink Is Nothing) And Not (mibfAudioEncodingSource Is Nothing) Then
                        migmfAudioEncoding.BridgeGraphs(mibfAudioEncodingSink, mibfAudioEncodingSource)
                    End If
                    If Not (migmfVideoEncoding Is Nothing) And Not (mibfVideoEncodingSink Is Nothing) And Not (mibfVideoEncodingSource Is Nothing) Then
                        migmfVideoEncoding.BridgeGraphs(mibfVideoEncodingSink, mibfVideoEncodingSource)
                    End If
                    Return False
                End If
                ' While paused, CurrentVideoFrame and MaxRecordingThread report this value minus
                ' the delta instead of reading the graph.
                mlngPauseValue = lngResult
                mgsRecordingState = GraphState.Paused
            Else
                Return False
            End If
            Return True
        Catch ex As System.Exception
            Throw
        End Try
    End Function

    ''' <summary>Stops the current recording.</summary>
    Public Function StopRecording() As Boolean
        Try
            If Not menuLiveMode = LiveMode.PreviewAndCapture Then
                Return False
            End If
            ' Returns False when nothing is being recorded. The Finally block below still runs on
            ' this and every other early return.
            If mgsRecordingState = GraphState.Stopped Then
                Return False
            End If
            ' Cleanup follows only a successful IMediaControl.Stop: the bridges are disconnected,
            ' the watcher stopped, the writer's file name cleared, the state set to Stopped, and
            ' the capture graph destroyed. A failed Stop also sets Stopped, but leaves the graph
            ' in place and returns False.
            If (Not mfgCapture Is Nothing) AndAlso (CType(mfgCapture, IMediaControl).[Stop]() >= 0) Then
                If (Not migmfVideoEncoding Is Nothing) Then
                    migmfVideoEncoding.BridgeGraphs(Nothing, Nothing)
                End If
                If (Not migmfAudioEncoding Is Nothing) Then
                    migmfAudioEncoding.BridgeGraphs(Nothing, Nothing)
                End If
                ' Stops the watcher thread. Because it is passed ByRef, the field is set to
                ' Nothing here.
                ReleaseThread(mthdMaxRecording, mbolAbortThread)
                If Not mifsWriter Is Nothing Then
                    ' An empty file name is given to the writer before DestroyCapture releases it.
                    ' The result is kept in a local and not examined.
                    Dim hrSetNull As Integer = mifsWriter.SetFileName("", Nothing)
                End If
                ' The state must be Stopped before DestroyCapture runs. DestroyCapture calls
                ' StopRecording again, and that nested call returns early only because the state
                ' is already Stopped.
                mgsRecordingState = GraphState.Stopped
                DestroyCapture()
                Return True
            End If
            ' If Stop failed, or there was no capture graph, the state is still forced to Stopped.
            ' This keeps RecordingState and the watcher from treating the object as recording.
            mgsRecordingState = GraphState.Stopped
            Return False
        Catch ex As System.Exception
            Throw
        Finally
            ' With AutoAttemptRestartPreviewAfterStop on, every exit from this method, including
            ' early returns and exceptions, tries to get preview running again. Since
            ' DestroyCapture and DestroySource call StopRecording, teardown reaches this block
            ' too. Any exception it raises is swallowed.
            If AutoAttemptRestartPreviewAfterStop Then
                ' Static local, kept per instance. While one call is running the restart, a nested
                ' call skips it, and only the call that set the flag clears it again.
                Static _GetAutoAttemptRestartPreviewAfterStop As Boolean = False
                Dim restartStarted As Boolean = False
                Dim State As FilterState
                Try
                    If Not _GetAutoAttemptRestartPreviewAfterStop Then
                        _GetAutoAttemptRestartPreviewAfterStop = True
                        restartStarted = True

                        ' Two-graph layout. The source graph is run unless it is already running,
                        ' then the preview graph the same way, and only then is the preview bridge
                        ' reconnected. A failed GetState (100 ms timeout) counts as a passed step
                        ' without calling Run.
                        If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                            If Not mfgPreview Is Nothing Then
                                If (Not mibfVideoPreviewingSink Is Nothing) AndAlso (Not mibfVideoPreviewingSource Is Nothing) AndAlso (Not migmfVideoPreviewing Is Nothing) Then
                                    State = 0
                                    If (CType(mfgSource, IMediaControl).GetState(100, State) < 0) OrElse (State = FilterState.Running) OrElse (CType(mfgSource, IMediaControl).Run >= 0) Then
                                        State = 0
                                        If (CType(mfgPreview, IMediaControl).GetState(100, State) < 0) OrElse (State = FilterState.Running) OrElse (CType(mfgPreview, IMediaControl).Run >= 0) Then
                                            migmfVideoPreviewing.BridgeGraphs(mibfVideoPreviewingSink, mibfVideoPreviewingSource)
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf (menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph) Then
                            ' Single-graph layout. The renderer sits in the source graph, so the
                            ' source graph is run only when its state can be read and is not
                            ' already Running.
                            State = 0
                            If (CType(mfgSource, IMediaControl).GetState(100, State) >= 0) AndAlso (State <> FilterState.Running) Then
                                CType(mfgSource, IMediaControl).Run()
                            End If
                        End If
                    End If
                Catch ex2 As System.Exception
                Finally
                    ' Reset only by the call that set the guard, so a nested call cannot clear it
                    ' early.
                    If restartStarted Then
                        _GetAutoAttemptRestartPreviewAfterStop = False
                    End If
                End Try
            End If
        End Try
    End Function

    ''' <summary>Starts the preview. The current source will be activated.</summary>
    Public Function StartPreview() As Boolean
        Try
            ' Builds and runs the source graph if it is missing. Preview then needs a video
            ' device, because the renderer is fed from the video tee.
            If (Not CreateSource) Then
                Return False
            End If
            If mobjVideoDevice Is Nothing Then
                Return False
            End If
            ' Returns True at once when a complete preview chain already exists. Otherwise it
            ' builds the chain, in the preview graph or in the source graph.
            If (Not CreatePreview) Then
                Return False
            End If
            ' Two-graph layout. Both graphs must exist with the preview sink, source and
            ' controller before anything runs, or the call throws.
            If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                If (mfgPreview Is Nothing) Or (mibfVideoPreviewingSink Is Nothing) Or (mibfVideoPreviewingSource Is Nothing) Or (migmfVideoPreviewing Is Nothing) Then
                    Throw New PriroDorException("Preview graph not created properly", PriroDorException.ExceptionType.DirectShow)
                End If

                ' Both graphs run before BridgeGraphs joins them, source graph first. A failed Run
                ' on either one throws, and the Catch then destroys the preview chain.
                If (CType(mfgSource, IMediaControl).Run < 0) Then
                    Throw New PriroDorException("Source graph could not run", PriroDorException.ExceptionType.DirectShow)
                End If
                If (CType(mfgPreview, IMediaControl).Run < 0) Then
                    Throw New PriroDorException("Preview graph could not run", PriroDorException.ExceptionType.DirectShow)
                End If

                ' Connecting the preview bridge is what starts frames flowing into the preview
                ' graph's renderer.
                migmfVideoPreviewing.BridgeGraphs(mibfVideoPreviewingSink, mibfVideoPreviewingSource)

            ElseIf (menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph) Then
                ' Single-graph layout. The renderer is inside the source graph, so running that
                ' graph is all that preview needs.
                If (CType(mfgSource, IMediaControl).Run < 0) Then
                    Throw New PriroDorException("Preview graph could not run", PriroDorException.ExceptionType.DirectShow)
                End If
            End If
            Return True
        Catch ex As System.Exception
            ' Only the preview chain is torn down on failure. The source graph, and any recording
            ' fed from it, is left as is.
            DestroyPreview()
            Throw
        End Try
    End Function

    ''' <summary>Stops the preview.  This class should always have a source, even when recording.</summary>
    Public Function StopPreview() As Boolean
        Try
            ' Two-graph layout. StopWhenReady is called on the preview graph and the preview
            ' bridge is disconnected. The source graph, which also feeds recording, is stopped
            ' only when StopSourceDuringPreview is set.
            If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                If Not mfgPreview Is Nothing Then
                    Dim resStop As Integer = CType(mfgPreview, IMediaControl).StopWhenReady

                    If resStop >= 0 Then
                        If Not migmfVideoPreviewing Is Nothing Then
                            migmfVideoPreviewing.BridgeGraphs(Nothing, Nothing)
                        End If

                        ' With StopSourceDuringPreview off, success here means only the preview
                        ' graph stopped; the source graph keeps running.
                        If (StopSourceDuringPreview = False) Then
                            Return True
                        Else
                            Dim resSource As Integer = CType(mfgSource, IMediaControl).StopWhenReady
                            If (resSource >= 0) Then
                                Return True
                            End If
                        End If

                    End If
                End If
            ElseIf (menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph) Then
                ' Single-graph layout. Stopping preview means stopping the source graph, and with
                ' it everything fed from that graph.
                If Not mfgSource Is Nothing Then
                    Dim resSource As Integer = CType(mfgSource, IMediaControl).StopWhenReady
                    If (resSource >= 0) Then
                        Return True
                    End If
                End If
            End If
            ' False covers both a missing graph and a stop call that returned a failure HRESULT.
            Return False
        Catch ex As System.Exception
            Throw
        End Try
    End Function

    ''' <summary>Creates a snapshot of the current graph.</summary>
    <ComVisible(False)> _
    Public Function MakeSnapshot(Optional ByVal WithOverlay As Boolean = False, Optional ByVal PreviewOverlay As Boolean = False) As Bitmap
        Dim filtergraph As IGraphBuilder = Nothing
        Dim bm As Bitmap = Nothing
        Dim b() As Byte = Nothing
        Dim mt As AMMediaType = Nothing
        Dim pvi As VideoInfoHeader = Nothing
        Try
            ' The selected graph is used only to confirm that a graph able to show preview exists.
            ' The pixels themselves come from the sample grabber callbacks.
            If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                filtergraph = mfgPreview
            ElseIf (menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph) Then
                filtergraph = mfgSource
            End If
            If (filtergraph Is Nothing) Then
                Return Nothing
            End If

            ' Without PreviewOverlay the frame comes from the source-graph grabber, and with it
            ' from the preview grabber. WithOverlay selects the callback's overlaid copy instead
            ' of the raw frame. A missing grabber, or a null or empty buffer, returns Nothing.
            If (msampleSnapshot IsNot Nothing) AndAlso (Not PreviewOverlay) Then
                If (WithOverlay = True) Then
                    b = msampleSnapshot.LastOverlayedImage
                Else
                    b = msampleSnapshot.LastImage
                End If
                If ((b Is Nothing) OrElse (b.Length <= 0)) Then
                    Return Nothing
                End If
                mt = New AMMediaType
                ' The grabber's connected media type supplies the frame size and subtype needed to
                ' read the byte buffer. It is freed in Finally on every path.
                CType(mibfOverlay, ISampleGrabber).GetConnectedMediaType(mt)
            ElseIf (msamplePreviewSnapshot IsNot Nothing) AndAlso (PreviewOverlay = True) Then
                If (WithOverlay = True) Then
                    b = msamplePreviewSnapshot.LastOverlayedImage
                Else
                    b = msamplePreviewSnapshot.LastImage
                End If
                If ((b Is Nothing) OrElse (b.Length <= 0)) Then
                    Return Nothing
                End If
                mt = New AMMediaType
                CType(mibfPreviewOverlay, ISampleGrabber).GetConnectedMediaType(mt)
            Else
                Return Nothing
            End If

            pvi = New VideoInfoHeader
            ' The format block is read as a VideoInfoHeader, and only its bitmap header width and
            ' height are used.
            Marshal.PtrToStructure(mt.formatPtr, pvi)

            ' Mapping from subtype: RGB555 gives 16bpp, ARGB32 gives 32bpp ARGB, and YUY2 or I420
            ' returns Nothing. Anything else, including the RGB24 the grabbers request, is treated
            ' as 24bpp RGB.
            Dim pixelFormat As PixelFormat = PixelFormat.Format24bppRgb
            If (mt.subType = MediaSubType.RGB555) Then
                pixelFormat = PixelFormat.Format16bppRgb555
            ElseIf (mt.subType = MediaSubType.ARGB32) Then
                pixelFormat = PixelFormat.Format32bppArgb
            ElseIf (mt.subType = MediaSubType.YUY2) Or (mt.subType = MediaSubType.I420) Then
                Return Nothing
            End If
            ' The bitmap is sized from the stream header, not from the buffer length. The copy
            ' below relies on the two matching.
            bm = New System.Drawing.Bitmap(pvi.BmiHeader.Width, pvi.BmiHeader.Height, pixelFormat)

            Dim bmd As BitmapData = bm.LockBits(New Drawing.Rectangle(0, 0, bm.Width, bm.Height), ImageLockMode.ReadWrite, pixelFormat)
            ' b.Length bytes are copied in one block starting at Scan0, so the buffer's row layout
            ' must match the bitmap's stride. Example: 640×480 RGB24 has rows of 1,920 bytes in
            ' both, for 921,600 bytes in total.
            Marshal.Copy(b, 0, bmd.Scan0, b.Length)
            bm.UnlockBits(bmd)
            ' DirectShow RGB frames arrive bottom-up, so flipping vertically gives an upright
            ' image.
            bm.RotateFlip(RotateFlipType.RotateNoneFlipY)

            ' A clone is returned because bm is disposed in Finally. The caller owns the clone and
            ' must dispose it.
            Return CType(bm.Clone, Bitmap)
        Catch ex As System.Exception
            Throw
        Finally
            ' FreeAMMediaType releases the format block that GetConnectedMediaType allocated. It
            ' runs even when the method throws.
            If (mt IsNot Nothing) Then
                DsUtils.FreeAMMediaType(mt)
            End If
            mt = Nothing
            If (bm IsNot Nothing) Then
                bm.Dispose()
            End If
            bm = Nothing
            pvi = Nothing
        End Try
    End Function

    ''' <summary>Creates a snapshot of the current graph.</summary>
    ''' <param name="TargetPath">The file to write to.</param>
    ''' <param name="Type">The <see cref="ImageFormat"/> of the output file.</param>
    ''' <param name="Overwrite"></param>
    ''' <param name="WithOverlay"></param>
    ''' <param name="PreviewOverlay"></param>
    Public Function MakeSnapshot(ByVal TargetPath As String, ByVal Type As ImageFormat, Optional ByVal Overwrite As Boolean = False, Optional ByVal WithOverlay As Boolean = False, Optional ByVal PreviewOverlay As Boolean = False) As Boolean
        Dim Image As Bitmap = Nothing
        Try
            ' A null or empty path returns False before any snapshot is taken.
            If String.IsNullOrEmpty(TargetPath) Then
                Return False
            End If
            ' Calls the bitmap overload, so the grabber selection, the overlay choice and the
            ' cases that return Nothing all apply here.
            Image = MakeSnapshot(WithOverlay, PreviewOverlay)
            If Image Is Nothing Then
                Return False
            End If
            ' An existing file is deleted only when Overwrite is set; otherwise the method returns
            ' False. The second Exists check also returns False if the delete did not take effect.
            If File.Exists(TargetPath) Then
                If Overwrite Then
                    File.Delete(TargetPath)
                Else
                    Return False
                End If
            End If
            If File.Exists(TargetPath) Then
                Return False
            End If

            ' FriendFunctions.ImageFormatObject converts the Type argument before saving. The
            ' image is disposed here and again, guarded, in Finally if an exception skipped this
            ' line.
            Image.Save(TargetPath, FriendFunctions.ImageFormatObject(Type))
            Image.Dispose()
            Image = Nothing
            Return True
        Catch ex As System.Exception
            Throw
        Finally
            If Not Image Is Nothing Then
                Image.Dispose()
            End If
            Image = Nothing
        End Try
    End Function

    ''' <summary>Tests the dependencies for usage with <see cref="PTLive"/> for COM only.</summary>
    ''' <param name="DependenciesToTest">The dependencies to test.</param>
    ''' <returns>The tested dependencies.</returns>
    Public Function TestDependenciesCOM(ByVal DependenciesToTest As Dependency) As Dependency
        ' Instance wrapper, because COM clients cannot call the Shared TestDependencies method.
        Return TestDependencies(DependenciesToTest)
    End Function
    ''' <summary>Tests the dependencies for usage with <see cref="PTLive"/>.</summary>
    ''' <param name="DependenciesToTest">The dependencies to test.</param>
    ''' <returns>The tested dependencies.</returns>
    Public Shared Function TestDependencies(ByVal DependenciesToTest As Dependency) As Dependency
        ' Starts with no flags set. Each check that succeeds ORs its flag in, and a check that
        ' fails leaves its flag clear.
        Dim ValidatedDependencies As Dependency = Dependency.None

        Try
            ' Walks every defined Dependency value. A value is tested only when all its bits are
            ' in the request and it is not None. Example: GMFBridge Or Lame (1 Or 256 = 257) tests
            ' exactly those two.
            For Each DependencyToTest As Dependency In [Enum].GetValues(GetType(Dependency))
                If ((DependenciesToTest And DependencyToTest) = DependencyToTest) And (Not DependencyToTest = Dependency.None) Then
                    Select Case DependencyToTest
                        Case Dependency.VisioForgeAACEncoder
                            Dim aacEncoder As VisioForgeAACEncoder = Nothing
                            Dim aacEncoderIntermediate As IntPtr = IntPtr.Zero
                            Try
                                ' The filter files are looked up in the directory of the process's
                                ' first module, which is normally the executable.
                                Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                                ' The filter is first loaded from the named module file. If the
                                ' out argument stays Nothing, the registered COM class is created
                                ' with New. Either way counts as available, and any exception
                                ' leaves the flag clear.
                                aacEncoderIntermediate = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeAACEncoder).GUID, GetType(IBaseFilter), aacEncoder)
                                If aacEncoder Is Nothing Then
                                    aacEncoder = New VisioForgeAACEncoder
                                End If
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VisioForgeAACEncoder
                            Catch ex As Exception
                                'Ignore
                            Finally
                                ' The COM reference and the module handle are both released in
                                ' Finally, whether the check succeeded or not.
                                If Not aacEncoder Is Nothing Then
                                    Marshal.ReleaseComObject(aacEncoder)
                                End If
                                aacEncoder = Nothing
                                If Not aacEncoderIntermediate = IntPtr.Zero Then
                                    FilterUtils.FreeCOMFilter(aacEncoderIntermediate)
                                    aacEncoderIntermediate = IntPtr.Zero
                                End If
                            End Try
                        Case Dependency.VisioForgeH264Encoder
                            Dim h264Encoder As VisioForgeH264Encoder = Nothing
                            Dim h264EncoderIntermediate As IntPtr = IntPtr.Zero
                            Try
                                Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                                h264EncoderIntermediate = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeH264Encoder).GUID, GetType(IBaseFilter), h264Encoder)
                                If h264Encoder Is Nothing Then
                                    h264Encoder = New VisioForgeH264Encoder
                                End If
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VisioForgeH264Encoder
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not h264Encoder Is Nothing Then
                                    Marshal.ReleaseComObject(h264Encoder)
                                End If
                                h264Encoder = Nothing
                                If Not h264EncoderIntermediate = IntPtr.Zero Then
                                    FilterUtils.FreeCOMFilter(h264EncoderIntermediate)
                                    h264EncoderIntermediate = IntPtr.Zero
                                End If
                            End Try
                        Case Dependency.VisioForgeMuxer
                            Dim mp4Muxer As VisioForgeMuxer = Nothing
                            Dim mp4MuxerIntermediate As IntPtr = IntPtr.Zero
                            Try
                                Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                                mp4MuxerIntermediate = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeMuxer).GUID, GetType(IBaseFilter), mp4Muxer)
                                If mp4Muxer Is Nothing Then
                                    mp4Muxer = New VisioForgeMuxer
                                End If
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VisioForgeMuxer
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not mp4Muxer Is Nothing Then
                                    Marshal.ReleaseComObject(mp4Muxer)
                                End If
                                mp4Muxer = Nothing
                                If Not mp4MuxerIntermediate = IntPtr.Zero Then
                                    FilterUtils.FreeCOMFilter(mp4MuxerIntermediate)
                                    mp4MuxerIntermediate = IntPtr.Zero
                                End If
                            End Try
                        Case Dependency.VisioFrogeRGB2YUV
                            Dim RGB2YUV As VisioForgeRGB2YUV = Nothing
                            Dim RGB2YUVIntermediate As IntPtr = IntPtr.Zero
                            Try
                                Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                                RGB2YUVIntermediate = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_RGB2YUV.ax"), GetType(VisioForgeRGB2YUV).GUID, GetType(IBaseFilter), RGB2YUV)
                                If RGB2YUV Is Nothing Then
                                    RGB2YUV = New VisioForgeRGB2YUV
                                End If
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VisioFrogeRGB2YUV
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not RGB2YUV Is Nothing Then
                                    Marshal.ReleaseComObject(RGB2YUV)
                                End If
                                RGB2YUV = Nothing
                                If Not RGB2YUVIntermediate = IntPtr.Zero Then
                                    FilterUtils.FreeCOMFilter(RGB2YUVIntermediate)
                                    RGB2YUVIntermediate = IntPtr.Zero
                                End If
                            End Try
                        Case Dependency.VisioFrogeYUV2RGB
                            Dim YUV2RGB As VisioForgeYUV2RGB = Nothing
                            Dim YUV2RGBIntermediate As IntPtr = IntPtr.Zero
                            Try
                                Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                                YUV2RGBIntermediate = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_YUV2RGB.ax"), GetType(VisioForgeYUV2RGB).GUID, GetType(IBaseFilter), YUV2RGB)
                                If YUV2RGB Is Nothing Then
                                    YUV2RGB = New VisioForgeYUV2RGB
                                End If
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VisioFrogeYUV2RGB
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not YUV2RGB Is Nothing Then
                                    Marshal.ReleaseComObject(YUV2RGB)
                                End If
                                YUV2RGB = Nothing
                                If Not YUV2RGBIntermediate = IntPtr.Zero Then
                                    FilterUtils.FreeCOMFilter(YUV2RGBIntermediate)
                                    YUV2RGBIntermediate = IntPtr.Zero
                                End If
                            End Try
                        Case Dependency.GMFBridge
                            Dim Bridge As IGMFBridgeController = Nothing
                            Dim BridgeIntermediate As IntPtr = IntPtr.Zero
                            Try
                                Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                                ' Same pattern for the bridge, except that the object is requested
                                ' as IGMFBridgeController from the bridge DLL.
                                BridgeIntermediate = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "GMFBridge.dll"), GetType(GMFBridge).GUID, GetType(IGMFBridgeController), Bridge)
                                If Bridge Is Nothing Then
                                    Bridge = New GMFBridge
                                End If
                                ValidatedDependencies = ValidatedDependencies Or Dependency.GMFBridge
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Bridge Is Nothing Then
                                    Marshal.ReleaseComObject(Bridge)
                                End If
                                Bridge = Nothing
                                If Not BridgeIntermediate = IntPtr.Zero Then
                                    FilterUtils.FreeCOMFilter(BridgeIntermediate)
                                    BridgeIntermediate = IntPtr.Zero
                                End If
                            End Try
                        ' The remaining checks use only New, so they succeed only when the class
                        ' can be created through normal COM registration.
                        Case Dependency.Lame
                            Dim lameEncoder As LAME = Nothing
                            Try
                                lameEncoder = New LAME
                                ValidatedDependencies = ValidatedDependencies Or Dependency.Lame
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not lameEncoder Is Nothing Then
                                    Marshal.ReleaseComObject(lameEncoder)
                                End If
                                lameEncoder = Nothing
                            End Try
                        Case Dependency.ThrivxVideo
                            Dim Encoder As VideoEncoder3ivx = Nothing
                            Try
                                Encoder = New VideoEncoder3ivx
                                ValidatedDependencies = ValidatedDependencies Or Dependency.ThrivxVideo
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Encoder Is Nothing Then
                                    Marshal.ReleaseComObject(Encoder)
                                End If
                                Encoder = Nothing
                            End Try
                        Case Dependency.ThrivxAudio
                            Dim Encoder As AudioEncoder3ivx = Nothing
                            Try
                                Encoder = New AudioEncoder3ivx
                                ValidatedDependencies = ValidatedDependencies Or Dependency.ThrivxAudio
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Encoder Is Nothing Then
                                    Marshal.ReleaseComObject(Encoder)
                                End If
                                Encoder = Nothing
                            End Try
                        Case Dependency.ThrivxMuxer
                            Dim Muxer As Muxer3ivx = Nothing
                            Try
                                Muxer = New Muxer3ivx
                                ValidatedDependencies = ValidatedDependencies Or Dependency.ThrivxMuxer
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Muxer Is Nothing Then
                                    Marshal.ReleaseComObject(Muxer)
                                End If
                                Muxer = Nothing
                            End Try
                        ' The cast to an interface is part of the test: if creation succeeds but
                        ' the cast fails, the flag stays clear.
                        Case Dependency.VitecVideo
                            Dim Encoder As IDirectEnc = Nothing
                            Try
                                Encoder = CType(New VitecVideoEncoder, IDirectEnc)
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VitecVideo
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Encoder Is Nothing Then
                                    Marshal.ReleaseComObject(Encoder)
                                End If
                                Encoder = Nothing
                            End Try
                        Case Dependency.VitecAudio
                            Dim Encoder As IAudioDecoderProperties = Nothing
                            Try
                                Encoder = CType(New VitecAudioEncoder, IAudioDecoderProperties)
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VitecAudio
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Encoder Is Nothing Then
                                    Marshal.ReleaseComObject(Encoder)
                                End If
                                Encoder = Nothing
                            End Try
                        Case Dependency.VitecMuxer
                            Dim Muxer As VitecMuxer = Nothing
                            Try
                                Muxer = New VitecMuxer
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VitecMuxer
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Muxer Is Nothing Then
                                    Marshal.ReleaseComObject(Muxer)
                                End If
                                Muxer = Nothing
                            End Try
                        Case Dependency.VitecWriter
                            Dim Writer As IFileSinkFilter = Nothing
                            Try
                                Writer = CType(New VitecFileWriter, IFileSinkFilter)
                                ValidatedDependencies = ValidatedDependencies Or Dependency.VitecWriter
                            Catch ex As Exception
                                'Ignore
                            Finally
                                If Not Writer Is Nothing Then
                                    Marshal.ReleaseComObject(Writer)
                                End If
                                Writer = Nothing
                            End Try
                    End Select
                End If
            Next
            ' The result contains only flags that were both requested and successfully created.
            Return ValidatedDependencies
        Catch e1 As Exception
            ' An error outside the per-flag handlers returns None, discarding any flags already
            ' confirmed.
            Return Dependency.None
        End Try
    End Function

#End Region

#Region "New Properties"
    ''' <summary>Gets or sets a value indicating if the preview is restarted automatically after a recording has been stopped.</summary>
    Public Property AutoAttemptRestartPreviewAfterStop As Boolean = False
    ''' <summary>Gets or sets a value indicating if VisioForges YUV2RGB filter is added. Recommended.</summary>
    Public Property AddVisioForgeYUV2RGB As Boolean = False
    ''' <summary>Gets or sets a value indicating if there is a seperated graph for the preview output.  </summary>
    ''' <remarks></remarks>
    Public Property UsePreviewGraph As Boolean = True

    ''' <summary>Gets or sets a value indicating to stop the source when the preview is stopped. No effect when previewing and capturing.</summary>
    ''' <remarks></remarks>
    Public Property StopSourceDuringPreview() As Boolean = False

    ''' <summary>Gets or sets the use of the audio renderer during preview.</summary>
    Public Property RenderAudio As Boolean = False
#End Region

#Region "Properties Media"
    ''' <summary>Gets or sets the volume of the rendered audio.</summary>
    Public Property RenderVolume() As Integer
        Get
            ' Starts from -10000, so with no audio renderer the getter reports and caches silence.
            ' With a renderer, a failed get_Volume returns the last cached value.
            Dim rnVol As Integer = -10000
            Try
                If Not mibfAudioRenderer Is Nothing Then
                    If CType(mibfAudioRenderer, IBasicAudio).get_Volume(rnVol) >= 0 Then
                        mintVolume = rnVol
                    End If
                Else
                    mintVolume = rnVol
                End If
            Catch ex As Exception
                'n/a.
            End Try
            Return mintVolume
        End Get
        Set(ByVal value As Integer)
            ' Ignored when there is no audio renderer (RenderAudio off or no audio device). The
            ' value is clamped, so 500 becomes 0 and -12000 becomes -10000, and then read back so
            ' that the cache holds what the renderer reports.
            If Not mibfAudioRenderer Is Nothing Then
                mintVolume = value
                If mintVolume > 0 Then mintVolume = 0
                If mintVolume < -10000 Then mintVolume = -10000
                CType(mibfAudioRenderer, IBasicAudio).put_Volume(mintVolume)
                ' Reads the renderer's volume back through the getter, which also refreshes
                ' mintVolume.
                mintVolume = RenderVolume
            End If
        End Set

    End Property
    ''' <summary>Gets or sets a state if the <see cref="RenderVolume">volume</see> is muted or not.</summary>
    Public Property RenderMute() As Boolean
        Get
            ' Muted simply means the volume is at or below -10000. Without an audio renderer this
            ' is always True.
            Return RenderVolume <= -10000
        End Get
        Set(ByVal value As Boolean)
            ' Static local, kept per instance, that holds the volume from before the last mute;
            ' unmuting restores it. If the volume was lowered to -10000 directly, unmuting
            ' restores this initial 0, which is full volume.
            Static rnvol As Integer = 0
            If Not (RenderMute = value) Then
                If value = True Then
                    rnvol = RenderVolume
                    RenderVolume = -10000
                Else
                    RenderVolume = rnvol
                End If
            End If
        End Set
    End Property

    ''' <summary>Gets an image for overlaying.</summary>
    <ComVisible(False)> _
    Public ReadOnly Property OverlayImage() As Bitmap
        Get
            ' Nothing when the overlay filter is off or the source graph has not been built.
            ' Otherwise the bitmap comes from the source-graph grabber's callback.
            If msampleSnapshot Is Nothing Then
                Return Nothing
            Else
                Return msampleSnapshot.OverlayImage
            End If
        End Get
    End Property
    ''' <summary>
    ''' Preview-graph counterpart of OverlayImage. It is non-null only when the preview overlay
    ''' option is on and CreatePreview has built that grabber.
    ''' </summary>
    <ComVisible(False)> _
    Public ReadOnly Property OverlayPreviewImage() As Bitmap
        Get
            If msamplePreviewSnapshot Is Nothing Then
                Return Nothing
            Else
                Return msamplePreviewSnapshot.OverlayImage
            End If
        End Get
    End Property

    ''' <summary>Gets or sets the maximum amount of seconds a recording can last.  Use -1 for no time limit. Only works when the graph is not recording.</summary>
    ''' <remarks>Time is consumed in seconds.</remarks>
    Public Property MaxRecordingTime() As Single
        Get
            Return msngMaxRecordingTime
        End Get
        Set(ByVal value As Single)
            ' Changes are ignored unless RecordingState is Stopped, so the watcher thread never
            ' sees the limit change during a recording.
            If Not RecordingState = GraphState.Stopped Then Return
            msngMaxRecordingTime = value
        End Set
    End Property

    ''' <summary>Gets or sets the video codec to use for recording or sets it to null if no video need be recorded.</summary>
    Public Property VideoCodec() As IVideoCodec
        Get
            Return mivcVideoCodec
        End Get
        Set(ByVal value As IVideoCodec)
            ' Ignored in PreviewOnly mode and while recording or paused.
            If Not menuLiveMode = LiveMode.PreviewAndCapture Then
                Return
            End If
            ' Recording and Paused both block the change, because the capture graph being replaced
            ' is in use.
            If RecordingState = GraphState.Recording Or RecordingState = GraphState.Paused Then
                Return
            End If

            ' Switching between no codec and some codec rebuilds the capture graph. Setting
            ' Nothing while a video sink exists makes CreateCapture default to a new AVIVideo, so
            ' the property will not read back as Nothing.
            If ((mivcVideoCodec Is Nothing) And (Not value Is Nothing)) Or
                ((Not mivcVideoCodec Is Nothing) And (value Is Nothing)) Then
                DestroyCapture()
                mivcVideoCodec = value
                CreateCapture(True)
            ElseIf (Not mivcVideoCodec Is Nothing) And (Not value Is Nothing) Then
                ' Classes are compared by short type name. For the same class, other than Windows
                ' Media, bitrate, format index, codec index and frame rate are copied into the
                ' current object and nothing is rebuilt. A different class, or Windows Media,
                ' rebuilds the graph.
                If (mivcVideoCodec.GetType.Name = value.GetType.Name) And (mivcVideoCodec.GetType.Name <> GetType(WindowsMediaVideo).Name) Then
                    mivcVideoCodec.Bitrate = value.Bitrate
                    mivcVideoCodec.CurrentCodecFormatIndex = value.CurrentCodecFormatIndex
                    mivcVideoCodec.CurrentCodecIndex = value.CurrentCodecIndex
                    mivcVideoCodec.FrameRate = value.FrameRate
                Else
                    DestroyCapture()
                    mivcVideoCodec = value
                    CreateCapture(True)
                End If
            End If
        End Set
    End Property
    ''' <summary>Gets or sets the audio codec to use for recording or sets it to null if no audio need be recorded.</summary>
    Public Property AudioCodec() As IAudioCodec
        Get
            Return miacAudioCodec
        End Get
        Set(ByVal value As IAudioCodec)
            ' Ignored in PreviewOnly mode and while recording or paused, exactly as for
            ' VideoCodec.
            If Not menuLiveMode = LiveMode.PreviewAndCapture Then
                Return
            End If
            If RecordingState = GraphState.Recording Or RecordingState = GraphState.Paused Then
                Return
            End If
            ' Rebuilding goes through CreateCapture, which can replace this codec with the one
            ' that pairs with the selected video format. For example, with H264Video an assigned
            ' MP3Audio is replaced by AACAudio.
            If ((miacAudioCodec Is Nothing) And (Not value Is Nothing)) Or
                ((Not miacAudioCodec Is Nothing) And (value Is Nothing)) Then
                DestroyCapture()
                miacAudioCodec = value
                CreateCapture(True)
            ElseIf (Not miacAudioCodec Is Nothing) And (Not value Is Nothing) Then
                ' Same-class updates copy bitrate, format index, codec index, frequency and mode
                ' into the existing object. Windows Media audio always takes the rebuild path.
                If (miacAudioCodec.GetType.Name = value.GetType.Name) And (miacAudioCodec.GetType.Name <> GetType(WindowsMediaAudio).Name) Then
                    miacAudioCodec.Bitrate = value.Bitrate
                    miacAudioCodec.CurrentCodecFormatIndex = value.CurrentCodecFormatIndex
                    miacAudioCodec.CurrentCodecIndex = value.CurrentCodecIndex
                    miacAudioCodec.Frequency = value.Frequency
                    miacAudioCodec.Mode = value.Mode
                Else
                    DestroyCapture()
                    miacAudioCodec = value
                    CreateCapture(True)
                End If
            End If
        End Set
    End Property

    ''' <summary>Gets the number of frame being recorded by the video encoder (integer version).  Returns -1 if no video is recording.</summary>
    Public ReadOnly Property CurrentVideoFrameInteger() As Integer
        Get
            Try
                ' CInt throws for frame counts beyond the Integer range, and that case, like any
                ' other error, is reported as -1.
                Return CInt(CurrentVideoFrame)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>Gets the number of frame being recorded by the video encoder.  Returns -1 if no video is recording.</summary>
    <ComVisible(False)> _
    Public ReadOnly Property CurrentVideoFrame() As Long
        Get
            Dim lngCurrentPosition As Long = 0

            Try
                ' Returns -1 when there is no capture graph, when recording is stopped, or when no
                ' video device is assigned.
                If mfgCapture Is Nothing Then
                    Return -1
                End If

                If Me.RecordingState = GraphState.Stopped Then
                    Return -1
                End If

                ' CurrentRecordingType depends only on the assigned devices, so an audio-only
                ' setup reports -1 here.
                If (CurrentRecordingType And RecordingType.Video) = 0 Then
                    Return -1
                End If

                ' While recording, the live position minus accumulated paused time is used. While
                ' paused, the frozen pause position minus that time is used.
                If RecordingState = GraphState.Recording Then
                    If (CType(mfgCapture, IMediaSeeking).GetCurrentPosition(lngCurrentPosition) < 0) Then
                        Return -1
                    End If
                    lngCurrentPosition -= mlngDeltaValue
                ElseIf RecordingState = GraphState.Paused Then
                    ' While paused the graph is not read, so the value stays constant until
                    ' recording resumes.
                    lngCurrentPosition = mlngPauseValue - mlngDeltaValue
                Else
                    Return -1
                End If

                ' Frames = position × frame rate ÷ 10,000,000 (100 ns units per second). Example:
                ' 50,000,000 (5 s) at 25 fps gives 125. The frame rate comes from the video
                ' device, not from the codec.
                Dim tempCurrentPosition As Single = (Single.Parse(CType(lngCurrentPosition, String)) * mobjVideoDevice.FrameRate) / Single.Parse(CType(10000000, String))

                ' Convert.ToInt64 rounds to the nearest integer with ties going to even, so 124.5
                ' becomes 124.
                Return Convert.ToInt64(tempCurrentPosition)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>Gets the current recording state.</summary>
    Public ReadOnly Property RecordingState() As GraphState
        Get
            Try
                ' The stored state is used only while a capture graph exists; without one the
                ' answer is always Stopped.
                If mfgCapture Is Nothing Then
                    Return GraphState.Stopped
                End If
                Return mgsRecordingState
            Catch ex As System.Exception
                Return GraphState.Stopped
            End Try
        End Get
    End Property

    ''' <summary>Gets the current preview state.</summary>
    Public ReadOnly Property PreviewState() As GraphState
        Get
            Dim state As FilterState

            Dim filtergraph As IGraphBuilder = Nothing

            Try
                ' The state is read from the graph that holds the renderer: the preview graph in
                ' the two-graph layout, otherwise the source graph. In the single-graph layout
                ' that includes any time the source graph runs for recording.
                If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                    filtergraph = mfgPreview
                ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                    filtergraph = mfgSource
                End If

                If (filtergraph Is Nothing) Then
                    Return GraphState.Stopped
                End If

                ' Waits up to 100 ms. A failed call reads as Stopped, while intermediate success
                ' codes still use the returned state.
                If (CType(filtergraph, IMediaControl).GetState(100, state) < 0) Then
                    Return GraphState.Stopped
                End If

                ' Only Paused and Running map to a preview state; Stopped, and anything else,
                ' becomes Stopped.
                Select Case state
                    Case FilterState.Paused
                        Return GraphState.Paused
                    Case FilterState.Running
                        Return GraphState.Previewing
                    Case Else
                        Return GraphState.Stopped
                End Select
            Catch ex As Exception
                Return GraphState.Stopped
            End Try
        End Get
    End Property


    ''' <summary>Gets or sets the path of the file to write to.  Only works when not recording.  See <see cref="RecordingState"/>.</summary>
    Public Property RecordingPath() As String
        Get
            Return mstrRecordingPath
        End Get
        Set(ByVal value As String)
            ' Ignored while recording or paused, so the file of a running recording cannot be
            ' redirected.
            If Not RecordingState = GraphState.Stopped Then
                Return
            End If

            ' Stored, and applied at once to an existing writer. StartRecording and CreateCapture
            ' apply the stored path again later.
            mstrRecordingPath = value
            If Not mifsWriter Is Nothing Then
                mifsWriter.SetFileName(mstrRecordingPath, Nothing)
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the <see cref="PTCaptureDevice"/> for the audio capture.  Only works when not recording and not previewing.</summary>
    Public Property CurrentAudioDevice() As PTCaptureDevice
        Get
            Return mobjAudioDevice
        End Get
        Set(ByVal value As PTCaptureDevice)
            ' Ignored unless RecordingState is Stopped. A running preview does not block the
            ' change; the preview is rebuilt afterwards.
            If Not RecordingState = GraphState.Stopped Then Return

            Dim bolIsPreviewing As Boolean = False
            Dim bolHasSourceGraph As Boolean = False


            ' Records what existed before the teardown. In the single-graph layout an existing
            ' source graph counts as previewing, because its renderer lives there.
            bolHasSourceGraph = Not mfgSource Is Nothing

            If ((menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph)) Then
                bolIsPreviewing = ((Not mfgPreview Is Nothing) And bolHasSourceGraph)
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                bolIsPreviewing = bolHasSourceGraph
            End If

            ' The old device's crossbar and back-reference are cleared before DestroySource
            ' releases the crossbar COM object.
            If Not mobjAudioDevice Is Nothing Then
                mobjAudioDevice.Crossbar = Nothing
                mobjAudioDevice.Live = Nothing
            End If

            ' DestroySource also stops and destroys recording and preview, and releases the
            ' bridges, before the old device is disposed.
            DestroySource()

            If Not mobjAudioDevice Is Nothing Then
                mobjAudioDevice.Dispose()
            End If
            mobjAudioDevice = Nothing

            mobjAudioDevice = value

            If Not mobjAudioDevice Is Nothing Then
                mobjAudioDevice.Live = Me
            End If

            ' Graphs are rebuilt only if a source graph existed before, so assigning devices
            ' before the first StartPreview builds nothing. With no device left, CreateSource
            ' throws. CreatePreview only builds the chain; in the two-graph layout StartPreview is
            ' still needed to run the preview graph and connect its bridge.
            If bolHasSourceGraph Then
                If CreateSource(True) Then
                    If bolIsPreviewing Then
                        CreatePreview(True)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>Gets or sets the <see cref="PTCaptureDevice"/> for the video capture. Only works when not recording and not previewing.</summary>
    Public Property CurrentVideoDevice() As PTCaptureDevice
        Get
            Return mobjVideoDevice
        End Get
        Set(ByVal value As PTCaptureDevice)
            ' Ignored unless recording is stopped. The same teardown and rebuild sequence as
            ' CurrentAudioDevice follows, applied to the video device.
            If Not RecordingState = GraphState.Stopped Then Return

            Dim bolIsPreviewing As Boolean = False
            Dim bolHasSourceGraph As Boolean = False

            bolHasSourceGraph = Not mfgSource Is Nothing

            If ((menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph)) Then
                bolIsPreviewing = ((Not mfgPreview Is Nothing) And bolHasSourceGraph)
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                bolIsPreviewing = bolHasSourceGraph
            End If


            ' Clearing Crossbar and Live first means the outgoing wrapper no longer refers to the
            ' crossbar or to this instance when DestroySource and Dispose run.
            If Not mobjVideoDevice Is Nothing Then
                mobjVideoDevice.Crossbar = Nothing
                mobjVideoDevice.Live = Nothing
            End If

            DestroySource()

            If Not mobjVideoDevice Is Nothing Then
                mobjVideoDevice.Dispose()
            End If
            mobjVideoDevice = Nothing


            mobjVideoDevice = value

            If Not mobjVideoDevice Is Nothing Then
                mobjVideoDevice.Live = Me
            End If

            ' If preview was active and the new video device is Nothing, CreatePreview throws
            ' because preview requires video. This happens after CreateSource has already rebuilt
            ' an audio-only source graph.
            If bolHasSourceGraph Then
                If CreateSource(True) Then
                    If bolIsPreviewing Then
                        CreatePreview(True)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>Gets the recording type.</summary>
    Public ReadOnly Property CurrentRecordingType() As RecordingType
        Get
            ' Derived only from which devices are assigned, not from codecs or graphs. Example:
            ' both devices give Video Or Audio = 3.
            If (Not mobjVideoDevice Is Nothing) And (Not mobjAudioDevice Is Nothing) Then
                Return RecordingType.Video Or RecordingType.Audio
            ElseIf (Not mobjVideoDevice Is Nothing) Then
                Return RecordingType.Video
            ElseIf (Not mobjAudioDevice Is Nothing) Then
                Return RecordingType.Audio
            Else
                Return RecordingType.None
            End If
        End Get
    End Property

    ''' <summary>Gets or sets the use of the preview filter for the video image.  This improves the preview frame rate.  Only works when not recording and not previewing</summary>
    Public Property UsePreviewOverlayFitler() As Boolean
        Get
            Return mbolUsePreviewOverlayFilter
        End Get
        Set(ByVal value As Boolean)
            ' No-op when the value is unchanged or a recording is active. The flag is changed
            ' between DestroySource and CreateSource, so only the rebuilt graphs use the new
            ' value.
            If mbolUsePreviewOverlayFilter = value Then
                Return
            End If
            If Not RecordingState = GraphState.Stopped Then
                Return
            End If

            Dim bolIsPreviewing As Boolean = False
            Dim bolHasSourceGraph As Boolean = False

            bolHasSourceGraph = Not mfgSource Is Nothing

            If ((menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph)) Then
                bolIsPreviewing = ((Not mfgPreview Is Nothing) And bolHasSourceGraph)
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                bolIsPreviewing = bolHasSourceGraph
            End If

            ' The preview grabber belongs to the preview chain, but DestroySource is used so that
            ' the whole set of graphs is rebuilt in the correct order.
            DestroySource()
            mbolUsePreviewOverlayFilter = value
            If bolHasSourceGraph Then
                If CreateSource(True) Then
                    If bolIsPreviewing Then
                        CreatePreview(True)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the use of the overlay of text acceptant frames on the video image.  This is not for Vista based applications (set in properties). Only works when not recording and not previewing</summary>
    Public Property UseOverlayFitler() As Boolean
        Get
            Return mbolUseOverlayFilter
        End Get
        Set(ByVal value As Boolean)
            ' Same pattern for the overlay grabber in the source graph. Turning it off also
            ' removes what MakeSnapshot without PreviewOverlay and OverlayImage read from, so they
            ' return Nothing.
            If mbolUseOverlayFilter = value Then
                Return
            End If
            If Not RecordingState = GraphState.Stopped Then
                Return
            End If

            Dim bolIsPreviewing As Boolean = False
            Dim bolHasSourceGraph As Boolean = False

            bolHasSourceGraph = Not mfgSource Is Nothing

            If ((menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph)) Then
                bolIsPreviewing = ((Not mfgPreview Is Nothing) And (bolHasSourceGraph))
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                bolIsPreviewing = bolHasSourceGraph
            End If

            DestroySource()
            ' Set between teardown and rebuild, so CreateSource decides whether to add the
            ' grabber, and the RGB2YUV converter that follows it for H264.
            mbolUseOverlayFilter = value
            If bolHasSourceGraph Then
                If CreateSource(True) Then
                    If bolIsPreviewing Then
                        CreatePreview(True)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the use of the deinterlacing on an interlaced stream.  Only works when not recording and not previewing.</summary>
    Public Property UseDeinterlaceFilter() As Boolean
        Get
            Return mbolUseDeinterlaceFilter
        End Get
        Set(ByVal value As Boolean)
            ' Unchanged values return before the recording check. Otherwise the same teardown and
            ' rebuild sequence applies, and only the rebuilt source graph includes or omits the
            ' deinterlace filter.
            If mbolUseDeinterlaceFilter = value Then
                Return
            End If

            If Not RecordingState = GraphState.Stopped Then
                Return
            End If

            Dim bolIsPreviewing As Boolean = False
            Dim bolHasSourceGraph As Boolean = False

            bolHasSourceGraph = Not mfgSource Is Nothing
            If ((menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph)) Then
                bolIsPreviewing = ((Not mfgPreview Is Nothing) And (bolHasSourceGraph))
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                bolIsPreviewing = bolHasSourceGraph
            End If

            DestroySource()
            ' The new value takes effect only on the next CreateSource. If no source graph
            ' existed, that is the first StartPreview or StartRecording.
            mbolUseDeinterlaceFilter = value
            If bolHasSourceGraph Then
                If CreateSource(True) Then
                    If bolIsPreviewing Then
                        CreatePreview(True)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the use of the smart tee filter. Only works when not recording and not previewing.</summary>
    Public Property UseSmartTee() As Boolean
        Get
            Return mbolUseSmartTee
        End Get
        Set(ByVal value As Boolean)
            ' Switching between SmartTee and InfTee changes the tee filter in the source graph, so
            ' the graphs are rebuilt whenever a source graph existed.
            If mbolUseSmartTee = value Then
                Return
            End If
            If Not RecordingState = GraphState.Stopped Then
                Return
            End If

            Dim bolIsPreviewing As Boolean = False
            Dim bolHasSourceGraph As Boolean = False

            bolHasSourceGraph = Not mfgSource Is Nothing

            If ((menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph)) Then
                bolIsPreviewing = ((Not mfgPreview Is Nothing) And (bolHasSourceGraph))
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                bolIsPreviewing = bolHasSourceGraph
            End If

            DestroySource()
            ' The tee is created in CreateSource from this flag. Its output pins 0 and 1 are where
            ' the encoding and preview branches attach.
            mbolUseSmartTee = value
            If bolHasSourceGraph Then
                If CreateSource(True) Then
                    If bolIsPreviewing Then
                        CreatePreview(True)
                    End If
                End If
            End If
        End Set
    End Property


    ''' <summary>Gets a class that contains render properties.</summary>
    Public ReadOnly Property Rendering() As PTRendering
        Get
            ' PTRendering receives the device's proc-amp interface from CreateSource and the VMR9
            ' filter from CreatePreview. Both are cleared on teardown.
            Return mobjRendering
        End Get
    End Property
    ''' <summary>Gets a class that contains overlay properties.</summary>
    <Obsolete()> _
    Public ReadOnly Property Overlay() As PTOverlay
        Get
            ' The PTOverlay helper has its OverlayFilter pointed at the source-graph grabber by
            ' CreateSource and CreatePreview, and cleared by DestroySource.
            Return mobjOverlay
        End Get
    End Property
#End Region

#Region "Leftover"
    ''' <summary>Contains the available video codecs.</summary>
    Public Shared ReadOnly Property VideoCodecs() As IVideoCodec()
        Get
            ' A new array of new codec objects on every call, in fixed order. An instance taken
            ' from here and assigned to VideoCodec becomes the object that CreateCapture
            ' configures.
            Dim VVC As IVideoCodec() = New IVideoCodec(7) {}
            VVC(0) = New AVIVideo
            VVC(1) = New ThrivxVideo
            VVC(2) = New VitecMPEG1Video
            VVC(3) = New VitecMPEG2Video
            VVC(4) = New WindowsMediaVideo
            VVC(5) = New WebMVideo
            VVC(6) = New MJPEGVideo
            VVC(7) = New H264Video
            ' The list only copies the array and converts it back, so the result is equal to VVC.
            Dim lst As List(Of IVideoCodec) = New List(Of IVideoCodec)(VVC)
            Return lst.ToArray
        End Get
    End Property
    Public ReadOnly Property VideoCodecsCOM() As IVideoCodec()
        Get
            ' Instance forwarders such as this one exist because COM clients cannot reach the
            ' Shared properties.
            Return VideoCodecs
        End Get
    End Property
    ''' <summary>Contains the available audio codecs.</summary>
    Public Shared ReadOnly Property AudioCodecs() As IAudioCodec()
        Get
            Dim VAC As IAudioCodec() = New IAudioCodec(6) {}
            VAC(0) = New WavAudio
            VAC(1) = New MP3Audio
            VAC(2) = New ThrivxAudio
            VAC(3) = New VitecAudio
            VAC(4) = New WindowsMediaAudio
            VAC(5) = New VorbisAudio
            VAC(6) = New AACAudio
            Dim lst As List(Of IAudioCodec) = New List(Of IAudioCodec)(VAC)
            Return lst.ToArray
        End Get
    End Property
    Public ReadOnly Property AudioCodecsCOM() As IAudioCodec()
        Get
            Return AudioCodecs
        End Get
    End Property
    Public ReadOnly Property VideoDevicesCOM() As PTCaptureDevice()
        Get
            Return VideoDevices
        End Get
    End Property
    ''' <summary>Contains the available video devices.</summary>
    Public Shared ReadOnly Property VideoDevices() As PTCaptureDevice()
        Get
            ' Re-enumerates the video input category on every call, so each call returns new
            ' PTCaptureDevice objects.
            Return PTCaptureDevice.Devices(DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice))
        End Get
    End Property
    Public Shared ReadOnly Property VideoDevices(ByVal Index As Integer) As PTCaptureDevice
        Get
            ' Enumerates all devices and then indexes into the result, so an index out of range
            ' throws.
            Return PTCaptureDevice.Devices(DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice))(Index)
        End Get
    End Property
    Public Shared ReadOnly Property VideoDevices(ByVal Moniker As String) As PTCaptureDevice
        Get
            ' Linear search by MonikerString. Returns Nothing if no device matches the argument.
            For Each VID As PTCaptureDevice In PTLive.VideoDevices()
                If VID.MonikerString = Moniker Then
                    Return VID
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property AudioDevicesCOM() As PTCaptureDevice()
        Get
            ' Audio counterparts of the video device lookups, using the audio input category.
            Return AudioDevices
        End Get
    End Property
    Public Shared ReadOnly Property AudioDevices(ByVal Index As Integer) As PTCaptureDevice
        Get
            ' As with video, each indexed or moniker lookup runs a full enumeration.
            Return PTCaptureDevice.Devices(DsDevice.GetDevicesOfCat(FilterCategory.AudioInputDevice))(Index)
        End Get
    End Property
    ''' <summary>Contains the available audio devices.</summary>
    Public Shared ReadOnly Property AudioDevices() As PTCaptureDevice()
        Get
            Return PTCaptureDevice.Devices(DsDevice.GetDevicesOfCat(FilterCategory.AudioInputDevice))
        End Get
    End Property
    Public Shared ReadOnly Property AudioDevices(ByVal Moniker As String) As PTCaptureDevice
        Get
            ' Returns the first audio device whose MonikerString equals the argument, or Nothing.
            For Each VID As PTCaptureDevice In PTLive.AudioDevices()
                If VID.MonikerString = Moniker Then
                    Return VID
                End If
            Next
            Return Nothing
        End Get
    End Property
#End Region

#Region "In-between variables"
    ''' <summary>
    ''' Builds the capture graph. A bridge source filter is inserted for each encoding bridge, then
    ''' a codec-specific encoder, muxer and file writer are created and wired in a fixed order, and
    ''' finally the output file name is set. Each selected device must already have its bridge
    ''' controller and sink from CreateSource. An existing complete graph is reused unless
    ''' SourceChanged is True. Any exception destroys the partial graph and is rethrown.
    ''' </summary>
    Private Function CreateCapture(Optional ByVal SourceChanged As Boolean = False) As Boolean
        Dim IPinSink As IPin
        Dim IPinSource As IPin = Nothing
        IPinSink = Nothing
        Try
            ' PreviewOnly mode never has a capture graph; any leftover is destroyed.
            If menuLiveMode <> LiveMode.PreviewAndCapture Then
                DestroyCapture()
                Return False
            End If

            ' The codec setters pass True, so the graph is always rebuilt for the new codec
            ' instead of being reused.
            If SourceChanged = True Then
                DestroyCapture()
            End If

            ' With no device there is nothing to record. Returns False instead of throwing, unlike
            ' CreateSource.
            If (mobjVideoDevice Is Nothing) And (mobjAudioDevice Is Nothing) Then
                DestroyCapture()
                Return False
            End If

            ' Bridges and sinks exist only after CreateSource in PreviewAndCapture mode, so
            ' calling this first returns False.
            If (((Not mobjVideoDevice Is Nothing) And (migmfVideoEncoding Is Nothing)) Or ((Not mobjAudioDevice Is Nothing) And (migmfAudioEncoding Is Nothing))) Then
                DestroyCapture()
                Return False
            End If

            If (((Not mobjVideoDevice Is Nothing) And (mibfVideoEncodingSink Is Nothing)) Or ((Not mobjAudioDevice Is Nothing) And (mibfAudioEncodingSink Is Nothing))) Then
                DestroyCapture()
                Return False
            End If

            ' Reuse requires a graph, a bridge source filter for every assigned device, and a
            ' writer.
            If (Not mfgCapture Is Nothing) AndAlso ((mobjVideoDevice Is Nothing) Or ((Not mobjVideoDevice Is Nothing) And (Not mibfVideoEncodingSource Is Nothing))) AndAlso ((mobjAudioDevice Is Nothing) Or ((Not mobjAudioDevice Is Nothing) And (Not mibfAudioEncodingSource Is Nothing))) AndAlso (Not mifsWriter Is Nothing) Then
                Return True
            End If

            ' Clears any partial capture graph before building a new one.
            DestroyCapture()

            Try
                mfgCapture = CType(New FilterGraph, IGraphBuilder)
                ' The ROT entry makes the graph visible to external graph inspection tools until
                ' DestroyCapture disposes it.
                mrotCapture = New DsROTEntry(CType(mfgCapture, IFilterGraph))
            Catch ex As Exception
                Throw New PriroDorException(ex.Message, ex, PriroDorException.ExceptionType.DirectShow)
            End Try

            If Not mibfVideoEncodingSink Is Nothing Then
                ' Adds the far end of the video bridge to the capture graph. Its output carries
                ' what tee output 0 sends to the sink in the source graph.
                mibfVideoEncodingSource = CType(migmfVideoEncoding.InsertSourceFilter(mibfVideoEncodingSink, mfgCapture), IBaseFilter)

                ' With no video codec chosen, AVI is used. The default is stored in the field, so
                ' the VideoCodec property returns it afterwards.
                If mivcVideoCodec Is Nothing Then
                    mivcVideoCodec = New AVIVideo
                End If

                ' Dispatches on the short class name. Each case sets the codec's BaseFilter and
                ' fills mibfVideoEncoder, mibfMuxer and mifsWriter as the format needs. AVI has a
                ' muxer but no encoder; Windows Media uses one ASF writer as both muxer and sink;
                ' MPEG1/2 has an encoder and its own writer but no muxer.
                Select Case mivcVideoCodec.GetType.Name
                    Case GetType(AVIVideo).Name
                        ' For AVI the codec's BaseFilter and mibfMuxer refer to the same AVI mux
                        ' object.
                        CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(New AviDest, IBaseFilter)
                        mibfMuxer = CType(mivcVideoCodec, ICodecInternal).BaseFilter
                        mifsWriter = CType(New FileWriter, IFileSinkFilter)
                    Case GetType(H264Video).Name
                        Try
                            Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                            ' The H264 encoder is loaded from the MP4 filter module next to the
                            ' executable, or falls back to the registered class. Its module handle
                            ' is kept in mintVideoEncoder until DestroyCapture frees it.
                            mintVideoEncoder = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeH264Encoder).GUID, CType(mivcVideoCodec, ICodecInternal).BaseFilter)
                            If CType(mivcVideoCodec, ICodecInternal).BaseFilter Is Nothing Then
                                CType(mivcVideoCodec, ICodecInternal).BaseFilter = New VisioForgeH264Encoder
                            End If
                            mibfVideoEncoder = CType(mivcVideoCodec, ICodecInternal).BaseFilter


                            ' The MP4 muxer comes from the same module, with the same fallback.
                            ' Its handle is kept in mintMuxer.
                            mintMuxer = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeMuxer).GUID, mibfMuxer)
                            If mibfMuxer Is Nothing Then
                                mibfMuxer = New VisioForgeMuxer
                            End If
                            ' Sets CorrectTiming through the muxer's configuration interface
                            ' before anything is connected.
                            CType(mibfMuxer, IMuxerConfig).CorrectTiming = True


                            mifsWriter = CType(New FileWriter, IFileSinkFilter)
                        Catch ex As Exception
                            Throw New PriroDorException("Creating H264 error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    Case GetType(MJPEGVideo).Name
                        Try
                            ' MJPEG frames are muxed into AVI, so an AVI mux and a plain file
                            ' writer follow the encoder.
                            CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(New MJPEG, IBaseFilter)
                            mibfVideoEncoder = CType(mivcVideoCodec, ICodecInternal).BaseFilter

                            mibfMuxer = CType(New AviDest, IBaseFilter)

                            mifsWriter = CType(New FileWriter, IFileSinkFilter)
                        Catch ex As Exception
                            Throw New PriroDorException("Creating MJPEG error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    Case GetType(WebMVideo).Name
                        Try
                            ' WebM uses its own encoder and muxer filters with a plain file
                            ' writer.
                            CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(New WebMVideoEncoder, IBaseFilter)
                            mibfVideoEncoder = CType(mivcVideoCodec, ICodecInternal).BaseFilter

                            mibfMuxer = CType(New WebMMuxer, IBaseFilter)

                            mifsWriter = CType(New FileWriter, IFileSinkFilter)
                        Catch ex As Exception
                            Throw New PriroDorException("Creating WebM error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    Case GetType(ThrivxVideo).Name
                        Try
                            ' ThrivxVideo uses an encoder and its matching muxer, then a plain
                            ' file writer.
                            CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(New VideoEncoder3ivx, IBaseFilter)
                            mibfVideoEncoder = CType(mivcVideoCodec, ICodecInternal).BaseFilter

                            mibfMuxer = CType(New Muxer3ivx, IBaseFilter)

                            mifsWriter = CType(New FileWriter, IFileSinkFilter)
                        Catch ex As Exception
                            Throw New PriroDorException("Creating 3ivx error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    Case GetType(VitecMPEG1Video).Name, GetType(VitecMPEG2Video).Name
                        Try
                            ' MPEG-1 and MPEG-2 share one encoder filter and a dedicated file
                            ' writer. No muxer is created here, although the audio section may add
                            ' one when audio is recorded too.
                            CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(New VitecVideoEncoder, IBaseFilter)
                            mibfVideoEncoder = CType(mivcVideoCodec, ICodecInternal).BaseFilter

                            mifsWriter = CType(New VitecFileWriter, IFileSinkFilter)
                        Catch ex As Exception
                            Throw New PriroDorException("Creating Vitec error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    Case GetType(WindowsMediaVideo).Name
                        Try
                            ' The ASF writer is also the file sink, so mifsWriter is the codec's
                            ' BaseFilter, and no separate encoder or muxer is added.
                            CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(New WMAsfWriter, IBaseFilter)

                            mifsWriter = CType(CType(mivcVideoCodec, ICodecInternal).BaseFilter, IFileSinkFilter)
                        Catch ex As Exception
                            Throw New PriroDorException("Creating Windows Media error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    Case Else
                        ' Any codec class not listed above throws, so new codec types need a case
                        ' here and in the audio pairing below.
                        Throw New PriroDorException("Unknown Video Codec: " & mivcVideoCodec.GetType.Name, PriroDorException.ExceptionType.Codec)
                End Select

            End If

            If Not mibfAudioEncodingSink Is Nothing Then
                ' Adds the far end of the audio bridge to the capture graph, just as for video.
                mibfAudioEncodingSource = CType(migmfAudioEncoding.InsertSourceFilter(mibfAudioEncodingSink, mfgCapture), IBaseFilter)

                ' When video is also recorded, the audio codec is forced to the class that pairs
                ' with the video format. AVI and MJPEG get WavAudio, H264 AACAudio, WebM
                ' VorbisAudio, ThrivxVideo ThrivxAudio, MPEG VitecAudio, and Windows Media
                ' WindowsMediaAudio. A caller's codec of another class is replaced.
                If (Not mivcVideoCodec Is Nothing) And (Not mibfVideoEncodingSink Is Nothing) Then
                    Select Case mivcVideoCodec.GetType.Name
                        Case GetType(AVIVideo).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(WavAudio)) Then
                                miacAudioCodec = New WavAudio
                            End If
                        Case GetType(MJPEGVideo).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(WavAudio)) Then
                                miacAudioCodec = New WavAudio
                            End If
                        Case GetType(H264Video).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(AACAudio)) Then
                                Try
                                    miacAudioCodec = New AACAudio
                                Catch ex As Exception
                                    Throw New PriroDorException("Creating AAC error", ex, PriroDorException.ExceptionType.Codec)
                                End Try
                            End If
                        Case GetType(WebMVideo).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(VorbisAudio)) Then
                                Try
                                    miacAudioCodec = New VorbisAudio
                                Catch ex As Exception
                                    Throw New PriroDorException("Creating Vorbis error", ex, PriroDorException.ExceptionType.Codec)
                                End Try
                            End If
                        Case GetType(ThrivxVideo).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(ThrivxAudio)) Then
                                Try
                                    miacAudioCodec = New ThrivxAudio
                                Catch ex As Exception
                                    Throw New PriroDorException("Creating 3ivx error", ex, PriroDorException.ExceptionType.Codec)
                                End Try
                            End If
                        Case GetType(VitecMPEG1Video).Name, GetType(VitecMPEG2Video).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(VitecAudio)) Then
                                Try
                                    miacAudioCodec = New VitecAudio
                                Catch ex As Exception
                                    Throw New PriroDorException("Creating Vitec error", ex, PriroDorException.ExceptionType.Codec)
                                End Try
                            End If
                        Case GetType(WindowsMediaVideo).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(WindowsMediaAudio)) Then
                                Try
                                    miacAudioCodec = New WindowsMediaAudio
                                Catch ex As Exception
                                    Throw New PriroDorException("Creating Windows Media error", ex, PriroDorException.ExceptionType.Codec)
                                End Try
                            End If
                        Case Else
                            miacAudioCodec = New WavAudio
                    End Select
                End If

                ' Audio-only recording with no codec chosen defaults to WAV.
                If miacAudioCodec Is Nothing Then
                    miacAudioCodec = New WavAudio
                End If

                ' Audio dispatch. Each case sets the codec's BaseFilter and adds an encoder, muxer
                ' or writer only if the video section did not already create one.
                Select Case miacAudioCodec.GetType.Name
                    Case GetType(WavAudio).Name
                        ' With video, WAV reuses the video muxer. For MJPEG that is the existing
                        ' AVI mux, or a new one. Given the pairing above, the remaining case is
                        ' AVIVideo, whose BaseFilter is the AVI mux.
                        If (Not mivcVideoCodec Is Nothing) And (Not mibfVideoEncodingSink Is Nothing) Then
                            If TypeOf mivcVideoCodec Is MJPEGVideo Then
                                If Not mibfMuxer Is Nothing Then
                                    CType(miacAudioCodec, ICodecInternal).BaseFilter = mibfMuxer
                                Else
                                    CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(New AviDest, IBaseFilter)
                                    mibfMuxer = CType(miacAudioCodec, ICodecInternal).BaseFilter
                                End If

                                If mifsWriter Is Nothing Then
                                    mifsWriter = CType(New FileWriter, IFileSinkFilter)
                                End If
                            Else
                                CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter
                            End If
                        Else
                            ' Audio-only WAV builds an AVI mux and a plain file writer.
                            CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(New AviDest, IBaseFilter)
                            mibfMuxer = CType(miacAudioCodec, ICodecInternal).BaseFilter
                            mifsWriter = CType(New FileWriter, IFileSinkFilter)
                        End If
                    Case GetType(AACAudio).Name
                        Try
                            Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                            ' AAC comes from the same MP4 filter module as H264, with the
                            ' registered class as fallback.
                            mintAudioEncoder = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeAACEncoder).GUID, CType(miacAudioCodec, ICodecInternal).BaseFilter)
                            If CType(miacAudioCodec, ICodecInternal).BaseFilter Is Nothing Then
                                CType(miacAudioCodec, ICodecInternal).BaseFilter = New VisioForgeAACEncoder
                            End If
                            mibfAudioEncoder = CType(miacAudioCodec, ICodecInternal).BaseFilter

                            ' With H264 video, the MP4 muxer already exists and is shared.
                            ' Audio-only AAC creates its own muxer with CorrectTiming on.
                            If mibfMuxer Is Nothing Then
                                mintMuxer = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeMuxer).GUID, mibfMuxer)
                                If mibfMuxer Is Nothing Then
                                    mibfMuxer = New VisioForgeMuxer
                                End If
                                CType(mibfMuxer, IMuxerConfig).CorrectTiming = True
                            End If

                            If mifsWriter Is Nothing Then
                                mifsWriter = CType(New FileWriter, IFileSinkFilter)
                            End If
                        Catch ex As Exception
                            Throw New PriroDorException("Creating AAC audio error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' Vorbis reuses the WebM muxer from the video section, or creates one for
                    ' audio-only recording.
                    Case GetType(VorbisAudio).Name
                        Try
                            CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(New VorbisEncoder, IBaseFilter)
                            mibfAudioEncoder = CType(miacAudioCodec, ICodecInternal).BaseFilter

                            If mibfMuxer Is Nothing Then
                                mibfMuxer = CType(New WebMMuxer, IBaseFilter)
                            End If

                            If mifsWriter Is Nothing Then
                                mifsWriter = CType(New FileWriter, IFileSinkFilter)
                            End If
                        Catch ex As Exception
                            Throw New PriroDorException("Creating Vorbis audio error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' Audio-only MP3 gets an encoder and a file writer but no muxer. The encoder
                    ' output is therefore wired to the writer in the no-muxer branch further down.
                    Case GetType(MP3Audio).Name
                        If (Not mivcVideoCodec Is Nothing) And (Not mibfVideoEncodingSink Is Nothing) Then
                            Throw New PriroDorException("MP3 audio and video encoding are incompatible", PriroDorException.ExceptionType.Codec)
                        Else
                            Try
                                CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(New LAME, IBaseFilter)
                                mibfAudioEncoder = CType(miacAudioCodec, ICodecInternal).BaseFilter

                                mifsWriter = CType(New FileWriter, IFileSinkFilter)
                            Catch ex As Exception
                                Throw New PriroDorException("Creating LAME error", ex, PriroDorException.ExceptionType.Codec)
                            End Try
                        End If
                    ' Reuses the video muxer when present, otherwise creates one, and adds a file
                    ' writer only when none exists yet.
                    Case GetType(ThrivxAudio).Name
                        Try
                            CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(New AudioEncoder3ivx, IBaseFilter)
                            mibfAudioEncoder = CType(miacAudioCodec, ICodecInternal).BaseFilter

                            If (mibfMuxer Is Nothing) Then
                                mibfMuxer = CType(New Muxer3ivx, IBaseFilter)
                            End If

                            If mifsWriter Is Nothing Then
                                mifsWriter = CType(New FileWriter, IFileSinkFilter)
                            End If
                        Catch ex As Exception
                            Throw New PriroDorException("Creating 3ivx audio error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' A muxer is added only when a video encoder exists. Audio-only MPEG audio
                    ' goes from the encoder straight to its dedicated writer.
                    Case GetType(VitecAudio).Name
                        Try
                            CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(New VitecAudioEncoder, IBaseFilter)
                            mibfAudioEncoder = CType(miacAudioCodec, ICodecInternal).BaseFilter

                            ' Uses And rather than AndAlso, but both operands are simple null
                            ' checks, so evaluating both has no side effects.
                            If (mibfMuxer Is Nothing) And (Not mibfVideoEncoder Is Nothing) Then
                                mibfMuxer = CType(New VitecMuxer, IBaseFilter)
                            End If

                            If mifsWriter Is Nothing Then
                                mifsWriter = CType(New VitecFileWriter, IFileSinkFilter)
                            End If
                        Catch ex As Exception
                            Throw New PriroDorException("Creating Vitec audio error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' With a video codec, audio goes into the same ASF writer. Audio-only creates
                    ' an ASF writer that serves as muxer and sink. No audio encoder is added in
                    ' either case.
                    Case GetType(WindowsMediaAudio).Name
                        If Not mivcVideoCodec Is Nothing Then
                            CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter
                        Else
                            Try
                                CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(New WMAsfWriter, IBaseFilter)
                                mifsWriter = CType(CType(miacAudioCodec, ICodecInternal).BaseFilter, IFileSinkFilter)
                            Catch ex As Exception
                                Throw New PriroDorException("Creating Windows Media audio error", ex, PriroDorException.ExceptionType.Codec)
                            End Try
                        End If
                    Case Else
                        Throw New PriroDorException("Unknown Audio Codec: " & miacAudioCodec.GetType.Name, PriroDorException.ExceptionType.Codec)
                End Select

            End If

            ' Video chain: bridge source output, then encoder input; the encoder output then feeds
            ' the muxer's video input. IPinSource carries the pin that feeds the next stage, so
            ' with no encoder (AVI) the bridge output goes straight to the muxer.
            If Not mibfVideoEncodingSource Is Nothing Then
                IPinSource = DsFindPin.ByDirection(mibfVideoEncodingSource, PinDirection.Output, 0)
            End If

            If Not mibfVideoEncoder Is Nothing Then
                mfgCapture.AddFilter(mibfVideoEncoder, "Video Encoder")

                ' Reassigning BaseFilter to itself keeps the same filter. Any effect comes from
                ' the codec class's setter, and the same reassignment is repeated after each
                ' connection step below.
                CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter

                IPinSink = DsFindPin.ByDirection(mibfVideoEncoder, PinDirection.Input, 0)

                ' IGraphBuilder.Connect may insert intermediate filters when the two pins cannot
                ' connect directly.
                Dim hr As Integer = mfgCapture.Connect(IPinSource, IPinSink)

                If hr < 0 Then
                    Throw New PriroDorException("Unable to connect video encoder", PriroDorException.ExceptionType.DirectShow)
                End If
                If Not IPinSource Is Nothing Then
                    Marshal.ReleaseComObject(IPinSource)
                End If
                IPinSource = Nothing

                If Not IPinSink Is Nothing Then
                    Marshal.ReleaseComObject(IPinSink)
                End If
                IPinSink = Nothing

                CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter

                ' The encoder's output becomes the pin that feeds the muxer, or the writer when
                ' there is no muxer.
                IPinSource = DsFindPin.ByDirection(mibfVideoEncoder, PinDirection.Output, 0)
            End If

            ' The muxer is added even when no video reaches it, so that the audio chain can
            ' connect to it.
            If Not mibfMuxer Is Nothing Then
                mfgCapture.AddFilter(mibfMuxer, "Muxer")

                If Not mivcVideoCodec Is Nothing Then
                    CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter
                End If
                If Not miacAudioCodec Is Nothing Then
                    CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(miacAudioCodec, ICodecInternal).BaseFilter
                End If

                ' A video input pin on the muxer is preferred, falling back to input pin 0.
                IPinSink = FilterUtils.FindPinByMediaType(mibfMuxer, PinDirection.Input, DirectShowLib.MediaType.Video, 0, False)

                If IPinSink Is Nothing Then
                    IPinSink = DsFindPin.ByDirection(mibfMuxer, PinDirection.Input, 0)
                End If

                ' With no video chain IPinSource is Nothing, and the video-to-muxer connection is
                ' skipped.
                If (Not IPinSource Is Nothing) AndAlso (mfgCapture.Connect(IPinSource, IPinSink) < 0) Then
                    Throw New PriroDorException("Unable to connect muxer", PriroDorException.ExceptionType.DirectShow)
                End If

                If Not IPinSource Is Nothing Then
                    Marshal.ReleaseComObject(IPinSource)
                End If
                IPinSource = Nothing
                If Not IPinSink Is Nothing Then
                    Marshal.ReleaseComObject(IPinSink)
                End If
                IPinSink = Nothing

                If Not mivcVideoCodec Is Nothing Then
                    CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter
                End If
                If Not miacAudioCodec Is Nothing Then
                    CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(miacAudioCodec, ICodecInternal).BaseFilter
                End If
            End If

            ' Releases any leftover source pin, such as the MPEG encoder output when there is no
            ' muxer. The no-muxer branch looks that pin up again.
            If Not IPinSource Is Nothing Then
                Marshal.ReleaseComObject(IPinSource)
            End If
            IPinSource = Nothing

            ' Audio chain, with the same structure as video: bridge source output, then encoder,
            ' then the muxer's audio input.
            If Not mibfAudioEncodingSource Is Nothing Then
                IPinSource = DsFindPin.ByDirection(mibfAudioEncodingSource, PinDirection.Output, 0)
            End If

            If Not mibfAudioEncoder Is Nothing Then
                mfgCapture.AddFilter(mibfAudioEncoder, "Audio Encoder")

                IPinSink = DsFindPin.ByDirection(mibfAudioEncoder, PinDirection.Input, 0)

                ' Here there is no null guard on IPinSource, so an audio encoder requires the
                ' audio bridge source filter to exist.
                If mfgCapture.Connect(IPinSource, IPinSink) < 0 Then
                    Throw New PriroDorException("Unable to connect audio encoder", PriroDorException.ExceptionType.DirectShow)
                End If
                If Not IPinSource Is Nothing Then
                    Marshal.ReleaseComObject(IPinSource)
                End If
                IPinSource = Nothing
                If Not IPinSink Is Nothing Then
                    Marshal.ReleaseComObject(IPinSink)
                End If
                IPinSink = Nothing

                CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(miacAudioCodec, ICodecInternal).BaseFilter
                IPinSource = DsFindPin.ByDirection(mibfAudioEncoder, PinDirection.Output, 0)
            End If

            ' Runs when there is a muxer and an audio pin to feed it: the encoder output, or the
            ' bridge output for WAV. A muxer input pin of audio type is tried first.
            If (Not mibfMuxer Is Nothing) And (Not IPinSource Is Nothing) Then
                IPinSink = FilterUtils.FindPinByMediaType(mibfMuxer, PinDirection.Input, DirectShowLib.MediaType.Audio, 0, False)

                If IPinSink Is Nothing Then
                    IPinSink = FilterUtils.FindPinByConnectionAndDirection(mibfMuxer, PinDirection.Input, False, 0)
                End If

                If (mfgCapture.Connect(IPinSource, IPinSink) < 0) Then
                    Throw New PriroDorException("Unable to connect muxer encoder", PriroDorException.ExceptionType.DirectShow)
                End If
                If Not IPinSource Is Nothing Then
                    Marshal.ReleaseComObject(IPinSource)
                End If
                IPinSource = Nothing
                If Not IPinSink Is Nothing Then
                    Marshal.ReleaseComObject(IPinSink)
                End If
                IPinSink = Nothing

                If Not mivcVideoCodec Is Nothing Then
                    CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter
                End If
                If Not miacAudioCodec Is Nothing Then
                    CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(miacAudioCodec, ICodecInternal).BaseFilter
                End If
            End If

            If Not IPinSource Is Nothing Then
                Marshal.ReleaseComObject(IPinSource)
            End If
            IPinSource = Nothing

            ' The writer is added before any connection to it. For WebM and H264 a file name,
            ' "test.avi" when the path is empty, is set before connecting, and the final
            ' SetFileName below uses mstrRecordingPath.
            Dim hrAddFilterFW As Integer = mfgCapture.AddFilter(CType(mifsWriter, IBaseFilter), "File Writer")

            If (Not mivcVideoCodec Is Nothing) Then
                ' Matched by type here, whereas the earlier dispatch compared short type names.
                If (TypeOf mivcVideoCodec Is WebMVideo) Or (TypeOf mivcVideoCodec Is H264Video) Then
                    If (String.IsNullOrEmpty(mstrRecordingPath)) Then
                        hrAddFilterFW = mifsWriter.SetFileName("test.avi", Nothing)
                    Else
                        hrAddFilterFW = mifsWriter.SetFileName(mstrRecordingPath, Nothing)
                    End If
                End If
            End If

            ' A fixed 10 ms wait between setting up the writer and connecting it. No state is
            ' checked during the wait.
            Threading.Thread.Sleep(10)

            'Connect muxer to writer
            If Not mivcVideoCodec Is Nothing Then
                CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter
            End If
            If Not miacAudioCodec Is Nothing Then
                CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(miacAudioCodec, ICodecInternal).BaseFilter
            End If

            ' With a muxer, its output 0 goes to writer input 0, and that completes the graph.
            If Not mibfMuxer Is Nothing Then
                IPinSource = DsFindPin.ByDirection(mibfMuxer, PinDirection.Output, 0)
                IPinSink = DsFindPin.ByDirection(CType(mifsWriter, IBaseFilter), PinDirection.Input, 0)

                If mfgCapture.Connect(IPinSource, IPinSink) < 0 Then
                    Throw New PriroDorException("Unable to connect muxer to file writer", PriroDorException.ExceptionType.DirectShow)
                End If
                If Not IPinSource Is Nothing Then
                    Marshal.ReleaseComObject(IPinSource)
                End If
                IPinSource = Nothing
                If Not IPinSink Is Nothing Then
                    Marshal.ReleaseComObject(IPinSink)
                End If
                IPinSink = Nothing
            Else
                ' Without a muxer (MPEG video, MP3, Windows Media), each bridge output or encoder
                ' output that the pin lookup returns is connected to the writer. Bridge outputs
                ' use the writer input of the matching media type, and encoder outputs use writer
                ' input 0. For Windows Media this joins both bridges to the ASF writer's inputs.
                If Not mibfVideoEncodingSource Is Nothing Then
                    IPinSource = FilterUtils.FindPinByConnectionAndDirection(mibfVideoEncodingSource, PinDirection.Output, False, 0)
                    If Not IPinSource Is Nothing Then
                        IPinSink = FilterUtils.FindPinByMediaType(CType(mifsWriter, IBaseFilter), PinDirection.Input, DirectShowLib.MediaType.Video, 0, False)

                        If mfgCapture.Connect(IPinSource, IPinSink) < 0 Then
                            Throw New PriroDorException("Unable to connect video encoding source to file writer", PriroDorException.ExceptionType.DirectShow)
                        End If
                    End If
                End If

                If Not mibfAudioEncodingSource Is Nothing Then
                    IPinSource = FilterUtils.FindPinByConnectionAndDirection(mibfAudioEncodingSource, PinDirection.Output, False, 0)
                    If Not IPinSource Is Nothing Then
                        IPinSink = FilterUtils.FindPinByMediaType(CType(mifsWriter, IBaseFilter), PinDirection.Input, DirectShowLib.MediaType.Audio, 0, False)

                        If mfgCapture.Connect(IPinSource, IPinSink) < 0 Then
                            Throw New PriroDorException("Unable to connect audio encoding source to file writer", PriroDorException.ExceptionType.DirectShow)
                        End If
                    End If
                End If

                ' Encoder outputs that are still free after the muxer step are connected to writer
                ' input 0; a lookup that finds no pin skips the step.
                If Not mibfVideoEncoder Is Nothing Then
                    IPinSource = FilterUtils.FindPinByConnectionAndDirection(mibfVideoEncoder, PinDirection.Output, False, 0)
                    If Not IPinSource Is Nothing Then
                        IPinSink = DsFindPin.ByDirection(CType(mifsWriter, IBaseFilter), PinDirection.Input, 0)

                        If (mfgCapture.Connect(IPinSource, IPinSink) < 0) Then
                            Throw New PriroDorException("Unable to connect video encoder to file writer", PriroDorException.ExceptionType.DirectShow)
                        End If
                    End If
                End If

                If Not mibfAudioEncoder Is Nothing Then
                    IPinSource = FilterUtils.FindPinByConnectionAndDirection(mibfAudioEncoder, PinDirection.Output, False, 0)
                    If Not IPinSource Is Nothing Then
                        IPinSink = DsFindPin.ByDirection(CType(mifsWriter, IBaseFilter), PinDirection.Input, 0)

                        If (mfgCapture.Connect(IPinSource, IPinSink) < 0) Then
                            Throw New PriroDorException("Unable to connect audio encoder to file writer", PriroDorException.ExceptionType.DirectShow)
                        End If
                    End If
                End If
            End If

            ' The final reassignment of BaseFilter is skipped for the Windows Media codecs, whose
            ' filter is also the writer.
            If Not mivcVideoCodec Is Nothing Then
                If Not TypeOf mivcVideoCodec Is WindowsMediaVideo Then
                    CType(mivcVideoCodec, ICodecInternal).BaseFilter = CType(mivcVideoCodec, ICodecInternal).BaseFilter
                End If
            End If
            If Not miacAudioCodec Is Nothing Then
                If Not miacAudioCodec.GetType.Name = GetType(WindowsMediaAudio).Name Then
                    CType(miacAudioCodec, ICodecInternal).BaseFilter = CType(miacAudioCodec, ICodecInternal).BaseFilter
                End If
            End If

            ' The writer must accept the final file name, or the method throws and the Catch tears
            ' down the whole capture graph.
            If mifsWriter.SetFileName(mstrRecordingPath, Nothing) < 0 Then
                Throw New PriroDorException("Unable to set the filename to the file writer", PriroDorException.ExceptionType.DirectShow)
            End If

            Return True
        Catch ex As System.Exception
            ' Destroys everything built so far, including codec filters and module handles, before
            ' rethrowing.
            DestroyCapture()
            Throw
        Finally
            ' Pins still held after an exception are released here, so no COM pin reference
            ' outlives the method.
            If Not IPinSource Is Nothing Then
                Marshal.ReleaseComObject(IPinSource)
            End If
            IPinSource = Nothing
            If Not IPinSink Is Nothing Then
                Marshal.ReleaseComObject(IPinSink)
            End If
            IPinSink = Nothing
        End Try
    End Function
    Private Sub DestroyCapture()
        ' StopRecording stops an active recording and calls DestroyCapture itself, so this method
        ' can run nested. Every step below checks for Nothing and clears its field, so a repeated
        ' pass finds nothing left to release.
        StopRecording()

        If Not mfgCapture Is Nothing Then
            ' The graph is stopped and both bridges are disconnected before any filter is
            ' released.
            CType(mfgCapture, IMediaControl).Stop()
        End If

        If (Not migmfVideoEncoding Is Nothing) Then
            migmfVideoEncoding.BridgeGraphs(Nothing, Nothing)
        End If

        If (Not migmfAudioEncoding Is Nothing) Then
            migmfAudioEncoding.BridgeGraphs(Nothing, Nothing)
        End If


        If Not mifsWriter Is Nothing Then
            ' The writer's file name is cleared before its pins are disconnected and the object is
            ' released.
            mifsWriter.SetFileName("", Nothing)

            FilterUtils.DisconnectPins(CType(mifsWriter, IBaseFilter), mfgCapture)
            Marshal.ReleaseComObject(CType(mifsWriter, IBaseFilter))
        End If
        mifsWriter = Nothing

        ' Codec filters are released and the codecs' BaseFilter set to Nothing, so the codec
        ' objects can be configured again by the next CreateCapture.
        If Not mivcVideoCodec Is Nothing Then
            If Not CType(mivcVideoCodec, ICodecInternal).BaseFilter Is Nothing Then
                FilterUtils.DisconnectPins(CType(mivcVideoCodec, ICodecInternal).BaseFilter, mfgCapture)

                Marshal.ReleaseComObject(CType(mivcVideoCodec, ICodecInternal).BaseFilter)
            End If
            CType(mivcVideoCodec, ICodecInternal).BaseFilter = Nothing
        End If

        If Not miacAudioCodec Is Nothing Then
            If Not CType(miacAudioCodec, ICodecInternal).BaseFilter Is Nothing Then
                FilterUtils.DisconnectPins(CType(miacAudioCodec, ICodecInternal).BaseFilter, mfgCapture)

                Marshal.ReleaseComObject(CType(miacAudioCodec, ICodecInternal).BaseFilter)
            End If
            CType(miacAudioCodec, ICodecInternal).BaseFilter = Nothing
        End If

        ' The muxer, the encoders and then the bridge source filters are disconnected from the
        ' capture graph and released.
        If Not mibfMuxer Is Nothing Then
            FilterUtils.DisconnectPins(mibfMuxer, mfgCapture)

            Marshal.ReleaseComObject(mibfMuxer)
        End If
        mibfMuxer = Nothing

        If Not mibfAudioEncoder Is Nothing Then
            FilterUtils.DisconnectPins(mibfAudioEncoder, mfgCapture)

            Marshal.ReleaseComObject(mibfAudioEncoder)
        End If
        mibfAudioEncoder = Nothing

        If Not mibfVideoEncoder Is Nothing Then
            FilterUtils.DisconnectPins(mibfVideoEncoder, mfgCapture)

            Marshal.ReleaseComObject(mibfVideoEncoder)
        End If
        mibfVideoEncoder = Nothing

        If Not mibfVideoEncodingSource Is Nothing Then
            FilterUtils.DisconnectPins(mibfVideoEncodingSource, mfgCapture)

            Marshal.ReleaseComObject(mibfVideoEncodingSource)
        End If
        mibfVideoEncodingSource = Nothing

        If Not mibfAudioEncodingSource Is Nothing Then
            FilterUtils.DisconnectPins(mibfAudioEncodingSource, mfgCapture)

            Marshal.ReleaseComObject(mibfAudioEncodingSource)
        End If
        mibfAudioEncodingSource = Nothing

        ' The ROT entry is disposed before the graph it registers is released.
        If Not mrotCapture Is Nothing Then
            mrotCapture.Dispose()
        End If
        mrotCapture = Nothing

        If Not mfgCapture Is Nothing Then
            ' Any filters still connected inside the graph are disconnected before the last
            ' reference to the graph is released.
            FilterUtils.DisconnectFilters(mfgCapture, True)

            Marshal.ReleaseComObject(mfgCapture)
        End If
        mfgCapture = Nothing

        ' Module handles are freed last, after every filter created from them has been released.
        If Not mintAudioEncoder = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintAudioEncoder)
        End If
        mintAudioEncoder = IntPtr.Zero

        If Not mintVideoEncoder = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintVideoEncoder)
        End If
        mintVideoEncoder = IntPtr.Zero

        If Not mintMuxer = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintMuxer)
        End If
        mintMuxer = IntPtr.Zero
    End Sub

    ''' <summary>
    ''' Builds and runs the source graph. Video goes from the device through optional deinterlace,
    ''' optional YUV2RGB and the optional overlay grabber (with RGB2YUV after it for H264) into the
    ''' tee, then to the encoding bridge sink and, with a preview graph, the preview bridge sink.
    ''' Audio goes from the device through an optional tee with renderer to the audio bridge sink.
    ''' Returns True at once if the graph exists and InputDeviceChanged is False. On failure the
    ''' partial graph is destroyed and the exception rethrown.
    ''' </summary>
    Private Function CreateSource(Optional ByVal InputDeviceChanged As Boolean = False) As Boolean
        Dim IFCGB As ICaptureGraphBuilder2

        Dim IPinCaptureSource, IPinCaptureSink As IPin
        Dim IAMSCVideo As IAMStreamConfig = Nothing
        IFCGB = Nothing
        IPinCaptureSource = Nothing
        IPinCaptureSink = Nothing
        Dim hr As Integer = 0

        Try
            ' At least one device is required; without one this throws instead of returning False.
            If (mobjVideoDevice Is Nothing) And (mobjAudioDevice Is Nothing) Then
                Throw New PriroDorException("No video or audio device selected", PriroDorException.ExceptionType.Source)
            End If

            ' The setters pass True so that an existing graph is always replaced.
            If InputDeviceChanged = True Then
                DestroySource()
            End If

            ' An existing graph is reused as is, without checking which options it was built with.
            If Not mfgSource Is Nothing Then
                Return True
            End If

            DestroySource()

            Try
                mfgSource = CType(New FilterGraph, IGraphBuilder)
                mrotSource = New DsROTEntry(CType(mfgSource, IFilterGraph))
            Catch ex As Exception
                Throw New PriroDorException(ex.Message, ex, PriroDorException.ExceptionType.DirectShow)
            End Try

            If Not mobjVideoDevice Is Nothing Then
                ' Bridge controllers are created only in PreviewAndCapture mode. In PreviewOnly
                ' mode the video path ends at the tee, and CreatePreview renders from it.
                If (menuLiveMode = LiveMode.PreviewAndCapture) Then
                    Try
                        Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName

                        mintVideoEncoding = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "GMFBridge.dll"), GetType(GMFBridge).GUID, GetType(IGMFBridgeController), migmfVideoEncoding)
                        If migmfVideoEncoding Is Nothing Then
                            migmfVideoEncoding = New GMFBridge
                        End If


                        ' The preview bridge exists only when UsePreviewGraph is on at this
                        ' moment. Changing UsePreviewGraph later does not rebuild it.
                        If UsePreviewGraph Then
                            mintVideoPreviewing = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "GMFBridge.dll"), GetType(GMFBridge).GUID, GetType(IGMFBridgeController), migmfVideoPreviewing)
                            If migmfVideoPreviewing Is Nothing Then
                                migmfVideoPreviewing = New GMFBridge
                            End If
                        End If
                    Catch ex As Exception
                        ' On a bridge creation failure both controllers and both handles are
                        ' released, and the error is rethrown with the Bridge type.
                        If Not migmfVideoEncoding Is Nothing Then
                            Marshal.ReleaseComObject(migmfVideoEncoding)
                            migmfVideoEncoding = Nothing
                        End If
                        If Not migmfVideoPreviewing Is Nothing Then
                            Marshal.ReleaseComObject(migmfVideoPreviewing)
                            migmfVideoPreviewing = Nothing
                        End If
                        If mintVideoEncoding <> IntPtr.Zero Then
                            FilterUtils.FreeCOMFilter(mintVideoEncoding)
                            mintVideoEncoding = IntPtr.Zero
                        End If
                        If mintVideoPreviewing <> IntPtr.Zero Then
                            FilterUtils.FreeCOMFilter(mintVideoPreviewing)
                            mintVideoPreviewing = IntPtr.Zero
                        End If
                        Throw New PriroDorException(ex.Message, ex, PriroDorException.ExceptionType.Bridge)
                    End Try
                End If

                ' The device moniker is bound to its filter, which is added under the device's
                ' friendly name.
                mobjVideoDevice.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, mibfVideoDevice)

                mfgSource.AddFilter(mibfVideoDevice, mobjVideoDevice.FriendlyName)

                Try
                    ' The cast fails for devices without proc-amp support. The error is ignored,
                    ' and Rendering's proc-amp filter stays as it was (Nothing after
                    ' DestroySource).
                    mobjRendering.ProcAmpFilter = CType(mibfVideoDevice, IAMVideoProcAmp)
                Catch ex As Exception
                End Try

                ' The capture graph builder is used only to find interfaces on the device and
                ' upstream of it, and is released in Finally.
                IFCGB = CType(New CaptureGraphBuilder2, ICaptureGraphBuilder2)
                IFCGB.SetFiltergraph(mfgSource)

                Try
                    IFCGB.FindInterface(Nothing, DirectShowLib.MediaType.Video, mibfVideoDevice, GetType(IAMStreamConfig).GUID, IAMSCVideo)
                Catch ex As Exception
                End Try

                ' A device that lists media types but exposes no IAMStreamConfig cannot be
                ' configured, which is an error. A device listing no types is used unconfigured.
                If (IAMSCVideo Is Nothing) And (mobjVideoDevice.MediaTypes.Length > 0) Then
                    Throw New PriroDorException("Unable to configure video stream.", PriroDorException.ExceptionType.MediaType)
                End If

                If Not IAMSCVideo Is Nothing Then
                    ' Without a chosen media type the first listed type is used, and it is stored
                    ' back on the device.
                    If mobjVideoDevice.CurrentMediaType.IsEmpty Then
                        Dim mctVideo As List(Of MediaType) = New List(Of MediaType)(mobjVideoDevice.MediaTypes)

                        If (mctVideo.Count > 0) Then
                            mobjVideoDevice.CurrentMediaType = mctVideo(0)
                        End If

                        If Not mctVideo Is Nothing Then
                            mctVideo.Clear()
                        End If
                        mctVideo = Nothing
                    End If

                    ' If the current type cannot be applied, the first listed type is tried once
                    ' before failing.
                    If Not SetMediaTypeToVideoStream(IAMSCVideo, mobjVideoDevice.CurrentMediaType, mobjVideoDevice.FrameRate) Then
                        Dim mctVideo As List(Of MediaType) = New List(Of MediaType)(mobjVideoDevice.MediaTypes)
                        If mctVideo.Count > 0 Then
                            mobjVideoDevice.CurrentMediaType = mctVideo(0)
                        End If
                        If Not mctVideo Is Nothing Then
                            mctVideo.Clear()
                        End If
                        mctVideo = Nothing

                        ' A second failure throws with the MediaType exception type, and the Catch
                        ' destroys the whole source graph.
                        If Not SetMediaTypeToVideoStream(IAMSCVideo, mobjVideoDevice.CurrentMediaType, mobjVideoDevice.FrameRate) Then
                            Throw New PriroDorException("Unable to set video stream type.", PriroDorException.ExceptionType.MediaType)
                        End If
                    End If
                    Marshal.ReleaseComObject(IAMSCVideo)
                End If
                IAMSCVideo = Nothing

                ' Searches upstream of the video device for a crossbar. Nothing is stored when
                ' none exists.
                IFCGB.FindInterface(FindDirection.UpstreamOnly, DirectShowLib.MediaType.Video, mibfVideoDevice, GetType(IAMCrossbar).GUID, mixbVideoCrossbar)


                Try
                    mobjVideoDevice.Crossbar = mixbVideoCrossbar
                Catch ex As Exception
                End Try

                ' With no pin chosen, the first crossbar pin named COMPOSITE (in any letter case)
                ' is selected. Otherwise the existing pin is reassigned, which runs the Pin setter
                ' again now that the crossbar is set.
                If mobjVideoDevice.Pin Is Nothing Then
                    For Each pi As PinInfo In mobjVideoDevice.Pins
                        If pi.Name.ToUpper = "COMPOSITE" Then
                            mobjVideoDevice.Pin = pi
                            Exit For
                        End If
                    Next pi
                Else
                    mobjVideoDevice.Pin = mobjVideoDevice.Pin
                End If

                ' Pin fallback order: the Capture category pin, then the Preview category pin,
                ' then the first output pin.
                IPinCaptureSource = DsFindPin.ByCategory(mibfVideoDevice, PinCategory.Capture, 0)
                If IPinCaptureSource Is Nothing Then
                    IPinCaptureSource = DsFindPin.ByCategory(mibfVideoDevice, PinCategory.Preview, 0)
                    If IPinCaptureSource Is Nothing Then
                        IPinCaptureSource = DsFindPin.ByDirection(mibfVideoDevice, PinDirection.Output, 0)
                    End If
                End If
                If IPinCaptureSource Is Nothing Then
                    Throw New PriroDorException("No Capture or Preview pin to use on video device", PriroDorException.ExceptionType.Source)
                End If


                ' Optional deinterlacing. Any failure removes only this filter and its handle.
                ' IPinCaptureSource still refers to the previous output pin, so the chain
                ' continues without deinterlacing.
                If mbolUseDeinterlaceFilter Then
                    Dim useddeinterlace As Boolean = False

                    Try
                        Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                        mintDeinterlace = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "DeinterlaceAdvanced.ax"), GetType(DeinterlaceFilter).GUID, mibfDeinterlace)
                        If mibfDeinterlace Is Nothing Then
                            mibfDeinterlace = New DeinterlaceFilter
                        End If
                        mfgSource.AddFilter(mibfDeinterlace, "Deinterlace")

                        IPinCaptureSink = DsFindPin.ByDirection(mibfDeinterlace, PinDirection.Input, 0)
                        ' The flag tells the Finally block that a sink pin may still be held and
                        ' must be released.
                        useddeinterlace = True

                        hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)
                        If (hr < 0) Then
                            Throw New PriroDorException("Unable to connect video source to overlay filter", PriroDorException.ExceptionType.DirectShow)
                        End If

                        If Not IPinCaptureSource Is Nothing Then
                            Marshal.ReleaseComObject(IPinCaptureSource)
                        End If
                        IPinCaptureSource = Nothing
                        If Not IPinCaptureSink Is Nothing Then
                            Marshal.ReleaseComObject(IPinCaptureSink)
                        End If
                        IPinCaptureSink = Nothing

                        IPinCaptureSource = DsFindPin.ByDirection(mibfDeinterlace, PinDirection.Output, 0)
                    Catch ex As Exception
                        If Not mibfDeinterlace Is Nothing Then
                            FilterUtils.DisconnectPins(mibfDeinterlace, mfgSource)
                            mfgSource.RemoveFilter(mibfDeinterlace)
                            Marshal.ReleaseComObject(mibfDeinterlace)
                            mibfDeinterlace = Nothing
                        End If
                        If mintDeinterlace <> IntPtr.Zero Then
                            FilterUtils.FreeCOMFilter(mintDeinterlace)
                            mintDeinterlace = IntPtr.Zero
                        End If
                    Finally
                        If useddeinterlace Then
                            If Not IPinCaptureSink Is Nothing Then
                                Marshal.ReleaseComObject(IPinCaptureSink)
                            End If
                            IPinCaptureSink = Nothing
                        End If
                    End Try
                End If

                ' Optional YUV2RGB conversion. A failed Connect is handled inline: the filter is
                ' removed and its handle freed. IPinCaptureSource moves to the converter's output
                ' only if the filter survived.
                If AddVisioForgeYUV2RGB Then
                    Dim usedYUV2RGB1 As Boolean = False

                    Try
                        Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                        mintYUVRGB1 = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_YUV2RGB.ax"), GetType(VisioForgeYUV2RGB).GUID, mibfYUVRGB1)

                        If mibfYUVRGB1 Is Nothing Then
                            mibfYUVRGB1 = New VisioForgeYUV2RGB
                        End If

                        mfgSource.AddFilter(mibfYUVRGB1, "YUV2RGB 1")

                        IPinCaptureSink = DsFindPin.ByDirection(mibfYUVRGB1, PinDirection.Input, 0)
                        usedYUV2RGB1 = True

                        ' A connection failure here does not throw, so the source graph is built
                        ' without the converter.
                        hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)
                        If (hr < 0) Then
                            If Not IPinCaptureSink Is Nothing Then
                                Marshal.ReleaseComObject(IPinCaptureSink)
                                IPinCaptureSink = Nothing
                            End If
                            IPinCaptureSink = Nothing
                            If Not mibfYUVRGB1 Is Nothing Then
                                FilterUtils.DisconnectPins(mibfYUVRGB1, mfgSource)

                                mfgSource.RemoveFilter(mibfYUVRGB1)
                                Marshal.ReleaseComObject(mibfYUVRGB1)
                                mibfYUVRGB1 = Nothing
                            End If
                            If mintYUVRGB1 <> IntPtr.Zero Then
                                FilterUtils.FreeCOMFilter(mintYUVRGB1)
                                mintYUVRGB1 = IntPtr.Zero
                            End If
                        End If


                        If Not IPinCaptureSink Is Nothing Then
                            Marshal.ReleaseComObject(IPinCaptureSink)
                        End If
                        IPinCaptureSink = Nothing

                        ' Only a surviving converter replaces the chain's current output pin.
                        If Not mibfYUVRGB1 Is Nothing Then
                            If Not IPinCaptureSource Is Nothing Then
                                Marshal.ReleaseComObject(IPinCaptureSource)
                            End If
                            IPinCaptureSource = Nothing
                            IPinCaptureSource = DsFindPin.ByDirection(mibfYUVRGB1, PinDirection.Output, 0)
                        End If
                    Catch ex As Exception
                        If Not mibfYUVRGB1 Is Nothing Then
                            FilterUtils.DisconnectPins(mibfYUVRGB1, mfgSource)

                            mfgSource.RemoveFilter(mibfYUVRGB1)
                            Marshal.ReleaseComObject(mibfYUVRGB1)
                            mibfYUVRGB1 = Nothing
                        End If
                        If mintYUVRGB1 <> IntPtr.Zero Then
                            FilterUtils.FreeCOMFilter(mintYUVRGB1)
                            mintYUVRGB1 = IntPtr.Zero
                        End If
                    Finally
                        If usedYUV2RGB1 Then
                            If Not IPinCaptureSink Is Nothing Then
                                Marshal.ReleaseComObject(IPinCaptureSink)
                            End If
                            IPinCaptureSink = Nothing
                        End If
                    End Try
                End If

                ' Unlike the optional converters, failing to create or connect the overlay grabber
                ' aborts the whole source graph.
                If mbolUseOverlayFilter Then
                    Try
                        mibfOverlay = CType(New SampleGrabber, IBaseFilter)
                    Catch ex As Exception
                        Throw New PriroDorException("Error creating overlay filter", ex, PriroDorException.ExceptionType.DirectShow)
                    End Try
                    mfgSource.AddFilter(mibfOverlay, "Overlay")

                    ' Requests RGB24 video, so the callback's buffers are RGB. The connection may
                    ' therefore bring in a colour converter ahead of the grabber.
                    Dim mtOverlay As AMMediaType = New AMMediaType
                    mtOverlay.majorType = DirectShowLib.MediaType.Video
                    mtOverlay.subType = MediaSubType.RGB24
                    hr = CType(mibfOverlay, ISampleGrabber).SetMediaType(mtOverlay)
                    DsUtils.FreeAMMediaType(mtOverlay)
                    mtOverlay = Nothing

                    msampleSnapshot = New SampleGrabberCallback
                    ' The second argument 1 selects the buffer callback.
                    hr = CType(mibfOverlay, ISampleGrabber).SetCallback(msampleSnapshot, 1)

                    IPinCaptureSink = DsFindPin.ByDirection(mibfOverlay, PinDirection.Input, 0)
                    hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)
                    If (hr < 0) Then
                        Throw New PriroDorException("Unable to connect video source to overlay filter", PriroDorException.ExceptionType.DirectShow)
                    End If
                    If Not IPinCaptureSource Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSource)
                    End If
                    IPinCaptureSource = Nothing
                    If Not IPinCaptureSink Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSink)
                    End If
                    IPinCaptureSink = Nothing

                    IPinCaptureSource = DsFindPin.ByDirection(mibfOverlay, PinDirection.Output, 0)


                    ' Buffering on and one-shot off: the grabber keeps copying every sample while
                    ' the graph runs.
                    hr = CType(mibfOverlay, ISampleGrabber).SetBufferSamples(True)
                    hr = CType(mibfOverlay, ISampleGrabber).SetOneShot(False)

                    ' The RGB2YUV converter is added only for H264 recording, and only from the
                    ' codec assigned before this graph was built; changing VideoCodec rebuilds
                    ' only the capture graph. If the converter cannot be created or connected it
                    ' is dropped silently, and the tee takes the grabber's output.
                    If Not mivcVideoCodec Is Nothing Then
                        Select Case True
                            Case TypeOf mivcVideoCodec Is H264Video
                                Try
                                    Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                                    mRGBYUV = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_RGB2YUV.ax"), GetType(VisioForgeRGB2YUV).GUID, mibfRGB2YUV)
                                    If mibfRGB2YUV Is Nothing Then
                                        mibfRGB2YUV = New VisioForgeRGB2YUV
                                    End If

                                    If mibfRGB2YUV Is Nothing Then
                                        Throw New PriroDorException("Unable to create VisioForge RGB2YUV filter", PriroDorException.ExceptionType.DirectShow)
                                    End If

                                    hr = mfgSource.AddFilter(mibfRGB2YUV, "RGB2YUV")
                                    IPinCaptureSink = DsFindPin.ByDirection(mibfRGB2YUV, PinDirection.Input, 0)
                                    ' On success the converter's output becomes the chain's
                                    ' current pin; on failure the converter is removed and the
                                    ' grabber's output remains.
                                    hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)

                                    If (hr < 0) Then
                                        If Not mibfRGB2YUV Is Nothing Then
                                            mfgSource.RemoveFilter(mibfRGB2YUV)
                                            Marshal.ReleaseComObject(mibfRGB2YUV)
                                        End If
                                        mibfRGB2YUV = Nothing
                                    Else
                                        Marshal.ReleaseComObject(IPinCaptureSource)
                                        IPinCaptureSource = Nothing

                                        IPinCaptureSource = DsFindPin.ByDirection(mibfRGB2YUV, PinDirection.Output, 0)
                                    End If

                                    If (Not IPinCaptureSink Is Nothing) Then
                                        Marshal.ReleaseComObject(IPinCaptureSink)
                                    End If
                                    IPinCaptureSink = Nothing
                                Catch ex As Exception
                                End Try
                        End Select
                    End If

                    ' The connected type gives the frame size and pixel format. A transparent
                    ' overlay bitmap of that size is made for the callback. The bitmap uses GDI+'s
                    ' default 32bpp ARGB, while OverlayImageFormat records the stream's format.
                    Dim mt As New AMMediaType
                    Try
                        CType(mibfOverlay, ISampleGrabber).GetConnectedMediaType(mt)
                        Dim vih As New VideoInfoHeader
                        Marshal.PtrToStructure(mt.formatPtr, vih)

                        Dim pixelFormat As PixelFormat = PixelFormat.Format24bppRgb
                        If (mt.subType = MediaSubType.RGB555) Then pixelFormat = PixelFormat.Format16bppRgb555
                        If (mt.subType = MediaSubType.ARGB32) Then pixelFormat = PixelFormat.Format32bppArgb

                        msampleSnapshot.OverlayImageFormat = pixelFormat
                        ' The earlier GetConnectedMediaType call has no HRESULT check. If it
                        ' fails, reading the format block or creating the bitmap throws, and the
                        ' whole source graph is destroyed.
                        msampleSnapshot.OverlayImage = New Bitmap(vih.BmiHeader.Width, vih.BmiHeader.Height)

                        SyncLock (msampleSnapshot.OverlayImage)
                            Using g As Graphics = Graphics.FromImage(msampleSnapshot.OverlayImage)
                                g.Clear(Color.Transparent)
                            End Using
                        End SyncLock
                    Catch ex As Exception
                        Throw ex
                    Finally
                        If Not mt Is Nothing Then
                            DsUtils.FreeAMMediaType(mt)
                            mt = Nothing
                        End If
                    End Try
                End If

                ' The tee is created even without an overlay; it receives whatever the last video
                ' filter outputs.
                If mbolUseSmartTee Then
                    mibfTee = CType(New SmartTee, IBaseFilter)
                Else
                    mibfTee = CType(New InfTee, IBaseFilter)
                End If

                mfgSource.AddFilter(mibfTee, "Tee")
                IPinCaptureSink = DsFindPin.ByDirection(mibfTee, PinDirection.Input, 0)
                hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)
                If (hr < 0) Then
                    Throw New PriroDorException("Unable to connect overlay filter to tee", PriroDorException.ExceptionType.DirectShow)
                End If
                If Not IPinCaptureSource Is Nothing Then
                    Marshal.ReleaseComObject(IPinCaptureSource)
                End If
                IPinCaptureSource = Nothing
                If Not IPinCaptureSink Is Nothing Then
                    Marshal.ReleaseComObject(IPinCaptureSink)
                End If
                IPinCaptureSink = Nothing

                ' Tee output 0 feeds the video encoding bridge sink. Output 1 feeds the preview
                ' bridge sink when a preview graph is used; otherwise output 1 is left for
                ' CreatePreview's renderer in this graph.
                If (menuLiveMode = LiveMode.PreviewAndCapture) Then
                    ' One video stream is declared on the bridge before InsertSinkFilter creates
                    ' the sink filter in this graph. The audio bridge below passes 0 as the first
                    ' argument.
                    migmfVideoEncoding.AddStream(1, IGMFBridgeController.eFormatType.eMuxInputs, 1)
                    mibfVideoEncodingSink = CType(migmfVideoEncoding.InsertSinkFilter(mfgSource), IBaseFilter)

                    IPinCaptureSource = DsFindPin.ByDirection(mibfTee, PinDirection.Output, 0)
                    IPinCaptureSink = DsFindPin.ByDirection(mibfVideoEncodingSink, PinDirection.Input, 0)

                    hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)

                    If (hr < 0) Then
                        Throw New PriroDorException("Unable to connect tee to encoding sink filter", PriroDorException.ExceptionType.DirectShow)
                    End If
                    If Not IPinCaptureSource Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSource)
                    End If
                    IPinCaptureSource = Nothing
                    If Not IPinCaptureSink Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSink)
                    End If
                    IPinCaptureSink = Nothing

                    ' Only with a preview graph does output 1 go to a bridge. Without one it stays
                    ' free for CreatePreview.
                    If (UsePreviewGraph) Then
                        migmfVideoPreviewing.AddStream(1, IGMFBridgeController.eFormatType.eMuxInputs, 1)
                        mibfVideoPreviewingSink = CType(migmfVideoPreviewing.InsertSinkFilter(mfgSource), IBaseFilter)

                        IPinCaptureSource = DsFindPin.ByDirection(mibfTee, PinDirection.Output, 1)
                        IPinCaptureSink = DsFindPin.ByDirection(mibfVideoPreviewingSink, PinDirection.Input, 0)

                        hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)
                        If (hr < 0) Then
                            Throw New PriroDorException("Unable to connect tee to preview sink filter", PriroDorException.ExceptionType.DirectShow)
                        End If
                        If Not IPinCaptureSource Is Nothing Then
                            Marshal.ReleaseComObject(IPinCaptureSource)
                        End If
                        IPinCaptureSource = Nothing
                        If Not IPinCaptureSink Is Nothing Then
                            Marshal.ReleaseComObject(IPinCaptureSink)
                        End If
                        IPinCaptureSink = Nothing
                    End If

                End If
            End If

            ' Audio path. It is built independently of the video path, so an audio-only setup
            ' skips everything above.
            If Not mobjAudioDevice Is Nothing Then
                If (menuLiveMode = LiveMode.PreviewAndCapture) Then

                    Try
                        Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                        mintAudioEncoding = FilterUtils.CreateCOMObjectFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "GMFBridge.dll"), GetType(GMFBridge).GUID, GetType(IGMFBridgeController), migmfAudioEncoding)
                        If migmfAudioEncoding Is Nothing Then
                            migmfAudioEncoding = New GMFBridge
                        End If
                    Catch ex As Exception
                        If Not migmfAudioEncoding Is Nothing Then
                            Marshal.ReleaseComObject(migmfAudioEncoding)
                            migmfAudioEncoding = Nothing
                        End If
                        If mintAudioEncoding <> IntPtr.Zero Then
                            FilterUtils.FreeCOMFilter(mintAudioEncoding)
                            mintAudioEncoding = IntPtr.Zero
                        End If
                        Throw New PriroDorException(ex.Message, ex, PriroDorException.ExceptionType.Bridge)
                    End Try

                End If

                ' The audio device filter is bound from its moniker and added under its friendly
                ' name.
                mobjAudioDevice.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, mibfAudioDevice)
                mfgSource.AddFilter(mibfAudioDevice, mobjAudioDevice.FriendlyName)

                ' The Capture pin is preferred, then the Preview pin. Unlike video there is no
                ' fallback to an arbitrary output pin.
                IPinCaptureSource = DsFindPin.ByCategory(mibfAudioDevice, PinCategory.Capture, 0)

                If IPinCaptureSource Is Nothing Then
                    IPinCaptureSource = DsFindPin.ByCategory(mibfAudioDevice, PinCategory.Preview, 0)
                End If

                If IPinCaptureSource Is Nothing Then
                    Throw New PriroDorException("No Capture or Preview pin to use on audio device", PriroDorException.ExceptionType.Source)

                End If

                ' With RenderAudio on, an InfTee sends output 0 to an audio renderer and passes a
                ' new output on to the encoding sink. RenderVolume works only in this case.
                If RenderAudio Then
                    mibfAudioTee = CType(New InfTee, IBaseFilter)
                    mfgSource.AddFilter(mibfAudioTee, "Audio Tee")

                    IPinCaptureSink = DsFindPin.ByDirection(mibfAudioTee, PinDirection.Input, 0)

                    hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)
                    If hr < 0 Then
                        Throw New PriroDorException("Unable to connect audio source to audio tee", PriroDorException.ExceptionType.DirectShow)
                    End If

                    If Not IPinCaptureSource Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSource)
                    End If
                    IPinCaptureSource = Nothing
                    If Not IPinCaptureSink Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSink)
                    End If
                    IPinCaptureSink = Nothing

                    ' The renderer is connected through the tee so that the encoding sink below
                    ' still gets its own copy of the audio.
                    mibfAudioRenderer = CType(New AudioRender, IBaseFilter)
                    mfgSource.AddFilter(mibfAudioRenderer, "Audio Renderer")

                    IPinCaptureSource = DsFindPin.ByDirection(mibfAudioTee, PinDirection.Output, 0)
                    IPinCaptureSink = DsFindPin.ByDirection(mibfAudioRenderer, PinDirection.Input, 0)

                    hr = mfgSource.Connect(IPinCaptureSource, IPinCaptureSink)
                    If hr < 0 Then
                        Throw New PriroDorException("Unable to connect audio tee to audio renderer", PriroDorException.ExceptionType.DirectShow)
                    End If

                    If Not IPinCaptureSource Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSource)
                    End If
                    IPinCaptureSource = Nothing
                    If Not IPinCaptureSink Is Nothing Then
                        Marshal.ReleaseComObject(IPinCaptureSink)
                    End If
                    IPinCaptureSink = Nothing

                    ' InfTee creates another output pin each time one is connected, so output 1
                    ' exists once output 0 has been connected.
                    IPinCaptureSource = DsFindPin.ByDirection(mibfAudioTee, PinDirection.Output, 1)
                End If

                ' In PreviewOnly mode no audio sink is created, and the audio pin, or the tee's
                ' second output, stays unconnected.
                If (menuLiveMode = LiveMode.PreviewAndCapture) Then
                    migmfAudioEncoding.AddStream(0, IGMFBridgeController.eFormatType.eMuxInputs, 1)
                    mibfAudioEncodingSink = CType(migmfAudioEncoding.InsertSinkFilter(mfgSource), IBaseFilter)

                    IPinCaptureSink = DsFindPin.ByDirection(mibfAudioEncodingSink, PinDirection.Input, 0)

                    If mfgSource.Connect(IPinCaptureSource, IPinCaptureSink) < 0 Then
                        If RenderAudio Then
                            Throw New PriroDorException("Unable to connect audio tee to encoding sink filter", PriroDorException.ExceptionType.DirectShow)
                        Else
                            Throw New PriroDorException("Unable to connect audio source to encoding sink filter", PriroDorException.ExceptionType.DirectShow)
                        End If
                    End If
                End If

                ' Releases the last audio pins on both the normal path and the PreviewOnly path.
                If Not IPinCaptureSource Is Nothing Then
                    Marshal.ReleaseComObject(IPinCaptureSource)
                End If
                IPinCaptureSource = Nothing
                If Not IPinCaptureSink Is Nothing Then
                    Marshal.ReleaseComObject(IPinCaptureSink)
                End If
                IPinCaptureSink = Nothing
            End If


            ' Hands the overlay grabber to the PTOverlay helper; it gets Nothing when the overlay
            ' option is off.
            mobjOverlay.OverlayFilter = mibfOverlay

            ' The source graph runs as soon as it is built, so capture devices are active even
            ' before preview or recording starts. The error message includes the HRESULT in hex.
            hr = CType(mfgSource, IMediaControl).Run
            If hr < 0 Then
                Throw New PriroDorException("Unable to run source graph.  Error: " & Hex(hr), PriroDorException.ExceptionType.DirectShow)
            End If

            Return (hr >= 0)
        Catch ex As System.Exception
            ' Tears down everything this call added before rethrowing.
            DestroySource()
            Throw
        Finally
            ' The builder, stream config and any pins still held are released on every exit.
            If Not IFCGB Is Nothing Then
                Marshal.ReleaseComObject(IFCGB)
            End If
            IFCGB = Nothing
            If Not IAMSCVideo Is Nothing Then
                Marshal.ReleaseComObject(IAMSCVideo)
            End If
            IAMSCVideo = Nothing

            If Not IPinCaptureSource Is Nothing Then
                Marshal.ReleaseComObject(IPinCaptureSource)
            End If
            IPinCaptureSource = Nothing
            If Not IPinCaptureSink Is Nothing Then
                Marshal.ReleaseComObject(IPinCaptureSink)
            End If
            IPinCaptureSink = Nothing
        End Try
    End Function
    Friend Sub DestroySource()
        ' Recording and preview are stopped, and the capture and preview graphs destroyed, before
        ' the source graph is touched, because both graphs hang off its bridge sinks.
        StopRecording()
        StopPreview()

        DestroyCapture()

        DestroyPreview()

        ' The source graph is stopped and every bridge disconnected before any filter is released.
        If Not mfgSource Is Nothing Then
            CType(mfgSource, IMediaControl).Stop()
        End If

        If (Not migmfVideoPreviewing Is Nothing) Then
            migmfVideoPreviewing.BridgeGraphs(Nothing, Nothing)
        End If

        If (Not migmfVideoEncoding Is Nothing) Then
            migmfVideoEncoding.BridgeGraphs(Nothing, Nothing)
        End If

        If (Not migmfAudioEncoding Is Nothing) Then
            migmfAudioEncoding.BridgeGraphs(Nothing, Nothing)
        End If

        ' Helper objects drop their filter references before those filters are released.
        If Not mobjOverlay Is Nothing Then
            mobjOverlay.OverlayFilter = Nothing
        End If

        ' Both Rendering references are cleared because the proc-amp interface belongs to the
        ' device filter and the VMR9 renderer to the preview chain, and both are released below or
        ' were released earlier.
        If Not mobjRendering Is Nothing Then
            mobjRendering.ProcAmpFilter = Nothing
            mobjRendering.VMRFilter = Nothing
        End If

        ' Each source-graph filter is disconnected from mfgSource, released, and its field set to
        ' Nothing, so a later CreateSource starts clean.
        If Not mibfVideoPreviewingSink Is Nothing Then
            FilterUtils.DisconnectPins(mibfVideoPreviewingSink, mfgSource)

            Marshal.ReleaseComObject(mibfVideoPreviewingSink)
        End If
        mibfVideoPreviewingSink = Nothing

        If Not mibfVideoEncodingSink Is Nothing Then
            FilterUtils.DisconnectPins(mibfVideoEncodingSink, mfgSource)

            Marshal.ReleaseComObject(mibfVideoEncodingSink)
        End If
        mibfVideoEncodingSink = Nothing

        If Not mibfAudioEncodingSink Is Nothing Then
            FilterUtils.DisconnectPins(mibfAudioEncodingSink, mfgSource)

            Marshal.ReleaseComObject(mibfAudioEncodingSink)
        End If
        mibfAudioEncodingSink = Nothing

        If Not mibfTee Is Nothing Then
            FilterUtils.DisconnectPins(mibfTee, mfgSource)

            Marshal.ReleaseComObject(mibfTee)
        End If
        mibfTee = Nothing

        If Not mibfAudioTee Is Nothing Then
            FilterUtils.DisconnectPins(mibfAudioTee, mfgSource)

            Marshal.ReleaseComObject(mibfAudioTee)
        End If
        mibfAudioTee = Nothing

        If Not mibfAudioRenderer Is Nothing Then
            FilterUtils.DisconnectPins(mibfAudioRenderer, mfgSource)

            Marshal.ReleaseComObject(mibfAudioRenderer)
        End If
        mibfAudioRenderer = Nothing

        ' The grabber's callback is detached before the grabber is released, and the callback
        ' object is disposed after that.
        If Not mibfOverlay Is Nothing Then
            CType(mibfOverlay, ISampleGrabber).SetCallback(Nothing, 1)

            FilterUtils.DisconnectPins(mibfOverlay, mfgSource)

            Marshal.ReleaseComObject(mibfOverlay)
        End If
        mibfOverlay = Nothing

        If Not mibfDeinterlace Is Nothing Then
            FilterUtils.DisconnectPins(mibfDeinterlace, mfgSource)

            Marshal.ReleaseComObject(mibfDeinterlace)
        End If
        mibfDeinterlace = Nothing

        ' Disposing the callback also discards the last frame and the overlay image, so
        ' MakeSnapshot returns Nothing until a new graph delivers frames.
        If Not msampleSnapshot Is Nothing Then
            msampleSnapshot.Dispose()
        End If
        msampleSnapshot = Nothing

        If Not mibfRGB2YUV Is Nothing Then
            FilterUtils.DisconnectPins(mibfRGB2YUV, mfgSource)

            Marshal.ReleaseComObject(mibfRGB2YUV)
        End If
        mibfRGB2YUV = Nothing

        If Not mibfYUVRGB1 Is Nothing Then
            FilterUtils.DisconnectPins(mibfYUVRGB1, mfgSource)

            Marshal.ReleaseComObject(mibfYUVRGB1)
        End If
        mibfYUVRGB1 = Nothing

        If Not mibfVideoDevice Is Nothing Then
            FilterUtils.DisconnectPins(mibfVideoDevice, mfgSource)

            Marshal.ReleaseComObject(mibfVideoDevice)
        End If
        mibfVideoDevice = Nothing

        If Not mibfAudioDevice Is Nothing Then
            FilterUtils.DisconnectPins(mibfAudioDevice, mfgSource)

            Marshal.ReleaseComObject(mibfAudioDevice)
        End If
        mibfAudioDevice = Nothing

        If Not mixbVideoCrossbar Is Nothing Then
            FilterUtils.DisconnectPins(CType(mixbVideoCrossbar, IBaseFilter), mfgSource)

            Marshal.ReleaseComObject(mixbVideoCrossbar)
        End If
        mixbVideoCrossbar = Nothing

        ' Bridge controllers are released only after the sink filters they created.
        If Not migmfVideoPreviewing Is Nothing Then
            Marshal.ReleaseComObject(migmfVideoPreviewing)
        End If
        migmfVideoPreviewing = Nothing

        If Not migmfVideoEncoding Is Nothing Then
            Marshal.ReleaseComObject(migmfVideoEncoding)
        End If
        migmfVideoEncoding = Nothing
        If Not migmfAudioEncoding Is Nothing Then
            Marshal.ReleaseComObject(migmfAudioEncoding)
        End If
        migmfAudioEncoding = Nothing
        ' The ROT entry is disposed before the graph is released, just as in DestroyCapture.
        If Not mrotSource Is Nothing Then
            mrotSource.Dispose()
        End If
        mrotSource = Nothing

        If Not mfgSource Is Nothing Then
            FilterUtils.DisconnectFilters(mfgSource, True)

            Marshal.ReleaseComObject(mfgSource)
        End If
        mfgSource = Nothing

        ' Module handles are freed after every filter made from them has been released.
        If Not mRGBYUV = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mRGBYUV)
        End If
        mRGBYUV = IntPtr.Zero

        If Not mintYUVRGB1 = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintYUVRGB1)
        End If
        mintYUVRGB1 = IntPtr.Zero

        If Not mintDeinterlace = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintDeinterlace)
        End If
        mintDeinterlace = IntPtr.Zero


        If Not mintAudioEncoding = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintAudioEncoding)
        End If
        mintAudioEncoding = IntPtr.Zero

        If Not mintVideoEncoding = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintVideoEncoding)
        End If
        mintVideoEncoding = IntPtr.Zero

        If Not mintVideoPreviewing = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintVideoPreviewing)
        End If
        mintVideoPreviewing = IntPtr.Zero

    End Sub

    ''' <summary>
    ''' Builds the display chain. In the two-graph layout this is a new preview graph fed by the
    ''' preview bridge source; otherwise the filters are added to the source graph after tee output
    ''' 0 (PreviewOnly) or output 1. The chain is optional YUV2RGB, the optional preview grabber,
    ''' then a VMR9 renderer. It requires a video device and, in the two-graph layout, the preview
    ''' bridge and sink from CreateSource.
    ''' </summary>
    Private Function CreatePreview(Optional ByVal SourceChanged As Boolean = False) As Boolean
        Dim xbar As IGraphBuilder = Nothing
        Dim hr As Integer = 0
        Dim IPinSamplePreview As IPin = Nothing
        Dim IPinRENDER As IPin = Nothing
        hr = 0
        Try
            ' The device and filter setters pass True, so any existing chain is destroyed first.
            If SourceChanged = True Then
                DestroyPreview()
            End If

            ' Preview always needs video, even when an audio device is present.
            If (mobjVideoDevice Is Nothing) Then
                Throw New PriroDorException("No video device selected for preview", PriroDorException.ExceptionType.Source)
            End If

            ' In the two-graph layout the preview bridge and its sink must already exist from
            ' CreateSource, or the call throws.
            If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                If migmfVideoPreviewing Is Nothing Then
                    Throw New PriroDorException("No video preview bridge", PriroDorException.ExceptionType.Bridge)
                End If
                If mibfVideoPreviewingSink Is Nothing Then
                    Throw New PriroDorException("No video preview sink to connect to", PriroDorException.ExceptionType.DirectShow)
                End If
            End If

            ' Reuse check: the graph for the current layout must exist together with a renderer,
            ' and also the preview grabber when that option is on. The helper objects are then
            ' pointed at the current filters.
            If ((Not mfgSource Is Nothing) AndAlso (mfgPreview Is Nothing) AndAlso (menuLiveMode = LiveMode.PreviewOnly)) OrElse
                ((Not mfgSource Is Nothing) AndAlso (mfgPreview Is Nothing) AndAlso (Not UsePreviewGraph)) OrElse
                ((Not mfgSource Is Nothing) AndAlso (Not mfgPreview Is Nothing) AndAlso (menuLiveMode = LiveMode.PreviewAndCapture) AndAlso (UsePreviewGraph)) Then
                If ((mbolUsePreviewOverlayFilter And (Not mibfPreviewOverlay Is Nothing)) Or (Not mbolUsePreviewOverlayFilter)) AndAlso (Not mvmrRenderer Is Nothing) Then
                    mobjOverlay.OverlayFilter = mibfOverlay
                    mobjRendering.VMRFilter = CType(mvmrRenderer, IBaseFilter)
                    Return True
                End If
            End If

            ' Removes any partial chain before building a new one.
            DestroyPreview()

            ' The new preview graph gets its own ROT entry. xbar then names the graph that
            ' receives all preview filters below.
            If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                Try
                    mfgPreview = CType(New FilterGraph, IGraphBuilder)
                    mrotPreview = New DsROTEntry(CType(mfgPreview, IFilterGraph))
                    xbar = mfgPreview
                Catch ex As Exception
                    Throw New PriroDorException(ex.Message, ex, PriroDorException.ExceptionType.DirectShow)
                End Try

                mibfVideoPreviewingSource = CType(migmfVideoPreviewing.InsertSourceFilter(mibfVideoPreviewingSink, mfgPreview), IBaseFilter)
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                ' In the single-graph layout the preview filters are added to the running source
                ' graph.
                xbar = mfgSource
            End If

            ' The chain starts from the preview bridge's output in its own graph, or from a tee
            ' output in the source graph.
            If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
                IPinRENDER = DsFindPin.ByDirection(mibfVideoPreviewingSource, PinDirection.Output, 0)
            ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
                ' PreviewOnly mode creates no encoding sink, so preview takes tee output 0. With
                ' capture but no preview graph, output 0 belongs to the encoding sink and preview
                ' uses output 1.
                If menuLiveMode = LiveMode.PreviewOnly Then
                    IPinRENDER = DsFindPin.ByDirection(mibfTee, PinDirection.Output, 0)
                Else
                    IPinRENDER = DsFindPin.ByDirection(mibfTee, PinDirection.Output, 1)
                End If
            End If

            ' Optional YUV2RGB conversion for the preview. As in CreateSource, a failed connection
            ' removes the converter and the chain continues from the previous pin.
            If AddVisioForgeYUV2RGB Then
                Dim usedYUV2RGB2 As Boolean = False

                Try
                    Dim processFileName As String = System.Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                    mintYUVRGB2 = FilterUtils.CreateCOMFilterFromPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(processFileName), "VisioForge_YUV2RGB.ax"), GetType(VisioForgeYUV2RGB).GUID, mibfYUVRGB2)

                    If mibfYUVRGB2 Is Nothing Then
                        mibfYUVRGB2 = New VisioForgeYUV2RGB
                    End If


                    xbar.AddFilter(mibfYUVRGB2, "YUV2RGB 2")

                    IPinSamplePreview = DsFindPin.ByDirection(mibfYUVRGB2, PinDirection.Input, 0)
                    usedYUV2RGB2 = True

                    ' On failure the converter is removed from xbar and its handle freed; no
                    ' exception is raised.
                    hr = xbar.Connect(IPinRENDER, IPinSamplePreview)
                    If (hr < 0) Then
                        If Not IPinSamplePreview Is Nothing Then
                            Marshal.ReleaseComObject(IPinSamplePreview)
                            IPinSamplePreview = Nothing
                        End If
                        IPinSamplePreview = Nothing
                        If Not mibfYUVRGB2 Is Nothing Then
                            FilterUtils.DisconnectPins(mibfYUVRGB2, mfgSource)

                            xbar.RemoveFilter(mibfYUVRGB2)
                            Marshal.ReleaseComObject(mibfYUVRGB2)
                            mibfYUVRGB2 = Nothing
                        End If
                        If mintYUVRGB2 <> IntPtr.Zero Then
                            FilterUtils.FreeCOMFilter(mintYUVRGB2)
                            mintYUVRGB2 = IntPtr.Zero
                        End If
                    End If

                    If Not IPinSamplePreview Is Nothing Then
                        Marshal.ReleaseComObject(IPinSamplePreview)
                    End If
                    IPinSamplePreview = Nothing

                    ' Only a surviving converter replaces the pin that feeds the next stage.
                    If Not mibfYUVRGB2 Is Nothing Then
                        If Not IPinRENDER Is Nothing Then
                            Marshal.ReleaseComObject(IPinRENDER)
                        End If
                        IPinRENDER = Nothing

                        IPinRENDER = DsFindPin.ByDirection(mibfYUVRGB2, PinDirection.Output, 0)
                    End If
                Catch ex As Exception
                    If Not mibfYUVRGB2 Is Nothing Then
                        FilterUtils.DisconnectPins(mibfYUVRGB2, mfgSource)

                        xbar.RemoveFilter(mibfYUVRGB2)
                        Marshal.ReleaseComObject(mibfYUVRGB2)
                        mibfYUVRGB2 = Nothing
                    End If
                    If mintYUVRGB2 <> IntPtr.Zero Then
                        FilterUtils.FreeCOMFilter(mintYUVRGB2)
                        mintYUVRGB2 = IntPtr.Zero
                    End If
                Finally
                    If usedYUV2RGB2 Then
                        If Not IPinSamplePreview Is Nothing Then
                            Marshal.ReleaseComObject(IPinSamplePreview)
                        End If
                        IPinSamplePreview = Nothing
                    End If
                End Try
            End If

            ' The preview grabber mirrors the source-graph grabber: RGB24, buffer callback,
            ' continuous buffering, and a transparent overlay bitmap. Any failure here aborts the
            ' preview chain.
            If mbolUsePreviewOverlayFilter Then
                Try
                    mibfPreviewOverlay = CType(New SampleGrabber, IBaseFilter)
                Catch ex As Exception
                    Throw New PriroDorException("Error creating preview overlay filter", ex, PriroDorException.ExceptionType.DirectShow)
                End Try
                xbar.AddFilter(mibfPreviewOverlay, "Preview Overlay")

                Dim mtOverlay As AMMediaType = New AMMediaType
                mtOverlay.majorType = DirectShowLib.MediaType.Video
                mtOverlay.subType = MediaSubType.RGB24
                hr = CType(mibfPreviewOverlay, ISampleGrabber).SetMediaType(mtOverlay)
                DsUtils.FreeAMMediaType(mtOverlay)
                mtOverlay = Nothing

                msamplePreviewSnapshot = New SampleGrabberCallback
                hr = CType(mibfPreviewOverlay, ISampleGrabber).SetCallback(msamplePreviewSnapshot, 1)


                IPinSamplePreview = DsFindPin.ByDirection(mibfPreviewOverlay, PinDirection.Input, 0)
                ' A failed connection throws, and the Catch destroys the preview chain.
                hr = xbar.Connect(IPinRENDER, IPinSamplePreview)
                If (hr < 0) Then
                    Throw New PriroDorException("Unable to connect video source to preview overlay filter", PriroDorException.ExceptionType.DirectShow)
                End If
                If Not IPinRENDER Is Nothing Then
                    Marshal.ReleaseComObject(IPinRENDER)
                End If
                IPinRENDER = Nothing
                If Not IPinSamplePreview Is Nothing Then
                    Marshal.ReleaseComObject(IPinSamplePreview)
                End If
                IPinSamplePreview = Nothing

                IPinRENDER = DsFindPin.ByDirection(mibfPreviewOverlay, PinDirection.Output, 0)

                hr = CType(mibfPreviewOverlay, ISampleGrabber).SetBufferSamples(True)
                hr = CType(mibfPreviewOverlay, ISampleGrabber).SetOneShot(False)

                ' The connected type sizes the preview overlay bitmap, which again uses the
                ' default 32bpp ARGB format.
                Dim mt As AMMediaType = New AMMediaType
                Try
                    CType(mibfPreviewOverlay, ISampleGrabber).GetConnectedMediaType(mt)
                    Dim vih As VideoInfoHeader = New VideoInfoHeader
                    Marshal.PtrToStructure(mt.formatPtr, vih)

                    Dim pixelFormat As PixelFormat = PixelFormat.Format24bppRgb
                    If (mt.subType = MediaSubType.RGB555) Then pixelFormat = PixelFormat.Format16bppRgb555
                    If (mt.subType = MediaSubType.ARGB32) Then pixelFormat = PixelFormat.Format32bppArgb

                    msamplePreviewSnapshot.OverlayImageFormat = pixelFormat
                    msamplePreviewSnapshot.OverlayImage = New Bitmap(vih.BmiHeader.Width, vih.BmiHeader.Height)

                    SyncLock (msamplePreviewSnapshot.OverlayImage)
                        Using g As Graphics = Graphics.FromImage(msamplePreviewSnapshot.OverlayImage)
                            g.Clear(Color.Transparent)
                        End Using
                    End SyncLock
                Catch ex As Exception
                    Throw ex
                Finally
                    If Not mt Is Nothing Then
                        DsUtils.FreeAMMediaType(mt)
                        mt = Nothing
                    End If
                End Try
            End If

            ' The renderer comes last and may receive automatically inserted converters.
            ' Rendering's VMR9 filter is set only after the connection succeeds.
            mvmrRenderer = New VideoMixingRenderer9
            xbar.AddFilter(CType(mvmrRenderer, IBaseFilter), "VMR9")
            IPinSamplePreview = DsFindPin.ByDirection(CType(mvmrRenderer, IBaseFilter), PinDirection.Input, 0)

            ' IPinRENDER is the output of the last filter added: the bridge source, a tee output,
            ' the converter or the preview grabber.
            hr = xbar.Connect(IPinRENDER, IPinSamplePreview)

            If (hr < 0) Then
                Throw New PriroDorException("Unable to connect video (sample or source) to video renderer", PriroDorException.ExceptionType.DirectShow)
            End If
            If Not IPinRENDER Is Nothing Then
                Marshal.ReleaseComObject(IPinRENDER)
            End If
            IPinRENDER = Nothing
            If Not IPinSamplePreview Is Nothing Then
                Marshal.ReleaseComObject(IPinSamplePreview)
            End If
            IPinSamplePreview = Nothing

            ' Rendering gets the renderer only once it is connected, so it never holds a renderer
            ' from a half-built chain.
            mobjRendering.VMRFilter = CType(mvmrRenderer, IBaseFilter)

            Return True
        Catch ex As System.Exception
            ' Removes any filters this call added before rethrowing.
            DestroyPreview()
            Throw
        Finally
            If Not IPinRENDER Is Nothing Then
                Marshal.ReleaseComObject(IPinRENDER)
            End If
            IPinRENDER = Nothing
            If Not IPinSamplePreview Is Nothing Then
                Marshal.ReleaseComObject(IPinSamplePreview)
            End If
            IPinSamplePreview = Nothing
        End Try
    End Function
    Private Sub DestroyPreview()
        Dim xbar As IGraphBuilder = Nothing

        ' StopPreview runs first. In the single-graph layout it stops the source graph, and with
        ' it anything else fed from that graph.
        StopPreview()

        If Not mfgPreview Is Nothing Then
            CType(mfgPreview, IMediaControl).Stop()
        End If

        ' The preview bridge is disconnected before the preview graph's filters are released.
        If (Not migmfVideoPreviewing Is Nothing) Then
            migmfVideoPreviewing.BridgeGraphs(Nothing, Nothing)
        End If

        If Not mobjRendering Is Nothing Then
            mobjRendering.VMRFilter = Nothing
        End If

        ' Picks the graph that holds the preview filters, so their pins can be disconnected in it.
        If (menuLiveMode = LiveMode.PreviewAndCapture) And (UsePreviewGraph) Then
            xbar = mfgPreview
        ElseIf ((menuLiveMode = LiveMode.PreviewOnly) Or (Not UsePreviewGraph)) Then
            xbar = mfgSource
        End If

        ' The renderer, preview grabber, converter and bridge source are each disconnected,
        ' released and cleared, as in the other teardown methods.
        If Not mvmrRenderer Is Nothing Then
            FilterUtils.DisconnectPins(CType(mvmrRenderer, IBaseFilter), xbar)

            Marshal.ReleaseComObject(CType(mvmrRenderer, IBaseFilter))
        End If
        mvmrRenderer = Nothing

        ' The grabber's callback is detached before release, and the callback object is disposed
        ' afterwards.
        If Not mibfPreviewOverlay Is Nothing Then
            CType(mibfPreviewOverlay, ISampleGrabber).SetCallback(Nothing, 1)
            FilterUtils.DisconnectPins(mibfPreviewOverlay, xbar)

            Marshal.ReleaseComObject(mibfPreviewOverlay)
        End If
        mibfPreviewOverlay = Nothing

        If Not msamplePreviewSnapshot Is Nothing Then
            msamplePreviewSnapshot.Dispose()
        End If
        msamplePreviewSnapshot = Nothing

        If Not mibfYUVRGB2 Is Nothing Then
            FilterUtils.DisconnectPins(mibfYUVRGB2, mfgSource)

            Marshal.ReleaseComObject(mibfYUVRGB2)
        End If
        mibfYUVRGB2 = Nothing

        If Not mibfVideoPreviewingSource Is Nothing Then
            FilterUtils.DisconnectPins(mibfVideoPreviewingSource, xbar)

            Marshal.ReleaseComObject(mibfVideoPreviewingSource)
        End If
        mibfVideoPreviewingSource = Nothing

        ' A ROT entry and graph of its own exist only in the two-graph layout; in the single-graph
        ' layout both stay Nothing here.
        If Not mrotPreview Is Nothing Then
            mrotPreview.Dispose()
        End If
        mrotPreview = Nothing

        If Not mfgPreview Is Nothing Then
            FilterUtils.DisconnectFilters(mfgPreview, True)

            Marshal.ReleaseComObject(mfgPreview)
        End If
        mfgPreview = Nothing

        ' The converter's module handle is freed after the converter itself has been released.
        If Not mintYUVRGB2 = IntPtr.Zero Then
            FilterUtils.FreeCOMFilter(mintYUVRGB2)
        End If
        mintYUVRGB2 = IntPtr.Zero
    End Sub

    ''' <summary>
    ''' Runs on its own thread and polls every 50 ms. It stops when the limit is exceeded, recording
    ''' stops, the capture graph disappears, the limit is turned off, no device remains, or the
    ''' abort flag is set. Paused time does not count. RecordingLimitReached is raised on this
    ''' worker thread and nothing is stopped here. An abort from ReleaseThread is caught so that the
    ''' thread simply ends.
    ''' </summary>
    Private Sub MaxRecordingThread()
        Dim lngCurrentPosition As Long
        Try
            Do
                ' Each exit condition is checked again on every pass, so changes made by other
                ' threads are seen within about 50 ms.
                If msngMaxRecordingTime <= 0 Then
                    Exit Do
                End If
                lngCurrentPosition = -1
                If mfgCapture Is Nothing Then
                    Exit Do
                End If
                If RecordingState = GraphState.Stopped Then
                    Exit Do
                End If
                If CurrentRecordingType <= 0 Then
                    Exit Do
                End If
                If mbolAbortThread Then
                    Exit Do
                End If

                ' Position is computed as in CurrentVideoFrame: live position minus delta while
                ' recording, frozen pause position minus delta while paused.
                If RecordingState = GraphState.Recording Then
                    If CType(mfgCapture, IMediaSeeking).GetCurrentPosition(lngCurrentPosition) < 0 Then
                        lngCurrentPosition = -1
                    Else
                        lngCurrentPosition -= mlngDeltaValue
                    End If
                ElseIf RecordingState = GraphState.Paused Then
                    lngCurrentPosition = mlngPauseValue - mlngDeltaValue
                Else
                    lngCurrentPosition = -1
                End If

                If lngCurrentPosition >= 0 Then
                    ' Seconds are converted to 100 ns units; a limit of 2.5 s gives 25,000,000.
                    ' Only positions above that value fire the event.
                    If lngCurrentPosition > msngMaxRecordingTime * 10000000 Then
                        ' Event handlers run on this worker thread, so UI code must marshal back
                        ' to its own thread. The loop ends after a single raise.
                        RaiseEvent RecordingLimitReached()
                        Exit Do
                    End If
                End If
                ' The 50 ms sleep sets how finely the limit is measured; the event may fire up to
                ' one interval late.
                Threading.Thread.Sleep(50)
            Loop
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the abort flag and calls Thread.Abort repeatedly, 1 ms apart, until the thread is no
    ''' longer alive or 100 attempts have been made. Both arguments are ByRef, so the caller's field
    ''' is set to Nothing and the flag stays True. Exceptions are ignored.
    ''' </summary>
    Private Sub ReleaseThread(ByRef thread As Threading.Thread, ByRef Abort As Boolean)
        Dim i As Integer = 0

        Try
            If Not thread Is Nothing Then
                ' A thread that has already ended skips the loop, and the abort flag is left
                ' unchanged.
                While thread.IsAlive
                    Abort = True
                    thread.Abort()
                    i += 1
                    If i >= 100 Then
                        Exit While
                    End If
                    Call Threading.Thread.Sleep(1)
                End While
            End If
            ' Clears the caller's reference even if the thread was still alive after the attempts.
            thread = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The managed pass stops the watcher, recording and preview, drops the codec references, and
    ''' disposes the devices and helper objects. The other pass runs DestroySource, which releases
    ''' the COM filters, bridges and graphs. Exceptions are swallowed so disposal always finishes.
    ''' </summary>
    Private Sub FreeResources(ByVal Managed As Boolean)
        Try
            ' The managed pass runs first, so by the time DestroySource runs, the devices and
            ' helpers are already Nothing.
            If Managed Then
                ReleaseThread(mthdMaxRecording, mbolAbortThread)

                StopRecording()
                StopPreview()

                mivcVideoCodec = Nothing
                miacAudioCodec = Nothing

                If Not mobjVideoDevice Is Nothing Then
                    mobjVideoDevice.Dispose()
                End If
                mobjVideoDevice = Nothing

                If Not mobjAudioDevice Is Nothing Then
                    mobjAudioDevice.Dispose()
                End If
                mobjAudioDevice = Nothing

                If Not mobjRendering Is Nothing Then
                    mobjRendering.Dispose()
                End If
                mobjRendering = Nothing

                If Not mobjOverlay Is Nothing Then
                    mobjOverlay.Dispose()
                End If
                mobjOverlay = Nothing
            Else
                ' Releases every graph, filter, bridge and module handle through the same teardown
                ' used when changing devices.
                DestroySource()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Walks the stream capabilities from last to first and applies the first one with a VIDEOINFO
    ''' format and the requested colour-space subtype, overriding its width, height, image size and
    ''' frame duration. A True result means a matching capability was found and SetFormat was
    ''' called; SetFormat's HRESULT does not affect the result. A null stream, an empty type, no
    ''' match, or any exception returns False.
    ''' </summary>
    Private Function SetMediaTypeToVideoStream(ByVal iStream As IAMStreamConfig, ByVal Type As MediaType, ByVal FrameRate As Single) As Boolean
        Dim mediaType As AMMediaType = Nothing
        Dim Found As Boolean = False
        Dim intCount As Integer = 0
        Dim intSize As Integer = 0
        Dim scc As IntPtr

        Try
            If iStream Is Nothing Then
                Return False
            End If

            If Type.IsEmpty Then
                Return False
            End If

            ' A frame rate of zero or less falls back to 29.97.
            If FrameRate <= 0 Then
                FrameRate = 29.97
            End If

            ' Returns the number of capabilities and the size of each capability structure. Only
            ' the count is used.
            iStream.GetNumberOfCapabilities(intCount, intSize)

            ' A buffer sized for VideoStreamConfigCaps is allocated for each capability and freed
            ' on every path through the loop.
            For i As Integer = intCount - 1 To 0 Step -1
                scc = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(VideoStreamConfigCaps)))

                If iStream.GetStreamCaps(i, mediaType, scc) >= 0 Then
                    ' The subtype must equal the GUID that PTCaptureDevice.ColorSpaceGUID gives
                    ' for the requested type; the capability's own size is ignored and
                    ' overwritten.
                    If (mediaType.formatType = FormatType.VideoInfo) And (mediaType.subType = PTCaptureDevice.ColorSpaceGUID(Type.MediaSubType)) Then
                        Dim vih As New VideoInfoHeader

                        Marshal.PtrToStructure(mediaType.formatPtr, vih)

                        vih.BmiHeader.Width = Type.Resolution.Width
                        vih.BmiHeader.Height = Type.Resolution.Height
                        ' Width is rounded up to a multiple of 4 pixels by adding 3 and masking
                        ' off the low two bits, then multiplied by height and bytes per pixel.
                        ' Example: 638×480 at 24 bits gives 640 × 480 × 3 = 921,600.
                        vih.BmiHeader.ImageSize = CInt(((Type.Resolution.Width + 3) And UInteger.Parse(CStr(Not UInteger.Parse("3")))) * Type.Resolution.Height * (vih.BmiHeader.BitCount / 8))

                        mediaType.sampleSize = vih.BmiHeader.ImageSize

                        ' Frame duration in 100 ns units is 10,000,000 ÷ frame rate. 25 fps gives
                        ' 400,000, and 29.97 gives 333,667 after rounding.
                        vih.AvgTimePerFrame = CLng(Double.Parse(CType(10000000, String)) / FrameRate)
                        Marshal.StructureToPtr(vih, mediaType.formatPtr, True)

                        vih = Nothing

                        ' The modified capability is written back as the stream's format before
                        ' the buffers are freed and the loop exits.
                        iStream.SetFormat(mediaType)
                        Found = True

                        Marshal.FreeCoTaskMem(scc)
                        scc = IntPtr.Zero

                        DsUtils.FreeAMMediaType(mediaType)
                        mediaType = Nothing

                        Exit For
                    End If
                End If

                ' Non-matching capabilities are freed here before the next index is tried.
                Marshal.FreeCoTaskMem(scc)
                scc = IntPtr.Zero

                DsUtils.FreeAMMediaType(mediaType)
                mediaType = Nothing
            Next

            ' False when no capability matched the requested subtype and format type.
            Return Found
        Catch ex As Exception
            Return False
        Finally
            If Not mediaType Is Nothing Then
                DsUtils.FreeAMMediaType(mediaType)
            End If
            mediaType = Nothing
        End Try
    End Function
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose, so repeated calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' With disposing True, the managed cleanup runs first, followed by the COM teardown.
        If Not Me.disposedValue Then
            If disposing Then
                FreeResources(True)
            End If

            FreeResources(False)
        End If
        ' Marked even when disposing is False, so the teardown never runs twice.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already done all the cleanup, so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
