' Wraps a DirectShow MPEG-2 encoder filter as a video codec for PT.Media. The bitrate is the one
' setting it actively pushes into the filter. The value lives in mintVideoBitrate and reaches the
' filter only through SetEncoderSettings. That method runs both when Bitrate is set and when
' BaseFilter is assigned, so the two can happen in either order. SetEncoderSettings loads the
' filter's stored properties, overrides a few fields, writes them back and saves them to the
' registry. The Obsolete private members exist only to satisfy the interfaces.
Imports System.Runtime.InteropServices

Imports DirectShowLib

Namespace PT.Media
<ComClass(VitecMPEG2Video.ClassId, VitecMPEG2Video.InterfaceId, VitecMPEG2Video.EventsId)> _
Public Class VitecMPEG2Video
    Implements IVideoCodec, ICodecInternal

    ''' <summary>
    ''' Does nothing unless a filter is attached, and any exception from the property page is caught
    ''' and discarded.
    ''' </summary>
    Public Sub ShowDialog()
        Try
            If Me.BaseFilter IsNot Nothing Then
                FilterUtils.ShowPropertyPage(Me.BaseFilter)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Explicit ICodec implementation that forwards to the public method, so both entry points
    ''' behave the same.
    ''' </summary>
    Private Sub ICodec_ShowDialog() Implements ICodec.ShowDialog
        Me.ShowDialog()
    End Sub


    ''' <summary>
    ''' Returnerar VideoFormat.VitecMPEG2
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Format() As PT.Media.VideoFormat Implements PT.Media.IVideoCodec.Format
        Get
            Return Media.VideoFormat.VitecMPEG2
        End Get
    End Property

    ''' <summary>
    ''' Default bitrate used until Bitrate is set; SetEncoderSettings writes it into the filter on
    ''' every call.
    ''' </summary>
    Private mintVideoBitrate As Integer = 1150

    ''' <summary>
    ''' 1150 rekommenderas
    ''' </summary>
    ''' <value>1150</value>
    ''' <returns>Aktuell inställning av codecen.</returns>
    ''' <remarks></remarks>
    Public Property Bitrate() As Integer Implements PT.Media.IVideoCodec.Bitrate
        Get
            Return mintVideoBitrate
        End Get
        Set(ByVal value As Integer)
            ' No clamping happens here: a value outside BitrateMinimum..BitrateMaximum (300..8000)
            ' is stored and sent to the encoder as is.
            mintVideoBitrate = value
            ' Without a filter this returns early, and the stored value is applied later when
            ' BaseFilter is assigned. For example, setting 2000 first and the filter afterwards
            ' still leaves 2000 in the encoder's video settings.
            SetEncoderSettings()

        End Set
    End Property

    ''' <summary>
    ''' 8000
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BitrateMaximum() As Integer Implements PT.Media.IVideoCodec.BitrateMaximum
        Get
            Return 8000
        End Get
    End Property

    ''' <summary>
    ''' 300
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BitrateMinimum() As Integer Implements PT.Media.IVideoCodec.BitrateMinimum
        Get
            Return 300
        End Get
    End Property


    ''' <summary>
    ''' Round-trips the encoder's settings: load them from the registry, read each group with a get,
    ''' change a few fields, write the group with a put, then save to the registry. Any failure,
    ''' including a filter that does not expose IDirectEnc, is caught and discarded, which can leave
    ''' the settings partly written.
    ''' </summary>
    Private Sub SetEncoderSettings()
        Try
            If Me.BaseFilter Is Nothing Then
                Return
            End If

            ' Assigning the IBaseFilter to an IDirectEnc variable performs a COM interface query,
            ' which throws if the filter lacks that interface.
            Dim idir As IDirectEnc = Me.BaseFilter
            idir.LoadVideoEncoderPropertiesFromRegistry()
            idir.InputTypeDefined()

            'Obligatoriskt att läsa ut svar genom varje "get" += 0 räcker
            Dim l As Boolean = 0 'Välj om audio ska kodas EncoderDestination
            Dim f As Boolean = 0 'Track resize
            Dim o As Boolean = 0 'Interlaced mpeg2
            Dim c As Boolean = 0 'MPEG 2
            Dim w As Boolean = 0 'Enable Audio AC3

            Dim intFrameSize As UInteger = 0
            Dim intFrameRate As UInteger = 0
            Dim intAspectRatio As UInteger = 0
            Dim sngVideoFilter As Single = 0
            Dim sngColourTemp As Single = 0

            ' Video filter and colour temperature are read here but are not passed to
            ' put_EncoderSetting below.
            idir.get_EncoderSetting(l, intFrameSize, intFrameRate, sngVideoFilter, sngColourTemp, intAspectRatio, f, o, c, w)

            ' Frame size, frame rate and aspect ratio go back as read, while the first flag is
            ' forced on and the other four forced off, whatever the filter held.
            l = True
            f = 0
            o = 0
            c = 0
            w = 0
            idir.put_EncoderSetting(l, intFrameSize, intFrameRate, intAspectRatio, f, o, c, w)


            Dim lngContainerFormat As Integer = 0
            Dim lngVideoOption As Integer = 0
            Dim dwNumOfABuffers As UInteger = 0
            Dim lngVideoBitrate As Integer = 0

            Dim lngGopFrames As Integer = 0
            Dim lngKeyFrameStrategy As Integer = 0
            Dim lngNumBFrames As Integer = 0
            Dim lngQuant As Integer = 0
            Dim lngBFrWt As Integer = 0


            Dim bolEntropyMode As Boolean = 0

            'Obligatoriskt att läsa ut svar genom varje "get" += 0 räcker
            idir.get_VideoSetting(lngContainerFormat, lngVideoOption, bolEntropyMode, lngGopFrames, w, dwNumOfABuffers, lngVideoBitrate, lngKeyFrameStrategy, lngNumBFrames, lngQuant, lngBFrWt)

            ' Of the values read, only the audio buffer count and the bitrate are replaced; the
            ' rest go back as read, and entropy mode is not passed to the put.
            dwNumOfABuffers = 0
            lngVideoBitrate = Me.mintVideoBitrate
            idir.put_VideoSetting(lngContainerFormat, lngVideoOption, lngGopFrames, dwNumOfABuffers, lngVideoBitrate, lngKeyFrameStrategy, lngNumBFrames, lngQuant, lngBFrWt)
            ' Saves the settings just written; each call starts by loading from the registry, so
            ' load and save bracket the changes.
            idir.SaveVideoEncoderPropertiesToRegistry()

            idir = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fixed COM identities for the class, its interface and its events interface, used by the
    ''' ComClass attribute; changing them changes what COM clients see.
    ''' </summary>
    Public Const ClassId As String = "2d3b12c4-da96-4513-b1eb-a06ee96a5995"
    Public Const InterfaceId As String = "1c16b677-d7d8-445b-b927-2ccd7d34fc1c"
    Public Const EventsId As String = "680fdbf7-b942-4732-bd72-a955ca01c58c"

    ''' <summary>
    ''' Assigning a filter immediately pushes the current bitrate and flags into it. Assigning
    ''' Nothing only clears the field, because the settings call then returns early.
    ''' </summary>
    Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter
        Set(ByVal value As IBaseFilter)
            mibf = value
            Me.SetEncoderSettings()
        End Set
        Get
            Return mibf
        End Get
    End Property

    Private mibf As IBaseFilter = Nothing


    ''' <summary>
    ''' Private and Obsolete, so it is reachable only through IVideoCodec; it stores a value that
    ''' nothing else in this class reads.
    ''' </summary>
    <Obsolete()> _
    Private Property FrameRate() As Single Implements PT.Media.IVideoCodec.FrameRate
        Get
            Return Me._FrameRate
        End Get
        Set(ByVal value As Single)
            Me._FrameRate = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _FrameRate As Single = 29.97

    ''' <summary>
    ''' Returns Nothing, so IVideoCodec.Codecs offers no list from this codec.
    ''' </summary>
    <Obsolete()> _
    Private ReadOnly Property Codecs() As ICodec.Codec() Implements PT.Media.IVideoCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Like FrameRate, kept only to satisfy ICodec; the index is stored but not used here.
    ''' </summary>
    <Obsolete()> _
        Private Property CurrentCodecIndex() As Integer Implements ICodec.CurrentCodecIndex
        Get
            Return Me._CurrentCodecIndex
        End Get
        Set(ByVal value As Integer)
            Me._CurrentCodecIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _CurrentCodecIndex As Integer = -1

    <Obsolete()> _
    Private Property CurrentCodecFormatIndex() As Integer Implements ICodec.CurrentCodecFormatIndex
        Get
            Return Me._CurrentCodecFormatIndex
        End Get
        Set(ByVal value As Integer)
            Me._CurrentCodecFormatIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _CurrentCodecFormatIndex As Integer = -1

End Class


End Namespace
