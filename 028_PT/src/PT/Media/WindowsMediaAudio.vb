Imports WindowsMediaLib
Imports WL_Utils = WindowsMediaLib.WMUtils
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
''' <summary>
''' Every setter reapplies the audio stream to the filter; the stream takes the chosen codec format
''' as it is, with no size or bitrate changes.
''' </summary>
<ComClass(WindowsMediaAudio.ClassId, WindowsMediaAudio.InterfaceId, WindowsMediaAudio.EventsId)> _
Public Class WindowsMediaAudio
    Implements IAudioCodec
    Implements ICodecInternal

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs are the COM identity of the class; changing them breaks clients registered
    ''' against the old values.
    ''' </summary>
    Public Const ClassId As String = "315b94c2-a93d-4fb3-843d-01fb8e2a2f1c"
    Public Const InterfaceId As String = "2aaada00-4f3b-4d25-bbc1-9a37003f2d1f"
    Public Const EventsId As String = "2e7804d9-873e-4b3d-af75-489dede094f0"
#End Region 'COM GUIDs

#Region "Declarations"
    Private mibf As IBaseFilter = Nothing
    Private mintCodecIndex As Integer = 0
    Private mintCodecFormatIndex As Integer = 0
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
#End Region 'Encoder Properties Set through Components Panel

