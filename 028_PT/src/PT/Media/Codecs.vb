' Describes three encoders (MJPEG and H.264 video, MP3 audio) as COM-visible classes that
' implement the shared codec interfaces plus ICodecInternal, whose BaseFilter property carries the
' DirectShow filter the graph uses. Once BaseFilter is set, ShowDialog opens that filter's
' property page; otherwise the video classes create a temporary filter just for the dialog and
' release it. The H.264 and MP3 classes push their settings each time BaseFilter or a setting
' changes, so values chosen before a filter exists take effect when it is attached. Interface
' members a class does not back with real values are private, marked Obsolete, and return zero or
' Nothing.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
#Region "Video codecs (definitions)"
    ''' <summary>
    ''' MJPEG video codec info.
    ''' </summary>
    <ComClass(MJPEGVideo.ClassId, MJPEGVideo.InterfaceId, MJPEGVideo.EventsId)>
    Public Class MJPEGVideo
        Implements IVideoCodec
        Implements ICodecInternal

        ' These GUIDs uniquely identify the .NET class.
        Public Const ClassId As String = "a09b7b22-2a40-4a58-8b0b-6b23e43c1139"
        Public Const InterfaceId As String = "c32c4559-dccc-4401-b03f-3c4b0f085f11"
        Public Const EventsId As String = "da8abd4b-a05d-4b66-aaaa-fb15632aff6d"

#Region "Declarations"
        Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter
#End Region

        ''' <summary>
        ''' Assigning through the ICodec cast reaches the private interface implementations; both
        ''' video classes start the two indexes at -1.
        ''' </summary>
        Public Sub New()
            ' default settings
            FrameRate = 0
            Bitrate = 0
            DirectCast(Me, ICodec).CurrentCodecIndex = -1
            DirectCast(Me, ICodec).CurrentCodecFormatIndex = -1
        End Sub

#Region "ShowDialog"
        Public Sub ShowDialog() Implements ICodec.ShowDialog
            Dim filter As IBaseFilter = Nothing

            Try
                ' An attached filter is shown directly so edits apply to the live encoder; Exit
                ' Sub still runs the Finally block, which finds filter still Nothing and releases
                ' nothing.
                If BaseFilter IsNot Nothing Then
                    Call FilterUtils.ShowPropertyPage(BaseFilter)
                    Exit Sub
                End If

                ' With no attached filter a temporary MJPEG filter is created only to host the
                ' property page; it is released right after and set to Nothing so the Finally
                ' block does not release it a second time.
                filter = New MJPEG
                Call FilterUtils.ShowPropertyPage(filter)
                Marshal.ReleaseComObject(filter)
                filter = Nothing
            Catch ex As Exception
            Finally
                'Clean up.
                If filter IsNot Nothing Then Call Marshal.ReleaseComObject(filter)
                filter = Nothing
            End Try
        End Sub
#End Region

#Region "IVideoCodec"
        Public ReadOnly Property Format As VideoFormat Implements IVideoCodec.Format
            Get
                Return VideoFormat.MJPEG
            End Get
        End Property

        <Obsolete> Private Property FrameRate As Single Implements IVideoCodec.FrameRate

        <Obsolete> Private Property Bitrate As Integer Implements IVideoCodec.Bitrate

        <Obsolete> Private ReadOnly Property BitrateMaximum As Integer Implements IVideoCodec.BitrateMaximum
            Get
                Return 0
            End Get
        End Property

        <Obsolete> Private ReadOnly Property BitrateMinimum As Integer Implements IVideoCodec.BitrateMinimum
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing, so code reading Codecs through IVideoCodec must handle a missing array.
        ''' </summary>
        <Obsolete> Private ReadOnly Property Codecs As ICodec.Codec() Implements IVideoCodec.Codecs
            Get
                Return Nothing
            End Get
        End Property

        <Obsolete> Private Property CurrentCodecIndex As Integer Implements ICodec.CurrentCodecIndex

        <Obsolete> Private Property CurrentCodecFormatIndex As Integer Implements ICodec.CurrentCodecFormatIndex
