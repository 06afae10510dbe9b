Namespace PT.LorriLia
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents fbd As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ssMain As System.Windows.Forms.StatusStrip
    Friend WithEvents imlInspections As System.Windows.Forms.ImageList
    Friend WithEvents cmnuInspections As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fraInspections As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents lvwInspections As System.Windows.Forms.ListView
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRestoreToNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenInspectionFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdTransferSelected As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents cmnuStagingPaths As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpenStagingPath As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuArchiveDir As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpenArchiveDirectory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbOptions As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsddDev As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuDevShellLib As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLibrarySep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuLibraryStatusCheck As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imlToolbar As System.Windows.Forms.ImageList
    Friend WithEvents lblTemplateFilter As System.Windows.Forms.Label
    Friend WithEvents pnlStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pgbTransfer As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents picToolbarTransferActive As System.Windows.Forms.PictureBox
    Friend WithEvents picToolbarTranferDisabled As System.Windows.Forms.PictureBox
    Friend WithEvents picToolbarDB As System.Windows.Forms.PictureBox
    Friend WithEvents mnuLibraryMerge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pgbStatus As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents pnlAbort As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsbDebug As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuDebugPGBToggle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugPGBTransferToggle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbStatusCheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuLibraryAddField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugSetTemplateFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AHKStatus As System.Windows.Forms.Button
    Friend WithEvents mnuDebugShowHardwareID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugShowAppPath As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugSetArchive As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearArchiveField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuLibraryField As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpenLibraryDir As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearLibraryField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbFindInspections As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuDebugVersionToggle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDebugUnloadTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugSizeWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugSize800 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugSize720 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugSize1024 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbHelp As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
