Imports System.Diagnostics
Imports System.Globalization
Imports TORLATIX.Tech.Multimedia.ScanExplorer

' Stands in for PTPanoView (PT.Video), the Panoramo engine's viewer that Prisma drives: a plain
' viewer of an IPF film, read as a RIFF container (frames "00dc"/"00db", each a JPEG/BMP picture
' of the pipe, read by the ScanExplorer media stand-in; an optional "pcld" chunk holds the film's
' point cloud as PLY text). It shows the frame at the current location in the owner window, an
' unfolded band (a ring of each frame unrolled) in the unfolded owner window, a settings dialog
' (distance between frames), BMP snapshots, navigation strings, and hands the point cloud to the
' point-cloud program. 3-D measuring works once 3-D is initialized on a film with a point cloud.
Namespace PT.Video
Public Class PTPanoView
    Implements IDisposable
    Public Event LocationChanged()
    Public Property AutoSave As Boolean
    Public Property ReadableUnfoldedOwner As Integer
    Public Property ReadOnlyUnfoldedOwner As Integer
    Public Property ReadableOwner As Integer
    Public Property ReadOnlyOwner As Integer
    Public Property Angle As Single
    Public Property PositionDegrees As Single
    Public Property PositionHours As Single
    Public Property PanoramoPath As String = ""
    Public ReadOnly Property ReadableAvailable As Boolean = True
    Public ReadOnly Property ReadOnlyAvailable As Boolean = True

    Private mobjFilm As clsIPF
    Private mintFrames As Integer
    Private mintFrame As Integer
    Private mbolReadable As Boolean
    Private mbol3D As Boolean
    Private mbolMeasuring As Boolean
    Private mbytPointCloud As Byte()
    Private msngSpacing As Single = 0.1F
    Private mbmpUnfolded As Bitmap

    ''' <summary>Distance along the pipe of the current frame (frame number times the frame spacing).</summary>
    Public Property Location As Single
        Get
            Return mintFrame * msngSpacing
        End Get
        Set(value As Single)
            GoToFrame(CInt(Math.Round(value / msngSpacing)))
        End Set
    End Property

    Public ReadOnly Property CurrentNavigationString As String
        Get
            If mobjFilm Is Nothing Then Return ""
            Return "IPF:" & mintFrame.ToString(CultureInfo.InvariantCulture)
        End Get
    End Property

    Public Sub ProcessNavigationString(ByVal Nav As String)
        Dim n As Integer
        If Nav IsNot Nothing AndAlso Nav.StartsWith("IPF:") AndAlso Integer.TryParse(Nav.Substring(4), NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then GoToFrame(n)
    End Sub

    Public Sub InitializeReadable()
        Open(True)
    End Sub

    Public Sub InitializeReadOnly()
        Open(False)
    End Sub

    Public Sub Initialize3D(ByVal Key As String)
        mbol3D = Not String.IsNullOrEmpty(Key)
    End Sub

    Private Sub Open(ByVal Readable As Boolean)
        Close()
        mbolReadable = Readable
        If Not File.Exists(PanoramoPath) Then Exit Sub
        Try
            mobjFilm = New clsIPF(PanoramoPath)
        Catch ex As InvalidDataException
            Exit Sub
        End Try
        mintFrames = 0
        While True
            Using img = mobjFilm.GetStreamImage(0, mintFrames)
                If img Is Nothing Then Exit While
            End Using
            mintFrames += 1
        End While
        mbytPointCloud = ReadChunk(PanoramoPath, "pcld")
        mintFrame = 0
    End Sub

    ''' <summary>The data of the first top-level chunk Id inside the file's RIFF container, or Nothing.</summary>
    Private Shared Function ReadChunk(ByVal FilePath As String, ByVal Id As String) As Byte()
        Using r As New BinaryReader(File.OpenRead(FilePath))
            Dim pos As Long = 12
            While pos + 8 <= r.BaseStream.Length
                r.BaseStream.Position = pos
                Dim name As New String(r.ReadChars(4))
                Dim size As Long = r.ReadUInt32()
                If name = Id Then Return r.ReadBytes(CInt(size))
                pos += 8 + size + (size And 1)
            End While
        End Using
        Return Nothing
    End Function

    ''' <summary>Shows the film's first frame in the owner window; False without a readable film.</summary>
    Public Function ShowPanoramo() As Boolean
        If mobjFilm Is Nothing OrElse mintFrames = 0 Then Return False
        Draw()
        Return True
    End Function

    Public Function HasPointCloud() As Boolean
        Return mbytPointCloud IsNot Nothing
    End Function

    ''' <summary>Writes the film's point cloud beside the film (name.ply) and starts AppPath on it.</summary>
    Public Function OpenPointCloud(ByVal AppPath As String) As Boolean
        If mbytPointCloud Is Nothing OrElse Not File.Exists(AppPath) Then Return False
        Dim strCloud = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(PanoramoPath) & ".ply")
        File.WriteAllBytes(strCloud, mbytPointCloud)
        Using p = Process.Start(New ProcessStartInfo(AppPath, """" & strCloud & """") With {.UseShellExecute = False})
            Return p IsNot Nothing
        End Using
    End Function

    ''' <summary>Starts measuring in the 3-D view; only once 3-D is initialized and the film has a point cloud.</summary>
    Public Function Measure3D() As Boolean
        mbolMeasuring = mbol3D AndAlso mobjFilm IsNot Nothing AndAlso mbytPointCloud IsNot Nothing
        Return mbolMeasuring
    End Function

    ''' <summary>Saves the current frame (Unfolded: the unfolded band) as a BMP file.</summary>
    Public Function MakeBMP(ByVal FilePath As String, ByVal Unfolded As Boolean, ByVal b As Boolean) As Boolean
        If mobjFilm Is Nothing Then Return False
        Using img = If(Unfolded, New Bitmap(UnfoldedBand()), mobjFilm.GetStreamImage(0, mintFrame))
            If img Is Nothing Then Return False
            img.Save(FilePath, Imaging.ImageFormat.Bmp)
        End Using
        Return True
    End Function

    ''' <summary>The settings dialog: the distance between two frames of the film.</summary>
    Public Sub ShowSettings()
        Using frm As New Form With {.Text = "Panoramo Settings", .FormBorderStyle = FormBorderStyle.FixedDialog, .ClientSize = New Size(260, 90), .StartPosition = FormStartPosition.CenterParent}
            Dim lbl As New Label With {.Text = "Distance between frames:", .Location = New Point(8, 12), .AutoSize = True}
            Dim nud As New NumericUpDown With {.Name = "nudSpacing", .DecimalPlaces = 3, .Minimum = 0.001D, .Maximum = 100D, .Increment = 0.01D, .Value = CDec(msngSpacing), .Location = New Point(160, 10), .Width = 90}
            Dim ok As New Button With {.Name = "cmdOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(90, 55)}
            Dim cancel As New Button With {.Name = "cmdCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(175, 55)}
            frm.Controls.AddRange(New Control() {lbl, nud, ok, cancel})
            frm.AcceptButton = ok : frm.CancelButton = cancel
            If frm.ShowDialog() = DialogResult.OK Then msngSpacing = CSng(nud.Value)
        End Using
    End Sub

    ''' <summary>Shows the unfolded band in the unfolded owner window; False without a film or owner.</summary>
    Public Function ShowUnfolded() As Boolean
        If mobjFilm Is Nothing OrElse mintFrames = 0 Then Return False
        If Picture(If(mbolReadable, ReadableUnfoldedOwner, ReadOnlyUnfoldedOwner)) Is Nothing Then Return False
        Draw()
        Return True
    End Function

    Public Sub Resize()
        Draw()
    End Sub

    Private Sub GoToFrame(ByVal Frame As Integer)
        If mobjFilm Is Nothing Then Exit Sub
        mintFrame = Math.Max(0, Math.Min(mintFrames - 1, Frame))
        Draw()
        RaiseEvent LocationChanged()
    End Sub

    ''' <summary>The picture box this viewer draws in, inside the window Owner (made on first use).</summary>
    Private Shared Function Picture(ByVal Owner As Integer) As PictureBox
        If Owner = 0 Then Return Nothing
        Dim ctl = Control.FromHandle(New IntPtr(Owner))
        If ctl Is Nothing Then Return Nothing
        Dim pic = TryCast(ctl.Controls("picPTPanoView"), PictureBox)
        If pic Is Nothing Then
            pic = New PictureBox With {.Name = "picPTPanoView", .Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Black}
            ctl.Controls.Add(pic)
        End If
        pic.BringToFront()
        Return pic
    End Function

    Private Sub Draw()
        If mobjFilm Is Nothing Then Exit Sub
        Dim pic = Picture(If(mbolReadable, ReadableOwner, ReadOnlyOwner))
        If pic IsNot Nothing Then
            Dim old = pic.Image
            pic.Image = mobjFilm.GetStreamImage(0, mintFrame)
            If old IsNot Nothing Then old.Dispose()
        End If
        pic = Picture(If(mbolReadable, ReadableUnfoldedOwner, ReadOnlyUnfoldedOwner))
        If pic IsNot Nothing Then
            Dim bmp As New Bitmap(UnfoldedBand())
            Using g = Graphics.FromImage(bmp)
                g.DrawLine(Pens.Red, mintFrame, 0, mintFrame, bmp.Height)
            End Using
            Dim old = pic.Image
            pic.Image = bmp
            If old IsNot Nothing Then old.Dispose()
        End If
    End Sub

    ''' <summary>One column per frame: the ring at 0.35 of the frame's size around its centre, unrolled from 12 o'clock.</summary>
    Private Function UnfoldedBand() As Bitmap
        If mbmpUnfolded IsNot Nothing Then Return mbmpUnfolded
        Dim band As New Bitmap(mintFrames, 180)
        For x = 0 To mintFrames - 1
            Using frame = New Bitmap(mobjFilm.GetStreamImage(0, x))
                Dim r = 0.35 * Math.Min(frame.Width, frame.Height)
                For y = 0 To 179
                    Dim a = y * Math.PI / 90
                    band.SetPixel(x, y, frame.GetPixel(CInt(frame.Width / 2 + r * Math.Sin(a)), CInt(frame.Height / 2 - r * Math.Cos(a))))
                Next
            End Using
        Next
        mbmpUnfolded = band
        Return band
    End Function

    Private Sub Close()
        If mobjFilm IsNot Nothing Then mobjFilm.Dispose()
        mobjFilm = Nothing
        mintFrames = 0
        mbytPointCloud = Nothing
        mbolMeasuring = False
        If mbmpUnfolded IsNot Nothing Then mbmpUnfolded.Dispose()
        mbmpUnfolded = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
        For Each owner In {ReadableOwner, ReadOnlyOwner, ReadableUnfoldedOwner, ReadOnlyUnfoldedOwner}
            If owner = 0 Then Continue For
            Dim ctl = Control.FromHandle(New IntPtr(owner))
            If ctl IsNot Nothing AndAlso ctl.Controls.ContainsKey("picPTPanoView") Then ctl.Controls("picPTPanoView").Dispose()
        Next
    End Sub
End Class
End Namespace
