Namespace PT.NASSCO
Partial Class NASSCOUtility
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NASSCOUtility))
        Me.c1Tab = New C1.Win.C1Command.C1DockingTab
        Me.tpDataExchange = New C1.Win.C1Command.C1DockingTabPage
        Me.cmdConvert = New System.Windows.Forms.Button
        Me.lblPTFileExchange2 = New System.Windows.Forms.Label
        Me.cmdImport = New System.Windows.Forms.Button
        Me.cmdFileNew_NASSCOExchange = New System.Windows.Forms.Button
        Me.cmdValidateNASSCO = New System.Windows.Forms.Button
        Me.cmdValidatePT = New System.Windows.Forms.Button
        Me.txtFile_PTExchange = New System.Windows.Forms.TextBox
        Me.fraDuplicates = New System.Windows.Forms.GroupBox
        Me.optSkip = New System.Windows.Forms.RadioButton
        Me.optDuplicate = New System.Windows.Forms.RadioButton
        Me.optOverwrite = New System.Windows.Forms.RadioButton
        Me.optAsk = New System.Windows.Forms.RadioButton
        Me.lblDuplicates = New System.Windows.Forms.Label
        Me.chkAutoExportMulti = New System.Windows.Forms.CheckBox
        Me.fraInfrastructure = New System.Windows.Forms.GroupBox
        Me.optPipeline = New System.Windows.Forms.RadioButton
        Me.optMH = New System.Windows.Forms.RadioButton
        Me.fraExchangeType = New System.Windows.Forms.GroupBox
        Me.optExport = New System.Windows.Forms.RadioButton
        Me.optImport = New System.Windows.Forms.RadioButton
        Me.txtFile_NASSCOExchange = New System.Windows.Forms.TextBox
        Me.cmdExport = New System.Windows.Forms.Button
        Me.lblNASSCOFileExchange = New System.Windows.Forms.Label
        Me.lblPTFileExchange = New System.Windows.Forms.Label
        Me.cmdFileOpen_NASSCOExchange = New System.Windows.Forms.Button
        Me.cmdFileOpen_PTExchange = New System.Windows.Forms.Button
        Me.tpGrading = New C1.Win.C1Command.C1DockingTabPage
        Me.fraGradeOptions = New System.Windows.Forms.GroupBox
        Me.chkRegrade = New System.Windows.Forms.CheckBox
        Me.optGrade_PT = New System.Windows.Forms.RadioButton
        Me.optGrade_NASSCO = New System.Windows.Forms.RadioButton
        Me.optGrade_Both = New System.Windows.Forms.RadioButton
        Me.lblGrading = New System.Windows.Forms.Label
        Me.txtFile_NASSCOGrade = New System.Windows.Forms.TextBox
        Me.cmdGrade = New System.Windows.Forms.Button
        Me.txtFile_PTGrade = New System.Windows.Forms.TextBox
        Me.lblPTGrade = New System.Windows.Forms.Label
        Me.lblNASSCOGrade = New System.Windows.Forms.Label
        Me.cmdFileOpen_NASSCOGrade = New System.Windows.Forms.Button
        Me.cmdFileOpen_PTGrade = New System.Windows.Forms.Button
        Me.tpMedia = New C1.Win.C1Command.C1DockingTabPage
        Me.lblImporting = New System.Windows.Forms.Label
        Me.txtFolder_SnapshotArchive = New System.Windows.Forms.TextBox
        Me.fraMediaHandling = New System.Windows.Forms.GroupBox
        Me.chkRelativePaths = New System.Windows.Forms.CheckBox
        Me.optMedia_Move = New System.Windows.Forms.RadioButton
        Me.optMedia_Copy = New System.Windows.Forms.RadioButton
        Me.optMedia_Leave = New System.Windows.Forms.RadioButton
        Me.lblMediaHandling = New System.Windows.Forms.Label
        Me.txtFolder_VideoArchive = New System.Windows.Forms.TextBox
        Me.lblImportNote = New System.Windows.Forms.Label
        Me.lblSnapshotArchive = New System.Windows.Forms.Label
        Me.lblVideoArchive = New System.Windows.Forms.Label
        Me.cmdBFF_SnapshotArchive = New System.Windows.Forms.Button
        Me.cmdBFF_VideoArchive = New System.Windows.Forms.Button
        Me.tpCustom = New C1.Win.C1Command.C1DockingTabPage
        Me.lvwPACPCustomFields = New System.Windows.Forms.ListView
        Me.lblCheckmark = New System.Windows.Forms.Label
        Me.lblPACPCustom = New System.Windows.Forms.Label
        Me.tpOptions = New C1.Win.C1Command.C1DockingTabPage
        Me.grpBrilelio = New System.Windows.Forms.GroupBox
        Me.chkPipeSegmentApply = New System.Windows.Forms.CheckBox
        Me.chkIgnoreRimToInvertNegative = New System.Windows.Forms.CheckBox
        Me.chkIgnoreRimToInvertLarge = New System.Windows.Forms.CheckBox
        Me.fraExchangeVersions = New System.Windows.Forms.GroupBox
        Me.optv22 = New System.Windows.Forms.RadioButton
        Me.optv43 = New System.Windows.Forms.RadioButton
        Me.optv42 = New System.Windows.Forms.RadioButton
        Me.optv44 = New System.Windows.Forms.RadioButton
        Me.optV6 = New System.Windows.Forms.RadioButton
        Me.fraAutomationOptions = New System.Windows.Forms.GroupBox
        Me.chkAutoExport = New System.Windows.Forms.CheckBox
        Me.chkPACPAutoLog = New System.Windows.Forms.CheckBox
        Me.chkAutoClose = New System.Windows.Forms.CheckBox
        Me.fraExportOptions = New System.Windows.Forms.GroupBox
        Me.chkGrade4x = New System.Windows.Forms.CheckBox
        Me.chkExportVideoToConditions = New System.Windows.Forms.CheckBox
        Me.fraImportOptions = New System.Windows.Forms.GroupBox
        Me.chkImportStrict = New System.Windows.Forms.CheckBox
        Me.lblStrictValidation = New System.Windows.Forms.Label
        Me.tpAbout = New C1.Win.C1Command.C1DockingTabPage
        Me.lblPowers = New System.Windows.Forms.Label
        Me.lblLACPVersion = New System.Windows.Forms.Label
        Me.picLACP = New System.Windows.Forms.PictureBox
        Me.lblMACPVersion = New System.Windows.Forms.Label
        Me.picMACP = New System.Windows.Forms.PictureBox
        Me.lblPACPVersion = New System.Windows.Forms.Label
        Me.picPACP = New System.Windows.Forms.PictureBox
        Me.lblVersion = New System.Windows.Forms.Label
        Me.ApplicationTitle = New System.Windows.Forms.Label
        Me.imgPTLogo = New System.Windows.Forms.PictureBox
        Me.sbrMain = New System.Windows.Forms.StatusStrip
        Me.pnlStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.pgbExchange = New System.Windows.Forms.ToolStripProgressBar
        Me.pgbValiateStruct = New System.Windows.Forms.ToolStripProgressBar
        Me.pgbValidateProc = New System.Windows.Forms.ToolStripProgressBar
        Me.pgbGrade = New System.Windows.Forms.ToolStripProgressBar
        Me.pnlCancelExchange = New System.Windows.Forms.ToolStripStatusLabel
        Me.pnlCancelValidation = New System.Windows.Forms.ToolStripStatusLabel
        Me.imlNU = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlClose = New System.Windows.Forms.Panel
        Me.lnkValidationReport = New System.Windows.Forms.LinkLabel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.ofd = New System.Windows.Forms.OpenFileDialog
        Me.fbd = New System.Windows.Forms.FolderBrowserDialog
        Me.mnuPopupDebug = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuShellAppPath = New System.Windows.Forms.ToolStripMenuItem
        Me.c1PDF = New C1.C1Pdf.C1PdfDocument
        Me.iml32 = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.c1Tab, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.c1Tab.SuspendLayout()
        Me.tpDataExchange.SuspendLayout()
        Me.fraDuplicates.SuspendLayout()
        Me.fraInfrastructure.SuspendLayout()
        Me.fraExchangeType.SuspendLayout()
        Me.tpGrading.SuspendLayout()
        Me.fraGradeOptions.SuspendLayout()
        Me.tpMedia.SuspendLayout()
        Me.fraMediaHandling.SuspendLayout()
        Me.tpCustom.SuspendLayout()
        Me.tpOptions.SuspendLayout()
        Me.grpBrilelio.SuspendLayout()
        Me.fraExchangeVersions.SuspendLayout()
        Me.fraAutomationOptions.SuspendLayout()
        Me.fraExportOptions.SuspendLayout()
        Me.fraImportOptions.SuspendLayout()
        Me.tpAbout.SuspendLayout()
        CType(Me.picLACP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMACP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPACP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgPTLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sbrMain.SuspendLayout()
        Me.pnlClose.SuspendLayout()
        Me.mnuPopupDebug.SuspendLayout()
        Me.SuspendLayout()
        '
        'c1Tab
        '
        Me.c1Tab.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.c1Tab.Controls.Add(Me.tpDataExchange)
        Me.c1Tab.Controls.Add(Me.tpGrading)
        Me.c1Tab.Controls.Add(Me.tpMedia)
        Me.c1Tab.Controls.Add(Me.tpCustom)
        Me.c1Tab.Controls.Add(Me.tpOptions)
        Me.c1Tab.Controls.Add(Me.tpAbout)
        Me.c1Tab.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1Tab.Location = New System.Drawing.Point(13, 12)
        Me.c1Tab.Name = "c1Tab"
        Me.c1Tab.SelectedIndex = 5
        Me.c1Tab.Size = New System.Drawing.Size(810, 421)
        Me.c1Tab.TabIndex = 74
        Me.c1Tab.TabsSpacing = 5
        Me.c1Tab.TabStyle = CType(7, C1.Win.C1Command.TabStyleEnum)
        Me.c1Tab.VisualStyle = CType(4, C1.Win.C1Command.VisualStyle)
        Me.c1Tab.VisualStyleBase = CType(4, C1.Win.C1Command.VisualStyle)
        '
        'tpDataExchange
        '
        Me.tpDataExchange.Controls.Add(Me.cmdConvert)
        Me.tpDataExchange.Controls.Add(Me.lblPTFileExchange2)
        Me.tpDataExchange.Controls.Add(Me.cmdImport)
        Me.tpDataExchange.Controls.Add(Me.cmdFileNew_NASSCOExchange)
        Me.tpDataExchange.Controls.Add(Me.cmdValidateNASSCO)
        Me.tpDataExchange.Controls.Add(Me.cmdValidatePT)
        Me.tpDataExchange.Controls.Add(Me.txtFile_PTExchange)
        Me.tpDataExchange.Controls.Add(Me.fraDuplicates)
        Me.tpDataExchange.Controls.Add(Me.chkAutoExportMulti)
        Me.tpDataExchange.Controls.Add(Me.fraInfrastructure)
        Me.tpDataExchange.Controls.Add(Me.fraExchangeType)
        Me.tpDataExchange.Controls.Add(Me.txtFile_NASSCOExchange)
        Me.tpDataExchange.Controls.Add(Me.cmdExport)
        Me.tpDataExchange.Controls.Add(Me.lblNASSCOFileExchange)
        Me.tpDataExchange.Controls.Add(Me.lblPTFileExchange)
        Me.tpDataExchange.Controls.Add(Me.cmdFileOpen_NASSCOExchange)
        Me.tpDataExchange.Controls.Add(Me.cmdFileOpen_PTExchange)
        Me.tpDataExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpDataExchange.Location = New System.Drawing.Point(1, 27)
        Me.tpDataExchange.Name = "tpDataExchange"
        Me.tpDataExchange.Size = New System.Drawing.Size(808, 393)
        Me.tpDataExchange.TabIndex = 0
        Me.tpDataExchange.Text = "Data &Exchange"
        '
        'cmdConvert
        '
        Me.cmdConvert.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConvert.Location = New System.Drawing.Point(692, 340)
        Me.cmdConvert.Name = "cmdConvert"
        Me.cmdConvert.Size = New System.Drawing.Size(103, 30)
        Me.cmdConvert.TabIndex = 88
        Me.cmdConvert.Text = "&Convert"
        Me.cmdConvert.UseVisualStyleBackColor = False
        '
        'lblPTFileExchange2
        '
        Me.lblPTFileExchange2.AutoSize = True
        Me.lblPTFileExchange2.BackColor = System.Drawing.SystemColors.Control
        Me.lblPTFileExchange2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPTFileExchange2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPTFileExchange2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPTFileExchange2.Location = New System.Drawing.Point(151, 38)
        Me.lblPTFileExchange2.Name = "lblPTFileExchange2"
        Me.lblPTFileExchange2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPTFileExchange2.Size = New System.Drawing.Size(163, 15)
        Me.lblPTFileExchange2.TabIndex = 87
        Me.lblPTFileExchange2.Text = "(Usually an inspection library)"
        '
        'cmdImport
        '
        Me.cmdImport.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImport.Location = New System.Drawing.Point(583, 350)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(103, 30)
        Me.cmdImport.TabIndex = 86
        Me.cmdImport.Text = "&Import"
        Me.cmdImport.UseVisualStyleBackColor = False
        '
        'cmdFileNew_NASSCOExchange
        '
        Me.cmdFileNew_NASSCOExchange.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFileNew_NASSCOExchange.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFileNew_NASSCOExchange.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdFileNew_NASSCOExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFileNew_NASSCOExchange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFileNew_NASSCOExchange.Image = My.Resources.Resources.new16
        Me.cmdFileNew_NASSCOExchange.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdFileNew_NASSCOExchange.Location = New System.Drawing.Point(166, 108)
        Me.cmdFileNew_NASSCOExchange.Name = "cmdFileNew_NASSCOExchange"
        Me.cmdFileNew_NASSCOExchange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFileNew_NASSCOExchange.Size = New System.Drawing.Size(70, 26)
        Me.cmdFileNew_NASSCOExchange.TabIndex = 85
        Me.cmdFileNew_NASSCOExchange.Text = "New…"
        Me.cmdFileNew_NASSCOExchange.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdFileNew_NASSCOExchange.UseVisualStyleBackColor = False
        '
        'cmdValidateNASSCO
        '
        Me.cmdValidateNASSCO.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdValidateNASSCO.Image = My.Resources.Resources.check2
        Me.cmdValidateNASSCO.Location = New System.Drawing.Point(537, 141)
        Me.cmdValidateNASSCO.Name = "cmdValidateNASSCO"
        Me.cmdValidateNASSCO.Size = New System.Drawing.Size(30, 21)
        Me.cmdValidateNASSCO.TabIndex = 83
        Me.cmdValidateNASSCO.UseVisualStyleBackColor = True
        '
        'cmdValidatePT
        '
        Me.cmdValidatePT.FlatAppearance.BorderSize = 0
        Me.cmdValidatePT.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdValidatePT.Image = My.Resources.Resources.check2
        Me.cmdValidatePT.Location = New System.Drawing.Point(649, 76)
        Me.cmdValidatePT.Name = "cmdValidatePT"
        Me.cmdValidatePT.Size = New System.Drawing.Size(30, 22)
        Me.cmdValidatePT.TabIndex = 82
        Me.cmdValidatePT.UseVisualStyleBackColor = True
        '
        'txtFile_PTExchange
        '
        Me.txtFile_PTExchange.AcceptsReturn = True
        Me.txtFile_PTExchange.BackColor = System.Drawing.SystemColors.Window
        Me.txtFile_PTExchange.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFile_PTExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFile_PTExchange.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFile_PTExchange.Location = New System.Drawing.Point(61, 56)
        Me.txtFile_PTExchange.MaxLength = 0
        Me.txtFile_PTExchange.Name = "txtFile_PTExchange"
        Me.txtFile_PTExchange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFile_PTExchange.Size = New System.Drawing.Size(471, 23)
        Me.txtFile_PTExchange.TabIndex = 80
        '
        'fraDuplicates
        '
        Me.fraDuplicates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDuplicates.BackColor = System.Drawing.SystemColors.Control
        Me.fraDuplicates.Controls.Add(Me.optSkip)
        Me.fraDuplicates.Controls.Add(Me.optDuplicate)
        Me.fraDuplicates.Controls.Add(Me.optOverwrite)
        Me.fraDuplicates.Controls.Add(Me.optAsk)
        Me.fraDuplicates.Controls.Add(Me.lblDuplicates)
        Me.fraDuplicates.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraDuplicates.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraDuplicates.Location = New System.Drawing.Point(74, 194)
        Me.fraDuplicates.Name = "fraDuplicates"
        Me.fraDuplicates.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDuplicates.Size = New System.Drawing.Size(295, 203)
        Me.fraDuplicates.TabIndex = 79
        Me.fraDuplicates.TabStop = False
        Me.fraDuplicates.Text = "Duplicate Management"
        '
        'optSkip
        '
        Me.optSkip.BackColor = System.Drawing.SystemColors.Control
        Me.optSkip.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSkip.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSkip.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSkip.Location = New System.Drawing.Point(9, 98)
        Me.optSkip.Name = "optSkip"
        Me.optSkip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSkip.Size = New System.Drawing.Size(146, 21)
        Me.optSkip.TabIndex = 72
        Me.optSkip.Text = "&Skip the inspection"
        Me.optSkip.UseVisualStyleBackColor = False
        '
        'optDuplicate
        '
        Me.optDuplicate.BackColor = System.Drawing.SystemColors.Control
        Me.optDuplicate.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDuplicate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDuplicate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDuplicate.Location = New System.Drawing.Point(9, 75)
        Me.optDuplicate.Name = "optDuplicate"
        Me.optDuplicate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDuplicate.Size = New System.Drawing.Size(227, 21)
        Me.optDuplicate.TabIndex = 71
        Me.optDuplicate.Text = "&Duplicate the inspection"
        Me.optDuplicate.UseVisualStyleBackColor = False
        '
        'optOverwrite
        '
        Me.optOverwrite.BackColor = System.Drawing.SystemColors.Control
        Me.optOverwrite.Cursor = System.Windows.Forms.Cursors.Default
        Me.optOverwrite.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optOverwrite.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optOverwrite.Location = New System.Drawing.Point(9, 58)
        Me.optOverwrite.Name = "optOverwrite"
        Me.optOverwrite.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optOverwrite.Size = New System.Drawing.Size(240, 21)
        Me.optOverwrite.TabIndex = 70
        Me.optOverwrite.Text = "O&verwrite existing inspection data"
        Me.optOverwrite.UseVisualStyleBackColor = False
        '
        'optAsk
        '
        Me.optAsk.BackColor = System.Drawing.SystemColors.Control
        Me.optAsk.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAsk.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAsk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAsk.Location = New System.Drawing.Point(9, 130)
        Me.optAsk.Name = "optAsk"
        Me.optAsk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAsk.Size = New System.Drawing.Size(231, 21)
        Me.optAsk.TabIndex = 73
        Me.optAsk.Text = "As&k each time the situation occurs"
        Me.optAsk.UseVisualStyleBackColor = False
        '
        'lblDuplicates
        '
        Me.lblDuplicates.AutoSize = True
        Me.lblDuplicates.BackColor = System.Drawing.SystemColors.Control
        Me.lblDuplicates.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDuplicates.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDuplicates.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDuplicates.Location = New System.Drawing.Point(9, 20)
        Me.lblDuplicates.Name = "lblDuplicates"
        Me.lblDuplicates.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDuplicates.Size = New System.Drawing.Size(451, 15)
        Me.lblDuplicates.TabIndex = 74
        Me.lblDuplicates.Text = "When potential duplicates are found in the inspection collection, this utility sho" & _
            "uld…"
        '
        'chkAutoExportMulti
        '
        Me.chkAutoExportMulti.BackColor = System.Drawing.SystemColors.Control
        Me.chkAutoExportMulti.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoExportMulti.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoExportMulti.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoExportMulti.Location = New System.Drawing.Point(66, 162)
        Me.chkAutoExportMulti.Name = "chkAutoExportMulti"
        Me.chkAutoExportMulti.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAutoExportMulti.Size = New System.Drawing.Size(342, 25)
        Me.chkAutoExportMulti.TabIndex = 73
        Me.chkAutoExportMulti.Text = "&Automatically Export to this location."
        Me.chkAutoExportMulti.UseVisualStyleBackColor = False
        '
        'fraInfrastructure
        '
        Me.fraInfrastructure.BackColor = System.Drawing.SystemColors.Control
        Me.fraInfrastructure.Controls.Add(Me.optPipeline)
        Me.fraInfrastructure.Controls.Add(Me.optMH)
        Me.fraInfrastructure.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraInfrastructure.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraInfrastructure.Location = New System.Drawing.Point(438, 162)
        Me.fraInfrastructure.Name = "fraInfrastructure"
        Me.fraInfrastructure.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraInfrastructure.Size = New System.Drawing.Size(163, 80)
        Me.fraInfrastructure.TabIndex = 78
        Me.fraInfrastructure.TabStop = False
        Me.fraInfrastructure.Text = "Inspection Type"
        '
        'optPipeline
        '
        Me.optPipeline.AutoSize = True
        Me.optPipeline.BackColor = System.Drawing.SystemColors.Control
        Me.optPipeline.Cursor = System.Windows.Forms.Cursors.Default
        Me.optPipeline.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optPipeline.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optPipeline.Location = New System.Drawing.Point(13, 20)
        Me.optPipeline.Name = "optPipeline"
        Me.optPipeline.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optPipeline.Size = New System.Drawing.Size(142, 19)
        Me.optPipeline.TabIndex = 15
        Me.optPipeline.TabStop = True
        Me.optPipeline.Text = "&Pipeline (PACP•LACP)"
        Me.optPipeline.UseVisualStyleBackColor = False
        '
        'optMH
        '
        Me.optMH.AutoSize = True
        Me.optMH.BackColor = System.Drawing.SystemColors.Control
        Me.optMH.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMH.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMH.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMH.Location = New System.Drawing.Point(13, 43)
        Me.optMH.Name = "optMH"
        Me.optMH.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMH.Size = New System.Drawing.Size(117, 19)
        Me.optMH.TabIndex = 16
        Me.optMH.TabStop = True
        Me.optMH.Text = "Man&hole (MACP)"
        Me.optMH.UseVisualStyleBackColor = False
        '
        'fraExchangeType
        '
        Me.fraExchangeType.BackColor = System.Drawing.SystemColors.Control
        Me.fraExchangeType.Controls.Add(Me.optExport)
        Me.fraExchangeType.Controls.Add(Me.optImport)
        Me.fraExchangeType.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraExchangeType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraExchangeType.Location = New System.Drawing.Point(467, 257)
        Me.fraExchangeType.Name = "fraExchangeType"
        Me.fraExchangeType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraExchangeType.Size = New System.Drawing.Size(103, 72)
        Me.fraExchangeType.TabIndex = 77
        Me.fraExchangeType.TabStop = False
        Me.fraExchangeType.Text = "Exchange Type"
        '
        'optExport
        '
        Me.optExport.AutoSize = True
        Me.optExport.BackColor = System.Drawing.SystemColors.Control
        Me.optExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.optExport.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optExport.Location = New System.Drawing.Point(17, 18)
        Me.optExport.Name = "optExport"
        Me.optExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optExport.Size = New System.Drawing.Size(58, 19)
        Me.optExport.TabIndex = 18
        Me.optExport.TabStop = True
        Me.optExport.Text = "E&xport"
        Me.optExport.UseVisualStyleBackColor = False
        '
        'optImport
        '
        Me.optImport.AutoSize = True
        Me.optImport.BackColor = System.Drawing.SystemColors.Control
        Me.optImport.Cursor = System.Windows.Forms.Cursors.Default
        Me.optImport.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optImport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optImport.Location = New System.Drawing.Point(17, 42)
        Me.optImport.Name = "optImport"
        Me.optImport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optImport.Size = New System.Drawing.Size(61, 19)
        Me.optImport.TabIndex = 19
        Me.optImport.TabStop = True
        Me.optImport.Text = "&Import"
        Me.optImport.UseVisualStyleBackColor = False
        '
        'txtFile_NASSCOExchange
        '
        Me.txtFile_NASSCOExchange.AcceptsReturn = True
        Me.txtFile_NASSCOExchange.BackColor = System.Drawing.SystemColors.Window
        Me.txtFile_NASSCOExchange.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFile_NASSCOExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFile_NASSCOExchange.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFile_NASSCOExchange.Location = New System.Drawing.Point(66, 139)
        Me.txtFile_NASSCOExchange.MaxLength = 0
        Me.txtFile_NASSCOExchange.Name = "txtFile_NASSCOExchange"
        Me.txtFile_NASSCOExchange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFile_NASSCOExchange.Size = New System.Drawing.Size(359, 23)
        Me.txtFile_NASSCOExchange.TabIndex = 71
        '
        'cmdExport
        '
        Me.cmdExport.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExport.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExport.Location = New System.Drawing.Point(460, 351)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExport.Size = New System.Drawing.Size(106, 30)
        Me.cmdExport.TabIndex = 74
        Me.cmdExport.Text = "E&xport"
        Me.cmdExport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdExport.UseVisualStyleBackColor = False
        '
        'lblNASSCOFileExchange
        '
        Me.lblNASSCOFileExchange.AutoSize = True
        Me.lblNASSCOFileExchange.BackColor = System.Drawing.SystemColors.Control
        Me.lblNASSCOFileExchange.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNASSCOFileExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNASSCOFileExchange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNASSCOFileExchange.Location = New System.Drawing.Point(63, 93)
        Me.lblNASSCOFileExchange.Name = "lblNASSCOFileExchange"
        Me.lblNASSCOFileExchange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNASSCOFileExchange.Size = New System.Drawing.Size(61, 15)
        Me.lblNASSCOFileExchange.TabIndex = 76
        Me.lblNASSCOFileExchange.Text = "&PACP File:"
        '
        'lblPTFileExchange
        '
        Me.lblPTFileExchange.AutoSize = True
        Me.lblPTFileExchange.BackColor = System.Drawing.SystemColors.Control
        Me.lblPTFileExchange.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPTFileExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPTFileExchange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPTFileExchange.Location = New System.Drawing.Point(58, 38)
        Me.lblPTFileExchange.Name = "lblPTFileExchange"
        Me.lblPTFileExchange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPTFileExchange.Size = New System.Drawing.Size(80, 15)
        Me.lblPTFileExchange.TabIndex = 80
        Me.lblPTFileExchange.Text = "Pipe&Tech File:"
        '
        'cmdFileOpen_NASSCOExchange
        '
        Me.cmdFileOpen_NASSCOExchange.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFileOpen_NASSCOExchange.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFileOpen_NASSCOExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFileOpen_NASSCOExchange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFileOpen_NASSCOExchange.Image = CType(resources.GetObject("cmdFileOpen_NASSCOExchange.Image"), System.Drawing.Image)
        Me.cmdFileOpen_NASSCOExchange.Location = New System.Drawing.Point(66, 107)
        Me.cmdFileOpen_NASSCOExchange.Name = "cmdFileOpen_NASSCOExchange"
        Me.cmdFileOpen_NASSCOExchange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFileOpen_NASSCOExchange.Size = New System.Drawing.Size(77, 27)
        Me.cmdFileOpen_NASSCOExchange.TabIndex = 72
        Me.cmdFileOpen_NASSCOExchange.Text = "Select…"
        Me.cmdFileOpen_NASSCOExchange.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdFileOpen_NASSCOExchange.UseVisualStyleBackColor = False
        '
        'cmdFileOpen_PTExchange
        '
        Me.cmdFileOpen_PTExchange.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFileOpen_PTExchange.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFileOpen_PTExchange.FlatAppearance.BorderSize = 0
        Me.cmdFileOpen_PTExchange.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdFileOpen_PTExchange.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFileOpen_PTExchange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFileOpen_PTExchange.Image = CType(resources.GetObject("cmdFileOpen_PTExchange.Image"), System.Drawing.Image)
        Me.cmdFileOpen_PTExchange.Location = New System.Drawing.Point(546, 53)
        Me.cmdFileOpen_PTExchange.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdFileOpen_PTExchange.Name = "cmdFileOpen_PTExchange"
        Me.cmdFileOpen_PTExchange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFileOpen_PTExchange.Size = New System.Drawing.Size(77, 27)
        Me.cmdFileOpen_PTExchange.TabIndex = 81
        Me.cmdFileOpen_PTExchange.Text = "Select…"
        Me.cmdFileOpen_PTExchange.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdFileOpen_PTExchange.UseVisualStyleBackColor = False
        '
        'tpGrading
        '
        Me.tpGrading.Controls.Add(Me.fraGradeOptions)
        Me.tpGrading.Controls.Add(Me.txtFile_NASSCOGrade)
        Me.tpGrading.Controls.Add(Me.cmdGrade)
        Me.tpGrading.Controls.Add(Me.txtFile_PTGrade)
        Me.tpGrading.Controls.Add(Me.lblPTGrade)
        Me.tpGrading.Controls.Add(Me.lblNASSCOGrade)
        Me.tpGrading.Controls.Add(Me.cmdFileOpen_NASSCOGrade)
        Me.tpGrading.Controls.Add(Me.cmdFileOpen_PTGrade)
        Me.tpGrading.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpGrading.Location = New System.Drawing.Point(1, 27)
        Me.tpGrading.Name = "tpGrading"
        Me.tpGrading.Size = New System.Drawing.Size(808, 393)
        Me.tpGrading.TabIndex = 1
        Me.tpGrading.Text = "&Grading"
        '
        'fraGradeOptions
        '
        Me.fraGradeOptions.BackColor = System.Drawing.SystemColors.Control
        Me.fraGradeOptions.Controls.Add(Me.chkRegrade)
        Me.fraGradeOptions.Controls.Add(Me.optGrade_PT)
        Me.fraGradeOptions.Controls.Add(Me.optGrade_NASSCO)
        Me.fraGradeOptions.Controls.Add(Me.optGrade_Both)
        Me.fraGradeOptions.Controls.Add(Me.lblGrading)
        Me.fraGradeOptions.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraGradeOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraGradeOptions.Location = New System.Drawing.Point(80, 199)
        Me.fraGradeOptions.Name = "fraGradeOptions"
        Me.fraGradeOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraGradeOptions.Size = New System.Drawing.Size(240, 158)
        Me.fraGradeOptions.TabIndex = 64
        Me.fraGradeOptions.TabStop = False
        Me.fraGradeOptions.Text = "Grading Options"
        '
        'chkRegrade
        '
        Me.chkRegrade.BackColor = System.Drawing.SystemColors.Control
        Me.chkRegrade.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRegrade.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRegrade.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRegrade.Location = New System.Drawing.Point(22, 126)
        Me.chkRegrade.Name = "chkRegrade"
        Me.chkRegrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRegrade.Size = New System.Drawing.Size(206, 17)
        Me.chkRegrade.TabIndex = 69
        Me.chkRegrade.Text = "&Regrade All Inspections"
        Me.chkRegrade.UseVisualStyleBackColor = False
        '
        'optGrade_PT
        '
        Me.optGrade_PT.BackColor = System.Drawing.SystemColors.Control
        Me.optGrade_PT.Cursor = System.Windows.Forms.Cursors.Default
        Me.optGrade_PT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGrade_PT.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optGrade_PT.Location = New System.Drawing.Point(13, 43)
        Me.optGrade_PT.Name = "optGrade_PT"
        Me.optGrade_PT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optGrade_PT.Size = New System.Drawing.Size(206, 17)
        Me.optGrade_PT.TabIndex = 66
        Me.optGrade_PT.TabStop = True
        Me.optGrade_PT.Text = "Grade LorriLia Exchange File Only"
        Me.optGrade_PT.UseVisualStyleBackColor = False
        '
        'optGrade_NASSCO
        '
        Me.optGrade_NASSCO.BackColor = System.Drawing.SystemColors.Control
        Me.optGrade_NASSCO.Cursor = System.Windows.Forms.Cursors.Default
        Me.optGrade_NASSCO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGrade_NASSCO.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optGrade_NASSCO.Location = New System.Drawing.Point(13, 67)
        Me.optGrade_NASSCO.Name = "optGrade_NASSCO"
        Me.optGrade_NASSCO.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optGrade_NASSCO.Size = New System.Drawing.Size(206, 17)
        Me.optGrade_NASSCO.TabIndex = 67
        Me.optGrade_NASSCO.TabStop = True
        Me.optGrade_NASSCO.Text = "Grade Exchange Data File Only"
        Me.optGrade_NASSCO.UseVisualStyleBackColor = False
        '
        'optGrade_Both
        '
        Me.optGrade_Both.BackColor = System.Drawing.SystemColors.Control
        Me.optGrade_Both.Cursor = System.Windows.Forms.Cursors.Default
        Me.optGrade_Both.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGrade_Both.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optGrade_Both.Location = New System.Drawing.Point(13, 90)
        Me.optGrade_Both.Name = "optGrade_Both"
        Me.optGrade_Both.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optGrade_Both.Size = New System.Drawing.Size(206, 17)
        Me.optGrade_Both.TabIndex = 68
        Me.optGrade_Both.TabStop = True
        Me.optGrade_Both.Text = "Grade Both"
        Me.optGrade_Both.UseVisualStyleBackColor = False
        '
        'lblGrading
        '
        Me.lblGrading.AutoSize = True
        Me.lblGrading.BackColor = System.Drawing.SystemColors.Control
        Me.lblGrading.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGrading.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblGrading.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGrading.Location = New System.Drawing.Point(17, 16)
        Me.lblGrading.Name = "lblGrading"
        Me.lblGrading.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGrading.Size = New System.Drawing.Size(305, 13)
        Me.lblGrading.TabIndex = 70
        Me.lblGrading.Text = "When applying the PACP Grading algorithms, this utility should…"
        '
        'txtFile_NASSCOGrade
        '
        Me.txtFile_NASSCOGrade.AcceptsReturn = True
        Me.txtFile_NASSCOGrade.BackColor = System.Drawing.SystemColors.Window
        Me.txtFile_NASSCOGrade.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFile_NASSCOGrade.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFile_NASSCOGrade.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFile_NASSCOGrade.Location = New System.Drawing.Point(80, 163)
        Me.txtFile_NASSCOGrade.MaxLength = 0
        Me.txtFile_NASSCOGrade.Name = "txtFile_NASSCOGrade"
        Me.txtFile_NASSCOGrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFile_NASSCOGrade.Size = New System.Drawing.Size(437, 23)
        Me.txtFile_NASSCOGrade.TabIndex = 59
        '
        'cmdGrade
        '
        Me.cmdGrade.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGrade.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdGrade.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGrade.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdGrade.Location = New System.Drawing.Point(366, 345)
        Me.cmdGrade.Name = "cmdGrade"
        Me.cmdGrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdGrade.Size = New System.Drawing.Size(86, 22)
        Me.cmdGrade.TabIndex = 61
        Me.cmdGrade.Text = "Gra&de"
        Me.cmdGrade.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdGrade.UseVisualStyleBackColor = False
        '
        'txtFile_PTGrade
        '
        Me.txtFile_PTGrade.AcceptsReturn = True
        Me.txtFile_PTGrade.BackColor = System.Drawing.SystemColors.Window
        Me.txtFile_PTGrade.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFile_PTGrade.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFile_PTGrade.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFile_PTGrade.Location = New System.Drawing.Point(80, 89)
        Me.txtFile_PTGrade.MaxLength = 0
        Me.txtFile_PTGrade.Name = "txtFile_PTGrade"
        Me.txtFile_PTGrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFile_PTGrade.Size = New System.Drawing.Size(437, 23)
        Me.txtFile_PTGrade.TabIndex = 57
        '
        'lblPTGrade
        '
        Me.lblPTGrade.AutoSize = True
        Me.lblPTGrade.BackColor = System.Drawing.SystemColors.Control
        Me.lblPTGrade.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPTGrade.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPTGrade.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPTGrade.Location = New System.Drawing.Point(80, 69)
        Me.lblPTGrade.Name = "lblPTGrade"
        Me.lblPTGrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPTGrade.Size = New System.Drawing.Size(80, 15)
        Me.lblPTGrade.TabIndex = 63
        Me.lblPTGrade.Text = "Pipe&Tech File:"
        '
        'lblNASSCOGrade
        '
        Me.lblNASSCOGrade.AutoSize = True
        Me.lblNASSCOGrade.BackColor = System.Drawing.SystemColors.Control
        Me.lblNASSCOGrade.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNASSCOGrade.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNASSCOGrade.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNASSCOGrade.Location = New System.Drawing.Point(80, 140)
        Me.lblNASSCOGrade.Name = "lblNASSCOGrade"
        Me.lblNASSCOGrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNASSCOGrade.Size = New System.Drawing.Size(93, 15)
        Me.lblNASSCOGrade.TabIndex = 62
        Me.lblNASSCOGrade.Text = "PACP•LACP File:"
        '
        'cmdFileOpen_NASSCOGrade
        '
        Me.cmdFileOpen_NASSCOGrade.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFileOpen_NASSCOGrade.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFileOpen_NASSCOGrade.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFileOpen_NASSCOGrade.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFileOpen_NASSCOGrade.Image = CType(resources.GetObject("cmdFileOpen_NASSCOGrade.Image"), System.Drawing.Image)
        Me.cmdFileOpen_NASSCOGrade.Location = New System.Drawing.Point(524, 163)
        Me.cmdFileOpen_NASSCOGrade.Name = "cmdFileOpen_NASSCOGrade"
        Me.cmdFileOpen_NASSCOGrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFileOpen_NASSCOGrade.Size = New System.Drawing.Size(35, 22)
        Me.cmdFileOpen_NASSCOGrade.TabIndex = 60
        Me.cmdFileOpen_NASSCOGrade.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdFileOpen_NASSCOGrade.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdFileOpen_NASSCOGrade.UseVisualStyleBackColor = False
        '
        'cmdFileOpen_PTGrade
        '
        Me.cmdFileOpen_PTGrade.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFileOpen_PTGrade.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFileOpen_PTGrade.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFileOpen_PTGrade.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFileOpen_PTGrade.Image = CType(resources.GetObject("cmdFileOpen_PTGrade.Image"), System.Drawing.Image)
        Me.cmdFileOpen_PTGrade.Location = New System.Drawing.Point(532, 89)
        Me.cmdFileOpen_PTGrade.Name = "cmdFileOpen_PTGrade"
        Me.cmdFileOpen_PTGrade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFileOpen_PTGrade.Size = New System.Drawing.Size(35, 22)
        Me.cmdFileOpen_PTGrade.TabIndex = 58
        Me.cmdFileOpen_PTGrade.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdFileOpen_PTGrade.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdFileOpen_PTGrade.UseVisualStyleBackColor = False
        '
        'tpMedia
        '
        Me.tpMedia.Controls.Add(Me.lblImporting)
        Me.tpMedia.Controls.Add(Me.txtFolder_SnapshotArchive)
        Me.tpMedia.Controls.Add(Me.fraMediaHandling)
        Me.tpMedia.Controls.Add(Me.txtFolder_VideoArchive)
        Me.tpMedia.Controls.Add(Me.lblImportNote)
        Me.tpMedia.Controls.Add(Me.lblSnapshotArchive)
        Me.tpMedia.Controls.Add(Me.lblVideoArchive)
        Me.tpMedia.Controls.Add(Me.cmdBFF_SnapshotArchive)
        Me.tpMedia.Controls.Add(Me.cmdBFF_VideoArchive)
        Me.tpMedia.Location = New System.Drawing.Point(1, 27)
        Me.tpMedia.Name = "tpMedia"
        Me.tpMedia.Size = New System.Drawing.Size(808, 393)
        Me.tpMedia.TabIndex = 2
        Me.tpMedia.Text = "Media Ma&nagement"
        '
        'lblImporting
        '
        Me.lblImporting.AutoSize = True
        Me.lblImporting.BackColor = System.Drawing.SystemColors.Control
        Me.lblImporting.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblImporting.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblImporting.ForeColor = System.Drawing.Color.Red
        Me.lblImporting.Location = New System.Drawing.Point(368, 193)
        Me.lblImporting.Name = "lblImporting"
        Me.lblImporting.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblImporting.Size = New System.Drawing.Size(59, 16)
        Me.lblImporting.TabIndex = 71
        Me.lblImporting.Text = "importing"
        Me.lblImporting.Visible = False
        '
        'txtFolder_SnapshotArchive
        '
        Me.txtFolder_SnapshotArchive.AcceptsReturn = True
        Me.txtFolder_SnapshotArchive.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolder_SnapshotArchive.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolder_SnapshotArchive.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolder_SnapshotArchive.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolder_SnapshotArchive.Location = New System.Drawing.Point(92, 142)
        Me.txtFolder_SnapshotArchive.MaxLength = 0
        Me.txtFolder_SnapshotArchive.Name = "txtFolder_SnapshotArchive"
        Me.txtFolder_SnapshotArchive.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolder_SnapshotArchive.Size = New System.Drawing.Size(423, 23)
        Me.txtFolder_SnapshotArchive.TabIndex = 65
        '
        'fraMediaHandling
        '
        Me.fraMediaHandling.BackColor = System.Drawing.SystemColors.Control
        Me.fraMediaHandling.Controls.Add(Me.chkRelativePaths)
        Me.fraMediaHandling.Controls.Add(Me.optMedia_Move)
        Me.fraMediaHandling.Controls.Add(Me.optMedia_Copy)
        Me.fraMediaHandling.Controls.Add(Me.optMedia_Leave)
        Me.fraMediaHandling.Controls.Add(Me.lblMediaHandling)
        Me.fraMediaHandling.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraMediaHandling.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraMediaHandling.Location = New System.Drawing.Point(100, 218)
        Me.fraMediaHandling.Name = "fraMediaHandling"
        Me.fraMediaHandling.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraMediaHandling.Size = New System.Drawing.Size(355, 150)
        Me.fraMediaHandling.TabIndex = 67
        Me.fraMediaHandling.TabStop = False
        Me.fraMediaHandling.Text = "Media Handling"
        '
        'chkRelativePaths
        '
        Me.chkRelativePaths.BackColor = System.Drawing.SystemColors.Control
        Me.chkRelativePaths.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRelativePaths.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRelativePaths.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRelativePaths.Location = New System.Drawing.Point(13, 116)
        Me.chkRelativePaths.Name = "chkRelativePaths"
        Me.chkRelativePaths.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRelativePaths.Size = New System.Drawing.Size(150, 21)
        Me.chkRelativePaths.TabIndex = 70
        Me.chkRelativePaths.Text = "Use &Relative Paths"
        Me.chkRelativePaths.UseVisualStyleBackColor = False
        '
        'optMedia_Move
        '
        Me.optMedia_Move.BackColor = System.Drawing.SystemColors.Control
        Me.optMedia_Move.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMedia_Move.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMedia_Move.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMedia_Move.Location = New System.Drawing.Point(22, 53)
        Me.optMedia_Move.Name = "optMedia_Move"
        Me.optMedia_Move.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMedia_Move.Size = New System.Drawing.Size(121, 21)
        Me.optMedia_Move.TabIndex = 67
        Me.optMedia_Move.TabStop = True
        Me.optMedia_Move.Text = "&Move the files"
        Me.optMedia_Move.UseVisualStyleBackColor = False
        '
        'optMedia_Copy
        '
        Me.optMedia_Copy.BackColor = System.Drawing.SystemColors.Control
        Me.optMedia_Copy.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMedia_Copy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMedia_Copy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMedia_Copy.Location = New System.Drawing.Point(22, 73)
        Me.optMedia_Copy.Name = "optMedia_Copy"
        Me.optMedia_Copy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMedia_Copy.Size = New System.Drawing.Size(121, 21)
        Me.optMedia_Copy.TabIndex = 68
        Me.optMedia_Copy.TabStop = True
        Me.optMedia_Copy.Text = "Co&py the files"
        Me.optMedia_Copy.UseVisualStyleBackColor = False
        '
        'optMedia_Leave
        '
        Me.optMedia_Leave.BackColor = System.Drawing.SystemColors.Control
        Me.optMedia_Leave.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMedia_Leave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMedia_Leave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMedia_Leave.Location = New System.Drawing.Point(22, 93)
        Me.optMedia_Leave.Name = "optMedia_Leave"
        Me.optMedia_Leave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMedia_Leave.Size = New System.Drawing.Size(121, 21)
        Me.optMedia_Leave.TabIndex = 69
        Me.optMedia_Leave.TabStop = True
        Me.optMedia_Leave.Text = "&Leave the files"
        Me.optMedia_Leave.UseVisualStyleBackColor = False
        '
        'lblMediaHandling
        '
        Me.lblMediaHandling.AutoSize = True
        Me.lblMediaHandling.BackColor = System.Drawing.SystemColors.Control
        Me.lblMediaHandling.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMediaHandling.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblMediaHandling.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMediaHandling.Location = New System.Drawing.Point(13, 14)
        Me.lblMediaHandling.Name = "lblMediaHandling"
        Me.lblMediaHandling.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMediaHandling.Size = New System.Drawing.Size(377, 13)
        Me.lblMediaHandling.TabIndex = 71
        Me.lblMediaHandling.Text = "When media files are located during the data import process, this utility should…" & _
            ""
        '
        'txtFolder_VideoArchive
        '
        Me.txtFolder_VideoArchive.AcceptsReturn = True
        Me.txtFolder_VideoArchive.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolder_VideoArchive.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolder_VideoArchive.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolder_VideoArchive.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolder_VideoArchive.Location = New System.Drawing.Point(92, 91)
        Me.txtFolder_VideoArchive.MaxLength = 0
        Me.txtFolder_VideoArchive.Name = "txtFolder_VideoArchive"
        Me.txtFolder_VideoArchive.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolder_VideoArchive.Size = New System.Drawing.Size(423, 23)
        Me.txtFolder_VideoArchive.TabIndex = 63
        Me.txtFolder_VideoArchive.TabStop = False
        '
        'lblImportNote
        '
        Me.lblImportNote.BackColor = System.Drawing.SystemColors.Control
        Me.lblImportNote.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblImportNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblImportNote.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblImportNote.Location = New System.Drawing.Point(92, 174)
        Me.lblImportNote.Name = "lblImportNote"
        Me.lblImportNote.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblImportNote.Size = New System.Drawing.Size(419, 40)
        Me.lblImportNote.TabIndex = 70
        Me.lblImportNote.Text = "NOTE:  The media archives are only applicable when importing from the Exchange Da" & _
            "tabase into LorriLia."
        '
        'lblSnapshotArchive
        '
        Me.lblSnapshotArchive.BackColor = System.Drawing.SystemColors.Control
        Me.lblSnapshotArchive.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSnapshotArchive.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSnapshotArchive.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSnapshotArchive.Location = New System.Drawing.Point(83, 123)
        Me.lblSnapshotArchive.Name = "lblSnapshotArchive"
        Me.lblSnapshotArchive.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSnapshotArchive.Size = New System.Drawing.Size(138, 21)
        Me.lblSnapshotArchive.TabIndex = 69
        Me.lblSnapshotArchive.Text = "&Snapshot Archive:"
        '
        'lblVideoArchive
        '
        Me.lblVideoArchive.BackColor = System.Drawing.SystemColors.Control
        Me.lblVideoArchive.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVideoArchive.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVideoArchive.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVideoArchive.Location = New System.Drawing.Point(109, 68)
        Me.lblVideoArchive.Name = "lblVideoArchive"
        Me.lblVideoArchive.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVideoArchive.Size = New System.Drawing.Size(150, 17)
        Me.lblVideoArchive.TabIndex = 68
        Me.lblVideoArchive.Text = "&Video Archive:"
        '
        'cmdBFF_SnapshotArchive
        '
        Me.cmdBFF_SnapshotArchive.BackColor = System.Drawing.Color.Transparent
        Me.cmdBFF_SnapshotArchive.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBFF_SnapshotArchive.FlatAppearance.BorderSize = 0
        Me.cmdBFF_SnapshotArchive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBFF_SnapshotArchive.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBFF_SnapshotArchive.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBFF_SnapshotArchive.Image = CType(resources.GetObject("cmdBFF_SnapshotArchive.Image"), System.Drawing.Image)
        Me.cmdBFF_SnapshotArchive.Location = New System.Drawing.Point(531, 142)
        Me.cmdBFF_SnapshotArchive.Name = "cmdBFF_SnapshotArchive"
        Me.cmdBFF_SnapshotArchive.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBFF_SnapshotArchive.Size = New System.Drawing.Size(44, 25)
        Me.cmdBFF_SnapshotArchive.TabIndex = 66
        Me.cmdBFF_SnapshotArchive.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdBFF_SnapshotArchive.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdBFF_SnapshotArchive.UseVisualStyleBackColor = False
        '
        'cmdBFF_VideoArchive
        '
        Me.cmdBFF_VideoArchive.BackColor = System.Drawing.Color.Transparent
        Me.cmdBFF_VideoArchive.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBFF_VideoArchive.FlatAppearance.BorderSize = 0
        Me.cmdBFF_VideoArchive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBFF_VideoArchive.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBFF_VideoArchive.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBFF_VideoArchive.Image = CType(resources.GetObject("cmdBFF_VideoArchive.Image"), System.Drawing.Image)
        Me.cmdBFF_VideoArchive.Location = New System.Drawing.Point(531, 91)
        Me.cmdBFF_VideoArchive.Name = "cmdBFF_VideoArchive"
        Me.cmdBFF_VideoArchive.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBFF_VideoArchive.Size = New System.Drawing.Size(44, 25)
        Me.cmdBFF_VideoArchive.TabIndex = 64
        Me.cmdBFF_VideoArchive.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdBFF_VideoArchive.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdBFF_VideoArchive.UseVisualStyleBackColor = False
        '
        'tpCustom
        '
        Me.tpCustom.Controls.Add(Me.lvwPACPCustomFields)
        Me.tpCustom.Controls.Add(Me.lblCheckmark)
        Me.tpCustom.Controls.Add(Me.lblPACPCustom)
        Me.tpCustom.Location = New System.Drawing.Point(1, 27)
        Me.tpCustom.Name = "tpCustom"
        Me.tpCustom.Size = New System.Drawing.Size(808, 393)
        Me.tpCustom.TabIndex = 3
        Me.tpCustom.Text = "Custom Exchange &Fields"
        '
        'lvwPACPCustomFields
        '
        Me.lvwPACPCustomFields.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwPACPCustomFields.BackColor = System.Drawing.SystemColors.Window
        Me.lvwPACPCustomFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwPACPCustomFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwPACPCustomFields.LabelEdit = True
        Me.lvwPACPCustomFields.Location = New System.Drawing.Point(25, 48)
        Me.lvwPACPCustomFields.Name = "lvwPACPCustomFields"
        Me.lvwPACPCustomFields.Size = New System.Drawing.Size(892, 263)
        Me.lvwPACPCustomFields.TabIndex = 62
        Me.lvwPACPCustomFields.UseCompatibleStateImageBehavior = False
        '
        'lblCheckmark
        '
        Me.lblCheckmark.BackColor = System.Drawing.SystemColors.Control
        Me.lblCheckmark.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCheckmark.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCheckmark.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCheckmark.Location = New System.Drawing.Point(22, 326)
        Me.lblCheckmark.Name = "lblCheckmark"
        Me.lblCheckmark.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCheckmark.Size = New System.Drawing.Size(410, 22)
        Me.lblCheckmark.TabIndex = 64
        Me.lblCheckmark.Text = "A checkmark indicates the custom field data will be exchanged."
        '
        'lblPACPCustom
        '
        Me.lblPACPCustom.BackColor = System.Drawing.SystemColors.Control
        Me.lblPACPCustom.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPACPCustom.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPACPCustom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPACPCustom.Location = New System.Drawing.Point(22, 21)
        Me.lblPACPCustom.Name = "lblPACPCustom"
        Me.lblPACPCustom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPACPCustom.Size = New System.Drawing.Size(410, 25)
        Me.lblPACPCustom.TabIndex = 63
        Me.lblPACPCustom.Text = "The selected Exchange Database defines the following custom fields:"
        Me.lblPACPCustom.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tpOptions
        '
        Me.tpOptions.Controls.Add(Me.grpBrilelio)
        Me.tpOptions.Controls.Add(Me.fraExchangeVersions)
        Me.tpOptions.Controls.Add(Me.fraAutomationOptions)
        Me.tpOptions.Controls.Add(Me.fraExportOptions)
        Me.tpOptions.Controls.Add(Me.fraImportOptions)
        Me.tpOptions.Location = New System.Drawing.Point(1, 27)
        Me.tpOptions.Name = "tpOptions"
        Me.tpOptions.Size = New System.Drawing.Size(808, 393)
        Me.tpOptions.TabIndex = 4
        Me.tpOptions.Text = "&Options"
        '
        'grpBrilelio
        '
        Me.grpBrilelio.BackColor = System.Drawing.SystemColors.Control
        Me.grpBrilelio.Controls.Add(Me.chkPipeSegmentApply)
        Me.grpBrilelio.Controls.Add(Me.chkIgnoreRimToInvertNegative)
        Me.grpBrilelio.Controls.Add(Me.chkIgnoreRimToInvertLarge)
        Me.grpBrilelio.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpBrilelio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpBrilelio.Location = New System.Drawing.Point(447, 203)
        Me.grpBrilelio.Name = "grpBrilelio"
        Me.grpBrilelio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpBrilelio.Size = New System.Drawing.Size(410, 106)
        Me.grpBrilelio.TabIndex = 82
        Me.grpBrilelio.TabStop = False
        Me.grpBrilelio.Text = "City of Brilelio Custom Options"
        Me.grpBrilelio.Visible = False
        '
        'chkPipeSegmentApply
        '
        Me.chkPipeSegmentApply.BackColor = System.Drawing.SystemColors.Control
        Me.chkPipeSegmentApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPipeSegmentApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPipeSegmentApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPipeSegmentApply.Location = New System.Drawing.Point(13, 75)
        Me.chkPipeSegmentApply.Name = "chkPipeSegmentApply"
        Me.chkPipeSegmentApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPipeSegmentApply.Size = New System.Drawing.Size(377, 25)
        Me.chkPipeSegmentApply.TabIndex = 81
        Me.chkPipeSegmentApply.Text = "Apply Pipe Segment Reference to Compliance Report"
        Me.chkPipeSegmentApply.UseVisualStyleBackColor = False
        '
        'chkIgnoreRimToInvertNegative
        '
        Me.chkIgnoreRimToInvertNegative.BackColor = System.Drawing.SystemColors.Control
        Me.chkIgnoreRimToInvertNegative.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIgnoreRimToInvertNegative.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIgnoreRimToInvertNegative.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIgnoreRimToInvertNegative.Location = New System.Drawing.Point(13, 18)
        Me.chkIgnoreRimToInvertNegative.Name = "chkIgnoreRimToInvertNegative"
        Me.chkIgnoreRimToInvertNegative.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIgnoreRimToInvertNegative.Size = New System.Drawing.Size(391, 25)
        Me.chkIgnoreRimToInvertNegative.TabIndex = 45
        Me.chkIgnoreRimToInvertNegative.Text = "Ignore Negative Rim to Invert U/D values"
        Me.chkIgnoreRimToInvertNegative.UseVisualStyleBackColor = False
        '
        'chkIgnoreRimToInvertLarge
        '
        Me.chkIgnoreRimToInvertLarge.BackColor = System.Drawing.SystemColors.Control
        Me.chkIgnoreRimToInvertLarge.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIgnoreRimToInvertLarge.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIgnoreRimToInvertLarge.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIgnoreRimToInvertLarge.Location = New System.Drawing.Point(13, 46)
        Me.chkIgnoreRimToInvertLarge.Name = "chkIgnoreRimToInvertLarge"
        Me.chkIgnoreRimToInvertLarge.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIgnoreRimToInvertLarge.Size = New System.Drawing.Size(351, 25)
        Me.chkIgnoreRimToInvertLarge.TabIndex = 46
        Me.chkIgnoreRimToInvertLarge.Text = "Ignore Large Rim to Invert U/D values"
        Me.chkIgnoreRimToInvertLarge.UseVisualStyleBackColor = False
        '
        'fraExchangeVersions
        '
        Me.fraExchangeVersions.Controls.Add(Me.optv22)
        Me.fraExchangeVersions.Controls.Add(Me.optv43)
        Me.fraExchangeVersions.Controls.Add(Me.optv42)
        Me.fraExchangeVersions.Controls.Add(Me.optv44)
        Me.fraExchangeVersions.Controls.Add(Me.optV6)
        Me.fraExchangeVersions.Location = New System.Drawing.Point(490, 42)
        Me.fraExchangeVersions.Name = "fraExchangeVersions"
        Me.fraExchangeVersions.Size = New System.Drawing.Size(231, 130)
        Me.fraExchangeVersions.TabIndex = 77
        Me.fraExchangeVersions.TabStop = False
        Me.fraExchangeVersions.Text = "NASSCO Exchange Versions"
        '
        'optv22
        '
        Me.optv22.AutoSize = True
        Me.optv22.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optv22.Location = New System.Drawing.Point(30, 17)
        Me.optv22.Name = "optv22"
        Me.optv22.Size = New System.Drawing.Size(79, 19)
        Me.optv22.TabIndex = 54
        Me.optv22.TabStop = True
        Me.optv22.Text = "PACP v2.2"
        Me.optv22.UseVisualStyleBackColor = True
        '
        'optv43
        '
        Me.optv43.AutoSize = True
        Me.optv43.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optv43.Location = New System.Drawing.Point(30, 56)
        Me.optv43.Name = "optv43"
        Me.optv43.Size = New System.Drawing.Size(161, 19)
        Me.optv43.TabIndex = 53
        Me.optv43.TabStop = True
        Me.optv43.Text = "MACP v4.3.2, PACP v4.3.2"
        Me.optv43.UseVisualStyleBackColor = True
        '
        'optv42
        '
        Me.optv42.AutoSize = True
        Me.optv42.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optv42.Location = New System.Drawing.Point(30, 42)
        Me.optv42.Name = "optv42"
        Me.optv42.Size = New System.Drawing.Size(161, 19)
        Me.optv42.TabIndex = 52
        Me.optv42.TabStop = True
        Me.optv42.Text = "MACP v4.2.5, PACP v4.2.0"
        Me.optv42.UseVisualStyleBackColor = True
        '
        'optv44
        '
        Me.optv44.AutoSize = True
        Me.optv44.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optv44.Location = New System.Drawing.Point(30, 81)
        Me.optv44.Name = "optv44"
        Me.optv44.Size = New System.Drawing.Size(195, 19)
        Me.optv44.TabIndex = 51
        Me.optv44.TabStop = True
        Me.optv44.Text = "MACP v4.4.0, PACP-LACP v4.4.2"
        Me.optv44.UseVisualStyleBackColor = True
        '
        'optV6
        '
        Me.optV6.AutoSize = True
        Me.optV6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optV6.Location = New System.Drawing.Point(30, 106)
        Me.optV6.Name = "optV6"
        Me.optV6.Size = New System.Drawing.Size(193, 19)
        Me.optV6.TabIndex = 50
        Me.optV6.TabStop = True
        Me.optV6.Text = "MACP v6.0.x, PACP-LACP v6.0.x"
        Me.optV6.UseVisualStyleBackColor = True
        '
        'fraAutomationOptions
        '
        Me.fraAutomationOptions.BackColor = System.Drawing.SystemColors.Control
        Me.fraAutomationOptions.Controls.Add(Me.chkAutoExport)
        Me.fraAutomationOptions.Controls.Add(Me.chkPACPAutoLog)
        Me.fraAutomationOptions.Controls.Add(Me.chkAutoClose)
        Me.fraAutomationOptions.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraAutomationOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraAutomationOptions.Location = New System.Drawing.Point(18, 289)
        Me.fraAutomationOptions.Name = "fraAutomationOptions"
        Me.fraAutomationOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraAutomationOptions.Size = New System.Drawing.Size(410, 106)
        Me.fraAutomationOptions.TabIndex = 76
        Me.fraAutomationOptions.TabStop = False
        Me.fraAutomationOptions.Text = "Automation Options"
        '
        'chkAutoExport
        '
        Me.chkAutoExport.BackColor = System.Drawing.SystemColors.Control
        Me.chkAutoExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoExport.Location = New System.Drawing.Point(13, 75)
        Me.chkAutoExport.Name = "chkAutoExport"
        Me.chkAutoExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAutoExport.Size = New System.Drawing.Size(377, 25)
        Me.chkAutoExport.TabIndex = 81
        Me.chkAutoExport.Text = "&AutoExport Exchange File to Inspection Folder"
        Me.chkAutoExport.UseVisualStyleBackColor = False
        '
        'chkPACPAutoLog
        '
        Me.chkPACPAutoLog.BackColor = System.Drawing.SystemColors.Control
        Me.chkPACPAutoLog.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPACPAutoLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPACPAutoLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPACPAutoLog.Location = New System.Drawing.Point(13, 18)
        Me.chkPACPAutoLog.Name = "chkPACPAutoLog"
        Me.chkPACPAutoLog.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPACPAutoLog.Size = New System.Drawing.Size(391, 25)
        Me.chkPACPAutoLog.TabIndex = 45
        Me.chkPACPAutoLog.Text = "Enforce Access Point and &Water Level (MWL) coding conventions."
        Me.chkPACPAutoLog.UseVisualStyleBackColor = False
        '
        'chkAutoClose
        '
        Me.chkAutoClose.BackColor = System.Drawing.SystemColors.Control
        Me.chkAutoClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoClose.Location = New System.Drawing.Point(13, 46)
        Me.chkAutoClose.Name = "chkAutoClose"
        Me.chkAutoClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAutoClose.Size = New System.Drawing.Size(351, 25)
        Me.chkAutoClose.TabIndex = 46
        Me.chkAutoClose.Text = "Prevent Or&phaned Continuous Defects"
        Me.chkAutoClose.UseVisualStyleBackColor = False
        '
        'fraExportOptions
        '
        Me.fraExportOptions.BackColor = System.Drawing.SystemColors.Control
        Me.fraExportOptions.Controls.Add(Me.chkGrade4x)
        Me.fraExportOptions.Controls.Add(Me.chkExportVideoToConditions)
        Me.fraExportOptions.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraExportOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraExportOptions.Location = New System.Drawing.Point(18, 30)
        Me.fraExportOptions.Name = "fraExportOptions"
        Me.fraExportOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraExportOptions.Size = New System.Drawing.Size(465, 142)
        Me.fraExportOptions.TabIndex = 75
        Me.fraExportOptions.TabStop = False
        Me.fraExportOptions.Text = "Export Options"
        '
        'chkGrade4x
        '
        Me.chkGrade4x.BackColor = System.Drawing.SystemColors.Control
        Me.chkGrade4x.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkGrade4x.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGrade4x.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkGrade4x.Location = New System.Drawing.Point(13, 78)
        Me.chkGrade4x.Name = "chkGrade4x"
        Me.chkGrade4x.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkGrade4x.Size = New System.Drawing.Size(342, 21)
        Me.chkGrade4x.TabIndex = 45
        Me.chkGrade4x.Text = "Export Gra&de scores to Custom fields"
        Me.chkGrade4x.UseVisualStyleBackColor = False
        '
        'chkExportVideoToConditions
        '
        Me.chkExportVideoToConditions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExportVideoToConditions.BackColor = System.Drawing.SystemColors.Control
        Me.chkExportVideoToConditions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkExportVideoToConditions.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExportVideoToConditions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkExportVideoToConditions.Location = New System.Drawing.Point(13, 47)
        Me.chkExportVideoToConditions.Name = "chkExportVideoToConditions"
        Me.chkExportVideoToConditions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkExportVideoToConditions.Size = New System.Drawing.Size(446, 25)
        Me.chkExportVideoToConditions.TabIndex = 44
        Me.chkExportVideoToConditions.Text = "Export &Video Filenames to [Media Conditions] table"
        Me.chkExportVideoToConditions.UseVisualStyleBackColor = False
        '
        'fraImportOptions
        '
        Me.fraImportOptions.BackColor = System.Drawing.SystemColors.Control
        Me.fraImportOptions.Controls.Add(Me.chkImportStrict)
        Me.fraImportOptions.Controls.Add(Me.lblStrictValidation)
        Me.fraImportOptions.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraImportOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraImportOptions.Location = New System.Drawing.Point(18, 179)
        Me.fraImportOptions.Name = "fraImportOptions"
        Me.fraImportOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraImportOptions.Size = New System.Drawing.Size(410, 103)
        Me.fraImportOptions.TabIndex = 74
        Me.fraImportOptions.TabStop = False
        Me.fraImportOptions.Text = "Validation Options"
        Me.fraImportOptions.Visible = False
        '
        'chkImportStrict
        '
        Me.chkImportStrict.BackColor = System.Drawing.SystemColors.Control
        Me.chkImportStrict.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkImportStrict.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkImportStrict.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkImportStrict.Location = New System.Drawing.Point(13, 24)
        Me.chkImportStrict.Name = "chkImportStrict"
        Me.chkImportStrict.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkImportStrict.Size = New System.Drawing.Size(377, 17)
        Me.chkImportStrict.TabIndex = 44
        Me.chkImportStrict.Text = "&Strict Validation"
        Me.chkImportStrict.UseVisualStyleBackColor = False
        '
        'lblStrictValidation
        '
        Me.lblStrictValidation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStrictValidation.AutoSize = True
        Me.lblStrictValidation.BackColor = System.Drawing.SystemColors.Control
        Me.lblStrictValidation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStrictValidation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblStrictValidation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStrictValidation.Location = New System.Drawing.Point(34, 47)
        Me.lblStrictValidation.MaximumSize = New System.Drawing.Size(370, 0)
        Me.lblStrictValidation.Name = "lblStrictValidation"
        Me.lblStrictValidation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStrictValidation.Size = New System.Drawing.Size(369, 39)
        Me.lblStrictValidation.TabIndex = 73
        Me.lblStrictValidation.Text = "Enabling Strict Validation will expand the import test for logical, conventional," & _
            " and procedural consistency with the PACP Reference Manual.  Some warnings may b" & _
            "e debatable or open to interpretation."
        '
        'tpAbout
        '
        Me.tpAbout.CaptionText = "About"
        Me.tpAbout.Controls.Add(Me.lblPowers)
        Me.tpAbout.Controls.Add(Me.lblLACPVersion)
        Me.tpAbout.Controls.Add(Me.picLACP)
        Me.tpAbout.Controls.Add(Me.lblMACPVersion)
        Me.tpAbout.Controls.Add(Me.picMACP)
        Me.tpAbout.Controls.Add(Me.lblPACPVersion)
        Me.tpAbout.Controls.Add(Me.picPACP)
        Me.tpAbout.Controls.Add(Me.lblVersion)
        Me.tpAbout.Controls.Add(Me.ApplicationTitle)
        Me.tpAbout.Controls.Add(Me.imgPTLogo)
        Me.tpAbout.Image = CType(resources.GetObject("tpAbout.Image"), System.Drawing.Image)
        Me.tpAbout.Location = New System.Drawing.Point(1, 27)
        Me.tpAbout.Name = "tpAbout"
        Me.tpAbout.Size = New System.Drawing.Size(808, 393)
        Me.tpAbout.TabIndex = 5
        Me.tpAbout.Text = "About"
        '
        'lblPowers
        '
        Me.lblPowers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPowers.AutoSize = True
        Me.lblPowers.Location = New System.Drawing.Point(696, 366)
        Me.lblPowers.Name = "lblPowers"
        Me.lblPowers.Size = New System.Drawing.Size(98, 15)
        Me.lblPowers.TabIndex = mcSmallButtonWidth
        Me.lblPowers.Text = "Admin Functions"
        '
        'lblLACPVersion
        '
        Me.lblLACPVersion.AutoSize = True
        Me.lblLACPVersion.Location = New System.Drawing.Point(481, 366)
        Me.lblLACPVersion.Name = "lblLACPVersion"
        Me.lblLACPVersion.Size = New System.Drawing.Size(30, 15)
        Me.lblLACPVersion.TabIndex = 31
        Me.lblLACPVersion.Text = "v6.0"
        '
        'picLACP
        '
        Me.picLACP.BackColor = System.Drawing.Color.Transparent
        Me.picLACP.Image = CType(resources.GetObject("picLACP.Image"), System.Drawing.Image)
        Me.picLACP.Location = New System.Drawing.Point(438, 253)
        Me.picLACP.Name = "picLACP"
        Me.picLACP.Size = New System.Drawing.Size(96, 96)
        Me.picLACP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picLACP.TabIndex = 30
        Me.picLACP.TabStop = False
        '
        'lblMACPVersion
        '
        Me.lblMACPVersion.AutoSize = True
        Me.lblMACPVersion.Location = New System.Drawing.Point(349, 354)
        Me.lblMACPVersion.Name = "lblMACPVersion"
        Me.lblMACPVersion.Size = New System.Drawing.Size(30, 15)
        Me.lblMACPVersion.TabIndex = 29
        Me.lblMACPVersion.Text = "v6.0"
        '
        'picMACP
        '
        Me.picMACP.BackColor = System.Drawing.Color.Transparent
        Me.picMACP.Image = CType(resources.GetObject("picMACP.Image"), System.Drawing.Image)
        Me.picMACP.Location = New System.Drawing.Point(316, 253)
        Me.picMACP.Name = "picMACP"
        Me.picMACP.Size = New System.Drawing.Size(96, 96)
        Me.picMACP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picMACP.TabIndex = 28
        Me.picMACP.TabStop = False
        '
        'lblPACPVersion
        '
        Me.lblPACPVersion.AutoSize = True
        Me.lblPACPVersion.Location = New System.Drawing.Point(51, 354)
        Me.lblPACPVersion.Name = "lblPACPVersion"
        Me.lblPACPVersion.Size = New System.Drawing.Size(30, 15)
        Me.lblPACPVersion.TabIndex = 27
        Me.lblPACPVersion.Text = "v6.0"
        '
        'picPACP
        '
        Me.picPACP.BackColor = System.Drawing.Color.Transparent
        Me.picPACP.Image = CType(resources.GetObject("picPACP.Image"), System.Drawing.Image)
        Me.picPACP.Location = New System.Drawing.Point(58, 253)
        Me.picPACP.Name = "picPACP"
        Me.picPACP.Size = New System.Drawing.Size(96, 96)
        Me.picPACP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picPACP.TabIndex = 26
        Me.picPACP.TabStop = False
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Location = New System.Drawing.Point(294, 161)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(64, 18)
        Me.lblVersion.TabIndex = 25
        Me.lblVersion.Text = "lblVersion"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ApplicationTitle
        '
        Me.ApplicationTitle.Location = New System.Drawing.Point(147, 178)
        Me.ApplicationTitle.Name = "ApplicationTitle"
        Me.ApplicationTitle.Size = New System.Drawing.Size(255, 18)
        Me.ApplicationTitle.TabIndex = 24
        Me.ApplicationTitle.Text = "Application Title"
        '
        'imgPTLogo
        '
        Me.imgPTLogo.BackColor = System.Drawing.Color.Transparent
        Me.imgPTLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgPTLogo.Image = CType(resources.GetObject("imgPTLogo.Image"), System.Drawing.Image)
        Me.imgPTLogo.Location = New System.Drawing.Point(129, 35)
        Me.imgPTLogo.Name = "imgPTLogo"
        Me.imgPTLogo.Size = New System.Drawing.Size(390, 122)
        Me.imgPTLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgPTLogo.TabIndex = 12
        Me.imgPTLogo.TabStop = False
        '
        'sbrMain
        '
        Me.sbrMain.AutoSize = False
        Me.sbrMain.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sbrMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pnlStatus, Me.pgbExchange, Me.pgbValiateStruct, Me.pgbValidateProc, Me.pgbGrade, Me.pnlCancelExchange, Me.pnlCancelValidation})
        Me.sbrMain.Location = New System.Drawing.Point(0, 540)
        Me.sbrMain.Name = "sbrMain"
        Me.sbrMain.Padding = New System.Windows.Forms.Padding(1, 0, 15, 0)
        Me.sbrMain.Size = New System.Drawing.Size(835, 27)
        Me.sbrMain.TabIndex = 75
        Me.sbrMain.Text = "sbrMain"
        '
        'pnlStatus
        '
        Me.pnlStatus.DoubleClickEnabled = True
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(677, 22)
        Me.pnlStatus.Spring = True
        Me.pnlStatus.Text = "Status"
        Me.pnlStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pgbExchange
        '
        Me.pgbExchange.Margin = New System.Windows.Forms.Padding(1, 4, 1, 4)
        Me.pgbExchange.Name = "pgbExchange"
        Me.pgbExchange.Size = New System.Drawing.Size(106, 19)
        Me.pgbExchange.ToolTipText = "Exchange"
        Me.pgbExchange.Visible = False
        '
        'pgbValiateStruct
        '
        Me.pgbValiateStruct.AutoToolTip = True
        Me.pgbValiateStruct.Margin = New System.Windows.Forms.Padding(1, 4, 1, 4)
        Me.pgbValiateStruct.Name = "pgbValiateStruct"
        Me.pgbValiateStruct.Size = New System.Drawing.Size(106, 19)
        Me.pgbValiateStruct.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbValiateStruct.ToolTipText = "Structural"
        Me.pgbValiateStruct.Visible = False
        '
        'pgbValidateProc
        '
        Me.pgbValidateProc.Margin = New System.Windows.Forms.Padding(1, 4, 1, 4)
        Me.pgbValidateProc.Name = "pgbValidateProc"
        Me.pgbValidateProc.Size = New System.Drawing.Size(106, 19)
        Me.pgbValidateProc.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbValidateProc.ToolTipText = "Procedural"
        Me.pgbValidateProc.Visible = False
        '
        'pgbGrade
        '
        Me.pgbGrade.Margin = New System.Windows.Forms.Padding(1, 4, 1, 4)
        Me.pgbGrade.Name = "pgbGrade"
        Me.pgbGrade.Size = New System.Drawing.Size(106, 19)
        Me.pgbGrade.ToolTipText = "Grading"
        Me.pgbGrade.Visible = False
        '
        'pnlCancelExchange
        '
        Me.pnlCancelExchange.AutoSize = False
        Me.pnlCancelExchange.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.pnlCancelExchange.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.pnlCancelExchange.ForeColor = System.Drawing.Color.Red
        Me.pnlCancelExchange.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.pnlCancelExchange.Name = "pnlCancelExchange"
        Me.pnlCancelExchange.Size = New System.Drawing.Size(64, 21)
        Me.pnlCancelExchange.Text = "Cancel"
        '
        'pnlCancelValidation
        '
        Me.pnlCancelValidation.AutoSize = False
        Me.pnlCancelValidation.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.pnlCancelValidation.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.pnlCancelValidation.ForeColor = System.Drawing.Color.DarkRed
        Me.pnlCancelValidation.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.pnlCancelValidation.Name = "pnlCancelValidation"
        Me.pnlCancelValidation.Size = New System.Drawing.Size(64, 21)
        Me.pnlCancelValidation.Text = "Cancel"
        '
        'imlNU
        '
        Me.imlNU.ImageStream = CType(resources.GetObject("imlNU.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlNU.TransparentColor = System.Drawing.Color.Silver
        Me.imlNU.Images.SetKeyName(0, "Skip")
        Me.imlNU.Images.SetKeyName(1, "Overwrite")
        Me.imlNU.Images.SetKeyName(2, "New")
        Me.imlNU.Images.SetKeyName(3, "Video")
        Me.imlNU.Images.SetKeyName(4, "Calc2")
        Me.imlNU.Images.SetKeyName(5, "Calc")
        Me.imlNU.Images.SetKeyName(6, "Export")
        Me.imlNU.Images.SetKeyName(7, "Segment")
        Me.imlNU.Images.SetKeyName(8, "info16.png")
        Me.imlNU.Images.SetKeyName(9, "wait16.png")
        Me.imlNU.Images.SetKeyName(10, "error16.png")
        Me.imlNU.Images.SetKeyName(11, "Warning16.png")
        '
        'pnlClose
        '
        Me.pnlClose.Controls.Add(Me.lnkValidationReport)
        Me.pnlClose.Controls.Add(Me.cmdClose)
        Me.pnlClose.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlClose.Location = New System.Drawing.Point(0, 499)
        Me.pnlClose.Name = "pnlClose"
        Me.pnlClose.Padding = New System.Windows.Forms.Padding(4)
        Me.pnlClose.Size = New System.Drawing.Size(835, 41)
        Me.pnlClose.TabIndex = 84
        '
        'lnkValidationReport
        '
        Me.lnkValidationReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkValidationReport.AutoSize = True
        Me.lnkValidationReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkValidationReport.Location = New System.Drawing.Point(6, 14)
        Me.lnkValidationReport.Name = "lnkValidationReport"
        Me.lnkValidationReport.Size = New System.Drawing.Size(136, 18)
        Me.lnkValidationReport.TabIndex = 85
        Me.lnkValidationReport.TabStop = True
        Me.lnkValidationReport.Text = "Compliance Report"
        Me.lnkValidationReport.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdClose.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(731, 4)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(100, 33)
        Me.cmdClose.TabIndex = 84
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'mnuPopupDebug
        '
        Me.mnuPopupDebug.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShellAppPath})
        Me.mnuPopupDebug.Name = "mnuPopupDebug"
        Me.mnuPopupDebug.Size = New System.Drawing.Size(219, 26)
        '
        'mnuShellAppPath
        '
        Me.mnuShellAppPath.Name = "mnuShellAppPath"
        Me.mnuShellAppPath.Size = New System.Drawing.Size(218, 22)
        Me.mnuShellAppPath.Text = "Open Application Directory"
        '
        'iml32
        '
        Me.iml32.ImageStream = CType(resources.GetObject("iml32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml32.TransparentColor = System.Drawing.Color.Transparent
        Me.iml32.Images.SetKeyName(0, "error32.png")
        '
        'NASSCOUtility
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(835, 567)
        Me.Controls.Add(Me.c1Tab)
        Me.Controls.Add(Me.pnlClose)
        Me.Controls.Add(Me.sbrMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NASSCOUtility"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "NASSCO Utility v6"
        CType(Me.c1Tab, System.ComponentModel.ISupportInitialize).EndInit()
        Me.c1Tab.ResumeLayout(False)
        Me.tpDataExchange.ResumeLayout(False)
        Me.tpDataExchange.PerformLayout()
        Me.fraDuplicates.ResumeLayout(False)
        Me.fraDuplicates.PerformLayout()
        Me.fraInfrastructure.ResumeLayout(False)
        Me.fraInfrastructure.PerformLayout()
        Me.fraExchangeType.ResumeLayout(False)
        Me.fraExchangeType.PerformLayout()
        Me.tpGrading.ResumeLayout(False)
        Me.tpGrading.PerformLayout()
        Me.fraGradeOptions.ResumeLayout(False)
        Me.fraGradeOptions.PerformLayout()
        Me.tpMedia.ResumeLayout(False)
        Me.tpMedia.PerformLayout()
        Me.fraMediaHandling.ResumeLayout(False)
        Me.fraMediaHandling.PerformLayout()
        Me.tpCustom.ResumeLayout(False)
        Me.tpOptions.ResumeLayout(False)
        Me.grpBrilelio.ResumeLayout(False)
        Me.fraExchangeVersions.ResumeLayout(False)
        Me.fraExchangeVersions.PerformLayout()
        Me.fraAutomationOptions.ResumeLayout(False)
        Me.fraExportOptions.ResumeLayout(False)
        Me.fraImportOptions.ResumeLayout(False)
        Me.fraImportOptions.PerformLayout()
        Me.tpAbout.ResumeLayout(False)
        Me.tpAbout.PerformLayout()
        CType(Me.picLACP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMACP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPACP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgPTLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sbrMain.ResumeLayout(False)
        Me.sbrMain.PerformLayout()
        Me.pnlClose.ResumeLayout(False)
        Me.pnlClose.PerformLayout()
        Me.mnuPopupDebug.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
