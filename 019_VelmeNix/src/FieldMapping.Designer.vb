<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldMapping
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.gpbFiles = New System.Windows.Forms.GroupBox
        Me.cboCustomer = New System.Windows.Forms.ComboBox
        Me.lblCustomer = New System.Windows.Forms.Label
        Me.cmdSourceMap = New System.Windows.Forms.Button
        Me.txtSourceMap = New System.Windows.Forms.TextBox
        Me.lblSourceMap = New System.Windows.Forms.Label
        Me.lvwMappings = New System.Windows.Forms.ListView
        Me.chdrMappingsField = New System.Windows.Forms.ColumnHeader
        Me.chdrMappingsLinkTo = New System.Windows.Forms.ColumnHeader
        Me.spltMapping = New System.Windows.Forms.SplitContainer
        Me.lvwSourceFields = New System.Windows.Forms.ListView
        Me.chdrSourceFields = New System.Windows.Forms.ColumnHeader
        Me.cboSourceTables = New System.Windows.Forms.ComboBox
        Me.spltFields = New System.Windows.Forms.SplitContainer
        Me.cmdUnlink = New System.Windows.Forms.Button
        Me.cmdLink = New System.Windows.Forms.Button
        Me.lblFields = New System.Windows.Forms.Label
        Me.lblTables = New System.Windows.Forms.Label
        Me.lvwDestinationFields = New System.Windows.Forms.ListView
        Me.chdrDestinationFields = New System.Windows.Forms.ColumnHeader
        Me.cboDestinationTables = New System.Windows.Forms.ComboBox
        Me.spltMain = New System.Windows.Forms.SplitContainer
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gpbFiles.SuspendLayout()
        Me.spltMapping.Panel1.SuspendLayout()
        Me.spltMapping.Panel2.SuspendLayout()
        Me.spltMapping.SuspendLayout()
        Me.spltFields.Panel1.SuspendLayout()
        Me.spltFields.Panel2.SuspendLayout()
        Me.spltFields.SuspendLayout()
        Me.spltMain.Panel1.SuspendLayout()
        Me.spltMain.Panel2.SuspendLayout()
        Me.spltMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(353, 501)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'gpbFiles
        '
        Me.gpbFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbFiles.Controls.Add(Me.cboCustomer)
        Me.gpbFiles.Controls.Add(Me.lblCustomer)
        Me.gpbFiles.Controls.Add(Me.cmdSourceMap)
        Me.gpbFiles.Controls.Add(Me.txtSourceMap)
        Me.gpbFiles.Controls.Add(Me.lblSourceMap)
        Me.gpbFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.gpbFiles.Location = New System.Drawing.Point(12, 12)
        Me.gpbFiles.Name = "gpbFiles"
        Me.gpbFiles.Size = New System.Drawing.Size(487, 105)
        Me.gpbFiles.TabIndex = 1
        Me.gpbFiles.TabStop = False
        Me.gpbFiles.Text = "Link Source Files:"
        '
        'cboCustomer
        '
        Me.cboCustomer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCustomer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCustomer.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.cboCustomer.FormattingEnabled = True
        Me.cboCustomer.Location = New System.Drawing.Point(6, 33)
        Me.cboCustomer.Name = "cboCustomer"
        Me.cboCustomer.Size = New System.Drawing.Size(438, 21)
        Me.cboCustomer.TabIndex = 11
        '
        'lblCustomer
        '
        Me.lblCustomer.AutoSize = True
        Me.lblCustomer.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblCustomer.Location = New System.Drawing.Point(6, 17)
        Me.lblCustomer.Name = "lblCustomer"
        Me.lblCustomer.Size = New System.Drawing.Size(57, 13)
        Me.lblCustomer.TabIndex = 10
        Me.lblCustomer.Text = "Customer:"
        '
        'cmdSourceMap
        '
        Me.cmdSourceMap.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSourceMap.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.cmdSourceMap.Location = New System.Drawing.Point(450, 71)
        Me.cmdSourceMap.Name = "cmdSourceMap"
        Me.cmdSourceMap.Size = New System.Drawing.Size(28, 23)
        Me.cmdSourceMap.TabIndex = 9
        Me.cmdSourceMap.Text = "..."
        Me.cmdSourceMap.UseVisualStyleBackColor = True
        '
        'txtSourceMap
        '
        Me.txtSourceMap.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSourceMap.BackColor = System.Drawing.SystemColors.Control
        Me.txtSourceMap.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.txtSourceMap.Location = New System.Drawing.Point(6, 73)
        Me.txtSourceMap.Name = "txtSourceMap"
        Me.txtSourceMap.Size = New System.Drawing.Size(438, 21)
        Me.txtSourceMap.TabIndex = 7
        '
        'lblSourceMap
        '
        Me.lblSourceMap.AutoSize = True
        Me.lblSourceMap.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblSourceMap.Location = New System.Drawing.Point(3, 57)
        Me.lblSourceMap.Name = "lblSourceMap"
        Me.lblSourceMap.Size = New System.Drawing.Size(67, 13)
        Me.lblSourceMap.TabIndex = 5
        Me.lblSourceMap.Text = "Source Map:"
        '
        'lvwMappings
        '
        Me.lvwMappings.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdrMappingsField, Me.chdrMappingsLinkTo})
        Me.lvwMappings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwMappings.FullRowSelect = True
        Me.lvwMappings.GridLines = True
        Me.lvwMappings.HideSelection = False
        Me.lvwMappings.Location = New System.Drawing.Point(0, 0)
        Me.lvwMappings.Name = "lvwMappings"
        Me.lvwMappings.Size = New System.Drawing.Size(487, 106)
        Me.lvwMappings.TabIndex = 3
        Me.lvwMappings.UseCompatibleStateImageBehavior = False
        Me.lvwMappings.View = System.Windows.Forms.View.Details
        '
        'chdrMappingsField
        '
        Me.chdrMappingsField.Text = "Field Name"
        '
        'chdrMappingsLinkTo
        '
        Me.chdrMappingsLinkTo.Text = "Link to..."
        '
        'spltMapping
        '
        Me.spltMapping.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltMapping.Location = New System.Drawing.Point(0, 0)
        Me.spltMapping.Name = "spltMapping"
        '
        'spltMapping.Panel1
        '
        Me.spltMapping.Panel1.Controls.Add(Me.lvwSourceFields)
        Me.spltMapping.Panel1.Controls.Add(Me.cboSourceTables)
        '
        'spltMapping.Panel2
        '
        Me.spltMapping.Panel2.Controls.Add(Me.spltFields)
        Me.spltMapping.Size = New System.Drawing.Size(487, 262)
        Me.spltMapping.SplitterDistance = 175
        Me.spltMapping.TabIndex = 8
        '
        'lvwSourceFields
        '
        Me.lvwSourceFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSourceFields.CheckBoxes = True
        Me.lvwSourceFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdrSourceFields})
        Me.lvwSourceFields.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwSourceFields.HideSelection = False
        Me.lvwSourceFields.Location = New System.Drawing.Point(3, 30)
        Me.lvwSourceFields.Name = "lvwSourceFields"
        Me.lvwSourceFields.Size = New System.Drawing.Size(169, 229)
        Me.lvwSourceFields.TabIndex = 8
        Me.lvwSourceFields.UseCompatibleStateImageBehavior = False
        Me.lvwSourceFields.View = System.Windows.Forms.View.Details
        '
        'chdrSourceFields
        '
        Me.chdrSourceFields.Text = "Fields"
        '
        'cboSourceTables
        '
        Me.cboSourceTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSourceTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSourceTables.FormattingEnabled = True
        Me.cboSourceTables.Location = New System.Drawing.Point(3, 3)
        Me.cboSourceTables.Name = "cboSourceTables"
        Me.cboSourceTables.Size = New System.Drawing.Size(169, 21)
        Me.cboSourceTables.TabIndex = 7
        '
        'spltFields
        '
        Me.spltFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltFields.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spltFields.Location = New System.Drawing.Point(0, 0)
        Me.spltFields.Name = "spltFields"
        '
        'spltFields.Panel1
        '
        Me.spltFields.Panel1.Controls.Add(Me.cmdUnlink)
        Me.spltFields.Panel1.Controls.Add(Me.cmdLink)
        Me.spltFields.Panel1.Controls.Add(Me.lblFields)
        Me.spltFields.Panel1.Controls.Add(Me.lblTables)
        '
        'spltFields.Panel2
        '
        Me.spltFields.Panel2.Controls.Add(Me.lvwDestinationFields)
        Me.spltFields.Panel2.Controls.Add(Me.cboDestinationTables)
        Me.spltFields.Size = New System.Drawing.Size(308, 262)
        Me.spltFields.SplitterDistance = 89
        Me.spltFields.TabIndex = 0
        '
        'cmdUnlink
        '
        Me.cmdUnlink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdUnlink.Enabled = False
        Me.cmdUnlink.Location = New System.Drawing.Point(8, 236)
        Me.cmdUnlink.Name = "cmdUnlink"
        Me.cmdUnlink.Size = New System.Drawing.Size(75, 23)
        Me.cmdUnlink.TabIndex = 3
        Me.cmdUnlink.Text = "Unlink"
        Me.cmdUnlink.UseVisualStyleBackColor = True
        '
        'cmdLink
        '
        Me.cmdLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdLink.Enabled = False
        Me.cmdLink.Location = New System.Drawing.Point(8, 207)
        Me.cmdLink.Name = "cmdLink"
        Me.cmdLink.Size = New System.Drawing.Size(75, 23)
        Me.cmdLink.TabIndex = 2
        Me.cmdLink.Text = "Link"
        Me.cmdLink.UseVisualStyleBackColor = True
        '
        'lblFields
        '
        Me.lblFields.AutoSize = True
        Me.lblFields.Location = New System.Drawing.Point(3, 42)
        Me.lblFields.Name = "lblFields"
        Me.lblFields.Size = New System.Drawing.Size(80, 13)
        Me.lblFields.TabIndex = 1
        Me.lblFields.Text = "<<- Fields ->>"
        '
        'lblTables
        '
        Me.lblTables.AutoSize = True
        Me.lblTables.Location = New System.Drawing.Point(3, 6)
        Me.lblTables.Name = "lblTables"
        Me.lblTables.Size = New System.Drawing.Size(84, 13)
        Me.lblTables.TabIndex = 0
        Me.lblTables.Text = "<<- Tables ->>"
        '
        'lvwDestinationFields
        '
        Me.lvwDestinationFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwDestinationFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdrDestinationFields})
        Me.lvwDestinationFields.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwDestinationFields.HideSelection = False
        Me.lvwDestinationFields.Location = New System.Drawing.Point(3, 30)
        Me.lvwDestinationFields.Name = "lvwDestinationFields"
        Me.lvwDestinationFields.Size = New System.Drawing.Size(209, 229)
        Me.lvwDestinationFields.TabIndex = 9
        Me.lvwDestinationFields.UseCompatibleStateImageBehavior = False
        Me.lvwDestinationFields.View = System.Windows.Forms.View.Details
        '
        'chdrDestinationFields
        '
        Me.chdrDestinationFields.Text = "Fields"
        '
        'cboDestinationTables
        '
        Me.cboDestinationTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDestinationTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDestinationTables.FormattingEnabled = True
        Me.cboDestinationTables.Location = New System.Drawing.Point(3, 3)
        Me.cboDestinationTables.Name = "cboDestinationTables"
        Me.cboDestinationTables.Size = New System.Drawing.Size(209, 21)
        Me.cboDestinationTables.TabIndex = 8
        '
        'spltMain
        '
        Me.spltMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spltMain.Location = New System.Drawing.Point(12, 123)
        Me.spltMain.Name = "spltMain"
        Me.spltMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spltMain.Panel1
        '
        Me.spltMain.Panel1.Controls.Add(Me.spltMapping)
        '
        'spltMain.Panel2
        '
        Me.spltMain.Panel2.Controls.Add(Me.lvwMappings)
        Me.spltMain.Size = New System.Drawing.Size(487, 372)
        Me.spltMain.SplitterDistance = 262
        Me.spltMain.TabIndex = 9
        '
        'FieldMapping
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(511, 542)
        Me.Controls.Add(Me.spltMain)
        Me.Controls.Add(Me.gpbFiles)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FieldMapping"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "LorriLia Field Linking Utility"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gpbFiles.ResumeLayout(False)
        Me.gpbFiles.PerformLayout()
        Me.spltMapping.Panel1.ResumeLayout(False)
        Me.spltMapping.Panel2.ResumeLayout(False)
        Me.spltMapping.ResumeLayout(False)
        Me.spltFields.Panel1.ResumeLayout(False)
        Me.spltFields.Panel1.PerformLayout()
        Me.spltFields.Panel2.ResumeLayout(False)
        Me.spltFields.ResumeLayout(False)
        Me.spltMain.Panel1.ResumeLayout(False)
        Me.spltMain.Panel2.ResumeLayout(False)
        Me.spltMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents gpbFiles As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSourceMap As System.Windows.Forms.Button
    Friend WithEvents txtSourceMap As System.Windows.Forms.TextBox
    Friend WithEvents lblSourceMap As System.Windows.Forms.Label
    Friend WithEvents lvwMappings As System.Windows.Forms.ListView
    Friend WithEvents spltMapping As System.Windows.Forms.SplitContainer
    Friend WithEvents lvwSourceFields As System.Windows.Forms.ListView
    Friend WithEvents cboSourceTables As System.Windows.Forms.ComboBox
    Friend WithEvents spltFields As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdUnlink As System.Windows.Forms.Button
    Friend WithEvents cmdLink As System.Windows.Forms.Button
    Friend WithEvents lblFields As System.Windows.Forms.Label
    Friend WithEvents lblTables As System.Windows.Forms.Label
    Friend WithEvents lvwDestinationFields As System.Windows.Forms.ListView
    Friend WithEvents cboDestinationTables As System.Windows.Forms.ComboBox
    Friend WithEvents chdrMappingsField As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdrMappingsLinkTo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdrSourceFields As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdrDestinationFields As System.Windows.Forms.ColumnHeader
    Friend WithEvents spltMain As System.Windows.Forms.SplitContainer
    Friend WithEvents cboCustomer As System.Windows.Forms.ComboBox
    Friend WithEvents lblCustomer As System.Windows.Forms.Label

End Class
