' Connects the main form's playback, unfolded-view and toolbar events to the imaging engines and
' the inspection database. Location changes from the panorama and panomorph engines, and ticks of
' the DigiSewer timer, all reach UpdateLocation on the UI thread through BeginInvoke when raised
' elsewhere. Mouse events on the large unfolded view move the panomorph location and clock, and
' re-sync the video frame when the video picture is showing. Toolbar handlers that change data
' guard against re-entry with static busy flags, and the delete handler pairs the OKToClose
' counter. The grid helpers read clock and distance values from the details grid, returning
' Nothing for anything missing or unreadable.
Imports System.Threading
Imports PT.Media.UnfoldedView
Imports PT.PanoramoEng

Imports ScannerVideoControls.ScannerControls
Imports System.IO
Imports PT.External.Panomorph
Imports PT.Media


Imports PT.Common.PTError
Imports System.Reflection
Imports PT.Media.PTMediaFunctions

Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' May be raised off the UI thread, so BeginInvoke queues UpdateLocation without blocking the
    ''' raiser. A ThreadAbortException is swallowed so that a worker being aborted does not pop an
    ''' error dialog.
    ''' </summary>
    Private Sub mobjPanorama_LocationChanged() Handles mobjPanorama.LocationChanged
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New UpdateLocationDelegate(AddressOf UpdateLocation))
            Else
                UpdateLocation()
            End If
        Catch thrEx As Threading.ThreadAbortException
            'Do nothing.
        Catch ex As Exception
            MessageBox.Show("Error seeking video." + vbCrLf + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Both picture boxes share this handler, and a double-click toggles playback. The pipe-image
    ''' branch wins when picPanomorph is visible and a pipe image exists. Otherwise, if the video
    ''' picture is visible, a Running playback is paused and any other state is sent Play.
    ''' Exceptions are dropped silently.
    ''' </summary>
    Private Sub mobjPanomorph_DoubleClick(sender As Object, e As EventArgs) Handles picPanomorphVideo.DoubleClick, picPanomorph.DoubleClick
        Try
            If mobjPanomorph Is Nothing = False Then
                If picPanomorph.Visible = True And mobjPanomorph.PipeImage Is Nothing = False Then
                    If mobjPanomorph.IsPlaying = True Then

                        mobjPanomorph.CancelPlay()
                    Else
                        mobjPanomorph.PlayPipe(mobjPanomorph.StartLocation, mobjPanomorph.EndLocation, True, True)
                    End If

                ElseIf picPanomorphVideo.Visible Then
                    If mobjPlayback.PlaybackState = Media.IPTPlayback.State.Running Then
                        mobjPlayback.Pause()
                    Else
                        mobjPlayback.Play()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mobjPanomorph_LargeUnfoldedMouseDown(X As Integer, Y As Integer, Buttons As PT.Media.UnfoldedView.MouseButtons, Location As Single, Clock As Integer) Handles mobjPanomorph.LargeUnfoldedMouseDown
        ' Buttons is tested bitwise, so the 1048576 branch wins when both flags are set. A Clock
        ' of 0 is ignored in either branch: no location change and no navigation.
        If (Buttons And 1048576) = 1048576 Then
            If Clock <> 0 Then
                ' The first flag moves the location and re-syncs the video frame. The second flag
                ' moves the location and sets the clock position without navigating.
                mobjPanomorph.Location = Location
                If picPanomorphVideo.Visible Then
                    NavigateToFrame()
                End If
            End If
        ElseIf (Buttons And 2097152) = 2097152 Then
            If Clock <> 0 Then
                mobjPanomorph.Location = Location
                mobjPanomorph.SetCurrentClockPosition(Clock)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flag tests as mouse-down, but here the second flag also navigates the video frame
    ''' before the clock is set.
    ''' </summary>
    Private Sub mobjPanomorph_LargeUnfoldedMouseMove(X As Integer, Y As Integer, Buttons As PT.Media.UnfoldedView.MouseButtons, Location As Single, Clock As Integer) Handles mobjPanomorph.LargeUnfoldedMouseMove
        If (Buttons And 1048576) = 1048576 Then
            If Clock <> 0 Then
                mobjPanomorph.Location = Location
                If picPanomorphVideo.Visible Then
                    NavigateToFrame()
                End If
            End If
        ElseIf (Buttons And 2097152) = 2097152 Then
            If Clock <> 0 Then
                mobjPanomorph.Location = Location
                If picPanomorphVideo.Visible Then
                    NavigateToFrame()
                End If
                mobjPanomorph.SetCurrentClockPosition(Clock)
            End If
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
            If mfrmUnfoldedView Is Nothing = False Then
                If mobjPanomorph Is Nothing = False Then
                    If mnuToolsEnglishUnits.Checked = True Then
                        mfrmUnfoldedView.UpdatePointerLocationLabel("Pointer Location: " & Location.ToString("0.0") & " feet @ " & Clock & " o'clock")
                    Else
                        mfrmUnfoldedView.UpdatePointerLocationLabel("Pointer Location: " & Location.ToString("0.0") & " meters @ " & Clock & " o'clock")
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub tmrDigiSewer_Tick(sender As Object, e As EventArgs) Handles tmrDigiSewer.Tick
        Try
            ' The timer is stopped while the tick runs so ticks cannot pile up. Finally restarts
            ' it on every path, including the early Exit Sub when mobjDigiSewer is Nothing.
            tmrDigiSewer.Stop()
            If mobjDigiSewer Is Nothing = True Then
                Exit Sub
            End If
            If Me.InvokeRequired Then
                Me.BeginInvoke(New UpdateLocationDelegate(AddressOf UpdateLocation))
            Else
                UpdateLocation()
            End If
        Catch thrEx As Threading.ThreadAbortException
            'Do nothing.
        Catch ex As Exception
            MessageBox.Show("Error seeking video." + vbCrLf + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            tmrDigiSewer.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Re-invokes itself on the UI thread, passing the same show value.
    ''' </summary>
    Private Sub mobjPanomorph_LoadingImageToggle(show As Boolean) Handles mobjPanomorph.LoadingImageToggle
        If Me.InvokeRequired Then
            Me.BeginInvoke(New LoadingImageToggleDelegate(AddressOf mobjPanomorph_LoadingImageToggle), show)
        Else
            If show Then
                ' mbolLoadingShow records the request even when the picture stays hidden because
                ' toggle option 1 is not selected.
                mbolLoadingShow = True
                If toggPanomorph.CurrentOption = 1 Then
                    picPanomorphLoading.Visible = True
                    picPanomorphLoading.BringToFront()
                Else
                    picPanomorphLoading.Visible = False
                End If


            Else
                mbolLoadingShow = False
                picPanomorphLoading.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same marshalling pattern as the panorama LocationChanged handler, applied to the panomorph
    ''' engine.
    ''' </summary>
    Private Sub mobjPanomorph_LocationChanged() Handles mobjPanomorph.LocationChanged
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New UpdateLocationDelegate(AddressOf UpdateLocation))
            Else
                UpdateLocation()
            End If
        Catch thrEx As Threading.ThreadAbortException
            'Do nothing.
        Catch ex As Exception
            MessageBox.Show("Error seeking video." + vbCrLf + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Detaches the engine from the closing unfolded window before the form reference is dropped.
    ''' MIRAVEL zeroes both owner fields, Aries clears the display handle, and DigiSewer does
    ''' nothing.
    ''' </summary>
    Private Sub mfrmUnfoldedView_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles mfrmUnfoldedView.FormClosing

        If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
            If Not mobjPanorama Is Nothing Then
                mobjPanorama.ReadableUnfoldedOwner = 0
                mobjPanorama.ReadOnlyUnfoldedOwner = 0
            End If
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
            If Not mobjPanomorph Is Nothing Then
                mobjPanomorph.LargeUnfoldedDisplayHandle = IntPtr.Zero
            End If
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then

        End If

        ' Cleared for every product, so the reference never points at a closed form.
        mfrmUnfoldedView = Nothing
    End Sub

    ''' <summary>
    ''' Only the panorama engine is resized here. DebuggerStepThrough keeps the debugger out of this
    ''' often-raised handler.
    ''' </summary>
    <DebuggerStepThrough()> Private Sub mfrmUnfoldedView_Resize(sender As Object, e As System.EventArgs) Handles mfrmUnfoldedView.Resize
        If mobjPanorama Is Nothing = False Then
            mobjPanorama.Resize()
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' The checks run in order: button enabled, panorama present, point cloud available, then
    ''' resolving the viewer executable.
    ''' </summary>
    Private Sub tsbShowPointCloud_Click(sender As Object, e As EventArgs) Handles tsbShowPointCloud.Click

        Dim ofdLocatePointCloudApp As OpenFileDialog = Nothing

        Try
            If tsbShowPointCloud.Enabled = False Then Exit Sub
            If mobjPanorama Is Nothing Then Exit Sub
            If mobjPanorama.HasPointCloud = False Then
                MessageBox.Show("No point cloud to show.", "No Point Cloud", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The user is prompted only when the stored path is empty or the file no longer
            ' exists. The chosen path is saved at once, so later clicks skip the dialog.
            If String.IsNullOrEmpty(My.Settings.PointCloudAppPath) = True OrElse File.Exists(My.Settings.PointCloudAppPath) = False Then

                ofdLocatePointCloudApp = New OpenFileDialog
                With ofdLocatePointCloudApp
                    .AddExtension = False
                    .CheckFileExists = True
                    .Filter = "Program Executables (*.exe)|*.exe|All Files (*.*)|*.*"
                    .FilterIndex = 0
                    .InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                    .Multiselect = False
                    .ShowReadOnly = False
                    .Title = "Locate Point Cloud Application"

                    If .ShowDialog(Me) = DialogResult.OK Then
                        My.Settings.PointCloudAppPath = .FileName
                        My.Settings.Save()
                    Else
                        ' Don't show another dialog
                        Exit Sub
                    End If
                End With
            End If

            ' OpenPointCloud is reached only with a path that was stored earlier or just picked,
            ' because cancelling the dialog exits first.
            If mobjPanorama.OpenPointCloud(My.Settings.PointCloudAppPath) = False Then
                MessageBox.Show("Opening point cloud failed", "Point Cloud Failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("Opening point cloud caused an error." + vbCrLf + ex.ToString, "Point Cloud Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Finally block disposes the dialog on every exit path, including the early Exit
            ' Sub after a cancel.
            If ofdLocatePointCloudApp Is Nothing = False Then
                ofdLocatePointCloudApp.Dispose()
            End If
            ofdLocatePointCloudApp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the button is enabled and mbol3DMode is set. A False from Measure3D is
    ''' reported, and Tag is cleared whether or not it succeeded.
    ''' </summary>
    Private Sub tsb3DMeasure_Click(sender As Object, e As System.EventArgs) Handles tsb3DMeasure.Click
        Try
            If Not tsb3DMeasure.Enabled Then
                Exit Sub
            End If

            If Not mbol3DMode Then
                Exit Sub
            End If

            If Not mobjPanorama.Measure3D Then
                MessageBox.Show("Unable to start 3D measuring.", "3D Measure Unavailable", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            tsb3DMeasure.Tag = ""
        Catch ex As Exception

        End Try

    End Sub

    Private Sub tsbImportHeader_Click(sender As Object, e As System.EventArgs) Handles tsbImportHeader.Click
        Try
            If Not tsbImportHeader.Enabled Then
                Exit Sub
            End If
            ' Delegates to the menu handler with the same sender and arguments.
            mnuFileImportHeader_Click(sender, e)
            Exit Sub
        Catch ex As Exception

        End Try
    End Sub

    Private Sub tsbAbandon_Click(sender As System.Object, e As System.EventArgs) Handles tsbAbandon.Click
        ' The Static flag persists across calls to this method. The local mbolAlterBusy marks that
        ' this call took the flag, so a re-entrant call that exits early cannot release the outer
        ' call's flag in Finally.
        Static mbolBusy As Boolean = False
        Dim mbolAlterBusy As Boolean = False

        Try
            If mbolBusy = False Then
                mbolBusy = True
                mbolAlterBusy = True
            Else
                Exit Sub
            End If

            If tsbAbandon.Enabled = False Then Exit Sub
            If ctlHeaderInfo.ConnData Is Nothing Then Exit Sub
            ' The staging label holds a file path; the whole folder containing that file is
            ' deleted further down.
            If File.Exists(slblStagingPath.Text) = False Then Exit Sub
            If MessageBox.Show("Abandoning this inspection will clear and delete all the data at this location:" & vbCrLf & slblStagingPath.Text & vbCrLf & vbCrLf & "Do you want to continue?", "Abandon Inspection", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

            ' Grids are unbound and all three controls' connections are closed and released first,
            ' so the database files in the staging folder are not held open when the folder is
            ' deleted.
            lvwDetails.DataSource = Nothing
            lvwInletOutlets.DataSource = Nothing

            If ctlHeaderInfo.ConnData Is Nothing = False Then
                If ctlHeaderInfo.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then
                    ctlHeaderInfo.ConnData.Close()
                End If
            End If
            ctlHeaderInfo.ReleaseConnection()

            If ctlInletOutletHeader.ConnData Is Nothing = False Then
                If ctlInletOutletHeader.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then
                    ctlInletOutletHeader.ConnData.Close()
                End If
            End If
            ctlInletOutletHeader.ReleaseConnection()

            If ctlDetail.Connection Is Nothing = False Then
                If ctlDetail.Connection.State = ADODB.ObjectStateEnum.adStateOpen Then
                    ctlDetail.Connection.Close()
                End If
            End If
            ctlDetail.ReleaseConnection()

            ' MHID -1 and an empty DBPath mark that no header is loaded.
            MacpHeader.DBPath = ""
            MacpHeader.MHID = -1

            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                CreatePanoramoObjects(mbolBiDirectionalMode)
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                CreatePanomorphObjects()
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                CreateDigiSewerObjects(True)
            End If

            ' The current directory is moved out of the staging folder, and the repeated collect,
            ' DoEvents and sleep give pending finalizers and messages a chance to let go of files
            ' before the recursive delete.
            Environment.CurrentDirectory = Path.GetTempPath
            GC.Collect()
            Application.DoEvents()
            GC.Collect()
            Thread.Sleep(200)
            GC.Collect()
            Application.DoEvents()
            Directory.Delete(Path.GetDirectoryName(slblStagingPath.Text), True)

            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL OrElse My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                IPFMessage("", False)
            End If
            RegulateUI()
            ' Clearing the label means the File.Exists guard above fails until a new inspection is
            ' staged.
            mbolMainNeedSave = False
            mbolInletOutletNeedSave = False
            slblStagingPath.Text = ""

        Catch ex As Exception
            MessageBox.Show("Error abandoning the inspection." + vbCrLf + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If mbolAlterBusy = True Then
                mbolBusy = False
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Choice 1 shows the header page, 2 the incident page, and 3 the inlet/outlet or unfolded
    ''' page. Each case hides the other pages before showing its own. Any other value changes no
    ''' page but still runs the steps below.
    ''' </summary>
    Private Sub tabData_SelectedIndexChanged(choice As Integer) Handles tabData.OptionSelected
        Try
            Select Case choice
                Case 1
                    tpgIncident.Visible = False
                    tpgInletOutlet.Visible = False
                    tpgUnfolded.Visible = False
                    tpgHeader.Visible = True


                Case 2
                    tpgHeader.Visible = False
                    tpgUnfolded.Visible = False
                    tpgInletOutlet.Visible = False
                    tpgIncident.Visible = True
                Case 3
                    ' Choice 3 shows the inlet/outlet page only for MIRAVEL. Other products get the
                    ' unfolded page instead.
                    If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                        tpgHeader.Visible = False
                        tpgIncident.Visible = False
                        tpgUnfolded.Visible = False
                        tpgInletOutlet.Visible = True
                    Else
                        tpgInletOutlet.Visible = False
                        tpgHeader.Visible = False
                        tpgIncident.Visible = False
                        tpgUnfolded.Visible = True
                    End If
            End Select
            ' The splitter handler is called with empty arguments to redo the layout for the newly
            ' shown page.
            InletOutletSplittlers_SplitterMoved(Me, New System.Windows.Forms.SplitterEventArgs(0, 0, 0, 0))

            If mobjPanomorph Is Nothing Then Exit Sub
            ' When picUnfolded is hidden, the view is re-synced: by frame if picPanomorph is
            ' visible, otherwise by location, then the unfolded view is repainted.
            ' ResizeLockedPanomorph runs whenever an engine exists.
            If picUnfolded.Visible = False Then
                If picPanomorph.Visible Then
                    NavigateToFrame()
                Else
                    NavigateToLocation()
                End If
                If mobjPanomorph.UnfoldedView Is Nothing = False Then
                    mobjPanomorph.UnfoldedView.OnPaint()
                End If
            End If
            Call ResizeLockedPanomorph()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub tsbDeleteInletOutlet_Click(sender As System.Object, e As System.EventArgs) Handles tsbDeleteInletOutlet.Click
        Static mbolBusy As Boolean = False
        Dim mbolAlterBusy As Boolean = False
        Dim mouseCursor As MouseCursor = New MouseCursor()
        Dim conInspect As OleDb.OleDbConnection = Nothing
        Dim comInspect As OleDb.OleDbCommand = Nothing
        Dim traDelete As OleDb.OleDbTransaction = Nothing
        Dim intInspectionIDToDelete As Integer = 0


        Try
            ' Set before the busy check, so this False is always paired by the True in Finally,
            ' even on early exits, and the OKToClose count stays balanced.
            OKToClose = False

            If mbolBusy = False Then
                mbolBusy = True
                mbolAlterBusy = True
            Else
                Exit Sub
            End If

            If lvwInletOutlets.SelectedIndex < 0 Then Exit Sub
            If ctlHeaderInfo.DBPath.Length <= 0 Then Exit Sub
            If File.Exists(ctlHeaderInfo.DBPath) = False Then Exit Sub

            Try
                ' The ID comes from the InspectionID cell, falling back to MHRunID when that read
                ' throws or yields 0 or less. For example, an empty InspectionID cell leaves 0,
                ' and an MHRunID of "17" gives 17. A final value of 0 or less means nothing is
                ' deleted.
                Integer.TryParse(lvwInletOutlets.Columns("InspectionID").CellText(lvwInletOutlets.SelectedIndex), intInspectionIDToDelete)
            Catch ex As Exception
            End Try
            If intInspectionIDToDelete <= 0 Then
                Try
                    Integer.TryParse(lvwInletOutlets.Columns("MHRunID").CellText(lvwInletOutlets.SelectedIndex), intInspectionIDToDelete)
                Catch ex As Exception

                End Try
            End If
            If intInspectionIDToDelete <= 0 Then Exit Sub

            ' The inlet/outlet header's ADODB connection is closed and the control hidden before
            ' OleDb opens its own connection for the delete.
            If ctlInletOutletHeader.ConnData Is Nothing = False Then
                If ctlInletOutletHeader.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then
                    ctlInletOutletHeader.ConnData.Close()
                End If
            End If

            ctlInletOutletHeader.ReleaseConnection()
            ctlInletOutletHeader.Visible = False

            conInspect = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & ctlHeaderInfo.DBPath & """;Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD")
            conInspect.Open()

            comInspect = conInspect.CreateCommand
            ' OleDb binds by position, so the value fills the single ? and the parameter name is
            ' ignored.
            comInspect.CommandText = "DELETE FROM MHRuns WHERE MHRunID = ?"
            comInspect.Parameters.AddWithValue("@InspectionID", intInspectionIDToDelete)
            traDelete = conInspect.BeginTransaction
            comInspect.Transaction = traDelete
            comInspect.ExecuteNonQuery()
            traDelete.Commit()
            ' After the commit, a fresh ADODB connection on the same database is handed back to
            ' the header control before the list is rebuilt.
            Dim connInletOutlet As New ADODB.Connection
            connInletOutlet.Open(JetConnection & ctlHeaderInfo.DBPath)
            ctlInletOutletHeader.ConnData = connInletOutlet

            Call SetInletOutletList()
            RegulateUI()
            mbolInletOutletNeedSave = False
        Catch ex As Exception
            ' A rollback is attempted only when a transaction was begun. Failures before
            ' BeginTransaction just report the error.
            If Not traDelete Is Nothing Then
                traDelete.Rollback()
            End If
            MessageBox.Show("Error while deleting inlet/outlet." + vbCrLf + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Disposal runs in reverse order of creation (transaction, command, connection), and
            ' the connection is closed first if still open.
            If Not traDelete Is Nothing Then
                traDelete.Dispose()
            End If
            traDelete = Nothing
            If Not comInspect Is Nothing Then
                comInspect.Dispose()
            End If
            comInspect = Nothing
            If Not conInspect Is Nothing Then
                If conInspect.State = ConnectionState.Open Then
                    conInspect.Close()
                End If
                conInspect.Dispose()
            End If
            conInspect = Nothing
            mouseCursor.Dispose()
            If mbolAlterBusy = True Then
                mbolBusy = False
            End If
            OKToClose = True

        End Try
    End Sub

    Private Sub tsbSave_Click(sender As Object, e As EventArgs) Handles tsbSave.Click
        SaveData()
        Exit Sub
    End Sub

    Private Sub tsbUnfoldedView_Click(sender As Object, e As System.EventArgs) Handles tsbUnfoldedView.Click, mnuToolsShowUnfoldedView.Click
        ShowUnfoldedView()
    End Sub

    Private Sub tsbMIRAVELSettings_Click(sender As Object, e As EventArgs) Handles tsbMIRAVELSettings.Click, mnuToolsPanoramoSettings.Click
        PanoramoSettings()
    End Sub


    Private Sub tsbLaunchScanner_Click(sender As System.Object, e As System.EventArgs) Handles tsbLaunchScanner.Click
        LaunchScanner()
    End Sub

    Private Sub tsbOpen_Click(sender As System.Object, e As System.EventArgs) Handles tsbOpen.Click
        FileOpen()
    End Sub

    Private Sub tsbTag_Click(sender As System.Object, e As System.EventArgs) Handles tsbTag.Click
        TagObservation()
    End Sub

    ''' <summary>
    ''' Works as a counter, not a plain flag. Each False increments mintOKtoCloseCount and clears
    ''' the flag; each True decrements it and sets the flag only at zero. For example, two nested
    ''' False sets give a count of 2, the first True leaves 1 (still False), and the second gives 0
    ''' (True). A surplus True is clamped to 0.
    ''' </summary>
    Private Property OKToClose As Boolean
        <DebuggerStepThrough()> Get
            Return mbolOKtoClose
        End Get
        <DebuggerStepThrough()> Set(value As Boolean)
            If value = False Then
                mintOKtoCloseCount += 1
                mbolOKtoClose = False
            Else
                mintOKtoCloseCount -= 1
                If mintOKtoCloseCount <= 0 Then
                    mintOKtoCloseCount = 0
                    mbolOKtoClose = True
                End If
            End If
        End Set
    End Property

#Region "Properties"
    Private Property Downstream As Boolean
        Get
            Return mbolDownStream
        End Get
        Set(value As Boolean)
            ' Returns early on an unchanged value, so UpdateIncidentListMeasureFrom runs only on a
            ' real change.
            If mbolDownStream = value Then
                Exit Property
            End If

            mbolDownStream = value

            UpdateIncidentListMeasureFrom()
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Reads the Clock cell of the given row, or of the selected row when index is -1. It returns
    ''' Nothing for a missing grid or column, DBNull, a value whose Val is 0, or any exception such
    ''' as from an invalid index.
    ''' </summary>
    Private Function GetCurrentPositionFromFromGrid(Optional ByVal index As Integer = -1) As Integer?
        Try
            If lvwDetails Is Nothing Then
                Return Nothing
            End If

            If lvwDetails.dgvDetails Is Nothing Then
                Return Nothing
            End If

            If index = -1 Then
                index = lvwDetails.SelectedIndex
            End If
            If lvwDetails.dgvDetails.Columns.Contains("Clock") Then
                If IsDBNull(lvwDetails.dgvDetails("Clock", index).Value) Then
                    Return Nothing
                End If

                ' Val reads only a leading number, so text such as "abc" gives 0 and is treated as
                ' no clock. "10.7" becomes CInt(10.7) = 11.
                If Val(lvwDetails.dgvDetails("Clock", index).Value.ToString) = 0 Then
                    Return Nothing
                Else
                    Return CInt(Val(lvwDetails.dgvDetails("Clock", index).Value.ToString))
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks for the Footage, then Distance, then DisplayDistance column. The first column present
    ''' decides the result, even when its cell is null; the later columns are not tried.
    ''' </summary>
    Private Function GetCurrentDetailFootageFromGrid(Optional ByVal index As Integer = -1) As Single?
        Try
            If lvwDetails Is Nothing Then
                Return Nothing
            End If

            If lvwDetails.dgvDetails Is Nothing Then
                Return Nothing
            End If

            If index = -1 Then
                index = lvwDetails.SelectedIndex
            End If

            If lvwDetails.dgvDetails.Columns.Contains("Footage") Then
                If IsDBNull(lvwDetails.dgvDetails("Footage", index).Value) Then
                    Return Nothing
                End If

                If Not IsNumeric(lvwDetails.dgvDetails("Footage", index).Value.ToString) Then
                    Return Nothing
                End If

                Return CSng(lvwDetails.dgvDetails("Footage", index).Value.ToString)
            ElseIf lvwDetails.dgvDetails.Columns.Contains("Distance") Then
                If IsDBNull(lvwDetails.dgvDetails("Distance", index).Value) Then
                    Return Nothing
                End If

                If Not IsNumeric(lvwDetails.dgvDetails("Distance", index).Value.ToString) Then
                    Return Nothing
                End If

                Return CSng(lvwDetails.dgvDetails("Distance", index).Value.ToString)

            ElseIf lvwDetails.dgvDetails.Columns.Contains("DisplayDistance") Then

                ' C1List does not guarantee an empty string when the value is null.
                If IsDBNull(lvwDetails.dgvDetails("DisplayDistance", index).Value) Then
                    Return Nothing
                End If

                ' A non-numeric DisplayDistance is assumed to carry a one-character prefix. Only
                ' the first character is dropped before trimming, so "M 3.2" gives "3.2" and
                ' returns 3.2, while anything of one character or less returns Nothing.
                If Not IsNumeric(lvwDetails.dgvDetails("DisplayDistance", index).Value.ToString) Then

                    If lvwDetails.dgvDetails("DisplayDistance", index).Value.ToString.Length <= 1 Then
                        'No letters
                        Return Nothing
                    End If
                    Dim distance As String
                    distance = lvwDetails.dgvDetails("DisplayDistance", index).Value.ToString

                    'strip of meters or feet
                    distance = distance.Substring(1).Trim

                    'Is it a number?
                    If Not IsNumeric(distance) Then
                        Return Nothing
                    End If

                    Return CSng(distance)
                Else
                    Return CSng(lvwDetails.dgvDetails("DisplayDistance", index).Value.ToString)
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calls SHGetFolderPath with folder id 46 into a 260-character buffer, the MAX_PATH size the
    ''' API writes into, and returns the buffer text. The hresult is stored but the result does not
    ''' depend on it.
    ''' </summary>
    Private Function GetAllUsersFolder() As String

        Dim path As New System.Text.StringBuilder(260)

        Dim hresult As Integer = 0

        hresult = SHGetFolderPath(IntPtr.Zero, 46, IntPtr.Zero, 0, path)

        Return path.ToString

    End Function

End Class
End Namespace
