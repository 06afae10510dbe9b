' Supports the main form: it compares the field lists of two ADODB record sources, saves window
' and folder settings when the form closes, shades alternate list view rows and reads registry
' subkeys. DBStructureDifferent reads mbStructureOnly to choose between structure-update wording
' and inspection-transfer wording, and it always clears mbDBQuickCompare before returning. On
' close, the form saves mbLibraryStatusCheck and the archive folder text to My.Settings, then
' calls PathFileSync.
#Region " Imports "
Imports OleDb
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.IO.File
Imports System.IO.Path
#End Region

Namespace PT.LorriLia
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents cboTemplateFilter As Global.PT.BRAREZA.PTComboBox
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
    Friend WithEvents wrkProcess As System.ComponentModel.BackgroundWorker

#Region " Variables "

    ''' <summary>
    ''' Saved to My.Settings.LibraryStatusCheck when the form closes.
    ''' </summary>
    Private mbLibraryStatusCheck As Boolean
    ''' <summary>
    ''' Reset to False by DBStructureDifferent on every call, whatever the result.
    ''' </summary>
    Private mbDBQuickCompare As Boolean
    ''' <summary>
    ''' Chooses the message wording in DBStructureDifferent: True means structure-update text, False
    ''' means inspection-transfer text.
    ''' </summary>
    Private mbStructureOnly As Boolean

    ''' <summary>
    ''' Returns Yes without asking when every source field name appears in the destination or is in
    ''' the exempt list below. Otherwise it shows a Yes/No dialog and returns the user's answer. The
    ''' name match uses List(Of String).Contains, so it is exact and case-sensitive.
    ''' </summary>
    Private Function DBStructureDifferent _
    (ByVal SourceFields As ADODB.Fields, ByVal DestFields As ADODB.Fields) _
    As DialogResult

        Dim NoMatchCount As Integer
        Dim NoMatch As Boolean
        Dim DestFieldNames As New List(Of String)
        Dim Fld As ADODB.Field
        Dim strNoMatchFields As String = ""
        Dim str As String = ""

        ' If reading DestFields throws, the error is shown and comparison goes on with the names
        ' gathered so far, so more source fields may be reported missing.
        Try

            For Each Fld In DestFields
                DestFieldNames.Add(Fld.Name)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

        For Each Fld In SourceFields

            If Not DestFieldNames.Contains(Fld.Name) Then

                Select Case Fld.Name
                    ' These grade, rating, quick and index columns are not counted when the
                    ' destination lacks them, so they never trigger the prompt.
                    Case "Structural_Grade_1", "Structural_Grade_2", "Structural_Grade_3", _
                        "Structural_Grade_4", "Structural_Grade_5", "Structural_Rating", _
                        "Structural_Quick", "Structural_Index", _
                        "O&M_Grade_1", "O&M_Grade_2", "O&M_Grade_3", _
                        "O&M_Grade_4", "O&M_Grade_5", "O&M_Rating", _
                        "O&M_Quick", "O&M_Index", _
                        "Overall_Grade_1", "Overall_Grade_2", "Overall_Grade_3", _
                        "Overall_Grade_4", "Overall_Grade_5", "Overall_Rating", _
                        "Overall_Quick", "Overall_Index"

                    Case Else
                        ' Each missing name is wrapped as " [Name] ", so two misses give " [A]
                        ' [B] ", which already has spaces on both sides for the sentence text.
                        strNoMatchFields = strNoMatchFields & " [" & Fld.Name & "] "
                        NoMatchCount += 1
                End Select
            End If

            If NoMatchCount > 3 Then
                NoMatch = True
            End If

        Next

        ' Worked example: one missing field Depth in transfer mode gives "The field [Depth] does
        ' not exist in the LorriLia Library ..." followed by the question to continue.
        If mbStructureOnly Then
            If NoMatchCount = 1 Then
                str = "The field" & strNoMatchFields & "does not exist in the structure " & General.gstrLibraryName & "."
                str &= "Data in this field will not be available after the structure update."
            ElseIf NoMatchCount > 1 Then
                str = "The following fields do not exist in the structure " & General.gstrLibraryName & ": " & vbNewLine & vbNewLine
                str &= strNoMatchFields & vbNewLine & vbNewLine
                str &= "Data in these fields will not be available after the structure update."
            End If
            ' The question is appended even when nothing is missing, but the text is only shown
            ' when NoMatchCount is above zero.
            str &= vbNewLine & vbNewLine & "Would you like to proceed with integration of the new structure?"

        Else
            If NoMatchCount = 1 Then
                str = "The field" & strNoMatchFields & "does not exist in the LorriLia Library " & General.gstrLibraryName & ". "
                str &= "Data in this field will be not be included in the transfer."
            ElseIf NoMatchCount > 1 Then
                str = "The following fields do not exist in the LorriLia Library " & General.gstrLibraryName & ": " & vbNewLine & vbNewLine
                str &= strNoMatchFields & vbNewLine & vbNewLine
                str &= "Data in these fields will not be included in the transfer."
            End If
            str &= vbNewLine & vbNewLine & "Would you like to continue adding inspections to the Library?"
        End If

        mbDBQuickCompare = False
        If NoMatchCount > 0 Then
            Return (MessageBox.Show(str, "Data Structure Conflict", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question))
        End If

        Return DialogResult.Yes

    End Function

    <DebuggerStepThrough()> _
    Private Sub LVWAlternateColors(ByRef lvw As ListView)
        Dim colorGrayAlternate = System.Drawing.Color.AliceBlue
        Dim lngCount As Long

        'list Inspectors should have more than 2 items 
        If lvw.Items.Count > 2 Then
            For Each itm As ListViewItem In lvw.Items

                lngCount += 1
                ' lngCount is incremented before the test, so the first item has count 1 and is
                ' shaded.
                If lngCount Mod 2 = 1 Then
                    ' Subitems are colored as well as the item, so the band covers every column.
                    For Each sub_itm As ListViewItem.ListViewSubItem In itm.SubItems
                        sub_itm.BackColor = colorGrayAlternate
                    Next
                    itm.BackColor = colorGrayAlternate
                End If
            Next
        End If

    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Errors are reported with their stack trace, and the form still closes because e.Cancel is
    ''' never set.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try

            ' Size and location are saved only in the Normal state, so maximized or minimized
            ' bounds never replace the restored size.
            If WindowState = FormWindowState.Normal Then
                My.Settings.Size = Size
                My.Settings.Location = Location
            End If

            My.Settings.LibraryStatusCheck = mbLibraryStatusCheck
            My.Settings.MRUArchiveDir = txtArchiveDir.Text
            ' Settings are saved before PathFileSync, so an exception there does not lose them.
            My.Settings.Save()

            PathFileSync()

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbNewLine & "Stack: " & ex.StackTrace, "Error", MessageBoxButtons.OK)
        End Try

    End Sub

#End Region

#Region " Form Activation "

#End Region

    ''' <summary>
    ''' Opens the HKLM key read-only and does nothing if the key is absent.
    ''' </summary>
    Private Sub FindTemplates()
        Dim strBase As String = ""
        Dim folderName As String
        Dim lngFind As Long
        Dim FoundPath As String

        Dim path2Key As Microsoft.Win32.RegistryKey
        path2Key = _
            My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Mirelia Technologies\LorriLia Scan\Prefs")

        If path2Key IsNot Nothing Then
            Dim subKeyNames() As String
            subKeyNames = path2Key.GetSubKeyNames

            ' With no subkeys, GetUpperBound returns -1 and the loop body never runs. CInt is
            ' needed because the loop counter is a Long.
            For lngFind = (subKeyNames.GetLowerBound(0)) To subKeyNames.GetUpperBound(0)
                folderName = subKeyNames(CInt(lngFind))
                FoundPath = My.Computer.FileSystem.CombinePath(strBase, folderName)
            Next
            ' The key is closed only after the loop ends; an exception inside the loop skips this
            ' call.
            path2Key.Close()
        End If
    End Sub

End Class
End Namespace
