' Edits per-template naming settings: on load it lists the template files registered as subkeys of
' the application's Prefs registry key, fills the date and time format lists, and selects a
' template, preferring the one matching OpenDBPath. Selecting a template cascades from
' lvwTemplates_SelectedIndexChanged to cboInspectionType_SelectedIndexChanged and then to
' cboFieldType_SelectedIndexChanged, and each step enables and fills the controls below it from
' the template's stored variables and table schema. The video, attachment and report text boxes
' hold naming conventions built from {Field} tokens, and the drag, key and mouse handlers use
' InField so those tokens are selected and replaced as whole units. Saving writes the current
' values back to the selected template through VariableData, under key names chosen by the
' inspection type. A template is identified by its full path, kept in the list item's Tag, and by
' its upper-cased file name without extension, used as the item key.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports OleDb
Namespace PT.LorriLia
Partial Public Class Settings

    ''' <summary>
    ''' Path of the database currently open in the caller. When it is empty, Apply stays disabled
    ''' and the first listed template is selected on load. Otherwise it is matched against templates
    ''' by file name without extension, ignoring case.
    ''' </summary>
    Property OpenDBPath As String = ""
    Property PTPanoramoMain As RalnoVo = Nothing

    ''' <summary>
    ''' InitializeComponent must run first because it creates the controls the three AddHandler
    ''' calls attach to. These click handlers are wired explicitly here, while the rest use Handles
    ''' clauses.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.tsbTemplateItemsApply.Click, AddressOf tsbTemplateItemsApply_Click
        AddHandler Me.btnIncidentCodes.Click, AddressOf btnIncidentCodes_Click
        AddHandler Me.btnFieldValues.Click, AddressOf btnFieldValues_Click
    End Sub

#Region " Event Handlers "
    Private Sub Settings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Application.DoEvents()
    End Sub

#Region "Form Load Event"
    ''' <summary>
    ''' Fills every list before selecting a template, because setting Selected raises
    ''' lvwTemplates_SelectedIndexChanged, which then picks entries from the date and time format
    ''' lists.
    ''' </summary>
    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The scope object is disposed when the block ends, even when an exception jumps to
            ' the Catch below.
            Using New MouseCursor
                Dim StagingPath = ""


                ' With no open database the Apply button starts disabled.
                ' lvwTemplates_SelectedIndexChanged later re-evaluates it for each selected
                ' template.
                If String.IsNullOrEmpty(Me.OpenDBPath) Then
                    Me.tsbTemplateItemsApply.Enabled = False
                End If


                '*******************************************
                'Get staging path
                '*******************************************
                StagingPath = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Northwind Systems\LorriLia Scan\Prefs", "StagingPath", ""), String)
                ' Registry.GetValue returns Nothing when the Prefs key itself does not exist, and
                ' the CType passes that Nothing through, so IsNullOrEmpty covers both a missing
                ' key and an empty value.
                If String.IsNullOrEmpty(StagingPath) = False Then
                    Me.txtStagingPath.Text = StagingPath
                End If

                '******************************************
                'Get templates available
                '******************************************
                Dim key As RegistryKey = Registry.LocalMachine
                ' OpenSubKey returns Nothing for a missing key. The Catch also maps any exception
                ' to Nothing, so the listing below is simply skipped.
                Try
                    key = key.OpenSubKey("SOFTWARE\Northwind Systems\LorriLia Scan\Prefs")
                Catch ex As Exception
                    key = Nothing
                End Try

                ' Passes a log path built from the executable's folder, so LogEvents.log sits
                ' beside the program rather than in the working directory.
                Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Getting Templates " & Now.ToString & vbCrLf, False)
                If key Is Nothing = False Then
                    ' Each subkey of Prefs is treated as one template, named by the subkey, except
                    ' the one skipped by name below.
                    For Each TemplateName As String In key.GetSubKeyNames()
                        Select Case TemplateName.ToUpper
                            Case "MPEG SOFTWARE"
                                Continue For
                            Case Else
                                ' key.Name is the full path starting with HKEY_LOCAL_MACHINE,
                                ' which Registry.GetValue needs. The default "" is returned when
                                ' TemplateLocation is absent.
                                Dim TemplatePath = Registry.GetValue(key.Name & "\" & TemplateName, "TemplateLocation", "").ToString()
                                ' Entries whose file is missing are not listed. This includes
                                ' entries blanked by tsbTemplateRemove_Click, because
                                ' File.Exists("") is False.
                                If File.Exists(TemplatePath) = True Then
                                    ' The item key is the upper-cased subkey name, which
                                    ' tsbTemplateAdd_Click relies on when it checks ContainsKey
                                    ' with the upper-cased file name. The Tag keeps the full path
                                    ' and the subitem shows only the folder.
                                    Dim TemplateItem As ListViewItem = Me.lvwTemplates.Items.Add(TemplateName.ToUpper, TemplateName, "")
                                    TemplateItem.Tag = TemplatePath
                                    TemplateItem.SubItems.Add(Path.GetDirectoryName(TemplatePath))
                                End If
                        End Select
                    Next
                    key.Close()
                End If

                ' Called directly with Nothing so the columns fit the freshly added items. The
                ' handler never reads its arguments.
                Me.lvwTemplates_Resize(Me, Nothing)

                '********************************************
                'Get all possible date formats
                '********************************************
                Me.cboDateFormat.Items.Add("m/d/yyyy")
                ' Entries stay in lower case because cboInspectionType_SelectedIndexChanged lowers
                ' the stored format before looking it up. A stored "MM/DD/YYYY" therefore selects
                ' "mm/dd/yyyy".
                Me.cboDateFormat.Items.Add("mm/dd/yyyy")
                Me.cboDateFormat.Items.Add("m/d/yy")
                Me.cboDateFormat.Items.Add("mm/dd/yy")
                Me.cboDateFormat.Items.Add("d/m/yyyy")
                Me.cboDateFormat.Items.Add("dd/mm/yyyy")
                Me.cboDateFormat.Items.Add("d/m/yy")
                Me.cboDateFormat.Items.Add("dd/mm/yy")
                Me.cboDateFormat.Items.Add("yyyy/m/d")
                Me.cboDateFormat.Items.Add("yyyy/mm/dd")
                Me.cboDateFormat.Items.Add("yy/m/d")
                Me.cboDateFormat.Items.Add("yy/mm/dd")
                Me.cboDateFormat.Items.Add("yyyy/d/m")
                Me.cboDateFormat.Items.Add("yyyy/dd/mm")
                Me.cboDateFormat.Items.Add("yy/d/m")
                Me.cboDateFormat.Items.Add("m-d-yyyy")
                Me.cboDateFormat.Items.Add("mm-dd-yyyy")
                Me.cboDateFormat.Items.Add("m-d-yy")
                Me.cboDateFormat.Items.Add("mm-dd-yy")
                Me.cboDateFormat.Items.Add("mmm-dd-yy")
                Me.cboDateFormat.Items.Add("d-m-yyyy")
                Me.cboDateFormat.Items.Add("dd-mm-yyyy")
                Me.cboDateFormat.Items.Add("dd-mmm-yyyy")
                Me.cboDateFormat.Items.Add("d-m-yy")
                Me.cboDateFormat.Items.Add("dd-mm-yy")
                Me.cboDateFormat.Items.Add("yyyy-m-d")
                Me.cboDateFormat.Items.Add("yyyy-mm-dd")
                Me.cboDateFormat.Items.Add("yyyy-mmm-dd")
                Me.cboDateFormat.Items.Add("yy-m-d")
                Me.cboDateFormat.Items.Add("yy-mm-dd")
                Me.cboDateFormat.Items.Add("yy-mmm-dd")
                Me.cboDateFormat.Items.Add("yyyy-d-m")
                Me.cboDateFormat.Items.Add("yyyy-dd-mm")
                Me.cboDateFormat.Items.Add("yyyy-dd-mmm")
                Me.cboDateFormat.Items.Add("yy-d-m")
                Me.cboDateFormat.Items.Add("yy-dd-mm")
                Me.cboDateFormat.Items.Add("yy-dd-mmm")
                Me.cboDateFormat.Items.Add("d mmmm, yyyy")
                Me.cboDateFormat.Items.Add("dd mmmm, yyyy")
                Me.cboDateFormat.Items.Add("mmmm d, yyyy")
                Me.cboDateFormat.Items.Add("mmmm dd, yyyy")
                Me.cboDateFormat.Items.Add("yyyymmdd")

                '********************************************
                'Get all possible time formats
                '********************************************
                Me.cboTimeFormat.Items.Add("h:mm ampm")
                ' The stored default "h:mm AMPM" matches the first entry only after being
                ' lower-cased to "h:mm ampm".
                Me.cboTimeFormat.Items.Add("hh:mm")

                '*******************************************
                'Select the first template in the list
                '*******************************************
                If Me.lvwTemplates.Items.Count > 0 Then
                    ' An empty OpenDBPath always selects the first item. Otherwise the loop
                    ' selects the item whose file name matches, and the first item is selected
                    ' only if none does.
                    If String.IsNullOrEmpty(Me.OpenDBPath) Then
                        '***************************************
                        'No open template, select the first one
                        '***************************************
                        Me.lvwTemplates.Items(0).Selected = True
                    Else
                        '***************************************
                        'Open template exists.  Default to it.
                        '***************************************
                        Dim blnFound As Boolean = False
                        For Each SettingsListViewItem As ListViewItem In Me.lvwTemplates.Items
                            ' The comparison uses file names without extension, upper-cased, so
                            ' "C:\A\Sewer.ptm" and "D:\b\SEWER.ptm" count as the same template
                            ' even though their folders differ.
                            If Path.GetFileNameWithoutExtension(SettingsListViewItem.Tag.ToString()).ToUpper() = Path.GetFileNameWithoutExtension(Me.OpenDBPath).ToUpper Then
                                SettingsListViewItem.Selected = True
                                SettingsListViewItem.EnsureVisible()
                                blnFound = True
                                Exit For
                            End If
                        Next
                        ' When no listed template matches the open database, the first one is
                        ' still selected, so the dependent controls are always filled whenever the
                        ' list has items.
                        If blnFound = False Then
                            Me.lvwTemplates.Items(0).Selected = True
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Every handler in this form reports errors the same way: a modal box naming the
            ' current method and showing the full exception text.
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                "Error", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Naming Fields List View Events"
    ''' <summary>
    ''' Starts a copy drag of the clicked field's name. The txtNamingConvention_DragDrop handler
    ''' wraps that text in braces when it is dropped.
    ''' </summary>
    Private Sub lvwNamingFields_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwNamingFields.MouseDown
        Try
            ' HitTest reports no item when the press lands on empty space, and then no drag is
            ' started.
            Dim hti As ListViewHitTestInfo = Me.lvwNamingFields.HitTest(e.Location)

            ' Exceptions are swallowed here, so a failed drag does nothing visible.
            If hti Is Nothing = False AndAlso hti.Item Is Nothing = False Then
                'Select the item the user clicked on.
                hti.Item.Selected = True

                'Initiate the DragDrop operation.
                lvwNamingFields.DoDragDrop(hti.Item.Text, DragDropEffects.Copy)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Templates List View Events"
    <DebuggerStepThrough()> _
    Private Sub lvwTemplates_Resize(sender As Object, e As EventArgs) Handles lvwTemplates.Resize
        Try
            ' Sizing to content only when items exist keeps the headers readable in an empty list,
            ' where content sizing would have nothing to measure.
            If Me.lvwTemplates.Items.Count > 0 Then
                Me.lvwTemplates.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Else
                Me.lvwTemplates.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' ListView raises this both when an item is selected and when the selection is cleared, so the
    ''' first branch handles "no selection" as well as a selected template whose file has
    ''' disappeared.
    ''' </summary>
    Private Sub lvwTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwTemplates.SelectedIndexChanged
        Try
            Using New MouseCursor
                ' Either condition resets and disables every dependent control, including the
                ' Apply, field-values and incident-codes buttons, and leaves the handler.
                If Me.lvwTemplates.SelectedItems.Count <= 0 OrElse File.Exists(CType(Me.lvwTemplates.SelectedItems(0).Tag, String)) = False Then
                    Me.cboInspectionType.SelectedIndex = -1
                    Me.cboInspectionType.Enabled = False
                    Me.lvwNamingFields.Items.Clear()
                    Me.cboDateField.Items.Clear()
                    Me.cboTimeField.Items.Clear()
                    Me.cboDateFormat.SelectedIndex = -1
                    Me.cboTimeFormat.SelectedIndex = -1
                    Me.cboDateField.Enabled = False
                    Me.cboTimeField.Enabled = False
                    Me.cboDateFormat.Enabled = False
                    Me.cboTimeFormat.Enabled = False
                    Me.cboFieldType.SelectedIndex = -1
                    Me.cboFieldType.Enabled = False
                    Me.txtVideo.Text = ""
                    Me.txtVideo.Enabled = False
                    Me.btnVideoDefault.Enabled = False
                    Me.txtAttachment.Text = ""
                    Me.txtAttachment.Enabled = False
                    Me.btnAttachmentDefault.Enabled = False
                    Me.txtReport.Text = ""
                    Me.txtReport.Enabled = False
                    Me.btnReportDefault.Enabled = False
                    btnFieldValues.Enabled = False
                    btnIncidentCodes.Enabled = False
                    tsbTemplateItemsApply.Enabled = False
                    Exit Sub
                Else


                    ' Apply is allowed only for the template matching the open database. The
                    ' comparison is the same name-only, case-insensitive match used in
                    ' Settings_Load.
                    If Path.GetFileNameWithoutExtension(CType(Me.lvwTemplates.SelectedItems(0).Tag, String)).ToUpper = Path.GetFileNameWithoutExtension(Me.OpenDBPath).ToUpper Then
                        Me.tsbTemplateItemsApply.Enabled = True
                    Else
                        Me.tsbTemplateItemsApply.Enabled = False
                    End If
                    btnFieldValues.Enabled = True
                    btnIncidentCodes.Enabled = True

                    Me.cboInspectionType.Enabled = True
                    ' Setting SelectedIndex to the value it already has raises no event. When a
                    ' type is already chosen, the handler is therefore called directly so the
                    ' controls reload for the new template.
                    If Me.cboInspectionType.SelectedIndex >= 0 Then
                        Me.cboInspectionType_SelectedIndexChanged(Me, Nothing)
                    Else
                        ' Assigning 0 raises cboInspectionType_SelectedIndexChanged, which
                        ' continues the cascade.
                        Me.cboInspectionType.SelectedIndex = 0
                    End If
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                          "Error", _
                          MessageBoxButtons.OK, _
                          MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause. cboFieldType_SelectedIndexChanged calls it in its Finally block after
    ''' every refill of the naming-field list.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub lvwNamingFields_Resize(sender As Object, e As EventArgs)
        Try
            Me.chdrFieldName.AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removal blanks the TemplateLocation value rather than deleting the subkey. Settings_Load
    ''' skips entries whose path does not exist, so the template stays hidden on later loads.
    ''' </summary>
    Private Sub tsbTemplateRemove_Click(sender As Object, e As EventArgs) Handles tsbTemplateRemove.Click
        Dim SelectedItem As ListViewItem
        Dim Key As RegistryKey

        Try
            ' Only the first selected item is considered. With no selection, nothing happens.
            If Me.lvwTemplates.SelectedItems.Count <= 0 Then Exit Sub
            SelectedItem = Me.lvwTemplates.SelectedItems(0)

            Dim TemplatesDeleteDLgResult As DialogResult = MessageBox.Show("Are you sure you want to remove this template from the list?" & vbCrLf & vbCrLf & SelectedItem.Tag, _
                                                                "Remove Template", _
                                                                MessageBoxButtons.YesNo, _
                                                                MessageBoxIcon.Question)

            If TemplatesDeleteDLgResult = Windows.Forms.DialogResult.No Then Exit Sub

            ' The subkey is derived from the item's display text without extension. CreateSubKey
            ' opens the key if it already exists and creates it if not.
            Key = Registry.LocalMachine.CreateSubKey("SOFTWARE\Northwind Systems\LorriLia Scan\Prefs\" & Path.GetFileNameWithoutExtension(SelectedItem.Text))
            ' SetValue writes an empty string rather than removing the value, so any later lookup
            ' of TemplateLocation gets "" instead of its default.
            Key.SetValue("TemplateLocation", "", RegistryValueKind.String)
            ' Deselecting before Remove lets lvwTemplates_SelectedIndexChanged run its reset
            ' branch, so the dependent controls are cleared and disabled instead of keeping the
            ' removed template's values.
            SelectedItem.Selected = False
            Me.lvwTemplates.Items.Remove(SelectedItem)
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                       "Error", _
                       MessageBoxButtons.OK, _
                       MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Registers a chosen template file: records its folder for the next browse, writes its path
    ''' under Prefs, clears the file's read-only flag, empties its data tables, and then adds or
    ''' updates the list item and selects it.
    ''' </summary>
    Private Sub tsbTemplateAdd_Click(sender As Object, e As EventArgs) Handles tsbTemplateAdd.Click
        Dim TemplatesOpenDlg As OpenFileDialog = Nothing
        Try
            TemplatesOpenDlg = New OpenFileDialog

            With TemplatesOpenDlg
                .AddExtension = False
                .CheckFileExists = True
                .Filter = "LorriLia Templates (*.ptm)|*.ptm"
                .FilterIndex = 0
                ' The last browsed folder is used only when it still exists. Otherwise the dialog
                ' falls back to its own starting folder.
                If String.IsNullOrEmpty(My.Settings.LastTemplatePath) = False AndAlso Directory.Exists(My.Settings.LastTemplatePath) Then
                    .InitialDirectory = My.Settings.LastTemplatePath
                End If
                .Multiselect = False
                .ShowReadOnly = False
                .Title = "Select LorriLia Template to add"

                ' Cancel exits early. The Finally block below still disposes the dialog.
                If .ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
                If String.IsNullOrEmpty(.FileName) OrElse File.Exists(.FileName) = False Then Exit Sub

                ' The folder is saved as soon as a file is chosen, even if the user later declines
                ' to replace an existing template.
                My.Settings.LastTemplatePath = Path.GetDirectoryName(.FileName)
                My.Settings.Save()

                ' The list key is the upper-cased file name, so "sewer.ptm" and "SEWER.ptm" from
                ' different folders collide here, and the user is asked whether to replace the
                ' existing one.
                If Me.lvwTemplates.Items.ContainsKey(Path.GetFileNameWithoutExtension(.FileName).ToUpper) = True Then
                    'The template name already exists
                    If .FileName.ToUpper = Me.lvwTemplates.Items(Path.GetFileNameWithoutExtension(.FileName).ToUpper).Tag.ToString.ToUpper() Then
                        'The templates [path\name.ext] are identical
                        'No need to add the template since it already exists.  Select the existing item.
                        MessageBox.Show("The template selected already exists in the templates list.", _
                        "Template Exists", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
                        ' The same full path, compared ignoring case, only reselects the existing
                        ' item. The registry and file are left untouched and the tables are not
                        ' cleared.
                        Me.lvwTemplates.Items(Path.GetFileNameWithoutExtension(.FileName).ToUpper).Selected = True
                        Exit Sub
                    Else
                        'The template name already exists, but the templates [path\name.ext] are different
                        Dim TemplatesExsitsResult As DialogResult = MessageBox.Show("A template with the name [" & Path.GetFileNameWithoutExtension(.FileName) & "] already exists at the following location:" & vbCrLf & vbCrLf & _
                                                  Me.lvwTemplates.Items(Path.GetFileNameWithoutExtension(.FileName).ToUpper).Tag & vbCrLf & vbCrLf & _
                                                  "Do you want to replace it with this one?" & vbCrLf & vbCrLf & _
                                                  .FileName, _
                                                  "Template Exists", _
                                                  MessageBoxButtons.YesNo, _
                                                  MessageBoxIcon.Question)

                        If TemplatesExsitsResult = Windows.Forms.DialogResult.No Then Exit Sub
                    End If
                End If

                ' Reached for a new name or a confirmed replacement. The subkey named after the
                ' file is created or overwritten to point at the new path.
                Dim Key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Northwind Systems\LorriLia Scan\Prefs\" & Path.GetFileNameWithoutExtension(.FileName))
                Key.SetValue("TemplateLocation", .FileName, RegistryValueKind.String)

                ' Only the ReadOnly bit is cleared and the other attributes are kept, so the
                ' DELETE statements in ClearTemplate can write to the file.
                File.SetAttributes(.FileName, File.GetAttributes(.FileName) And Not FileAttributes.ReadOnly)
                ' Every added template has its data rows deleted before it is listed, whether it
                ' is new or a replacement.
                ClearTemplate(.FileName)

                Dim NewTemplatesListViewItem As ListViewItem = Nothing
                ' On replacement the existing item is reused, with its folder subitem and Tag
                ' rewritten. Otherwise a new item is added with the same key, text and subitem
                ' layout as in Settings_Load.
                If Me.lvwTemplates.Items.ContainsKey(Path.GetFileNameWithoutExtension(.FileName).ToUpper) = True Then
                    NewTemplatesListViewItem = Me.lvwTemplates.Items(Path.GetFileNameWithoutExtension(.FileName).ToUpper)
                    NewTemplatesListViewItem.SubItems(1).Text = Path.GetDirectoryName(.FileName)
                Else
                    NewTemplatesListViewItem = Me.lvwTemplates.Items.Add(Path.GetFileNameWithoutExtension(.FileName).ToUpper, Path.GetFileNameWithoutExtension(.FileName), "")
                    NewTemplatesListViewItem.SubItems.Add(Path.GetDirectoryName(.FileName))
                End If
                NewTemplatesListViewItem.Tag = .FileName
                ' Selecting an item that is already selected raises no SelectedIndexChanged event,
                ' so the handler is called directly to reload the controls from the new path.
                If NewTemplatesListViewItem.Selected = True Then
                    lvwTemplates_SelectedIndexChanged(Me.lvwTemplates, Nothing)
                Else
                    NewTemplatesListViewItem.Selected = True
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                      "Error", _
                      MessageBoxButtons.OK, _
                      MessageBoxIcon.Error)
        Finally
            If TemplatesOpenDlg Is Nothing = False Then TemplatesOpenDlg.Dispose()
            TemplatesOpenDlg = Nothing
        End Try
    End Sub
#End Region

#Region "Top Right Buttons"
    ''' <summary>
    ''' Leaving the report box empty restores the default convention. Because it never reads e,
    ''' cboInspectionType_SelectedIndexChanged can call it with Nothing.
    ''' </summary>
    Private Sub txtReport_Validating(sender As Object, e As CancelEventArgs) Handles txtReport.Validating
        Try
            If String.IsNullOrEmpty(Me.txtReport.Text) = True Then Me.btnReportDefault_Click(Me, Nothing)
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                   "Error", _
                   MessageBoxButtons.OK, _
                   MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the default report naming convention for the selected template and inspection type,
    ''' and always ends it with "-({Report Name})".
    ''' </summary>
    Private Sub btnReportDefault_Click(sender As Object, e As EventArgs) Handles btnReportDefault.Click
        Dim defaultFilter As String = ""
        Dim blnMACP As Boolean = False
        Dim blnLACP As Boolean = False
        Dim TemplateName As String

        Try
            If Me.lvwTemplates.SelectedItems.Count <= 0 Then Exit Sub

            Using New MouseCursor
                TemplateName = CType(Me.lvwTemplates.SelectedItems(0).Tag, String)
                ' Index 0 uses the runs convention from GetDefaultNamingConvention. Index 1 starts
                ' from a manhole field and index 2 from a lateral field, each followed by the
                ' chosen date and time fields. Any other index leaves the box empty.
                Select Case Me.cboInspectionType.SelectedIndex
                    Case 0
                        defaultFilter = GetDefaultNamingConvention(TemplateName) & "-({Report Name})"
                    Case 1
                        ' Boolean.TryParse accepts "True" in any letter case. A missing, empty or
                        ' unparsable MACP value selects the "{Manhole}" form.
                        If Boolean.TryParse(VariableData.GetVariable(TemplateName, "MACP"), blnMACP) AndAlso blnMACP = True Then
                            defaultFilter = "{Manhole_Number}"
                        Else
                            defaultFilter = "{Manhole}"
                        End If

                        ' Date and time tokens are appended only when a field is selected. With
                        ' InspDate and InspTime both selected, the result is "{Manhole} {InspDate}
                        ' {InspTime}-({Report Name})".
                        If Me.cboDateField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboDateField.SelectedItem & "}"
                        If Me.cboTimeField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboTimeField.SelectedItem & "}"

                        ' For runs the same suffix is appended to GetDefaultNamingConvention's
                        ' result. Entry and exit fields US_MH and DS_MH with date field Date give
                        ' "{US_MH}-{DS_MH} {Date}-({Report Name})".
                        defaultFilter &= "-({Report Name})"

                    Case 2
                        If Boolean.TryParse(VariableData.GetVariable(TemplateName, "LACP"), blnLACP) AndAlso blnLACP = True Then
                            defaultFilter = "{Lateral_Segment_Reference}"
                        Else
                            defaultFilter = "{Measured_From}"
                        End If
                        If Me.cboDateField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboDateField.SelectedItem & "}"
                        If Me.cboTimeField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboTimeField.SelectedItem & "}"

                        defaultFilter &= "-({Report Name})"
                End Select
                Me.txtReport.Text = defaultFilter
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                   "Error", _
                   MessageBoxButtons.OK, _
                   MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The default attachment convention combines the incident code and footage with a .jpg
    ''' extension, and both of these are fields listed when cboFieldType index 1 is selected.
    ''' </summary>
    Private Sub btnAttachmentDefault_Click(sender As Object, e As EventArgs) Handles btnAttachmentDefault.Click
        Try
            Me.txtAttachment.Text = "{Incident Code}@{Footage}.jpg"
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                  "Error", _
                  MessageBoxButtons.OK, _
                  MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors btnReportDefault_Click but ends every convention with ".ptv". A lateral template
    ''' with LACP "true" and date field Date gives "{Lateral_Segment_Reference} {Date}.ptv".
    ''' </summary>
    Private Sub btnVideoDefault_Click(sender As Object, e As EventArgs) Handles btnVideoDefault.Click
        Dim defaultFilter As String = ""
        Dim blnMACP As Boolean = False
        Dim blnLACP As Boolean = False
        Dim TemplateName As String

        Try
            If Me.lvwTemplates.SelectedItems.Count <= 0 Then Exit Sub

            Using New MouseCursor
                TemplateName = CType(Me.lvwTemplates.SelectedItems(0).Tag, String)
                ' Any index other than 0, 1 or 2 leaves defaultFilter empty, so the video box is
                ' cleared.
                Select Case Me.cboInspectionType.SelectedIndex
                    Case 0
                        defaultFilter = GetDefaultNamingConvention(TemplateName) & ".ptv"
                    Case 1
                        If Boolean.TryParse(VariableData.GetVariable(TemplateName, "MACP"), blnMACP) AndAlso blnMACP = True Then
                            defaultFilter = "{Manhole_Number}"
                        Else
                            defaultFilter = "{Manhole}"
                        End If

                        If Me.cboDateField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboDateField.SelectedItem & "}"
                        If Me.cboTimeField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboTimeField.SelectedItem & "}"

                        defaultFilter &= ".ptv"

                    Case 2
                        If Boolean.TryParse(VariableData.GetVariable(TemplateName, "LACP"), blnLACP) AndAlso blnLACP = True Then
                            defaultFilter = "{Lateral_Segment_Reference}"
                        Else
                            defaultFilter = "{Measured_From}"
                        End If

                        If Me.cboDateField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboDateField.SelectedItem & "}"
                        If Me.cboTimeField.SelectedItem Is Nothing = False Then defaultFilter &= " {" & Me.cboTimeField.SelectedItem & "}"

                        defaultFilter &= ".ptv"
                End Select
                Me.txtVideo.Text = defaultFilter
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                  "Error", _
                  MessageBoxButtons.OK, _
                  MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Normalizes the attachment convention: empty becomes the default, a missing extension gets
    ''' ".jpg", and ".jpg" or ".bmp" in any case is kept.
    ''' </summary>
    Private Sub txtAttachment_Validating(sender As Object, e As CancelEventArgs) Handles txtAttachment.Validating
        Try
            If String.IsNullOrEmpty(Me.txtAttachment.Text) Then
                Me.btnAttachmentDefault_Click(Me, Nothing)
            Else
                ' Path.GetExtension of "{Incident Code}@{Footage}" is empty, so the text becomes
                ' "{Incident Code}@{Footage}.jpg".
                If String.IsNullOrEmpty(Path.GetExtension(Me.txtAttachment.Text)) = True Then
                    Me.txtAttachment.Text &= ".jpg"
                Else
                    ' Both named cases are intentionally empty, so those extensions pass through
                    ' unchanged.
                    Select Case Path.GetExtension(Me.txtAttachment.Text).ToUpper
                        Case ".JPG"
                        Case ".BMP"
                        Case Else
                            ' Any other extension is replaced. "{Footage}.png" becomes
                            ' "{Footage}.jpg". GetFileNameWithoutExtension also drops anything
                            ' before the last path separator.
                            Me.txtAttachment.Text = Path.GetFileNameWithoutExtension(Me.txtAttachment.Text) & ".jpg"
                    End Select
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                 "Error", _
                 MessageBoxButtons.OK, _
                 MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Like the attachment check, but any existing extension is kept and only a bare convention
    ''' gets ".ptv".
    ''' </summary>
    Private Sub txtVideo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtVideo.Validating
        Try
            If String.IsNullOrEmpty(Me.txtVideo.Text) Then
                Me.btnVideoDefault_Click(Me, Nothing)
            Else
                ' "{Manhole} {Date}" becomes "{Manhole} {Date}.ptv", while "{Manhole}.avi" stays
                ' as it is.
                If String.IsNullOrEmpty(Path.GetExtension(Me.txtVideo.Text)) = True Then
                    Me.txtVideo.Text &= ".ptv"
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
               "Error", _
               MessageBoxButtons.OK, _
               MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Bottom Right Actions"
    ''' <summary>
    ''' Saves the on-screen settings into the selected template file and reports the outcome in the
    ''' status label and, on failure, in a message box.
    ''' </summary>
    Private Sub tsbTemplateItemsSave_Click(sender As Object, e As EventArgs) Handles tsbTemplateItemsSave.Click

        Dim strFileName As String = ""

        Dim blnSuccessful As Boolean = True

        Try
            Me.slblStatus.Text = ""
            If Me.lvwTemplates.SelectedItems.Count <= 0 Then
                MessageBox.Show("Select a template to make changes to before attempting to save.", _
                      "Select Template", _
                      MessageBoxButtons.OK, _
                      MessageBoxIcon.Information)
                Exit Sub
            End If

            Using New MouseCursor
                strFileName = CType(Me.lvwTemplates.SelectedItems(0).Tag, String)
                ' The path comes from the selected item's Tag, so the settings are written to that
                ' template even when it differs from the open database.
                blnSuccessful = Me.SaveSettingsToDB(strFileName)
            End Using

            ' False covers both a missing file and any VariableData.SetVariable call returning
            ' False. Exceptions inside SaveSettingsToDB are shown there and also come back as
            ' False.
            If blnSuccessful = True Then
                Me.slblStatus.Text = "Saving successful"
            Else
                Me.slblStatus.Text = "Saving failed"
                MessageBox.Show("Saving failed.  Please try again.", _
                  "Failure", _
                  MessageBoxButtons.OK, _
                  MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            Me.slblStatus.Text = "Saving failed: Error"
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                  "Error", _
                  MessageBoxButtons.OK, _
                  MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sets DialogResult before closing so a caller using ShowDialog receives Cancel. Unsaved edits
    ''' are discarded.
    ''' </summary>
    Private Sub tsbTemplateItemsCancel_Click(sender As Object, e As EventArgs) Handles tsbTemplateItemsCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Application.DoEvents()
        Me.Close()
        Application.DoEvents()
    End Sub
#End Region

#Region "Naming Conventions Text Box Events"
    ''' <summary>
    ''' Inserts the dragged field name as a {Field} token, replacing the current selection, which
    ''' DragOver has already set to a whole field or an insertion point.
    ''' </summary>
    Private Sub txtNamingConvention_DragDrop(sender As Object, e As DragEventArgs) Handles txtReport.DragDrop, txtAttachment.DragDrop, txtVideo.DragDrop
        Dim NewNamingFieldToInsert As String = "{" & e.Data.GetData(DataFormats.Text) & "}"

        ' Setting SelectedText leaves the caret after the inserted text. Dropping "Footage"
        ' inserts the 9-character "{Footage}".
        CType(sender, TextBox).SelectedText = NewNamingFieldToInsert
        ' Moving the start back by the token length, and then setting the length, leaves the new
        ' token highlighted.
        CType(sender, TextBox).SelectionStart -= NewNamingFieldToInsert.Length
        CType(sender, TextBox).SelectionLength = NewNamingFieldToInsert.Length
    End Sub

    ''' <summary>
    ''' Only text data is accepted. Otherwise e.Effect keeps its default and the drop is refused.
    ''' </summary>
    Private Sub txtNamingConvention_DragEnter(sender As Object, e As DragEventArgs) Handles txtReport.DragEnter, txtAttachment.DragEnter, txtVideo.DragEnter
        If e.Data.GetDataPresent(DataFormats.Text) = True Then e.Effect = DragDropEffects.Copy
    End Sub

    ''' <summary>
    ''' Called repeatedly during a drag. It moves the selection so that a drop either replaces a
    ''' whole existing token or inserts at a plain position.
    ''' </summary>
    Private Sub txtNamingConvention_DragOver(sender As Object, e As DragEventArgs) Handles txtReport.DragOver, txtAttachment.DragOver, txtVideo.DragOver
        Dim InFieldStatus As Boolean
        Dim FieldLength As Integer
        Dim FieldStartIndex As Integer
        Dim dragPoint As Point
        Dim dragIndex As Integer

        'If the text box control cannot take focus, we cannot insert text into it
        If CType(sender, TextBox).CanFocus = False Then Exit Sub

        'A field needs to be highlighted - not just the place where the text will be inserted
        dragPoint = New Point(e.X, e.Y)
        ' DragEventArgs X and Y are screen coordinates, so they are converted to client
        ' coordinates before the character index is looked up.
        dragIndex = CType(sender, TextBox).GetCharIndexFromPosition(CType(sender, TextBox).PointToClient(dragPoint))

        FieldLength = -1
        FieldStartIndex = -1

        ' The ByRef FieldStartIndex and FieldLength receive the span of the token around dragIndex
        ' when InField returns True.
        InFieldStatus = InField(CType(sender, TextBox).Text, dragIndex, FieldStartIndex, FieldLength)
        If InFieldStatus = True Then
            'User has dragged the drag point inside a field, so highlight the entire field
            CType(sender, TextBox).Focus()
            CType(sender, TextBox).SelectionStart = FieldStartIndex
            CType(sender, TextBox).SelectionLength = FieldLength
        Else
            'User has dragged the drag point between two fields, so just highlight the insertion point
            CType(sender, TextBox).Focus()
            CType(sender, TextBox).SelectionStart = dragIndex
            CType(sender, TextBox).SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' Makes the arrow, Delete and Backspace keys treat a {Field} token as a single unit. Setting
    ''' e.Handled stops the text box's own handling of the arrow keys.
    ''' </summary>
    Private Sub txtNamingConvention_KeyDown(sender As Object, e As KeyEventArgs) Handles txtReport.KeyDown, txtAttachment.KeyDown, txtVideo.KeyDown
        Dim InFieldStatus As Boolean
        Dim FieldLength As Integer = -1
        Dim FieldStartIndex As Integer = -1
        Dim rightHighlightedFieldEnd As Integer

        ' Allow user to push left or right arrow to advance to next fields
        Select Case e.KeyCode
            ' With no selection, Right checks the character after the caret. At caret 0 before
            ' "{A}", index 1 lies inside the token, so "{A}" (start 0, length 3) becomes selected
            ' instead of moving the caret.
            Case Keys.Right, Keys.Down
                If CType(sender, TextBox).SelectionLength > 0 Then
                    If e.Shift = True Then
                        ' Shift+Right with a selection looks one character past its end. For
                        ' "{A}{B}" with "{A}" selected, index 4 is inside "{B}" (start 3, length
                        ' 3), so the length becomes 3+3-0 = 6.
                        InFieldStatus = InField(CType(sender, TextBox).Text, CType(sender, TextBox).SelectionStart + CType(sender, TextBox).SelectionLength + 1, FieldStartIndex, FieldLength)
                        If InFieldStatus Then
                            CType(sender, TextBox).SelectionLength = FieldStartIndex + FieldLength - CType(sender, TextBox).SelectionStart
                            e.Handled = True
                        End If
                    Else
                        ' Right without Shift collapses the selection and puts the caret at its
                        ' end.
                        CType(sender, TextBox).SelectionStart += CType(sender, TextBox).SelectionLength
                        CType(sender, TextBox).SelectionLength = 0
                        e.Handled = True
                    End If
                Else
                    ' When the caret is not next to a token, e.Handled stays False and the text
                    ' box moves the caret normally.
                    InFieldStatus = InField(CType(sender, TextBox).Text, CType(sender, TextBox).SelectionStart + 1, FieldStartIndex, FieldLength)
                    If InFieldStatus Then
                        CType(sender, TextBox).SelectionStart = FieldStartIndex
                        CType(sender, TextBox).SelectionLength = FieldLength
                        e.Handled = True
                    End If
                End If

            ' Left and Up mirror Right and Down, checking one character before the selection start
            ' instead of after the end.
            Case Keys.Left, Keys.Up
                If CType(sender, TextBox).SelectionLength > 0 Then
                    If e.Shift = True Then
                        ' Shift+Left over a token extends the selection back to the token start
                        ' while keeping its old right end. Math.Max keeps the whole token covered
                        ' when the old selection was shorter than the token.
                        InFieldStatus = InField(CType(sender, TextBox).Text, CType(sender, TextBox).SelectionStart - 1, FieldStartIndex, FieldLength)
                        If InFieldStatus Then
                            rightHighlightedFieldEnd = CType(sender, TextBox).SelectionStart + CType(sender, TextBox).SelectionLength
                            CType(sender, TextBox).SelectionStart = FieldStartIndex
                            CType(sender, TextBox).SelectionLength = Math.Max(rightHighlightedFieldEnd - FieldStartIndex, FieldLength)
                            e.Handled = True
                        Else
                            ' When no token lies to the left, the selection grows by one character
                            ' at a time. At position 0 it shrinks from the right instead, dropping
                            ' a whole token when the last selected character belongs to one.
                            If CType(sender, TextBox).SelectionStart > 0 Then
                                CType(sender, TextBox).SelectionStart -= 1
                                CType(sender, TextBox).SelectionLength += 1
                            ElseIf CType(sender, TextBox).SelectionLength > 0 Then
                                InFieldStatus = InField(CType(sender, TextBox).Text, CType(sender, TextBox).SelectionStart + CType(sender, TextBox).SelectionLength - 1, FieldStartIndex, FieldLength)
                                If InFieldStatus Then
                                    CType(sender, TextBox).SelectionLength = FieldStartIndex - CType(sender, TextBox).SelectionStart
                                Else
                                    CType(sender, TextBox).SelectionLength -= 1
                                End If
                            End If
                            e.Handled = True
                        End If
                    Else
                        ' Left without Shift collapses the selection in place and leaves the caret
                        ' at the selection start.
                        CType(sender, TextBox).SelectionLength = 0
                        e.Handled = True
                    End If
                Else
                    ' Caret at 3 just after "{A}" checks index 2, the closing brace, so the whole
                    ' token is selected.
                    InFieldStatus = InField(CType(sender, TextBox).Text, CType(sender, TextBox).SelectionStart - 1, FieldStartIndex, FieldLength)
                    If InFieldStatus Then
                        CType(sender, TextBox).SelectionStart = FieldStartIndex
                        CType(sender, TextBox).SelectionLength = FieldLength
                        e.Handled = True
                    End If
                End If

            ' Delete and Backspace only widen the selection to the neighbouring token. e.Handled
            ' is left False, so the text box then deletes the whole selection.
            Case Keys.Delete
                If CType(sender, TextBox).SelectionLength = 0 Then
                    InFieldStatus = InField(CType(sender, TextBox).Text, CType(sender, TextBox).SelectionStart + 1, FieldStartIndex, FieldLength)
                    If InFieldStatus Then
                        CType(sender, TextBox).SelectionStart = FieldStartIndex
                        CType(sender, TextBox).SelectionLength = FieldLength
                    End If
                End If

            Case Keys.Back
                If CType(sender, TextBox).SelectionLength = 0 Then
                    InFieldStatus = InField(CType(sender, TextBox).Text, CType(sender, TextBox).SelectionStart - 1, FieldStartIndex, FieldLength)
                    If InFieldStatus Then
                        CType(sender, TextBox).SelectionStart = FieldStartIndex
                        CType(sender, TextBox).SelectionLength = FieldLength
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Re-applies the click snapping when the pointer leaves the box, so a selection made by
    ''' dragging the mouse also ends on token boundaries.
    ''' </summary>
    Private Sub txtNamingConventions_MouseLeave(sender As Object, e As EventArgs) Handles txtReport.MouseLeave, txtAttachment.MouseLeave, txtVideo.MouseLeave
        Me.txtNamingConventions_MouseClick(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Widens the current selection so that neither end falls inside a token. A caret inside a
    ''' token selects the whole token.
    ''' </summary>
    Private Sub txtNamingConventions_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtReport.MouseClick, txtAttachment.MouseClick, txtVideo.MouseClick
        Dim StartIndex As Integer = -1
        Dim endIndex As Integer = -1
        Dim InFieldStartStatus As Boolean
        Dim InFieldEndStatus As Boolean
        Dim Length As Integer = -1
        Dim lengthEnd As Integer = -1
        Dim currentStart As Integer
        Dim currentLength As Integer

        InFieldStartStatus = False
        InFieldEndStatus = False

        currentStart = CType(sender, TextBox).SelectionStart
        currentLength = CType(sender, TextBox).SelectionLength

        ' The start position is checked for every case. The end position is checked only when
        ' there is a selection.
        InFieldStartStatus = InField(CType(sender, TextBox).Text, currentStart, StartIndex, Length)

        If currentLength = 0 Then
            If InFieldStartStatus Then
                CType(sender, TextBox).SelectionStart = StartIndex
                CType(sender, TextBox).SelectionLength = Length
            End If
        Else
            ' currentStart + currentLength is the index just past the selection, so a selection
            ' ending right before a "{" does not count as ending inside that token.
            InFieldEndStatus = InField(CType(sender, TextBox).Text, currentStart + currentLength, endIndex, lengthEnd)
            ' Both ends inside tokens: the selection runs from the earlier token start to the
            ' later token end. Selecting "A}-{B" in "{A}-{B}" becomes the whole string.
            If InFieldStartStatus = True And InFieldEndStatus = True Then
                CType(sender, TextBox).SelectionStart = Math.Min(StartIndex, endIndex)
                CType(sender, TextBox).SelectionLength = Math.Max(StartIndex + Length, endIndex + lengthEnd) - CType(sender, TextBox).SelectionStart
            ElseIf InFieldStartStatus = True And InFieldEndStatus = False Then
                CType(sender, TextBox).SelectionStart = Math.Min(StartIndex, currentStart + currentLength)
                CType(sender, TextBox).SelectionLength = Math.Max(StartIndex + Length, currentStart + currentLength) - CType(sender, TextBox).SelectionStart
            ElseIf InFieldStartStatus = False And InFieldEndStatus = True Then
                CType(sender, TextBox).SelectionStart = Math.Min(currentStart, endIndex)
                CType(sender, TextBox).SelectionLength = Math.Max(currentStart + currentLength, endIndex + lengthEnd) - CType(sender, TextBox).SelectionStart
            End If
        End If
    End Sub
#End Region

#Region "Inspection Type Changed / Field Type Changed Events"
    ''' <summary>
    ''' Refills the draggable naming-field list and sets which boxes accept drops. Index 0 offers
    ''' table columns to all three boxes, index 1 offers incident fields only to the attachment box,
    ''' and index 2 offers "Report Name" only to the report box.
    ''' </summary>
    Private Sub cboFieldType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFieldType.SelectedIndexChanged
        Dim ColToInsert As DataColumn
        Dim FilePath As String = ""
        Dim DBSchema As DataTable = Nothing

        Try

            Me.lvwNamingFields.Items.Clear()

            ' The list is cleared before this check, so no selection or no field type leaves it
            ' empty.
            If Me.lvwTemplates.SelectedItems.Count <= 0 OrElse Me.cboFieldType.SelectedIndex < 0 Then
                Exit Sub
            End If

            FilePath = CType(Me.lvwTemplates.SelectedItems(0).Tag, String)

            ' The field type decides both the field list and the drop targets, so a field can only
            ' be dropped into a box whose convention uses that kind of field.
            Select Case Me.cboFieldType.SelectedIndex
                Case 0
                    Me.txtVideo.AllowDrop = True
                    Me.txtAttachment.AllowDrop = True
                    Me.txtReport.AllowDrop = True

                    Select Case Me.cboInspectionType.SelectedIndex
                        Case 0
                            DBSchema = GetTableSchema(FilePath, "Runs")
                        Case 1
                            DBSchema = GetTableSchema(FilePath, "Manholes")
                        Case 2
                            DBSchema = GetTableSchema(FilePath, "Connections")
                    End Select

                    ' GetTableSchema returns Nothing after showing its own error box, so this loop
                    ' then throws and the Catch shows a second box.
                    For Each ColToInsert In DBSchema.Columns
                        Select Case ColToInsert.ColumnName.ToUpper
                            Case "RUNID"
                                Continue For
                            Case "MHID"
                                Continue For
                            Case "CONNECTIONID"
                                Continue For
                            Case "MPEGPATH"
                                Continue For
                            Case "VIDEO_FILE"
                                Continue For
                            Case "GIS_MAP"
                                Continue For
                            Case "DESIGNSLOPE"
                                Continue For
                            Case "STRUCTURAL_GRADING"
                                Continue For
                            Case "O_&_M_GRADING"
                                Continue For
                            Case "GROUPID"
                                Continue For
                            Case "VIDEOID"
                                Continue For
                            Case "DISCNAME"
                                Continue For
                            Case "ISIMPERIAL"
                                Continue For
                        End Select

                        Me.lvwNamingFields.Items.Add(ColToInsert.ColumnName)
                    Next

                ' These names are fixed, not read from the schema, and apply only to the
                ' attachment convention.
                Case 1
                    Me.txtVideo.AllowDrop = False
                    Me.txtAttachment.AllowDrop = True
                    Me.txtReport.AllowDrop = False

                    'Have to hardcode these field names since LorriLia allows for only reading 3 values from the template and concatenating them together.
                    Me.lvwNamingFields.Items.Add("Incident Code")
                    Me.lvwNamingFields.Items.Add("Footage")
                    Me.lvwNamingFields.Items.Add("Incident Description")
                    Me.lvwNamingFields.Items.Add("Incident Modifier")
                    Me.lvwNamingFields.Items.Add("Continuous Defect")
                    Me.lvwNamingFields.Items.Add("Position")
                    Me.lvwNamingFields.Items.Add("Incident Category")
                    Me.lvwNamingFields.Items.Add("Frame")
                    Me.lvwNamingFields.Items.Add("Dimension 1")
                    Me.lvwNamingFields.Items.Add("Dimension 2")
                    Me.lvwNamingFields.Items.Add("Percentage")
                    Me.lvwNamingFields.Items.Add("Intrusion")
                    Me.lvwNamingFields.Items.Add("Severity")
                    Me.lvwNamingFields.Items.Add("Connection Address")
                    Me.lvwNamingFields.Items.Add("Joint Number")
                    Me.lvwNamingFields.Items.Add("Grout Volume")
                    Me.lvwNamingFields.Items.Add("Joint Pass/Fail")

                ' Only the report name is offered, and only the report box accepts it.
                Case 2
                    Me.txtVideo.AllowDrop = False
                    Me.txtAttachment.AllowDrop = False
                    Me.txtReport.AllowDrop = True

                    Me.lvwNamingFields.Items.Add("Report Name")
            End Select

        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                  "Error", _
                  MessageBoxButtons.OK, _
                  MessageBoxIcon.Error)
        Finally
            ' Runs on every path, including the early exit, so the column width follows whatever
            ' the list now holds.
            Me.lvwNamingFields_Resize(Me, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the selected template's stored settings for one inspection type (0 runs, 1 manholes, 2
    ''' laterals), fills the date and time field lists from that table's schema, and then fills the
    ''' three convention boxes and moves on to the field-type step.
    ''' </summary>
    Private Sub cboInspectionType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboInspectionType.SelectedIndexChanged
        Dim DefaultDateField As String = ""
        Dim DefaultDateFormat As String = ""
        Dim DefaultTimeField As String = ""
        Dim DefaultTimeFormat As String = ""
        Dim MPEGFilter As String = ""
        Dim AttachFilter As String = ""
        Dim PDFFilter As String = ""
        Dim FilePath As String = ""
        Dim DBSchema As DataTable = Nothing

        Try

            Using New MouseCursor
                ' Resets every dependent control and does not touch cboFieldType's handler beyond
                ' setting its index to -1.
                If Me.lvwTemplates.SelectedItems.Count <= 0 OrElse Me.cboInspectionType.SelectedIndex < 0 Then
                    Me.cboDateField.SelectedIndex = -1
                    Me.cboDateField.Enabled = False
                    Me.cboTimeField.SelectedIndex = -1
                    Me.cboTimeField.Enabled = False
                    Me.cboDateFormat.SelectedIndex = -1
                    Me.cboDateFormat.Enabled = False
                    Me.cboTimeFormat.SelectedIndex = -1
                    Me.cboTimeFormat.Enabled = False
                    Me.cboFieldType.SelectedIndex = -1
                    Me.cboFieldType.Enabled = False
                    Me.lvwNamingFields.Items.Clear()
                    Me.txtVideo.Text = ""
                    Me.txtVideo.Enabled = False
                    Me.btnVideoDefault.Enabled = False
                    Me.txtAttachment.Text = ""
                    Me.txtAttachment.Enabled = False
                    Me.btnAttachmentDefault.Enabled = False
                    Me.txtReport.Text = ""
                    Me.txtReport.Enabled = False
                    Me.btnReportDefault.Enabled = False
                    Exit Sub
                End If


                FilePath = CType(Me.lvwTemplates.SelectedItems(0).Tag, String)

                ' Each type has its own set of variable names, and SaveSettingsToDB writes back to
                ' the same names, so reading and saving must change together.
                Select Case Me.cboInspectionType.SelectedIndex
                    Case 0
                        DefaultDateField = VariableData.GetVariable(FilePath, "DateField")
                        DefaultDateFormat = VariableData.GetVariable(FilePath, "DateFormat")
                        DefaultTimeField = VariableData.GetVariable(FilePath, "TimeField")
                        DefaultTimeFormat = VariableData.GetVariable(FilePath, "TimeFormat")
                        MPEGFilter = VariableData.GetVariable(FilePath, "MPEG Filter")
                        AttachFilter = VariableData.GetVariable(FilePath, "Attachment Filter")
                        PDFFilter = VariableData.GetVariable(FilePath, "PDF Filter")
                        DBSchema = GetTableSchema(FilePath, "Runs")
                    Case 1
                        DefaultDateField = VariableData.GetVariable(FilePath, "ManholeDateField")
                        DefaultDateFormat = VariableData.GetVariable(FilePath, "ManholeDateFormat")
                        DefaultTimeField = VariableData.GetVariable(FilePath, "ManholeTimeField")
                        DefaultTimeFormat = VariableData.GetVariable(FilePath, "ManholeTimeFormat")
                        MPEGFilter = VariableData.GetVariable(FilePath, "MH MPEG Filter")
                        AttachFilter = VariableData.GetVariable(FilePath, "MH Attachment Filter")
                        PDFFilter = VariableData.GetVariable(FilePath, "MH PDF Filter")
                        DBSchema = GetTableSchema(FilePath, "Manholes")
                    Case 2
                        DefaultDateField = VariableData.GetVariable(FilePath, "LateralDateField")
                        DefaultDateFormat = VariableData.GetVariable(FilePath, "LateralDateFormat")
                        DefaultTimeField = VariableData.GetVariable(FilePath, "LateralTimeField")
                        DefaultTimeFormat = VariableData.GetVariable(FilePath, "LateralTimeFormat")
                        MPEGFilter = VariableData.GetVariable(FilePath, "Lateral MPEG Filter")
                        AttachFilter = VariableData.GetVariable(FilePath, "Lateral Attachment Filter")
                        PDFFilter = VariableData.GetVariable(FilePath, "Lateral PDF Filter")
                        DBSchema = GetTableSchema(FilePath, "Connections")
                End Select

                ' An empty stored format falls back to "mm/dd/yyyy" and "h:mm AMPM", which are
                ' then matched against the lower-case format lists.
                If DefaultDateFormat.Length <= 0 Then DefaultDateFormat = "mm/dd/yyyy"
                If DefaultTimeFormat.Length <= 0 Then DefaultTimeFormat = "h:mm AMPM"
                Me.cboDateField.Items.Clear()
                Me.cboTimeField.Items.Clear()
                ' This exclusion list is shorter than the one in
                ' cboFieldType_SelectedIndexChanged, so ID columns such as RUNID can still appear
                ' here when their type qualifies.
                For Each ColToInsert As DataColumn In DBSchema.Columns
                    Select Case ColToInsert.ColumnName.ToUpper
                        Case "MPEGPATH"
                            Continue For
                        Case "VIDEO_FILE"
                            Continue For
                        Case "O_&_M_GRADING"
                            Continue For
                        Case "DISCNAME"
                            Continue For
                        Case "STRUCTURAL_GRADING"
                            Continue For
                        Case "GIS_MAP"
                            Continue For
                        Case "GROUPID"
                            Continue For
                        Case "VIDEOID"
                            Continue For
                    End Select

                    ' Only String and DateTime columns are listed, and each is offered as both a
                    ' date field and a time field.
                    Select Case True
                        Case ColToInsert.DataType.Equals(GetType(System.String)), ColToInsert.DataType.Equals(GetType(System.DateTime))
                            'Allow all strings or datetime fields to be in the filter
                            Me.cboDateField.Items.Add(ColToInsert.ColumnName)
                            Me.cboTimeField.Items.Add(ColToInsert.ColumnName)
                    End Select
                Next

                ' Items.Contains is an exact comparison. A stored field name that is absent or
                ' differs in letter case leaves the combo without a selection after the Clear
                ' above.
                If Me.cboDateField.Items.Contains(DefaultDateField) Then
                    Me.cboDateField.SelectedItem = DefaultDateField
                End If

                If Me.cboTimeField.Items.Contains(DefaultTimeField) Then
                    Me.cboTimeField.SelectedItem = DefaultTimeField
                End If

                Me.cboDateField.Enabled = True
                Me.cboTimeField.Enabled = True

                ' The stored format is lowered before lookup because both format lists hold only
                ' lower-case entries.
                If Me.cboTimeFormat.Items.Contains(DefaultTimeFormat.ToLower) Then
                    Me.cboTimeFormat.SelectedItem = DefaultTimeFormat.ToLower
                End If

                If Me.cboDateFormat.Items.Contains(DefaultDateFormat.ToLower) Then
                    Me.cboDateFormat.SelectedItem = DefaultDateFormat.ToLower
                End If

                Me.cboDateFormat.Enabled = True
                Me.cboTimeFormat.Enabled = True

                ' The field and format selections are made before the boxes are validated, because
                ' an empty stored filter is replaced by a default built from cboDateField and
                ' cboTimeField.
                Me.txtVideo.Text = MPEGFilter
                Me.txtVideo.Enabled = True
                Me.btnVideoDefault.Enabled = True
                Me.txtVideo_Validating(Me.txtVideo, Nothing)

                Me.txtAttachment.Text = AttachFilter
                Me.txtAttachment.Enabled = True
                Me.btnAttachmentDefault.Enabled = True
                Me.txtAttachment_Validating(Me.txtAttachment, Nothing)

                Me.txtReport.Text = PDFFilter
                Me.txtReport.Enabled = True
                Me.btnReportDefault.Enabled = True
                Me.txtReport_Validating(Me.txtReport, Nothing)

                ' The same pattern as in lvwTemplates_SelectedIndexChanged: the handler is called
                ' directly when the index will not change, otherwise setting 0 raises it.
                Me.cboFieldType.Enabled = True
                If Me.cboFieldType.SelectedIndex >= 0 Then
                    Me.cboFieldType_SelectedIndexChanged(Me, Nothing)
                Else
                    Me.cboFieldType.SelectedIndex = 0
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                 "Error", _
                 MessageBoxButtons.OK, _
                 MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Lets the user choose the staging folder. The choice is saved immediately under the same
    ''' Prefs value that Settings_Load reads.
    ''' </summary>
    Private Sub btnStaginPathBrowse_Click(sender As Object, e As EventArgs) Handles btnStaginPathBrowse.Click
        'Selects the folder that data is staged in.
        Dim BrowseDlg As FolderBrowserDialog = Nothing
        Try

            BrowseDlg = New FolderBrowserDialog

            With BrowseDlg

                .Description = "Select the folder for data to be staged in:"
                .RootFolder = Environment.SpecialFolder.Desktop

                'Set the starting point to the current value
                If String.IsNullOrEmpty(Me.txtStagingPath.Text) = False AndAlso Directory.Exists(Me.txtStagingPath.Text) Then
                    .SelectedPath = Me.txtStagingPath.Text
                End If


                .ShowNewFolderButton = True

                ' Exit Try skips the update but still runs Finally, which disposes the dialog.
                If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Try

                Me.txtStagingPath.Text = .SelectedPath
                ' The text box is updated before the registry write, so if writing under
                ' HKEY_LOCAL_MACHINE throws, the box shows the new path while the stored value
                ' keeps the old one.
                Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Northwind Systems\LorriLia Scan\Prefs", "StagingPath", Me.txtStagingPath.Text)
            End With

        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
               "Error", _
               MessageBoxButtons.OK, _
               MessageBoxIcon.Error)
        Finally
            If BrowseDlg Is Nothing = False Then BrowseDlg.Dispose()
            BrowseDlg = Nothing
        End Try
    End Sub
#End Region

#Region " Support Methods "
    ''' <summary>
    ''' Empties the data tables of a template file over a Jet OLE DB connection. The tables are
    ''' emptied in a fixed order, with Runs last.
    ''' </summary>
    Private Sub ClearTemplate(ByVal DBPath As String)
        Dim ADOCommand As OleDb.OleDbCommand
        Dim ADOConnection As OleDb.OleDbConnection = Nothing
        Dim DBPassword As String = "<database-password>"

        ADOCommand = Nothing

        Try
            ' The password is appended to the connection string as the Jet database password
            ' property before the connection is opened.
            ADOConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
            ADOConnection.ConnectionString &= ";Jet OLEDB:Database Password=" & DBPassword
            ADOConnection.Open()
            ' One command object is reused by changing CommandText. If any DELETE throws, the
            ' later ones are not run and the rows in those tables remain.
            ADOCommand = New OleDb.OleDbCommand("DELETE FROM Attachments", ADOConnection)
            ADOCommand.ExecuteNonQuery()
            ADOCommand.CommandText = "DELETE FROM Recovery"
            ADOCommand.ExecuteNonQuery()
            ADOCommand.CommandText = "DELETE FROM Details"
            ADOCommand.ExecuteNonQuery()
            ADOCommand.CommandText = "DELETE FROM MHRuns"
            ADOCommand.ExecuteNonQuery()
            ADOCommand.CommandText = "DELETE FROM RunsConns"
            ADOCommand.ExecuteNonQuery()
            ADOCommand.CommandText = "DELETE FROM Manholes"
            ADOCommand.ExecuteNonQuery()
            ADOCommand.CommandText = "DELETE FROM Connections"
            ADOCommand.ExecuteNonQuery()
            ADOCommand.CommandText = "DELETE FROM Runs"
            ADOCommand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
               "Error", _
               MessageBoxButtons.OK, _
               MessageBoxIcon.Error)
        Finally
            ' The command and the connection are disposed whether or not the deletes succeeded.
            If ADOCommand Is Nothing = False Then ADOCommand.Dispose()
            ADOCommand = Nothing
            If ADOConnection Is Nothing = False Then
                ADOConnection.Close()
                ADOConnection.Dispose()
            End If
            ADOConnection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes seven settings for the current inspection type and returns True only when the file
    ''' exists and every SetVariable call returned True.
    ''' </summary>
    Private Function SaveSettingsToDB(ByVal DBPath As String) As Boolean
        Dim success As Boolean = True

        Try
            ' A missing or empty path returns False without writing anything.
            If String.IsNullOrEmpty(DBPath) OrElse File.Exists(DBPath) = False Then Return False

            ' An inspection-type index outside 0 to 2 writes nothing and still returns True,
            ' because success starts as True.
            Select Case Me.cboInspectionType.SelectedIndex
                Case 0
                    ' And, unlike AndAlso, does not short-circuit, so every remaining SetVariable
                    ' call still runs after one fails, and only the combined result reports the
                    ' failure.
                    success = success And VariableData.SetVariable(DBPath, "DateField", CStr(Me.cboDateField.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "DateFormat", CStr(Me.cboDateFormat.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "TimeField", CStr(Me.cboTimeField.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "TimeFormat", CStr(Me.cboTimeFormat.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "MPEG Filter", Me.txtVideo.Text)
                    success = success And VariableData.SetVariable(DBPath, "Attachment Filter", Me.txtAttachment.Text)
                    success = success And VariableData.SetVariable(DBPath, "PDF Filter", Me.txtReport.Text)
                Case 1
                    success = success And VariableData.SetVariable(DBPath, "ManholeDateField", CStr(Me.cboDateField.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "ManholeDateFormat", CStr(Me.cboDateFormat.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "ManholeTimeField", CStr(Me.cboTimeField.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "ManholeTimeFormat", CStr(Me.cboTimeFormat.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "MH MPEG Filter", Me.txtVideo.Text)
                    success = success And VariableData.SetVariable(DBPath, "MH Attachment Filter", Me.txtAttachment.Text)
                    success = success And VariableData.SetVariable(DBPath, "MH PDF Filter", Me.txtReport.Text)
                Case 2
                    success = success And VariableData.SetVariable(DBPath, "LateralDateField", CStr(Me.cboDateField.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "LateralDateFormat", CStr(Me.cboDateFormat.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "LateralTimeField", CStr(Me.cboTimeField.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "LateralTimeFormat", CStr(Me.cboTimeFormat.SelectedItem))
                    success = success And VariableData.SetVariable(DBPath, "Lateral MPEG Filter", Me.txtVideo.Text)
                    success = success And VariableData.SetVariable(DBPath, "Lateral Attachment Filter", Me.txtAttachment.Text)
                    success = success And VariableData.SetVariable(DBPath, "Lateral PDF Filter", Me.txtReport.Text)
            End Select

            Return success

        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
               "Error", _
               MessageBoxButtons.OK, _
               MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds the runs naming convention from the template's point-field variables: the entry and
    ''' exit fields first, then the upstream and downstream fields, and otherwise only the selected
    ''' date and time fields.
    ''' </summary>
    Private Function GetDefaultNamingConvention(ByVal DBPath As String) As String
        Dim RunsSchema As DataTable = Nothing
        Dim DefaultFilter As String = ""
        Dim MapFromPointFieldName As String
        Dim MapToPointFieldName As String
        Dim LiveFromPointFieldName As String
        Dim LiveToPointFieldName As String
        Dim FilterFields(4) As String

        RunsSchema = GetTableSchema(DBPath, "Runs")
        ' An unreadable Runs schema gives "" right away, so btnReportDefault_Click then produces
        ' just "-({Report Name})".
        If RunsSchema Is Nothing Then Return ""

        '************************************************************************************
        '    Sets up the runs filter
        'MapFromPoint and MapToPoint are defined in the template and are the fields used for the runs filter 
        'LiveFromPointFieldName and LiveToPointFieldName are the fallback fields used for the runs filter
        '************************************************************************************

        MapFromPointFieldName = VariableData.GetVariable(DBPath, "EntryPointField")
        ' Each pair is used only when both names are non-empty and both columns exist in the Runs
        ' table.
        MapToPointFieldName = VariableData.GetVariable(DBPath, "ExitPointField")
        LiveFromPointFieldName = VariableData.GetVariable(DBPath, "USPointField")
        LiveToPointFieldName = VariableData.GetVariable(DBPath, "DSPointField")

        If String.IsNullOrEmpty(MapFromPointFieldName) = False And String.IsNullOrEmpty(MapToPointFieldName) = False Then
            'There is a valid Map From Point and Map To Point field defined in the template
            If RunsSchema.Columns.Contains(MapFromPointFieldName) = True And RunsSchema.Columns.Contains(MapToPointFieldName) = True Then
                'The defined MapFromPoint and MapToPoint fields exist in the table. Set the filter.
                FilterFields(0) = "{"
                FilterFields(1) = MapFromPointFieldName
                FilterFields(2) = "}-{"
                FilterFields(3) = MapToPointFieldName
                FilterFields(4) = "}"

                ' Entry and exit fields named US_MH and DS_MH give "{US_MH}-{DS_MH}", and a
                ' selected date field Date then adds " {Date}".
                DefaultFilter = String.Concat(FilterFields)
                If Me.cboDateField.SelectedItem Is Nothing = False Then DefaultFilter &= " {" & Me.cboDateField.SelectedItem & "}"
                If Me.cboTimeField.SelectedItem Is Nothing = False Then DefaultFilter &= " {" & Me.cboTimeField.SelectedItem & "}"

                Return DefaultFilter
            End If
        End If

        If String.IsNullOrEmpty(LiveFromPointFieldName) = False And String.IsNullOrEmpty(LiveToPointFieldName) = False Then
            'There is a valid Live From Point and Live To Point field defined in the template
            If RunsSchema.Columns.Contains(LiveFromPointFieldName) = True And RunsSchema.Columns.Contains(LiveToPointFieldName) = True Then
                'The defined Live From Point and Live To Point fields exist in the table. Set the filter.
                FilterFields(0) = "{"
                FilterFields(1) = LiveFromPointFieldName
                FilterFields(2) = "}-{"
                FilterFields(3) = LiveToPointFieldName
                FilterFields(4) = "}"

                DefaultFilter = String.Concat(FilterFields)
                If Me.cboDateField.SelectedItem Is Nothing = False Then DefaultFilter &= " {" & Me.cboDateField.SelectedItem & "}"
                If Me.cboTimeField.SelectedItem Is Nothing = False Then DefaultFilter &= " {" & Me.cboTimeField.SelectedItem & "}"

                Return DefaultFilter
            End If
        End If

        'Neither set of template fields was set or valid.  Use the date the inspection occurred as the start of the filter, since that
        'field [hopefully] always exists in the Runs table of every database.
        If Me.cboDateField.SelectedItem Is Nothing = False Then DefaultFilter &= " {" & Me.cboDateField.SelectedItem & "}"
        ' In this fallback DefaultFilter starts empty, so with only the date field Date selected
        ' the result is " {Date}", beginning with a space.
        If Me.cboTimeField.SelectedItem Is Nothing = False Then DefaultFilter &= " {" & Me.cboTimeField.SelectedItem & "}"

        Return DefaultFilter
    End Function

    ''' <summary>
    ''' Reports whether CurrentIndex falls inside a {Field} token, returning its start and full
    ''' length through the ByRef parameters. On False, StartIndex is -1 and Length is 0.
    ''' </summary>
    Private Function InField(ByVal Data As String, ByVal CurrentIndex As Integer, ByRef StartIndex As Integer, ByRef Length As Integer) As Boolean
        Dim Result As Boolean = False
        StartIndex = -1
        Length = 0

        ' Negative indexes and indexes at or past the end return False, so callers that pass
        ' SelectionStart - 1 at position 0, or an index past the text, get no token.
        If CurrentIndex < 0 Then Return False
        If CurrentIndex >= Data.Length Then Return False

        ' Scans backward over the characters before CurrentIndex. A "}" found first means the
        ' index is outside any token, and a "{" found first marks the start. For "{A}-{B}" at
        ' index 4, the backward scan meets "}" first, so the position just before "{B}" does not
        ' count as inside it.
        Dim LeadingChars() As Char = Data.Substring(0, CurrentIndex).ToCharArray()
        For CharIndex As Integer = LeadingChars.Length - 1 To 0 Step -1
            Dim ch As Char = LeadingChars(CharIndex)
            If ch = "}"c Then
                Result = False
                Exit For
            ElseIf ch = "{"c Then
                StartIndex = CharIndex
                Result = True
                Exit For
            End If
        Next

        ' Then scans forward from CurrentIndex itself. A "{" before any "}" means an unclosed
        ' token and gives False.
        If Result = True Then
            Result = False
            For CharIndex As Integer = 0 To Data.Substring(CurrentIndex).Length - 1
                Dim ch As Char = Data.Substring(CurrentIndex)(CharIndex)
                If ch = "}"c Then
                    Result = True
                    ' For "{A}-{B}" and index 1, StartIndex is 0 and "}" is found at forward
                    ' offset 1, so Length = 1 + 1 - 0 + 1 = 3, covering "{A}".
                    Length = CharIndex + CurrentIndex - StartIndex + 1
                    Exit For
                ElseIf ch = "{"c Then
                    Result = False
                    Exit For
                End If
            Next
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns an empty DataTable with only the column definitions of one table, or Nothing after
    ''' showing an error box when the file or table cannot be opened.
    ''' </summary>
    Private Function GetTableSchema(ByVal DBPath As String, ByVal TableName As String) As DataTable
        Dim ADOCommand As OleDb.OleDbCommand
        Dim ADOConnection As OleDb.OleDbConnection = Nothing
        Dim DBPassword As String = "<database-password>"
        Dim adapter As OleDb.OleDbDataAdapter
        Dim Schema As DataTable

        ADOCommand = Nothing
        adapter = Nothing

        Try
            ADOConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
            ADOConnection.ConnectionString &= ";Jet OLEDB:Database Password=" & DBPassword
            ADOConnection.Open()

            ' TableDirect treats the command text as a table name, so TableName is used as given,
            ' not as a query.
            ADOCommand = New OleDb.OleDbCommand(TableName, ADOConnection)
            ADOCommand.CommandType = System.Data.CommandType.TableDirect

            With ADOCommand
                adapter = New OleDb.OleDbDataAdapter(ADOCommand)
                Schema = New DataTable()
                ' FillSchema with SchemaType.Source loads column names and types without reading
                ' any rows. Returning inside the Try still runs Finally, which disposes the
                ' adapter, command and connection.
                adapter.FillSchema(Schema, SchemaType.Source)
                Return Schema
            End With
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodInfo.GetCurrentMethod.Name & "]:" & vbCrLf & ex.ToString, _
                "Error", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
            ' Callers must check for Nothing. GetDefaultNamingConvention does, while the two combo
            ' handlers go straight to .Columns.
            Return Nothing
        Finally
            If adapter Is Nothing = False Then
                adapter.Dispose()
                adapter = Nothing
            End If
            If ADOCommand Is Nothing = False Then ADOCommand.Dispose()
            ADOCommand = Nothing
            If ADOConnection Is Nothing = False Then
                ADOConnection.Close()
                ADOConnection.Dispose()
            End If
            ADOConnection = Nothing
        End Try
    End Function
#End Region

End Class
End Namespace
