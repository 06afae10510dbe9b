' Adds three main-menu actions to the form: capturing a still from the active video viewer as an
' attachment, opening the panorama settings dialog, and showing the unfolded view. The value of
' My.Settings.LicensedProduct (MIRAVEL, Aries or DigiSewer) chooses which viewer object each
' action works with. SnapshotClick captures an image into a temp file, checks it against the
' selected grid detail's footage, copies it into the attachment folder, and then inserts or
' updates a row in the Attachments table. Each action blocks re-entry with a Static flag, disposes
' its MouseCursor in Finally, and reports any exception in a message box instead of rethrowing it.
Option Explicit On
Imports System.Windows.Forms
Imports System.IO
Imports OleDb


Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

#Region "Class Variables"


#End Region

#Region "Private Subroutines"



#Region "Main Menu"


    ''' <summary>
    ''' Takes a snapshot of Aries/Miravel video and stores it as an attachment to the header.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SnapshotClick(Optional ByVal TargetFilename As String = "", Optional ByVal ShowMessage As Boolean = True, Optional ByVal DigiSewerType As COMInterop.BelsaLio.Params = COMInterop.BelsaLio.Params.SnapShot)
        ' The Static flag keeps its value between calls. A nested call, for example one raised
        ' while a message box pumps messages, sees it set and exits at once. Because blnOwnedEntry
        ' stays False in that nested call, its Finally does not clear the flag that the outer call
        ' still holds.
        Static blnEntered As Boolean = False
        Dim blnOwnedEntry As Boolean = False
        Dim mc As New MouseCursor
        Dim intDetailID As Integer = 0
        Dim sngFootage As Single = Nothing

        Try
            ' OKToClose is lowered before the re-entry check, and Finally raises it again on every
            ' path, including the early exits below.
            Me.OKToClose = False

            If blnEntered = True Then Exit Sub
            blnOwnedEntry = True
            blnEntered = True

            'Make sure we can either miraVel or Aries :) 
            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then

                ' MIRAVEL snapshots are taken only in bidirectional mode. Otherwise the call returns
                ' without any message.
                If mbolBiDirectionalMode = False Then Exit Sub

                If mobjPanorama Is Nothing Then
                    MessageBox.Show("MIRAVEL panoramo is not installed properly.", "Unable to Open Data", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Exit Sub
                End If

            End If

            ' This check runs for every product before anything is captured, because the
            ' attachment row is written through this connection's connection string.
            If ctlHeaderInfo.ConnData Is Nothing Then
                MessageBox.Show("No data connection exists to save snapshot.", "No Connection", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            ' GetTempFileName creates an empty file and returns its path. The capture branches
            ' below write into that path, and it stays in the field after this method returns.
            mstrTempAttachmentPath = Path.GetTempFileName

            Dim blnResult As Boolean = False
            Dim bmp As Drawing.Bitmap
            Dim dblCurrentFootage As Double

            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then

                'Miravel.  Take snapshot of the miravel unfolded view.
                blnResult = mobjPanorama.MakeBMP(mstrTempAttachmentPath, False, True)

            ElseIf My.Settings.LicensedProduct = My.Settings.Products.Aries Then

                'Aries video takes.

                blnResult = False
                bmp = Nothing
                ' The inner Try handles a missing-file error from the capture calls on its own.
                ' The outer Try only guarantees, through its Finally, that the bitmap is disposed
                ' if saving it throws.
                Try

                    Try

                        ' Option 2 is playback, so the playback snapshot is tried first and the
                        ' panomorph bitmap is the fallback. Every other option reverses that
                        ' order. Either way bmp stays Nothing only if both sources give nothing.
                        Select Case toggPanomorph.CurrentOption

                            Case 2 'Playback
                                If mobjPlayback IsNot Nothing Then
                                    bmp = mobjPlayback.MakeSnapshot(False)
                                End If

                                If bmp Is Nothing Then
                                    bmp = DirectCast(mobjPanomorph.MakeBMP, Drawing.Bitmap)
                                End If

                            Case Else
                                bmp = DirectCast(mobjPanomorph.MakeBMP, Drawing.Bitmap)

                                If bmp Is Nothing AndAlso mobjPlayback IsNot Nothing Then
                                    bmp = mobjPlayback.MakeSnapshot(False)
                                End If

                        End Select

                    Catch ex As IO.FileNotFoundException
                        ' After this message bmp is still Nothing, so the failure message further
                        ' down appears as well. ShowMessage silences only this dependency notice,
                        ' not that one.
                        If ShowMessage Then
                            Clipboard.SetText("http://www.microsoft.com/en-us/download/details.aspx?id=8109")
                            MessageBox.Show("Unable to make snapshot due to missing dependancies.  Please open a web browser and navigate to the following for an installation:" & ControlChars.NewLine & ControlChars.NewLine & "http://www.microsoft.com/en-us/download/details.aspx?id=8109" & ControlChars.NewLine & ControlChars.NewLine & "The web address has been copied to your clipboard.", "Requirements Missing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Catch ex As Exception
                        Throw ex
                    End Try


                    If bmp Is Nothing Then
                        blnResult = False
                    Else
                        ' The image is written in BMP format even though the temp path does not
                        ' end in .bmp. File.Exists then confirms that the file really is on disk.
                        bmp.Save(mstrTempAttachmentPath, Drawing.Imaging.ImageFormat.Bmp)
                        bmp.Dispose()
                        bmp = Nothing
                        blnResult = File.Exists(mstrTempAttachmentPath)
                    End If

                Catch ex As Exception
                    Throw ex
                Finally
                    If bmp IsNot Nothing Then bmp.Dispose()
                    bmp = Nothing
                End Try

            ElseIf My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then

                ' The empty temp file is deleted first because File.Move fails when the
                ' destination already exists.
                If File.Exists(mstrTempAttachmentPath) Then File.Delete(mstrTempAttachmentPath)

                blnResult = False
                ' For DigiSewer, GetParam with the snapshot parameter returns the path of an image
                ' file that the viewer has written. That file is moved, not copied, into the temp
                ' path.
                Dim strFilename As String = mobjDigiSewer.GetParam(DigiSewerType)

                If Not String.IsNullOrEmpty(strFilename) AndAlso File.Exists(strFilename) Then
                    File.Move(strFilename, mstrTempAttachmentPath)
                    blnResult = File.Exists(mstrTempAttachmentPath)
                End If

            End If

            ' Every branch reaches here with blnResult False when nothing was captured, including
            ' a licensed product that matches none of the three branches.
            If blnResult = False Then
                'The snapshot was not saved.  Show an error message.                
                MessageBox.Show("Making snapshot failed to temp path:" & ControlChars.NewLine & ControlChars.NewLine & mstrTempAttachmentPath, "Snapshot Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else

                'Check and see if we need to update the header to reflect the current position/detail of the video.
                If lvwDetails.SelectedIndex >= 0 Then
                    'Buffer into the detail ID.
                    Integer.TryParse(lvwDetails.dgvDetails("DetailID", lvwDetails.SelectedIndex).Value.ToString, intDetailID)
                Else
                    intDetailID = 0
                End If

                ' With a detail selected, the detail's footage is compared with the viewer's
                ' current position, both reduced to one decimal. Example: a position of 12.347
                ' becomes 1234.7, floored to 1234, divided back to 12.34, rounded to 12.3, and
                ' that matches a grid footage of 12.3.
                If intDetailID > 0 Then

                    'Dealing with a detail.  Make sure that the snapshot location matches the detail location.
                    sngFootage = 0
                    Dim sngDetailFootage As Nullable(Of Single) = Me.GetCurrentDetailFootageFromGrid(-1)


                    ' If the grid has no footage for the detail, sngFootage stays 0. A mismatch is
                    ' then likely unless the viewer is at 0.0.
                    If sngDetailFootage.HasValue = True Then sngFootage = CSng(Me.GetCurrentDetailFootageFromGrid(-1))

                    Dim blnNeedsReset As Boolean = False

                    If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then

                        Dim strCurrentDetailFootage As String = sngFootage.ToString("0.0")
                        dblCurrentFootage = Math.Round(Math.Floor(Single.Parse(CStr(mobjPanorama.Location)) * 100) / 100, 1)

                        blnNeedsReset = (strCurrentDetailFootage <> dblCurrentFootage.ToString("0.0"))

                    ElseIf My.Settings.LicensedProduct = My.Settings.Products.Aries Then

                        Dim strCurrentDetailFootage As String = sngFootage.ToString("0.0")
                        dblCurrentFootage = Math.Round(Math.Floor(mobjPanomorph.Location * 100) / 100, 1)

                        blnNeedsReset = (strCurrentDetailFootage <> dblCurrentFootage.ToString("0.0"))

                    ElseIf My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then

                        Dim strCurrentDetailFootage As String = sngFootage.ToString("0.0")
                        ' The DigiSewer gauge reading is divided by 0.3048 to convert metres to
                        ' feet before rounding. Example: 3.0 gives 9.8425, which becomes 984.25,
                        ' floored to 984, then 9.84, and rounds to 9.8.
                        dblCurrentFootage = Math.Round(Math.Floor(CDbl(mobjDigiSewer.GetParam(COMInterop.BelsaLio.Params.GAUGE)) / 0.3048 * 100) / 100, 1)

                        blnNeedsReset = (strCurrentDetailFootage <> dblCurrentFootage.ToString("0.0"))
                    End If

                    ' When the positions differ and no target file name was passed, the method
                    ' returns here. The image is then left only in the temp file and no row is
                    ' written. With a target name, the live position is stored instead, and the
                    ' snapshot is detached from the detail by setting intDetailID to 0.
                    If blnNeedsReset = True Then
                        If String.IsNullOrEmpty(TargetFilename) Then
                            Exit Sub
                        Else
                            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then
                                sngFootage = mobjPanorama.Location
                            ElseIf My.Settings.LicensedProduct = My.Settings.Products.Aries Then
                                sngFootage = mobjPanomorph.Location
                            ElseIf My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then
                                sngFootage = CSng(CDbl(mobjDigiSewer.GetParam(COMInterop.BelsaLio.Params.GAUGE)) / 0.3048)
                            End If
                            intDetailID = 0
                        End If
                    End If

                Else
                    ' With no detail selected, a target file name is required. Without one,
                    ' nothing is saved beyond the temp file. With one, the live viewer position
                    ' becomes the stored location.
                    If String.IsNullOrEmpty(TargetFilename) Then
                        Exit Sub
                    Else

                        If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then
                            sngFootage = mobjPanorama.Location
                        ElseIf My.Settings.LicensedProduct = My.Settings.Products.Aries Then
                            sngFootage = mobjPanomorph.Location
                        ElseIf My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then
                            sngFootage = CSng(CDbl(mobjDigiSewer.GetParam(COMInterop.BelsaLio.Params.GAUGE)) / 0.3048)
                        End If
                    End If

                End If

                'Make sure we can open the file.
                Dim strFilename As String = TargetFilename

                If String.IsNullOrEmpty(TargetFilename) Then
                    ' When no target name is given, the name comes from GetAttachmentFilter using
                    ' the database path, inspection type, run ID and detail ID, with .bmp
                    ' appended.
                    strFilename = GetAttachmentFilter(ctlHeaderInfo.DBPath, ctlHeaderInfo.InspectionType, ctlHeaderInfo.Runs.RunID, intDetailID) & ".bmp"
                End If

                Dim strLocalAttachmentPath As String = ""

                ' The MPEG path decides the folder. A bare file name means the staging folder, a
                ' rooted path means its own folder, and a relative folder is resolved against the
                ' staging folder (as does an empty one). For example, staging C:\Data\job.mdb with Video\run.mpg gives
                ' C:\Data\Video.
                If String.IsNullOrEmpty(ctlHeaderInfo.MPEGPath) OrElse String.IsNullOrEmpty(Path.GetDirectoryName(ctlHeaderInfo.MPEGPath)) Then
                    strLocalAttachmentPath = Path.GetDirectoryName(Me.slblStagingPath.Text)
                ElseIf Path.IsPathRooted(ctlHeaderInfo.MPEGPath) Then
                    strLocalAttachmentPath = Path.GetDirectoryName(ctlHeaderInfo.MPEGPath)
                Else
                    strLocalAttachmentPath = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Me.slblStagingPath.Text), Path.GetDirectoryName(ctlHeaderInfo.MPEGPath)))
                End If

                strFilename = Path.Combine(strLocalAttachmentPath, strFilename)

                ' An existing file of the same name is overwritten, so repeated snapshots for the
                ' same detail replace the image on disk.
                File.Copy(mstrTempAttachmentPath, strFilename, True)

                'Open the recordset and update the data.
                Using mcnData As New OleDbConnection(ctlHeaderInfo.ConnData.ConnectionString)

                    mcnData.Open()

                    Dim strQuery As String = ""

                    ' For manhole inspections the ID held in Runs.RunID is matched against the
                    ' MHID column. Every other inspection type matches RunID.
                    Select Case ctlHeaderInfo.InspectionType

                        Case PTHeaderOCX.enuInspectionType.Manhole_Inspection
                            strQuery = "SELECT * FROM Attachments WHERE MHID = ?"

                        Case Else
                            strQuery = "SELECT * FROM Attachments WHERE RunID = ?"

                    End Select

                    ' A detail snapshot finds its row by detail alone, so each detail keeps one
                    ' attachment row that is reused. A header-level snapshot needs DetailID 0 and
                    ' the same file name, so different names create separate rows.
                    If intDetailID > 0 Then
                        strQuery &= " AND DetailID = ?"
                    Else
                        strQuery &= " AND DetailID = 0 AND Filename = ?"
                    End If

                    Using mdaAttachments As New OleDbDataAdapter(strQuery, mcnData)

                        ' OleDb binds the ? markers by position, not by name. The first value
                        ' fills the MHID or RunID marker, and the second fills DetailID or
                        ' Filename.
                        mdaAttachments.SelectCommand.Parameters.AddWithValue("@RunID", ctlHeaderInfo.Runs.RunID)
                        If intDetailID > 0 Then
                            mdaAttachments.SelectCommand.Parameters.AddWithValue("@DetailID", intDetailID)
                        Else
                            mdaAttachments.SelectCommand.Parameters.AddWithValue("@Filename", Path.GetFileName(strFilename))
                        End If

                        mdaAttachments.AcceptChangesDuringUpdate = True

                        Using myCommands As New OleDbCommandBuilder(mdaAttachments)
                            ' The builder produces INSERT and UPDATE commands from the SELECT.
                            ' Clone gives the adapter its own copies, which stay assigned after
                            ' the builder is disposed at the end of this Using block.
                            mdaAttachments.InsertCommand = myCommands.GetInsertCommand(True).Clone
                            mdaAttachments.UpdateCommand = myCommands.GetUpdateCommand(True).Clone
                        End Using

                        Dim dtb As New DataTable

                        mdaAttachments.Fill(dtb)

                        Dim row As DataRow = Nothing

                        ' An existing row is reused and updated. Its previous file is found by
                        ' combining the staging folder, FileLocation and Filename.
                        If dtb.Rows.Count > 0 Then

                            row = dtb.Rows(0)

                            'Always make sure we remove the attachment...
                            Dim strAttachment As String = Path.GetDirectoryName(Me.slblStagingPath.Text)

                            If Not IsDBNull(row("FileLocation")) Then
                                strAttachment = Path.Combine(strAttachment, row("FileLocation").ToString())
                            End If

                            If Not IsDBNull(row("Filename")) Then
                                strAttachment = Path.Combine(strAttachment, row("Filename").ToString)
                            End If

                            strAttachment = Path.GetFullPath(strAttachment)

                            ' The paths are compared as uppercase full paths, so case does not
                            ' matter. The old file is deleted only when it differs from the file
                            ' just copied, which keeps an overwrite of the same file from deleting
                            ' the new image.
                            If strAttachment.ToUpper = Path.GetFullPath(strFilename).ToUpper = False Then
                                If File.Exists(strAttachment) Then File.Delete(strAttachment)
                            End If


                        Else

                            ' A new row fills the ID column for the current inspection type and
                            ' sets the other one to 0.
                            row = dtb.NewRow

                            Select Case ctlHeaderInfo.InspectionType

                                Case PTHeaderOCX.enuInspectionType.Manhole_Inspection
                                    row("MHID") = ctlHeaderInfo.Runs.RunID
                                    row("RunID") = 0

                                Case Else
                                    row("RunID") = ctlHeaderInfo.Runs.RunID
                                    row("MHID") = 0

                            End Select

                            row("DetailID") = intDetailID

                        End If


                        ' MHRunID is written only when the filled table actually has that column.
                        If dtb.Columns.Contains("MHRunID") Then
                            row("MHRunID") = 0
                        End If

                        row("ConnectionID") = 0

                        Dim strRelativePath As String
                        ' FileLocation is left null when the image sits in the staging database's
                        ' own folder. Otherwise it holds the path returned by MakeRelativePath,
                        ' prefixed with a dot and separator. An empty relative path also gives
                        ' null.
                        If strLocalAttachmentPath.ToUpper = Path.GetDirectoryName(Me.slblStagingPath.Text).ToUpper() Then
                            row("FileLocation") = DBNull.Value
                        Else
                            strRelativePath = MakeRelativePath(Path.Combine(Path.GetDirectoryName(Me.slblStagingPath.Text), ""), Path.Combine(strLocalAttachmentPath, ""))
                            If String.IsNullOrEmpty(strRelativePath) Then
                                row("FileLocation") = DBNull.Value
                            Else
                                row("FileLocation") = "." & Path.DirectorySeparatorChar & strRelativePath
                            End If
                        End If

                        row("Filename") = Path.GetFileName(strFilename)

                        'Make sure we quadrant the snapshot, so we can get back no matter where we reference it.
                        If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then
                            ' The navigation string is saved so the view can be restored later.
                            ' For DigiSewer, PanoramoFrame is not set: a reused row keeps its old
                            ' value and a new row gets the column default.
                            row("PanoramoFrame") = mobjPanorama.CurrentNavigationString
                        ElseIf My.Settings.LicensedProduct = My.Settings.Products.Aries Then
                            row("PanoramoFrame") = mobjPanomorph.NavigationString
                        End If

                        ' The stored location is either the grid footage of the matched detail or
                        ' the live viewer position chosen above.
                        row("Location") = sngFootage
                        row("VideoFrameNumber") = 0
                        row("Description") = DBNull.Value

                        ' Only a newly created row must be added. A reused row is already in the
                        ' table and marked modified, so Update sends an UPDATE for it and an
                        ' INSERT for a new one.
                        If dtb.Rows.Count <= 0 Then
                            dtb.Rows.Add(row)
                        End If

                        mdaAttachments.Update(dtb)

                    End Using


                End Using


            End If

        Catch ex As Exception
            ' Any exception, including one rethrown from the capture block or raised by the
            ' database update, ends up here. The full exception text is shown to the user.
            MessageBox.Show("Error taking a snapshot." & ControlChars.NewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            mc.Dispose()
            If blnOwnedEntry = True Then blnEntered = False
            Me.OKToClose = True
        End Try


    End Sub

    ''' <summary>
    ''' Performs the panoramo settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PanoramoSettings()
        ' The Static flag guards re-entry the same way as in SnapshotClick. OKToClose is likewise
        ' lowered here and raised again in Finally.
        Static blnEntered As Boolean = False
        Dim blnOwnedEntry As Boolean = False
        Dim mc As New MouseCursor

        Try

            Me.OKToClose = False

            If blnEntered = True Then Exit Sub
            blnOwnedEntry = True
            blnEntered = True

            If mobjPanorama Is Nothing Then
                MessageBox.Show("MIRAVEL panoramo is not installed properly.", "Unable to Open Data", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            ' The settings dialog is shown only when the panorama object's inspection file exists
            ' on disk, meaning an inspection has been opened.
            If File.Exists(mobjPanorama.PanoramoPath) = False Then
                MessageBox.Show("Open a panoramo inspection and try again.", "Open Inspection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            mobjPanorama.ShowSettings()

        Catch ex As Exception
            MessageBox.Show("Error showing panoramo settings." & ControlChars.NewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            mc.Dispose()
            If blnOwnedEntry = True Then blnEntered = False
            Me.OKToClose = True
        End Try

    End Sub

    ''' <summary>
    ''' Shows the unfolded view for Aries/Miravel video
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowUnfoldedView()
        Static blnEntered As Boolean = False
        Dim blnOwnedEntry As Boolean = False
        Dim mc As New MouseCursor

        Try

            ' This method does not touch OKToClose. Only the re-entry flag and the cursor object
            ' are restored in Finally.
            If blnEntered = True Then Exit Sub
            blnOwnedEntry = True
            blnEntered = True

            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then

                'Make sure we have an MIRAVEL object driver.  Otherwise, kick out because we cannot open up panoramo without it.
                If mobjPanorama Is Nothing OrElse File.Exists(mobjPanorama.PanoramoPath) = False Then
                    MessageBox.Show("No panaramo unfolded view is available.", "No Panaramo View", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

            ElseIf My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then

                'DigiSewer
                Dim strMPEGPath As String = ""

                'Check and see if we have a local path that is blank.
                If Path.GetDirectoryName(ctlHeaderInfo.MPEGPath).Length <= 0 Then
                    strMPEGPath = Path.Combine(Path.GetDirectoryName(Me.slblStagingPath.Text), ctlHeaderInfo.MPEGPath)
                Else
                    strMPEGPath = ctlHeaderInfo.MPEGPath
                End If

                If mobjDigiSewer Is Nothing Then
                    CreateDigiSewerObjects(False)
                End If

                ' DigiSewer shows no separate form here. When the video file exists, the viewer is
                ' closed, reinitialised from the application folder and loaded with the project.
                ' The method then returns in either case.
                If File.Exists(strMPEGPath) Then
                    mobjDigiSewer.Close()
                    mobjDigiSewer.InitializeStandard(Application.StartupPath)
                    mobjDigiSewer.LoadProject(strMPEGPath)
                End If
                Exit Sub
            End If


            'If we got here, then things are ok to show.
            Dim intUnfoldedView As IntPtr = System.IntPtr.Zero
            Dim blnRet As Boolean

            ' One unfolded form is created lazily and kept in the field. Later calls reuse it and
            ' bring it to the front.
            If mfrmUnfoldedView Is Nothing Then
                mfrmUnfoldedView = New UnfoldedView()
                blnRet = mfrmUnfoldedView.IsHandleCreated
            Else
                mfrmUnfoldedView.BringToFront()
            End If

            ' Reading Handle creates the native window if it does not exist yet, so a valid handle
            ' is available before it is passed to the viewers below.
            intUnfoldedView = mfrmUnfoldedView.Handle


            ' For MIRAVEL, both owner handles point at the form. The viewer itself is opened only
            ' after Show, further down.
            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then

                'Move the readable unfolded owner to the view.
                mobjPanorama.ReadableUnfoldedOwner = CInt(intUnfoldedView)

                'Set the readonly unfolded owner.
                mobjPanorama.ReadOnlyUnfoldedOwner = CInt(intUnfoldedView)

            ElseIf My.Settings.LicensedProduct = My.Settings.Products.Aries Then

                'Map the tick mark preferences.
                If mobjPanomorph Is Nothing = False Then

                    'Make sure we update the large window owner to reflect a native window.
                    mobjPanomorph.LargeUnfoldedDisplayHandle = mfrmUnfoldedView.picPanomorph.Handle

                    If Not mobjPanomorph.LargeUnfoldedView Is Nothing Then
                        mobjPanomorph.LargeUnfoldedView.ShowTickMarks = My.Settings.ShowTickMarks()
                    End If

                    'Tie the underline location to the updated location
                    If mnuToolsEnglishUnits.Checked = True Then
                        mfrmUnfoldedView.UpdateLocationLabel(mobjPanomorph.Location.ToString("0.0") & " feet")
                    Else
                        mfrmUnfoldedView.UpdateLocationLabel(mobjPanomorph.Location.ToString("0.0") & " meters")
                    End If

                    mfrmUnfoldedView.UpdatePointerLocationLabel("")

                    'Make sure we clear the underline location when not engaged.
                ElseIf Not mfrmUnfoldedView Is Nothing Then
                    mfrmUnfoldedView.UpdateLocationLabel("")
                    mfrmUnfoldedView.UpdatePointerLocationLabel("")
                End If

            End If


            'Show the unfolded view.
            With mfrmUnfoldedView
                ' HoldSave is raised while the saved location, size and window state are applied,
                ' and lowered just before Show.
                .HoldSave = True
                .Location = My.Settings.LastUnfoldedLocation

                ' A saved size counts only when both width and height are positive. Otherwise the
                ' form is centred at 600 by 400: on a 1920 by 1040 working area, that is
                ' (1920-600)/2 = 660 and (1040-400)/2 = 320.
                If My.Settings.LastUnfoldedSize.Width > 0 And My.Settings.LastUnfoldedSize.Height > 0 Then
                    .Size = My.Settings.LastUnfoldedSize
                Else
                    .Location = New Point(CInt((Screen.PrimaryScreen.WorkingArea.Width - 600) / 2), CInt((Screen.PrimaryScreen.WorkingArea.Height - 400) / 2))
                    .Size = New Drawing.Size(600, 400)
                End If

                .WindowState = My.Settings.LastUnfoldedWindowState
                .HoldSave = False
                .Show()
            End With

            ' For MIRAVEL, the unfolded view is opened only after the form is visible and the owner
            ' handles are assigned.
            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then
                ' A False result only produces a message. The form stays shown.
                If mobjPanorama.ShowUnfolded() = False Then
                    MessageBox.Show("Error opening unfolded view.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error opening unfolded view." & ControlChars.NewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            mc.Dispose()
            If blnOwnedEntry = True Then blnEntered = False
        End Try

    End Sub


#End Region


#End Region


End Class
End Namespace
