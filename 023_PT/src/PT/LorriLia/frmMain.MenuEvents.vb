' Event handlers for the main form's menus, toolbar buttons, context menus and text fields, each
' turning a click into work on the inspection list, the archive folder or the library. The library
' setting decides the path each handler takes. For a file-based library, txtLibrary holds a file
' path that is opened, backed up or shown in Explorer. For SQL Server it holds a connection string
' and every file step is skipped. Form flags such as mbInProcess, mbAbort and mbTransferDisabled,
' the wrkProcess background worker and My.Settings are shared with the rest of the form. Most
' handlers end by refreshing through StatusRefresh, UITransferButtons, TemplateSearch or FindPTDs.
Imports System.IO
Imports System.Security
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Imports ADODB

Namespace PT.LorriLia
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

''' <summary>
''' Removes the CopyLog.txt that sits beside each selected inspection, then refreshes status and
''' buttons. Each item's Name holds a file path, so the log is looked up in that file's parent
''' folder. If two selected items share a folder, the first deletes the log and the second finds
''' nothing to delete.
''' </summary>
Private Sub mnuRestoreToNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRestoreToNew.Click
	Dim objItem As System.Windows.Forms.ListViewItem
	Dim strCopyLog As String
    Dim InspectionParentPath As String

	For Each objItem In lvwInspections.SelectedItems
        InspectionParentPath = My.Computer.FileSystem.GetParentPath(objItem.Name)
        strCopyLog = My.Computer.FileSystem.CombinePath(InspectionParentPath, "CopyLog.txt")
		If FileIO.FileSystem.FileExists(strCopyLog) Then FileIO.FileSystem.DeleteFile(strCopyLog)
	Next

	' The refresh runs after the loop, so status is recomputed once against all the deleted logs
	' and not once per item.
	Call StatusRefresh(True)
	Call UITransferButtons()

    End Sub

    Private Sub mnuOpenInspectionFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenInspectionFolder.Click
        Try
            ' SelectedItems(0) throws when nothing is selected; the Catch below treats that as a
            ' no-op.
            Dim InspectionFolder = My.Computer.FileSystem.GetParentPath(lvwInspections.SelectedItems(0).Name)
            Shell("explorer.exe """ & InspectionFolder & """", AppWinStyle.NormalFocus)
        Catch exp As Exception
            ' just means there weren't any items selected
        End Try


    End Sub

    ''' <summary>
    ''' Shared handler for both transfer buttons, working as a start/cancel toggle. On the first
    ''' press mbInProcess is false, so the progress bar is sized and the worker starts. The worker's
    ''' argument is True only for the "transfer selected" button. A later press on the relabelled
    ''' "Cancel" button requests cancellation. If the flag is set but the worker is idle, the flag
    ''' is only cleared, so the next press starts a new run.
    ''' </summary>
    Private Sub CopyInspections(sender As System.Object, e As System.EventArgs) Handles cmdCopy.Click, cmdTransferSelected.Click

        If Not mbInProcess Then
            mbInProcess = True
            AHKStatus.Text = ""
            mbAbort = False

            Call NETLog.LogControlClick(sender, "")

            ' The progress maximum matches what the worker will process: 3 selected items of 10
            ' gives a maximum of 3 for the selected button and 10 for the copy button.
            If cmdTransferSelected.Equals(sender) Then
                TransferPGBSetMax(lvwInspections.SelectedItems.Count)
            Else
                Call TransferPGBSetMax(lvwInspections.Items.Count)
            End If
            wrkProcess.RunWorkerAsync(cmdTransferSelected.Equals(sender))

            ' Only the pressed button becomes "Cancel"; the other is disabled so a second run
            ' can't be started alongside this one.
            If cmdTransferSelected.Equals(sender) Then
                cmdTransferSelected.Text = "Cancel"
                cmdCopy.Enabled = False
            Else
                cmdCopy.Text = "Cancel"
                cmdTransferSelected.Enabled = False
            End If
        ElseIf wrkProcess.IsBusy Then
            wrkProcess.CancelAsync()
        Else
            mbInProcess = False
        End If

    End Sub


    ''' <summary>
    ''' Records LibraryPath in the shared Libraries.txt list under the common application data
    ''' folder. Nothing happens unless the file at gstrPTViewPath exists. The match is exact and
    ''' case-sensitive, so a path differing only in case is added again. For example, an existing
    ''' list "A","B" plus "C" is rewritten as three lines. Every failure is logged or swallowed and
    ''' never passed back to the caller.
    ''' </summary>
    Private Sub LibrariesTXTUpdate(ByVal LibraryPath As String)

        Dim busy As Boolean
        Dim strLibraryListPath As String
        Dim strLibraryList As New List(Of String)

        Try
            If File.Exists(gstrPTViewPath) Then
                strLibraryListPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PT\View" & "\Libraries.txt")
                If File.Exists(strLibraryListPath) Then
                    ' Read in the existing library list
                    strLibraryList.AddRange(File.ReadAllLines(strLibraryListPath))
                    ' If we don't already have this one, write it
                    If Not strLibraryList.Contains(LibraryPath) Then
                        strLibraryList.Add(LibraryPath)
                        ' A read-only list is made writable first. If that fails, busy is set and
                        ' the write is skipped silently, without a log entry.
                        If (File.GetAttributes(strLibraryListPath) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                            Try
                                File.SetAttributes(strLibraryListPath, FileAttributes.Normal)
                            Catch exp As Exception
                                busy = True
                            End Try
                        End If
                        If Not busy Then
                            Try
                                File.WriteAllLines(strLibraryListPath, strLibraryList.ToArray())
                            Catch exp As Exception
                                NETLog.LogFlow("Failed to update Library List at [" & strLibraryListPath & "]", NETLog.enuCommonEvent.ceNA, 0)
                            End Try
                        End If
                    End If
                Else
                    ' It doesn't exist, yet; just write it and create the file
                    Try
                        ' A new file is created holding just this one path as its only line.
                        File.WriteAllText(strLibraryListPath, LibraryPath)
                    Catch exp As Exception
                        NETLog.LogFlow("Failed to update Library List at [" & strLibraryListPath & "]", NETLog.enuCommonEvent.ceNA, 0)
                    End Try
                End If
            End If
        Catch exp As Exception
            NETLog.LogFlow("Failed to update Library List.  Error:" & vbNewLine & exp.ToString, NETLog.enuCommonEvent.ceNA, 0)
        End Try

    End Sub

''' <summary>
''' Lets the user pick the archive folder and then brings settings and the inspection list in line
''' with it. If the field is empty, the dialog starts in the library file's folder when the library
''' is file-based. The chosen path is stored in UNC form when UNCPath can convert it.
''' </summary>
Private Sub cmdArchiveDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdArchiveDir.Click

	Dim strOldPath As String
	Dim Share As UNCPath.ShareTypes

	NETLog.LogUIEvent("Click the [Set Archive Directory] button.")

	strOldPath = txtArchiveDir.Text

    With fbd
		.Description = "Select the permanent archive location for LorriLia inspection data"
		.ShowNewFolderButton = True
		If txtArchiveDir.Text.Length = 0 Then
			If My.Settings.LibraryType <> DatabaseType.SQLServerType Then
				If txtLibrary.Text.Length > 0 Then .SelectedPath = Path.GetDirectoryName(txtLibrary.Text)
			End If
		Else
            .SelectedPath = txtArchiveDir.Text
        End If
        ' On Cancel the field keeps its folder.
		If .ShowDialog() = DialogResult.OK AndAlso .SelectedPath.Length > 0 Then txtArchiveDir.Text = UNCPath.GetUNCPath(.SelectedPath, Share)

	End With

	' Only a folder that exists is drawn black and saved to settings. A missing one is drawn gray
	' and kept in the field, but it is not saved.
	If System.IO.Directory.Exists(txtArchiveDir.Text) Then
		txtArchiveDir.ForeColor = System.Drawing.Color.Black
		My.Settings.MRUArchiveDir = txtArchiveDir.Text
		My.Settings.Save()
		If cboTemplateFilter.Text = "" Then TemplateSearch(My.Settings.MRUTemplateFilter)
    Else
        txtArchiveDir.ForeColor = System.Drawing.Color.Gray
    End If
    ' A status refresh is only needed when there are listed inspections and transfer mode is on.
    If lvwInspections.Items.Count > 0 And Not mbTransferDisabled Then
        NETLog.LogFlow("Archive Directory Set to [" & txtArchiveDir.Text & "]; Status Refresh Required", NETLog.enuCommonEvent.ceNA, 0)
        StatusRefresh(False)
    Else
		NETLog.LogFlow("Archive Directory Set to [" & txtArchiveDir.Text & "]", NETLog.enuCommonEvent.ceNA, 0)
	End If

    ' The list is rebuilt only when the folder really changed: it is searched again under
    ' AutoSearch, otherwise cleared until a manual search.
    If txtArchiveDir.Text <> strOldPath Then
        If My.Settings.AutoSearch Then Call FindPTDs() Else lvwInspections.Items.Clear()
    End If

    ' An empty list, for example after clearing above, gets a template search with no filter.
    If lvwInspections.Items.Count = 0 Then Call TemplateSearch("")

End Sub

#Region "lvwInspections"
    ''' <summary>
    ''' mbSelecting is Static, so it keeps its value between calls and alternates. One event runs
    ''' UITransferButtons and sets the flag. The next event only clears it and returns. So the
    ''' buttons are updated on every other SelectedIndexChanged.
    ''' </summary>
    Private Sub lvwInspections_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwInspections.SelectedIndexChanged

        Static mbSelecting As Boolean

        If mbSelecting Then
            mbSelecting = False
            Exit Sub
        End If

        Call UITransferButtons()
        mbSelecting = True

    End Sub
#End Region

#Region "lvwStagingPaths"
    Private Sub mnuOpenStagingPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpenStagingPath.Click

        If lvwStagingPaths.SelectedItems.Count > 0 Then
            ExplorePath(lvwStagingPaths.SelectedItems(0).Text)
        End If

    End Sub

    ''' <summary>
    ''' The path is wrapped in quotes so Explorer gets a folder containing spaces as one argument.
    ''' </summary>
    Private Sub ExplorePath(ByVal PathName As String)

        Shell("explorer.exe """ & PathName & """", AppWinStyle.NormalFocus)

    End Sub
#End Region

    Private Sub mnuOpenArchiveDirectory_Click(sender As System.Object, e As System.EventArgs) Handles mnuOpenArchiveDirectory.Click

        ' The same menu item serves two fields, and its caption decides which one. Any caption
        ' containing "library", in any case, opens the library file's folder, and only for a
        ' file-based library. Any other caption opens the archive folder.
        If mnuOpenArchiveDirectory.Text.ToUpper.IndexOf("LIBRARY") >= 0 Then
            If My.Settings.LibraryType <> DatabaseType.SQLServerType Then
                ExplorePath(My.Computer.FileSystem.GetParentPath(txtLibrary.Text))
            End If
        Else
            ExplorePath(txtArchiveDir.Text)
        End If

    End Sub

    Private Sub txtArchiveDir_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtArchiveDir.KeyDown

        If eventArgs.KeyCode = System.Windows.Forms.Keys.Delete Then
            ' Delete clears the field only when the whole text is selected; partial deletes are
            ' left to the TextBox.
            If txtArchiveDir.SelectionLength = txtArchiveDir.Text.Length Then txtArchiveDir.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Shows the Options dialog, then re-reads every setting it may have changed. The form is
    ''' disposed in Finally even if the dialog throws.
    ''' </summary>
    Private Sub tsbOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbOptions.Click

        Dim frmNew As frmOptions = Nothing

        Try
            NETLog.LogControlClick(sender, "")

            frmNew = New frmOptions
            frmNew.ShowDialog(Me)
            ' TransferModeChange runs only when the saved setting differs from the form's current
            ' mode, which avoids rebuilding columns for nothing.
            If mbTransferDisabled <> My.Settings.TransferDisabled Then Call TransferModeChange(My.Settings.TransferDisabled)
            mbAddDisabled = My.Settings.TransferOnly
            tsbFindInspections.Visible = Not My.Settings.AutoSearch
            ' With AutoSearch now on and an empty list, a search starts at once, because the
            ' manual search button has just been hidden.
            If My.Settings.AutoSearch And lvwInspections.Items.Count = 0 Then FindPTDs() '<- Added 05/13/2014
            ' Update Library Path [after a connection issue]
            If My.Settings.LibraryType = DatabaseType.SQLServerType Then
                txtLibrary.Text = My.Settings.MRUServerConnectionString
            Else
                txtLibrary.Text = My.Settings.MRULibrary
            End If

        Catch exp As Exception
            MessageBox.Show("Error opening Options dialog: " & exp.Message)
        Finally
            If frmNew IsNot Nothing Then frmNew.Dispose()
            frmNew = Nothing
        End Try

    End Sub

    Private Sub mnuDevShellLib_Click(sender As System.Object, e As System.EventArgs) Handles mnuDevShellLib.Click

        NETLog.LogMenuSelection(mnuDevShellLib.Text, "Library", "")

        ShellLibrary()

    End Sub

    ''' <summary>
    ''' Opens the library in Microsoft Access. This happens only for a file-based library whose path
    ''' is non-empty and exists. Errors from starting Access are swallowed, so a missing
    ''' msaccess.exe makes this a no-op.
    ''' </summary>
    Private Sub ShellLibrary()

        Dim ss As SecureString = Nothing

        Try

            If My.Settings.LibraryType <> DatabaseType.SQLServerType Then
                If txtLibrary.Text.Length > 0 Then
                    If File.Exists(txtLibrary.Text) Then
                        ss = New SecureString
                        ss.AppendChar("P"c)
                        ss.AppendChar("A"c)
                        ss.AppendChar("S"c)
                        ss.AppendChar("S"c)
                        ss.AppendChar("W"c)
                        ss.AppendChar("D"c)
                        ' The path is quoted so Access receives it as a single argument even with
                        ' spaces.
                        Process.Start("msaccess.exe", """" & txtLibrary.Text & """")
                    End If
                End If
            End If

        Catch exp As Exception

        End Try

    End Sub

    Private Sub mnuLibraryStatusCheck_Click(sender As System.Object, e As System.EventArgs) Handles mnuLibraryStatusCheck.Click

        ' The flag and its saved setting are flipped together, so the choice survives a restart.
        ' Status is then refreshed under the new mode.
        mbLibraryStatusCheck = Not mbLibraryStatusCheck
        My.Settings.LibraryStatusCheck = mbLibraryStatusCheck
        If mbLibraryStatusCheck Then
            NETLog.LogMenuSelection("Library Status Check (Enable)", "Library", "")
        Else
            NETLog.LogMenuSelection("Library Status Check (Disable)", "Library", "")
        End If

        StatusRefresh(False)

    End Sub

    ''' <summary>
    ''' mbTransferDisabled is assigned first because the refresh, column and template steps that
    ''' follow work from the new mode. The buttons are updated last, once the list reflects the
    ''' mode.
    ''' </summary>
    Private Sub TransferModeChange(ByVal TransferDisabled As Boolean)

        mbTransferDisabled = TransferDisabled

        UIRefresh()
        CreateStatusColumns()
        TemplateSearch(My.Settings.MRUTemplateFilter)
        If mbTransferDisabled Then NETLog.LogFlow("Transfer Mode Disabled; Status Refresh Required", NETLog.enuCommonEvent.ceNA, 0) Else NETLog.LogFlow("Transfer Mode Enabled", NETLog.enuCommonEvent.ceNA, 0)
        UITransferButtons()

    End Sub

    Private Sub cboTemplateFilter_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboTemplateFilter.SelectedIndexChanged

        ' The comparison ignores case, so a filter that changes only in case is not saved.
        If cboTemplateFilter.Text.ToUpper <> My.Settings.MRUTemplateFilter.ToUpper Then
            My.Settings.MRUTemplateFilter = cboTemplateFilter.Text
        End If
        If My.Settings.AutoSearch Then
            Call FindPTDs()
        Else
            lvwInspections.Items.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Prepares the developer menu each time it opens. The bullet image stands in for a check mark
    ''' on the status-check item. Merge needs LibraryMergeEnabled plus a non-empty connection string
    ''' or an existing library file. Structure update is offered only for file libraries.
    ''' </summary>
    Private Sub tsddDev_DropDownOpening(sender As System.Object, e As System.EventArgs) Handles tsddDev.DropDownOpening

        mnuLibraryStatusCheck.ImageScaling = ToolStripItemImageScaling.None
        If mbLibraryStatusCheck Then
            mnuLibraryStatusCheck.Image = imlInspections.Images.Item("Bullet.png")
        Else
            mnuLibraryStatusCheck.Image = Nothing
        End If

        If My.Settings.LibraryType = DatabaseType.SQLServerType Then
            mnuLibraryMerge.Enabled = My.Settings.LibraryMergeEnabled And Not String.IsNullOrEmpty(txtLibrary.Text)
            mnuLibraryUpdateStructure.Enabled = False
        Else
            mnuLibraryMerge.Enabled = My.Settings.LibraryMergeEnabled And File.Exists(txtLibrary.Text)
            mnuLibraryUpdateStructure.Enabled = My.Settings.LibraryMergeEnabled And File.Exists(txtLibrary.Text)
        End If

    End Sub

    Private Sub pnlStatus_DoubleClick(sender As System.Object, e As System.EventArgs) Handles pnlStatus.DoubleClick

        NETLog.ShellCustomLog()

    End Sub

    ''' <summary>
    ''' For a file library whose folder exists, copies that folder path to the clipboard and opens
    ''' it in Explorer.
    ''' </summary>
    Private Sub lblLibrary_DoubleClick(sender As System.Object, e As System.EventArgs) Handles lblLibrary.DoubleClick

        If My.Settings.LibraryType <> DatabaseType.SQLServerType Then
            If txtLibrary.Text.Length > 0 AndAlso Directory.Exists(My.Computer.FileSystem.GetFileInfo(txtLibrary.Text).DirectoryName) Then
                Dim c As New ProcessStartInfo
                c.FileName = "Explorer.exe"
                c.Arguments = """" & My.Computer.FileSystem.GetFileInfo(txtLibrary.Text).DirectoryName & """"
                Clipboard.SetText(My.Computer.FileSystem.GetFileInfo(txtLibrary.Text).DirectoryName)
                Process.Start(c)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Open Staging Path needs a selected row, since its handler reads the first selected item.
    ''' </summary>
    Private Sub cmnuStagingPaths_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmnuStagingPaths.Opening

        mnuOpenStagingPath.Enabled = lvwStagingPaths.SelectedItems.Count > 0

    End Sub

    Private Sub cmnuInspections_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmnuInspections.Opening

        Call ContextMenuPrepare()

    End Sub

    Private Sub lblArchiveDir_DoubleClick(sender As System.Object, e As System.EventArgs) Handles lblArchiveDir.DoubleClick

        If Directory.Exists(txtArchiveDir.Text) Then
            Dim c As New ProcessStartInfo

            c.FileName = "Explorer.exe"
            c.Arguments = """" & txtArchiveDir.Text & """"

            Process.Start(c)

        End If

    End Sub

#Region " Added Library Merge Functionality in Verion 4.0.0.8 "

    ''' <summary>
    ''' Merges another .ptl library into the current one through AddToLibraryADO. The dialog starts
    ''' in the last merge folder, or else beside the current library file. Errors while choosing
    ''' that folder are ignored, so a bad path only leaves the default.
    ''' </summary>
    Private Sub mnuLibraryMerge_Click(sender As System.Object, e As System.EventArgs) Handles mnuLibraryMerge.Click

        Dim strBackupPath As String
        Dim strSource As String

        NETLog.LogMenuSelection(mnuLibraryMerge.Text, "Library", "")

        With ofd
            .Title = "Select the LorriLia Library you would like to merge with [" & General.gstrLibraryName & "]"
            .Filter = "LorriLia Library (*.ptl)|*.ptl"
            Try
                If My.Settings.MRUMergeDir = "" Then
                    If My.Settings.LibraryType <> DatabaseType.SQLServerType Then
                        .InitialDirectory = Path.GetDirectoryName(txtLibrary.Text)
                    End If
                Else
                    .InitialDirectory = My.Settings.MRUMergeDir
                End If
            Catch exp As Exception
            End Try

            ' The file name is cleared so an earlier choice isn't preselected, and CheckFileExists
            ' keeps the dialog from returning a path that doesn't exist.
            .FileName = ""
            .CheckFileExists = True

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                pgbMerge.Visible = True
                pgbMerge.Value = 0

                strSource = .FileName
                ' The merge folder is saved before the self-merge check, so even a rejected choice
                ' updates the next starting folder.
                My.Settings.MRUMergeDir = Path.GetDirectoryName(strSource)
                My.Settings.Save()

                ' Full paths are compared so that relative or differently written forms of the
                ' same file still count as a self-merge.
                If My.Settings.LibraryType <> DatabaseType.SQLServerType AndAlso Path.GetFullPath(strSource) = Path.GetFullPath(txtLibrary.Text) Then
                    MessageBox.Show("A Library cannot be merged with itself; please choose an alternate inspection source.", "Merge Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else

                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    ' DoEvents lets the wait cursor and progress bar paint before the long merge
                    ' blocks the UI thread.
                    Application.DoEvents()
                    pnlStatus.Text = "Merging Libraries…"

                    mbDBQuickCompare = True

                    ' File libraries are backed up first. The backup name is the library path plus
                    ' ".backup" and a month-day-year hour-minute-second stamp.
                    If My.Settings.LibraryType <> DatabaseType.SQLServerType Then
                        ' File.Copy does not overwrite: an existing name throws here, before any
                        ' merge.
                        strBackupPath = txtLibrary.Text & ".backup" & Now.ToString("MM-dd-yyyy HH mm ss")
                        NETLog.LogCustom("Backup library to " & strBackupPath, 0)
                        File.Copy(txtLibrary.Text, strBackupPath)
                    End If
                    NETLog.LogCustom("Merging [" & strSource & "]", 0)
                    NETLog.LogCustom("   into [" & txtLibrary.Text & "]" & vbNewLine, 0)

                    mbStructureOnly = False

                    AddToLibraryADO(strSource, txtLibrary.Text, My.Settings.LibraryType)

                    Try
                        ' The library connection is closed and released after the merge; errors
                        ' here, such as a connection that is already Nothing, are ignored.
                        gconLibraryADO.Close()
                        gconLibraryADO = Nothing
                    Catch exp As Exception
                    End Try

                    pnlStatus.Text = "Data Merge Log"
                    pnlStatus.Image = imlInspections.Images("Log")

                    System.Windows.Forms.Cursor.Current = Cursors.Default

                End If

            End If

        End With

        ' Hidden on every path that reaches here, including a cancelled dialog and a rejected
        ' self-merge.
        pgbMerge.Visible = False

    End Sub
#End Region

    Private Sub pgbStatus_Click(sender As System.Object, e As System.EventArgs) Handles pgbStatus.Click

        MessageBox.Show("pgbStatus")

    End Sub

    Private Sub pgbTransfer_Click(sender As System.Object, e As System.EventArgs) Handles pgbTransfer.Click

        MessageBox.Show("pbgPTDSearch: " & pgbTransfer.Value)

    End Sub

    Private Sub pnlAbort_Click(sender As System.Object, e As System.EventArgs) Handles pnlAbort.Click

        ' Sets the abort flag that long-running work on the form polls. DoEvents repaints
        ' "Aborting…" at once, even while the UI thread is busy.
        mbAbort = True
        pnlStatus.Text = "Aborting…"
        Application.DoEvents()

    End Sub

    Private Sub SplitContainer1_Resize(sender As System.Object, e As System.EventArgs) Handles SplitContainer1.Resize

        If mbolLoaded Then
            Try
                ' A width of -1 makes the ListView fit the column to its longest item.
                ' Columns("Path") returns Nothing when no such column exists yet, hence the
                ' NullReferenceException catch.
                lvwStagingPaths.Columns("Path").Width = -1
            Catch exp As System.NullReferenceException
                ' Column not yet initialized
            End Try
        End If

    End Sub

    Private Sub mnuLibraryAddField_Click(sender As System.Object, e As System.EventArgs) Handles mnuLibraryAddField.Click

        ' The library is reopened in Access only when the field dialog returns OK.
        If frmAddField.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ShellLibrary()
        End If

    End Sub

    Private Sub mnuDebugSetTemplateFilter_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugSetTemplateFilter.Click

        Me.cboTemplateFilter.Text = "PT Basic"

    End Sub

    Private Sub mnuDebugShowHardwareID_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugShowHardwareID.Click

        Dim ID As String
        ID = ElraVik.FingerPrint.Value()

        MessageBox.Show("Machine ID: " & ID, "Machine Fingerprint", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub mnuDebugShowAppPath_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugShowAppPath.Click

        MessageBox.Show(My.Application.Info.DirectoryPath)

    End Sub

    Private Sub mnuDebugPGBToggle_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugPGBToggle.Click

        pgbStatus.Visible = Not pgbStatus.Visible


    End Sub

    Private Sub mnuDebugPGBTransferToggle_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugPGBTransferToggle.Click

        pgbTransfer.Visible = Not pgbTransfer.Visible

    End Sub

    Private Sub mnuDebugSetArchive_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugSetArchive.Click

        ' Points the archive field at the library file's folder, and only for file-based
        ' libraries.
        If My.Settings.LibraryType <> DatabaseType.SQLServerType Then txtArchiveDir.Text = Path.GetDirectoryName(txtLibrary.Text)

    End Sub

    Private Sub mnuClearArchiveField_Click(sender As System.Object, e As System.EventArgs) Handles mnuClearArchiveField.Click

        txtArchiveDir.Text = ""

    End Sub

    Private Sub mnuClearLibraryField_Click(sender As System.Object, e As System.EventArgs) Handles mnuClearLibraryField.Click

        txtLibrary.Text = ""
        ' NoLibrary is saved as True so the rest of the program treats the library as deliberately
        ' unset, not just empty.
        My.Settings.NoLibrary = True

    End Sub

    Private Sub mnuOpenLibraryDir_Click(sender As System.Object, e As System.EventArgs) Handles mnuOpenLibraryDir.Click

        Try
            If My.Settings.LibraryType <> DatabaseType.SQLServerType Then
                ' GetDirectoryName can throw on a malformed path; the empty Catch makes that a
                ' no-op.
                ExplorePath(Path.GetDirectoryName(txtLibrary.Text))
            End If
        Catch exp As Exception
        End Try

    End Sub

    Private Sub cmnuLibraryField_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmnuLibraryField.Opening

        ' Text shorter than four characters is treated as too short to be a usable file path.
        If txtLibrary.Text.Length < 4 Then
            mnuOpenLibraryDir.Enabled = False
        Else
            If My.Settings.LibraryType = DatabaseType.SQLServerType Then
                mnuOpenLibraryDir.Enabled = False
            Else
                mnuOpenLibraryDir.Enabled = Directory.Exists(Path.GetDirectoryName(txtLibrary.Text))
            End If
        End If
        mnuClearLibraryField.Enabled = txtLibrary.Text.Length > 0

    End Sub

    ''' <summary>
    ''' Open needs an existing folder and Clear needs some text, so neither item is offered when it
    ''' would do nothing.
    ''' </summary>
    Private Sub cmnuArchiveDir_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmnuArchiveDir.Opening

        mnuOpenArchiveDirectory.Enabled = Directory.Exists(txtArchiveDir.Text)
        mnuClearArchiveField.Enabled = txtArchiveDir.Text.Length > 0

    End Sub

    Private Sub mnuRefresh_Click(sender As System.Object, e As System.EventArgs) Handles mnuRefresh.Click

        Dim objItem As ListViewItem

        ' Each selected row is refreshed on its own, leaving unselected rows as they are.
        For Each objItem In lvwInspections.SelectedItems
            Call ItemStatusRefresh(objItem)
        Next

    End Sub

    Private Sub tsbFindInspections_Click(sender As System.Object, e As System.EventArgs) Handles tsbFindInspections.Click

        Call NETLog.LogControlClick(sender, "")

        ' Templates are searched before FindPTDs runs, so the search uses the current filter list.
        TemplateSearch(My.Settings.MRUTemplateFilter)
        FindPTDs()

    End Sub

    Private Sub mnuDebugVersionToggle_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugVersionToggle.Click

        ' The title is toggled by checking whether it already shows the version string.
        If Me.Text.Contains(mstrDisplayVersion) Then
            Me.Text = "LorriLia Library Agent"
        Else
            Me.Text = "LorriLia Library Agent v" & mstrDisplayVersion
        End If

    End Sub

    Private Sub mnuDebugUnloadTools_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugUnloadTools.Click

        tsbDebug.Visible = False
        AHKStatus.Visible = False

    End Sub

    Private Sub mnuDebugSize800_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugSize800.Click

        Me.Width = 800
        Me.Height = 600

    End Sub

    Private Sub mnuDebugSize1024_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugSize1024.Click

        Me.Height = 768
        Me.Width = 1024

    End Sub

    Private Sub mnuDebugSize720_Click(sender As System.Object, e As System.EventArgs) Handles mnuDebugSize720.Click

        Me.Width = 720
        Me.Height = 480

    End Sub

    Private Sub AHKStatus_Click(sender As System.Object, e As System.EventArgs) Handles AHKStatus.Click

        AHKStatus.Hide()

    End Sub


    Private Sub mnuHelpAbout_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpAbout.Click

        ' AboutMode is set before the dialog opens so it shows in about mode.
        DraneDex.AboutMode = True
        Try
        Catch exp As System.Exception
            ' Do Nothing
        End Try
        DraneDex.ShowDialog()

    End Sub

    Private Sub mnuHelpSettings_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpSettings.Click

        Dim config As System.Configuration.Configuration
        Dim startInfo As System.Diagnostics.ProcessStartInfo
        Dim filePath As String
        Dim monoProvider As Type

        NETLog.LogMenuSelection(mnuHelpSettings.Text, "Help", "")

        ' PerUserRoamingAndLocal returns the user.config that holds the saved My.Settings values.
        config = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)
        filePath = config.FilePath
        ' Under Mono that path is a placeholder; its settings provider names the file it keeps.
        monoProvider = GetType(System.Configuration.SettingsProvider).Assembly.GetType("System.Configuration.CustomizableFileSettingsProvider")
        ' On .NET Framework the type lookup returns Nothing and the path from OpenExeConfiguration
        ' is kept.
        If monoProvider IsNot Nothing Then filePath = CStr(monoProvider.GetProperty("UserLocalFullPath", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing, Nothing))

        ' Until settings have been saved at least once the file may not exist, and then nothing
        ' opens.
        If File.Exists(filePath) Then

            startInfo = New System.Diagnostics.ProcessStartInfo

            startInfo.Arguments = filePath
            startInfo.FileName = "notepad.exe"
            System.Diagnostics.Process.Start(startInfo)

        End If

    End Sub

    Private Sub mnuHelpShellLogFlow_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpShellLogFlow.Click

        NETLog.LogMenuSelection(mnuHelpShellLogFlow.Text, "Help", "")
        NETLog.ShellLogFiles(NETLog.enuLogType.ltFlow)

    End Sub
    Private Sub mnuHelpShellLogCustom_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpShellLogCustom.Click

        NETLog.LogMenuSelection(mnuHelpShellLogCustom.Text, "Help", "")
        NETLog.ShellCustomLog()

    End Sub
    Private Sub mnuHelpShellLogUI_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpShellLogUI.Click

        NETLog.LogMenuSelection(mnuHelpShellLogUI.Text, "Help", "")
        NETLog.ShellLogFiles(NETLog.enuLogType.ltUI)

    End Sub
    Private Sub mnuTextCopy_Click(sender As System.Object, e As System.EventArgs) Handles mnuTextCopy.Click

        Clipboard.SetText(txtArchiveDir.Text)

    End Sub
    Private Sub mnuTextPaste_Click(sender As System.Object, e As System.EventArgs) Handles mnuTextPaste.Click

        ' Only the text changes here; unlike the browse button, a paste is not validated, colored
        ' or saved to settings.
        txtArchiveDir.Text = Clipboard.GetText


    End Sub

End Class
End Namespace
