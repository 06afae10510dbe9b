' Represents WAV audio output as an audio codec for PT.Media. ShowDialog shows the attached
' filter's property page or, with none attached, the page of a temporary AviDest object. Format
' always names the output as WAV. BaseFilter only stores the filter. The Obsolete private members
' satisfy IAudioCodec and ICodec and keep values that no code here reads.
Imports System.Runtime.InteropServices

Imports DirectShowLib

Namespace PT.Media
<ComClass(WavAudio.ClassId, WavAudio.InterfaceId, WavAudio.EventsId)> _
Public Class WavAudio
    Implements IAudioCodec, ICodecInternal

    ''' <summary>
    ''' Takes one of two paths: the attached filter's page, or a throwaway AviDest that is created,
    ''' shown and released before the method returns.
    ''' </summary>
    Public Sub ShowDialog()
        Dim iBase As IBaseFilter = Nothing
        Try
            If Me.BaseFilter IsNot Nothing Then
                FilterUtils.ShowPropertyPage(Me.BaseFilter)
            Else
                iBase = New AviDest
                FilterUtils.ShowPropertyPage(iBase)
                ' Clearing right after the release tells the Finally block the object is already
                ' freed, so ReleaseComObject is not called twice on the same wrapper.
                Marshal.ReleaseComObject(iBase)
                iBase = Nothing
            End If

        Catch ex As Exception
        Finally
            ' Reached with a live object only when ShowPropertyPage threw; that exception was
            ' already discarded by the empty Catch.
            If iBase IsNot Nothing Then
                Marshal.ReleaseComObject(iBase)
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
    ''' Returnerar AudioFormat.WAV
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Format() As PT.Media.AudioFormat Implements PT.Media.IAudioCodec.Format
        Get
            ' A fixed value; the class reports WAV whatever filter is attached.
            Return PT.Media.AudioFormat.WAV
        End Get
    End Property

    ''' <summary>
    ''' COM identities used by ComClass; changing them changes what COM clients see.
    ''' </summary>
    Public Const ClassId As String = "e2579ff4-feda-4ea1-928c-d76e42843938"
    Public Const InterfaceId As String = "1824e336-c268-4ad2-850d-d3c2309f7282"
    Public Const EventsId As String = "5f2e0080-d3f9-421f-a65e-15da26c7fe9a"


    ''' <summary>
    ''' Auto-property with no setter logic, so nothing is configured when a filter is assigned.
    ''' </summary>
    Friend _
        Property BaseFilter() As IBaseFilter _
        Implements _
            ICodecInternal.BaseFilter


    ''' <summary>
    ''' Private, so it is reachable only through IAudioCodec; it holds OneNintyTwo until it is set.
    ''' </summary>
    <Obsolete()> _
        Private Property Bitrate() As IAudioCodec.AudioBitrate _
        Implements _
            IAudioCodec.Bitrate
        Get
            Return _Bitrate
        End Get
        Set(ByVal value As IAudioCodec.AudioBitrate)
            _Bitrate = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _
        _Bitrate _
        As _
            IAudioCodec.AudioBitrate _
            = _
            Media.IAudioCodec.AudioBitrate.OneNintyTwo


    ''' <summary>
    ''' Returns Nothing, so no codec list is offered.
    ''' </summary>
    <Obsolete()> _
        Private ReadOnly Property Codecs _
            () _
            As _
            ICodec.Codec() _
            Implements _
                IAudioCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Stores an index starting at 0 that nothing else in this class uses.
    ''' </summary>
    <Obsolete()> _
        Private Property CurrentCodecIndex _
            () _
            As _
            Integer _
            Implements _
                ICodec.CurrentCodecIndex
        Get
            Return _CurrentCodecIndex
        End Get
        Set(ByVal value As Integer)
            _CurrentCodecIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _
        _CurrentCodecIndex _
        As Integer = 0
    ''' <summary>
    ''' Same pattern as CurrentCodecIndex: a stored index starting at 0 that is used nowhere here.
    ''' </summary>
    <Obsolete()> _
        Private Property CurrentCodecFormatIndex _
            () _
            As _
            Integer _
            Implements _
                ICodec.CurrentCodecFormatIndex
        Get
            Return _CurrentCodecFormatIndex
        End Get
        Set(ByVal value As Integer)
            _CurrentCodecFormatIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _
        _CurrentCodecFormatIndex _
        As Integer = 0
    ''' <summary>
    ''' Starts at FortyFour and returns whatever was last set; no filter is touched.
    ''' </summary>
    <Obsolete()> _
        Private Property Frequency _
            () _
            As _
            IAudioCodec.AudioFrequency _
            Implements _
                IAudioCodec.Frequency
        Get
            Return _Frequency
        End Get
        Set(ByVal value As IAudioCodec.AudioFrequency)
            _Frequency = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _
        _Frequency _
        As _
            IAudioCodec.AudioFrequency _
            = IAudioCodec.AudioFrequency.FortyFour
    ''' <summary>
    ''' Starts at Stereo and only echoes the last value set.
    ''' </summary>
    <Obsolete()> _
        Private Property Mode _
            () _
            As _
            IAudioCodec.AudioMode _
            Implements IAudioCodec.Mode
        Get
            Return _Mode
        End Get
        Set(ByVal value As IAudioCodec.AudioMode)
            _Mode = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _
        _Mode _
        As _
            IAudioCodec.AudioMode _
            = IAudioCodec.AudioMode.Stereo
End Class
End Namespace
