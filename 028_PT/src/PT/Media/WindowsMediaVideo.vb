Imports WindowsMediaLib
Imports WL_Utils = WindowsMediaLib.WMUtils
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
''' <summary>
''' Every setter below reapplies the whole video stream to the filter, so each property change
''' rebuilds the filter's profile.
''' </summary>
<ComClass(WindowsMediaVideo.ClassId, WindowsMediaVideo.InterfaceId, WindowsMediaVideo.EventsId)> _
Public Class WindowsMediaVideo
    Implements IVideoCodec
    Implements ICodecInternal

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs are the COM identity of the class; changing them breaks clients registered
    ''' against the old values.
    ''' </summary>
    Public Const ClassId As String = "6c23c5d0-3f30-46bf-85ea-8f293e8710da"
    Public Const InterfaceId As String = "fc67f560-5c9c-4c0b-8064-f9756953219d"
    Public Const EventsId As String = "244f5d9e-dff0-4e17-ba3f-576e4baae20e"
#End Region 'COM GUIDs

#Region "Declarations"
    Private mibf As IBaseFilter
    ' Starts inside BitrateMinimum..BitrateMaximum, as the Vitec codecs do; the Properties dialog
    ' puts it on its bitrate slider.
    Private mintVideoBitrate As Integer = 1150
    Private mintCodecIndex As Integer
    Private msizeVideoSize As Size
    Private msngFrameRate As Single
#End Region 'Declarations

#Region "Encoder Properties Set through Components Panel"
    ''' <summary>
    ''' Setting this always triggers SetEncoderSettings, even when the same filter or Nothing is
    ''' passed; with Nothing that call returns at once.
    ''' </summary>
    Friend Property BaseFilter As IBaseFilter Implements ICodecInternal.BaseFilter
        Set(value As IBaseFilter)
            If (Not mibf Is Nothing AndAlso _
                Not mibf.Equals(value)) OrElse _
                (Not value Is Nothing AndAlso Not value.Equals(mibf)) Then
                'Base filter is initialized, or has changed
                mibf = value
            End If
            SetEncoderSettings()
        End Set
        Get
            Return mibf
        End Get
    End Property
    ''' <summary>
    ''' Size of Video to encode.
    ''' Passed through from VideoWriter's DisplaySize.
    ''' </summary>
    Friend Property VideoSize As Size
        Set(value As Size)
            msizeVideoSize = value
            SetEncoderSettings()
        End Set
        Get
            Return msizeVideoSize
        End Get
    End Property
#End Region 'Encoder Properties Set through Components Panel

