' Hosts two viewers in one COM-exposed Windows Forms control: a RenviDex renderer and a PTPlayback
' video player. The renderer draws into picPanomorph, into the second splitter panel (unfolded
' view) and into the PictureBox of a separate BigUnfolded form or a host-supplied window. The
' player's Rendering control is docked inside picPlayback. Most public members pass straight
' through to one of these two objects, and their events are re-raised as this control's events.
' Switching views, or changing the location or frame, keeps the two in step through the renderer's
' navigation items, which pair a pipe location with a time in the video. The rest is ActiveX glue:
' focus and validation events, OLE colours, and COM registration hooks.
Imports System.Runtime.InteropServices

Namespace PT.Media
<ComClass("b13a7eea-028e-458f-b089-32aa9ac2db36", "8f145db5-76db-4c99-aa55-9461df6ca483", "bbd7b89b-9220-4224-9b01-f11cfc2a1265")> _
Partial Public Class RenviDexCtl
    Inherits System.Windows.Forms.UserControl
    Implements IRenviDex
    Implements IPTPlayback

#Region "IRenviDex"


    ''' <summary>
    ''' Local reference to the core Panomorph class
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents mobjRenviDex As RenviDex = Nothing

    ''' <summary>
    ''' Local reference to Playback instance that internally handles frame stepping of pipe
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents mobjPTPlayback As PTPlayback = Nothing

    ''' <summary>
    ''' Form that will hold the large unfolded of the pipe
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents mfrmLargeUnfolded As BigUnfolded = Nothing

    ''' <summary>
    ''' Handle to place over the big unfolded
    ''' </summary>
    ''' <remarks></remarks>
    Private mHwndLarge As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Variables to store the current Playback X and Y Location for a MouseDown event
    ''' </summary>
    ''' <remarks></remarks>
    Private mPlaybackCurrentX As Integer = 0
    ''' <summary>
    ''' The pair holds the point of the last left-button press on the playback view. MouseUp resets
    ''' both to 0 for any button.
    ''' </summary>
    Private mPlaybackCurrentY As Integer = 0

    ''' <summary>
    ''' Shadows the inherited Click with a parameterless event that COM hosts can sink. It is raised
    ''' from the base Click handler below.
    ''' </summary>
    Public Shadows Event Click()
    Public Event DblClick()

    ''' <summary>
    ''' Raised only when the matching RenviDex or PTPlayback event arrives through the WithEvents
    ''' handlers further down.
    ''' </summary>
    Public Event PanomorphLocationChanged()
    Public Event PlaybackFrameChanged()
    Public Event PlaybackFinished()

    ''' <summary>
    ''' These pass the renderer's X, Y, buttons, location and clock arguments through unchanged.
    ''' </summary>
    Public Event LargeUnfoldedMouseDown As IRenviDex.LargeUnfoldedMouseDownEventHandler
    Public Event LargeUnfoldedMouseMove As IRenviDex.LargeUnfoldedMouseMoveEventHandler
    Public Event LargeUnfoldedMouseUp As IRenviDex.LargeUnfoldedMouseUpEventHandler
    Public Event LoadingImageToggle(ByVal show As Boolean)


#Region "UserControl_LostFocus"
    ' When a .NET ActiveX Control (UserControl or Windows Control Library UserControl) gets focus, it then
    '  selection the first child control and gives it focus.  In Access this causes the Form it is sited on
    '  to lose focus triggering the On_Lost_Focus Event for Access and the Control itself to not have
    '  any focus at all but still be the ActiveControl for the form.
    '
    '  When debugging the VB.NET code base this event does NOT work!!! It will work properly when built as
    '  a DLL file!
    <DebuggerStepThrough()> _
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        Call ActiveXControlHelpers.HandleFocus(Me)
    End Sub

#End Region


    <DebuggerStepThrough()> _
    Public Sub New()

        ' InitializeComponent must run before the body below, because the body reads handles of
        ' designer-created controls such as picPanomorph and spltViews.
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        mobjRenviDex = New RenviDex
        ' Reading a control's Handle creates its window if it does not exist yet, so the renderer
        ' always receives a real window to draw into.
        mobjRenviDex.DisplayHandle = picPanomorph.Handle

        ' The unfolded strip is drawn directly on the splitter's second panel, and its background
        ' matches that panel.
        mobjRenviDex.UnfoldedDisplayHandle = spltViews.Panel2.Handle
        mobjRenviDex.UnfoldedView.BackColor = spltViews.Panel2.BackColor

        ' The large-view form is created but not shown, so a drawing target exists before any
        ' LargeUnfolded property is set.
        mfrmLargeUnfolded = New BigUnfolded
        mobjRenviDex.LargeUnfoldedDisplayHandle = mfrmLargeUnfolded.PictureBox1.Handle
        mobjRenviDex.LargeUnfoldedView.BackColor = mfrmLargeUnfolded.PictureBox1.BackColor

        mobjPTPlayback = New PTPlayback
        ' The rendering control is attached before the playback options are set. UnloadPipe
        ' repeats this same sequence, so any change here must be made there too.
        AttachRendering()
        mobjPTPlayback.CreateMP4Demux = False
        mobjPTPlayback.PanomorphVideo = True
        mobjPTPlayback.UseOverlayFilter = False
        mobjPTPlayback.UseSampleGrabber = True

        ' Links the unfolded view to the player as its source of video frames.
        mobjRenviDex.UnfoldedView.SourcePlayback = mobjPTPlayback

        'Handle resizing event
        AddHandler spltViews.Panel1.Resize, AddressOf spltViews_Resize
        ' Both panels report Resize and SizeChanged, and spltViews.Resize is handled as well.
        ' ResizeLockedPanomorph computes from the container's current size only, so repeated calls
        ' give the same layout.
        AddHandler spltViews.Panel1.SizeChanged, AddressOf spltViews_Resize
        AddHandler spltViews.Panel2.Resize, AddressOf spltViews_Resize
        AddHandler spltViews.Panel2.SizeChanged, AddressOf spltViews_Resize

        ' Runs the control-creation hook directly from the constructor rather than waiting for the
        ' framework to call it.
        Me.OnCreateControl()

    End Sub

#Region "ActiveX Support"

    <DebuggerStepThrough()> _
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        ' The base Click event is re-raised as the parameterless COM-friendly Click.
        RaiseEvent Click()
    End Sub

    <DebuggerStepThrough()> _
    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        ' DoubleClick from this control, including child double-clicks forwarded by
        ' picPanomorph_DoubleClick, ends up here as DblClick.
        RaiseEvent DblClick()
    End Sub

    ''' <summary>
    ''' Visible and Enabled are declared again on this class and pass through to the base control
    ''' unchanged.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        <DebuggerStepThrough()> _
        Get
            Return MyBase.Visible
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean
        <DebuggerStepThrough()> _
        Get
            Return MyBase.Enabled
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' COM hosts use OLE colour Integers. ActiveXControlHelpers converts in both directions around
    ''' the base ForeColor.
    ''' </summary>
    Public Property ForegroundColor() As Integer
        <DebuggerStepThrough()> _
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the shadowed BackColor below, this changes only the control's own background, not
    ''' picPanomorph or picPlayback.
    ''' </summary>
    Public Property BackgroundColor() As Integer
        <DebuggerStepThrough()> _
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing. The setter always clears the base image, and shows a
    ''' message box only when a non-null image is passed.
    ''' </summary>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        <DebuggerStepThrough()> _
        Get
            Return Nothing
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal value As System.Drawing.Image)
            If value IsNot Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    <DebuggerStepThrough()> _
    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    <DebuggerStepThrough()> _
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Win32 message numbers for the messages this override reacts to; WM_LBUTTONDOWN and
        ' WM_RBUTTONDOWN are compared against the notification's WParam.
        Const WM_SETFOCUS As Integer = &H7
        Const WM_PARENTNOTIFY As Integer = &H210
        Const WM_DESTROY As Integer = &H2
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_RBUTTONDOWN As Integer = &H204
        Const WM_MOUSEACTIVATE As Integer = &H21

        ' Receiving focus at window level raises Enter, which a hosted control may not otherwise
        ' get.
        If m.Msg = WM_SETFOCUS Then
            'Raise Enter event
            Me.OnEnter(New System.EventArgs)
        ElseIf m.Msg = WM_PARENTNOTIFY AndAlso _
            (m.WParam.ToInt32 = WM_LBUTTONDOWN OrElse _
             m.WParam.ToInt32 = WM_RBUTTONDOWN) Then
            ' A child was pressed with the left or right button. Enter is raised only if focus is
            ' not already inside, so moving between children does not raise it again.
            If Not Me.ContainsFocus Then
                'Raise Enter event
                Me.OnEnter(New System.EventArgs)
            End If
        ElseIf m.Msg = WM_DESTROY AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            ' When the host destroys the window, the control disposes itself. The IsDisposed and
            ' Disposing checks keep a destroy that arrives during disposal from calling Dispose
            ' again.
            Me.Dispose()
        ElseIf m.Msg = WM_MOUSEACTIVATE Then
            ' Mouse activation moves focus to picPlayback whenever it can take focus, whichever
            ' child was clicked.
            If picPlayback.CanFocus Then picPlayback.Focus()
        End If

        ' Every message, handled above or not, still goes to the base procedure afterwards.
        MyBase.WndProc(m)
    End Sub

    ' Add handlers for ControlAdded and for the validation events
    '  for all children controls.
    <DebuggerStepThrough()> _
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Each child added to the control gets ValidationHandler wired to it through the helper,
        ' so children added after construction are covered too.
        Call ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ' This routine will be called whenever a control on the UserControl is validated.
    ' This replicates the logic in the Control.ValidateActiveControl method that
    ' is private.
    <DebuggerStepThrough()> _
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If the focus is still within this UserControl then the Validating/Validated
        '  events should not be raised. This can occur when this is an intermediate
        '  container control in a larger UserControl.
        If Me.ContainsFocus Then Return

        ' Raise the Leave event first.
        Me.OnLeave(e)
        ' Raise the Validating event next, and if it is not canceled, raise
        '  the Validated event.
        If Me.CausesValidation Then

            ' A fresh CancelEventArgs starts with Cancel False, so Validated is raised unless a
            ' Validating handler cancels.
            Dim valEvent As New System.ComponentModel.CancelEventArgs()
            Me.OnValidating(valEvent)

            ' On cancel, focus returns to the active child and Validated is skipped. If validation
            ' is canceled but there is no active control, the Else branch still raises Validated.
            If valEvent.Cancel AndAlso (Not Me.ActiveControl Is Nothing) Then
                Me.ActiveControl.Focus()
            Else
                Me.OnValidated(e)
            End If

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Background of the panel that frames picPanomorph. It shows in the margins left when the
    ''' aspect ratio is locked.
    ''' </summary>
    Public Property PanomorphContainerBackColor() As System.Drawing.Color
        Get
            Return picPanomorphContainer.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            picPanomorphContainer.BackColor = value
        End Set
    End Property
    ''' <summary>
    ''' Margins applied inside the container around the panomorph picture. Setting them raises
    ''' PaddingChanged, which refits the locked layout.
    ''' </summary>
    Public Property PanomorphPadding() As Padding
        Get
            Return picPanomorph.Padding
        End Get
        Set(ByVal value As Padding)
            picPanomorph.Padding = value
        End Set
    End Property
    ''' <summary>
    ''' Locked means picPanomorph is not docked and ResizeLockedPanomorph sizes it by hand. Unlocked
    ''' means Fill docking, and the resize routine then returns at once.
    ''' </summary>
    Public Property LockPanomorphAspectRatio() As Boolean
        Get
            Return (Not picPanomorph.Dock = DockStyle.Fill)
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                picPanomorph.Dock = DockStyle.None
            Else
                picPanomorph.Dock = DockStyle.Fill
            End If
            ' The layout is refit right away, so switching to locked takes effect without waiting
            ' for a resize.
            ResizeLockedPanomorph()
        End Set
    End Property
    ''' <summary>
    ''' Sets the same colour on the control and on both picture boxes so no mismatched edge shows.
    ''' The getter reads only the base colour.
    ''' </summary>
    Public Shadows Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
            picPanomorph.BackColor = value
            picPlayback.BackColor = value
        End Set
    End Property
    ''' <summary>
    ''' Passes straight to the splitter. The splitter's own limits apply to the value.
    ''' </summary>
    Public Property SplitDistance() As Integer
        Get
            Return spltViews.SplitterDistance
        End Get
        Set(ByVal value As Integer)
            spltViews.SplitterDistance = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the ability to change the pan/tilt/zoom of the video on the image playback
    '''   control. Default is True;
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.DefaultValue(True)> _
    Public Property PlaybackPanTiltZoomEnable() As Boolean = True
    ''' <summary>
    ''' Reflects whichever view ShowPlayback or ShowPanomorph last made visible.
    ''' </summary>
    Public ReadOnly Property IsPlaybackShowing() As Boolean
        Get
            Return picPlayback.Visible
        End Get
    End Property
    Public ReadOnly Property IsPanomorphShowing() As Boolean
        Get
            Return (picPanomorphContainer.Visible)
        End Get
    End Property
    ''' <summary>
    ''' True only when the second panel is both visible and not collapsed.
    ''' </summary>
    Public Property ShowUnfolded() As Boolean
        Get
            Return (spltViews.Panel2.Visible And (spltViews.Panel2Collapsed = False))
        End Get
        Set(ByVal value As Boolean)
            ' Before the strip is shown, the two viewers are brought into step with the one that
            ' is showing. With the pipe view shown, the video moves to the frame for the pipe
            ' location. Otherwise the pipe location follows the video frame.
            If (value) = True Then
                If IsPanomorphShowing Then
                    NavigateToFrame()
                Else
                    NavigateToLocation()
                End If
                ' Panel2Collapsed is cleared before Visible is set, and on hide the order is
                ' reversed.
                spltViews.Panel2Collapsed = False
                spltViews.Panel2.Visible = True
                ' A paint is forced so the strip is drawn as soon as it appears.
                mobjRenviDex.UnfoldedView.OnPaint()
            Else
                spltViews.Panel2.Visible = False
                spltViews.Panel2Collapsed = True
            End If
            ' Collapsing or showing the strip changes the container's size, so the locked
            ' panomorph is refit.
            Call ResizeLockedPanomorph()
        End Set
    End Property

    ''' <summary>
    ''' The getters return False, "" or 0 once the form has been disposed. Each setter first calls
    ''' UpdateLargeHandle, which recreates the form if needed, and then applies the value.
    ''' </summary>
    Public Property LargeUnfoldedVisible() As Boolean
        Get
            If mfrmLargeUnfolded Is Nothing Then Return False
            Return mfrmLargeUnfolded.Visible
        End Get
        Set(ByVal value As Boolean)
            UpdateLargeHandle()
            If Not mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded.Visible = value
        End Set
    End Property
    Public Property LargeUnfoldedText() As String
        Get
            If mfrmLargeUnfolded Is Nothing Then Return ""
            Return mfrmLargeUnfolded.Text
        End Get
        Set(ByVal value As String)
            UpdateLargeHandle()
            If Not mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded.Text = value
        End Set
    End Property
    Public Property LargeUnfoldedLeft() As Integer
        Get
            If mfrmLargeUnfolded Is Nothing Then Return 0
            Return mfrmLargeUnfolded.Left
        End Get
        Set(ByVal value As Integer)
            UpdateLargeHandle()
            If Not mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded.Left = value
        End Set
    End Property
    Public Property LargeUnfoldedTop() As Integer
        Get
            If mfrmLargeUnfolded Is Nothing Then Return 0
            Return mfrmLargeUnfolded.Top
        End Get
        Set(ByVal value As Integer)
            UpdateLargeHandle()
            If Not mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded.Top = value
        End Set
    End Property
    Public Property LargeUnfoldedWidth() As Integer
        Get
            If mfrmLargeUnfolded Is Nothing Then Return 0
            Return mfrmLargeUnfolded.Width
        End Get
        Set(ByVal value As Integer)
            UpdateLargeHandle()
            If Not mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded.Width = value
        End Set
    End Property
    Public Property LargeUnfoldedHeight() As Integer
        Get
            If mfrmLargeUnfolded Is Nothing Then Return 0
            Return mfrmLargeUnfolded.Height
        End Get
        Set(ByVal value As Integer)
            UpdateLargeHandle()
            If Not mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded.Height = value
        End Set
    End Property


