' Runs the ScanExplorer classes end to end and prints what they produce. Positions use shared
' start, circumference and radius settings that must be set before any position is built. Ten
' generated JPEGs are both kept as files and appended to one stream, so that two image caches can
' load the same images, one from the files and one from the stream. The panorama viewer is hosted
' in a shown form, where its menu, settings dialog, snapshot and form state are tried. Last,
' settings objects are written to their text lines and read back.
Imports TORLATIX.Tech.Multimedia.ScanExplorer

' Does ScanExplorer's part for TORLATIX.ScanEx.Base.VB (014), and through it for the panorama
' viewer of 005 (loaded by 001's DllCreate): positions and conversions, the image cache over a side
' scan made here, the viewer shown in a front-view window, and the settings lines.
' Usage: ScanExBaseExample.exe [seconds to keep the window open]
Module Program
    Sub Main(ByVal args() As String)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ScanExBaseExample")
        Directory.CreateDirectory(dir)

        Console.WriteLine("-- positions (start 6 h, circumference 1200 mm, radius 150 mm)")
        ' These are shared fields reached through the type, so they apply to both positions built
        ' below.
        sSSPos.startH = 6 : sSSPos.maxUnfoldMM = 1200 : sSSPos.maxRadiusMM = 150
        Dim a As New sSSPos(12.5!, 9.0!)
        Dim b As New sSSPos(13000, 600)
        Console.WriteLine(a.ToString & " | unfold " & a.UnfoldMM & " | WinCan " & a.ToWinCanString & " | " & a.GetString(True, 0) _
            & " | " & a.GetString(False, 0) & " | angle " & a.AngleDEG & " deg | pano " & a.GetDegrees & " deg")
        Console.WriteLine(b.ToString & " | 2D to a " & a.Length2DToPos(b).ToString("0.0") & " mm | 3D to a " & a.Length3DToPos(b).ToString("0.0") & " mm")

        Console.WriteLine("-- image cache over a side scan of 10 images")
        Dim ss(9) As clsSS
        Using ssStream As New FileStream(Path.Combine(dir, "sidescan.bin"), FileMode.Create, FileAccess.ReadWrite)
            For i As Integer = 0 To 9
                Dim file As String = Path.Combine(dir, "SS" & i.ToString("0000") & ".jpg")
                Using bmp As New Bitmap(120, 400)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.Clear(Color.FromArgb(40 + i * 20, 60, 90))
                        g.DrawString(i.ToString, SystemFonts.DefaultFont, Brushes.White, 10, 10)
                    End Using
                    bmp.Save(file, Imaging.ImageFormat.Jpeg)
                End Using
                Dim bytes() As Byte = IO.File.ReadAllBytes(file)
                ' iStreamPos is taken before the Write, so each clsSS records where its JPEG
                ' starts in sidescan.bin and how many bytes it has.
                ss(i) = New clsSS With {.oImgSSFile = New FileInfo(file), .iStreamPos = ssStream.Position, .iStreamLen = bytes.Length}
                ssStream.Write(bytes, 0, bytes.Length)
            Next
            Dim gamma As New TORLATIX.Core.clsGammaCorrector
            ' Both caches get the same clsSS list; only the second gets the stream, so it reads
            ' image bytes from their recorded offsets instead of the files.
            Using fromFiles As New clsImgCache(4, enmScanApp.DS2, Nothing, ss, gamma, Nothing), _
                  fromStream As New clsImgCache(4, enmScanApp.DS2, Nothing, ss, gamma, ssStream)
                For Each i As Integer In {0, 3, 7, 3}
                    ' The file cache applies gamma 1.5 and the stream cache 1, so the printed red
                    ' values differ; image 3 was drawn with red 40 + 3 * 20 = 100 before JPEG and
                    ' gamma.
                    Dim img1 As Bitmap = DirectCast(fromFiles.GetImg(0, 9, i, 1.5!, 1), Bitmap)
                    Dim img2 As Bitmap = DirectCast(fromStream.GetImg(0, 9, i, 1, 1), Bitmap)
                    Console.WriteLine("image " & i & ": file " & img1.Width & "x" & img1.Height & " red " & img1.GetPixel(60, 300).R _
                        & " (gamma 1.5) | stream red " & img2.GetPixel(60, 300).R)
                Next
            End Using
        End Using

        Console.WriteLine("-- panorama viewer in a front view window")
        Dim frm As New Form With {.Text = "Front view", .ClientSize = New Size(480, 360)}
        Dim pnl As New Panel With {.Dock = DockStyle.Fill}
        frm.Controls.Add(pnl)
        ' The form is shown and its messages pumped so that its window and the panel's handle
        ' exist before they go to the viewer.
        frm.Show()
        Application.DoEvents()
        Using viewer As New clsPanoViewer(frm.Handle, pnl.Handle, Path.Combine(dir, "film.ipf"))
            viewer.ViewPhiDeg = 30
            viewer.Show(True, 12345)
            viewer.Resize()
            Console.WriteLine("created " & viewer.IsCreated & ", distance " & viewer.GetDistanceMM() & " mm, phi " & viewer.ViewPhiDeg)
            viewer.SendMenuCommand(viewer.GetServerMinMenuID() + 3)
            viewer.SetGammaCorr(1.4!)
            ' Settings opens a modal dialog; a WinForms timer still ticks in that dialog's message
            ' loop and closes every form other than frm by setting DialogResult, so the call
            ' returns without a user.
            Dim closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                            If f IsNot frm Then f.DialogResult = DialogResult.OK
                                        Next
                                    End Sub
            closer.Start()
            viewer.Settings()
            closer.Stop()
            viewer.GetDistanceMM()
            Console.WriteLine("after menu 'look right': phi " & viewer.ViewPhiDeg & ", point cloud " & viewer.HasPointCloud())
            Dim bmpFile As String = Path.Combine(dir, "pano.bmp")
            Console.WriteLine("snapshot " & bmpFile & ": " & viewer.DigPicture(bmpFile))
            ' The Do loop tests its condition at the end, so with no argument it pumps messages
            ' once and goes on.
            Dim keep As Integer = If(args.Length > 0, CInt(args(0)), 0)
            Dim until As Date = Now.AddSeconds(keep)
            Do
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop While Now < until
            Console.WriteLine("-- form state")
            Dim state As New clsFormState
            Dim bounds As Rectangle = frm.Bounds
            state.Maximize(frm)
            Console.WriteLine("maximized " & state.IsMaximized & " " & frm.WindowState.ToString)
            ' Restore should return the form to its earlier state, and the line below prints
            ' whether the bounds saved before Maximize came back.
            state.Restore(frm)
            Console.WriteLine("restored " & frm.WindowState.ToString & ", bounds kept " & (frm.Bounds = bounds))
        End Using
        frm.Close()

        Console.WriteLine("-- settings lines")
        Dim ana As New clsAnalyserSettings()
        ana.sLabelJoint = "Joint" : ana.oPenLaterals.DashStyle = Drawing2D.DashStyle.Dot
        Dim line As String = ana.ToString
        Console.WriteLine("analyser: " & line)
        ' Parsing the written line with the constructor and writing it again shows whether the
        ' text round-trips.
        Console.WriteLine("read back: " & New clsAnalyserSettings(line).ToString)
        Dim prn As New clsPrintSettings("1.0;20.0;Pipe 1;Letter;2;False;30;15;12;10")
        Console.WriteLine("print: " & prn.ToString)
        Dim lay As New clsWndLayout("Mine") With {.main = New Rectangle(0, 0, 607, 730), .frontviewType = enmFrontViewType.Panorama}
        Console.WriteLine("layout: " & lay.ToString)
        ' The cell's rectangle is 120x40, drawn into a 130x50 bitmap so the whole cell fits on the
        ' page.
        Dim cell As New clsPrintCell("Distance", "12.345 m", SystemFonts.DefaultFont, SystemFonts.DefaultFont, New Rectangle(0, 0, 120, 40), 1, 1, True)
        Using page As New Bitmap(130, 50)
            Using g As Graphics = Graphics.FromImage(page)
                g.Clear(Color.White)
                cell.Draw(g)
            End Using
            page.Save(Path.Combine(dir, "cell.png"))
        End Using
        Console.WriteLine("print cell drawn to " & Path.Combine(dir, "cell.png"))
    End Sub
End Module
