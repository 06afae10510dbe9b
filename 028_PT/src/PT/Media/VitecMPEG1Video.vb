' Holds a video bitrate and writes it into an attached DirectShow encoder filter through
' IDirectEnc. Both the Bitrate setter and the BaseFilter setter call SetEncoderSettings, so the
' bitrate is applied when a filter is attached and again on each change; with no filter the value
' is only stored. SetEncoderSettings reads the encoder's current settings, changes a few fields
' and writes them back. Frame rate and the codec indexes only hold their constructor values.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
<ComClass(VitecMPEG1Video.ClassId, VitecMPEG1Video.InterfaceId, VitecMPEG1Video.EventsId)> _
Public Class VitecMPEG1Video
    Implements IVideoCodec, ICodecInternal
#Region "COM GUIDs"
    Public Const ClassId As String = "765ca0f5-77da-4eda-914c-62ee1a9a965c"
    Public Const InterfaceId As String = "3e80f35f-3cec-45e8-bda3-46fd7570e81b"
    Public Const EventsId As String = "35dffc39-bbe3-435b-b39f-c34f5b7ac3e9"
#End Region
#Region "Implementation"
    ''' <summary>
    ''' Uses the same units as BitrateMinimum and BitrateMaximum (300 to 3000), with 1150 as the
    ''' starting value.
    ''' </summary>
    Private mintVideoBitrate As Integer = 1150
    Private mibf As IBaseFilter = Nothing
    Friend Property BaseFilter() As IBaseFilter Implements ICodecInternal.BaseFilter
        Get
            Return mibf
        End Get
        Set(ByVal value As IBaseFilter)
            mibf = value
            SetEncoderSettings()
        End Set
    End Property
    Public Sub New()
        FrameRate = 29.97
        CurrentCodecIndex = -1
        CurrentCodecFormatIndex = -1
    End Sub
#End Region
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
#Region "IVideoCodec Implementation"
    ReadOnly Property Format() As VideoFormat Implements IVideoCodec.Format
        Get
            Return VideoFormat.VitecMPEG1
        End Get
    End Property
    ''' <summary>
    ''' 1150
    ''' </summary>
    Public Property Bitrate() As Integer Implements IVideoCodec.Bitrate
        Get
            Return mintVideoBitrate
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is stored and sent to the encoder; the 300 and 3000 limits are reported
            ' but not applied here.
            mintVideoBitrate = value

            SetEncoderSettings()
        End Set
    End Property
    ''' <summary>
    ''' 3000
    ''' </summary>
    Public ReadOnly Property BitrateMaximum() As Integer Implements IVideoCodec.BitrateMaximum
        Get
            Return 3000
        End Get
    End Property
    ''' <summary>
    ''' 300
    ''' </summary>
    Public ReadOnly Property BitrateMinimum() As Integer Implements IVideoCodec.BitrateMinimum
        Get
            Return 300
        End Get
    End Property
    ''' <summary>
    ''' An error anywhere, including a filter that does not expose IDirectEnc, is caught and ends
    ''' the update, and any steps that already ran stay in effect.
    ''' </summary>
    Private Sub SetEncoderSettings()
        Try
            If Not BaseFilter Is Nothing Then
                Dim IEnc As IDirectEnc = BaseFilter

                IEnc.LoadVideoEncoderPropertiesFromRegistry()
                IEnc.InputTypeDefined()

                Dim bolQuality As Boolean = False
                Dim bolCustom As Boolean = False
                Dim bolOutOfBox As Boolean = False
                Dim bolUseHSyncFrequency As Boolean = False
                Dim bolIsNominal As Boolean = False
                Dim intMaxCodecHeight As UInteger = 0
                Dim intMaxKeyFrameSpacing As UInteger = 0
                Dim intQuality As UInteger = 0
                Dim sngFrameRate As Single = 0
                Dim sngHSyncFrequency As Single = 0

                ' The zeroed locals are handed to the get call to be filled, so the put below
                ' writes back the encoder's own height, key-frame spacing and quality; the HSync
                ' frequency and frame rate read here are not passed to the put.
                IEnc.get_EncoderSetting(bolQuality, intMaxCodecHeight, intMaxKeyFrameSpacing, sngHSyncFrequency, sngFrameRate, intQuality,
                                        bolCustom, bolOutOfBox, bolUseHSyncFrequency, bolIsNominal)

                ' All five flags are cleared whatever the encoder reported, so each call leaves
                ' them False.
                bolQuality = False
                bolCustom = False
                bolOutOfBox = False
                bolUseHSyncFrequency = False
                bolIsNominal = False

                IEnc.put_EncoderSetting(bolQuality, intMaxCodecHeight, intMaxKeyFrameSpacing, intQuality, bolCustom, bolOutOfBox, bolUseHSyncFrequency, bolIsNominal)

                Dim wWidth As Integer = 0
                Dim wHeight As Integer
                Dim BFrames As Integer = 0
                Dim dwDecomp As UInteger = 0
                Dim intBitRate As Integer = 0
                Dim intKeyFrames As Integer = 0
                Dim QMin As Integer = 0
                Dim QMax As Integer = 0
                Dim wCustom As Integer = 0
                Dim Image As [Boolean] = False

                ' This follows the same read-modify-write pattern: width, height, B-frames, key
                ' frames, the Q limits and the custom value pass through unchanged from the get,
                ' while the Image flag read here is not written back.
                IEnc.get_VideoSetting(wWidth, wHeight, Image, BFrames, bolIsNominal, dwDecomp, intBitRate, intKeyFrames, QMin, QMax, wCustom)

                ' Only two fields change here: dwDecomp is forced to 0 and the bitrate becomes the
                ' stored value, e.g. 1150 after construction.
                dwDecomp = 0
                intBitRate = mintVideoBitrate

                IEnc.put_VideoSetting(wWidth, wHeight, BFrames, dwDecomp, intBitRate, intKeyFrames, QMin, QMax, wCustom)
                IEnc.SaveVideoEncoderPropertiesToRegistry()

                IEnc = Nothing
            End If
        Catch Ex As Exception

        End Try
    End Sub
#End Region
#Region "Obsoleted"
    <Obsolete()> Private Property FrameRate() As Single Implements IVideoCodec.FrameRate
    <Obsolete()> Private ReadOnly Property Codecs() As ICodec.Codec() Implements IVideoCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property
    <Obsolete()> Private Property CurrentCodecIndex() As Integer Implements ICodec.CurrentCodecIndex
    <Obsolete()> Private Property CurrentCodecFormatIndex() As Integer Implements ICodec.CurrentCodecFormatIndex
#End Region
End Class
End Namespace
