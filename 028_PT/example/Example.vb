' The caller's part of PT.Media, as the inspection programs do it:
'   play <video> <snapshot.png>              play, pause, seek, rate, snapshot; prints FrameChanged/PlaybackFinished
'   record <out file> <video codec> <secs>   record from the first camera and microphone with a time limit
'   transcode <source> <destination> <video codec>
'   properties                               open the Properties dialog of a PTLive
' Video codec names: AVI, MJPEG, H264, WebMVP8, Thrivx, VitecMPEG2, WindowsMedia.
Imports System.Threading

Module Example
    ''' <summary>
    ''' Picks the codec whose Format name matches ignoring case, so "h264" finds H264; any other
    ''' name throws rather than returning Nothing.
    ''' </summary>
    Function Codec(ByVal name As String) As IVideoCodec
        For Each c As IVideoCodec In PTLive.VideoCodecs
            If c.Format.ToString.Equals(name, StringComparison.OrdinalIgnoreCase) Then Return c
        Next
        Throw New ArgumentException("unknown codec " & name)
    End Function

    Sub Main(ByVal args() As String)
        ' The first argument chooses the command; the rest are passed on by position as listed
        ' above.
        Select Case args(0).ToLower
            Case "play" : Play(args(1), args(2))
            Case "record" : Record(args(1), args(2), CSng(args(3)))
            Case "transcode" : Transcode(args(1), args(2), args(3))
            Case "properties"
                Using live As New PTLive
                    ' The properties dialog opens for the first video device, and then the codec
                    ' and device settings it leaves behind are printed.
                    live.CurrentVideoDevice = PTLive.VideoDevices(0)
                    live.ShowProperties()
                    Console.WriteLine("video codec after dialog: " & If(live.VideoCodec Is Nothing, "none", live.VideoCodec.Format.ToString & ", format " & live.VideoCodec.CurrentCodecIndex & ", bitrate " & live.VideoCodec.Bitrate))
                    Console.WriteLine("video device after dialog: " & live.CurrentVideoDevice.CurrentMediaType.ToString & ", frame rate " & live.CurrentVideoDevice.FrameRate)
                End Using
        End Select
    End Sub

    Sub Play(ByVal path As String, ByVal snapshot As String)
        Dim frm As New Form With {.Text = "PTPlayback", .ClientSize = New Drawing.Size(480, 360)}
        Dim pb As New PTPlayback
        Dim changes As Integer = 0
        AddHandler pb.FrameChanged, Sub() changes += 1
        AddHandler pb.PlaybackFinished, Sub(s, last, e) Console.WriteLine("PlaybackFinished at frame " & last)
        pb.Rendering.Dock = DockStyle.Fill
        frm.Controls.Add(pb.Rendering)
        ' The script runs on a worker thread once the form is shown, so the rendering control
        ' already has its window while Application.Run keeps the message loop going.
        AddHandler frm.Shown, Sub()
                                  Dim t As New Thread(Sub()
                                                          pb.MediaFilePath = path
                                                          Console.WriteLine("play: " & pb.Play() & ", last frame " & pb.LastFrameNumber)
                                                          Thread.Sleep(1500)
                                                          ' The FrameChanged handler has counted the frame
                                                          ' changes seen during the roughly 1.5 seconds of
                                                          ' playback.
                                                          Console.WriteLine("pause: " & pb.Pause() & " at frame " & pb.CurrentFrame & ", FrameChanged seen " & changes)
                                                          ' Setting CurrentFrame seeks; the half-second wait
                                                          ' lets the new position settle before it is read
                                                          ' back.
                                                          pb.CurrentFrame = 50
                                                          Thread.Sleep(500)
                                                          Console.WriteLine("seek to 50: now " & pb.CurrentFrame)
                                                          Console.WriteLine("snapshot: " & pb.MakeSnapshot(snapshot, IPTPlayback.ImageFormat.PNG, True))
                                                          pb.PlaybackRate = 2
                                                          Console.WriteLine("rate: " & pb.PlaybackRate)
                                                          ' Play resumes from the paused position at the
                                                          ' doubled rate.
                                                          pb.Play()
                                                          Thread.Sleep(4000)
                                                          Console.WriteLine("state " & pb.PlaybackState.ToString & ", frame " & pb.CurrentFrame)
                                                          ' The form is closed through BeginInvoke because it
                                                          ' belongs to the UI thread; that ends
                                                          ' Application.Run, after which the player is
                                                          ' disposed.
                                                          frm.BeginInvoke(Sub() frm.Close())
                                                      End Sub)
                                  t.Start()
                              End Sub
        Application.Run(frm)
        pb.Dispose()
    End Sub

    Sub Record(ByVal path As String, ByVal codecName As String, ByVal seconds As Single)
        Dim live As New PTLive
        ' Set by RecordingLimitReached, so the main thread can wait for MaxRecordingTime to end
        ' the recording.
        Dim limit As New ManualResetEvent(False)
        AddHandler live.RecordingLimitReached, Sub() limit.Set()
        live.CurrentVideoDevice = PTLive.VideoDevices(0)
        live.CurrentAudioDevice = PTLive.AudioDevices(0)
        live.VideoCodec = Codec(codecName)
        live.RecordingPath = path
        live.MaxRecordingTime = seconds
        Console.WriteLine("start: " & live.StartRecording())
        ' Allows 20 seconds beyond the limit; WaitOne prints False if the event never came, and
        ' StopRecording runs either way.
        Console.WriteLine("limit reached: " & limit.WaitOne(TimeSpan.FromSeconds(seconds + 20)))
        Console.WriteLine("stop: " & live.StopRecording())
        live.Dispose()
    End Sub

    Sub Transcode(ByVal source As String, ByVal destination As String, ByVal codecName As String)
        Dim tc As New PTTranscode
        Dim done As New ManualResetEvent(False)
        AddHandler tc.Complete, Sub(ok)
                                    Console.WriteLine("Complete: " & ok)
                                    done.Set()
                                End Sub
        tc.SourcePath = source
        tc.DestinationPath = destination
        tc.VideoCodec = Codec(codecName)
        Console.WriteLine("start: " & tc.StartTranscode())
        ' Waits up to two minutes for Complete, then CompleteTranscode runs whether or not it
        ' arrived.
        done.WaitOne(TimeSpan.FromMinutes(2))
        tc.CompleteTranscode()
        tc.Dispose()
    End Sub
End Module
