' Exercises the pipe viewer at three levels: the control, the pipe image file format and the
' navigation data. Each test builds a synthetic picture with Picture and writes it, or cuts it,
' into files under one temp folder. The test then reads it back through RenviDexCtl,
' PanomorphBitmap or the navigation engine. AssertSamePixels stacks the returned tiles top to
' bottom and compares them with the source picture. The shared Positions text feeds both the
' control test and the navigation test, so its three lines fix the expected start, end and
' interpolated times.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading

Public Class RenviDexTests

    ''' <summary>
    ''' Returns a path in a fixed subfolder of the system temp folder. CreateDirectory does nothing
    ''' when the folder already exists, so every call can make it, and later runs reuse the same
    ''' file names.
    ''' </summary>
    Private Shared Function TempPath(ByVal name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "renvidex_tests")
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>A picture whose every row and column can be told apart.</summary>
    Private Shared Function Picture(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim bmp As New Bitmap(width, height, PixelFormat.Format24bppRgb)
        For y As Integer = 0 To height - 1
            For x As Integer = 0 To width - 1
                ' Red holds the row modulo 256. Green holds the row's 256-row block in its high
                ' nibble and the column modulo 16 in its low nibble. Blue holds the column. For
                ' example, pixel (3, 300) is R 44, G 16 + 3 = 19, B 3. Widths must stay at or
                ' below 256, because FromArgb rejects channel values above 255.
                bmp.SetPixel(x, y, Color.FromArgb(y Mod 256, ((y \ 256) Mod 16) * 16 + x Mod 16, x))
            Next
        Next
        Return bmp
    End Function

    ''' <summary>
    ''' The tiles must cover the expected picture in order. y0 is the source row where the current
    ''' tile starts, so tiles of heights 64, 64 and 22 are checked from rows 0, 64 and 128. The last
    ''' assert then requires them to total 150.
    ''' </summary>
    Private Shared Sub AssertSamePixels(ByVal expected As Bitmap, ByVal tiles As Bitmap(), ByVal tolerance As Integer)
        Dim y0 As Integer = 0
        For Each tile As Bitmap In tiles
            Assert.Equal(expected.Width, tile.Width)
            ' Samples every 7th row and every 5th column. Each of R, G and B may differ from the
            ' source by at most tolerance.
            For y As Integer = 0 To tile.Height - 1 Step 7
                For x As Integer = 0 To tile.Width - 1 Step 5
                    Dim a As Color = expected.GetPixel(x, y0 + y), b As Color = tile.GetPixel(x, y)
                    Assert.True(Math.Abs(CInt(a.R) - b.R) <= tolerance AndAlso Math.Abs(CInt(a.G) - b.G) <= tolerance AndAlso Math.Abs(CInt(a.B) - b.B) <= tolerance, "pixel " & x & "," & (y0 + y))
                Next
            Next
            y0 += tile.Height
        Next
        Assert.Equal(expected.Height, y0)
    End Sub

    ''' <summary>
    ''' Three navigation lines, each holding a location, a second field and a time. The 1.0 line
    ''' comes last, out of location order, so any reader that sorts must move it. The smallest
    ''' location is 0.5 and the largest is 1.5.
    ''' </summary>
    Private Const Positions As String = "0.5,0,5000000" & vbCrLf & "1.5,0,15000000" & vbCrLf & "1.0,3,10000000" & vbCrLf

    ' The control loads a pipe image file, turns the camera, plays along the pipe and saves
    ' what it drew.
    <Fact>
    Public Sub Control_LoadsPipe_MovesCamera_Plays_Snapshots()
        Dim file As String = TempPath("control.pano")
        Using bmp As Bitmap = Picture(64, 300), pano As PanomorphBitmap = PanomorphBitmap.FromImage(bmp, Positions)
            Assert.True(pano.ToFile(file, IRenviDex.ImageFormat.PNG))
        End Using
        Using ctl As New RenviDexCtl
            ctl.PipeImageFilename = file
            Assert.True(ctl.LoadPipe())
            ' PipeData returns the file's data text unchanged. The start and end locations match
            ' the smallest and largest locations in Positions.
            Assert.Equal(Positions, ctl.PipeData)
            Assert.Equal(0.5F, ctl.StartLocation)
            Assert.Equal(1.5F, ctl.EndLocation)
            ' With no video open, showing the pipe image keeps its location.
            ctl.PanomorphLocation = 1.0F
            ctl.ShowPanomorph()
            Assert.Equal(1.0F, ctl.PanomorphLocation)
            ' The clock position set on the control must read back as the same value.
            ctl.SetCurrentClockPosition(9)
            Assert.Equal(9, ctl.GetCurrentClockPosition())
            Dim snapshot As String = TempPath("control.bmp")
            Assert.True(ctl.MakeBMP(snapshot))
            Using shot As New Bitmap(snapshot)
                Assert.True(shot.Width > 0)
            End Using
            ' Interlocked keeps the counter exact if the event is raised on a thread other than
            ' the test's.
            Dim moves As Integer = 0
            AddHandler ctl.PanomorphLocationChanged, Sub() Interlocked.Increment(moves)
            ctl.PlayRate = 300
            Assert.True(ctl.PlayPipe(0.5F, 1.5F))
            ' 600 ms at PlayRate 300 gives playback time to move past the start before IsPlaying,
            ' the location and the event count are checked.
            Thread.Sleep(600)
            Assert.True(ctl.IsPlaying)
            Assert.True(ctl.PanomorphLocation > 0.5F)
            Assert.True(moves > 0)
            ' The first sleep lets the cancel take effect. The location read afterwards must still
            ' be the same 200 ms later, which shows no further step arrives once play is
            ' cancelled.
            ctl.CancelPlay()
            Thread.Sleep(100)
            Dim stoppedAt As Single = ctl.PanomorphLocation
            Thread.Sleep(200)
            Assert.False(ctl.IsPlaying)
            Assert.Equal(stoppedAt, ctl.PanomorphLocation)
            ' With the pipe unloaded, both the snapshot and playback return False instead of
            ' acting.
            ctl.UnloadPipe()
            Assert.False(ctl.MakeBMP(TempPath("unloaded.bmp")))
            Assert.False(ctl.PlayPipe(0.5F, 1.5F))
        End Using
    End Sub

    ' A pipe image written in the current layout reads back with its pixels, size and data.
    <Fact>
    Public Sub PanomorphBitmap_WritesAndReadsVersion2()
        Dim file As String = TempPath("v2.pano")
        Using bmp As Bitmap = Picture(64, 150)
            Using pano As PanomorphBitmap = PanomorphBitmap.FromImage(bmp, Positions)
                Assert.True(pano.ToFile(file, IRenviDex.ImageFormat.PNG))
            End Using
            Using read As New PanomorphBitmap(file)
                Assert.Equal(64, read.TotalWidth)
                Assert.Equal(150, read.TotalHeight)
                ' Tiles are as tall as the image is wide. 150 rows at width 64 split into 64, 64
                ' and a 22-row remainder. Tolerance 0 holds because PNG is lossless.
                Assert.Equal({64, 64, 22}, read.Images.Select(Function(b) b.Height).ToArray)
                Assert.Equal(Positions, read.Data)
                AssertSamePixels(bmp, read.Images, 0)
            End Using
        End Using
    End Sub

    ' The tile count is one byte in the file: a long pipe of more than 255 tiles still round trips.
    <Fact>
    Public Sub PanomorphBitmap_KeepsMoreThan255Tiles()
        Dim file As String = TempPath("long.pano")
        ' 16 × 300 + 5 = 4805 rows at width 16 give 300 full tiles plus a 5-row tile. That is 301
        ' tiles, more than a single byte can count.
        Using bmp As Bitmap = Picture(16, 16 * 300 + 5)
            Using pano As PanomorphBitmap = PanomorphBitmap.FromImage(bmp, "")
                Assert.Equal(301, pano.Images.Length)
                Assert.True(pano.ToFile(file, IRenviDex.ImageFormat.PNG))
            End Using
            Using read As New PanomorphBitmap(file)
                Assert.Equal(301, read.Images.Length)
                Assert.Equal(16 * 300 + 5, read.TotalHeight)
                AssertSamePixels(bmp, read.Images, 0)
            End Using
        End Using
    End Sub

    <Runtime.InteropServices.DllImport("libc")> Private Shared Function geteuid() As UInteger
    End Function
    <Runtime.InteropServices.DllImport("libc")> Private Shared Function seteuid(ByVal uid As UInteger) As Integer
    End Function

    ' A picture file the user may only read loads; root reads it as nobody, as root may write any file.
    <Fact>
    Public Sub PanomorphBitmap_LoadsAPictureTheUserMayOnlyRead()
        Dim file As String = TempPath("readonly.png")
        Using bmp As Bitmap = Picture(32, 40)
            bmp.Save(file, ImageFormat.Png)
        End Using
        IO.File.SetAttributes(file, FileAttributes.ReadOnly)
        Dim root As Boolean = geteuid() = 0
        ' seteuid must return 0, or the test stops before reading. The Finally restores uid 0 and
        ' clears the attribute, so a later run can overwrite the file.
        If root Then Assert.Equal(0, seteuid(65534))
        Try
            Using pano As PanomorphBitmap = PanomorphBitmap.FromImageFile(file, "d")
                Assert.Equal(40, pano.TotalHeight)
            End Using
        Finally
            If root Then seteuid(0)
            IO.File.SetAttributes(file, FileAttributes.Normal)
        End Try
    End Sub

    ' Version 1 files hold tiles of any height; reading recuts them into square tiles.
    <Fact>
    Public Sub PanomorphBitmap_ReadsVersion1AndRejectsOthers()
        Using bmp As Bitmap = Picture(40, 130)
            Dim parts As New List(Of Byte())
            ' Two bands of 70 and 60 rows act as version 1 tiles whose heights differ from the
            ' width.
            For Each band As Rectangle In {New Rectangle(0, 0, 40, 70), New Rectangle(0, 70, 40, 60)}
                Using part As Bitmap = bmp.Clone(band, PixelFormat.Format24bppRgb), ms As New MemoryStream
                    part.Save(ms, ImageFormat.Png)
                    parts.Add(ms.ToArray)
                End Using
            Next
            ' The data block is UTF-16, so "v1 data" takes 14 bytes.
            Dim data() As Byte = Text.Encoding.Unicode.GetBytes("v1 data")
            Using ms As New MemoryStream, w As New BinaryWriter(ms)
                w.Write(Text.Encoding.ASCII.GetBytes("PTMORPH"))
                ' The Int32 after the magic is the header length. It counts 7 magic bytes, itself,
                ' the version byte, the count byte, one Int64 size per part and the data: 7 + 4 +
                ' 1 + 1 + 16 + 14 = 43. The part PNGs follow the header.
                w.Write(7 + 4 + 1 + 1 + 8 * parts.Count + data.Length)
                w.Write(CByte(1))
                w.Write(CByte(parts.Count))
                For Each p As Byte() In parts
                    w.Write(CLng(p.Length))
                Next
                w.Write(data)
                For Each p As Byte() In parts
                    w.Write(p)
                Next
                ms.Position = 0
                Using read As New PanomorphBitmap(ms)
                    Assert.Equal("v1 data", read.Data)
                    ' 130 rows recut to width 40 give tiles of 40, 40, 40 and 10 rows. Tolerance 2
                    ' lets each channel differ by up to 2.
                    Assert.Equal({40, 40, 40, 10}, read.Images.Select(Function(b) b.Height).ToArray)
                    AssertSamePixels(bmp, read.Images, 2)
                End Using
            End Using
        End Using
        ' Bytes that do not start with the expected header must make the constructor throw
        ' ArgumentException.
        Using ms As New MemoryStream(Text.Encoding.ASCII.GetBytes("NOTAPIPEIMAGE"))
            Assert.Throws(Of ArgumentException)(Sub()
                                                     Dim b As New PanomorphBitmap(ms)
                                                 End Sub)
        End Using
    End Sub

    ' Strips with their position files are blended (smartblend) into one pipe image. The
    ' blender looks for smartblend beside the program, so the example program runs it.
    <Fact>
    Public Sub Blend_JoinsStripsIntoPipeImage()
        Dim folder As String = TempPath("strips"), target As String = TempPath("blend.pano")
        ' The folder is emptied first, so files from an earlier run cannot affect the blend or the
        ' final leftover check.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        ' Strips start every 120 − 50 = 70 rows. The three strips begin at rows 0, 70 and 140, and
        ' the last ends at row 260, the picture's height.
        Const strip As Integer = 120, overlap As Integer = 50
        Using bmp As Bitmap = Picture(60, 3 * (strip - overlap) + overlap)
            For k As Integer = 0 To 2
                Using part As Bitmap = bmp.Clone(New Rectangle(0, k * (strip - overlap), 60, strip), PixelFormat.Format24bppRgb)
                    part.Save(Path.Combine(folder, "out" & k & ".bmp"), ImageFormat.Bmp)
                End Using
                ' Each strip gets a one-line position file. The blended result must join these in
                ' strip order.
                File.WriteAllText(Path.Combine(folder, "out" & k & ".txt"), k & ",0," & k * 1000 & vbCrLf)
            Next
            ' Goes from the test assembly's folder up three levels, then into the example
            ' program's debug output.
            Dim example As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(RenviDexTests).Assembly.Location), "../../../example/bin/Debug"))
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(example, "RenviDexExample.exe") & """ blend """ & folder & """ """ & target & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            ' Mono starts smartblend.exe by name from PATH.
            psi.EnvironmentVariables("PATH") = Path.Combine(example, "smartblend") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
            Dim run As Process = Process.Start(psi)
            ' Reading all output before WaitForExit keeps the child process from blocking on a
            ' full output pipe.
            Dim output As String = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Assert.Contains("written: True", output)
            Using result As New PanomorphBitmap(target)
                Assert.Equal(bmp.Height, result.TotalHeight)
                Assert.Equal("0,0,0" & vbCrLf & "1,0,1000" & vbCrLf & "2,0,2000" & vbCrLf, result.Data)
                ' The strips are cut from one picture, so even the blended rows match it, top tile
                ' (strip 0, where the positions start) first.
                AssertSamePixels(bmp, result.Images, 2)
            End Using
        End Using
        ' No file ending in output.bmp may remain in the strips folder once blending is done.
        Assert.Empty(Directory.GetFiles(folder, "*output.bmp"))
    End Sub

    ' A navigation string gives its items sorted by location, first field the location and
    ' last field the time; lines with one field are skipped.
    <Fact>
    Public Sub Navigation_ParsesPositions()
        Using engine As New PT.Media.RenviDex
            ' Adds a one-field line and a four-field line. The first is skipped. The second takes
            ' location 2.5 and time 25000000 from its first and last fields.
            engine.NavigationString = Positions & "garbage" & vbCrLf & "2.5,x,y,25000000" & vbCrLf
            Dim items = engine.NavigationItems
            Assert.Equal({0.5F, 1.0F, 1.5F, 2.5F}, items.Select(Function(i) i.Location).ToArray)
            Assert.Equal({5000000L, 10000000L, 15000000L, 25000000L}, items.Select(Function(i) i.TimeInVideo).ToArray)
            ' 1.25 lies halfway between 1.0 and 1.5, so the time interpolates to 10000000 + 0.5 ×
            ' 5000000 = 12500000.
            engine.Location = 1.25F
            Assert.Equal(12500000L, engine.CurrentTime)
        End Using
        ' A new navigation list starts with no items.
        Assert.Equal(0, New PanomorphNavigation().Count)
    End Sub

End Class
