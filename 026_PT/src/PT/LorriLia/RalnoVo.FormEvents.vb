' Handles the main inspection form's function keys, saves its window placement, tears down data
' connections and media objects when the form closes, and runs a few Tools and view menu items. F2
' copies header values from an XML snapshot of the last inspection into fields that are still
' empty. F3 starts a new inspection of the last used type, and F6 tags an observation. Closing
' first asks OKToClose and CheckSave, may delete the staging folder, then releases the header,
' inlet/outlet and detail connections and the objects tied to the licensed product. The handlers
' share the form's mobj* fields, ctlHeaderInfo's ADODB connection and My.Settings, where view
' orientations and window bounds are persisted.
Imports System.IO
Imports System.Reflection
Imports System.Threading

Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region "Form Level Variables "


    'Panomorph Media Player for Aries
    'Playback Rate functions for Aries
    'Digisewer Integrity Web Service
#End Region

#Region "Form Level Properties "

#End Region

#Region "Form Level Events"

    ''' <summary>
    ''' The empty Catch at the end swallows every exception, so a failing shortcut does nothing
    ''' visible. Each key's preconditions end the handler with Exit Sub instead of raising an error.
    ''' </summary>
    Private Sub PTPanoramo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim strInspName, strDateField, strTimeField, strFieldName As String
        Dim intIndex As Integer
        Try
            'Check for function keys that are enabled
            Select Case e.KeyCode
                Case Keys.F2
                    ' F2 acts only while mbolOkToFillHeaderFromLast is set and the header database
                    ' file exists with an open connection.
                    If mbolOkToFillHeaderFromLast = False Then Exit Sub
                    'Import last used header info to new inspection
                    If File.Exists(ctlHeaderInfo.DBPath) = False Then Exit Sub
                    If ctlHeaderInfo.ConnData Is Nothing Then Exit Sub
                    If ctlHeaderInfo.ConnData.State <> ADODB.ObjectStateEnum.adStateOpen Then Exit Sub
                    ' The snapshot path is built from the database name, e.g. DBPath
                    ' C:\Data\City.mdb gives <CommonApplicationData>\PT\City.xml. If the PT folder
                    ' or the XML file is absent, F2 quietly does nothing.
                    strInspName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PT")
                    If Directory.Exists(strInspName) = False Then Exit Sub
                    strInspName = Path.Combine(strInspName, Path.GetFileNameWithoutExtension(ctlHeaderInfo.DBPath) & ".xml")
                    If File.Exists(strInspName) = False Then Exit Sub
                    'Read data from XML into a datatable
                    Using dta As New Data.DataTable
                        ' Only the first row of the snapshot is used below. If ReadXml throws, for
                        ' example on a malformed file, the outer Catch ends F2 with no message.
                        dta.ReadXml(strInspName)
                        If dta.Rows.Count <= 0 Then Exit Sub
                        'Begin filling data from last inspection
                        strDateField = "" : strTimeField = ""
                        ' The manhole branch reads the ManholeDateField/ManholeTimeField variables
                        ' and walks MacpHeader with a zero-based index. It returns at its end, so
                        ' the mainline branch below never runs for manhole inspections.
                        If mbolMACP = True Then
                            strDateField = VariableData.GetVariable(ctlHeaderInfo.DBPath, "ManholeDateField")
                            strTimeField = VariableData.GetVariable(ctlHeaderInfo.DBPath, "ManholeTimeField")
                            For intIndex = 0 To MacpHeader.Fields.Count - 1
                                strFieldName = MacpHeader.Fields.Item(intIndex).FieldName
                                Select Case strFieldName.ToUpper
                                    ' Empty Case arms act as a skip list: run ID, media path,
                                    ' gradings, slope, end frame, disc name, map, date, time and
                                    ' video fields are never copied from the last inspection.
                                    Case "RUNID", "MPEGPATH"
                                    Case "O_&_M_GRADING", "STRUCTURAL_GRADING", "DESIGNSLOPE", "ENDFRAME", "DISCNAME", "GIS_MAP", "DATE", "TIME", "VIDEO_FILE", "VIDEOID"
                                    ' Fields whose names match the configured date/time field
                                    ' names also fall into an empty arm, so the values filled in
                                    ' automatically for the new inspection stay in place.
                                    Case strDateField.ToUpper, strTimeField.ToUpper 'dont overwrite current date/time auto-filled data
                                    Case Else
                                        If dta.Columns.Contains(strFieldName) = True Then
                                            ' A value is copied only when the snapshot has a
                                            ' column with that field's name and the stored value
                                            ' is not DBNull.
                                            If dta.Rows(0)(strFieldName) Is System.DBNull.Value = False Then
                                                'Use new field name, as field name and columns names should be mapped 1 to 1
                                                If MacpHeader.Fields(intIndex).Data Is Nothing = False Then
                                                    'Dont fill data from last if any data is already entered for this field
                                                    If MacpHeader.Fields.Item(intIndex).Data Is System.DBNull.Value = False Then
                                                        If MacpHeader.Fields.Item(intIndex).Data.ToString() <> "" Then Continue For
                                                    End If
                                                End If
                                                ' The copy is stored as text via ToString. A field
                                                ' holding Nothing, DBNull or "" is overwritten,
                                                ' while one already holding e.g. "12" is kept by the
                                                ' Continue For above.
                                                MacpHeader.Fields.Item(intIndex).Data = dta.Rows(0)(strFieldName).ToString
                                            End If
                                        End If
                                End Select
                            Next
                            Exit Sub
                        End If
                        strDateField = VariableData.GetVariable(ctlHeaderInfo.DBPath, "DateField")
                        strTimeField = VariableData.GetVariable(ctlHeaderInfo.DBPath, "TimeField")
                        ' Runs.Fields is walked from 1 to Count, unlike the zero-based MacpHeader
                        ' loop. Changing the bounds to match it would skip the last field or index
                        ' out of range.
                        For intIndex = 1 To ctlHeaderInfo.Runs.Fields.Count
                            strFieldName = ctlHeaderInfo.Runs.Fields(intIndex).FieldName
                            Select Case strFieldName.ToUpper
                                Case "RUNID", "MPEGPATH"
                                Case "O_&_M_GRADING", "STRUCTURAL_GRADING", "DESIGNSLOPE", "ENDFRAME", "DISCNAME", "GIS_MAP", "DATE", "TIME", "VIDEO_FILE", "VIDEOID"
                                Case strDateField.ToUpper, strTimeField.ToUpper 'dont overwrite current data/time auto-filled data
                                Case Else
                                    If dta.Columns.Contains(strFieldName) = True Then
                                        If dta.Rows(0)(strFieldName) Is System.DBNull.Value = False Then
                                            'Use new field name, as field name and columns names should be mapped 1 to 1
                                            If ctlHeaderInfo.Runs.Fields(intIndex).Data Is Nothing = False Then
                                                'Dont fill data from last if any data is already entered for this field
                                                If ctlHeaderInfo.Runs.Fields(intIndex).Data Is System.DBNull.Value = False Then
                                                    If ctlHeaderInfo.Runs.Fields(intIndex).Data.ToString() <> "" Then Continue For
                                                End If
                                            End If
                                            ctlHeaderInfo.Runs.Fields(intIndex).Data = dta.Rows(0)(strFieldName).ToString
                                        End If
                                    End If
                            End Select
                        Next
                        ' RefreshBoxes runs only after the mainline loop; the manhole branch exits
                        ' without a matching call.
                        ctlHeaderInfo.RefreshBoxes()
                        Exit Sub
                    End Using
                Case Keys.F6
                    ' F6 needs the Tag toolbar button enabled plus the same open-database checks
                    ' as F2 before TagObservation runs.
                    If tsbTag.Enabled = False Then Exit Sub
                    If File.Exists(ctlHeaderInfo.DBPath) = False Then Exit Sub
                    If ctlHeaderInfo.ConnData Is Nothing Then Exit Sub
                    If ctlHeaderInfo.ConnData.State <> ADODB.ObjectStateEnum.adStateOpen Then Exit Sub
                    'Tag Observation
                    TagObservation()

                Case Keys.F3
                    ' F3 needs a saved LastInspection with a non-empty name and an InspectionType
                    ' defined in enuInspectionType. An unknown value exits before the Select.
                    If My.Settings.LastInspection Is Nothing Then Exit Sub
                    If My.Settings.LastInspection.Name.Length <= 0 Then Exit Sub
                    If [Enum].IsDefined(GetType(PTHeaderOCX.enuInspectionType), My.Settings.LastInspection.InspectionType) = False Then Exit Sub
                    Select Case My.Settings.LastInspection.InspectionType
                        Case PTHeaderOCX.enuInspectionType.ptMainline
                            'Start a New MainLine Inspection with the last used database
                            'locate the last used database for mainline, and set is as current context
                            For Each objItem As PTToolstripMenuItem In mnuFileMainlineNew.DropDownItems
                                ' The database is matched by file name without extension, ignoring
                                ' case, e.g. Name "city" matches ...\City.mdb. The first match
                                ' ends the loop even when PTPACPUpgrade returns False, in which
                                ' case no inspection is started.
                                If Path.GetFileNameWithoutExtension(objItem.DBPath).ToUpper = My.Settings.LastInspection.Name.ToUpper Then
                                    If PTPACPUpgrade(objItem.DBPath) = True Then
                                        Call StartNewInspection(objItem.DBPath, InspectionType.Mainline)
                                    End If
                                    Exit For
                                End If
                            Next
                        Case PTHeaderOCX.enuInspectionType.ptManhole
                            'Start a New Manhole Inspection with the last used database
                            'locate the last used database for manhole, and set it as current context
                            For Each objItem As PTToolstripMenuItem In mnuFileManholeNew.DropDownItems
                                ' This is the same lookup as the mainline case, but over the
                                ' manhole New menu, starting a Manhole inspection.
                                If Path.GetFileNameWithoutExtension(objItem.DBPath).ToUpper = My.Settings.LastInspection.Name.ToUpper Then
                                    If PTPACPUpgrade(objItem.DBPath) = True Then
                                        Call StartNewInspection(objItem.DBPath, InspectionType.Manhole)
                                    End If
                                    Exit For
                                End If
                            Next
                    End Select

                ' F4 and F5 are matched but have no action.
                Case Keys.F4
                Case Keys.F5
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every resize and every move. DebuggerStepThrough keeps the debugger from stepping
    ''' into it during those frequent calls.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub PTPanoramo_ResizeMove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Move
        ' Bounds are saved only in the Normal state, while visible and while mbolIgnoreSizeSave is
        ' False, so maximized or minimized sizes never replace the stored ones. Settings are
        ' written on each qualifying event, and the splitter and panomorph layout are recalculated
        ' on every call.
        If (Me.WindowState = FormWindowState.Normal) And Me.Visible And mbolIgnoreSizeSave = False Then
            My.Settings.LastLocation = Me.Location
            My.Settings.LastSize = Me.Size
            My.Settings.Save()
        End If

        'Handle Resize for splitters
        Splitters_SplitterMoved(sender, New SplitterEventArgs(0, 0, 0, 0))

        'Resize panomorph control
        ResizeLockedPanomorph()

    End Sub

    ''' <summary>
    ''' Closing runs in a fixed order: the OKToClose gate, the CheckSave prompt, an optional
    ''' staging-folder delete, then unconditional teardown. Any cancel or exception sets e.Cancel,
    ''' each exit point writes a line to LogEvents.log beside the executable, and the wait cursor is
    ''' disposed in Finally.
    ''' </summary>
    Private Sub PTPanoramo_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Dim WaitCursor As New MouseCursor
        Try
            Call Log.LogEvent(Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Entering FormClosing " & Now.ToString & vbCrLf, False)

            ' Closing is refused before any prompt while OKToClose is False.
            If OKToClose = False Then
                Call Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Leaving FormClosing (Not ok to close) " & Now.ToString & vbCrLf, False)
                e.Cancel = True
                Exit Sub
            End If

            ' Cancel from CheckSave keeps the form open, and No may lead to the delete prompt. Any
            ' other result goes straight to the teardown at Continue_AfterCheckSave.
            Select Case CheckSave(False)
                Case DialogResult.Cancel
                    Call Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Leaving FormClosing (Canceled saving) " & Now.ToString & vbCrLf, False)
                    e.Cancel = True
                    Exit Sub

                Case DialogResult.No
                    'If closing the application, not going back, and answered with NO when prompted to save inspection data,
                    'then prompt to delete
                    If mbolLastClickedNewInspection = True And Directory.Exists(Path.GetDirectoryName(slblStagingPath.Text)) = True Then
                        ' The delete prompt appears only if the last action was a new inspection
                        ' and the folder holding the staging path exists. Yes falls through to the
                        ' delete, Cancel aborts the close, and No or anything else skips the
                        ' delete.
                        Select Case MessageBox.Show("Would you like to delete the temp data at the location:" & vbCrLf & slblStagingPath.Text, "Delete Data", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            Case DialogResult.Cancel
                                Call Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Leaving FormClosing (Canceled deleting temp data) " & Now.ToString & vbCrLf, False)
                                e.Cancel = True
                                Exit Sub
                            Case DialogResult.Yes
                            Case Else
                                ' Skipping the delete still runs the full teardown below.
                                GoTo Continue_AfterCheckSave
                        End Select
                        'Clear staging directory
                        If Directory.Exists(Path.GetDirectoryName(slblStagingPath.Text)) = True Then
                            ' Every connection and media object is closed and released, and the
                            ' grids are unbound, before the recursive delete at the end of this
                            ' block.
                            If ctlHeaderInfo.ConnData Is Nothing = False Then
                                If ctlHeaderInfo.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then ctlHeaderInfo.ConnData.Close()
                            End If
                            ctlHeaderInfo.ReleaseConnection()
                            If ctlInletOutletHeader.ConnData Is Nothing = False Then
                                If ctlInletOutletHeader.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then ctlInletOutletHeader.ConnData.Close()
                            End If
                            ctlInletOutletHeader.ReleaseConnection()
                            If ctlDetail.Connection Is Nothing = False Then
                                If ctlDetail.Connection.State = ADODB.ObjectStateEnum.adStateOpen Then ctlDetail.Connection.Close()
                            End If
                            ctlDetail.ReleaseConnection()
                            lvwDetails.DataSource = Nothing
                            lvwInletOutlets.DataSource = Nothing

                            ' The teardown here depends on the licensed product. Objects disposed
                            ' here are set to Nothing, so the later teardown skips them; for Aries
                            ' the view orientations are read before UnloadPipe and Dispose.
                            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                                If mfrmUnfoldedView Is Nothing = False Then
                                    mfrmUnfoldedView.Dispose()
                                End If
                                mfrmUnfoldedView = Nothing
                                If mobjPanorama Is Nothing = False Then
                                    mobjPanorama.Dispose()
                                    ' The pumped messages and short sleep give the disposed
                                    ' panorama object a moment before execution continues.
                                    Application.DoEvents()
                                    Thread.Sleep(100)
                                    Application.DoEvents()
                                End If
                                mobjPanorama = Nothing
                            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                                'RenviDex media player for ARIES
                                If mobjPlayback Is Nothing = False Then
                                    mobjPlayback.Dispose()
                                    mobjPlayback = Nothing
                                End If
                                If mobjPanomorph Is Nothing = False Then
                                    If picUnfolded.Visible = True AndAlso mobjPanomorph.UnfoldedView Is Nothing = False Then
                                        ' The orientation is stored here without calling Save; the
                                        ' My.Settings.Save in the Aries teardown below persists
                                        ' it.
                                        My.Settings.LocalUnfoldedOrientation = mobjPanomorph.UnfoldedView.ViewOrientation
                                    End If
                                    If mobjPanomorph.LargeUnfoldedView Is Nothing = False Then
                                        My.Settings.LargeUnfoldedOrientation = mobjPanomorph.LargeUnfoldedView.ViewOrientation
                                    End If
                                    mobjPanomorph.UnloadPipe()
                                    mobjPanomorph.Dispose()
                                    mobjPanomorph = Nothing
                                End If
                                'Digisewer Integrity Web Service
                            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                                If mobjDigiSewer Is Nothing = False Then
                                    mobjDigiSewer.Dispose()
                                    mobjDigiSewer = Nothing
                                End If
                            End If
                            'Move to temp dir to release folder selection
                            Environment.CurrentDirectory = Path.GetTempPath
                            ' The working directory is moved to the temp path and a short pause
                            ' follows before the recursive delete. If Directory.Delete throws, the
                            ' outer Catch cancels the close and shows the error.
                            Application.DoEvents()
                            Threading.Thread.Sleep(100)
                            'Now Delete staging directory
                            Directory.Delete(Path.GetDirectoryName(slblStagingPath.Text), True)
                        End If
                    End If
            End Select

' Every CheckSave result except Cancel reaches this label, whether or not the staging folder was
' deleted.
Continue_AfterCheckSave:
            System.Threading.Thread.Sleep(100)

            'Close all database connections
            Try
                ' Each of the three connections has its own Try. On failure, Close and
                ' ReleaseConnection are retried separately inside empty Try blocks, so one bad
                ' connection does not stop the others from being released.
                If ctlHeaderInfo.ConnData Is Nothing = False Then
                    If ctlHeaderInfo.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then ctlHeaderInfo.ConnData.Close()
                End If
                ctlHeaderInfo.ReleaseConnection()
            Catch ex As Exception
                Try : ctlHeaderInfo.ConnData.Close() : Catch : End Try
                Try : ctlHeaderInfo.ReleaseConnection() : Catch : End Try
            End Try

            Try
                If ctlInletOutletHeader.ConnData Is Nothing = False Then
                    If ctlInletOutletHeader.ConnData.State = ADODB.ObjectStateEnum.adStateOpen Then ctlInletOutletHeader.ConnData.Close()
                End If
                ctlInletOutletHeader.ReleaseConnection()
            Catch ex As Exception
                Try : ctlInletOutletHeader.ConnData.Close() : Catch : End Try
                Try : ctlInletOutletHeader.ReleaseConnection() : Catch : End Try
            End Try
            Try
                If ctlDetail.Connection Is Nothing = False Then
                    If ctlDetail.Connection.State = ADODB.ObjectStateEnum.adStateOpen Then ctlDetail.Connection.Close()
                End If
                ctlDetail.ReleaseConnection()
            Catch ex As Exception
                Try : ctlDetail.Connection.Close() : Catch : End Try
                Try : ctlDetail.ReleaseConnection() : Catch : End Try
            End Try

            ' The list views are unbound after the connections are released, whether or not the
            ' delete branch already did so.
            lvwDetails.DataSource = Nothing
            lvwInletOutlets.DataSource = Nothing

            ' Both auxiliary forms are disposed whatever the licensed product.
            If mfrmUnfoldedView Is Nothing = False Then
                mfrmUnfoldedView.Dispose()
            End If
            mfrmUnfoldedView = Nothing

            If mfrmPanomorphSettings Is Nothing = False Then
                mfrmPanomorphSettings.Dispose()
            End If
            mfrmPanomorphSettings = Nothing

            ' After the delete branch, mobjPanorama is already Nothing, so this block only pumps
            ' messages and sleeps.
            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                If mobjPanorama Is Nothing = False Then
                    mobjPanorama.Dispose()
                    Application.DoEvents()
                    Thread.Sleep(100)
                    Application.DoEvents()
                End If
                mobjPanorama = Nothing
                Application.DoEvents()
                Thread.Sleep(100)
            End If

            ' MacpHeader is removed from the header tab page before it is disposed.
            If MacpHeader Is Nothing = False Then
                tpgHeader.Controls.Remove(MacpHeader)
                MacpHeader.Dispose()
            End If
            MacpHeader = Nothing

            ' For Aries, the view orientations are captured before Save, and only then is the pipe
            ' unloaded and the player objects disposed. Reversing this order would lose the
            ' orientation values.
            If My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                'RenviDex media player for ARIES
                'Save unfolded view settings
                If mobjPanomorph Is Nothing = False Then
                    If picUnfolded.Visible = True Then
                        If mobjPanomorph.UnfoldedView Is Nothing = False Then
                            My.Settings.LocalUnfoldedOrientation = mobjPanomorph.UnfoldedView.ViewOrientation
                        End If
                    End If
                    If mobjPanomorph.LargeUnfoldedView Is Nothing = False Then
                        My.Settings.LargeUnfoldedOrientation = mobjPanomorph.LargeUnfoldedView.ViewOrientation
                    End If
                End If

                My.Settings.Save()
                If mobjPanomorph Is Nothing = False Then
                    mobjPanomorph.UnloadPipe()
                    mobjPanomorph.Dispose()
                End If
                mobjPanomorph = Nothing
                If mobjPlayback Is Nothing = False Then
                    mobjPlayback.Dispose()
                End If
                mobjPlayback = Nothing
            End If
            ' For DigiSewer, the disposal is skipped if the delete branch already released the
            ' object.
            If My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                'Digisewer Integrity Web Service
                If mobjDigiSewer Is Nothing = False Then
                    mobjDigiSewer.Dispose()
                    mobjDigiSewer = Nothing
                End If
            End If

            Application.DoEvents()
            Thread.Sleep(100)
            Call Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Leaving FormClosing " & Now.ToString & vbCrLf, False)

        Catch ex As Exception
            ' Any error is logged with its message and shown in full, and the close is cancelled
            ' so the application stays open.
            Call Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Leaving FormClosing (Error: " & ex.Message & ") " & Now.ToString & vbCrLf, False)
            MessageBox.Show("Error in [" & MethodBase.GetCurrentMethod().Name & "]:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        Finally
            WaitCursor.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Before the modal Settings dialog opens, Aries playback is paused and idle device polling is
    ''' interrupted; failures there are ignored by the inner Try. Finally always disposes the dialog
    ''' and clears InterruptIdle, even when an error occurred.
    ''' </summary>
    Private Sub mnuToolsSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuToolsSettings.Click

        Dim frmSettings As Settings = Nothing
        Try

            'Start the Settings dialog
            frmSettings = New Settings
            With frmSettings
                .Icon = Me.Icon
                ' The dialog receives the current staging path text and a reference to this form.
                .OpenDBPath = slblStagingPath.Text
                .PTPanoramoMain = Me
                If My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                    If mobjPanomorph Is Nothing = False Then
                        Try
                            'Stop playback
                            If mobjPlayback Is Nothing = False Then mobjPlayback.Pause()
                            'Stop idle device polling
                            mobjPanomorph.InterruptIdle = True
                        Catch ex As Exception
                        End Try
                    End If
                End If
                .ShowDialog(Me)
                ' Menus and UI state are rebuilt only after the dialog returns, so changed
                ' settings are reflected. They are skipped if anything above throws.
                LoadMenus()
                RegulateUI()
            End With
        Catch ex As Exception
            MessageBox.Show("Error in [" & MethodBase.GetCurrentMethod().Name & "]:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If frmSettings Is Nothing = False Then frmSettings.Dispose()
            frmSettings = Nothing
            If My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                ' InterruptIdle is reset only if mobjPanomorph exists at that moment.
                If mobjPanomorph Is Nothing = False Then mobjPanomorph.InterruptIdle = False
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Flips the menu check, persists it as AutoSave, and pushes it to the panorama object when one
    ''' exists. Errors are swallowed, so the check mark and the stored setting can differ if Save
    ''' throws.
    ''' </summary>
    Private Sub mnuToolsAutoSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuToolsAutoSave.Click
        Try
            mnuToolsAutoSave.Checked = Not mnuToolsAutoSave.Checked
            My.Settings.AutoSave = mnuToolsAutoSave.Checked
            My.Settings.Save()
            If mobjPanorama Is Nothing = False Then mobjPanorama.AutoSave = My.Settings.AutoSave
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' When mobjPanomorph is Nothing, the member access throws and the empty Catch ignores it, so
    ''' the menu item does nothing.
    ''' </summary>
    Private Sub mnuLargeUnfoldedFlip_Click(sender As Object, e As EventArgs) Handles mnuLargeUnfoldedFlip.Click

        Dim intOldView As PT.Media.UnfoldedView.Orientation
        Try
            If mobjPanomorph.LargeUnfoldedView Is Nothing = True Then Exit Sub
            intOldView = mobjPanomorph.LargeUnfoldedView.ViewOrientation
            ' NotInverted becomes Inverted, and every other value becomes NotInverted. Two clicks
            ' starting from Inverted therefore return it to Inverted.
            Select Case intOldView
                Case PT.Media.UnfoldedView.Orientation.NotInverted
                    mobjPanomorph.LargeUnfoldedView.ViewOrientation = PT.Media.UnfoldedView.Orientation.Inverted
                Case Else
                    mobjPanomorph.LargeUnfoldedView.ViewOrientation = PT.Media.UnfoldedView.Orientation.NotInverted
            End Select
            ' The new orientation is persisted at once, so it survives even if the form later
            ' fails to close normally.
            My.Settings.LargeUnfoldedOrientation = mobjPanomorph.LargeUnfoldedView.ViewOrientation
            My.Settings.Save()
        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
End Namespace
