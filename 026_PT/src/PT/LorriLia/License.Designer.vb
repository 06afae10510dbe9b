Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class License
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents _stbLicense_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents stbLicense As System.Windows.Forms.StatusStrip
    Public WithEvents txtLicenseAgreement As System.Windows.Forms.TextBox
    Public WithEvents chkAgree As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents fraLicenseAgreement As System.Windows.Forms.GroupBox
    Public WithEvents txtNewActivation0 As System.Windows.Forms.TextBox
    Public WithEvents txtNewActivation3 As System.Windows.Forms.TextBox
    Public WithEvents txtNewActivation2 As System.Windows.Forms.TextBox
    Public WithEvents txtNewActivation1 As System.Windows.Forms.TextBox
    Public WithEvents txtActivation As System.Windows.Forms.TextBox
    Public WithEvents lblDash2 As System.Windows.Forms.Label
    Public WithEvents lblDash1 As System.Windows.Forms.Label
    Public WithEvents lblDash0 As System.Windows.Forms.Label
    Public WithEvents fraActivation As System.Windows.Forms.GroupBox
    Public WithEvents txtSerialNumber As System.Windows.Forms.TextBox
    Public WithEvents fraSerial As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents optLicense1 As System.Windows.Forms.RadioButton
    Public WithEvents optLicense0 As System.Windows.Forms.RadioButton
    Public WithEvents picRegister As System.Windows.Forms.Panel
    Public WithEvents fraRegister As System.Windows.Forms.GroupBox
    Public WithEvents lblInstructions As System.Windows.Forms.Label
    Public WithEvents lblPhone As System.Windows.Forms.Label
    Public WithEvents lblFax As System.Windows.Forms.Label
    Public WithEvents lblEmail As System.Windows.Forms.Label
    Public WithEvents lblWeb As System.Windows.Forms.Label
    Public WithEvents lblCompany As System.Windows.Forms.Label
    Public WithEvents fraInfo As System.Windows.Forms.GroupBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents imgInvalidCode As System.Windows.Forms.PictureBox
    Public WithEvents lblInvalidCode As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(License))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.stbLicense = New System.Windows.Forms.StatusStrip
        Me._stbLicense_Panel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.fraLicenseAgreement = New System.Windows.Forms.GroupBox
        Me.txtLicenseAgreement = New System.Windows.Forms.TextBox
        Me.chkAgree = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.fraActivation = New System.Windows.Forms.GroupBox
        Me.txtNewActivation0 = New System.Windows.Forms.TextBox
        Me.txtNewActivation3 = New System.Windows.Forms.TextBox
        Me.txtNewActivation2 = New System.Windows.Forms.TextBox
        Me.txtNewActivation1 = New System.Windows.Forms.TextBox
        Me.txtActivation = New System.Windows.Forms.TextBox
        Me.lblDash2 = New System.Windows.Forms.Label
        Me.lblDash1 = New System.Windows.Forms.Label
        Me.lblDash0 = New System.Windows.Forms.Label
        Me.fraSerial = New System.Windows.Forms.GroupBox
        Me.txtSerialNumber = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.fraRegister = New System.Windows.Forms.GroupBox
        Me.picRegister = New System.Windows.Forms.Panel
        Me.optLicense1 = New System.Windows.Forms.RadioButton
        Me.optLicense0 = New System.Windows.Forms.RadioButton
        Me.fraInfo = New System.Windows.Forms.GroupBox
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.lblPhone = New System.Windows.Forms.Label
        Me.lblFax = New System.Windows.Forms.Label
        Me.lblEmail = New System.Windows.Forms.Label
        Me.lblWeb = New System.Windows.Forms.Label
        Me.lblCompany = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.imgInvalidCode = New System.Windows.Forms.PictureBox
        Me.lblInvalidCode = New System.Windows.Forms.Label
        Me.optLicense2 = New System.Windows.Forms.RadioButton
        Me.stbLicense.SuspendLayout()
        Me.fraLicenseAgreement.SuspendLayout()
        Me.fraActivation.SuspendLayout()
        Me.fraSerial.SuspendLayout()
        Me.fraRegister.SuspendLayout()
        Me.picRegister.SuspendLayout()
        Me.fraInfo.SuspendLayout()
        CType(Me.imgInvalidCode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'stbLicense
        '
        Me.stbLicense.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stbLicense.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._stbLicense_Panel1})
        Me.stbLicense.Location = New System.Drawing.Point(0, 475)
        Me.stbLicense.Name = "stbLicense"
        Me.stbLicense.Size = New System.Drawing.Size(642, 22)
        Me.stbLicense.SizingGrip = False
        Me.stbLicense.TabIndex = 26
        '
        '_stbLicense_Panel1
        '
        Me._stbLicense_Panel1.AutoSize = False
        Me._stbLicense_Panel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me._stbLicense_Panel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me._stbLicense_Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me._stbLicense_Panel1.Name = "_stbLicense_Panel1"
        Me._stbLicense_Panel1.Size = New System.Drawing.Size(627, 22)
        Me._stbLicense_Panel1.Spring = True
        Me._stbLicense_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraLicenseAgreement
        '
        Me.fraLicenseAgreement.BackColor = System.Drawing.SystemColors.Control
        Me.fraLicenseAgreement.Controls.Add(Me.txtLicenseAgreement)
        Me.fraLicenseAgreement.Controls.Add(Me.chkAgree)
        Me.fraLicenseAgreement.Controls.Add(Me.Label1)
        Me.fraLicenseAgreement.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraLicenseAgreement.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraLicenseAgreement.Location = New System.Drawing.Point(8, 117)
        Me.fraLicenseAgreement.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.fraLicenseAgreement.Name = "fraLicenseAgreement"
        Me.fraLicenseAgreement.Padding = New System.Windows.Forms.Padding(0)
        Me.fraLicenseAgreement.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraLicenseAgreement.Size = New System.Drawing.Size(625, 186)
        Me.fraLicenseAgreement.TabIndex = 24
        Me.fraLicenseAgreement.TabStop = False
        Me.fraLicenseAgreement.Text = "License Agreement"
        '
        'txtLicenseAgreement
        '
        Me.txtLicenseAgreement.AcceptsReturn = True
        Me.txtLicenseAgreement.BackColor = System.Drawing.SystemColors.Window
        Me.txtLicenseAgreement.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLicenseAgreement.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicenseAgreement.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLicenseAgreement.Location = New System.Drawing.Point(8, 35)
        Me.txtLicenseAgreement.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtLicenseAgreement.MaxLength = 0
        Me.txtLicenseAgreement.Multiline = True
        Me.txtLicenseAgreement.Name = "txtLicenseAgreement"
        Me.txtLicenseAgreement.ReadOnly = True
        Me.txtLicenseAgreement.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLicenseAgreement.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLicenseAgreement.Size = New System.Drawing.Size(609, 125)
        Me.txtLicenseAgreement.TabIndex = 9
        '
        'chkAgree
        '
        Me.chkAgree.BackColor = System.Drawing.SystemColors.Control
        Me.chkAgree.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAgree.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAgree.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAgree.Location = New System.Drawing.Point(552, 164)
        Me.chkAgree.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkAgree.Name = "chkAgree"
        Me.chkAgree.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAgree.Size = New System.Drawing.Size(61, 20)
        Me.chkAgree.TabIndex = 0
        Me.chkAgree.Text = "&I agree"
        Me.chkAgree.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(609, 17)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "By activating the software, you agree to the terms of the license agreement displ" & _
            "ayed below."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'fraActivation
        '
        Me.fraActivation.BackColor = System.Drawing.SystemColors.Control
        Me.fraActivation.Controls.Add(Me.txtNewActivation0)
        Me.fraActivation.Controls.Add(Me.txtNewActivation3)
        Me.fraActivation.Controls.Add(Me.txtNewActivation2)
        Me.fraActivation.Controls.Add(Me.txtNewActivation1)
        Me.fraActivation.Controls.Add(Me.txtActivation)
        Me.fraActivation.Controls.Add(Me.lblDash2)
        Me.fraActivation.Controls.Add(Me.lblDash1)
        Me.fraActivation.Controls.Add(Me.lblDash0)
        Me.fraActivation.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraActivation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraActivation.Location = New System.Drawing.Point(8, 397)
        Me.fraActivation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.fraActivation.Name = "fraActivation"
        Me.fraActivation.Padding = New System.Windows.Forms.Padding(0)
        Me.fraActivation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraActivation.Size = New System.Drawing.Size(625, 47)
        Me.fraActivation.TabIndex = 14
        Me.fraActivation.TabStop = False
        Me.fraActivation.Text = "&Activation Code"
        '
        'txtNewActivation0
        '
        Me.txtNewActivation0.AcceptsReturn = True
        Me.txtNewActivation0.BackColor = System.Drawing.SystemColors.Window
        Me.txtNewActivation0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNewActivation0.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewActivation0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNewActivation0.Location = New System.Drawing.Point(8, 20)
        Me.txtNewActivation0.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtNewActivation0.MaxLength = 4
        Me.txtNewActivation0.Name = "txtNewActivation0"
        Me.txtNewActivation0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNewActivation0.Size = New System.Drawing.Size(141, 23)
        Me.txtNewActivation0.TabIndex = 3
        Me.txtNewActivation0.Visible = False
        '
        'txtNewActivation3
        '
        Me.txtNewActivation3.AcceptsReturn = True
        Me.txtNewActivation3.BackColor = System.Drawing.SystemColors.Window
        Me.txtNewActivation3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNewActivation3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewActivation3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNewActivation3.Location = New System.Drawing.Point(472, 17)
        Me.txtNewActivation3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtNewActivation3.MaxLength = 4
        Me.txtNewActivation3.Name = "txtNewActivation3"
        Me.txtNewActivation3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNewActivation3.Size = New System.Drawing.Size(145, 23)
        Me.txtNewActivation3.TabIndex = 6
        Me.txtNewActivation3.Visible = False
        '
        'txtNewActivation2
        '
        Me.txtNewActivation2.AcceptsReturn = True
        Me.txtNewActivation2.BackColor = System.Drawing.SystemColors.Window
        Me.txtNewActivation2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNewActivation2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewActivation2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNewActivation2.Location = New System.Drawing.Point(316, 17)
        Me.txtNewActivation2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtNewActivation2.MaxLength = 4
        Me.txtNewActivation2.Name = "txtNewActivation2"
        Me.txtNewActivation2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNewActivation2.Size = New System.Drawing.Size(145, 23)
        Me.txtNewActivation2.TabIndex = 5
        Me.txtNewActivation2.Visible = False
        '
        'txtNewActivation1
        '
        Me.txtNewActivation1.AcceptsReturn = True
        Me.txtNewActivation1.BackColor = System.Drawing.SystemColors.Window
        Me.txtNewActivation1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNewActivation1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewActivation1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNewActivation1.Location = New System.Drawing.Point(160, 17)
        Me.txtNewActivation1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtNewActivation1.MaxLength = 4
        Me.txtNewActivation1.Name = "txtNewActivation1"
        Me.txtNewActivation1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNewActivation1.Size = New System.Drawing.Size(145, 23)
        Me.txtNewActivation1.TabIndex = 4
        Me.txtNewActivation1.Visible = False
        '
        'txtActivation
        '
        Me.txtActivation.AcceptsReturn = True
        Me.txtActivation.BackColor = System.Drawing.SystemColors.Window
        Me.txtActivation.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtActivation.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtActivation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtActivation.Location = New System.Drawing.Point(8, 17)
        Me.txtActivation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtActivation.MaxLength = 8
        Me.txtActivation.Name = "txtActivation"
        Me.txtActivation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtActivation.Size = New System.Drawing.Size(73, 23)
        Me.txtActivation.TabIndex = 2
        '
        'lblDash2
        '
        Me.lblDash2.BackColor = System.Drawing.SystemColors.Control
        Me.lblDash2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDash2.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDash2.Location = New System.Drawing.Point(304, 20)
        Me.lblDash2.Name = "lblDash2"
        Me.lblDash2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDash2.Size = New System.Drawing.Size(13, 17)
        Me.lblDash2.TabIndex = 28
        Me.lblDash2.Text = " - "
        Me.lblDash2.Visible = False
        '
        'lblDash1
        '
        Me.lblDash1.BackColor = System.Drawing.SystemColors.Control
        Me.lblDash1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDash1.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDash1.Location = New System.Drawing.Point(148, 20)
        Me.lblDash1.Name = "lblDash1"
        Me.lblDash1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDash1.Size = New System.Drawing.Size(13, 17)
        Me.lblDash1.TabIndex = 23
        Me.lblDash1.Text = " - "
        Me.lblDash1.Visible = False
        '
        'lblDash0
        '
        Me.lblDash0.BackColor = System.Drawing.SystemColors.Control
        Me.lblDash0.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDash0.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDash0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDash0.Location = New System.Drawing.Point(460, 20)
        Me.lblDash0.Name = "lblDash0"
        Me.lblDash0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDash0.Size = New System.Drawing.Size(13, 17)
        Me.lblDash0.TabIndex = 22
        Me.lblDash0.Text = " - "
        Me.lblDash0.Visible = False
        '
        'fraSerial
        '
        Me.fraSerial.BackColor = System.Drawing.SystemColors.Control
        Me.fraSerial.Controls.Add(Me.txtSerialNumber)
        Me.fraSerial.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraSerial.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSerial.Location = New System.Drawing.Point(8, 345)
        Me.fraSerial.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.fraSerial.Name = "fraSerial"
        Me.fraSerial.Padding = New System.Windows.Forms.Padding(0)
        Me.fraSerial.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSerial.Size = New System.Drawing.Size(625, 47)
        Me.fraSerial.TabIndex = 13
        Me.fraSerial.TabStop = False
        Me.fraSerial.Text = "&Serial #"
        '
        'txtSerialNumber
        '
        Me.txtSerialNumber.AcceptsReturn = True
        Me.txtSerialNumber.BackColor = System.Drawing.SystemColors.Control
        Me.txtSerialNumber.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSerialNumber.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSerialNumber.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSerialNumber.Location = New System.Drawing.Point(8, 17)
        Me.txtSerialNumber.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtSerialNumber.MaxLength = 0
        Me.txtSerialNumber.Name = "txtSerialNumber"
        Me.txtSerialNumber.ReadOnly = True
        Me.txtSerialNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSerialNumber.Size = New System.Drawing.Size(609, 23)
        Me.txtSerialNumber.TabIndex = 1
        Me.txtSerialNumber.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(552, 452)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(81, 21)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'fraRegister
        '
        Me.fraRegister.BackColor = System.Drawing.SystemColors.Control
        Me.fraRegister.Controls.Add(Me.picRegister)
        Me.fraRegister.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraRegister.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraRegister.Location = New System.Drawing.Point(236, 307)
        Me.fraRegister.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.fraRegister.Name = "fraRegister"
        Me.fraRegister.Padding = New System.Windows.Forms.Padding(0)
        Me.fraRegister.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraRegister.Size = New System.Drawing.Size(185, 44)
        Me.fraRegister.TabIndex = 21
        Me.fraRegister.TabStop = False
        Me.fraRegister.Text = "License Action"
        '
        'picRegister
        '
        Me.picRegister.BackColor = System.Drawing.SystemColors.Control
        Me.picRegister.Controls.Add(Me.optLicense2)
        Me.picRegister.Controls.Add(Me.optLicense1)
        Me.picRegister.Controls.Add(Me.optLicense0)
        Me.picRegister.Cursor = System.Windows.Forms.Cursors.Default
        Me.picRegister.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picRegister.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picRegister.Location = New System.Drawing.Point(8, 20)
        Me.picRegister.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.picRegister.Name = "picRegister"
        Me.picRegister.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picRegister.Size = New System.Drawing.Size(165, 20)
        Me.picRegister.TabIndex = 10
        '
        'optLicense1
        '
        Me.optLicense1.BackColor = System.Drawing.SystemColors.Control
        Me.optLicense1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLicense1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLicense1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLicense1.Location = New System.Drawing.Point(96, 0)
        Me.optLicense1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.optLicense1.Name = "optLicense1"
        Me.optLicense1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLicense1.Size = New System.Drawing.Size(65, 11)
        Me.optLicense1.TabIndex = 12
        Me.optLicense1.TabStop = True
        Me.optLicense1.Text = "&Evaluate"
        Me.optLicense1.UseVisualStyleBackColor = False
        '
        'optLicense0
        '
        Me.optLicense0.BackColor = System.Drawing.SystemColors.Control
        Me.optLicense0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLicense0.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLicense0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLicense0.Location = New System.Drawing.Point(0, 0)
        Me.optLicense0.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.optLicense0.Name = "optLicense0"
        Me.optLicense0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLicense0.Size = New System.Drawing.Size(73, 11)
        Me.optLicense0.TabIndex = 11
        Me.optLicense0.TabStop = True
        Me.optLicense0.Text = "&Register"
        Me.optLicense0.UseVisualStyleBackColor = False
        '
        'fraInfo
        '
        Me.fraInfo.BackColor = System.Drawing.SystemColors.Control
        Me.fraInfo.Controls.Add(Me.lblInstructions)
        Me.fraInfo.Controls.Add(Me.lblPhone)
        Me.fraInfo.Controls.Add(Me.lblFax)
        Me.fraInfo.Controls.Add(Me.lblEmail)
        Me.fraInfo.Controls.Add(Me.lblWeb)
        Me.fraInfo.Controls.Add(Me.lblCompany)
        Me.fraInfo.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraInfo.Location = New System.Drawing.Point(8, 0)
        Me.fraInfo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.fraInfo.Name = "fraInfo"
        Me.fraInfo.Padding = New System.Windows.Forms.Padding(0)
        Me.fraInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraInfo.Size = New System.Drawing.Size(625, 113)
        Me.fraInfo.TabIndex = 15
        Me.fraInfo.TabStop = False
        '
        'lblInstructions
        '
        Me.lblInstructions.BackColor = System.Drawing.SystemColors.Control
        Me.lblInstructions.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInstructions.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstructions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInstructions.Location = New System.Drawing.Point(4, 9)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInstructions.Size = New System.Drawing.Size(609, 52)
        Me.lblInstructions.TabIndex = 27
        Me.lblInstructions.Text = resources.GetString("lblInstructions.Text")
        Me.lblInstructions.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblPhone
        '
        Me.lblPhone.BackColor = System.Drawing.SystemColors.Control
        Me.lblPhone.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPhone.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPhone.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPhone.Location = New System.Drawing.Point(144, 79)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPhone.Size = New System.Drawing.Size(129, 11)
        Me.lblPhone.TabIndex = 20
        Me.lblPhone.Text = "Phone:  555.010.0100"
        '
        'lblFax
        '
        Me.lblFax.BackColor = System.Drawing.SystemColors.Control
        Me.lblFax.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFax.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFax.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFax.Location = New System.Drawing.Point(144, 92)
        Me.lblFax.Name = "lblFax"
        Me.lblFax.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFax.Size = New System.Drawing.Size(129, 11)
        Me.lblFax.TabIndex = 19
        Me.lblFax.Text = "Fax:      555.010.0199"
        '
        'lblEmail
        '
        Me.lblEmail.BackColor = System.Drawing.SystemColors.Control
        Me.lblEmail.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEmail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEmail.Location = New System.Drawing.Point(324, 78)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEmail.Size = New System.Drawing.Size(193, 14)
        Me.lblEmail.TabIndex = 18
        Me.lblEmail.Text = "Email:         support@lorrilia.example"
        '
        'lblWeb
        '
        Me.lblWeb.BackColor = System.Drawing.SystemColors.Control
        Me.lblWeb.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWeb.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeb.Location = New System.Drawing.Point(324, 92)
        Me.lblWeb.Name = "lblWeb"
        Me.lblWeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWeb.Size = New System.Drawing.Size(189, 14)
        Me.lblWeb.TabIndex = 17
        Me.lblWeb.Text = "WWW URL:  www.lorrilia.example"
        '
        'lblCompany
        '
        Me.lblCompany.BackColor = System.Drawing.SystemColors.Control
        Me.lblCompany.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCompany.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompany.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCompany.Location = New System.Drawing.Point(192, 59)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCompany.Size = New System.Drawing.Size(217, 21)
        Me.lblCompany.TabIndex = 16
        Me.lblCompany.Text = "Mirelia Technologies"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Enabled = False
        Me.cmdOK.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(460, 452)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(81, 21)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'imgInvalidCode
        '
        Me.imgInvalidCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgInvalidCode.Image = CType(resources.GetObject("imgInvalidCode.Image"), System.Drawing.Image)
        Me.imgInvalidCode.Location = New System.Drawing.Point(8, 447)
        Me.imgInvalidCode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.imgInvalidCode.Name = "imgInvalidCode"
        Me.imgInvalidCode.Size = New System.Drawing.Size(32, 27)
        Me.imgInvalidCode.TabIndex = 27
        Me.imgInvalidCode.TabStop = False
        Me.imgInvalidCode.Visible = False
        '
        'lblInvalidCode
        '
        Me.lblInvalidCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblInvalidCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInvalidCode.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvalidCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInvalidCode.Location = New System.Drawing.Point(48, 453)
        Me.lblInvalidCode.Name = "lblInvalidCode"
        Me.lblInvalidCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInvalidCode.Size = New System.Drawing.Size(333, 21)
        Me.lblInvalidCode.TabIndex = 29
        Me.lblInvalidCode.Text = "Invalid Code"
        Me.lblInvalidCode.Visible = False
        '
        'optLicense2
        '
        Me.optLicense2.BackColor = System.Drawing.SystemColors.Control
        Me.optLicense2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLicense2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLicense2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLicense2.Location = New System.Drawing.Point(50, 5)
        Me.optLicense2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.optLicense2.Name = "optLicense2"
        Me.optLicense2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLicense2.Size = New System.Drawing.Size(65, 11)
        Me.optLicense2.TabIndex = 13
        Me.optLicense2.TabStop = True
        Me.optLicense2.Text = "DigiSewer"
        Me.optLicense2.UseVisualStyleBackColor = False
        '
        'License
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(642, 497)
        Me.ControlBox = False
        Me.Controls.Add(Me.stbLicense)
        Me.Controls.Add(Me.fraLicenseAgreement)
        Me.Controls.Add(Me.fraActivation)
        Me.Controls.Add(Me.fraSerial)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.fraRegister)
        Me.Controls.Add(Me.fraInfo)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.imgInvalidCode)
        Me.Controls.Add(Me.lblInvalidCode)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "License"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Register License"
        Me.stbLicense.ResumeLayout(False)
        Me.stbLicense.PerformLayout()
        Me.fraLicenseAgreement.ResumeLayout(False)
        Me.fraLicenseAgreement.PerformLayout()
        Me.fraActivation.ResumeLayout(False)
        Me.fraActivation.PerformLayout()
        Me.fraSerial.ResumeLayout(False)
        Me.fraSerial.PerformLayout()
        Me.fraRegister.ResumeLayout(False)
        Me.picRegister.ResumeLayout(False)
        Me.fraInfo.ResumeLayout(False)
        CType(Me.imgInvalidCode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents optLicense2 As System.Windows.Forms.RadioButton
#End Region 
End Class
End Namespace
