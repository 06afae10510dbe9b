' Lets a user choose an external inspection data file, works out its format, shows its records in
' the dgvAssets grid and copies the chosen row into a target header control. Opening runs
' ImportFileSelect, whose call to ImportSourceSet sets menuImportSourceType from the extension or
' by probing database tables. ImportFileRead then dispatches on that type to one loader, and each
' loader builds a DataTable and binds it to the grid. ImportHeader later maps every column of the
' current row through PTFieldName into the header's Runs fields and the optional MACP header, and
' ImportFlagSet marks the record. menuImportSourceType and mstrImportFile are the shared state, so
' detection must run before a load, TargetHeader must be set before loading or importing, and most
' methods discard exceptions, leaving the grid or header unchanged or partly updated.
Option Explicit On
Imports MiviTix
Imports Microsoft.VisualBasic.Compatibility
Imports OleDb

Namespace PT.LorriLia
Partial Friend Class Import
	Inherits System.Windows.Forms.Form
    
	''' <summary>
	''' Indexes into the mnuOptionsPACPImports menu array. The two items act as a pair with exactly
	''' one checked, and PACPHeaderLoad reads the asset item to choose between a fixed column list
	''' and every column of Inspections.
	''' </summary>
	Private Const mcPACPImportAll As Short = 0
    Private Const mcPACPImportAsset As Short = 1
    ''' <summary>
    ''' Indexes into the mnuOptionsTextDelims menu array. ImportFileRead tests semicolon, tab and
    ''' pipe and falls back to a comma when none of them is checked, so the comma index is not
    ''' tested directly.
    ''' </summary>
    Private Const mcTextImportDelimSemicolon As Short = 0
	Private Const mcTextImportDelimComma As Short = 1
	Private Const mcTextImportDelimTab As Short = 2
	Private Const mcTextImportDelimPipe As Short = 3

    ''' <summary>
    ''' Minimum outer size in pixels used by frmImportR2_Resize to decide which axis of the layout
    ''' it recomputes.
    ''' </summary>
    Private Const cintMinFormWidth As Short = 547
	Private Const cintMinFormHeight As Short = 333

    ''' <summary>
    ''' Optional map from source column name to target field name. While it is Nothing, PTFieldName
    ''' uses its built-in PACP renames or returns the name unchanged.
    ''' </summary>
    Private mdictFieldMap As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Detected format of mstrImportFile. ImportSourceSet writes it, PACPHeaderLoad rewrites it,
    ''' and ImportFileRead and ImportFileSelect branch on it, so it must hold the right value before
    ''' ImportFileRead runs.
    ''' </summary>
    Private menuImportSourceType As ImportSourceType = ImportSourceType.isUnknown
    Private mstrImportFile As String = ""
    ''' <summary>
    ''' File name without extension of the target header's data source, refreshed whenever
    ''' TargetHeader is assigned a header with a connection.
    ''' </summary>
    Private mstrCustomerName As String = ""
    Private mstrTimeField As String = ""
    ''' <summary>
    ''' Customer from the last CUSTOMER= line PTHHeaderLoad read; callers can also set or read it
    ''' through PTHCustomer.
    ''' </summary>
    Private mstrPTHCustomer As String = ""

    ''' <summary>
    ''' Header that receives the imported row. Its ConnData and InspectionType decide which table
    ''' LorriLiaDBHeaderLoad reads and which columns ImportFileRead freezes, and its Runs.Fields
    ''' collection is where copied values land.
    ''' </summary>
    Private m_objTargetHeader As AxPTHeaderOCX.AxPTHeader
    ''' <summary>
    ''' Optional second destination; when set, ImportHeader and ImportFlagSet write the same field
    ''' names to it as to the Runs fields.
    ''' </summary>
    Private m_objMACPTargetHeader As MACPHeader

    ''' <summary>
    ''' Formats ImportSourceSet can assign. isUnknown matches no branch in ImportFileRead, so
    ''' nothing is loaded while the type has that value.
    ''' </summary>
    Friend Enum ImportSourceType
        isLorriLiaDB = 0
        isPTH = 1
        isPACPExchangeDB = 2
        isNeztekDB = 3
        isDelimitedText = 4
        isGenericMDB = 5
        isCityWorks = 6
        isF2TempDB = 7
        isMasterSeries = 8
        isMACPExchangeDB = 9
        isUnknown = 99
    End Enum

    ''' <summary>
    ''' Entry point behind cmdOpen. The user picks a file, its type is detected during selection,
    ''' and the file is loaded; the import button is enabled only when rows came back.
    ''' </summary>
    Friend Sub ImportFileOpen()
        Try
            ImportFileSelect()
            ImportFileRead()
            cmdImportHeader.Enabled = (dgvAssets.RowCount > 0)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads mstrImportFile into dgvAssets by dispatching on menuImportSourceType, then moves the
    ''' header's naming-convention columns to the left, freezes them, and sizes all columns. A
    ''' missing file returns before the status label or cursor changes.
    ''' </summary>
    Friend Sub ImportFileRead()
        Dim intCol As Integer = 0

        Try
            If Not System.IO.File.Exists(mstrImportFile) Then Exit Sub

            lblStatus.Text = "Loading Segments…"
            lblStatus.Refresh()
            Me.Refresh()

            Cursor.Current = Cursors.WaitCursor
            ' Pumps pending messages so the status text and wait cursor appear before the blocking
            ' load starts.
            Application.DoEvents()

            ' Select Case True runs the first branch whose expression is True. The
            ' exchange-database branch also needs My.Settings.ImportPACP; with that setting off,
            ' both exchange types match no branch and the grid keeps whatever it held.
            Select Case True
                Case (menuImportSourceType = ImportSourceType.isPACPExchangeDB And My.Settings.ImportPACP), _
                    (menuImportSourceType = ImportSourceType.isMACPExchangeDB And My.Settings.ImportPACP)
                    ' The MACP flag is True only for isMACPExchangeDB, which makes PACPHeaderLoad
                    ' read the manhole tables.
                    Call PACPHeaderLoad(mstrImportFile, menuImportSourceType = ImportSourceType.isMACPExchangeDB)
                Case menuImportSourceType = ImportSourceType.isCityWorks, _
                    menuImportSourceType = ImportSourceType.isNeztekDB, _
                    menuImportSourceType = ImportSourceType.isGenericMDB, _
                    menuImportSourceType = ImportSourceType.isMasterSeries
                    Call MDBAssetLoad(mstrImportFile, menuImportSourceType)
                Case menuImportSourceType = ImportSourceType.isPTH   'LorriLia Header
                    Call PTHHeaderLoad()
                Case menuImportSourceType = ImportSourceType.isDelimitedText   'Delimited Text File
                    ' Semicolon, tab and pipe are tested in that order and the first checked item
                    ' wins; if none is checked, a comma is used.
                    Call TXTHeaderLoad(vbCrLf, If(mnuOptionsTextDelims(mcTextImportDelimSemicolon).Checked, ";", If(mnuOptionsTextDelims(mcTextImportDelimTab).Checked, vbTab, If(mnuOptionsTextDelims(mcTextImportDelimPipe).Checked, "|", ","))))
                Case menuImportSourceType = ImportSourceType.isLorriLiaDB
                    Call LorriLiaDBHeaderLoad(mstrImportFile)
            End Select

            ' Runs only when a target header with a connection is set. FieldsFromNamingConvention
            ' turns the header's filter variable into the names of columns to pin.
            If m_objTargetHeader IsNot Nothing AndAlso m_objTargetHeader.ConnData IsNot Nothing Then
                ' For isPACPExchangeDB, numbering starts at 1 so index 0 stays with the Status
                ' column that PACPHeaderLoad placed there.
                If menuImportSourceType = ImportSourceType.isPACPExchangeDB Then intCol += 1
                Dim dictFields As Dictionary(Of String, String) = FieldsFromNamingConvention(m_objTargetHeader.ConnData, m_objTargetHeader.InspectionType)
                For Each strField As String In dictFields.Values
                    ' A name with no matching grid column throws, and the catch skips it without
                    ' advancing intCol, so the columns found stay contiguous. Example: UPID, XYZ
                    ' and DNID with no XYZ column give UPID index 0 and DNID index 1.
                    Try
                        dgvAssets.Columns(strField).DisplayIndex = intCol
                        dgvAssets.Columns(strField).Frozen = True
                        intCol += 1
                    Catch ex As Exception

                    End Try
                Next
            End If

            lblStatus.Text = "Sizing Columns…"
            lblStatus.Refresh()

            ' Widths are fitted to the rows currently on screen rather than to every row of the
            ' table.
            dgvAssets.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
            lblStatus.Text = dgvAssets.RowCount & " Segments Loaded"
        Catch ex As Exception

        Finally
            ' Restores the normal cursor even when a loader throws.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Marks the imported record by setting to True the field named by the "ImportStatusField"
    ''' variable of the header's database. It sets that field on the MACP header if one is present
    ''' and on the first Runs field whose name matches ignoring case. A missing or empty variable
    ''' means no flag is set.
    ''' </summary>
    Friend Sub ImportFlagSet()
        Dim intHandle As Integer
        Dim strStatusField As String = ""

        Try
            If m_objTargetHeader Is Nothing Then Exit Sub

            With m_objTargetHeader
                strStatusField = VariableData.GetVariable(.DBPath, "ImportStatusField")
                If strStatusField IsNot Nothing AndAlso strStatusField.Length > 0 Then
                    If m_objMACPTargetHeader IsNot Nothing Then
                        m_objMACPTargetHeader.Fields(strStatusField).Data = True
                    End If
                    ' Runs.Fields is indexed from 1 to Count, and only the first case-insensitive
                    ' match is written.
                    For intHandle = 1 To .Runs.Fields.Count()
                        If .Runs.Fields.Item(intHandle).fieldname.ToString.ToUpper = strStatusField.ToUpper Then
                            .Runs.Fields.Item(intHandle).data = True
                            Exit For
                        End If
                    Next
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Setting this before the form loads lets frmImportR2_Load detect the type and the first
    ''' activation load the file.
    ''' </summary>
    Friend Property ImportSourceFile() As String
        Get
            Return mstrImportFile
        End Get
        Set(ByVal value As String)
            mstrImportFile = value
        End Set
    End Property

    Friend Property MACPTargetHeader() As MACPHeader
        Get
            Return m_objMACPTargetHeader
        End Get
        Set(ByVal value As MACPHeader)
            m_objMACPTargetHeader = value
        End Set
    End Property

    Friend Property TargetHeader() As AxPTHeaderOCX.AxPTHeader
        Get
            Return m_objTargetHeader
        End Get
        Set(ByVal value As AxPTHeaderOCX.AxPTHeader)
            m_objTargetHeader = value
            ' Derives mstrCustomerName from the "Data Source" property of the header's connection;
            ' for example, a source of Projects\Alpha.mdb gives "Alpha". A header without ConnData
            ' keeps the previous name.
            If m_objTargetHeader IsNot Nothing AndAlso m_objTargetHeader.ConnData IsNot Nothing Then
                Dim strPACPExchangeFile As String = CStr(m_objTargetHeader.ConnData.Properties("Data Source").Value)

                mstrCustomerName = System.IO.Path.GetFileNameWithoutExtension(strPACPExchangeFile)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Lets a caller preset the type. ImportSourceSet overwrites it whenever it runs on an existing
    ''' file.
    ''' </summary>
    Friend Property ImportSource() As ImportSourceType
        Get
            Return menuImportSourceType
        End Get
        Set(ByVal value As ImportSourceType)
            menuImportSourceType = value
        End Set
    End Property

    Friend Property PTHCustomer() As String
        Get
            Return mstrPTHCustomer
        End Get
        Set(ByVal value As String)
            mstrPTHCustomer = value
        End Set
    End Property

    ''' <summary>
    ''' Maps a source column name to a target field name. With no map, only isPACPExchangeDB columns
    ''' are renamed; for example, "Up_Rim_to_Invert" becomes "Rim_to_Invert_(U)", while unlisted
    ''' names and every name for other types come back unchanged. With a map, a key that is not in
    ''' it throws, and the catch returns the name unchanged.
    ''' </summary>
    Private Function PTFieldName(ByVal ImportField As String) As String
        Try
            If mdictFieldMap Is Nothing Then
                If menuImportSourceType = ImportSourceType.isPACPExchangeDB Then
                    Select Case ImportField
                        Case "Surveyed_By"
                            Return "Surveyor_Name"
                        Case "Up_Rim_to_Invert"
                            Return "Rim_to_Invert_(U)"
                        Case "Up_Grade_to_Invert"
                            Return "Grade_to_Invert_(U)"
                        Case "Up_Rim_to_Grade"
                            Return "Rim_to_Grade_(U)"
                        Case "Down_Rim_to_Invert"
                            Return "Rim_to_Invert_(D)"
                        Case "Down_Grade_to_Invert"
                            Return "Grade_to_Invert_(D)"
                        Case "Down_Rim_to_Grade"
                            Return "Rim_to_Grade_(D)"
                        Case "Direction"
                            Return "Direction_of_Survey"
                        Case "Height"
                            Return "Height_(Diameter)"
                    End Select
                End If
            Else
                Return mdictFieldMap.Item(ImportField)
            End If
            Return ImportField
        Catch ex As Exception
            Return ImportField
        End Try
    End Function

    ''' <summary>
    ''' Shows an open dialog whose filter depends on the current type; from cmdOpen the type is
    ''' isUnknown, so the full list appears. On OK the path is stored and ImportSourceSet detects
    ''' its type; on Cancel both keep their previous values.
    ''' </summary>
    Private Sub ImportFileSelect()
        Dim dlgOpenFile As OpenFileDialog = Nothing
        Dim strFileType As String = ""

        Try
            dlgOpenFile = New OpenFileDialog()
            With dlgOpenFile
                .Title = "Select Data Source"
                If menuImportSourceType = ImportSourceType.isNeztekDB Then
                    strFileType = strFileType & "Neztek Exchange Database (*.mdb)|*.mdb"
                ElseIf menuImportSourceType = ImportSourceType.isCityWorks Then
                    strFileType = strFileType & "Azteca CityWorks DataPump File (*.mdb)|*.mdb"
                ElseIf menuImportSourceType = ImportSourceType.isUnknown Then
                    strFileType = "LorriLia Data File (*.pth or *.ptd or *.ptl)|*.pth;*.ptd;*.ptl"
                    strFileType = strFileType & "|LorriLia Header (*.pth)|*.pth"
                    strFileType = strFileType & "|LorriLia Inspection (*.ptd)|*.ptd"
                    strFileType = strFileType & "|LorriLia Library (*.ptl)|*.ptl"
                    strFileType = strFileType & "|PACP Exchange Database (*.mdb)|*.mdb"
                    strFileType = strFileType & "|Neztek Exchange Database (*.mdb)|*.mdb"
                    strFileType = strFileType & "|Azteca CityWorks DataPump File (*.mdb)|*.mdb"
                    strFileType = strFileType & "|All Files (*.*)|*.*"
                End If

                .Filter = strFileType
                .CheckFileExists = True
                .CheckPathExists = True
                .ShowReadOnly = False
                .FileName = ""
                .FilterIndex = 0
                .InitialDirectory = ""
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    mstrImportFile = .FileName
                    Call ImportSourceSet(mstrImportFile)
                End If
            End With
        Catch ex As Exception

        Finally
            ' The dialog is disposed in Finally whether or not the user confirmed or an error
            ' occurred.
            If dlgOpenFile IsNot Nothing Then dlgOpenFile.Dispose()
            dlgOpenFile = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current grid row into the target header. Each column's DataPropertyName is mapped
    ''' through PTFieldName, and its cell text goes to the MACP header and to the first Runs field
    ''' matching ignoring case. ImportFlagSet then marks the record and RefreshBoxes redraws the
    ''' header. An exception, such as no current row, stops the copy part-way, but the Finally still
    ''' resets the import button.
    ''' </summary>
    Private Sub ImportHeader()
        Dim strField As String = ""
        Dim strValue As String = ""
        Dim strStatusField As String = ""
        Dim varData As String = ""

        Try
            If m_objTargetHeader IsNot Nothing Then
                If m_objTargetHeader.ConnData IsNot Nothing Then
                    Select Case True
                        Case menuImportSourceType = ImportSourceType.isNeztekDB
                    End Select

                    With m_objTargetHeader
                        For intCol As Integer = 0 To dgvAssets.ColumnCount - 1
                            strField = dgvAssets.Columns(intCol).DataPropertyName
                            ' A DBNull cell becomes an empty string through ToString, so empty
                            ' database values clear the target field.
                            strValue = dgvAssets.CurrentRow.Cells(intCol).Value.ToString
                            varData = strValue

                            strStatusField = PTFieldName(strField)
                            If strStatusField.Length > 0 Then
                                ' A field the MACP header does not have throws and is skipped
                                ' alone, so the Runs write below still happens.
                                If m_objMACPTargetHeader IsNot Nothing Then
                                    Try
                                        m_objMACPTargetHeader.Fields(strStatusField).Data = varData
                                    Catch ex As Exception

                                    End Try
                                End If

                                Dim intHandle As Integer
                                For intHandle = 1 To .Runs.Fields.Count()
                                    If .Runs.Fields.Item(intHandle).fieldname.ToString.ToUpper = strStatusField.ToUpper Then
                                        .Runs.Fields.Item(intHandle).data = varData
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        ' ImportFlagSet runs after the loop, so if a grid column maps to the
                        ' status field, its copied value is replaced with True.
                        Call ImportFlagSet()
                        .RefreshBoxes()
                    End With
                End If
            End If
        Catch ex As Exception

        Finally
            cmdImportHeader.Enabled = (dgvAssets.RowCount > 0)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a database detected as isLorriLiaDB. ADODB is used only to list the fields of the
    ''' table that matches the header's inspection type; the chosen columns are then fetched through
    ''' OleDb and bound to the grid.
    ''' </summary>
    Private Sub LorriLiaDBHeaderLoad(ByRef strLorriLiaFile As String)
        Dim conLorriLia As ADODB.Connection = Nothing
        Dim rsData As ADODB.Recordset = Nothing
        Dim rsFields As ADODB.Recordset = Nothing
        Dim strSQL As String = ""
        Dim strFields As String = ""

        Try
            ' Exits without touching the grid on an empty path, a missing file or no target
            ' header, because the table choice needs the header's InspectionType.
            If strLorriLiaFile.Length <= 0 Then Exit Sub
            If Not System.IO.File.Exists(strLorriLiaFile) Then Exit Sub
            If m_objTargetHeader Is Nothing Then Exit Sub

            conLorriLia = New ADODB.Connection()
            With conLorriLia
                ' Opened read-only through the Jet 4.0 provider with a database password, which
                ' must be set before Open.
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .ConnectionString = "Data Source=" & strLorriLiaFile
                .Mode = ADODB.ConnectModeEnum.adModeRead
                .Properties("Jet OLEDB:Database Password").Value = "YOUR_DB_PASSWORD"
                .Open()
            End With

            ' Manhole headers read Manholes, connection headers read Connections, and every other
            ' inspection type reads Runs.
            Select Case True
                Case m_objTargetHeader.InspectionType = PTHeaderOCX.enuInspectionType.TypeManhole
                    strSQL = "SELECT * FROM Manholes"
                Case m_objTargetHeader.InspectionType = PTHeaderOCX.enuInspectionType.TypeConnection
                    strSQL = "SELECT * FROM Connections"
                Case Else
                    strSQL = "SELECT * FROM Runs"
            End Select

            rsData = New ADODB.Recordset
            rsData.Open(strSQL, conLorriLia, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            For Each pthCurField As ADODB.Field In rsData.Fields
                With pthCurField
                    Select Case .Name.ToUpper
                        ' Columns in this list are left out of the grid by the empty branch. Names
                        ' are compared in upper case, so "RunID" matches "RUNID".
                        Case "RUNID", "MPEGPATH", "O_&_M_GRADING", "STRUCTURAL_GRADING", _
                                "DESIGNSLOPE", "ENDFRAME", "DISCNAME", "GIS_MAP", _
                                "DATE", "TIME", "VIDEOID"
                        Case Else
                            ' Builds a bracketed, comma-separated list so names with spaces stay
                            ' valid SQL; for example, Street and Up MH give "[Street], [Up MH]".
                            If strFields.Length <= 0 Then
                                strFields = "[" & pthCurField.Name & "]"
                            Else
                                strFields = strFields & ", [" & pthCurField.Name & "]"
                            End If
                    End Select
                End With
            Next

            rsData.Close()
            rsData = Nothing

            ' Replaces the "*" with the list, so "SELECT * FROM Runs" becomes "SELECT [Street],
            ' [Up MH] FROM Runs". If every column was excluded the list is empty, the query fails,
            ' and the catch leaves the grid unchanged.
            strSQL = strSQL.Replace("*", strFields)

            ' The ADODB connection is closed before OleDb opens the same file.
            conLorriLia.Close()
            conLorriLia = Nothing
            Using conData As OleDbConnection = DataHelpers.CreateConnection(strLorriLiaFile, True, "YOUR_DB_PASSWORD")
                Using daData As OleDbDataAdapter = DataHelpers.CreateAdapter(strSQL, conData)
                    Dim dtData As New DataTable("data")
                    daData.Fill(dtData)

                    ' Setting DataSource to Nothing first drops the previous table's bound
                    ' columns, and DataMember names the new table before it is attached; the other
                    ' loaders repeat this sequence.
                    dgvAssets.DataSource = Nothing
                    dgvAssets.DataMember = dtData.TableName
                    dgvAssets.DataSource = dtData
                End Using
            End Using

        Catch ex As Exception

        Finally
            ' Closes whatever is still open, whether the load succeeded or threw.
            If rsData IsNot Nothing AndAlso rsData.State = ADODB.ObjectStateEnum.adStateOpen Then rsData.Close()
            rsData = Nothing
            If rsFields IsNot Nothing AndAlso rsFields.State = ADODB.ObjectStateEnum.adStateOpen Then rsFields.Close()
            rsFields = Nothing
            If conLorriLia IsNot Nothing AndAlso conLorriLia.State = ADODB.ObjectStateEnum.adStateOpen Then conLorriLia.Close()
            conLorriLia = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Detects the import format from the extension and, for .mdb files, by probing for known
    ''' tables. The type is reset to isUnknown first, so a missing file, an unlisted extension or an
    ''' exception all leave isUnknown.
    ''' </summary>
    Private Sub ImportSourceSet(ByRef strFile As String)
        Dim conSystem As ADODB.Connection = Nothing
        Dim rsSource As ADODB.Recordset = Nothing
        Dim strSQL As String = ""
        Dim bolError As Boolean = False

        Try
            menuImportSourceType = ImportSourceType.isUnknown
            If System.IO.File.Exists(strFile) Then
                Select Case System.IO.Path.GetExtension(strFile).ToUpper
                    Case ".MDB"
                        conSystem = New ADODB.Connection()
                        With conSystem
                            .Provider = "Microsoft.Jet.OLEDB.4.0"
                            .ConnectionString = "Data Source=" & strFile
                            .Mode = ADODB.ConnectModeEnum.adModeRead
                            .Properties("Jet OLEDB:Database Password").Value = "YOUR_DB_PASSWORD"
                            .Open()
                        End With

                        rsSource = New ADODB.Recordset

                        ' Probes run in a fixed order, and the first open that succeeds decides
                        ' the type. CCTVFlex gives isNeztekDB, Inspections with Conditions gives
                        ' isPACPExchangeDB, MH_Inspections with MH_Conditions gives
                        ' isMACPExchangeDB, Runs with Details gives isLorriLiaDB, STVINSPECTION
                        ' with STVOBSERVATION gives isCityWorks, and SWNET gives isMasterSeries. A
                        ' file holding tables for two formats takes the earlier one.
                        Try
                            rsSource.Open("CCTVFlex", conSystem, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                        Catch ex As Exception
                            bolError = True
                        End Try

                        If bolError Then
                            bolError = False
                            ' Only whether the open succeeds matters; the rows are not read before
                            ' the recordset is closed.
                            strSQL = "SELECT * FROM Inspections, Conditions"
                            Try
                                rsSource.Open(strSQL, conSystem, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                            Catch ex As Exception
                                bolError = True
                            End Try

                            If bolError Then
                                bolError = False
                                strSQL = "SELECT * FROM MH_Inspections, MH_Conditions"
                                Try
                                    rsSource.Open(strSQL, conSystem, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                                Catch ex As Exception
                                    bolError = True
                                End Try

                                If bolError Then
                                    bolError = False
                                    strSQL = "SELECT * FROM Runs, Details"
                                    Try
                                        rsSource.Open(strSQL, conSystem, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                                    Catch ex As Exception
                                        bolError = True
                                    End Try

                                    If bolError Then
                                        bolError = False
                                        strSQL = "SELECT * FROM STVINSPECTION, STVOBSERVATION"
                                        Try
                                            rsSource.Open(strSQL, conSystem, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                                        Catch ex As Exception
                                            bolError = True
                                        End Try

                                        If bolError Then
                                            bolError = False
                                            strSQL = "SELECT * FROM SWNET"
                                            Try
                                                rsSource.Open(strSQL, conSystem, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                                            Catch ex As Exception
                                                bolError = True
                                            End Try

                                            ' No probe opened, so the file falls back to
                                            ' isGenericMDB.
                                            If bolError Then
                                                menuImportSourceType = ImportSourceType.isGenericMDB
                                            Else
                                                menuImportSourceType = ImportSourceType.isMasterSeries
                                            End If
                                        Else
                                            menuImportSourceType = ImportSourceType.isCityWorks
                                        End If
                                    Else
                                        menuImportSourceType = ImportSourceType.isLorriLiaDB
                                    End If
                                Else
                                    menuImportSourceType = ImportSourceType.isMACPExchangeDB
                                End If
                            Else
                                menuImportSourceType = ImportSourceType.isPACPExchangeDB
                            End If
                        Else
                            menuImportSourceType = ImportSourceType.isNeztekDB
                        End If

                        ' Closes the recordset only if the successful probe left it open.
                        If rsSource.State = ADODB.ObjectStateEnum.adStateOpen Then rsSource.Close()
                        conSystem.Close()
                    ' The column delimiter comes from the mnuOptionsTextDelims menu, not the
                    ' extension, so a .csv file is split on semicolons if that item is checked.
                    Case ".TXT", ".CSV"
                        menuImportSourceType = ImportSourceType.isDelimitedText
                    Case ".PTH"
                        menuImportSourceType = ImportSourceType.isPTH
                    ' Library and inspection files go through the same loader as project
                    ' databases, LorriLiaDBHeaderLoad.
                    Case ".PTL", ".PTD"
                        menuImportSourceType = ImportSourceType.isLorriLiaDB
                End Select

                rsSource = Nothing
                conSystem = Nothing
            End If
        Catch ex As Exception
            ' Probe failures are caught locally, so this catch mainly sees a connection that
            ' cannot be opened; the type then stays isUnknown.
            menuImportSourceType = ImportSourceType.isUnknown
        Finally
            If rsSource IsNot Nothing AndAlso rsSource.State = ADODB.ObjectStateEnum.adStateOpen Then rsSource.Close()
            rsSource = Nothing
            If conSystem IsNot Nothing AndAlso conSystem.State = ADODB.ObjectStateEnum.adStateOpen Then conSystem.Close()
            conSystem = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Turns the "MPEG Filter" variable ("MH MPEG Filter" for manhole headers) into field names,
    ''' with the text of each {...} pair becoming one name. Collection starts switched on, so text
    ''' before the first "{" joins the first name, while text between "}" and the next "{" is
    ''' dropped. Example: "{UPID}-{DNID}" gives UPID and DNID, and "A{B}" gives "AB". A repeated
    ''' name makes Add throw, and the catch returns the names gathered so far.
    ''' </summary>
    Private Function FieldsFromNamingConvention(ByVal objCon As ADODB.Connection, _
                                                ByVal inspType As PTHeaderOCX.enuInspectionType) As Dictionary(Of String, String)
        Dim bolInclude As Boolean = True
        Dim dictFields As Dictionary(Of String, String) = Nothing
        Dim strFields As String = ""
        Dim strHandle As String = ""

        Try
            dictFields = New Dictionary(Of String, String)()

            ' An empty dictionary, not Nothing, comes back when there is no connection.
            If objCon Is Nothing Then Return dictFields

            If inspType = PTHeaderOCX.enuInspectionType.TypeManhole Then
                ' The variable is read from the database named by the connection's "Data Source"
                ' property.
                strFields = VariableData.GetVariable(CStr(objCon.Properties("Data Source").Value), "MH MPEG Filter")
            Else
                strFields = VariableData.GetVariable(CStr(objCon.Properties("Data Source").Value), "MPEG Filter")
            End If

            For Each chrCol As Char In strFields.ToCharArray
                Select Case chrCol
                    Case "{"c
                        bolInclude = True
                    Case "}"c
                        bolInclude = False
                        dictFields.Add(strHandle, strHandle)
                        strHandle = ""
                    Case Else
                        If bolInclude Then
                            strHandle = strHandle & chrCol
                        End If
                End Select
            Next

            Return dictFields
        Catch ex As Exception
            Return dictFields
        Finally
            ' Clearing the local in Finally does not affect the result, because the Return value
            ' has already been taken.
            dictFields = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the record table of a detected database into the grid, using a fixed table for each
    ''' known type or the first user table for isGenericMDB. For isNeztekDB it adds a Boolean Status
    ''' column, marks inspected rows through InspectionSyncNeztek, moves Status, UPID, DNID,
    ''' GROUPPROJ and RAISEERROR to the left, and freezes them.
    ''' </summary>
    Private Sub MDBAssetLoad(ByVal MDBFile As String, ByVal isSystem As ImportSourceType)
        Dim strSQL As String = ""

        Try
            If Not System.IO.File.Exists(MDBFile) Then Exit Sub

            If isSystem = ImportSourceType.isNeztekDB Then strSQL = "SELECT * FROM CCTVFLEX"
            If isSystem = ImportSourceType.isCityWorks Then strSQL = "SELECT * FROM STVINSPECTION"
            If isSystem = ImportSourceType.isMasterSeries Then strSQL = "SELECT * FROM SWNET"

            Using conData As OleDbConnection = DataHelpers.CreateConnection(MDBFile, True, "")
                ' A generic database shows its first table.
                If isSystem = ImportSourceType.isGenericMDB Then strSQL = "SELECT * FROM [" & CStr(conData.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"}).Rows(0)("TABLE_NAME")) & "]"
                Using daData As OleDbDataAdapter = DataHelpers.CreateAdapter(strSQL, conData)
                    Dim dtData As New DataTable("data")
                    daData.Fill(dtData)

                    ' Status is added after Fill, so it starts as DBNull in every row, and only
                    ' rows matched by InspectionSyncNeztek become True.
                    If isSystem = ImportSourceType.isNeztekDB Then dtData.Columns.Add("Status", GetType(Boolean))

                    dgvAssets.DataSource = Nothing
                    dgvAssets.DataMember = dtData.TableName
                    dgvAssets.DataSource = dtData

                    ' Display indexes are set after binding because the grid has no columns before
                    ' that; a missing column name throws and skips the rest of the reordering.
                    ' Freezing RAISEERROR also freezes every column displayed to its left.
                    If isSystem = ImportSourceType.isNeztekDB Then
                        InspectionSyncNeztek(conData)
                        dgvAssets.Columns("Status").DisplayIndex = 0
                        dgvAssets.Columns("UPID").DisplayIndex = 1
                        dgvAssets.Columns("DNID").DisplayIndex = 2
                        dgvAssets.Columns("GROUPPROJ").DisplayIndex = 3
                        dgvAssets.Columns("RAISEERROR").DisplayIndex = 4
                        dgvAssets.Columns("RAISEERROR").Frozen = True
                    End If
                End Using
            End Using
        Catch ex As Exception

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Sets Status to True on grid rows whose INSPKEY value appears in the INSPEKEY column of
    ''' SRCESCTV, and unmatched rows keep DBNull. The key is concatenated into a DataTable filter;
    ''' for example, INSPKEY 42 gives "INSPEKEY = 42". A row whose INSPKEY cannot convert to Integer
    ''' throws and ends the pass for that row and every later one.
    ''' </summary>
    Private Sub InspectionSyncNeztek(ByVal conNeztek As System.Data.Common.DbConnection)
        Dim intInspection As Integer = 0
        Try
            Dim dtInspection As System.Data.DataTable = New DataTable("SRCESCTV")

            Using daInspection As OleDb.OleDbDataAdapter = DataHelpers.CreateAdapter("SELECT * FROM SRCESCTV", conNeztek)
                daInspection.Fill(dtInspection)
            End Using

            For intRow As Integer = 0 To dgvAssets.RowCount - 1
                intInspection = CInt(dgvAssets.Rows(intRow).Cells("INSPKEY").Value)
                If dtInspection.Select("INSPEKEY = " & intInspection).Count > 0 Then
                    dgvAssets.Rows(intRow).Cells("Status").Value = True
                End If
            Next

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sets Status to True on grid rows whose InspectionID has at least one row in the Conditions
    ''' table. Integer.Parse of the cell text means an empty or non-numeric ID stops the pass at
    ''' that row.
    ''' </summary>
    Private Sub InspectionSyncNASSCO(ByVal conNASSCO As System.Data.Common.DbConnection)
        Dim intInspection As Integer = 0
        Try
            Dim dtInspection As DataTable = New DataTable("Conditions")

            Using daInspection As System.Data.Common.DbDataAdapter = DatabaseHelpers.CreateAdapter("SELECT * FROM Conditions", conNASSCO)
                daInspection.Fill(dtInspection)
            End Using

            For intRow As Integer = 0 To dgvAssets.RowCount - 1
                intInspection = Integer.Parse(CStr(dgvAssets.Rows(intRow).Cells("InspectionID").Value))
                If dtInspection.Select("InspectionID = " & intInspection).Count > 0 Then
                    dgvAssets.Rows(intRow).Cells("Status").Value = True
                End If
            Next

        Catch ex As Exception

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads an exchange database. The MACP flag selects manhole inspections joined to their custom
    ''' fields on InspectionID; otherwise Inspections is read with either the fixed asset list or
    ''' all columns, depending on the menu option. It sets menuImportSourceType to match, adds a
    ''' Status column shown first, and marks inspected rows via InspectionSyncNASSCO.
    ''' </summary>
    Private Sub PACPHeaderLoad(ByVal PACPExchangeFile As String, Optional bolMACP As Boolean = False)
        Dim strSQL As String = ""
        Dim strFields As String = ""

        Try
            If Not System.IO.File.Exists(PACPExchangeFile) Then Exit Sub

            If bolMACP Then
                strSQL = "SELECT * FROM MH_Inspections, MH_Custom_Fields WHERE MH_Custom_Fields.InspectionID = MH_Inspections.InspectionID"
                menuImportSourceType = ImportSourceType.isMACPExchangeDB
            Else
                ' The asset list keeps InspectionID so InspectionSyncNASSCO can still match rows
                ' against Conditions.
                strFields = "Owner, Drainage_Area, Pipe_Segment_Reference, Street, City, Location_Details, Upstream_MH, Up_Rim_to_Invert, Up_Grade_to_Invert, "
                strFields = strFields & "Up_Rim_to_Grade, Downstream_MH, Down_Rim_to_Invert, Down_Grade_to_Invert, Down_Rim_to_Grade, Sewer_Use, Height, "
                strFields = strFields & "Width, Shape, Material, Lining_Method, Pipe_Joint_Length, Total_Length, Year_Laid, Year_Renewed, Sewer_Category, "
                strFields = strFields & "Location_Code, InspectionID"

                If mnuOptionsPACPImports(mcPACPImportAsset).Checked Then
                    strSQL = "SELECT " & strFields & " FROM Inspections"
                Else
                    strSQL = "SELECT * FROM Inspections"
                End If
                menuImportSourceType = ImportSourceType.isPACPExchangeDB
            End If

            Using conPACP As OleDbConnection = DataHelpers.CreateConnection(PACPExchangeFile, True, "")
                Using daPACP As OleDbDataAdapter = DataHelpers.CreateAdapter(strSQL, conPACP)
                    Dim dtPACP As New DataTable("data")
                    daPACP.Fill(dtPACP)
                    dtPACP.Columns.Add("Status", GetType(Boolean))
                    dgvAssets.DataSource = Nothing
                    dgvAssets.DataMember = dtPACP.TableName
                    dgvAssets.DataSource = dtPACP
                    dgvAssets.Columns("Status").DisplayIndex = 0
                End Using

                ' Runs inside the connection's Using block so it reuses the open connection after
                ' the adapter is disposed.
                Call InspectionSyncNASSCO(conPACP)
            End Using
        Catch ex As Exception

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reads a text header file made of blocks from "[Inspection Begin]" to "[Inspection End]",
    ''' each holding TYPE=, CUSTOMER=, FIELDS= and DATA= lines. Each kept block with both fields and
    ''' data adds one row. Column names come from the FIELDS= line of the last kept block, and both
    ''' names and values are split on ";".
    ''' </summary>
    Private Sub PTHHeaderLoad()
        Dim objStream As System.IO.StreamReader = Nothing
        Dim strInput As String = ""
        Dim strFields As String = ""
        Dim strData As String = ""
        Dim strDataComplete As String = ""
        Dim strKeptFields As String = ""
        Dim intType As PTHeaderOCX.enuInspectionType = 0
        Dim intRows As Integer = 0

        Try
            If Not System.IO.File.Exists(mstrImportFile) Then Exit Sub

            objStream = System.IO.File.OpenText(mstrImportFile)
            While Not objStream.EndOfStream
                strInput = objStream.ReadLine
                ' Inside a block, each line is tested for TYPE=, CUSTOMER=, FIELDS= and DATA= in
                ' that order with the key matched ignoring case, and the trimmed text after the
                ' first key found is taken.
                If strInput.Contains("[Inspection Begin]") Then
                    Do
                        strInput = objStream.ReadLine
                        If strInput.ToUpper.Contains("TYPE=") Then
                            intType = 0
                            Dim intTempType As Integer = 0
                            ' An unparseable TYPE leaves 0, and type 0 keeps the block.
                            Integer.TryParse(strInput.Substring(strInput.ToUpper.IndexOf("TYPE=") + "TYPE=".Length).Trim, intTempType)
                            intType = CType(intTempType, PTHeaderOCX.enuInspectionType)
                            ' TYPE is a bit mask, and a block is kept when it contains every bit
                            ' of the header's InspectionType, so a target header must be set.
                            ' Example: header type 1 keeps TYPE=3 (3 And 1 = 1) and drops TYPE=2
                            ' (2 And 1 = 0). Dropping clears the block's fields and data, and the
                            ' outer loop ignores its remaining lines until the next "[Inspection
                            ' Begin]".
                            If intType > 0 Then
                                If Not (intType And m_objTargetHeader.InspectionType) = m_objTargetHeader.InspectionType Then
                                    strFields = ""
                                    strData = ""
                                    Exit Do
                                End If
                            End If
                        ElseIf strInput.ToUpper.Contains("CUSTOMER=") Then
                            mstrPTHCustomer = strInput.Substring(strInput.ToUpper.IndexOf("CUSTOMER=") + "CUSTOMER=".Length).Trim
                        ElseIf strInput.ToUpper.Contains("FIELDS=") Then
                            strFields = strInput.Substring(strInput.ToUpper.IndexOf("FIELDS=") + "FIELDS=".Length).Trim
                        ElseIf strInput.ToUpper.Contains("DATA=") Then
                            strData = strInput.Substring(strInput.ToUpper.IndexOf("DATA=") + "DATA=".Length).Trim
                        End If
                    Loop While Not strInput.Contains("[Inspection End]")
                    ' Kept rows are collected as CRLF-joined text and split again when the table
                    ' is built.
                    If strData.Length > 0 And strFields.Length > 0 Then
                        strKeptFields = strFields
                        If strDataComplete.Length <= 0 Then
                            strDataComplete = strData
                            intRows = 1
                        Else
                            strDataComplete = strDataComplete & vbCrLf & strData
                            intRows += 1
                        End If
                    End If
                End If
            End While
            ' If no block was kept, the grid is not touched.
            If strDataComplete.Length > 0 Then
                Dim dtHeader As New DataTable("PTH")
                Dim strColumn As String
                Dim drData As DataRow
                Dim strRow() As String
                Dim strCol() As String
                Dim intCol As Integer

                ' Only the last kept FIELDS= line names the columns, so rows from blocks with
                ' another field list fill columns by position.
                For Each strColumn In strKeptFields.Split(";"c)
                    dtHeader.Columns.Add(strColumn, GetType(String))
                Next
                strRow = strDataComplete.Split(New String() {vbCrLf}, StringSplitOptions.None)
                For Each strRowData As String In strRow
                    drData = dtHeader.NewRow
                    intCol = 0
                    strCol = strRowData.Split(";"c)
                    For Each strColData As String In strCol
                        ' A row with more values than columns throws, and the catch abandons the
                        ' whole load with the grid unchanged.
                        drData(intCol) = strColData
                        intCol += 1
                    Next
                    dtHeader.Rows.Add((drData))
                Next
                dgvAssets.DataSource = Nothing
                dgvAssets.DataMember = dtHeader.TableName
                dgvAssets.DataSource = dtHeader
            End If
            ' The stream is closed and cleared here on success, so the Finally closes it only
            ' after an exception.
            If objStream IsNot Nothing Then
                objStream.Close()
                objStream.Dispose()
            End If
            objStream = Nothing
        Catch ex As Exception

        Finally
            If objStream IsNot Nothing Then
                objStream.Close()
                objStream.Dispose()
            End If
            objStream = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads a delimited text file whose first line holds the column names. Only the first
    ''' character of ColDelimiter is used, every line is split on it without quote handling, and
    ''' rows are split on CRLF.
    ''' </summary>
    Private Sub TXTHeaderLoad(ByVal RowDelimiter As String, ByVal ColDelimiter As String)
        Dim objStream As System.IO.StreamReader = Nothing
        Dim intRows As Integer = 0
        Dim intCols As Integer = 0
        Dim strFields As String = ""
        Dim strData As String = ""

        Try
            If Not System.IO.File.Exists(mstrImportFile) Then Exit Sub

            objStream = System.IO.File.OpenText(mstrImportFile)
            strFields = objStream.ReadLine
            intCols = strFields.Split(CChar(ColDelimiter)).Length - 1
            ' ReadLine strips the header's line break, so it is restored as CRLF and the header
            ' becomes the first piece of the split below.
            strData = strFields & vbCrLf & objStream.ReadToEnd
            intRows = strData.Split(vbCrLf).Length
            objStream.Close()
            objStream.Dispose()
            objStream = Nothing

            Dim dtHeader As New DataTable("TXT")
            Dim strColumn As String

            Dim bolFirst As Boolean = True
            For Each strRowData As String In strData.Split(New String() {vbCrLf}, StringSplitOptions.None)
                If bolFirst Then
                    For Each strColumn In strRowData.Split(CChar(ColDelimiter))
                        ' Header names become string columns; a repeated name throws and the load
                        ' is abandoned before the grid is rebound.
                        dtHeader.Columns.Add(strColumn, GetType(String))
                    Next
                    bolFirst = False
                Else
                    Dim drData As DataRow = dtHeader.NewRow
                    Dim intCol As Integer = 0
                    ' With a comma, "MH1,MH2,Main St" fills three columns by position, and a line
                    ' with more pieces than header columns throws, so nothing is bound.
                    For Each strColData As String In strRowData.Split(CChar(ColDelimiter))
                        drData(intCol) = strColData
                        intCol += 1
                    Next
                    dtHeader.Rows.Add((drData))
                End If
            Next
            dgvAssets.DataSource = Nothing
            dgvAssets.DataMember = dtHeader.TableName
            dgvAssets.DataSource = dtHeader

        Catch ex As Exception

        Finally
            If objStream IsNot Nothing Then
                objStream.Close()
                objStream.Dispose()
            End If
            objStream = Nothing
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdClose.Click
        Try
            ' DoEvents before and after Close lets pending paint and input messages be handled
            ' around closing.
            System.Windows.Forms.Application.DoEvents()
            Me.Close()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdImportHeader_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdImportHeader.Click
        Try
            ImportHeader()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdOpen_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOpen.Click
        Try
            ' Resets the type so ImportFileSelect offers every file type and ImportSourceSet
            ' detects it afresh.
            menuImportSourceType = ImportSourceType.isUnknown
            ImportFileOpen()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves to the next row after the current one that matches txtSearch, wrapping to the top. The
    ''' filter ORs one test per column: numeric columns compare for equality when the text is
    ''' numeric, and string columns use LIKE with the text anywhere and single quotes doubled.
    ''' Example: "12" over numeric RunID and text Street gives "[RunID] = 12 OR [Street] LIKE
    ''' '%12%'".
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdSearch.Click
		Dim intHandle As Integer
        Dim bolMatch As Boolean = False

        Dim dtData As DataTable
        Dim drData() As DataRow
        Dim strCriteria As String
        Dim dcColumn As DataColumn

        Try
            ' The import button stays disabled after a search until the grid is clicked or a file
            ' is loaded.
            cmdImportHeader.Enabled = False

            dtData = CType(dgvAssets.DataSource, DataTable)
            strCriteria = ""
            For Each dcColumn In dtData.Columns
                If dcColumn.IsNumericType AndAlso IsNumeric(txtSearch.Text) Then
                    If Not String.IsNullOrEmpty(strCriteria) Then
                        strCriteria = strCriteria & " OR "
                    End If
                    strCriteria = strCriteria & "[" & dcColumn.ColumnName & "] = " & txtSearch.Text
                ElseIf dcColumn.IsStringType Then
                    If Not String.IsNullOrEmpty(strCriteria) Then
                        strCriteria = strCriteria & " OR "
                    End If
                    strCriteria = strCriteria & "[" & dcColumn.ColumnName & "] LIKE '%" & txtSearch.Text.Replace("'", "''") & "%'"
                End If
            Next
            drData = dtData.Select(strCriteria)

            bolMatch = False
            If drData.Count > 0 Then
                ' The first pass scans from the row after the current one to the end. Matches are
                ' found by comparing each grid row's bound DataRow with the Select results, so
                ' grid order, not table order, decides which match comes next.
                For intHandle = dgvAssets.CurrentRow.Index + 1 To dgvAssets.RowCount - 1
                    For Each drAsset As DataRow In drData
                        If CType(dgvAssets.Rows(intHandle).DataBoundItem, DataRowView).Row.Equals(drAsset) Then
                            bolMatch = True
                            dgvAssets.CurrentCell = dgvAssets.Rows(intHandle).Cells(0)
                            Exit For
                        End If
                    Next
                    If bolMatch Then Exit For
                Next
                If Not bolMatch Then
                    ' The second pass wraps from the top through the current row, so a single
                    ' match on the current row is found again.
                    For intHandle = 0 To dgvAssets.CurrentRow.Index
                        For Each drAsset As DataRow In drData
                            If CType(dgvAssets.Rows(intHandle).DataBoundItem, DataRowView).Row.Equals(drAsset) Then
                                bolMatch = True
                                dgvAssets.CurrentCell = dgvAssets.Rows(intHandle).Cells(0)
                                Exit For
                            End If
                        Next
                        If bolMatch Then Exit For
                    Next
                End If
            End If

            If bolMatch Then
                lblStatus.Text = "Match Found"
            Else
                lblStatus.Text = "No Match Found"
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The Static flag persists across activations of this form instance. The first activation
    ''' loads the file if it exists, using the type set in frmImportR2_Load; later activations
    ''' reload only when the grid has no columns, detecting the type again first.
    ''' </summary>
    Private Sub frmImportR2_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
        Static bolFirst As Boolean = False
        Try
            If Not bolFirst Then
                bolFirst = True
                If System.IO.File.Exists(mstrImportFile) Then
                    ImportFileRead()
                    cmdImportHeader.Enabled = (dgvAssets.RowCount > 0)
                End If
            Else
                If System.IO.File.Exists(mstrImportFile) And dgvAssets.ColumnCount = 0 Then
                    Call ImportSourceSet(mstrImportFile)
                    ImportFileRead()
                    cmdImportHeader.Enabled = (dgvAssets.RowCount > 0)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Import_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        ' Only pumps pending messages while something is dragged over the form.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Configures the grid for row selection without user edits, additions or deletions, and
    ''' detects the type of a preset file. intSetting is 0, so the import-all option starts checked.
    ''' </summary>
    Private Sub frmImportR2_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Load
		
		Dim intSetting As Integer = 0
		
		Try
            With dgvAssets
                .Left = 8
                .Top = 8
                ' With EditProgrammatically, cell values change only through code, so what
                ' ImportHeader copies is what the loader read.
                .EditMode = DataGridViewEditMode.EditProgrammatically
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .ShowRowErrors = False
                .ShowEditingIcon = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToOrderColumns = False
                .AllowUserToResizeRows = False
                .AllowUserToResizeColumns = True
                .BorderStyle = BorderStyle.None
            End With

            lblStatus.Text = ""
            Me.Text = "Inspection Information Importer"

            If System.IO.File.Exists(mstrImportFile) Then
                Call ImportSourceSet(mstrImportFile)
            End If
            Select Case intSetting
                Case mcPACPImportAll
                    mnuOptionsPACPImports(mcPACPImportAll).Checked = True
                    mnuOptionsPACPImports(mcPACPImportAsset).Checked = False
                Case Else
                    mnuOptionsPACPImports(mcPACPImportAll).Checked = False
                    mnuOptionsPACPImports(mcPACPImportAsset).Checked = True
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lays out controls with 8-pixel margins: the four buttons are right-aligned along the bottom
    ''' from right to left, txtSearch sits between lblStatus and cmdSearch, and the grid fills the
    ''' space between the menu and the button row. On Error Resume Next keeps one failed step from
    ''' stopping the rest.
    ''' </summary>
    Private Sub frmImportR2_Resize(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Resize
		
		On Error Resume Next

        ' Layout stops early only when both dimensions are below minimum; if just one is, the
        ' controls on that axis keep their old positions.
        If Me.Width < cintMinFormWidth And Me.Height < cintMinFormHeight Then
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        If Me.Width >= cintMinFormWidth Then
            ' Adjust width
            Me.Width = Math.Max(cintMinFormWidth, Me.Width)

            With cmdClose
                ' Example: a client width of 531 and 75-pixel buttons put cmdClose at 448,
                ' cmdImportHeader at 365, cmdOpen at 282 and cmdSearch at 199.
                .Left = Me.ClientRectangle.Width - .Width - 8
            End With
            With cmdImportHeader
                .Left = cmdClose.Left - .Width - 8
            End With
            With cmdOpen
                .Left = cmdImportHeader.Left - .Width - 8
            End With
            With cmdSearch
                .Left = cmdOpen.Left - .Width - 8
            End With
            With txtSearch
                ' Width is computed before Left, so the box ends 8 pixels before cmdSearch and
                ' starts 8 pixels after the right edge of lblStatus.
                .Width = cmdSearch.Left - lblStatus.Left - lblStatus.Width - 8
                .Left = cmdSearch.Left - .Width - 8
            End With
            lblStatus.Left = 8
        End If

        If Me.Height >= cintMinFormHeight Then
            ' Adjust height
            Me.Height = Math.Max(cintMinFormHeight, Me.Height)

            With cmdClose
                .Top = Me.ClientRectangle.Height - .Height - 8
            End With
            With cmdImportHeader
                .Top = cmdClose.Top
            End With
            With cmdOpen
                .Top = cmdImportHeader.Top
            End With
            With cmdSearch
                .Top = cmdClose.Top
            End With
            With txtSearch
                ' Centres the box vertically on cmdSearch: with cmdSearch at 300, 23 pixels high,
                ' and a 20-pixel box, 300 + 1.5 = 301.5, which CInt rounds to 302.
                .Top = CInt((cmdSearch.Top + (cmdSearch.Height - txtSearch.Height) / 2.0))
            End With
            With lblStatus
                .Top = txtSearch.Top
            End With
        End If

        With dgvAssets
            ' Grid height is the button top minus the menu height and two 8-pixel gaps; for
            ' example, a button top of 300 and a 24-pixel menu give a top of 32 and a height of
            ' 260.
            .SetBounds(8, mnuOptions.Height + 8, Me.ClientRectangle.Width - 16, cmdSearch.Top - mnuOptions.Height - 8 - 8)
        End With
    End Sub

    Private Sub dgvAssets_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvAssets.MouseDown
        ' MouseDown reuses the click handler, so the import button state updates as soon as a
        ' press starts.
        dgvAssets_Click(sender, Nothing)
    End Sub

    Private Sub dgvAssets_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvAssets.Click
        cmdImportHeader.Enabled = (dgvAssets.RowCount > 0)
    End Sub

    Private Sub dgvAssets_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvAssets.DoubleClick
        ' Double-clicking a row imports it directly, the same as the import button.
        ImportHeader()
    End Sub

    ''' <summary>
    ''' Keeps the two PACP options mutually exclusive; any index other than mcPACPImportAll selects
    ''' the asset-only option, which takes effect at the next load.
    ''' </summary>
    Public Sub mnuOptionsPACPImports_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuOptionsPACPImports.Click
        Try
            Dim Index As Short = mnuOptionsPACPImports.GetIndex(CType(eventSender, System.Windows.Forms.ToolStripMenuItem))
            Select Case Index
                Case mcPACPImportAll
                    mnuOptionsPACPImports(mcPACPImportAll).Checked = True
                    mnuOptionsPACPImports(mcPACPImportAsset).Checked = False
                Case Else
                    mnuOptionsPACPImports(mcPACPImportAll).Checked = False
                    mnuOptionsPACPImports(mcPACPImportAsset).Checked = True
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unchecks every delimiter item and checks the clicked one, so ImportFileRead finds at most
    ''' one checked item; the choice applies at the next load.
    ''' </summary>
    Public Sub mnuOptionsTextDelims_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuOptionsTextDelims.Click
        Dim Index As Short
        Dim intIndex As Integer
		
		Try
            Index = mnuOptionsTextDelims.GetIndex(CType(eventSender, System.Windows.Forms.ToolStripMenuItem))
            For intIndex = 0 To mnuOptionsTextDelims.Count() - 1
                mnuOptionsTextDelims(CShort(intIndex)).Checked = False
            Next intIndex
            mnuOptionsTextDelims(Index).Checked = True
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
