' Drives the exchange utility form's start-up and a few of its actions. On load it reads
' command-line switches: /config loads module flags from an ini file and then goes on to build the
' normal window, while /empty, /getsettings, /placpexport and /macpexport each do one job through
' a NASSCOExchange object or a settings file, set DialogResult and close before any UI is set up.
' Interactive start-up applies fonts, size, the saved tab and options, runs the tab initialisers,
' and ends with UIRefresh, which turns the module flags and file-box contents into enabled states.
' GetRegValueM reads typed registry values, and NASSCOImportManholes shows a manhole import's
' outcome in the status panel.
Imports TORVOTEC.UpdateCheck
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions.Regex
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Win32
Imports TORVOTEC.DriveBayPanel.ueBayFrontal
Imports System.Math
Imports TORVOTEC.CaptureButtonType

Namespace PT.NASSCO
Partial Public Class NASSCOUtility
    Inherits System.Windows.Forms.Form

#Region "Events"
#Region "Private"
    ''' <summary>
    ''' NASSCO manhole import process
    ''' </summary>
    Private Sub NASSCOImportManholes()
        ' The status panel and cancel panel are updated before MACPImport runs, so the wait text
        ' and icon show for the whole import.
        pnlStatus.Text = "Importing manhole data…"
        pnlStatus.Image = imlNU.Images("wait16.png")
        pnlCancelExchange.Visible = True
        Try
            ' RelativePaths is copied from saved settings onto mNX before the import, so the
            ' import uses the current preference.
            mNX.RelativePaths = My.Settings.RelativePaths
            ' An exception from MACPImport is caught and ignored, so the status block below still
            ' runs and reads ValidationFailed and the log paths from mNX.
            mNX.MACPImport()
        Catch ex As Exception

        End Try
        ' A failed validation shows the validation log path with the error icon. Otherwise the
        ' import log path is shown with the info icon and is also kept in mstrMessageFile.
        If mNX.ValidationFailed Then
            pnlStatus.Text = mNX.ValidationLogPath
            pnlStatus.Image = imlNU.Images("error16.png")
        Else
            mstrMessageFile = mNX.ImportLogPath
            pnlStatus.Text = mNX.ImportLogPath
            pnlStatus.Image = imlNU.Images("info16.png")
        End If

    End Sub

    Private Sub NASSCOExportPipes()

    End Sub

    Private Sub NASSCOExportManholes()

    End Sub

    ''' <summary>
    ''' Walks a control tree depth-first and sets each control's font by its runtime type name. A
    ''' TextBox gets a regular font of the same face and size as the normal one, and a LinkLabel
    ''' keeps its own font. A Label is bold when its text is no longer than lblSnapshotArchive's
    ''' text, for example a 10-character label against a 16-character reference, and normal when
    ''' longer. A container is recursed into, and the two listed container types also get bold
    ''' themselves.
    ''' </summary>
    Private Sub StandardFontSet(ByVal objContainer As Control)
        Dim normalfont As New Font("Segoe UI", 9)
        Dim boldfont As Font
        Dim linkfont As New Font("Segoe UI", 9)
        boldfont = New Font("Segoe UI Semibold", 9)
        Dim ctrChild As Control
        ' Each pass of the loop, and each level of recursion, creates three new Font objects that
        ' are shared by all the direct children set at that level.
        For Each ctrChild In objContainer.Controls
            If ctrChild.Name = "tpMedia" Then                    'adjust one tab here for debugging

            End If
            ' The Try sits inside the loop, so a control that throws while its font is set is
            ' passed over and the remaining siblings are still handled.
            Try
                ' A control with no children counts as a leaf and is styled by type. Any control
                ' with children is handled as a container, whatever its type.
                If ctrChild.Controls.Count = 0 Then
                    Select Case ctrChild.GetType.Name
                        Case "LinkLabel"
                        Case "TextBox"
                            ctrChild.Font = linkfont
                        Case "Label"
                            ' Short labels, measured against lblSnapshotArchive's text length, are
                            ' taken as headings and made bold. Longer descriptive labels stay
                            ' normal.
                            If ctrChild.Text.Length <= lblSnapshotArchive.Text.Length Then
                                ctrChild.Font = boldfont
                            Else
                                ctrChild.Font = normalfont
                            End If
                        Case Else
                            ctrChild.Font = normalfont
                    End Select
                Else
                    ' The container's own font is set before recursing. Its children then get
                    ' explicit fonts during the recursive call, whatever they would otherwise
                    ' inherit.
                    Select Case ctrChild.GetType.Name
                        Case "GroupBox"
                            ctrChild.Font = boldfont
                            StandardFontSet(ctrChild)
                        Case "C1DockingTab"
                            ctrChild.Font = boldfont
                            StandardFontSet(ctrChild)
                        Case Else
                            StandardFontSet(ctrChild)
                    End Select
                End If

            Catch ex As Exception

            End Try
        Next

    End Sub
    ''' <summary>
    ''' Form Load. Any of the four task switches ends this handler early through Me.Close. /config
    ''' only sets fields and falls through to the normal UI set-up below. The outer Try shows any
    ''' unhandled exception's message in a message box.
    ''' </summary>
    Private Sub NASSCOExchange_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strConfigPath As String = ""
        Try
            ' Settings are upgraded once, when the UpgradeSettings flag is set, and the flag is
            ' then cleared and saved so later starts skip the upgrade. A failure here is ignored
            ' so start-up can go on.
            Try
                If My.Settings.UpgradeSettings Then
                    My.Settings.Upgrade()
                    My.Settings.UpgradeSettings = False
                    My.Settings.Save()
                End If
            Catch exSettings As Exception

            End Try
            Dim strCommand As String = ""
            Dim strSettingsFile As String = ""
            Dim strCommonAppData As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            ' Every argument that matches a known switch, ignoring case, replaces strCommand, and
            ' every other argument replaces strSettingsFile. With several of each, the last one
            ' wins. For example, "a.ini /config b.ini" gives /config with b.ini.
            For Each strArg As String In My.Application.CommandLineArgs
                Select Case strArg.ToLower
                    Case "/config", "/empty", "/placpexport", "/macpexport", "/getsettings"
                        strCommand = strArg
                    Case Else
                        strSettingsFile = strArg
                End Select
            Next

            ' Each switch maps to a default ini file under the common application-data folder.
            ' /config, /placpexport and /macpexport share config.ini, while /empty and
            ' /getsettings have their own files.
            If Not String.IsNullOrEmpty(strCommand) Then
                Select Case strCommand
                    Case "/config"
                        strCommonAppData = IO.Path.Combine(strCommonAppData, "TORVOTEC\NASSCOUtility\config.ini")
                    Case "/empty"
                        strCommonAppData = IO.Path.Combine(strCommonAppData, "TORVOTEC\NASSCOUtility\EmptyExchange.ini")
                    Case "/getsettings"
                        strCommonAppData = IO.Path.Combine(strCommonAppData, "TORVOTEC\NASSCOUtility\Settings.ini")
                    Case "/placpexport"
                        strCommonAppData = IO.Path.Combine(strCommonAppData, "TORVOTEC\NASSCOUtility\config.ini")
                    Case "/macpexport"
                        strCommonAppData = IO.Path.Combine(strCommonAppData, "TORVOTEC\NASSCOUtility\config.ini")
                End Select
                ' The file given on the command line is used only when it exists. Otherwise the
                ' switch's default path is used. /empty and /getsettings write to this path, so a
                ' missing file given as an argument sends their output to the default file
                ' instead.
                If String.IsNullOrEmpty(strSettingsFile) OrElse Not IO.File.Exists(strSettingsFile) Then
                    strSettingsFile = strCommonAppData
                End If

                Select Case strCommand
                    Case "/config"

                        ' Lines are read as key=value. Select Case True takes the first key found
                        ' anywhere in the line, and Substring assumes the key starts at column 0.
                        ' TryParse writes zero or False on failure, so the explicit defaults in
                        ' each branch are what a bad value becomes. For example,
                        ' "GradingModule=abc" ends as True, and "NASSCOCertifications=x" ends as
                        ' 7.
                        If IO.File.Exists(strSettingsFile) Then
                            For Each strItem As String In IO.File.ReadAllLines(strSettingsFile)
                                Select Case True
                                    Case strItem.IndexOf("NASSCOCertifications=") >= 0
                                        If Not Integer.TryParse(strItem.Substring("NASSCOCertifications=".Length), m_NASSCOCertifications) Then
                                            m_NASSCOCertifications = 7
                                        End If
                                    Case strItem.IndexOf("GradingModule=") >= 0
                                        If Not Boolean.TryParse(strItem.Substring("GradingModule=".Length), m_GradingModule) Then
                                            m_GradingModule = True          'default is True
                                        End If
                                    Case strItem.IndexOf("ManholeModule=") >= 0
                                        If Not Boolean.TryParse(strItem.Substring("ManholeModule=".Length), m_ManholeModule) Then
                                            m_ManholeModule = False          'default is False
                                        End If

                                    Case strItem.IndexOf("ImportModule=") >= 0
                                        If Not Boolean.TryParse(strItem.Substring("ImportModule=".Length), m_ImportModule) Then
                                            m_ImportModule = False          'default is False
                                        End If
                                    ' ImportMode goes straight to saved settings and the radio
                                    ' button. The check at the later module test overrides the
                                    ' button unless m_ImportModule is set.
                                    Case strItem.IndexOf("ImportMode=") >= 0
                                        Dim blnTemp As Boolean = False
                                        If Not Boolean.TryParse(strItem.Substring("ImportMode=".Length), blnTemp) Then
                                            blnTemp = False          'default is False
                                        End If
                                        My.Settings.ImportMode = blnTemp
                                        optImport.Checked = blnTemp


                                    Case strItem.IndexOf("ScanMode=") >= 0
                                        If Not Boolean.TryParse(strItem.Substring("ScanMode=".Length), m_ScanMode) Then
                                            m_ScanMode = False                      'default is False
                                        End If

                                    Case strItem.IndexOf("PTFilePath=") >= 0
                                        PTFilePath = strItem.Substring("PTFilePath=".Length)
                                    Case strItem.IndexOf("ManholeMode=") >= 0
                                        ' blnTemp starts True, so a ManholeMode line that does not
                                        ' parse leaves ManholeMode True. If the key is absent,
                                        ' ManholeMode is not assigned here at all.
                                        Dim blnTemp As Boolean = True
                                        If Not Boolean.TryParse(strItem.Substring("ManholeMode=".Length), blnTemp) Then
                                            blnTemp = True                              'default is True
                                        End If
                                        ManholeMode = blnTemp
                                End Select
                            Next
                        End If
                    Case "/empty"
                        ' These defaults, MACP False and version 6.0, are what gets written back
                        ' when the settings file is missing or lacks the keys. In that case
                        ' strEmpty stays empty, because EmptyExchangeFile is only called when the
                        ' file exists.
                        Dim blnMACP As Boolean = False
                        Dim sglVersion As Single = 6.0
                        Dim strEmpty As String = ""
                        If IO.File.Exists(strSettingsFile) Then
                            Try
                                ' A read or parse exception drops out of the loop, keeping
                                ' whatever values were read so far, and EmptyExchangeFile still
                                ' runs with them.
                                For Each strItem As String In IO.File.ReadAllLines(strSettingsFile)
                                    Select Case True
                                        Case strItem.IndexOf("MACP=") >= 0
                                            If Not Boolean.TryParse(strItem.Substring("MACP=".Length), blnMACP) Then
                                                blnMACP = False
                                            End If
                                        Case strItem.IndexOf("Version=") >= 0
                                            If Not Single.TryParse(strItem.Substring("Version=".Length), sglVersion) Then
                                                sglVersion = 6.0
                                            End If
                                    End Select
                                Next
                            Catch ex As Exception

                            End Try
                            Using objNX As New NASSCOExchange
                                strEmpty = objNX.EmptyExchangeFile(blnMACP, sglVersion)
                            End Using

                        End If

                        Try
                            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strSettingsFile))
                            ' The same file is overwritten with the inputs plus the result. For
                            ' example, an input of "MACP=True" and "Version=7" becomes three
                            ' lines: "MACP=True", "Version=7" and "EmptyExchange=" followed by the
                            ' returned value. The directory is created first so the write can go
                            ' to a default path that does not exist yet.
                            IO.File.WriteAllLines(strSettingsFile, {"MACP=" & blnMACP, "Version=" & sglVersion.ToString, "EmptyExchange=" & strEmpty})
                        Catch ex As Exception

                        End Try

                        ' /empty always reports OK, even when the read or the write failed.
                        DialogResult = DialogResult.OK
                        Me.Close()
                        Exit Sub
                    Case "/getsettings"

                        Try
                            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strSettingsFile))
                            ' Each current option property is written as a key=value line, in the
                            ' same format as the ini files read above. A write failure closes with
                            ' Abort instead of OK.
                            IO.File.WriteAllLines(strSettingsFile, {"PACPAutoLog=" & PACPAutoLog, "AutoCloseContinuous=" & AutoCloseContinuous, "ExportToMultiSegmentDB=" & ExportToMultiSegmentDB, "ExportToInspectionFolder=" & ExportToInspectionFolder, "NASSCOFileExport=" & NASSCOFileExport, "NASSCOMHFileExport=" & NASSCOMHFileExport, "DuplicateBehavior=" & DuplicateBehavior, "MediaHandling=" & MediaHandling, "RelativePaths=" & RelativePaths})
                        Catch ex As Exception
                            DialogResult = DialogResult.Abort
                            Me.Close()
                            Exit Sub
                        End Try

                        DialogResult = DialogResult.OK
                        Me.Close()
                        Exit Sub
                    Case "/placpexport"
                        ' When the settings file is missing, no export runs and the form still
                        ' closes with OK.
                        If IO.File.Exists(strSettingsFile) Then
                            Dim strPTFile As String = ""
                            Dim strNSCFile As String = ""
                            Dim strInspList As String = ""
                            Dim intDupeBehavior As Integer = 0
                            Dim intMediaHandling As Integer = 0
                            Dim blnRelativePath As Boolean = False
                            ' Keys that are absent keep the defaults declared above: empty paths
                            ' and lists, zero for both integer options, and False for relative
                            ' paths.
                            For Each strItem As String In IO.File.ReadAllLines(strSettingsFile)
                                Select Case True
                                    Case strItem.IndexOf("DuplicateBehavior=") >= 0
                                        If Not Integer.TryParse(strItem.Substring("DuplicateBehavior=".Length), intDupeBehavior) Then
                                            intDupeBehavior = 0
                                        End If
                                    Case strItem.IndexOf("MediaHandling=") >= 0
                                        If Not Integer.TryParse(strItem.Substring("MediaHandling=".Length), intMediaHandling) Then
                                            intMediaHandling = 0
                                        End If
                                    Case strItem.IndexOf("RelativePaths=") >= 0
                                        If Not Boolean.TryParse(strItem.Substring("RelativePaths=".Length), blnRelativePath) Then
                                            blnRelativePath = False
                                        End If
                                    Case strItem.IndexOf("PACPorLACP_DBPath=") >= 0
                                        strNSCFile = strItem.Substring("PACPorLACP_DBPath=".Length)
                                    Case strItem.IndexOf("InspectionList=") >= 0
                                        strInspList = strItem.Substring("InspectionList=".Length)
                                    Case strItem.IndexOf("LorriLiaDBPath=") >= 0
                                        strPTFile = strItem.Substring("LorriLiaDBPath=".Length)
                                End Select
                            Next

                            Try
                                Using objNX As New NASSCOExchange
                                    Dim objHandler As New CloseHandler
                                    ' ExportVersionTarget comes from the saved settings, not from
                                    ' the ini file. All other export inputs come from the file.
                                    objNX.ExportVersionTarget = My.Settings.ExportVersionTarget
                                    objNX.LorriLiaDBPath = strPTFile
                                    objNX.DuplicateBehavior = intDupeBehavior
                                    objNX.PACPorLACP_DBPath = strNSCFile
                                    objNX.InspectionList = strInspList
                                    objNX.MediaHandling = intMediaHandling
                                    objNX.RelativePaths = blnRelativePath
                                    objHandler.mblnProcessed = False
                                    ' The handler is attached before PLACPExport is called, so an
                                    ' InspectionsExchanged event raised while the export runs is
                                    ' not missed.
                                    AddHandler objNX.InspectionsExchanged, AddressOf objHandler.HandleProcessComplete
                                    objNX.PLACPExport()
                                    ' The wait ends when the handler sets mblnProcessed or the
                                    ' exchange sets mbolAbort. Sleep(1) yields between checks, and
                                    ' DoEvents keeps this form's message queue running during the
                                    ' wait. objNX is disposed only after the loop, when Using
                                    ' ends.
                                    Do Until objHandler.mblnProcessed OrElse objNX.mbolAbort
                                        System.Threading.Thread.Sleep(1)
                                        Application.DoEvents()
                                    Loop

                                End Using
                            Catch ex As Exception
                                ' An exception from setting up or running the export closes the
                                ' form with Abort.
                                DialogResult = DialogResult.Abort
                                Me.Close()
                                Exit Sub
                            End Try
                        End If
                        DialogResult = DialogResult.OK
                        Me.Close()
                        Exit Sub
                    Case "/macpexport"
                        ' Same flow as /placpexport, but it reads MACPDBPath and
                        ' MHInspectionFilter in place of the pipeline database path and calls
                        ' MACPExport.
                        If IO.File.Exists(strSettingsFile) Then
                            Dim strPTFile As String = ""
                            Dim intDupeBehavior As Integer = 0
                            Dim strMACPDBPath As String = ""
                            Dim strInspList As String = ""
                            Dim strMHInspectionFilter As String = ""
                            Dim intMediaHandling As Integer = 0
                            Dim blnRelativePath As Boolean = False
                            For Each strItem As String In IO.File.ReadAllLines(strSettingsFile)
                                Select Case True
                                    Case strItem.IndexOf("DuplicateBehavior=") >= 0
                                        If Not Integer.TryParse(strItem.Substring("DuplicateBehavior=".Length), intDupeBehavior) Then
                                            intDupeBehavior = 0
                                        End If
                                    Case strItem.IndexOf("MediaHandling=") >= 0
                                        If Not Integer.TryParse(strItem.Substring("MediaHandling=".Length), intMediaHandling) Then
                                            intMediaHandling = 0
                                        End If
                                    Case strItem.IndexOf("RelativePaths=") >= 0
                                        If Not Boolean.TryParse(strItem.Substring("RelativePaths=".Length), blnRelativePath) Then
                                            blnRelativePath = False
                                        End If
                                    Case strItem.IndexOf("MACPDBPath=") >= 0
                                        strMACPDBPath = strItem.Substring("MACPDBPath=".Length)
                                    Case strItem.IndexOf("MHInspectionFilter=") >= 0
                                        strMHInspectionFilter = strItem.Substring("MHInspectionFilter=".Length)
                                    Case strItem.IndexOf("InspectionList=") >= 0
                                        strInspList = strItem.Substring("InspectionList=".Length)
                                    Case strItem.IndexOf("LorriLiaDBPath=") >= 0
                                        strPTFile = strItem.Substring("LorriLiaDBPath=".Length)
                                End Select
                            Next
                            Try
                                Using objNX As New NASSCOExchange
                                    ' Manhole export uses its own handler type.
                                    Dim objHandler As New ManholeCloseHandler
                                    objNX.ExportVersionTarget = My.Settings.ExportVersionTarget
                                    objNX.LorriLiaDBPath = strPTFile
                                    objNX.DuplicateBehavior = intDupeBehavior
                                    objNX.MACPDBPath = strMACPDBPath
                                    objNX.InspectionList = strInspList
                                    objNX.MHInspectionFilter = strMHInspectionFilter
                                    objNX.MediaHandling = intMediaHandling
                                    objNX.RelativePaths = blnRelativePath
                                    objHandler.mblnProcessed = False
                                    AddHandler objNX.InspectionsExchanged, AddressOf objHandler.HandleProcessComplete
                                    objNX.MACPExport()
                                    ' Polls the same way as the pipeline export: the wait ends on
                                    ' the handler's flag or on mbolAbort.
                                    Do Until objHandler.mblnProcessed OrElse objNX.mbolAbort
                                        System.Threading.Thread.Sleep(1)
                                        Application.DoEvents()
                                    Loop

                                End Using
                            Catch ex As Exception

                            End Try
                        End If
                        ' An exception in the manhole export is caught without changing the
                        ' result, so this branch closes with OK either way.
                        DialogResult = DialogResult.OK
                        Me.Close()
                        Exit Sub
                End Select

            End If


            ' Fonts are set before sizing and tab selection, so the layout below works with the
            ' final fonts.
            StandardFontSet(Me)

            ''Enforce total form width; the form height is calculated and
            ''   is always set to 2/3 of the width
            Const intFORM_WIDTH_720P As Integer = 760 'if changed, see BMP cropping
            With Me
                .Width = intFORM_WIDTH_720P
                ' The height is derived from the fixed width: CInt(760 × 2/3) = CInt(506.67) = 507
                ' pixels.
                .Height = CInt(.Width * (2 / 3))
                .Location = My.Settings.WindowLocation
            End With

            With c1Tab
                .Dock = DockStyle.Fill
                .SelectedIndex = My.Settings.CurrentTab
            End With
            '... now show the system debug menu if appropriate
            Dim strDebugApp As String = CStr(GetRegValueM("DebugCommand", TypeCode.String))
            ' The debug context menu is attached only when the registry value is exactly
            ' "DebugMenu". The comparison is case-sensitive, and a missing value comes back as an
            ' empty string.
            If (strDebugApp = "DebugMenu") Then
                tpDataExchange.ContextMenuStrip = mnuPopupDebug
            End If

            ''Sets menu based on module
            If m_ImportModule Then
                ' Without the import module, Export is forced on and any ImportMode value loaded
                ' from /config is not applied to the radio buttons.
                If My.Settings.ImportMode Then optImport.Checked = True Else optExport.Checked = True
            Else
                optExport.Checked = True
            End If


            ''Added to support start-up and guard when Pipe radio button is checked
            ''Otherwise the Pipeline/Manholes radio group handles calling of validator
            If Not IO.File.Exists(txtFile_NASSCOExchange.Text) Then
                ' The inspection type radio is set from saved settings only when the exchange file
                ' box does not name an existing file. mbInspectionTypeChanging is True only while
                ' one of the two buttons is checked here.
                mbInspectionTypeChanging = True
                If My.Settings.ManholeMode Then
                    NETLog.LogFlow("Set Inspection Type to MACP", NETLog.enuCommonEvent.ceNA, 0)
                    optMH.Checked = True
                Else
                    NETLog.LogFlow("Set Inspection Type to PACP\LACP", NETLog.enuCommonEvent.ceNA, 0)
                    optPipeline.Checked = True
                End If
                mbInspectionTypeChanging = False
            End If

            ''Set status panel format
            pnlStatus.ImageAlign = ContentAlignment.MiddleLeft 'XP only
            ' The status panel auto-sizes and shows its image to the left of its text. The text
            ' starts empty until an action fills it.
            sbrMain.SizingGrip = False
            With pnlStatus
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .AutoSize = True
                .Text = ""
            End With

            ''Init function for original PACP feature
            ''Init function for original PACP grading feature
            TabInitializePACPDataExchange()
            ' The tab initialisers run after the option radios are set and before UIRefresh, so
            ' UIRefresh reads the state they leave behind.
            TabInitializePACPGrading()
            TabInitializeMediaManagement()
            TabInitializePACPCustom()
            TabInitializeImportExportOptions()
            TabInitializeAbout()

            ''Scan only
            If m_ScanMode Then
                ' In scan mode both archive folders default to the folder of the exchange file.
                ' GetDirectoryName throws on an invalid path, and that case empties the box
                ' instead.
                Try
                    txtFolder_VideoArchive.Text = IO.Path.GetDirectoryName(txtFile_PTExchange.Text)
                Catch
                    txtFolder_VideoArchive.Text = ""
                End Try
                Try
                    txtFolder_SnapshotArchive.Text = IO.Path.GetDirectoryName(txtFile_PTExchange.Text)
                Catch
                    txtFolder_SnapshotArchive.Text = ""
                End Try

                ' In scan mode the Leave media option is switched to Copy. Any other media choice
                ' is kept.
                If optMedia_Leave.Checked Then optMedia_Copy.Checked = True
            End If

            '' Assign focus to first tab
            c1Tab.Focus()

            ' An unrecognised saved GradeScope falls back to the TORVOTEC option.
            Select Case My.Settings.GradeScope
                Case GradeScopeConstants.gsPT
                    optGrade_PT.Checked = True
                Case GradeScopeConstants.gsNASSCO
                    optGrade_NASSCO.Checked = True
                Case GradeScopeConstants.gsBoth
                    optGrade_Both.Checked = True
                Case Else
                    optGrade_PT.Checked = True
            End Select


            'Set display location of close button
            With cmdClose
                ' The close button is placed 8 pixels below the tab control, with its right edge
                ' lined up to the tab's right edge. This depends on the tab's size already being
                ' set above.
                .Top = c1Tab.Bottom + 8
                .Left = c1Tab.Right - .Width
            End With

            'Enable and disable buttons
            UIRefresh()
            ' Both cancel panels are hidden once set-up is done. NASSCOImportManholes shows the
            ' exchange cancel panel again when an import starts.
            pnlCancelValidation.Visible = False
            pnlCancelExchange.Visible = False
            Me.ShowInTaskbar = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a value under a fixed HKEY_LOCAL_MACHINE key and converts it to the requested type.
    ''' Numeric types go through Val, which parses only a leading number, so "12abc" gives 12 and
    ''' "abc" gives 0. Any conversion error, such as CUShort of "-1" or CDate of text that is not a
    ''' date, returns an empty string whatever type was requested. Callers must allow for that.
    ''' </summary>
    Private Function GetRegValueM(ByVal valueName As String, ByVal returnType As TypeCode) As Object
        Dim objReturn As Object = ""
        Try
            ' A value name that is not present yields the empty-string default given to GetValue.
            Dim strResult As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Peninsular Technologies\NASSCO Exchange", valueName, ""))
