' Holds AAC audio encoding settings and pushes them into a DirectShow encoder filter once one is
' attached. Assigning BaseFilter or changing Bitrate both call SetEncoderSettings. That method
' reads the filter's current config through IAACEncoder, forces raw MPEG-4 low-profile output and
' writes the bitrate back. With no filter attached, the bitrate is only stored. ShowDialog shows
' the attached filter's property page, or else loads a temporary encoder from a filter file in the
' program's folder, shows its page and releases it.
Imports DirectShowLib
Imports PT.Media.FilterUtils

Namespace PT.Media
''' <summary>
'''  Represents AAC audio settings.
''' </summary>
<ComClass(AACAudio.ClassId, AACAudio.InterfaceId, AACAudio.EventsId)>
Public Class AACAudio
    Implements IAudioCodec, ICodecInternal

#Region "COM GUIDs"
    Public Const ClassId As String = "BB11D81A-4E9A-46C8-8A9A-55E28B8B25D4"
    Public Const InterfaceId As String = "9B7CD402-FF0A-45CD-AF06-00C463274EF4"
    Public Const EventsId As String = "D47C536F-4C77-47C0-A5AD-0EB150D0928E"
#End Region

    ''' <summary>
    ''' Backing field for BaseFilter. It stays Nothing until the owner assigns a filter, and
    ''' SetEncoderSettings does nothing while it is Nothing.
    ''' </summary>
    Private mibf As IBaseFilter = Nothing

    ''' <summary>
    ''' Default bitrate. The Bitrate setter only pushes settings when the value changes, so
    ''' assigning this same value again triggers nothing.
    ''' </summary>
    Private mAudioBitrate As IAudioCodec.AudioBitrate = IAudioCodec.AudioBitrate.OneNintyTwo

    ''' <summary>
    ''' Gets or sets the instance of DirectShow filter.
    ''' </summary>
    Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter
        Get
            Return mibf
        End Get
        Set(ByVal value As IBaseFilter)
            mibf = value
            ' Pushing settings here means a bitrate chosen before the filter existed is applied as
            ' soon as the filter is attached.
            SetEncoderSettings()
        End Set
    End Property

    ''' <summary>
    ''' Creates new instance of codec and sets the default format.
    ''' </summary>
    Public Sub New()
        ' These properties are private obsolete stubs, so these fixed values are what
        ' IAudioCodecToString writes out for this codec.
        CurrentCodecIndex = 0
        CurrentCodecFormatIndex = 0
        Frequency = IAudioCodec.AudioFrequency.FortyFour
        Mode = IAudioCodec.AudioMode.Stereo
    End Sub

    Public Sub ShowDialog() Implements ICodec.ShowDialog
        Dim pBaseFilter As IBaseFilter = Nothing
        Dim pnativeAAC As IntPtr = IntPtr.Zero
        Try
            ' An attached filter is shown as is and stays owned by the caller; nothing is released
            ' on this path.
            If (Not BaseFilter Is Nothing) Then
                Call ShowPropertyPage(BaseFilter)
                Return
            End If

            ' The first loaded module's path locates the folder the filter file is loaded from.
            Dim processFileName As String = Process.GetCurrentProcess.Modules(0).FileName

            ' Loads the encoder class by its COM GUID and returns a native handle. Below, that
            ' handle is freed only after the COM object built from it has been released.
            pnativeAAC = CreateCOMFilterFromPath(IO.Path.Combine(IO.Path.GetDirectoryName(processFileName), "VisioForge_MP4_Filters.ax"), GetType(VisioForgeAACEncoder).GUID, pBaseFilter)

            If pBaseFilter Is Nothing Then
                ' Falls back to creating the COM class directly when loading from the file gave no
                ' filter.
                pBaseFilter = CType(New VisioForgeAACEncoder(), IBaseFilter)
            End If

            Call FilterUtils.ShowPropertyPage(pBaseFilter)

            Marshal.ReleaseComObject(pBaseFilter)
            pBaseFilter = Nothing

            FilterUtils.FreeCOMFilter(pnativeAAC)
            pnativeAAC = IntPtr.Zero
        Catch ex As Exception
        Finally
            ' Cleanup for the failure path. The normal path has already released and cleared both
            ' variables, so nothing is released twice.
            If Not pBaseFilter Is Nothing Then
                Marshal.ReleaseComObject(pBaseFilter)
            End If

            pBaseFilter = Nothing

            If pnativeAAC <> IntPtr.Zero Then
                FilterUtils.FreeCOMFilter(pnativeAAC)
                pnativeAAC = IntPtr.Zero
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Gets the audio file format.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Format As AudioFormat Implements IAudioCodec.Format
        Get
            Return AudioFormat.AAC
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets bitrate value.
    ''' </summary>
    Public Overloads Property Bitrate As IAudioCodec.AudioBitrate Implements IAudioCodec.Bitrate
        Set(ByVal value As IAudioCodec.AudioBitrate)
            If mAudioBitrate <> value Then
                mAudioBitrate = value
                SetEncoderSettings()
            End If
        End Set
        Get
            Return mAudioBitrate
        End Get
    End Property

    Private Sub SetEncoderSettings()
        Try

            If Me.BaseFilter Is Nothing Then
                Return
            End If

            ' If the filter does not expose IAACEncoder, this cast throws. The catch below
            ' swallows it, so the caller's setter still returns normally.
            Dim aacConfig As IAACEncoder = CType(Me.BaseFilter, IAACEncoder)

            Dim cfg As AACConfig = New AACConfig
            ' Starting from the filter's current config keeps every field not set here at the
            ' filter's own value.
            aacConfig.GetConfig(cfg)
            cfg.output_type = audio_output_type.RAW
            cfg.object_type = audio_object_type.LOW
            cfg.version = audio_version.MPEG4
            ' Enum values are taken as kilobits per second, so a defined value of 96 gives 96000.
            ' A number outside the enum falls back to 192000.
            If [Enum].IsDefined(Me.mAudioBitrate.GetType(), Me.mAudioBitrate) Then
                cfg.bitrate = CInt(Me.mAudioBitrate * 1000)
            Else
                cfg.bitrate = 192000
            End If

            aacConfig.SetConfig(cfg)
            aacConfig = Nothing
        Catch ex As Exception
        End Try
    End Sub

    <Obsolete>
    Private ReadOnly Property Codecs As ICodec.Codec() Implements IAudioCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property

    <Obsolete>
    Private Property CurrentCodecIndex As Integer Implements ICodec.CurrentCodecIndex

    <Obsolete>
    Private Property CurrentCodecFormatIndex As Integer Implements ICodec.CurrentCodecFormatIndex

    <Obsolete>
    Private Property Frequency As IAudioCodec.AudioFrequency Implements IAudioCodec.Frequency

    <Obsolete>
    Private Property Mode As IAudioCodec.AudioMode Implements IAudioCodec.Mode

End Class
End Namespace
