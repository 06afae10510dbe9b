' Dialog that lists the backup copies stored beside a library file and lets the user pick one to
' restore. The caller sets FullPathToLibrary before the form loads, because Load lists every file
' containing "backup" in that file's directory. Each file is shown with a date parsed from its
' name. The buttons set DialogResult to Yes, No or Cancel and hide the form rather than closing
' it, so the caller can still read SelectedBackupPath afterwards.
Imports System.IO
Imports System.Reflection
Imports System.Globalization

Namespace PT.LorriLia
Public Class UndoLibrary

    Dim _FullPathToLibrary As String = ""

    Public Property FullPathToLibrary() As String
        Get
            Return _FullPathToLibrary
        End Get
        Set(ByVal value As String)
            _FullPathToLibrary = value
        End Set
    End Property

    ''' <summary>
    ''' Full path of the highlighted backup, built from the library's directory and the list item
    ''' text (the file name); an empty string when nothing is selected.
    ''' </summary>
    Public ReadOnly Property SelectedBackupPath() As String
        Get
            If lvwBackup.SelectedItems.Count > 0 Then
                Return Path.Combine(Path.GetDirectoryName(FullPathToLibrary), lvwBackup.SelectedItems(0).Text)
            Else
                Return ""
            End If
        End Get
    End Property

#Region "  Form Events  "

    Private Sub UndoLibrary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim li As ListViewItem
        Dim strDateMade As String
        Dim strFilePath As String
        Dim strDateParts() As String
        Dim dDateMade As DateTime
        Try
            lvwBackup.Items.Clear()
            lblPath.Text = Path.GetDirectoryName(FullPathToLibrary)
            If Directory.Exists(lblPath.Text) Then
                ' The pattern matches "backup" anywhere in the file name, so the library file
                ' itself appears too if its name contains that word.
                For Each strFilePath In Directory.GetFiles(lblPath.Text, "*backup*")
                    li = lvwBackup.Items.Add(Path.GetFileName(strFilePath))
                    ' The text after the last "backup" in the file name is read as the date it was
                    ' made. It is split on spaces and hyphens. The first three parts are joined as
                    ' month/day/year, as the backups are named. Parts four to six are read as the
                    ' time.
                    strDateMade = strFilePath.Substring(strFilePath.LastIndexOf("backup", StringComparison.OrdinalIgnoreCase) + "backup".Length)
                    ' With an empty suffix, the date column shows an empty string. With fewer than
                    ' three parts, the date stays at DateTime.MaxValue and that value is shown.
                    If strDateMade.Length > 0 Then
                        dDateMade = DateTime.MaxValue
                        strDateParts = strDateMade.Split(New String() {" ", "-"}, StringSplitOptions.RemoveEmptyEntries)
                        If strDateParts.Length > 2 Then
                            ' Invariant culture reads the joined text as month/day/year whatever
                            ' the user's regional settings.
                            dDateMade = DateTime.Parse(strDateParts(0) & "/" & strDateParts(1) & "/" & strDateParts(2), CultureInfo.InvariantCulture)
                        End If
                        If strDateParts.Length > 5 Then
                            ' The date already parsed is written back as MM/dd/yyyy and the three
                            ' time parts are appended, so the time is read in the same invariant
                            ' format.
                            dDateMade = DateTime.Parse(dDateMade.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & " " & strDateParts(3) & ":" & strDateParts(4) & ":" & strDateParts(5), CultureInfo.InvariantCulture)
                        End If
                        ' This format call uses the current culture, so the slashes shown follow
                        ' the user's date separator.
                        strDateMade = dDateMade.ToString("MM/dd/yyyy HH:mm:ss")
                    End If
                    li.SubItems.Add(strDateMade)
                    li = Nothing
                Next
                If lvwBackup.Items.Count > 0 Then
                    ' Selecting the first entry means Restore can be pressed at once without a
                    ' click in the list.
                    lvwBackup.Items(0).Selected = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error in " & MethodBase.GetCurrentMethod().Name & _
                            vbCrLf & ex.ToString, _
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ' Hide instead of Close keeps the form and its properties available to the caller.
        Me.Hide()
    End Sub

    Private Sub cmdRestoreLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestoreLibrary.Click
        Dim dr As System.Windows.Forms.DialogResult
        Try
            If lvwBackup.SelectedItems.Count > 0 Then
                dr = System.Windows.Forms.MessageBox.Show("Are you sure you want to overwrite the current library:" & _
                                vbCrLf & Me.FullPathToLibrary & _
                                vbCrLf & "with this backup:" & _
                                vbCrLf & Path.Combine(Path.GetDirectoryName(FullPathToLibrary), lvwBackup.SelectedItems(0).Text), _
                                "Overwrite", System.Windows.Forms.MessageBoxButtons.YesNoCancel, _
                                System.Windows.Forms.MessageBoxIcon.Question)
                Select Case dr
                    Case Windows.Forms.DialogResult.Yes
                        Me.DialogResult = Windows.Forms.DialogResult.Yes
                        Me.Hide()
                    Case Windows.Forms.DialogResult.No
                        ' Clearing the selection makes SelectedBackupPath return an empty string
                        ' to the caller after a No answer.
                        lvwBackup.SelectedItems.Clear()
                        Me.DialogResult = Windows.Forms.DialogResult.No
                        Me.Hide()
                    ' Cancel leaves the dialog open with the selection intact, so the user can
                    ' choose another backup.
                    Case Else
                        ' User change their mind
                End Select
            Else
                MessageBox.Show("Please select at a backup to restore from.", "No Backup Selected", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("Error in " & MethodBase.GetCurrentMethod().Name & _
                            vbCrLf & ex.ToString, _
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

End Class
End Namespace
