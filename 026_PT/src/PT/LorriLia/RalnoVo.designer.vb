Namespace PT.LorriLia
Partial Class RalnoVo
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RalnoVo))
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileLaunchMIRAVELScanner = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileMainline = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileMainlineNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileMainlineNewIPF = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileManhole = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileManholeNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileManholeNewIPF = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileImportHeader = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsLocatedMIRAVELScanner = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsShowUnfoldedView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsPanomorphSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsPanoramoSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuToolsConfigureGPS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsOverrideIPFTypeCheck = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsEnglishUnits = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsAutoSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsAssociatePTD = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuToolsReportOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuToolsTransferProductLicense = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsUpgradeProductLicense = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugLoadDemoHeader = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.stsMain = New System.Windows.Forms.StatusStrip()
        Me.slblStagingPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.slblSnapshotIndicator = New System.Windows.Forms.ToolStripStatusLabel()
        Me.spltData = New System.Windows.Forms.SplitContainer()
        Me.tabData = New PT.LorriLia.PTToggleBar3()
        Me.tpgHeader = New System.Windows.Forms.PictureBox()
        Me.ctlHeaderInfo = New AxPTHeaderOCX.AxPTHeader()
        Me.tpgInletOutlet = New System.Windows.Forms.PictureBox()
        Me.spltInletOutlet = New System.Windows.Forms.SplitContainer()
        Me.spltInletOutletList = New System.Windows.Forms.SplitContainer()
        Me.tspInletOutlet = New System.Windows.Forms.ToolStrip()
        Me.tsbAddInletOutlet = New System.Windows.Forms.ToolStripButton()
        Me.tsbDeleteInletOutlet = New System.Windows.Forms.ToolStripButton()
        Me.tsbInletOutletSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbSaveInletOutlet = New System.Windows.Forms.ToolStripButton()
        Me.lvwInletOutlets = New C1.Win.C1List.C1List()
        Me.ctlInletOutletPosition = New AxPTClockOCX.AxPTClock()
        Me.ctlInletOutletHeader = New AxPTHeaderOCX.AxPTHeader()
        Me.tpgIncident = New System.Windows.Forms.PictureBox()
        Me.ctlDetail = New AxPTIncidentOCX.AxPTIncident()
        Me.tpgUnfolded = New System.Windows.Forms.PictureBox()
        Me.picUnfolded = New System.Windows.Forms.PictureBox()
        Me.spltPanoramo = New System.Windows.Forms.SplitContainer()
        Me.lvwDetails = New PT.LorriLia.PTControls.PTDetailGrid()
        Me.pnlPanoramo = New System.Windows.Forms.Panel()
        Me.pnlIPFMessage = New System.Windows.Forms.Panel()
        Me.lblIPFName = New System.Windows.Forms.Label()
        Me.lblIPFMessage = New System.Windows.Forms.Label()
        Me.picRefresh = New System.Windows.Forms.PictureBox()
        Me.picPanomorphZoom = New System.Windows.Forms.PictureBox()
        Me.picPanomorphVideo = New System.Windows.Forms.PictureBox()
        Me.picPanomorphLoading = New System.Windows.Forms.PictureBox()
        Me.picPanomorph = New System.Windows.Forms.PictureBox()
        Me.toggPanomorph = New PT.LorriLia.PTToggleBar3()
        Me.lblPanoramo1 = New System.Windows.Forms.Label()
        Me.mnuPopupIncidentList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupIncidentListDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupIncident = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupIncidentConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupHeaderChangeHeaderOrder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbNewMainline = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbNewManhole = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbMainSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbOpen = New System.Windows.Forms.ToolStripButton()
        Me.tsbSave = New System.Windows.Forms.ToolStripButton()
        Me.tsbMainSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbTag = New System.Windows.Forms.ToolStripButton()
        Me.tsbPreviewReports = New System.Windows.Forms.ToolStripButton()
        Me.tsbMainSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbLaunchScanner = New System.Windows.Forms.ToolStripButton()
        Me.tsbUnfoldedView = New System.Windows.Forms.ToolStripButton()
        Me.tsbMIRAVELSettings = New System.Windows.Forms.ToolStripButton()
        Me.tspMain = New System.Windows.Forms.ToolStrip()
        Me.tsbImportHeader = New System.Windows.Forms.ToolStripButton()
        Me.tsbComponentSnapshot = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuSnapshotBench = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapshotChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapshotChimneyExterior = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapshotChimneyInterior = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapshotConeExterior = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapshotConeInterior = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapshotWallExterior = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSnapshotWallInterior = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbDigiSewerSnapshot = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuDigiSewerSnapshotPhoto1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDigiSewerSnapshotPhoto2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDigiSewerSnapshotSideScan = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDigiSewerSnapshotFrontView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDigiSewerSnapshot3DView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDigiSewerSnapshotPanoView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbAbandon = New System.Windows.Forms.ToolStripButton()
        Me.tsbUnfoldedViewMorph = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuLargeUnfolded = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLargeUnfoldedFlip = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLocalUnfoldedFlip = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsb3DMeasure = New System.Windows.Forms.ToolStripButton()
        Me.tsbShowPointCloud = New System.Windows.Forms.ToolStripButton()
        Me.miniToolStrip = New System.Windows.Forms.ToolStrip()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.AHKStatus = New System.Windows.Forms.Button()
        Me.AHKPrismaMode = New System.Windows.Forms.Button()
        Me.wrkLoadPanomorphImage = New System.ComponentModel.BackgroundWorker()
        Me.tmrDigiSewer = New System.Windows.Forms.Timer(Me.components)
        Me.mnuMain.SuspendLayout()
        Me.stsMain.SuspendLayout()
        CType(Me.spltData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltData.Panel1.SuspendLayout()
        Me.spltData.Panel2.SuspendLayout()
        Me.spltData.SuspendLayout()
        CType(Me.tpgHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgHeader.SuspendLayout()
        CType(Me.ctlHeaderInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tpgInletOutlet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgInletOutlet.SuspendLayout()
        CType(Me.spltInletOutlet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltInletOutlet.Panel1.SuspendLayout()
        Me.spltInletOutlet.Panel2.SuspendLayout()
        Me.spltInletOutlet.SuspendLayout()
        CType(Me.spltInletOutletList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltInletOutletList.Panel1.SuspendLayout()
        Me.spltInletOutletList.Panel2.SuspendLayout()
        Me.spltInletOutletList.SuspendLayout()
        Me.tspInletOutlet.SuspendLayout()
        CType(Me.lvwInletOutlets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctlInletOutletPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctlInletOutletHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tpgIncident, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgIncident.SuspendLayout()
        CType(Me.ctlDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tpgUnfolded, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgUnfolded.SuspendLayout()
        CType(Me.picUnfolded, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spltPanoramo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltPanoramo.Panel1.SuspendLayout()
        Me.spltPanoramo.Panel2.SuspendLayout()
        Me.spltPanoramo.SuspendLayout()
        Me.pnlPanoramo.SuspendLayout()
        Me.pnlIPFMessage.SuspendLayout()
        CType(Me.picRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPanomorphZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPanomorphVideo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPanomorphLoading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPanomorph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuPopupIncidentList.SuspendLayout()
        Me.mnuPopupIncident.SuspendLayout()
        Me.mnuPopupHeader.SuspendLayout()
        Me.tspMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuDebug, Me.mnuHelp})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.mnuMain.Size = New System.Drawing.Size(1185, 24)
        Me.mnuMain.TabIndex = 3
        Me.mnuMain.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileLaunchMIRAVELScanner, Me.mnuFileSep2, Me.mnuFileMainline, Me.mnuFileManhole, Me.mnuFileSep3, Me.mnuFileImportHeader, Me.ToolStripSeparator1, Me.mnuFileOpen, Me.mnuFileSave, Me.mnuFileSep1, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileLaunchMIRAVELScanner
        '
        Me.mnuFileLaunchMIRAVELScanner.Name = "mnuFileLaunchMIRAVELScanner"
        Me.mnuFileLaunchMIRAVELScanner.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileLaunchMIRAVELScanner.Text = "&Launch MIRAVEL Scanner ..."
        '
        'mnuFileSep2
        '
        Me.mnuFileSep2.Name = "mnuFileSep2"
        Me.mnuFileSep2.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileMainline
        '
        Me.mnuFileMainline.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileMainlineNew, Me.mnuFileMainlineNewIPF})
        Me.mnuFileMainline.Name = "mnuFileMainline"
        Me.mnuFileMainline.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileMainline.Text = "Mainline"
        '
        'mnuFileMainlineNew
        '
        Me.mnuFileMainlineNew.Name = "mnuFileMainlineNew"
        Me.mnuFileMainlineNew.Size = New System.Drawing.Size(146, 22)
        Me.mnuFileMainlineNew.Text = "New"
        '
        'mnuFileMainlineNewIPF
        '
        Me.mnuFileMainlineNewIPF.Name = "mnuFileMainlineNewIPF"
        Me.mnuFileMainlineNewIPF.Size = New System.Drawing.Size(146, 22)
        Me.mnuFileMainlineNewIPF.Text = "New from IPF"
        '
        'mnuFileManhole
        '
        Me.mnuFileManhole.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileManholeNew, Me.mnuFileManholeNewIPF})
        Me.mnuFileManhole.Name = "mnuFileManhole"
        Me.mnuFileManhole.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileManhole.Text = "Manhole"
        '
        'mnuFileManholeNew
        '
        Me.mnuFileManholeNew.Name = "mnuFileManholeNew"
        Me.mnuFileManholeNew.Size = New System.Drawing.Size(146, 22)
        Me.mnuFileManholeNew.Text = "New"
        '
        'mnuFileManholeNewIPF
        '
        Me.mnuFileManholeNewIPF.Name = "mnuFileManholeNewIPF"
        Me.mnuFileManholeNewIPF.Size = New System.Drawing.Size(146, 22)
        Me.mnuFileManholeNewIPF.Text = "New from IPF"
        '
        'mnuFileSep3
        '
        Me.mnuFileSep3.Name = "mnuFileSep3"
        Me.mnuFileSep3.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileImportHeader
        '
        Me.mnuFileImportHeader.Enabled = False
        Me.mnuFileImportHeader.Name = "mnuFileImportHeader"
        Me.mnuFileImportHeader.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileImportHeader.Text = "Import Header..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuFileOpen.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileOpen.Text = "&Open Inspection..."
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Enabled = False
        Me.mnuFileSave.Name = "mnuFileSave"
        Me.mnuFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuFileSave.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileSave.Text = "&Save Data..."
        '
        'mnuFileSep1
        '
        Me.mnuFileSep1.Name = "mnuFileSep1"
        Me.mnuFileSep1.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsLocatedMIRAVELScanner, Me.mnuToolsShowUnfoldedView, Me.mnuToolsPanoramoSettings, Me.mnuToolsPanomorphSettings, Me.mnuToolsSep1, Me.mnuToolsConfigureGPS, Me.mnuToolsOverrideIPFTypeCheck, Me.mnuToolsEnglishUnits, Me.mnuToolsAutoSave, Me.mnuToolsAssociatePTD, Me.mnuToolsSep3, Me.mnuToolsReportOptions, Me.mnuToolsSettings, Me.mnuToolsSep2, Me.mnuToolsTransferProductLicense, Me.mnuToolsUpgradeProductLicense})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(48, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsLocatedMIRAVELScanner
        '
        Me.mnuToolsLocatedMIRAVELScanner.Name = "mnuToolsLocatedMIRAVELScanner"
        Me.mnuToolsLocatedMIRAVELScanner.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsLocatedMIRAVELScanner.Text = "&Locate MIRAVEL Scanner App..."
        '
        'mnuToolsShowUnfoldedView
        '
        Me.mnuToolsShowUnfoldedView.Enabled = False
        Me.mnuToolsShowUnfoldedView.Name = "mnuToolsShowUnfoldedView"
        Me.mnuToolsShowUnfoldedView.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsShowUnfoldedView.Text = "Show &Unfolded View..."
        '
        'mnuToolsPanomorphSettings
        '
        Me.mnuToolsPanomorphSettings.Name = "mnuToolsPanomorphSettings"
        Me.mnuToolsPanomorphSettings.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsPanomorphSettings.Text = "Panomorph Settings"
        '
        'mnuToolsPanoramoSettings
        '
        Me.mnuToolsPanoramoSettings.Enabled = False
        Me.mnuToolsPanoramoSettings.Name = "mnuToolsPanoramoSettings"
        Me.mnuToolsPanoramoSettings.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsPanoramoSettings.Text = "&PANORAMO Settings..."
        '
        'mnuToolsSep1
        '
        Me.mnuToolsSep1.Name = "mnuToolsSep1"
        Me.mnuToolsSep1.Size = New System.Drawing.Size(213, 6)
        '
        'mnuToolsConfigureGPS
        '
        Me.mnuToolsConfigureGPS.Enabled = False
        Me.mnuToolsConfigureGPS.Name = "mnuToolsConfigureGPS"
        Me.mnuToolsConfigureGPS.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsConfigureGPS.Text = "Configure &GPS..."
        '
        'mnuToolsOverrideIPFTypeCheck
        '
        Me.mnuToolsOverrideIPFTypeCheck.Name = "mnuToolsOverrideIPFTypeCheck"
        Me.mnuToolsOverrideIPFTypeCheck.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsOverrideIPFTypeCheck.Text = "Override IPF Type Check"
        '
        'mnuToolsEnglishUnits
        '
        Me.mnuToolsEnglishUnits.Name = "mnuToolsEnglishUnits"
        Me.mnuToolsEnglishUnits.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsEnglishUnits.Text = "English &Units"
        '
        'mnuToolsAutoSave
        '
        Me.mnuToolsAutoSave.Name = "mnuToolsAutoSave"
        Me.mnuToolsAutoSave.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsAutoSave.Text = "Auto-Save"
        '
        'mnuToolsAssociatePTD
        '
        Me.mnuToolsAssociatePTD.Name = "mnuToolsAssociatePTD"
        Me.mnuToolsAssociatePTD.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsAssociatePTD.Text = "&Associate PTD"
        '
        'mnuToolsSep3
        '
        Me.mnuToolsSep3.Name = "mnuToolsSep3"
        Me.mnuToolsSep3.Size = New System.Drawing.Size(213, 6)
        '
        'mnuToolsReportOptions
        '
        Me.mnuToolsReportOptions.Enabled = False
        Me.mnuToolsReportOptions.Name = "mnuToolsReportOptions"
        Me.mnuToolsReportOptions.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsReportOptions.Text = "&Report Options..."
        '
        'mnuToolsSettings
        '
        Me.mnuToolsSettings.Name = "mnuToolsSettings"
        Me.mnuToolsSettings.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsSettings.Text = "Settings..."
        '
        'mnuToolsSep2
        '
        Me.mnuToolsSep2.Name = "mnuToolsSep2"
        Me.mnuToolsSep2.Size = New System.Drawing.Size(213, 6)
        '
        'mnuToolsTransferProductLicense
        '
        Me.mnuToolsTransferProductLicense.Name = "mnuToolsTransferProductLicense"
        Me.mnuToolsTransferProductLicense.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsTransferProductLicense.Text = "&Transfer Product License..."
        '
        'mnuToolsUpgradeProductLicense
        '
        Me.mnuToolsUpgradeProductLicense.Name = "mnuToolsUpgradeProductLicense"
        Me.mnuToolsUpgradeProductLicense.Size = New System.Drawing.Size(216, 22)
        Me.mnuToolsUpgradeProductLicense.Text = "Upgrade &Product License..."
        '
        'mnuDebug
        '
        Me.mnuDebug.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDebugLoadDemoHeader})
        Me.mnuDebug.Name = "mnuDebug"
        Me.mnuDebug.Size = New System.Drawing.Size(54, 20)
        Me.mnuDebug.Text = "&Debug"
        '
        'mnuDebugLoadDemoHeader
        '
        Me.mnuDebugLoadDemoHeader.Name = "mnuDebugLoadDemoHeader"
        Me.mnuDebugLoadDemoHeader.Size = New System.Drawing.Size(176, 22)
        Me.mnuDebugLoadDemoHeader.Text = "Load Demo &Header"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpContents, Me.mnuHelpSep1, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Name = "mnuHelpContents"
        Me.mnuHelpContents.Size = New System.Drawing.Size(131, 22)
        Me.mnuHelpContents.Text = "&Contents..."
        '
        'mnuHelpSep1
        '
        Me.mnuHelpSep1.Name = "mnuHelpSep1"
        Me.mnuHelpSep1.Size = New System.Drawing.Size(128, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(131, 22)
        Me.mnuHelpAbout.Text = "&About..."
        '
        'stsMain
        '
        Me.stsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.slblStagingPath, Me.slblSnapshotIndicator})
        Me.stsMain.Location = New System.Drawing.Point(0, 852)
        Me.stsMain.Name = "stsMain"
        Me.stsMain.Padding = New System.Windows.Forms.Padding(1, 0, 16, 0)
        Me.stsMain.Size = New System.Drawing.Size(1185, 22)
        Me.stsMain.TabIndex = 4
        '
        'slblStagingPath
        '
        Me.slblStagingPath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.slblStagingPath.Name = "slblStagingPath"
        Me.slblStagingPath.Size = New System.Drawing.Size(584, 17)
        Me.slblStagingPath.Spring = True
        Me.slblStagingPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'slblSnapshotIndicator
        '
        Me.slblSnapshotIndicator.Name = "slblSnapshotIndicator"
        Me.slblSnapshotIndicator.Size = New System.Drawing.Size(584, 17)
        Me.slblSnapshotIndicator.Spring = True
        Me.slblSnapshotIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'spltData
        '
        Me.spltData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spltData.Location = New System.Drawing.Point(9, 76)
        Me.spltData.Name = "spltData"
        '
        'spltData.Panel1
        '
        Me.spltData.Panel1.Controls.Add(Me.tabData)
        Me.spltData.Panel1.Controls.Add(Me.tpgHeader)
        Me.spltData.Panel1.Controls.Add(Me.tpgInletOutlet)
        Me.spltData.Panel1.Controls.Add(Me.tpgIncident)
        Me.spltData.Panel1.Controls.Add(Me.tpgUnfolded)
        '
        'spltData.Panel2
        '
        Me.spltData.Panel2.Controls.Add(Me.spltPanoramo)
        Me.spltData.Size = New System.Drawing.Size(1167, 773)
        Me.spltData.SplitterDistance = 626
        Me.spltData.SplitterWidth = 7
        Me.spltData.TabIndex = 2
        Me.spltData.TabStop = False
        '
        'tabData
        '
        Me.tabData.ButtonWidth = 100
        Me.tabData.Dock = System.Windows.Forms.DockStyle.Top
        Me.HelpProvider1.SetHelpKeyword(Me.tabData, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.tabData, System.Windows.Forms.HelpNavigator.TopicId)
        Me.tabData.Location = New System.Drawing.Point(0, 0)
        Me.tabData.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.tabData.Name = "tabData"
        Me.tabData.Option1Text = "Header"
        Me.tabData.Option1Visible = True
        Me.tabData.Option2Text = "Incident"
        Me.tabData.Option2Visible = True
        Me.tabData.Option3Text = "Inlet/Outlet"
        Me.tabData.Option3Visible = True
        Me.HelpProvider1.SetShowHelp(Me.tabData, True)
        Me.tabData.Size = New System.Drawing.Size(626, 28)
        Me.tabData.TabIndex = 1
        '
        'tpgHeader
        '
        Me.tpgHeader.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tpgHeader.BackColor = System.Drawing.Color.Transparent
        Me.tpgHeader.ContextMenuStrip = Me.mnuPopupHeader
        Me.tpgHeader.Controls.Add(Me.ctlHeaderInfo)
        Me.tpgHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HelpProvider1.SetHelpKeyword(Me.tpgHeader, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.tpgHeader, System.Windows.Forms.HelpNavigator.TopicId)
        Me.tpgHeader.Location = New System.Drawing.Point(0, 33)
        Me.tpgHeader.Name = "tpgHeader"
        Me.tpgHeader.Padding = New System.Windows.Forms.Padding(6)
        Me.HelpProvider1.SetShowHelp(Me.tpgHeader, True)
        Me.tpgHeader.Size = New System.Drawing.Size(623, 735)
        Me.tpgHeader.TabIndex = 0
        Me.tpgHeader.TabStop = False
        Me.tpgHeader.Text = "Header"
        '
        'ctlHeaderInfo
        '
        Me.ctlHeaderInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlHeaderInfo.Enabled = True
        Me.HelpProvider1.SetHelpKeyword(Me.ctlHeaderInfo, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.ctlHeaderInfo, System.Windows.Forms.HelpNavigator.TopicId)
        Me.ctlHeaderInfo.Location = New System.Drawing.Point(0, 0)
        Me.ctlHeaderInfo.Name = "ctlHeaderInfo"
        Me.ctlHeaderInfo.OcxState = CType(resources.GetObject("ctlHeaderInfo.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HelpProvider1.SetShowHelp(Me.ctlHeaderInfo, True)
        Me.ctlHeaderInfo.Size = New System.Drawing.Size(623, 735)
        Me.ctlHeaderInfo.TabIndex = 0
        Me.ctlHeaderInfo.Visible = False
        '
        'tpgInletOutlet
        '
        Me.tpgInletOutlet.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tpgInletOutlet.BackColor = System.Drawing.Color.Transparent
        Me.tpgInletOutlet.ContextMenuStrip = Me.mnuPopupHeader
        Me.tpgInletOutlet.Controls.Add(Me.spltInletOutlet)
        Me.HelpProvider1.SetHelpKeyword(Me.tpgInletOutlet, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.tpgInletOutlet, System.Windows.Forms.HelpNavigator.TopicId)
        Me.tpgInletOutlet.Location = New System.Drawing.Point(0, 33)
        Me.tpgInletOutlet.Name = "tpgInletOutlet"
        Me.tpgInletOutlet.Padding = New System.Windows.Forms.Padding(3)
        Me.HelpProvider1.SetShowHelp(Me.tpgInletOutlet, True)
        Me.tpgInletOutlet.Size = New System.Drawing.Size(623, 735)
        Me.tpgInletOutlet.TabIndex = 3
        Me.tpgInletOutlet.TabStop = False
        Me.tpgInletOutlet.Text = "Inlet\Outlet"
        '
        'spltInletOutlet
        '
        Me.spltInletOutlet.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.spltInletOutlet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltInletOutlet.Location = New System.Drawing.Point(0, 0)
        Me.spltInletOutlet.Name = "spltInletOutlet"
        Me.spltInletOutlet.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spltInletOutlet.Panel1
        '
        Me.spltInletOutlet.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.spltInletOutlet.Panel1.Controls.Add(Me.spltInletOutletList)
        '
        'spltInletOutlet.Panel2
        '
        Me.spltInletOutlet.Panel2.Controls.Add(Me.ctlInletOutletHeader)
        Me.spltInletOutlet.Size = New System.Drawing.Size(623, 735)
        Me.spltInletOutlet.SplitterDistance = 462
        Me.spltInletOutlet.SplitterWidth = 7
        Me.spltInletOutlet.TabIndex = 9
        Me.spltInletOutlet.TabStop = False
        '
        'spltInletOutletList
        '
        Me.spltInletOutletList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltInletOutletList.Location = New System.Drawing.Point(0, 0)
        Me.spltInletOutletList.Name = "spltInletOutletList"
        '
        'spltInletOutletList.Panel1
        '
        Me.spltInletOutletList.Panel1.Controls.Add(Me.tspInletOutlet)
        Me.spltInletOutletList.Panel1.Controls.Add(Me.lvwInletOutlets)
        '
        'spltInletOutletList.Panel2
        '
        Me.spltInletOutletList.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.spltInletOutletList.Panel2.Controls.Add(Me.ctlInletOutletPosition)
        Me.spltInletOutletList.Size = New System.Drawing.Size(619, 458)
        Me.spltInletOutletList.SplitterDistance = 338
        Me.spltInletOutletList.SplitterWidth = 7
        Me.spltInletOutletList.TabIndex = 9
        Me.spltInletOutletList.TabStop = False
        '
        'tspInletOutlet
        '
        Me.tspInletOutlet.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tspInletOutlet.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tspInletOutlet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbAddInletOutlet, Me.tsbDeleteInletOutlet, Me.tsbInletOutletSep1, Me.tsbSaveInletOutlet})
        Me.tspInletOutlet.Location = New System.Drawing.Point(0, 433)
        Me.tspInletOutlet.Name = "tspInletOutlet"
        Me.tspInletOutlet.Size = New System.Drawing.Size(338, 25)
        Me.tspInletOutlet.TabIndex = 9
        Me.tspInletOutlet.Text = "ToolStrip1"
        '
        'tsbAddInletOutlet
        '
        Me.tsbAddInletOutlet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAddInletOutlet.Image = My.Resources.Resources.Plus16
        Me.tsbAddInletOutlet.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbAddInletOutlet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAddInletOutlet.Name = "tsbAddInletOutlet"
        Me.tsbAddInletOutlet.Size = New System.Drawing.Size(23, 22)
        Me.tsbAddInletOutlet.Text = "Add Inlet/Outlet"
        '
        'tsbDeleteInletOutlet
        '
        Me.tsbDeleteInletOutlet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDeleteInletOutlet.Image = My.Resources.Resources.Delete16
        Me.tsbDeleteInletOutlet.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbDeleteInletOutlet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDeleteInletOutlet.Name = "tsbDeleteInletOutlet"
        Me.tsbDeleteInletOutlet.Size = New System.Drawing.Size(23, 22)
        Me.tsbDeleteInletOutlet.Text = "Delete Inlet/Outlet"
        '
        'tsbInletOutletSep1
        '
        Me.tsbInletOutletSep1.Name = "tsbInletOutletSep1"
        Me.tsbInletOutletSep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSaveInletOutlet
        '
        Me.tsbSaveInletOutlet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSaveInletOutlet.Image = My.Resources.Resources.Save16
        Me.tsbSaveInletOutlet.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbSaveInletOutlet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSaveInletOutlet.Name = "tsbSaveInletOutlet"
        Me.tsbSaveInletOutlet.Size = New System.Drawing.Size(23, 22)
        Me.tsbSaveInletOutlet.Text = "Save Inlet/Outlet"
        '
        'lvwInletOutlets
        '
        Me.lvwInletOutlets.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.lvwInletOutlets.AlternatingRows = True
        Me.lvwInletOutlets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwInletOutlets.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwInletOutlets.Caption = ""
        Me.lvwInletOutlets.CaptionHeight = 0
        Me.lvwInletOutlets.ColumnCaptionHeight = 17
        Me.lvwInletOutlets.ColumnFooterHeight = 17
        Me.lvwInletOutlets.DeadAreaBackColor = System.Drawing.SystemColors.ButtonFace
        Me.HelpProvider1.SetHelpKeyword(Me.lvwInletOutlets, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.lvwInletOutlets, System.Windows.Forms.HelpNavigator.TopicId)
        Me.lvwInletOutlets.Images.Add(CType(resources.GetObject("lvwInletOutlets.Images"), System.Drawing.Image))
        Me.lvwInletOutlets.ItemHeight = 15
        Me.lvwInletOutlets.Location = New System.Drawing.Point(0, 0)
        Me.lvwInletOutlets.MatchEntryTimeout = CType(2000, Long)
        Me.lvwInletOutlets.Name = "lvwInletOutlets"
        Me.lvwInletOutlets.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.lvwInletOutlets.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.HelpProvider1.SetShowHelp(Me.lvwInletOutlets, True)
        Me.lvwInletOutlets.Size = New System.Drawing.Size(338, 425)
        Me.lvwInletOutlets.TabIndex = 8
        Me.lvwInletOutlets.Text = "C1List1"
        Me.lvwInletOutlets.VisualStyle = C1.Win.C1List.VisualStyle.System
        Me.lvwInletOutlets.PropBag = resources.GetString("lvwInletOutlets.PropBag")
        '
        'ctlInletOutletPosition
        '
        Me.ctlInletOutletPosition.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ctlInletOutletPosition.Enabled = True
        Me.HelpProvider1.SetHelpKeyword(Me.ctlInletOutletPosition, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.ctlInletOutletPosition, System.Windows.Forms.HelpNavigator.TopicId)
        Me.ctlInletOutletPosition.Location = New System.Drawing.Point(1, 115)
        Me.ctlInletOutletPosition.Name = "ctlInletOutletPosition"
        Me.ctlInletOutletPosition.OcxState = CType(resources.GetObject("ctlInletOutletPosition.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HelpProvider1.SetShowHelp(Me.ctlInletOutletPosition, True)
        Me.ctlInletOutletPosition.Size = New System.Drawing.Size(173, 173)
        Me.ctlInletOutletPosition.TabIndex = 0
        '
        'ctlInletOutletHeader
        '
        Me.ctlInletOutletHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlInletOutletHeader.Enabled = True
        Me.HelpProvider1.SetHelpKeyword(Me.ctlInletOutletHeader, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.ctlInletOutletHeader, System.Windows.Forms.HelpNavigator.TopicId)
        Me.ctlInletOutletHeader.Location = New System.Drawing.Point(0, 0)
        Me.ctlInletOutletHeader.Name = "ctlInletOutletHeader"
        Me.ctlInletOutletHeader.OcxState = CType(resources.GetObject("ctlInletOutletHeader.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HelpProvider1.SetShowHelp(Me.ctlInletOutletHeader, True)
        Me.ctlInletOutletHeader.Size = New System.Drawing.Size(619, 262)
        Me.ctlInletOutletHeader.TabIndex = 0
        '
        'tpgIncident
        '
        Me.tpgIncident.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tpgIncident.BackColor = System.Drawing.Color.Transparent
        Me.tpgIncident.ContextMenuStrip = Me.mnuPopupIncident
        Me.tpgIncident.Controls.Add(Me.ctlDetail)
        Me.HelpProvider1.SetHelpKeyword(Me.tpgIncident, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.tpgIncident, System.Windows.Forms.HelpNavigator.TopicId)
        Me.tpgIncident.Location = New System.Drawing.Point(0, 33)
        Me.tpgIncident.Name = "tpgIncident"
        Me.tpgIncident.Padding = New System.Windows.Forms.Padding(3)
        Me.HelpProvider1.SetShowHelp(Me.tpgIncident, True)
        Me.tpgIncident.Size = New System.Drawing.Size(623, 735)
        Me.tpgIncident.TabIndex = 1
        Me.tpgIncident.TabStop = False
        Me.tpgIncident.Text = "Incident"
        '
        'ctlDetail
        '
        Me.ctlDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlDetail.Enabled = True
        Me.HelpProvider1.SetHelpKeyword(Me.ctlDetail, "2602")
        Me.HelpProvider1.SetHelpNavigator(Me.ctlDetail, System.Windows.Forms.HelpNavigator.TopicId)
        Me.ctlDetail.Location = New System.Drawing.Point(0, 0)
        Me.ctlDetail.Name = "ctlDetail"
        Me.ctlDetail.OcxState = CType(resources.GetObject("ctlDetail.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HelpProvider1.SetShowHelp(Me.ctlDetail, True)
        Me.ctlDetail.Size = New System.Drawing.Size(623, 735)
        Me.ctlDetail.TabIndex = 0
        '
        'tpgUnfolded
        '
        Me.tpgUnfolded.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tpgUnfolded.Controls.Add(Me.picUnfolded)
        Me.tpgUnfolded.Location = New System.Drawing.Point(0, 33)
        Me.tpgUnfolded.Name = "tpgUnfolded"
        Me.tpgUnfolded.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgUnfolded.Size = New System.Drawing.Size(623, 735)
        Me.tpgUnfolded.TabIndex = 4
        Me.tpgUnfolded.TabStop = False
        Me.tpgUnfolded.Text = "Unfolded"
        '
        'picUnfolded
        '
        Me.picUnfolded.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picUnfolded.Location = New System.Drawing.Point(0, 0)
        Me.picUnfolded.Name = "picUnfolded"
        Me.picUnfolded.Size = New System.Drawing.Size(623, 735)
        Me.picUnfolded.TabIndex = 0
        Me.picUnfolded.TabStop = False
        '
        'spltPanoramo
        '
        Me.spltPanoramo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.spltPanoramo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltPanoramo.Location = New System.Drawing.Point(0, 0)
        Me.spltPanoramo.Name = "spltPanoramo"
        Me.spltPanoramo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spltPanoramo.Panel1
        '
        Me.spltPanoramo.Panel1.Controls.Add(Me.lvwDetails)
        '
        'spltPanoramo.Panel2
        '
        Me.spltPanoramo.Panel2.Controls.Add(Me.pnlPanoramo)
        Me.spltPanoramo.Panel2.Controls.Add(Me.toggPanomorph)
        Me.spltPanoramo.Panel2.Controls.Add(Me.lblPanoramo1)
        Me.spltPanoramo.Panel2.Padding = New System.Windows.Forms.Padding(2, 2, 5, 5)
        Me.spltPanoramo.Size = New System.Drawing.Size(534, 773)
        Me.spltPanoramo.SplitterDistance = 398
        Me.spltPanoramo.SplitterWidth = 7
        Me.spltPanoramo.TabIndex = 1
        '
        'lvwDetails
        '
        Me.lvwDetails.BackColor = System.Drawing.SystemColors.Control
        Me.lvwDetails.DataSource = Nothing
        Me.lvwDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwDetails.InspectionGUID = New System.Guid("00000000-0000-0000-0000-000000000000")
        Me.lvwDetails.Location = New System.Drawing.Point(0, 0)
        Me.lvwDetails.Margin = New System.Windows.Forms.Padding(0)
        Me.lvwDetails.Name = "lvwDetails"
        Me.lvwDetails.SegmentLength = 0!
        Me.lvwDetails.SelectedIndex = -1
        Me.lvwDetails.Size = New System.Drawing.Size(530, 394)
        Me.lvwDetails.TabIndex = 0
        Me.lvwDetails.ValueUnitsDictionary = Nothing
        '
        'pnlPanoramo
        '
        Me.pnlPanoramo.Controls.Add(Me.pnlIPFMessage)
        Me.pnlPanoramo.Controls.Add(Me.picPanomorphZoom)
        Me.pnlPanoramo.Controls.Add(Me.picPanomorphVideo)
        Me.pnlPanoramo.Controls.Add(Me.picPanomorphLoading)
        Me.pnlPanoramo.Controls.Add(Me.picPanomorph)
        Me.pnlPanoramo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPanoramo.Location = New System.Drawing.Point(2, 2)
        Me.pnlPanoramo.Name = "pnlPanoramo"
        Me.pnlPanoramo.Size = New System.Drawing.Size(523, 329)
        Me.pnlPanoramo.TabIndex = 2
        '
        'pnlIPFMessage
        '
        Me.pnlIPFMessage.Controls.Add(Me.lblIPFName)
        Me.pnlIPFMessage.Controls.Add(Me.lblIPFMessage)
        Me.pnlIPFMessage.Controls.Add(Me.picRefresh)
        Me.pnlIPFMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HelpProvider1.SetHelpKeyword(Me.pnlIPFMessage, "2604")
        Me.HelpProvider1.SetHelpNavigator(Me.pnlIPFMessage, System.Windows.Forms.HelpNavigator.TopicId)
        Me.pnlIPFMessage.Location = New System.Drawing.Point(0, 0)
        Me.pnlIPFMessage.Name = "pnlIPFMessage"
        Me.HelpProvider1.SetShowHelp(Me.pnlIPFMessage, True)
        Me.pnlIPFMessage.Size = New System.Drawing.Size(523, 329)
        Me.pnlIPFMessage.TabIndex = 1
        Me.pnlIPFMessage.Visible = False
        '
        'lblIPFName
        '
        Me.lblIPFName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPFName.Location = New System.Drawing.Point(49, 151)
        Me.lblIPFName.Name = "lblIPFName"
        Me.lblIPFName.Size = New System.Drawing.Size(115, 18)
        Me.lblIPFName.TabIndex = 2
        Me.lblIPFName.Text = "lblIPFName"
        Me.lblIPFName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblIPFMessage
        '
        Me.lblIPFMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPFMessage.Location = New System.Drawing.Point(26, 22)
        Me.lblIPFMessage.Name = "lblIPFMessage"
        Me.lblIPFMessage.Size = New System.Drawing.Size(89, 15)
        Me.lblIPFMessage.TabIndex = 1
        Me.lblIPFMessage.Text = "lblIPFMessage"
        Me.lblIPFMessage.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'picRefresh
        '
        Me.picRefresh.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picRefresh.Image = My.Resources.Resources.Arrows
        Me.picRefresh.Location = New System.Drawing.Point(75, 103)
        Me.picRefresh.Name = "picRefresh"
        Me.picRefresh.Size = New System.Drawing.Size(28, 28)
        Me.picRefresh.TabIndex = 0
        Me.picRefresh.TabStop = False
        '
        'picPanomorphZoom
        '
        Me.picPanomorphZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPanomorphZoom.Location = New System.Drawing.Point(0, 0)
        Me.picPanomorphZoom.Name = "picPanomorphZoom"
        Me.picPanomorphZoom.Size = New System.Drawing.Size(523, 329)
        Me.picPanomorphZoom.TabIndex = 5
        Me.picPanomorphZoom.TabStop = False
        Me.picPanomorphZoom.Visible = False
        '
        'picPanomorphVideo
        '
        Me.picPanomorphVideo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPanomorphVideo.Location = New System.Drawing.Point(0, 0)
        Me.picPanomorphVideo.Name = "picPanomorphVideo"
        Me.picPanomorphVideo.Size = New System.Drawing.Size(523, 329)
        Me.picPanomorphVideo.TabIndex = 4
        Me.picPanomorphVideo.TabStop = False
        Me.picPanomorphVideo.Visible = False
        '
        'picPanomorphLoading
        '
        Me.picPanomorphLoading.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPanomorphLoading.Location = New System.Drawing.Point(0, 0)
        Me.picPanomorphLoading.Name = "picPanomorphLoading"
        Me.picPanomorphLoading.Size = New System.Drawing.Size(523, 329)
        Me.picPanomorphLoading.TabIndex = 3
        Me.picPanomorphLoading.TabStop = False
        Me.picPanomorphLoading.Visible = False
        Me.picPanomorphLoading.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'picPanomorph
        '
        Me.picPanomorph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPanomorph.Location = New System.Drawing.Point(0, 0)
        Me.picPanomorph.Name = "picPanomorph"
        Me.picPanomorph.Size = New System.Drawing.Size(523, 329)
        Me.picPanomorph.TabIndex = 3
        Me.picPanomorph.TabStop = False
        Me.picPanomorph.Visible = False
        '
        'toggPanomorph
        '
        Me.toggPanomorph.ButtonWidth = 100
        Me.toggPanomorph.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.toggPanomorph.Location = New System.Drawing.Point(2, 331)
        Me.toggPanomorph.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.toggPanomorph.Name = "toggPanomorph"
        Me.toggPanomorph.Option1Text = "3D"
        Me.toggPanomorph.Option1Visible = True
        Me.toggPanomorph.Option2Text = "Video"
        Me.toggPanomorph.Option2Visible = True
        Me.toggPanomorph.Option3Text = "Zoom"
        Me.toggPanomorph.Option3Visible = True
        Me.toggPanomorph.Size = New System.Drawing.Size(523, 28)
        Me.toggPanomorph.TabIndex = 3
        Me.toggPanomorph.Visible = False
        '
        'lblPanoramo1
        '
        Me.lblPanoramo1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPanoramo1.Location = New System.Drawing.Point(2, 2)
        Me.lblPanoramo1.Name = "lblPanoramo1"
        Me.lblPanoramo1.Size = New System.Drawing.Size(523, 357)
        Me.lblPanoramo1.TabIndex = 0
        Me.lblPanoramo1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'mnuPopupIncidentList
        '
        Me.mnuPopupIncidentList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupIncidentListDelete})
        Me.mnuPopupIncidentList.Name = "mnuPopupIncidentList"
        Me.mnuPopupIncidentList.Size = New System.Drawing.Size(175, 26)
        '
        'mnuPopupIncidentListDelete
        '
        Me.mnuPopupIncidentListDelete.Name = "mnuPopupIncidentListDelete"
        Me.mnuPopupIncidentListDelete.Size = New System.Drawing.Size(174, 22)
        Me.mnuPopupIncidentListDelete.Text = "Delete Observation"
        '
        'mnuPopupIncident
        '
        Me.mnuPopupIncident.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupIncidentConfiguration})
        Me.mnuPopupIncident.Name = "mnuPopupIncident"
        Me.mnuPopupIncident.Size = New System.Drawing.Size(204, 26)
        '
        'mnuPopupIncidentConfiguration
        '
        Me.mnuPopupIncidentConfiguration.Name = "mnuPopupIncidentConfiguration"
        Me.mnuPopupIncidentConfiguration.Size = New System.Drawing.Size(203, 22)
        Me.mnuPopupIncidentConfiguration.Text = "&Incident Configuration..."
        '
        'mnuPopupHeader
        '
        Me.mnuPopupHeader.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupHeaderChangeHeaderOrder})
        Me.mnuPopupHeader.Name = "mnuPopupHeader"
        Me.mnuPopupHeader.Size = New System.Drawing.Size(199, 26)
        '
        'mnuPopupHeaderChangeHeaderOrder
        '
        Me.mnuPopupHeaderChangeHeaderOrder.Name = "mnuPopupHeaderChangeHeaderOrder"
        Me.mnuPopupHeaderChangeHeaderOrder.Size = New System.Drawing.Size(198, 22)
        Me.mnuPopupHeaderChangeHeaderOrder.Text = "Change Header Order..."
        '
        'tsbNewMainline
        '
        Me.tsbNewMainline.AutoSize = False
        Me.tsbNewMainline.Enabled = False
        Me.tsbNewMainline.Image = My.Resources.Resources.Pipe
        Me.tsbNewMainline.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbNewMainline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNewMainline.Name = "tsbNewMainline"
        Me.tsbNewMainline.Size = New System.Drawing.Size(124, 36)
        Me.tsbNewMainline.Text = "New Mainline"
        Me.tsbNewMainline.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tsbNewManhole
        '
        Me.tsbNewManhole.AutoSize = False
        Me.tsbNewManhole.AutoToolTip = False
        Me.tsbNewManhole.Enabled = False
        Me.tsbNewManhole.Image = My.Resources.Resources.MH
        Me.tsbNewManhole.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbNewManhole.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNewManhole.Name = "tsbNewManhole"
        Me.tsbNewManhole.Size = New System.Drawing.Size(124, 36)
        Me.tsbNewManhole.Text = "New Manhole"
        '
        'tsbMainSep1
        '
        Me.tsbMainSep1.Name = "tsbMainSep1"
        Me.tsbMainSep1.Size = New System.Drawing.Size(6, 38)
        '
        'tsbOpen
        '
        Me.tsbOpen.AutoSize = False
        Me.tsbOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbOpen.Image = My.Resources.Resources.Open
        Me.tsbOpen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOpen.Name = "tsbOpen"
        Me.tsbOpen.Size = New System.Drawing.Size(36, 36)
        Me.tsbOpen.ToolTipText = "Open Inspection ..."
        '
        'tsbSave
        '
        Me.tsbSave.AutoSize = False
        Me.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSave.Enabled = False
        Me.tsbSave.Image = My.Resources.Resources.Save
        Me.tsbSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSave.Name = "tsbSave"
        Me.tsbSave.Size = New System.Drawing.Size(36, 36)
        Me.tsbSave.ToolTipText = "Save Inspection"
        '
        'tsbMainSep2
        '
        Me.tsbMainSep2.Name = "tsbMainSep2"
        Me.tsbMainSep2.Size = New System.Drawing.Size(6, 38)
        '
        'tsbTag
        '
        Me.tsbTag.AutoSize = False
        Me.tsbTag.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbTag.Enabled = False
        Me.tsbTag.Image = My.Resources.Resources.Tag
        Me.tsbTag.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbTag.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTag.Name = "tsbTag"
        Me.tsbTag.Size = New System.Drawing.Size(36, 36)
        Me.tsbTag.ToolTipText = "Tag Observation"
        '
        'tsbPreviewReports
        '
        Me.tsbPreviewReports.AutoSize = False
        Me.tsbPreviewReports.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPreviewReports.Enabled = False
        Me.tsbPreviewReports.Image = My.Resources.Resources.Preview
        Me.tsbPreviewReports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbPreviewReports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPreviewReports.Name = "tsbPreviewReports"
        Me.tsbPreviewReports.Size = New System.Drawing.Size(36, 36)
        Me.tsbPreviewReports.ToolTipText = "Preview Reports..."
        '
        'tsbMainSep3
        '
        Me.tsbMainSep3.Name = "tsbMainSep3"
        Me.tsbMainSep3.Size = New System.Drawing.Size(6, 38)
        '
        'tsbLaunchScanner
        '
        Me.tsbLaunchScanner.AutoSize = False
        Me.tsbLaunchScanner.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLaunchScanner.Image = My.Resources.Resources.Panoramo
        Me.tsbLaunchScanner.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbLaunchScanner.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLaunchScanner.Name = "tsbLaunchScanner"
        Me.tsbLaunchScanner.Size = New System.Drawing.Size(36, 36)
        Me.tsbLaunchScanner.ToolTipText = "Launch MIRAVEL Scanner ..."
        '
        'tsbUnfoldedView
        '
        Me.tsbUnfoldedView.AutoSize = False
        Me.tsbUnfoldedView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbUnfoldedView.Image = My.Resources.Resources.Unfolded
        Me.tsbUnfoldedView.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbUnfoldedView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUnfoldedView.Name = "tsbUnfoldedView"
        Me.tsbUnfoldedView.Size = New System.Drawing.Size(36, 36)
        Me.tsbUnfoldedView.ToolTipText = "Show Unfolded View..."
        '
        'tsbMIRAVELSettings
        '
        Me.tsbMIRAVELSettings.AutoSize = False
        Me.tsbMIRAVELSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbMIRAVELSettings.Image = My.Resources.Resources.MIRAVELSettings
        Me.tsbMIRAVELSettings.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbMIRAVELSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMIRAVELSettings.Name = "tsbMIRAVELSettings"
        Me.tsbMIRAVELSettings.Size = New System.Drawing.Size(36, 36)
        Me.tsbMIRAVELSettings.ToolTipText = "PANORAMO Settings..."
        '
        'tspMain
        '
        Me.tspMain.AutoSize = False
        Me.tspMain.BackColor = System.Drawing.Color.Transparent
        Me.tspMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.HelpProvider1.SetHelpKeyword(Me.tspMain, "2601")
        Me.HelpProvider1.SetHelpNavigator(Me.tspMain, System.Windows.Forms.HelpNavigator.TopicId)
        Me.tspMain.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tspMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbNewMainline, Me.tsbNewManhole, Me.tsbMainSep1, Me.tsbOpen, Me.tsbImportHeader, Me.tsbSave, Me.tsbMainSep2, Me.tsbTag, Me.tsbComponentSnapshot, Me.tsbDigiSewerSnapshot, Me.tsbPreviewReports, Me.tsbAbandon, Me.tsbMainSep3, Me.tsbLaunchScanner, Me.tsbUnfoldedView, Me.tsbUnfoldedViewMorph, Me.tsb3DMeasure, Me.tsbMIRAVELSettings, Me.tsbShowPointCloud})
        Me.tspMain.Location = New System.Drawing.Point(0, 24)
        Me.tspMain.Margin = New System.Windows.Forms.Padding(0, 9, 0, 0)
        Me.tspMain.Name = "tspMain"
        Me.tspMain.Padding = New System.Windows.Forms.Padding(4, 1, 1, 0)
        Me.tspMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.HelpProvider1.SetShowHelp(Me.tspMain, True)
        Me.tspMain.Size = New System.Drawing.Size(1185, 39)
        Me.tspMain.TabIndex = 0
        Me.tspMain.TabStop = True
        '
        'tsbImportHeader
        '
        Me.tsbImportHeader.AutoSize = False
        Me.tsbImportHeader.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbImportHeader.Enabled = False
        Me.tsbImportHeader.Image = My.Resources.Resources.ImportHeader
        Me.tsbImportHeader.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbImportHeader.Name = "tsbImportHeader"
        Me.tsbImportHeader.Size = New System.Drawing.Size(36, 36)
        Me.tsbImportHeader.ToolTipText = "Import Header Data..."
        '
        'tsbComponentSnapshot
        '
        Me.tsbComponentSnapshot.AutoSize = False
        Me.tsbComponentSnapshot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbComponentSnapshot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSnapshotBench, Me.mnuSnapshotChannel, Me.mnuSnapshotChimneyExterior, Me.mnuSnapshotChimneyInterior, Me.mnuSnapshotConeExterior, Me.mnuSnapshotConeInterior, Me.mnuSnapshotWallExterior, Me.mnuSnapshotWallInterior})
        Me.tsbComponentSnapshot.Enabled = False
        Me.tsbComponentSnapshot.Image = My.Resources.Resources.Snapshot
        Me.tsbComponentSnapshot.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbComponentSnapshot.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbComponentSnapshot.Name = "tsbComponentSnapshot"
        Me.tsbComponentSnapshot.Size = New System.Drawing.Size(48, 36)
        Me.tsbComponentSnapshot.ToolTipText = "Make Component Snapshot"
        Me.tsbComponentSnapshot.Visible = False
        '
        'mnuSnapshotBench
        '
        Me.mnuSnapshotBench.Name = "mnuSnapshotBench"
        Me.mnuSnapshotBench.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotBench.Tag = "Bench"
        Me.mnuSnapshotBench.Text = "Bench"
        '
        'mnuSnapshotChannel
        '
        Me.mnuSnapshotChannel.Name = "mnuSnapshotChannel"
        Me.mnuSnapshotChannel.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotChannel.Tag = "Channel"
        Me.mnuSnapshotChannel.Text = "Channel"
        '
        'mnuSnapshotChimneyExterior
        '
        Me.mnuSnapshotChimneyExterior.Name = "mnuSnapshotChimneyExterior"
        Me.mnuSnapshotChimneyExterior.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotChimneyExterior.Tag = "Chimney Exterior"
        Me.mnuSnapshotChimneyExterior.Text = "Chimney Exterior"
        '
        'mnuSnapshotChimneyInterior
        '
        Me.mnuSnapshotChimneyInterior.Name = "mnuSnapshotChimneyInterior"
        Me.mnuSnapshotChimneyInterior.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotChimneyInterior.Tag = "Chimeny Interior"
        Me.mnuSnapshotChimneyInterior.Text = "Chimeny Interior"
        '
        'mnuSnapshotConeExterior
        '
        Me.mnuSnapshotConeExterior.Name = "mnuSnapshotConeExterior"
        Me.mnuSnapshotConeExterior.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotConeExterior.Tag = "Cone Exterior"
        Me.mnuSnapshotConeExterior.Text = "Cone Exterior"
        '
        'mnuSnapshotConeInterior
        '
        Me.mnuSnapshotConeInterior.Name = "mnuSnapshotConeInterior"
        Me.mnuSnapshotConeInterior.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotConeInterior.Tag = "Cone Interior"
        Me.mnuSnapshotConeInterior.Text = "Cone Interior"
        '
        'mnuSnapshotWallExterior
        '
        Me.mnuSnapshotWallExterior.Name = "mnuSnapshotWallExterior"
        Me.mnuSnapshotWallExterior.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotWallExterior.Tag = "Wall Exterior"
        Me.mnuSnapshotWallExterior.Text = "Wall Exterior"
        '
        'mnuSnapshotWallInterior
        '
        Me.mnuSnapshotWallInterior.Name = "mnuSnapshotWallInterior"
        Me.mnuSnapshotWallInterior.Size = New System.Drawing.Size(164, 22)
        Me.mnuSnapshotWallInterior.Tag = "Wall Interior"
        Me.mnuSnapshotWallInterior.Text = "Wall Interior"
        '
        'tsbDigiSewerSnapshot
        '
        Me.tsbDigiSewerSnapshot.AutoSize = False
        Me.tsbDigiSewerSnapshot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDigiSewerSnapshot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDigiSewerSnapshotPhoto1, Me.mnuDigiSewerSnapshotPhoto2, Me.mnuDigiSewerSnapshotSideScan, Me.mnuDigiSewerSnapshotFrontView, Me.mnuDigiSewerSnapshot3DView, Me.mnuDigiSewerSnapshotPanoView})
        Me.tsbDigiSewerSnapshot.Enabled = False
        Me.tsbDigiSewerSnapshot.Image = My.Resources.Resources.Snapshot
        Me.tsbDigiSewerSnapshot.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbDigiSewerSnapshot.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDigiSewerSnapshot.Name = "tsbDigiSewerSnapshot"
        Me.tsbDigiSewerSnapshot.Size = New System.Drawing.Size(48, 36)
        Me.tsbDigiSewerSnapshot.ToolTipText = "DigiSewer Snapshots"
        Me.tsbDigiSewerSnapshot.Visible = False
        '
        'mnuDigiSewerSnapshotPhoto1
        '
        Me.mnuDigiSewerSnapshotPhoto1.Name = "mnuDigiSewerSnapshotPhoto1"
        Me.mnuDigiSewerSnapshotPhoto1.Size = New System.Drawing.Size(130, 22)
        Me.mnuDigiSewerSnapshotPhoto1.Text = "Photo 1"
        '
        'mnuDigiSewerSnapshotPhoto2
        '
        Me.mnuDigiSewerSnapshotPhoto2.Name = "mnuDigiSewerSnapshotPhoto2"
        Me.mnuDigiSewerSnapshotPhoto2.Size = New System.Drawing.Size(130, 22)
        Me.mnuDigiSewerSnapshotPhoto2.Text = "Photo 2"
        '
        'mnuDigiSewerSnapshotSideScan
        '
        Me.mnuDigiSewerSnapshotSideScan.Name = "mnuDigiSewerSnapshotSideScan"
        Me.mnuDigiSewerSnapshotSideScan.Size = New System.Drawing.Size(130, 22)
        Me.mnuDigiSewerSnapshotSideScan.Text = "Side Scan"
        '
        'mnuDigiSewerSnapshotFrontView
        '
        Me.mnuDigiSewerSnapshotFrontView.Name = "mnuDigiSewerSnapshotFrontView"
        Me.mnuDigiSewerSnapshotFrontView.Size = New System.Drawing.Size(130, 22)
        Me.mnuDigiSewerSnapshotFrontView.Text = "Front View"
        '
        'mnuDigiSewerSnapshot3DView
        '
        Me.mnuDigiSewerSnapshot3DView.Name = "mnuDigiSewerSnapshot3DView"
        Me.mnuDigiSewerSnapshot3DView.Size = New System.Drawing.Size(130, 22)
        Me.mnuDigiSewerSnapshot3DView.Text = "3D View"
        '
        'mnuDigiSewerSnapshotPanoView
        '
        Me.mnuDigiSewerSnapshotPanoView.Name = "mnuDigiSewerSnapshotPanoView"
        Me.mnuDigiSewerSnapshotPanoView.Size = New System.Drawing.Size(130, 22)
        Me.mnuDigiSewerSnapshotPanoView.Text = "Pano View"
        '
        'tsbAbandon
        '
        Me.tsbAbandon.AutoSize = False
        Me.tsbAbandon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAbandon.Enabled = False
        Me.tsbAbandon.Image = My.Resources.Resources.Abandon
        Me.tsbAbandon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAbandon.Name = "tsbAbandon"
        Me.tsbAbandon.Size = New System.Drawing.Size(36, 36)
        Me.tsbAbandon.ToolTipText = "Abandon Inspection"
        '
        'tsbUnfoldedViewMorph
        '
        Me.tsbUnfoldedViewMorph.AutoSize = False
        Me.tsbUnfoldedViewMorph.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLargeUnfolded, Me.ToolStripSeparator2, Me.mnuLargeUnfoldedFlip, Me.mnuLocalUnfoldedFlip})
        Me.tsbUnfoldedViewMorph.Image = My.Resources.Resources.Unfolded
        Me.tsbUnfoldedViewMorph.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbUnfoldedViewMorph.Name = "tsbUnfoldedViewMorph"
        Me.tsbUnfoldedViewMorph.Size = New System.Drawing.Size(124, 36)
        Me.tsbUnfoldedViewMorph.Text = "Unfolded View"
        Me.tsbUnfoldedViewMorph.ToolTipText = "Show Unfolded View..."
        '
        'mnuLargeUnfolded
        '
        Me.mnuLargeUnfolded.Name = "mnuLargeUnfolded"
        Me.mnuLargeUnfolded.Size = New System.Drawing.Size(187, 22)
        Me.mnuLargeUnfolded.Text = "Show Large Unfolded"
        Me.mnuLargeUnfolded.ToolTipText = "Show Unfolded"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(184, 6)
        '
        'mnuLargeUnfoldedFlip
        '
        Me.mnuLargeUnfoldedFlip.Name = "mnuLargeUnfoldedFlip"
        Me.mnuLargeUnfoldedFlip.Size = New System.Drawing.Size(187, 22)
        Me.mnuLargeUnfoldedFlip.Text = "Flip Large Unfolded"
        Me.mnuLargeUnfoldedFlip.ToolTipText = "Flip Unfolded"
        '
        'mnuLocalUnfoldedFlip
        '
        Me.mnuLocalUnfoldedFlip.Name = "mnuLocalUnfoldedFlip"
        Me.mnuLocalUnfoldedFlip.Size = New System.Drawing.Size(187, 22)
        Me.mnuLocalUnfoldedFlip.Text = "Flip Local Unfolded"
        Me.mnuLocalUnfoldedFlip.ToolTipText = "Flip Local Unfolded"
        '
        'tsb3DMeasure
        '
        Me.tsb3DMeasure.AutoSize = False
        Me.tsb3DMeasure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsb3DMeasure.Enabled = False
        Me.tsb3DMeasure.Image = My.Resources.Resources.ruler
        Me.tsb3DMeasure.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsb3DMeasure.Name = "tsb3DMeasure"
        Me.tsb3DMeasure.Size = New System.Drawing.Size(36, 36)
        Me.tsb3DMeasure.ToolTipText = "Free 3D Measure"
        '
        'tsbShowPointCloud
        '
        Me.tsbShowPointCloud.Enabled = False
        Me.tsbShowPointCloud.Image = My.Resources.Resources.pwvermessung
        Me.tsbShowPointCloud.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbShowPointCloud.Name = "tsbShowPointCloud"
        Me.tsbShowPointCloud.Size = New System.Drawing.Size(107, 35)
        Me.tsbShowPointCloud.Text = "Point Cloud..."
        '
        'miniToolStrip
        '
        Me.miniToolStrip.AutoSize = False
        Me.miniToolStrip.CanOverflow = False
        Me.miniToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.miniToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.miniToolStrip.Location = New System.Drawing.Point(75, 3)
        Me.miniToolStrip.Name = "miniToolStrip"
        Me.miniToolStrip.Size = New System.Drawing.Size(285, 25)
        Me.miniToolStrip.TabIndex = 9
        '
        'AHKStatus
        '
        Me.AHKStatus.Location = New System.Drawing.Point(0, 14)
        Me.AHKStatus.Name = "AHKStatus"
        Me.AHKStatus.Size = New System.Drawing.Size(117, 115)
        Me.AHKStatus.TabIndex = 1
        Me.AHKStatus.Text = "AHKStatus:"
        Me.AHKStatus.UseVisualStyleBackColor = True
        '
        'AHKPrismaMode
        '
        Me.AHKPrismaMode.Location = New System.Drawing.Point(534, 384)
        Me.AHKPrismaMode.Name = "AHKPrismaMode"
        Me.AHKPrismaMode.Size = New System.Drawing.Size(117, 115)
        Me.AHKPrismaMode.TabIndex = 7
        Me.AHKPrismaMode.Text = "AHKPrismaMode:"
        Me.AHKPrismaMode.UseVisualStyleBackColor = True
        Me.AHKPrismaMode.Visible = False
        '
        'wrkLoadPanomorphImage
        '
        Me.wrkLoadPanomorphImage.WorkerReportsProgress = True
        Me.wrkLoadPanomorphImage.WorkerSupportsCancellation = True
        '
        'RalnoVo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1185, 874)
        Me.Controls.Add(Me.tspMain)
        Me.Controls.Add(Me.mnuMain)
        Me.Controls.Add(Me.spltData)
        Me.Controls.Add(Me.stsMain)
        Me.Controls.Add(Me.AHKStatus)
        Me.Controls.Add(Me.AHKPrismaMode)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TableOfContents)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "RalnoVo"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.stsMain.ResumeLayout(False)
        Me.stsMain.PerformLayout()
        Me.spltData.Panel1.ResumeLayout(False)
        Me.spltData.Panel2.ResumeLayout(False)
        CType(Me.spltData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltData.ResumeLayout(False)
        CType(Me.tpgHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgHeader.ResumeLayout(False)
        CType(Me.ctlHeaderInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tpgInletOutlet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgInletOutlet.ResumeLayout(False)
        Me.spltInletOutlet.Panel1.ResumeLayout(False)
        Me.spltInletOutlet.Panel2.ResumeLayout(False)
        CType(Me.spltInletOutlet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltInletOutlet.ResumeLayout(False)
        Me.spltInletOutletList.Panel1.ResumeLayout(False)
        Me.spltInletOutletList.Panel1.PerformLayout()
        Me.spltInletOutletList.Panel2.ResumeLayout(False)
        CType(Me.spltInletOutletList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltInletOutletList.ResumeLayout(False)
        Me.tspInletOutlet.ResumeLayout(False)
        Me.tspInletOutlet.PerformLayout()
        CType(Me.lvwInletOutlets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctlInletOutletPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctlInletOutletHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tpgIncident, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgIncident.ResumeLayout(False)
        CType(Me.ctlDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tpgUnfolded, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgUnfolded.ResumeLayout(False)
        CType(Me.picUnfolded, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltPanoramo.Panel1.ResumeLayout(False)
        Me.spltPanoramo.Panel2.ResumeLayout(False)
        CType(Me.spltPanoramo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltPanoramo.ResumeLayout(False)
        Me.pnlPanoramo.ResumeLayout(False)
        Me.pnlIPFMessage.ResumeLayout(False)
        CType(Me.picRefresh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPanomorphZoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPanomorphVideo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPanomorphLoading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPanomorph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuPopupIncidentList.ResumeLayout(False)
        Me.mnuPopupIncident.ResumeLayout(False)
        Me.mnuPopupHeader.ResumeLayout(False)
        Me.tspMain.ResumeLayout(False)
        Me.tspMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
