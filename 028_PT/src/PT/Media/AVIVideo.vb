' Represents the AVI output choice as a COM-visible IVideoCodec with no adjustable settings of its
' own. ShowDialog shows the property page of the attached DirectShow filter, or else creates a
' temporary AviDest filter, shows its page and releases it. Frame rate, bitrate, limits and codec
' indexes exist only as private obsolete stubs that satisfy the interfaces.
Imports DirectShowLib

Namespace PT.Media
<ComClass(AVIVideo.ClassId, AVIVideo.InterfaceId, AVIVideo.EventsId)>
Public Class AVIVideo
    Implements IVideoCodec, ICodecInternal

#Region "COM GUIDs"
    Public Const ClassId As String = "bdcb6b6f-0680-4e0d-ae02-45a933c66189"
    Public Const InterfaceId As String = "7a5ec657-dcde-4790-99e7-896c44ef26e0"
    Public Const EventsId As String = "b66f4714-d349-4a6f-9b92-5a529a933c51"
#End Region

    ''' <summary>
    ''' Gets or sets the reference of the DirectShow filter.
    ''' </summary>
    Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter

    ''' <summary>
    ''' Creates new instance of codec and sets the default format.
    ''' </summary>
    Public Sub New()
        ' Fixed placeholder values. The -1 indexes and zero rates are what HelperFunctions writes
        ' into the serialized string for this format.
        FrameRate = 0
        Bitrate = 0
        CurrentCodecIndex = -1
        CurrentCodecFormatIndex = -1
    End Sub

    Public Sub ShowDialog() Implements ICodec.ShowDialog
        Dim pBaseFilter As IBaseFilter = Nothing
        Try
            ' A filter attached by the owner is shown as is and is not released here.
            If (Not BaseFilter Is Nothing) Then
                Call FilterUtils.ShowPropertyPage(BaseFilter)
                Return
            End If

            pBaseFilter = CType(New AviDest(), IBaseFilter)
            Call FilterUtils.ShowPropertyPage(pBaseFilter)
            Marshal.ReleaseComObject(pBaseFilter)
            pBaseFilter = Nothing
        Catch ex As Exception
        Finally
            ' This only holds a live reference when ShowPropertyPage threw, since the normal path
            ' has already released and cleared it.
            If Not pBaseFilter Is Nothing Then
                Marshal.ReleaseComObject(pBaseFilter)
            End If
            pBaseFilter = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Gets video file format.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Format As VideoFormat Implements IVideoCodec.Format
        Get
            Return VideoFormat.AVI
        End Get
    End Property

    <Obsolete>
    Private Property FrameRate As Single Implements IVideoCodec.FrameRate

    <Obsolete>
    Private Property Bitrate As Integer Implements IVideoCodec.Bitrate

    <Obsolete>
    Private ReadOnly Property BitrateMaximum As Integer Implements IVideoCodec.BitrateMaximum
        Get
            ' Both limits are zero, so this format offers no usable bitrate range.
            Return 0
        End Get
    End Property

    <Obsolete>
    Private ReadOnly Property BitrateMinimum As Integer Implements IVideoCodec.BitrateMinimum
        Get
            Return 0
        End Get
    End Property

    <Obsolete>
    Private ReadOnly Property Codecs As ICodec.Codec() Implements IVideoCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property

    <Obsolete>
    Private Property CurrentCodecIndex As Integer Implements ICodec.CurrentCodecIndex

    <Obsolete>
    Private Property CurrentCodecFormatIndex As Integer Implements ICodec.CurrentCodecFormatIndex

End Class
End Namespace
