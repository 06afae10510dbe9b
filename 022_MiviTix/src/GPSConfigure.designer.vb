<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GPSConfigure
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GPSConfigure))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.fraNMEAStream = New System.Windows.Forms.GroupBox
        Me.txtDataStream = New System.Windows.Forms.TextBox
        Me.fraDirectionalUnits = New System.Windows.Forms.GroupBox
        Me.optDirectionalUnitsPlusMinus = New System.Windows.Forms.RadioButton
        Me.optDirectionalUnitsNSEW = New System.Windows.Forms.RadioButton
        Me.fraAngularUnits = New System.Windows.Forms.GroupBox
        Me.optAngularUnitsDM = New System.Windows.Forms.RadioButton
        Me.optAngularUnitsDMS = New System.Windows.Forms.RadioButton
        Me.optAngularUnitsDD = New System.Windows.Forms.RadioButton
        Me.fraAltitudeUnits = New System.Windows.Forms.GroupBox
        Me.optAltitudeUnitsFeet = New System.Windows.Forms.RadioButton
        Me.optAltitudeUnitsMeters = New System.Windows.Forms.RadioButton
        Me.fraRounding = New System.Windows.Forms.GroupBox
        Me.txtDecimals = New PT.BRAREZA.PTTextBox
        Me.lblDecimals = New System.Windows.Forms.Label
        Me.lblCOMPorts = New System.Windows.Forms.Label
        Me.cboCOMPorts = New System.Windows.Forms.ComboBox
        Me.cmdTestConnection = New System.Windows.Forms.Button
        Me.sbrGPS = New System.Windows.Forms.StatusStrip
        Me.pnlStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.imlGPSConfig = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.mnuPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.cmdConfigureComm = New System.Windows.Forms.Button
        Me.fraNMEAStream.SuspendLayout()
        Me.fraDirectionalUnits.SuspendLayout()
        Me.fraAngularUnits.SuspendLayout()
        Me.fraAltitudeUnits.SuspendLayout()
        Me.fraRounding.SuspendLayout()
        Me.sbrGPS.SuspendLayout()
        Me.mnuPopup.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(526, 329)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(78, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        '
        'fraNMEAStream
        '
        Me.fraNMEAStream.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraNMEAStream.Controls.Add(Me.txtDataStream)
        Me.fraNMEAStream.Location = New System.Drawing.Point(12, 39)
        Me.fraNMEAStream.Name = "fraNMEAStream"
        Me.fraNMEAStream.Size = New System.Drawing.Size(592, 145)
        Me.fraNMEAStream.TabIndex = 1
        Me.fraNMEAStream.TabStop = False
        Me.fraNMEAStream.Text = "NMEA Data Stream"
        '
        'txtDataStream
        '
        Me.txtDataStream.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDataStream.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataStream.Location = New System.Drawing.Point(11, 19)
        Me.txtDataStream.Multiline = True
        Me.txtDataStream.Name = "txtDataStream"
        Me.txtDataStream.Size = New System.Drawing.Size(570, 113)
        Me.txtDataStream.TabIndex = 0
        Me.txtDataStream.WordWrap = False
        '
        'fraDirectionalUnits
        '
        Me.fraDirectionalUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraDirectionalUnits.Controls.Add(Me.optDirectionalUnitsPlusMinus)
        Me.fraDirectionalUnits.Controls.Add(Me.optDirectionalUnitsNSEW)
        Me.fraDirectionalUnits.Location = New System.Drawing.Point(12, 190)
        Me.fraDirectionalUnits.Name = "fraDirectionalUnits"
        Me.fraDirectionalUnits.Size = New System.Drawing.Size(200, 76)
        Me.fraDirectionalUnits.TabIndex = 3
        Me.fraDirectionalUnits.TabStop = False
        Me.fraDirectionalUnits.Text = "Directional Units"
        '
        'optDirectionalUnitsPlusMinus
        '
        Me.optDirectionalUnitsPlusMinus.AutoSize = True
        Me.optDirectionalUnitsPlusMinus.Location = New System.Drawing.Point(11, 19)
        Me.optDirectionalUnitsPlusMinus.Name = "optDirectionalUnitsPlusMinus"
        Me.optDirectionalUnitsPlusMinus.Size = New System.Drawing.Size(85, 17)
        Me.optDirectionalUnitsPlusMinus.TabIndex = 1
        Me.optDirectionalUnitsPlusMinus.TabStop = True
        Me.optDirectionalUnitsPlusMinus.Text = "Plus • Minus"
        Me.optDirectionalUnitsPlusMinus.UseVisualStyleBackColor = True
        '
        'optDirectionalUnitsNSEW
        '
        Me.optDirectionalUnitsNSEW.AutoSize = True
        Me.optDirectionalUnitsNSEW.Location = New System.Drawing.Point(11, 42)
        Me.optDirectionalUnitsNSEW.Name = "optDirectionalUnitsNSEW"
        Me.optDirectionalUnitsNSEW.Size = New System.Drawing.Size(94, 17)
        Me.optDirectionalUnitsNSEW.TabIndex = 0
        Me.optDirectionalUnitsNSEW.TabStop = True
        Me.optDirectionalUnitsNSEW.Text = "N • S • E • W"
        Me.optDirectionalUnitsNSEW.UseVisualStyleBackColor = True
        '
        'fraAngularUnits
        '
        Me.fraAngularUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraAngularUnits.Controls.Add(Me.optAngularUnitsDM)
        Me.fraAngularUnits.Controls.Add(Me.optAngularUnitsDMS)
        Me.fraAngularUnits.Controls.Add(Me.optAngularUnitsDD)
        Me.fraAngularUnits.Location = New System.Drawing.Point(223, 190)
        Me.fraAngularUnits.Name = "fraAngularUnits"
        Me.fraAngularUnits.Size = New System.Drawing.Size(200, 91)
        Me.fraAngularUnits.TabIndex = 4
        Me.fraAngularUnits.TabStop = False
        Me.fraAngularUnits.Text = "Angular Units"
        '
        'optAngularUnitsDM
        '
        Me.optAngularUnitsDM.AutoSize = True
        Me.optAngularUnitsDM.Location = New System.Drawing.Point(18, 65)
        Me.optAngularUnitsDM.Name = "optAngularUnitsDM"
        Me.optAngularUnitsDM.Size = New System.Drawing.Size(114, 17)
        Me.optAngularUnitsDM.TabIndex = 2
        Me.optAngularUnitsDM.TabStop = True
        Me.optAngularUnitsDM.Text = "Degrees • Minutes"
        Me.optAngularUnitsDM.UseVisualStyleBackColor = True
        '
        'optAngularUnitsDMS
        '
        Me.optAngularUnitsDMS.AutoSize = True
        Me.optAngularUnitsDMS.Location = New System.Drawing.Point(18, 42)
        Me.optAngularUnitsDMS.Name = "optAngularUnitsDMS"
        Me.optAngularUnitsDMS.Size = New System.Drawing.Size(168, 17)
        Me.optAngularUnitsDMS.TabIndex = 1
        Me.optAngularUnitsDMS.TabStop = True
        Me.optAngularUnitsDMS.Text = "Degrees • Minutes • Seconds"
        Me.optAngularUnitsDMS.UseVisualStyleBackColor = True
        '
        'optAngularUnitsDD
        '
        Me.optAngularUnitsDD.AutoSize = True
        Me.optAngularUnitsDD.Location = New System.Drawing.Point(18, 19)
        Me.optAngularUnitsDD.Name = "optAngularUnitsDD"
        Me.optAngularUnitsDD.Size = New System.Drawing.Size(106, 17)
        Me.optAngularUnitsDD.TabIndex = 0
        Me.optAngularUnitsDD.TabStop = True
        Me.optAngularUnitsDD.Text = "Decimal Degrees"
        Me.optAngularUnitsDD.UseVisualStyleBackColor = True
        '
        'fraAltitudeUnits
        '
        Me.fraAltitudeUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraAltitudeUnits.Controls.Add(Me.optAltitudeUnitsFeet)
        Me.fraAltitudeUnits.Controls.Add(Me.optAltitudeUnitsMeters)
        Me.fraAltitudeUnits.Location = New System.Drawing.Point(12, 272)
        Me.fraAltitudeUnits.Name = "fraAltitudeUnits"
        Me.fraAltitudeUnits.Size = New System.Drawing.Size(200, 81)
        Me.fraAltitudeUnits.TabIndex = 0
        Me.fraAltitudeUnits.TabStop = False
        Me.fraAltitudeUnits.Text = "Altitude Units"
        '
        'optAltitudeUnitsFeet
        '
        Me.optAltitudeUnitsFeet.AutoSize = True
        Me.optAltitudeUnitsFeet.Location = New System.Drawing.Point(11, 46)
        Me.optAltitudeUnitsFeet.Name = "optAltitudeUnitsFeet"
        Me.optAltitudeUnitsFeet.Size = New System.Drawing.Size(46, 17)
        Me.optAltitudeUnitsFeet.TabIndex = 1
        Me.optAltitudeUnitsFeet.TabStop = True
        Me.optAltitudeUnitsFeet.Text = "Feet"
        Me.optAltitudeUnitsFeet.UseVisualStyleBackColor = True
        '
        'optAltitudeUnitsMeters
        '
        Me.optAltitudeUnitsMeters.AutoSize = True
        Me.optAltitudeUnitsMeters.Location = New System.Drawing.Point(11, 23)
        Me.optAltitudeUnitsMeters.Name = "optAltitudeUnitsMeters"
        Me.optAltitudeUnitsMeters.Size = New System.Drawing.Size(57, 17)
        Me.optAltitudeUnitsMeters.TabIndex = 0
        Me.optAltitudeUnitsMeters.TabStop = True
        Me.optAltitudeUnitsMeters.Text = "Meters"
        Me.optAltitudeUnitsMeters.UseVisualStyleBackColor = True
        '
        'fraRounding
        '
        Me.fraRounding.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraRounding.Controls.Add(Me.txtDecimals)
        Me.fraRounding.Controls.Add(Me.lblDecimals)
        Me.fraRounding.Location = New System.Drawing.Point(223, 291)
        Me.fraRounding.Name = "fraRounding"
        Me.fraRounding.Size = New System.Drawing.Size(200, 62)
        Me.fraRounding.TabIndex = 5
        Me.fraRounding.TabStop = False
        Me.fraRounding.Text = "Coordinate Rounding"
        '
        'txtDecimals
        '
        Me.txtDecimals.AllCaps = False
        Me.txtDecimals.BeepOnEnter = False
        Me.txtDecimals.EnforceRange = False
        Me.txtDecimals.Location = New System.Drawing.Point(104, 27)
        Me.txtDecimals.Max = 100.0!
        Me.txtDecimals.MaxLength = 0
        Me.txtDecimals.Min = 0.0!
        Me.txtDecimals.Name = "txtDecimals"
        Me.txtDecimals.Numeric = True
        Me.txtDecimals.Required = False
        Me.txtDecimals.SelectOnFocus = False
        Me.txtDecimals.Size = New System.Drawing.Size(69, 20)
        Me.txtDecimals.TabIndex = 9
        Me.txtDecimals.TabOnEnter = False
        '
        'lblDecimals
        '
        Me.lblDecimals.AutoSize = True
        Me.lblDecimals.Location = New System.Drawing.Point(15, 30)
        Me.lblDecimals.Name = "lblDecimals"
        Me.lblDecimals.Size = New System.Drawing.Size(83, 13)
        Me.lblDecimals.TabIndex = 8
        Me.lblDecimals.Text = "Decimal Places:"
        '
        'lblCOMPorts
        '
        Me.lblCOMPorts.AutoSize = True
        Me.lblCOMPorts.Location = New System.Drawing.Point(9, 17)
        Me.lblCOMPorts.Name = "lblCOMPorts"
        Me.lblCOMPorts.Size = New System.Drawing.Size(104, 13)
        Me.lblCOMPorts.TabIndex = 5
        Me.lblCOMPorts.Text = "Communication Port:"
        '
        'cboCOMPorts
        '
        Me.cboCOMPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCOMPorts.FormattingEnabled = True
        Me.cboCOMPorts.Location = New System.Drawing.Point(119, 14)
        Me.cboCOMPorts.Name = "cboCOMPorts"
        Me.cboCOMPorts.Size = New System.Drawing.Size(121, 21)
        Me.cboCOMPorts.TabIndex = 6
        '
        'cmdTestConnection
        '
        Me.cmdTestConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTestConnection.Location = New System.Drawing.Point(500, 12)
        Me.cmdTestConnection.Name = "cmdTestConnection"
        Me.cmdTestConnection.Size = New System.Drawing.Size(104, 23)
        Me.cmdTestConnection.TabIndex = 7
        Me.cmdTestConnection.Text = "Test Connection"
        Me.cmdTestConnection.UseVisualStyleBackColor = True
        '
        'sbrGPS
        '
        Me.sbrGPS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.sbrGPS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pnlStatus})
        Me.sbrGPS.Location = New System.Drawing.Point(0, 364)
        Me.sbrGPS.Name = "sbrGPS"
        Me.sbrGPS.Size = New System.Drawing.Size(616, 22)
        Me.sbrGPS.SizingGrip = False
        Me.sbrGPS.TabIndex = 8
        Me.sbrGPS.Text = "StatusStrip1"
        '
        'pnlStatus
        '
        Me.pnlStatus.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(38, 17)
        Me.pnlStatus.Text = "Status"
        '
        'imlGPSConfig
        '
        Me.imlGPSConfig.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imlGPSConfig.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlGPSConfig.TransparentColor = System.Drawing.Color.Transparent
        Me.imlGPSConfig.Images.Add("SEARCH", CType(resources.GetObject("SEARCH"), System.Drawing.Image))
        Me.imlGPSConfig.Images.Add("EXCLAM", CType(resources.GetObject("EXCLAM"), System.Drawing.Image))
        Me.imlGPSConfig.Images.Add("GPS", CType(resources.GetObject("GPS"), System.Drawing.Image))
        '
        'Timer1
        '
        '
        'mnuPopup
        '
        Me.mnuPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout})
        Me.mnuPopup.Name = "mnuPopup"
        Me.mnuPopup.Size = New System.Drawing.Size(153, 48)
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(152, 22)
        Me.mnuAbout.Text = "About…"
        '
        'cmdConfigureComm
        '
        Me.cmdConfigureComm.Location = New System.Drawing.Point(246, 12)
        Me.cmdConfigureComm.Name = "cmdConfigureComm"
        Me.cmdConfigureComm.Size = New System.Drawing.Size(75, 23)
        Me.cmdConfigureComm.TabIndex = 9
        Me.cmdConfigureComm.Text = "Configure"
        Me.cmdConfigureComm.UseVisualStyleBackColor = True
        '
        'GPSConfigure
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(616, 386)
        Me.Controls.Add(Me.cmdConfigureComm)
        Me.Controls.Add(Me.sbrGPS)
        Me.Controls.Add(Me.cmdTestConnection)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraRounding)
        Me.Controls.Add(Me.cboCOMPorts)
        Me.Controls.Add(Me.lblCOMPorts)
        Me.Controls.Add(Me.fraAltitudeUnits)
        Me.Controls.Add(Me.fraAngularUnits)
        Me.Controls.Add(Me.fraDirectionalUnits)
        Me.Controls.Add(Me.fraNMEAStream)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GPSConfigure"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "GPS Receiver Configuration"
        Me.fraNMEAStream.ResumeLayout(False)
        Me.fraNMEAStream.PerformLayout()
        Me.fraDirectionalUnits.ResumeLayout(False)
        Me.fraDirectionalUnits.PerformLayout()
        Me.fraAngularUnits.ResumeLayout(False)
        Me.fraAngularUnits.PerformLayout()
        Me.fraAltitudeUnits.ResumeLayout(False)
        Me.fraAltitudeUnits.PerformLayout()
        Me.fraRounding.ResumeLayout(False)
        Me.fraRounding.PerformLayout()
        Me.sbrGPS.ResumeLayout(False)
        Me.sbrGPS.PerformLayout()
        Me.mnuPopup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents fraNMEAStream As System.Windows.Forms.GroupBox
    Friend WithEvents txtDataStream As System.Windows.Forms.TextBox
    Friend WithEvents fraRounding As System.Windows.Forms.GroupBox
    Friend WithEvents fraDirectionalUnits As System.Windows.Forms.GroupBox
    Friend WithEvents fraAngularUnits As System.Windows.Forms.GroupBox
    Friend WithEvents fraAltitudeUnits As System.Windows.Forms.GroupBox
    Friend WithEvents lblCOMPorts As System.Windows.Forms.Label
    Friend WithEvents cboCOMPorts As System.Windows.Forms.ComboBox
    Friend WithEvents optDirectionalUnitsPlusMinus As System.Windows.Forms.RadioButton
    Friend WithEvents optDirectionalUnitsNSEW As System.Windows.Forms.RadioButton
    Friend WithEvents optAngularUnitsDM As System.Windows.Forms.RadioButton
    Friend WithEvents optAngularUnitsDMS As System.Windows.Forms.RadioButton
    Friend WithEvents optAngularUnitsDD As System.Windows.Forms.RadioButton
    Friend WithEvents lblDecimals As System.Windows.Forms.Label
    Friend WithEvents optAltitudeUnitsFeet As System.Windows.Forms.RadioButton
    Friend WithEvents optAltitudeUnitsMeters As System.Windows.Forms.RadioButton
    Friend WithEvents cmdTestConnection As System.Windows.Forms.Button
    Friend WithEvents sbrGPS As System.Windows.Forms.StatusStrip
    Friend WithEvents pnlStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents imlGPSConfig As System.Windows.Forms.ImageList
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuPopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtDecimals As PT.BRAREZA.PTTextBox
    Friend WithEvents cmdConfigureComm As System.Windows.Forms.Button
End Class
