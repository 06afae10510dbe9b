' Holds the options and export handlers of the NASSCOUtility form. Most checkbox and option
' handlers copy their control's state straight into My.Settings. The most recently used NASSCO
' file path is kept in one of four settings, chosen by ImportMode and ManholeMode; MRUFileSave and
' MRUNASSCOFileGet use the same mapping, and InspectionTypeChanged saves ManholeMode before it
' reads the path back. Changing the NASSCO file path detects the exchange version, loads the
' custom fields and records the path as recent. An export upgrades the PT database, adds the
' checked custom fields that have no match, configures a new NASSCOExchange from the options, and
' then starts validation with the export flag set.
Imports System.Runtime.InteropServices
Imports adodb
Namespace PT.NASSCO
Partial Public Class NASSCOUtility
    Inherits Form

    ''' <summary>
    ''' Tests write access by creating the file and then deleting it. It returns True only when both
    ''' steps succeed and shows a message box otherwise. Because File.Create truncates an existing
    ''' file, the path given must not name a file that has to be kept.
    ''' </summary>
    Private Function PermissionTest(ByVal path As String) As Boolean
        Try
            Dim fs As IO.FileStream = IO.File.Create(path)
            fs.Dispose()
            fs = Nothing
            GC.Collect()
            IO.File.Delete(path)
            Return True

        Catch UnauthorizedExcept As UnauthorizedAccessException

            MessageBox.Show(UnauthorizedExcept.Message, "Unauthorized Access", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' The same four-way mapping as MRUNASSCOFileGet. For example, export mode with manhole mode
    ''' writes NASSCOMHFileExport. The branches cover every combination, so exactly one setting is
    ''' written before the save.
    ''' </summary>
    Private Sub MRUFileSave(ByVal filePath As String)
        Dim bImportMode As Boolean = My.Settings.ImportMode
        Dim bMHMode As Boolean = My.Settings.ManholeMode

        If bImportMode And bMHMode Then
            My.Settings.NASSCOMHFileImport = filePath
        ElseIf bImportMode And Not bMHMode Then
            My.Settings.NASSCOFileImport = filePath
        ElseIf Not bImportMode And bMHMode Then
            My.Settings.NASSCOMHFileExport = filePath
        ElseIf Not bImportMode And Not bMHMode Then
            My.Settings.NASSCOFileExport = filePath
        End If

        My.Settings.Save()
    End Sub


    Private Sub chkAutoExportMulti_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutoExportMulti.CheckedChanged

        My.Settings.ExportToMultiSegmentDB = chkAutoExportMulti.Checked
    End Sub

    ''' <summary>
    ''' ManholeMode is saved before MRUNASSCOFileGet runs, because that function reads it to choose
    ''' the path that belongs to the newly selected inspection type.
    ''' </summary>
    Private Sub InspectionTypeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optPipeline.CheckedChanged, optMH.CheckedChanged
        My.Settings.ManholeMode = optMH.Checked
        My.Settings.Save()
        NETLog.LogFlow("Inspection Type Changed.  Pipeline: " & optPipeline.Checked & "; Manhole: " & optMH.Checked, NETLog.enuCommonEvent.ceNA, 0)

        Try

            Dim bMH As Boolean = optMH.Checked
            ' While mbInspectionTypeChanging is set, the path already in the text box is kept
            ' rather than replaced by the stored one.
            If Not mbInspectionTypeChanging Then
                txtFile_NASSCOExchange.Text = MRUNASSCOFileGet()

            End If

            If bMH Then
                lblNASSCOFileExchange.Text = "&MACP File:"
                txtFile_NASSCOGrade.Text = ""

                ' Version 2.2 is not offered for manhole files, so a 2.2 selection moves to 4.2
                ' before the 2.2 option is disabled below.
                If optv22.Checked Then
                    optv42.Checked = True
                End If

            Else

                lblNASSCOFileExchange.Text = "PACP • &LACP File:"
                optGrade_Both.Enabled = True
                optGrade_NASSCO.Enabled = True
                cmdFileOpen_NASSCOGrade.Enabled = True
            End If

            optv22.Enabled = Not bMH
            optGrade_Both.Enabled = Not bMH
            optGrade_NASSCO.Enabled = Not bMH
            cmdFileOpen_NASSCOGrade.Enabled = Not bMH
            txtFile_NASSCOGrade.Enabled = Not bMH
            lblNASSCOGrade.Enabled = Not bMH
            cmdGrade.Enabled = Not bMH
            ' The grading label copies the exchange label, including its access-key ampersand.
            lblNASSCOGrade.Text = lblNASSCOFileExchange.Text

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try


    End Sub

    Private Function MRUNASSCOFileGet() As String
        Dim bImportMode As Boolean = My.Settings.ImportMode
        Dim bMHMode As Boolean = My.Settings.ManholeMode
        Dim strPath As String = ""


        If bImportMode And bMHMode Then
            strPath = My.Settings.NASSCOMHFileImport
        ElseIf bImportMode And Not bMHMode Then
            strPath = My.Settings.NASSCOFileImport
        ElseIf Not bImportMode And bMHMode Then
            strPath = My.Settings.NASSCOMHFileExport

        ElseIf Not bImportMode And Not bMHMode Then
            strPath = My.Settings.NASSCOFileExport
        End If

        Return strPath
    End Function


    ''' <summary>
    ''' One handler serves both browse buttons, and the sender decides which text box is read and
    ''' written. The ShowDialog result is not checked, so the text box gets SelectedPath whether the
    ''' user confirmed or cancelled.
    ''' </summary>
    Private Sub cmdBFF_VideoArchive_Click(ByVal sender As System.Object, e As System.EventArgs) Handles cmdBFF_VideoArchive.Click, cmdBFF_SnapshotArchive.Click

        With fbd
            .ShowNewFolderButton = True
            If cmdBFF_SnapshotArchive.Equals(sender) Then
                .Description = "Select the desired Snapshot Archive Directory"
                .SelectedPath = txtFolder_SnapshotArchive.Text
            Else
                .Description = "Select the desired Video Archive Directory"
                .SelectedPath = txtFolder_VideoArchive.Text
            End If

            .ShowDialog()
            If cmdBFF_SnapshotArchive.Equals(sender) Then
                txtFolder_SnapshotArchive.Text = .SelectedPath
            Else
                txtFolder_VideoArchive.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub lblPTFileExchange_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lblPTFileExchange.DoubleClick
        Try
            Dim myInfo As New ProcessStartInfo
            myInfo.Arguments = txtFile_PTExchange.Text
            myInfo.FileName = "explorer.exe"

            ' Opens the folder that holds the PT file; errors, such as an empty path, are ignored.
            Process.Start(IO.Path.GetDirectoryName(txtFile_PTExchange.Text))
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The steps run in a fixed order: upgrade the PT database, add new custom fields, configure
    ''' mNX, then validate. Validation therefore sees the added fields and the configured exchange
    ''' object.
    ''' </summary>
    Private Sub ExportFile(ByVal ptfilepath As String, ByVal nasscofilepath As String)
        Dim frm As PTPACPUpgrade
        Dim lvItem As ListViewItem


        Cursor.Current = Cursors.WaitCursor


        StatusClear()


        'PROPERTY STORED IN PT DATABASE
        'No need to collect PT Image Path as Export does not involve Snapshots
        'NeedsGrading 
        '  -- NASSCO and PT Grading programs use their own grading methodology, so
        '     this property will not be used in the Exchange.

        'do upgrade for custom field support
        frm = New PTPACPUpgrade
        With frm
            Try
                ' When the setter throws a COMException, the export stops before any upgrade or
                ' field change.
                .LorriLiaPACPDB = ptfilepath
            Catch ex As Runtime.InteropServices.COMException
                ' The setter has shown why the file did not open; the export ends here.
                Exit Sub
            End Try
            .UpgradeDB()

            'add missing custom fields here
            For Each lvItem In lvwPACPCustomFields.Items

                ' Only checked items still marked "[New Field]" are created. Afterwards Match is
                ' set to the item text with spaces replaced by underscores, so "Pipe Owner"
                ' becomes "Pipe_Owner", and a second export in the same session does not add the
                ' field again.
                If lvItem.Checked Then
                    If lvItem.SubItems.Item("Match").Text = "[New Field]" Then
                        .CustomFieldAdd(lvItem.Text, lvItem.SubItems.Item("CustomID").Text)
                        lvItem.SubItems.Item("Match").Text = Replace(lvItem.Text, " ", "_")
                    End If
                End If

            Next
        End With

        Application.DoEvents()

        frm = Nothing


        ' A new NASSCOExchange is kept in the mNX field for each export, so no settings carry over
        ' from an earlier run.
        mNX = New NASSCOExchange
        mNX.LorriLiaDBPath = ptfilepath
        mNX.ExportTimeCode = My.Settings.XTC
        mNX.ExportVideoToConditions = My.Settings.ExportVideoToConditions

        ' Select Case True takes the first checked option in the listed order; if none is checked,
        ' DuplicateBehavior keeps whatever value the new object starts with.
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

        Select Case True
            Case optMedia_Move.Checked
                mNX.MediaHandling = NASSCOExchange.MediaHandlingConstants.mediaMove
            Case optMedia_Copy.Checked
                mNX.MediaHandling = NASSCOExchange.MediaHandlingConstants.mediaCopy
            Case optMedia_Leave.Checked
                mNX.MediaHandling = NASSCOExchange.MediaHandlingConstants.mediaLeave
        End Select

        ' When XFN is on, the frame rate is 1; otherwise it is 29.97.
        If My.Settings.XFN Then
            mNX.FrameRate = 1
        Else
            mNX.FrameRate = 29.97
        End If


        ' The NASSCO path goes to the MACP property for manhole exports and to the PACP/LACP
        ' property for pipeline exports.
        If optMH.Checked Then
            mNX.MACPDBPath = nasscofilepath
            pnlStatus.Text = "Exporting Manhole Data…"
        Else
            mNX.PACPorLACP_DBPath = nasscofilepath
            pnlStatus.Text = "Exporting Pipeline Data…"
        End If

        ' The flags are set before NASSCOValidate is called, so validation runs with them already
        ' set; an import flag left from an earlier import is cleared, so no import follows.
        mbExportAfterValidating = True
        mbImportAfterValidating = False
        NASSCOValidate(ptfilepath, False, True)
        If pgbValiateStruct.Value <> pgbValiateStruct.Maximum Then

        End If
    End Sub


    Private Sub cmdExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExport.Click


        ExportFile(txtFile_PTExchange.Text, txtFile_NASSCOExchange.Text)
    End Sub


    Private Sub chkExportVideoToConditions_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkExportVideoToConditions.CheckedChanged
        My.Settings.ExportVideoToConditions = chkExportVideoToConditions.Checked

    End Sub

    Private Sub chkGrade4x_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkGrade4x.CheckedChanged
        My.Settings.Grade4x = chkGrade4x.Checked

    End Sub

    Private Sub chkImportStrict_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkImportStrict.CheckedChanged
        My.Settings.ImportStrict = chkImportStrict.Checked
    End Sub

    Private Sub chkPACPAutoLog_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPACPAutoLog.CheckedChanged
        My.Settings.PACPAutoLog = chkPACPAutoLog.Checked
    End Sub

    Private Sub chkAutoClose_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutoClose.CheckedChanged
        My.Settings.AutoCloseContinuous = chkAutoClose.Checked
    End Sub

    Private Sub chkAutoExport_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutoExport.CheckedChanged
        My.Settings.ExportToInspectionFolder = chkAutoExport.Checked
    End Sub

    Private Sub chkRelativePaths_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRelativePaths.CheckedChanged
        My.Settings.RelativePaths = chkRelativePaths.Checked
    End Sub


    Private Sub optMedia_Move_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optMedia_Move.CheckedChanged
        My.Settings.MediaMove = optMedia_Move.Checked

    End Sub

    Private Sub optMedia_Copy_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optMedia_Copy.CheckedChanged
        My.Settings.MediaCopy = optMedia_Copy.Checked

    End Sub

    Private Sub optMedia_Leave_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optMedia_Leave.CheckedChanged
        My.Settings.MediaLeave = optMedia_Leave.Checked
    End Sub


    Private Sub optGrade_PT_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optGrade_PT.CheckedChanged
        If optGrade_PT.Checked Then
            My.Settings.GradeScope = GradeScopeConstants.gsPT
        End If

        UIRefresh()
    End Sub

    Private Sub optGrade_NASSCO_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optGrade_NASSCO.CheckedChanged
        If optGrade_NASSCO.Checked Then
            My.Settings.GradeScope = GradeScopeConstants.gsNASSCO
        End If

        UIRefresh()
    End Sub

    Private Sub optGrade_Both_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optGrade_Both.CheckedChanged
        If optGrade_Both.Checked Then
            My.Settings.GradeScope = GradeScopeConstants.gsBoth
        End If
        UIRefresh()
    End Sub

    Private Sub chkRegrade_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRegrade.CheckedChanged
        My.Settings.RegradeAll = chkRegrade.Checked
    End Sub

    Private Sub DuplicateOptionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optAsk.CheckedChanged, optSkip.CheckedChanged, optDuplicate.CheckedChanged, optOverwrite.CheckedChanged
        My.Settings.DupeOverwrite = optOverwrite.Checked
        My.Settings.DupeDupe = optDuplicate.Checked
        My.Settings.DupeSkip = optSkip.Checked
        My.Settings.DupeAsk = optAsk.Checked

    End Sub


    Private Sub pnlStatus_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlStatus.Click

    End Sub

    Private Sub pnlStatus_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles pnlStatus.DoubleClick
        ' Shows the message file in Notepad when it exists and falls back to opening the flow log
        ' files.
        If IO.File.Exists(mstrMessageFile) Then
            Dim myInfo As New ProcessStartInfo
            ' Quoted: Mono reads a bare \ in the arguments as an escape and drops it.
            myInfo.Arguments = """" & mstrMessageFile & """"
            myInfo.FileName = "notepad.exe"

            Process.Start(myInfo)
        Else
            NETLog.ShellLogFiles(NETLog.enuLogType.ltFlow)
        End If
    End Sub

    Private Sub lblNASSCOFileExchange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblNASSCOFileExchange.Click

    End Sub

    Private Sub lblNASSCOFileExchange_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lblNASSCOFileExchange.DoubleClick
        'open folder containing file
        Try
            Process.Start(IO.Path.GetDirectoryName(txtFile_NASSCOExchange.Text))

        Catch ex As Exception

        End Try
    End Sub

    Private Sub lvwPACPCustomFields_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lvwPACPCustomFields.ItemChecked

        ' Items whose image key is "Calc" cannot stay checked. Unchecking the item raises
        ' ItemChecked once more, but that second call only sets Checked to False again.
        If e.Item.ImageKey = "Calc" Then
            e.Item.Checked = False
            pnlStatus.Text = "The Custom field [" & e.Item.Text & "] is reserved for calculated values and cannot be exchanged."

        End If
    End Sub

    ''' <summary>
    ''' A version of 0 means the file could not be read. Clearing the text then raises this event
    ''' again, and because the empty path does not exist, the version frame is enabled.
    ''' </summary>
    Private Sub txtFile_NASSCOExchange_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFile_NASSCOExchange.TextChanged
        If IO.File.Exists(txtFile_NASSCOExchange.Text) Then
            InspectionTypeSet()
            Dim dVersion As Single = GetNASSCOExchangeVersion(optMH.Checked)
            If dVersion > 0 Then
                LoadCustomFields()
                MRUFileSave(txtFile_NASSCOExchange.Text)
            Else
                txtFile_NASSCOExchange.Text = ""
            End If
        Else
            fraExchangeVersions.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Reads the version from the last row of PACP_Version or MACP_Version, using Val. For example,
    ''' "4.4" gives 4.4. A pipeline file without that table is taken as 2.2, and any other failure
    ''' returns 0.
    ''' </summary>
    Private Function GetNASSCOExchangeVersion(ByVal bMH As Boolean) As Single
        Dim conn As Connection = New Connection
        Try
            Dim rs As ADOR.Recordset = New ADOR.Recordset
            Dim sSQL As String
            Dim dVersion As Single
            conn = New Connection
            With conn
                .Provider = mProvider
                .ConnectionString = "Data Source=" & txtFile_NASSCOExchange.Text
                .Mode = ConnectModeEnum.adModeRead
                .Open()
            End With

            If bMH = False Then
                'try pipeline (need an SQL statement for pipeline version)
                Try


                    sSQL = "SELECT * FROM PACP_Version"

                    rs.Open(sSQL, conn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    rs.MoveLast()


                    dVersion = Val(rs.Fields.Item("Version").Value)
                Catch ex As Exception
                    'For 2.2 there is no PACP_Version table to query

                    dVersion = 2.2
                End Try
            Else
                sSQL = "SELECT * FROM MACP_Version"

                rs.Open(sSQL, conn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                rs.MoveLast()


                dVersion = Val(rs.Fields.Item("Version").Value)

            End If

            If optExport.Checked Then
                Select Case True
                    ' Every version of 6 or more selects the V6 option, and the others need an
                    ' exact match. For example, 5.0 shows the unsupported message but is still
                    ' returned, so the caller goes on to load custom fields.
                    Case dVersion >= 6
                        optV6.Checked = True
                    Case dVersion = 4.4F
                        optv44.Checked = True
                    Case dVersion = 4.3F
                        optv43.Checked = True
                    Case dVersion = 4.2F
                        optv42.Checked = True
                    Case dVersion = 2.2F
                        optv22.Checked = True
                    Case Else
                        MessageBox.Show("Exchange Version " & dVersion & " not supported.", "Version Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select


                ' In export mode the version comes from the file, so the version choice is locked;
                ' in import mode the user can still change it.
                fraExchangeVersions.Enabled = False
            Else
                fraExchangeVersions.Enabled = True

            End If

            If rs.State = ADOR.ObjectStateEnum.adStateOpen Then
                rs.Close()

            End If
            rs = Nothing

            conn.Close()
            conn = Nothing


            Return dVersion

        Catch ex As Exception
            ' The failure may come after Open succeeded, so the connection is closed only if it is
            ' still open.
            If conn IsNot Nothing AndAlso conn.State = ADODB.ObjectStateEnum.adStateOpen Then
                conn.Close()
            End If
            Return 0
        End Try
    End Function

End Class
End Namespace
