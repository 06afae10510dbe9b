Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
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
        Me.btnStaginPathBrowse = New System.Windows.Forms.Button()
        Me.lblStagingPath = New System.Windows.Forms.Label()
        Me.txtStagingPath = New System.Windows.Forms.TextBox()
        Me.tspTemplates = New System.Windows.Forms.ToolStrip()
        Me.tsbTemplateAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsbTemplateRemove = New System.Windows.Forms.ToolStripButton()
        Me.lvwTemplates = New System.Windows.Forms.ListView()
        Me.chdrTemplateName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chdrTemplatePath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cboInspectionType = New System.Windows.Forms.ComboBox()
        Me.lblInspectionType = New System.Windows.Forms.Label()
        Me.btnIncidentCodes = New System.Windows.Forms.Button()
        Me.btnFieldValues = New System.Windows.Forms.Button()
        Me.tspTemplateItems = New System.Windows.Forms.ToolStrip()
        Me.tsbTemplateItemsSave = New System.Windows.Forms.ToolStripButton()
        Me.tsbTemplateItemsCancel = New System.Windows.Forms.ToolStripButton()
        Me.tsbTemplateItemsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbTemplateItemsApply = New System.Windows.Forms.ToolStripButton()
        Me.cboTimeFormat = New System.Windows.Forms.ComboBox()
        Me.cboTimeField = New System.Windows.Forms.ComboBox()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.cboDateFormat = New System.Windows.Forms.ComboBox()
        Me.cboDateField = New System.Windows.Forms.ComboBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lvwNamingFields = New System.Windows.Forms.ListView()
        Me.chdrFieldName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cboFieldType = New System.Windows.Forms.ComboBox()
        Me.lblReport = New System.Windows.Forms.Label()
        Me.txtReport = New System.Windows.Forms.TextBox()
        Me.lblAttachment = New System.Windows.Forms.Label()
        Me.txtAttachment = New System.Windows.Forms.TextBox()
        Me.lblVideo = New System.Windows.Forms.Label()
        Me.txtVideo = New System.Windows.Forms.TextBox()
        Me.grpTemplates = New System.Windows.Forms.GroupBox()
        Me.grpNamingConventions = New System.Windows.Forms.GroupBox()
        Me.btnReportDefault = New System.Windows.Forms.Button()
        Me.btnAttachmentDefault = New System.Windows.Forms.Button()
        Me.btnVideoDefault = New System.Windows.Forms.Button()
        Me.stsSettings = New System.Windows.Forms.StatusStrip()
        Me.slblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspTemplates.SuspendLayout()
        Me.tspTemplateItems.SuspendLayout()
        Me.grpTemplates.SuspendLayout()
        Me.grpNamingConventions.SuspendLayout()
        Me.stsSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStaginPathBrowse
        '
        Me.btnStaginPathBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStaginPathBrowse.Location = New System.Drawing.Point(649, 12)
        Me.btnStaginPathBrowse.Name = "btnStaginPathBrowse"
        Me.btnStaginPathBrowse.Size = New System.Drawing.Size(87, 27)
        Me.btnStaginPathBrowse.TabIndex = 0
        Me.btnStaginPathBrowse.Text = "Browse..."
        Me.btnStaginPathBrowse.UseVisualStyleBackColor = True
        '
        'lblStagingPath
        '
        Me.lblStagingPath.AutoSize = True
        Me.lblStagingPath.Location = New System.Drawing.Point(14, 17)
        Me.lblStagingPath.Name = "lblStagingPath"
        Me.lblStagingPath.Size = New System.Drawing.Size(77, 15)
        Me.lblStagingPath.TabIndex = 1
        Me.lblStagingPath.Text = "Staging Path:"
        '
        'txtStagingPath
        '
        Me.txtStagingPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStagingPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtStagingPath.Location = New System.Drawing.Point(104, 14)
        Me.txtStagingPath.Name = "txtStagingPath"
        Me.txtStagingPath.ReadOnly = True
        Me.txtStagingPath.Size = New System.Drawing.Size(537, 23)
        Me.txtStagingPath.TabIndex = 2
        '
        'tspTemplates
        '
        Me.tspTemplates.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tspTemplates.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.tspTemplates.Dock = System.Windows.Forms.DockStyle.None
        Me.tspTemplates.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tspTemplates.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tspTemplates.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbTemplateAdd, Me.tsbTemplateRemove})
        Me.tspTemplates.Location = New System.Drawing.Point(7, 143)
        Me.tspTemplates.Name = "tspTemplates"
        Me.tspTemplates.Size = New System.Drawing.Size(138, 31)
        Me.tspTemplates.TabIndex = 1
        Me.tspTemplates.Text = "ToolStrip1"
        '
        'tsbTemplateAdd
        '
        Me.tsbTemplateAdd.Image = My.Resources.Resources.template_add256
        Me.tsbTemplateAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTemplateAdd.Name = "tsbTemplateAdd"
        Me.tsbTemplateAdd.Size = New System.Drawing.Size(57, 28)
        Me.tsbTemplateAdd.Text = "Add"
        Me.tsbTemplateAdd.ToolTipText = "Add Template"
        '
        'tsbTemplateRemove
        '
        Me.tsbTemplateRemove.Image = My.Resources.Resources.template_remove
        Me.tsbTemplateRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTemplateRemove.Name = "tsbTemplateRemove"
        Me.tsbTemplateRemove.Size = New System.Drawing.Size(78, 28)
        Me.tsbTemplateRemove.Text = "Remove"
        Me.tsbTemplateRemove.ToolTipText = "Remove Template"
        '
        'lvwTemplates
        '
        Me.lvwTemplates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwTemplates.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdrTemplateName, Me.chdrTemplatePath})
        Me.lvwTemplates.FullRowSelect = True
        Me.lvwTemplates.GridLines = True
        Me.lvwTemplates.HideSelection = False
        Me.lvwTemplates.Location = New System.Drawing.Point(7, 22)
        Me.lvwTemplates.MultiSelect = False
        Me.lvwTemplates.Name = "lvwTemplates"
        Me.lvwTemplates.Size = New System.Drawing.Size(273, 112)
        Me.lvwTemplates.TabIndex = 0
        Me.lvwTemplates.UseCompatibleStateImageBehavior = False
        Me.lvwTemplates.View = System.Windows.Forms.View.Details
        '
        'chdrTemplateName
        '
        Me.chdrTemplateName.Text = "Name"
        '
        'chdrTemplatePath
        '
        Me.chdrTemplatePath.Text = "Path"
        '
        'cboInspectionType
        '
        Me.cboInspectionType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInspectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInspectionType.FormattingEnabled = True
        Me.cboInspectionType.Items.AddRange(New Object() {"Mainline", "Manhole", "Lateral"})
        Me.cboInspectionType.Location = New System.Drawing.Point(416, 66)
        Me.cboInspectionType.Name = "cboInspectionType"
        Me.cboInspectionType.Size = New System.Drawing.Size(319, 23)
        Me.cboInspectionType.TabIndex = 13
        '
        'lblInspectionType
        '
        Me.lblInspectionType.AutoSize = True
        Me.lblInspectionType.Location = New System.Drawing.Point(309, 69)
        Me.lblInspectionType.Name = "lblInspectionType"
        Me.lblInspectionType.Size = New System.Drawing.Size(94, 15)
        Me.lblInspectionType.TabIndex = 12
        Me.lblInspectionType.Text = "Inspection Type:"
        '
        'btnIncidentCodes
        '
        Me.btnIncidentCodes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnIncidentCodes.Location = New System.Drawing.Point(614, 189)
        Me.btnIncidentCodes.Name = "btnIncidentCodes"
        Me.btnIncidentCodes.Size = New System.Drawing.Size(122, 27)
        Me.btnIncidentCodes.TabIndex = 10
        Me.btnIncidentCodes.Text = "Incident Codes..."
        Me.btnIncidentCodes.UseVisualStyleBackColor = True
        '
        'btnFieldValues
        '
        Me.btnFieldValues.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFieldValues.Location = New System.Drawing.Point(484, 189)
        Me.btnFieldValues.Name = "btnFieldValues"
        Me.btnFieldValues.Size = New System.Drawing.Size(122, 27)
        Me.btnFieldValues.TabIndex = 9
        Me.btnFieldValues.Text = "Field Values..."
        Me.btnFieldValues.UseVisualStyleBackColor = True
        '
        'tspTemplateItems
        '
        Me.tspTemplateItems.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tspTemplateItems.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.tspTemplateItems.Dock = System.Windows.Forms.DockStyle.None
        Me.tspTemplateItems.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tspTemplateItems.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tspTemplateItems.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbTemplateItemsSave, Me.tsbTemplateItemsCancel, Me.tsbTemplateItemsSep1, Me.tsbTemplateItemsApply})
        Me.tspTemplateItems.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tspTemplateItems.Location = New System.Drawing.Point(538, 550)
        Me.tspTemplateItems.Name = "tspTemplateItems"
        Me.tspTemplateItems.Size = New System.Drawing.Size(205, 31)
        Me.tspTemplateItems.TabIndex = 8
        '
        'tsbTemplateItemsSave
        '
        Me.tsbTemplateItemsSave.Image = My.Resources.Resources.Save256
        Me.tsbTemplateItemsSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTemplateItemsSave.Name = "tsbTemplateItemsSave"
        Me.tsbTemplateItemsSave.Size = New System.Drawing.Size(59, 28)
        Me.tsbTemplateItemsSave.Text = "Save"
        Me.tsbTemplateItemsSave.ToolTipText = "Save Changes"
        '
        'tsbTemplateItemsCancel
        '
        Me.tsbTemplateItemsCancel.Image = My.Resources.Resources.cancel256
        Me.tsbTemplateItemsCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTemplateItemsCancel.Name = "tsbTemplateItemsCancel"
        Me.tsbTemplateItemsCancel.Size = New System.Drawing.Size(71, 28)
        Me.tsbTemplateItemsCancel.Text = "Cancel"
        Me.tsbTemplateItemsCancel.ToolTipText = "Cancel Changes"
        '
        'tsbTemplateItemsSep1
        '
        Me.tsbTemplateItemsSep1.Name = "tsbTemplateItemsSep1"
        Me.tsbTemplateItemsSep1.Size = New System.Drawing.Size(6, 31)
        '
        'tsbTemplateItemsApply
        '
        Me.tsbTemplateItemsApply.Image = My.Resources.Resources.data_apply32
        Me.tsbTemplateItemsApply.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTemplateItemsApply.Name = "tsbTemplateItemsApply"
        Me.tsbTemplateItemsApply.Size = New System.Drawing.Size(66, 28)
        Me.tsbTemplateItemsApply.Text = "Apply"
        Me.tsbTemplateItemsApply.ToolTipText = "Apply Changes Now"
        '
        'cboTimeFormat
        '
        Me.cboTimeFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTimeFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeFormat.FormattingEnabled = True
        Me.cboTimeFormat.Location = New System.Drawing.Point(556, 128)
        Me.cboTimeFormat.Name = "cboTimeFormat"
        Me.cboTimeFormat.Size = New System.Drawing.Size(179, 23)
        Me.cboTimeFormat.TabIndex = 7
        '
        'cboTimeField
        '
        Me.cboTimeField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeField.FormattingEnabled = True
        Me.cboTimeField.Location = New System.Drawing.Point(416, 128)
        Me.cboTimeField.Name = "cboTimeField"
        Me.cboTimeField.Size = New System.Drawing.Size(132, 23)
        Me.cboTimeField.TabIndex = 6
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Location = New System.Drawing.Point(371, 132)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(37, 15)
        Me.lblTime.TabIndex = 5
        Me.lblTime.Text = "Time:"
        '
        'cboDateFormat
        '
        Me.cboDateFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDateFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDateFormat.FormattingEnabled = True
        Me.cboDateFormat.Location = New System.Drawing.Point(556, 97)
        Me.cboDateFormat.Name = "cboDateFormat"
        Me.cboDateFormat.Size = New System.Drawing.Size(179, 23)
        Me.cboDateFormat.TabIndex = 4
        '
        'cboDateField
        '
        Me.cboDateField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDateField.FormattingEnabled = True
        Me.cboDateField.Location = New System.Drawing.Point(416, 97)
        Me.cboDateField.Name = "cboDateField"
        Me.cboDateField.Size = New System.Drawing.Size(132, 23)
        Me.cboDateField.TabIndex = 3
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(371, 100)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(34, 15)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "Date:"
        '
        'lvwNamingFields
        '
        Me.lvwNamingFields.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwNamingFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdrFieldName})
        Me.lvwNamingFields.FullRowSelect = True
        Me.lvwNamingFields.GridLines = True
        Me.lvwNamingFields.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwNamingFields.HideSelection = False
        Me.lvwNamingFields.Location = New System.Drawing.Point(7, 53)
        Me.lvwNamingFields.MultiSelect = False
        Me.lvwNamingFields.Name = "lvwNamingFields"
        Me.lvwNamingFields.Size = New System.Drawing.Size(273, 252)
        Me.lvwNamingFields.TabIndex = 10
        Me.lvwNamingFields.UseCompatibleStateImageBehavior = False
        Me.lvwNamingFields.View = System.Windows.Forms.View.Details
        '
        'chdrFieldName
        '
        Me.chdrFieldName.Text = "Name"
        '
        'cboFieldType
        '
        Me.cboFieldType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFieldType.FormattingEnabled = True
        Me.cboFieldType.Items.AddRange(New Object() {"Header", "Incident", "Reporting"})
        Me.cboFieldType.Location = New System.Drawing.Point(7, 22)
        Me.cboFieldType.Name = "cboFieldType"
        Me.cboFieldType.Size = New System.Drawing.Size(132, 23)
        Me.cboFieldType.TabIndex = 9
        '
        'lblReport
        '
        Me.lblReport.AutoSize = True
        Me.lblReport.Location = New System.Drawing.Point(346, 218)
        Me.lblReport.Name = "lblReport"
        Me.lblReport.Size = New System.Drawing.Size(45, 15)
        Me.lblReport.TabIndex = 20
        Me.lblReport.Text = "Report:"
        '
        'txtReport
        '
        Me.txtReport.AllowDrop = True
        Me.txtReport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReport.Location = New System.Drawing.Point(402, 215)
        Me.txtReport.Name = "txtReport"
        Me.txtReport.Size = New System.Drawing.Size(319, 23)
        Me.txtReport.TabIndex = 19
        '
        'lblAttachment
        '
        Me.lblAttachment.AutoSize = True
        Me.lblAttachment.Location = New System.Drawing.Point(321, 140)
        Me.lblAttachment.Name = "lblAttachment"
        Me.lblAttachment.Size = New System.Drawing.Size(73, 15)
        Me.lblAttachment.TabIndex = 18
        Me.lblAttachment.Text = "Attachment:"
        '
        'txtAttachment
        '
        Me.txtAttachment.AllowDrop = True
        Me.txtAttachment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAttachment.Location = New System.Drawing.Point(402, 136)
        Me.txtAttachment.Name = "txtAttachment"
        Me.txtAttachment.Size = New System.Drawing.Size(319, 23)
        Me.txtAttachment.TabIndex = 17
        '
        'lblVideo
        '
        Me.lblVideo.AutoSize = True
        Me.lblVideo.Location = New System.Drawing.Point(352, 57)
        Me.lblVideo.Name = "lblVideo"
        Me.lblVideo.Size = New System.Drawing.Size(40, 15)
        Me.lblVideo.TabIndex = 16
        Me.lblVideo.Text = "Video:"
        '
        'txtVideo
        '
        Me.txtVideo.AllowDrop = True
        Me.txtVideo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVideo.Location = New System.Drawing.Point(402, 53)
        Me.txtVideo.Name = "txtVideo"
        Me.txtVideo.Size = New System.Drawing.Size(319, 23)
        Me.txtVideo.TabIndex = 15
        '
        'grpTemplates
        '
        Me.grpTemplates.Controls.Add(Me.lvwTemplates)
        Me.grpTemplates.Controls.Add(Me.tspTemplates)
        Me.grpTemplates.Location = New System.Drawing.Point(14, 44)
        Me.grpTemplates.Name = "grpTemplates"
        Me.grpTemplates.Size = New System.Drawing.Size(288, 178)
        Me.grpTemplates.TabIndex = 21
        Me.grpTemplates.TabStop = False
        Me.grpTemplates.Text = "Templates"
        '
        'grpNamingConventions
        '
        Me.grpNamingConventions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpNamingConventions.Controls.Add(Me.btnReportDefault)
        Me.grpNamingConventions.Controls.Add(Me.btnAttachmentDefault)
        Me.grpNamingConventions.Controls.Add(Me.btnVideoDefault)
        Me.grpNamingConventions.Controls.Add(Me.cboFieldType)
        Me.grpNamingConventions.Controls.Add(Me.lvwNamingFields)
        Me.grpNamingConventions.Controls.Add(Me.lblReport)
        Me.grpNamingConventions.Controls.Add(Me.lblVideo)
        Me.grpNamingConventions.Controls.Add(Me.txtVideo)
        Me.grpNamingConventions.Controls.Add(Me.txtReport)
        Me.grpNamingConventions.Controls.Add(Me.txtAttachment)
        Me.grpNamingConventions.Controls.Add(Me.lblAttachment)
        Me.grpNamingConventions.Location = New System.Drawing.Point(14, 228)
        Me.grpNamingConventions.Name = "grpNamingConventions"
        Me.grpNamingConventions.Size = New System.Drawing.Size(729, 313)
        Me.grpNamingConventions.TabIndex = 22
        Me.grpNamingConventions.TabStop = False
        Me.grpNamingConventions.Text = "Naming Conventions"
        '
        'btnReportDefault
        '
        Me.btnReportDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReportDefault.Location = New System.Drawing.Point(635, 245)
        Me.btnReportDefault.Name = "btnReportDefault"
        Me.btnReportDefault.Size = New System.Drawing.Size(87, 27)
        Me.btnReportDefault.TabIndex = 23
        Me.btnReportDefault.Text = "Default"
        Me.btnReportDefault.UseVisualStyleBackColor = True
        '
        'btnAttachmentDefault
        '
        Me.btnAttachmentDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAttachmentDefault.Location = New System.Drawing.Point(635, 166)
        Me.btnAttachmentDefault.Name = "btnAttachmentDefault"
        Me.btnAttachmentDefault.Size = New System.Drawing.Size(87, 27)
        Me.btnAttachmentDefault.TabIndex = 22
        Me.btnAttachmentDefault.Text = "Default"
        Me.btnAttachmentDefault.UseVisualStyleBackColor = True
        '
        'btnVideoDefault
        '
        Me.btnVideoDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVideoDefault.Location = New System.Drawing.Point(635, 83)
        Me.btnVideoDefault.Name = "btnVideoDefault"
        Me.btnVideoDefault.Size = New System.Drawing.Size(87, 27)
        Me.btnVideoDefault.TabIndex = 21
        Me.btnVideoDefault.Text = "Default"
        Me.btnVideoDefault.UseVisualStyleBackColor = True
        '
        'stsSettings
        '
        Me.stsSettings.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.slblStatus})
        Me.stsSettings.Location = New System.Drawing.Point(0, 588)
        Me.stsSettings.Name = "stsSettings"
        Me.stsSettings.Padding = New System.Windows.Forms.Padding(1, 0, 16, 0)
        Me.stsSettings.Size = New System.Drawing.Size(757, 22)
        Me.stsSettings.TabIndex = 23
        '
        'slblStatus
        '
        Me.slblStatus.Name = "slblStatus"
        Me.slblStatus.Size = New System.Drawing.Size(0, 17)
        '
        'Settings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(757, 610)
        Me.Controls.Add(Me.stsSettings)
        Me.Controls.Add(Me.grpNamingConventions)
        Me.Controls.Add(Me.grpTemplates)
        Me.Controls.Add(Me.cboInspectionType)
        Me.Controls.Add(Me.lblInspectionType)
        Me.Controls.Add(Me.btnIncidentCodes)
        Me.Controls.Add(Me.btnFieldValues)
        Me.Controls.Add(Me.tspTemplateItems)
        Me.Controls.Add(Me.txtStagingPath)
        Me.Controls.Add(Me.cboTimeFormat)
        Me.Controls.Add(Me.lblStagingPath)
        Me.Controls.Add(Me.cboTimeField)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.btnStaginPathBrowse)
        Me.Controls.Add(Me.cboDateFormat)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.cboDateField)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimumSize = New System.Drawing.Size(763, 613)
        Me.Name = "Settings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.tspTemplates.ResumeLayout(False)
        Me.tspTemplates.PerformLayout()
        Me.tspTemplateItems.ResumeLayout(False)
        Me.tspTemplateItems.PerformLayout()
        Me.grpTemplates.ResumeLayout(False)
        Me.grpTemplates.PerformLayout()
        Me.grpNamingConventions.ResumeLayout(False)
        Me.grpNamingConventions.PerformLayout()
        Me.stsSettings.ResumeLayout(False)
        Me.stsSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStaginPathBrowse As System.Windows.Forms.Button
    Friend WithEvents lblStagingPath As System.Windows.Forms.Label
    Friend WithEvents txtStagingPath As System.Windows.Forms.TextBox
    Friend WithEvents tspTemplates As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbTemplateAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTemplateRemove As System.Windows.Forms.ToolStripButton
    Friend WithEvents lvwTemplates As System.Windows.Forms.ListView
    Friend WithEvents chdrTemplateName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdrTemplatePath As System.Windows.Forms.ColumnHeader
    Friend WithEvents tspTemplateItems As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbTemplateItemsSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTemplateItemsCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTemplateItemsSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbTemplateItemsApply As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboTimeFormat As System.Windows.Forms.ComboBox
    Friend WithEvents cboTimeField As System.Windows.Forms.ComboBox
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents cboDateFormat As System.Windows.Forms.ComboBox
    Friend WithEvents cboDateField As System.Windows.Forms.ComboBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents btnIncidentCodes As System.Windows.Forms.Button
    Friend WithEvents btnFieldValues As System.Windows.Forms.Button
    Friend WithEvents cboInspectionType As System.Windows.Forms.ComboBox
    Friend WithEvents lblInspectionType As System.Windows.Forms.Label
    Friend WithEvents lvwNamingFields As System.Windows.Forms.ListView
    Friend WithEvents chdrFieldName As System.Windows.Forms.ColumnHeader
    Friend WithEvents cboFieldType As System.Windows.Forms.ComboBox
    Friend WithEvents lblReport As System.Windows.Forms.Label
    Friend WithEvents txtReport As System.Windows.Forms.TextBox
    Friend WithEvents lblAttachment As System.Windows.Forms.Label
    Friend WithEvents txtAttachment As System.Windows.Forms.TextBox
    Friend WithEvents lblVideo As System.Windows.Forms.Label
    Friend WithEvents txtVideo As System.Windows.Forms.TextBox
    Friend WithEvents grpTemplates As System.Windows.Forms.GroupBox
    Friend WithEvents grpNamingConventions As System.Windows.Forms.GroupBox
    Friend WithEvents btnReportDefault As System.Windows.Forms.Button
    Friend WithEvents btnAttachmentDefault As System.Windows.Forms.Button
    Friend WithEvents btnVideoDefault As System.Windows.Forms.Button
    Friend WithEvents stsSettings As System.Windows.Forms.StatusStrip
    Friend WithEvents slblStatus As System.Windows.Forms.ToolStripStatusLabel
End Class
End Namespace