#End Region
    End Class

    ''' <summary>
    ''' H264 video codec info.
    ''' </summary>
    <ComClass(H264Video.ClassId, H264Video.InterfaceId, H264Video.EventsId)>
    Public Class H264Video
        Implements IVideoCodec
        Implements ICodecInternal

        ' These GUIDs uniquely identify the .NET class.
        Public Const ClassId As String = "D72A28CE-1C31-4684-84DB-E045263F8320"
        Public Const InterfaceId As String = "1395529E-D0BE-47D7-8669-0963D92A20B9"
        Public Const EventsId As String = "3C4BB416-D020-4F75-A671-0317F334C597"

#Region "Declarations"
        Private mibf As IBaseFilter = Nothing
        ''' <summary>
        ''' The setter stores the filter first and then applies the current bitrate and encoder
        ''' options to it, so a bitrate chosen before the filter exists is not lost.
        ''' </summary>
        Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter
            Get
                Return mibf
            End Get
            Set(value As IBaseFilter)
                mibf = value
                SetEncoderSettings()
            End Set
        End Property

        ''' <summary>
        ''' Bitrate in kbps; the starting value 1150 lies inside the 300 to 10000 range the Bitrate
        ''' setter enforces, though it never passes through that clamp.
        ''' </summary>
        Private mintVideoBitrate As Integer = 1150
#End Region

        Public Sub New()
            ' default settings
            FrameRate = 0
            DirectCast(Me, ICodec).CurrentCodecIndex = -1
            DirectCast(Me, ICodec).CurrentCodecFormatIndex = -1
        End Sub

#Region "ShowDialog"
        Public Sub ShowDialog() Implements ICodec.ShowDialog
            Dim filter As IBaseFilter = Nothing
            Dim ptr As IntPtr = IntPtr.Zero

            Try
                If BaseFilter IsNot Nothing Then
                    Call FilterUtils.ShowPropertyPage(BaseFilter)
                    Exit Sub
                End If

                'Create H264Encoder and show extended propertypages
                Dim processFileName As String = Diagnostics.Process.GetCurrentProcess().Modules(0).FileName
                ' Tries to load the encoder from the filter file in the directory of the process's
                ' main module; ptr is later freed with FreeCOMFilter, after the filter object
                ' itself has been released, in both the normal path and Finally.
                ptr = FilterUtils.CreateCOMFilterFromPath(IO.Path.Combine(IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeH264Encoder).GUID, filter)

                ' if already registered as COM library
                If filter Is Nothing Then
                    ' Falls back to ordinary COM creation when loading from the file yields no
                    ' filter, which depends on the encoder class being registered.
                    filter = New VisioForgeH264Encoder
                End If

                Call FilterUtils.ShowPropertyPage(filter)
                Marshal.ReleaseComObject(filter)
                filter = Nothing
                FilterUtils.FreeCOMFilter(ptr)
                ptr = IntPtr.Zero
            Catch ex As Exception
            Finally
                'Clean up.
                If filter IsNot Nothing Then Call Marshal.ReleaseComObject(filter)
                filter = Nothing

                ' ptr is reset to IntPtr.Zero after the normal free, so this only frees it when an
                ' exception interrupted the try block.
                If ptr <> IntPtr.Zero Then FilterUtils.FreeCOMFilter(ptr)
                ptr = IntPtr.Zero
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Bitrate in kbps
        ''' </summary>
        Public Property Bitrate As Integer Implements IVideoCodec.Bitrate
            Get
                Return mintVideoBitrate
            End Get
            Set(value As Integer)
                ' Out-of-range values are clamped rather than rejected: 200 becomes 300 and 12000
                ' becomes 10000.
                If value < BitrateMinimum Then value = BitrateMinimum
                If value > BitrateMaximum Then value = BitrateMaximum

                mintVideoBitrate = value
                ' Pushes the new rate to the attached encoder at once; with no filter attached it
                ' is kept in mintVideoBitrate until BaseFilter is set.
                SetEncoderSettings()
            End Set
        End Property

        Public ReadOnly Property BitrateMaximum As Integer Implements IVideoCodec.BitrateMaximum
            Get
                Return 10000
            End Get
        End Property

        Public ReadOnly Property BitrateMinimum As Integer Implements IVideoCodec.BitrateMinimum
            Get
                Return 300
            End Get
        End Property

        Public ReadOnly Property Format As VideoFormat Implements IVideoCodec.Format
            Get
                Return VideoFormat.H264
            End Get
        End Property

        Private Sub SetEncoderSettings()
            Try
                If mibf Is Nothing Then Exit Sub

                Dim piv As IH264Encoder
                ' CType on a COM object queries for IH264Encoder; a filter lacking that interface
                ' throws here, before any put_ call, and the catch leaves the filter untouched.
                piv = CType(mibf, IH264Encoder)

                ' Auto bitrate is disabled and rate control set to CBR alongside the explicit
                ' bitrate; usage, timing, level 3.1, Main profile and the GOP flag are fixed
                ' values with no matching property.
                piv.put_AutoBitrate(False)
                piv.put_Bitrate(mintVideoBitrate)
                piv.put_RateControl(rate_control.CBR)
                piv.put_Usage(target_usage.USAGE_BALANCED)
                piv.put_SequentalTiming(time_type.TIME_DEFAULT)
                piv.put_Level(level_idc.LEVEL_3_1)
                piv.put_Profile(profile_idc.PROFILE_MAIN)
                piv.put_GOP(False)

                piv = Nothing
            Catch ex As Exception
            End Try
        End Sub

#Region "IVideoCodec"
        <Obsolete> Private Property FrameRate As Single Implements IVideoCodec.FrameRate

        <Obsolete> Private ReadOnly Property Codecs As ICodec.Codec() Implements IVideoCodec.Codecs
            Get
                Return Nothing
            End Get
        End Property

        <Obsolete> Private Property CurrentCodecIndex As Integer Implements ICodec.CurrentCodecIndex

        <Obsolete> Private Property CurrentCodecFormatIndex As Integer Implements ICodec.CurrentCodecFormatIndex
#End Region
    End Class
#End Region