#Region "Methods"

    ''' <summary>
    ''' Video playback is paused and the pipe location is moved to match the current frame, so the
    ''' pipe view opens where the video stopped.
    ''' </summary>
    Public Sub ShowPanomorph()
        picPlayback.Visible = False
        picPanomorphContainer.Visible = True
        If Not mobjPTPlayback Is Nothing Then mobjPTPlayback.Pause()
        ResizeLockedPanomorph()
        NavigateToLocation()
    End Sub
    ''' <summary>
    ''' Any pipe play in progress is canceled and the video jumps to the frame for the current pipe
    ''' location.
    ''' </summary>
    Public Sub ShowPlayback()
        picPanomorphContainer.Visible = False
        picPlayback.Visible = True
        If Not mobjRenviDex Is Nothing Then mobjRenviDex.CancelPlay()
        NavigateToFrame()
    End Sub

    ''' <summary>
    ''' A zero mHwndLarge means the large view draws into this control's own BigUnfolded form, which
    ''' is recreated if it was disposed. A non-zero handle comes from the host. The own form is then
    ''' hidden and the renderer draws into the host's window instead.
    ''' </summary>
    Private Sub UpdateLargeHandle()
        If mHwndLarge = IntPtr.Zero Then
            If mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded = New BigUnfolded
            If Not mobjRenviDex Is Nothing Then
                mobjRenviDex.LargeUnfoldedDisplayHandle = mfrmLargeUnfolded.PictureBox1.Handle
                mobjRenviDex.LargeUnfoldedView.BackColor = mfrmLargeUnfolded.PictureBox1.BackColor
            End If
        Else
            If Not mfrmLargeUnfolded Is Nothing Then mfrmLargeUnfolded.Visible = False
            If Not mobjRenviDex Is Nothing Then mobjRenviDex.LargeUnfoldedDisplayHandle = mHwndLarge
        End If
    End Sub

    ''' <summary>
    ''' Maps the renderer's location to a video frame through the navigation items. Nothing happens
    ''' when the list is missing or empty.
    ''' </summary>
    Private Sub NavigateToFrame()
        If Not mobjRenviDex.NavigationItems Is Nothing AndAlso mobjRenviDex.NavigationItems.Count > 0 Then
            Dim NavItem As PanomorphNavigationItem
            ' Takes the last item in list order whose Location is not past the current one. With
            ' items in ascending order, that is the nearest item at or before the location.
            NavItem = mobjRenviDex.NavigationItems.FindLast(Function(obj) obj.Location <= mobjRenviDex.Location)
            ' A location before every item falls back to the first item.
            If NavItem Is Nothing Then NavItem = mobjRenviDex.NavigationItems.First
            ' TimeInVideo holds ticks, so it is divided by ticks per second and multiplied by the
            ' frame rate. Example: 25,000,000 ticks at 30 fps gives 2.5 s × 30 = frame 75.
            If Not NavItem Is Nothing Then mobjPTPlayback.CurrentFrame = Long.Parse(Math.Round(Double.Parse(NavItem.TimeInVideo) / TimeSpan.TicksPerSecond * mobjPTPlayback.Rendering.AverageFrameRate, 0))
        End If
    End Sub

    Private Sub NavigateToLocation()
        ' A zero AverageFrameRate (no video open) has no frame to map, so the location is left
        ' unchanged.
        If Not mobjRenviDex.NavigationItems Is Nothing AndAlso mobjRenviDex.NavigationItems.Count > 0 AndAlso mobjPTPlayback.Rendering.AverageFrameRate > 0 Then
            Dim TimeInVideo As Long
            ' This is the inverse of NavigateToFrame. Frame 75 at 30 fps gives 75 / 30 ×
            ' 10,000,000 = 25,000,000.
            TimeInVideo = Long.Parse(Math.Round(Double.Parse(mobjPTPlayback.CurrentFrame) / mobjPTPlayback.Rendering.AverageFrameRate * TimeSpan.TicksPerSecond, 0))
            Dim NavItem As PanomorphNavigationItem
            ' Picks the last item in list order whose time is not after the computed time. A frame
            ' before every item falls back to the first item.
            NavItem = mobjRenviDex.NavigationItems.FindLast(Function(obj) obj.TimeInVideo <= TimeInVideo)
            If NavItem Is Nothing Then NavItem = mobjRenviDex.NavigationItems.First
            ' Setting Location on the renderer can raise LocationChanged, which is re-raised as
            ' PanomorphLocationChanged.
            If Not NavItem Is Nothing Then mobjRenviDex.Location = NavItem.Location
        End If
    End Sub

    ''' <summary>
    ''' Fits picPanomorph inside its container at a fixed width-to-height ratio of 11 to 7.5 (about
    ''' 1.467). It is centred along the axis that has room to spare. Any exception from the layout
    ''' is swallowed.
    ''' </summary>
    Private Sub ResizeLockedPanomorph()
        Try
            ' Fill docking means the ratio is unlocked and the docking already sizes the box.
            If picPanomorph.Dock = DockStyle.Fill Then Exit Sub
            Dim container As Control = picPanomorphContainer
            Dim w, h As Integer

            ' The space available is the container's size less the padding on each axis.
            w = container.Width - picPanomorph.Padding.Horizontal
            h = container.Height - picPanomorph.Padding.Vertical

            Dim aspect As Single = 11 / 7.5
            ' Height-limited case, which centres horizontally. Example: 600×300 with no padding
            ' gives 300 × 1.467 = 440 ≤ 600, so the size is 440×300 with left = (600 − 440) / 2 =
            ' 80.
            If (h * aspect) <= w Then
                picPanomorph.Location = New Point(picPanomorph.Padding.Left + ((w - (h * aspect)) / 2), picPanomorph.Padding.Top)
                picPanomorph.Size = New Size((h * aspect), h)
            Else
                ' Width-limited case, which centres vertically. Example: 400×300 gives a height of
                ' 400 / 1.467 ≈ 273 and top ≈ (300 − 272.7) / 2 ≈ 14.
                picPanomorph.Location = New Point(picPanomorph.Padding.Left, picPanomorph.Padding.Top + ((h - (w * (1 / aspect))) / 2))
                picPanomorph.Size = New Size(w, (w * (1 / aspect)))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Every layout trigger below routes to the same refit, including each step while the splitter
    ''' is dragged.
    ''' </summary>
    Private Sub picPanomorph_PaddingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPanomorph.PaddingChanged
        ResizeLockedPanomorph()
    End Sub
    Private Sub spltViews_SplitterMoving(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterCancelEventArgs) Handles spltViews.SplitterMoving
        ResizeLockedPanomorph()
    End Sub
    Private Sub spltViews_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles spltViews.Resize
        ResizeLockedPanomorph()
    End Sub
    Private Sub spltViews_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles spltViews.SplitterMoved
        ResizeLockedPanomorph()
    End Sub

