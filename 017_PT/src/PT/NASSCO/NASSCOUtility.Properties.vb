' Extends the NASSCO utility form with properties and one import routine. Most properties read
' from or write to My.Settings or backing fields, and a few map several checkbox settings to one
' integer code. On closing, the form saves its location and current tab. NASSCOImportPipes passes
' the strict-import option, the relative-path setting and the validator's inspection lists to the
' exchange object. It then runs the import and reports the outcome in the status panel.
Imports C1.Win.C1List
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Namespace PT.NASSCO
Partial Public Class NASSCOUtility
    Inherits System.Windows.Forms.Form

    Public WithEvents chkExportVideoToConditions As System.Windows.Forms.CheckBox
    Public WithEvents fraImportOptions As System.Windows.Forms.GroupBox
    Public WithEvents chkImportStrict As System.Windows.Forms.CheckBox
    Public WithEvents lblStrictValidation As System.Windows.Forms.Label
    Private WithEvents cmdFileOpen_PTExchange As System.Windows.Forms.Button
    Public WithEvents imlNU As System.Windows.Forms.ImageList
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Private WithEvents txtFile_PTExchange As System.Windows.Forms.TextBox
    Public WithEvents imgPTLogo As System.Windows.Forms.PictureBox
    Public WithEvents lblVersion As System.Windows.Forms.Label
    Private WithEvents cmdFileNew_NASSCOExchange As System.Windows.Forms.Button
    Private WithEvents lblPTFileExchange2 As System.Windows.Forms.Label
    Public WithEvents grpBrilelio As System.Windows.Forms.GroupBox
    Public WithEvents chkPipeSegmentApply As System.Windows.Forms.CheckBox
    Public WithEvents chkIgnoreRimToInvertNegative As System.Windows.Forms.CheckBox
    Public WithEvents chkIgnoreRimToInvertLarge As System.Windows.Forms.CheckBox

#Region " Property Declarations "

    ''' <summary>
    ''' Exchange object that NASSCOImportPipes configures and runs; it is declared WithEvents so the
    ''' form can handle its events.
    ''' </summary>
    Private WithEvents mNX As NASSCOExchange
    ''' <summary>
    ''' Validator whose lateral and main inspection lists are handed to mNX before each pipeline
    ''' import.
    ''' </summary>
    Private WithEvents mNV As NASSCOValidate

#End Region