#Region "Audio codecs (definitions)"
    ''' <summary>
    ''' Lame MP3 Encoder codec info.
    ''' </summary>
    <ComClass(MP3Audio.ClassId, MP3Audio.InterfaceId, MP3Audio.EventsId)>
    Public Class MP3Audio
        Implements IAudioCodec
        Implements ICodecInternal

        ' These GUIDs uniquely identify the .NET class.
        Public Const ClassId As String = "2f20d999-f990-4b0d-9394-ef828c8eb217"
        Public Const InterfaceId As String = "a71fc570-f277-4d3a-90b0-c734e318b79e"
        Public Const EventsId As String = "760ea7c9-7f30-4b70-bba7-58ccba3415fa"

#Region "Declarations"
        ''' <summary>
        ''' All MP3 settings are written as registry values under this current-user key rather than
        ''' through a filter interface.
        ''' </summary>
        Private Const mcstrLAMERegistry As String = "HKEY_CURRENT_USER\Software\GNU\LAME MPEG Layer III Audio Encoder Filter"

        ''' <summary>
        ''' Defaults used until a setter runs; the constructor writes nothing, so the registry keeps
        ''' its earlier values until BaseFilter or a setting is assigned.
        ''' </summary>
        Private mabrBitrate As IAudioCodec.AudioBitrate = IAudioCodec.AudioBitrate.OneNintyTwo
        Private mafqFrequency As IAudioCodec.AudioFrequency = IAudioCodec.AudioFrequency.TwentyTwo
        Private mmodMode As IAudioCodec.AudioMode = IAudioCodec.AudioMode.Stereo

        Private mibf As IBaseFilter = Nothing
        Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter
            Get
                Return mibf
            End Get
            Set(value As IBaseFilter)
                mibf = value
                SetEncoderSettings()
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Unlike the video classes, both codec indexes start at 0.
        ''' </summary>
        Public Sub New()
            ' default settings
            DirectCast(Me, ICodec).CurrentCodecIndex = 0
            DirectCast(Me, ICodec).CurrentCodecFormatIndex = 0
        End Sub

#Region "ShowDialog"
        Public Sub ShowDialog() Implements ICodec.ShowDialog
            Try
                ' Only an attached filter can be shown; with BaseFilter Nothing the call does
                ' nothing.
                If BaseFilter IsNot Nothing Then
                    Call FilterUtils.ShowPropertyPage(BaseFilter)
                End If
            Catch ex As Exception
            End Try
        End Sub
#End Region

        Public Property Bitrate As IAudioCodec.AudioBitrate Implements IAudioCodec.Bitrate
            Get
                Return mabrBitrate
            End Get
            Set(value As IAudioCodec.AudioBitrate)
                ' Each setter rewrites every registry value, not only the one that changed.
                mabrBitrate = value
                SetEncoderSettings()
            End Set
        End Property

        Public ReadOnly Property Format As AudioFormat Implements IAudioCodec.Format
            Get
                Return AudioFormat.MP3
            End Get
        End Property

        Public Property Frequency As IAudioCodec.AudioFrequency Implements IAudioCodec.Frequency
            Get
                Return mafqFrequency
            End Get
            Set(value As IAudioCodec.AudioFrequency)
                mafqFrequency = value
                SetEncoderSettings()
            End Set
        End Property

        Public Property Mode As IAudioCodec.AudioMode Implements IAudioCodec.Mode
            Get
                Return mmodMode
            End Get
            Set(value As IAudioCodec.AudioMode)
                mmodMode = value
                SetEncoderSettings()
            End Set
        End Property

        ''' <summary>
        ''' Runs whether or not a filter is attached, and any registry failure is ignored, so a
        ''' partial write can leave some values from the previous state.
        ''' </summary>
        Private Sub SetEncoderSettings()
            Try
                ' Enum members are written as their integer values, so AudioBitrate and
                ' AudioFrequency members must carry the numbers expected under these entries.
                Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "Bitrate", CInt(mabrBitrate))
                Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "Variable", 0)
                Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "CRC", 0)
                Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "Force Mono", 0)
                Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "Set Duration", 1)

                ' Mono maps to 3 and every other AudioMode to 0, so a newly added mode falls into
                ' the 0 branch.
                If mmodMode = IAudioCodec.AudioMode.Mono Then
                    Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "Stereo Mode", 3)
                Else
                    Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "Stereo Mode", 0)
                End If

                Microsoft.Win32.Registry.SetValue(mcstrLAMERegistry, "Sample Rate", CInt(mafqFrequency))
            Catch ex As Exception
            End Try
        End Sub

#Region "IAudioCodec"
        ''' <summary>
        ''' Returns Nothing, so callers reading Codecs through IAudioCodec get no array.
        ''' </summary>
        <Obsolete> Private ReadOnly Property Codecs As ICodec.Codec() Implements IAudioCodec.Codecs
            Get
                Return Nothing
            End Get
        End Property

        <Obsolete> Private Property CurrentCodecIndex As Integer Implements ICodec.CurrentCodecIndex

        <Obsolete> Private Property CurrentCodecFormatIndex As Integer Implements ICodec.CurrentCodecFormatIndex
#End Region
    End Class
#End Region
End Namespace
