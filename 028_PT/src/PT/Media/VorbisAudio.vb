' Exposes a Vorbis audio encoder as an audio codec for PT.Media; its only live behaviour is
' reporting its format and showing the encoder's property page. BaseFilter is a plain stored
' property, so assigning a filter configures nothing. The remaining Obsolete private members just
' satisfy IAudioCodec and ICodec with stored defaults.
Imports System.Runtime.InteropServices

Imports DirectShowLib

Namespace PT.Media
<ComClass(VorbisAudio.ClassId, VorbisAudio.InterfaceId, VorbisAudio.EventsId)> _
Public Class VorbisAudio
    Implements IAudioCodec, ICodecInternal

    ''' <summary>
    ''' Shows the attached filter's page if there is one; otherwise it creates a temporary
    ''' VorbisEncoder COM object just to show its page, then releases it.
    ''' </summary>
    Public Sub ShowDialog()
        Dim iBase As IBaseFilter = Nothing
        Try
            If Me.BaseFilter IsNot Nothing Then
                FilterUtils.ShowPropertyPage(Me.BaseFilter)
            Else
                iBase = New VorbisEncoder
                FilterUtils.ShowPropertyPage(iBase)
                ' Released and cleared straight away, so the Finally block does not release the
                ' object a second time. If ShowPropertyPage throws first, iBase is still set and
                ' Finally releases it instead.
                Runtime.InteropServices.Marshal.ReleaseComObject(iBase)
                iBase = Nothing
            End If
        Catch ex As Exception

        Finally
            ' Runs on both success and failure, but iBase is already Nothing on the success path,
            ' so only a failed call reaches the release.
            If iBase IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(iBase)
            End If
            iBase = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the ICodec call so both entry points behave the same.
    ''' </summary>
    Private Sub ICodec_ShowDialog() Implements ICodec.ShowDialog
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returnerar AudioFormat.Vorbis
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Format() As PT.Media.AudioFormat Implements PT.Media.IAudioCodec.Format
        Get
            ' A fixed value, reported whatever filter is attached.
            Return Media.AudioFormat.Vorbis
        End Get
    End Property

    ''' <summary>
    ''' COM identities used by ComClass; changing them changes the class COM clients see.
    ''' </summary>
    Public Const ClassId As String = "33a69aba-afef-4319-9028-f9e65e3520a3"
    Public Const InterfaceId As String = "92f456cc-15ee-406d-ad3a-628b8d1dfcd0"
    Public Const EventsId As String = "ed6cccb4-088b-40fc-b266-3fb18ce77735"

    ''' <summary>
    ''' Auto-property that stores the filter with no side effects, so nothing is pushed into the
    ''' encoder when it is set.
    ''' </summary>
    Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter

    ''' <summary>
    ''' Private, so it is reachable only through IAudioCodec; it stores the value, but nothing here
    ''' passes it to the encoder.
    ''' </summary>
    <Obsolete()> _
    Private Property Bitrate() As IAudioCodec.AudioBitrate Implements PT.Media.IAudioCodec.Bitrate
        Get
            Return Me._Bitrate
        End Get
        Set(ByVal value As IAudioCodec.AudioBitrate)
            Me._Bitrate = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _Bitrate As IAudioCodec.AudioBitrate = Media.IAudioCodec.AudioBitrate.OneNintyTwo

    ''' <summary>
    ''' Returns Nothing, so no codec list is offered.
    ''' </summary>
    <Obsolete()> _
    Private ReadOnly Property Codecs() As ICodec.Codec() Implements PT.Media.IAudioCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Stores an index starting at 0 that no other member here reads.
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
    Private _CurrentCodecIndex As Integer = 0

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
    Private _CurrentCodecFormatIndex As Integer = 0

    ''' <summary>
    ''' Like Bitrate, Frequency and Mode below only keep their defaults (FortyFour, Stereo) or the
    ''' last value set.
    ''' </summary>
    <Obsolete()> _
    Private Property Frequency() As IAudioCodec.AudioFrequency Implements PT.Media.IAudioCodec.Frequency
        Get
            Return Me._Frequency
        End Get
        Set(ByVal value As IAudioCodec.AudioFrequency)
            Me._Frequency = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _Frequency As IAudioCodec.AudioFrequency = IAudioCodec.AudioFrequency.FortyFour

    <Obsolete()> _
    Private Property Mode() As IAudioCodec.AudioMode Implements PT.Media.IAudioCodec.Mode
        Get
            Return Me._Mode
        End Get
        Set(ByVal value As IAudioCodec.AudioMode)
            Me._Mode = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _Mode As IAudioCodec.AudioMode = IAudioCodec.AudioMode.Stereo

End Class
End Namespace
