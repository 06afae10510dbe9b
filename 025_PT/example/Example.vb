' The host's part of PT.RenviDex, as the inspection programs do it:
'   makepipe <out.pano> [rows]           make a pipe image (rings, clock stripes, positions) and write it
'   read <file.pano>                     read a pipe image and print its size, tiles and data
'   makestrips <folder> <count>          cut a made pipe into overlapping strips outN.bmp + outN.txt
'   blend <folder> <out.pano>            blend the strips of a folder into a pipe image (smartblend)
'   nav <positions file>                 parse a navigation string and print its items
'   view <file.pano> <snapshot.bmp> [video] [screenshot prefix]
'        RenviDexCtl on a form: load, camera, clock position, play, snapshot, unfolded and large
'        unfolded views, then the video through the control's playback
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading

Module Example
    ''' <summary>
    ''' Dispatches on the first argument, case-insensitively. An unknown command matches no Case and
    ''' does nothing, and missing optional arguments take defaults, such as 1500 rows for makepipe.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Select Case args(0).ToLower
            Case "makepipe" : MakePipe(args(1), If(args.Length > 2, CInt(args(2)), 1500))
            Case "read" : Read(args(1))
            Case "makestrips" : MakeStrips(args(1), CInt(args(2)))
            Case "blend" : Blend(args(1), args(2))
            Case "nav" : Nav(args(1))
            Case "view" : View(args(1), args(2), If(args.Length > 3, args(3), ""), If(args.Length > 4, args(4), ""))
        End Select
    End Sub

    ''' <summary>An unrolled pipe 360 wide: a ring every 100 rows, a stripe at each quarter.</summary>
    Function PipePicture(ByVal rows As Integer) As Bitmap
        Dim bmp As New Bitmap(360, rows, PixelFormat.Format24bppRgb)
        Using g As Graphics = Graphics.FromImage(bmp)
            For y As Integer = 0 To rows - 1 Step 10
                ' Bands 10 rows high whose red rises by 15 per band and repeats every 100 rows:
                ' row 230 is band 23, 23 Mod 10 = 3, so red is 90 + 45 = 135.
                g.FillRectangle(New SolidBrush(Color.FromArgb(90 + (y \ 10 Mod 10) * 15, 70, 50)), 0, y, 360, 10)
            Next
            For y As Integer = 0 To rows - 1 Step 100
                ' A 4-row white ring every 100 rows, labelled with its metre number at the middle
                ' column, so row 300 shows 3.
                g.FillRectangle(Brushes.White, 0, y, 360, 4)
                g.DrawString((y \ 100).ToString, SystemFonts.DefaultFont, Brushes.Yellow, 180, y + 6)
            Next
            ' Stripes 6 pixels wide at x 0, 90, 180 and 270, one at each quarter of the 360
            ' columns.
            For x As Integer = 0 To 270 Step 90
                g.FillRectangle(Brushes.SteelBlue, x, 0, 6, rows)
            Next
        End Using
        Return bmp
    End Function

    ''' <summary>Position lines "location,time": one metre per 100 rows, 25 frames a metre at 25 fps.</summary>
    Function Positions(ByVal firstRow As Integer, ByVal lastRow As Integer) As String
        Dim sb As New Text.StringBuilder
        For y As Integer = firstRow To lastRow Step 100
            ' One line per 100 rows from firstRow: the metres with two decimals in invariant
            ' culture, a 0, and a time of row × 100000, so row 200 gives "2.00,0,20000000". CLng
            ' keeps the product from overflowing Integer on long pipes.
            sb.Append((y / 100).ToString("0.00", Globalization.CultureInfo.InvariantCulture) & ",0," & (CLng(y) * 100000).ToString & vbCrLf)
        Next
        Return sb.ToString
    End Function

    Sub MakePipe(ByVal path As String, ByVal rows As Integer)
        ' The positions cover rows 0 to rows - 1, so the default 1500 rows gives 15 lines, 0.00 to
        ' 14.00 m.
        Using bmp As Bitmap = PipePicture(rows), pano As PanomorphBitmap = PanomorphBitmap.FromImage(bmp, Positions(0, rows - 1))
            Console.WriteLine("written: " & pano.ToFile(path, IRenviDex.ImageFormat.JPEG, True, 90))
        End Using
    End Sub

    Sub Read(ByVal path As String)
        Using pano As New PanomorphBitmap(path)
            ' Prints the total size and then each tile's size, since the image can be held as
            ' several tiles.
            Console.WriteLine("size " & pano.TotalWidth & "x" & pano.TotalHeight & ", tiles " & pano.Images.Length & " (" & String.Join(" ", pano.Images.Select(Function(b) b.Width & "x" & b.Height)) & ")")
            ' Counts the non-empty CRLF-separated lines of the stored position data.
            Console.WriteLine("data lines " & pano.Data.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
        End Using
    End Sub

    Sub MakeStrips(ByVal folder As String, ByVal count As Integer)
        Directory.CreateDirectory(folder)
        Const strip As Integer = 400, overlap As Integer = 50
        ' Strips of 400 rows start every 350 rows and overlap by 50, so count strips need count ×
        ' 350 + 50 rows; 3 strips take 1100.
        Using bmp As Bitmap = PipePicture(count * (strip - overlap) + overlap)
            For k As Integer = 0 To count - 1
                ' For k = 1, top is 350. Its positions start at the next whole metre, 350 + (100 -
                ' 50) Mod 100 = 400, and stop at row 350 + 400 - 50 - 1 = 699, giving 4.00 to 6.00
                ' m; from row 700 on, strip 2 takes over.
                Dim top As Integer = k * (strip - overlap)
                Using part As Bitmap = bmp.Clone(New Rectangle(0, top, bmp.Width, strip), PixelFormat.Format24bppRgb)
                    part.Save(Path.Combine(folder, "out" & k & ".bmp"), ImageFormat.Bmp)
                End Using
                ' Each strip's positions, without the rows the next strip covers again.
                File.WriteAllText(Path.Combine(folder, "out" & k & ".txt"), Positions(top + (100 - top Mod 100) Mod 100, top + strip - overlap - 1))
            Next
            ' Reports the whole pipe's height, e.g. 1100 for 3 strips.
            Console.WriteLine("strips: " & count & ", pipe rows " & bmp.Height)
        End Using
    End Sub

    Sub Blend(ByVal folder As String, ByVal target As String)
        ' Set by the completion handler whether blending failed or produced an image.
        Dim done As New ManualResetEvent(False)
        Using blender As New PTBlendPanomorph
            ' The error and the image are each handled when present; the image is written as PNG
            ' and then disposed.
            AddHandler blender.ImageProcessComplete, Sub(image, err)
                                                         If err IsNot Nothing Then Console.WriteLine("error: " & err.Message)
                                                         If image IsNot Nothing Then
                                                             Console.WriteLine("blended " & image.TotalWidth & "x" & image.TotalHeight & " in " & image.Images.Length & " tiles")
                                                             Console.WriteLine("written: " & image.ToFile(target, IRenviDex.ImageFormat.PNG))
                                                             image.Dispose()
                                                         End If
                                                         done.Set()
                                                     End Sub
            ' Prints what ProcessImagesFolder returns; blending goes on after it returns and ends
            ' in the handler above.
            Console.WriteLine("started: " & blender.ProcessImagesFolder(folder))
            ' The completion is raised through the message loop of the thread that started it.
            While Not done.WaitOne(10)
                Application.DoEvents()
            End While
        End Using
    End Sub

    Sub Nav(ByVal path As String)
        Using engine As New RenviDex
            ' The file's text is handed over as the navigation string, and its parsed entries are
            ' then read from NavigationItems.
            engine.NavigationString = File.ReadAllText(path)
            For Each item As PanomorphNavigationItem In engine.NavigationItems
                Console.WriteLine(item.Location & " m at " & item.TimeInVideo)
            Next
        End Using
    End Sub

    Sub View(ByVal pipe As String, ByVal snapshot As String, ByVal video As String, ByVal shots As String)
        Dim frm As New Form With {.Text = "RenviDexCtl", .ClientSize = New Size(700, 420)}
        Dim ctl As New RenviDexCtl With {.Dock = DockStyle.Fill}
        frm.Controls.Add(ctl)
        ' Invoke runs the action on the form's thread and waits for it, so each of the worker's
        ' steps below finishes before the next starts.
        Dim ui As Action(Of Action) = Sub(a) frm.Invoke(a)
        ' With no screenshot prefix nothing is captured. Otherwise it waits 700 ms for drawing,
        ' then runs import to grab the screen into prefix + name + .png and waits for it to exit.
        Dim shot As Action(Of String) = Sub(name)
                                            If shots = "" Then Return
                                            Thread.Sleep(700)
                                            Process.Start("import", "-window root " & shots & name & ".png").WaitForExit()
                                        End Sub
        ' Counts location changes during play; Interlocked keeps the count whole whichever thread
        ' raises the event.
        AddHandler ctl.PanomorphLocationChanged, Sub() Interlocked.Increment(moves)
        ' As the inspection program does: a left click on the large unfolded view moves there.
        AddHandler ctl.LargeUnfoldedMouseDown, Sub(x, y, buttons, location, clock)
                                                    Console.WriteLine("large view " & buttons.ToString & " at " & location.ToString("0.0") & " m, " & clock & " o'clock")
                                                    ' The buttons are masked with the Left flag, and a
                                                    ' clock of 0 marks a point with no pipe under it, so
                                                    ' only a left click on the pipe moves the location.
                                                    If (buttons And UnfoldedView.MouseButtons.Left) <> 0 AndAlso clock <> 0 Then ctl.PanomorphLocation = location
                                                End Sub
        ' The worker starts once the form is shown, so the window handle exists before the first
        ' Invoke.
        AddHandler frm.Shown, Sub()
            Dim t As New Thread(Sub()
                ui(Sub()
                       ctl.PipeImageFilename = pipe
                       ' Prints LoadPipe's result with the location range and the count of
                       ' non-empty lines in PipeData.
                       Console.WriteLine("load: " & ctl.LoadPipe() & ", " & ctl.StartLocation & " to " & ctl.EndLocation & " m, data lines " & ctl.PipeData.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
                       ctl.PanomorphLocation = 3
                   End Sub)
                shot("1-loaded")
                ui(Sub()
                       ' The camera angles are set in radians converted from degrees and printed
                       ' back in degrees, which shows the round trip.
                       ctl.Yaw = ctl.DegreesToRadians(30) : ctl.Pitch = ctl.DegreesToRadians(10) : ctl.Zoom = 1.5
                       Console.WriteLine("camera yaw " & ctl.RadiansToDegrees(ctl.Yaw).ToString("0") & ", pitch " & ctl.RadiansToDegrees(ctl.Pitch).ToString("0") & ", zoom " & ctl.Zoom)
                       ctl.SetCurrentClockPosition(3)
                       Console.WriteLine("clock position: " & ctl.GetCurrentClockPosition())
                       ' Yaw and pitch go back to 0 before the snapshot is written.
                       ctl.Yaw = 0 : ctl.Pitch = 0
                       Console.WriteLine("snapshot: " & ctl.MakeBMP(snapshot))
                       ctl.ShowUnfolded = True
                       ctl.LargeUnfoldedVisible = True
                       ctl.PlayRate = 400
                       ' Plays from the current location to the end of the pipe.
                       Console.WriteLine("play: " & ctl.PlayPipe(ctl.PanomorphLocation, ctl.EndLocation))
                   End Sub)
                shot("2-playing")
                ' Play runs for 1.5 s before the location and event count are read.
                Thread.Sleep(1500)
                ui(Sub() Console.WriteLine("playing " & ctl.IsPlaying & ", location " & ctl.PanomorphLocation.ToString("0.0") & " m, location events " & moves))
                ui(Sub() ctl.CancelPlay())
                ' Gives the cancel 200 ms to take effect before IsPlaying is read again.
                Thread.Sleep(200)
                ui(Sub() Console.WriteLine("after cancel playing " & ctl.IsPlaying))
                ' The video steps run only when a video path was given.
                If video <> "" Then
                    ui(Sub()
                           ctl.LargeUnfoldedVisible = False
                           ctl.MediaFilePath = video
                           ctl.PanomorphLocation = 2
                           ctl.ShowPlayback()
                       End Sub)
                    ' The pipe location picked the video frame (2 m is 2 s in the positions).
                    Console.WriteLine("video play: " & ctl.Play() & ", last frame " & ctl.LastFrameNumber)
                    Thread.Sleep(1500)
                    shot("3-video")
                    ui(Sub()
                           ctl.Pause()
                           ' The paused frame's number is mapped back to a pipe location.
                           Console.WriteLine("video frame " & ctl.CurrentFrame & " -> pipe location " & ctl.PanomorphLocation.ToString("0.0"))
                           ctl.ShowPanomorph()
                           Console.WriteLine("back on the pipe at " & ctl.PanomorphLocation.ToString("0.0") & " m")
                       End Sub)
                End If
                ui(Sub()
                       ctl.UnloadPipe()
                       ' With the pipe unloaded, the snapshot and play results show how both
                       ' behave without a pipe.
                       Console.WriteLine("unloaded: snapshot " & ctl.MakeBMP(snapshot & ".after.bmp") & ", play " & ctl.PlayPipe(0, 1))
                   End Sub)
                ' Closing the form ends Application.Run on the main thread.
                ui(Sub() frm.Close())
            End Sub)
            ' A background thread does not keep the process alive once Main returns.
            t.IsBackground = True
            t.Start()
        End Sub
        Application.Run(frm)
        ' Run has returned by now, after the worker closed the form.
        ctl.Dispose()
    End Sub
    ''' <summary>
    ''' Shared by the location event handler and the play report in View.
    ''' </summary>
    Private moves As Integer = 0
End Module
