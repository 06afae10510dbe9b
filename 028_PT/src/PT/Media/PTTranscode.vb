' Wraps a DirectShow filter graph that reads one media file and writes it re-encoded to another,
' and exposes this through a COM-visible class with a Complete event. Callers set SourcePath,
' DestinationPath and codec objects while the graph is idle, then call StartTranscode.
' StartTranscode builds the graph around the chosen video codec, forces a matching audio codec,
' connects source, encoders, muxer and writer, runs the graph and starts a polling thread. That
' thread watches graph state and stream position and raises Complete when the graph stops or
' stalls. CompleteTranscode and CancelTranscode stop the graph from outside and raise
' Complete(False) only if the thread has not already raised it. FreeResources and ReleaseThread do
' all teardown and are shared by the start path, both stop paths and Dispose.
Imports PT.Media
Imports DirectShowLib
Imports System.Threading
Imports System.Runtime.InteropServices

Namespace PT.Media
    ''' <summary>
    ''' The three GUID constants below are passed to ComClass, giving COM clients a fixed class,
    ''' interface and event-source identity. Changing any of them changes what COM clients bind to.
    ''' </summary>
    <ComClass(PTTranscode.ClassId, PTTranscode.InterfaceId, PTTranscode.EventsId)> _
    Public Class PTTranscode
        Implements IPTTranscode
        Implements IDisposable

        'these GUIDs provide the link between VB6 and .NET
        Public Const ClassId As String = "E17CA3CC-37E7-416C-867B-E9C8F697C8A1"
        Public Const InterfaceId As String = "4576C811-84C9-4557-A3FD-FCC99267A40D"
        Public Const EventsId As String = "A01E2842-A13C-44B6-8FE7-1A31748B38BF"

        ''' <summary>
        ''' ProgressThread raises this on its own worker thread, so handlers cannot assume they run
        ''' on the caller's or a UI thread. CompleteTranscode and CancelTranscode raise it with
        ''' False on the caller's thread. Success is True only from ProgressThread.
        ''' </summary>
        Event Complete(ByVal Success As Boolean) Implements IPTTranscode.Complete

#Disable Warning IDE1006 ' Naming Styles
        ''' <summary>
        ''' Chosen codecs. Each one carries, through ICodecInternal.BaseFilter, the DirectShow
        ''' filter that StartTranscode creates for it. StartTranscode may replace them: a missing
        ''' video codec becomes AVIVideo, and the audio codec is overwritten with the type that
        ''' matches the video codec.
        ''' </summary>
        Dim mivcVideoCodec As IVideoCodec = Nothing
        Dim miacAudioCodec As IAudioCodec = Nothing
        ''' <summary>
        ''' Paths are stored only while State is Idle. StartTranscode checks that the source exists
        ''' and deletes any file already at the destination.
        ''' </summary>
        Dim mstrSourcePath As String = ""
        Dim mstrDestinationPath As String = ""
        ''' <summary>
        ''' This becomes True once ProgressThread has raised Complete for the current run.
        ''' StartTranscode resets it and CompleteTranscode and CancelTranscode read it.
        ''' </summary>
        Dim mbolSentCompleted As Boolean = False

        'filter graph and other related variables
        Dim mfgTranscode As IGraphBuilder = Nothing
        ''' <summary>
        ''' Running object table registration of the graph. It is created right after the graph and
        ''' disposed just before the graph is released.
        ''' </summary>
        Dim mRot As DsROTEntry = Nothing
        ''' <summary>
        ''' Graph members. mifsSource is always the AsyncReader. mibfMuxer and mifsWriter can be the
        ''' same object as a codec's BaseFilter (AviDest for AVIVideo, WMAsfWriter for Windows
        ''' Media). The encoder and muxer fields stay Nothing for codecs whose filter combines those
        ''' roles.
        ''' </summary>
        Dim mifsSource As IFileSourceFilter = Nothing
        Dim mibfMuxer As IBaseFilter = Nothing
        Dim mifsWriter As IFileSinkFilter = Nothing
        Dim mibfVideoEncoder As IBaseFilter = Nothing
        Dim mibfAudioEncoder As IBaseFilter = Nothing

        ''' <summary>
        ''' Thread running ProgressThread. StartTranscode releases any previous one before it
        ''' assigns a new one, and the stop paths release it before teardown.
        ''' </summary>
        Dim mthdMaxRecording As Thread = Nothing
        ''' <summary>
        ''' Stop flag read by ProgressThread on every poll. ReleaseThread sets it, and
        ''' StartTranscode clears it just before a new thread starts, so the new thread does not
        ''' exit on its first check.
        ''' </summary>
        Dim mbolAbortThread As Boolean = False
