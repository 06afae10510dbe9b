' Tests the main window's video, 3-D and scanner features end to end, using films, inspections and
' stub programs built at run time. MakeFilm writes a RIFF film of JPEG frames in the temp folder,
' with an optional point-cloud chunk, and AriesInspection writes a video, a pipe image and a data
' file. Each test picks a licensed product in the shared settings before opening a window, because
' those settings persist across tests. Each test then drives handlers named as strings and answers
' or closes the dialogs they raise. Stub programs report through a log file named in PROGRAMS_LOG,
' and the tests poll that file for up to 5 s.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports PT.LorriLia

''' <summary>Prisma's video, 3-D and scanner jobs, on an IPF film made here.</summary>
<Collection("Prisma")>
Public Class VideoJobTests

    ''' <summary>
    ''' The stub programs folder is four levels above the test assembly's folder; GetFullPath
    ''' resolves the ".." parts into an absolute path.
    ''' </summary>
    Private Shared ReadOnly Programs As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(VideoJobTests).Assembly.Location), "../../../../stubs/Programs"))
    ''' <summary>
    ''' One fixed log path is shared by every stub launch, so a test deletes it before launching and
    ''' then waits for it to reappear.
    ''' </summary>
    Private Shared ReadOnly ProgramsLog As String = Path.Combine(Path.GetTempPath(), "prisma-programs.log")

    ''' <summary>An IPF-like film: a RIFF container of Frames JPEG frames (a pipe, its joint turning red
    ''' at frame 5) and, if Cloud, a "pcld" chunk with a PLY point cloud of 3 points.</summary>
    Friend Shared Function MakeFilm(name As String, frames As Integer, cloud As Boolean) As String
        ' An existing file of the same name in the temp folder is replaced, because File.Create
        ' truncates it.
        Dim file = Path.Combine(Path.GetTempPath(), name & ".ipf")
        Dim chunks As New List(Of KeyValuePair(Of String, Byte()))
        For i = 0 To frames - 1
            ' Each frame is a 120 x 120 gray ring on black: the outer disc spans 10 to 110 and a
            ' black disc spanning 40 to 80 cuts out the middle.
            Using bmp As New Bitmap(120, 120), g = Graphics.FromImage(bmp), ms As New MemoryStream
                g.Clear(Color.Black)
                ' Only frame index 5 is red, so films need at least 6 frames to contain it; the
                ' unfolded-view test looks for it in column 5.
                g.FillEllipse(If(i = 5, Brushes.Red, Brushes.Gray), 10, 10, 100, 100)
                g.FillEllipse(Brushes.Black, 40, 40, 40, 40)
                bmp.Save(ms, ImageFormat.Jpeg)
                chunks.Add(New KeyValuePair(Of String, Byte())("00dc", ms.ToArray()))
            End Using
        Next
        ' The PLY header declares 3 vertices and exactly 3 coordinate lines follow; the
        ' point-cloud test expects this count in the stub's log.
        If cloud Then chunks.Add(New KeyValuePair(Of String, Byte())("pcld", System.Text.Encoding.ASCII.GetBytes("ply" & vbLf & "format ascii 1.0" & vbLf & "element vertex 3" & vbLf & "property float x" & vbLf & "property float y" & vbLf & "property float z" & vbLf & "end_header" & vbLf & "0 0 0" & vbLf & "1 0 0" & vbLf & "0 1 0" & vbLf)))
        Using w As New BinaryWriter(IO.File.Create(file))
            ' The RIFF size is written as 0 here and patched at the end, once the total length is
            ' known. The character arrays are ASCII, so each one writes 4 bytes.
            w.Write("RIFF".ToCharArray()) : w.Write(0UI) : w.Write("IPF ".ToCharArray())
            For Each c In chunks
                ' Each chunk is a 4-byte id, a little-endian UInt32 data length and the data; the
                ' length excludes any pad byte.
                w.Write(c.Key.ToCharArray()) : w.Write(CUInt(c.Value.Length)) : w.Write(c.Value)
                ' RIFF chunks start on even offsets, so an odd-length chunk gets one zero pad
                ' byte.
                If c.Value.Length Mod 2 = 1 Then w.Write(CByte(0))
            Next
            ' The RIFF size excludes the 8 bytes of "RIFF" and the size field itself. For example,
            ' a single 5-byte chunk gives 12 + 8 + 5 + 1 pad = 26 bytes, so 18 is written.
            w.Seek(4, SeekOrigin.Begin) : w.Write(CUInt(w.BaseStream.Length - 8))
        End Using
        Return file
    End Function

    ''' <summary>The main window (MIRAVEL, with the licence bits it starts with) with Film open in its viewer.</summary>
    Private Shared Function PanoramoWindow(film As String) As RalnoVo
        ' The licence must be set before the window is created, because the window takes its
        ' licence bits when it starts.
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim w = MainWindow(show:=True)
        OpenFilm(w, film)
        Return w
    End Function

    ''' <summary>Opens Film in the window's viewer, as opening an inspection does.</summary>
    Private Shared Sub OpenFilm(w As RalnoVo, film As String)
        ' The order matters: the owner window handle and the film path are set before
        ' InitializeReadable, and ShowPanoramo must report success.
        Dim pano = Member(Of PT.Video.PTPanoView)(w, "mobjPanorama")
        pano.ReadableOwner = CInt(w.picPanomorph.Handle)
        pano.PanoramoPath = film
        pano.InitializeReadable()
        Assert.True(pano.ShowPanoramo())
    End Sub

    ''' <summary>
    ''' Returns the title of every dialog raised while the named handler runs, closing each one so
    ''' the handler can continue; an empty list means no dialog appeared.
    ''' </summary>
    Private Shared Function Messages(w As RalnoVo, job As String) As List(Of String)
        Dim shown As New List(Of String)
        WithDialogs(Sub(f)
                        shown.Add(f.Text)
                        f.Close()
                    End Sub, Sub() Invoke(w, job, w, EventArgs.Empty))
        Return shown
    End Function

    <Fact>
    Public Sub unfolded_view_unrolls_the_film_and_follows_the_location()
        Using w = PanoramoWindow(MakeFilm("unfolded", 8, False))
            Dim pano = Member(Of PT.Video.PTPanoView)(w, "mobjPanorama")
            Assert.Empty(Messages(w, "mnuLargeUnfolded_Click"))
            Dim view = Member(Of Form)(w, "mfrmUnfoldedView")
            Assert.True(view.Visible)
            Dim band = DirectCast(DirectCast(view.Controls("picPTPanoView"), PictureBox).Image, Bitmap)
            ' The unfolded band is one pixel wide per frame, so the 8-frame film gives a width of
            ' 8.
            Assert.Equal(8, band.Width)
            ' Column 5 comes from the red frame: red stays high and green low, with slack for JPEG
            ' loss. Column 3 comes from a gray frame.
            Assert.True(band.GetPixel(5, 90).R > 150 AndAlso band.GetPixel(5, 90).G < 100)
            Assert.True(band.GetPixel(3, 90).G > 90)
            pano.ProcessNavigationString("IPF:6")
            Assert.Equal("IPF:6", pano.CurrentNavigationString)
            ' With the default spacing, frame 6 maps to location 0.6, which is 0.1 per frame.
            Assert.Equal(0.6F, pano.Location, 3)
            view.Close()
            ' Closing the unfolded view must clear the viewer's unfolded owner back to 0.
            Assert.Equal(0, pano.ReadableUnfoldedOwner)
        End Using
    End Sub

    <Fact>
    Public Sub panoramo_settings_set_the_frame_distance_and_the_toolbox_the_panomorph()
        Using w = PanoramoWindow(MakeFilm("settings", 8, False))
            Dim pano = Member(Of PT.Video.PTPanoView)(w, "mobjPanorama")
            WithDialogs(Sub(f)
                            ' A frame spacing of 0.5 is confirmed with OK, so frame 4 below maps
                            ' to 4 x 0.5 = 2.0.
                            DirectCast(f.Controls("nudSpacing"), NumericUpDown).Value = 0.5D
                            DirectCast(f.Controls("cmdOK"), Button).PerformClick()
                        End Sub, Sub() Invoke(w, "PanoramoSettings"))
            pano.ProcessNavigationString("IPF:4")
            Assert.Equal(2.0F, pano.Location, 3)
        End Using
        ' The Aries licence is needed for the panomorph toolbox. It stays set in the shared
        ' settings after this test.
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.Aries
        Using w = MainWindow(show:=True)
            Invoke(w, "mnuToolsPanomorphSettings_Click", w, EventArgs.Empty)
            Dim box = Member(Of PanomorphToolbox)(w, "mfrmPanomorphSettings")
            ' Pending window messages are processed before the trackbar is moved.
            Application.DoEvents()
            box.trkCameraSpeed.Value = box.trkCameraSpeed.Maximum
            ' The mapping is inverted: the trackbar at its maximum must store its minimum as the
            ' camera speed step, both in the settings and in the panomorph object.
            Assert.Equal(box.trkCameraSpeed.Minimum, Global.My.MySettings.Default.CameraSpeedStep)
            Assert.Equal(box.trkCameraSpeed.Minimum, Member(Of PT.Media.RenviDex)(w, "mobjPanomorph").CameraSpeedStep)
            box.Close()
        End Using
    End Sub

    <Fact>
    Public Sub point_cloud_opens_and_3d_measure_stays_with_the_licence_bits()
        ' The old log is deleted so that only a log written by this launch can satisfy the polling
        ' loop.
        IO.File.Delete(ProgramsLog)
        ' The variable is set in this process, so programs started from it inherit the log path.
        Environment.SetEnvironmentVariable("PROGRAMS_LOG", ProgramsLog)
        Global.My.MySettings.Default.PointCloudAppPath = Path.Combine(Programs, "PointCloud.exe")
        Dim film = MakeFilm("cloud", 6, True)
        Using w = PanoramoWindow(film)
            Dim isMainline, isManhole As Boolean
            ' The flags are passed in an array so the values IPFType writes back can be read from
            ' it; index 2 is the manhole flag.
            Dim args As Object() = {film, isMainline, isManhole}
            Assert.True(CBool(Invoke(w, "IPFType", args)))
            Assert.True(CBool(args(2)))
            ' No licence bit for 3-D here: the point cloud opens, measuring stays off.
            Assert.True(w.tsbShowPointCloud.Enabled)
            Assert.False(w.tsb3DMeasure.Enabled)
            OpenFilm(w, film)
            Assert.Empty(Messages(w, "tsb3DMeasure_Click"))
            Assert.Empty(Messages(w, "tsbShowPointCloud_Click"))
            ' Polls every 100 ms, up to 5 s in all, because the stub runs as a separate process.
            For i = 1 To 50
                If IO.File.Exists(ProgramsLog) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' The stub must have received a cloud.ply holding the 3 points written by MakeFilm.
            Assert.Contains("cloud.ply points=3", IO.File.ReadAllText(ProgramsLog))
        End Using
    End Sub

    ''' <summary>An Aries inspection file Name.ptd (one run) whose header names the video Name.avi beside it
    ''' (2 s at 25 fps), with the pipe image Name.apf: 2 m of pipe, the video 1 s a metre.</summary>
    Friend Shared Function AriesInspection(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "prisma-aries")
        Directory.CreateDirectory(dir)
        Dim video = Path.Combine(dir, name & ".avi")
        ' ffmpeg must be on PATH. The 2 s at 25 fps gives a 50-frame 160 x 120 clip, and -y
        ' overwrites an earlier run's file.
        Using p = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i testsrc2=size=160x120:rate=25 -t 2 -c:v mpeg4 """ & video & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Using bmp As New Bitmap(90, 180)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.Gray)
                ' A 4-pixel red band halfway down the 180-pixel image marks the middle of the
                ' pipe.
                g.FillRectangle(Brushes.Red, 0, 90, 90, 4)
            End Using
            ' Each line is a metre,time pair; 10000000 per metre matches the 1 s per metre named
            ' in the summary.
            Using pipe = PT.Media.PanomorphBitmap.FromImage(bmp, "0,0" & vbCrLf & "1,10000000" & vbCrLf & "2,20000000" & vbCrLf)
                Assert.True(pipe.ToFile(Path.Combine(dir, name & ".apf"), Global.TORVOTEC.Media.IRenviDex.ImageFormat.JPEG))
            End Using
        End Using
        Dim db = Path.Combine(dir, name & ".ptd")
        ' Each run starts from a fresh copy of the template, overwriting any earlier file.
        IO.File.Copy(Path.Combine(CommonFiles, "LorriLia Templates", "NASSCOv6.ptm"), db, True)
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            conn.Open()
            ' OLE DB parameters bind by position to "?", so the parameter name is not used. The
            ' video path is stored relative to the data file.
            Using cmd As New OleDb.OleDbCommand("INSERT INTO Runs (RunID, MPEGPath) VALUES (1, ?)", conn)
                cmd.Parameters.AddWithValue("@MPEGPath", name & ".avi")
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return db
    End Function

    <Fact>
    Public Sub an_opened_Aries_inspection_plays_its_video_loads_its_pipe_and_tags_at_the_video_s_place()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.Aries
        Dim db = AriesInspection("aries run")
        Using w = MainWindow(show:=True)
            w.ProcessCommandLine(New ObjectModel.ReadOnlyCollection(Of String)({db}))
            Dim pipe = Member(Of PT.Media.RenviDex)(w, "mobjPanomorph")
            ' Loading completes asynchronously, so this polls for the pipe's end location while
            ' pumping messages, up to about 5 s.
            For i = 1 To 50
                If pipe.EndLocation > 0 Then Exit For
                Threading.Thread.Sleep(100)
                Application.DoEvents()
            Next
            ' 2.0 is the last metre in the pipe image's calibration.
            Assert.Equal(2.0F, pipe.EndLocation)
            Dim playback = Member(Of PT.Media.PTPlayback)(w, "mobjPlayback")
            w.toggPanomorph.SelectOption(2)
            Assert.True(w.picPanomorphVideo.Visible)
            Invoke(w, "mobjPanomorph_DoubleClick", w.picPanomorphVideo, EventArgs.Empty)
            Assert.Equal(PT.Media.IPTPlayback.State.Running, playback.PlaybackState)
            ' After about 1.5 s at 1 s per metre, the video has passed 1 m, which the location
            ' check below relies on.
            Threading.Thread.Sleep(1500)
            Invoke(w, "mobjPanomorph_DoubleClick", w.picPanomorphVideo, EventArgs.Empty)
            Assert.Equal(PT.Media.IPTPlayback.State.Paused, playback.PlaybackState)
            ' Back on the pipe, at the place the video reached; F6 tags there.
            w.toggPanomorph.SelectOption(1)
            Assert.True(w.picPanomorph.Visible)
            Assert.True(pipe.Location >= 1.0F)
            Invoke(w, "PTPanoramo_KeyDown", w, New KeyEventArgs(Keys.F6))
            ' F6 must place the new detail at the pipe location the video reached.
            Assert.Equal(pipe.Location, w.ctlDetail.iLocation)
        End Using
    End Sub

    <Fact>
    Public Sub scanner_is_located_when_missing_and_launched_on_the_needed_film()
        IO.File.Delete(ProgramsLog)
        Environment.SetEnvironmentVariable("PROGRAMS_LOG", ProgramsLog)
        Dim scanner = Path.Combine(Programs, "MIRAVEL Scanner.exe")
        ' A missing scanner path forces the locate dialog before launch.
        Global.My.MySettings.Default.MIRAVELScannerLocation = "/nonexistent/MIRAVEL Scanner.exe"
        Using w = MainWindow()
            ' The temporary film path contains a space; the log check below expects it after the
            ' program name exactly as given.
            SetField(w, "mstrTempIPFPath", "/tmp/run 7.ipf")
            Dim titles As New List(Of String)
            WithDialogs(Sub(f)
                            titles.Add(f.Text)
                            ' Searches the form's controls and their direct children for the first
                            ' editable (DropDown-style) combo box and enters the scanner path
                            ' there.
                            Dim name = f.Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.Cast(Of Control)().Concat({c})).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                            name.Text = scanner
                            f.AcceptButton.PerformClick()
                        End Sub, Sub() Invoke(w, "mnuFileLaunchMIRAVELScanner_Click", w, EventArgs.Empty))
            ' Exactly one dialog may appear, the locate dialog; the chosen path must then be saved
            ' in the settings.
            Assert.Equal({"Select MIRAVEL Scanner Application"}, titles)
            Assert.Equal(scanner, Global.My.MySettings.Default.MIRAVELScannerLocation)
            For i = 1 To 50
                If IO.File.Exists(ProgramsLog) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal("MIRAVEL Scanner.exe /tmp/run 7.ipf", IO.File.ReadAllText(ProgramsLog).Trim())
        End Using
    End Sub
End Class
