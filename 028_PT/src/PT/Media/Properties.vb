' Edits the picture, device and codec settings of a live capture object or a playback object. Live
' or Playback must be assigned before the form loads; Load then fills the lists from the shared
' device and codec collections, selects the entries that match the current state and snapshots the
' original values. Slider, check box and device changes reach the edited object at once, while the
' live codec choices are assigned only on OK, and Cancel writes the snapshot back. Selecting an
' item often selects items in other lists, so one action can cascade through several
' SelectedIndexChanged handlers. ReadConditioning and SetConditioning convert between integer
' slider positions and fractional device values.
Namespace PT.Media
Public Class Properties

    ''' <summary>
    ''' The object being edited. When both are set, Load and the shared slider, check box and reset
    ''' handlers act on mptlLive, because they test it first and reach mptpPlayback only in the
    ''' ElseIf branch.
    ''' </summary>
    Private mptlLive As PTLive = Nothing, _
            mptpPlayback As PTPlayback = Nothing

    ''' <summary>
    ''' Snapshot taken near the end of Load and written back by cmdCancel_Click; the two rendering
    ''' flags and the four picture values are captured for both live and playback.
    ''' </summary>
    Private mbolOrigKeepNativeSize As Boolean = False, _
            mbolOrigKeepAspectRatio As Boolean = False
    Private msngOrigBrightness As Single = 0.0F, _
            msngOrigSaturation As Single = 0.0F, _
            msngOrigContrast As Single = 0.0F, _
            msngOrigHue As Single = 0.0F
    ''' <summary>
    ''' Captured only in the playback branch of Load and restored only for playback, so it keeps its
    ''' initial 0 while a live object is being edited.
    ''' </summary>
    Private mintOrigVolume As Integer = 0
    ''' <summary>
    ''' Live-only snapshot of the current device's media type, read only when a video device was
    ''' current at load; otherwise it stays Nothing.
    ''' </summary>
    Private mmtypOrigMediaType As MediaType = Nothing
    ''' <summary>
    ''' Live-only snapshot. The pin is captured only when a video device was current at load, and
    ''' Cancel applies the pin and media type only if a device is current after the devices have
    ''' been switched back.
    ''' </summary>
    Private mpinOrigPin As PinInfo = Nothing, _
            madevOrigAudioDevice As PTCaptureDevice = Nothing, _
            mvdevOrigVideoDevice As PTCaptureDevice = Nothing

    ''' <summary>
    ''' Starts True so that Move and Resize events raised before Load has restored the saved
    ''' location are not written to settings; Load clears it just after assigning Location, so the
    ''' move caused by that restore is itself ignored.
    ''' </summary>
    Private mbolIgnoreSizeSave As Boolean = True

    ''' <summary>
    ''' Assigning Live refreshes only the four picture sliders through ReadConditioning; the device,
    ''' codec and format lists are filled only in Properties_Load, so the property has to be set
    ''' before the form loads for those lists to reflect it.
    ''' </summary>
    Public Property Live() As PTLive
        Get
            Return mptlLive
        End Get
        Set(ByVal Value As PTLive)
            mptlLive = Value
            'ReadConditioning will dis/enable objects based on if the Live/Playback are set
            If mptlLive IsNot Nothing Then
                ReadConditioning(mptlLive.Rendering)
            Else
                ReadConditioning(Nothing)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Works like Live, and in addition maps the playback volume onto trkVolume and enables or
    ''' disables that slider.
    ''' </summary>
    Public Property Playback() As PTPlayback
        Get
            Return mptpPlayback
        End Get
        Set(ByVal Value As PTPlayback)
            mptpPlayback = Value
            'ReadConditioning will dis/enable objects based on if the Live/Playback are set
            If mptpPlayback IsNot Nothing Then
                ' Volume runs from -10000 to 0 and is mapped onto slider positions: a volume of
                ' -2500 gives (-2500 + 10000) / 100 = 75, and trkVolume_ValueChanged maps 75 back
                ' to 75 * 100 - 10000 = -2500. Because mptpPlayback is already assigned, setting
                ' trkVolume.Value fires that handler, which writes the mapped value straight back
                ' to the playback volume.
                ReadConditioning(mptpPlayback.Rendering)
                'Set volume controls
                trkVolume.Enabled = True
                'Range goes from -10000 to 0
                trkVolume.Value = (mptpPlayback.Volume + 10000) / 100
            Else
                ' With no playback the slider is parked at its minimum before being disabled;
                ' trkVolume_ValueChanged exits at once because mptpPlayback is already Nothing.
                ReadConditioning(Nothing)
                'Set volume controls
                trkVolume.Value = trkVolume.Minimum
                trkVolume.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dropping the references makes any handler raised while the form is being torn down see
    ''' Nothing and exit early. The fields are cleared directly rather than through Live and
    ''' Playback, so ReadConditioning does not run here.
    ''' </summary>
    Private Sub Properties_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            'Clear media objects
            mptlLive = Nothing
            mptpPlayback = Nothing
        Catch ex As Exception
            MessageBox.Show("Error in Properties_FormClosing." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the whole dialog from whichever object is set, preferring Live. Selecting items below
    ''' raises the SelectedIndexChanged handlers immediately, so the order of population matters:
    ''' any list a handler reads must already be filled when a selection in another list triggers
    ''' it.
    ''' </summary>
    Private Sub Properties_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' All loading runs inside this Using block, so the object is disposed even when an
            ' exception jumps to the Catch below.
            Using hg As New HourGlass
                FontSet(Me)

                ' Restores the last saved position while mbolIgnoreSizeSave is still True, so the
                ' Move event this assignment raises is not saved again.
                Location = My.Settings.LastPropertiesLocation
                mbolIgnoreSizeSave = False

                'First we need to enable and disable objects as appropriate, then activate them

                'Clear
                cboVideoDevices.Items.Clear()
                ' Every list is emptied first, so a second load of the same form rebuilds them
                ' instead of appending duplicates.
                cboAudioDevices.Items.Clear()
                cboVideoCodecs.Items.Clear()
                cboAudioCodecs.Items.Clear()
                cboPins.Items.Clear()

                cboAudioBitrate.Items.Clear()
                cboAudioFrequency.Items.Clear()
                cboAudioMode.Items.Clear()

                cboAudioFormats.Items.Clear()
                cboVideoFormats.Items.Clear()

                cboAudioSubFormats.Items.Clear()

                cboVideoFrameRate.Items.Clear()
                cboMediaTypes.Items.Clear()

                'Check for objects
                If mptlLive IsNot Nothing Then

                    'Populate Codecs
                    For Each c As IVideoCodec In PTLive.VideoCodecs
                        ' PTLive.VideoCodecs and PTLive.AudioCodecs are read through the type
                        ' name, so the lists hold the shared codec collections rather than codecs
                        ' belonging to mptlLive.
                        cboVideoCodecs.Items.Add(c)
                    Next
                    ' Both codec lists are filled before either is selected. Selecting a video
                    ' codec below fires cboVideoCodecs_SelectedIndexChanged, which searches
                    ' cboAudioCodecs.Items for a partner codec; with an empty audio list no
                    ' partner would be chosen.
                    For Each c As IAudioCodec In PTLive.AudioCodecs
                        cboAudioCodecs.Items.Add(c)
                    Next

                    'Select Codecs
                    For Each vc As IVideoCodec In cboVideoCodecs.Items
                        ' Codecs are matched by Format, not by reference, so the listed entry
                        ' whose Format equals the live codec's is selected. The loop does not stop
                        ' at a match, so if several entries share a Format the last one wins.
                        If Not mptlLive Is Nothing AndAlso Not mptlLive.VideoCodec Is Nothing AndAlso _
                           vc.Format = mptlLive.VideoCodec.Format Then
                            cboVideoCodecs.SelectedItem = vc
                        End If
                    Next
                    ' This selection can replace the audio partner chosen by the video handler
                    ' above, and it fires cboAudioCodecs_SelectedIndexChanged, which may in turn
                    ' change the video selection for the codec types it pairs.
                    For Each ac As IAudioCodec In cboAudioCodecs.Items
                        If Not mptlLive Is Nothing AndAlso Not mptlLive.AudioCodec Is Nothing AndAlso _
                           ac.Format = mptlLive.AudioCodec.Format Then
                            cboAudioCodecs.SelectedItem = ac
                        End If
                    Next

                    'Populate media controls
                    Dim wmac As New WindowsMediaAudio

                    ' A new WindowsMediaAudio object is created just to enumerate its format list;
                    ' each ICodec.Codec carries an Index that is compared with the live audio
                    ' codec's CurrentCodecIndex.
                    For Each c As ICodec.Codec In wmac.Codecs
                        cboAudioFormats.Items.Add(c)
                        'Check for currently selected audio codec format
                        If Not mptlLive Is Nothing AndAlso Not mptlLive.AudioCodec Is Nothing AndAlso _
                           mptlLive.AudioCodec.CurrentCodecIndex = c.Index Then
                            ' Setting this fires cboAudioFormats_SelectedIndexChanged, which
                            ' clears cboAudioSubFormats and refills it from c.SubCodecs, so the
                            ' sub-format strings already exist when the loop below selects one.
                            cboAudioFormats.SelectedItem = c
                            ' Sub-formats have no index of their own; their position in SubCodecs
                            ' is what is compared with CurrentCodecFormatIndex. With three strings
                            ' and CurrentCodecFormatIndex 2, the third string is selected.
                            Dim SubIndex As Integer = 0
                            For Each sc As String In c.SubCodecs
                                If SubIndex = mptlLive.AudioCodec.CurrentCodecFormatIndex Then
                                    cboAudioSubFormats.SelectedItem = sc
                                    Exit For
                                End If
                                SubIndex += 1
                            Next
                        End If
                    Next

                    ' Video formats follow the same Index matching as audio formats, without a
                    ' sub-format level.
                    Dim wmvc As New WindowsMediaVideo

                    For Each c As ICodec.Codec In wmvc.Codecs
                        cboVideoFormats.Items.Add(c)
                        'Check for currently selected video codec format
                        If Not mptlLive Is Nothing AndAlso Not mptlLive.VideoCodec Is Nothing AndAlso _
                           mptlLive.VideoCodec.CurrentCodecIndex = c.Index Then
                            cboVideoFormats.SelectedItem = c
                        End If
                    Next

                    ' Every value of the bitrate enumeration is listed, whatever the codec
                    ' supports. Selecting the live codec's value fires
                    ' cboAudioBitrate_SelectedIndexChanged, which compares it with the codec
                    ' selected in cboAudioCodecs and writes to that codec only on a difference.
                    For Each b As IAudioCodec.AudioBitrate In _
                        System.Enum.GetValues(GetType(IAudioCodec.AudioBitrate))
                        cboAudioBitrate.Items.Add(b)
                        If Not mptlLive Is Nothing AndAlso Not mptlLive.AudioCodec Is Nothing AndAlso _
                           mptlLive.AudioCodec.Bitrate = b Then
                            cboAudioBitrate.SelectedItem = b
                        End If
                    Next
                    ' Mode and frequency are listed and selected the same way as bitrate.
                    For Each m As IAudioCodec.AudioMode In _
                        System.Enum.GetValues(GetType(IAudioCodec.AudioMode))
                        cboAudioMode.Items.Add(m)
                        If Not mptlLive Is Nothing AndAlso Not mptlLive.AudioCodec Is Nothing AndAlso _
                           mptlLive.AudioCodec.Mode = m Then
                            cboAudioMode.SelectedItem = m
                        End If
                    Next
                    For Each f As IAudioCodec.AudioFrequency In _
                        System.Enum.GetValues(GetType(IAudioCodec.AudioFrequency))
                        cboAudioFrequency.Items.Add(f)
                        If Not mptlLive Is Nothing AndAlso Not mptlLive.AudioCodec Is Nothing AndAlso _
                           mptlLive.AudioCodec.Frequency = f Then
                            cboAudioFrequency.SelectedItem = f
                        End If
                    Next

                    ' The frame-rate list is fixed to 25, 29.97 and 30, added as Single so that
                    ' SetVideoDeviceUI can match the device's FrameRate against them by value. It
                    ' has to be filled before the device loop, because selecting a device calls
                    ' SetVideoDeviceUI.
                    Dim fr As Single = 25
                    cboVideoFrameRate.Items.Add(fr)
                    fr = 29.97
                    cboVideoFrameRate.Items.Add(fr)
                    fr = 30
                    cboVideoFrameRate.Items.Add(fr)

                    'Populate inputs
                    cboVideoDevices.Items.Add("[None]")
                    ' IgnoredDevices holds friendly names separated by semicolons; a video device
                    ' whose FriendlyName equals one of them exactly is left out of the list. Audio
                    ' devices are not filtered this way.
                    Dim vInput As New Generic.List(Of String)(My.Settings.IgnoredDevices.Split(";"))
                    For Each vdev As PTCaptureDevice In PTLive.VideoDevices
                        If Not vInput.Contains(vdev.FriendlyName) Then
                            cboVideoDevices.Items.Add(vdev)
                            ' This = is PTCaptureDevice's own equality operator. When the current
                            ' device is found, SetVideoDeviceUI fills the pins, media types and
                            ' frame rate for it.
                            If Not mptlLive Is Nothing AndAlso mptlLive.CurrentVideoDevice = vdev Then
                                cboVideoDevices.SelectedItem = vdev
                                'Update UI
                                SetVideoDeviceUI()
                            End If
                        End If
                    Next
                    ' If the current device was not listed, for example because its name is in
                    ' IgnoredDevices, the [None] entry at index 0 is selected. That fires
                    ' cboVideoDevices_SelectedIndexChanged, which sees a String rather than a
                    ' PTCaptureDevice and sets CurrentVideoDevice to Nothing.
                    If cboVideoDevices.SelectedIndex < 0 Then
                        cboVideoDevices.SelectedIndex = 0
                        'Update UI
                        SetVideoDeviceUI()
                    End If

                    ' [None] is again the first entry; choosing it later clears the live audio
                    ' device in cboAudioDevices_SelectedIndexChanged.
                    cboAudioDevices.Items.Add("[None]")
                    For Each adev As PTCaptureDevice In PTLive.AudioDevices
                        cboAudioDevices.Items.Add(adev)
                        If Not mptlLive Is Nothing AndAlso mptlLive.CurrentAudioDevice = adev Then
                            cboAudioDevices.SelectedItem = adev
                        End If
                    Next
                    If cboAudioDevices.SelectedIndex < 0 Then
                        cboAudioDevices.SelectedIndex = 0
                    End If

                    'Read conditioning settings
                    ReadConditioning(mptlLive.Rendering)

                    ' Setting Checked raises the CheckedChanged handlers, which write the same
                    ' values straight back to mptlLive.Rendering.
                    chkAspectRatio.Enabled = True
                    chkNativeSize.Enabled = True
                    chkAspectRatio.Checked = mptlLive.Rendering.KeepAspectRatio
                    chkNativeSize.Checked = mptlLive.Rendering.KeepNativeSize

                    'Set volume controls
                    trkVolume.Value = trkVolume.Minimum
                    trkVolume.Enabled = False

                    'Disable objects if we only have 1 choice, then the [xx] choice
                    cboVideoDevices.Enabled = cboVideoDevices.Items.Count > 1
                    ' Because [None] is added first to each device list, a count of 1 means no
                    ' real device is listed, and the list is disabled.
                    cboAudioDevices.Enabled = cboAudioDevices.Items.Count > 1

                    'Disable objects if you can't change them
                    cboVideoCodecs.Enabled = cboVideoDevices.Enabled
                    ' The codec and frame-rate lists can be changed only when there is a real
                    ' device to choose, so they copy the enabled state just computed.
                    cboVideoFrameRate.Enabled = cboVideoDevices.Enabled
                    cboAudioCodecs.Enabled = cboAudioDevices.Enabled

                    'Setup trkVideoBitrate
                    If trkVideoBitrate.Enabled And Not mptlLive.VideoCodec Is Nothing Then
                        ' TrackBar.Value throws when set outside Minimum..Maximum, so the live
                        ' bitrate is clamped first: with a range of 100..1000, a bitrate of 50
                        ' puts the slider at 100. The range and Enabled state were set by
                        ' cboVideoCodecs_SelectedIndexChanged when the codec was selected above,
                        ' and a changed Value fires trkVideoBitrate_ValueChanged, which writes it
                        ' to the selected codec.
                        If mptlLive.VideoCodec.Bitrate < trkVideoBitrate.Minimum Then
                            trkVideoBitrate.Value = trkVideoBitrate.Minimum
                        ElseIf mptlLive.VideoCodec.Bitrate > trkVideoBitrate.Maximum Then
                            trkVideoBitrate.Value = trkVideoBitrate.Maximum
                        Else
                            trkVideoBitrate.Value = mptlLive.VideoCodec.Bitrate
                        End If
                    End If

                    'Save orginal settings
                    mbolOrigKeepAspectRatio = mptlLive.Rendering.KeepAspectRatio
                    ' The snapshot is taken after all the selections above have run their
                    ' handlers, so it holds the state as those handlers left it, which is what
                    ' cmdCancel_Click restores.
                    mbolOrigKeepNativeSize = mptlLive.Rendering.KeepNativeSize
                    msngOrigBrightness = mptlLive.Rendering.Brightness
                    msngOrigSaturation = mptlLive.Rendering.Saturation
                    msngOrigContrast = mptlLive.Rendering.Contrast
                    msngOrigHue = mptlLive.Rendering.Hue
                    mvdevOrigVideoDevice = mptlLive.CurrentVideoDevice
                    ' Pin and media type belong to the device, so they are read only when a device
                    ' is current.
                    If Not mptlLive.CurrentVideoDevice Is Nothing Then
                        mpinOrigPin = mptlLive.CurrentVideoDevice.Pin
                        mmtypOrigMediaType = mptlLive.CurrentVideoDevice.CurrentMediaType
                    End If
                    madevOrigAudioDevice = mptlLive.CurrentAudioDevice

                ElseIf mptpPlayback IsNot Nothing Then

                    ' Playback has no devices or codecs to choose, so only the picture sliders,
                    ' the two check boxes and the volume can be changed.
                    ReadConditioning(mptpPlayback.Rendering)

                    chkAspectRatio.Enabled = True
                    chkNativeSize.Enabled = True
                    chkAspectRatio.Checked = mptpPlayback.Rendering.KeepAspectRatio
                    chkNativeSize.Checked = mptpPlayback.Rendering.KeepNativeSize

                    'Set volume controls
                    'Range goes from -10000 to 0
                    trkVolume.Value = (mptpPlayback.Volume + 10000) / 100
                    ' The Value assignment above has already pushed the mapped volume back through
                    ' trkVolume_ValueChanged; enabling the slider afterwards does not change that.
                    trkVolume.Enabled = True

                    'Disable objects
                    cboVideoDevices.Enabled = False
                    ' The same set of recording controls is disabled in the no-object branch
                    ' below; a control added to one list belongs in the other as well.
                    cboPins.Enabled = False
                    cboAudioDevices.Enabled = False
                    cboVideoCodecs.Enabled = False
                    cmdVideoShowDialog.Enabled = False
                    cboVideoFormats.Enabled = False
                    cboMediaTypes.Enabled = False
                    trkVideoBitrate.Enabled = False
                    cboVideoFrameRate.Enabled = False
                    cboAudioCodecs.Enabled = False
                    cmdAudioShowDialog.Enabled = False
                    cboAudioBitrate.Enabled = False
                    cboAudioFrequency.Enabled = False
                    cboAudioMode.Enabled = False
                    cboAudioFormats.Enabled = False
                    cboAudioSubFormats.Enabled = False

                    'Save orginal settings
                    mbolOrigKeepAspectRatio = mptpPlayback.Rendering.KeepAspectRatio
                    mbolOrigKeepNativeSize = mptpPlayback.Rendering.KeepNativeSize
                    msngOrigBrightness = mptpPlayback.Rendering.Brightness
                    msngOrigSaturation = mptpPlayback.Rendering.Saturation
                    msngOrigContrast = mptpPlayback.Rendering.Contrast
                    msngOrigHue = mptpPlayback.Rendering.Hue
                    ' Volume is snapshotted only in this branch; the live branch leaves
                    ' mintOrigVolume untouched.
                    mintOrigVolume = mptpPlayback.Volume
                Else

                    ' With neither object set the form is read-only: the sliders, check boxes,
                    ' volume and every recording control are disabled.
                    ReadConditioning(Nothing)

                    chkAspectRatio.Enabled = False
                    chkNativeSize.Enabled = False

                    'Set volume controls
                    trkVolume.Value = trkVolume.Minimum
                    trkVolume.Enabled = False

                    'Disable objects
                    cboVideoDevices.Enabled = False
                    cboPins.Enabled = False
                    cboAudioDevices.Enabled = False
                    cboVideoCodecs.Enabled = False
                    cmdVideoShowDialog.Enabled = False
                    cboVideoFormats.Enabled = False
                    cboMediaTypes.Enabled = False
                    trkVideoBitrate.Enabled = False
                    cboVideoFrameRate.Enabled = False
                    cboAudioCodecs.Enabled = False
                    cmdAudioShowDialog.Enabled = False
                    cboAudioBitrate.Enabled = False
                    cboAudioFrequency.Enabled = False
                    cboAudioMode.Enabled = False
                    cboAudioFormats.Enabled = False
                    cboAudioSubFormats.Enabled = False

                End If

            End Using

        Catch ex As Exception
            ' After reporting, the four device and codec lists are emptied and disabled; the
            ' sliders, check boxes and format lists keep whatever state they had reached when the
            ' exception occurred.
            MessageBox.Show("Error in Properties_Load." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            cboVideoDevices.Items.Clear()
            cboAudioDevices.Items.Clear()
            cboVideoCodecs.Items.Clear()
            cboAudioCodecs.Items.Clear()
            cboVideoDevices.Enabled = False
            cboAudioDevices.Enabled = False
            cboVideoCodecs.Enabled = False
            cboAudioCodecs.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Handles both Move and Resize and stores only the Location. It saves only when the window is
    ''' in Normal state, visible and past the point in Load where mbolIgnoreSizeSave is cleared, so
    ''' minimized or maximized positions are never stored.
    ''' </summary>
    Private Sub Properties_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move, Me.Resize
        If Me.WindowState = FormWindowState.Normal And Me.Visible And Not mbolIgnoreSizeSave Then
            ' Settings are saved on every qualifying event, so dragging the window writes them
            ' repeatedly.
            My.Settings.LastPropertiesLocation = Me.Location
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Adjusts the codec object selected in cboVideoCodecs directly; that object is handed to
    ''' mptlLive only in cmdOK_Click. Playback has no codec, so the handler exits for it.
    ''' </summary>
    Private Sub trkVideoBitrate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkVideoBitrate.ValueChanged
        Try
            'Check for objects
            If mptlLive Is Nothing Then Exit Sub
            If cboVideoCodecs.SelectedItem Is Nothing Then Exit Sub
            'Set this codec's bitrate
            CType(cboVideoCodecs.SelectedItem, IVideoCodec).Bitrate = trkVideoBitrate.Value
        Catch ex As Exception
            MessageBox.Show("Error in trkVideoBitrate_ValueChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of the mapping in the Playback setter and Load: slider 0 gives a volume of -10000
    ''' and slider 100 gives 0. With a live object nothing is written, because the handler exits
    ''' when mptpPlayback is Nothing.
    ''' </summary>
    Private Sub trkVolume_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkVolume.ValueChanged
        Try
            'Check for objects
            If mptpPlayback Is Nothing Then Exit Sub
            'Range goes from -10000 to 0
            mptpPlayback.Volume = (trkVolume.Value * 100) - 10000
        Catch ex As Exception
            MessageBox.Show("Error in trkVolume_ValueChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' One handler for all four picture sliders. It works out which adjustment the sender stands
    ''' for and passes the raw integer position to SetConditioning, which scales it back to device
    ''' units.
    ''' </summary>
    Private Sub trkTrackBars_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles trkHue.ValueChanged, trkSaturation.ValueChanged, trkContrast.ValueChanged, trkBrightness.ValueChanged
        ' NewType starts as Brightness, so a PTTrackbar whose name matches none of the four cases
        ' is treated as brightness.
        Dim NewValue As Single = 0.0F, NewType As IPTProcAmp.ProcAmpType = IPTProcAmp.ProcAmpType.Brightness
        Try
            'Do On-Stream type stuff here
            'Check for objects
            If sender Is Nothing Then Exit Sub
            ' The type test is exact, so a control of a class derived from PTTrackbar is ignored.
            If Not sender.GetType.Equals(GetType(PTTrackbar)) Then Exit Sub

            'Convert int value to Single
            NewValue = CType(sender, PTTrackbar).Value

            ' Names are upper-cased on both sides, so the match does not depend on letter case.
            Select Case CType(sender, PTTrackbar).Name.ToUpper
                Case trkBrightness.Name.ToUpper
                    NewType = IPTProcAmp.ProcAmpType.Brightness
                Case trkContrast.Name.ToUpper
                    NewType = IPTProcAmp.ProcAmpType.Contrast
                Case trkHue.Name.ToUpper
                    NewType = IPTProcAmp.ProcAmpType.Hue
                Case trkSaturation.Name.ToUpper
                    NewType = IPTProcAmp.ProcAmpType.Saturation
            End Select

            ' The Boolean from SetConditioning is not used; an unsupported or out-of-range value
            ' leaves the device as it was while the slider keeps its new position.
            If Not mptlLive Is Nothing Then
                SetConditioning(NewValue, NewType, mptlLive.Rendering)
            ElseIf Not mptpPlayback Is Nothing Then
                SetConditioning(NewValue, NewType, mptpPlayback.Rendering)
            End If
        Catch ex As Exception
            MessageBox.Show("Error in trkTrackBars_ValueChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the chosen rate to the current live device, then copies the device's FrameRate, read
    ''' back after the assignment, to the selected video codec. Errors are swallowed, so if the
    ''' device rejects the rate the codec is not updated and no message appears.
    ''' </summary>
    Private Sub cboVideoFrameRate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboVideoFrameRate.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                'Check for object
                If mptlLive Is Nothing Then Exit Sub
                If mptlLive.CurrentVideoDevice Is Nothing Then Exit Sub
                'Set frame rate
                mptlLive.CurrentVideoDevice.FrameRate = CType(cboVideoFrameRate.SelectedItem, Single)
                'Sync codec frame rate
                If cboVideoCodecs.SelectedItem IsNot Nothing Then
                    CType(cboVideoCodecs.SelectedItem, IVideoCodec).FrameRate = mptlLive.CurrentVideoDevice.FrameRate
                End If
            End Using
        Catch ex As Exception
            'Eat the error
        End Try
    End Sub
    ''' <summary>
    ''' Compares with Equals before assigning, so reselecting the device's current media type, as
    ''' SetVideoDeviceUI does while filling the list, does not reapply it. Errors are swallowed.
    ''' </summary>
    Private Sub cboMediaTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboMediaTypes.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                'Check for object
                If mptlLive Is Nothing Then Exit Sub
                If mptlLive.CurrentVideoDevice Is Nothing Then Exit Sub
                'Set media type
                If Not cboMediaTypes.SelectedItem.Equals(mptlLive.CurrentVideoDevice.CurrentMediaType) Then
                    mptlLive.CurrentVideoDevice.CurrentMediaType = cboMediaTypes.SelectedItem
                End If
            End Using
        Catch ex As Exception
            'Eat the error
        End Try
    End Sub

    ''' <summary>
    ''' The codec's format index is written only when it differs from the chosen entry's Index, so
    ''' the selection made during Load does not rewrite an unchanged value.
    ''' </summary>
    Private Sub cboVideoFormats_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboVideoFormats.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive Is Nothing Then Exit Sub
                If cboVideoCodecs.SelectedItem Is Nothing Then Exit Sub
                'Set the video codec format
                If CType(cboVideoCodecs.SelectedItem, IVideoCodec).CurrentCodecIndex <> CType(cboVideoFormats.SelectedItem, ICodec.Codec).Index Then
                    CType(cboVideoCodecs.SelectedItem, IVideoCodec).CurrentCodecIndex = CType(cboVideoFormats.SelectedItem, ICodec.Codec).Index
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboVideoFormats_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The sub-format index is the position of the selected string in the current format's
    ''' SubCodecs; choosing the second string writes CurrentCodecFormatIndex = 1. Duplicate strings
    ''' resolve to the first one, because the loop stops at the first match.
    ''' </summary>
    Private Sub cboAudioSubFormats_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboAudioSubFormats.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive Is Nothing Then Exit Sub
                If cboAudioCodecs.SelectedItem Is Nothing Then Exit Sub

                'Only set the audio codec sub format here

                Dim Index As Integer = 0
                For Each sc As String In CType(cboAudioFormats.SelectedItem, ICodec.Codec).SubCodecs
                    If cboAudioSubFormats.SelectedItem.ToString = sc Then
                        If CType(cboAudioCodecs.SelectedItem, IAudioCodec).CurrentCodecFormatIndex <> Index Then
                            CType(cboAudioCodecs.SelectedItem, IAudioCodec).CurrentCodecFormatIndex = Index
                        End If
                        Exit For
                    End If
                    Index += 1
                Next
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboAudioSubFormats_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the sub-format list before anything else, so it is refreshed even for playback or
    ''' with no audio codec selected. The entry at the codec's current CurrentCodecFormatIndex is
    ''' reselected, which fires cboAudioSubFormats_SelectedIndexChanged with a matching index, so
    ''' nothing is rewritten there.
    ''' </summary>
    Private Sub cboAudioFormats_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboAudioFormats.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                ' Clearing first keeps the sub-format list from mixing entries of two formats.
                cboAudioSubFormats.Items.Clear()
                Dim Index As Integer = 0
                For Each sc As String In CType(cboAudioFormats.SelectedItem, ICodec.Codec).SubCodecs
                    cboAudioSubFormats.Items.Add(sc)
                    If Not mptlLive Is Nothing AndAlso Not cboAudioCodecs.SelectedItem Is Nothing AndAlso _
                       CType(cboAudioCodecs.SelectedItem, IAudioCodec).CurrentCodecFormatIndex = Index Then
                        cboAudioSubFormats.SelectedItem = sc
                    End If
                    Index += 1
                Next
                ' The format index is written only after the list is rebuilt; for playback or with
                ' no audio codec selected, only the list changes.
                If mptlLive Is Nothing Then Exit Sub
                If cboAudioCodecs.SelectedItem Is Nothing Then Exit Sub
                'Also set the audio codec format
                If CType(cboAudioCodecs.SelectedItem, IAudioCodec).CurrentCodecIndex <> CType(cboAudioFormats.SelectedItem, ICodec.Codec).Index Then
                    CType(cboAudioCodecs.SelectedItem, IAudioCodec).CurrentCodecIndex = CType(cboAudioFormats.SelectedItem, ICodec.Codec).Index
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboAudioFormats_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Mode, frequency and bitrate share one pattern: the chosen enumeration value is written to
    ''' the selected audio codec only when it differs. The comparison uses the Object-typed
    ''' SelectedItem directly, which Visual Basic resolves by late binding.
    ''' </summary>
    Private Sub cboAudioMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboAudioMode.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive Is Nothing Then Exit Sub
                If cboAudioCodecs.SelectedItem Is Nothing Then Exit Sub
                If CType(cboAudioCodecs.SelectedItem, IAudioCodec).Mode <> cboAudioMode.SelectedItem Then
                    CType(cboAudioCodecs.SelectedItem, IAudioCodec).Mode = CType(cboAudioMode.SelectedItem, IAudioCodec.AudioMode)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboAudioMode_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub cboAudioFrequency_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboAudioFrequency.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive Is Nothing Then Exit Sub
                If cboAudioCodecs.SelectedItem Is Nothing Then Exit Sub
                If CType(cboAudioCodecs.SelectedItem, IAudioCodec).Frequency <> cboAudioFrequency.SelectedItem Then
                    CType(cboAudioCodecs.SelectedItem, IAudioCodec).Frequency = CType(cboAudioFrequency.SelectedItem, IAudioCodec.AudioFrequency)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboAudioFrequency_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub cboAudioBitrate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboAudioBitrate.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive Is Nothing Then Exit Sub
                If cboAudioCodecs.SelectedItem Is Nothing Then Exit Sub
                If CType(cboAudioCodecs.SelectedItem, IAudioCodec).Bitrate <> cboAudioBitrate.SelectedItem Then
                    CType(cboAudioCodecs.SelectedItem, IAudioCodec).Bitrate = CType(cboAudioBitrate.SelectedItem, IAudioCodec.AudioBitrate)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboAudioBitrate_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Adapts the audio detail controls to the chosen codec type and selects a video codec paired
    ''' with it. Changing cboVideoCodecs.SelectedItem fires cboVideoCodecs_SelectedIndexChanged,
    ''' which selects its own audio partner, so the final pair is whatever the two handlers settle
    ''' on.
    ''' </summary>
    Private Sub cboAudioCodecs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboAudioCodecs.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive Is Nothing Then Exit Sub

                If Not cboAudioCodecs.SelectedItem Is Nothing Then
                    ' Select Case True runs the first Case whose TypeOf test passes, so a codec
                    ' object that matches more than one test takes the earlier branch.
                    Select Case True
                        ' Codecs with their own settings dialog enable cmdAudioShowDialog. Only
                        ' the VitecAudio and MP3Audio branches enable bitrate, frequency and mode,
                        ' and only the WindowsMediaAudio branch enables the format and sub-format
                        ' lists.
                        Case TypeOf CType(cboAudioCodecs.SelectedItem, IAudioCodec) Is PT.Media.VorbisAudio
                            cmdAudioShowDialog.Enabled = True
                            cboAudioBitrate.Enabled = False
                            cboAudioFrequency.Enabled = False
                            cboAudioMode.Enabled = False
                            cboAudioFormats.Enabled = False
                            cboAudioSubFormats.Enabled = False
                            ' The first WebMVideo in the video list is selected, if there is one;
                            ' otherwise the video selection stays.
                            For Each c As IVideoCodec In cboVideoCodecs.Items
                                If TypeOf (c) Is PT.Media.WebMVideo Then
                                    cboVideoCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        Case TypeOf CType(cboAudioCodecs.SelectedItem, IAudioCodec) Is PT.Media.WavAudio
                            cmdAudioShowDialog.Enabled = True
                            cboAudioBitrate.Enabled = False
                            cboAudioFrequency.Enabled = False
                            cboAudioMode.Enabled = False
                            cboAudioFormats.Enabled = False
                            cboAudioSubFormats.Enabled = False
                            ' WAV is also MJPEG video's audio, so MJPEG stays selected.
                            For Each c As IVideoCodec In cboVideoCodecs.Items
                                If TypeOf (c) Is PT.Media.AVIVideo AndAlso Not TypeOf cboVideoCodecs.SelectedItem Is PT.Media.MJPEGVideo Then
                                    cboVideoCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' Pairs with the first ThrivxVideo entry, in the same way as the other
                        ' branches.
                        Case TypeOf CType(cboAudioCodecs.SelectedItem, IAudioCodec) Is PT.Media.ThrivxAudio
                            cmdAudioShowDialog.Enabled = True
                            cboAudioBitrate.Enabled = False
                            cboAudioFrequency.Enabled = False
                            cboAudioMode.Enabled = False
                            cboAudioFormats.Enabled = False
                            cboAudioSubFormats.Enabled = False
                            For Each c As IVideoCodec In cboVideoCodecs.Items
                                If TypeOf (c) Is PT.Media.ThrivxVideo Then
                                    cboVideoCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        Case TypeOf CType(cboAudioCodecs.SelectedItem, IAudioCodec) Is PT.Media.VitecAudio
                            cmdAudioShowDialog.Enabled = True
                            cboAudioBitrate.Enabled = True
                            cboAudioFrequency.Enabled = True
                            cboAudioMode.Enabled = True
                            cboAudioFormats.Enabled = False
                            cboAudioSubFormats.Enabled = False
                            ' Vitec audio is also MPEG-2 video's audio, so MPEG-2 stays selected.
                            For Each c As IVideoCodec In cboVideoCodecs.Items
                                If TypeOf (c) Is PT.Media.VitecMPEG1Video AndAlso Not TypeOf cboVideoCodecs.SelectedItem Is PT.Media.VitecMPEG2Video Then
                                    cboVideoCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' MP3Audio pairs with the first AVIVideo entry, with no exception for the
                        ' currently selected video codec.
                        Case TypeOf CType(cboAudioCodecs.SelectedItem, IAudioCodec) Is PT.Media.MP3Audio
                            cmdAudioShowDialog.Enabled = True
                            cboAudioBitrate.Enabled = True
                            cboAudioFrequency.Enabled = True
                            cboAudioMode.Enabled = True
                            cboAudioFormats.Enabled = False
                            cboAudioSubFormats.Enabled = False
                            For Each c As IVideoCodec In cboVideoCodecs.Items
                                If TypeOf (c) Is PT.Media.AVIVideo Then
                                    cboVideoCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' WindowsMediaAudio has no dialog; its settings come from the format and
                        ' sub-format lists instead.
                        Case TypeOf CType(cboAudioCodecs.SelectedItem, IAudioCodec) Is PT.Media.WindowsMediaAudio
                            cmdAudioShowDialog.Enabled = False
                            cboAudioBitrate.Enabled = False
                            cboAudioFrequency.Enabled = False
                            cboAudioMode.Enabled = False
                            cboAudioFormats.Enabled = True
                            cboAudioSubFormats.Enabled = True
                            For Each c As IVideoCodec In cboVideoCodecs.Items
                                If TypeOf (c) Is PT.Media.WindowsMediaVideo Then
                                    cboVideoCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' Any other codec type gets no detail controls and leaves the video
                        ' selection alone.
                        Case Else
                            cmdAudioShowDialog.Enabled = False
                            cboAudioBitrate.Enabled = False
                            cboAudioFrequency.Enabled = False
                            cboAudioMode.Enabled = False
                            cboAudioFormats.Enabled = False
                            cboAudioSubFormats.Enabled = False
                    End Select

                    ' The enabled lists are moved onto the codec's current values. Each assignment
                    ' fires that list's handler, which writes back only on a difference, so values
                    ' already on the codec are not rewritten.
                    If cboAudioBitrate.Enabled Then cboAudioBitrate.SelectedItem = CType(cboAudioCodecs.SelectedItem, IAudioCodec).Bitrate
                    If cboAudioFrequency.Enabled Then cboAudioFrequency.SelectedItem = CType(cboAudioCodecs.SelectedItem, IAudioCodec).Frequency
                    If cboAudioMode.Enabled Then cboAudioMode.SelectedItem = CType(cboAudioCodecs.SelectedItem, IAudioCodec).Mode
                    ' The format entry is found by matching ci.Index with CurrentCodecIndex;
                    ' selecting it rebuilds the sub-format list through
                    ' cboAudioFormats_SelectedIndexChanged before the block below picks a
                    ' sub-format.
                    If cboAudioFormats.Enabled Then
                        For Each ci As ICodec.Codec In cboAudioFormats.Items
                            If CType(cboAudioCodecs.SelectedItem, IAudioCodec).CurrentCodecIndex = ci.Index Then
                                cboAudioFormats.SelectedItem = ci
                                Exit For
                            End If
                        Next
                    End If
                    ' The sub-format is matched by its position in SubCodecs against
                    ' CurrentCodecFormatIndex, so index 0 selects the first string.
                    If cboAudioSubFormats.Enabled And Not cboAudioFormats.SelectedItem Is Nothing Then
                        Dim Index As Integer = 0
                        For Each sc As String In CType(cboAudioFormats.SelectedItem, ICodec.Codec).SubCodecs
                            If CType(cboAudioCodecs.SelectedItem, IAudioCodec).CurrentCodecFormatIndex = Index Then
                                cboAudioSubFormats.SelectedItem = sc
                                Exit For
                            End If
                            Index += 1
                        Next
                    End If
                Else
                    ' With no audio codec selected, all audio detail controls are disabled and the
                    ' video selection is left as it is.
                    cmdAudioShowDialog.Enabled = False
                    cboAudioBitrate.Enabled = False
                    cboAudioFrequency.Enabled = False
                    cboAudioMode.Enabled = False
                    cboAudioFormats.Enabled = False
                    cboAudioSubFormats.Enabled = False
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboAudioCodecs_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the bitrate slider from the chosen video codec's limits, then enables the controls its
    ''' type supports and selects its audio partner. It exits for playback, where Load has already
    ''' disabled these controls.
    ''' </summary>
    Private Sub cboVideoCodecs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboVideoCodecs.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive Is Nothing Then Exit Sub
                If Not cboVideoCodecs.SelectedItem Is Nothing Then
                    ' Equal minimum and maximum means the bitrate cannot be varied, so the slider
                    ' is parked at its minimum and disabled; a codec reporting 0 and 0 lands here.
                    If CType(cboVideoCodecs.SelectedItem, IVideoCodec).BitrateMinimum = CType(cboVideoCodecs.SelectedItem, IVideoCodec).BitrateMaximum Then
                        trkVideoBitrate.Value = trkVideoBitrate.Minimum
                        trkVideoBitrate.Enabled = False
                    Else
                        'Setup trkVideoBitrate
                        Try
                            ' Minimum is set, then Maximum, then Minimum again, each in its own
                            ' Try. The first Minimum is applied against the slider's old Maximum
                            ' and may be rejected or adjusted; the repeat applies it again once
                            ' the new Maximum is in place.
                            trkVideoBitrate.Minimum = CType(cboVideoCodecs.SelectedItem, IVideoCodec).BitrateMinimum
                        Catch ex As Exception
                        End Try
                        Try
                            trkVideoBitrate.Maximum = CType(cboVideoCodecs.SelectedItem, IVideoCodec).BitrateMaximum
                        Catch ex As Exception
                        End Try
                        Try
                            trkVideoBitrate.Minimum = CType(cboVideoCodecs.SelectedItem, IVideoCodec).BitrateMinimum
                        Catch ex As Exception
                        End Try
                        ' Setting Value fires trkVideoBitrate_ValueChanged when the position
                        ' changes, which writes the same number back to the codec's Bitrate.
                        trkVideoBitrate.Value = CType(cboVideoCodecs.SelectedItem, IVideoCodec).Bitrate
                        ' Ten tick intervals across the range: 100..1100 gives (1100 - 100) / 10 =
                        ' 100. The Double result of / is rounded when stored.
                        trkVideoBitrate.TickFrequency = (trkVideoBitrate.Maximum - trkVideoBitrate.Minimum) / 10
                        trkVideoBitrate.Enabled = True
                    End If

                    Select Case True
                        ' Only WindowsMediaVideo uses the format list; every other recognized type
                        ' uses its dialog instead, and the format entry is found by matching Index
                        ' with CurrentCodecIndex.
                        Case TypeOf CType(cboVideoCodecs.SelectedItem, IVideoCodec) Is PT.Media.WindowsMediaVideo
                            cmdVideoShowDialog.Enabled = False
                            cboVideoFormats.Enabled = True
                            'Select proper format here
                            For Each ci As ICodec.Codec In cboVideoFormats.Items
                                If CType(cboVideoCodecs.SelectedItem, IVideoCodec).CurrentCodecIndex = ci.Index Then
                                    cboVideoFormats.SelectedItem = ci
                                    Exit For
                                End If
                            Next
                            For Each c As IAudioCodec In cboAudioCodecs.Items
                                If TypeOf (c) Is PT.Media.WindowsMediaAudio Then
                                    cboAudioCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' Selecting WavAudio here runs the audio handler's WAV branch, which
                        ' leaves this choice alone because MJPEGVideo is now the selected video
                        ' codec.
                        Case TypeOf CType(cboVideoCodecs.SelectedItem, IVideoCodec) Is PT.Media.MJPEGVideo
                            cboVideoFormats.Enabled = False
                            cmdVideoShowDialog.Enabled = True
                            For Each c As IAudioCodec In cboAudioCodecs.Items
                                If TypeOf (c) Is PT.Media.WavAudio Then
                                    cboAudioCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        Case TypeOf CType(cboVideoCodecs.SelectedItem, IVideoCodec) Is PT.Media.WebMVideo
                            cboVideoFormats.Enabled = False
                            cmdVideoShowDialog.Enabled = True
                            For Each c As IAudioCodec In cboAudioCodecs.Items
                                If TypeOf (c) Is PT.Media.VorbisAudio Then
                                    cboAudioCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' AVIVideo also pairs with WavAudio, whose handler keeps AVIVideo since it
                        ' is already the first AVIVideo entry in the list.
                        Case TypeOf CType(cboVideoCodecs.SelectedItem, IVideoCodec) Is PT.Media.AVIVideo
                            cboVideoFormats.Enabled = False
                            cmdVideoShowDialog.Enabled = True
                            For Each c As IAudioCodec In cboAudioCodecs.Items
                                If TypeOf (c) Is PT.Media.WavAudio Then
                                    cboAudioCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        Case TypeOf CType(cboVideoCodecs.SelectedItem, IVideoCodec) Is PT.Media.ThrivxVideo
                            cboVideoFormats.Enabled = False
                            cmdVideoShowDialog.Enabled = True
                            For Each c As IAudioCodec In cboAudioCodecs.Items
                                If TypeOf (c) Is PT.Media.ThrivxAudio Then
                                    cboAudioCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' Both MPEG video types pair with VitecAudio; that audio handler switches
                        ' to the MPEG-1 entry unless MPEG-2 is already selected, so either choice
                        ' stays.
                        Case TypeOf CType(cboVideoCodecs.SelectedItem, IVideoCodec) Is PT.Media.VitecMPEG1Video, _
                             TypeOf CType(cboVideoCodecs.SelectedItem, IVideoCodec) Is PT.Media.VitecMPEG2Video
                            cboVideoFormats.Enabled = False
                            cmdVideoShowDialog.Enabled = True
                            For Each c As IAudioCodec In cboAudioCodecs.Items
                                If TypeOf (c) Is PT.Media.VitecAudio Then
                                    cboAudioCodecs.SelectedItem = c
                                    Exit For
                                End If
                            Next
                        ' Unrecognized codec types get neither the format list nor the dialog
                        ' button, and the audio selection is left alone.
                        Case Else
                            cboVideoFormats.Enabled = False
                            cmdVideoShowDialog.Enabled = False
                    End Select
                Else
                    ' With no video codec selected, the bitrate slider is parked at its minimum
                    ' and everything codec-specific is disabled.
                    cboVideoFormats.Enabled = False
                    trkVideoBitrate.Value = trkVideoBitrate.Minimum
                    trkVideoBitrate.Enabled = False
                    cmdVideoShowDialog.Enabled = False
                End If
            End Using

        Catch ex As Exception
            MessageBox.Show("Error in cboVideoCodecs_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A PinInfo selection becomes the device's pin and any other item clears it. The type test is
    ''' exact and there is no comparison with the current pin, so each selection change reassigns
    ''' it.
    ''' </summary>
    Private Sub cboPins_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboPins.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive IsNot Nothing AndAlso mptlLive.CurrentVideoDevice IsNot Nothing Then
                    'Set the pin if the selected item is a PinInfo, otherwise clear the pin
                    If cboPins.SelectedItem.GetType.Equals(GetType(PinInfo)) Then
                        mptlLive.CurrentVideoDevice.Pin = CType(cboPins.SelectedItem, PinInfo)
                    Else
                        mptlLive.CurrentVideoDevice.Pin = Nothing
                    End If
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboPins_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Items are either PTCaptureDevice objects or the [None] string; the exact-type test sends
    ''' [None] to the branch that clears the live audio device. Both branches assign only when the
    ''' device actually changes.
    ''' </summary>
    Private Sub cboAudioDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboAudioDevices.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive IsNot Nothing Then
                    'Set the audio device if the selected item is a PTCaptureDevice, otherwise clear the device
                    If cboAudioDevices.SelectedItem.GetType.Equals(GetType(PTCaptureDevice)) Then
                        ' <> is PTCaptureDevice's own inequality operator, so a different object
                        ' that compares equal is not reassigned.
                        If mptlLive.CurrentAudioDevice <> CType(cboAudioDevices.SelectedItem, PTCaptureDevice) Then
                            mptlLive.CurrentAudioDevice = CType(cboAudioDevices.SelectedItem, PTCaptureDevice)
                        End If
                    Else
                        If mptlLive.CurrentAudioDevice IsNot Nothing Then
                            mptlLive.CurrentAudioDevice = Nothing
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboAudioDevices_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Works like the audio device handler, plus a SetVideoDeviceUI refresh, because pins, media
    ''' types, frame rate and the picture sliders depend on the video device.
    ''' </summary>
    Private Sub cboVideoDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cboVideoDevices.SelectedIndexChanged
        Try
            Using hg As New HourGlass
                If mptlLive IsNot Nothing Then
                    'Set the video capture device if the selected item is a PTCaptureDevice, otherwise clear the device
                    If cboVideoDevices.SelectedItem.GetType.Equals(GetType(PTCaptureDevice)) Then
                        If mptlLive.CurrentVideoDevice <> CType(cboVideoDevices.SelectedItem, PTCaptureDevice) Then
                            mptlLive.CurrentVideoDevice = CType(cboVideoDevices.SelectedItem, PTCaptureDevice)
                            'Update UI
                            SetVideoDeviceUI()
                        End If
                    Else
                        If mptlLive.CurrentVideoDevice IsNot Nothing Then
                            mptlLive.CurrentVideoDevice = Nothing
                            'Update UI
                            SetVideoDeviceUI()
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cboVideoDevices_SelectedIndexChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Supplies the display text for list items through the ListControl Format event. String,
    ''' PTCaptureDevice and PinInfo use exact type tests, while codecs, format entries and media
    ''' types use TypeOf, so derived types match too. An item that passes none of the tests keeps
    ''' its default text, and the frame-rate list is not wired here, so its Single values show in
    ''' their default form.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub cbo_Format(ByVal sender As Object, ByVal e As System.Windows.Forms.ListControlConvertEventArgs) _
                Handles cboVideoDevices.Format, cboAudioDevices.Format, _
                        cboVideoCodecs.Format, cboAudioCodecs.Format, _
                        cboVideoFormats.Format, cboAudioFormats.Format, _
                        cboPins.Format, cboAudioMode.Format, cboAudioFrequency.Format, cboAudioBitrate.Format, _
                        cboMediaTypes.Format
        Try
            'Check for object
            If sender Is Nothing Then Exit Sub
            If e.ListItem Is Nothing Then Exit Sub


            'Strings, just show them
            If e.ListItem.GetType.Equals(GetType(String)) Then
                ' Strings such as [None] and the sub-format names are shown as they are.
                e.Value = e.ListItem
                Exit Sub
            End If
            'Capture Devices, try and get them their name
            If e.ListItem.GetType.Equals(GetType(PTCaptureDevice)) Then
                ' Capture devices show their FriendlyName, the same name that IgnoredDevices is
                ' matched against.
                e.Value = CType(e.ListItem, PTCaptureDevice).FriendlyName
                Exit Sub
            End If
            'Pin Information
            If e.ListItem.GetType.Equals(GetType(PinInfo)) Then
                e.Value = (CType(e.ListItem, PinInfo)).Name
                Exit Sub
            End If
            ' Codecs are checked through their interfaces and show the description of their Format
            ' enumeration value.
            If TypeOf (e.ListItem) Is IVideoCodec Then
                e.Value = CType(e.ListItem, IVideoCodec).Format.GetEnumDescription
                Exit Sub
            End If
            If TypeOf (e.ListItem) Is IAudioCodec Then
                e.Value = CType(e.ListItem, IAudioCodec).Format.GetEnumDescription
                Exit Sub
            End If
            ' The three audio enumerations are tested by exact type and shown by their enumeration
            ' descriptions.
            If e.ListItem.GetType.Equals(GetType(IAudioCodec.AudioBitrate)) Then
                e.Value = CType(e.ListItem, IAudioCodec.AudioBitrate).GetEnumDescription
                Exit Sub
            End If
            If e.ListItem.GetType.Equals(GetType(IAudioCodec.AudioFrequency)) Then
                e.Value = CType(e.ListItem, IAudioCodec.AudioFrequency).GetEnumDescription
                Exit Sub
            End If
            If e.ListItem.GetType.Equals(GetType(IAudioCodec.AudioMode)) Then
                e.Value = CType(e.ListItem, IAudioCodec.AudioMode).GetEnumDescription
                Exit Sub
            End If
            If TypeOf (e.ListItem) Is ICodec.Codec Then
                e.Value = CType(e.ListItem, ICodec.Codec).Name
                Exit Sub
            End If
            ' Media types show subtype, video standard and resolution joined by commas, ending
            ' with width x height such as 640x480.
            If TypeOf (e.ListItem) Is MediaType Then
                With CType(e.ListItem, MediaType)
                    e.Value = .MediaSubType.GetEnumDescription & ", " & .VideoStandard.GetEnumDescription & ", " & .Resolution.Width & "x" & .Resolution.Height
                End With
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show("Error in cbo_Format." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the audio codec's own settings dialog; its changes go onto the codec object shown in
    ''' the list, which is assigned to mptlLive only on OK.
    ''' </summary>
    Private Sub cmdAudioShowDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cmdAudioShowDialog.Click
        Try
            'Check for objects
            If mptlLive Is Nothing Then Exit Sub
            If cboAudioCodecs.SelectedItem Is Nothing Then Exit Sub
            'Show the codec's dialog
            CType(cboAudioCodecs.SelectedItem, IAudioCodec).ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Error in cmdAudioShowDialog_Click." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Does for the selected video codec what cmdAudioShowDialog_Click does for the audio codec.
    ''' </summary>
    Private Sub cmdVideoShowDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cmdVideoShowDialog.Click
        Try
            'Check for objects
            If mptlLive Is Nothing Then Exit Sub
            If cboVideoCodecs.SelectedItem Is Nothing Then Exit Sub
            'Show the codec's dialog
            CType(cboVideoCodecs.SelectedItem, IVideoCodec).ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Error in cmdVideoShowDialog_Click." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Passing SetDefault True makes SetConditioning take each adjustment's Default from the device
    ''' info, so the 0.0 values are ignored. ReadConditioning then moves the sliders to the new
    ''' values, and their ValueChanged handler sends those positions back through SetConditioning.
    ''' </summary>
    Private Sub cmdConditioningDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cmdConditioningDefault.Click
        Try
            Using hg As New HourGlass
                If Not mptlLive Is Nothing Then
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Brightness, mptlLive.Rendering, True)
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Contrast, mptlLive.Rendering, True)
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Hue, mptlLive.Rendering, True)
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Saturation, mptlLive.Rendering, True)
                    ReadConditioning(mptlLive.Rendering)
                ElseIf Not mptpPlayback Is Nothing Then
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Brightness, mptpPlayback.Rendering, True)
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Contrast, mptpPlayback.Rendering, True)
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Hue, mptpPlayback.Rendering, True)
                    SetConditioning(0.0, IPTProcAmp.ProcAmpType.Saturation, mptpPlayback.Rendering, True)
                    ReadConditioning(mptpPlayback.Rendering)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in cmdConditioningDefault_Click." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the Load snapshot back to the edited object, then closes. Only values captured in
    ''' Load are restored; settings changed on codec objects through the sliders, lists or codec
    ''' dialogs stay on those objects, which are assigned to mptlLive only by OK.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles cmdCancel.Click
        Try
            If Not mptlLive Is Nothing Then
                'Because everything for live is deferred to OK, not much to do
                'Reset to original live options
                mptlLive.Rendering.KeepAspectRatio = mbolOrigKeepAspectRatio
                mptlLive.Rendering.KeepNativeSize = mbolOrigKeepNativeSize
                mptlLive.Rendering.Brightness = msngOrigBrightness
                mptlLive.Rendering.Saturation = msngOrigSaturation
                mptlLive.Rendering.Contrast = msngOrigContrast
                mptlLive.Rendering.Hue = msngOrigHue
                'Video Device
                If mptlLive.CurrentVideoDevice <> mvdevOrigVideoDevice Then
                    ' The device is switched back before the pin and media type are restored,
                    ' since those are set on whichever device is current afterwards.
                    mptlLive.CurrentVideoDevice = mvdevOrigVideoDevice
                End If
                ' When the original device was Nothing, this check skips the pin and media type
                ' restore.
                If Not mptlLive.CurrentVideoDevice Is Nothing Then
                    mptlLive.CurrentVideoDevice.Pin = mpinOrigPin
                    mptlLive.CurrentVideoDevice.CurrentMediaType = mmtypOrigMediaType
                End If
                'Audio Device
                If mptlLive.CurrentAudioDevice <> madevOrigAudioDevice Then
                    mptlLive.CurrentAudioDevice = madevOrigAudioDevice
                End If
            ElseIf Not mptpPlayback Is Nothing Then
                'Reset to original playback options.
                mptpPlayback.Rendering.KeepAspectRatio = mbolOrigKeepAspectRatio
                ' Playback restores the same rendering values plus the volume; no device or codec
                ' state exists to restore.
                mptpPlayback.Rendering.KeepNativeSize = mbolOrigKeepNativeSize
                mptpPlayback.Rendering.Brightness = msngOrigBrightness
                mptpPlayback.Rendering.Saturation = msngOrigSaturation
                mptpPlayback.Rendering.Contrast = msngOrigContrast
                mptpPlayback.Rendering.Hue = msngOrigHue
                mptpPlayback.Volume = mintOrigVolume
            End If
            ' Closing raises FormClosing, which clears both references.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Error in cmdCancel_Click." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Live codec choices are handed to mptlLive only here. A PriroDorException from either
    ''' assignment skips Me.Close, so the dialog stays open and the user can pick another codec.
    ''' That catch must stay ahead of the general Exception handler.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Playback settings have already been applied by their handlers, so for playback OK only
        ' closes the form. The codecs assigned here are whatever is selected, which is Nothing
        ' when a list has no selection.
        Try
            'Deferred settings are applied here upon clicking OK.
            'Playback values are applied as they change
            If Not mptlLive Is Nothing Then
                'Update video and Audio Codec
                mptlLive.VideoCodec = cboVideoCodecs.SelectedItem
                ' The video codec is assigned before the audio codec, so if this assignment
                ' throws, the new video codec has already been applied.
                mptlLive.AudioCodec = cboAudioCodecs.SelectedItem
            End If
            Me.Close()
        Catch ex As PriroDorException
            MessageBox.Show("Error setting the video/audio codecs.  Please select a different codec or install the codec properly." + vbCrLf + "Message: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Error in cmdOK_Click." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Check box changes reach the rendering object at once; Cancel restores the values snapshotted
    ''' in Load.
    ''' </summary>
    Private Sub chkNativeSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles chkNativeSize.CheckedChanged
        Try
            Using hg As New HourGlass
                If Not mptlLive Is Nothing Then
                    mptlLive.Rendering.KeepNativeSize = chkNativeSize.Checked
                ElseIf Not mptpPlayback Is Nothing Then
                    mptpPlayback.Rendering.KeepNativeSize = chkNativeSize.Checked
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in chkNativeSize_CheckedChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub chkAspectRatio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles chkAspectRatio.CheckedChanged
        Try
            Using hg As New HourGlass
                If Not mptlLive Is Nothing Then
                    mptlLive.Rendering.KeepAspectRatio = chkAspectRatio.Checked
                ElseIf Not mptpPlayback Is Nothing Then
                    mptpPlayback.Rendering.KeepAspectRatio = chkAspectRatio.Checked
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in chkAspectRatio_CheckedChanged." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Owner-drawn tab headers: each DrawItem call paints both captions, whichever tab e.Index
    ''' names, centered in the rectangles of tabs 0 and 1 with the fonts of lblVideo and lblAudio.
    ''' GetTabRect(1) needs the tab control to have at least two tabs.
    ''' </summary>
    Private Sub tabRecording_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tabRecording.DrawItem
        Dim g As Graphics = e.Graphics

        Dim tabVideoRect As System.Drawing.Rectangle = tabRecording.GetTabRect(0)
        Dim tabAudioRect As System.Drawing.Rectangle = tabRecording.GetTabRect(1)

        ' Center on both axes places each caption in the middle of its tab rectangle.
        Dim tabTextFormat As New StringFormat()
        tabTextFormat.Alignment = StringAlignment.Center
        tabTextFormat.LineAlignment = StringAlignment.Center

        g.DrawString("Video", lblVideo.Font, Brushes.Black, tabVideoRect, tabTextFormat)
        g.DrawString("Audio", lblAudio.Font, Brushes.Black, tabAudioRect, tabTextFormat)
    End Sub

#Region "General UI Functions"
    ''' <summary>
    ''' Writes one picture adjustment to the rendering object and returns True only when it was
    ''' written. The input is a slider position: when the device's Step lies strictly between 0 and
    ''' 1 it is multiplied by Step, undoing ReadConditioning's division, so Step 0.01 and slider 75
    ''' give 0.75. Unsupported adjustments and values outside Min..Max return False without writing.
    ''' </summary>
    Private Function SetConditioning(ByVal Value As Single, ByVal ConditionType As IPTProcAmp.ProcAmpType, ByVal Conditioning As IPTProcAmp, Optional ByVal SetDefault As Boolean = False) As Boolean
        Dim PAI As New IPTProcAmp.ProcAmpInfo
        ' The first two checks return False before any device info is read: an undefined
        ' ProcAmpType value, such as an integer cast to the enumeration, or a Nothing rendering
        ' object.
        Try
            'Check enumeration
            If Not System.Enum.IsDefined(GetType(IPTProcAmp.ProcAmpType), ConditionType) Then
                Return False
            End If

            'Check for object
            If Conditioning Is Nothing Then Return False

            ' The four cases differ only in which Info and which value property they use; a change
            ' to one belongs in all four.
            Select Case ConditionType
                Case IPTProcAmp.ProcAmpType.Brightness
                    PAI = Conditioning.BrightnessInfo

                    'Check to make sure this value is supported
                    If Not PAI.IsSupported Then Return False

                    ' Default is used as it is, without the Step conversion, but it still has to
                    ' pass the Min..Max test below.
                    If SetDefault Then
                        Value = PAI.Default
                    Else
                        'Convert value if this field has to be modified
                        If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                            ' A Step of 1 or more, or of 0 or less, leaves the value unchanged, so
                            ' a slider position of 40 is written as 40.
                            Value = Value * PAI.Step
                        End If
                    End If

                    'Check limits
                    If Value < PAI.Min Or Value > PAI.Max Then Return False

                    'Set and return success
                    Conditioning.Brightness = Value
                    Return True
                Case IPTProcAmp.ProcAmpType.Contrast
                    PAI = Conditioning.ContrastInfo

                    'Check to make sure this value is supported
                    If Not PAI.IsSupported Then Return False

                    If SetDefault Then
                        Value = PAI.Default
                    Else
                        'Convert value if this field has to be modified
                        If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                            Value = Value * PAI.Step
                        End If
                    End If

                    'Check limits
                    If Value < PAI.Min Or Value > PAI.Max Then Return False

                    'Set and return success
                    Conditioning.Contrast = Value
                    Return True
                Case IPTProcAmp.ProcAmpType.Hue
                    PAI = Conditioning.HueInfo

                    'Check to make sure this value is supported
                    If Not PAI.IsSupported Then Return False

                    If SetDefault Then
                        Value = PAI.Default
                    Else
                        'Convert value if this field has to be modified
                        If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                            Value = Value * PAI.Step
                        End If
                    End If

                    'Check limits
                    If Value < PAI.Min Or Value > PAI.Max Then Return False

                    'Set and return success
                    Conditioning.Hue = Value
                    Return True
                Case IPTProcAmp.ProcAmpType.Saturation
                    PAI = Conditioning.SaturationInfo

                    'Check to make sure this value is supported
                    If Not PAI.IsSupported Then Return False

                    If SetDefault Then
                        Value = PAI.Default
                    Else
                        'Convert value if this field has to be modified
                        If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                            Value = Value * PAI.Step
                        End If
                    End If

                    'Check limits
                    If Value < PAI.Min Or Value > PAI.Max Then Return False

                    'Set and return success
                    Conditioning.Saturation = Value
                    Return True
                ' Enum.IsDefined lets through any member of the enumeration; a member without its
                ' own Case lands here and returns False.
                Case Else
                    'Not valid
                    Return False
            End Select
        Catch ex As Exception
            ' Exceptions from the device calls are reported and turned into a False result.
            MessageBox.Show("Error in SetConditioning." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>Set the Font for controls</summary>
    ''' <param name="container">The Form to control for FontSet, usually Me</param>
    <DebuggerStepThrough()> _
    Private Sub FontSet(ByVal container As Control)
        ' A failing font assignment is skipped and the loop goes on with the next control.
        On Error Resume Next
        ' The fonts are created on each call, including each recursive call, and shared by all
        ' matching controls at that level; the two 8.25-point fonts are separate objects of the
        ' same face and size.
        Dim fSegoeUi As New Font("Segoe UI", 9)
        Dim fTrebuchetMS As New Font("Trebuchet MS", 8.25)
        Dim fTrebuchetMSAlt As New Font("Trebuchet MS", 8.25)

        Dim ctl As Control

        ' Only controls directly inside container are visited; deeper controls are reached through
        ' the container cases that recurse.
        For Each ctl In container.Controls
            ' TypeName gives the runtime class name, so a control whose class has a name not
            ' listed here falls to Case Else and keeps its font.
            Select Case TypeName(ctl)
                Case "ListView", "TreeView"
                    ctl.Font = fTrebuchetMSAlt
                Case "ComboBox", "TextBox", "PTTrackbar"
                    ctl.Font = fTrebuchetMS
                Case "Label", "RadioButton", "CheckBox", "Button", "StatusStrip", "ToolStrip"
                    ctl.Font = fSegoeUi
                ' Container types get the 9-point font and are recursed into, so controls on group
                ' boxes, split panels and tab pages are reached.
                Case "GroupBox", "SplitContainer", "SplitterPanel", "TabControl", "TabPage"
                    ctl.Font = fSegoeUi
                    FontSet(ctl)
                ' Shape containers, menu strips and unlisted types keep their fonts and are not
                ' recursed into.
                Case "ShapeContainer"

                Case "MenuStrip"

                Case Else
            End Select
        Next ctl
    End Sub

    ''' <summary>
    ''' Rebuilds the controls that depend on the live video device: frame-rate selection, pins,
    ''' media types and the picture sliders. Load and cboVideoDevices_SelectedIndexChanged call it
    ''' after the device changes.
    ''' </summary>
    Private Sub SetVideoDeviceUI()
        Try
            'Clear _UI
            cboPins.Items.Clear()
            cboMediaTypes.Items.Clear()

            ' The sliders are refreshed from mptlLive.Rendering on every device change, or reset
            ' and disabled when there is no live object.
            If mptlLive Is Nothing Then
                ReadConditioning(Nothing)
            Else
                ReadConditioning(mptlLive.Rendering)
            End If

            ' Without a device the pin and media lists stay empty and are disabled along with the
            ' frame-rate list.
            If mptlLive Is Nothing OrElse mptlLive.CurrentVideoDevice Is Nothing Then
                cboVideoFrameRate.Enabled = False
                cboPins.Enabled = False
                cboMediaTypes.Enabled = False

            Else
                Try
                    ' The match is by value against the three Single entries, and a rate not in
                    ' the list leaves nothing selected. A successful match fires
                    ' cboVideoFrameRate_SelectedIndexChanged, which writes the rate to the device
                    ' and the selected video codec.
                    cboVideoFrameRate.SelectedItem = mptlLive.CurrentVideoDevice.FrameRate
                Catch ex As Exception
                    'Doesn't matter.  Not issue, just wont have anything selected
                End Try

                'Grab all pins
                For Each pin As PinInfo In mptlLive.CurrentVideoDevice.Pins
                    cboPins.Items.Add(pin)
                    ' Equals against the device's current Pin picks the entry to select; selecting
                    ' it fires cboPins_SelectedIndexChanged, which assigns that pin back to the
                    ' device.
                    If pin.Equals(mptlLive.CurrentVideoDevice.Pin) Then
                        cboPins.SelectedItem = pin
                    End If
                Next

                'Populate MediaTypes
                For Each mt As MediaType In mptlLive.CurrentVideoDevice.MediaTypes
                    ' Selecting the current media type fires cboMediaTypes_SelectedIndexChanged,
                    ' whose Equals check skips reapplying it.
                    cboMediaTypes.Items.Add(mt)
                    'Check for currently selected index
                    If mt.Equals(mptlLive.CurrentVideoDevice.CurrentMediaType) Then
                        cboMediaTypes.SelectedItem = mt
                    End If
                Next

                'Set enabled state
                cboPins.Enabled = cboPins.Items.Count > 0
                ' Each list is enabled only when the device reported at least one pin or media
                ' type.
                cboMediaTypes.Enabled = cboMediaTypes.Items.Count > 0
            End If

        Catch ex As Exception
            MessageBox.Show("Error in SetVideoDeviceUI." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the four picture sliders from Conditioning. When Conditioning is Nothing, they are
    ''' reset to their minimum and disabled. A slider whose adjustment is unsupported is reset and
    ''' disabled. Supported sliders get their range, value and step from the device info, and are
    ''' enabled again.
    ''' </summary>
    Private Sub ReadConditioning(ByVal Conditioning As IPTProcAmp)
        ' Sliders hold integer positions. When a device Step lies strictly between 0 and 1, range,
        ' default, value and step are divided by Step to get whole numbers: Min 0, Max 1, Step
        ' 0.01 and value 0.5 become a 0..100 range with position 50.
        Try
            ' With no rendering object every slider is moved to its minimum before being disabled.
            If Conditioning Is Nothing Then
                'Value = 0
                trkBrightness.Value = trkBrightness.Minimum
                trkContrast.Value = trkContrast.Minimum
                trkHue.Value = trkHue.Minimum
                trkSaturation.Value = trkSaturation.Minimum

                'Disable
                trkBrightness.Enabled = False
                trkContrast.Enabled = False
                trkHue.Enabled = False
                trkSaturation.Enabled = False

            Else
                Dim PAI As New IPTProcAmp.ProcAmpInfo, Value As Single = 0.0F

                'Brightness
                PAI = Conditioning.BrightnessInfo
                If PAI.IsSupported Then
                    'Get Info
                    Value = Conditioning.Brightness

                    'Convert values if this field has to be modified
                    If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                        ' Dividing by Step turns fractional device units into slider positions,
                        ' and SetConditioning multiplies by Step to reverse it; Step becomes its
                        ' reciprocal, so 0.01 becomes 100.
                        PAI.Min = PAI.Min / PAI.Step
                        PAI.Max = PAI.Max / PAI.Step
                        PAI.Default = PAI.Default / PAI.Step
                        Value = Value / PAI.Step
                        PAI.Step = 1.0F / PAI.Step
                    End If

                    ' Minimum, Maximum, then Minimum again: the first Minimum is applied against
                    ' the slider's old Maximum and may not take, so it is repeated once the new
                    ' Maximum is in place.
                    Try
                        trkBrightness.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkBrightness.Maximum = CType(PAI.Max, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkBrightness.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                    End Try
                    ' Ten tick intervals across the range, so 0..100 gives 10.
                    trkBrightness.TickFrequency = (trkBrightness.Maximum - trkBrightness.Minimum) / 10
                    ' CType rounds to the nearest integer, so 49.6 becomes 50. Setting Value fires
                    ' trkTrackBars_ValueChanged, which sends the rounded position back through
                    ' SetConditioning.
                    trkBrightness.Value = CType(Value, Integer)
                    Try
                        trkBrightness.SmallChange = CType(PAI.Step, Integer)
                    Catch ex As Exception
                        'Trackbar. smallchange property doesn't use floating point
                    End Try
                    trkBrightness.Enabled = True
                Else
                    'Disable
                    trkBrightness.Value = trkBrightness.Minimum
                    trkBrightness.Enabled = False
                End If

                'Contrast
                PAI = Conditioning.ContrastInfo
                ' Contrast, hue and saturation repeat the brightness steps exactly; the four
                ' blocks should be kept alike when one is changed.
                If PAI.IsSupported Then
                    'Get Info
                    Value = Conditioning.Contrast

                    'Convert values if this field has to be modified
                    If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                        PAI.Min = PAI.Min / PAI.Step
                        PAI.Max = PAI.Max / PAI.Step
                        PAI.Default = PAI.Default / PAI.Step
                        Value = Value / PAI.Step
                        PAI.Step = 1.0F / PAI.Step
                    End If

                    Try
                        trkContrast.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkContrast.Maximum = CType(PAI.Max, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkContrast.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                    End Try
                    trkContrast.TickFrequency = (trkContrast.Maximum - trkContrast.Minimum) / 10
                    trkContrast.Value = CType(Value, Integer)
                    Try
                        trkContrast.SmallChange = CType(PAI.Step, Integer)
                    Catch ex As Exception
                        'Trackbar. smallchange property doesn't use floating point
                    End Try
                    trkContrast.Enabled = True
                Else
                    'Disable
                    trkContrast.Value = trkContrast.Minimum
                    trkContrast.Enabled = False
                End If

                'Hue
                PAI = Conditioning.HueInfo
                If PAI.IsSupported Then
                    'Get Info
                    Value = Conditioning.Hue

                    'Convert values if this field has to be modified
                    If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                        PAI.Min = PAI.Min / PAI.Step
                        PAI.Max = PAI.Max / PAI.Step
                        PAI.Default = PAI.Default / PAI.Step
                        Value = Value / PAI.Step
                        PAI.Step = 1.0F / PAI.Step
                    End If

                    Try
                        trkHue.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkHue.Maximum = CType(PAI.Max, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkHue.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                    End Try
                    trkHue.TickFrequency = (trkHue.Maximum - trkHue.Minimum) / 10
                    trkHue.Value = CType(Value, Integer)
                    Try
                        trkHue.SmallChange = CType(PAI.Step, Integer)
                    Catch ex As Exception
                        'Trackbar. smallchange property doesn't use floating point
                    End Try
                    trkHue.Enabled = True
                Else
                    'Disable
                    trkHue.Value = trkHue.Minimum
                    trkHue.Enabled = False
                End If

                'Saturation
                PAI = Conditioning.SaturationInfo
                If PAI.IsSupported Then
                    'Get Info
                    Value = Conditioning.Saturation

                    'Convert values if this field has to be modified
                    If PAI.Step < 1.0F And PAI.Step > 0.0F Then
                        PAI.Min = PAI.Min / PAI.Step
                        PAI.Max = PAI.Max / PAI.Step
                        PAI.Default = PAI.Default / PAI.Step
                        Value = Value / PAI.Step
                        PAI.Step = 1.0F / PAI.Step
                    End If

                    Try
                        trkSaturation.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkSaturation.Maximum = CType(PAI.Max, Integer)
                    Catch ex As Exception
                        'It should still set back to the original, but sometimes it doens't work
                        'i.e. original max is 10000, new max of 10 (100%) fails to set
                    End Try
                    Try
                        trkSaturation.Minimum = CType(PAI.Min, Integer)
                    Catch ex As Exception
                    End Try
                    trkSaturation.TickFrequency = (trkSaturation.Maximum - trkSaturation.Minimum) / 10
                    trkSaturation.Value = CType(Value, Integer)
                    Try
                        trkSaturation.SmallChange = CType(PAI.Step, Integer)
                    Catch ex As Exception
                        'Trackbar. smallchange property doesn't use floating point
                    End Try
                    trkSaturation.Enabled = True
                Else
                    'Disable
                    trkSaturation.Value = trkSaturation.Minimum
                    trkSaturation.Enabled = False
                End If
            End If

        Catch ex As Exception
            ' An exception stops the remaining sliders from being read; those already handled keep
            ' their new settings.
            MessageBox.Show("Error in ReadConditioning." + vbCrLf + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
End Namespace
