Namespace PT.LorriLia
<System.Runtime.InteropServices.ComVisible(False)> <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Import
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
    Public WithEvents _mnuOptionsPACPImports_0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mnuOptionsPACPImports_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOptionsPACPImport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mnuOptionsTextDelims_0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mnuOptionsTextDelims_1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mnuOptionsTextDelims_2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mnuOptionsTextDelims_3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOptionsTextDelim As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents cboDelimiters As System.Windows.Forms.ComboBox
    Public WithEvents lblDelimiter As System.Windows.Forms.Label
    Public WithEvents fraTextOptions As System.Windows.Forms.GroupBox
    Public WithEvents imlListView As System.Windows.Forms.ImageList
    Public WithEvents _optPACPFields_0 As System.Windows.Forms.RadioButton
    Public WithEvents _optPACPFields_1 As System.Windows.Forms.RadioButton
    Public WithEvents picPACPOptions As System.Windows.Forms.Panel
    Public WithEvents fraPACPOptions As System.Windows.Forms.GroupBox
    Public WithEvents cmdSearch As System.Windows.Forms.Button
    Public WithEvents txtSearch As System.Windows.Forms.TextBox
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdImportHeader As System.Windows.Forms.Button
    Public WithEvents cmdOpen As System.Windows.Forms.Button
    Public WithEvents lblStatus As System.Windows.Forms.Label
    Public WithEvents mnuOptionsPACPImports As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
    Public WithEvents mnuOptionsTextDelims As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
    Public WithEvents optPACPFields As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Import))
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptionsPACPImport = New System.Windows.Forms.ToolStripMenuItem()
        Me._mnuOptionsPACPImports_0 = New System.Windows.Forms.ToolStripMenuItem()
        Me._mnuOptionsPACPImports_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptionsTextDelim = New System.Windows.Forms.ToolStripMenuItem()
        Me._mnuOptionsTextDelims_0 = New System.Windows.Forms.ToolStripMenuItem()
        Me._mnuOptionsTextDelims_1 = New System.Windows.Forms.ToolStripMenuItem()
        Me._mnuOptionsTextDelims_2 = New System.Windows.Forms.ToolStripMenuItem()
        Me._mnuOptionsTextDelims_3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.fraTextOptions = New System.Windows.Forms.GroupBox()
        Me.cboDelimiters = New System.Windows.Forms.ComboBox()
        Me.lblDelimiter = New System.Windows.Forms.Label()
        Me.imlListView = New System.Windows.Forms.ImageList(Me.components)
        Me.fraPACPOptions = New System.Windows.Forms.GroupBox()
        Me.picPACPOptions = New System.Windows.Forms.Panel()
        Me._optPACPFields_0 = New System.Windows.Forms.RadioButton()
        Me._optPACPFields_1 = New System.Windows.Forms.RadioButton()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdImportHeader = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.mnuOptionsPACPImports = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me.mnuOptionsTextDelims = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me.optPACPFields = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.dgvAssets = New System.Windows.Forms.DataGridView()
        Me.MainMenu1.SuspendLayout()
        Me.fraTextOptions.SuspendLayout()
        Me.fraPACPOptions.SuspendLayout()
        Me.picPACPOptions.SuspendLayout()
        CType(Me.mnuOptionsPACPImports, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuOptionsTextDelims, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optPACPFields, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvAssets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.MainMenu1.Size = New System.Drawing.Size(743, 24)
        Me.MainMenu1.TabIndex = 13
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptionsPACPImport, Me.mnuOptionsTextDelim})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(61, 20)
        Me.mnuOptions.Text = "&Options"
        '
        'mnuOptionsPACPImport
        '
        Me.mnuOptionsPACPImport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuOptionsPACPImports_0, Me._mnuOptionsPACPImports_1})
        Me.mnuOptionsPACPImport.Name = "mnuOptionsPACPImport"
        Me.mnuOptionsPACPImport.Size = New System.Drawing.Size(186, 22)
        Me.mnuOptionsPACPImport.Text = "&PACP Import"
        '
        '_mnuOptionsPACPImports_0
        '
        Me.mnuOptionsPACPImports.SetIndex(Me._mnuOptionsPACPImports_0, CType(0, Short))
        Me._mnuOptionsPACPImports_0.Name = "_mnuOptionsPACPImports_0"
        Me._mnuOptionsPACPImports_0.Size = New System.Drawing.Size(204, 22)
        Me._mnuOptionsPACPImports_0.Text = "&All fields"
        '
        '_mnuOptionsPACPImports_1
        '
        Me.mnuOptionsPACPImports.SetIndex(Me._mnuOptionsPACPImports_1, CType(1, Short))
        Me._mnuOptionsPACPImports_1.Name = "_mnuOptionsPACPImports_1"
        Me._mnuOptionsPACPImports_1.Size = New System.Drawing.Size(204, 22)
        Me._mnuOptionsPACPImports_1.Text = "Asset-&specific fields only"
        '
        'mnuOptionsTextDelim
        '
        Me.mnuOptionsTextDelim.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuOptionsTextDelims_0, Me._mnuOptionsTextDelims_1, Me._mnuOptionsTextDelims_2, Me._mnuOptionsTextDelims_3})
        Me.mnuOptionsTextDelim.Name = "mnuOptionsTextDelim"
        Me.mnuOptionsTextDelim.Size = New System.Drawing.Size(186, 22)
        Me.mnuOptionsTextDelim.Text = "Text Import Delimiter"
        '
        '_mnuOptionsTextDelims_0
        '
        Me.mnuOptionsTextDelims.SetIndex(Me._mnuOptionsTextDelims_0, CType(0, Short))
        Me._mnuOptionsTextDelims_0.Name = "_mnuOptionsTextDelims_0"
        Me._mnuOptionsTextDelims_0.Size = New System.Drawing.Size(130, 22)
        Me._mnuOptionsTextDelims_0.Text = "&Semicolon"
        '
        '_mnuOptionsTextDelims_1
        '
        Me.mnuOptionsTextDelims.SetIndex(Me._mnuOptionsTextDelims_1, CType(1, Short))
        Me._mnuOptionsTextDelims_1.Name = "_mnuOptionsTextDelims_1"
        Me._mnuOptionsTextDelims_1.Size = New System.Drawing.Size(130, 22)
        Me._mnuOptionsTextDelims_1.Text = "&Comma"
        '
        '_mnuOptionsTextDelims_2
        '
        Me.mnuOptionsTextDelims.SetIndex(Me._mnuOptionsTextDelims_2, CType(2, Short))
        Me._mnuOptionsTextDelims_2.Name = "_mnuOptionsTextDelims_2"
        Me._mnuOptionsTextDelims_2.Size = New System.Drawing.Size(130, 22)
        Me._mnuOptionsTextDelims_2.Text = "&Tab"
        '
        '_mnuOptionsTextDelims_3
        '
        Me.mnuOptionsTextDelims.SetIndex(Me._mnuOptionsTextDelims_3, CType(3, Short))
        Me._mnuOptionsTextDelims_3.Name = "_mnuOptionsTextDelims_3"
        Me._mnuOptionsTextDelims_3.Size = New System.Drawing.Size(130, 22)
        Me._mnuOptionsTextDelims_3.Text = "&Pipe"
        '
        'fraTextOptions
        '
        Me.fraTextOptions.BackColor = System.Drawing.SystemColors.Control
        Me.fraTextOptions.Controls.Add(Me.cboDelimiters)
        Me.fraTextOptions.Controls.Add(Me.lblDelimiter)
        Me.fraTextOptions.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraTextOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraTextOptions.Location = New System.Drawing.Point(56, 332)
        Me.fraTextOptions.Name = "fraTextOptions"
        Me.fraTextOptions.Padding = New System.Windows.Forms.Padding(0)
        Me.fraTextOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraTextOptions.Size = New System.Drawing.Size(206, 93)
        Me.fraTextOptions.TabIndex = 11
        Me.fraTextOptions.TabStop = False
        Me.fraTextOptions.Text = "Text Import Options"
        Me.fraTextOptions.Visible = False
        '
        'cboDelimiters
        '
        Me.cboDelimiters.BackColor = System.Drawing.SystemColors.Window
        Me.cboDelimiters.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDelimiters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDelimiters.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDelimiters.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDelimiters.Items.AddRange(New Object() {"Semicolon", "Comma", "Tab", "Pipe"})
        Me.cboDelimiters.Location = New System.Drawing.Point(103, 37)
        Me.cboDelimiters.Name = "cboDelimiters"
        Me.cboDelimiters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDelimiters.Size = New System.Drawing.Size(94, 23)
        Me.cboDelimiters.TabIndex = 13
        '
        'lblDelimiter
        '
        Me.lblDelimiter.AutoSize = True
        Me.lblDelimiter.BackColor = System.Drawing.SystemColors.Control
        Me.lblDelimiter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDelimiter.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDelimiter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDelimiter.Location = New System.Drawing.Point(11, 40)
        Me.lblDelimiter.Name = "lblDelimiter"
        Me.lblDelimiter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDelimiter.Size = New System.Drawing.Size(86, 15)
        Me.lblDelimiter.TabIndex = 12
        Me.lblDelimiter.Text = "Field &Delimiter:"
        '
        'imlListView
        '
        Me.imlListView.ImageStream = CType(resources.GetObject("imlListView.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlListView.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imlListView.Images.SetKeyName(0, "INSPECTIONFLAG")
        '
        'fraPACPOptions
        '
        Me.fraPACPOptions.BackColor = System.Drawing.SystemColors.Control
        Me.fraPACPOptions.Controls.Add(Me.picPACPOptions)
        Me.fraPACPOptions.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraPACPOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraPACPOptions.Location = New System.Drawing.Point(280, 332)
        Me.fraPACPOptions.Name = "fraPACPOptions"
        Me.fraPACPOptions.Padding = New System.Windows.Forms.Padding(0)
        Me.fraPACPOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraPACPOptions.Size = New System.Drawing.Size(188, 93)
        Me.fraPACPOptions.TabIndex = 6
        Me.fraPACPOptions.TabStop = False
        Me.fraPACPOptions.Text = "PACP Import Options"
        Me.fraPACPOptions.Visible = False
        '
        'picPACPOptions
        '
        Me.picPACPOptions.BackColor = System.Drawing.SystemColors.Control
        Me.picPACPOptions.Controls.Add(Me._optPACPFields_0)
        Me.picPACPOptions.Controls.Add(Me._optPACPFields_1)
        Me.picPACPOptions.Cursor = System.Windows.Forms.Cursors.Default
        Me.picPACPOptions.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picPACPOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picPACPOptions.Location = New System.Drawing.Point(9, 28)
        Me.picPACPOptions.Name = "picPACPOptions"
        Me.picPACPOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picPACPOptions.Size = New System.Drawing.Size(169, 57)
        Me.picPACPOptions.TabIndex = 8
        Me.picPACPOptions.TabStop = True
        '
        '_optPACPFields_0
        '
        Me._optPACPFields_0.BackColor = System.Drawing.SystemColors.Control
        Me._optPACPFields_0.Checked = True
        Me._optPACPFields_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optPACPFields_0.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optPACPFields_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optPACPFields.SetIndex(Me._optPACPFields_0, CType(0, Short))
        Me._optPACPFields_0.Location = New System.Drawing.Point(9, 0)
        Me._optPACPFields_0.Name = "_optPACPFields_0"
        Me._optPACPFields_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optPACPFields_0.Size = New System.Drawing.Size(160, 20)
        Me._optPACPFields_0.TabIndex = 10
        Me._optPACPFields_0.TabStop = True
        Me._optPACPFields_0.Text = "All Fields"
        Me._optPACPFields_0.UseVisualStyleBackColor = False
        '
        '_optPACPFields_1
        '
        Me._optPACPFields_1.BackColor = System.Drawing.SystemColors.Control
        Me._optPACPFields_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optPACPFields_1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optPACPFields_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optPACPFields.SetIndex(Me._optPACPFields_1, CType(1, Short))
        Me._optPACPFields_1.Location = New System.Drawing.Point(9, 28)
        Me._optPACPFields_1.Name = "_optPACPFields_1"
        Me._optPACPFields_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optPACPFields_1.Size = New System.Drawing.Size(160, 20)
        Me._optPACPFields_1.TabIndex = 9
        Me._optPACPFields_1.TabStop = True
        Me._optPACPFields_1.Text = "Asset-specific fields only"
        Me._optPACPFields_1.UseVisualStyleBackColor = False
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearch.Location = New System.Drawing.Point(252, 286)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSearch.Size = New System.Drawing.Size(85, 29)
        Me.cmdSearch.TabIndex = 4
        Me.cmdSearch.Text = "S&earch"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'txtSearch
        '
        Me.txtSearch.AcceptsReturn = True
        Me.txtSearch.BackColor = System.Drawing.SystemColors.Window
        Me.txtSearch.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSearch.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSearch.Location = New System.Drawing.Point(103, 286)
        Me.txtSearch.MaxLength = 0
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSearch.Size = New System.Drawing.Size(137, 20)
        Me.txtSearch.TabIndex = 3
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(579, 295)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(85, 29)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Clo&se"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdImportHeader
        '
        Me.cmdImportHeader.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportHeader.Enabled = False
        Me.cmdImportHeader.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportHeader.Location = New System.Drawing.Point(485, 295)
        Me.cmdImportHeader.Name = "cmdImportHeader"
        Me.cmdImportHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportHeader.Size = New System.Drawing.Size(85, 29)
        Me.cmdImportHeader.TabIndex = 1
        Me.cmdImportHeader.Text = "&Import"
        Me.cmdImportHeader.UseVisualStyleBackColor = False
        '
        'cmdOpen
        '
        Me.cmdOpen.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOpen.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOpen.Location = New System.Drawing.Point(373, 286)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOpen.Size = New System.Drawing.Size(85, 29)
        Me.cmdOpen.TabIndex = 0
        Me.cmdOpen.Text = "&New Source"
        Me.cmdOpen.UseVisualStyleBackColor = False
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(19, 286)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStatus.Size = New System.Drawing.Size(150, 20)
        Me.lblStatus.TabIndex = 5
        Me.lblStatus.Text = "Loading Segments…"
        '
        'dgvAssets
        '
        Me.dgvAssets.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAssets.Location = New System.Drawing.Point(485, 48)
        Me.dgvAssets.Name = "dgvAssets"
        Me.dgvAssets.Size = New System.Drawing.Size(240, 150)
        Me.dgvAssets.TabIndex = 14
        '
        'Import
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(743, 453)
        Me.ControlBox = False
        Me.Controls.Add(Me.dgvAssets)
        Me.Controls.Add(Me.fraTextOptions)
        Me.Controls.Add(Me.fraPACPOptions)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdImportHeader)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 43)
        Me.MinimizeBox = False
        Me.Name = "Import"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.fraTextOptions.ResumeLayout(False)
        Me.fraTextOptions.PerformLayout()
        Me.fraPACPOptions.ResumeLayout(False)
        Me.picPACPOptions.ResumeLayout(False)
        CType(Me.mnuOptionsPACPImports, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuOptionsTextDelims, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optPACPFields, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvAssets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvAssets As System.Windows.Forms.DataGridView
#End Region
End Class
End Namespace
