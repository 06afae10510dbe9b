' Options dialog that loads stored settings into its controls, lets the user edit them, and writes
' them back to My.Settings on Apply or OK. On load it picks a library location, collects the field
' names that must not be offered for grouping, and then selects the first inspection type, which
' runs LoadInfo to fill the key-field list. LoadInfo asks KeyFields for the table's key columns; a
' real primary key locks the list to those columns, otherwise the stored or default identification
' fields are checked. ApplyOptions saves the general settings and then hands the checked fields
' for the inspection type last shown to KeyFieldsSet, which writes them to the library's Variables
' table for Access and MySQL libraries. The fields mintLastSelectionIndex, mbPrimaryKeyDefined,
' mstrLibraryPath and mUnwiseGroupFields carry state between these steps.
Imports PT.LorriLia.General

Namespace PT.LorriLia
Public Class frmOptions

    ''' <summary>
    ''' Index chosen in cboInspectionType. 1 means manholes, 2 means laterals, and any other value,
    ''' including the starting -1, means mainline runs. LoadInfo and ApplyOptions both branch on it,
    ''' so the list that gets saved belongs to the table that was last loaded.
    ''' </summary>
    Private mintLastSelectionIndex As Integer = -1
    ''' <summary>
    ''' Set when LoadInfo had to check default fields or a checkbox in the list changes. Cleared
    ''' after a save and on Cancel.
    ''' </summary>
    Private mbolSaveNeeded As Boolean = False
    ''' <summary>
    ''' The ADOX overload of KeyFields sets this True when the table has a primary key other than a
    ''' single stock ID column. Either overload clears it for a stock ID key. LoadInfo reads it
    ''' right after calling KeyFields to lock the list and hide non-key columns.
    ''' </summary>
    Private mbPrimaryKeyDefined As Boolean

    ''' <summary>
    ''' Used as a set of field names, with key and value both holding the name.
    ''' DetectUnwiseGroupingFields fills it during load, before LoadInfo fills cboGroupField.
    ''' Dictionary.Add throws on a duplicate name, and every caller swallows that error.
    ''' </summary>
    Private mUnwiseGroupFields As New Dictionary(Of String, String)
    ''' <summary>
    ''' Value passed to the connection helpers. For SQL Server libraries it only has to be
    ''' non-empty. For other library types it must name an existing file, or LoadInfo stops with a
    ''' message.
    ''' </summary>
    Private mstrLibraryPath As String

    ''' <summary>
    ''' Saves without closing, so the user can keep editing.
    ''' </summary>
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        ApplyOptions()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' The result is set before saving, so the caller sees OK even when ApplyOptions has to
        ' report an error in a message box.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ApplyOptions()
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' No control values are written. The transfer-behavior radio handlers, however, change
        ' My.Settings as soon as they fire, so those changes stay in memory after Cancel.
        mbolSaveNeeded = False
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the control values into My.Settings and saves, then stores the checked key fields and
    ''' saves again. The key-field step has its own empty Catch, so a failure there leaves the
    ''' general settings already saved. An error in the first part shows a message box and skips the
    ''' key fields entirely.
    ''' </summary>
    Private Sub ApplyOptions()
        Dim item As ListViewItem = Nothing
        Dim Buffer As New Specialized.StringCollection

        Try
            With My.Settings
                .AutoDelete = chkAutoDelete.Checked
                ' Val reads only the leading number and ignores the rest, so "30 days" gives 30
                ' and text with no leading digits gives 0. CInt then rounds half to even, so "2.5"
                ' gives 2.
                .DeleteAfter = CInt(Val(txtDeleteAfter.Text))
                .UNCPaths = optUNC.Checked
                .GroupByData = optGroupByData.Checked
                .GroupChrono = optGroupChrono.Checked
                .GroupFieldName = cboGroupField.Text
                .AutoSearch = chkAutoFind.Checked
                .TransferDisabled = optNoTransfer.Checked
                .TransferOnly = optTransferOnly.Checked
                ' The radio buttons are tested in this order and the first checked one wins. With
                ' none of the five checked, the library type falls back to Access.
                If optMySQL.Checked Then
                    .LibraryType = Globals.DatabaseType.MySQLServerType
                ElseIf optOracle.Checked Then
                    .LibraryType = Globals.DatabaseType.OracleServerType
                ElseIf optSQLServer.Checked Then
                    .LibraryType = Globals.DatabaseType.SQLServerType
                ElseIf optFileSDF.Checked Then
                    .LibraryType = Globals.DatabaseType.SDFFileType
                ElseIf optFileSQLite.Checked Then
                    .LibraryType = Globals.DatabaseType.SQLiteFileType
                Else
                    .LibraryType = Globals.DatabaseType.AccessFileType
                End If
                .AutoLaunchView = chkAutoLaunchView.Checked
                .MRUOptionTab = tabOptions.SelectedIndex
                .MySQLDatabase = txtDatabase.Text
                .MySQLServer = txtServer.Text
                .Save()

                Try
                    ' Uses the same index mapping as LoadInfo. When the list is disabled because
                    ' the table has its own primary key, the checked items are those key columns,
                    ' so those are what gets stored. With index -1 the mainline list is written.
                    Select Case mintLastSelectionIndex
                        Case 1
                            For Each item In lvwFields.CheckedItems
                                Buffer.Add(item.Text)
                            Next
                            KeyFieldsSet(InspectionType.Manhole, Buffer)
                        Case 2
                            For Each item In lvwFields.CheckedItems
                                Buffer.Add(item.Text)
                            Next
                            KeyFieldsSet(InspectionType.Lateral, Buffer)
                        Case Else
                            For Each item In lvwFields.CheckedItems
                                Buffer.Add(item.Text)
                            Next
                            KeyFieldsSet(InspectionType.Mainline, Buffer)
                    End Select
                    .Save()
                Catch ex As Exception
                End Try
            End With

            mbolSaveNeeded = False
            Application.DoEvents()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Saving Settings", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Called only for SQL Server libraries. It builds an OLE DB adapter from the ADO connection's
    ''' connection string, reads the column schema without fetching rows, and looks the column up by
    ''' name. Any failure, including a missing column, gives False, which LoadInfo shows as Required
    ''' = Yes.
    ''' </summary>
    Private Function AllowDBNull(ByVal con As ADODB.Connection, ByVal TableName As String, ByVal FieldName As String) As Boolean
        'Check to see if the field allows for empty values
        'Returns TRUE if empty values allowed, FALSE if not

        Dim DA As OleDb.OleDbDataAdapter = Nothing
        Dim dt As DataTable = Nothing

        Try
            DA = New OleDb.OleDbDataAdapter("SELECT " & FieldName & " FROM " & TableName, con.ConnectionString)

            dt = New DataTable
            ' SchemaType.Source takes nullability from the data source itself, not from DataTable
            ' defaults.
            DA.FillSchema(dt, SchemaType.Source)

            Return dt.Columns(FieldName).AllowDBNull
        Catch ex As Exception
            Return False
        Finally
            ' The Finally block runs after the Return value has already been computed, so
            ' disposing dt here does not affect the result.
            If dt IsNot Nothing Then dt.Dispose()
            dt = Nothing
            If DA IsNot Nothing Then DA.Dispose()
            DA = Nothing
        End Try
    End Function

    ''' <summary>
    ''' SQL Server counterpart of the ADOX overload. It reads the table's primary-key columns from
    ''' the OLE DB schema. A single key column named RunID, MHID or ConnectionID counts as the stock
    ''' key, so the stored list for that inspection type is returned instead. This overload never
    ''' sets mbPrimaryKeyDefined to True and does not reset it first.
    ''' </summary>
    Private Function KeyFields(ByVal con As ADODB.Connection, ByVal TableName As String) As Specialized.StringCollection
        Dim da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter("SELECT * FROM " & TableName, con.ConnectionString)
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumn
        Dim Buffer As New Specialized.StringCollection

        ' FillSchema fills dt.PrimaryKey without reading any rows. A table with no key gives an
        ' empty array, and therefore an empty list that is returned unchanged.
        da.FillSchema(dt, SchemaType.Source)

        For Each dc In dt.PrimaryKey
            Buffer.Add(dc.ColumnName)
        Next

        dt.Dispose()
        dt = Nothing
        da.Dispose()
        da = Nothing

        'If there is a single primary key column and it is exactly one of the 3 LorriLia primary keys, no PK has been defined

        If Buffer.Count = 1 Then
            ' Example: a key on (RunID) returns the stored mainline list. A key on (RunID, Street)
            ' has two entries and is returned as it is. A single key column with any other name is
            ' also returned unchanged.
            Select Case Buffer(0)
                Case "RunID"
                    Buffer = KeyFieldsGet(General.InspectionType.Mainline)
                    mbPrimaryKeyDefined = False

                Case "MHID"
                    Buffer = KeyFieldsGet(General.InspectionType.Manhole)
                    mbPrimaryKeyDefined = False

                Case "ConnectionID"
                    Buffer = KeyFieldsGet(General.InspectionType.Lateral)
                    mbPrimaryKeyDefined = False

            End Select

            Return Buffer

        Else
            Return Buffer

        End If

    End Function

    ''' <summary>
    ''' ADOX overload for file libraries. The flag is cleared first, then any primary key sets
    ''' mbPrimaryKeyDefined. If that key is exactly one stock ID column, the flag is cleared and the
    ''' stored list is used instead.
    ''' Example: a key on (RunID) gives the stored list with the flag False. A key on (Street, Date)
    ''' gives both names with the flag True.
    ''' </summary>
    Private Function KeyFields(ByVal keys As ADOX.Keys) As Specialized.StringCollection
        Dim key As ADOX.Key
        Dim col As ADOX.Column
        Dim Buffer As New Specialized.StringCollection

        mbPrimaryKeyDefined = False
        ' Only keys of primary type are collected. Foreign and unique keys are skipped, so their
        ' columns never reach the list.
        For Each key In keys
            If key.Type = ADOX.KeyTypeEnum.adKeyPrimary Then
                mbPrimaryKeyDefined = True
                For Each col In key.Columns
                    Buffer.Add(col.Name)
                Next
            End If
        Next

        If Buffer.Count = 1 Then
            Select Case Buffer(0)
                Case "RunID"
                    Buffer = KeyFieldsGet(General.InspectionType.Mainline)
                    mbPrimaryKeyDefined = False

                Case "MHID"
                    Buffer = KeyFieldsGet(General.InspectionType.Manhole)
                    mbPrimaryKeyDefined = False

                Case "ConnectionID"
                    Buffer = KeyFieldsGet(General.InspectionType.Lateral)
                    mbPrimaryKeyDefined = False

            End Select

            Return Buffer

        Else
            Return Buffer

        End If


    End Function

    ''' <summary>
    ''' Joins the field names with semicolons and stores the string under a variable name chosen by
    ''' inspection type. It updates the existing Variables row or adds a new one. Only the Access
    ''' and MySQL library types are written; for any other type the method does nothing.
    ''' </summary>
    Private Sub KeyFieldsSet(ByVal inspType As General.InspectionType, ByVal scFields As Specialized.StringCollection)
        Dim Buffer As String
        Dim str As String
        Dim strVariableName As String
        Dim cn As ADODB.Connection
        Dim cnm As MySql.Data.MySqlClient.MySqlConnection
        Dim rs As ADOR.Recordset = New ADOR.Recordset

        Buffer = ""

        ' Any type other than Lateral or Manhole, Mainline included, is stored under the
        ' main-fields name.
        Select Case inspType
            Case InspectionType.Lateral
                strVariableName = "DuplicateKeyLateralFields"
            Case InspectionType.Manhole
                strVariableName = "DuplicateKeyMHField"
            Case Else
                strVariableName = "DuplicateKeyMainFields"
        End Select

        ' Example: RunDate, Street and Town give "RunDate;Street;Town". An empty collection gives
        ' an empty string, which still replaces any earlier stored value.
        For Each str In scFields
            If Buffer.Length = 0 Then
                Buffer = str
            Else
                Buffer &= ";" & str
            End If
        Next str

        If My.Settings.LibraryType = Globals.DatabaseType.AccessFileType Then
            ' The second argument is False here, while the loaders in this form pass True.
            cn = General.ConnectionADO(mstrLibraryPath, False)
            If cn IsNot Nothing Then
                str = "SELECT * FROM Variables WHERE VariableName = '" & strVariableName & "'"
                ' A keyset cursor with pessimistic locking makes the recordset updatable and gives
                ' an accurate RecordCount. The choice between update and insert below depends on
                ' that count.
                rs.Open(str, cn, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                If rs.RecordCount > 0 Then
                    'Record already exists in the file - must update the value
                    Try
                        rs.Fields("VariableValue").Value = Buffer
                        rs.Update()
                    Catch ex As Exception
                        ' Failures on update show a message box, while failures on insert below
                        ' are only logged.
                        MessageBox.Show(ex.Message, "Error writing key fields", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Else
                    'Record does not already exist -- must create it
                    Try
                        rs.AddNew()
                        rs.Fields("VariableName").Value = strVariableName
                        rs.Fields("VariableValue").Value = Buffer
                        rs.Update()
                    Catch ex As Exception
                        NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
                    End Try
                End If
                ' Errors while closing are ignored, so a failed close does not reach ApplyOptions.
                Try
                    rs.Close()
                    cn.Close()
                Catch ex As Exception
                End Try
            End If
        ElseIf My.Settings.LibraryType = Globals.DatabaseType.MySQLServerType Then
            cnm = General.ConnectionMySQL(False)
            If cnm IsNot Nothing Then
                ' Both parameters are added once, so the same command object can run the SELECT
                ' and then the INSERT or UPDATE without rebuilding them.
                str = "SELECT * FROM Variables WHERE VariableName = @name"
                Dim command As New MySql.Data.MySqlClient.MySqlCommand
                Try
                    command.Connection = cnm
                    command.CommandText = str
                    command.Parameters.AddWithValue("@name", strVariableName)
                    command.Parameters.AddWithValue("@value", Buffer)
                    ' ExecuteScalar returns the first column of the first matching row, or Nothing
                    ' when no row matches. That result decides between insert and update.
                    Dim value As Object = command.ExecuteScalar
                    If value Is Nothing Then
                        'Add the record
                        str = "INSERT INTO Variables VALUES (@name, @value)"
                        command.CommandText = str
                        command.ExecuteNonQuery()

                    Else
                        'Update the record
                        str = "UPDATE Variables SET VariableName = @name, VariableValue = @value WHERE VariableName = @name"
                        command.CommandText = str
                        command.ExecuteNonQuery()

                    End If
                    cnm.Close()
                    command = Nothing
                    cnm = Nothing
                Catch ex As Exception
                    ' MySQL errors appear in txtResponse on the connection tab, not in a message
                    ' box.
                    txtResponse.Text = ex.Message
                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills the key-field list for the inspection type chosen in cboInspectionType. It first
    ''' checks that a library is available, opens it through ADO, and gets the key columns from
    ''' KeyFields. It then lists each remaining column with its type, size and required flag, and
    ''' adds groupable names to cboGroupField. Stored or primary-key fields are checked; if none end
    ''' up checked, the red-marked fields are checked instead.
    ''' </summary>
    Private Sub LoadInfo()

        'Load the relevant info on the Key Fields tab
        Dim strSQL As String = ""
        Dim strTableName As String = ""
        Dim itmFields As ListViewItem = Nothing
        Dim rs As New ADOR.Recordset
        Dim cn As ADODB.Connection
        Dim bval As Boolean
        Dim Fields As Specialized.StringCollection = Nothing
        Dim inspType As General.InspectionType

        Dim cltCatalog As ADOX.Catalog

        cltCatalog = Nothing
        Fields = Nothing
        bval = False

        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            ' For SQL Server only a non-empty value is required. For every other type the file has
            ' to exist on disk.
            bval = Not String.IsNullOrEmpty(mstrLibraryPath)
        Else
            bval = IO.File.Exists(mstrLibraryPath)
        End If

        If Not bval Then
            lblKeyFields.Text = "A library file must be specified before key fields can be identified."
            Exit Sub
        End If

        Try

            If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                cn = General.ConnectionServerADO(mstrLibraryPath)
            Else
                cn = General.ConnectionADO(mstrLibraryPath, True)
            End If

            cltCatalog = New ADOX.Catalog
            cltCatalog.ActiveConnection = cn

            ' Each branch sets the query, the table name and the inspection type together. The
            ' later lookups by strTableName and the NamingConventionFields call depend on all
            ' three matching.
            Select Case mintLastSelectionIndex
                Case 1
                    strSQL = "SELECT * FROM Manholes"
                    strTableName = "Manholes"
                    If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                        Fields = KeyFields(cn, "Manholes")
                    Else
                        Fields = KeyFields(cltCatalog.Tables("Manholes").Keys)
                    End If
                    inspType = General.InspectionType.Manhole
                Case 2
                    strSQL = "SELECT * FROM Connections"
                    strTableName = "Connections"
                    If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                        Fields = KeyFields(cn, "Connections")
                    Else
                        Fields = KeyFields(cltCatalog.Tables("Connections").Keys)
                    End If
                    inspType = General.InspectionType.Lateral
                Case Else
                    strSQL = "SELECT * FROM Runs"
                    strTableName = "Runs"
                    If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                        Fields = KeyFields(cn, "Runs")
                    Else
                        Fields = KeyFields(cltCatalog.Tables("Runs").Keys)
                    End If
                    inspType = General.InspectionType.Mainline
            End Select

            ' This must run after KeyFields, because that call is what sets or clears the flag.
            If mbPrimaryKeyDefined = True Then
                lblKeyFields.Text = "[Identification fields already defined by Primary Key]"
                lvwFields.Enabled = False
            Else
                lblKeyFields.Text = "Place a checkmark next to the fields that uniquely identify inspections of type:"
                lvwFields.Enabled = True
            End If

            ' A static, read-only cursor is enough here, because only the field metadata is used
            ' and no rows are read.
            rs.Open(strSQL, cn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            With lvwFields
                .Columns.Clear()
                .Columns.Add("FieldName", "Field Name")
                .Columns.Add("DataType", "Data Type", -1, HorizontalAlignment.Center, "")
                .Columns.Add("Size", "Size (characters)", -1, HorizontalAlignment.Center, "")
                .Columns.Add("Required", "Required", -1, HorizontalAlignment.Center, "")
                .Columns.Add("Buffer", "")

                .View = View.Details
                .CheckBoxes = True

                .Items.Clear()
                ' The sorter is removed before items are added so the list is not re-sorted on
                ' each Add. A comparer on the Required column is attached again at the end.
                .ListViewItemSorter = Nothing
            End With

            Dim cf As ADODB.Field
            Dim blnSkip As Boolean

            For Each cf In rs.Fields
                ' Stock ID, grading, media and frame columns are never offered as identification
                ' fields. The empty Case branches drop them.
                Select Case cf.Name
                    Case "MPEGPath"
                    Case "RunID"
                    Case "O_&_M_Grading"
                    Case "Structural_Grading"
                    Case "DiscName"
                    Case "DesignSlope"
                    Case "EndFrame"
                    Case "Video_File"
                    Case "MHID"
                    Case "ConnectionID"
                    Case "InspectionID"

                    Case Else
                        ' blnSkip is set only while a primary key is defined. Without a key, every
                        ' remaining column is listed; with one, only the key columns appear.
                        ' Example: a key on (Street, Date) in Runs lists just Street and Date.
                        If mbPrimaryKeyDefined Then blnSkip = Not Fields.Contains(cf.Name)
                        If Not blnSkip Then
                            ' The item key is the field name, so the red-marking and check-marking
                            ' loops below can find items with Items(name).
                            itmFields = lvwFields.Items.Add(cf.Name, cf.Name, "")
                            itmFields.UseItemStyleForSubItems = False
                            itmFields.SubItems.Add(MSAccessDataTypeDesc(cf.Type))
                            itmFields.SubItems(1).Name = "DataType"

                            ' Example: a text column with DefinedSize 50 shows 50, while one with
                            ' DefinedSize 1000 shows N/A.
                            If cf.DefinedSize > 255 Then
                                itmFields.SubItems.Add("N/A")
                            Else
                                itmFields.SubItems.Add(CStr(cf.DefinedSize))
                            End If
                            itmFields.SubItems(2).Name = "Size"
                            bval = False

                            If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                                bval = AllowDBNull(cn, strTableName, cf.Name)
                            Else
                                ' For file libraries, nullability comes from the ADOX column's
                                ' Nullable property, looked up by table and column name.
                                bval = CBool(cltCatalog.Tables(strTableName).Columns(cf.Name).Properties("Nullable").Value)
                            End If

                            ' Nullable columns read Required = No. Non-nullable columns read Yes
                            ' and are shown in bold.
                            If bval Then
                                itmFields.SubItems.Add("No")
                            Else
                                itmFields.SubItems.Add("Yes")
                                itmFields.Font = New Font(itmFields.Font, FontStyle.Bold)
                            End If
                            itmFields.SubItems(3).Name = "Required"

                            ' Names collected by DetectUnwiseGroupingFields are kept out of the
                            ' grouping combo box.
                            If Not mUnwiseGroupFields.ContainsKey(cf.Name) Then
                                cboGroupField.Items.Add(cf.Name)
                            End If

                        End If

                End Select

            Next

            lvwFields.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            ' Names from NamingConventionFields for this type are colored red. A name with no
            ' matching item makes Items return Nothing, and the error that follows is swallowed.
            For Each sName As String In General.NamingConventionFields(inspType, General.gstrLibraryDBPath)
                Try
                    lvwFields.Items(sName).ForeColor = Color.Red
                Catch ex As Exception
                End Try
            Next

            ' Checks either the table's primary-key columns or the stored list, whichever
            ' KeyFields returned. A name that is not listed is skipped.
            If Not (Fields Is Nothing) Then
                For Each sName As String In Fields
                    Try
                        If lvwFields.Items(sName) IsNot Nothing Then lvwFields.Items(sName).Checked = True
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' When nothing is checked, the red fields become the default selection, and
            ' mbolSaveNeeded records that this default has not been saved. Example: an empty
            ' stored list with two red fields leaves those two checked.
            If lvwFields.CheckedItems.Count <= 0 Then
                mbolSaveNeeded = True
                For Each itmFields In lvwFields.Items
                    If itmFields.ForeColor = Color.Red Then itmFields.Checked = True
                Next
            Else
                mbolSaveNeeded = False
            End If

            ' The column index is looked up by the column name "Required", which is why the
            ' columns were added with names above.
            lvwFields.ListViewItemSorter = New General.ListViewItemComparer(lvwFields.Columns("Required").Index, SortOrder.Descending)

        Catch ex As Exception
            ' Errors are only traced, so the list can be left partly filled with no message to the
            ' user.
            Trace.WriteLine(ex.Message)

        Finally
            ' Closing a recordset that was never opened would throw.
            If rs IsNot Nothing AndAlso rs.State = ADOR.ObjectStateEnum.adStateOpen Then rs.Close()
            rs = Nothing

            cltCatalog = Nothing
            cn = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Builds mUnwiseGroupFields from three sources: a fixed list of Runs columns, every Runs
    ''' column that is not text, and the field names stored in the Variables table for field
    ''' assignments. Each part has its own Try, so a failure in one still lets the next run, and
    ''' each failure shows a message box. The Load handler calls it only when a library is
    ''' available.
    ''' </summary>
    Private Sub DetectUnwiseGroupingFields()
        'Specific PT fields and PT database fields that would result in user error if assigned
        'these fields in the grouping methodology should be avoided

        Dim cn As ADODB.Connection
        Dim rsMisc As ADOR.Recordset
        Dim rs As ADOR.Recordset

        Dim strSQL As String
        Dim strUNWISE As String

        rsMisc = New ADOR.Recordset

        rs = New ADOR.Recordset

        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            cn = General.ConnectionServerADO(mstrLibraryPath)
        Else
            cn = General.ConnectionADO(mstrLibraryPath, True)
        End If

        Try
            ' A failure to open the table only shows a message, and processing continues with the
            ' field loop.
            rs.Open("Runs", cn, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockReadOnly)
        Catch ex As Exception
            MessageBox.Show("Error opening [Runs] table:" & ex.Message)
        End Try
        Dim field As ADODB.Field
        Try
            For Each field In rs.Fields
                Select Case field.Name
                    ' These Runs columns are excluded by name, whatever their type.
                    Case "MPEGPath", "RunID", "O_&_M_Grading", "Structural_Grading", "DiscName", "DesignSlope", _
                         "EndFrame", "Video_File", "MHID", "ConnectionID", "InspectionID", "GIS_Map", "Weather", _
                         "Additional_Info", "Width", "Street", "Location_Details", "Rim_to_Invert_(U)", _
                         "Grade_to_Invert_(U)", "Rim_to_Grade_(U)", "Rim_to_Invert_(D)", "Grade_to_Invert_(D)", _
                         "Rim_to_Grade_(D)", "Pipe_Joint_Length", "Total_Length", "Media_Label", "VideoLocated", _
                         "VideoWarnings", "Comments", "Comment", "Televised_Length", "GPS_Accuracy", _
                         "Coordinate_System", "Easting", "Northing", "Elevation", "Structural_Quick", "O&M_Quick", _
                         "Overall_Quick"
                        Try
                            mUnwiseGroupFields.Add(field.Name, field.Name)
                        Catch ex As Exception
                        End Try
                End Select

                ' This test runs separately from the name list, so one column can be added twice.
                ' The duplicate Add throws and is ignored. Example: RunID matches the list and, if
                ' it is numeric, also fails the text test.
                If Not IsTextField(field) Then
                    Try
                        mUnwiseGroupFields.Add(field.Name, field.Name)
                    Catch ex As Exception
                    End Try
                End If

            Next
            rs.Close()
            rs = Nothing

        Catch ex As Exception
            MessageBox.Show("Error detecting problematic grouping fields (1): " & ex.Message)

        End Try

        Try
            strSQL = "SELECT * FROM Variables"
            rsMisc.Open(strSQL, cn, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            While Not rsMisc.EOF
                strUNWISE = rsMisc.Fields("VariableName").Value.ToString
                Select Case strUNWISE
                    ' For these variables the stored value is itself a field name, and that field
                    ' is excluded from grouping. An empty value adds nothing.
                    Case "USPointField", "DSPointField", "CameraDirectionField", "DateField", "TimeField", "EntryPointField", "ExitPointField"
                        'LorriLia inspection field assignments have been detected and will not be assigned
                        strUNWISE = rsMisc.Fields("VariableValue").Value.ToString
                        If strUNWISE.Length > 0 Then
                            Try
                                mUnwiseGroupFields.Add(strUNWISE, strUNWISE)
                            Catch ex As Exception
                            End Try
                        End If
                End Select
                rsMisc.MoveNext()
            End While
            rsMisc.Close()
            rsMisc = Nothing

        Catch ex As Exception
            MessageBox.Show("Error detecting problematic grouping fields (2): " & ex.Message)

        End Try

        cn.Close()
        cn = Nothing

    End Sub

    ''' <summary>
    ''' Maps an ADO field type to the label shown in the Data Type column. Small and long integers
    ''' both read Integer. Non-Unicode text types and any other unlisted type read Unknown.
    ''' DebuggerStepThrough makes the debugger step over this method.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Function MSAccessDataTypeDesc(ByVal dt As ADODB.DataTypeEnum) As String

        Select Case dt
            Case ADODB.DataTypeEnum.adDate : Return "Date/Time"
            Case ADODB.DataTypeEnum.adArray : Return "Array"
            Case ADODB.DataTypeEnum.adEmpty : Return "Empty"
            Case ADODB.DataTypeEnum.adVarWChar : Return "Text"
            Case ADODB.DataTypeEnum.adSmallInt, ADODB.DataTypeEnum.adInteger : Return "Integer"
            Case ADODB.DataTypeEnum.adSingle : Return "Single"
            Case ADODB.DataTypeEnum.adDouble : Return "Double"
            Case ADODB.DataTypeEnum.adLongVarWChar : Return "Memo"
            Case ADODB.DataTypeEnum.adBoolean : Return "Boolean"
            Case Else : Return "Unknown"
        End Select

    End Function

    Private Sub lvwFields_ItemCheck(sender As Object, e As ItemCheckEventArgs)
        ' Marks the key-field list as changed whenever a checkbox is toggled.
        mbolSaveNeeded = True
    End Sub

    Private Sub optLeave_CheckedChanged(sender As Object, e As EventArgs) Handles optLeave.CheckedChanged
        ' Transfer behavior is written to My.Settings as the radio changes, not in ApplyOptions.
        ' It is persisted by the next Save call.
        My.Settings.TransferBehavior = General.TransferBehavior.Leave
    End Sub

    Private Sub optOverwrite_CheckedChanged(sender As Object, e As EventArgs) Handles optOverwrite.CheckedChanged
        My.Settings.TransferBehavior = General.TransferBehavior.Overwrite
    End Sub

    Private Sub optAsk_CheckedChanged(sender As Object, e As EventArgs) Handles optAsk.CheckedChanged
        My.Settings.TransferBehavior = General.TransferBehavior.Ask
    End Sub

    ''' <summary>
    ''' Remembers the chosen type, which ApplyOptions uses to decide which list to save, then
    ''' reloads the list. Switching types does not save anything, so checks made for the previous
    ''' type are lost unless Apply was pressed first.
    ''' </summary>
    Private Sub cboInspectionType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboInspectionType.SelectedIndexChanged
        Try
            mintLastSelectionIndex = cboInspectionType.SelectedIndex
            LoadInfo()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True for fixed, variable and long text in both ANSI and Unicode forms. Every other ADO type,
    ''' dates and numbers included, counts as non-text.
    ''' </summary>
    Private Function IsTextField(ByVal objField As ADODB.Field) As Boolean

        Select Case True
            Case objField.Type = ADODB.DataTypeEnum.adChar, _
                 objField.Type = ADODB.DataTypeEnum.adVarChar
                Return True
            Case objField.Type = ADODB.DataTypeEnum.adVarWChar, _
                 objField.Type = ADODB.DataTypeEnum.adWChar
                Return True
            Case objField.Type = ADODB.DataTypeEnum.adLongVarWChar, _
                 objField.Type = ADODB.DataTypeEnum.adLongVarChar
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Sets up the form in this order: tab sizing by screen DPI, choice of library path and
    ''' detection of unwise fields, then cboInspectionType.SelectedIndex = 0. That assignment runs
    ''' LoadInfo, so the path and the exclusion set must be ready before it. The rest copies
    ''' settings into controls and lays them out relative to one another.
    ''' </summary>
    Private Sub frmOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Resize Tabs for High DPI
        Dim intDPI As Integer = CInt(My.Forms.DraneDex.dpi)
        ' Above 132 the designer's tab ItemSize is kept unchanged.
        If intDPI < 108 Then
            'Less that 108% Magnification:
            '   Set magnification to 95% 96 DPI 
            '   Set magnification to 75% 72 DPI
            tabOptions.ItemSize = New Drawing.Size(144, 22)
        ElseIf intDPI <= 132 Then
            'Less that 133% Magnification:
            '   Set magnification to 125% 120 DPI
            '   Set magnification to 100% 96 DPI 
            tabOptions.ItemSize = New Drawing.Size(172, 28)
        End If

        Dim GroupMsg As String
        Dim atBehavior As General.TransferBehavior

        ' Read before any radio button is checked, because checking one fires a handler that
        ' overwrites TransferBehavior.
        atBehavior = My.Settings.TransferBehavior

        'Detect grouping issues
        '   Pick a library path (access vs. SQL)
        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            ' An empty global path leaves mstrLibraryPath empty, which skips detection here and
            ' makes LoadInfo show its "library file must be specified" message.
            If String.IsNullOrEmpty(General.gstrLibraryDBPath) Then
                mstrLibraryPath = ""
            Else
                mstrLibraryPath = General.gstrLibraryDBPath
            End If
            If Not String.IsNullOrEmpty(mstrLibraryPath) Then
                DetectUnwiseGroupingFields()
            End If

        Else
            If Not IO.File.Exists(General.gstrLibraryDBPath) Then
                ' When no library file exists, one is built from staging and its returned path is
                ' used. If that path still does not exist, detection is skipped.
                mstrLibraryPath = frmMain.MakeLibraryFromStaging(False)

            Else
                mstrLibraryPath = General.gstrLibraryDBPath

            End If

            If (IO.File.Exists(mstrLibraryPath)) Then
                DetectUnwiseGroupingFields()

            End If

        End If

        'Force control population
        cboInspectionType.SelectedIndex = 0
        ' Places the combo just right of the label and centres it vertically on the label.
        cboInspectionType.Left = lblKeyFields.Right + 4
        cboInspectionType.Top = CInt(lblKeyFields.Top + (lblKeyFields.Height / 2) - (cboInspectionType.Height / 2))

        Select Case atBehavior
            Case TransferBehavior.Ask
                optAsk.Checked = True

            Case TransferBehavior.Leave
                optLeave.Checked = True

            Case TransferBehavior.Overwrite
                optOverwrite.Checked = True

        End Select

        ' The four help labels are laid out as two rows of two, each label placed against the
        ' right edge of the one before it.
        lblHelp1.Top = tabOptions.Bottom + 8
        lblHelp1.Left = tabOptions.Left
        lblHelp2.Top = lblHelp1.Top
        lblHelp2.Left = lblHelp1.Right
        lblHelp3.Left = lblHelp1.Left
        lblHelp3.Top = lblHelp1.Bottom + 4
        lblHelp4.Top = lblHelp3.Top
        lblHelp4.Left = lblHelp3.Right

        txtDeleteAfter.Text = CStr(My.Settings.DeleteAfter)
        chkAutoDelete.Checked = My.Settings.AutoDelete
        optUNC.Checked = My.Settings.UNCPaths

        txtDeleteAfter.Left = chkAutoDelete.Right - 2
        txtDeleteAfter.Top = chkAutoDelete.Top - 2
        lblDays.Left = txtDeleteAfter.Right
        lblDays.Top = chkAutoDelete.Top
        ' When UNC is off the relative option is set, so one of the two path options is selected.
        If Not optUNC.Checked Then optRelativePaths.Checked = True
        With txtRelative
            .Top = lblWarning.Bottom + 6
            .Left = optRelativePaths.Left + 12
            .Height = 85
        End With
        ' txtUNC copies txtRelative's look, size and location so the two overlap exactly.
        ' UIRefresh shows only one of them.
        With txtUNC
            .BorderStyle = txtRelative.BorderStyle
            .Font = txtRelative.Font
            .Size = txtRelative.Size
            .Location = txtRelative.Location
        End With

        With optGroupChrono
            .Checked = My.Settings.GroupChrono
            .Top = 26
            .Left = 16
            .Width = 132
            cboGroupTime.Left = .Right
            cboGroupTime.Top = CInt(.Top + (.Height / 2) - (cboGroupTime.Height / 2))
            cboGroupTime.Text = CStr(My.Settings.GroupChronoLevel)
        End With

        With optGroupByData
            .Height = cboGroupField.Height
            .Top = optGroupChrono.Bottom + 10
            .Left = optGroupChrono.Left
            cboGroupField.Left = .Right
            cboGroupField.Top = CInt(.Top + (.Height / 2) - (cboGroupField.Height / 2))
            ' The text is set from the setting even if the name is not among the combo's items.
            cboGroupField.Text = My.Settings.GroupFieldName
            .Checked = My.Settings.GroupByData
            .Width = cboGroupTime.Right - .Right
        End With

        With optGroupNone
            .Height = optGroupByData.Height
            .Left = optGroupChrono.Left
            .Top = optGroupByData.Bottom + 10
            ' None is checked only when both chronological and data grouping are off.
            .Checked = (Not My.Settings.GroupChrono) And (Not My.Settings.GroupByData)
        End With

        With chkAutoLaunchView
            .Checked = My.Settings.AutoLaunchView
            ' Auto-launch can be turned on only when the file at frmMain.gstrPTViewPath exists.
            .Enabled = IO.File.Exists(frmMain.gstrPTViewPath)
        End With

        ' Attach a ToolTip
        tt1.IsBalloon = False
        tt1.ToolTipIcon = ToolTipIcon.Info
        tt1.ToolTipTitle = "Grouping"
        GroupMsg = "Inspection grouping is an administrative technique for managing large amounts of data in the Windows file system."
        GroupMsg &= vbNewLine & "Inspection grouping does not directly affect LorriLia functionality or behavior."
        tt1.SetToolTip(picHelp, GroupMsg)

        Try

            With lblTransfer2 ' to the right of lblTransfer1
                .Top = lblTransfer1.Top
                .Left = lblTransfer1.Right - 2
                lblTransfer3.Top = .Top
                lblTransfer3.Left = .Right - 2
            End With

            With lblNoTransfer2 ' to the right of lblNoTransfer1
                .Top = lblNoTransfer1.Top
                .Left = lblNoTransfer1.Right - 2
                lblNoTransfer3.Top = .Top
                lblNoTransfer3.Left = .Right - 2
                lblNoTransfer4.Top = .Top
                lblNoTransfer4.Left = lblNoTransfer3.Right - 2
            End With

            ' TransferDisabled takes precedence over TransferOnly. With both off, plain transfer
            ' is selected.
            If My.Settings.TransferDisabled Then
                optNoTransfer.Checked = True
            ElseIf My.Settings.TransferOnly Then
                optTransferOnly.Checked = True
            Else
                optTransfer.Checked = True
            End If

            ' Uses the same mapping as ApplyOptions, with Access as the default.
            Select Case My.Settings.LibraryType
                Case Globals.DatabaseType.MySQLServerType : optMySQL.Checked = True
                Case Globals.DatabaseType.SQLServerType : optSQLServer.Checked = True
                Case Globals.DatabaseType.OracleServerType : optOracle.Checked = True
                Case Globals.DatabaseType.SDFFileType : optFileSDF.Checked = True
                Case Globals.DatabaseType.SQLiteFileType : optFileSQLite.Checked = True
                Case Else : optFileAccess.Checked = True
            End Select

        Catch ex As Exception
        End Try

        chkAutoFind.Checked = My.Settings.AutoSearch
        chkAutoFind.Top = optTransferOnly.Bottom + 8
        chkAutoFind.Left = optTransfer.Left
        lblAutoFind.Left = chkAutoFind.Left + 28
        lblAutoFind.Top = chkAutoFind.Bottom + 2

        ' The grouping box is hidden and the library tab is removed, but their controls still
        ' exist. ApplyOptions therefore still reads them, and they write back the same values that
        ' were loaded.
        grpGrouping.Visible = False

        tabOptions.TabPages.Remove(tbpLibraryType)

        txtDatabase.Text = My.Settings.MySQLDatabase
        txtServer.Text = My.Settings.MySQLServer
        Try
            ' Removing a tab shifts the indexes, and an out-of-range index throws here. The error
            ' is ignored and the current tab is kept.
            tabOptions.SelectedIndex = My.Settings.MRUOptionTab
        Catch ex As Exception
        End Try

        UIRefresh()

    End Sub

    Private Sub optRelativePaths_CheckedChanged(sender As Object, e As EventArgs) Handles optRelativePaths.CheckedChanged
        UIRefresh()
    End Sub

    Private Sub optUNC_CheckedChanged(sender As Object, e As EventArgs) Handles optUNC.CheckedChanged
        UIRefresh()
    End Sub

    ''' <summary>
    ''' Syncs visibility, labels and tab enabling with the current option states. It is called from
    ''' Load and from each related CheckedChanged handler. The tabs are looked up by name, so
    ''' renaming tbpDuplicates, tbpOverwrite or tbpMediaPaths requires changing these strings.
    ''' </summary>
    Private Sub UIRefresh()
        txtRelative.Visible = optRelativePaths.Checked
        txtUNC.Visible = Not optRelativePaths.Checked
        If optRelativePaths.Checked Then
            lblWarning.Text = "Relative Path Notice:"
        Else
            lblWarning.Text = "UNC Path Notice:"
        End If
        Dim sAutoMsg As String = ""
        If chkAutoFind.Checked Then
            sAutoMsg = "Current Behavior: search for inspections automatically without a [Find Inspections] button."
        Else
            sAutoMsg = "Current Behavior: only search for inspections when the [Find Inspections] button is clicked."
        End If
        lblAutoFind.Text = sAutoMsg

        ' No transfer disables the overwrite tab. Transfer only disables the duplicates and
        ' media-path tabs. Plain transfer enables all three.
        If optNoTransfer.Checked Then
            tabOptions.TabPages.Item("tbpDuplicates").Enabled = True
            tabOptions.TabPages.Item("tbpOverwrite").Enabled = False
            tabOptions.TabPages.Item("tbpMediaPaths").Enabled = True
        ElseIf optTransferOnly.Checked Then
            tabOptions.TabPages.Item("tbpDuplicates").Enabled = False
            tabOptions.TabPages.Item("tbpOverwrite").Enabled = True
            tabOptions.TabPages.Item("tbpMediaPaths").Enabled = False

        Else
            tabOptions.TabPages.Item("tbpDuplicates").Enabled = True
            tabOptions.TabPages.Item("tbpOverwrite").Enabled = True
            tabOptions.TabPages.Item("tbpMediaPaths").Enabled = True

        End If

    End Sub

    Private Sub chkAutoFind_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoFind.CheckedChanged
        UIRefresh()
    End Sub
    Private Sub optNoTransfer_CheckedChanged(sender As Object, e As EventArgs) Handles optNoTransfer.CheckedChanged
        UIRefresh()
    End Sub

    Private Sub optTransferOnly_CheckedChanged(sender As Object, e As EventArgs) Handles optTransferOnly.CheckedChanged
        UIRefresh()
    End Sub

    Private Sub grpGrouping_Enter(sender As Object, e As EventArgs) Handles grpGrouping.Enter

    End Sub

    Private Sub tt1_Popup(sender As Object, e As PopupEventArgs) Handles tt1.Popup

    End Sub

    Private Sub optMySQL_CheckedChanged(sender As Object, e As EventArgs) Handles optMySQL.CheckedChanged

    End Sub

    ''' <summary>
    ''' Shows green success text only when no exception occurs. When GetMySQLData fails, it returns
    ''' Nothing, and the error from reading Rows on that result becomes the red message.
    ''' </summary>
    Private Sub cmdTestConnection_Click(sender As Object, e As EventArgs) Handles cmdTestConnection.Click
        Dim mysqlc As MySql.Data.MySqlClient.MySqlConnection
        Dim mysqldta As DataTable
        Dim r As DataRow
        Dim Badness As String = ""
        Try
            mysqlc = General.ConnectionMySQL(False)

            'Specify the MySQL command that we will use

            Const SQL As String = "SELECT * FROM Variables WHERE VariableName = 'TestConnection'"
            Try
                mysqldta = GetMySQLData(SQL)
                'If no test connection has ever been stored, then do a soft insert (to the Variables table)
                If mysqldta.Rows.Count = 0 Then
                    r = mysqldta.NewRow
                    r("VariableName") = "TestConnection"
                    r("VariableValue") = Now
                    mysqldta.AcceptChanges()
                End If
            Catch ex As Exception
                Badness = ex.Message
            End Try
            If mysqlc IsNot Nothing Then mysqlc.Close()

        Catch ex As Exception
            Badness = ex.Message
            Me.txtResponse.Text = Badness

        End Try

        If Badness.Length = 0 Then
            txtResponse.Text = "Connection successfully established."
            Me.txtResponse.ForeColor = Color.DarkGreen
        Else
            txtResponse.Text = Badness
            Me.txtResponse.ForeColor = Color.DarkRed
        End If

    End Sub

    ''' <summary>
    ''' Runs a query on its own connection and returns the rows as a DataTable. Any failure is
    ''' logged and Nothing is returned, so callers must check the result before using it. The
    ''' rethrows inside only change the message that reaches the outer log.
    ''' </summary>
    Private Function GetMySQLData(ByVal sqlCommand As String) As DataTable
        Dim blnError As Boolean = False
        Try
            Dim SQLmyAdapter As New MySql.Data.MySqlClient.MySqlDataAdapter
            Dim SQLmyDatatable As DataTable = New DataTable
            Dim SQLmyConnection As MySql.Data.MySqlClient.MySqlConnection = General.ConnectionMySQL(True)

            Dim SQLmyCommand As New MySql.Data.MySqlClient.MySqlCommand(sqlCommand, SQLmyConnection)

            SQLmyAdapter.SelectCommand = SQLmyCommand
            ' An invariant locale keeps string comparisons and sorting on the table independent of
            ' the user's culture.
            SQLmyDatatable.Locale = Globalization.CultureInfo.InvariantCulture

            'Attempt to Retrieve the mySQL table
            Try
                SQLmyAdapter.Fill(SQLmyDatatable)
            Catch ex As MySql.Data.MySqlClient.MySqlException
                NETLog.LogFlow("MySQL Data Adapter Error: " & ex.Message, NETLog.enuCommonEvent.ceNA, 0)
                ' Only the first error code wraps the message with a hint. The others rethrow it
                ' unchanged, and all of them end in the outer handler.
                Select Case ex.ErrorCode
                    Case -2147467259
                        Dim Buffer As String = ex.Message
                        Buffer &= vbNewLine & vbNewLine & "This error can be caused by spaces or reserved words in queries.  "
                        Buffer &= "Enclosing field names in [brackets] may resolve the problem."
                        Throw New Exception(Buffer, ex)
                    Case -2147217865
                        'Field not found
                        Throw
                    Case -2147217904
                        'No rows affected by operation
                        Throw
                    Case Else
                        Throw
                End Select
            End Try
            SQLmyConnection.Close()
            Return SQLmyDatatable

        Catch ex As Exception
            NETLog.LogFlow("MySQL  Data Access Error: " & ex.Message, NETLog.enuCommonEvent.ceNA, 0)
            Return Nothing

        End Try

    End Function

    Private Sub tabOptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabOptions.SelectedIndexChanged
        NewTabSelected()
    End Sub

    Private Sub NewTabSelected()
        ' The help labels are visible only on the first tab. The other three follow lblHelp1.
        lblHelp1.Visible = tabOptions.SelectedIndex = 0
        lblHelp2.Visible = lblHelp1.Visible
        lblHelp3.Visible = lblHelp1.Visible
        lblHelp4.Visible = lblHelp1.Visible
    End Sub

End Class
End Namespace
