' Exposes a Windows Forms UserControl to COM hosts. Shared hooks register and unregister the type
' through ComRegistration. Visible, Enabled and the colours are re-exposed, with colours passed as
' OLE colour integers, and Click and DoubleClick are re-raised as parameterless events. The
' constructor fills every combo box, then routes mouse down/up from the tab control, each tab page
' and every label to shared handlers. WndProc turns certain window messages into Enter events or a
' dispose, and children added later are wired to ValidationHandler, which raises Leave, Validating
' and Validated only once focus has left the whole control.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Partial Public Class MACPHeader
    Inherits UserControl
#Region " Windows Form Designer generated code "

#End Region

#Region "Interop UserControl"

    ''' <summary>
    ''' Runs when the assembly is registered for COM and receives the type being registered; the
    ''' attribute pair also hides it from IntelliSense.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <ComRegisterFunction()> Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    ''' <summary>
    ''' Mirror of Register, run when the assembly is unregistered for COM.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <ComUnregisterFunction()> Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub

    ''' <summary>
    ''' Re-raises the base Click as this class's own Click event, which carries no sender or
    ''' EventArgs.
    ''' </summary>
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ''' <summary>
    ''' Shadows re-declares the inherited property on this class; get and set pass straight through
    ''' to the base value.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Converts in both directions between the base Color and an OLE colour integer, so callers
    ''' never handle System.Drawing.Color.
    ''' </summary>
    Public Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal newColor As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(newColor)
        End Set
    End Property

    Public Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal newColor As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(newColor)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing. The setter always clears the base image, and only a
    ''' non-null value shows the notice, so assigning an image never takes effect.
    ''' </summary>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Drawing.Image)
            If value IsNot Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Focus-loss handling is delegated entirely to the shared helper.
    ''' </summary>
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Hack to Force Windows Forms to create the Control at Design Time 
        'by invoking the methypes and properties of parent control
        SetComboBoxValues(cboMHUse)
        ' Each combo is filled only after InitializeComponent, because the combos must already
        ' exist.
        SetComboBoxValues(cboInspectionLevel)
        SetComboBoxValues(cboGPSAccuracy)
        SetComboBoxValues(cboAccessPointType)
        SetComboBoxValues(cboRunoffPotential)
        SetComboBoxValues(cboLocationCode)
        SetComboBoxValues(cboInspectionStatus)
        SetComboBoxValues(cboEvidenceSurcharge)
        SetComboBoxValues(cboBenchCoating)
        SetComboBoxValues(cboBenchMaterial)
        SetComboBoxValues(cboBenchPresent)
        SetComboBoxValues(cboAdjustmentRingMaterial)
        SetComboBoxValues(cboChannelExposure)
        SetComboBoxValues(cboChannelInstalled)
        SetComboBoxValues(cboChannelMaterial)
        SetComboBoxValues(cboChannelType)
        SetComboBoxValues(cboChimneyII)
        SetComboBoxValues(cboChimneyMaterial)
        SetComboBoxValues(cboChimneyMaterial2)
        SetComboBoxValues(cboConeMaterial)
        SetComboBoxValues(cboConeType)
        SetComboBoxValues(cboCoverFit)
        SetComboBoxValues(cboCoverMaterial)
        SetComboBoxValues(cboCoverShape)
        SetComboBoxValues(cboExteriorChimneyCoating)
        SetComboBoxValues(cboExteriorConeCoating)
        SetComboBoxValues(cboExteriorWallCoating)
        SetComboBoxValues(cboFrameMaterial)
        SetComboBoxValues(cboFrameSealInflow)
        SetComboBoxValues(cboHoleDiameter)
        SetComboBoxValues(cboInsertType)
        SetComboBoxValues(cboInteriorChimneyCoating)
        SetComboBoxValues(cboInteriorConeCoating)
        SetComboBoxValues(cboInteriorWallCoating)
        SetComboBoxValues(cboPrecleaning)
        SetComboBoxValues(cboPurpose)
        SetComboBoxValues(cboRingType)
        SetComboBoxValues(cboStepMaterial)
        SetComboBoxValues(cboWallMaterial)
        SetComboBoxValues(cboWeather)

        ' The Catch is empty, so a failure while wiring handlers is dropped and the constructor
        ' still reaches OnCreateControl with partial wiring.
        Try
            ' Handle Mouse Down and Up events for Tab control and tab pages.
            AddHandler tabHeader.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tabHeader.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpProjectInfo.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpProjectInfo.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpChimneyCone.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpChimneyCone.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpCover.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpCover.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpCustom.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpCustom.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpFrameRing.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpFrameRing.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpGeneralAsset.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpGeneralAsset.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpGeneralInspection.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpGeneralInspection.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpInsert.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpInsert.MouseUp, AddressOf MACPHeader_MouseUp
            AddHandler tbpWallBenchChannel.MouseDown, AddressOf MACPHeader_MouseDown
            AddHandler tbpWallBenchChannel.MouseUp, AddressOf MACPHeader_MouseUp
            ' Starts the recursive label walk at the control itself, covering labels on every tab
            ' page.
            AddLabelMouseEvents(Me)
        Catch ex As Exception

        End Try

        ' OnCreateControl is called directly, as the last step once all wiring is done.
        OnCreateControl()
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first: labels get the mouse handlers, and every other control
    ''' is searched for nested labels. An exception ends the walk at that level silently.
    ''' </summary>
    Private Sub AddLabelMouseEvents(ByVal objControl As Control)
        Dim objCurControl As Control = Nothing

        Try
            For Each objCurControl In objControl.Controls
                ' The exact type is compared, so a control derived from Label gets no handlers and
                ' is recursed into instead.
                If objCurControl.GetType.Equals(GetType(Label)) Then
                    ' Handle Mouse Down and Up events for labels.
                    AddHandler objCurControl.MouseDown, AddressOf MACPHeader_MouseDown
                    AddHandler objCurControl.MouseUp, AddressOf MACPHeader_MouseUp
                Else
                    AddLabelMouseEvents(objCurControl)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inspects three messages before handing every message, unchanged, to the base WndProc.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(), _
     System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'WM_SETFOCUS = 0x0007,
        'WM_KILLFOCUS = 0x0008

        If m.Msg = 7 Then
            OnEnter(New EventArgs)
        ElseIf m.Msg = &H210 Then
            ' Only when wParam is &H201 or &H204 is Enter considered.
            If m.WParam.ToInt32 = &H201 OrElse m.WParam.ToInt32() = &H204 Then
                ' The Then branch is empty: Enter is raised only when focus is not already inside
                ' the control, so a click within it does not raise Enter again.
                If Me.ContainsFocus Then
                Else
                    OnEnter(New EventArgs)
                End If
            End If
        ElseIf m.Msg = 2 Then
            ' The guard keeps Dispose from running a second time if message 2 arrives during or
            ' after disposal.
            If Not Me.IsDisposed AndAlso Not Me.Disposing Then
                Dispose()
            End If
        End If
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Ensure any native controls contained in this control raise the correct events
    ''' </summary>
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded

        ' Every child added later is wired through the helper so that it calls ValidationHandler.
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)

    End Sub

    ''' <summary>
    ''' Ensure Validating and Validated is fired for contained controls
    ''' </summary>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If we still contain the focus, don't raise validating events
        If Me.ContainsFocus Then Exit Sub

        ' Raise the Leave event if we have lost focus to another control on this usercontrol
        OnLeave(e)

        ' With CausesValidation False, only Leave is raised. Otherwise Validating runs first, and
        ' its Cancel result decides between refocusing and Validated.
        If Me.CausesValidation Then
            Dim ve As New CancelEventArgs
            OnValidating(ve)

            ' Example: if a Validating handler sets Cancel while a child is active, focus returns
            ' to that child and Validated is skipped. If Cancel is set but ActiveControl is
            ' Nothing, Validated is raised anyway.
            If ve.Cancel AndAlso Not Me.ActiveControl Is Nothing Then
                ' Validation failed, give the control focus back to shift back
                Me.ActiveControl.Focus()
            Else
                ' Raise the Validated event
                OnValidated(e)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Public events typed by the VB-style key delegates; Shadows hides any inherited member of the
    ''' same name.
    ''' </summary>
    Public Shadows Event KeyPressVB As KeyPressVBEventHandler
    Public Shadows Event KeyDownVB As KeyDownVBEventHandler
End Class
