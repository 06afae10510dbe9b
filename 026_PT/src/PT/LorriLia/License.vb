' Runs a modal license-registration dialog. The dialog shows an agreement text and collects a
' 16-digit hex activation code in four 4-character boxes, which stay disabled until the agree box
' is checked. The caller reads ActivationCode and UnlockType after the form hides itself with OK
' or Cancel. Load, Resize and the first Activated pass set up the layout and the control states.
' Picking a different product in the radio group saves the choice, writes a launch-mode file and
' restarts the process.
Option Strict Off
Option Explicit On
Imports System.IO

Namespace PT.LorriLia
''' <summary>
''' A hidden form, not a closed one, keeps ActivationCode and UnlockType readable by the code that
''' showed it after the dialog returns.
''' </summary>
Friend Class License
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set to "REGISTER" only by cmdOK_Click and otherwise left as assigned through the UnlockType
    ''' property.
    ''' </summary>
    Private mstrUnlockType As String = ""
    ''' <summary>
    ''' Holds the code in the form "XXXX-XXXX-XXXX-XXXX" after OK, and is emptied on Cancel so
    ''' callers cannot read a stale code.
    ''' </summary>
    Private mstrActivationCode As String = ""
    ''' <summary>
    ''' Set to True by a paste shortcut in KeyDown and reset in KeyUp, so the KeyPress that the same
    ''' keystroke raises rejects its control character without beeping.
    ''' </summary>
    Private mbolPasting As Boolean = False

    ''' <summary>
    ''' Must be set before the form is shown, because Resize and ControlsEnable read it to decide
    ''' whether the product radio buttons are enabled.
    ''' </summary>
    Public Property EnableChangeProduct As Boolean

    Public Property ActivationCode() As String
        Get
            Return mstrActivationCode
        End Get
        Set(ByVal value As String)
            mstrActivationCode = value
        End Set
    End Property
    Public Property UnlockType() As String
        Get
            Return mstrUnlockType
        End Get
        Set(ByVal value As String)
            mstrUnlockType = value
        End Set
    End Property
    ''' <summary>
    ''' Unchecking also empties every entry box, and each TextChanged then disables cmdOK, so a code
    ''' cannot survive withdrawing agreement.
    ''' </summary>
    Private Sub chkAgree_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAgree.CheckedChanged
        Try
            If chkAgree.CheckState = System.Windows.Forms.CheckState.Checked Then
                With txtActivation
                    .BackColor = System.Drawing.SystemColors.Window
                    .Enabled = True
                End With
                With txtNewActivation0
                    .BackColor = System.Drawing.SystemColors.Window
                    .Enabled = True
                End With
                With txtNewActivation1
                    .BackColor = System.Drawing.SystemColors.Window
                    .Enabled = True
                End With
                With txtNewActivation2
                    .BackColor = System.Drawing.SystemColors.Window
                    .Enabled = True
                End With
                With txtNewActivation3
                    .BackColor = System.Drawing.SystemColors.Window
                    .Enabled = True
                End With
                ' Focus goes to whichever entry style optLicense_CheckedChanged made visible; the
                ' single box is tried first.
                If txtActivation.Visible Then
                    txtActivation.Focus()
                ElseIf txtNewActivation0.Visible Then
                    txtNewActivation0.Focus()
                End If
            Else
                With txtActivation
                    .BackColor = System.Drawing.SystemColors.Control
                    .Enabled = False
                End With
                With txtNewActivation0
                    .BackColor = System.Drawing.SystemColors.Control
                    .Enabled = False
                End With
                With txtNewActivation1
                    .BackColor = System.Drawing.SystemColors.Control
                    .Enabled = False
                End With
                With txtNewActivation2
                    .BackColor = System.Drawing.SystemColors.Control
                    .Enabled = False
                End With
                With txtNewActivation3
                    .BackColor = System.Drawing.SystemColors.Control
                    .Enabled = False
                End With
                txtActivation.Text = ""
                txtNewActivation0.Text = ""
                txtNewActivation1.Text = ""
                txtNewActivation2.Text = ""
                txtNewActivation3.Text = ""
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns Cancel with an empty ActivationCode and leaves UnlockType unchanged.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            mstrActivationCode = ""
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            mstrUnlockType = "REGISTER"
            ' Joins the four boxes with dashes; for example "AB12", "CD34", "EF56", "7890" give
            ' "AB12-CD34-EF56-7890".
            mstrActivationCode = txtNewActivation0.Text & "-" & txtNewActivation1.Text & "-" & txtNewActivation2.Text & "-" & txtNewActivation3.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A Static local lasts as long as this form instance, so the setup below runs on the first
    ''' activation only, not each time the window regains focus.
    ''' </summary>
    Private Sub frmLicense_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        Static bFormLoadedAlready As Boolean
        Try
            If Not bFormLoadedAlready Then
                bFormLoadedAlready = True
                ControlsEnable()
                ' Turning TopMost on and then off brings the dialog to the front without leaving
                ' it pinned above other windows.
                Me.TopMost = True
                Me.TopMost = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub frmLicense_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim k As Integer
        Dim tbNewField As System.Windows.Forms.TextBox
        Try
            ' Under Mono the form's auto-scaling sizes the form (running Resize) before it scales the
            ' children, so the layout is run again on the scaled form.
            frmLicense_Resize(Me, EventArgs.Empty)
            Me.Text = My.Application.Info.Title & " - Register License"
            lblInvalidCode.Text = "Invalid " & My.Application.Info.Title & " Activation Code"

            lblCompany.AutoSize = True
            lblCompany.Font = New Drawing.Font("Franklin Gothic Medium", 14)
            ' AutoSize is set first so Width reflects the new font, and the label can then be
            ' centred inside fraInfo.
            lblCompany.Left = (fraInfo.Width - lblCompany.Width) / 2


            txtLicenseAgreement.Text = LAgreement()
            With txtActivation

                .BackColor = System.Drawing.SystemColors.Control
                .Enabled = False

            End With

            ' The Select maps the loop index to the matching box so that one With block styles all
            ' four.
            For k = 0 To 3
                Select Case k
                    Case 0
                        tbNewField = txtNewActivation0
                    Case 1
                        tbNewField = txtNewActivation1
                    Case 2
                        tbNewField = txtNewActivation2
                    Case 3
                        tbNewField = txtNewActivation3
                End Select
                With tbNewField
                    .BackColor = System.Drawing.SystemColors.Control
                    .Enabled = False
                    ' Height 26 matches txtActivation, which keeps the dash labels that Resize
                    ' places consistent with the boxes.
                    .Height = 26
                    .TextAlign = HorizontalAlignment.Center
                    .MaxLength = 0
                    .MaxLength = 4
                    .Font = New Font("Consolas", 12)
                End With
                tbNewField = Nothing
            Next
            ' Starts unchecked so that the entry boxes stay disabled until the user agrees.
            chkAgree.Checked = False
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lays out every control in fixed pixel offsets, with an 8-pixel margin between blocks,
    ''' stacking each frame below the one before it.
    ''' </summary>
    Private Sub frmLicense_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

        ' On Error Resume Next skips a failed placement and continues, so one bad control does not
        ' stop the rest of the layout.
        On Error Resume Next

        With fraInfo
            .Top = 0
            ' The frame fills the client width minus an 8-pixel margin on each side.
            .Width = Me.ClientRectangle.Width - 16
            .Height = 117
            .Left = 8
        End With
        With lblInstructions
            .Top = 12
            .Left = 8
            .Width = fraInfo.Width - (2 * 8)
            .Height = 39
        End With

        With lblCompany
            .Height = 25
            .Top = lblInstructions.Top + lblInstructions.Height + 1
        End With
        With lblPhone
            .Left = 144
            .Top = 76
            .Width = 129
            .Height = 13
        End With
        With lblFax
            .Left = lblPhone.Left
            .Top = 92
            .Width = 129
            .Height = 13
        End With
        With lblEmail
            .Left = 324
            .Top = lblPhone.Top
            .Height = 17
            .Width = 173
        End With
        With lblWeb
            .Left = lblEmail.Left
            .Top = lblFax.Top
            .Width = 163
            .Height = 17
        End With

        With fraLicenseAgreement
            .Top = fraInfo.Top + fraInfo.Height + 8
            .Width = Me.ClientRectangle.Width - 16
            .Left = 8
        End With

        With fraRegister
            .Visible = True
            .Top = fraLicenseAgreement.Top + fraLicenseAgreement.Height + 8
            .Width = 290
            .Height = 50
            ' Centres the product frame; for a client width of 500 the left edge is (500 - 290) /
            ' 2 = 105.
            .Left = (Me.ClientRectangle.Width - .Width) / 2
            .Text = "Product"
        End With
        With picRegister
            .Top = 15
            .Left = 5
            .Width = 280
            .Height = 30
        End With
        With optLicense0
            .Text = "MIRAVEL"
            .Top = 0
            .Width = 73
            .Height = 25
            .Left = 8
            ' A product can be changed only when the caller allows it and a ".config" file sits
            ' next to the executable; the same test is repeated for all three options and in
            ' ControlsEnable.
            .Enabled = EnableChangeProduct AndAlso File.Exists(System.Windows.Forms.Application.ExecutablePath & ".config")
        End With
        With optLicense1
            .Text = "Aries"
            .Top = optLicense0.Top
            .Width = 69
            .Height = 25
            .Left = 96

            .Enabled = EnableChangeProduct AndAlso File.Exists(System.Windows.Forms.Application.ExecutablePath & ".config")
        End With

        With optLicense2
            .Text = "DigiSewer"
            .Top = optLicense0.Top
            .Width = 80
            .Height = 25
            .Left = 180
            .Enabled = EnableChangeProduct AndAlso File.Exists(System.Windows.Forms.Application.ExecutablePath & ".config")
        End With
        ' Checking the option that matches the saved product raises optLicense_CheckedChanged, but
        ' ReBooting stays False because the setting already matches, so layout never triggers a
        ' restart.
        If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
            optLicense0.Checked = True
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
            optLicense2.Checked = True
        Else
            optLicense1.Checked = True
        End If


        With fraSerial
            .Left = 8
            .Top = fraRegister.Top + fraRegister.Height + 8
            .Height = 57
            .Width = Me.ClientRectangle.Width - 16
        End With
        With fraActivation
            .Left = 8
            .Top = fraSerial.Top + fraSerial.Height + 8
            .Width = fraSerial.Width
            .Height = 57
        End With
        With txtActivation
            .Left = 8
            .Top = 22
            .Width = fraActivation.Width - 16
            .Height = 26
        End With
        txtNewActivation0.Top = txtActivation.Top
        txtNewActivation1.Top = txtActivation.Top
        txtNewActivation2.Top = txtActivation.Top
        txtNewActivation3.Top = txtActivation.Top

        ' Each dash sits 1 pixel right of its box and is centred on the box height, lowered by 2
        ' pixels.
        lblDash0.Left = txtNewActivation0.Left + txtNewActivation0.Width + 1
        lblDash0.Top = txtNewActivation0.Top + txtNewActivation0.Height / 2 - lblDash0.Height / 2 + 2
        lblDash1.Left = txtNewActivation1.Left + txtNewActivation1.Width + 1
        lblDash1.Top = lblDash0.Top
        lblDash2.Left = txtNewActivation2.Left + txtNewActivation2.Width + 1
        lblDash2.Top = lblDash0.Top

        With cmdCancel
            .Width = 81
            .Height = 25
            .Left = Me.ClientRectangle.Width - 8 - .Width
            .Top = fraActivation.Top + fraActivation.Height + 8
        End With
        With cmdOK
            .Top = cmdCancel.Top
            .Width = 81
            .Height = 25
            .Left = cmdCancel.Left - 8 - .Width
            ' Every resize disables OK; it becomes enabled again only when a TextChanged handler
            ' finds complete input.
            .Enabled = False
        End With
        ' Adds 61 pixels below the buttons to allow for the window border and the status strip.
        ' When this changes Height, Resize runs once more and computes the same value, so it stops
        ' there.
        Me.Height = cmdOK.Top + cmdOK.Height + 61
    End Sub
    ''' <summary>
    ''' CheckedChanged fires for both the option being cleared and the option being set; only the
    ''' newly checked sender gets past the first If.
    ''' </summary>
    Private Sub optLicense_CheckedChanged(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles optLicense0.CheckedChanged, optLicense1.CheckedChanged, optLicense2.CheckedChanged
        Try
            ' Late-bound access to Checked works here only because Option Strict is Off.
            If sender.Checked Then
                txtActivation.Visible = False
                txtNewActivation0.Visible = True
                txtNewActivation1.Visible = True
                txtNewActivation2.Visible = True
                txtNewActivation3.Visible = True
                lblDash0.Visible = True
                lblDash1.Visible = True
                lblDash2.Visible = True
            Else
                Exit Sub
            End If

            Dim ReBooting As Boolean = False
            ' Select Case True takes the first Case whose comparison is True, which identifies
            ' which of the three buttons sent the event.
            Select Case True

                Case optLicense0.Equals(sender)
                    If My.Settings.LicensedProduct <> My.MySettings.Products.MIRAVEL Then
                        ReBooting = True
                    End If
                Case optLicense1.Equals(sender)
                    If My.Settings.LicensedProduct <> My.MySettings.Products.Aries Then
                        ReBooting = True
                    End If
                Case optLicense2.Equals(sender)
                    If My.Settings.LicensedProduct <> My.MySettings.Products.DigiSewer Then
                        ReBooting = True
                    End If
                Case Else
            End Select

            If ReBooting Then
                Dim choice As System.Windows.Forms.DialogResult = MessageBox.Show("In order to license properly, LorriLia Prisma must restart." & ControlChars.CrLf & ControlChars.CrLf & "OK to continue?", "Restart Required", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                ' Cancel re-checks the option for the saved product. That raises this handler
                ' again with a matching product, so the restart prompt does not repeat.
                If choice = DialogResult.Cancel Then
                    If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                        optLicense0.Checked = True
                    ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                        optLicense2.Checked = True
                    Else
                        optLicense1.Checked = True
                    End If
                    Exit Sub
                Else

                    'Save
                    Try
                        ' The launch-mode file sits in a PT folder under the shared
                        ' CommonApplicationData location, not in the user profile.
                        Dim cfg As String = Path.Combine(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "PT"), "PrismaLaunchMode.xml")
                        Try

                            If optLicense0.Equals(sender) Then
                                My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL
                            ElseIf optLicense1.Equals(sender) Then
                                My.Settings.LicensedProduct = My.MySettings.Products.Aries
                            ElseIf optLicense2.Equals(sender) Then
                                My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer
                            End If
                            ' The settings are saved before the file is written and before the
                            ' process is killed, because Kill skips any normal shutdown that might
                            ' otherwise persist them.
                            My.Settings.Save()
                            ' WriteAllText does not create missing folders, so the PT folder
                            ' is created first. CreateDirectory does nothing if the folder already
                            ' exists.
                            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(cfg))

                            ' The digit written follows the option index: optLicense0 writes "0",
                            ' optLicense2 writes "2", and anything else writes "1".
                            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                                File.WriteAllText(cfg, "0")
                            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                                File.WriteAllText(cfg, "2")
                            Else
                                File.WriteAllText(cfg, "1")
                            End If

                        Catch ex As Exception
                        End Try

                    Catch ex As Exception
                        ' The inner Try swallows failures while saving or writing, so this log
                        ' entry is reached only if building the path itself throws.
                        Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Error writing config " & Now.ToString() & vbCrLf, False)
                    End Try
                    'Start
                    System.Diagnostics.Process.Start(Application.ExecutablePath)
                    System.Diagnostics.Process.GetCurrentProcess.Kill()
                End If


            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub stbLicense_PanelClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _stbLicense_Panel1.Click
        ' Shows the status strip's first item, which txtSerialNumber_TextChanged fills with the
        ' spelled-out serial number.
        MessageBox.Show(stbLicense.Items(0).Text, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub txtNewActivation_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNewActivation0.TextChanged, txtNewActivation1.TextChanged, txtNewActivation2.TextChanged, txtNewActivation3.TextChanged
        Try
            ' OK is enabled only when all four boxes hold exactly 4 characters; KeyPress limits
            ' those characters to 0-9, A-F and backspace.
            cmdOK.Enabled = (txtNewActivation0.Text.Length = 4 And txtNewActivation1.Text.Length = 4 And txtNewActivation2.Text.Length = 4 And txtNewActivation3.Text.Length = 4)
            ' A box that reaches 4 characters sends Tab, which moves focus to the next control in
            ' tab order. During a paste, each of the four assignments raises this handler in turn.
            If TypeOf eventSender Is TextBox AndAlso DirectCast(eventSender, TextBox).Text.Length = 4 Then
                SendKeys.Send(vbTab)
                imgInvalidCode.Visible = False
                lblInvalidCode.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub txtActivation_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtActivation.TextChanged
        Try
            ' The single-box entry counts as complete at exactly 8 characters.
            cmdOK.Enabled = (txtActivation.Text.Length = 8)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub txtNewActivation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNewActivation0.Click, txtNewActivation1.Click, txtNewActivation2.Click, txtNewActivation3.Click
        txtActivation_Click(txtActivation, New EventArgs)
    End Sub
    Private Sub txtActivation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtActivation.Click
        Try
            If chkAgree.Checked = False Then
                MessageBox.Show("You must check the ""I agree"" check box to activate the product.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Catches Ctrl+V and Shift+Insert so that one paste can fill all four boxes at once.
    ''' </summary>
    Private Sub txtNewActivation_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtNewActivation0.KeyDown, txtNewActivation1.KeyDown, txtNewActivation2.KeyDown, txtNewActivation3.KeyDown
        Dim lKeyCode As Short
        Dim strPasteText As String
        Dim strValidText As String
        Dim i As Short
        Try
            lKeyCode = eventArgs.KeyCode
            strPasteText = ""
            strValidText = ""
            i = 0
            ' Handle CTRL+V, instead allow a regular paste from CLIPBOARD.
            If (lKeyCode = System.Windows.Forms.Keys.V And eventArgs.Control) = True Or (lKeyCode = System.Windows.Forms.Keys.Insert And eventArgs.Shift) = True Then
                lKeyCode = 0
                mbolPasting = True

                ' Only characters 0-9 and A-F, in either case, are kept and upper-cased. For
                ' example "ab12-CD34-ef56-7890" becomes "AB12CD34EF567890", which has exactly 16
                ' characters.
                strPasteText = My.Computer.Clipboard.GetText
                For i = 0 To strPasteText.Length - 1
                    If "ABCDEFabcdef0123456789".Contains(strPasteText.Substring(i, 1)) Then
                        strValidText = strValidText & strPasteText.Substring(i, 1).ToUpper
                    End If
                Next
                ' Any count other than 16 valid characters rejects the whole paste and leaves the
                ' boxes unchanged.
                If strValidText.Length = 16 Then
                    txtNewActivation0.Text = strValidText.Substring(0, 4)
                    txtNewActivation1.Text = strValidText.Substring(4, 4)
                    txtNewActivation2.Text = strValidText.Substring(8, 4)
                    txtNewActivation3.Text = strValidText.Substring(12, 4)
                    ' Focus moves to OK after the split, since the TextChanged handlers already
                    ' enabled it once all four boxes were full.
                    cmdOK.Focus()
                Else
                    MessageBox.Show("The clipboard does not contain a valid LorriLia Activation Code", "Invalid Code", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Upper-cases each typed character and allows only digits (48-57), A-F (65-70) and backspace
    ''' (8). For example 'b' becomes 'B' and is accepted, while 'g' becomes 'G' (71) and is
    ''' swallowed.
    ''' </summary>
    Private Sub txtNewActivation_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtNewActivation0.KeyPress, txtNewActivation1.KeyPress, txtNewActivation2.KeyPress, txtNewActivation3.KeyPress
        Dim KeyAscii As Short
        Try
            KeyAscii = Asc(eventArgs.KeyChar.ToString.ToUpper)
            If (KeyAscii < 48 Or KeyAscii > 57) And (KeyAscii < 65 Or KeyAscii > 70) And (KeyAscii <> 8) Then
                ' The beep is suppressed during a paste, so the paste keystroke's own control
                ' character is rejected without a sound.
                If mbolPasting = False Then
                    Beep()
                End If
                KeyAscii = 0
            End If
            ' Writing the character back is what turns lowercase input into uppercase in the box.
            eventArgs.KeyChar = Chr(KeyAscii)
            If KeyAscii = 0 Then
                eventArgs.Handled = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Does not filter characters but still upper-cases them, and Enter submits only when the box
    ''' holds exactly 8 characters.
    ''' </summary>
    Private Sub txtActivation_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtActivation.KeyPress
        Dim KeyAscii As Short
        Try
            KeyAscii = Asc(eventArgs.KeyChar.ToString.ToUpper)
            ' Keys.Return has the value 13, the same as the character code of Enter.
            If KeyAscii = System.Windows.Forms.Keys.Return And Me.txtActivation.Text.Length = 8 Then '13=ENTER KEY
                cmdOK_Click(cmdOK, New System.EventArgs)
            End If
            eventArgs.KeyChar = Chr(KeyAscii)
            If KeyAscii = 0 Then
                eventArgs.Handled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs once, from the first Activated event, to enable the frames and sync colours and product
    ''' options with the current control states.
    ''' </summary>
    Private Sub ControlsEnable()
        Try
            fraRegister.Enabled = True
            Me.cmdCancel.Enabled = True

            Me.fraActivation.Enabled = True

            ' DoEvents lets pending enable and paint messages run before the Enabled flags are
            ' read below.
            System.Windows.Forms.Application.DoEvents()

            ' Each box gets Window colour when enabled and Control colour when disabled, so its
            ' look matches its state as set by Load and chkAgree.
            If Not txtActivation.Enabled Then
                txtActivation.BackColor = System.Drawing.SystemColors.Control
            Else
                txtActivation.BackColor = System.Drawing.SystemColors.Window
            End If
            If Not txtNewActivation0.Enabled Then
                txtNewActivation0.BackColor = System.Drawing.SystemColors.Control
            Else
                txtNewActivation0.BackColor = System.Drawing.SystemColors.Window
            End If
            If Not txtNewActivation1.Enabled Then
                txtNewActivation1.BackColor = System.Drawing.SystemColors.Control
            Else
                txtNewActivation1.BackColor = System.Drawing.SystemColors.Window
            End If
            If Not txtNewActivation2.Enabled Then
                txtNewActivation2.BackColor = System.Drawing.SystemColors.Control
            Else
                txtNewActivation2.BackColor = System.Drawing.SystemColors.Window
            End If
            If Not txtNewActivation3.Enabled Then
                txtNewActivation3.BackColor = System.Drawing.SystemColors.Control
            Else
                txtNewActivation3.BackColor = System.Drawing.SystemColors.Window
            End If
            optLicense0.Enabled = EnableChangeProduct AndAlso File.Exists(System.Windows.Forms.Application.ExecutablePath & ".config")
            optLicense1.Enabled = EnableChangeProduct AndAlso File.Exists(System.Windows.Forms.Application.ExecutablePath & ".config")
            optLicense2.Enabled = EnableChangeProduct AndAlso File.Exists(System.Windows.Forms.Application.ExecutablePath & ".config")

            ' Clearing the boxes raises their TextChanged handlers, which leaves cmdOK disabled.
            txtActivation.Text = ""
            txtNewActivation0.Text = ""
            txtNewActivation1.Text = ""
            txtNewActivation2.Text = ""
            txtNewActivation3.Text = ""

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shows the same agreement reminder as txtActivation_Click whenever the agree box is
    ''' unchecked.
    ''' </summary>
    Private Sub txtSerial_Click()
        Try
            If chkAgree.Checked = False Then
                MessageBox.Show("You must check the ""I agree"" check box to activate the product.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The paste flag is cleared on key release, so normal typing beeps again on invalid keys.
    ''' </summary>
    Private Sub txtNewActivation_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtNewActivation0.KeyUp, txtNewActivation1.KeyUp, txtNewActivation2.KeyUp, txtNewActivation3.KeyUp
        Try
            mbolPasting = False
            imgInvalidCode.Visible = False
            lblInvalidCode.Visible = False
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the spelled-out serial number on every change. Letters of either case map to a
    ''' word, and any other character is copied as it is, each entry preceded by two spaces. For
    ''' example "a1" gives "  Alpha  1".
    ''' </summary>
    Private Sub txtSerialNumber_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSerialNumber.TextChanged
        Dim i As Integer
        Dim strpholet As String = ""
        i = 0
        For i = 0 To txtSerialNumber.Text.Length - 1
            ' Each upper-case code and its lower-case code (65 and 97, 66 and 98, and so on) share
            ' one Case, which makes the mapping case-insensitive.
            Select Case Asc(txtSerialNumber.Text.Substring(i, 1))
                Case 65, 97
                    strpholet = strpholet & "  Alpha"
                Case 66, 98
                    strpholet = strpholet & "  Bravo"
                Case 67, 99
                    strpholet = strpholet & "  Charlie"
                Case 68, 100
                    strpholet = strpholet & "  Delta"
                Case 69, 101
                    strpholet = strpholet & "  Echo"
                Case 70, 102
                    strpholet = strpholet & "  Foxtrot"
                Case 71, 103
                    strpholet = strpholet & "  Golf"
                Case 72, 104
                    strpholet = strpholet & "  Hotel"
                Case 73, 105
                    strpholet = strpholet & "  India"
                Case 74, 106
                    strpholet = strpholet & "  Juliet"
                Case 75, 107
                    strpholet = strpholet & "  Kilo"
                Case 76, 108
                    strpholet = strpholet & "  Lima"
                Case 77, 109
                    strpholet = strpholet & "  Mike"
                Case 78, 110
                    strpholet = strpholet & "  November"
                Case 79, 111
                    strpholet = strpholet & "  Oscar"
                Case 80, 112
                    strpholet = strpholet & "  Papa"
                Case 81, 113
                    strpholet = strpholet & "  Quebec"
                Case 82, 114
                    strpholet = strpholet & "  Romeo"
                Case 83, 115
                    strpholet = strpholet & "  Sierra"
                Case 84, 116
                    strpholet = strpholet & "  Tango"
                Case 85, 117
                    strpholet = strpholet & "  Uniform"
                Case 86, 118
                    strpholet = strpholet & "  Victor"
                Case 87, 119
                    strpholet = strpholet & "  Whiskey"
                Case 88, 120
                    strpholet = strpholet & "  X-ray"
                Case 89, 121
                    strpholet = strpholet & "  Yankee"
                Case 90, 122
                    strpholet = strpholet & "  Zulu"
                Case Else
                    strpholet = strpholet & "  " & txtSerialNumber.Text.Substring(i, 1)
            End Select
        Next
        ' The result goes to the status strip, where stbLicense_PanelClick can show it in full.
        stbLicense.Items(0).Text = strpholet
    End Sub
    ''' <summary>
    ''' Gives the same reminder as the other click handlers when the agree box is unchecked.
    ''' </summary>
    Private Sub txtSmart_Click()
        Try
            If chkAgree.Checked = False Then
                MessageBox.Show("You must check the ""I agree"" check box to activate the product.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the agreement text as a heading and eight numbered sections, with each section ended
    ''' by a blank line (two CRLF pairs).
    ''' </summary>
    Private Function LAgreement() As String
        Dim strLicenseAgreement As String = ""
        Try
            strLicenseAgreement = "END-USER LICENSE AGREEMENT" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            strLicenseAgreement = strLicenseAgreement & "1. Grant of License: Mirelia Technologies, LLC (""Mirelia"") hereby grants you (the person or entity who purchased this license) a limited, non-exclusive and non-transferable license to use the Licensed Technology.  Your right to use the Licensed Technology terminates immediately upon the violation of any provision of this Agreement.  This license may not be used to convert previously existing video tapes or files to the LorriLia® format.  If any provisions of this Agreement shall be held to be unenforceable, such holding shall not affect the enforceability of any other provisions hereof.  The Licensed Technology is the LorriLia computer program and associated audio-visual material, other documentation and related equipment. You may not rent, transfer or lease the Licensed Technology.  You may not reverse engineer, decompile or disassemble the Licensed Technology." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            strLicenseAgreement = strLicenseAgreement & "2. Number of Licensed Users: The Licensed Technology may not be used on a network or otherwise used simultaneously on more than one computer or processor unless you purchase additional licenses for each multiple simultaneous use." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            strLicenseAgreement = strLicenseAgreement & "3. Proprietary Rights: You agree to take all necessary steps to ensure that the provisions of this Agreement are not violated by you or any person under your control or in your service, and you shall not, nor shall you cause or permit any such person to disassemble, reverse compile or tamper with the Licensed Technology.  All copyright, patent, trade secret, trademark and other intellectual and proprietary rights in the Licensed Technology are and shall remain the valuable property of Mirelia." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            strLicenseAgreement = strLicenseAgreement & "4. Reproduction: You may not copy, allow anyone else to copy, or otherwise reproduce any part of the Licensed Technology without the prior written consent of Mirelia, except for backup purposes or to install the Licensed Technology on a single hard disk, Provided you keep the original only for backup or archival purposes.  You may not remove or omit any copyright, patent or other proprietary notices from the Licensed Technology.  Ownership of all copies is retained by Mirelia.  You may not copy the documentation accompanying the Licensed Technology.  All rights not expressly granted are reserved by Mirelia." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            ' This section continues in the next concatenation, which is why this line ends
            ' without a line break.
            strLicenseAgreement = strLicenseAgreement & "5. Limited Warranty and Disclaimer: Mirelia warrants the media on which the Licensed Technology is provided to be free from defects in material and workmanship for 90 days after delivery.  No sales personnel or representative of any party involved in the distribution of the Licensed Technology is authorized by Mirelia to make any warranties with respect to the Licensed Technology.  Defective media may be returned for replacement without charge during the 90-day warranty period unless the media have been damaged by accident or misuse.  Any implied warranties are limited to the duration of the express warranties stated in this Paragraph 5.  Due to the complex nature of the Licensed Technology, Mirelia does not warrant that the Licensed Technology is completely error-free, will operate without interruption or is compatible with all equipment or software configurations.  Mirelia's entire liability and your "
            strLicenseAgreement = strLicenseAgreement & "exclusive remedy shall be, at the option of Mirelia, either (a) return of the price paid or (b) repair or replacement of the Licensed Technology that does not meet the foregoing warranty, when returned to Mirelia.  Your proof of payment must accompany any warranty claim. Any replacement Licensed Technology is warranted as herein provided for a period of 90 days after delivery.  THE FOREGOING EXPRESS LIMITED WARRANTIES ARE IN LIEU OF, AND Mirelia SPECIFICALLY DISCLAIMS, ALL OTHER WARRANTIES, EXPRESS OR IMPLIED, INCLUDING, BUT NOT LIMITED TO, THE WARRANTIES OF MERCHANTABILITY AND FITNESS FOR A PARTICULAR PURPOSE." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            strLicenseAgreement = strLicenseAgreement & "6. Limitation of Liability: IN NO EVENT WILL MIRELIA OR ITS DISTRIBUTION LICENSEES BE LIABLE FOR INDIRECT, INCIDENTAL OR CONSEQUENTIAL DAMAGES, INCLUDING WITHOUT LIMITATION, LOSS OF INCOME, PROFITS, USE OR INFORMATION OR OTHER PECUNIARY LOSS; NOR SHALL THE TOTAL LIABILITY OF MIRELIA AND ITS DISTRIBUTION LICENSEES EXCEED THE AMOUNT PAID FOR THE LICENSED TECHNOLOGY.  These warranties give you specific legal rights and remedies; you may also have other rights and remedies which arise from operation of law and vary from state to state." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            strLicenseAgreement = strLicenseAgreement & "7. U.S. Government: The Licensed Technology and documentation are provided with Restricted Rights.  Use duplication or disclosure by the government is subject to restrictions set forth in subparagraph c(ii) of the rights in Technical data and Computer Software Clause at DFARS 252.227-7013 or FAR 52.227-19, as applicable.  Contractor/manufacture is Mirelia Technologies, LLC, 100 Example Street, PO Box 100, Anytown, Michigan 49000-0000." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            strLicenseAgreement = strLicenseAgreement & "8. General: THIS AGREEMENT SHALL BE GOVERNED BY THE LAWS OF THE STATE OF MICHIGAN."
            Return strLicenseAgreement
        Catch ex As Exception
            ' On an exception it returns the text built so far instead of throwing to the Load
            ' handler.
            Return strLicenseAgreement
        End Try
    End Function


End Class
End Namespace