#End Region


#End Region

#Region "mfrmLargeUnfolded"

    ''' <summary>
    ''' A double-click on any of the three boxes or on the video is turned into this control's
    ''' DoubleClick, which DblClick then re-raises.
    ''' </summary>
    Private Sub picPanomorph_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPanomorph.DoubleClick, picPanomorphContainer.DoubleClick, picPlayback.DoubleClick
        MyBase.OnDoubleClick(e)
    End Sub
    ''' <summary>
    ''' Clicks on the video surface are passed up as this control's MouseClick.
    ''' </summary>
    Private Sub picPlayback_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPlayback.MouseClick
        MyBase.OnMouseClick(e)
    End Sub
    Private Sub mfrmLargeUnfolded_Load(ByVal sender As Object, ByVal e As EventArgs) Handles mfrmLargeUnfolded.Load
        ' Reading Handle forces the form's window to exist before its PictureBox handle is passed
        ' to the renderer.
        If Not mfrmLargeUnfolded.IsHandleCreated Then Dim h As IntPtr = mfrmLargeUnfolded.Handle
        If Not mobjRenviDex Is Nothing Then
            mobjRenviDex.LargeUnfoldedDisplayHandle = mfrmLargeUnfolded.PictureBox1.Handle
            mobjRenviDex.LargeUnfoldedView.BackColor = mfrmLargeUnfolded.PictureBox1.BackColor
        End If
    End Sub
    ''' <summary>
    ''' The renderer's target is cleared before the field is dropped. UpdateLargeHandle then sees
    ''' Nothing and builds a new form on the next LargeUnfolded call.
    ''' </summary>
    Private Sub mfrmLargeUnfolded_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles mfrmLargeUnfolded.Disposed
        If Not mobjRenviDex Is Nothing Then mobjRenviDex.LargeUnfoldedDisplayHandle = IntPtr.Zero
        mfrmLargeUnfolded = Nothing
    End Sub

#End Region

#Region "mobjPTPlayback"


    ''' <summary>
    ''' The playback's video window (a control) fills picPlayback, and its mouse input goes to
    ''' picPlayback's handlers.
    ''' </summary>
    Private Sub AttachRendering()
        mobjPTPlayback.Rendering.Dock = DockStyle.Fill
        picPlayback.Controls.Add(mobjPTPlayback.Rendering)
        ' The video control gets the same handlers as picPlayback, so clicks, drags and the wheel
        ' over the video act as if on the box. A replacement player needs this wiring again.
        AddHandler mobjPTPlayback.Rendering.Click, AddressOf picPlayback_Click
        AddHandler mobjPTPlayback.Rendering.MouseClick, AddressOf picPlayback_MouseClick
        AddHandler mobjPTPlayback.Rendering.DoubleClick, AddressOf picPanomorph_DoubleClick
        AddHandler mobjPTPlayback.Rendering.MouseDown, AddressOf picPlayback_MouseDown
        AddHandler mobjPTPlayback.Rendering.MouseMove, AddressOf picPlayback_MouseMove
        AddHandler mobjPTPlayback.Rendering.MouseUp, AddressOf picPlayback_MouseUp
        AddHandler mobjPTPlayback.Rendering.MouseWheel, AddressOf picPlayback_MouseWheel
    End Sub
    ''' <summary>
    ''' Because mobjPTPlayback is WithEvents, assigning a new instance in UnloadPipe moves these
    ''' Handles bindings to that instance.
    ''' </summary>
    Private Sub mobjPTPlayback_FrameChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mobjPTPlayback.FrameChanged
        RaiseEvent PlaybackFrameChanged()
    End Sub
    Private Sub mobjPTPlayback_PlaybackFinished(ByVal sender As Object, ByVal LastFrame As Long, ByVal e As EventArgs) Handles mobjPTPlayback.PlaybackFinished
        RaiseEvent PlaybackFinished()
    End Sub
    ''' <summary>
    ''' Exceptions from taking focus are ignored.
    ''' </summary>
    Private Sub picPlayback_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPlayback.Click
        Try
            picPlayback.Focus()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only a left press with pan/tilt/zoom enabled records the starting point.
    ''' </summary>
    Private Sub picPlayback_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPlayback.MouseDown
        If PlaybackPanTiltZoomEnable = True AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
            mPlaybackCurrentX = e.X
            mPlaybackCurrentY = e.Y
        End If
    End Sub
    Private Sub picPlayback_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPlayback.MouseMove
        If PlaybackPanTiltZoomEnable = True AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
            ' The offset is measured from the recorded press point, which MouseMove does not
            ' update. Each move event therefore passes the whole offset since the press.
            Dim panDiff As Integer = e.X - mPlaybackCurrentX
            Dim tiltDiff As Integer = e.Y - mPlaybackCurrentY
            ' The scale is 0.005 per pixel and the update is relative. Example: 100 px right and
            ' 40 px down gives pan 0.5 and tilt 0.2, with zoom unchanged.
            mobjPTPlayback.PanomorphUpdatePTZ(panDiff * 0.005F, tiltDiff * 0.005F, 0, True)
        End If
    End Sub
    Private Sub picPlayback_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPlayback.MouseUp
        mPlaybackCurrentX = 0
        mPlaybackCurrentY = 0
        ' Releasing the middle button resets the view to its default pan, tilt and zoom.
        If PlaybackPanTiltZoomEnable = True AndAlso e.Button = Windows.Forms.MouseButtons.Middle Then
            mobjPTPlayback.PanomorphUpdatePTZDefault()
        End If
    End Sub
    Private Sub picPlayback_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPlayback.MouseWheel
        If PlaybackPanTiltZoomEnable = True Then
            ' The zoom step is the wheel delta times 0.01. One standard notch of 120 gives 1.2,
            ' and a notch back gives −1.2.
            mobjPTPlayback.PanomorphUpdatePTZ(0, 0, CType(e.Delta * 0.01, Single), True)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The base handler, which raises SizeChanged, is queued on the message loop with BeginInvoke
    ''' instead of running inside the current size change.
    ''' </summary>
    Protected Overloads Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        If (Me.Handle <> IntPtr.Zero) Then
            BeginInvoke(New MethodInvoker(Sub() MyBase.OnSizeChanged(e)))
        End If
    End Sub

#Region "IRenviDex Members"

    ''' <summary>
    ''' The properties from here down to the handlers forward to the RenviDex instance with no
    ''' checks of their own.
    ''' </summary>
    Public Property AlternatePan() As Boolean
        Get
            Return mobjRenviDex.AlternatePan
        End Get
        Set(ByVal value As Boolean)
            mobjRenviDex.AlternatePan = value
        End Set
    End Property
    Public Property AllowZoom() As Boolean
        Get
            Return mobjRenviDex.AllowZoom
        End Get
        Set(ByVal value As Boolean)
            mobjRenviDex.AllowZoom = value
        End Set
    End Property
    Public Property MaxZoomLevel() As Single
        Get
            Return mobjRenviDex.MaxZoomLevel
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.MaxZoomLevel = value
        End Set
    End Property
    Public Property MinZoomLevel() As Single
        Get
            Return mobjRenviDex.MinZoomLevel
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.MinZoomLevel = value
        End Set
    End Property
    Public Property DefaultZoomLevel() As Single
        Get
            Return mobjRenviDex.DefaultZoomLevel
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.DefaultZoomLevel = value
        End Set
    End Property
    Public Property FogDensity() As Single
        Get
            Return mobjRenviDex.FogDensity
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.FogDensity = value
        End Set
    End Property
    Public Property FogEnd() As Single
        Get
            Return mobjRenviDex.FogEnd
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.FogEnd = value
        End Set
    End Property
    Public Property FogMode() As IRenviDex.FogFormat
        Get
            Return mobjRenviDex.FogMode
        End Get
        Set(ByVal value As IRenviDex.FogFormat)
            mobjRenviDex.FogMode = value
        End Set
    End Property
    Public Property FogStart() As Single
        Get
            Return mobjRenviDex.FogStart
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.FogStart = value
        End Set
    End Property
    Public Property YawMaxSpeed() As Single
        Get
            Return mobjRenviDex.YawMaxSpeed
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.YawMaxSpeed = value
        End Set
    End Property
    Public Property RollMaxSpeed() As Single
        Get
            Return mobjRenviDex.RollMaxSpeed
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.RollMaxSpeed = value
        End Set
    End Property
    Public Property PitchMaxSpeed() As Single
        Get
            Return mobjRenviDex.PitchMaxSpeed
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.PitchMaxSpeed = value
        End Set
    End Property
    Public Property AccelDivisor() As Single
        Get
            Return mobjRenviDex.AccelDivisor
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.AccelDivisor = value
        End Set
    End Property
    Public Property InterruptIdle() As Boolean
        Get
            Return mobjRenviDex.InterruptIdle
        End Get
        Set(ByVal value As Boolean)
            mobjRenviDex.InterruptIdle = value
        End Set
    End Property
    Public Property CameraSpeedStep() As Single
        Get
            Return mobjRenviDex.CameraSpeedStep
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.CameraSpeedStep = value
        End Set
    End Property
    ''' <summary>
    ''' Write-only pass-through. The bytes are handed to the renderer as given and cannot be read
    ''' back through this control.
    ''' </summary>
    Public WriteOnly Property WatermarkRegCode() As Byte()
        Set(ByVal value As Byte())
            mobjRenviDex.WatermarkRegCode = value
        End Set
    End Property
    Public WriteOnly Property CustomRegCode() As Byte()
        Set(ByVal value As Byte())
            mobjRenviDex.CustomRegCode = value
        End Set
    End Property
    ''' <summary>
    ''' Setting a non-zero handle moves the large view into the host's window. Setting zero returns
    ''' it to this control's own form.
    ''' </summary>
    Public Property LargeUnfoldedDisplayHandle() As IntPtr
        Get
            Return mHwndLarge
        End Get
        Set(ByVal value As IntPtr)
            mHwndLarge = value
            UpdateLargeHandle()
        End Set
    End Property
    ''' <summary>
    ''' The same stored handle as an Integer for COM callers.
    ''' </summary>
    Public ReadOnly Property LargeUnfoldedDisplayHwnd() As Integer
        Get
            Return mHwndLarge.ToInt32
        End Get
    End Property
    Public ReadOnly Property LargeUnfoldedView() As UnfoldedView
        Get
            Return mobjRenviDex.LargeUnfoldedView
        End Get
    End Property
    Public ReadOnly Property UnfoldedView() As UnfoldedView
        Get
            Return mobjRenviDex.UnfoldedView
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string when no pipe image is loaded.
    ''' </summary>
    Public ReadOnly Property PipeData() As String
        Get
            If mobjRenviDex.PipeImage Is Nothing Then Return ""
            Return mobjRenviDex.PipeImage.Data
        End Get
    End Property
    Public Property EndLocation() As Single
        Get
            Return mobjRenviDex.EndLocation
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.EndLocation = value
        End Set
    End Property
    Public ReadOnly Property IsInLoop() As Boolean
        Get
            Return mobjRenviDex.IsInLoop
        End Get
    End Property
    Public ReadOnly Property IsPlaying() As Boolean
        Get
            Return mobjRenviDex.IsPlaying
        End Get
    End Property
    Public ReadOnly Property LastFPS() As Single
        Get
            Return mobjRenviDex.LastFPS
        End Get
    End Property
    Public Property PanomorphLocation() As Single
        Get
            Return mobjRenviDex.Location
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.Location = value
            ' While the video is shown, the frame follows the new location at once.
            If IsPlaybackShowing Then NavigateToFrame()
        End Set
    End Property
    Public Property NavigationString() As String
        Get
            Return mobjRenviDex.NavigationString
        End Get
        Set(ByVal value As String)
            mobjRenviDex.NavigationString = value
            ' New navigation data can change the location-to-time mapping, so the visible video is
            ' repositioned.
            If IsPlaybackShowing Then NavigateToFrame()
        End Set
    End Property
    Public Property PipeImage() As PanomorphBitmap
        Get
            Return mobjRenviDex.PipeImage
        End Get
        Set(ByVal value As PanomorphBitmap)
            ' The previous image is disposed before the new one is assigned.
            If Not mobjRenviDex.PipeImage Is Nothing Then mobjRenviDex.PipeImage.Dispose()
            mobjRenviDex.PipeImage = value
        End Set
    End Property
    Public WriteOnly Property PipeImageFilename() As String
        Set(ByVal value As String)
            ' The old image is always disposed and cleared first. A path that does not exist
            ' leaves the renderer with no image and no error.
            If Not mobjRenviDex.PipeImage Is Nothing Then mobjRenviDex.PipeImage.Dispose()
            mobjRenviDex.PipeImage = Nothing
            If IO.File.Exists(value) Then
                ' Loaded as 24-bit RGB, whatever the file's own pixel format.
                mobjRenviDex.PipeImage = New PanomorphBitmap(value, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            End If
        End Set
    End Property
    Public Property Pitch() As Double
        Get
            Return mobjRenviDex.Pitch
        End Get
        Set(ByVal value As Double)
            mobjRenviDex.Pitch = value
        End Set
    End Property
    ''' <summary>
    ''' The ...VB members expose Single versions of the Double angles for COM hosts. Reads narrow
    ''' with CSng and writes widen.
    ''' </summary>
    Public Property PitchVB() As Single
        Get
            Return CSng(mobjRenviDex.Pitch)
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.Pitch = value
        End Set
    End Property
    Public Property PlayRate() As Integer
        Get
            Return mobjRenviDex.PlayRate
        End Get
        Set(ByVal value As Integer)
            mobjRenviDex.PlayRate = value
        End Set
    End Property
    Public Property Roll() As Double
        Get
            Return mobjRenviDex.Roll
        End Get
        Set(ByVal value As Double)
            mobjRenviDex.Roll = value
        End Set
    End Property
    Public Property RollDefaultAngle() As Single
        Get
            Return mobjRenviDex.RollDefaultAngle
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.RollDefaultAngle = value
        End Set
    End Property
    Public Property RollVB() As Single
        Get
            Return CSng(mobjRenviDex.Roll)
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.Roll = value
        End Set
    End Property
    Public Property Slices() As Integer
        Get
            Return mobjRenviDex.Slices
        End Get
        Set(ByVal value As Integer)
            mobjRenviDex.Slices = value
        End Set
    End Property
    Public Property StartLocation() As Single
        Get
            Return mobjRenviDex.StartLocation
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.StartLocation = value
        End Set
    End Property
    Public Property TextureHeight() As Integer
        Get
            Return mobjRenviDex.TextureHeight
        End Get
        Set(ByVal value As Integer)
            mobjRenviDex.TextureHeight = value
        End Set
    End Property
    Public Property Yaw() As Double
        Get
            Return mobjRenviDex.Yaw
        End Get
        Set(ByVal value As Double)
            mobjRenviDex.Yaw = value
        End Set
    End Property
    Public Property YawVB() As Single
        Get
            Return CSng(mobjRenviDex.Yaw)
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.Yaw = value
        End Set
    End Property
    Public Property Zoom() As Single
        Get
            Return mobjRenviDex.Zoom
        End Get
        Set(ByVal value As Single)
            mobjRenviDex.Zoom = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from COM because its ByRef Double parameters have a COM-visible Single counterpart
    ''' just below.
    ''' </summary>
    <ComVisible(False)> _
    Public Sub GetYawPitchRollForClockPosition(ByVal Clock As Integer, ByRef Yaw As Double, ByRef Pitch As Double, ByRef Roll As Double) Implements IRenviDex.GetYawPitchRollForClockPosition
        mobjRenviDex.GetYawPitchRollForClockPosition(Clock, Yaw, Pitch, Roll)
    End Sub
    Public Sub GetYawPitchRollForClockPositionVB(ByVal Clock As Integer, ByRef Yaw As Single, ByRef Pitch As Single, ByRef Roll As Single) Implements IRenviDex.GetYawPitchRollForClockPositionVB
        ' The Single ByRef arguments go through Double temporaries, and the results are copied
        ' back narrowed to Single.
        mobjRenviDex.GetYawPitchRollForClockPosition(Clock, Yaw, Pitch, Roll)
    End Sub
    Public Sub SetCurrentClockPosition(ByVal Clock As Integer) Implements IRenviDex.SetCurrentClockPosition
        mobjRenviDex.SetCurrentClockPosition(Clock)
    End Sub
    Public Sub CancelPlay() Implements IRenviDex.CancelPlay
        mobjRenviDex.CancelPlay()
    End Sub
    Public Sub UnloadPipe() Implements IRenviDex.UnloadPipe
        ' The playback object is replaced rather than reset, with the settings applied in the
        ' constructor. Only UseOverlayFilter is carried over from the old instance.
        Dim useOverlay As Boolean = mobjPTPlayback.UseOverlayFilter
        ' The pipe is unloaded before the old player is disposed and replaced.
        mobjRenviDex.UnloadPipe()
        mobjPTPlayback.Dispose()
        mobjPTPlayback = New PTPlayback
        ' The new player's rendering control must be placed and wired again, because the old
        ' handlers belonged to the disposed one.
        AttachRendering()
        mobjPTPlayback.CreateMP4Demux = False
        mobjPTPlayback.PanomorphVideo = True
        mobjPTPlayback.UseOverlayFilter = useOverlay
        mobjPTPlayback.UseSampleGrabber = True
        ' The unfolded view is pointed at the new player so it stops reading frames from the
        ' disposed one.
        mobjRenviDex.UnfoldedView.SourcePlayback = mobjPTPlayback
        ' Pending messages are pumped and the thread yields briefly before the repaint.
        Application.DoEvents()
        Threading.Thread.Sleep(1)
        Refresh()
    End Sub
    <ComVisible(False)> _
    Public Function DegreesToRadians(ByVal degrees As Double) As Double Implements IRenviDex.DegreesToRadians
        Return mobjRenviDex.DegreesToRadians(degrees)
    End Function
    Public Function DegreesToRadiansVB(ByVal degrees As Single) As Single Implements IRenviDex.DegreesToRadiansVB
        Return CSng(mobjRenviDex.DegreesToRadians(degrees))
    End Function
    Public Function GetCurrentClockPosition() As Integer Implements IRenviDex.GetCurrentClockPosition
        Return mobjRenviDex.GetCurrentClockPosition()
    End Function
    Public Function LoadPipe() As Boolean Implements IRenviDex.LoadPipe
        Return mobjRenviDex.LoadPipe()
    End Function
    <ComVisible(False)> _
    Public Function MakeBMP() As System.Drawing.Image Implements IRenviDex.MakeBMP
        Return mobjRenviDex.MakeBMP()
    End Function
    ''' <summary>
    ''' Returns False when the renderer produces no image, otherwise the result of checking that the
    ''' file exists after saving as BMP. The Finally block disposes the bitmap if Save throws, and
    ''' the exception is rethrown to the caller.
    ''' </summary>
    Public Function MakeBMP(ByVal FilePath As String) As Boolean Implements IRenviDex.MakeBMP
        Dim bmp As System.Drawing.Bitmap = Nothing
        Try
            bmp = CType(mobjRenviDex.MakeBMP(), System.Drawing.Bitmap)
            If bmp Is Nothing Then Return False
            bmp.Save(FilePath, System.Drawing.Imaging.ImageFormat.Bmp)
            bmp.Dispose()
            bmp = Nothing
            Return IO.File.Exists(FilePath)
        Catch ex As Exception
            Throw ex
        Finally
            If Not bmp Is Nothing Then bmp.Dispose()
            bmp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Single-typed overload for COM. The nullable overload below is hidden from COM and passes
    ''' Nothing through for omitted locations.
    ''' </summary>
    Public Overridable Function PlayPipe(ByVal StartLocation As Single, ByVal EndLocation As Single, Optional ByVal [Loop] As Boolean = False, Optional ByVal PlayDirectionForward As Boolean = True) As Boolean Implements IRenviDex.PlayPipe
        Return mobjRenviDex.PlayPipe(StartLocation, EndLocation, [Loop], PlayDirectionForward)
    End Function
    <ComVisible(False)> _
    Public Function PlayPipe(Optional ByVal StartLocation As Single? = Nothing, Optional ByVal EndLocation As Single? = Nothing, Optional ByVal [Loop] As Boolean = False, Optional ByVal PlayDirectionForward As Boolean = True) As Boolean Implements IRenviDex.PlayPipe
        Return mobjRenviDex.PlayPipe(StartLocation, EndLocation, [Loop], PlayDirectionForward)
    End Function
    <ComVisible(False)> _
    Public Function RadiansToDegrees(ByVal radians As Double) As Double Implements IRenviDex.RadiansToDegrees
        Return mobjRenviDex.RadiansToDegrees(radians)
    End Function
    Public Function RadiansToDegreesVB(ByVal radians As Single) As Single Implements IRenviDex.RadiansToDegreesVB
        Return CSng(mobjRenviDex.RadiansToDegrees(radians))
    End Function

    Private Sub mobjRenviDex_LargeUnfoldedMouseDown(ByVal X As Integer, ByVal Y As Integer, ByVal Buttons As UnfoldedView.MouseButtons, ByVal Location As Single, ByVal Clock As Integer) Handles mobjRenviDex.LargeUnfoldedMouseDown
        RaiseEvent LargeUnfoldedMouseDown(X, Y, Buttons, Location, Clock)
    End Sub
    Private Sub mobjRenviDex_LargeUnfoldedMouseMove(ByVal X As Integer, ByVal Y As Integer, ByVal Buttons As UnfoldedView.MouseButtons, ByVal Location As Single, ByVal Clock As Integer) Handles mobjRenviDex.LargeUnfoldedMouseMove
        RaiseEvent LargeUnfoldedMouseMove(X, Y, Buttons, Location, Clock)
    End Sub
    Private Sub mobjRenviDex_LargeUnfoldedMouseUp(ByVal X As Integer, ByVal Y As Integer, ByVal Buttons As UnfoldedView.MouseButtons, ByVal Location As Single, ByVal Clock As Integer) Handles mobjRenviDex.LargeUnfoldedMouseUp
        RaiseEvent LargeUnfoldedMouseUp(X, Y, Buttons, Location, Clock)
    End Sub
    Private Sub mobjRenviDex_LoadingImageToggle(ByVal show As Boolean) Handles mobjRenviDex.LoadingImageToggle
        RaiseEvent LoadingImageToggle(show)
    End Sub
    Private Sub mobjRenviDex_LocationChanged() Handles mobjRenviDex.LocationChanged
        RaiseEvent PanomorphLocationChanged()
    End Sub
    ''' <summary>
    ''' Keeps the splitter's orientation in step with the unfolded view's orientation. It does
    ''' nothing if either object is missing.
    ''' </summary>
    Private Sub mobjRenviDex_UnfoldedOrientationChanged() Handles mobjRenviDex.UnfoldedOrientationChanged
        If mobjRenviDex Is Nothing Then Return
        If mobjRenviDex.UnfoldedView Is Nothing Then Return
        If mobjRenviDex.UnfoldedView.ViewOrientation = PT.Media.UnfoldedView.Orientation.Horizontal Then
            spltViews.Orientation = System.Windows.Forms.Orientation.Horizontal
        Else
            spltViews.Orientation = System.Windows.Forms.Orientation.Vertical
        End If
    End Sub

    ''' <summary>
    ''' This is a private interface implementation: it can be reached only through IRenviDex and
    ''' is hidden from COM.
    ''' </summary>
    <ComVisible(False)> _
    Private Property DisplayHandle() As IntPtr Implements IRenviDex.DisplayHandle
        Get
            Return mobjRenviDex.DisplayHandle
        End Get
        Set(ByVal value As IntPtr)
            mobjRenviDex.DisplayHandle = value
        End Set
    End Property
    <ComVisible(False)> _
    Private Property DisplayHwnd() As Integer Implements IRenviDex.DisplayHwnd
        Get
            ' Handle as an Integer. The setter wraps the Integer back into an IntPtr.
            Return mobjRenviDex.DisplayHandle.ToInt32
        End Get
        Set(ByVal value As Integer)
            mobjRenviDex.DisplayHandle = New IntPtr(value)
        End Set
    End Property
    <ComVisible(False)> _
    Private Property UnfoldedDisplayHandle() As IntPtr Implements IRenviDex.UnfoldedDisplayHandle
        Get
            Return mobjRenviDex.UnfoldedDisplayHandle
        End Get
        Set(ByVal value As IntPtr)
            mobjRenviDex.UnfoldedDisplayHandle = value
        End Set
    End Property
    <ComVisible(False)> _
    Private Property UnfoldedDisplayHwnd() As Integer Implements IRenviDex.UnfoldedDisplayHwnd
        Get
            ' Same Integer conversion as DisplayHwnd, applied to the unfolded target.
            Return mobjRenviDex.UnfoldedDisplayHandle.ToInt32
        End Get
        Set(ByVal value As Integer)
            mobjRenviDex.UnfoldedDisplayHandle = New IntPtr(value)
        End Set
    End Property