108:        Select Case returnType
                Case TypeCode.Boolean
110:                If Len(strResult) = 0 Then
112:                    objReturn = False
                    Else
114:                    objReturn = CBool(strResult)
                    End If
116:
                Case TypeCode.Decimal
118:                objReturn = CDec(Val(strResult))
                Case TypeCode.Double
                    objReturn = CDbl(Val(strResult))
                Case TypeCode.Int16
                    objReturn = CShort(Val(strResult))
                Case TypeCode.Int32
                    objReturn = CInt(Val(strResult))
                Case TypeCode.Int64
                    objReturn = CLng(Val(strResult))
                Case TypeCode.UInt16
                    ' Unsigned conversions throw on a negative result from Val. The Catch then
                    ' returns an empty string rather than a number.
                    objReturn = CUShort(Val(strResult))
                Case TypeCode.UInt32
                    objReturn = CUInt(Val(strResult))
                Case TypeCode.UInt64
                    objReturn = CULng(Val(strResult))
                Case TypeCode.Single
                    objReturn = CSng(Val(strResult))
                Case TypeCode.DateTime
                    ' DateTime is converted with CDate on the raw string, not through Val, so an
                    ' empty or non-date value throws and returns an empty string.
                    objReturn = CDate(strResult)
                Case Else
                    ' String and every other type code not listed return the raw text unchanged.
                    objReturn = strResult
            End Select

        Catch ex As Exception
            objReturn = ""
        End Try

        Return objReturn
    End Function

    ''' <summary>
    ''' UI utils
    ''' </summary>
    Private Sub UIRefresh()
        ' Recomputes the enabled state of controls from the module flags loaded at start-up, the
        ' selected grade option and whether the named files exist. The file checks mean it must be
        ' called again after the file boxes change for buttons to follow.
        optImport.Enabled = m_ImportModule
        cmdExport.Enabled = True
        ' With the Brilelio custom setting on, export stays disabled while either rim-to-invert
        ' ignore option is set.
        If My.Settings.BrilelioCustom Then
            ' Export is turned on first and then turned off only when the custom setting and at
            ' least one of the two ignore settings are all on.
            If My.Settings.BrilelioRimToInvertLargeIgnore OrElse My.Settings.BrilelioRimToInvertNegativeIgnore Then
                cmdExport.Enabled = False
            End If
        End If
        optMH.Enabled = m_ManholeModule

        ' Each option frame and tab follows exactly one module flag. The Media tab follows the
        ' import flag, not a media flag.
        fraImportOptions.Enabled = m_ImportModule
        fraAutomationOptions.Enabled = m_ScanMode       'hide automation options unless /scan
        fraGradeOptions.Enabled = m_GradingModule   'hide grading option unless grading module and license are encoded
        tpGrading.Enabled = m_GradingModule 'if not, disable the Grading tab
        tpMedia.Enabled = m_ImportModule 'if not, disable the Media tab


        ''Assumes an entry is present in the relevant archive folder boxes
        If optGrade_PT.Checked Then
            ' cmdGrade follows whichever grade radio is checked. If none is checked, it keeps its
            ' previous state.
            cmdGrade.Enabled = IO.File.Exists(txtFile_PTGrade.Text)
        ElseIf optGrade_NASSCO.Checked Then
            cmdGrade.Enabled = IO.File.Exists(txtFile_NASSCOGrade.Text)
        ElseIf optGrade_Both.Checked Then
            ' The Both option needs both files to exist. And evaluates both File.Exists calls
            ' before combining them.
            cmdGrade.Enabled = IO.File.Exists(txtFile_PTGrade.Text) And IO.File.Exists(txtFile_NASSCOGrade.Text)
        End If

        ''Assumes an entry is present in the NASSCO exchange data file box
        cmdValidatePT.Enabled = IO.File.Exists(txtFile_PTExchange.Text)
        ' Each validate button is enabled only while its exchange file box names an existing file.
        cmdValidateNASSCO.Enabled = IO.File.Exists(txtFile_NASSCOExchange.Text)

    End Sub


#End Region
#End Region
End Class
End Namespace
