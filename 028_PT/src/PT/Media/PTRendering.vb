' Hosts the Video Mixing Renderer in windowless mode inside this control. It hands the renderer
' the control's handle as its clipping window and recomputes the destination rectangle on every
' resize or size option change. Brightness, contrast, hue and saturation go to the capture
' device's IAMVideoProcAmp when one is set, and otherwise to the renderer's IVMRMixerControl9. The
' getters give 0 and an unsupported range when neither is present.
Imports DirectShowLib

Namespace PT.Media
    ''' <summary>
    ''' The video window: a control the Video Mixing Renderer draws into (windowless mode), with
    ''' the picture settings of the live device (IAMVideoProcAmp) or, for playback, of the
    ''' renderer's mixer.
    ''' </summary>
    Public Class PTRendering
        Inherits UserControl
        Implements IPTProcAmp

        ''' <summary>
        ''' Renderer of the current graph, or Nothing. Every renderer call first checks it with
        ''' TryCast, so all of them are no-ops while it is Nothing.
        ''' </summary>
        Private mibfVMR As IBaseFilter = Nothing
        ''' <summary>
        ''' When this is set, it takes priority over the mixer for every picture setting.
        ''' </summary>
        Private mProcAmp As IAMVideoProcAmp = Nothing
        Private mbolKeepAspectRatio As Boolean = True
        Private mbolKeepNativeSize As Boolean = False

        Public Sub New()
            BackColor = Color.Black
            ' The handle is needed before a graph is built (PTPlayback waits for it).
            CreateHandle()
        End Sub

        ''' <summary>The renderer of the current graph; Nothing detaches it.</summary>
        Friend Property VMRFilter As IBaseFilter
            Get
                Return mibfVMR
            End Get
            Set(value As IBaseFilter)
                If mibfVMR IsNot Nothing Then
                    ' The old renderer is told to stop drawing into this window before it is
                    ' replaced.
                    Dim wc = TryCast(mibfVMR, IVMRWindowlessControl9)
                    If wc IsNot Nothing Then wc.SetVideoClippingWindow(IntPtr.Zero)
                End If
                mibfVMR = value
                ' Repaints so the last frame of the detached renderer does not stay on screen.
                If mibfVMR Is Nothing Then Invalidate() : Exit Property
                Dim cfg = TryCast(mibfVMR, IVMRFilterConfig9)
                ' Windowless mode is selected first, so that the windowless control used next
                ' applies to this renderer.
                If cfg IsNot Nothing Then cfg.SetRenderingMode(VMR9Mode.Windowless)
                Dim w = TryCast(mibfVMR, IVMRWindowlessControl9)
                If w IsNot Nothing Then w.SetVideoClippingWindow(Handle)
                ' Sizes the new video at once instead of waiting for the next resize.
                UpdateVideoPosition()
            End Set
        End Property

        ''' <summary>The capture device's picture controls, when it has them.</summary>
        Friend Property ProcAmpFilter As IAMVideoProcAmp
            Get
                Return mProcAmp
            End Get
            Set(value As IAMVideoProcAmp)
                mProcAmp = value
            End Set
        End Property

        Public Property KeepAspectRatio As Boolean
            Get
                Return mbolKeepAspectRatio
            End Get
            Set(value As Boolean)
                mbolKeepAspectRatio = value
                ' Takes effect immediately through UpdateVideoPosition; with no renderer the value
                ' is only stored.
                UpdateVideoPosition()
            End Set
        End Property

        ''' <summary>Shows the video at its own size in the middle instead of filling the window.</summary>
        Public Property KeepNativeSize As Boolean
            Get
                Return mbolKeepNativeSize
            End Get
            Set(value As Boolean)
                mbolKeepNativeSize = value
                UpdateVideoPosition()
            End Set
        End Property

        ''' <summary>Frames per second of the video reaching the renderer, from its connected media type; 0 without video.</summary>
        Public ReadOnly Property AverageFrameRate As Double
            Get
                Dim pin As IPin = Nothing
                ' Allocated here so that Finally can free its format block on every return path,
                ' including the early ones.
                Dim mt As New AMMediaType
                Try
                    If mibfVMR Is Nothing Then Return 0
                    pin = DsFindPin.ByConnectionStatus(mibfVMR, PinConnectedStatus.Connected, 0)
                    ' A negative HRESULT, or no connected input pin, means there is no video yet,
                    ' so the result is 0.
                    If pin Is Nothing OrElse pin.ConnectionMediaType(mt) < 0 Then Return 0
                    If mt.formatType <> FormatType.VideoInfo OrElse mt.formatPtr = IntPtr.Zero Then Return 0
                    Dim vih As New VideoInfoHeader
                    Marshal.PtrToStructure(mt.formatPtr, vih)
                    If vih.AvgTimePerFrame <= 0 Then Return 0
                    ' AvgTimePerFrame is in 100 ns units, so 400000 gives 10000000 / 400000 = 25
                    ' fps.
                    Return 10000000.0 / vih.AvgTimePerFrame
                Finally
                    DsUtils.FreeAMMediaType(mt)
                    If pin IsNot Nothing Then Marshal.ReleaseComObject(pin)
                End Try
            End Get
        End Property

        Private Sub UpdateVideoPosition()
            Dim w = TryCast(mibfVMR, IVMRWindowlessControl9)
            If w Is Nothing Then Exit Sub
            Dim vw, vh, arw, arh As Integer
            ' The native size is the source rectangle; a renderer with no video yet reports 0 by
            ' 0.
            w.GetNativeVideoSize(vw, vh, arw, arh)
            Dim dest As Rectangle = ClientRectangle
            If mbolKeepNativeSize AndAlso vw > 0 AndAlso vh > 0 Then
                ' Centres the picture at its own size: a 640×480 client with a 320×240 video gives
                ' (160, 120, 320, 240). A video larger than the client gets negative offsets, and
                ' the edges fall outside the window.
                dest = New Rectangle((ClientSize.Width - vw) \ 2, (ClientSize.Height - vh) \ 2, vw, vh)
            End If
            ' LetterBox keeps the shape inside the destination rectangle with bars; None stretches
            ' to fill it.
            w.SetAspectRatioMode(If(mbolKeepAspectRatio, VMR9AspectRatioMode.LetterBox, VMR9AspectRatioMode.None))
            w.SetVideoPosition(New DsRect(0, 0, vw, vh), New DsRect(dest))
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            UpdateVideoPosition()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim w = TryCast(mibfVMR, IVMRWindowlessControl9)
            ' The windowless renderer needs a device context to repaint the current frame, and it
            ' is released straight after so the Graphics can be used again.
            If w IsNot Nothing Then w.RepaintVideo(Handle, e.Graphics.GetHdc()) : e.Graphics.ReleaseHdc()
        End Sub