#Enable Warning IDE1006 ' Naming Styles

        ''' <summary>
        ''' Does no work. The graph is only created by StartTranscode, so State reads Idle until
        ''' then.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Builds an array of new codec instances on every read, so an instance configured from one
        ''' call is not the same object as the one at that index in the next call's array.
        ''' </summary>
        Public Shared ReadOnly Property VideoCodecs As IVideoCodec()
            Get
                Dim lstCodecs As New List(Of IVideoCodec)
                lstCodecs.Add(New AVIVideo)
                lstCodecs.Add(New ThrivxVideo)
                lstCodecs.Add(New VitecMPEG1Video)
                lstCodecs.Add(New VitecMPEG2Video)
                lstCodecs.Add(New WindowsMediaVideo)
                lstCodecs.Add(New WebMVideo)
                lstCodecs.Add(New MJPEGVideo)
                lstCodecs.Add(New H264Video)
                Return lstCodecs.ToArray()
            End Get
        End Property
        ''' <summary>
        ''' New instances on every read, as with VideoCodecs. AACAudio is not listed; StartTranscode
        ''' assigns it itself whenever the video codec is H264Video.
        ''' </summary>
        Public Shared ReadOnly Property AudioCodecs As IAudioCodec()
            Get
                Dim lstCodecs As New List(Of IAudioCodec)
                lstCodecs.Add(New WavAudio)
                lstCodecs.Add(New MP3Audio)
                lstCodecs.Add(New ThrivxAudio)
                lstCodecs.Add(New VitecAudio)
                lstCodecs.Add(New WindowsMediaAudio)
                lstCodecs.Add(New VorbisAudio)
                Return lstCodecs.ToArray()
            End Get
        End Property

        ''' <summary>
        ''' The setter reads State, which can wait up to 1000 ms on the graph. While the graph is
        ''' running or paused, the new value is silently dropped. VideoCodec, DestinationPath and
        ''' SourcePath follow the same rule.
        ''' </summary>
        Public Property AudioCodec As IAudioCodec
            Get
                Return miacAudioCodec
            End Get
            Set(ByVal value As IAudioCodec)
                Select Case State
                    Case IPTTranscode.TranscodingState.Idle
                        miacAudioCodec = value
                    Case IPTTranscode.TranscodingState.Transcoding
                        'do nothing
                End Select
            End Set
        End Property
        Public Property VideoCodec As IVideoCodec
            Get
                Return mivcVideoCodec
            End Get
            Set(ByVal value As IVideoCodec)
                Select Case State
                    Case IPTTranscode.TranscodingState.Idle
                        mivcVideoCodec = value
                    Case IPTTranscode.TranscodingState.Transcoding
                        'do nothing
                End Select
            End Set
        End Property

        Public Property DestinationPath As String
            Get
                Return mstrDestinationPath
            End Get
            Set(ByVal value As String)
                Select Case State
                    Case IPTTranscode.TranscodingState.Idle
                        mstrDestinationPath = value
                    Case IPTTranscode.TranscodingState.Transcoding
                        'do nothing
                End Select
            End Set
        End Property
        Public Property SourcePath As String
            Get
                Return mstrSourcePath
            End Get
            Set(ByVal value As String)
                Select Case State
                    Case IPTTranscode.TranscodingState.Idle
                        mstrSourcePath = value
                    Case IPTTranscode.TranscodingState.Transcoding
                        'do nothing
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Maps the graph to two values. No graph means Idle. GetState waits up to 1000 ms, and a
        ''' negative HRESULT is treated as Idle. A positive success code, such as one for a state
        ''' still changing, still uses the reported state. Paused and Running both map to
        ''' Transcoding.
        ''' </summary>
        Public ReadOnly Property State As IPTTranscode.TranscodingState
            Get
                If mfgTranscode Is Nothing Then
                    Return IPTTranscode.TranscodingState.Idle
                Else
                    Dim fsFilterState As FilterState = FilterState.Running
                    Dim hr As Integer = DirectCast(mfgTranscode, IMediaControl).GetState(1000, fsFilterState)
                    If hr < 0 Then
                        Return IPTTranscode.TranscodingState.Idle
                    Else
                        Select Case fsFilterState
                            Case FilterState.Stopped
                                Return IPTTranscode.TranscodingState.Idle
                            Case Else
                                Return IPTTranscode.TranscodingState.Transcoding
                        End Select
                    End If
                End If
            End Get
        End Property


        ''' <summary>
        ''' Returns False when the graph is already idle, when StopWhenReady fails or when anything
        ''' throws. It returns True only after the thread is released and the graph is torn down.
        ''' </summary>
        Public Function CancelTranscode() As Boolean Implements IPTTranscode.CancelTranscode
            Try
                Select Case State
                    Case IPTTranscode.TranscodingState.Idle
                        Return False
                    Case IPTTranscode.TranscodingState.Transcoding
                        ' A failed StopWhenReady returns before anything is touched: the polling
                        ' thread keeps running and no Complete is raised from here.
                        If DirectCast(mfgTranscode, IMediaControl).StopWhenReady() < 0 Then Return False
                        Try
                            If Not (mifsWriter Is Nothing) Then
#Disable Warning IDE0069 ' Disposable fields should be disposed
                                ' The writer gets an empty name before teardown. Any exception is
                                ' swallowed, so the thread release and FreeResources still run.
                                mifsWriter.SetFileName("", Nothing)
#Enable Warning IDE0069 ' Disposable fields should be disposed
                            End If
                        Catch ex As Exception

                        End Try

                        ' The polling thread is aborted before the graph is freed, so it normally
                        ' stops before its fields are cleared. If the caller is that thread, as
                        ' when a Complete handler calls this method, ReleaseThread leaves it
                        ' running.
                        ReleaseThread(mthdMaxRecording, mbolAbortThread)

                        FreeResources(False)

                        ' Unless ProgressThread already raised it, this is raised on the caller's
                        ' thread after cleanup, so a handler already sees State as Idle and may start a new transcode.
                        If Not mbolSentCompleted Then RaiseEvent Complete(False)

                        Return True
                    Case Else
                        Return False
                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same teardown as CancelTranscode, but an already idle graph counts as success and
        ''' returns True. It returns False only when StopWhenReady fails or an exception escapes.
        ''' </summary>
        Public Function CompleteTranscode() As Boolean Implements IPTTranscode.CompleteTranscode
            Try
                Select Case State
                    Case IPTTranscode.TranscodingState.Idle
                        Return True
                    Case IPTTranscode.TranscodingState.Transcoding
                        If DirectCast(mfgTranscode, IMediaControl).StopWhenReady() < 0 Then Return False
                        Try
                            If Not (mifsWriter Is Nothing) Then
#Disable Warning IDE0069 ' Disposable fields should be disposed
                                mifsWriter.SetFileName("", Nothing)
#Enable Warning IDE0069 ' Disposable fields should be disposed
                            End If
                        Catch ex As Exception

                        End Try

                        ReleaseThread(mthdMaxRecording, mbolAbortThread)

                        FreeResources(False)

                        ' If ProgressThread had already seen the graph stop or stall, Complete was
                        ' raised then. Stopping a graph that was still advancing reports False.
                        If Not mbolSentCompleted Then RaiseEvent Complete(False)

                        Return True
                    Case Else
                        Return False
                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function

