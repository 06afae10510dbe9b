' Holds the designer-generated declarations of a Windows Forms dialog: its controls, dialogs,
' context menu, image list and a C1 PDF document, plus integer layout constants, state flags and
' the Dispose override. Every control field is declared WithEvents, so methods in the class can
' attach to its events with Handles clauses. Those bindings move to whatever object is later
' assigned to the field. Dispose releases the shared components container and then passes control
' to the base Form.
Option Strict On
Option Explicit On

Imports C1.Win.C1Command

Namespace PT.NASSCO
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class NASSCOUtility
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' A Dim at class level in a class defaults to Private access, so this field is visible only
    ''' inside the form.
    ''' </summary>
    Dim mTabIndex As Integer

    ''' <summary>
    ''' Components registered with this container are released by a single Dispose call on it. It
    ''' can be Nothing, which is why Dispose checks it first.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents sbrMain As System.Windows.Forms.StatusStrip
    Friend WithEvents pnlStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pgbValidateProc As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents pgbValiateStruct As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents pnlClose As System.Windows.Forms.Panel
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents fbd As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents mnuPopupDebug As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuShellAppPath As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdValidatePT As System.Windows.Forms.Button
    Friend WithEvents cmdValidateNASSCO As System.Windows.Forms.Button
    Friend WithEvents c1PDF As C1.C1Pdf.C1PdfDocument
    Friend WithEvents tpAbout As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents ApplicationTitle As System.Windows.Forms.Label
    Friend WithEvents picPACP As System.Windows.Forms.PictureBox
    Friend WithEvents lblMACPVersion As System.Windows.Forms.Label
    Friend WithEvents picMACP As System.Windows.Forms.PictureBox
    Friend WithEvents lblPACPVersion As System.Windows.Forms.Label
    Friend WithEvents lblLACPVersion As System.Windows.Forms.Label
    Friend WithEvents picLACP As System.Windows.Forms.PictureBox
    Friend WithEvents iml32 As System.Windows.Forms.ImageList
    Friend WithEvents fraExchangeVersions As System.Windows.Forms.GroupBox
    Friend WithEvents optv22 As System.Windows.Forms.RadioButton
    Friend WithEvents optv43 As System.Windows.Forms.RadioButton
    Friend WithEvents optv42 As System.Windows.Forms.RadioButton
    Friend WithEvents optv44 As System.Windows.Forms.RadioButton
    Friend WithEvents optV6 As System.Windows.Forms.RadioButton
    Friend WithEvents lnkValidationReport As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlCancelExchange As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pnlCancelValidation As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pgbExchange As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents pgbGrade As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents cmdConvert As System.Windows.Forms.Button
    Friend WithEvents lblPowers As System.Windows.Forms.Label
    Friend WithEvents grpEdmonton As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' These Const layout measures cannot change at run time, so editing one changes every place
    ''' that uses it.
    ''' </summary>
    Private Const mcFrameItemTop As Integer = 24
    Private Const mcTabMargins As Integer = 16
    Private Const mcSmallButtonWidth As Integer = 32
    Private Const mcItemSpacing As Integer = 6
    Private Const mcItemSpacingV As Integer = 4
    Private Const mcListItemIndent As Integer = 24
    ''' <summary>
    ''' These state fields start as False, 0 or Nothing until code in the class assigns them.
    ''' </summary>
    Private mInspectionsGraded As Boolean
    Private mInspectionsValidated As Long
    Private m_ScanMode As Boolean
    Private m_ImportModule As Boolean
    Private m_ManholeModule As Boolean
    Private mstrValidationSourceFile As String
    Private mbInspectionTypeChanging As Boolean
    Private mbImportAfterValidating As Boolean
    Private mbExportAfterValidating As Boolean
    Private mstrMessageFile As String
    ''' <summary>
    ''' This field is separate from the WithEvents c1PDF field and is not declared WithEvents, so
    ''' events from the document it holds cannot bind through Handles clauses.
    ''' </summary>
    Private mComplianceLog As C1.C1Pdf.C1PdfDocument
    Private m_ShellFilePath As String
    Private mNoMessages As Boolean
    Private mCycleFinished As Boolean

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call and not during finalization, and only
        ' then may managed components be released.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This call is made last and unconditionally, so the base Form releases its own handle and
        ' child controls even when no components container exists.
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
