Imports System.ComponentModel
Imports TORVOTEC.LorriLia.PTControls

Imports ADODB
Imports TORVOTEC.LorriLia.PanomorphLib

Namespace TORVOTEC.LorriLia
Partial Class RalnoVo
    Inherits System.Windows.Forms.Form

    Friend WithEvents tsbDeleteInletOutlet As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbInletOutletSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbSaveInletOutlet As System.Windows.Forms.ToolStripButton
    Friend WithEvents lvwInletOutlets As C1.Win.C1List.C1List
    Friend WithEvents ctlInletOutletPosition As AxPTClockOCX.AxPTClock
    Friend WithEvents tpgIncident As System.Windows.Forms.PictureBox
    Friend WithEvents pnlIPFMessage As System.Windows.Forms.Panel
    Friend WithEvents lblIPFName As System.Windows.Forms.Label
    Friend WithEvents lblIPFMessage As System.Windows.Forms.Label
    Friend WithEvents picRefresh As System.Windows.Forms.PictureBox
    Friend WithEvents miniToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AHKStatus As System.Windows.Forms.Button
    Friend WithEvents mnuDebug As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugLoadDemoHeader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbImportHeader As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAbandon As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsb3DMeasure As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbShowPointCloud As System.Windows.Forms.ToolStripButton
    Friend WithEvents ctlHeaderInfo As AxPTHeaderOCX.AxPTHeader
    Friend WithEvents ctlInletOutletHeader As AxPTHeaderOCX.AxPTHeader
    Friend WithEvents ctlDetail As AxPTIncidentOCX.AxPTIncident
    Friend WithEvents tsbComponentSnapshot As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuSnapshotBench As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSnapshotChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSnapshotChimneyExterior As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSnapshotChimneyInterior As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSnapshotConeExterior As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSnapshotConeInterior As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSnapshotWallExterior As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSnapshotWallInterior As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents slblSnapshotIndicator As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pnlPanoramo As System.Windows.Forms.Panel
    Friend WithEvents mnuToolsAutoSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsOverrideIPFTypeCheck As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbUnfoldedViewMorph As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuLargeUnfolded As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuLargeUnfoldedFlip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLocalUnfoldedFlip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AHKPrismaMode As System.Windows.Forms.Button
    Friend WithEvents lvwDetails As PTDetailGrid
    Friend WithEvents tpgUnfolded As System.Windows.Forms.PictureBox
    Friend WithEvents picUnfolded As System.Windows.Forms.PictureBox
    Friend WithEvents toggPanomorph As PTToggleBar3
    Friend WithEvents picPanomorphZoom As System.Windows.Forms.PictureBox
    Friend WithEvents picPanomorphVideo As System.Windows.Forms.PictureBox
    Friend WithEvents picPanomorph As System.Windows.Forms.PictureBox
    Friend WithEvents picPanomorphLoading As System.Windows.Forms.PictureBox
    Friend WithEvents wrkLoadPanomorphImage As BackgroundWorker
    Friend WithEvents tmrDigiSewer As System.Windows.Forms.Timer
    Friend WithEvents tsbDigiSewerSnapshot As System.Windows.Forms.ToolStripDropDownButton

End Class
End Namespace