#Disable Warning IDE1006 ' Naming Styles
        ''' <summary>
        ''' Build the graph from the current paths and codecs and start it. Every failure, including
        ''' the PriroDorException thrown inside, is caught below, frees the graph and returns False,
        ''' so nothing is thrown to the caller.
        ''' </summary>
        Function StartTranscode() As Boolean Implements IPTTranscode.StartTranscode
#Enable Warning IDE1006 ' Naming Styles
            ' Helper decoder filters. They are added only as candidates for intelligent connect
            ' while the video encoder is wired. Any that stay unconnected are removed, and Finally
            ' releases these local references in every case.
            Dim ffdshowDecoder As IBaseFilter = Nothing
            Dim demux3gp As IBaseFilter = Nothing
            Dim ffdshowVideoDecoder As IBaseFilter = Nothing

            ' Working pins reused by every connection step. Each step releases them and sets them
            ' to Nothing, and Finally releases whatever an exception left behind.
            Dim pinSource As IPin = Nothing
            Dim pinConsumer As IPin = Nothing

            Try
                ' Tears down any previous graph first; for a running one this goes through
                ' CancelTranscode, which raises Complete(False) for the old run. The flag is reset
                ' only afterwards, so that old-run check still sees the old run's value.
                FreeResources(False)
                mbolSentCompleted = False

                ' Bad paths return False directly, without going through the Catch. An empty
                ' destination is rejected before anything is deleted.
                If String.IsNullOrEmpty(mstrSourcePath) Then Return False
                If Not IO.File.Exists(mstrSourcePath) Then Return False
                If String.IsNullOrEmpty(mstrDestinationPath) Then Return False
                ' If deleting the existing output throws, for example because the file is locked,
                ' the outer Catch returns False. The recheck covers a file that is still present
                ' after the call.
                If IO.File.Exists(mstrDestinationPath) Then IO.File.Delete(mstrDestinationPath)
                If IO.File.Exists(mstrDestinationPath) Then Return False

                ' The exception goes to the outer Catch, so a caller with neither codec set only
                ' sees False.
                If mivcVideoCodec Is Nothing And miacAudioCodec Is Nothing Then
                    Throw New PriroDorException("No video or audio codec selected", PriroDorException.ExceptionType.Codec)
                End If

                Try
                    ' IMediaControl and IMediaSeeking, used by State, the stop methods and
                    ' ProgressThread, are obtained later by casting this same COM object.
                    mfgTranscode = DirectCast(New FilterGraph, IGraphBuilder)
                    mRot = New DsROTEntry(mfgTranscode)
                Catch ex As Exception
                    Throw New PriroDorException("Error creating transcoding filter graph", ex, PriroDorException.ExceptionType.DirectShow)
                End Try

                mifsSource = DirectCast(New DirectShowLib.AsyncReader, DirectShowLib.IFileSourceFilter)
                ' The source filter is named after the source path. A failed AddFilter or Load
                ' tears down what was built and returns False without throwing.
                If mfgTranscode.AddFilter(mifsSource, mstrSourcePath) < 0 Then
                    FreeResources(False)
                    Return False
                End If

                If mifsSource.Load(mstrSourcePath, Nothing) < 0 Then
                    FreeResources(False)
                    Return False
                End If

                ' With only an audio codec chosen, the video codec defaults to AVIVideo, so the
                ' Select below always runs with a video codec.
                If mivcVideoCodec Is Nothing Then
                    mivcVideoCodec = New AVIVideo
                End If

                'Set the appropriate Muxer and settings to make sure the streams are not corrupted and crash other software
                Select Case mivcVideoCodec.GetType().Name
                    ' Dispatch compares type names, not types, so a subclass of one of these
                    ' codecs falls to Case Else and is rejected. For H264Video there is a separate
                    ' encoder and a muxer with CorrectTiming on, feeding a plain FileWriter.
                    Case GetType(H264Video).Name
                        Try
                            DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = New VisioForgeH264Encoder
                            mibfVideoEncoder = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                            mibfMuxer = New VisioForgeMuxer
                            DirectCast(mibfMuxer, IMuxerConfig).CorrectTiming = True
                            mifsWriter = New FileWriter
                        Catch ex As Exception
                            Throw New PriroDorException("Creating H.264 Encoder error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' AVIVideo creates no video encoder; the AviDest muxer is the codec's filter.
                    ' The source output therefore connects straight to the muxer, and
                    ' IGraphBuilder.Connect inserts whatever intermediate filters that needs.
                    Case GetType(AVIVideo).Name
                        DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = New AviDest
                        mibfMuxer = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                        mifsWriter = New FileWriter
                    ' MJPEGVideo uses the MJPEG encoder feeding a separate AviDest muxer and a
                    ' FileWriter.
                    Case GetType(MJPEGVideo).Name
                        Try
                            DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = New MJPEG
                            mibfVideoEncoder = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                            mibfMuxer = New AviDest
                            mifsWriter = New FileWriter
                        Catch ex As Exception
                            Throw New PriroDorException("Creating MJPEG error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    Case GetType(WebMVideo).Name
                        Try
                            'Don't use Google's encoder filter as it crashes on older systems
                            'to run on systems without SSE3 or higher instruction sets
                            DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = New WebMVideoEncoder
                            mibfVideoEncoder = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                            mibfMuxer = New WebMMuxer
                            mifsWriter = New FileWriter
                        Catch ex As Exception
                            Throw New PriroDorException("Creating WebM error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' ThrivxVideo uses its own encoder, muxer and a FileWriter, each created fresh
                    ' for this run.
                    Case GetType(ThrivxVideo).Name
                        Try
                            DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = New VideoEncoder3ivx
                            mibfVideoEncoder = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                            mibfMuxer = New Muxer3ivx
                            mifsWriter = New FileWriter
                        Catch ex As Exception
                            Throw New PriroDorException("Creating 3ivx error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' The two Vitec video codecs share one encoder class and VitecFileWriter. No
                    ' muxer is set here, but the VitecAudio case below adds VitecMuxer because a
                    ' video encoder now exists.
                    Case GetType(VitecMPEG1Video).Name, GetType(VitecMPEG2Video).Name
                        Try
                            'Mux/Source/fileWriter is implemented in the encoder used
                            DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = New VitecVideoEncoder
                            mibfVideoEncoder = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                            mifsWriter = New VitecFileWriter
                        Catch ex As Exception
                            Throw New PriroDorException("Creating Vitec error", ex, PriroDorException.ExceptionType.Codec)
                        End Try


                    ' For Windows Media, mibfVideoEncoder and mibfMuxer stay Nothing, so the graph
                    ' is later wired from the source straight to this writer in the no-muxer
                    ' branch.
                    Case GetType(WindowsMediaVideo).Name
                        ' Muxer, File writer, and Encoder are combined...
                        Try
                            DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = New WMAsfWriter
                            mifsWriter = DirectCast(DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter, IFileSinkFilter)
                        Catch ex As Exception
                            Throw New PriroDorException("Creating Windows Media error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' Every named case assigns the codec's BaseFilter and Case Else throws, so
                    ' after this Select the video codec has a filter or the start has already
                    ' failed.
                    Case Else
                        Throw New PriroDorException("Unknown Video Codec: " & mivcVideoCodec.GetType.Name, PriroDorException.ExceptionType.Codec)
                End Select

                ' Each video codec dictates its audio codec. An audio choice of any other type is
                ' replaced with a new instance of the matching type; for example, H264Video with
                ' WavAudio selected ends up with AACAudio.
                If Not (mivcVideoCodec Is Nothing) Then
                    Select Case mivcVideoCodec.GetType().Name
                        Case GetType(H264Video).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(AACAudio)) Then
                                Try
                                    miacAudioCodec = New AACAudio
                                Catch ex As Exception
                                    Throw New PriroDorException("Creating AAC error", ex, PriroDorException.ExceptionType.Codec)
                                End Try
                            End If
                        Case GetType(AVIVideo).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(WavAudio)) Then
                                miacAudioCodec = New WavAudio
                            End If
                        Case GetType(MJPEGVideo).Name
                            If miacAudioCodec Is Nothing OrElse Not miacAudioCodec.GetType.Equals(GetType(WavAudio)) Then
                                miacAudioCodec = New WavAudio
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
                If miacAudioCodec Is Nothing Then
                    miacAudioCodec = New WavAudio
                End If

                ' Second dispatch, this time by audio type name. Cases that need a muxer or writer
                ' create one only if the video case left that field Nothing, so the video case's
                ' choice wins where both apply.
                Select Case miacAudioCodec.GetType.Name
                    Case GetType(AACAudio).Name
                        Try
                            'use the visioforge aac encoder
                            'may need both muxer and file writer if not existing (or available)
                            DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New VisioForgeAACEncoder
                            mibfAudioEncoder = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                            If mibfMuxer Is Nothing Then
                                mibfMuxer = New VisioForgeMuxer
                                DirectCast(mibfMuxer, IMuxerConfig).CorrectTiming = True
                            End If
                            If mifsWriter Is Nothing Then
                                mifsWriter = New FileWriter
                            End If
                        Catch ex As Exception
                            Throw New PriroDorException("Creating AAC Encoder error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' WavAudio has no encoder filter. mibfAudioEncoder stays Nothing, and the
                    ' audio stream later goes straight into the AVI muxer. With MJPEG the existing
                    ' AviDest is shared; with another video codec the audio codec shares the video
                    ' codec's filter.
                    Case GetType(WavAudio).Name
                        If Not (mivcVideoCodec Is Nothing) Then
                            If TypeOf mivcVideoCodec Is MJPEGVideo Then
                                If Not (mibfMuxer Is Nothing) Then
                                    DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = mibfMuxer
                                Else
                                    DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New AviDest
                                    mibfMuxer = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                                End If
                                If mifsWriter Is Nothing Then
                                    mifsWriter = New FileWriter
                                End If
                            Else
                                DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                            End If
                        Else
                            DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New AviDest
                            mibfMuxer = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                            mifsWriter = New FileWriter
                        End If
                    ' Vorbis gets its own encoder, and a WebMMuxer and FileWriter only if the WebM
                    ' video case did not already create them.
                    Case GetType(VorbisAudio).Name
                        Try
                            'Don't use Google's Vorbis encoder filter as it crashes on older systems
                            'to run on systems without SSE3 or higher instruction sets
                            ' use the visioforge vorbis encoder
                            'may need both muxer and file writer if not existing (or available)
                            DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New VorbisEncoder
                            mibfAudioEncoder = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                            If mibfMuxer Is Nothing Then
                                mibfMuxer = New WebMMuxer
                            End If
                            If mifsWriter Is Nothing Then
                                mifsWriter = New FileWriter
                            End If
                        Catch ex As Exception
                            Throw New PriroDorException("Creating Vorbis audio error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' MP3 output uses no muxer: the LAME filter becomes the audio encoder and is
                    ' wired straight to a FileWriter. Combining MP3Audio with a video codec
                    ' throws.
                    Case GetType(MP3Audio).Name
                        If Not (mivcVideoCodec Is Nothing) Then
                            Throw New PriroDorException("MP3 audio and video encoding are incompatible", PriroDorException.ExceptionType.Codec)
                        Else
                            Try
                                DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New LAME
                                mibfAudioEncoder = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                                mifsWriter = New FileWriter
                            Catch ex As Exception
                                Throw New PriroDorException("Creating LAME error", ex, PriroDorException.ExceptionType.Codec)
                            End Try

                        End If
                    Case GetType(ThrivxAudio).Name
                        Try
                            DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New AudioEncoder3ivx
                            mibfAudioEncoder = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                            If mibfMuxer Is Nothing Then
                                mibfMuxer = New Muxer3ivx
                            End If
                            If mifsWriter Is Nothing Then
                                mifsWriter = New FileWriter
                            End If
                        Catch ex As Exception
                            Throw New PriroDorException("Creating 3ivx audio error", ex, PriroDorException.ExceptionType.Codec)
                        End Try
                    ' Vitec audio adds VitecMuxer only when no muxer exists and a video encoder
                    ' does. It creates VitecFileWriter only if the video case did not.
                    Case GetType(VitecAudio).Name
                        Try
                            DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New VitecAudioEncoder
                            mibfAudioEncoder = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                            If mibfMuxer Is Nothing And Not mibfVideoEncoder Is Nothing Then
                                mibfMuxer = New VitecMuxer
                            End If

                            If mifsWriter Is Nothing Then
                                mifsWriter = New VitecFileWriter
                            End If

                        Catch ex As Exception
                            Throw New PriroDorException("Creating Vitec audio error", ex, PriroDorException.ExceptionType.Codec)
                        End Try

                    ' Windows Media audio with video shares the WMAsfWriter already assigned to
                    ' the video codec, leaving the audio encoder field Nothing.
                    Case GetType(WindowsMediaAudio).Name
                        'Just reuse the video filter
                        If Not (mivcVideoCodec Is Nothing) Then
                            DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                        Else
                            Try
                                DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = New DirectShowLib.WMAsfWriter
                                mifsWriter = DirectCast(DirectCast(miacAudioCodec, ICodecInternal).BaseFilter, IFileSinkFilter)
                            Catch ex As Exception
                                Throw New PriroDorException("Creating Windows Media audio error", ex, PriroDorException.ExceptionType.Codec)
                            End Try
                        End If
                    Case Else
                        Throw New PriroDorException("Unknown Audio Codec: " & miacAudioCodec.GetType.Name, PriroDorException.ExceptionType.Codec)

                End Select


                'Find audio source
                pinSource = DsFindPin.ByDirection(mifsSource, PinDirection.Output, 0)

                'Connect Video Encoder if there is one
                If Not (mibfVideoEncoder Is Nothing) Then
                    ' The encoder is added under a fixed name, and its first input pin becomes the
                    ' connection target for the source output.
                    mfgTranscode.AddFilter(mibfVideoEncoder, "Video Encoder")
                    pinConsumer = DsFindPin.ByDirection(mibfVideoEncoder, PinDirection.Input, 0)


                    'Adding ffdshow for decoding as a precautionary measure
                    'MJPEG
                    'additionally AVI containing audio and video will only be split for AVI to Avi filter. 
                    Try
                        ' Each helper is optional. If it cannot be created or added, its reference
                        ' is released and the build continues without it.
                        ffdshowDecoder = New FFDShowRawVideoFilter
                        If mfgTranscode.AddFilter(ffdshowDecoder, "FFDShow Raw Video") < 0 Then
                            Marshal.ReleaseComObject(ffdshowDecoder)
                            ffdshowDecoder = Nothing
                        End If
                    Catch ex As Exception
                        If Not (ffdshowDecoder Is Nothing) Then Marshal.ReleaseComObject(ffdshowDecoder)
                        ffdshowDecoder = Nothing
                    End Try
                    'h264
                    'description appears to need a mp4 demuxer and ffdshow decoder to get config_data, extradata_data, extradata_type, extradata_size, mime_type 

                    Try
                        demux3gp = New GDCLMPEG4Demux
                        If mfgTranscode.AddFilter(demux3gp, "GDCL MP4 Demux") < 0 Then
                            Marshal.ReleaseComObject(demux3gp)
                            demux3gp = Nothing
                        End If
                    Catch ex As Exception
                        If Not (demux3gp Is Nothing) Then Marshal.ReleaseComObject(demux3gp)
                        demux3gp = Nothing
                    End Try


                    Try
                        ffdshowVideoDecoder = New FFDShowVideoDecoder
                        If mfgTranscode.AddFilter(ffdshowVideoDecoder, "FFDShow Video Decoder") < 0 Then
                            Marshal.ReleaseComObject(ffdshowVideoDecoder)
                            ffdshowVideoDecoder = Nothing
                        End If
                    Catch ex As Exception
                        If Not (ffdshowVideoDecoder Is Nothing) Then Marshal.ReleaseComObject(ffdshowVideoDecoder)
                        ffdshowVideoDecoder = Nothing
                    End Try


                    ' Connect may insert parsers and decoders, including the helpers just added,
                    ' between source and encoder. On failure the encoder is removed and released,
                    ' and the build continues from the source's own output instead of failing the
                    ' start.
                    If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                        If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                        pinConsumer = Nothing
                        mfgTranscode.RemoveFilter(mibfVideoEncoder)
                        Marshal.ReleaseComObject(mibfVideoEncoder)
                        mibfVideoEncoder = Nothing
                    End If
                    ' Both working pins are released here whatever the outcome, because the next
                    ' stages look up fresh pins.
                    If Not (pinSource Is Nothing) Then Marshal.ReleaseComObject(pinSource)
                    pinSource = Nothing
                    If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                    pinConsumer = Nothing

                    'remove unused filters
                    If Not (ffdshowDecoder Is Nothing) Then
                        ' Helpers left unconnected by intelligent connect are removed from the
                        ' graph and released, so only filters on the actual path stay in it.
                        If Not FilterUtils.FilterConnected(ffdshowDecoder) Then
                            mfgTranscode.RemoveFilter(ffdshowDecoder)
                            Marshal.ReleaseComObject(ffdshowDecoder)
                            ffdshowDecoder = Nothing
                        End If
                    End If

                    'remove unused filters
                    If Not (demux3gp Is Nothing) Then
                        If Not FilterUtils.FilterConnected(demux3gp) Then
                            mfgTranscode.RemoveFilter(demux3gp)
                            Marshal.ReleaseComObject(demux3gp)
                            demux3gp = Nothing
                        End If
                    End If


                    'remove unused filters
                    If Not (ffdshowVideoDecoder Is Nothing) Then
                        If Not FilterUtils.FilterConnected(ffdshowVideoDecoder) Then
                            mfgTranscode.RemoveFilter(ffdshowVideoDecoder)
                            Marshal.ReleaseComObject(ffdshowVideoDecoder)
                            ffdshowVideoDecoder = Nothing
                        End If
                    End If

                    ' Assigning BaseFilter to itself calls the codec's property setter again with
                    ' its filter now placed in a connected graph. The same pattern recurs after
                    ' each later wiring stage.
                    DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter

                    ' pinSource becomes the stream fed to the muxer: the encoder's output, or the
                    ' source's output when the encoder was dropped above.
                    If Not (mibfVideoEncoder Is Nothing) Then
                        'get the output pin of the encoder
                        pinSource = DsFindPin.ByDirection(mibfVideoEncoder, PinDirection.Output, 0)
                    Else
                        'This happens when a h.264 source is being simply copied (no transcode).
                        pinSource = DsFindPin.ByDirection(mifsSource, PinDirection.Output, 0)
                    End If
                End If

                'Connect Muxer if there is one
                If Not (mibfMuxer Is Nothing) Then
                    ' For AVIVideo there is no video encoder, so pinSource is still the source
                    ' filter's first output pin, and this connection must pull in the splitter and
                    ' decoder itself.
                    mfgTranscode.AddFilter(mibfMuxer, "Muxer")

                    If Not (mivcVideoCodec Is Nothing) Then DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                    If Not (miacAudioCodec Is Nothing) Then DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter

                    If Not (pinSource Is Nothing) Then
                        ' The muxer's video-typed input is preferred; a muxer without one gets its
                        ' first input pin. A failed connection here aborts the whole start.
                        pinConsumer = FilterUtils.FindPinByMediaType(mibfMuxer, PinDirection.Input, DirectShowLib.MediaType.Video, 0, False)
                        If pinConsumer Is Nothing Then
                            pinConsumer = DsFindPin.ByDirection(mibfMuxer, PinDirection.Input, 0)
                        End If

                        If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                            Throw New PriroDorException("Unable to connect muxer", PriroDorException.ExceptionType.DirectShow)
                        End If
                    End If

                    If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                    pinConsumer = Nothing

                    If Not (mivcVideoCodec Is Nothing) Then DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                    If Not (miacAudioCodec Is Nothing) Then DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter
                End If

                ' FilterUtils.BackwardSearchFiltersForMediaType is asked, from pinSource, for an
                ' audio output pin. A non-Nothing result replaces pinSource as the audio stream
                ' for the steps below; otherwise pinSource is left as it was.
                If Not (pinSource Is Nothing) Then
                    Dim pinPreviousSplit As IPin = FilterUtils.BackwardSearchFiltersForMediaType(pinSource, PinDirection.Output, DirectShowLib.MediaType.Audio, 0, False)
                    If Not pinPreviousSplit Is Nothing Then
                        Marshal.ReleaseComObject(pinSource)
                        pinSource = pinPreviousSplit
                    End If
                End If

                ' With an audio encoder, that pin goes to the encoder's first input. On failure
                ' the encoder is removed and released and pinSource is cleared, so the muxer-audio
                ' step below is skipped and no audio is wired.
                If Not (mibfAudioEncoder Is Nothing) Then

                    mfgTranscode.AddFilter(mibfAudioEncoder, "Audio Encoder")
                    pinConsumer = DsFindPin.ByDirection(mibfAudioEncoder, PinDirection.Input, 0)


                    If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                        If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                        pinConsumer = Nothing
                        mfgTranscode.RemoveFilter(mibfAudioEncoder)
                        Marshal.ReleaseComObject(mibfAudioEncoder)
                        mibfAudioEncoder = Nothing
                    End If
                    If Not (pinSource Is Nothing) Then Marshal.ReleaseComObject(pinSource)
                    pinSource = Nothing
                    If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                    pinConsumer = Nothing

                    DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter

                    ' Only a successfully connected encoder provides its first output as the next
                    ' pinSource.
                    If Not (mibfAudioEncoder Is Nothing) Then
                        pinSource = DsFindPin.ByDirection(mibfAudioEncoder, PinDirection.Output, 0)
                    End If
                End If

                'Connect audio and video encoders to a muxer if there is one
                If Not (mibfMuxer Is Nothing) And Not (pinSource Is Nothing) Then
                    pinConsumer = FilterUtils.FindPinByMediaType(mibfMuxer, PinDirection.Input, DirectShowLib.MediaType.Audio, 0, False)

                    If pinConsumer Is Nothing Then
                        pinConsumer = FilterUtils.FindPinByConnectionAndDirection(mibfMuxer, PinDirection.Input, False, 0)
                    End If

                    If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                        Throw New PriroDorException("Unable to connect muxer encoder", PriroDorException.ExceptionType.DirectShow)
                    End If

                    If Not (pinSource Is Nothing) Then Marshal.ReleaseComObject(pinSource)
                    pinSource = Nothing
                    If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                    pinConsumer = Nothing


                    If Not (mivcVideoCodec Is Nothing) Then DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                    If Not (miacAudioCodec Is Nothing) Then DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter

                End If

                If Not (pinSource Is Nothing) Then Marshal.ReleaseComObject(pinSource)
                pinSource = Nothing

                ' Adds the writer to the graph. For Windows Media this is the moment the combined
                ' WMAsfWriter first enters the graph, since no encoder or muxer stage added it.
                Dim hr As Integer = mfgTranscode.AddFilter(mifsWriter, "File Writer")

                ' WebM and H.264 writers get their file name before the muxer is connected to
                ' them, and get it again after wiring below.
                If Not (mivcVideoCodec Is Nothing) Then
                    If TypeOf mivcVideoCodec Is WebMVideo OrElse TypeOf mivcVideoCodec Is H264Video Then
                        If String.IsNullOrEmpty(mstrDestinationPath) Then
                            hr = mifsWriter.SetFileName("test.avi", Nothing) 'Prevent error
                        Else
                            hr = mifsWriter.SetFileName(mstrDestinationPath, Nothing) 'Prevent error
                        End If
                    End If
                End If

                Thread.Sleep(10)

                If Not (mivcVideoCodec Is Nothing) Then DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                If Not (miacAudioCodec Is Nothing) Then DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter

                'Connect the muxer to the filewriter
                If Not (mibfMuxer Is Nothing) Then
                    ' The muxer's first output goes to the writer's first input. A negative result
                    ' aborts the start.
                    pinSource = DsFindPin.ByDirection(mibfMuxer, PinDirection.Output, 0)
                    pinConsumer = DsFindPin.ByDirection(mifsWriter, PinDirection.Input, 0)

                    hr = mfgTranscode.Connect(pinSource, pinConsumer)

                    If hr < 0 Then
                        Throw New PriroDorException("Unable to connect muxer to file writer", PriroDorException.ExceptionType.DirectShow)
                    End If

                    If Not (pinSource Is Nothing) Then Marshal.ReleaseComObject(pinSource)
                    pinSource = Nothing
                    If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                    pinConsumer = Nothing

                Else
                    ' No muxer: the source and any encoder outputs are wired straight into the
                    ' writer's inputs. Each guarded step below runs only when its pin lookup
                    ' returns a pin, so the same code serves setups whose writer is also the
                    ' encoder, such as WMAsfWriter.
                    If Not (mifsSource Is Nothing) Then
                        pinSource = FilterUtils.FindPinByConnectionAndDirection(mifsSource, PinDirection.Output, False, 0)
                        If Not (pinSource Is Nothing) Then
                            pinConsumer = FilterUtils.FindPinByMediaType(mifsWriter, PinDirection.Input, DirectShowLib.MediaType.Video, 0, False)

                            If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                                Throw New PriroDorException("Unable to connect video encoding source to file writer", PriroDorException.ExceptionType.DirectShow)
                            End If
                        End If
                    End If

                    If Not (pinConsumer Is Nothing) Then
                        ' The helper is asked, from the writer's video input just connected, for
                        ' an audio output pin. If it returns one, that pin goes to the writer's
                        ' audio-typed input, so a combined writer receives both streams.
                        pinSource = FilterUtils.BackwardSearchFiltersForMediaType(pinConsumer, PinDirection.Output, DirectShowLib.MediaType.Audio, 0, False)
                        If Not (pinSource Is Nothing) Then
                            Marshal.ReleaseComObject(pinConsumer)
                            pinConsumer = Nothing

                            pinConsumer = FilterUtils.FindPinByMediaType(DirectCast(mifsWriter, IBaseFilter), PinDirection.Input, DirectShowLib.MediaType.Audio, 0, False)

                            If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                                Throw New PriroDorException("Unable to connect audio encoding source to file writer", PriroDorException.ExceptionType.DirectShow)
                            End If

                        End If
                    End If

                    If Not (pinSource Is Nothing) Then Marshal.ReleaseComObject(pinSource)
                    pinSource = Nothing
                    If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                    pinConsumer = Nothing

                    ' Any video or audio encoder output found by FindPinByConnectionAndDirection
                    ' is attached to the writer's first input pin. A failed connection aborts the
                    ' start.
                    If Not (mibfVideoEncoder Is Nothing) Then
                        pinSource = FilterUtils.FindPinByConnectionAndDirection(mibfVideoEncoder, PinDirection.Output, False, 0)
                        If Not (pinSource Is Nothing) Then
                            pinConsumer = DsFindPin.ByDirection(mifsWriter, PinDirection.Input, 0)

                            If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                                Throw New PriroDorException("Unable to connect video encoder to file writer", PriroDorException.ExceptionType.DirectShow)
                            End If
                        End If
                    End If

                    If Not (pinSource Is Nothing) Then Marshal.ReleaseComObject(pinSource)
                    pinSource = Nothing
                    If Not (pinConsumer Is Nothing) Then Marshal.ReleaseComObject(pinConsumer)
                    pinConsumer = Nothing

                    If Not (mibfAudioEncoder Is Nothing) Then
                        pinSource = FilterUtils.FindPinByConnectionAndDirection(mibfAudioEncoder, PinDirection.Output, False, 0)
                        If Not (pinSource Is Nothing) Then
                            pinConsumer = DsFindPin.ByDirection(mifsWriter, PinDirection.Input, 0)

                            If mfgTranscode.Connect(pinSource, pinConsumer) < 0 Then
                                Throw New PriroDorException("Unable to connect audio encoder to file writer", PriroDorException.ExceptionType.DirectShow)
                            End If
                        End If
                    End If
                End If

                ' Same BaseFilter self-assignment, skipped for the two Windows Media codecs, whose
                ' filter is the writer itself.
                If Not (mivcVideoCodec Is Nothing) AndAlso mivcVideoCodec.GetType.Name <> GetType(WindowsMediaVideo).Name Then DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter
                If Not (miacAudioCodec Is Nothing) AndAlso miacAudioCodec.GetType.Name <> GetType(WindowsMediaAudio).Name Then DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = DirectCast(miacAudioCodec, ICodecInternal).BaseFilter

                'Fix for google's video encoder not setting the file correctly
                If mivcVideoCodec Is Nothing OrElse Not (TypeOf mivcVideoCodec Is WebMVideo) OrElse Not String.IsNullOrEmpty(mstrDestinationPath) Then
                    ' The final name is set after all connections. It is skipped only for WebM
                    ' with an empty destination, and a failure here aborts the start.
                    If mifsWriter.SetFileName(mstrDestinationPath, Nothing) < 0 Then
                        Throw New PriroDorException("Unable to set the filename to the file writer", PriroDorException.ExceptionType.DirectShow)
                    End If
                End If

                ' Run must succeed before the polling thread exists. Any earlier thread is
                ' released first and the abort flag cleared, so only the new thread polls this
                ' graph.
                If DirectCast(mfgTranscode, IMediaControl).Run() < 0 Then
                    Throw New PriroDorException("Graph could not start transcoding", PriroDorException.ExceptionType.DirectShow)
                End If

                ReleaseThread(mthdMaxRecording, mbolAbortThread)

                mbolAbortThread = False
                mthdMaxRecording = New Thread(AddressOf ProgressThread)
                mthdMaxRecording.Start()

                Return True
            Catch ex As Exception
                ' Any failure tears down the partial graph. Codec replacements made above, such as
                ' a defaulted AVIVideo or a swapped audio codec, stay in the codec fields.
                FreeResources(False)
                Return False
            Finally
                ' Releases only this method's own references. Filters still in the graph stay
                ' alive through the graph's own reference, which AddFilter takes.
                If Not (ffdshowDecoder Is Nothing) Then
                    Marshal.ReleaseComObject(ffdshowDecoder)
                End If
                ffdshowDecoder = Nothing

                If Not (ffdshowVideoDecoder Is Nothing) Then
                    Marshal.ReleaseComObject(ffdshowVideoDecoder)
                End If
                ffdshowVideoDecoder = Nothing

                If Not (demux3gp Is Nothing) Then
                    Marshal.ReleaseComObject(demux3gp)
                End If
                demux3gp = Nothing

                If Not (pinSource Is Nothing) Then
                    Marshal.ReleaseComObject(pinSource)
                End If
                pinSource = Nothing

                If Not (pinConsumer Is Nothing) Then
                    Marshal.ReleaseComObject(pinConsumer)
                End If
                pinConsumer = Nothing

            End Try
        End Function

        ''' <summary>
        ''' Ends silently, without Complete, when the graph is gone or the abort flag is set.
        ''' Otherwise it polls about every 50 ms. It raises Complete when State reads Idle, or when
        ''' the IMediaSeeking position stays unchanged for more than 50 consecutive polls.
        ''' </summary>
        Private Sub ProgressThread()
            Try
                Dim lngPosition As Long
                ' lngCompare starts at -1, the same value used for a failed position query. A
                ' graph whose position can never be read therefore starts counting on the first
                ' poll and ends after 51 polls, roughly 2.55 s plus State waits, with
                ' Complete(False).
                Dim lngCompare As Long = -1
                Dim lngGrace As Long = 0

                While True

                    If mfgTranscode Is Nothing Then
                        Return
                    End If
                    If mbolAbortThread Then
                        Return
                    End If

                    ' A graph that reads Stopped, or whose state query fails, is taken as
                    ' finished. mbolSentCompleted is set before raising, so CompleteTranscode
                    ' and CancelTranscode do not raise it again.
                    Select Case State
                        Case IPTTranscode.TranscodingState.Idle
                            mbolSentCompleted = True
                            RaiseEvent Complete(True)
                            Return
                    End Select

                    lngPosition = -1
                    Dim hr As Integer = DirectCast(mfgTranscode, IMediaSeeking).GetCurrentPosition(lngPosition)

                    If hr < 0 Then
                        lngPosition = -1
                    End If

                    ' Example: readings 100, 200, 200, … The first 200 resets lngGrace to 0 and
                    ' stores 200. Each further 200 adds one, and the 51st of those makes lngGrace
                    ' 51, ending the run with Complete(True) because 200 > 0. A run stuck at
                    ' position 0 ends with Complete(False).
                    If lngPosition = lngCompare Then
                        lngGrace += 1
                    Else
                        lngGrace = 0
                        lngCompare = lngPosition
                    End If

                    'wait 2.5 seconds
                    If lngGrace > 50 Then
                        mbolSentCompleted = True
                        ' Success depends only on whether the stalled position is above zero. The
                        ' units are whatever time format IMediaSeeking currently reports.
                        RaiseEvent Complete((lngCompare > 0))
                        Return
                    End If

                    Thread.Sleep(50)
                End While
            Catch ex As ThreadAbortException
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Unless it is the calling thread, set the abort flag and call Thread.Abort repeatedly until the thread ends, giving up
        ''' after 100 tries about 1 ms apart. The ByRef reference is cleared even if the thread is
        ''' still alive, and errors are swallowed.
        ''' </summary>
        Private Sub ReleaseThread(ByRef thdRelease As Thread, ByRef Abort As Boolean)
            Try
                Dim i As Integer = 0
                If Not (thdRelease Is Nothing) Then
                    ' The CurrentThread test lets a Complete handler, which runs on the polling
                    ' thread, call the stop methods without aborting the thread it is running on.
                    While thdRelease.IsAlive AndAlso thdRelease IsNot Thread.CurrentThread
                        Abort = True
                        thdRelease.Abort()
                        i += 1
                        If i >= 100 Then
                            Exit While
                        End If
                        Thread.Sleep(1)
                    End While
                End If
                thdRelease = Nothing
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Managed=True only stops the polling thread and forgets both codecs. Managed=False stops
        ''' the graph, disconnects and releases every filter, the ROT entry and the graph, leaving
        ''' State at Idle. Each release is wrapped so that one failing filter does not stop the
        ''' rest.
        ''' </summary>
        Private Sub FreeResources(ByVal Managed As Boolean)
            ' When a graph is running, CancelTranscode calls FreeResources(False) itself, so these
            ' two methods re-enter each other. Every teardown step below tests its field for
            ' Nothing and so tolerates running after an inner call has already cleared it.
            CancelTranscode()

            If Managed Then
                ReleaseThread(mthdMaxRecording, mbolAbortThread)
                mivcVideoCodec = Nothing
                miacAudioCodec = Nothing
            Else
                If Not (mfgTranscode Is Nothing) Then
                    DirectCast(mfgTranscode, IMediaControl).StopWhenReady()
                End If

                ' Codec filters are handled before the field filters. Each codec's BaseFilter is
                ' then set to Nothing, so a later StartTranscode assigns fresh filters rather than
                ' reusing released ones.
                If Not (mivcVideoCodec Is Nothing) Then
                    If Not (DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter Is Nothing) Then
                        Try
                            FilterUtils.DisconnectPins(DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter, mfgTranscode)
                        Catch ex As Exception

                        End Try
                        Try
#Disable Warning IDE0068 ' Use recommended dispose pattern
                            Marshal.ReleaseComObject(DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter)
#Enable Warning IDE0068 ' Use recommended dispose pattern
                        Catch ex As Exception

                        End Try

                    End If
                    DirectCast(mivcVideoCodec, ICodecInternal).BaseFilter = Nothing
                End If

                If Not (miacAudioCodec Is Nothing) Then
                    If Not (DirectCast(miacAudioCodec, ICodecInternal).BaseFilter Is Nothing) Then
                        Try
                            FilterUtils.DisconnectPins(DirectCast(miacAudioCodec, ICodecInternal).BaseFilter, mfgTranscode)
                        Catch ex As Exception

                        End Try
                        Try
#Disable Warning IDE0068 ' Use recommended dispose pattern
                            Marshal.ReleaseComObject(DirectCast(miacAudioCodec, ICodecInternal).BaseFilter)
#Enable Warning IDE0068 ' Use recommended dispose pattern
                        Catch ex As Exception

                        End Try

                    End If
                    DirectCast(miacAudioCodec, ICodecInternal).BaseFilter = Nothing
                End If


                If Not (mibfVideoEncoder Is Nothing) Then
                    Try
                        FilterUtils.DisconnectPins(mibfVideoEncoder, mfgTranscode)
                    Catch ex As Exception

                    End Try
                    Try
#Disable Warning IDE0068 ' Use recommended dispose pattern
                        Marshal.ReleaseComObject(mibfVideoEncoder)
#Enable Warning IDE0068 ' Use recommended dispose pattern
                    Catch ex As Exception

                    End Try

                End If
                mibfVideoEncoder = Nothing

                If Not (mibfAudioEncoder Is Nothing) Then
                    Try
                        FilterUtils.DisconnectPins(mibfAudioEncoder, mfgTranscode)
                    Catch ex As Exception

                    End Try
                    Try
#Disable Warning IDE0068 ' Use recommended dispose pattern
                        Marshal.ReleaseComObject(mibfAudioEncoder)
#Enable Warning IDE0068 ' Use recommended dispose pattern
                    Catch ex As Exception

                    End Try

                End If
                mibfAudioEncoder = Nothing

                If Not (mibfMuxer Is Nothing) Then
                    Try
                        FilterUtils.DisconnectPins(mibfMuxer, mfgTranscode)
                    Catch ex As Exception

                    End Try
                    Try
#Disable Warning IDE0068 ' Use recommended dispose pattern
                        Marshal.ReleaseComObject(mibfMuxer)
#Enable Warning IDE0068 ' Use recommended dispose pattern
                    Catch ex As Exception

                    End Try

                End If
                mibfMuxer = Nothing

                If Not (mifsWriter Is Nothing) Then
                    Try
                        FilterUtils.DisconnectPins(mifsWriter, mfgTranscode)
                    Catch ex As Exception

                    End Try
                    Try
#Disable Warning IDE0069 ' Disposable fields should be disposed
                        ' The writer gets an empty name before its reference is released; any
                        ' failure is ignored so the source and graph are still released.
                        mifsWriter.SetFileName("", Nothing)
#Enable Warning IDE0069 ' Disposable fields should be disposed
                    Catch ex As Exception

                    End Try
                    Try
#Disable Warning IDE0068 ' Use recommended dispose pattern
                        Marshal.ReleaseComObject(mifsWriter)
#Enable Warning IDE0068 ' Use recommended dispose pattern
                    Catch ex As Exception

                    End Try

                End If
                mifsWriter = Nothing

                If Not (mifsSource Is Nothing) Then
                    Try
                        FilterUtils.DisconnectPins(mifsSource, mfgTranscode)
                    Catch ex As Exception

                    End Try
                    Try
#Disable Warning IDE0068 ' Use recommended dispose pattern
                        Marshal.ReleaseComObject(mifsSource)
#Enable Warning IDE0068 ' Use recommended dispose pattern
                    Catch ex As Exception

                    End Try

                End If
                mifsSource = Nothing

                ' Disposing DsROTEntry removes the graph's running object table registration
                ' before the graph itself is released.
                If Not (mRot Is Nothing) Then mRot.Dispose()
                mRot = Nothing

                ' Releasing the graph and setting the field to Nothing is what makes State report
                ' Idle. It also ends ProgressThread at its next check without a Complete event.
                If Not (mfgTranscode Is Nothing) Then
                    FilterUtils.DisconnectFilters(mfgTranscode, True)
                    Marshal.ReleaseComObject(mfgTranscode)
                End If
                mfgTranscode = Nothing

            End If


        End Sub


        ''' <summary>
        ''' Guards Dispose(Boolean) so that its teardown runs only once per instance.
        ''' </summary>
        Private disposedValue As Boolean        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' With disposing True, the managed pass drops the codec references first. The
            ' following unmanaged pass then skips the codec-filter block and releases only the
            ' field filters, ROT entry and graph.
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
        Public Sub Dispose() Implements IDisposable.Dispose, IPTTranscode.Dispose
            ' Reached both as IDisposable.Dispose and through IPTTranscode.Dispose, so COM clients
            ' can free the graph and the polling thread explicitly.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
End Namespace
