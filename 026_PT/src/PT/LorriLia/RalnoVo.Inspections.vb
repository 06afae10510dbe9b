' Runs the life of an inspection file: opening one from a file or starting one from a template,
' with or without an IPF film, saving it, and handling the observation and inlet/outlet lists.
' StartNewInspection copies and empties a template, then hands over to OpenInspection.
' OpenInspection first releases the current inspection, then finds the record, opens three
' connections for the header, incident and inlet/outlet controls, and loads the matching video
' view. The mbolMainNeedSave and mbolInletOutletNeedSave flags are set by the change events and
' cleared by the saves. The video's position moves both ways: into a new observation when one is
' tagged, and back to the video when a row of the list is selected.
Imports System.IO

Namespace PT.LorriLia
''' <summary>
''' The inspection jobs: a new inspection from a template (a copy of it in a folder of its own under
''' the staging path), from an IPF film, an inspection opened from a file; saving (with the header
''' that F2 fills the next one from); tagging an observation at the video's location, the incident
''' list and the inlet/outlet list.
''' </summary>
Partial Public Class RalnoVo

    ''' <summary>
    ''' The database path is appended straight after "Data Source=". The same string serves both the
    ''' OleDb connections and the ADODB connections below.
    ''' </summary>
    Private Const JetConnection As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="

    Private Sub FileOpen()
        Using dlg As New OpenFileDialog With {.Filter = "LorriLia Inspection (*.ptd)|*.ptd|All Files (*.*)|*.*", .Title = "Open Inspection", .CheckFileExists = True}
            ' The dialog starts in the folder of the inspection now open, but only when that path
            ' names an existing file.
            If File.Exists(slblStagingPath.Text) Then dlg.InitialDirectory = Path.GetDirectoryName(slblStagingPath.Text)
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ' Type None with ID 0 leaves the choice to FindInspection: the highest RunID, or
            ' failing that the highest MHID.
            OpenInspection(dlg.FileName, "", InspectionType.None, False, 0)
        End Using
    End Sub

    ''' <summary>Saves the header (and a changed inlet/outlet) and keeps a copy of the header for F2.</summary>
    Private Function SaveData() As Boolean
        ' mbolSaving stops a second save from starting while one is running. Nothing is saved when
        ' no inspection is open.
        If mbolSaving OrElse ctlHeaderInfo.ConnData Is Nothing Then Return False
        mbolSaving = True
        ' OKToClose stays False for the length of the save. The Finally block resets it along with
        ' mbolSaving, even on the early Return False paths.
        OKToClose = False
        Try
            Dim intID As Integer = ctlHeaderInfo.Runs.RunID
            ' A MACP manhole saves through MacpHeader. Every other inspection saves through the
            ' header control. Either way, a False result stops the save before the inlet/outlet
            ' and the F2 header are written.
            If mbolMACP Then
                If MacpHeader.Save(intID) = False Then Return False
            ElseIf ctlHeaderInfo.SaveData(intID, False, -1) = False Then
                Return False
            End If
            ' The inlet/outlet is written only when its change event has fired, and only after the
            ' main header has been saved.
            If mbolInletOutletNeedSave AndAlso SaveInletOutlet() = False Then Return False
            ' The F2 copy is written only after every save has succeeded, so it never holds a
            ' header that failed to save.
            WriteLastHeader(intID)
            mbolMainNeedSave = False
            mbolInletOutletNeedSave = False
            Return True
        Catch ex As Exception
            MessageBox.Show("Error saving the inspection." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            mbolSaving = False
            OKToClose = True
        End Try
    End Function

    ''' <summary>Writes the saved header row to CommonApplicationData\PT\(file name).xml, where F2 reads it.</summary>
    Private Sub WriteLastHeader(ByVal ID As Integer)
        ' The folder is created each time. Directory.CreateDirectory does nothing when it already
        ' exists.
        Dim strFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PT")
        Directory.CreateDirectory(strFolder)
        Using conn As New OleDb.OleDbConnection(JetConnection & ctlHeaderInfo.DBPath)
            ' The table follows the header control's type: Manholes by MHID, otherwise Runs by
            ' RunID. The OleDb "?" placeholder is filled by position, so the parameter's name
            ' plays no part.
            Using da As New OleDb.OleDbDataAdapter(If(ctlHeaderInfo.InspectionType = PTHeaderOCX.enuInspectionType.Manhole, "SELECT * FROM Manholes WHERE MHID = ?", "SELECT * FROM Runs WHERE RunID = ?"), conn)
                da.SelectCommand.Parameters.AddWithValue("@ID", ID)
                Using dt As New DataTable("Header")
                    da.Fill(dt)
                    ' The file is named after the inspection file, for example folder\Town.ptd
                    ' gives PT\Town.xml. Every inspection copied from the same template therefore
                    ' shares one file. When no row is found, nothing is written and any earlier
                    ' file stays. WriteSchema keeps the column types so the table can be read back
                    ' as it was.
                    If dt.Rows.Count > 0 Then dt.WriteXml(Path.Combine(strFolder, Path.GetFileNameWithoutExtension(ctlHeaderInfo.DBPath) & ".xml"), XmlWriteMode.WriteSchema)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>The video's location and view (navigation string) for the licensed product.</summary>
    Private Function CurrentLocation(ByRef Frame As String) As Single
        ' Frame is cleared first, so the DigiSewer branch and the no-video case both return an
        ' empty view.
        Frame = ""
        If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL AndAlso mobjPanorama IsNot Nothing Then
            Frame = mobjPanorama.CurrentNavigationString
            Return mobjPanorama.Location
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries AndAlso mobjPanomorph IsNot Nothing Then
            Frame = mobjPanomorph.NavigationString
            Return mobjPanomorph.Location
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer AndAlso mobjDigiSewer IsNot Nothing Then
            ' The gauge reading is divided by 0.3048. A reading of 3.048 returns 10.
            Return CSng(CDbl(mobjDigiSewer.GetParam(COMInterop.BelsaLio.Params.GAUGE)) / 0.3048)
        End If
        ' With no matching product object, the location is 0.
        Return 0
    End Function

    ''' <summary>Starts a new observation in the incident page at the video's location and view.</summary>
    Private Sub TagObservation()
        Try
            ' A tag needs both the incident connection and the header connection, so nothing
            ' happens while no inspection is open.
            If ctlDetail.Connection Is Nothing OrElse ctlHeaderInfo.ConnData Is Nothing Then Exit Sub
            Dim strFrame As String = ""
            Dim sngLocation As Single = CurrentLocation(strFrame)
            ' Clear runs before the location and view are set, so it cannot wipe them.
            ctlDetail.Clear()
            ctlDetail.iLocation = sngLocation
            ctlDetail.iPanoramoFrame = strFrame
            ctlDetail.Enabled = True
            tabData.SelectOption(2)
            ctlDetail.Focus()
        Catch ex As Exception
            MessageBox.Show("Error tagging an observation." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub UpdateLocation()
        ' Row selection sets mbolIgnoreUpdateLocation while it moves the video. This keeps the
        ' label from updating while that move is under way.
        If mbolIgnoreUpdateLocation OrElse mfrmUnfoldedView Is Nothing Then Exit Sub
        Dim strFrame As String = ""
        ' The number is shown with one decimal, and the unit word follows the English-units menu
        ' check. For example, 12.345 with the check on shows "12.3 feet".
        mfrmUnfoldedView.UpdateLocationLabel(CurrentLocation(strFrame).ToString("0.0") & If(mnuToolsEnglishUnits.Checked, " feet", " meters"))
    End Sub

    Private Sub UpdateIncidentListMeasureFrom()
        SetIncidentList()
    End Sub

    Private Sub StartNewInspection(ByVal DBPath As String, ByVal Type As InspectionType, Optional ByVal IPFPath As String = "")
        Try
            ' A template that no longer exists is skipped without a message.
            If File.Exists(DBPath) = False Then Exit Sub
            ' The open inspection is offered for saving here, once. This is why OpenInspection
            ' skips its own CheckSave for a new inspection.
            If CheckSave(False) = DialogResult.Cancel Then Exit Sub
            Dim strStaging As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Northwind Systems\LorriLia Scan\Prefs", "StagingPath", ""))
            ' With no staging path in the registry, the folder "LorriLia Staging" under the user's
            ' temp path is used.
            If String.IsNullOrEmpty(strStaging) Then strStaging = Path.Combine(Path.GetTempPath(), "LorriLia Staging")
            ' The copy keeps the template's name, so F2 finds the last header of that template.
            Dim strFolder As String = Path.Combine(strStaging, Path.GetFileNameWithoutExtension(DBPath) & " " & Now.ToString("yyyyMMdd HHmmss"))
            Dim strBase As String = strFolder
            Dim intCopy As Integer = 1
            ' If the time-stamped folder already exists, for example two starts in the same
            ' second, " (2)", then " (3)" and so on are added until a free name is found.
            While Directory.Exists(strFolder)
                intCopy += 1
                strFolder = strBase & " (" & intCopy & ")"
            End While
            Directory.CreateDirectory(strFolder)
            Dim strTarget As String = Path.Combine(strFolder, Path.GetFileNameWithoutExtension(DBPath) & ".ptd")
            ' The folder is new, so the copy never meets an existing file, and overwrite can stay
            ' False.
            File.Copy(DBPath, strTarget, False)
            ' The copy is emptied before it is opened, so the new inspection starts without the
            ' template's records.
            ClearDataFromDB(strTarget)
            My.Settings.LastTemplatePath = DBPath
            My.Settings.LastInspection = New My.InspectionInfo With {.Name = Path.GetFileNameWithoutExtension(DBPath), .InspectionType = Type}
            ' The template and type are saved to the settings before the open, so they are kept
            ' even if opening fails.
            My.Settings.Save()
            ' InspectionID 0 combined with NewInspection True makes OpenInspection create the
            ' header record itself.
            OpenInspection(strTarget, IPFPath, Type, True, 0)
        Catch ex As Exception
            MessageBox.Show("Error starting a new inspection." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Closes the open inspection's connections (the header, inlet/outlet and incident controls).</summary>
    Private Sub ReleaseInspection()
        lvwDetails.DataSource = Nothing
        lvwInletOutlets.DataSource = Nothing
        ' Each of the three controls has its own connection. Each is closed only when it exists
        ' and is open, and then released. This lets the method run when nothing is open.
        If ctlHeaderInfo.ConnData IsNot Nothing AndAlso ctlHeaderInfo.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then ctlHeaderInfo.ConnData.Close()
        ctlHeaderInfo.ReleaseConnection()
        If ctlInletOutletHeader.ConnData IsNot Nothing AndAlso ctlInletOutletHeader.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then ctlInletOutletHeader.ConnData.Close()
        ctlInletOutletHeader.ReleaseConnection()
        If ctlDetail.Connection IsNot Nothing AndAlso ctlDetail.Connection.State = ADODB.ObjectStateEnum.adStateOpen Then ctlDetail.Connection.Close()
        ctlDetail.ReleaseConnection()
        ' The MACP header is cleared too, so a following non-MACP inspection does not keep the
        ' last manhole.
        MacpHeader.DBPath = ""
        MacpHeader.MHID = -1
    End Sub

    ''' <summary>
    ''' Opens an inspection of a file: InspectionID of Type, or (Type None) the run or else the manhole
    ''' of that ID, or (ID 0) the last one. A new inspection gets its header record here.
    ''' </summary>
    Private Sub OpenInspection(ByVal DBPath As String, ByVal IPFPath As String, ByVal Type As InspectionType, ByVal NewInspection As Boolean, ByVal InspectionID As Integer)
        Dim WaitCursor As New MouseCursor
        Try
            ' A missing file is skipped without a message.
            If File.Exists(DBPath) = False Then Exit Sub
            If Not NewInspection AndAlso CheckSave(False) = DialogResult.Cancel Then Exit Sub
            mbolIgnoreSizeSave = True
            ReleaseInspection()
            ' Type and InspectionID are passed ByRef and come back as the record found, or with
            ' Type None.
            If Not NewInspection Then FindInspection(DBPath, Type, InspectionID)
            If Type = InspectionType.None Then
                ' ReleaseInspection has already run at this point, so exiting here leaves no
                ' inspection open.
                MessageBox.Show("The file holds no inspection:" & vbCrLf & DBPath, "Open Inspection", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            menuInspectionType = Type
            ' MACP applies only to manholes, and only when the file's "MACP" variable reads "TRUE"
            ' in any letter case.
            mbolMACP = Type = InspectionType.Manhole AndAlso VariableData.GetVariable(DBPath, "MACP").ToUpper = "TRUE"

            Dim conn As New ADODB.Connection
            conn.Open(JetConnection & DBPath)
            ctlHeaderInfo.DBPath = DBPath
            ctlHeaderInfo.ConnData = conn
            ctlHeaderInfo.InspectionType = If(Type = InspectionType.Manhole, PTHeaderOCX.enuInspectionType.Manhole, PTHeaderOCX.enuInspectionType.Mainline)
            ' A column order is kept for the template's file name and type. When one exists, it
            ' reaches the header control as one ";"-joined string, for example "A;B;C".
            Dim lstOrder As List(Of String) = HeaderOrder(DBPath, ctlHeaderInfo.InspectionType)
            If lstOrder IsNot Nothing Then ctlHeaderInfo.SortOrder = String.Join(";", lstOrder)
            ctlHeaderInfo.GetData(InspectionID)
            If NewInspection Then
                If IPFPath.Length > 0 Then ctlHeaderInfo.MPEGPath = IPFPath
                ' For a new inspection, the IPF path is set before this save, so the new header
                ' record already holds the film.
                ctlHeaderInfo.SaveData(InspectionID, True, -1)
            End If
            If mbolMACP Then
                MacpHeader.DBPath = DBPath
                MacpHeader.ChangeOnID = True
                MacpHeader.MHID = InspectionID
            End If

            Dim connDetail As New ADODB.Connection
            connDetail.Open(JetConnection & DBPath)
            ctlDetail.Connection = connDetail
            ctlDetail.InspectionType = If(Type = InspectionType.Manhole, PTIncidentOCX.InspectionType.Manhole, PTIncidentOCX.InspectionType.Mainline)
            ctlDetail.InspectionID = InspectionID
            ctlDetail.Clear()
            ' Only a manhole opens a third connection and an inlet/outlet header. For a mainline,
            ' that control's connection stays released.
            If Type = InspectionType.Manhole Then
                Dim connInletOutlet As New ADODB.Connection
                connInletOutlet.Open(JetConnection & DBPath)
                ctlInletOutletHeader.DBPath = DBPath
                ctlInletOutletHeader.ConnData = connInletOutlet
                ctlInletOutletHeader.InspectionType = PTHeaderOCX.enuInspectionType.MHRuns
                ctlInletOutletHeader.GetData(0)
            End If
            slblStagingPath.Text = DBPath
            SetIncidentList()
            SetInletOutletList()

            ' The IPF film: the one given, or the header's video path beside the file; a new
            ' inspection without one waits for the scanner to record it under the video name.
            Dim strIPF As String = If(IPFPath.Length > 0, IPFPath, ctlHeaderInfo.MPEGPath)
            ' The path is searched in order: the given path, then the header's video path, then
            ' GetVideoFilter, then the file's own name. A name without an extension gets ".ipf",
            ' and a relative name is joined to the file's folder. For example, folder\T.ptd with
            ' nothing set gives folder\T.ipf.
            If String.IsNullOrEmpty(strIPF) Then strIPF = GetVideoFilter(DBPath, Type, InspectionID)
            If String.IsNullOrEmpty(strIPF) Then strIPF = Path.GetFileNameWithoutExtension(DBPath)
            If Path.GetExtension(strIPF).Length = 0 Then strIPF &= ".ipf"
            If Not Path.IsPathRooted(strIPF) Then strIPF = Path.Combine(Path.GetDirectoryName(DBPath), strIPF)
            mbolNeedIPF = False
            mstrTempIPFPath = ""
            lblPanoramo1.Text = ""
            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL OrElse My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                ' MIRAVEL and DigiSewer both use the panorama film. When it is missing, the
                ' expected path is kept in mstrTempIPFPath and handed to IPFMessage.
                mbolNeedIPF = Not File.Exists(strIPF)
                If mbolNeedIPF Then mstrTempIPFPath = strIPF
                IPFMessage(mstrTempIPFPath, mbolNeedIPF)
                If Not mbolNeedIPF AndAlso mobjPanorama IsNot Nothing Then
                    ' Both owner handles point at pnlPanoramo, because the mode picked on the next
                    ' lines decides which one is used.
                    mobjPanorama.ReadableOwner = CInt(pnlPanoramo.Handle)
                    mobjPanorama.ReadOnlyOwner = CInt(pnlPanoramo.Handle)
                    mobjPanorama.PanoramoPath = strIPF
                    ' Bidirectional mode opens the film as readable. Otherwise it is opened
                    ' read-only.
                    If mbolBiDirectionalMode Then mobjPanorama.InitializeReadable() Else mobjPanorama.InitializeReadOnly()
                    mobjPanorama.ShowPanoramo()
                    lblPanoramo1.Text = Path.GetFileName(strIPF)
                End If
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries AndAlso mobjPanomorph IsNot Nothing Then
                ' Aries: the header's video (the MACP header's for a MACP manhole; beside the file when
                ' relative) plays in the video view, and the pipe image (APF) of the same name beside it
                ' loads into the viewer in the background.
                Dim strVideo As String = If(mbolMACP, MacpHeader.VideoPath, ctlHeaderInfo.MPEGPath)
                If strVideo.Length > 0 AndAlso Not Path.IsPathRooted(strVideo) Then strVideo = Path.Combine(Path.GetDirectoryName(DBPath), strVideo)
                ' The previous pipe and view are cleared before the new video is set. With no
                ' video, the player gets an empty path and no pipe is loaded.
                mobjPanomorph.UnloadPipe()
                mobjPanomorph.NavigationString = ""
                mobjPlayback.MediaFilePath = strVideo
                If strVideo.Length > 0 Then
                    lblPanoramo1.Text = Path.GetFileName(strVideo)
                    ' A load already running in the worker is not restarted, because
                    ' RunWorkerAsync would throw on a busy worker.
                    If Not wrkLoadPanomorphImage.IsBusy Then wrkLoadPanomorphImage.RunWorkerAsync(Path.ChangeExtension(strVideo, ".apf"))
                End If
                ' The 3D / Video / Zoom bar switches between the pipe and the video; the pipe shows first.
                toggPanomorph.Visible = True
                toggPanomorph.SelectOption(1)
            End If

            ' Only a new inspection is marked as unsaved, as fillable from the last header (F2)
            ' and as abandonable. An opened one starts clean.
            mbolOkToFillHeaderFromLast = NewInspection
            mbolMainNeedSave = NewInspection
            mbolInletOutletNeedSave = False
            mbolLastClickedNewInspection = NewInspection
            mbolAbandonableInspection = NewInspection
            tabData.SelectOption(1)
            RegulateUI()
        Catch ex As Exception
            MessageBox.Show("Error opening the inspection." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Finally block runs on every early Exit Sub too, so the size-save guard is always
            ' lifted and the wait cursor always ends.
            mbolIgnoreSizeSave = False
            WaitCursor.Dispose()
        End Try
    End Sub

    ''' <summary>Finds the inspection to open: the run (or manhole) InspectionID, or the last one.</summary>
    Private Sub FindInspection(ByVal DBPath As String, ByRef Type As InspectionType, ByRef InspectionID As Integer)
        Using conn As New OleDb.OleDbConnection(JetConnection & DBPath)
            conn.Open()
            ' Mainline is tried before Manhole. A given Type restricts the search to that one
            ' table.
            For Each t As InspectionType In {InspectionType.Mainline, InspectionType.Manhole}
                If Type <> InspectionType.None AndAlso Type <> t Then Continue For
                Dim strKey As String = If(t = InspectionType.Mainline, "RunID", "MHID")
                ' Only fixed table and column names are joined into the text, and the ID goes in
                ' as a parameter. With an ID, MAX returns that ID if the row exists, or DBNull if
                ' it does not. With ID 0, it returns the highest key. For example, Runs holding 3
                ' and 7 gives Mainline 7.
                Using cmd As New OleDb.OleDbCommand("SELECT MAX(" & strKey & ") FROM " & If(t = InspectionType.Mainline, "Runs", "Manholes") & If(InspectionID > 0, " WHERE " & strKey & " = ?", ""), conn)
                    If InspectionID > 0 Then cmd.Parameters.AddWithValue("@ID", InspectionID)
                    Dim objID As Object = cmd.ExecuteScalar()
                    ' An empty table or a missing ID gives DBNull, so the next type is tried.
                    If objID IsNot Nothing AndAlso Not IsDBNull(objID) Then
                        Type = t
                        InspectionID = CInt(objID)
                        Exit Sub
                    End If
                End Using
            Next
        End Using
        ' Reached only when no table matched, and it tells OpenInspection there is nothing to
        ' open.
        Type = InspectionType.None
    End Sub

    ''' <summary>The header order kept for the template (by file name) and inspection type, or Nothing.</summary>
    Private Function HeaderOrder(ByVal DBPath As String, ByVal Type As PTHeaderOCX.enuInspectionType) As List(Of String)
        If My.Settings.CustomersInfo Is Nothing Then Return Nothing
        For Each objCustomer As My.CustomerInfo In My.Settings.CustomersInfo
            ' The customer entry matches the template's file name, ignoring letter case, and the
            ' first match wins.
            If objCustomer.Name.ToUpper <> Path.GetFileNameWithoutExtension(DBPath).ToUpper Then Continue For
            Select Case Type
                Case PTHeaderOCX.enuInspectionType.Mainline : Return objCustomer.MainlineHeaderOrder
                Case PTHeaderOCX.enuInspectionType.Manhole : Return objCustomer.ManholeHeaderOrder
                ' Every other type, MHRuns among them, takes the inlet/outlet order.
                Case Else : Return objCustomer.InletOutletHeaderOrder
            End Select
        Next
        Return Nothing
    End Function

    ''' <summary>Shows the selected observation in the incident page and moves the video to it.</summary>
    Private Sub lvwDetails_RowSelected(ByVal index As Integer) Handles lvwDetails.RowSelected
        Try
            Dim intDetailID As Integer
            ' A cell that does not parse leaves intDetailID at 0, which ends the method on the
            ' next line.
            Integer.TryParse(lvwDetails.dgvDetails("DetailID", index).Value.ToString, intDetailID)
            If intDetailID <= 0 Then Exit Sub
            ctlDetail.DetailID = intDetailID
            ctlDetail.Enabled = True
            ' This holds UpdateLocation back while the video is moved. The Finally block lifts it
            ' on every path, including the early exit and any error.
            mbolIgnoreUpdateLocation = True
            Dim sngFootage As Single? = GetCurrentDetailFootageFromGrid(index)
            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL AndAlso mobjPanorama IsNot Nothing AndAlso Not mbolNeedIPF Then
                Dim strFrame As String = ""
                If lvwDetails.dgvDetails.Columns.Contains("PanoramoFrame") Then strFrame = lvwDetails.dgvDetails("PanoramoFrame", index).Value.ToString
                ' A saved view is preferred over the footage, because it restores the position and
                ' the view together. The footage is used only when no view was stored.
                If strFrame.Length > 0 Then
                    mobjPanorama.ProcessNavigationString(strFrame)
                ElseIf sngFootage.HasValue Then
                    mobjPanorama.Location = sngFootage.Value
                End If
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries AndAlso mobjPanomorph IsNot Nothing AndAlso sngFootage.HasValue Then
                mobjPanomorph.Location = sngFootage.Value
            End If
        Catch ex As Exception
        Finally
            mbolIgnoreUpdateLocation = False
        End Try
    End Sub

    ''' <summary>A saved observation is listed; under MIRAVEL its view is kept as its attachment.</summary>
    Private Sub ctlDetail_AfterSave() Handles ctlDetail.AfterSave
        ' The ID is read before the list is rebuilt.
        Dim intDetailID As Integer = ctlDetail.DetailID
        SetIncidentList()
        ' An attachment needs the film open, so none is made while mbolNeedIPF is set.
        If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL AndAlso Not mbolNeedIPF AndAlso intDetailID > 0 Then
            CreateAttachments(ctlHeaderInfo.DBPath, New List(Of Integer) From {intDetailID}, mobjPanorama)
        End If
    End Sub

    Private Sub lvwDetails_ConditionDeleted(ByVal ConditionID As Long) Handles lvwDetails.ConditionDeleted
        ' CInt throws an OverflowException for a value above Integer.MaxValue.
        Dim intDetailID As Integer = CInt(ConditionID)
        If intDetailID > 0 AndAlso ctlDetail.Connection IsNot Nothing Then ctlDetail.DeleteIncident(intDetailID)
        SetIncidentList()
    End Sub

    Private Sub ctlHeaderInfo_HeaderChangedEvent() Handles ctlHeaderInfo.HeaderChangedEvent
        mbolMainNeedSave = True
    End Sub

    Private Sub MacpHeader_HeaderChangedEvent(ByVal FieldName As String, ByVal NewData As String, ByVal OldData As String) Handles MacpHeader.HeaderChangedEvent
        ' A change with an empty field name does not mark the header as unsaved.
        If FieldName.Length > 0 Then mbolMainNeedSave = True
    End Sub

    Private Sub ctlInletOutletHeader_HeaderChangedEvent() Handles ctlInletOutletHeader.HeaderChangedEvent
        mbolInletOutletNeedSave = True
    End Sub

    Private Function SaveInletOutlet() As Boolean
        Dim intID As Integer = -1
        ' The inlet/outlet is saved with ID -1 and the main header's RunID as the third argument.
        ' The main header passes -1 in that same position.
        If ctlInletOutletHeader.SaveData(intID, False, ctlHeaderInfo.Runs.RunID) = False Then Return False
        mbolInletOutletNeedSave = False
        ' The list is rebuilt only after a successful save.
        SetInletOutletList()
        Return True
    End Function

    Private Sub tsbAddInletOutlet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbAddInletOutlet.Click
        ' Unsaved work is offered for saving before the control is blanked.
        If ctlInletOutletHeader.ConnData Is Nothing OrElse CheckSave(True) = DialogResult.Cancel Then Exit Sub
        ctlInletOutletHeader.Visible = True
        ctlInletOutletHeader.GetData(0, True)
        ' The flag is cleared after the blank record is loaded, so an untouched new record does
        ' not count as a change.
        mbolInletOutletNeedSave = False
    End Sub

    Private Sub tsbSaveInletOutlet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbSaveInletOutlet.Click
        If ctlInletOutletHeader.ConnData Is Nothing Then Exit Sub
        SaveInletOutlet()
    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuToolsEnglishUnits_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuToolsEnglishUnits.Click
        ' UpdateLocation reads this check for its unit word.
        mnuToolsEnglishUnits.Checked = Not mnuToolsEnglishUnits.Checked
    End Sub

    ''' <summary>Previews the open inspection's report: ReportPrinter6 (027) writes the PDF beside the
    ''' inspection file and shows it in the PDF viewer. The inspection is saved first.</summary>
    Private Sub tsbPreviewReports_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPreviewReports.Click
        ' CheckSave is called with its default argument, and Cancel stops the preview before
        ' anything is written.
        If ctlHeaderInfo.ConnData Is Nothing OrElse CheckSave() = DialogResult.Cancel Then Exit Sub
        Dim WaitCursor As New MouseCursor
        Try
            Dim objReport As New ReportPrinter6
            objReport.DBPath = ctlHeaderInfo.DBPath
            objReport.TargetDirectory = Path.GetDirectoryName(ctlHeaderInfo.DBPath)
            ' A manhole report is chosen from menuInspectionType. Every other type gets the
            ' mainline report.
            objReport.InspectionType = If(menuInspectionType = InspectionType.Manhole, ReportPrinter6.InspectionTypes.itManhole, ReportPrinter6.InspectionTypes.itMainline)
            objReport.InspectionID = CStr(ctlHeaderInfo.Runs.RunID)
            objReport.DetailGrid = lvwDetails.dgvDetails
            objReport.ReportStart()
        Catch ex As Exception
            MessageBox.Show("Error previewing the report." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            WaitCursor.Dispose()
        End Try
    End Sub

    ''' <summary>The report options of the open inspection: the Settings dialog on its template, at the
    ''' report's naming convention (and date/time formats), applied to the open file.</summary>
    Private Sub mnuToolsReportOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuToolsReportOptions.Click
        Using frmSettings As New Settings With {.Icon = Me.Icon, .OpenDBPath = slblStagingPath.Text, .PTPanoramoMain = Me}
            ' Focus is set on Shown because a control can only take focus once the dialog is
            ' visible.
            AddHandler frmSettings.Shown, Sub() frmSettings.txtReport.Focus()
            frmSettings.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Upgrades the licence of the licensed product (more modules): the licence dialog takes a
    ''' new activation code for this machine's serial number, applied as at the start; the new
    ''' modules are read at the next start.</summary>
    Private Sub mnuToolsUpgradeProductLicense_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuToolsUpgradeProductLicense.Click
        Dim strType As String = "I"
        ' The product letter starts as "I" and becomes "M" for Aries or "D" for DigiSewer. The
        ' same letter is used for both the check and the upgrade.
        If My.Settings.LicensedProduct = My.MySettings.Products.Aries Then strType = "M"
        If My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then strType = "D"
        Dim intModules As Integer = -1
        Dim strSerial As String = ""
        Dim strError As String = ""
        ' The licensing check decides which of the two validation APIs is used, both here and at
        ' the upgrade below.
        Dim bolV6 As Boolean = GenFuncs.Version6OrLaterLicensing()
        Try
            If bolV6 Then ElraVik.CodeValidate.IsLicensedv6(strType, intModules, strSerial, "07D4-7719") Else ElraVik.CodeValidate.IsLicensed(strType, intModules, strSerial, "07D4-7719")
            ' Without a serial number there is nothing to tie a code to, so the dialog is not
            ' shown.
            If strSerial.Length <= 0 Then
                MessageBox.Show("No serial number was found for this machine.", "Upgrade License", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' EnableChangeProduct is False, so the dialog can change only the modules, not the
            ' product.
            Using objLicense As New License With {.EnableChangeProduct = False}
                objLicense.txtSerialNumber.Text = strSerial
                If objLicense.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                Dim bolUpgraded As Boolean
                If bolV6 Then
                    bolUpgraded = ElraVik.CodeValidate.LicenseProductv6(strType, strSerial, objLicense.ActivationCode, intModules, strError, "07D4-7719")
                Else
                    bolUpgraded = ElraVik.CodeValidate.LicenseProduct(strType, strSerial, objLicense.ActivationCode, intModules, strError, "07D4-7719")
                End If
                If bolUpgraded Then
                    MessageBox.Show("The license is upgraded.  Restart " & My.Application.Info.Title & " to use it.", "Upgrade License", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' The validator's error text is appended only when it returns some.
                    MessageBox.Show("The activation code was not accepted." & If(String.IsNullOrEmpty(strError), "", vbCrLf & strError), "Upgrade License", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error upgrading the license." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub MainlineCustomerMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' PTPACPUpgrade must return True before the template is used.
        If PTPACPUpgrade(DirectCast(sender, PTToolstripMenuItem).DBPath) Then StartNewInspection(DirectCast(sender, PTToolstripMenuItem).DBPath, InspectionType.Mainline)
    End Sub

    Private Sub MainlineCustomerMenufromIPF_Click(ByVal sender As Object, ByVal e As EventArgs)
        NewInspectionFromIPF(DirectCast(sender, PTToolstripMenuItem).DBPath, InspectionType.Mainline)
    End Sub

    Private Sub ManholeCustomerMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        If PTPACPUpgrade(DirectCast(sender, PTToolstripMenuItem).DBPath) Then StartNewInspection(DirectCast(sender, PTToolstripMenuItem).DBPath, InspectionType.Manhole)
    End Sub

    Private Sub ManholeCustomerMenufromIPF_Click(ByVal sender As Object, ByVal e As EventArgs)
        NewInspectionFromIPF(DirectCast(sender, PTToolstripMenuItem).DBPath, InspectionType.Manhole)
    End Sub

    ''' <summary>A new inspection on an IPF film already recorded, its type checked unless overridden.</summary>
    Private Sub NewInspectionFromIPF(ByVal DBPath As String, ByVal Type As InspectionType)
        If PTPACPUpgrade(DBPath) = False Then Exit Sub
        ' An empty path means nothing was chosen.
        Dim strIPF As String = SelectDataFile()
        If strIPF.Length = 0 Then Exit Sub
        ' The film's type is checked only under MIRAVEL, and can be turned off with
        ' OverrideIPFTypeCheck.
        If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL AndAlso My.Settings.OverrideIPFTypeCheck = False Then
            Dim bolMainline, bolManhole As Boolean
            If IPFType(strIPF, bolMainline, bolManhole) = False Then
                MessageBox.Show("The IPF film could not be read:" & vbCrLf & strIPF, "Invalid IPF", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' A film may report itself as both types. Only the type asked for has to be present.
            If (Type = InspectionType.Mainline AndAlso Not bolMainline) OrElse (Type = InspectionType.Manhole AndAlso Not bolManhole) Then
                ' The type name is lowercased, giving for example "is not a mainline inspection".
                MessageBox.Show("The IPF film is not a " & Type.ToString.ToLower & " inspection:" & vbCrLf & strIPF, "Wrong IPF Type", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If
        ' The film's path becomes the new header's video path in OpenInspection.
        StartNewInspection(DBPath, Type, strIPF)
    End Sub

End Class
End Namespace
