' Stands in for RenviDex, the Managed DirectX 9 3-D pipe renderer of PT.RenviDex (the engine
' behind RenviDexCtl and the Prisma program's pipe view). A plain GDI+ stand-in: it draws the
' loaded pipe image as the tunnel a camera inside the pipe sees (yaw, pitch, roll, zoom, fog), plays
' along the pipe on its own thread, and gives the unfolded views their picture. No DirectX, no
' textures; the watermark is drawn whatever registration code it is given.
Imports System.Drawing.Imaging
Imports System.Threading

Namespace PT.Media
Public Class RenviDex
    Implements IDisposable

    Public Event LargeUnfoldedMouseDown As IRenviDex.LargeUnfoldedMouseDownEventHandler
    Public Event LargeUnfoldedMouseMove As IRenviDex.LargeUnfoldedMouseMoveEventHandler
    Public Event LargeUnfoldedMouseUp As IRenviDex.LargeUnfoldedMouseUpEventHandler
    Public Event LoadingImageToggle(ByVal show As Boolean)
    Public Event LocationChanged()
    Public Event UnfoldedOrientationChanged()

    Private WithEvents mDisplay As Control = Nothing
    Private WithEvents mLargeTarget As Control = Nothing
    Private WithEvents mUnfolded As New UnfoldedView With {.Engine = Me}
    Private ReadOnly mLargeUnfolded As New UnfoldedView With {.Engine = Me, .WholePipe = True, .ViewOrientation = UnfoldedView.Orientation.NotInverted}
    Private mPipe As PanomorphBitmap = Nothing
    Private mTiles As List(Of Byte()) = Nothing      ' 24bpp rows of each tile, top tile first
    Private mWidth, mHeight As Integer               ' of the loaded pipe, in pixels
    Private mOverview As Bitmap = Nothing
    Private mFrame As Bitmap = Nothing               ' the last 3-D picture drawn
    Private mDirty As Boolean = True
    Private mLocation As Single = 0
    Private mNavigationString As String = ""
    Private mNavigation As PanomorphNavigation = Nothing
    Private mYaw, mPitch, mRoll As Double
    Private mZoom As Single = 1
    Private mPlaying, mLoop, mForward As Boolean
    Private mPlayFrom, mPlayTo As Single
    Private mDragStart As Point
    Private mFrames As Integer, mFpsClock As Stopwatch = Stopwatch.StartNew()
    Private ReadOnly mThread As Thread
    Private mStop As Boolean = False

    Public Sub New()
        mThread = New Thread(AddressOf Run) With {.IsBackground = True, .Name = "RenviDex"}
        mThread.Start()
    End Sub