#Region "Public Properties"
    ''' <summary>
    ''' The Bitrate setter stores any value; these bounds are only reported to callers.
    ''' </summary>
    Public ReadOnly Property BitrateMaximum As Integer Implements IVideoCodec.BitrateMaximum
        Get
            Return 4000
        End Get
    End Property
    Public ReadOnly Property BitrateMinimum As Integer Implements IVideoCodec.BitrateMinimum
        Get
            Return 60
        End Get
    End Property
    ''' <summary>
    ''' Value is in kilobits per second; SetEncoderSettings multiplies it by 1000, so 500 becomes
    ''' 500,000 bits per second.
    ''' </summary>
    Public Property Bitrate As Integer Implements IVideoCodec.Bitrate
        Set(value As Integer)
            mintVideoBitrate = value
            SetEncoderSettings()
        End Set
        Get
            Return mintVideoBitrate
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing when the profile manager cannot be created or any call fails, and an empty
    ''' array when no video codec is installed. Video codecs list no formats, so SubCodecs is always
    ''' empty.
    ''' </summary>
    Public ReadOnly Property Codecs As ICodec.Codec() Implements IVideoCodec.Codecs
        Get
            Dim imgr As WindowsMediaLib.IWMProfileManager2 = Nothing
            Dim intCodecCount As Integer = 0
            Dim lstCodecs As List(Of ICodec.Codec) = Nothing
            Try
                WL_Utils.WMCreateProfileManager(imgr)
                If imgr Is Nothing Then Return Nothing
                CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecInfoCount(WindowsMediaLib.Defs.MediaType.Video, intCodecCount)

                lstCodecs = New List(Of ICodec.Codec)
                For x As Integer = 0 To intCodecCount - 1
                    Dim objCodec As ICodec.Codec = Nothing
                    Dim stb As System.Text.StringBuilder = Nothing
                    Dim intSize As Integer = 0
                    ' The first call, with no buffer, only reports the name length; the second
                    ' fills a buffer of that size.
                    CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecName(WindowsMediaLib.Defs.MediaType.Video, x, stb, intSize)
                    stb = New System.Text.StringBuilder(intSize)
                    CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecName(WindowsMediaLib.Defs.MediaType.Video, x, stb, intSize)
                    objCodec.Name = stb.ToString
                    objCodec.Index = x
                    objCodec.SubCodecs = New String() {}
                    lstCodecs.Add(objCodec)
                Next
                Return lstCodecs.ToArray
            Catch ex As Exception
                Return Nothing
            Finally
                lstCodecs = Nothing
                If imgr IsNot Nothing Then
                    ' Released here on every path, including when the Catch returns Nothing.
                    Marshal.ReleaseComObject(imgr)
                End If
                imgr = Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Index into the list returned by Codecs; a negative value leaves the profile with no video
    ''' stream.
    ''' </summary>
    Public Property CurrentCodecIndex As Integer Implements IVideoCodec.CurrentCodecIndex
        Set(value As Integer)
            mintCodecIndex = value
            SetEncoderSettings()
        End Set
        Get
            Return mintCodecIndex
        End Get
    End Property
    Public ReadOnly Property Format As VideoFormat Implements IVideoCodec.Format
        Get
            Return VideoFormat.WindowsMedia
        End Get
    End Property
    ''' <summary>
    ''' Frames per second, which must be above zero: 0 makes the frame duration infinite, CLng
    ''' throws, the outer Catch swallows it, and no video stream is added.
    ''' </summary>
    Public Property FrameRate As Single Implements IVideoCodec.FrameRate
        Set(value As Single)
            msngFrameRate = value
            SetEncoderSettings()
        End Set
        Get
            Return msngFrameRate
        End Get
    End Property
    ''' <summary>
    ''' Private, so reachable only through ICodec; video always uses format 0 of the chosen codec.
    ''' </summary>
    <Obsolete()> Private Property CurrentCodecFormatIndex As Integer Implements ICodec.CurrentCodecFormatIndex

#End Region 'Public Properties

#Region "Encoder Properties Set"
    ''' <summary>
    ''' If an IBaseFilter is set, and settings are sufficient, encoder settings are applied.
    ''' </summary>
    Private Sub SetEncoderSettings()
        ' The video and audio classes share one filter profile named PTProfile; each removes and
        ' re-adds only its own stream type, so the other's stream survives. Any other profile on
        ' the filter is replaced by an empty one. Every failure is swallowed, leaving the filter
        ' with the last profile it accepted.
        Dim imgp As WindowsMediaLib.IWMProfileManager = Nothing
        Dim imgpr As WindowsMediaLib.IWMProfile = Nothing
        Dim imgsc As WindowsMediaLib.IWMStreamConfig2 = Nothing
        Dim mt As WindowsMediaLib.Defs.AMMediaType = Nothing
        Dim vih As WindowsMediaLib.Defs.VideoInfoHeader = Nothing
        Dim intMediaTypeSize As Integer = 0
        Dim intStreamCount As Integer = 0
        Dim intProfileStream As Integer = 0
        Dim blnProfileIsModified As Boolean = False
        Dim fin As FilterInfo = New FilterInfo

        Try
            'Check for minimum data availability
            If BaseFilter Is Nothing Then Exit Sub
            'If we have a base filter, check for download status
            fin = New FilterInfo
            BaseFilter.QueryFilterInfo(fin)
            ' No graph means the filter has not been added to a graph yet, so nothing is applied.
            ' QueryFilterInfo returns a counted graph reference, which must be released.
            If fin.pGraph Is Nothing Then Exit Sub
            'Our filter has been downloaded
            Marshal.ReleaseComObject(fin.pGraph) : fin.pGraph = Nothing : fin = New FilterInfo

            'Get an instance of the ProfileManager if we have none.
            WL_Utils.WMCreateProfileManager(imgp)
            If imgp Is Nothing Then Exit Sub

            'Get current Profile
            Try
                'Triggers if no profile is set, thus not triggering an error.
                CType(BaseFilter, WindowsMediaLib.IConfigAsfWriter).GetCurrentProfile(imgpr)
                'of PTProfile? If not, wipe it. (Removes any streams)
                Dim strProfileName As System.Text.StringBuilder
                Dim nameLength As Integer
                strProfileName = Nothing : nameLength = 0
                imgpr.GetName(strProfileName, nameLength)
                strProfileName = New System.Text.StringBuilder(nameLength)
                imgpr.GetName(strProfileName, nameLength)

                ' Compared case-insensitively, so a profile named in any letter case is kept.
                If strProfileName.ToString.ToUpper <> "PTPROFILE" Then
                    Marshal.ReleaseComObject(imgpr) : imgpr = Nothing
                End If
            Catch ex As Exception

            End Try
            'If our profile (PTProfile) does not exist, create it
            If imgpr Is Nothing Then
                'Create new empty profile
                imgp.CreateEmptyProfile(WindowsMediaLib.WMVersion.V9_0, imgpr)
                'Need to set profile Name to "PTProfile"
                If imgpr IsNot Nothing Then
                    ' This is the name that later calls from either class recognise as the shared
                    ' profile.
                    imgpr.SetName("PTProfile")
                End If
            End If

            'Now we have a blank proflie ready, or set with a video stream.

            If imgpr Is Nothing Then Exit Sub

            'Any specific codec changes will reconfigure the streams to defaults for that video/audio type.
            Do
                ' Each removal shifts the stream indexes, so enumeration restarts from 0; the loop
                ' ends only after a pass that removes nothing, which also clears duplicate video
                ' streams.
                blnProfileIsModified = False
                'Enum active profile streams for existing Video Sample Stream
                imgpr.GetStreamCount(intStreamCount)
                For intProfileStream = 0 To intStreamCount - 1
                    imgpr.GetStream(intProfileStream, imgsc)
                    If Not imgsc Is Nothing Then
                        'Check active stream format GUID for Video
                        Dim guidStreamMediaType As System.Guid = Nothing
                        imgsc.GetStreamType(guidStreamMediaType)
                        If guidStreamMediaType = Defs.MediaType.Video Then
                            'Active stream exists and matches media format, remove stream
                            imgpr.RemoveStream(imgsc)
                            'RemoveStream fails to change Filter's profile, so set it here.
                            Try
                                ' Applied after each removal so the filter drops the stream even
                                ' if no new one is added later.
                                CType(BaseFilter, WindowsMediaLib.IConfigAsfWriter).ConfigureFilterUsingProfile(imgpr)
                            Catch ex As Exception
                            End Try
                            'Release the current stream
                            Marshal.ReleaseComObject(imgsc)
                            imgsc = Nothing
                            'We have left the stream declaration null, and can now add the stream
                            blnProfileIsModified = True
                            'Exit the for loop since the collection of streams has changed, and 
                            'need to enum from 0 to new stream count
                            Exit For
                        Else
                            'Stream is active, and a valid stream, but not of video type. Release it.
                            Marshal.ReleaseComObject(imgsc)
                            imgsc = Nothing
                        End If
                    End If
                Next

            Loop While blnProfileIsModified

            'Get the video stream object
            Try
                'Normally triggers an error
                If mintCodecIndex >= 0 Then
                    ' Format index 0 is always used, so the codec's first format is the template.
                    ' A negative index skips the call and the method exits with no video stream.
                    CType(imgp, WindowsMediaLib.IWMCodecInfo2).GetCodecFormat(WindowsMediaLib.Defs.MediaType.Video, mintCodecIndex, 0, imgsc)
                End If
            Catch ex As Exception

            End Try
            'No video stream format created, exit
            If imgsc Is Nothing Then Exit Sub

            'Configure video sample to our settings
            mt = New WindowsMediaLib.Defs.AMMediaType
            ' The first call, with no buffer, only reports the size needed for the media type.
            CType(imgsc, WindowsMediaLib.IWMMediaProps).GetMediaType(Nothing, intMediaTypeSize)
            CType(imgsc, WindowsMediaLib.IWMMediaProps).GetMediaType(mt, intMediaTypeSize)

            vih = New WindowsMediaLib.Defs.VideoInfoHeader
            Marshal.PtrToStructure(mt.formatPtr, vih)

            'Manipulate our desired settings here:
            'Set new height and width
            vih.BmiHeader.Width = msizeVideoSize.Width
            vih.BmiHeader.Height = msizeVideoSize.Height
            ' Width is rounded up to a multiple of 4 before multiplying: 641x480 at 24 bits gives
            ' 644 * 480 * 3 = 927,360 bytes.
            vih.BmiHeader.ImageSize = CInt(((msizeVideoSize.Width + 3) And Not 3UI) * msizeVideoSize.Height * (vih.BmiHeader.BitCount / 8))
            mt.sampleSize = vih.BmiHeader.ImageSize
            'Set new frame rate
            vih.AvgTimePerFrame = CLng(Double.Parse(10000000) / msngFrameRate)
            'Set new bitrate
            vih.BitRate = mintVideoBitrate * 1000

            ' Written back into the same unmanaged block the media type points to, replacing its
            ' old contents before SetMediaType.
            Marshal.StructureToPtr(vih, mt.formatPtr, True)
            'Applies our manipulated data to our media type
            vih = Nothing
            CType(imgsc, WindowsMediaLib.IWMMediaProps).SetMediaType(mt)
            mt = Nothing

            'Set the new Bitrate
            imgsc.SetBitrate(mintVideoBitrate * 1000)

            'Set the StreamNumber (Video=1, Audio=2)
            CType(imgsc, WindowsMediaLib.IWMStreamConfig).SetStreamNumber(CShort(1))
            ' Video is stream 1 and audio stream 2, so the two streams in the shared profile never
            ' share a number.
            imgpr.AddStream(imgsc)
            'Update the profile
            CType(BaseFilter, WindowsMediaLib.IConfigAsfWriter).ConfigureFilterUsingProfile(imgpr)

        Catch ex As Exception

        Finally
            ' Each COM reference is released once here on every path, including early exits and
            ' swallowed errors.
            If fin.pGraph IsNot Nothing Then
                Marshal.ReleaseComObject(fin.pGraph) : fin.pGraph = Nothing
            End If
            fin = New FilterInfo

            vih = Nothing
            mt = Nothing

            If imgsc IsNot Nothing Then
                Marshal.ReleaseComObject(imgsc)
            End If
            imgsc = Nothing
            If imgpr IsNot Nothing Then
                Marshal.ReleaseComObject(imgpr)
            End If
            imgpr = Nothing
            If imgp IsNot Nothing Then
                Marshal.ReleaseComObject(imgp)
            End If
            imgp = Nothing
        End Try
    End Sub
#End Region 'Encoder Properties Set

#Region "Methods"
    <Obsolete()> Private Sub ShowDialog() Implements ICodec.ShowDialog

    End Sub
#End Region 'Methods
End Class
End Namespace