#Region "Public Properties"
    ''' <summary>
    ''' Returns Nothing on any failure. Otherwise there is one entry per installed audio codec, and
    ''' SubCodecs holds its format descriptions in index order, the positions
    ''' CurrentCodecFormatIndex selects.
    ''' </summary>
    Public ReadOnly Property Codecs As ICodec.Codec() Implements IAudioCodec.Codecs
        Get
            Dim imgr As WindowsMediaLib.IWMProfileManager2 = Nothing
            Dim intCodecCount As Integer = 0
            Dim intCodecFormatCount As Integer = 0
            Dim lstCodecs As List(Of ICodec.Codec) = Nothing
            Dim lstFormats As List(Of String) = Nothing
            Try
                WL_Utils.WMCreateProfileManager(imgr)
                If imgr Is Nothing Then Return Nothing
                CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecInfoCount(WindowsMediaLib.Defs.MediaType.Audio, intCodecCount)

                lstCodecs = New List(Of ICodec.Codec)
                For x As Integer = 0 To intCodecCount - 1
                    Dim objCodec As ICodec.Codec = Nothing
                    Dim stb As System.Text.StringBuilder = Nothing
                    Dim intSize As Integer = 0
                    ' The first call, with no buffer, only reports the name length; the second
                    ' fills a buffer of that size.
                    CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecName(WindowsMediaLib.Defs.MediaType.Audio, x, stb, intSize)
                    stb = New System.Text.StringBuilder(intSize)
                    CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecName(WindowsMediaLib.Defs.MediaType.Audio, x, stb, intSize)
                    objCodec.Name = stb.ToString
                    objCodec.Index = x
                    CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecFormatCount(WindowsMediaLib.Defs.MediaType.Audio, x, intCodecFormatCount)
                    lstFormats = New List(Of String)
                    For y As Integer = 0 To intCodecFormatCount - 1
                        stb = Nothing : intSize = 0
                        ' Same two-call pattern: probe for the description length, then fill.
                        CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecFormatDesc(WindowsMediaLib.Defs.MediaType.Audio, x, y, Nothing, stb, intSize)
                        stb = New System.Text.StringBuilder(intSize)
                        CType(imgr, WindowsMediaLib.IWMCodecInfo2).GetCodecFormatDesc(WindowsMediaLib.Defs.MediaType.Audio, x, y, Nothing, stb, intSize)
                        lstFormats.Add(stb.ToString)
                    Next
                    objCodec.SubCodecs = lstFormats.ToArray
                    lstCodecs.Add(objCodec)
                Next
                Return lstCodecs.ToArray
            Catch ex As Exception
                Return Nothing
            Finally
                lstCodecs = Nothing
                lstFormats = Nothing
                If imgr IsNot Nothing Then
                    Marshal.ReleaseComObject(imgr)
                End If
                imgr = Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Index into Codecs; together with CurrentCodecFormatIndex it picks the format used for stream
    ''' 2.
    ''' </summary>
    Public Property CurrentCodecIndex As Integer Implements IAudioCodec.CurrentCodecIndex

        Set(value As Integer)
            mintCodecIndex = value
            SetEncoderSettings()
        End Set
        Get
            Return mintCodecIndex
        End Get
    End Property
    Public ReadOnly Property Format As AudioFormat Implements IAudioCodec.Format
        Get
            Return AudioFormat.WindowsMedia
        End Get
    End Property
    ''' <summary>
    ''' Index into SubCodecs of the chosen codec; if GetCodecFormat fails for this pair, the method
    ''' exits with no audio stream.
    ''' </summary>
    Public Property CurrentCodecFormatIndex As Integer Implements ICodec.CurrentCodecFormatIndex
        Set(value As Integer)
            mintCodecFormatIndex = value
            SetEncoderSettings()
        End Set
        Get
            Return mintCodecFormatIndex
        End Get
    End Property
    ''' <summary>
    ''' Private, reachable only through IAudioCodec; these values are never read, because the chosen
    ''' codec format supplies bitrate, frequency and mode.
    ''' </summary>
    <Obsolete()> Private Property Bitrate As IAudioCodec.AudioBitrate = IAudioCodec.AudioBitrate.OneNintyTwo Implements IAudioCodec.Bitrate
    <Obsolete()> Private Property Frequency As IAudioCodec.AudioFrequency = IAudioCodec.AudioFrequency.FortyFour Implements IAudioCodec.Frequency
    <Obsolete()> Private Property Mode As IAudioCodec.AudioMode = IAudioCodec.AudioMode.Stereo Implements IAudioCodec.Mode
#End Region 'Public Properties

#Region "Encoder Properties Set"
    ''' <summary>
    ''' If an IBaseFilter is set, and settings are sufficient, encoder settings are applied.
    ''' </summary>
    Private Sub SetEncoderSettings()
        ' Shares the PTProfile profile with the video class and replaces only audio streams, so
        ' the video stream survives. Any other profile is replaced by an empty one. Every failure
        ' is swallowed, leaving the filter with the last profile it accepted.
        Dim imgp As WindowsMediaLib.IWMProfileManager = Nothing
        Dim imgpr As WindowsMediaLib.IWMProfile = Nothing
        Dim imgsc As WindowsMediaLib.IWMStreamConfig2 = Nothing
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
            ' The returned graph reference is counted and must be released.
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
                ' ends only after a pass that removes nothing.
                blnProfileIsModified = False
                'Enum active profile streams for existing Audio Sample Stream
                imgpr.GetStreamCount(intStreamCount)
                For intProfileStream = 0 To intStreamCount - 1
                    imgpr.GetStream(intProfileStream, imgsc)
                    If Not imgsc Is Nothing Then
                        'Check active stream format GUID for Audio
                        Dim guidStreamMediaType As System.Guid = Nothing
                        imgsc.GetStreamType(guidStreamMediaType)
                        If guidStreamMediaType = Defs.MediaType.Audio Then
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
                            'Stream is active, and a valid stream, but not of audio type. Release it.
                            Marshal.ReleaseComObject(imgsc)
                            imgsc = Nothing
                        End If
                    End If
                Next

            Loop While blnProfileIsModified

            'Get the Audio stream object
            Try
                'Normally triggers an error
                CType(imgp, WindowsMediaLib.IWMCodecInfo2).GetCodecFormat(WindowsMediaLib.Defs.MediaType.Audio, mintCodecIndex, mintCodecFormatIndex, imgsc)
            Catch ex As Exception

            End Try
            'No audio stream format created, exit
            If imgsc Is Nothing Then Exit Sub

            'Sets the stream number
            imgsc.SetStreamNumber(CShort(2))
            'Audio Stream data set, add stream to profile, and configure profile.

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

#Region "Functions"
    <Obsolete()> Private Sub ShowDialog() Implements ICodec.ShowDialog

    End Sub
#End Region 'Functions

End Class
End Namespace
