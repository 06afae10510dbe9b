Namespace TORVOTEC.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses. Assigning a different instance to
    ''' one of these fields detaches those handlers from the old object and attaches them to the new
    ''' one.
    ''' </summary>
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
    Friend WithEvents mnuHelpSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pgbMerge As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents pnlInspCount As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuHelpShellLogFlow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpShellLogCustom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSepLog As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpShellLogUI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuText As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuTextCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTextPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLibraryUpdateStructure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLibrarySep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cboTemplateFilter As TORVOTEC.LorriLia.PTComboBox
    Friend WithEvents mnuLibraryUndoLibraryChange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fraRemoteStagingPaths As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents lvwStagingPaths As System.Windows.Forms.ListView
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents fraArchiveLocation As System.Windows.Forms.GroupBox
    Friend WithEvents pnlCompatibilityWarning As System.Windows.Forms.Panel
    Friend WithEvents lblCompatibilityWarning0 As System.Windows.Forms.Label
    Friend WithEvents picWarning As System.Windows.Forms.PictureBox
    Friend WithEvents lblCompatibilityWarning As System.Windows.Forms.Label
    Friend WithEvents lblArchiveDir As System.Windows.Forms.Label
    Friend WithEvents lblLibrary As System.Windows.Forms.Label
    Friend WithEvents cmdArchiveDir As System.Windows.Forms.Button
    Friend WithEvents txtArchiveDir As System.Windows.Forms.TextBox
    Friend WithEvents txtLibrary As System.Windows.Forms.TextBox
    Friend WithEvents cmdLibraryPath As System.Windows.Forms.Button
    ''' <summary>
    ''' DoWork runs on a thread-pool thread, so it must not read or set any of the controls declared
    ''' above. UI updates belong in ProgressChanged or RunWorkerCompleted, which run back on the UI
    ''' thread when the worker is started from it.
    ''' </summary>
    Friend WithEvents wrkProcess As System.ComponentModel.BackgroundWorker

