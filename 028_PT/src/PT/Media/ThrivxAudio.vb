' Wraps a DirectShow audio encoder filter as a COM-visible audio codec whose only working
' operation is showing the encoder's property page. When no filter has been attached through
' ICodecInternal.BaseFilter, ShowDialog creates a temporary AudioEncoder3ivx filter, shows its
' page and then releases it. The other interface members only hold the values the constructor
' gives them.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
<ComClass(ThrivxAudio.ClassId, ThrivxAudio.InterfaceId, ThrivxAudio.EventsId)> _
Public Class ThrivxAudio
    Implements IAudioCodec, ICodecInternal
#Region "COM GUIDs"
    Public Const ClassId As String = "e1f019fb-1a60-49be-b589-60112778600c"
    Public Const InterfaceId As String = "224884f4-2c92-4e16-9538-934c90b7246d"
    Public Const EventsId As String = "52759e9e-bfa3-4664-a7cf-4316ac1c5342"
#End Region
#Region "Implementation"
    ''' <summary>
    ''' Assigned through ICodecInternal and Nothing until then; whether it is Nothing decides which
    ''' branch ShowDialog takes.
    ''' </summary>
    Friend Property BaseFilter() As IBaseFilter Implements ICodecInternal.BaseFilter
    Public Sub New()
        BaseFilter = Nothing
        Bitrate = IAudioCodec.AudioBitrate.OneNintyTwo
        CurrentCodecIndex = 0
        CurrentCodecFormatIndex = 0
        Frequency = IAudioCodec.AudioFrequency.FortyFour
        Mode = IAudioCodec.AudioMode.Stereo
    End Sub
#End Region
    ReadOnly Property Format() As AudioFormat Implements IAudioCodec.Format
        Get
            Return AudioFormat.Thrivx
        End Get
    End Property
#Region "ICodec Implementation"
    Public Sub ShowDialog() Implements ICodec.ShowDialog
        Dim objFilter As IBaseFilter = Nothing

        ' An error from creating the filter or showing the page is caught here, and the dialog
        ' call simply returns.
        Try
            If Not BaseFilter Is Nothing Then
                FilterUtils.ShowPropertyPage(BaseFilter)
            Else
                objFilter = New AudioEncoder3ivx()
                FilterUtils.ShowPropertyPage(objFilter)

                ' Clearing objFilter right after this release keeps the Finally block from
                ' releasing the same COM object again; if ShowPropertyPage throws first, Finally
                ' does the release.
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
#Region "Obsoleted"
    ''' <summary>
    ''' These are Private, so they are reachable only through the interfaces, and none of their
    ''' values is passed to any filter.
    ''' </summary>
    <Obsolete()> Private Property Bitrate() As IAudioCodec.AudioBitrate Implements IAudioCodec.Bitrate
    <Obsolete()> Private ReadOnly Property Codecs() As ICodec.Codec() Implements IAudioCodec.Codecs
        Get
            Return Nothing
        End Get
    End Property
    <Obsolete()> Private Property CurrentCodecIndex() As Integer Implements ICodec.CurrentCodecIndex
    <Obsolete()> Private Property CurrentCodecFormatIndex() As Integer Implements ICodec.CurrentCodecFormatIndex
    <Obsolete()> Private Property Frequency() As IAudioCodec.AudioFrequency Implements IAudioCodec.Frequency
    <Obsolete()> Private Property Mode() As IAudioCodec.AudioMode Implements IAudioCodec.Mode
#End Region
End Class
End Namespace
