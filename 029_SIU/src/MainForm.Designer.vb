<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stsProgress = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FunctionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunCompensationWizardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateFirmwareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblOverlayStatus = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnRetestOverlay = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkLateral = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnSetCompensation = New System.Windows.Forms.Button()
        Me.txtComp = New NumericTextBox()
        Me.btnCompensation = New System.Windows.Forms.Button()
        Me.lblCmpOn = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnProgram = New System.Windows.Forms.Button()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblCurrentDate = New System.Windows.Forms.Label()
        Me.cboDateFormat = New System.Windows.Forms.ComboBox()
        Me.lblTimeFormat = New System.Windows.Forms.Label()
        Me.cboTimeFormat = New System.Windows.Forms.ComboBox()
        Me.lblDateFormat = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnZeroPressure = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.stsProgress})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 203)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(578, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 18
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(55, 17)
        Me.ToolStripStatusLabel1.Text = "Progress:"
        '
        'stsProgress
        '
        Me.stsProgress.Name = "stsProgress"
        Me.stsProgress.Size = New System.Drawing.Size(0, 17)
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FunctionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(578, 24)
        Me.MenuStrip1.TabIndex = 21
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FunctionsToolStripMenuItem
        '
        Me.FunctionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RunCompensationWizardToolStripMenuItem, Me.UpdateFirmwareToolStripMenuItem})
        Me.FunctionsToolStripMenuItem.Name = "FunctionsToolStripMenuItem"
        Me.FunctionsToolStripMenuItem.Size = New System.Drawing.Size(71, 20)
        Me.FunctionsToolStripMenuItem.Text = "&Functions"
        '
        'RunCompensationWizardToolStripMenuItem
        '
        Me.RunCompensationWizardToolStripMenuItem.Enabled = False
        Me.RunCompensationWizardToolStripMenuItem.Name = "RunCompensationWizardToolStripMenuItem"
        Me.RunCompensationWizardToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.RunCompensationWizardToolStripMenuItem.Text = "&Run Compensation Wizard"
        '
        'UpdateFirmwareToolStripMenuItem
        '
        Me.UpdateFirmwareToolStripMenuItem.Name = "UpdateFirmwareToolStripMenuItem"
        Me.UpdateFirmwareToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.UpdateFirmwareToolStripMenuItem.Text = "Update Firmware"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel1)
        Me.Panel3.Controls.Add(Me.Panel2)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 24)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(578, 179)
        Me.Panel3.TabIndex = 22
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lblOverlayStatus)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btnRetestOverlay)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(365, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(213, 179)
        Me.Panel1.TabIndex = 22
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(92, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Label5"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(82, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Overlay Status: "
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Overlay Type:  "
        '
        'lblOverlayStatus
        '
        Me.lblOverlayStatus.AutoSize = True
        Me.lblOverlayStatus.Location = New System.Drawing.Point(92, 22)
        Me.lblOverlayStatus.Name = "lblOverlayStatus"
        Me.lblOverlayStatus.Size = New System.Drawing.Size(25, 13)
        Me.lblOverlayStatus.TabIndex = 8
        Me.lblOverlayStatus.Text = "adb"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Overlay Status: "
        '
        'btnRetestOverlay
        '
        Me.btnRetestOverlay.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnRetestOverlay.Location = New System.Drawing.Point(0, 156)
        Me.btnRetestOverlay.Name = "btnRetestOverlay"
        Me.btnRetestOverlay.Size = New System.Drawing.Size(213, 23)
        Me.btnRetestOverlay.TabIndex = 5
        Me.btnRetestOverlay.Text = "Test For Overlay"
        Me.btnRetestOverlay.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(365, 179)
        Me.Panel2.TabIndex = 21
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(365, 179)
        Me.TabControl1.TabIndex = 18
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(357, 153)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Compensation"
        Me.TabPage2.ToolTipText = "Configure the encoder compensation/calibration."
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkLateral)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.btnSetCompensation)
        Me.GroupBox1.Controls.Add(Me.txtComp)
        Me.GroupBox1.Controls.Add(Me.btnCompensation)
        Me.GroupBox1.Controls.Add(Me.lblCmpOn)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(351, 147)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Compensation"
        '
        'chkLateral
        '
        Me.chkLateral.AutoSize = True
        Me.chkLateral.Location = New System.Drawing.Point(158, 18)
        Me.chkLateral.Name = "chkLateral"
        Me.chkLateral.Size = New System.Drawing.Size(58, 17)
        Me.chkLateral.TabIndex = 20
        Me.chkLateral.Text = "Lateral"
        Me.chkLateral.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(275, 43)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 18
        Me.Button1.Text = "Set"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'btnSetCompensation
        '
        Me.btnSetCompensation.Enabled = False
        Me.btnSetCompensation.Location = New System.Drawing.Point(6, 64)
        Me.btnSetCompensation.Name = "btnSetCompensation"
        Me.btnSetCompensation.Size = New System.Drawing.Size(146, 23)
        Me.btnSetCompensation.TabIndex = 17
        Me.btnSetCompensation.Text = "Run Compensation Wizard"
        Me.btnSetCompensation.UseVisualStyleBackColor = True
        '
        'txtComp
        '
        Me.txtComp.Location = New System.Drawing.Point(158, 45)
        Me.txtComp.Name = "txtComp"
        Me.txtComp.ReadOnly = True
        Me.txtComp.Size = New System.Drawing.Size(111, 20)
        Me.txtComp.TabIndex = 16
        '
        'btnCompensation
        '
        Me.btnCompensation.Enabled = False
        Me.btnCompensation.Location = New System.Drawing.Point(6, 19)
        Me.btnCompensation.Name = "btnCompensation"
        Me.btnCompensation.Size = New System.Drawing.Size(123, 23)
        Me.btnCompensation.TabIndex = 12
        Me.btnCompensation.Text = "Check Compensation"
        Me.btnCompensation.UseVisualStyleBackColor = True
        '
        'lblCmpOn
        '
        Me.lblCmpOn.AutoSize = True
        Me.lblCmpOn.Location = New System.Drawing.Point(3, 48)
        Me.lblCmpOn.Name = "lblCmpOn"
        Me.lblCmpOn.Size = New System.Drawing.Size(146, 13)
        Me.lblCmpOn.TabIndex = 13
        Me.lblCmpOn.Text = "Overlay Compensation Value:"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(357, 153)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Date/Time"
        Me.TabPage1.ToolTipText = "Set the date and time on the overlay."
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnProgram)
        Me.GroupBox2.Controls.Add(Me.lblTime)
        Me.GroupBox2.Controls.Add(Me.lblDate)
        Me.GroupBox2.Controls.Add(Me.lblCurrentDate)
        Me.GroupBox2.Controls.Add(Me.cboDateFormat)
        Me.GroupBox2.Controls.Add(Me.lblTimeFormat)
        Me.GroupBox2.Controls.Add(Me.cboTimeFormat)
        Me.GroupBox2.Controls.Add(Me.lblDateFormat)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(351, 147)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Set Date Time"
        '
        'btnProgram
        '
        Me.btnProgram.Enabled = False
        Me.btnProgram.Location = New System.Drawing.Point(9, 96)
        Me.btnProgram.Name = "btnProgram"
        Me.btnProgram.Size = New System.Drawing.Size(264, 23)
        Me.btnProgram.TabIndex = 0
        Me.btnProgram.Text = "Update Sentinel Date and Time"
        Me.btnProgram.UseVisualStyleBackColor = True
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Location = New System.Drawing.Point(175, 80)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(0, 13)
        Me.lblTime.TabIndex = 11
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(110, 80)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(0, 13)
        Me.lblDate.TabIndex = 10
        '
        'lblCurrentDate
        '
        Me.lblCurrentDate.AutoSize = True
        Me.lblCurrentDate.Location = New System.Drawing.Point(6, 80)
        Me.lblCurrentDate.Name = "lblCurrentDate"
        Me.lblCurrentDate.Size = New System.Drawing.Size(98, 13)
        Me.lblCurrentDate.TabIndex = 9
        Me.lblCurrentDate.Text = "Current Date/Time:"
        '
        'cboDateFormat
        '
        Me.cboDateFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDateFormat.Enabled = False
        Me.cboDateFormat.FormattingEnabled = True
        Me.cboDateFormat.Items.AddRange(New Object() {"MM/DD/YYYY", "MM/DD/YY", "DD/MM/YYYY", "DD/MM/YY", "MMM DD, YYYY", "DD MMM YYYY", "YYYYMMDD"})
        Me.cboDateFormat.Location = New System.Drawing.Point(97, 19)
        Me.cboDateFormat.Name = "cboDateFormat"
        Me.cboDateFormat.Size = New System.Drawing.Size(176, 21)
        Me.cboDateFormat.TabIndex = 5
        '
        'lblTimeFormat
        '
        Me.lblTimeFormat.AutoSize = True
        Me.lblTimeFormat.Location = New System.Drawing.Point(6, 49)
        Me.lblTimeFormat.Name = "lblTimeFormat"
        Me.lblTimeFormat.Size = New System.Drawing.Size(68, 13)
        Me.lblTimeFormat.TabIndex = 8
        Me.lblTimeFormat.Text = "Time Format:"
        '
        'cboTimeFormat
        '
        Me.cboTimeFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeFormat.Enabled = False
        Me.cboTimeFormat.FormattingEnabled = True
        Me.cboTimeFormat.Items.AddRange(New Object() {"12 Hour", "24 Hour"})
        Me.cboTimeFormat.Location = New System.Drawing.Point(97, 46)
        Me.cboTimeFormat.Name = "cboTimeFormat"
        Me.cboTimeFormat.Size = New System.Drawing.Size(176, 21)
        Me.cboTimeFormat.TabIndex = 6
        '
        'lblDateFormat
        '
        Me.lblDateFormat.AutoSize = True
        Me.lblDateFormat.Location = New System.Drawing.Point(6, 22)
        Me.lblDateFormat.Name = "lblDateFormat"
        Me.lblDateFormat.Size = New System.Drawing.Size(68, 13)
        Me.lblDateFormat.TabIndex = 7
        Me.lblDateFormat.Text = "Date Format:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Controls.Add(Me.btnZeroPressure)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(357, 153)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Pressure"
        Me.TabPage3.ToolTipText = "Zero pressure on Deluxe overlays"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(273, 48)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Place pressure transducer in lowest voltage state. Once this has been achieved, c" & _
            "lick button to zero the transducer."
        '
        'btnZeroPressure
        '
        Me.btnZeroPressure.Enabled = False
        Me.btnZeroPressure.Location = New System.Drawing.Point(6, 54)
        Me.btnZeroPressure.Name = "btnZeroPressure"
        Me.btnZeroPressure.Size = New System.Drawing.Size(95, 23)
        Me.btnZeroPressure.TabIndex = 0
        Me.btnZeroPressure.Text = "Zero Pressure"
        Me.btnZeroPressure.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 225)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "Sentinel Interface Utility"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stsProgress As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblOverlayStatus As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnRetestOverlay As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnProgram As System.Windows.Forms.Button
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblCurrentDate As System.Windows.Forms.Label
    Friend WithEvents cboDateFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblTimeFormat As System.Windows.Forms.Label
    Friend WithEvents cboTimeFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblDateFormat As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSetCompensation As System.Windows.Forms.Button
    Friend WithEvents txtComp As NumericTextBox
    Friend WithEvents btnCompensation As System.Windows.Forms.Button
    Friend WithEvents lblCmpOn As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnZeroPressure As System.Windows.Forms.Button
    Friend WithEvents FunctionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunCompensationWizardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents UpdateFirmwareToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkLateral As System.Windows.Forms.CheckBox

End Class
