' Integration tests that drive transcoding, playback, codec settings strings and the Properties
' dialog. They use real devices and media files made with ffmpeg, and inspect outputs with
' ffprobe. Asynchronous results are awaited through events and threads with timeouts. The dialog
' tests run a Forms timer on the test thread that finds the open dialog, posts the user's choices
' into it and presses OK, because ShowProperties does not return until the dialog closes.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports System.IO
Imports System.Threading

Public Class MediaTests
    ''' <summary>
    ''' Generates a 2-second 160×120, 25 fps test clip with a sine tone once and reuses it from the
    ''' temp folder. A stale or broken file at that path is never regenerated.
    ''' </summary>
    Private Shared Function TestVideo() As String
        Dim p As String = Path.Combine(Path.GetTempPath(), "ptmedia_test_src.mp4")
        If Not File.Exists(p) Then
            ' -shortest ends the file with the shorter stream, and -t 2 caps the video at two
            ' seconds, so the source stays small and quick to transcode.
            Dim psi As New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i testsrc2=size=160x120:rate=25 -f lavfi -i sine -t 2 -c:v mpeg4 -c:a aac -shortest " & p) With {.UseShellExecute = False}
            Process.Start(psi).WaitForExit()
        End If
        Return p
    End Function

    <Fact>
    Public Sub Transcode_WritesFileInChosenCodec()
        Dim dst As String = Path.Combine(Path.GetTempPath(), "ptmedia_test_out.avi")
        Dim done As New ManualResetEvent(False)
        Dim result As Boolean = False
        Using tc As New PTTranscode
            ' Only the first Complete result is kept: WaitOne(0) is already signalled on any later
            ' call, so a second raise can't overwrite it.
            AddHandler tc.Complete, Sub(ok)
                                        If Not done.WaitOne(0) Then result = ok
                                        done.Set()
                                    End Sub
            tc.SourcePath = TestVideo()
            tc.DestinationPath = dst
            tc.VideoCodec = New MJPEGVideo
            Assert.True(tc.StartTranscode())
            ' The 60-second limit turns a transcode that never completes into a failed assertion
            ' instead of a hung test.
            Assert.True(done.WaitOne(TimeSpan.FromSeconds(60)))
            Assert.True(tc.CompleteTranscode())
        End Using
        Assert.True(result)
        ' Lists the codec name of every stream, one per line, so Contains passes if any stream is
        ' MJPEG.
        Dim psi As New ProcessStartInfo("ffprobe", "-v error -show_entries stream=codec_name -of csv=p=0 " & dst) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim probe = Process.Start(psi)
        Dim codecs As String = probe.StandardOutput.ReadToEnd()
        probe.WaitForExit()
        Assert.Contains("mjpeg", codecs)
    End Sub

    ' A Complete handler, run on the progress thread, may finish the transcode itself.
    <Fact>
    Public Sub Transcode_CompleteHandlerMayFinishIt()
        Dim finished As New ManualResetEvent(False)
        Using tc As New PTTranscode
            AddHandler tc.Complete, Sub(ok)
                                        ' Calls CompleteTranscode from inside the Complete event,
                                        ' and the event is set only if that call returns True.
                                        ' State must then be Idle.
                                        If tc.CompleteTranscode() Then finished.Set()
                                    End Sub
            tc.SourcePath = TestVideo()
            tc.DestinationPath = Path.Combine(Path.GetTempPath(), "ptmedia_test_handler.avi")
            tc.VideoCodec = New MJPEGVideo
            Assert.True(tc.StartTranscode())
            Assert.True(finished.WaitOne(TimeSpan.FromSeconds(30)))
            Assert.Equal(IPTTranscode.TranscodingState.Idle, tc.State)
        End Using
    End Sub

    ' With PanomorphVideo set, as the 3-D viewer sets it, a file with sound only still plays.
    <Fact>
    Public Sub Playback_AudioOnlyWithPanomorphVideoPlays()
        Dim p As String = Path.Combine(Path.GetTempPath(), "ptmedia_test_audio.wav")
        Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i sine -t 2 " & p) With {.UseShellExecute = False}).WaitForExit()
        Dim played As Boolean = False
        Using pb As New PTPlayback With {.PanomorphVideo = True, .MediaFilePath = p}
            ' Play runs on a background thread so a hang can't block the test; the Join timeout
            ' catches it instead.
            Dim t As New Thread(Sub() played = pb.Play()) With {.IsBackground = True}
            t.Start()
            Assert.True(t.Join(TimeSpan.FromSeconds(30)))
        End Using
        Assert.True(played)
    End Sub

    ' A snapshot with no frame to take leaves an existing file in place, Overwrite or not.
    <Fact>
    Public Sub Playback_SnapshotWithoutAFrameKeepsTheFile()
        Dim target As String = Path.Combine(Path.GetTempPath(), "ptmedia_test_keep.png")
        File.WriteAllText(target, "old")
        Using pb As New PTPlayback
            ' The fresh PTPlayback has no file loaded, so there is no frame, and MakeSnapshot must
            ' return False and leave the old file.
            Assert.False(pb.MakeSnapshot(target, IPTPlayback.ImageFormat.PNG, True))
        End Using
        Assert.True(File.Exists(target))
    End Sub

    <Fact>
    Public Sub Transcode_MissingSourceFails()
        Using tc As New PTTranscode
            tc.SourcePath = Path.Combine(Path.GetTempPath(), "no_such_file.mp4")
            tc.DestinationPath = Path.Combine(Path.GetTempPath(), "x.avi")
            tc.VideoCodec = New MJPEGVideo
            ' A missing source is reported by StartTranscode returning False, not by an exception.
            Assert.False(tc.StartTranscode())
        End Using
    End Sub

    <Fact>
    Public Sub VideoCodecSettings_RoundTrip()
        Dim c As IVideoCodec = New H264Video
        c.Bitrate = 2000
        Dim s As String = HelperFunctions.IVideoCodecToString(c)
        ' Rebuilds a codec from the string; the concrete type and bitrate must both come back.
        Dim back As IVideoCodec = HelperFunctions.IVideoCodecFromString(s)
        Assert.IsType(Of H264Video)(back)
        Assert.Equal(2000, back.Bitrate)
        ' Malformed strings, one with three fields and one with five, must give Nothing instead of
        ' throwing.
        Assert.Null(HelperFunctions.IVideoCodecFromString("1:2:3"))
        Assert.Null(HelperFunctions.IVideoCodecFromString("1:2:3:99:25"))
    End Sub

    <Fact>
    Public Sub AudioCodecSettings_RoundTripKeepsFormat()
        ' Every codec PTLive offers must survive the round trip with its Format unchanged.
        For Each c As IAudioCodec In PTLive.AudioCodecs
            Dim back As IAudioCodec = HelperFunctions.IAudioCodecFromString(HelperFunctions.IAudioCodecToString(c))
            Assert.NotNull(back)
            Assert.Equal(c.Format, back.Format)
        Next
        ' Non-default bitrate and mode, so the check can't pass by falling back to defaults.
        Dim mp3 As New MP3Audio With {.Bitrate = IAudioCodec.AudioBitrate.OneTwentyEight, .Mode = IAudioCodec.AudioMode.Mono}
        Dim m As IAudioCodec = HelperFunctions.IAudioCodecFromString(HelperFunctions.IAudioCodecToString(mp3))
        Assert.Equal(IAudioCodec.AudioBitrate.OneTwentyEight, m.Bitrate)
        Assert.Equal(IAudioCodec.AudioMode.Mono, m.Mode)
    End Sub

    ' Choosing a codec in the Properties dialog (each handler shows the HourGlass, which sends
    ' user32's SendMessage to the active form, where a window manager makes one) fills its
    ' formats, and OK hands the choice to the PTLive. Error boxes are noted and closed.
    <Fact>
    Public Sub Properties_ChoosingACodecFillsItsFormatsAndComesBack()
        Dim errors As New List(Of String), format As Object = Nothing, chosen As Boolean = False
        ' A Forms timer ticks on this thread, which lets it act while ShowProperties is still
        ' running.
        Dim tmr As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                     ' An error box is recorded by reading its private msgbox_text
                                     ' field through reflection, then closed, and the tick ends so
                                     ' the next tick can continue.
                                     If f.Text = "Error" Then errors.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))) : f.Close() : Exit Sub
                                 Next
                                 Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Media Properties")
                                 ' The choice is made only once, even though the timer keeps
                                 ' ticking until it is disposed.
                                 If dlg Is Nothing OrElse chosen Then Exit Sub
                                 chosen = True
                                 ' Posted, so the timer still runs while an error box waits.
                                 dlg.BeginInvoke(New MethodInvoker(Sub()
                                                                       Dim codecs As ComboBox = dlg.Controls.Find("cboVideoCodecs", True)(0)
                                                                       codecs.SelectedItem = codecs.Items.Cast(Of IVideoCodec).First(Function(c) TypeOf c Is WindowsMediaVideo)
                                                                       ' Read right after the codec is selected, so it
                                                                       ' holds the first format that selection filled in,
                                                                       ' or Nothing if none was filled.
                                                                       format = DirectCast(dlg.Controls.Find("cboVideoFormats", True)(0), ComboBox).SelectedItem
                                                                       DirectCast(dlg.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                                                                   End Sub))
                             End Sub
        Using live As New PTLive
            live.CurrentVideoDevice = PTLive.VideoDevices(0)
            tmr.Start()
            live.ShowProperties()
            tmr.Dispose()
            Assert.Empty(errors)
            Assert.NotNull(format)
            Assert.IsType(Of WindowsMediaVideo)(live.VideoCodec)
        End Using
    End Sub

    ' MJPEG or MPEG-2 video picked in the dialog stays picked (their WAV and Vitec audio do not
    ' switch them to AVI or MPEG-1).
    <Fact>
    Public Sub Properties_PickingMJPEGOrMPEG2VideoKeepsIt()
        Dim mpeg2 As Object = Nothing
        Using live As New PTLive
            live.CurrentVideoDevice = PTLive.VideoDevices(0)
            ChooseInProperties(live, Sub(dlg)
                                         Dim codecs As ComboBox = dlg.Controls.Find("cboVideoCodecs", True)(0)
                                         ' MPEG-2 is selected first, then MJPEG, so the test shows
                                         ' that moving away from one codec does not stop the
                                         ' second choice from sticking.
                                         codecs.SelectedItem = codecs.Items.Cast(Of IVideoCodec).First(Function(c) TypeOf c Is VitecMPEG2Video)
                                         mpeg2 = codecs.SelectedItem
                                         codecs.SelectedItem = codecs.Items.Cast(Of IVideoCodec).First(Function(c) TypeOf c Is MJPEGVideo)
                                     End Sub)
            Assert.IsType(Of VitecMPEG2Video)(mpeg2)
            Assert.IsType(Of MJPEGVideo)(live.VideoCodec)
            ' Picking MJPEG video leaves WAV as the audio codec.
            Assert.IsType(Of WavAudio)(live.AudioCodec)
        End Using
    End Sub

    ' After a recording (its source graph stays), the picture sliders, disabled while no video
    ' device is chosen, come back when the camera is chosen again.
    <Fact>
    Public Sub Properties_PictureSlidersComeBackWithTheCamera()
        Dim without As Boolean = True, withCamera As Boolean = False
        Using live As New PTLive
            live.CurrentVideoDevice = PTLive.VideoDevices(0)
            live.CurrentAudioDevice = PTLive.AudioDevices(0)
            live.VideoCodec = New AVIVideo
            live.RecordingPath = Path.Combine(Path.GetTempPath(), "ptmedia_test_sliders.avi")
            ' A full recording first, so the dialog opens on a PTLive whose graph has already run.
            Assert.True(live.StartRecording())
            Assert.True(live.StopRecording())
            ChooseInProperties(live, Sub(dlg)
                                         Dim devices As ComboBox = dlg.Controls.Find("cboVideoDevices", True)(0), brightness As Control = dlg.Controls.Find("trkBrightness", True)(0)
                                         ' The first device entry must leave the brightness slider
                                         ' disabled and the second must enable it, as the
                                         ' assertions below expect.
                                         devices.SelectedIndex = 0
                                         without = brightness.Enabled
                                         devices.SelectedIndex = 1
                                         withCamera = brightness.Enabled
                                     End Sub)
            Assert.False(without)
            Assert.True(withCamera)
        End Using
    End Sub

    ' Shows the PTLive's Properties dialog, makes the choice in it once it is open (posted, as a
    ' user's clicks come) and presses OK.
    Private Shared Sub ChooseInProperties(live As PTLive, choose As Action(Of Form))
        Dim tmr As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Media Properties")
                                 If dlg Is Nothing Then Exit Sub
                                 ' Stops after the first tick that finds the dialog, so the choice
                                 ' is made exactly once.
                                 tmr.Stop()
                                 dlg.BeginInvoke(New MethodInvoker(Sub()
                                                                       choose(dlg)
                                                                       DirectCast(dlg.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                                                                   End Sub))
                             End Sub
        tmr.Start()
        live.ShowProperties()
        tmr.Dispose()
    End Sub

    <Fact>
    Public Sub MediaType_StringRoundTrip()
        Dim mt As New MediaType(MediaType.DSMediaSubType.YUY2, 640, 480, MediaType.DSAnalogVideoStandard.NTSC_M, 15, 30)
        ' Fields are subtype, analog standard, width, height, minimum and maximum rate: YUY2 and
        ' NTSC_M write 3 and 1, followed by 640, 480, 15 and 30.
        Assert.Equal("3:1:640:480:15:30", mt.ToString)
        Assert.True(New MediaType(mt.ToString).Equals(mt))
        ' An empty string must parse to an empty media type instead of failing.
        Assert.True(New MediaType("").IsEmpty)
    End Sub
End Class
