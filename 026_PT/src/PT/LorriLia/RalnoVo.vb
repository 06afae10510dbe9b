' Holds the designer-side half of a Windows Forms form: a Dispose override, the component
' container, and WithEvents fields for toolbar buttons, menu items, grids, picture boxes, panels,
' ActiveX-style header, clock and incident controls, a background worker and a timer. The fields
' are filled elsewhere in the partial class, and event handlers bind to them through Handles
' clauses. A shell32 import gives the class a way to ask Windows for a special folder path.
Imports System
Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Forms
Imports C1.Win.C1List
Imports PT.PACP.Atlas
Imports PT.LorriLia.Data
Imports PT.LorriLia.PTControls
Imports PT.Theming
Imports PT.Utilities.Reflection
Imports PT.XMLToolbox
Imports X = System.Xml
Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base disposal still runs if disposing the component
        ' container throws.
        Try
            ' When disposing is False the call comes from the finalizer, so managed objects must
            ' not be touched. The container can be Nothing when no designer component needed one.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Form's base Dispose releases the window handle and disposes the child controls, so
            ' the fields below need no separate cleanup here.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field detaches its Handles-bound handlers from the old object and attaches
    ''' them to the new one whenever it is assigned. Assigning Nothing therefore silences those
    ''' handlers.
    ''' </summary>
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
    ''' <summary>
    ''' This grid alone is Public rather than Friend, so code outside the assembly can reach it.
    ''' </summary>
    Public WithEvents lvwDetails As PT.LorriLia.PTControls.PTDetailGrid
    Friend WithEvents tpgUnfolded As System.Windows.Forms.PictureBox
    Friend WithEvents picUnfolded As System.Windows.Forms.PictureBox
    Friend WithEvents toggPanomorph As PT.LorriLia.PTToggleBar3
    Friend WithEvents picPanomorphZoom As System.Windows.Forms.PictureBox
    Friend WithEvents picPanomorphVideo As System.Windows.Forms.PictureBox
    Friend WithEvents picPanomorph As System.Windows.Forms.PictureBox
    Friend WithEvents picPanomorphLoading As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' DoWork runs on a thread-pool thread, so any control access must wait for ProgressChanged or
    ''' RunWorkerCompleted. Those events return to the UI thread when the worker is started from it.
    ''' </summary>
    Friend WithEvents wrkLoadPanomorphImage As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread and only while Enabled is True. Its
    ''' handlers can update controls directly, but long work in them blocks the form.
    ''' </summary>
    Friend WithEvents tmrDigiSewer As System.Windows.Forms.Timer
    Friend WithEvents tsbDigiSewerSnapshot As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuDigiSewerSnapshotPhoto1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDigiSewerSnapshotPhoto2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDigiSewerSnapshotSideScan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDigiSewerSnapshotFrontView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDigiSewerSnapshot3DView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDigiSewerSnapshotPanoView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsPanomorphSettings As System.Windows.Forms.ToolStripMenuItem

#Region "   Private Declarations"


#End Region

    ''' <summary>
    ''' Declared apart from the designer block but still WithEvents, so handlers for this header
    ''' bind the same way as the controls above.
    ''' </summary>
    Friend WithEvents MacpHeader As MiviTix.MACPHeader

    ''' <summary>
    ''' The call returns an HRESULT, where 0 means success, and nFolder takes a CSIDL folder
    ''' identifier. The StringBuilder passed as pszPath needs a capacity of at least 260 characters,
    ''' the Windows MAX_PATH. No CharSet is given, so default Ansi marshalling applies and the ANSI
    ''' export is resolved.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("shell32.dll", EntryPoint:="SHGetFolderPath")> _
    Private Shared Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal pszPath As StringBuilder) As Integer
    End Function

End Class
End Namespace
