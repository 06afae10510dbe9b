' Stand-ins for GMFBridge (GMFBridge.dll) and the VisioForge MP4 H.264 encoder and muxer. Their
' interfaces (IGMFBridgeController, IH264Encoder, IMuxerConfig) are declared by PT.Media itself, so
' this file is compiled into PT.Media (see 028_PT/src/App.vbproj); the work is done by the filters
' of stubs/DirectShowFilters.
Imports DirectShowLib
Imports DirectShowLib.Engine
Imports PT.Media

Namespace DirectShowFilters
    ''' <summary>Joins a sink filter in one graph to a source filter in another while bridged.</summary>
    Friend Class GMFBridge
        Implements IGMFBridgeController
        Private ReadOnly mstreams As New List(Of Boolean)
        Private mdblOffset As Double = 0

        Public Sub AddStream(bVideo As Short, AllowedTypes As IGMFBridgeController.eFormatType, bDiscardUnconnected As Short) Implements IGMFBridgeController.AddStream
            mstreams.Add(bVideo <> 0)
        End Sub
        Public Function InsertSinkFilter(pGraph As Object) As Object Implements IGMFBridgeController.InsertSinkFilter
            Dim sink As New BridgeSink(mstreams.Count = 0 OrElse mstreams(0))
            DirectCast(pGraph, IFilterGraph).AddFilter(sink, "GMFBridge Sink")
            Return sink
        End Function
        Public Function InsertSourceFilter(pUnkSourceGraphSinkFilter As Object, pRenderGraph As Object) As Object Implements IGMFBridgeController.InsertSourceFilter
            Dim src As New BridgeSource(DirectCast(pUnkSourceGraphSinkFilter, BridgeSink))
            DirectCast(pRenderGraph, IFilterGraph).AddFilter(src, "GMFBridge Source")
            Return src
        End Function
        Public Function CreateSourceGraph(strFile As String, pGraph As Object) As Object Implements IGMFBridgeController.CreateSourceGraph
            Dim g = DirectCast(pGraph, IGraphBuilder)
            Dim f As IBaseFilter = Nothing
            If g.AddSourceFilter(strFile, strFile, f) < 0 Then Return Nothing
            Dim sink = InsertSinkFilter(pGraph)
            g.Connect(DsFindPin.ByDirection(f, PinDirection.Output, 0), DsFindPin.ByDirection(DirectCast(sink, IBaseFilter), PinDirection.Input, 0))
            Return sink
        End Function
        Public Function CreateRenderGraph(pSourceGraphSinkFilter As Object, pRenderGraph As Object) As Object Implements IGMFBridgeController.CreateRenderGraph
            Dim src = InsertSourceFilter(pSourceGraphSinkFilter, pRenderGraph)
            DirectCast(pRenderGraph, IGraphBuilder).Render(DsFindPin.ByDirection(DirectCast(src, IBaseFilter), PinDirection.Output, 0))
            Return src
        End Function
        Public Sub BridgeGraphs(pSourceGraphSinkFilter As Object, pRenderGraphSourceFilter As Object) Implements IGMFBridgeController.BridgeGraphs
            For Each s In mSinks
                s.Target = Nothing
            Next
            mSinks.Clear()
            Dim sink = TryCast(pSourceGraphSinkFilter, BridgeSink)
            If sink IsNot Nothing Then
                sink.Target = TryCast(pRenderGraphSourceFilter, BridgeSource)
                mSinks.Add(sink)
            End If
        End Sub
        Private ReadOnly mSinks As New List(Of BridgeSink)
        ''' <summary>
        ''' Empty body here, so the window never receives the message, whereas GMFBridge posts the
        ''' given message to that window to signal its events.
        ''' </summary>
        Public Sub SetNotify(hwnd As IntPtr, msg As Integer) Implements IGMFBridgeController.SetNotify
        End Sub
        Public Sub SetBufferMinimum(nMillisecs As Integer) Implements IGMFBridgeController.SetBufferMinimum
        End Sub
        Public Function GetSegmentTime() As Double Implements IGMFBridgeController.GetSegmentTime
            Return 0
        End Function
        Public Sub NoMoreSegments() Implements IGMFBridgeController.NoMoreSegments
        End Sub
        Public Function GetSegmentOffset() As Double Implements IGMFBridgeController.GetSegmentOffset
            Return mdblOffset
        End Function
    End Class

    ''' <summary>VisioForge H.264 encoder, encoding with ffmpeg's libx264.</summary>
    Friend Class VisioForgeH264Encoder
        Inherits EncoderFilter
        Implements IH264Encoder
        Private mRate As rate_control, mMb As mb_encoding, mGop, mAuto As Boolean, mProfile As profile_idc, mLevel As level_idc
        Private mUsage As target_usage, mTiming As time_type, mIdr, mP As Integer
        Public Sub New()
            MyBase.New("VisioForge H264 Encoder", True, "libx264", "-pix_fmt", "yuv420p")
            Bitrate = 5000000
        End Sub
        Public Sub get_Bitrate(ByRef plValue As Integer) Implements IH264Encoder.get_Bitrate
            plValue = Bitrate \ 1000
        End Sub
        ''' <summary>Kbps, as the codec class passes it.</summary>
        Public Sub put_Bitrate(lValue As Integer) Implements IH264Encoder.put_Bitrate
            Bitrate = lValue * 1000
        End Sub
        Public Sub get_RateControl(ByRef pValue As rate_control) Implements IH264Encoder.get_RateControl
            pValue = mRate
        End Sub
        Public Sub put_RateControl(pValue As rate_control) Implements IH264Encoder.put_RateControl
            mRate = pValue
        End Sub
        Public Sub get_MbEncoding(ByRef pValue As mb_encoding) Implements IH264Encoder.get_MbEncoding
            pValue = mMb
        End Sub
        Public Sub put_MbEncoding(pValue As mb_encoding) Implements IH264Encoder.put_MbEncoding
            mMb = pValue
        End Sub
        Public Sub get_GOP(ByRef pValue As Boolean) Implements IH264Encoder.get_GOP
            pValue = mGop
        End Sub
        Public Sub put_GOP(pValue As Boolean) Implements IH264Encoder.put_GOP
            mGop = pValue
        End Sub
        Public Sub get_AutoBitrate(ByRef pValue As Boolean) Implements IH264Encoder.get_AutoBitrate
            pValue = mAuto
        End Sub
        Public Sub put_AutoBitrate(pValue As Boolean) Implements IH264Encoder.put_AutoBitrate
            mAuto = pValue
        End Sub
        Public Sub get_Profile(ByRef pValue As profile_idc) Implements IH264Encoder.get_Profile
            pValue = mProfile
        End Sub
        Public Sub put_Profile(pValue As profile_idc) Implements IH264Encoder.put_Profile
            mProfile = pValue
        End Sub
        Public Sub get_Level(ByRef pValue As level_idc) Implements IH264Encoder.get_Level
            pValue = mLevel
        End Sub
        Public Sub put_Level(pValue As level_idc) Implements IH264Encoder.put_Level
            mLevel = pValue
        End Sub
        Public Sub get_Usage(ByRef pValue As target_usage) Implements IH264Encoder.get_Usage
            pValue = mUsage
        End Sub
        Public Sub put_Usage(pValue As target_usage) Implements IH264Encoder.put_Usage
            mUsage = pValue
        End Sub
        Public Sub get_SequentalTiming(ByRef pValue As time_type) Implements IH264Encoder.get_SequentalTiming
            pValue = mTiming
        End Sub
        Public Sub put_SequentalTiming(pValue As time_type) Implements IH264Encoder.put_SequentalTiming
            mTiming = pValue
        End Sub
        Public Sub get_SliceIntervals(ByRef piIDR As Integer, ByRef piP As Integer) Implements IH264Encoder.get_SliceIntervals
            piIDR = mIdr : piP = mP
        End Sub
        Public Sub put_SliceIntervals(piIDR As Integer, piP As Integer) Implements IH264Encoder.put_SliceIntervals
            mIdr = piIDR : mP = piP
        End Sub
        Public Overrides Function CodecArguments() As String()
            Dim a As New List(Of String)(MyBase.CodecArguments())
            If mProfile = profile_idc.PROFILE_BASELINE Then a.AddRange({"-profile:v", "baseline"})
            If mProfile = profile_idc.PROFILE_MAIN Then a.AddRange({"-profile:v", "main"})
            If mProfile = profile_idc.PROFILE_HIGH Then a.AddRange({"-profile:v", "high"})
            If mLevel > 0 Then a.AddRange({"-level", (CInt(mLevel) / 10.0).ToString(Globalization.CultureInfo.InvariantCulture)})
            Return a.ToArray
        End Function
    End Class

    ''' <summary>VisioForge MP4 multiplexer.</summary>
    Friend Class VisioForgeMuxer
        Inherits MuxerFilter
        Implements IMuxerConfig
        Private mSingle As Boolean
        Public Sub New()
            MyBase.New("VisioForge MP4 Muxer", "mp4")
        End Sub
        Public Sub get_SingleThread(ByRef pValue As Boolean) Implements IMuxerConfig.get_SingleThread
            pValue = mSingle
        End Sub
        Public Sub put_SingleThread(pValue As Boolean) Implements IMuxerConfig.put_SingleThread
            mSingle = pValue
        End Sub
        Public Property CorrectTiming As Boolean Implements IMuxerConfig.CorrectTiming
    End Class
End Namespace
