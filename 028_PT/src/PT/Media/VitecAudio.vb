' Keeps audio encoder settings (bitrate, sample frequency and channel mode) and writes them into
' an attached DirectShow filter through IAudioDecoderProperties. Every setter, BaseFilter
' included, stores its value and then calls SetEncoderSettings. Settings made before a filter is
' attached are therefore applied when it arrives, and later changes are applied at once. Without a
' filter the values are only stored and ShowDialog does nothing.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
<ComClass(VitecAudio.ClassId, VitecAudio.InterfaceId, VitecAudio.EventsId)> _
Public Class VitecAudio
    Implements IAudioCodec, ICodecInternal
#Region "COM GUIDs"
    Public Const ClassId As String = "eda24857-ff0f-4541-aff2-573c5f8f4b49"
    Public Const InterfaceId As String = "d756ee9e-031b-4317-8f80-c746833fae40"
    Public Const EventsId As String = "eddc4f49-bd7e-4b49-9207-dd5658f09cbe"
#End Region
#Region "Implementation"
    ''' <summary>
    ''' These defaults reach the first filter attached unless a setter changes them first.
    ''' </summary>
    Private mabrBitrate As IAudioCodec.AudioBitrate = IAudioCodec.AudioBitrate.OneNintyTwo
    Private mafqFrequency As IAudioCodec.AudioFrequency = IAudioCodec.AudioFrequency.TwentyTwo
    Private mmodMode As IAudioCodec.AudioMode = IAudioCodec.AudioMode.Stereo
    Private mibf As IBaseFilter = Nothing
    Friend Property BaseFilter() As IBaseFilter Implements ICodecInternal.BaseFilter
        Get
            Return mibf
        End Get
        Set(ByVal value As IBaseFilter)
            mibf = value
            ' Assigning Nothing is allowed; SetEncoderSettings then returns without doing
            ' anything.
            SetEncoderSettings()
        End Set
    End Property
#End Region
    Public Sub New()
        CurrentCodecIndex = 0
        CurrentCodecFormatIndex = 0
    End Sub
#Region "ICodec Implementation"
    Public Sub ShowDialog() Implements ICodec.ShowDialog
        Try
            If Not BaseFilter Is Nothing Then
                FilterUtils.ShowPropertyPage(BaseFilter)
            End If
        Catch Ex As Exception

        End Try
    End Sub
#End Region
#Region "IAudioCodec Implementation"
    Public Property Bitrate() As IAudioCodec.AudioBitrate Implements IAudioCodec.Bitrate
        Get
            Return mabrBitrate
        End Get
        Set(ByVal value As IAudioCodec.AudioBitrate)
            mabrBitrate = value

            SetEncoderSettings()
        End Set
    End Property
    ReadOnly Property Format() As AudioFormat Implements IAudioCodec.Format
        Get
            Return AudioFormat.VitecAudio
        End Get
    End Property
    Public Property Frequency() As IAudioCodec.AudioFrequency Implements IAudioCodec.Frequency
        Get
            Return mafqFrequency
        End Get
        Set(ByVal value As IAudioCodec.AudioFrequency)
            mafqFrequency = value

            SetEncoderSettings()
        End Set
    End Property
    Public Property Mode() As IAudioCodec.AudioMode Implements IAudioCodec.Mode
        Get
            Return mmodMode
        End Get
        Set(ByVal value As IAudioCodec.AudioMode)
            mmodMode = value

            SetEncoderSettings()
        End Set
    End Property
    ''' <summary>
    ''' Each call rewrites all three settings, not just the one that changed. The filter is cast to
    ''' IAudioDecoderProperties; if it does not expose that interface or any write fails, the
    ''' exception is swallowed and the remaining steps are skipped.
    ''' </summary>
    Private Sub SetEncoderSettings()
        Try
            If Not BaseFilter Is Nothing Then
                Dim IAudio As IAudioDecoderProperties = BaseFilter

                ' The load call comes before the writes and the save call after them, so the saved
                ' properties carry the values written here; VCDFlag and MPEGLayer are forced to
                ' False and 2 on every call.
                IAudio.LoadAudioEncoderPropertiesFromRegistry()
                IAudio.VCDFlag = False
                IAudio.MPEGLayer = 2
                IAudio.SampleRate = mafqFrequency
                IAudio.Bitrate = mabrBitrate
                ' The mode enum value n becomes 2 raised to n, so 0 gives 1, 1 gives 2 and 2 gives
                ' 4.
                IAudio.ChannelMode = Math.Pow(2, mmodMode)
                IAudio.SaveAudioEncoderPropertiesToRegistry()

                IAudio = Nothing
            End If
        Catch Ex As Exception

        End Try
    End Sub
#End Region
#Region "Obsoleted"
    <Obsolete()> Private ReadOnly Property Codecs() As ICodec.Codec() Implements IAudioCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property
    <Obsolete()> Private Property CurrentCodecIndex() As Integer Implements ICodec.CurrentCodecIndex
    <Obsolete()> Private Property CurrentCodecFormatIndex() As Integer Implements ICodec.CurrentCodecFormatIndex
#End Region
End Class
End Namespace
