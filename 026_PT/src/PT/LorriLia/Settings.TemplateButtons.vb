' Handles three buttons of the settings dialog. Apply passes the open inspection's path to
' SaveSettingsToDB and shows whether it succeeded in the status bar. The two template buttons
' share SelectedTemplate, which yields the selected item's Tag as a template file path, or an
' empty string after it has told the user. Each opens that file through the Jet OLE DB 4.0
' provider: ADODB for the incident control and ADO.NET for the field values grid. Any exception is
' reported in a message box with its full text.
Imports OleDb

Namespace PT.LorriLia
''' <summary>
''' The Settings dialog's Apply, Incident Codes and Field Values buttons (wired in New): Apply writes
''' the shown settings into the open inspection's file; the other two edit the selected template's
''' condition codes (through PTIncident's incident configuration) and its header pick lists.
''' </summary>
Partial Public Class Settings

    Private Sub tsbTemplateItemsApply_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The MouseCursor object lives only as long as the save, and its Dispose runs at End Using
        ' even if SaveSettingsToDB throws.
        Using New MouseCursor
            If SaveSettingsToDB(Me.OpenDBPath) Then
                Me.slblStatus.Text = "Applying successful"
            Else
                Me.slblStatus.Text = "Applying failed"
            End If
        End Using
    End Sub

    ''' <summary>
    ''' With several items selected, only the first counts. Callers treat a zero-length result as
    ''' "nothing chosen" and return at once.
    ''' </summary>
    Private Function SelectedTemplate() As String
        If Me.lvwTemplates.SelectedItems.Count <= 0 Then
            MessageBox.Show("Select a template first.", "Select Template", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return ""
        End If
        Return CType(Me.lvwTemplates.SelectedItems(0).Tag, String)
    End Function

    Private Sub btnIncidentCodes_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strTemplate As String = SelectedTemplate()
        If strTemplate.Length = 0 Then Exit Sub
        ' The connection is created outside Try so that Finally can reach it. If Open throws, its
        ' state is not open and Close is skipped.
        Dim conTemplate As New ADODB.Connection
        Try
            conTemplate.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strTemplate)
            Using ctlIncident As New PTIncidentOCX.PTIncidentControl
                ' ReleaseConnection runs after Admin returns and before the control is disposed,
                ' so the control lets go of conTemplate before Finally closes it.
                ctlIncident.set_Connection(conTemplate)
                ctlIncident.Admin()
                ctlIncident.ReleaseConnection()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error editing the incident codes." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If conTemplate.State = ADODB.ObjectStateEnum.adStateOpen Then conTemplate.Close()
        End Try
    End Sub

    Private Sub btnFieldValues_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strTemplate As String = SelectedTemplate()
        If strTemplate.Length = 0 Then Exit Sub
        Try
            ' The command builder derives the insert, update and delete commands that Update at
            ' the end needs from the SELECT * text. Disposing the form at End Using also covers
            ' its grid and buttons.
            Using conTemplate As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strTemplate), _
                  adpValues As New OleDbDataAdapter("SELECT * FROM FieldValues", conTemplate), _
                  bldValues As New OleDbCommandBuilder(adpValues), _
                  tblValues As New DataTable("FieldValues"), _
                  frmValues As New Form, grdValues As New DataGridView, btnOK As New Button, btnCancel As New Button
                ' Fill opens and closes conTemplate by itself, so nothing else opens it.
                adpValues.Fill(tblValues)
                grdValues.Dock = DockStyle.Fill
                grdValues.DataSource = tblValues
                btnOK.Text = "OK" : btnOK.DialogResult = DialogResult.OK : btnOK.Dock = DockStyle.Bottom
                btnCancel.Text = "Cancel" : btnCancel.DialogResult = DialogResult.Cancel : btnCancel.Dock = DockStyle.Bottom
                frmValues.Text = "Field Values - " & IO.Path.GetFileNameWithoutExtension(strTemplate)
                frmValues.Size = New Size(640, 420)
                frmValues.StartPosition = FormStartPosition.CenterParent
                ' The grid is first in the collection, so it is docked last and fills whatever
                ' space the two bottom-docked buttons leave. Cancel, added last, takes the very
                ' bottom edge and OK sits above it.
                frmValues.Controls.AddRange(New Control() {grdValues, btnOK, btnCancel})
                frmValues.AcceptButton = btnOK
                frmValues.CancelButton = btnCancel
                If frmValues.ShowDialog(Me) = DialogResult.OK Then
                    ' Commits a cell that is still being edited when OK is pressed, including by
                    ' Enter through AcceptButton, so that its value reaches tblValues before
                    ' Update. Cancel skips both steps and writes nothing.
                    grdValues.EndEdit()
                    adpValues.Update(tblValues)
                    Me.slblStatus.Text = "Field values saved"
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error editing the field values." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
