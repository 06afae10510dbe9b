Imports System.IO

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
End Class
