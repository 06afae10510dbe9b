' Exposes a DirectShow video encoder filter as a COM-visible video codec whose one working
' operation is opening the encoder's property page. ShowDialog uses the filter attached through
' ICodecInternal.BaseFilter, or, when none is attached, creates a temporary VideoEncoder3ivx
' filter just for the dialog. Bitrate, frame rate and the codec indexes only keep their
' constructor values.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
<ComClass(ThrivxVideo.ClassId, ThrivxVideo.InterfaceId, ThrivxVideo.EventsId)> _
Public Class ThrivxVideo
    Implements IVideoCodec, ICodecInternal
#Region "COM GUIDs"
    Public Const ClassId As String = "db0cfb75-2027-4a76-8d5f-5b037b351672"
    Public Const InterfaceId As String = "efea6dce-1d73-46c0-9e54-958ac988e58b"
    Public Const EventsId As String = "85cae399-5997-4229-8ce1-a350886df4b4"
#End Region
#Region "Implementation"
    ''' <summary>
    ''' Stays Nothing until code in the assembly assigns it, and assigning it pushes no encoder
    ''' settings.
    ''' </summary>
    Friend Property BaseFilter() As IBaseFilter Implements ICodecInternal.BaseFilter
    Public Sub New()
        BaseFilter = Nothing
        Bitrate = 0
        ' Both indexes start at -1 rather than 0, which matches a Codecs list that always returns
        ' Nothing.
        CurrentCodecIndex = -1
        CurrentCodecFormatIndex = -1

        FrameRate = 0.0
    End Sub
#End Region
#Region "ICodec Implementation"
    Public Sub ShowDialog() Implements ICodec.ShowDialog
        Dim objFilter As IBaseFilter = Nothing

        Try
            If Not BaseFilter Is Nothing Then
                FilterUtils.ShowPropertyPage(BaseFilter)
            Else
                objFilter = New VideoEncoder3ivx()
                FilterUtils.ShowPropertyPage(objFilter)

                ' Setting objFilter to Nothing after this release stops the Finally block from
                ' releasing it twice; if an exception occurs before this point, Finally releases
                ' it instead.
                Marshal.ReleaseComObject(objFilter)
                objFilter = Nothing
            End If

        Catch Ex As Exception

        Finally
            If Not objFilter Is Nothing Then
                Marshal.ReleaseComObject(objFilter)
            End If
            objFilter = Nothing
        End Try
    End Sub
#End Region
    ReadOnly Property Format() As VideoFormat Implements IVideoCodec.Format
        Get
            Return VideoFormat.Thrivx
        End Get
    End Property
#Region "Obsoleted"
    ''' <summary>
    ''' The bitrate limits report 0 and FrameRate stores whatever is set; nothing here reaches the
    ''' filter.
    ''' </summary>
    <Obsolete()> Private Property Bitrate() As Integer Implements IVideoCodec.Bitrate
    <Obsolete()> Private ReadOnly Property BitrateMaximum() As Integer Implements IVideoCodec.BitrateMaximum
        Get
            Return 0
        End Get
    End Property
    <Obsolete()> Private ReadOnly Property BitrateMinimum() As Integer Implements IVideoCodec.BitrateMinimum
        Get
            Return 0
        End Get
    End Property
    <Obsolete()> Private ReadOnly Property Codecs() As ICodec.Codec() Implements IVideoCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property
    <Obsolete()> Private Property CurrentCodecIndex() As Integer Implements ICodec.CurrentCodecIndex
    <Obsolete()> Private Property CurrentCodecFormatIndex() As Integer Implements ICodec.CurrentCodecFormatIndex
    <Obsolete()> Private Property FrameRate() As Single Implements IVideoCodec.FrameRate
#End Region
End Class
End Namespace