#Region "Properties"
    '''<summary>contains the location of the remote PTView folder.</summary>
    Public gstrPTViewPath As String
#End Region

#Region "Variables"

    Private mbolAdmin As Boolean

    'dblclck var's
    Private mstrStagingPathList As String

    ' dblClk folder filters
    Private mdaPTLRuns As OleDb.OleDbDataAdapter
    Private mdaPTDRuns As OleDb.OleDbDataAdapter
    Private mdsPTLRuns As DataSet
    Private mdsPTDRuns As DataSet

    Private mstrDefaultArchiveDir As String

    Private mstrTemplateName As String
    Private mbolLoaded As Boolean

    ''' <summary>
    ''' ADODB objects are COM objects, and closing this connection is not part of the Dispose
    ''' override below.
    ''' </summary>
    Private mconSourceADO As ADODB.Connection        'Library

    '''<summary>contains the string displayed as the build number for the Library.exe.</summary>
    Private mstrDisplayVersion As String

    Private mstrInspectionName As String
    ''' <summary>
    ''' This starts as an empty string, unlike mstrInspectionName, so members such as Length or Trim
    ''' can be called before the first assignment without a NullReferenceException.
    ''' </summary>
    Private mstrInspectionFolder As String = ""

    '''<summary>Disables the movement of data processing but still allows for library views and item maintenance items to be accessed.</summary>
    Private mbTransferDisabled As Boolean

    '''<summary>Disables the movement of data into the library but still allows move to library.</summary>
    Private mbAddDisabled As Boolean

    Private mbLibraryStatusCheck As Boolean
    Private mbInProcess As Boolean

    '''<summary>Overload for the RefreshInspectionViewItemData routine used to force a complete refresh that avoids the FileExist calls
    ''' to verify the base live file accessibility (error catching).</summary>
    Private mbInProcess_ItemStatusRefresh As Boolean

    '''<summary>Triggers logging of how many snapshots are added via the XMLAdded configuration value preventing excess log writing of this item.</summary>
    Private mbLog_SnapshotsAdded As Boolean

    '''<summary>Flag used to indicate when to exit the inspection add process.</summary>
    Private mbAbort As Boolean

    '''<summary>String variable used to handle the Inspection add error reporting into the log (can be quite long with all paths in Debug mode.</summary>
    Private mstrInspectionAddError As String = ""

    '''<summary>Hold the last Selected Archive directory to make sure CheckArchiveDisplay is not over-called and multiple CheckItemStatus calls, which also thrash the Database.  </summary>
    Private mstrArchiveDir As String

    '''<summary>This variable holds the total number of inspections processed for the directory refresh.  Used for the %complete variable
    ''' during refreshing of items.</summary>
    Private mlngInspectionsProcessed As Long

    '''<summary> In theory, this will ONLY be called when adding a data series.  In this case, we do not care about archive path, we just want 
    ''' it to quickly compare what is in the DB.  Future caveats like make sure archive path is blank just in case.  This is called only for 
    ''' the FastCheckStatus subroutine.  Will use the routine unless otherwise specified such as a dblick on a specific item or item add.  </summary>
    Private mbDBQuickCompare As Boolean

    '''<summary>Variable used in association with the FastCheckStatus.  This is used it indicate whether or not we need to make individual 
    ''' template calls to refresh the library (slow).  This will break into a full item calls when needed.</summary>
    Private mbIncompatibleTemplates As Boolean

    '''<summary>Variable implemented to avoid rewriting the shell control logic just to add any sort of extra non-control related text to the
    ''' status bar and need as a control display such as information about the Library staging paths used for this library instance.  
    ''' Note:  The control subroutine will protect from clobbering this information.</summary>
    Private mbStructureOnly As Boolean

    '''<summary>Variable used to store the total number of items in Library.  Only set once order to avoid recalculating the value.</summary>
    Private mlngInspectionsInLibrary As Long

    '''<summary>Variable used to store the total number of new items in Library / Staging Directories. </summary>
    Private mlngNewInspections As Long

    ''''<summary>Variable used to store the total number of new items added to the Library at the end of the FastCheck call.</summary>
    Private mlngInpectionsAdded As Long

    '''<summary>This variable stores a list of templates that have been detected as present in the current library's runs.</summary>
    Private mdictFoundTemplates As Dictionary(Of String, Long)

#End Region

#Region "Routines"

#Region "Library Form Initialization Code"

    ''' <summary>
    ''' This is the base of the Win32 ListView message range, and the other LVM_ values are offsets
    ''' from it.
    ''' </summary>
    Private Const LVM_FIRST As Long = &H1000
    ''' <summary>
    ''' LVM_GETCOUNTPERPAGE works out to &amp;H1000 + 40 = &amp;H1028, which is 4136 decimal. A
    ''' ListView in list or report view answers it with the number of items that fit fully in its
    ''' visible area, and it uses neither wParam nor lParam, so both are passed as 0.
    ''' </summary>
    Private Const LVM_GETCOUNTPERPAGE As Long = (LVM_FIRST + 40)
    ''' <summary>
    ''' The ANSI alias makes no difference here because no parameter carries a string. wMsg is an
    ''' Integer while the constants above are Long, so a message value must fit in 32 bits when it
    ''' is passed, as 4136 does.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd _
        As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

#End Region

#End Region

#Region "FileName / Folder Manipulation"
#End Region

    ''' <summary>
    ''' InitializeComponent creates every control declared above, so constructor code that touches
    ''' those fields must come after this call or it meets Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False the call comes from the finalizer, where other managed objects
        ' may already be finalized, so the container is only disposed on an explicit Dispose. The
        ' Nothing check keeps Dispose from throwing if InitializeComponent never created the
        ' container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs on both the explicit and the finalizer path, so the base Form still releases
        ' its window handle and its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
