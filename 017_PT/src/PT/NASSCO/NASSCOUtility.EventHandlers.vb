' Runs the form's event handlers for validating, importing, exporting and grading inspection data
' files, and for opening folders, reports and certificate files. An import or validation begins in
' NASSCOValidate, which builds a new validator in mNV and starts it; when mNV raises
' FileValidated, the flags mbImportAfterValidating and mbExportAfterValidating decide whether the
' results are only shown, imported, or exported through the exchanger in mNX. When mNX finishes an
' exchange it raises InspectionsExchanged, which may grade the exchange file by calling
' cmdGrade_Click directly. The handlers share mNV, mNX, m_ShellFilePath, mstrMessageFile,
' mInspectionsValidated and mCycleFinished. The progress handlers call Application.DoEvents so the
' form keeps repainting and takes cancel clicks while long work runs on the UI thread.
Imports System.IO
Imports C1.C1Pdf
Imports PT.NASSCO.NASSCOValidate
Imports PT.PACPf
Imports System.Configuration

Namespace PT.NASSCO
Partial Public Class NASSCOUtility
    Inherits System.Windows.Forms.Form

    Private m_GradingModule As Boolean = True

    ''' <summary>
    ''' OLE DB provider string for Access-format data files; TableRowCount writes the same provider
    ''' text into its own connection string.
    ''' </summary>
    Private mProvider As String = "Microsoft.Jet.OLEDB.4.0"

    Private m_NASSCOCertifications As Integer = 7


    ''' <summary>
    ''' Compares two strings on their letters and digits only, ignoring case, spacing and
    ''' punctuation. Each string is reduced to its upper-cased A–Z and 0–9 characters, and the two
    ''' reduced strings must be equal. For example, "Main St. #12" and "mainst12" both reduce to
    ''' "MAINST12" and match, while "MH-1" and "MH-01" reduce to "MH1" and "MH01" and do not.
    ''' </summary>
    Private Function RoughMatch(ByVal str1 As String, ByVal str2 As String) As Boolean
        Dim MatchString1 As String = ""
        Dim MatchString2 As String = ""
        Dim myAscii As Long
        Dim i As Integer
        Dim l As Long
        Dim pstr As String

        l = Len(str1)

        ' Each character is upper-cased before its code is tested, so lower-case letters are kept
        ' as capitals; characters whose codes fall outside A–Z and 0–9, such as accented letters,
        ' spaces and symbols, are dropped.
        For i = 1 To str1.Length
            pstr = Mid$(str1, i, 1).ToUpper()
            myAscii = Asc(pstr)
            If (myAscii >= Asc("A") And myAscii <= Asc("Z")) Or _
                (myAscii >= Asc("0") And myAscii <= Asc("9")) Then

                MatchString1 += pstr
            End If
        Next
        For i = 1 To str2.Length
            pstr = Mid$(str2, i, 1).ToUpper()
            myAscii = Asc(pstr)
            If (myAscii >= Asc("A") And myAscii <= Asc("Z")) Or _
                (myAscii >= Asc("0") And myAscii <= Asc("9")) Then
                MatchString2 += pstr
            End If
        Next

        If MatchString1 = MatchString2 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Custom fields are matched only when the text names an existing file, so a half-typed path
    ''' skips the matching, but UIRefresh still runs on every change so the controls follow what was
    ''' typed.
    ''' </summary>
    Private Sub txtFile_PTExchange_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFile_PTExchange.TextChanged
        If File.Exists(txtFile_PTExchange.Text) Then
            MatchCustomFields()
        End If

        UIRefresh()

    End Sub

    ''' <summary>
    ''' Runs when the exchanger finishes or is canceled. It hides the exchange progress controls and
    ''' enables the NASSCO validate button only if the exchange file exists.
    ''' </summary>
    Private Sub mNX_InspectionsExchanged(ByVal dbPath As String, ByVal bAborted As Boolean) Handles mNX.InspectionsExchanged
        cmdValidateNASSCO.Enabled = File.Exists(txtFile_NASSCOExchange.Text)
        pnlCancelExchange.Visible = False
        pgbExchange.Visible = False

        If Not bAborted Then

            ' Grading after an exchange happens only when the Grade4x setting is on and pipeline
            ' mode is selected; manhole exchanges are never graded here.
            If My.Settings.Grade4x And optPipeline.Checked Then
                ' Grading now enabled.
                If File.Exists(txtFile_NASSCOExchange.Text) Then
                    ' Always grade data after NASSCO exchange if necessary.
                    Dim optOrig As RadioButton = Nothing

                    ' cmdGrade_Click reads the grading radio buttons, so the user's current choice
                    ' is saved here and restored after the call.
                    If optGrade_Both.Checked Then
                        optOrig = optGrade_Both
                    ElseIf optGrade_PT.Checked Then
                        optOrig = optGrade_PT
                    Else
                        optOrig = optGrade_NASSCO
                    End If

                    ' Points grading at the file just exchanged and forces NASSCO-only grading, so
                    ' cmdGrade_Click grades exactly that file. It runs synchronously before the
                    ' original option is checked again.
                    txtFile_NASSCOGrade.Text = txtFile_NASSCOExchange.Text
                    optGrade_NASSCO.Checked = True
                    cmdGrade_Click(Me, New EventArgs)
                    optOrig.Checked = True
                End If
            End If

            ' On success the status bar shows mstrMessageFile, which FileValidated set to the
            ' export log path when it started the export.
            pnlStatus.Text = mstrMessageFile
            pnlStatus.Image = imlNU.Images("info16.png")
        Else
            pnlStatus.Text = "Canceled."
        End If
        ' Marks the cycle as done for both finished and canceled exchanges; FileValidated leaves
        ' this flag alone when it starts an export, so this handler is what sets it for that path.
        mCycleFinished = True

    End Sub

    ''' <summary>
    ''' The exchanger reports a percentage, so the value is assigned directly rather than
    ''' incremented.
    ''' </summary>
    Private Sub mNX_ExchangeProgressChanged(ByVal percentage As Integer) Handles mNX.ExchangeProgressChanged
        pgbExchange.Value = percentage
    End Sub


    ''' <summary>
    ''' Each graded inspection moves the bar one step; cmdGrade_Click sets Maximum to the number of
    ''' runs. DoEvents lets the bar repaint while grading holds the UI thread.
    ''' </summary>
    Private Sub mNX_InspectionGraded() Handles mNX.InspectionGraded
        Try
            pgbGrade.Increment(1)
            Application.DoEvents()
        Catch ex As Exception
            ' If the bar update fails, the bar is hidden and the exception goes no further, so
            ' grading carries on without progress display.
            pgbGrade.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Moves the exchange bar one step per imported inspection and pumps messages so it repaints; a
    ''' failure hides the bar instead of stopping the import.
    ''' </summary>
    Private Sub mNX_InspectionImported(ByVal inspectionName As String) Handles mNX.InspectionImported
        Try
            pgbExchange.Increment(1)
            Application.DoEvents()
        Catch ex As Exception
            pgbExchange.Visible = False
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MessageBox.Show(fraAutomationOptions.Font.ToString)
    End Sub

    ''' <summary>
    ''' Opens the application's install folder in the shell.
    ''' </summary>
    Private Sub mnuShellAppPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShellAppPath.Click
        Process.Start(My.Application.Info.DirectoryPath)

    End Sub


    ''' <summary>
    ''' The setting is updated only when the text names an existing folder, so partial typing never
    ''' overwrites the stored archive path. No Save call is made here, unlike the version options.
    ''' </summary>
    Private Sub txtFolder_VideoArchive_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFolder_VideoArchive.TextChanged
        If Directory.Exists(txtFolder_VideoArchive.Text) Then
            My.Settings.ArchiveVideo = txtFolder_VideoArchive.Text
        End If

    End Sub

    ''' <summary>
    ''' Same rule as the video archive: only an existing folder replaces the stored snapshot archive
    ''' setting.
    ''' </summary>
    Private Sub txtFolder_SnapshotArchive_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFolder_SnapshotArchive.TextChanged

        If Directory.Exists(txtFolder_SnapshotArchive.Text) Then
            My.Settings.ArchiveSnapshot = txtFolder_SnapshotArchive.Text
        End If
    End Sub

    Private Sub lblVideoArchive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblVideoArchive.Click

    End Sub

    Private Sub lblPTFileExchange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPTFileExchange.Click

    End Sub

    ''' <summary>
    ''' Double-clicking the label opens the video archive folder, but only if it exists.
    ''' </summary>
    Private Sub lblVideoArchive_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblVideoArchive.DoubleClick
        If Directory.Exists(txtFolder_VideoArchive.Text) Then
            Process.Start(txtFolder_VideoArchive.Text)
        End If

    End Sub

    Private Sub lblSnapshotArchive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSnapshotArchive.Click

    End Sub

    Private Sub lblSnapshotArchive_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSnapshotArchive.DoubleClick
        If Directory.Exists(txtFolder_SnapshotArchive.Text) Then
            Process.Start(txtFolder_SnapshotArchive.Text)
        End If

    End Sub

    Private Sub lblPTGrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPTGrade.Click

    End Sub

    ''' <summary>
    ''' Opens the folder that holds the grade file, not the file itself.
    ''' </summary>
    Private Sub lblPTGrade_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPTGrade.DoubleClick
        If Directory.Exists(Path.GetDirectoryName(txtFile_PTGrade.Text)) Then
            Process.Start(Path.GetDirectoryName(txtFile_PTGrade.Text))
        End If

    End Sub

    Private Sub lblNASSCOGrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNASSCOGrade.Click

    End Sub

    Private Sub lblNASSCOGrade_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNASSCOGrade.DoubleClick
        If Directory.Exists(Path.GetDirectoryName(txtFile_NASSCOGrade.Text)) Then
            Process.Start(Path.GetDirectoryName(txtFile_NASSCOGrade.Text))
        End If

    End Sub

    ''' <summary>
    ''' Both validate buttons share this handler; the sender picks the file and whether it is
    ''' validated as a LorriLia-native file (PT button) or a NASSCO exchange file.
    ''' </summary>
    Private Sub cmdValidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdValidatePT.Click, cmdValidateNASSCO.Click
        Dim bLorriLia As Boolean

        StatusClear()
        ' Clearing both flags makes FileValidated only report the results, with no import or
        ' export afterwards.
        mbImportAfterValidating = False
        mbExportAfterValidating = False

        If cmdValidateNASSCO.Equals(sender) Then
            mstrValidationSourceFile = txtFile_NASSCOExchange.Text
            bLorriLia = False

            Call NASSCOValidate(txtFile_NASSCOExchange.Text, False, bLorriLia)
        Else
            mstrValidationSourceFile = txtFile_PTExchange.Text
            bLorriLia = True

            Call NASSCOValidate(txtFile_PTExchange.Text, False, bLorriLia)
        End If

    End Sub

    ''' <summary>
    ''' Sets up the progress controls and a new validator, and starts validation of ExchangeDB; the
    ''' results arrive later in mNV_FileValidated. bProcOnly hides the structural bar and is passed
    ''' to the validator as ProceduralOnly. Nothing happens at all, not even a status message, when
    ''' ExchangeDB does not exist.
    ''' </summary>
    Private Sub NASSCOValidate(ByVal ExchangeDB As String, ByVal bProcOnly As Boolean, ByVal bLorriLia As Boolean)
        Dim vstrErr1 As String
        Dim vstrErr2 As String

        lnkValidationReport.Visible = False

        Dim mstrFile As String = Path.GetFileName(ExchangeDB)

        If File.Exists(ExchangeDB) Then

            vstrErr1 = "Version " & My.Settings.ExportVersionTarget
            ' The version is formatted with "0.0", so a target of 4.4 shows as "4.4" and 6 shows
            ' as "6.0".
            If optMH.Checked Then
                vstrErr2 = "MACP Version " & _
                    Format(My.Settings.ExportVersionTarget, "0.0") & _
                    " structural and procedural validation in progress…"
            Else
                vstrErr2 = "PACP+LACP Version " & _
                    Format(My.Settings.ExportVersionTarget, "0.0") & _
                    " structural and procedural validation in progress…"
            End If


            pnlStatus.Text = vstrErr2
            pnlStatus.Image = Nothing

            pgbValidateProc.Visible = True
            pgbValidateProc.Value = 0
            pnlCancelValidation.Visible = True

            pgbValiateStruct.Visible = Not bProcOnly
            pgbValiateStruct.Value = 0

            ' A fresh validator is made on every run; FileValidated disposes it and sets mNV to
            ' Nothing when it finishes.
            mNV = New NASSCOValidate
            mNV.ErrorImage = iml32.Images("error32.png")
            mNV.LorriLiaNative = bLorriLia

            mNV.FileToValidate = ExchangeDB
            mNV.ValidationMajorVersion = My.Settings.ExportVersionTarget
            mNV.ProceduralOnly = bProcOnly
            mNV.NoMessages = mNoMessages

            ' Reset before each run so mNV_InspectionAnalyzed counts only this file's inspections,
            ' which the partial-export fraction in FileValidated depends on.
            mInspectionsValidated = 0

            Dim bGo As Boolean = True

            ' In scan mode a NASSCO file is validated for one inspection chosen by the user;
            ' LorriLia-native validation and normal mode skip the dialog and validate everything.
            If m_ScanMode And Not bLorriLia Then
                Dim dr As DialogResult

                Dim frmSelect As New ImportInspectionSelect
                If optMH.Checked Then
                    frmSelect.InspectionType = NASSCOExchange.InspectionTypes.itManhole
                Else
                    frmSelect.InspectionType = NASSCOExchange.InspectionTypes.itMainline
                End If

                frmSelect.DBPath = txtFile_NASSCOExchange.Text
                frmSelect.Init()


                ' Init may already leave the form's result at OK, in which case the dialog is not
                ' shown; otherwise the user is asked.
                dr = frmSelect.DialogResult
                If dr <> Windows.Forms.DialogResult.OK Then
                    dr = frmSelect.ShowDialog(Me)
                End If

                If dr <> Windows.Forms.DialogResult.OK Then
                    bGo = False
                ElseIf frmSelect.SelectedInspectionID <= 0 Then
                    bGo = False
                Else
                    Select Case frmSelect.InspectionType
                        Case NASSCOExchange.InspectionTypes.itManhole
                            ' The chosen ID is wrapped in pipes, so inspection 57 becomes "|57|",
                            ' and only the list for the form's inspection type is filled.
                            mNV.InspectionListMH = "|" & frmSelect.SelectedInspectionID.ToString & "|"
                        Case NASSCOExchange.InspectionTypes.itLateral
                            mNV.InspectionListLat = "|" & frmSelect.SelectedInspectionID.ToString & "|"
                        Case Else
                            mNV.InspectionListMain = "|" & frmSelect.SelectedInspectionID.ToString & "|"
                    End Select
                End If

                frmSelect.Dispose()
                frmSelect = Nothing
            Else
                bGo = True
            End If

            If bGo Then
                ' The validator is told whether manhole data is being validated (pipeline option
                ' not checked).
                mNV.ValidateNASSCOData(Not optPipeline.Checked)
            Else
                ' A canceled selection undoes the progress setup done above, so no bars or cancel
                ' panel are left showing for a validation that never started.
                pnlStatus.Text = "Canceled."
                pnlStatus.Image = Nothing
                lnkValidationReport.Visible = False

                pgbValiateStruct.Visible = False
                pgbValidateProc.Visible = False

                pnlCancelValidation.Visible = False

            End If

        End If

    End Sub


    ''' <summary>
    ''' Runs when validation ends. It shows the result, passes invalid inspections on to the
    ''' exchanger, then either exports, imports, or stops depending on the flags set by the caller,
    ''' and finally disposes the validator.
    ''' </summary>
    Private Sub mNV_FileValidated(ByVal dataFile As String, ByVal bAborted As Boolean) Handles mNV.FileValidated
        Dim bExport As Boolean
        Dim mstrErr2 As String
        Dim bBlocked As Boolean
        Dim okpartial As Boolean
        Dim partialfraction As String

        ' Read before the Try so the log path is kept even if something below fails;
        ' InspectionsExchanged later shows it.
        mstrMessageFile = mNV.ValidationLogFileName

        Try

            If bAborted Then
                mbImportAfterValidating = False
                pnlStatus.Text = "Canceled."
                pnlStatus.Image = Nothing
                lnkValidationReport.Visible = False
            Else
                ' Invalid data outranks non-compliant data, so each file gets one status; both
                ' cases keep the compliance report path for the report link and the warning
                ' dialogs.
                If mNV.InvalidSource Then
                    pnlStatus.Image = imlNU.Images("error16.png")
                    pnlStatus.Text = "Invalid data detected."

                    m_ShellFilePath = mNV.ComplianceReportPath
                    lnkValidationReport.Visible = True

                ElseIf mNV.NonCompliantSource Then
                    pnlStatus.Image = imlNU.Images("Warning16.png")
                    m_ShellFilePath = mNV.ComplianceReportPath
                    pnlStatus.Text = "Non-compliant data detected."

                    lnkValidationReport.Visible = True
                Else
                    pnlStatus.Image = imlNU.Images("info16.png")
                    pnlStatus.Text = "No validation errors detected."

                    lnkValidationReport.Visible = False


                End If

                ' Each inspection type gets the validator's invalid inspections as its skip list,
                ' so a following import or export leaves them out.
                If Not mNX Is Nothing Then
                    mNX.InspectionListSkip(NASSCOExchange.InspectionTypes.itManhole) = mNV.InvalidInspections(NASSCOExchange.InspectionTypes.itManhole)
                    mNX.InspectionListSkip(NASSCOExchange.InspectionTypes.itMainline) = mNV.InvalidInspections(NASSCOExchange.InspectionTypes.itMainline)
                    mNX.InspectionListSkip(NASSCOExchange.InspectionTypes.itLateral) = mNV.InvalidInspections(NASSCOExchange.InspectionTypes.itLateral)
                End If

                pgbValiateStruct.Visible = False
                pgbValidateProc.Visible = False
                pnlCancelValidation.Visible = False

                ' Export only happens when bExport ends up True. It starts False and is set only in
                ' this block, which a plain validation or an import skips: both clear the flag.
                If mbExportAfterValidating Then
                    ' Only invalid data needs a decision; data that is merely non-compliant, or
                    ' clean, goes to the else branch and is exported at once.
                    If mNV.InvalidSource Then
                        okpartial = False
                        ' Partial export is offered only when the validated version is at or above
                        ' the configured minimum and the AllowPartialExport setting is on;
                        ' otherwise invalid data blocks the export.
                        If mNV.ValidationMajorVersion >= My.Settings.VersionToSupportPartialExchange Then
                            If My.Settings.AllowPartialExport Then
                                If ManholeMode Then
                                    ' The fraction reads invalid over validated. For example, 3
                                    ' invalid out of 10 validated gives "(3\10) " and allows a
                                    ' partial export, while 10 out of 10 blocks it because nothing
                                    ' valid is left.
                                    partialfraction = "(" & CStr(mNV.InvalidInspectionCount(True)) & "\" & mInspectionsValidated & ") "
                                    okpartial = mInspectionsValidated > mNV.InvalidInspectionCount(True)
                                Else
                                    partialfraction = "(" & CStr(mNV.InvalidInspectionCount(False)) & "\" & mInspectionsValidated & ") "
                                    okpartial = mInspectionsValidated > mNV.InvalidInspectionCount(False)
                                End If

                                ' The user must confirm the partial export in the warning dialog;
                                ' any result other than OK leaves bExport False.
                                If okpartial Then
                                    Dim frmWarning As ExportWarning
                                    frmWarning = New ExportWarning
                                    frmWarning.ComplianceReportPath = m_ShellFilePath
                                    frmWarning.PartialMode = True
                                    frmWarning.InvalidFraction = partialfraction

                                    frmWarning.Size = New Size(740, 375)
                                    frmWarning.StartPosition = FormStartPosition.CenterParent
                                    bExport = frmWarning.ShowDialog() = Windows.Forms.DialogResult.OK
                                Else
                                    ' bBlocked here only triggers the blocking
                                    ' message. bExport stays False, so nothing is exported.
                                    bBlocked = True
                                End If
                            Else
                                bBlocked = True
                            End If
                        Else
                            ' Versions below the partial-exchange minimum show the full warning
                            ' instead, and export goes ahead if the user accepts it.
                            Dim frmWarning As ExportWarning
                            frmWarning = New ExportWarning
                            frmWarning.ComplianceReportPath = m_ShellFilePath
                            frmWarning.PartialMode = False
                            frmWarning.Size = New Size(945, 375)
                            frmWarning.StartPosition = FormStartPosition.CenterParent
                            bExport = frmWarning.ShowDialog() = Windows.Forms.DialogResult.OK
                            bBlocked = False
                        End If


                        ' The blocking message is skipped when the validator runs with NoMessages,
                        ' but the export stays blocked either way.
                        If bBlocked Then

                            mstrErr2 = "Inspection data must be fully compliant with all NASSCO coding procedures before exporting."
                            mstrErr2 &= vbCrLf & vbCrLf & "The [Comliance Report] link contains a detailed description of compliance-related issues."

                            If Not mNV.NoMessages Then
                                MessageBox.Show(mstrErr2, "Compliance Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        End If
                    Else
                        bExport = True
                    End If

                End If

                ' The exchanger's target version comes from the saved setting at export time, so
                ' the version option checked last is the one used.
                If bExport Then
                    mNX.ExportVersionTarget = My.Settings.ExportVersionTarget
                    pgbExchange.Visible = True
                    pnlCancelExchange.Visible = True
                    pnlStatus.Image = imlNU.Images("wait16.png")

                    ' After export the exchange text box is pointed at the file just written,
                    ' which fires its TextChanged handling and lets the grading in
                    ' InspectionsExchanged find it.
                    If optMH.Checked Then
                        pnlStatus.Text = "Exporting Manhole Data…"
                        mNX.MACPExport()

                        txtFile_NASSCOExchange.Text = mNX.MACPDBPath
                    Else
                        pnlStatus.Text = "Exporting Pipeline Data…"
                        mNX.PLACPExport()

                        txtFile_NASSCOExchange.Text = mNX.PACPorLACP_DBPath
                    End If

                    mstrMessageFile = mNX.ExportLogPath
                End If

            End If

            ' Before an import of invalid or non-compliant data, the user must confirm in the
            ' import warning; anything but OK cancels the import. Clean data imports without a
            ' prompt.
            If (mNV.InvalidSource Or mNV.NonCompliantSource) And mbImportAfterValidating Then
                Dim vform As ImportWarning
                vform = New ImportWarning
                vform.ComplianceReportPath = m_ShellFilePath
                vform.StartPosition = FormStartPosition.CenterParent

                If vform.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    mbImportAfterValidating = False
                End If

                vform.Dispose()

            End If

            ' Import happens only if the flag survived: a canceled validation or a declined
            ' warning clears it, and so do the archive and file checks in cmdImport_Click.
            If mbImportAfterValidating Then
                If optMH.Checked Then
                    NASSCOImportManholes()
                Else
                    NASSCOImportPipes()
                End If
            End If

            ' The validator is released here, so a new validation must go through NASSCOValidate
            ' to make a new one.
            mNV.Dispose()
            mNV = Nothing


            GC.Collect()


        Catch ex As Exception
        End Try
        ' This is set even if an exception was swallowed above, so anything waiting on it is never
        ' left hanging. An export that was started sets it when it ends (InspectionsExchanged).
        If Not bExport Then mCycleFinished = True

    End Sub

    ''' <summary>
    ''' Counts analyzed inspections; FileValidated compares this count with the invalid count to
    ''' decide on a partial export.
    ''' </summary>
    Private Sub mNV_InspectionAnalyzed(ByVal SegmentID As String) Handles mNV.InspectionAnalyzed
        mInspectionsValidated += 1
    End Sub

    Private Sub mNV_InvalidInspectionDetected(ByVal inspectionType As Integer, ByVal InspectionID As Long) Handles mNV.InvalidInspectionDetected

    End Sub

    ''' <summary>
    ''' Opens the current user's settings file in Notepad so it can be looked at or edited. Nothing
    ''' opens when the file does not exist yet, for example before settings were ever saved.
    ''' </summary>
    Private Sub lblVersion_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblVersion.DoubleClick
        Dim config As Configuration
        Dim psi As ProcessStartInfo
        Dim filePath As String
        Dim monoProvider As Type

        ' PerUserRoamingAndLocal gives the path of the local per-user configuration file that the
        ' application's saved settings go to.
        config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)
        filePath = config.FilePath
        ' Under Mono that path is a placeholder; its settings provider names the file it keeps.
        monoProvider = GetType(SettingsProvider).Assembly.GetType("System.Configuration.CustomizableFileSettingsProvider")
        If monoProvider IsNot Nothing Then filePath = CStr(monoProvider.GetProperty("UserLocalFullPath", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing, Nothing))
        If System.IO.File.Exists(filePath) Then
            psi = New ProcessStartInfo
            psi.Arguments = filePath
            psi.FileName = "notepad.exe"
            System.Diagnostics.Process.Start(psi)
        End If


    End Sub

    ''' <summary>
    ''' Same as the menu item: opens the install folder in the shell.
    ''' </summary>
    Private Sub ApplicationTitle_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplicationTitle.DoubleClick
        Process.Start(My.Application.Info.DirectoryPath)
    End Sub

    Private Sub lblVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblVersion.Click

    End Sub

    ''' <summary>
    ''' InitializeComponent must run before any control used by these handlers exists.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Grades the NASSCO grade file, the LorriLia grade file, or both, by the grading option, and
    ''' reports success or failure in the status bar. It is also called directly from
    ''' InspectionsExchanged, which sets the options and path first.
    ''' </summary>
    Private Sub cmdGrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrade.Click
        Dim bGraded As Boolean
        Dim bTemporaryExchanger As Boolean

        pnlStatus.Text = "Grading…"
        ' The bar counts the LorriLia runs, one InspectionGraded each.
        pgbGrade.Value = 0
        ' Maximum is never below 1, so a NASSCO-only run or an unreadable file still gives a valid
        ' bar. For example, a LorriLia file with 250 runs gives a Maximum of 250.
        pgbGrade.Maximum = Math.Max(1, If(optGrade_PT.Checked Or optGrade_Both.Checked, TableRowCount(txtFile_PTGrade.Text, "Runs"), 0))
        pgbGrade.Visible = True

        bTemporaryExchanger = False
        bGraded = True

        ' When no exchanger exists one is made just for grading and dropped at the end, so a later
        ' import builds its own.
        If mNX Is Nothing Then
            mNX = New NASSCOExchange
            bTemporaryExchanger = True
        End If

        ' The regrade checkbox applies to both grading calls below.
        mNX.RegradeInspections = chkRegrade.Checked


        ' bGraded starts True, so with only LorriLia grading selected the result depends on that
        ' grading alone.
        If optGrade_NASSCO.Checked Or optGrade_Both.Checked Then
            mNX.PACPorLACP_DBPath = txtFile_NASSCOGrade.Text
            bGraded = mNX.ExchangeFileGradeV4()

        End If

        If optGrade_PT.Checked Or optGrade_Both.Checked Then
            mNX.LorriLiaDBPath = txtFile_PTGrade.Text
            ' And, not AndAlso, so the LorriLia file is graded even after NASSCO grading failed.
            ' With both selected, both gradings must succeed to report success.
            bGraded = bGraded And mNX.LorriLiaFileGrade

        End If

        ' With both options selected, a failure in either grading shows the error status.
        If bGraded Then
            pnlStatus.Image = Nothing
            pnlStatus.Text = "Grading Complete."
        Else
            pnlStatus.Image = imlNU.Images("error16.png")
            pnlStatus.Text = "Grading Error."
        End If

        pgbGrade.Visible = False
        ' Only a temporary exchanger is dropped; one in use for an exchange is kept so its events
        ' and cancel still work.
        If bTemporaryExchanger Then
            mNX = Nothing
        End If
    End Sub

    ''' <summary>The number of rows of a table in a data file; 0 when it can't be read.</summary>
    Private Function TableRowCount(ByVal dataFile As String, ByVal table As String) As Integer
        ' The table name is joined straight into the SQL, so it must be a plain table name; the
        ' only caller passes "Runs".
        Try
            Using con As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dataFile)
                con.Open()
                Return CInt(New OleDb.OleDbCommand("SELECT COUNT(*) FROM " & table, con).ExecuteScalar())
            End Using
        Catch ex As Exception
            ' A missing file, a missing table or any other failure counts as zero rows, which
            ' cmdGrade_Click then raises to 1.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Each version option stores its target and saves settings at once, so the choice survives a
    ''' restart. NASSCOValidate uses it as the validation major version and FileValidated as the
    ''' export target.
    ''' </summary>
    Private Sub optv22_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optv22.CheckedChanged
        My.Settings.ExportVersionTarget = 2.2!
        My.Settings.Save()
    End Sub

    Private Sub optv42_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optv42.CheckedChanged
        My.Settings.ExportVersionTarget = 4.2!
        My.Settings.Save()
    End Sub

    Private Sub optv43_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optv43.CheckedChanged
        My.Settings.ExportVersionTarget = 4.3!
        My.Settings.Save()
    End Sub

    Private Sub optv44_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optv44.CheckedChanged
        My.Settings.ExportVersionTarget = 4.4!
        My.Settings.Save()
    End Sub


    Private Sub optV6_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optV6.CheckedChanged
        My.Settings.ExportVersionTarget = 6.0!
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Opens the compliance report kept by FileValidated with the program the shell associates with
    ''' it; launch errors are swallowed, and a missing file shows its path.
    ''' </summary>
    Private Sub lnkValidationReport_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkValidationReport.LinkClicked

        If File.Exists(m_ShellFilePath) Then
            Try
                Process.Start(m_ShellFilePath)
            Catch ex As Exception

            End Try
        Else
            MessageBox.Show("Compliance Report path [" & m_ShellFilePath & "] could not be located.")
        End If

    End Sub

    ''' <summary>
    ''' DoEvents lets the form repaint and handle clicks, including on the cancel panel, while
    ''' procedural validation reports progress.
    ''' </summary>
    Private Sub mNV_ProgressChangedProc(ByVal percentage As Integer) Handles mNV.ProgressChangedProc
        pgbValidateProc.Value = percentage
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The export option decides which cancel the exchanger gets, so it should not be changed while
    ''' an exchange is running.
    ''' </summary>
    Private Sub pnlCancelExchange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlCancelExchange.Click
        If optExport.Checked Then
            mNX.CancelExport()
        Else
            mNX.CancelImport()
        End If

    End Sub

    ''' <summary>
    ''' Asks the running validator to stop; it then raises FileValidated with bAborted set, which
    ''' shows "Canceled."
    ''' </summary>
    Private Sub pnlCancelValidation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlCancelValidation.Click
        mNV.CancelValidation()
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MessageBox.Show(pgbValiateStruct.Visible & " " & pgbValidateProc.Visible & " ")
    End Sub

    ''' <summary>
    ''' Structural progress only sets the bar value and does not pump messages.
    ''' </summary>
    Private Sub mNV_ProgressChangedStruct(ByVal percentage As Integer) Handles mNV.ProgressChangedStruct
        pgbValiateStruct.Value = percentage
    End Sub

    ''' <summary>
    ''' Prepares an import: makes a new exchanger, sets its source and LorriLia paths and options
    ''' from the form, then starts validation; the import itself runs from FileValidated if
    ''' mbImportAfterValidating is still set. The checks after the validation call clear that flag
    ''' when the archive folders or the exchange file are not usable.
    ''' </summary>
    Private Sub cmdImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImport.Click

        ' Any earlier exchanger is replaced, so its settings and skip lists do not carry over.
        mNX = New NASSCOExchange()

        Dim bInvalid As Boolean
        Dim bGo As Boolean
        bGo = True

        If bGo Then
            mstrValidationSourceFile = txtFile_NASSCOExchange.Text
            mbImportAfterValidating = True
            mbExportAfterValidating = False

            ' The exchange file becomes the manhole source or the pipeline source depending on the
            ' inspection mode.
            If optMH.Checked Then
                mNX.MACPDBPath = txtFile_NASSCOExchange.Text
            Else
                mNX.PACPorLACP_DBPath = txtFile_NASSCOExchange.Text
            End If

            ' When the LorriLia database is missing, a ".ptl" path creates a new library. Any
            ' other path asks the user to choose a file.
            If Not File.Exists(txtFile_PTExchange.Text) Then
                ' PTL library mgmt
                If txtFile_PTExchange.Text.ToLower.Contains(".ptl") Then
                    Try
                        NewLibrary(txtFile_PTExchange.Text)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "New Library Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End Try
                Else
                    PTFileChoose()
                End If

            End If

            ' Set after the missing-file handling so it picks up any path that NewLibrary or
            ' PTFileChoose left in the text box.
            mNX.LorriLiaDBPath = txtFile_PTExchange.Text


            Dim vstring As String
            Dim myerr As Exception

            ' Select Case True takes the first checked option; if none is checked the exchanger's
            ' own default for duplicates stays.
            Select Case True
                Case optAsk.Checked
                    mNX.DuplicateBehavior = NASSCOExchange.DuplicateBehaviorConstants.dupeAsk
                Case optDuplicate.Checked
                    mNX.DuplicateBehavior = NASSCOExchange.DuplicateBehaviorConstants.dupeImport
                Case optOverwrite.Checked
                    mNX.DuplicateBehavior = NASSCOExchange.DuplicateBehaviorConstants.dupeOverwrite
                Case optSkip.Checked
                    mNX.DuplicateBehavior = NASSCOExchange.DuplicateBehaviorConstants.dupeSkip
            End Select

            ' Media handling follows the same rule: the first checked option wins, and none
            ' checked leaves the default.
            Select Case True
                Case optMedia_Move.Checked
                    mNX.MediaHandling = NASSCOExchange.MediaHandlingConstants.mediaMove
                Case optMedia_Copy.Checked
                    mNX.MediaHandling = NASSCOExchange.MediaHandlingConstants.mediaCopy
                Case optMedia_Leave.Checked
                    mNX.MediaHandling = NASSCOExchange.MediaHandlingConstants.mediaLeave
            End Select


            ' Validated as a NASSCO file (not LorriLia-native) with both structural and procedural
            ' checks.
            Call NASSCOValidate(txtFile_NASSCOExchange.Text, False, False)

            ' Archive folders are needed only when media is moved or copied; leaving media in
            ' place skips these checks.
            If optMedia_Move.Checked Or optMedia_Copy.Checked Then
                If Not Directory.Exists(txtFolder_VideoArchive.Text) Then
                    If txtFolder_VideoArchive.Text.Length = 0 Then
                        mbImportAfterValidating = False
                        vstring = "A video archive must be specified when moving or copying video files."
                        MessageBox.Show(vstring, "Media Management Warning", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        bInvalid = True
                    Else
                        ' A path with no root, such as a relative folder name, is refused rather
                        ' than created under an unknown working folder.
                        vstring = Path.GetPathRoot(txtFolder_VideoArchive.Text)
                        If vstring = "" Then
                            vstring = "The directory [" & txtFolder_VideoArchive.Text & "] does not exist."
                            vstring &= vbNewLine & "A valid directory must be specified when moving or copying video files."
                            bInvalid = True
                            mbImportAfterValidating = False
                            MessageBox.Show(vstring, "Media Management Warning", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            Try
                                ' A rooted path that does not exist yet is created; its full name
                                ' is written back to the text box, which also stores it through
                                ' TextChanged once the folder exists. For example, a missing
                                ' D:\Archive\Video is created and kept.
                                vstring = Directory.CreateDirectory(txtFolder_VideoArchive.Text).FullName
                                txtFolder_VideoArchive.Text = vstring
                                My.Settings.ArchiveVideo = vstring
                            Catch myerr
                                mbImportAfterValidating = False
                                vstring = "Error creating directory [" & txtFolder_VideoArchive.Text & "]"
                                vstring &= vbNewLine & "A valid directory must be specified when moving or copying video files."
                                MessageBox.Show(vstring, "Media Management Warning", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                bInvalid = True
                            End Try
                        End If
                    End If
                End If

                ' The snapshot archive goes through the same three cases as the video archive:
                ' empty is refused, unrooted is refused, rooted is created.
                If Not Directory.Exists(txtFolder_SnapshotArchive.Text) Then
                    If txtFolder_SnapshotArchive.Text.Length = 0 Then
                        mbImportAfterValidating = False
                        vstring = "A snapshot archive must be specified when moving or copying attachment files."
                        MessageBox.Show(vstring, "Media Management Warning", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        bInvalid = True
                    Else
                        vstring = Path.GetPathRoot(txtFolder_SnapshotArchive.Text)
                        If vstring = "" Then
                            mbImportAfterValidating = False
                            vstring = "The directory [" & txtFolder_SnapshotArchive.Text & "] does not exist."
                            vstring &= vbNewLine & "A valid directory must be specified when moving or copying attachment files."
                            bInvalid = True
                            MessageBox.Show(vstring, "Media Management Warning", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            Try
                                vstring = Directory.CreateDirectory(txtFolder_SnapshotArchive.Text).FullName
                                txtFolder_SnapshotArchive.Text = vstring
                                My.Settings.ArchiveSnapshot = vstring
                            Catch myerr
                                mbImportAfterValidating = False
                                vstring = "Error creating directory [" & txtFolder_SnapshotArchive.Text & "]"
                                vstring &= vbNewLine & "A valid directory must be specified when moving or copying attachment files."
                                MessageBox.Show(vstring, "Media Management Warning", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                bInvalid = True
                            End Try
                        End If
                    End If
                End If
            End If

            ' A missing exchange database blocks the import even though validation was already
            ' asked for; NASSCOValidate does nothing for a missing file.
            If Not File.Exists(txtFile_NASSCOExchange.Text) Then
                mbImportAfterValidating = False
                vstring = "The exchange database [" & txtFile_NASSCOExchange.Text & "] does not exist."
                vstring &= vbNewLine & "A valid exchange database must be specified."
                bInvalid = True
                MessageBox.Show(vstring, "File Missing", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Archive folders reach the exchanger only when every check passed.
            If Not bInvalid Then
                mNX.VideoArchiveFolder = txtFolder_VideoArchive.Text
                mNX.SnapshotArchiveFolder = txtFolder_SnapshotArchive.Text
            End If


        End If

    End Sub

    ''' <summary>
    ''' Opens the certificate PDF for the clicked logo. Any sender other than the LACP or MACP logo
    ''' opens the PACP certificate.
    ''' </summary>
    Private Sub LogoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPACP.Click, picMACP.Click, picLACP.Click
        Dim commonfiles As String
        Dim pdffilename As String
        Dim regvalue As String
        commonfiles = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)

        Select Case True
            Case sender.Equals(picLACP)
                pdffilename = Path.Combine(commonfiles, "VelviRix\LorriLia LACP 6 Cert.pdf")
                regvalue = "LACPCertificatePath"
            Case sender.Equals(picMACP)
                pdffilename = Path.Combine(commonfiles, "VelviRix\LorriLia MACP 6 Cert.pdf")
                regvalue = "MACPCertificatePath"
            Case Else
                pdffilename = Path.Combine(commonfiles, "VelviRix\LorriLia PACP 6 Cert.pdf")
                regvalue = "PACPCertificatePath"
        End Select

        ' The copy under the common program files folder comes first; only when it is missing is
        ' the path stored under the registry value name used.
        If System.IO.File.Exists(pdffilename) Then
            Process.Start(pdffilename)
        Else
            ' If the stored path does not name an existing file either, the click does nothing.
            pdffilename = GetRegValueM(regvalue, TypeCode.String)
            If File.Exists(pdffilename) Then
                Process.Start(pdffilename)
            End If

        End If


    End Sub


    ''' <summary>
    ''' Builds the name of an export database next to the project file, named after the folder that
    ''' holds it. For example, a project file in C:\Jobs\Main St gives C:\Jobs\Main St\Main St
    ''' PACPv6.mdb when bPLACP is True and Main St MACPv6.mdb otherwise.
    ''' </summary>
    Private Function ExportFilePath(ByVal projectfile As String, ByVal bPLACP As Boolean) As String
        Dim vstr As String
        Dim dirInfo As DirectoryInfo
        Dim dirName As String

        dirName = Path.GetDirectoryName(projectfile)
        dirInfo = New DirectoryInfo(dirName)

        If bPLACP Then
            vstr = dirInfo.Name & " PACPv6.mdb"
        Else
            vstr = dirInfo.Name & " MACPv6.mdb"
        End If

        ' Assigning to the function name sets the return value returned when the function ends.
        ExportFilePath = Path.Combine(dirName, vstr)


    End Function

End Class
End Namespace
