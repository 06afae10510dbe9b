' Exposes a WebM VP8 video encoder as a video codec for PT.Media; its behaviour is limited to
' reporting the format and showing a property page. ShowDialog uses the attached filter, or a
' temporary WebMVideoEncoder that is released before the method returns. BaseFilter stores the
' filter without configuring it. The Obsolete members answer IVideoCodec and ICodec with stored
' values or empty results.
Imports DirectShowLib
Imports System.Runtime.InteropServices

Namespace PT.Media
<ComClass(WebMVideo.ClassId, WebMVideo.InterfaceId, WebMVideo.EventsId)> _
Public Class WebMVideo
    Implements IVideoCodec, ICodecInternal


    ''' <summary>
    ''' Uses the attached filter's page when there is one; otherwise it creates a throwaway encoder
    ''' object only for the dialog.
    ''' </summary>
    Public Sub ShowDialog()
        Dim ibase As IBaseFilter = Nothing
        Try
            If Me.BaseFilter IsNot Nothing Then
                FilterUtils.ShowPropertyPage(Me.BaseFilter)
            Else
                ibase = New WebMVideoEncoder
                FilterUtils.ShowPropertyPage(ibase)
                ' Releases and then clears, so Finally releases only when ShowPropertyPage threw
                ' before this point.
                Runtime.InteropServices.Marshal.ReleaseComObject(ibase)
                ibase = Nothing
            End If
        Catch ex As Exception

        Finally
            ' "Is Nothing = False" is the same test as IsNot Nothing.
            If ibase Is Nothing = False Then
                Runtime.InteropServices.Marshal.ReleaseComObject(ibase)
            End If
            ibase = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the ICodec call so both entry points behave the same.
    ''' </summary>
    Private Sub ICodec_ShowDialog() Implements ICodec.ShowDialog
        Me.ShowDialog()
    End Sub


    ''' <summary>
    ''' Returnerar VideoFormat.WebMVP8
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Format() As PT.Media.VideoFormat Implements PT.Media.IVideoCodec.Format
        Get
            ' A fixed value, reported whatever filter is attached.
            Return Media.VideoFormat.WebMVP8
        End Get
    End Property

    ''' <summary>
    ''' COM identities used by ComClass; changing them changes what COM clients see.
    ''' </summary>
    Public Const ClassId As String = "117c2e9e-8454-4c9b-9530-d0b8ccb77031"
    Public Const InterfaceId As String = "356d8aa6-4d29-4348-b903-6fa2a708d6e8"
    Public Const EventsId As String = "53f1099b-8f02-4b65-a51f-5eb5876710ba"

    ''' <summary>
    ''' Stored only: unlike VitecMPEG2Video, assigning a filter pushes no settings into it.
    ''' </summary>
    Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter

    ''' <summary>
    ''' Holds 0.0 until set and is not read anywhere else here.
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
    Private _FrameRate As Single = 0.0

    ''' <summary>
    ''' The bitrate is stored but never sent to the encoder, and it starts at 0.
    ''' </summary>
    <Obsolete()> _
    Private Property Bitrate() As Integer Implements PT.Media.IVideoCodec.Bitrate
        Get
            Return Me._Bitrate
        End Get
        Set(ByVal value As Integer)
            Me._Bitrate = value
        End Set
    End Property
    ''' <summary>
    ''' Byggintern. Ej i bruk
    ''' </summary>
    ''' <remarks></remarks>
    Private _Bitrate As Integer = 0

    ''' <summary>
    ''' Nothing converts to 0 for an Integer, so both BitrateMaximum and BitrateMinimum report 0.
    ''' </summary>
    <Obsolete()> _
        Private ReadOnly Property BitrateMaximum() As Integer Implements PT.Media.IVideoCodec.BitrateMaximum
        Get
            Return Nothing
        End Get
    End Property

    <Obsolete()> _
        Private ReadOnly Property BitrateMinimum() As Integer Implements PT.Media.IVideoCodec.BitrateMinimum
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing, so no codec list is offered.
    ''' </summary>
    <Obsolete()> _
    Private ReadOnly Property Codecs() As ICodec.Codec() Implements PT.Media.IVideoCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Starts at -1 and only echoes the last value set.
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
