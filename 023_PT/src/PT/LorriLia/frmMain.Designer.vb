Namespace PT.LorriLia
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.fbd = New System.Windows.Forms.FolderBrowserDialog()
        Me.ssMain = New System.Windows.Forms.StatusStrip()
        Me.pnlStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pgbMerge = New System.Windows.Forms.ToolStripProgressBar()
        Me.pgbTransfer = New System.Windows.Forms.ToolStripProgressBar()
        Me.pgbStatus = New System.Windows.Forms.ToolStripProgressBar()
        Me.pnlInspCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pnlAbort = New System.Windows.Forms.ToolStripStatusLabel()
        Me.imlInspections = New System.Windows.Forms.ImageList(Me.components)
        Me.cmnuArchiveDir = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpenArchiveDirectory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClearArchiveField = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuLibraryField = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpenLibraryDir = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClearLibraryField = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuText = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuTextCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTextPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuInspections = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpenInspectionFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRestoreToNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuStagingPaths = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpenStagingPath = New System.Windows.Forms.ToolStripMenuItem()
        Me.fraInspections = New System.Windows.Forms.GroupBox()
        Me.cboTemplateFilter = New PT.BRAREZA.PTComboBox()
        Me.lblTemplateFilter = New System.Windows.Forms.Label()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.lvwInspections = New System.Windows.Forms.ListView()
        Me.ofd = New System.Windows.Forms.OpenFileDialog()
        Me.cmdTransferSelected = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.fraRemoteStagingPaths = New System.Windows.Forms.GroupBox()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.lvwStagingPaths = New System.Windows.Forms.ListView()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.fraArchiveLocation = New System.Windows.Forms.GroupBox()
        Me.pnlCompatibilityWarning = New System.Windows.Forms.Panel()
        Me.lblCompatibilityWarning0 = New System.Windows.Forms.Label()
        Me.picWarning = New System.Windows.Forms.PictureBox()
        Me.lblCompatibilityWarning = New System.Windows.Forms.Label()
        Me.lblArchiveDir = New System.Windows.Forms.Label()
        Me.lblLibrary = New System.Windows.Forms.Label()
        Me.cmdArchiveDir = New System.Windows.Forms.Button()
        Me.txtArchiveDir = New System.Windows.Forms.TextBox()
        Me.txtLibrary = New System.Windows.Forms.TextBox()
        Me.cmdLibraryPath = New System.Windows.Forms.Button()
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsbOptions = New System.Windows.Forms.ToolStripButton()
        Me.tsddDev = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuDevShellLib = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLibraryAddField = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLibrarySep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLibraryUpdateStructure = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLibraryMerge = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLibraryUndoLibraryChange = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLibrarySep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLibraryStatusCheck = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbFindInspections = New System.Windows.Forms.ToolStripButton()
        Me.tsbStatusCheck = New System.Windows.Forms.ToolStripButton()
        Me.tsbHelp = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuHelpSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSep = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpShellLogFlow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpShellLogCustom = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpShellLogUI = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSepLog = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbDebug = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuDebugPGBToggle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugPGBTransferToggle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugSetTemplateFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugShowHardwareID = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugShowAppPath = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugSetArchive = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugVersionToggle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugSizeWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugSize1024 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugSize800 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugSize720 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugSep = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDebugUnloadTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.imlToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.AHKStatus = New System.Windows.Forms.Button()
        Me.picToolbarDB = New System.Windows.Forms.PictureBox()
        Me.picToolbarTransferActive = New System.Windows.Forms.PictureBox()
        Me.picToolbarTranferDisabled = New System.Windows.Forms.PictureBox()
        Me.wrkProcess = New System.ComponentModel.BackgroundWorker()
        Me.ssMain.SuspendLayout()
        Me.cmnuArchiveDir.SuspendLayout()
        Me.cmnuLibraryField.SuspendLayout()
        Me.cmnuText.SuspendLayout()
        Me.cmnuInspections.SuspendLayout()
        Me.cmnuStagingPaths.SuspendLayout()
        Me.fraInspections.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.fraRemoteStagingPaths.SuspendLayout()
        Me.fraArchiveLocation.SuspendLayout()
        Me.pnlCompatibilityWarning.SuspendLayout()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsMain.SuspendLayout()
        CType(Me.picToolbarDB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picToolbarTransferActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picToolbarTranferDisabled, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ssMain
        '
        Me.ssMain.AutoSize = False
        Me.ssMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pnlStatus, Me.pgbMerge, Me.pgbTransfer, Me.pgbStatus, Me.pnlInspCount, Me.pnlAbort})
        Me.ssMain.Location = New System.Drawing.Point(0, 551)
        Me.ssMain.Name = "ssMain"
        Me.ssMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.ssMain.Size = New System.Drawing.Size(816, 28)
        Me.ssMain.TabIndex = 2
        Me.ssMain.Text = "StatusStrip1"
        '
        'pnlStatus
        '
        Me.pnlStatus.DoubleClickEnabled = True
        Me.pnlStatus.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(306, 23)
        Me.pnlStatus.Spring = True
        Me.pnlStatus.Text = "Status"
        Me.pnlStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pgbMerge
        '
        Me.pgbMerge.AutoSize = False
        Me.pgbMerge.Name = "pgbMerge"
        Me.pgbMerge.Size = New System.Drawing.Size(93, 22)
        Me.pgbMerge.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbMerge.ToolTipText = "Merging…"
        '
        'pgbTransfer
        '
        Me.pgbTransfer.AutoSize = False
        Me.pgbTransfer.AutoToolTip = True
        Me.pgbTransfer.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pgbTransfer.Name = "pgbTransfer"
        Me.pgbTransfer.RightToLeftLayout = True
        Me.pgbTransfer.Size = New System.Drawing.Size(93, 22)
        Me.pgbTransfer.Step = 1
        Me.pgbTransfer.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbTransfer.ToolTipText = "Searching..."
        '
        'pgbStatus
        '
        Me.pgbStatus.AutoSize = False
        Me.pgbStatus.Name = "pgbStatus"
        Me.pgbStatus.Size = New System.Drawing.Size(93, 22)
        Me.pgbStatus.Step = 1
        Me.pgbStatus.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbStatus.ToolTipText = "Refreshing..."
        '
        'pnlInspCount
        '
        Me.pnlInspCount.AutoSize = False
        Me.pnlInspCount.Name = "pnlInspCount"
        Me.pnlInspCount.Size = New System.Drawing.Size(160, 23)
        Me.pnlInspCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlAbort
        '
        Me.pnlAbort.AutoSize = False
        Me.pnlAbort.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.pnlAbort.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.pnlAbort.Name = "pnlAbort"
        Me.pnlAbort.Size = New System.Drawing.Size(50, 23)
        Me.pnlAbort.Text = "Abort"
        '
        'imlInspections
        '
        Me.imlInspections.ImageStream = CType(resources.GetObject("imlInspections.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlInspections.TransparentColor = System.Drawing.Color.Transparent
        Me.imlInspections.Images.SetKeyName(0, "Log")
        Me.imlInspections.Images.SetKeyName(1, "Arrow")
        Me.imlInspections.Images.SetKeyName(2, "CopiedC")
        Me.imlInspections.Images.SetKeyName(3, "Missing")
        Me.imlInspections.Images.SetKeyName(4, "Find")
        Me.imlInspections.Images.SetKeyName(5, "ExclamationC")
        Me.imlInspections.Images.SetKeyName(6, "NewC")
        Me.imlInspections.Images.SetKeyName(7, "Move")
        Me.imlInspections.Images.SetKeyName(8, "ExclamationD")
        Me.imlInspections.Images.SetKeyName(9, "GrayPipe")
        Me.imlInspections.Images.SetKeyName(10, "Deleted")
        Me.imlInspections.Images.SetKeyName(11, "RedPipe")
        Me.imlInspections.Images.SetKeyName(12, "GreenPipe")
        Me.imlInspections.Images.SetKeyName(13, "Unknown")
        Me.imlInspections.Images.SetKeyName(14, "dev24a.ico")
        Me.imlInspections.Images.SetKeyName(15, "options.ico")
        Me.imlInspections.Images.SetKeyName(16, "Bullet.png")
        Me.imlInspections.Images.SetKeyName(17, "StatusCheck")
        Me.imlInspections.Images.SetKeyName(18, "AquaPipe")
        Me.imlInspections.Images.SetKeyName(19, "GoldPipe")
        Me.imlInspections.Images.SetKeyName(20, "BluePipe")
        Me.imlInspections.Images.SetKeyName(21, "GrayMH")
        Me.imlInspections.Images.SetKeyName(22, "BlueMH")
        Me.imlInspections.Images.SetKeyName(23, "RedMH")
        Me.imlInspections.Images.SetKeyName(24, "GreenMH")
        '
        'cmnuArchiveDir
        '
        Me.cmnuArchiveDir.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenArchiveDirectory, Me.mnuClearArchiveField})
        Me.cmnuArchiveDir.Name = "ContextMenuStrip3"
        Me.cmnuArchiveDir.Size = New System.Drawing.Size(198, 48)
        '
        'mnuOpenArchiveDirectory
        '
        Me.mnuOpenArchiveDirectory.Image = CType(resources.GetObject("mnuOpenArchiveDirectory.Image"), System.Drawing.Image)
        Me.mnuOpenArchiveDirectory.Name = "mnuOpenArchiveDirectory"
        Me.mnuOpenArchiveDirectory.Size = New System.Drawing.Size(197, 22)
        Me.mnuOpenArchiveDirectory.Text = "&Open Archive Directory"
        '
        'mnuClearArchiveField
        '
        Me.mnuClearArchiveField.Image = CType(resources.GetObject("mnuClearArchiveField.Image"), System.Drawing.Image)
        Me.mnuClearArchiveField.Name = "mnuClearArchiveField"
        Me.mnuClearArchiveField.Size = New System.Drawing.Size(197, 22)
        Me.mnuClearArchiveField.Text = "Clear Field"
        '
        'cmnuLibraryField
        '
        Me.cmnuLibraryField.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenLibraryDir, Me.mnuClearLibraryField})
        Me.cmnuLibraryField.Name = "cmnuLibraryField"
        Me.cmnuLibraryField.Size = New System.Drawing.Size(194, 48)
        '
        'mnuOpenLibraryDir
        '
        Me.mnuOpenLibraryDir.Image = CType(resources.GetObject("mnuOpenLibraryDir.Image"), System.Drawing.Image)
        Me.mnuOpenLibraryDir.Name = "mnuOpenLibraryDir"
        Me.mnuOpenLibraryDir.Size = New System.Drawing.Size(193, 22)
        Me.mnuOpenLibraryDir.Text = "Open Library Directory"
        '
        'mnuClearLibraryField
        '
        Me.mnuClearLibraryField.Image = CType(resources.GetObject("mnuClearLibraryField.Image"), System.Drawing.Image)
        Me.mnuClearLibraryField.Name = "mnuClearLibraryField"
        Me.mnuClearLibraryField.Size = New System.Drawing.Size(193, 22)
        Me.mnuClearLibraryField.Text = "Clear Field"
        '
        'cmnuText
        '
        Me.cmnuText.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTextCopy, Me.mnuTextPaste})
        Me.cmnuText.Name = "mnuText"
        Me.cmnuText.Size = New System.Drawing.Size(145, 48)
        '
        'mnuTextCopy
        '
        Me.mnuTextCopy.Name = "mnuTextCopy"
        Me.mnuTextCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnuTextCopy.Size = New System.Drawing.Size(144, 22)
        Me.mnuTextCopy.Text = "Copy"
        '
        'mnuTextPaste
        '
        Me.mnuTextPaste.Name = "mnuTextPaste"
        Me.mnuTextPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mnuTextPaste.Size = New System.Drawing.Size(144, 22)
        Me.mnuTextPaste.Text = "Paste"
        '
        'cmnuInspections
        '
        Me.cmnuInspections.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenInspectionFolder, Me.mnuRestoreToNew, Me.ToolStripMenuItem1, Me.mnuRefresh})
        Me.cmnuInspections.Name = "ContextMenuStrip1"
        Me.cmnuInspections.Size = New System.Drawing.Size(198, 76)
        '
        'mnuOpenInspectionFolder
        '
        Me.mnuOpenInspectionFolder.Image = CType(resources.GetObject("mnuOpenInspectionFolder.Image"), System.Drawing.Image)
        Me.mnuOpenInspectionFolder.Name = "mnuOpenInspectionFolder"
        Me.mnuOpenInspectionFolder.Size = New System.Drawing.Size(197, 22)
        Me.mnuOpenInspectionFolder.Text = "&Open Inspection Folder"
        '
        'mnuRestoreToNew
        '
        Me.mnuRestoreToNew.Name = "mnuRestoreToNew"
        Me.mnuRestoreToNew.Size = New System.Drawing.Size(197, 22)
        Me.mnuRestoreToNew.Text = "Restore Status to &New"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(194, 6)
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Name = "mnuRefresh"
        Me.mnuRefresh.Size = New System.Drawing.Size(197, 22)
        Me.mnuRefresh.Text = "&Refresh"
        '
        'cmnuStagingPaths
        '
        Me.cmnuStagingPaths.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenStagingPath})
        Me.cmnuStagingPaths.Name = "ContextMenuStrip2"
        Me.cmnuStagingPaths.Size = New System.Drawing.Size(174, 26)
        '
        'mnuOpenStagingPath
        '
        Me.mnuOpenStagingPath.Image = CType(resources.GetObject("mnuOpenStagingPath.Image"), System.Drawing.Image)
        Me.mnuOpenStagingPath.Name = "mnuOpenStagingPath"
        Me.mnuOpenStagingPath.Size = New System.Drawing.Size(173, 22)
        Me.mnuOpenStagingPath.Text = "&Open Staging Path"
        '
        'fraInspections
        '
        Me.fraInspections.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraInspections.Controls.Add(Me.cboTemplateFilter)
        Me.fraInspections.Controls.Add(Me.lblTemplateFilter)
        Me.fraInspections.Controls.Add(Me.cmdRefresh)
        Me.fraInspections.Controls.Add(Me.lvwInspections)
        Me.fraInspections.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraInspections.ForeColor = System.Drawing.SystemColors.InfoText
        Me.fraInspections.Location = New System.Drawing.Point(10, 155)
        Me.fraInspections.Name = "fraInspections"
        Me.fraInspections.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraInspections.Size = New System.Drawing.Size(797, 352)
        Me.fraInspections.TabIndex = 1
        Me.fraInspections.TabStop = False
        Me.fraInspections.Text = "Inspections"
        '
        'cboTemplateFilter
        '
        Me.cboTemplateFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboTemplateFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemplateFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboTemplateFilter.FormattingEnabled = True
        Me.cboTemplateFilter.Location = New System.Drawing.Point(115, 319)
        Me.cboTemplateFilter.Name = "cboTemplateFilter"
        Me.cboTemplateFilter.Size = New System.Drawing.Size(166, 23)
        Me.cboTemplateFilter.TabIndex = 27
        '
        'lblTemplateFilter
        '
        Me.lblTemplateFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTemplateFilter.AutoSize = True
        Me.lblTemplateFilter.Location = New System.Drawing.Point(17, 321)
        Me.lblTemplateFilter.Name = "lblTemplateFilter"
        Me.lblTemplateFilter.Size = New System.Drawing.Size(89, 15)
        Me.lblTemplateFilter.TabIndex = 3
        Me.lblTemplateFilter.Text = "Template Filter:"
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefresh.Image = CType(resources.GetObject("cmdRefresh.Image"), System.Drawing.Image)
        Me.cmdRefresh.Location = New System.Drawing.Point(681, 313)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(108, 28)
        Me.cmdRefresh.TabIndex = 3
        Me.cmdRefresh.Text = "Refresh Status"
        Me.cmdRefresh.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'lvwInspections
        '
        Me.lvwInspections.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwInspections.ContextMenuStrip = Me.cmnuInspections
        Me.lvwInspections.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwInspections.Location = New System.Drawing.Point(14, 19)
        Me.lvwInspections.Name = "lvwInspections"
        Me.lvwInspections.Size = New System.Drawing.Size(775, 288)
        Me.lvwInspections.TabIndex = 0
        Me.lvwInspections.UseCompatibleStateImageBehavior = False
        '
        'ofd
        '
        Me.ofd.FileName = "OpenFileDialog1"
        '
        'cmdTransferSelected
        '
        Me.cmdTransferSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTransferSelected.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTransferSelected.Location = New System.Drawing.Point(455, 511)
        Me.cmdTransferSelected.Name = "cmdTransferSelected"
        Me.cmdTransferSelected.Size = New System.Drawing.Size(172, 32)
        Me.cmdTransferSelected.TabIndex = 1
        Me.cmdTransferSelected.Text = "Transfer &Selected Inspections"
        Me.cmdTransferSelected.UseVisualStyleBackColor = True
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCopy.Location = New System.Drawing.Point(635, 511)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(172, 32)
        Me.cmdCopy.TabIndex = 0
        Me.cmdCopy.Text = "Transfer &All New Inspections"
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(10, 30)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.fraRemoteStagingPaths)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.fraArchiveLocation)
        Me.SplitContainer1.Size = New System.Drawing.Size(797, 118)
        Me.SplitContainer1.SplitterDistance = 250
        Me.SplitContainer1.SplitterWidth = 3
        Me.SplitContainer1.TabIndex = 22
        '
        'fraRemoteStagingPaths
        '
        Me.fraRemoteStagingPaths.Controls.Add(Me.cmdRemove)
        Me.fraRemoteStagingPaths.Controls.Add(Me.lvwStagingPaths)
        Me.fraRemoteStagingPaths.Controls.Add(Me.cmdAdd)
        Me.fraRemoteStagingPaths.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraRemoteStagingPaths.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraRemoteStagingPaths.ForeColor = System.Drawing.SystemColors.InfoText
        Me.fraRemoteStagingPaths.Location = New System.Drawing.Point(0, 0)
        Me.fraRemoteStagingPaths.Name = "fraRemoteStagingPaths"
        Me.fraRemoteStagingPaths.Size = New System.Drawing.Size(250, 118)
        Me.fraRemoteStagingPaths.TabIndex = 26
        Me.fraRemoteStagingPaths.TabStop = False
        Me.fraRemoteStagingPaths.Text = "Staging Paths"
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemove.Location = New System.Drawing.Point(85, 85)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(72, 28)
        Me.cmdRemove.TabIndex = 2
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'lvwStagingPaths
        '
        Me.lvwStagingPaths.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwStagingPaths.ContextMenuStrip = Me.cmnuStagingPaths
        Me.lvwStagingPaths.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwStagingPaths.FullRowSelect = True
        Me.lvwStagingPaths.HideSelection = False
        Me.lvwStagingPaths.Location = New System.Drawing.Point(6, 22)
        Me.lvwStagingPaths.Name = "lvwStagingPaths"
        Me.lvwStagingPaths.Scrollable = False
        Me.lvwStagingPaths.Size = New System.Drawing.Size(238, 57)
        Me.lvwStagingPaths.TabIndex = 0
        Me.lvwStagingPaths.UseCompatibleStateImageBehavior = False
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.Location = New System.Drawing.Point(6, 85)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(72, 28)
        Me.cmdAdd.TabIndex = 1
        Me.cmdAdd.Text = "&Add…"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'fraArchiveLocation
        '
        Me.fraArchiveLocation.Controls.Add(Me.pnlCompatibilityWarning)
        Me.fraArchiveLocation.Controls.Add(Me.lblArchiveDir)
        Me.fraArchiveLocation.Controls.Add(Me.lblLibrary)
        Me.fraArchiveLocation.Controls.Add(Me.cmdArchiveDir)
        Me.fraArchiveLocation.Controls.Add(Me.txtArchiveDir)
        Me.fraArchiveLocation.Controls.Add(Me.txtLibrary)
        Me.fraArchiveLocation.Controls.Add(Me.cmdLibraryPath)
        Me.fraArchiveLocation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraArchiveLocation.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraArchiveLocation.ForeColor = System.Drawing.SystemColors.InfoText
        Me.fraArchiveLocation.Location = New System.Drawing.Point(0, 0)
        Me.fraArchiveLocation.Name = "fraArchiveLocation"
        Me.fraArchiveLocation.Size = New System.Drawing.Size(544, 118)
        Me.fraArchiveLocation.TabIndex = 1
        Me.fraArchiveLocation.TabStop = False
        Me.fraArchiveLocation.Text = "LorriLia Archive Location"
        '
        'pnlCompatibilityWarning
        '
        Me.pnlCompatibilityWarning.Controls.Add(Me.lblCompatibilityWarning0)
        Me.pnlCompatibilityWarning.Controls.Add(Me.picWarning)
        Me.pnlCompatibilityWarning.Controls.Add(Me.lblCompatibilityWarning)
        Me.pnlCompatibilityWarning.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCompatibilityWarning.Location = New System.Drawing.Point(3, 97)
        Me.pnlCompatibilityWarning.Name = "pnlCompatibilityWarning"
        Me.pnlCompatibilityWarning.Size = New System.Drawing.Size(538, 18)
        Me.pnlCompatibilityWarning.TabIndex = 9
        Me.pnlCompatibilityWarning.Visible = False
        '
        'lblCompatibilityWarning0
        '
        Me.lblCompatibilityWarning0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCompatibilityWarning0.AutoSize = True
        Me.lblCompatibilityWarning0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCompatibilityWarning0.Location = New System.Drawing.Point(126, 2)
        Me.lblCompatibilityWarning0.Name = "lblCompatibilityWarning0"
        Me.lblCompatibilityWarning0.Size = New System.Drawing.Size(130, 15)
        Me.lblCompatibilityWarning0.TabIndex = 11
        Me.lblCompatibilityWarning0.Text = "Compatibility Warning:"
        '
        'picWarning
        '
        Me.picWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picWarning.Image = CType(resources.GetObject("picWarning.Image"), System.Drawing.Image)
        Me.picWarning.Location = New System.Drawing.Point(107, 5)
        Me.picWarning.Name = "picWarning"
        Me.picWarning.Size = New System.Drawing.Size(16, 16)
        Me.picWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picWarning.TabIndex = 10
        Me.picWarning.TabStop = False
        '
        'lblCompatibilityWarning
        '
        Me.lblCompatibilityWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCompatibilityWarning.AutoSize = True
        Me.lblCompatibilityWarning.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompatibilityWarning.Location = New System.Drawing.Point(265, 2)
        Me.lblCompatibilityWarning.Name = "lblCompatibilityWarning"
        Me.lblCompatibilityWarning.Size = New System.Drawing.Size(267, 15)
        Me.lblCompatibilityWarning.TabIndex = 9
        Me.lblCompatibilityWarning.Text = "Template Name and Library Name do not match."
        '
        'lblArchiveDir
        '
        Me.lblArchiveDir.AutoSize = True
        Me.lblArchiveDir.ContextMenuStrip = Me.cmnuArchiveDir
        Me.lblArchiveDir.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArchiveDir.Location = New System.Drawing.Point(13, 68)
        Me.lblArchiveDir.Name = "lblArchiveDir"
        Me.lblArchiveDir.Size = New System.Drawing.Size(101, 15)
        Me.lblArchiveDir.TabIndex = 7
        Me.lblArchiveDir.Text = "Archive Directory:"
        '
        'lblLibrary
        '
        Me.lblLibrary.AutoSize = True
        Me.lblLibrary.ContextMenuStrip = Me.cmnuLibraryField
        Me.lblLibrary.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLibrary.Location = New System.Drawing.Point(13, 32)
        Me.lblLibrary.Name = "lblLibrary"
        Me.lblLibrary.Size = New System.Drawing.Size(98, 15)
        Me.lblLibrary.TabIndex = 6
        Me.lblLibrary.Text = "LorriLia Library:"
        '
        'cmdArchiveDir
        '
        Me.cmdArchiveDir.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdArchiveDir.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArchiveDir.Image = CType(resources.GetObject("cmdArchiveDir.Image"), System.Drawing.Image)
        Me.cmdArchiveDir.Location = New System.Drawing.Point(492, 62)
        Me.cmdArchiveDir.Name = "cmdArchiveDir"
        Me.cmdArchiveDir.Size = New System.Drawing.Size(45, 26)
        Me.cmdArchiveDir.TabIndex = 5
        Me.cmdArchiveDir.UseVisualStyleBackColor = True
        '
        'txtArchiveDir
        '
        Me.txtArchiveDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtArchiveDir.ContextMenuStrip = Me.cmnuText
        Me.txtArchiveDir.ContextMenu = Nothing ' Mono's TextBox has its own menu, which it shows before ContextMenuStrip
        Me.txtArchiveDir.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArchiveDir.Location = New System.Drawing.Point(120, 64)
        Me.txtArchiveDir.Multiline = True
        Me.txtArchiveDir.Name = "txtArchiveDir"
        Me.txtArchiveDir.ReadOnly = True
        Me.txtArchiveDir.ShortcutsEnabled = False
        Me.txtArchiveDir.Size = New System.Drawing.Size(367, 25)
        Me.txtArchiveDir.TabIndex = 4
        '
        'txtLibrary
        '
        Me.txtLibrary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLibrary.Enabled = False
        Me.txtLibrary.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLibrary.Location = New System.Drawing.Point(120, 31)
        Me.txtLibrary.Multiline = True
        Me.txtLibrary.Name = "txtLibrary"
        Me.txtLibrary.ReadOnly = True
        Me.txtLibrary.Size = New System.Drawing.Size(367, 25)
        Me.txtLibrary.TabIndex = 1
        Me.txtLibrary.WordWrap = False
        '
        'cmdLibraryPath
        '
        Me.cmdLibraryPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLibraryPath.Enabled = False
        Me.cmdLibraryPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLibraryPath.Image = CType(resources.GetObject("cmdLibraryPath.Image"), System.Drawing.Image)
        Me.cmdLibraryPath.Location = New System.Drawing.Point(492, 29)
        Me.cmdLibraryPath.Name = "cmdLibraryPath"
        Me.cmdLibraryPath.Size = New System.Drawing.Size(45, 26)
        Me.cmdLibraryPath.TabIndex = 2
        Me.cmdLibraryPath.UseVisualStyleBackColor = True
        '
        'tsMain
        '
        Me.tsMain.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbOptions, Me.tsddDev, Me.tsbFindInspections, Me.tsbStatusCheck, Me.tsbHelp, Me.tsbDebug})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Padding = New System.Windows.Forms.Padding(8, 0, 1, 0)
        Me.tsMain.ShowItemToolTips = False
        Me.tsMain.Size = New System.Drawing.Size(816, 31)
        Me.tsMain.TabIndex = 23
        Me.tsMain.Text = "ToolStrip1"
        '
        'tsbOptions
        '
        Me.tsbOptions.Image = CType(resources.GetObject("tsbOptions.Image"), System.Drawing.Image)
        Me.tsbOptions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOptions.Name = "tsbOptions"
        Me.tsbOptions.Size = New System.Drawing.Size(77, 28)
        Me.tsbOptions.Text = "Options"
        Me.tsbOptions.ToolTipText = "Open Transfer Options Dialog"
        '
        'tsddDev
        '
        Me.tsddDev.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDevShellLib, Me.mnuLibraryAddField, Me.mnuLibrarySep1, Me.mnuLibraryUpdateStructure, Me.mnuLibraryMerge, Me.mnuLibraryUndoLibraryChange, Me.mnuLibrarySep2, Me.mnuLibraryStatusCheck})
        Me.tsddDev.Image = My.Resources.Resources.db24
        Me.tsddDev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddDev.Name = "tsddDev"
        Me.tsddDev.Size = New System.Drawing.Size(80, 28)
        Me.tsddDev.Text = "Library"
        '
        'mnuDevShellLib
        '
        Me.mnuDevShellLib.Name = "mnuDevShellLib"
        Me.mnuDevShellLib.Size = New System.Drawing.Size(195, 22)
        Me.mnuDevShellLib.Text = "Open Library in &Access"
        '
        'mnuLibraryAddField
        '
        Me.mnuLibraryAddField.Name = "mnuLibraryAddField"
        Me.mnuLibraryAddField.Size = New System.Drawing.Size(195, 22)
        Me.mnuLibraryAddField.Text = "&Add Field…"
        '
        'mnuLibrarySep1
        '
        Me.mnuLibrarySep1.Name = "mnuLibrarySep1"
        Me.mnuLibrarySep1.Size = New System.Drawing.Size(192, 6)
        '
        'mnuLibraryUpdateStructure
        '
        Me.mnuLibraryUpdateStructure.Name = "mnuLibraryUpdateStructure"
        Me.mnuLibraryUpdateStructure.Size = New System.Drawing.Size(195, 22)
        Me.mnuLibraryUpdateStructure.Text = "Update Structure…"
        '
        'mnuLibraryMerge
        '
        Me.mnuLibraryMerge.Name = "mnuLibraryMerge"
        Me.mnuLibraryMerge.Size = New System.Drawing.Size(195, 22)
        Me.mnuLibraryMerge.Text = "Merge…"
        '
        'mnuLibraryUndoLibraryChange
        '
        Me.mnuLibraryUndoLibraryChange.Name = "mnuLibraryUndoLibraryChange"
        Me.mnuLibraryUndoLibraryChange.Size = New System.Drawing.Size(195, 22)
        Me.mnuLibraryUndoLibraryChange.Text = "Undo Library Change…"
        '
        'mnuLibrarySep2
        '
        Me.mnuLibrarySep2.Name = "mnuLibrarySep2"
        Me.mnuLibrarySep2.Size = New System.Drawing.Size(192, 6)
        '
        'mnuLibraryStatusCheck
        '
        Me.mnuLibraryStatusCheck.Name = "mnuLibraryStatusCheck"
        Me.mnuLibraryStatusCheck.Size = New System.Drawing.Size(195, 22)
        Me.mnuLibraryStatusCheck.Text = "Library Status Check"
        '
        'tsbFindInspections
        '
        Me.tsbFindInspections.Image = CType(resources.GetObject("tsbFindInspections.Image"), System.Drawing.Image)
        Me.tsbFindInspections.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFindInspections.Name = "tsbFindInspections"
        Me.tsbFindInspections.Size = New System.Drawing.Size(121, 28)
        Me.tsbFindInspections.Text = "Find Inspections"
        '
        'tsbStatusCheck
        '
        Me.tsbStatusCheck.Image = CType(resources.GetObject("tsbStatusCheck.Image"), System.Drawing.Image)
        Me.tsbStatusCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbStatusCheck.Name = "tsbStatusCheck"
        Me.tsbStatusCheck.Size = New System.Drawing.Size(103, 28)
        Me.tsbStatusCheck.Text = "Status Check"
        Me.tsbStatusCheck.Visible = False
        '
        'tsbHelp
        '
        Me.tsbHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpSettings, Me.mnuHelpSep, Me.mnuHelpShellLogFlow, Me.mnuHelpShellLogCustom, Me.mnuHelpShellLogUI, Me.mnuHelpSepLog, Me.mnuHelpAbout})
        Me.tsbHelp.Image = My.Resources.Resources.Help16
        Me.tsbHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHelp.Name = "tsbHelp"
        Me.tsbHelp.Size = New System.Drawing.Size(29, 28)
        Me.tsbHelp.Text = "tsbHelp"
        '
        'mnuHelpSettings
        '
        Me.mnuHelpSettings.Name = "mnuHelpSettings"
        Me.mnuHelpSettings.Size = New System.Drawing.Size(195, 22)
        Me.mnuHelpSettings.Text = "Advanced Settings…"
        '
        'mnuHelpSep
        '
        Me.mnuHelpSep.Name = "mnuHelpSep"
        Me.mnuHelpSep.Size = New System.Drawing.Size(192, 6)
        '
        'mnuHelpShellLogFlow
        '
        Me.mnuHelpShellLogFlow.Name = "mnuHelpShellLogFlow"
        Me.mnuHelpShellLogFlow.Size = New System.Drawing.Size(195, 22)
        Me.mnuHelpShellLogFlow.Text = "Application Flow Log…"
        '
        'mnuHelpShellLogCustom
        '
        Me.mnuHelpShellLogCustom.Name = "mnuHelpShellLogCustom"
        Me.mnuHelpShellLogCustom.Size = New System.Drawing.Size(195, 22)
        Me.mnuHelpShellLogCustom.Text = "Data Transfer Log…"
        '
        'mnuHelpShellLogUI
        '
        Me.mnuHelpShellLogUI.Name = "mnuHelpShellLogUI"
        Me.mnuHelpShellLogUI.Size = New System.Drawing.Size(195, 22)
        Me.mnuHelpShellLogUI.Text = "User Interaction Log…"
        '
        'mnuHelpSepLog
        '
        Me.mnuHelpSepLog.Name = "mnuHelpSepLog"
        Me.mnuHelpSepLog.Size = New System.Drawing.Size(192, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(195, 22)
        Me.mnuHelpAbout.Text = "About…"
        '
        'tsbDebug
        '
        Me.tsbDebug.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDebugPGBToggle, Me.mnuDebugPGBTransferToggle, Me.mnuDebugSetTemplateFilter, Me.mnuDebugShowHardwareID, Me.mnuDebugShowAppPath, Me.mnuDebugSetArchive, Me.mnuDebugVersionToggle, Me.mnuDebugSizeWindow, Me.mnuDebugSep, Me.mnuDebugUnloadTools})
        Me.tsbDebug.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDebug.Name = "tsbDebug"
        Me.tsbDebug.Size = New System.Drawing.Size(88, 28)
        Me.tsbDebug.Text = "&Admin Tools"
        '
        'mnuDebugPGBToggle
        '
        Me.mnuDebugPGBToggle.Name = "mnuDebugPGBToggle"
        Me.mnuDebugPGBToggle.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugPGBToggle.Text = "pgbStatus Toggle"
        '
        'mnuDebugPGBTransferToggle
        '
        Me.mnuDebugPGBTransferToggle.Name = "mnuDebugPGBTransferToggle"
        Me.mnuDebugPGBTransferToggle.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugPGBTransferToggle.Text = "pgbTransfer Toggle"
        '
        'mnuDebugSetTemplateFilter
        '
        Me.mnuDebugSetTemplateFilter.Name = "mnuDebugSetTemplateFilter"
        Me.mnuDebugSetTemplateFilter.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugSetTemplateFilter.Text = "Set Template Filter to &PTBasic"
        '
        'mnuDebugShowHardwareID
        '
        Me.mnuDebugShowHardwareID.Name = "mnuDebugShowHardwareID"
        Me.mnuDebugShowHardwareID.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugShowHardwareID.Text = "Show HardwareID"
        '
        'mnuDebugShowAppPath
        '
        Me.mnuDebugShowAppPath.Name = "mnuDebugShowAppPath"
        Me.mnuDebugShowAppPath.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugShowAppPath.Text = "Show App.Path"
        '
        'mnuDebugSetArchive
        '
        Me.mnuDebugSetArchive.Name = "mnuDebugSetArchive"
        Me.mnuDebugSetArchive.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugSetArchive.Text = "Set &Archive Directory to Library Parent"
        '
        'mnuDebugVersionToggle
        '
        Me.mnuDebugVersionToggle.Name = "mnuDebugVersionToggle"
        Me.mnuDebugVersionToggle.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugVersionToggle.Text = "Toggle Version Display"
        '
        'mnuDebugSizeWindow
        '
        Me.mnuDebugSizeWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDebugSize1024, Me.mnuDebugSize800, Me.mnuDebugSize720})
        Me.mnuDebugSizeWindow.Name = "mnuDebugSizeWindow"
        Me.mnuDebugSizeWindow.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugSizeWindow.Text = "Size Window"
        '
        'mnuDebugSize1024
        '
        Me.mnuDebugSize1024.Name = "mnuDebugSize1024"
        Me.mnuDebugSize1024.Size = New System.Drawing.Size(127, 22)
        Me.mnuDebugSize1024.Text = "1024 x 768"
        '
        'mnuDebugSize800
        '
        Me.mnuDebugSize800.Name = "mnuDebugSize800"
        Me.mnuDebugSize800.Size = New System.Drawing.Size(127, 22)
        Me.mnuDebugSize800.Text = "800 x 600"
        '
        'mnuDebugSize720
        '
        Me.mnuDebugSize720.Name = "mnuDebugSize720"
        Me.mnuDebugSize720.Size = New System.Drawing.Size(127, 22)
        Me.mnuDebugSize720.Text = "720 x 480"
        '
        'mnuDebugSep
        '
        Me.mnuDebugSep.Name = "mnuDebugSep"
        Me.mnuDebugSep.Size = New System.Drawing.Size(271, 6)
        '
        'mnuDebugUnloadTools
        '
        Me.mnuDebugUnloadTools.Name = "mnuDebugUnloadTools"
        Me.mnuDebugUnloadTools.Size = New System.Drawing.Size(274, 22)
        Me.mnuDebugUnloadTools.Text = "Unload Admin Tools"
        '
        'imlToolbar
        '
        Me.imlToolbar.ImageStream = CType(resources.GetObject("imlToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imlToolbar.Images.SetKeyName(0, "options24.ico")
        Me.imlToolbar.Images.SetKeyName(1, "transferdisabled24.ico")
        Me.imlToolbar.Images.SetKeyName(2, "TransferActive24.ico")
        Me.imlToolbar.Images.SetKeyName(3, "db24.ico")
        '
        'AHKStatus
        '
        Me.AHKStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AHKStatus.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.AHKStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AHKStatus.Location = New System.Drawing.Point(11, 514)
        Me.AHKStatus.Name = "AHKStatus"
        Me.AHKStatus.Size = New System.Drawing.Size(120, 27)
        Me.AHKStatus.TabIndex = 25
        Me.AHKStatus.Text = "AHKStatus:"
        Me.AHKStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AHKStatus.UseVisualStyleBackColor = True
        '
        'picToolbarDB
        '
        Me.picToolbarDB.Location = New System.Drawing.Point(93, 386)
        Me.picToolbarDB.Name = "picToolbarDB"
        Me.picToolbarDB.Size = New System.Drawing.Size(24, 24)
        Me.picToolbarDB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picToolbarDB.TabIndex = 24
        Me.picToolbarDB.TabStop = False
        Me.picToolbarDB.Visible = False
        '
        'picToolbarTransferActive
        '
        Me.picToolbarTransferActive.Image = CType(resources.GetObject("picToolbarTransferActive.Image"), System.Drawing.Image)
        Me.picToolbarTransferActive.Location = New System.Drawing.Point(25, 385)
        Me.picToolbarTransferActive.Name = "picToolbarTransferActive"
        Me.picToolbarTransferActive.Size = New System.Drawing.Size(24, 24)
        Me.picToolbarTransferActive.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picToolbarTransferActive.TabIndex = 5
        Me.picToolbarTransferActive.TabStop = False
        Me.picToolbarTransferActive.Visible = False
        '
        'picToolbarTranferDisabled
        '
        Me.picToolbarTranferDisabled.Image = CType(resources.GetObject("picToolbarTranferDisabled.Image"), System.Drawing.Image)
        Me.picToolbarTranferDisabled.Location = New System.Drawing.Point(59, 386)
        Me.picToolbarTranferDisabled.Name = "picToolbarTranferDisabled"
        Me.picToolbarTranferDisabled.Size = New System.Drawing.Size(24, 24)
        Me.picToolbarTranferDisabled.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picToolbarTranferDisabled.TabIndex = 6
        Me.picToolbarTranferDisabled.TabStop = False
        Me.picToolbarTranferDisabled.Visible = False
        '
        'wrkProcess
        '
        Me.wrkProcess.WorkerReportsProgress = True
        Me.wrkProcess.WorkerSupportsCancellation = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(816, 579)
        Me.Controls.Add(Me.picToolbarDB)
        Me.Controls.Add(Me.cmdTransferSelected)
        Me.Controls.Add(Me.picToolbarTransferActive)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.ssMain)
        Me.Controls.Add(Me.picToolbarTranferDisabled)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.fraInspections)
        Me.Controls.Add(Me.AHKStatus)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(374, 468)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LorriLia Library Agent"
        Me.ssMain.ResumeLayout(False)
        Me.ssMain.PerformLayout()
        Me.cmnuArchiveDir.ResumeLayout(False)
        Me.cmnuLibraryField.ResumeLayout(False)
        Me.cmnuText.ResumeLayout(False)
        Me.cmnuInspections.ResumeLayout(False)
        Me.cmnuStagingPaths.ResumeLayout(False)
        Me.fraInspections.ResumeLayout(False)
        Me.fraInspections.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.fraRemoteStagingPaths.ResumeLayout(False)
        Me.fraArchiveLocation.ResumeLayout(False)
        Me.fraArchiveLocation.PerformLayout()
        Me.pnlCompatibilityWarning.ResumeLayout(False)
        Me.pnlCompatibilityWarning.PerformLayout()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        CType(Me.picToolbarDB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picToolbarTransferActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picToolbarTranferDisabled, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