#Region " Properties "

    Public ReadOnly Property NASSCOMHFileExport() As String
        Get
            Return My.Settings.NASSCOMHFileExport
        End Get
    End Property

    Public ReadOnly Property NASSCOFileExport() As String
        Get
            Return My.Settings.NASSCOFileExport
        End Get
    End Property

    Public ReadOnly Property ExportToInspectionFolder() As Boolean
        Get
            Return My.Settings.ExportToInspectionFolder
        End Get
    End Property

    Public ReadOnly Property ExportToMultiSegmentDB() As Boolean
        Get
            Return My.Settings.ExportToMultiSegmentDB
        End Get
    End Property

    Public ReadOnly Property AutoCloseContinuous() As Boolean
        Get
            Return My.Settings.AutoCloseContinuous
        End Get
    End Property

    Public ReadOnly Property PACPAutoLog() As Boolean
        Get
            Return My.Settings.PACPAutoLog
        End Get
    End Property

    ''' <summary>
    ''' MediaCopy is checked first, so it outranks MediaMove: both true gives 2, only MediaMove
    ''' gives 1, neither gives 0.
    ''' </summary>
    Public ReadOnly Property MediaHandling() As Integer
        Get
            If My.Settings.MediaCopy Then
                Return 2
            ElseIf My.Settings.MediaMove Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' The order of checks sets priority. DupeSkip true always gives 0, even if DupeAsk is also
    ''' true. Only DupeDupe gives 2 and only DupeAsk gives 3. With none set the result is 1.
    ''' </summary>
    Public ReadOnly Property DuplicateBehavior() As Integer
        Get
            If My.Settings.DupeSkip Then
                Return 0
            ElseIf My.Settings.DupeDupe Then
                Return 2
            ElseIf My.Settings.DupeAsk Then
                Return 3
            Else
                Return 1
            End If

        End Get
    End Property

    ''' <summary>
    ''' The setter only checks optImport and does not write My.Settings.ImportMode, so the getter
    ''' can still return the stored setting rather than the value just assigned.
    ''' </summary>
    Public Property ImportMode() As Boolean
        Get
            Return My.Settings.ImportMode
        End Get
        Set(ByVal value As Boolean)
            optImport.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike ImportMode, this setter also writes the setting, so reading the property right after
    ''' setting it returns the new value.
    ''' </summary>
    Public Property ManholeMode() As Boolean
        Get
            Return My.Settings.ManholeMode
        End Get
        Set(ByVal value As Boolean)
            My.Settings.ManholeMode = value
            optMH.Checked = value
        End Set
    End Property

    Public ReadOnly Property InspectionsGraded() As Boolean
        Get
            Return mInspectionsGraded
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the textbox text directly, so the value is whatever the user typed, with no
    ''' path checks here.
    ''' </summary>
    Public Property PTFilePath() As String
        Get
            Return txtFile_PTExchange.Text
        End Get
        Set(ByVal value As String)
            txtFile_PTExchange.Text = value
        End Set
    End Property

    Public Property GradingModule() As Boolean
        Get
            Return m_GradingModule
        End Get

        Set(ByVal value As Boolean)
            m_GradingModule = value

        End Set
    End Property

    Public Property ManholeModule() As Boolean
        Get
            Return m_ManholeModule
        End Get

        Set(ByVal value As Boolean)
            m_ManholeModule = value

        End Set
    End Property

    Public Property ImportModule() As Boolean
        Get
            Return m_ImportModule
        End Get
        Set(ByVal value As Boolean)
            m_ImportModule = value
        End Set
    End Property

    Public Property ScanMode() As Boolean
        Get
            Return m_ScanMode
        End Get
        Set(ByVal value As Boolean)
            m_ScanMode = value

        End Set
    End Property

    ''' <summary>
    ''' The setter changes My.Settings without calling Save; NASSCOImportPipes copies this setting
    ''' into mNX before each import.
    ''' </summary>
    Public Property RelativePaths() As Boolean
        Get
            Return My.Settings.RelativePaths
        End Get
        Set(value As Boolean)
            My.Settings.RelativePaths = value
        End Set
    End Property

    Public Property NASSCOCertifications() As Integer
        Get
            Return m_NASSCOCertifications
        End Get
        Set(ByVal value As Integer)
            m_NASSCOCertifications = value
        End Set
    End Property

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' State is saved only when the form is not closed with OK and the window is in Normal state,
    ''' so the location of a minimized or maximized window is never stored.
    ''' </summary>
    Private Sub NASSCOExchange_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK AndAlso Me.WindowState = FormWindowState.Normal Then
            My.Settings.WindowLocation = Me.Location
            My.Settings.CurrentTab = c1Tab.SelectedIndex
            My.Settings.Save()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The status panel shows progress and the cancel panel appears first; the result then replaces
    ''' the status with an error, a validation log path or an import log path.
    ''' </summary>
    Private Sub NASSCOImportPipes()
        pnlStatus.Text = "Importing pipeline data…"
        ' The wait icon and text stay until the error handler or result branch below replaces them.
        pnlStatus.Image = imlNU.Images.Item("wait16.png")
        pnlCancelExchange.Visible = True

        Try
            ' The checkbox is inverted: checking strict validation turns off acceptance of
            ' non-compliant data.
            mNX.AllowNonCompliantData = Not chkImportStrict.Checked
            mNX.RelativePaths = My.Settings.RelativePaths

            ' Both lists are assigned before PLACPImport runs, so the import uses the validator's
            ' current lists.
            mNX.LateralImportInspectionList = mNV.InspectionListLat
            mNX.InspectionList = mNV.InspectionListMain

            mNX.PLACPImport()

        Catch ex As Exception
            ' An exception shows its message with the error icon and returns, so neither log path
            ' is reported.
            pnlStatus.Text = ex.Message
            pnlStatus.Image = imlNU.Images.Item("error16.png")
            Exit Sub
        End Try
        ' A failed validation shows the validation log path with the error icon. On success the
        ' import log path is shown and also stored in mstrMessageFile.
        If mNX.ValidationFailed Then
            pnlStatus.Text = mNX.ValidationLogPath
            pnlStatus.Image = imlNU.Images.Item("error16.png")

        Else
            mstrMessageFile = mNX.ImportLogPath
            pnlStatus.Text = mNX.ImportLogPath
            pnlStatus.Image = imlNU.Images.Item("info16.png")
        End If


    End Sub

End Class
End Namespace
