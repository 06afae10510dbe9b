' Maintains the library file from the main form: it updates the library's structure from another
' library file, restores an earlier backup, and runs the inspection transfer list on a background
' worker. Both the structure update and the undo close the shared ADO connection before they
' overwrite the library file. Both also keep a timestamped ".backup" copy of the current library
' before replacing it. The worker runs ProcessList and returns either its argument with a success
' flag or the exception. The completion handler reads that result to report errors and to decide
' whether to launch the external viewer.
Imports ADODB
Imports System.IO
Imports PT.PTProgramSecurity
Imports System.ComponentModel
Imports PT.Classes
Imports System.Data.SqlClient
Imports System.Management.ManagementObjectSearcher
Imports System.Reflection

Namespace PT.LorriLia
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works on copies. The chosen file is duplicated under a timestamped backup name, and
    ''' AddToLibraryADO moves the current library's data into that copy. The current library is
    ''' backed up and replaced by the copy only when no template incompatibility is flagged; the
    ''' chosen file itself is never overwritten.
    ''' </summary>
    Private Sub mnuLibraryUpdateStructure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLibraryUpdateStructure.Click
        Dim sourceLibrary As String = "'"
        Dim destinationLibrary As String
        Dim libraryBackupPath As String
        destinationLibrary = Chr(34)
        libraryBackupPath = ""
        NETLog.LogMenuSelection(mnuLibraryMerge.Text, "Library", "")
        ' The update works by copying files, so SQL Server sources stop here before any dialog
        ' opens.
        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            MessageBox.Show("Updating structure is not possible with an SQL data source.", "Not Available", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        With ofd
            .Title = "Choose the LorriLia file implementing the updated structure to use with [" & gstrLibraryName & "]"
            .Filter = "LorriLia DB Files (*.pt?)|*.pt?"
            ' If the saved folder or the text box path is unusable, the dialog silently keeps its
            ' default initial folder.
            Try
                If My.Settings.MRUMergeDir = "" Then
                    .InitialDirectory = Path.GetDirectoryName(txtLibrary.Text)
                Else
                    .InitialDirectory = My.Settings.MRUMergeDir
                End If
            Catch ex As Exception
            End Try
            .FileName = ""
            .CheckFileExists = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                pgbMerge.Visible = True
                pgbMerge.Value = 0
                sourceLibrary = .FileName
                ' Saved so that the next merge or update dialog opens in the same folder.
                My.Settings.MRUMergeDir = Path.GetDirectoryName(sourceLibrary)
                My.Settings.Save()
                ' Full paths are compared so that relative and absolute forms of the same file are
                ' both caught.
                If Path.GetFullPath(sourceLibrary) = Path.GetFullPath(txtLibrary.Text) Then
                    MessageBox.Show("A Library cannot be updated with itself; please choose an alternate inspection source.", "Update Structure Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    Cursor.Current = Cursors.WaitCursor
                    Application.DoEvents()
                    pnlStatus.Text = "Updating Library…"
                    'All of the setup for updating structure is here
                    mbDBQuickCompare = True
                    gstrLibraryName = Path.GetFileNameWithoutExtension(sourceLibrary)
                    ' Appends ".backup" plus month-day-year and a 24-hour time separated by
                    ' spaces, so names are unique per second; a second run within the same second
                    ' overwrites, because File.Copy is told to overwrite.
                    destinationLibrary = sourceLibrary & ".backup" & Now.ToString("MM-dd-yyyy HH mm ss")
                    NETLog.LogCustom("Backup new structure to " & destinationLibrary, 0)
                    File.Copy(sourceLibrary, destinationLibrary, True)
                    ' Closes the shared connection so the library file is not held open during the
                    ' transfer; the error raised when no connection exists is ignored.
                    Try
                        gconLibraryADO.Close()
                        gconLibraryADO = Nothing
                    Catch ex As Exception
                    End Try
                    NETLog.LogCustom("Transferring [" & txtLibrary.Text & "]", 0)
                    NETLog.LogCustom("   into [" & gstrLibraryName & "]" & vbNewLine, 0)
                    mbStructureOnly = True
                    ' The current library is the source and the copy of the chosen file is the
                    ' target, so the updated structure receives the existing data.
                    AddToLibraryADO(txtLibrary.Text, destinationLibrary, My.Settings.LibraryType)
                    'Finished updating structure
                    Try
                        gconLibraryADO.Close()
                        gconLibraryADO = Nothing
                    Catch ex As Exception
                    End Try
                    ' Read after the transfer. When it is set, the current library is left
                    ' untouched and the filled copy remains only as the backup file.
                    If Not mbIncompatibleTemplates Then
                        ' The timestamp is taken again here, so it can differ by a few seconds
                        ' from the one in destinationLibrary.
                        libraryBackupPath = txtLibrary.Text & ".backup" & Now.ToString("MM-dd-yyyy HH mm ss")
                        NETLog.LogCustom("Backup library to " & libraryBackupPath, 0)
                        File.Copy(txtLibrary.Text, libraryBackupPath, True)
                        NETLog.LogCustom("Copy new updated structure data to " & txtLibrary.Text, 0)
                        File.Copy(destinationLibrary, txtLibrary.Text, True)
                    Else
                        NETLog.LogCustom("Incompatible structures found. Update to " & txtLibrary.Text & " was aborted.", 0)
                    End If
                    pnlStatus.Text = "Data Update Log"
                    pnlStatus.Image = imlInspections.Images("Log")
                    Cursor.Current = Cursors.Default
                End If
            End If
        End With
        ' Reached on every path out of the With block, including a cancelled dialog.
        pgbMerge.Visible = False
    End Sub

    ''' <summary>
    ''' Starts a fresh "Structure Comparison.log" and transfers sourceLibrary into a ".tmp" copy of
    ''' newStructurePath with quick compare off, so the structure file itself stays unchanged. A
    ''' failed copy is ignored and the transfer still runs.
    ''' </summary>
    Private Sub TestCram(ByVal sourceLibrary As String, ByVal newStructurePath As String)
        NETLog.CloseLogs()
        NETLog.CreateCustomLogFile("Structure Comparison.log", True)
        Dim tmp As String = newStructurePath & ".tmp"
        Try
            File.Copy(newStructurePath, tmp, True)
        Catch ex As Exception
        End Try
        SourceConnectionOpenADO(sourceLibrary)
        mbDBQuickCompare = False
        AddToLibraryADO(sourceLibrary, tmp, My.Settings.LibraryType)
    End Sub

    ''' <summary>
    ''' Restores a backup chosen in the UndoLibrary dialog. The current library is itself backed up
    ''' first, so the restore can also be undone.
    ''' </summary>
    Private Sub mnuLibraryUndoLibraryChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLibraryUndoLibraryChange.Click
        Dim undoLibraryForm As UndoLibrary
        Dim backupLibraryFilepath As String = ""

        undoLibraryForm = Nothing
        Try
            If String.IsNullOrEmpty(txtLibrary.Text) Then
                MessageBox.Show("Please select a library in order to undo changes.", "Select Library", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            undoLibraryForm = New UndoLibrary
            With undoLibraryForm
                .FullPathToLibrary = txtLibrary.Text
                ' Only a Yes result restores; any other result leaves every file untouched.
                If .ShowDialog(Me) = Windows.Forms.DialogResult.Yes Then
                    Try
                        gconLibraryADO.Close()
                        gconLibraryADO = Nothing
                    Catch ex As Exception
                    End Try
                    ' Checked after the connection is closed, so on a missing backup the
                    ' connection stays closed.
                    If Not File.Exists(.SelectedBackupPath) Then
                        MessageBox.Show("Selected backup file does not exist:" & vbNewLine & .SelectedBackupPath, "Backup Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    backupLibraryFilepath = txtLibrary.Text & ".backup" & Now.ToString("MM-dd-yyyy HH mm ss")
                    NETLog.LogCustom("Backup current library to " & backupLibraryFilepath, 0)
                    File.Copy(txtLibrary.Text, backupLibraryFilepath, True)
                    NETLog.LogCustom("Restoring backup from " & .SelectedBackupPath, 0)
                    File.Copy(.SelectedBackupPath, txtLibrary.Text, True)
                End If
            End With
        Catch ex As Exception
            ' Any failure lands here, including a locked file during a copy; a failure in the
            ' second copy leaves the new backup file in place.
            MessageBox.Show("Error in " & MethodBase.GetCurrentMethod.Name & vbNewLine & _
                            ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Disposed in Finally so the dialog is released on the early Exit Sub and on errors
            ' alike.
            If undoLibraryForm IsNot Nothing Then
                undoLibraryForm.Dispose()
            End If
            undoLibraryForm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' On success the result is a two-element array of the Boolean argument and True; on failure it
    ''' is the exception. RunWorkerCompleted tells the two apart by type, and e.Error stays Nothing
    ''' because the exception is caught here.
    ''' </summary>
    Private Sub wrkProcess_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles wrkProcess.DoWork
        Try
            ProcessList(CBool(e.Argument))
            e.Result = {e.Argument, True}   'Pass data to finished process
        Catch ex As Exception
            e.Result = ex
        End Try
    End Sub

    ''' <summary>
    ''' Only negative percentages are handled, and they carry status text in UserState; non-negative
    ''' reports change nothing.
    ''' </summary>
    Private Sub wrkProcess_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles wrkProcess.ProgressChanged
        If e.ProgressPercentage < 0 Then
            pnlStatus.Text = e.UserState.ToString
            Exit Sub
        End If
    End Sub

    Private Sub wrkProcess_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles wrkProcess.RunWorkerCompleted
        Dim blnMerge As Boolean
        Dim ex As Exception
        Dim strOptions As String

        Try
            pgbTransfer.Value = 0
            pgbTransfer.Visible = False
            With pnlStatus
                .Text = "View Log"
                .Image = imlInspections.Images("Log")
            End With
            pnlInspCount.Text = mlngInpectionsAdded & " inspections added"
            ' An exception from DoWork is shown with its stack trace, and the remaining cleanup
            ' still runs.
            If TypeOf e.Result Is Exception Then
                ex = CType(e.Result, Exception)
                MessageBox.Show(ex.Message & vbNewLine & "Stack: " & ex.StackTrace, "Error", MessageBoxButtons.OK)
            End If
            mbInProcess = False
            AHKStatus.Text = "AHKStatus: Inspection Transfer Complete"
            If My.Settings.LibraryType <> Globals.DatabaseType.SQLServerType Then
                LibrariesTXTUpdate(gstrLibraryDBPath)
            End If
            blnMerge = False
            ' blnMerge is the negation of the worker's Boolean argument. For example, a result of
            ' {False, True} gives True, which allows the viewer launch; an exception result leaves
            ' blnMerge False.
            If TypeOf e.Result Is Object() Then
                If DirectCast(e.Result, Object()).Length > 0 Then
                    If TypeOf DirectCast(e.Result, Object())(0) Is Boolean Then
                        blnMerge = Not CBool(DirectCast(e.Result, Object())(0))
                    End If
                End If
            End If
            ' The viewer is launched only when the setting is on and the viewer file exists; a
            ' missing viewer is skipped silently.
            If My.Settings.AutoLaunchView And blnMerge Then
                ' Builds " <path> /A", e.g. " C:\Lib\a.ptd /A".
                strOptions = " " & gstrLibraryDBPath & " /A"
                If File.Exists(gstrPTViewPath) Then
                    Shell(gstrPTViewPath & strOptions, AppWinStyle.NormalFocus)
                End If
                'Load External Viewer
            End If
        Catch ex1 As Exception
            MessageBox.Show("Error in " & MethodBase.GetCurrentMethod.Name & vbNewLine & _
                            ex1.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Repeated in Finally so the in-process flag and the buttons are reset even if the
            ' error display above throws.
            mbInProcess = False
            AHKStatus.Text = "AHKStatus: Inspection Transfer Complete"
            UITransferButtons()
        End Try
    End Sub

    ''' <summary>
    ''' These delegate signatures cover adding a list item, setting a progress maximum and
    ''' incrementing the status; none of them is invoked in this file.
    ''' </summary>
    Public Delegate Sub PTDListItemAddDelegate(ByVal InspectionName As String, ByVal InspectionPath As String, ByVal Template As String)
    Public Delegate Sub ProgressBarSetMaxDelegate(ByVal MaxValue As Long)
    Public Delegate Sub StatusBarIncrementDelegate()

End Class
End Namespace
