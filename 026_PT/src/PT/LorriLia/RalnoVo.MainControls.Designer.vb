Namespace PT.LorriLia
Partial Class RalnoVo
    Inherits System.Windows.Forms.Form

    Friend WithEvents spltPanoramo As System.Windows.Forms.SplitContainer
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileMainline As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileManhole As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileLaunchMIRAVELScanner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsLocatedMIRAVELScanner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents stsMain As System.Windows.Forms.StatusStrip
    Friend WithEvents slblStagingPath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents spltData As System.Windows.Forms.SplitContainer
    Friend WithEvents lblPanoramo1 As System.Windows.Forms.Label
    Friend WithEvents mnuFileSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupIncidentList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuPopupIncidentListDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupIncident As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuPopupIncidentConfiguration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsShowUnfoldedView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuToolsReportOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupHeader As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuPopupHeaderChangeHeaderOrder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsPanoramoSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuToolsTransferProductLicense As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsUpgradeProductLicense As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsEnglishUnits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuToolsAssociatePTD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsConfigureGPS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileImportHeader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileMainlineNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileMainlineNewIPF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileManholeNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileManholeNewIPF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbNewMainline As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbNewManhole As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbMainSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbMainSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbTag As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPreviewReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbMainSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbLaunchScanner As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbUnfoldedView As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbMIRAVELSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents tspMain As System.Windows.Forms.ToolStrip
    Friend WithEvents tabData As PT.LorriLia.PTToggleBar3
    Friend WithEvents tpgHeader As System.Windows.Forms.PictureBox
    Friend WithEvents tpgInletOutlet As System.Windows.Forms.PictureBox
    Friend WithEvents spltInletOutlet As System.Windows.Forms.SplitContainer
    Friend WithEvents spltInletOutletList As System.Windows.Forms.SplitContainer
    Friend WithEvents tspInletOutlet As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbAddInletOutlet As System.Windows.Forms.ToolStripButton
End Class
End Namespace
