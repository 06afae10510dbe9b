' Lets the user pair fields of feature layers in an ArcGIS map document with columns of a
' customer's Jet database, and stores those pairs in the application settings per customer and per
' map file name. Loading the form selects a customer and sets the map path, and those change
' events call FillTables and FillMappings. Their combo selections in turn fire the handlers that
' list the source and destination fields. Link and Unlink edit the pending pair list and set the
' dirty flag, which the customer change, map change and Cancel handlers check before discarding
' edits. OK rewrites the stored pairs for the current map, while checking a source field stores it
' at once as the customer's default field for that layer.
Imports OleDb
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports System.IO

Friend Class FieldMapping

    ' Accessible from outside
    Friend Property MapControl() As GISMap
        Get

            Return Me._MapControl
        End Get
        Set(ByVal value As GISMap)
            Me._MapControl = value
        End Set
    End Property
    ''' <summary>
    ''' Map control whose layers supply the source tables and fields and whose document file name
    ''' seeds the source map path; when Nothing, no source tables are listed and OK saves nothing.
    ''' </summary>
    Private _MapControl As GISMap = Nothing

    Friend Property CustomerName() As String
        Get
            Return _CustomerName
        End Get
        Set(ByVal value As String)
            _CustomerName = value
        End Set
    End Property
    ''' <summary>
    ''' Compared case-insensitively with the saved customer names; while empty, no mappings,
    ''' destination tables or default headings are read or written.
    ''' </summary>
    Private _CustomerName As String = ""

    ' Private only within this form
    Private mbolDirty As Boolean = False
    ''' <summary>
    ''' Stays False until Load has restored position and size, so the Move and Resize events raised
    ''' by that restore do not overwrite the saved geometry. mbolDirty above is set by Link and
    ''' Unlink and cleared when the customer or map changes.
    ''' </summary>
    Private mbolResizeSave As Boolean = False

    ''' <summary>
    ''' Lists the stored pairs for the current customer and for the map whose file name without
    ''' extension matches the saved map name, case-insensitively; for example "D:\Data\Sewer.mxd"
    ''' matches a mapping named "sewer". Only the first matching customer and first matching mapping
    ''' are used.
    ''' </summary>
    Private Sub FillMappings()
        Try
            Me.lvwMappings.Items.Clear()
            If String.IsNullOrEmpty(txtSourceMap.Text) Then Exit Sub
            If String.IsNullOrEmpty(Me.CustomerName) Then Exit Sub
            Dim itm As ListViewItem = Nothing
            For intIndex As Integer = 0 To My.Settings.CustomerSettings.Count - 1
                If Me.CustomerName.ToUpper = My.Settings.CustomerSettings.Item(intIndex).CustomerName.ToUpper Then
                    For Each map As Mapping In My.Settings.CustomerSettings.Item(intIndex).Mappings
                        If map.MapName.ToUpper = Path.GetFileNameWithoutExtension(Me.txtSourceMap.Text).ToUpper Then
                            For Each field As Pair In map.Fields
                                ' The item key joins both values as "MapValue-CustomerValue", the
                                ' same form cmdLink_Click builds, and the map value is the visible
                                ' first column.
                                itm = Me.lvwMappings.Items.Add(field.MapValue & "-" & field.CustomerValue, field.MapValue, "")
                                itm.SubItems.Add(field.CustomerValue)
                                itm = Nothing
                            Next
                            ' Exit Sub still runs the Finally block, so the columns are resized
                            ' whichever way the method ends.
                            Exit Sub
                        End If
                    Next
                    Exit Sub
                End If
            Next
        Catch ex As Exception
        Finally
            ' With items the columns fit their text; with none they fit the header captions.
            If Me.lvwMappings.Items.Count > 0 Then
                Me.lvwMappings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Else
                Me.lvwMappings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both table combos and clears both field lists, then selects an entry in each combo
    ''' so their SelectedIndexChanged handlers load the matching fields.
    ''' </summary>
    Private Sub FillTables()
        Dim ocnDB As OleDbConnection = Nothing
        Dim odtTables As DataTable = Nothing
        Dim strCustomerDB As String = ""
        Dim uid As ESRI.ArcGIS.esriSystem.UID = Nothing
        Dim enumLayer As IEnumLayer = Nothing
        Dim flayer As IFeatureLayer = Nothing

        Try
            Me.cboSourceTables.Items.Clear()
            Me.cboDestinationTables.Items.Clear()
            Me.lvwSourceFields.Items.Clear()
            Me.lvwDestinationFields.Items.Clear()

            ' Add source tables from the map
            If Not Me.MapControl Is Nothing Then
                uid = New ESRI.ArcGIS.esriSystem.UID
                ' The UID value is the IFeatureLayer interface GUID in braces, so the Layers call
                ' returns only feature layers; the True argument also walks into group layers.
                uid.Value = "{" & GetType(IFeatureLayer).GUID.ToString & "}"
                enumLayer = Me.MapControl.ctlESRIMap.Map.Layers(uid, True)
                ' Exit Try jumps to the Finally block, so a missing layer enumerator also skips
                ' the destination-table fill below.
                If enumLayer Is Nothing Then Exit Try
                enumLayer.Reset()
                flayer = CType(enumLayer.Next, IFeatureLayer)
                Do Until flayer Is Nothing
                    ' Only selectable, visible layers with a feature class are offered; the
                    ' feature-class alias is shown when set, else the layer name, and
                    ' cboSourceTables_SelectedIndexChanged matches on either.
                    If flayer.Selectable And flayer.Visible And Not flayer.FeatureClass Is Nothing Then
                        If String.IsNullOrEmpty(flayer.FeatureClass.AliasName) Then
                            Me.cboSourceTables.Items.Add(flayer.Name)
                        Else
                            Me.cboSourceTables.Items.Add(flayer.FeatureClass.AliasName)
                        End If
                    End If
                    flayer = CType(enumLayer.Next, IFeatureLayer)
                Loop
                enumLayer = Nothing
            End If

            'Add destination tables from the database
            If Not String.IsNullOrEmpty(Me.CustomerName) Then
                ' Get customer database path
                For intIndex As Integer = 0 To My.Settings.CustomerSettings.Count - 1
                    ' Only the first customer whose name matches case-insensitively supplies the
                    ' database path.
                    If Me.CustomerName.ToUpper = My.Settings.CustomerSettings.Item(intIndex).CustomerName.ToUpper Then
                        strCustomerDB = My.Settings.CustomerSettings.Item(intIndex).DBPath
                        Exit For
                    End If
                Next
            End If
            If Not String.IsNullOrEmpty(strCustomerDB) Then
                ' If the path is empty or the file is missing, the destination combo stays empty
                ' and no connection is opened.
                If File.Exists(strCustomerDB) Then
                    ' Open Database
                    ocnDB = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strCustomerDB & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
                    ocnDB.Open()

                    ' Get all tables
                    odtTables = ocnDB.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                    ' The schema query above restricts by table type "TABLE", which leaves out
                    ' views and system tables; of those, only the three names below are offered,
                    ' compared in upper case but added with the database's own spelling.
                    For Each row As DataRow In odtTables.Rows
                        Select Case row("TABLE_NAME").ToString.ToUpper
                            Case "RUNS", "MANHOLES", "CONNECTIONS"
                                Me.cboDestinationTables.Items.Add(row("TABLE_NAME").ToString)
                        End Select
                    Next

                End If
            End If

            ' Setting the index raises cboSourceTables_SelectedIndexChanged, which fills the
            ' source field list.
            If Me.cboSourceTables.Items.Count > 0 Then Me.cboSourceTables.SelectedIndex = 0

            If Me.cboDestinationTables.Items.Count > 0 Then
                Try
                    ' Setting Text selects the item whose text matches "Runs" if there is one;
                    ' otherwise SelectedIndex stays -1 and the first table is chosen. Either
                    ' selection raises cboDestinationTables_SelectedIndexChanged to list its
                    ' columns.
                    Me.cboDestinationTables.Text = "Runs"
                    If Me.cboDestinationTables.SelectedIndex < 0 Then Me.cboDestinationTables.SelectedIndex = 0
                Catch ex As Exception
                    Me.cboDestinationTables.SelectedIndex = 0
                End Try
            End If

        Catch ex As Exception
        Finally
            ' The schema table and the connection are released here whether the fill finished,
            ' exited early or failed.
            If Not odtTables Is Nothing Then odtTables.Dispose()
            odtTables = Nothing

            If Not ocnDB Is Nothing Then
                If ocnDB.State <> ConnectionState.Closed Then ocnDB.Close()
                ocnDB.Dispose()
            End If
            ocnDB = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Lets the user pick a new map document after confirming that unsaved links may be lost; No is
    ''' the default button.
    ''' </summary>
    Private Sub cmdSourceMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSourceMap.Click
        Dim dlg As OpenFileDialog = Nothing
        Try
            If mbolDirty Then
                If MessageBox.Show("Changing the source map will clear any changes made." & ControlChars.NewLine & "Do you want to continue?", "Lose Changes", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If
            ' The flag is cleared before the dialog opens, so it stays cleared even if the user
            ' then cancels the file dialog.
            mbolDirty = False

            dlg = New OpenFileDialog
            With dlg
                .AddExtension = False
                .CheckFileExists = True 'Require file to exist
                .Filter = "ArcMap Document (*.msd ; *.mxd)|*.msd;*.mxd|All Files (*.*)|*.*"
                .FilterIndex = 0
                If Not String.IsNullOrEmpty(Me.txtSourceMap.Text) Then
                    Try
                        ' GetDirectoryName throws on a path with invalid characters; such a path
                        ' just leaves the dialog at its default folder.
                        .InitialDirectory = IO.Path.GetDirectoryName(Me.txtSourceMap.Text)
                    Catch ex As Exception
                    End Try
                End If
                .Multiselect = False
                .ShowReadOnly = False
                .Title = "Locate Source Map"

                ' Show the dialog and if the user selects OK then return their selection
                If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    ' Assigning the text raises txtSourceMap_TextChanged, which reloads tables and
                    ' stored mappings for the new map.
                    Me.txtSourceMap.Text = .FileName
                End If

            End With
        Catch ex As Exception
        Finally
            If Not dlg Is Nothing Then dlg.Dispose()
            dlg = Nothing
        End Try
    End Sub

    Private Sub cmdUnlink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnlink.Click
        Try
            ' A click is ignored unless Fields_SelectedIndexChanged has enabled the button, which
            ' it does only while a mapping is selected.
            If Not Me.cmdUnlink.Enabled Then Exit Sub
            ' Only the first selected mapping is removed.
            Me.lvwMappings.Items.Remove(Me.lvwMappings.SelectedItems(0))
            Me.lvwMappings.SelectedItems.Clear()
            mbolDirty = True
        Catch ex As Exception
        Finally
            If Me.lvwMappings.Items.Count > 0 Then
                Me.lvwMappings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            Else
                Me.lvwMappings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            End If
        End Try
    End Sub

    Private Sub cmdLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLink.Click
        Dim itm As ListViewItem = Nothing
        Try
            ' The button is enabled only while both field lists have a selection, so
            ' SelectedItems(0) below exists on both sides.
            If Not Me.cmdLink.Enabled Then Exit Sub
            ' Builds qualified "Table.Field" names from the combos and selected fields. For
            ' example, source "Pipes" field "DIAM" and destination "Runs" field "Diameter" give
            ' text "Pipes.DIAM", sub-item "Runs.Diameter" and key "Pipes.DIAM-Runs.Diameter", the
            ' same layout FillMappings reads back.
            itm = Me.lvwMappings.Items.Add(Me.cboSourceTables.Text & "." & Me.lvwSourceFields.SelectedItems(0).Text & "-" & Me.cboDestinationTables.Text & "." & Me.lvwDestinationFields.SelectedItems(0).Text, Me.cboSourceTables.Text & "." & Me.lvwSourceFields.SelectedItems(0).Text, "")
            itm.SubItems.Add(Me.cboDestinationTables.Text & "." & Me.lvwDestinationFields.SelectedItems(0).Text)
            itm.Selected = True
            itm = Nothing
            Me.lvwMappings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            mbolDirty = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the pending pairs under the current customer for the map file name without extension,
    ''' replacing any stored fields for that map, then closes.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' Save CustomerMapping info
        Dim bolAdded As Boolean = False
        Try
            ' These early exits still pass through Finally, so the dialog closes with OK even when
            ' nothing was saved.
            If Me.MapControl Is Nothing Then Exit Sub
            If String.IsNullOrEmpty(Me.CustomerName) Then Exit Sub
            If String.IsNullOrEmpty(Me.txtSourceMap.Text) Then Exit Sub
            For intIndex As Integer = 0 To My.Settings.CustomerSettings.Count - 1
                If CustomerName.ToUpper = My.Settings.CustomerSettings.Item(intIndex).CustomerName.ToUpper Then
                    ' In each mapping for the customer
                    Do
                        For maps As Integer = 0 To My.Settings.CustomerSettings(intIndex).Mappings.Count - 1
                            If My.Settings.CustomerSettings(intIndex).Mappings(maps).MapName.ToUpper = Path.GetFileNameWithoutExtension(Me.txtSourceMap.Text).ToUpper Then
                                'Map already exists
                                bolAdded = True
                                ' Clearing first makes the stored fields exactly the list view
                                ' rows, so unlinked pairs disappear from the settings.
                                My.Settings.CustomerSettings(intIndex).Mappings(maps).Fields.Clear()
                                My.Settings.Save()
                                For Each itm As ListViewItem In Me.lvwMappings.Items
                                    Dim field As Pair = New Pair
                                    ' Each row's text is the map-side value and its second column
                                    ' the customer-side value, matching how FillMappings rebuilds
                                    ' the rows.
                                    field.MapValue = itm.Text
                                    field.CustomerValue = itm.SubItems(1).Text
                                    My.Settings.CustomerSettings(intIndex).Mappings(maps).Fields.Add(field)
                                    My.Settings.Save()
                                    field = Nothing
                                Next
                                My.Settings.Save()
                                Exit For ' Already exists.  Fields cleared and resaved.
                            End If
                        Next

                        If Not bolAdded Then
                            ' Mapping was not found, add it
                            Dim map As Mapping = New Mapping
                            map.MapName = Path.GetFileNameWithoutExtension(Me.txtSourceMap.Text)
                            My.Settings.CustomerSettings(intIndex).Mappings.Add(map)
                            My.Settings.Save()
                            map = Nothing
                        End If
                    Loop Until bolAdded
                    Exit For
                End If
            Next

        Catch ex As Exception
        Finally
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Asks before discarding unsaved links. Yes saves through OK_Button_Click, which also closes
    ''' the form; Cancel keeps the form open; No closes without saving. Cancel is the default
    ''' button.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Try
            If mbolDirty Then
                Select Case MessageBox.Show("You have not saved changes.  Do you wish to save changes now?", "Save Changes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                    Case System.Windows.Forms.DialogResult.Yes
                        Me.OK_Button.PerformClick()
                        Exit Sub
                    ' Resetting DialogResult to None stops the form from closing on this click.
                    Case System.Windows.Forms.DialogResult.Cancel
                        ' Keep the dialog open
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                End Select
            End If

            ' Also reached when nothing is dirty.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores the saved position and size, fills the customer combo and sets the source map path;
    ''' the last two raise the change handlers that load all lists.
    ''' </summary>
    Private Sub FieldMapping_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try

            ' Get values from saved settings
            If My.Settings.FieldMappingLastPosition <> New Drawing.Point(0, 0) Then
                Dim bounds As New Rectangle(My.Settings.FieldMappingLastPosition, Me.Size)

                ' If on screen, restore to last position; otherwise center it on screen
                Dim found As Boolean = False
                For Each scr As Screen In Screen.AllScreens
                    ' The whole saved rectangle must fit inside one screen's working area;
                    ' otherwise the form is centred on the primary screen. For example, a
                    ' 1920-wide screen and an 800-wide form give X = (1920 - 800) / 2 = 560.
                    If scr.WorkingArea.Contains(bounds) Then
                        Me.Location = My.Settings.FieldMappingLastPosition
                        found = True
                        Exit For
                    End If
                Next scr
                If Not found Then
                    Me.Location = New Point((My.Computer.Screen.Bounds.Width - Me.Size.Width) / 2, (My.Computer.Screen.Bounds.Height - Me.Size.Height) / 2)
                End If

            Else
                Me.Location = New Point((My.Computer.Screen.Bounds.Width - Me.Size.Width) / 2, (My.Computer.Screen.Bounds.Height - Me.Size.Height) / 2)
            End If

            ' The size is restored after the position check, so the check above tests the current
            ' form size rather than the saved one.
            Me.Size = My.Settings.FieldMappingLastSize
            ' From here on, Move and Resize events save the geometry.
            mbolResizeSave = True

            Me.Icon = My.Resources.earth

            Me.cboCustomer.Items.Clear()
            'Fill customer list
            For Each custset As CustomerSettings In My.Settings.CustomerSettings
                Me.cboCustomer.Items.Add(custset.CustomerName)
                ' The customer passed in through CustomerName is preselected, compared
                ' case-insensitively; otherwise the first customer is chosen below. Each selection
                ' raises cboCustomer_SelectedIndexChanged.
                If custset.CustomerName.ToUpper = Me.CustomerName.ToUpper Then
                    Me.cboCustomer.SelectedIndex = Me.cboCustomer.Items.Count - 1
                End If
            Next

            If Me.cboCustomer.Items.Count > 0 And Me.cboCustomer.SelectedIndex < 0 Then
                Me.cboCustomer.SelectedIndex = 0
            End If

            If Not Me.MapControl Is Nothing Then
                ' Set after the customer so that txtSourceMap_TextChanged has a customer when it
                ' loads the mappings.
                Me.txtSourceMap.Text = Me.MapControl.ctlESRIMap.DocumentFilename
            Else
                Me.txtSourceMap.Text = ""
            End If

        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the labels and link buttons centred in the splitter's first panel and records the
    ''' window geometry.
    ''' </summary>
    Private Sub FieldMapping_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize, Me.Move
        ' Me.Resize covers resizing and maximize/minimize of the window.  Move covers the window moving.
        On Error Resume Next ' Window may not be in a resizable state yet

        ' Re-center buttons in the panel
        Me.lblTables.Left = (Me.spltFields.Panel1.Width / 2) - (Me.lblTables.Width / 2)
        ' Each control's Left is half the panel width minus half its own width, e.g. a 200 pixel
        ' panel and an 80 pixel button give 60.
        Me.lblFields.Left = (Me.spltFields.Panel1.Width / 2) - (Me.lblFields.Width / 2)
        Me.cmdLink.Left = (Me.spltFields.Panel1.Width / 2) - (Me.cmdLink.Width / 2)
        Me.cmdUnlink.Left = (Me.spltFields.Panel1.Width / 2) - (Me.cmdUnlink.Width / 2)


        ' Only a normal window state is saved, so a maximised or minimised size never becomes the
        ' restored size.
        If Me.WindowState = FormWindowState.Normal And mbolResizeSave Then
            My.Settings.FieldMappingLastPosition = Me.Location
            My.Settings.FieldMappingLastSize = Me.Size
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Switching customer discards unsaved links after confirmation, then resolves the customer's
    ''' stored spelling and reloads tables and mappings.
    ''' </summary>
    Private Sub cboCustomer_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCustomer.SelectedIndexChanged
        Try
            If mbolDirty Then
                If MessageBox.Show("Changing the customer will clear any changes made." & ControlChars.NewLine & "Do you want to continue?", "Lose Changes", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    ' The handler is detached while the selection is put back to the previous
                    ' customer, so the reset does not ask again; Finally reattaches it even if the
                    ' reset fails.
                    RemoveHandler Me.cboCustomer.SelectedIndexChanged, AddressOf cboCustomer_SelectedIndexChanged
                    Try
                        Me.cboCustomer.SelectedIndex = Me.cboCustomer.FindStringExact(Me.CustomerName)
                    Finally
                        AddHandler Me.cboCustomer.SelectedIndexChanged, AddressOf cboCustomer_SelectedIndexChanged
                    End Try
                    Exit Sub
                End If
            End If
            ' Cleared only on the continue path.
            mbolDirty = False
            Me.cboDestinationTables.Items.Clear()
            ' With no customer text, only the destination combo is cleared.
            If Me.cboCustomer.Text.Length <= 0 Then Exit Sub

            ' Validate if custom exists for orginal map
            For Each custset As CustomerSettings In My.Settings.CustomerSettings
                If custset.CustomerName.ToUpper = Me.cboCustomer.Text.ToUpper Then
                    ' CustomerName takes the stored spelling; if no saved customer matches, it
                    ' keeps its previous value.
                    Me.CustomerName = custset.CustomerName
                    Exit For
                End If
            Next

            ' Fill source map boxes with orientation tables
            FillTables()
            FillMappings()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs whenever the map path changes, whether from Load, the file dialog or typing.
    ''' </summary>
    Private Sub txtSourceMap_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSourceMap.TextChanged
        Try
            ' Validate if custom exists for orginal map
            If Not String.IsNullOrEmpty(Me.CustomerName) Then
                'Make sure the array is allocated
                For intIndex As Integer = 0 To My.Settings.CustomerSettings.Count - 1
                    ' Allocates an empty Mappings list for the customer once, so the mapping loops
                    ' in FillMappings and OK_Button_Click have a list to walk; an existing list is
                    ' left as is.
                    If Me.CustomerName.ToUpper = My.Settings.CustomerSettings.Item(intIndex).CustomerName.ToUpper Then
                        If Not My.Settings.CustomerSettings.Item(intIndex).Mappings Is Nothing Then Exit For
                        ' Initialize the list
                        My.Settings.CustomerSettings.Item(intIndex).Mappings = New List(Of Mapping)
                        My.Settings.Save()
                        Exit For
                    End If
                Next
            End If

            If Not Me.MapControl Is Nothing Then
                ' The map control receives the new path before FillTables reads its layers.
                Me.MapControl.MXDFile = Me.txtSourceMap.Text
            End If

            ' Fill source map boxes with orientation tables
            FillTables()
            FillMappings()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Checking a source field stores it immediately as the customer's default field for the
    ''' selected source table and leaves only that field checked.
    ''' </summary>
    Private Sub lvwSourceFields_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lvwSourceFields.ItemChecked
        Dim bolAdded As Boolean = False
        Try

            If e.Item.Checked Then
                If Not String.IsNullOrEmpty(Me.CustomerName) Then
                    For intIndex As Integer = 0 To My.Settings.CustomerSettings.Count - 1
                        If Me.CustomerName.ToUpper = My.Settings.CustomerSettings.Item(intIndex).CustomerName.ToUpper Then
                            ' Same two-pass pattern as OK_Button_Click: a missing heading for this
                            ' table is appended with only LayerName set, and the next pass finds
                            ' it and sets FieldName.
                            Do
                                For defHead As Integer = 0 To My.Settings.CustomerSettings(intIndex).DefaultGISFeatureHeadings.Count - 1
                                    If Me.cboSourceTables.Text.ToUpper = My.Settings.CustomerSettings(intIndex).DefaultGISFeatureHeadings.Item(defHead).LayerName.ToUpper Then
                                        bolAdded = True
                                        My.Settings.CustomerSettings(intIndex).DefaultGISFeatureHeadings.Item(defHead).FieldName = e.Item.Text
                                        My.Settings.Save()
                                        Exit For
                                    End If
                                Next

                                If Not bolAdded Then
                                    Dim defHead As GISFeatureHeading = New GISFeatureHeading
                                    defHead.LayerName = Me.cboSourceTables.Text
                                    My.Settings.CustomerSettings(intIndex).DefaultGISFeatureHeadings.Add(defHead)
                                    My.Settings.Save()
                                    defHead = Nothing
                                End If
                            Loop Until bolAdded
                            Exit For

                        End If
                    Next
                End If

                ' Unchecking the other items raises this handler again with Checked False, which
                ' skips all the work above, so only the clicked field stays checked.
                For Each itm As ListViewItem In Me.lvwSourceFields.Items
                    If e.Item.Index <> itm.Index Then itm.Checked = False
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all three lists; Link needs a selection on both sides, Unlink a selected mapping.
    ''' </summary>
    Private Sub Fields_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvwDestinationFields.SelectedIndexChanged, lvwMappings.SelectedIndexChanged, lvwSourceFields.SelectedIndexChanged
        Try
            Me.cmdLink.Enabled = Me.lvwDestinationFields.SelectedItems.Count > 0 And Me.lvwSourceFields.SelectedItems.Count > 0
            Me.cmdUnlink.Enabled = Me.lvwMappings.SelectedItems.Count > 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lists the columns of the selected destination table from the customer's database.
    ''' </summary>
    Private Sub cboDestinationTables_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDestinationTables.SelectedIndexChanged
        Dim odtFields As DataTable = Nothing
        Dim ocnDB As OleDbConnection = Nothing
        Dim strDBPath As String = ""
        Try
            Me.lvwDestinationFields.Items.Clear()
            If Me.cboDestinationTables.SelectedIndex < 0 Then Exit Sub

            ' Get selected database path
            If String.IsNullOrEmpty(Me.CustomerName) Then Exit Sub ' No customer
            For intIndex As Integer = 0 To My.Settings.CustomerSettings.Count - 1
                If Me.CustomerName.ToUpper = My.Settings.CustomerSettings.Item(intIndex).CustomerName.ToUpper Then
                    strDBPath = My.Settings.CustomerSettings.Item(intIndex).DBPath
                    Exit For
                End If
            Next
            If String.IsNullOrEmpty(strDBPath) Then Exit Sub
            If Not IO.File.Exists(strDBPath) Then Exit Sub

            ' Open Database
            ocnDB = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPath & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            ocnDB.Open()

            ' Fill columns into listview
            odtFields = ocnDB.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Me.cboDestinationTables.SelectedItem.ToString, Nothing})

            ' The restriction array above filters the column schema by table name only, leaving
            ' catalog, schema and column unrestricted; blank column names are skipped.
            For Each row As DataRow In odtFields.Rows
                If Not String.IsNullOrEmpty(row("COLUMN_NAME").ToString) Then Me.lvwDestinationFields.Items.Add(row("COLUMN_NAME").ToString)
            Next
            Me.lvwDestinationFields.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

        Catch ex As Exception
        Finally
            If Not odtFields Is Nothing Then odtFields.Dispose()
            odtFields = Nothing

            If Not ocnDB Is Nothing Then
                If ocnDB.State <> ConnectionState.Closed Then ocnDB.Close()
                ocnDB.Dispose()
            End If
            ocnDB = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first feature layer whose layer name or feature-class alias matches the selected
    ''' source table case-insensitively, lists its fields and checks the one saved as the customer's
    ''' default for that layer.
    ''' </summary>
    Private Sub cboSourceTables_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSourceTables.SelectedIndexChanged
        Dim uid As ESRI.ArcGIS.esriSystem.UID = Nothing
        Dim enumLayer As IEnumLayer = Nothing
        Dim flayer As IFeatureLayer = Nothing

        Dim bolFound As Boolean
        Dim strAliasName As String
        Dim strName As String
        Try
            Me.lvwSourceFields.Items.Clear()

            If Me.cboSourceTables.SelectedIndex < 0 Then Exit Sub
            If Me.MapControl Is Nothing Then Exit Sub

            uid = New ESRI.ArcGIS.esriSystem.UID
            uid.Value = "{" & GetType(IFeatureLayer).GUID.ToString & "}"
            enumLayer = Me.MapControl.ctlESRIMap.Map.Layers(uid, True)
            If enumLayer Is Nothing Then Exit Sub
            enumLayer.Reset()

            flayer = CType(enumLayer.Next, IFeatureLayer)
            Do Until flayer Is Nothing
                strName = flayer.Name
                strAliasName = ""
                ' A layer without a reachable feature class throws here; its alias is then treated
                ' as empty and only its layer name can match.
                Try
                    strAliasName = flayer.FeatureClass.AliasName
                Catch ex As Exception
                    strAliasName = ""
                End Try

                bolFound = False
                If Not String.IsNullOrEmpty(strName) AndAlso strName.ToUpper = Me.cboSourceTables.SelectedItem.ToString.ToUpper Then bolFound = True
                If Not String.IsNullOrEmpty(strAliasName) AndAlso strAliasName.ToUpper = Me.cboSourceTables.SelectedItem.ToString.ToUpper Then bolFound = True

                If bolFound Then
                    Dim strFieldName As String
                    Dim strAliasFieldName As String
                    For intIndex As Integer = 0 To flayer.FeatureClass.Fields.FieldCount - 1
                        strFieldName = flayer.FeatureClass.Fields.Field(intIndex).Name
                        strAliasFieldName = flayer.FeatureClass.Fields.Field(intIndex).AliasName

                        ' As with tables, the field alias is shown when set, else the field name.
                        If String.IsNullOrEmpty(strAliasFieldName) Then
                            Me.lvwSourceFields.Items.Add(strFieldName)
                        Else
                            Me.lvwSourceFields.Items.Add(strAliasFieldName)
                        End If

                        If Not String.IsNullOrEmpty(Me.CustomerName) Then
                            For myind As Integer = 0 To My.Settings.CustomerSettings.Count - 1
                                If Me.CustomerName.ToUpper = My.Settings.CustomerSettings.Item(myind).CustomerName.ToUpper Then
                                    If Not My.Settings.CustomerSettings.Item(myind).DefaultGISFeatureHeadings Is Nothing Then
                                        For Each defGISHead As GISFeatureHeading In My.Settings.CustomerSettings.Item(myind).DefaultGISFeatureHeadings
                                            ' A saved heading matches if its layer name equals
                                            ' either the layer name or the alias, and its field
                                            ' equals either the field alias or the name. Checking
                                            ' the item raises lvwSourceFields_ItemChecked, which
                                            ' re-saves the same default and unchecks the others.
                                            If defGISHead.LayerName.ToUpper = strName.ToUpper Or defGISHead.LayerName.ToUpper = strAliasName.ToUpper Then
                                                If (defGISHead.FieldName.ToUpper = strAliasFieldName.ToUpper) Or (defGISHead.FieldName.ToUpper = strFieldName.ToUpper) Then
                                                    Me.lvwSourceFields.Items(Me.lvwSourceFields.Items.Count - 1).Checked = True
                                                End If
                                            End If
                                        Next
                                    End If
                                    Exit For
                                End If
                            Next

                        End If

                    Next
                    ' Only the first matching layer is listed.
                    Exit Do
                End If
                flayer = CType(enumLayer.Next, IFeatureLayer)
            Loop
            enumLayer = Nothing

            Me.lvwSourceFields.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
        End Try
    End Sub

End Class
