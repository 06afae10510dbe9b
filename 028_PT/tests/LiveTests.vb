Imports System.IO
Imports System.Threading

Public Class LiveTests
    ' A recording whose output folder does not exist fails at its start, as the file writer
    ' can't open the file, instead of reporting a recording that writes nothing.
    <Fact>
    Public Sub Record_into_a_missing_folder_fails_at_the_start()
        Dim target As String = Path.Combine(Path.GetTempPath(), "ptmedia_no_such_folder", "out.avi")
        Using live As New PTLive
            live.CurrentVideoDevice = PTLive.VideoDevices(0)
            live.CurrentAudioDevice = PTLive.AudioDevices(0)
            live.VideoCodec = New AVIVideo
            live.RecordingPath = target
            Assert.Throws(Of PriroDorException)(Function() live.StartRecording())
        End Using
        Assert.False(File.Exists(target))
    End Sub

    ' A snapshot taken before any frame has come leaves an existing file in place, Overwrite or not.
    <Fact>
    Public Sub Snapshot_without_a_frame_keeps_the_existing_file()
        Dim target As String = Path.Combine(Path.GetTempPath(), "ptmedia_live_keep.png")
        File.WriteAllText(target, "old")
        Using live As New PTLive
            live.CurrentVideoDevice = PTLive.VideoDevices(0)
            Assert.False(live.MakeSnapshot(target, ImageFormat.PNG, True))
        End Using
        Assert.True(File.Exists(target))
    End Sub

    ' Sound alone in WAV goes through the AVI muxer, which has no video input to connect.
    <Fact>
    Public Sub Record_audio_only_in_wav()
        Dim target As String = Path.Combine(Path.GetTempPath(), "ptmedia_audio_only.avi")
        File.Delete(target)
        Using live As New PTLive
            live.CurrentAudioDevice = PTLive.AudioDevices(0)
            live.AudioCodec = New WavAudio
            live.RecordingPath = target
            Assert.True(live.StartRecording())
            Thread.Sleep(1000)
            live.StopRecording()
        End Using
        Assert.True(New FileInfo(target).Length > 0)
    End Sub

    ' The MP3 codec hands its bitrate to the LAME encoder's registry key as a number.
    <Fact>
    Public Sub Record_mp3_at_the_chosen_bitrate()
        Dim target As String = Path.Combine(Path.GetTempPath(), "ptmedia_audio_only.mp3")
        File.Delete(target)
        Using live As New PTLive
            live.CurrentAudioDevice = PTLive.AudioDevices(0)
            live.AudioCodec = New MP3Audio With {.Bitrate = IAudioCodec.AudioBitrate.SixtyFour}
            live.RecordingPath = target
            Assert.True(live.StartRecording())
            Thread.Sleep(1000)
            live.StopRecording()
        End Using
        Dim probe = Process.Start(New ProcessStartInfo("ffprobe", "-v error -show_entries stream=bit_rate -of csv=p=0 " & target) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.Equal("64000", probe.StandardOutput.ReadToEnd().Trim())
    End Sub
End Class