#Region "Settings"
    Public Property AlternatePan As Boolean = False
    Public Property AllowZoom As Boolean = True
    Public Property MaxZoomLevel As Single = 4
    Public Property MinZoomLevel As Single = 0.5
    Public Property DefaultZoomLevel As Single = 1
    Public Property FogMode As IRenviDex.FogFormat = IRenviDex.FogFormat.None
    Public Property FogDensity As Single = 0.1
    Public Property FogStart As Single = 2
    Public Property FogEnd As Single = 20
    Public Property YawMaxSpeed As Single = 0.1
    Public Property PitchMaxSpeed As Single = 0.1
    Public Property RollMaxSpeed As Single = 0.1
    ''' <summary>Pixels of mouse drag that turn the camera by one radian.</summary>
    Public Property AccelDivisor As Single = 200
    Public Property CameraSpeedStep As Single = 10
    ''' <summary>While True the camera neither plays nor redraws.</summary>
    Public Property InterruptIdle As Boolean = False
    ''' <summary>Pipe image rows passed per second while playing.</summary>
    Public Property PlayRate As Integer = 200
    Public Property RollDefaultAngle As Single = 0
    Public Property Slices As Integer = 64
    Public Property TextureHeight As Integer = 1024
    Public Property StartLocation As Single = 0
    Public Property EndLocation As Single = 0
    Public WriteOnly Property WatermarkRegCode As Byte()
        Set(value As Byte())
        End Set
    End Property
    Public WriteOnly Property CustomRegCode As Byte()
        Set(value As Byte())
        End Set
    End Property
#End Region

#Region "Windows"
    Public Property DisplayHandle As IntPtr
        Get
            Return If(mDisplay Is Nothing, IntPtr.Zero, mDisplay.Handle)
        End Get
        Set(value As IntPtr)
            mDisplay = Control.FromHandle(value)
            Invalidate()
        End Set
    End Property
    Public Property UnfoldedDisplayHandle As IntPtr
        Get
            Return If(mUnfolded.Target Is Nothing, IntPtr.Zero, mUnfolded.Target.Handle)
        End Get
        Set(value As IntPtr)
            mUnfolded.Target = Control.FromHandle(value)
        End Set
    End Property
    Public Property LargeUnfoldedDisplayHandle As IntPtr
        Get
            Return If(mLargeTarget Is Nothing, IntPtr.Zero, mLargeTarget.Handle)
        End Get
        Set(value As IntPtr)
            mLargeTarget = Control.FromHandle(value)
            mLargeUnfolded.Target = mLargeTarget
        End Set
    End Property
    Public ReadOnly Property UnfoldedView As UnfoldedView
        Get
            Return mUnfolded
        End Get
    End Property
    Public ReadOnly Property LargeUnfoldedView As UnfoldedView
        Get
            Return mLargeUnfolded
        End Get
    End Property
#End Region

#Region "Pipe"
    Public Property PipeImage As PanomorphBitmap
        Get
            Return mPipe
        End Get
        Set(value As PanomorphBitmap)
            mPipe = value
        End Set
    End Property

    ''' <summary>Lines "location,…,time in video" (time in 100 ns units), as the position files hold them.</summary>
    Public Property NavigationString As String
        Get
            Return mNavigationString
        End Get
        Set(value As String)
            mNavigationString = If(value, "")
            mNavigation = PanomorphNavigation.FromData(mNavigationString)
        End Set
    End Property
    Public ReadOnly Property NavigationItems As PanomorphNavigation
        Get
            Return mNavigation
        End Get
    End Property

    ''' <summary>
    ''' Makes the set PipeImage the pipe shown. Without navigation, the pipe image's data is taken as
    ''' the navigation string; the first and last items give the start and end location.
    ''' </summary>
    Public Function LoadPipe() As Boolean
        If mPipe Is Nothing OrElse mPipe.Images Is Nothing OrElse mPipe.Images.Length = 0 Then Return False
        RaiseEvent LoadingImageToggle(True)
        Try
            Dim tiles As New List(Of Byte())
            Dim width As Integer = mPipe.Images(0).Width, height As Integer = 0
            For Each tile As Bitmap In mPipe.Images
                tiles.Add(HelperFunctions.GetDataBytes(tile, PixelFormat.Format24bppRgb, 3, New Rectangle(0, 0, width, tile.Height)))
                height += tile.Height
            Next
            Dim scale As Double = Math.Min(1.0, Math.Min(512.0 / width, 16384.0 / height))
            Dim overview As New Bitmap(Math.Max(1, CInt(width * scale)), Math.Max(1, CInt(height * scale)), PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(overview)
                Dim y As Integer = 0
                For Each tile As Bitmap In mPipe.Images
                    g.DrawImage(tile, New RectangleF(0, CSng(y * scale), overview.Width, CSng(tile.Height * scale)))
                    y += tile.Height
                Next
            End Using
            SyncLock Me
                mTiles = tiles : mWidth = width : mHeight = height
                If mOverview IsNot Nothing Then mOverview.Dispose()
                mOverview = overview
            End SyncLock
            If (mNavigation Is Nothing OrElse mNavigation.Count = 0) AndAlso Not String.IsNullOrEmpty(mPipe.Data) Then NavigationString = mPipe.Data
            If mNavigation IsNot Nothing AndAlso mNavigation.Count > 1 Then
                StartLocation = mNavigation.First.Location
                EndLocation = mNavigation.Last.Location
            ElseIf EndLocation <= StartLocation Then
                ' No positions: the length counted in pipe circumferences.
                StartLocation = 0
                EndLocation = CSng(height / width)
            End If
            mZoom = DefaultZoomLevel
            Location = StartLocation
            Return True
        Finally
            RaiseEvent LoadingImageToggle(False)
        End Try
    End Function

    ''' <summary>Unloads the pipe; the settings and the PipeImage stay.</summary>
    Public Sub UnloadPipe()
        CancelPlay()
        SyncLock Me
            mTiles = Nothing
            If mOverview IsNot Nothing Then mOverview.Dispose()
            mOverview = Nothing
        End SyncLock
        Invalidate()
    End Sub

    Friend ReadOnly Property Overview As Bitmap
        Get
            Return mOverview
        End Get
    End Property

    ''' <summary>How far along the pipe (0 start, 1 end) a location lies.</summary>
    Friend Function LocationToFraction(ByVal value As Single) As Double
        If EndLocation = StartLocation Then Return 0
        Return Math.Min(Math.Max((value - StartLocation) / (EndLocation - StartLocation), 0), 1)
    End Function
    Friend Function FractionToLocation(ByVal value As Double) As Single
        Return CSng(StartLocation + value * (EndLocation - StartLocation))
    End Function

    Public Property Location As Single
        Get
            Return mLocation
        End Get
        Set(value As Single)
            mLocation = value
            Invalidate()
            RaiseEvent LocationChanged()
        End Set
    End Property

    ''' <summary>The time in the video (100 ns units) at the current location, between the navigation items.</summary>
    Public ReadOnly Property CurrentTime As Long
        Get
            If mNavigation Is Nothing OrElse mNavigation.Count = 0 Then Return 0
            Dim before As PanomorphNavigationItem = mNavigation.FindLast(Function(i) i.Location <= mLocation)
            Dim after As PanomorphNavigationItem = mNavigation.FindFirst(Function(i) i.Location > mLocation)
            If before Is Nothing Then Return mNavigation.First.TimeInVideo
            If after Is Nothing Then Return before.TimeInVideo
            Return CLng(before.TimeInVideo + (mLocation - before.Location) / (after.Location - before.Location) * (after.TimeInVideo - before.TimeInVideo))
        End Get
    End Property
#End Region

#Region "Camera"
    Public Property Yaw As Double
        Get
            Return mYaw
        End Get
        Set(value As Double)
            mYaw = value : Invalidate()
        End Set
    End Property
    Public Property Pitch As Double
        Get
            Return mPitch
        End Get
        Set(value As Double)
            mPitch = value : Invalidate()
        End Set
    End Property
    Public Property Roll As Double
        Get
            Return mRoll
        End Get
        Set(value As Double)
            mRoll = value : Invalidate()
        End Set
    End Property
    Public Property Zoom As Single
        Get
            Return mZoom
        End Get
        Set(value As Single)
            mZoom = Math.Min(Math.Max(value, MinZoomLevel), MaxZoomLevel) : Invalidate()
        End Set
    End Property

    Public Function DegreesToRadians(ByVal degrees As Double) As Double
        Return degrees * Math.PI / 180
    End Function
    Public Function RadiansToDegrees(ByVal radians As Double) As Double
        Return radians * 180 / Math.PI
    End Function

    ''' <summary>The camera turned to look square at the wall at a clock position (12 up, 3 right).</summary>
    Public Sub GetYawPitchRollForClockPosition(ByVal Clock As Integer, ByRef Yaw As Double, ByRef Pitch As Double, ByRef Roll As Double)
        Dim a As Double = (Clock Mod 12) / 12.0 * 2 * Math.PI
        Pitch = Math.Asin(Math.Round(Math.Cos(a), 12))
        Yaw = If(Math.Round(Math.Sin(a), 12) >= 0, Math.PI / 2, -Math.PI / 2)
        Roll = 0
    End Sub
    Public Sub SetCurrentClockPosition(ByVal Clock As Integer)
        GetYawPitchRollForClockPosition(Clock, mYaw, mPitch, mRoll)
        Invalidate()
    End Sub
    ''' <summary>The clock position the camera looks toward; 12 when it looks along the pipe.</summary>
    Public Function GetCurrentClockPosition() As Integer
        Dim x As Double = Math.Cos(mPitch) * Math.Sin(mYaw), y As Double = -Math.Sin(mPitch)
        Dim a As Double = Math.Atan2(x, -y)
        Dim clock As Integer = CInt(Math.Round(a / (2 * Math.PI) * 12)) Mod 12
        If clock <= 0 Then clock += 12
        Return clock
    End Function
#End Region

#Region "Play"
    Public ReadOnly Property IsPlaying As Boolean
        Get
            Return mPlaying
        End Get
    End Property
    Public ReadOnly Property IsInLoop As Boolean
        Get
            Return mPlaying AndAlso mLoop
        End Get
    End Property
    Public ReadOnly Property LastFPS As Single
        Get
            Return mLastFps
        End Get
    End Property
    Private mLastFps As Single = 0

    Public Function PlayPipe(ByVal StartLocation As Single, ByVal EndLocation As Single, Optional ByVal [Loop] As Boolean = False, Optional ByVal PlayDirectionForward As Boolean = True) As Boolean
        Return PlayPipe(New Single?(StartLocation), New Single?(EndLocation), [Loop], PlayDirectionForward)
    End Function
    ''' <summary>Moves the camera from StartLocation to EndLocation (backward: the other way) at PlayRate.</summary>
    Public Function PlayPipe(Optional ByVal StartLocation As Single? = Nothing, Optional ByVal EndLocation As Single? = Nothing, Optional ByVal [Loop] As Boolean = False, Optional ByVal PlayDirectionForward As Boolean = True) As Boolean
        If mTiles Is Nothing Then Return False
        mPlayFrom = If(StartLocation, Me.StartLocation)
        mPlayTo = If(EndLocation, Me.EndLocation)
        mLoop = [Loop] : mForward = PlayDirectionForward
        Location = If(mForward, mPlayFrom, mPlayTo)
        mPlaying = True
        Return True
    End Function
    Public Sub CancelPlay()
        mPlaying = False
    End Sub

    Private Sub Run()
        Dim clock As Stopwatch = Stopwatch.StartNew(), ticks As Integer = 0
        While Not mStop
            Thread.Sleep(40)
            Dim seconds As Double = clock.Elapsed.TotalSeconds : clock.Restart()
            If InterruptIdle Then Continue While
            If mPlaying AndAlso mHeight > 0 Then Advance(seconds)
            ' Without a pipe the unfolded views unroll the playing video: five times a second.
            ticks += 1
            If mTiles Is Nothing AndAlso ticks Mod 5 = 0 Then
                For Each view As UnfoldedView In {mUnfolded, mLargeUnfolded}
                    If view.SourcePlayback IsNot Nothing AndAlso view.SourcePlayback.Playing Then view.OnPaint()
                Next
            End If
            If mDirty AndAlso mDisplay IsNot Nothing Then
                Render()
                Dim d As Control = mDisplay
                Try
                    If d IsNot Nothing AndAlso d.IsHandleCreated AndAlso Not d.IsDisposed Then d.BeginInvoke(New MethodInvoker(AddressOf Present))
                Catch ex As Exception
                End Try
            End If
        End While
    End Sub

    Private Sub Advance(ByVal seconds As Double)
        Dim stepLocation As Single = CSng(PlayRate * seconds * (EndLocation - StartLocation) / mHeight)
        Dim low As Single = Math.Min(mPlayFrom, mPlayTo), high As Single = Math.Max(mPlayFrom, mPlayTo)
        Dim value As Single = mLocation + If(mForward, stepLocation, -stepLocation)
        If value > high OrElse value < low Then
            If mLoop Then
                value = If(mForward, low, high)
            Else
                value = If(mForward, high, low)
                mPlaying = False
            End If
        End If
        Location = value
    End Sub
#End Region

#Region "Drawing"
    Private Sub Invalidate()
        mDirty = True
        mUnfolded.OnPaint()
        mLargeUnfolded.OnPaint()
    End Sub

    ''' <summary>
    ''' Draws the tunnel: each pixel's ray from the camera meets the pipe wall (radius 1) at an angle
    ''' around and a distance along the pipe, which pick a pixel of the pipe image.
    ''' </summary>
    Private Sub Render()
        Dim size As Size = If(mDisplay Is Nothing OrElse mDisplay.IsDisposed, New Size(640, 480), mDisplay.ClientSize)
        Dim w As Integer = Math.Max(1, Math.Min(size.Width, 800)), h As Integer = Math.Max(1, Math.Min(size.Height, 600))
        Dim frame As New Bitmap(w, h, PixelFormat.Format24bppRgb)
        Dim pixels(w * h * 3 - 1) As Byte
        SyncLock Me
            mDirty = False
            If mTiles IsNot Nothing Then
                Dim f As Double = h / 2 * mZoom
                Dim rowsPerRadius As Double = mWidth / (2 * Math.PI)
                Dim here As Double = LocationToFraction(mLocation) * (mHeight - 1)
                Dim cy As Double = Math.Cos(mYaw), sy As Double = Math.Sin(mYaw)
                Dim cp As Double = Math.Cos(mPitch), sp As Double = Math.Sin(mPitch)
                Dim cr As Double = Math.Cos(mRoll + DegreesToRadians(RollDefaultAngle)), sr As Double = Math.Sin(mRoll + DegreesToRadians(RollDefaultAngle))
                For py As Integer = 0 To h - 1
                    For px As Integer = 0 To w - 1
                        Dim x As Double = (px - w / 2) / f, y As Double = (py - h / 2) / f, z As Double = 1
                        Dim x1 As Double = x * cr - y * sr, y1 As Double = x * sr + y * cr
                        Dim y2 As Double = y1 * cp - z * sp, z2 As Double = y1 * sp + z * cp
                        Dim x3 As Double = x1 * cy + z2 * sy, z3 As Double = -x1 * sy + z2 * cy
                        Dim radial As Double = Math.Sqrt(x3 * x3 + y2 * y2)
                        If radial < 0.000001 Then Continue For
                        Dim distance As Double = z3 / radial
                        Dim row As Integer = CInt(Math.Floor(here + distance * rowsPerRadius))
                        If row < 0 OrElse row >= mHeight Then Continue For
                        Dim a As Double = Math.Atan2(x3, -y2) / (2 * Math.PI)
                        If a < 0 Then a += 1
                        Dim col As Integer = Math.Min(CInt(Math.Floor(a * mWidth)), mWidth - 1)
                        Dim fog As Double = FogFactor(Math.Abs(distance))
                        Dim tile() As Byte = mTiles(row \ mWidth)
                        Dim s As Integer = ((row Mod mWidth) * mWidth + col) * 3, d As Integer = (py * w + px) * 3
                        For c As Integer = 0 To 2
                            pixels(d + c) = CByte(tile(s + c) * fog + 32 * (1 - fog))
                        Next
                    Next
                Next
            End If
            HelperFunctions.SetDataBytes(frame, pixels, PixelFormat.Format24bppRgb, 3)
            Using g As Graphics = Graphics.FromImage(frame), font As New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold)
                Using brush As New SolidBrush(Color.FromArgb(128, Color.White))
                    g.DrawString("RenviDex", font, brush, 4, h - 20)
                End Using
            End Using
            If mFrame IsNot Nothing Then mFrame.Dispose()
            mFrame = frame
        End SyncLock
        mFrames += 1
        If mFpsClock.ElapsedMilliseconds >= 1000 Then
            mLastFps = CSng(mFrames * 1000 / mFpsClock.ElapsedMilliseconds)
            mFrames = 0 : mFpsClock.Restart()
        End If
    End Sub

    Private Function FogFactor(ByVal distance As Double) As Double
        Select Case FogMode
            Case IRenviDex.FogFormat.Linear
                If FogEnd <= FogStart Then Return 1
                Return Math.Min(Math.Max((FogEnd - distance) / (FogEnd - FogStart), 0), 1)
            Case IRenviDex.FogFormat.Exponential
                Return Math.Exp(-FogDensity * distance)
            Case IRenviDex.FogFormat.ExponentialSq
                Return Math.Exp(-(FogDensity * distance) ^ 2)
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>A copy of the 3-D picture as drawn (drawn now if the camera moved since).</summary>
    Public Function MakeBMP() As Image
        If mTiles Is Nothing Then Return Nothing
        If mDirty OrElse mFrame Is Nothing Then Render()
        SyncLock Me
            Return New Bitmap(mFrame)
        End SyncLock
    End Function

    ''' <summary>
    ''' Puts the last picture on the display window (on the window's thread). Drawn straight on the
    ''' window: under Mono a picture drawn in the Paint event does not reach the screen.
    ''' </summary>
    Private Sub Present()
        Dim d As Control = mDisplay
        If d Is Nothing OrElse d.IsDisposed Then Return
        SyncLock Me
            Using g As Graphics = d.CreateGraphics()
                If mFrame Is Nothing OrElse mTiles Is Nothing Then g.Clear(d.BackColor) Else g.DrawImage(mFrame, New Rectangle(Point.Empty, d.ClientSize))
            End Using
        End SyncLock
    End Sub
    Private Sub mDisplay_Paint(sender As Object, e As PaintEventArgs) Handles mDisplay.Paint
        mDisplay.BeginInvoke(New MethodInvoker(AddressOf Present))
    End Sub
    Private Sub mDisplay_Resize(sender As Object, e As EventArgs) Handles mDisplay.Resize
        mDirty = True
    End Sub
    Private Sub mDisplay_MouseDown(sender As Object, e As MouseEventArgs) Handles mDisplay.MouseDown
        mDragStart = e.Location
    End Sub
    ''' <summary>Dragging turns the camera (AlternatePan turns it the other way).</summary>
    Private Sub mDisplay_MouseMove(sender As Object, e As MouseEventArgs) Handles mDisplay.MouseMove
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        Dim sign As Integer = If(AlternatePan, -1, 1)
        Yaw += sign * (e.X - mDragStart.X) / AccelDivisor
        Pitch += sign * (mDragStart.Y - e.Y) / AccelDivisor
        mDragStart = e.Location
    End Sub
    Private Sub mDisplay_MouseWheel(sender As Object, e As MouseEventArgs) Handles mDisplay.MouseWheel
        If AllowZoom Then Zoom = CSng(mZoom * 1.1 ^ (e.Delta / 120))
    End Sub

    Private Sub mUnfolded_ViewOrientationChanged() Handles mUnfolded.ViewOrientationChanged
        RaiseEvent UnfoldedOrientationChanged()
    End Sub

    Private Function LargeArgs(ByVal e As MouseEventArgs, ByRef screen As Point, ByRef location As Single, ByRef clock As Integer) As UnfoldedView.MouseButtons
        screen = mLargeTarget.PointToScreen(e.Location)
        mLargeUnfolded.HitTest(e.X, e.Y, location, clock)
        Return CType(e.Button, UnfoldedView.MouseButtons)
    End Function
    Private Sub mLargeTarget_MouseDown(sender As Object, e As MouseEventArgs) Handles mLargeTarget.MouseDown
        Dim p As Point, l As Single, c As Integer
        Dim b As UnfoldedView.MouseButtons = LargeArgs(e, p, l, c)
        RaiseEvent LargeUnfoldedMouseDown(p.X, p.Y, b, l, c)
    End Sub
    Private Sub mLargeTarget_MouseMove(sender As Object, e As MouseEventArgs) Handles mLargeTarget.MouseMove
        Dim p As Point, l As Single, c As Integer
        Dim b As UnfoldedView.MouseButtons = LargeArgs(e, p, l, c)
        RaiseEvent LargeUnfoldedMouseMove(p.X, p.Y, b, l, c)
    End Sub
    Private Sub mLargeTarget_MouseUp(sender As Object, e As MouseEventArgs) Handles mLargeTarget.MouseUp
        Dim p As Point, l As Single, c As Integer
        Dim b As UnfoldedView.MouseButtons = LargeArgs(e, p, l, c)
        RaiseEvent LargeUnfoldedMouseUp(p.X, p.Y, b, l, c)
    End Sub
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        mStop = True
        mPlaying = False
        mDisplay = Nothing
        mLargeTarget = Nothing
        mUnfolded.Dispose()
        mLargeUnfolded.Dispose()
        SyncLock Me
            If mFrame IsNot Nothing Then mFrame.Dispose()
            If mOverview IsNot Nothing Then mOverview.Dispose()
            mFrame = Nothing : mOverview = Nothing : mTiles = Nothing
        End SyncLock
    End Sub
End Class
End Namespace
