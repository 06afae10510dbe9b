Imports System.Drawing.Drawing2D

Namespace PT.Media
''' <summary>
''' The unfolded (unrolled) picture of the pipe: the wall cut along 12 o'clock and laid flat, the
''' pipe's length along one axis and the clock positions along the other. RenviDex keeps two of them
''' (UnfoldedView beside the 3-D view, LargeUnfoldedView for the whole pipe), each drawing into the
''' window whose handle it is given. As a window of its own it shows the picture in picPanomorph with
''' the location labels under it.
''' </summary>
Public Class UnfoldedView
    Inherits Form

    ''' <summary>
    ''' The mouse buttons of the large view's mouse events; the values of
    ''' System.Windows.Forms.MouseButtons, so callers may mask them.
    ''' </summary>
    Public Enum MouseButtons
        None = 0
        Left = &H100000
        Right = &H200000
        Middle = &H400000
        XButton1 = &H800000
        XButton2 = &H1000000
    End Enum

    ''' <summary>
    ''' PictureTopDown and PictureDownTop run the pipe down (or up) the view, the clock positions
    ''' across; NotInverted (also Horizontal) and Inverted run the pipe left to right with 12 o'clock
    ''' at the top (or at the bottom).
    ''' </summary>
    Public Enum Orientation
        PictureTopDown = 0
        PictureDownTop = 1
        NotInverted = 2
        Inverted = 3
        Vertical = PictureTopDown
        Horizontal = NotInverted
    End Enum

    Public Event TicksMarksChanged()
    Friend Event ViewOrientationChanged()

    Public WithEvents picPanomorph As PictureBox
    Private lblLocation As Label
    Private lblPointerLocation As Label
    Private WithEvents mTarget As Control = Nothing
    Private mOrientation As Orientation = Orientation.PictureTopDown
    Private mShowTickMarks As Boolean = True

    ''' <summary>The renderer whose pipe this view draws; the whole pipe when WholePipe is set.</summary>
    Friend Engine As RenviDex = Nothing
    Friend WholePipe As Boolean = False

    ''' <summary>
    ''' The video the view unrolls while no pipe image is loaded.
    ''' </summary>
    Public Property SourcePlayback As PTPlayback = Nothing

    ''' <summary>
    ''' True while the caller restores the window's place and size, which are then not to be saved.
    ''' </summary>
    Public Property HoldSave As Boolean = False

    Public Sub New()
        picPanomorph = New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.FromArgb(32, 32, 32)}
        lblLocation = New Label With {.Dock = DockStyle.Bottom, .Height = 18}
        lblPointerLocation = New Label With {.Dock = DockStyle.Bottom, .Height = 18}
        Controls.Add(picPanomorph)
        Controls.Add(lblPointerLocation)
        Controls.Add(lblLocation)
        Text = "Unfolded View"
        Size = New Size(600, 400)
    End Sub

    Public Property ViewOrientation As Orientation
        Get
            Return mOrientation
        End Get
        Set(value As Orientation)
            If value = mOrientation Then Return
            mOrientation = value
            RaiseEvent ViewOrientationChanged()
            OnPaint()
        End Set
    End Property

    ''' <summary>Clock marks across the picture and distance marks along it.</summary>
    Public Property ShowTickMarks As Boolean
        Get
            Return mShowTickMarks
        End Get
        Set(value As Boolean)
            If value = mShowTickMarks Then Return
            mShowTickMarks = value
            RaiseEvent TicksMarksChanged()
            OnPaint()
        End Set
    End Property

    Public Sub UpdateLocationLabel(ByVal Text As String)
        lblLocation.Text = Text
    End Sub

    Public Sub UpdatePointerLocationLabel(ByVal Text As String)
        lblPointerLocation.Text = Text
    End Sub

    ''' <summary>The window the view draws into; Nothing stops drawing.</summary>
    Friend Property Target As Control
        Get
            Return mTarget
        End Get
        Set(value As Control)
            If mTarget IsNot Nothing Then mTarget.Invalidate()
            mTarget = value
            OnPaint()
        End Set
    End Property

    ''' <summary>Redraws the view in its window (from any thread).</summary>
    Public Overloads Sub OnPaint()
        Dim t As Control = mTarget
        If t Is Nothing OrElse t.IsDisposed OrElse Not t.IsHandleCreated Then Return
        t.BeginInvoke(New MethodInvoker(AddressOf Present))
    End Sub

    Private Sub mTarget_Paint(sender As Object, e As PaintEventArgs) Handles mTarget.Paint
        OnPaint()
    End Sub

    ''' <summary>
    ''' Draws the view off screen and puts it straight on the window: under Mono a picture drawn in
    ''' the Paint event of a resized window is cut to its first size.
    ''' </summary>
    Private Sub Present()
        Dim t As Control = mTarget
        If t Is Nothing OrElse t.IsDisposed OrElse t.ClientSize.Width <= 0 OrElse t.ClientSize.Height <= 0 Then Return
        Using picture As New Bitmap(t.ClientSize.Width, t.ClientSize.Height)
            Using g As Graphics = Graphics.FromImage(picture)
                Draw(g, t.ClientSize)
            End Using
            Using g As Graphics = t.CreateGraphics()
                g.DrawImageUnscaled(picture, 0, 0)
            End Using
        End Using
    End Sub

    Private Sub mTarget_Resize(sender As Object, e As EventArgs) Handles mTarget.Resize
        OnPaint()
    End Sub

    ''' <summary>
    ''' The part of the pipe shown, as fractions of its length: all of it for the large view, two
    ''' circumferences around the current location for the small one.
    ''' </summary>
    Private Sub ShownRange(ByRef first As Double, ByRef last As Double)
        first = 0 : last = 1
        If WholePipe OrElse Engine Is Nothing OrElse Engine.PipeImage Is Nothing Then Return
        Dim span As Double = Math.Min(1.0, 2.0 * Engine.PipeImage.TotalWidth / Math.Max(1, Engine.PipeImage.TotalHeight))
        Dim center As Double = Engine.LocationToFraction(Engine.Location)
        first = Math.Min(Math.Max(0, center - span / 2), 1 - span)
        last = first + span
    End Sub

    ''' <summary>
    ''' Where a point of the picture falls in a view of the given size: Around is the fraction of the
    ''' circumference from 12 o'clock clockwise, Along the fraction of the shown part of the pipe.
    ''' </summary>
    Private Function MapPoint(ByVal around As Double, ByVal along As Double, ByVal size As Size) As PointF
        Select Case mOrientation
            Case Orientation.PictureDownTop
                Return New PointF(CSng(around * size.Width), CSng((1 - along) * size.Height))
            Case Orientation.NotInverted
                Return New PointF(CSng(along * size.Width), CSng(around * size.Height))
            Case Orientation.Inverted
                Return New PointF(CSng(along * size.Width), CSng((1 - around) * size.Height))
            Case Else
                Return New PointF(CSng(around * size.Width), CSng(along * size.Height))
        End Select
    End Function

    ''' <summary>
    ''' The pipe location and clock position under a point of the view's window; False (Clock 0)
    ''' where no pipe is shown.
    ''' </summary>
    Friend Function HitTest(ByVal X As Integer, ByVal Y As Integer, ByRef Location As Single, ByRef Clock As Integer) As Boolean
        Location = 0 : Clock = 0
        If mTarget Is Nothing OrElse Engine Is Nothing OrElse Engine.PipeImage Is Nothing Then Return False
        Dim size As Size = mTarget.ClientSize
        If X < 0 OrElse Y < 0 OrElse X >= size.Width OrElse Y >= size.Height Then Return False
        Dim fx As Double = X / size.Width, fy As Double = Y / size.Height
        Dim around, along As Double
        Select Case mOrientation
            Case Orientation.PictureDownTop : around = fx : along = 1 - fy
            Case Orientation.NotInverted : around = fy : along = fx
            Case Orientation.Inverted : around = 1 - fy : along = fx
            Case Else : around = fx : along = fy
        End Select
        Dim first, last As Double
        ShownRange(first, last)
        Location = Engine.FractionToLocation(first + along * (last - first))
        Clock = CInt(Math.Round(around * 12)) Mod 12
        If Clock = 0 Then Clock = 12
        Return True
    End Function

    Private Sub Draw(ByVal g As Graphics, ByVal size As Size)
        g.Clear(BackColor)
        If size.Width <= 0 OrElse size.Height <= 0 Then Return
        Dim first, last As Double
        ShownRange(first, last)
        Dim picture As Bitmap = If(Engine Is Nothing, Nothing, Engine.Overview)
        If picture Is Nothing Then
            DrawVideo(g, size)
            Return
        End If
        SyncLock picture
            Dim top As Integer = CInt(first * picture.Height)
            DrawOriented(g, picture, New Rectangle(0, top, picture.Width, Math.Max(1, Math.Min(CInt(last * picture.Height), picture.Height) - top)), size)
        End SyncLock
        Dim here As Double = (Engine.LocationToFraction(Engine.Location) - first) / (last - first)
        Using pen As New Pen(Color.Red, 2)
            g.DrawLine(pen, MapPoint(0, here, size), MapPoint(1, here, size))
        End Using
        If Not mShowTickMarks Then Return
        Using pen As New Pen(Color.Yellow), font As New Font(FontFamily.GenericSansSerif, 7)
            For clock As Integer = 3 To 12 Step 3
                Dim a As Double = (clock Mod 12) / 12
                Dim p As PointF = MapPoint(a, 0, size)
                g.DrawLine(pen, p, MapPoint(a, 0.02, size))
                g.DrawString(clock.ToString, font, Brushes.Yellow, p)
            Next
            For i As Integer = 0 To 10
                Dim p As PointF = MapPoint(0, i / 10, size)
                g.DrawLine(pen, p, MapPoint(0.03, i / 10, size))
                g.DrawString(Engine.FractionToLocation(first + i / 10 * (last - first)).ToString("0.0"), font, Brushes.Yellow, p)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Without a pipe image, the current frame of the source video unrolled around its centre: the
    ''' panomorph lens sees the pipe wall as a ring, the far end in the middle.
    ''' </summary>
    Private Sub DrawVideo(ByVal g As Graphics, ByVal size As Size)
        If SourcePlayback Is Nothing OrElse String.IsNullOrEmpty(SourcePlayback.MediaFilePath) Then Return
        Dim frame As Bitmap = Nothing
        Try
            frame = SourcePlayback.MakeSnapshot()
        Catch ex As Exception
        End Try
        If frame Is Nothing Then Return
        Using frame
            Const around As Integer = 360, along As Integer = 120
            Using flat As New Bitmap(around, along, Imaging.PixelFormat.Format24bppRgb)
                Dim src() As Byte = HelperFunctions.GetDataBytes(frame, Imaging.PixelFormat.Format24bppRgb, 3, New Rectangle(0, 0, frame.Width, frame.Height))
                Dim dst(around * along * 3 - 1) As Byte
                Dim radius As Double = Math.Min(frame.Width, frame.Height) / 2
                For y As Integer = 0 To along - 1
                    Dim r As Double = radius * (1 - y / along)
                    For x As Integer = 0 To around - 1
                        Dim a As Double = x / around * 2 * Math.PI
                        Dim sx As Integer = CInt(frame.Width / 2 + r * Math.Sin(a)), sy As Integer = CInt(frame.Height / 2 - r * Math.Cos(a))
                        sx = Math.Min(Math.Max(sx, 0), frame.Width - 1) : sy = Math.Min(Math.Max(sy, 0), frame.Height - 1)
                        Array.Copy(src, (sy * frame.Width + sx) * 3, dst, (y * around + x) * 3, 3)
                    Next
                Next
                HelperFunctions.SetDataBytes(flat, dst, Imaging.PixelFormat.Format24bppRgb, 3)
                DrawOriented(g, flat, New Rectangle(0, 0, around, along), size)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Draws part of an unrolled picture (clock positions across, the pipe downward) over the whole
    ''' view, turned and flipped as MapPoint places it.
    ''' </summary>
    Private Sub DrawOriented(ByVal g As Graphics, ByVal picture As Bitmap, ByVal part As Rectangle, ByVal size As Size)
        Using piece As Bitmap = picture.Clone(part, Imaging.PixelFormat.Format24bppRgb)
            Select Case mOrientation
                Case Orientation.PictureDownTop : piece.RotateFlip(RotateFlipType.RotateNoneFlipY)
                Case Orientation.NotInverted : piece.RotateFlip(RotateFlipType.Rotate90FlipX)
                Case Orientation.Inverted : piece.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select
            g.InterpolationMode = InterpolationMode.Bilinear
            g.DrawImage(piece, New Rectangle(Point.Empty, size))
        End Using
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then mTarget = Nothing
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