#End Region

#Region "IPTPlayback Members"

    Public Property Balance() As Integer
        Get
            Return mobjPTPlayback.Balance
        End Get
        Set(ByVal value As Integer)
            mobjPTPlayback.Balance = value
        End Set
    End Property
    ''' <summary>
    ''' Members in this region forward to the current PTPlayback instance, which UnloadPipe
    ''' replaces.
    ''' </summary>
    Public Property CurrentFrame() As Long Implements IPTPlayback.CurrentFrame
        Get
            Return mobjPTPlayback.CurrentFrame
        End Get
        Set(ByVal value As Long)
            mobjPTPlayback.CurrentFrame = value
            ' While the pipe view is shown, the pipe location follows the new frame.
            If IsPanomorphShowing Then NavigateToLocation()
        End Set
    End Property
    Public Property CurrentFrameInteger() As Integer
        Get
            Return mobjPTPlayback.CurrentFrameInteger
        End Get
        Set(ByVal value As Integer)
            ' The Integer form syncs the pipe location in the same way as CurrentFrame.
            mobjPTPlayback.CurrentFrameInteger = value
            If IsPanomorphShowing Then NavigateToLocation()
        End Set
    End Property
    Public ReadOnly Property FiltersUsed() As String()
        Get
            Return mobjPTPlayback.FiltersUsed
        End Get
    End Property
    Public ReadOnly Property IsPanormorphMedia() As Boolean
        Get
            Return mobjPTPlayback.IsPanormorphMedia
        End Get
    End Property
    Public ReadOnly Property LastFrameNumber() As Long Implements IPTPlayback.LastFrameNumber
        Get
            Return mobjPTPlayback.LastFrameNumber
        End Get
    End Property
    Public ReadOnly Property LastFrameNumberInteger() As Integer
        Get
            Return mobjPTPlayback.LastFrameNumberInteger
        End Get
    End Property
    Public Property MediaFilePath() As String
        Get
            Return mobjPTPlayback.MediaFilePath
        End Get
        Set(ByVal value As String)
            mobjPTPlayback.MediaFilePath = value
        End Set
    End Property
    Public Property Mute() As Boolean
        Get
            Return mobjPTPlayback.Mute
        End Get
        Set(ByVal value As Boolean)
            mobjPTPlayback.Mute = value
        End Set
    End Property
    Public ReadOnly Property Overlay() As PTOverlay
        Get
            Return mobjPTPlayback.Overlay
        End Get
    End Property
    ''' <summary>
    ''' Private, so it can be reached only through IPTPlayback. The constructor and UnloadPipe set
    ''' it to True on each new player.
    ''' </summary>
    Private Property PanomorphVideo() As Boolean Implements IPTPlayback.PanomorphVideo
        Get
            Return mobjPTPlayback.PanomorphVideo
        End Get
        Set(ByVal value As Boolean)
            mobjPTPlayback.PanomorphVideo = value
        End Set
    End Property
    Public Property PlaybackRate() As Single
        Get
            Return mobjPTPlayback.PlaybackRate
        End Get
        Set(ByVal value As Single)
            mobjPTPlayback.PlaybackRate = value
        End Set
    End Property
    Public ReadOnly Property PlaybackState() As IPTPlayback.State
        Get
            Return mobjPTPlayback.PlaybackState
        End Get
    End Property
    Public ReadOnly Property Playing() As Boolean
        Get
            Return mobjPTPlayback.Playing
        End Get
    End Property
    Public ReadOnly Property Rendering() As PTRendering
        Get
            Return mobjPTPlayback.Rendering
        End Get
    End Property
    Public Property UseOverlayFilter() As Boolean
        Get
            Return mobjPTPlayback.UseOverlayFilter
        End Get
        Set(ByVal value As Boolean)
            mobjPTPlayback.UseOverlayFilter = value
        End Set
    End Property
    Public Property UseSampleGrabber() As Boolean
        Get
            Return mobjPTPlayback.UseSampleGrabber
        End Get
        Set(ByVal value As Boolean)
            mobjPTPlayback.UseSampleGrabber = value
        End Set
    End Property
    Public Property Volume() As Integer
        Get
            Return mobjPTPlayback.Volume
        End Get
        Set(ByVal value As Integer)
            mobjPTPlayback.Volume = value
        End Set
    End Property

    ''' <summary>
    ''' The in-memory overload is hidden from COM. The file-writing overload below is the one COM
    ''' hosts use.
    ''' </summary>
    <ComVisible(False)> _
    Public Function MakeSnapshot(Optional ByVal WithOverlay As Boolean = False) As System.Drawing.Bitmap Implements IPTPlayback.MakeSnapshot
        Return mobjPTPlayback.MakeSnapshot(WithOverlay)
    End Function
    Public Function MakeSnapshot(ByVal TargetPath As String, ByVal Type As IPTPlayback.ImageFormat, Optional ByVal Overwrite As Boolean = False, Optional ByVal WithOverlay As Boolean = False) As Boolean Implements IPTPlayback.MakeSnapshot
        Return mobjPTPlayback.MakeSnapshot(TargetPath, Type, Overwrite, WithOverlay)
    End Function
    ''' <summary>
    ''' Play and Pause act on the video player only. Pipe play is started and canceled through
    ''' PlayPipe and CancelPlay.
    ''' </summary>
    Public Function Pause() As Boolean Implements IPTPlayback.Pause
        Return mobjPTPlayback.Pause()
    End Function
    Public Function Play() As Boolean Implements IPTPlayback.Play
        Return mobjPTPlayback.Play()
    End Function
    ''' <summary>
    ''' The same call the playback mouse handlers make, available to the host for scripted pan, tilt
    ''' and zoom.
    ''' </summary>
    Public Sub PanomorphUpdatePTZ(ByVal panValue As Single, ByVal tiltValue As Single, ByVal zoomValue As Single, ByVal Relative As Boolean) Implements IPTPlayback.PanomorphUpdatePTZ
        mobjPTPlayback.PanomorphUpdatePTZ(panValue, tiltValue, zoomValue, Relative)
    End Sub
    Public Sub PanomorphUpdatePTZDefault() Implements IPTPlayback.PanomorphUpdatePTZDefault
        mobjPTPlayback.PanomorphUpdatePTZDefault()
    End Sub
    Public Sub ShowProperties() Implements IPTPlayback.ShowProperties
        mobjPTPlayback.ShowProperties()
    End Sub

#End Region

#Region "ComRegistration"

    ' The following Sub's are automatically called when the assembly is registered for COM
    '  interop using regasm help.  They should register that this control is Programmable,
    '  Insertable, Activex Control.
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <ComRegisterFunction()> _
    Private Shared Sub Register(ByVal t As Type)
        ' Receives the registered type from the COM registration tooling and hands it to
        ' ComRegistration. Unregister mirrors it.
        ComRegistration.RegisterControl(t)
    End Sub

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <ComUnregisterFunction()> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub

#End Region

End Class
End Namespace
