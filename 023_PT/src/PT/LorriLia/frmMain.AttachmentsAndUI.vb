' Copies inspection attachments into the library and keeps the form's controls in step with the
' chosen library, staging paths and template filter. SourceConnectionOpenADO must succeed before
' AddAttachments runs, because AddAttachments reads the source PTD's Attachments table through the
' shared mconSourceADO connection and writes rows into the library through General.gconLibraryADO.
' The library text box drives much of the flow: its TextChanged handler derives the library name,
' refreshes status and calls UIRefresh and UITransferButtons, while the staging-path and template
' handlers feed FindPTDs and TemplateSearch, which fill lvwInspections and cboTemplateFilter.
' Behaviour branches throughout on My.Settings.LibraryType (SQL Server connection string or Access
' .ptl file) and on the mbTransferDisabled and mbAddDisabled mode flags.
Imports ADODB
Imports PT.LorriLia.ModuleControl
Imports PT.LorriLia.Globals
Imports System.Windows.Forms

Namespace PT.LorriLia
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Connection to the source PTD. SourceConnectionOpenADO closes and replaces it on each call,
    ''' and AddAttachments reads from it, so it must be opened for the right PTD before attachments
    ''' are copied.
    ''' </summary>
    Dim mconSourceADO As ADODB.Connection ' Jet Database object
    ''' <summary>
    ''' When True, the library label, text box and browse button are disabled by UIRefresh, and
    ''' TemplateSearch reads templates from the archive directory instead of the staging paths.
    ''' </summary>
    Dim mbAddDisabled As Boolean
    ''' <summary>
    ''' Re-entrancy guard for cmdRefresh_Click, so a second click during a running StatusRefresh is
    ''' ignored.
    ''' </summary>
    Dim mbInProcess As Boolean

    ''' <summary>
    ''' ANSI entry point of the user32 SendMessage API, used only by ListViewVisibleCount to query
    ''' the staging list view directly.
    ''' </summary>
    Private Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Sub AddAttachments(ByVal SourceID As Long, ByVal DestID As Long, ByVal IDFieldName As String,
                               ByVal strPTD As String, ByVal LibraryType As Globals.DatabaseType)
        'Purpose: add the attachments for a given runID to the destination run
        'Created: 12/18/2001
        'Modified: 7/14/2008 - Add check for missing ID value on attachments from previous versions

        Dim rsAttachments_Source As New ADOR.Recordset
        ' Opened keyset/pessimistic on the library's Attachments table so rows can be appended
        ' with AddNew and Update one source row at a time.
        Dim rsAttachments_Dest As New ADOR.Recordset
        Dim strFile As String
        Dim strInspectionFolder As String = ""


        Try
            ' The query keeps only attachments whose DetailID is zero, negative or NULL.
            ' IDFieldName is spliced in as a column name and SourceID as a number, so IDFieldName
            ' must be one of the ID columns handled below.
            Dim strSQL As Object
            strSQL = "SELECT * FROM Attachments " & _
                "WHERE " & IDFieldName & " = " & SourceID & " AND (DetailID <= 0 OR DetailID IS NULL)"
            ' Static, read-only cursor on the source so RecordCount is available for the log check
            ' below and rows can be walked with MoveNext.
            rsAttachments_Source.Open(strSQL, mconSourceADO, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            rsAttachments_Dest.Open("Attachments", General.gconLibraryADO, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            If rsAttachments_Source.RecordCount > 0 Then
                'Logging Block
                NETLog.LogCustom("Adding Attachments for " & IDFieldName & " [" & CStr(SourceID) & "]" & "…", 0)
            End If

            'Set attachment directory based on PTD
            If Not String.IsNullOrEmpty(mstrInspectionFolder) Then strInspectionFolder = UNCPath.GetUNCPath(mstrInspectionFolder, UNCPath.ShareTypes.UNC)

            ' Each source row becomes one new destination row. Fields are copied by name, with ID
            ' and FileLocation columns rewritten instead of copied.
            Do While Not rsAttachments_Source.EOF
                rsAttachments_Dest.AddNew()
                Dim pFld As Field
                For Each pFld In rsAttachments_Source.Fields
                    Select Case pFld.Name
                        ' Only the ID column named by IDFieldName is set, and it gets DestID. The
                        ' other two ID columns are left unset on the new row, so an attachment
                        ' copied for a run does not carry MHID or ConnectionID values from the
                        ' source.
                        Case "RunID", "MHID", "ConnectionID"
                            If pFld.Name = IDFieldName Then
                                rsAttachments_Dest.Fields(pFld.Name).Value = DestID
                            End If
                        Case "FileLocation"
                            strFile = ""
                            ' A NULL or empty FileLocation falls to the final Else branch, which
                            ' stores the PTD's folder (absolute for SQL Server, relative to the
                            ' library file for Access).
                            If Not rsAttachments_Source.Fields("FileLocation").Value.Equals(DBNull.Value) AndAlso
                                    Not String.IsNullOrEmpty(rsAttachments_Source.Fields("FileLocation").Value.ToString) Then
                                ' Rooted paths are handled differently from paths relative to the
                                ' PTD. Every branch ends with an absolute path for SQL Server
                                ' libraries and a path made relative to txtLibrary.Text for Access
                                ' libraries.
                                If System.IO.Path.IsPathRooted(rsAttachments_Source.Fields("FileLocation").Value.ToString) Then 'it's False if we're reading it from another source PTD
                                    ' With no inspection folder known, a rooted path is kept as is
                                    ' for SQL Server, or re-expressed relative to the library file
                                    ' for Access.
                                    If String.IsNullOrEmpty(strInspectionFolder) Then
                                        'Leave these alone, because the source of the PTD is unknown
                                        'No need to update them
                                        If LibraryType = Globals.DatabaseType.SQLServerType Then
                                            strFile = rsAttachments_Source.Fields("FileLocation").Value.ToString
                                        Else
                                            strFile = General.PathUtil.RelativePathTo(txtLibrary.Text, rsAttachments_Source.Fields("FileLocation").Value.ToString)
                                        End If
                                    Else
                                        'SAVE THE ORIGINAL RELATIVE FILENAME
                                        strFile = General.PathUtil.RelativePathTo _
                                        (System.IO.Path.GetFullPath(System.IO.Path.Combine(strInspectionFolder, System.IO.Path.GetFileName(strPTD))) _
                                        , rsAttachments_Source.Fields("FileLocation").Value.ToString)

                                        ' If RelativePathTo still returns a rooted path, it is
                                        ' used directly (made library-relative for Access).
                                        ' Otherwise the relative result is resolved again, either
                                        ' against the PTD's directory when it starts with ".\" or
                                        ' against the inspection folder.
                                        If System.IO.Path.IsPathRooted(strFile) Then
                                            If LibraryType <> Globals.DatabaseType.SQLServerType Then
                                                strFile = General.PathUtil.RelativePathTo(txtLibrary.Text, strFile)
                                            End If
                                        Else
                                            ' Substring(0, 2) needs at least two characters in
                                            ' strFile, so a one-character relative result would
                                            ' raise an exception that the outer Catch logs, ending
                                            ' the copy for this run.
                                            If strFile.Substring(0, 2) = ".\" Then
                                                strFile = System.IO.Path.GetFullPath(System.IO.Path.GetDirectoryName(strPTD) & strFile)
                                                If LibraryType <> Globals.DatabaseType.SQLServerType Then
                                                    strFile = General.PathUtil.RelativePathTo(txtLibrary.Text, strFile)
                                                End If
                                            Else
                                                strFile = System.IO.Path.GetFullPath(System.IO.Path.Combine(strInspectionFolder, strFile))
                                                If LibraryType <> Globals.DatabaseType.SQLServerType Then
                                                    strFile = General.PathUtil.RelativePathTo(txtLibrary.Text, strFile)
                                                End If
                                            End If
                                        End If
                                    End If
                                Else 'source attachment is relative to the PTD; get the full path and save it as relative to the PTL
                                    ' Example: FileLocation ".\photo.jpg" with strPTD
                                    ' "C:\Insp\job.ptd" combines to "C:\Insp\.\photo.jpg", which
                                    ' GetFullPath normalizes to "C:\Insp\photo.jpg". For an Access
                                    ' library that is then made relative to txtLibrary.Text.
                                    If rsAttachments_Source.Fields("FileLocation").Value.ToString.Substring(0, 2) = ".\" Then
                                        strFile = System.IO.Path.GetFullPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(strPTD), _
                                        rsAttachments_Source.Fields("FileLocation").Value.ToString))
                                        If LibraryType <> Globals.DatabaseType.SQLServerType Then
                                            strFile = General.PathUtil.RelativePathTo(txtLibrary.Text, strFile)
                                        End If
                                    Else
                                        ' A relative path without the ".\" prefix is kept
                                        ' unchanged when no inspection folder is known. Otherwise
                                        ' it is resolved against the inspection folder's UNC form.
                                        If String.IsNullOrEmpty(strInspectionFolder) Then
                                            strFile = rsAttachments_Source.Fields("FileLocation").Value.ToString
                                        Else
                                            strFile = System.IO.Path.GetFullPath(System.IO.Path.Combine(strInspectionFolder, rsAttachments_Source.Fields("FileLocation").Value.ToString))
                                            If LibraryType <> Globals.DatabaseType.SQLServerType Then
                                                strFile = General.PathUtil.RelativePathTo(txtLibrary.Text, strFile)
                                            End If
                                        End If
                                    End If
                                End If
                            Else 'FileLocation has no data
                                'load the inspection directory so that you can save it as relative
                                If LibraryType = Globals.DatabaseType.SQLServerType Then
                                    ' The PTD's directory is stored as the location so the
                                    ' destination row still points at the inspection's folder.
                                    strFile = System.IO.Path.GetDirectoryName(strPTD)
                                Else
                                    strFile = General.PathUtil.RelativePathTo(txtLibrary.Text, System.IO.Path.GetDirectoryName(strPTD))
                                End If
                            End If
                            ' Assigned once per FileLocation column after the branch chooses
                            ' strFile, so the destination never receives the raw source value for
                            ' this field.
                            rsAttachments_Dest.Fields("FileLocation").Value = strFile
                        ' All remaining columns are copied as is. A column missing from the
                        ' library table raises an exception, which is logged, and the rest of the
                        ' row is still copied.
                        Case Else
                            Try
                                rsAttachments_Dest.Fields(pFld.Name).Value = pFld.Value
                            Catch ex As Exception
                                'Field may not exist in the library; catch and ignore
                                'Logging Block
                                NETLog.LogCustom("The library field " & pFld.Name & " does not exist in the attachments", 0)
                            End Try

                    End Select
                Next
                ' A failed Update is logged and the pending add is cancelled, so the next AddNew
                ' starts from a clean row and the remaining attachments are still attempted.
                Try
                    rsAttachments_Dest.Update()
                Catch ex As Exception
                    'Update Attachments should be updated automatically in the activeX control
                    'if the attachments table gets out of sync for any reason, catch the error
                    'and go on - it will get resolved when the attachment is updated from the
                    'LorriLia program
                    'Logging Block
                    NETLog.LogCustom("Update Attachment for ID " & DestID & " cannot not be completed." & vbCrLf & ex.ToString, 0)
                    If rsAttachments_Dest.EditMode = ADOR.EditModeEnum.adEditAdd Then
                        rsAttachments_Dest.CancelUpdate()
                    End If
                End Try
                ' Advancing here, after the Update attempt, keeps one destination row per source
                ' row even when an Update fails.
                rsAttachments_Source.MoveNext()
            Loop

        Catch ex As Exception
            ' Any failure outside the per-row handlers, such as a failed Open, is only logged. The
            ' caller gets no error and the remaining rows are skipped.
            NETLog.LogCustom(ex.ToString, 0)
        Finally
            ' A row left in add mode by an early exit is cancelled before Close.
            If (rsAttachments_Dest IsNot Nothing) AndAlso (rsAttachments_Dest.State = ADOR.ObjectStateEnum.adStateOpen) Then
                ' Closing a recordset that still has a pending AddNew would fail, so the add is
                ' cancelled first.
                If rsAttachments_Dest.EditMode = ADOR.EditModeEnum.adEditAdd Then
                    rsAttachments_Dest.CancelUpdate()
                End If
                rsAttachments_Dest.Close()
            End If
            rsAttachments_Dest = Nothing
            ' The source recordset is closed only if it actually opened, because Open may have
            ' been the step that threw.
            If (rsAttachments_Source IsNot Nothing) AndAlso (rsAttachments_Source.State = ADOR.ObjectStateEnum.adStateOpen) Then rsAttachments_Source.Close()
            rsAttachments_Source = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the PTD file exists and the connection opened. A missing file returns
    ''' False without touching the current connection.
    ''' </summary>
    Private Function SourceConnectionOpenADO(ByVal strPTD As String) As Boolean

        Try
            If System.IO.File.Exists(strPTD) Then
                ' Any previous source connection is closed before being replaced, so only one PTD
                ' is open through this field at a time.
                If Not mconSourceADO Is Nothing Then
                    If mconSourceADO.State = ADODB.ObjectStateEnum.adStateOpen Then mconSourceADO.Close()
                End If
                mconSourceADO = Nothing
                mconSourceADO = New ADODB.Connection
                With mconSourceADO
                    ' The Jet 4.0 OLE DB provider reads the PTD as an Access database file.
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    .ConnectionString = "Data Source=" + strPTD
                    ' Open in shared read-only mode
                    .Mode = ADODB.ConnectModeEnum.adModeRead
                    ' The Jet database password property is set before Open, because the provider
                    ' reads it only when the connection opens.
                    .Properties("Jet OLEDB:Database Password").Value = "YOUR_PTD_PASSWORD"
                    .Open()
                    ' Lets the form process pending messages after a potentially slow open.
                    Application.DoEvents()
                    'Logging Block
                    NETLog.LogFlow("Opened ADO Connection to LorriLia Inspection Source [" + strPTD + "]", NETLog.enuCommonEvent.ceNA, 0)
                End With
                Return True
            Else
                Return False
            End If
        Catch ex As System.Exception
            ' If Open throws, mconSourceADO holds a new, unopened connection, so callers must
            ' check the return value.
            'Logging Block
            NETLog.LogFlow("Error opening connection to [" + strPTD + "]. " + ex.Message(), NETLog.enuCommonEvent.ceNA, 0)
            Return False
        Finally
            ' Flushes trace output on every exit path, including the early False returns.
            Trace.Flush()
        End Try
    End Function
    ''' <summary>
    ''' Enables and shows controls from the current library text, staging-list selection, mode flags
    ''' and the AutoSearch setting. Any exception is shown to the user instead of propagating.
    ''' </summary>
    Private Sub UIRefresh()
        'Purpose: alter the user interface based on user choices
        'Created: 4/8/2005

        Dim bLibExists As Boolean
        Try
            ' The Add Field menu needs an existing library file, so it checks the file system
            ' rather than the text-box contents alone.
            bLibExists = My.Computer.FileSystem.FileExists(txtLibrary.Text)
            mnuLibraryAddField.Enabled = bLibExists
            bLibExists = bLibExists Or My.Computer.FileSystem.DirectoryExists(txtArchiveDir.Text)
            cmdRemove.Enabled = lvwStagingPaths.SelectedItems.Count > 0
            ' In add-only mode (mbTransferDisabled) the staging-path panel is collapsed.
            SplitContainer1.Panel1Collapsed = mbTransferDisabled
            lblLibrary.Enabled = Not mbAddDisabled
            txtLibrary.Enabled = Not mbAddDisabled
            cmdLibraryPath.Enabled = Not mbAddDisabled
            ' With AutoSearch on, inspections are searched as paths are checked, so the manual
            ' Find Inspections button is hidden.
            tsbFindInspections.Visible = Not (My.Settings.AutoSearch)
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & "Stack: " & ex.StackTrace, "Error", MessageBoxButtons.OK)
        End Try


    End Sub
    ''' <summary>
    ''' Enables the "all" and "selected" transfer buttons and sets their captions for one of three
    ''' modes: add to library, transfer to library, or copy to archive when no library is set. If no
    ''' mode applies, both buttons end up disabled.
    ''' </summary>
    Private Sub UITransferButtons()
        'Purpose: manage the state of the transfer buttons based on library status and AUTIDs
        'Created: 4/10/2006

        Dim bTransferReady As Boolean = False 'some inspections are ready to transfer
        Dim bTransferSelected As Boolean = False 'ready inspections are selected

        'first check that a library is specified to know what type of transfer
        Dim bLibraryExists As Boolean = False
        ' For SQL Server any non-empty connection string counts as a library. For Access the text
        ' only has to end in "ptl" (any case) and be longer than four characters, so "a.ptl"
        ' qualifies without the file being checked.
        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            bLibraryExists = Not (String.IsNullOrEmpty(txtLibrary.Text))
        Else
            'Does the file exist 
            '   1. Be aware that for a Access file we will need to check the file
            bLibraryExists = ((txtLibrary.Text.Length > 4) And (txtLibrary.Text.ToLower.EndsWith("ptl")))
        End If

        If bLibraryExists Then
            For Each lvwi As ListViewItem In lvwInspections.Items
                ' Add mode: every inspection whose LibraryStatus is not "Added" is ready. The loop
                ' stops early only once both a ready item and a selected ready item have been
                ' found.
                If mbTransferDisabled Then
                    If lvwi.SubItems("LibraryStatus").Text <> "Added" Then
                        bTransferReady = True
                    End If
                    If lvwi.Selected And (lvwi.SubItems("LibraryStatus").Text <> "Added") Then
                        bTransferSelected = True
                    End If

                    'if we've found something to add AND we've chosen something to add, bail out
                    If (bTransferReady And bTransferSelected) Then Exit For
                Else
                    ' Transfer mode: items are ready when TransferStatus starts with "Ready To
                    ' Transfer". When nothing is selected, the first ready item is enough, because
                    ' only "Transfer All" can be enabled.
                    If lvwi.SubItems("TransferStatus").Text.StartsWith("Ready To Transfer") Then
                        bTransferReady = True

                        'if nothing is selected, then we can only transfer all - leave
                        If (lvwInspections.SelectedItems.Count = 0) Then Exit For

                        If lvwi.Selected Then
                            bTransferSelected = True
                        End If

                        'if we've found something to add AND we've chosen something to add, bail out
                        If (bTransferReady And bTransferSelected) Then Exit For
                    End If
                End If

            Next

            If mbTransferDisabled Then
                cmdCopy.Text = "Add All New Inspections"
                cmdTransferSelected.Text = "Add Selected Inspections"
            Else
                cmdCopy.Text = "Transfer All New Inspections"
                cmdTransferSelected.Text = "Transfer Selected Inspections"
            End If
        ElseIf ((Not mbTransferDisabled Or mbAddDisabled) And txtLibrary.Text = "") Then
            ' Copy mode, used when the library text is empty and either transfer is enabled or
            ' adding is disabled: readiness comes from ArchiveStatus starting with "Not Archived".
            For Each lvwi As ListViewItem In lvwInspections.Items
                If lvwi.SubItems("ArchiveStatus").Text.StartsWith("Not Archived") Then
                    bTransferReady = True

                    'if nothing is selected, then we can only transfer all - leave
                    If (lvwInspections.SelectedItems.Count = 0) Then Exit For

                    If lvwi.Selected Then
                        bTransferSelected = True
                    End If

                    'if we've found something to add AND we've chosen something to add, bail out
                    If (bTransferReady And bTransferSelected) Then Exit For
                End If
            Next

            cmdCopy.Text = "Copy All New Inspections"
            cmdTransferSelected.Text = "Copy Selected Inspections"
        End If
        ' Both flags start False, so with no library and no matching mode both buttons stay
        ' disabled.
        cmdCopy.Enabled = bTransferReady
        cmdTransferSelected.Enabled = bTransferSelected


    End Sub
    ''' <summary>
    ''' Pressing Delete while the whole text is selected clears the library and sets NoLibrary.
    ''' Clearing the text also raises TextChanged. With an empty box, SelectionLength 0 equals
    ''' Length 0, so Delete still sets NoLibrary.
    ''' </summary>
    Private Sub txtLibrary_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtLibrary.KeyDown
        If e.KeyCode = Keys.Delete Then
            If txtLibrary.SelectionLength = txtLibrary.Text.Length Then
                'All text has been selected
                Me.txtLibrary.Text = ""
                My.Settings.NoLibrary = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps General.gstrLibraryDBPath and gstrLibraryName in step with the text, decides whether
    ''' the library exists, refreshes status and buttons after startup, and saves the text as the
    ''' most recent library or connection string.
    ''' </summary>
    Private Sub txtLibrary_TextChanged(sender As Object, e As System.EventArgs) Handles txtLibrary.TextChanged

        Dim bExists As Boolean = False
        General.gstrLibraryDBPath = txtLibrary.Text
        'Are we connected to the DBMS or a file
        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            Dim indx2 As Integer = 0
            Dim startPosition As Integer = 0
            'Database name is in the Connection string.
            '   1: Look for Catalog
            If General.gstrLibraryDBPath.ToUpper.Contains("Initial Catalog".ToUpper) Then
                startPosition = General.gstrLibraryDBPath.IndexOf("=", General.gstrLibraryDBPath.ToUpper.IndexOf("Initial Catalog".ToUpper))
                indx2 = General.gstrLibraryDBPath.IndexOf(";", startPosition)
                If indx2 > 0 Then
                    General.gstrLibraryName = General.gstrLibraryDBPath.Substring(startPosition + 1, indx2 - startPosition - 1).Trim.Replace("""", "")
                Else
                    General.gstrLibraryName = General.gstrLibraryDBPath.Substring(startPosition + 1).Trim.Replace("""", "")
                End If
            ElseIf General.gstrLibraryDBPath.ToUpper.Contains("DATABASE") Then
                startPosition = General.gstrLibraryDBPath.IndexOf("=", General.gstrLibraryDBPath.ToUpper.IndexOf("DATABASE"))
                indx2 = General.gstrLibraryDBPath.IndexOf(";", startPosition)
                If indx2 > 0 Then
                    General.gstrLibraryName = General.gstrLibraryDBPath.Substring(startPosition + 1, indx2 - startPosition - 1).Trim.Replace("""", "")
                Else
                    General.gstrLibraryName = General.gstrLibraryDBPath.Substring(startPosition + 1).Trim.Replace("""", "")
                End If
            Else
                General.gstrLibraryName = "" 'Failing everything is ZERO
            End If
            ' In SQL Server mode, existence only means the connection string is non-empty. No
            ' connection is attempted here.
            bExists = Not (String.IsNullOrEmpty(txtLibrary.Text))
        Else
            ' For Access, the library name is the file name without extension, and existence is a
            ' real file check.
            General.gstrLibraryName = System.IO.Path.GetFileNameWithoutExtension(General.gstrLibraryDBPath)
            bExists = My.Computer.FileSystem.FileExists(txtLibrary.Text)
        End If

        Cursor.Current = Cursors.WaitCursor

        If bExists Then
            txtLibrary.ForeColor = Color.Black
            My.Settings.NoLibrary = False

            ' mbolLoaded separates a user change, which triggers status and UI refreshes, from the
            ' value restored while the form loads, which is only logged.
            If mbolLoaded Then
                If lvwInspections.Items.Count > 0 Then
                    'Logging Block
                    NETLog.LogFlow("LorriLia Library Changed to [ " & txtLibrary.Text & "]; Status Refresh Required", NETLog.enuCommonEvent.ceNA, 0)
                Else
                    'Logging Block
                    NETLog.LogFlow("LorriLia Library Changed to [ " & txtLibrary.Text & "]", NETLog.enuCommonEvent.ceNA, 0)
                End If
                ' For Access libraries with no archive directory yet, the library's own folder
                ' becomes the archive directory.
                If txtArchiveDir.Text = "" And My.Settings.LibraryType = Globals.DatabaseType.AccessFileType Then
                    txtArchiveDir.Text = System.IO.Path.GetDirectoryName(txtLibrary.Text)
                End If
                If Me.lvwInspections.Items.Count > 0 Then StatusRefresh(False)
                UIRefresh()
            Else
                'Logging Block
                NETLog.LogFlow("LorriLia Library Set to [ " & txtLibrary.Text & "]; Application Loading", NETLog.enuCommonEvent.ceNA, 0)
                NETLog.LogUIEvent("LorriLia Library Set to [ " & txtLibrary.Text & "]; loaded from previous instance.")
            End If
        Else
            ' Gray text marks a library that does not exist, or an empty SQL Server connection
            ' string.
            txtLibrary.ForeColor = Color.Gray
            If mbolLoaded Then
                ' Clearing the text blanks the saved MRU value for the current library type. The
                ' MRU is then written again below from the now-empty text.
                If txtLibrary.Text = "" Then
                    'Logging Block
                    NETLog.LogFlow("LorriLia Library field cleared; Status Refresh Required", NETLog.enuCommonEvent.ceNA, 0)
                    If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                        My.Settings.MRUServerConnectionString = ""
                    Else
                        My.Settings.MRULibrary = ""
                    End If
                Else
                    'Logging Block
                    NETLog.LogFlow("New LorriLia Library file specified: [" & txtLibrary.Text & "]; Status Refresh Required", NETLog.enuCommonEvent.ceNA, 0)
                End If
                StatusRefresh(False)
                UIRefresh()
            End If
        End If
        ' Runs on every change, including during load, so the transfer buttons always match the
        ' current library text.
        UITransferButtons()
        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            My.Settings.MRUServerConnectionString = txtLibrary.Text
        Else
            My.Settings.MRULibrary = txtLibrary.Text
        End If
        Cursor.Current = Cursors.Default

    End Sub
    ''' <summary>
    ''' Rebuilds lvwInspections from the archive directory in add-only mode, or from every checked
    ''' staging path otherwise. It then refreshes status and buttons, and shows picWarning when the
    ''' library name does not contain the template filter text.
    ''' </summary>
    Private Sub FindPTDs()
        'Purpose: read PTDs in the staging path
        'Created: 4/8/2005

        Dim strTemplateFilter As String = ""

        lvwInspections.SelectedItems.Clear()
        lvwInspections.Items.Clear()
        If mbTransferDisabled Then
            PTDFind(txtArchiveDir.Text)
        Else
            Dim lvwi As ListViewItem
            For Each lvwi In lvwStagingPaths.CheckedItems
                PTDFind(lvwi.Text)
            Next
        End If

        'Logging Block
        NETLog.LogFlow("PTD Search Cycle Complete; Status Refresh Required", NETLog.enuCommonEvent.ceNA, 0)

        StatusRefresh(False)
        UITransferButtons()
        picWarning.Visible = False


        'Are we connected to the DBMS or a file
        If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
            Dim indx2 As Integer = 0
            Dim startPosition As Integer = 0
            'Database name is in the Connection string.
            '   1: Look for Catalog
            If txtLibrary.Text.ToUpper.Contains("Initial Catalog".ToUpper) Then
                startPosition = txtLibrary.Text.IndexOf("=", txtLibrary.Text.ToUpper.IndexOf("Initial Catalog".ToUpper))
                indx2 = txtLibrary.Text.IndexOf(";", startPosition)
                If indx2 > 0 Then
                    strTemplateFilter = txtLibrary.Text.Substring(startPosition + 1, indx2 - startPosition - 1).Trim.Replace("""", "")
                Else
                    strTemplateFilter = txtLibrary.Text.Substring(startPosition + 1).Trim.Replace("""", "")
                End If
            ElseIf txtLibrary.Text.ToUpper.Contains("DATABASE") Then
                startPosition = txtLibrary.Text.IndexOf("=", txtLibrary.Text.ToUpper.IndexOf("DATABASE"))
                indx2 = txtLibrary.Text.IndexOf(";", startPosition)
                If indx2 > 0 Then
                    strTemplateFilter = txtLibrary.Text.Substring(startPosition + 1, indx2 - startPosition - 1).Trim.Replace("""", "")
                Else
                    strTemplateFilter = txtLibrary.Text.Substring(startPosition + 1).Trim.Replace("""", "")
                End If
            Else
                strTemplateFilter = "" 'Failing everything is ZERO
            End If
            ' Case-insensitive containment, for example filter "Sewer" against database
            ' "SewerMain", gives no warning. An empty filter is contained in any string, so it
            ' never warns.
            If Not strTemplateFilter.ToUpper.Contains(Me.cboTemplateFilter.Text.ToUpper) Then
                picWarning.Visible = True
            End If
        Else
            ' For Access the file name without extension is matched, and the warning is shown only
            ' if the library file actually exists.
            If Not (System.IO.Path.GetFileNameWithoutExtension(txtLibrary.Text).ToUpper.Contains(Me.cboTemplateFilter.Text.ToUpper)) Then
                If System.IO.File.Exists(txtLibrary.Text) Then
                    picWarning.Visible = True
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds mdictFoundTemplates by calling TemplateLoadList on each search folder, fills
    ''' cboTemplateFilter with its keys and selects either DefaultTemplate or the key with the
    ''' highest count. Clearing lvwInspections here means inspections must be searched again for the
    ''' chosen template.
    ''' </summary>
    Private Sub TemplateSearch(ByVal DefaultTemplate As String)
        'Purpose: read PTDs in the staging path
        'Modification: 10/16/13 Add the default template to the list of filters; instead of MAX

        Dim lngMaxAtts As Long
        Dim strDefaultTemplate As String = ""
        ' A new dictionary is created on each call, so templates from earlier searches or
        ' unchecked paths do not carry over.
        mdictFoundTemplates = New Generic.Dictionary(Of String, Long)

        ' In add-only or add-disabled mode, templates come from the archive directory instead of
        ' the checked staging paths.
        If mbTransferDisabled Or mbAddDisabled Then
            TemplateLoadList(txtArchiveDir.Text)
        Else
            Dim lvwi As ListViewItem
            For Each lvwi In lvwStagingPaths.CheckedItems
                TemplateLoadList(lvwi.Text)
            Next
        End If

        cboTemplateFilter.Items.Clear()
        For Each strKey As String In mdictFoundTemplates.Keys
            ' Strict greater-than keeps the first key on a tie. Counts {A:3, B:5, C:5} select B.
            ' Because lngMaxAtts starts at 0, keys with count 0 never become the default, and the
            ' default stays "" if all are 0.
            If mdictFoundTemplates(strKey) > lngMaxAtts Then
                lngMaxAtts = mdictFoundTemplates(strKey)
                strDefaultTemplate = strKey
            End If
            cboTemplateFilter.Items.Add(strKey)
        Next
        lvwInspections.Items.Clear()

        ' An empty DefaultTemplate falls back to the highest-count template. Any other value is
        ' applied even if it is not among the found keys.
        If DefaultTemplate = "" Then
            'revert to ther maximum mapped template
            cboTemplateFilter.Text = strDefaultTemplate
        Else
            cboTemplateFilter.Text = DefaultTemplate
        End If


    End Sub
    ''' <summary>
    ''' Browses for an Access .ptl library. In SQL Server mode it returns at once, so nothing here
    ''' edits a connection string.
    ''' </summary>
    Private Sub cmdLibraryPath_Click(sender As System.Object, e As System.EventArgs) Handles cmdLibraryPath.Click
        'Purpose: locate or create a LorriLia Library database file
        'Created: 1/10/2005

        'Logging Block
        NETLog.LogUIEvent("Click the [Select LorriLia Libray] button.")

        Try
            'This code only runs an Access Database
            If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                Exit Try
            End If

            With ofd
                .Title = "Select a LorriLia Library file"
                .Filter = "LorriLia Library|*.ptl"
                .FileName = ""
                .DefaultExt = "*.ptl"
                ' CheckFileExists is False so a name for a file that does not exist yet can be
                ' entered. CheckPathExists still requires an existing folder.
                .CheckFileExists = False
                .CheckPathExists = True
                .Multiselect = False
                .ShowReadOnly = False
                .FileName = ""

                'initialize the directory
                Try
                    ' If deriving a folder from the current library text throws, the dialog starts
                    ' in the archive directory instead. A failure there is ignored, leaving the
                    ' dialog's own default.
                    .InitialDirectory = System.IO.Path.GetDirectoryName(txtLibrary.Text)
                Catch exL As Exception
                    ' start at the last staging path or archive directory
                    Try
                        .InitialDirectory = txtArchiveDir.Text
                    Catch exLV As Exception
                    End Try
                End Try

                'browse for the library
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' The chosen file is stored in UNC form. Setting the text raises TextChanged,
                    ' which updates the globals, status and buttons before the MRU is saved here.
                    txtLibrary.Text = UNCPath.GetUNCPath(.FileName)
                    My.Settings.MRULibrary = txtLibrary.Text
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & "Stack: " & ex.StackTrace, "Error", MessageBoxButtons.OK)
        End Try


    End Sub
    Private Sub lvwInspections_Click(sender As System.Object, e As System.EventArgs) Handles lvwInspections.Click

    End Sub
    ''' <summary>
    ''' Returns the SendMessage result for lvwStagingPaths's window handle with both parameters
    ''' zero, widened to Long.
    ''' </summary>
    Private Function ListViewVisibleCount() As Long
        'Purpose: determine how many items are displayed in the list view
        'Created: 4/15/2006

        Return SendMessage(lvwStagingPaths.Handle, 4136, 0, 0)

    End Function
    ''' <summary>
    ''' Enables Restore to New only when at least one inspection is selected, and Refresh and Open
    ''' Inspection Folder only when the list has items. The loop sets bAny on the first selected
    ''' item and stops.
    ''' </summary>
    Private Sub ContextMenuPrepare()
        'Purpose: disable restore to new
        'Created: 7/28/2006

        Dim bAny As Boolean
        For Each litem As ListViewItem In lvwInspections.SelectedItems
            bAny = True
            Exit For
        Next
        mnuRestoreToNew.Enabled = bAny
        mnuRefresh.Enabled = lvwInspections.Items.Count > 0
        mnuOpenInspectionFolder.Enabled = lvwInspections.Items.Count > 0

    End Sub
    ''' <summary>
    ''' Adds a staging path chosen in a folder browser that opens at the last used staging
    ''' directory. The path is added only if it still exists, and it also becomes the new MRU
    ''' staging directory.
    ''' </summary>
    Private Sub cmdAdd_Click(sender As System.Object, e As System.EventArgs) Handles cmdAdd.Click
        'Purpose: add a LorriLia Archive Manager Scan staging path
        'Created: 8/20/2004

        With fbd
            .ShowNewFolderButton = False
            .Description = "Include the following LorriLia Scan Staging Path:"
            .SelectedPath = My.Settings.MRUStagingDir
            If .ShowDialog() = DialogResult.OK Then
                If My.Computer.FileSystem.DirectoryExists(.SelectedPath) Then
                    My.Settings.MRUStagingDir = .SelectedPath
                    Me.lvwStagingPaths.Items.Add(.SelectedPath)
                    ' A width of -1 makes the ListView size the Path column to its longest entry.
                    lvwStagingPaths.Columns("Path").Width = -1
                    PathFileSync()
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Ignored until mbolLoaded is set, so items checked while the form loads cause no searches.
    ''' Checking a path searches it, and unchecking removes its inspections through PTDClear. Both
    ''' end by updating the transfer buttons.
    ''' </summary>
    Private Sub lvwStagingPaths_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwStagingPaths.ItemChecked
        If mbolLoaded Then
            If e.Item.Checked Then
                'make sure it's not the archive directory
                If e.Item.Text = mstrDefaultArchiveDir Then
                    Dim strMsg As String = "The LorriLia Library directory is reserved for archiving purposes"
                    strMsg = strMsg & " and cannot be selected as a Staging Path"
                    MessageBox.Show(strMsg, "Invalid Staging Path", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    lvwStagingPaths.Items.Remove(e.Item)
                Else
                    ' The template list is loaded on the first checked path, when no filter has
                    ' been chosen yet, using the last saved filter as default.
                    If Me.cboTemplateFilter.Text = "" Then
                        TemplateSearch(My.Settings.MRUTemplateFilter)
                    End If
                    ' With AutoSearch off, checking a path does not search it. Inspections are
                    ' found later through FindPTDs.
                    If My.Settings.AutoSearch Then
                        'for performance only search for inspections if desired
                        PTDFind(e.Item.Text)
                    End If
                End If
                'Logging Block
                NETLog.LogFlow("Added [" & e.Item.Text & "] to Staging Path search; Status Refresh Required", NETLog.enuCommonEvent.ceNA, 0)
                StatusRefresh(False)
            Else
                'strip the items from the underlying treeview; also removes secondaries
                PTDClear(e.Item.Text)
            End If
            UITransferButtons()
        End If

    End Sub
    ''' <summary>
    ''' Keeps the Remove button enabled only while a staging path is selected.
    ''' </summary>
    Private Sub lvwStagingPaths_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwStagingPaths.SelectedIndexChanged
        cmdRemove.Enabled = lvwStagingPaths.SelectedItems.Count > 0
    End Sub
#Region " Buttons "
    ''' <summary>
    ''' mbInProcess blocks nested refreshes, and mbAbort is cleared so a previous cancel request
    ''' does not stop the new refresh.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        If mbInProcess = False Then
            mbAbort = False
            mbInProcess = True
            'Logging Block
            NETLog.LogControlClick(sender, "")
            StatusRefresh(False)
            mbInProcess = False
        End If
    End Sub
    ''' <summary>
    ''' Checked paths have their inspections removed from the list before the path itself is
    ''' removed. Unchecked paths contributed nothing, so they are just removed.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        For Each lvwiItem As ListViewItem In Me.lvwStagingPaths.SelectedItems
            If lvwiItem.Checked Then
                'strip the items from the underlying treeview
                PTDClear(lvwiItem.Text)
            End If
            lvwiItem.Remove()
        Next
        UIRefresh()
    End Sub
#End Region

    ''' <summary>
    ''' Each click installs a new comparer on the clicked column. Assigning ListViewItemSorter makes
    ''' the ListView sort, and the order is always ascending, so clicking the same column again does
    ''' not reverse it.
    ''' </summary>
    Private Sub lvwInspections_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwInspections.ColumnClick
        lvwInspections.ListViewItemSorter = New General.ListViewItemComparer(e.Column, SortOrder.Ascending)
    End Sub

End Class
End Namespace