#Region "IPTProcAmp"
        ''' <summary>
        ''' Indexed by the ProcAmpType value, so the entry order has to follow that enum's member
        ''' order.
        ''' </summary>
        Private Shared ReadOnly DeviceProperty() As VideoProcAmpProperty = {VideoProcAmpProperty.Brightness, VideoProcAmpProperty.Contrast, VideoProcAmpProperty.Saturation, VideoProcAmpProperty.Saturation, VideoProcAmpProperty.Hue}
        ''' <summary>
        ''' Same indexing as DeviceProperty, for the mixer flags.
        ''' </summary>
        Private Shared ReadOnly MixerFlag() As VMR9ProcAmpControlFlags = {VMR9ProcAmpControlFlags.Brightness, VMR9ProcAmpControlFlags.Contrast, VMR9ProcAmpControlFlags.Saturation, VMR9ProcAmpControlFlags.Saturation, VMR9ProcAmpControlFlags.Hue}

        ''' <summary>Range of a setting: from the device when there is one, else from the renderer's mixer.</summary>
        Private Function Info(ByVal Type As IPTProcAmp.ProcAmpType) As IPTProcAmp.ProcAmpInfo
            ' Returned with IsSupported left False when neither source answers, so callers can
            ' disable the matching control.
            Dim pai As New IPTProcAmp.ProcAmpInfo
            If mProcAmp IsNot Nothing Then
                Dim mn, mx, st, df As Integer, fl As VideoProcAmpFlags
                ' Only a non-negative HRESULT fills the range; a failed query leaves the setting
                ' unsupported.
                If mProcAmp.GetRange(DeviceProperty(Type), mn, mx, st, df, fl) >= 0 Then
                    pai.IsSupported = True : pai.Min = mn : pai.Max = mx : pai.Step = st : pai.Default = df
                End If
            ElseIf TypeOf mibfVMR Is IVMRMixerControl9 Then
                ' dwSize must hold the structure size, and dwProperty selects which range the
                ' mixer reports; stream 0 is the only stream queried.
                Dim r As New VMR9ProcAmpControlRange With {.dwSize = Marshal.SizeOf(GetType(VMR9ProcAmpControlRange)), .dwProperty = MixerFlag(Type)}
                If DirectCast(mibfVMR, IVMRMixerControl9).GetProcAmpControlRange(0, r) >= 0 Then
                    pai.IsSupported = True : pai.Min = r.MinValue : pai.Max = r.MaxValue : pai.Step = r.StepSize : pai.Default = r.DefaultValue
                End If
            End If
            Return pai
        End Function

        Private Function GetValue(ByVal Type As IPTProcAmp.ProcAmpType) As Single
            If mProcAmp IsNot Nothing Then
                Dim v As Integer, fl As VideoProcAmpFlags
                ' A failing device query goes on to return 0, without trying the mixer.
                If mProcAmp.Get(DeviceProperty(Type), v, fl) >= 0 Then Return v
            ElseIf TypeOf mibfVMR Is IVMRMixerControl9 Then
                ' The Mask flag asks for all four values at once, and the requested one is then
                ' picked out.
                Dim c As New VMR9ProcAmpControl With {.dwSize = Marshal.SizeOf(GetType(VMR9ProcAmpControl)), .dwFlags = VMR9ProcAmpControlFlags.Mask}
                If DirectCast(mibfVMR, IVMRMixerControl9).GetProcAmpControl(0, c) >= 0 Then
                    Select Case Type
                        Case IPTProcAmp.ProcAmpType.Brightness : Return c.Brightness
                        Case IPTProcAmp.ProcAmpType.Contrast : Return c.Contrast
                        Case IPTProcAmp.ProcAmpType.Hue : Return c.Hue
                        Case IPTProcAmp.ProcAmpType.Saturation : Return c.Saturation
                    End Select
                End If
            End If
            Return 0
        End Function

        Private Sub SetValue(ByVal Type As IPTProcAmp.ProcAmpType, ByVal Value As Single)
            If mProcAmp IsNot Nothing Then
                ' Manual mode is requested so the device keeps the given value; the Single is
                ' rounded to the device's integer scale.
                mProcAmp.Set(DeviceProperty(Type), CInt(Value), VideoProcAmpFlags.Manual)
            ElseIf TypeOf mibfVMR Is IVMRMixerControl9 Then
                ' Every field gets the same value, but dwFlags names only the one property being
                ' set, so the mixer uses only that field.
                Dim c As New VMR9ProcAmpControl With {.dwSize = Marshal.SizeOf(GetType(VMR9ProcAmpControl)), .dwFlags = MixerFlag(Type),
                    .Brightness = Value, .Contrast = Value, .Hue = Value, .Saturation = Value}
                DirectCast(mibfVMR, IVMRMixerControl9).SetProcAmpControl(0, c)
            End If
        End Sub

        ''' <summary>
        ''' Each property reads and writes live, through GetValue and SetValue; nothing is stored in
        ''' the control.
        ''' </summary>
        Public Property Brightness As Single Implements IPTProcAmp.Brightness
            Get
                Return GetValue(IPTProcAmp.ProcAmpType.Brightness)
            End Get
            Set(value As Single)
                SetValue(IPTProcAmp.ProcAmpType.Brightness, value)
            End Set
        End Property
        Public Property Contrast As Single Implements IPTProcAmp.Contrast
            Get
                Return GetValue(IPTProcAmp.ProcAmpType.Contrast)
            End Get
            Set(value As Single)
                SetValue(IPTProcAmp.ProcAmpType.Contrast, value)
            End Set
        End Property
        Public Property Hue As Single Implements IPTProcAmp.Hue
            Get
                Return GetValue(IPTProcAmp.ProcAmpType.Hue)
            End Get
            Set(value As Single)
                SetValue(IPTProcAmp.ProcAmpType.Hue, value)
            End Set
        End Property
        Public Property Saturation As Single Implements IPTProcAmp.Saturation
            Get
                Return GetValue(IPTProcAmp.ProcAmpType.Saturation)
            End Get
            Set(value As Single)
                SetValue(IPTProcAmp.ProcAmpType.Saturation, value)
            End Set
        End Property
        ''' <summary>
        ''' Each range is queried again on every read, so after a device or renderer change it
        ''' reflects the current source.
        ''' </summary>
        Public ReadOnly Property BrightnessInfo As IPTProcAmp.ProcAmpInfo Implements IPTProcAmp.BrightnessInfo
            Get
                Return Info(IPTProcAmp.ProcAmpType.Brightness)
            End Get
        End Property
        Public ReadOnly Property ContrastInfo As IPTProcAmp.ProcAmpInfo Implements IPTProcAmp.ContrastInfo
            Get
                Return Info(IPTProcAmp.ProcAmpType.Contrast)
            End Get
        End Property
        Public ReadOnly Property HueInfo As IPTProcAmp.ProcAmpInfo Implements IPTProcAmp.HueInfo
            Get
                Return Info(IPTProcAmp.ProcAmpType.Hue)
            End Get
        End Property
        Public ReadOnly Property SaturationInfo As IPTProcAmp.ProcAmpInfo Implements IPTProcAmp.SaturationInfo
            Get
                Return Info(IPTProcAmp.ProcAmpType.Saturation)
            End Get
        End Property
#End Region
    End Class
End Namespace
