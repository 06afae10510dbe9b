' Menu and context-menu handlers for the main form: they toggle and persist the unfolded view
' orientation, take DigiSewer and component snapshots, show the import, about and help windows,
' run GPS and incident configuration, set up the .ptd file association, store per-customer header
' sort orders and produce a license transfer code. Both snapshot handlers follow the same path:
' clear the status label, check the sender and the product's viewer object, build a file name from
' the current video filter plus a view label, call SnapshotClick, then RegulateUI. Toggled options
' are written to My.Settings and saved at once. For Aries with a Panomorph object present, the
' import and about dialogs set InterruptIdle to True before showing and back to False in Finally.
Imports PT.PTPanoView.PTPanoView
Imports PT.LorriLia.Utility
Imports PT.LorriLia
Imports MiviTix.BelsaLio
Imports PT.PTIncidentOCX

Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

#Region " Controls "

#End Region

#Region " Member Variables "

#End Region

#Region " Class Properties "

#End Region

#Region " Menu Events "

    ''' <summary>
    ''' Flips between the two unfolded orientations. PictureTopDown becomes PictureDownTop, and any
    ''' other value, PictureDownTop included, becomes PictureTopDown. The click is ignored when no
    ''' unfolded view exists.
    ''' </summary>
    Private Sub mnuLocalUnfoldedFlip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLocalUnfoldedFlip.Click
        Try
            If mobjPanomorph.UnfoldedView Is Nothing = False Then
                Select Case mobjPanomorph.UnfoldedView.ViewOrientation
                    Case PT.Media.UnfoldedView.Orientation.PictureTopDown
                        mobjPanomorph.UnfoldedView.ViewOrientation = PT.Media.UnfoldedView.Orientation.PictureDownTop
                    Case Else
                        mobjPanomorph.UnfoldedView.ViewOrientation = PT.Media.UnfoldedView.Orientation.PictureTopDown
                End Select

                ' The new orientation is saved right away, so the next session starts with it.
                My.Settings.LocalUnfoldedOrientation = mobjPanomorph.UnfoldedView.ViewOrientation
                My.Settings.Save()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnuLargeUnfolded_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLargeUnfolded.Click
        ShowUnfoldedView()
    End Sub

    ''' <summary>
    ''' Shared handler for all six DigiSewer snapshot menu items. The clicked item decides which
    ''' video stream is captured and which label goes into the file name.
    ''' </summary>
    Private Sub DigiSewerSnapshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDigiSewerSnapshotFrontView.Click, mnuDigiSewerSnapshot3DView.Click, mnuDigiSewerSnapshotPhoto2.Click, mnuDigiSewerSnapshotPhoto1.Click, mnuDigiSewerSnapshotSideScan.Click, mnuDigiSewerSnapshotPanoView.Click
        Dim strMessage = ""
        Dim strFileName = ""
        ' The default stream only matters if no Case below matches, and in that case the Case Else
        ' exits anyway.
        Dim enuVideoType As MiviTix.BelsaLio.Params = Params.pnLeftVideoJPG
        Try
            slblSnapshotIndicator.Text = ""
            slblSnapshotIndicator.Image = Nothing

            ' Only a ToolStripMenuItem sender is accepted, and the menu is ignored while the
            ' toolbar snapshot button is disabled, so both entry points stay in step.
            If sender Is Nothing Then Exit Sub
            If sender.GetType.Equals(GetType(ToolStripMenuItem)) = False Then Exit Sub
            If tsbDigiSewerSnapshot.Enabled = False Then Exit Sub


            ' The error is shown both in the status strip and in a message box. Nothing is
            ' captured without a DigiSewer object.
            If mobjDigiSewer Is Nothing Then
                slblSnapshotIndicator.Image = My.Resources.error16
                slblSnapshotIndicator.Text = "DigiSewer Scanner Explorer is not started."
                MessageBox.Show("DigiSewer Scanner Explorer is not started.", "Unable to Take Snapshot", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Select Case True runs the first branch whose sender comparison holds. Each menu item
            ' maps to one Params stream and one label.
            Select Case True
                Case sender.Equals(mnuDigiSewerSnapshot3DView)
                    enuVideoType = Params.pnStereoVideoJPG
                    strFileName = "DigiSewer 3D View"
                Case sender.Equals(mnuDigiSewerSnapshotFrontView)
                    enuVideoType = Params.pnFrontViewVideoJPG
                    strFileName = "DigiSewer Front View"
                Case sender.Equals(mnuDigiSewerSnapshotPanoView)
                    enuVideoType = Params.pnPanoramaVideoJPG
                    strFileName = "DigiSewer Pano View"
                Case sender.Equals(mnuDigiSewerSnapshotPhoto1)
                    enuVideoType = Params.pnLeftVideoJPG
                    strFileName = "DigiSewer Photo 1"
                Case sender.Equals(mnuDigiSewerSnapshotPhoto2)
                    enuVideoType = Params.pnRightVideoJPG
                    strFileName = "DigiSewer Photo 2"
                Case sender.Equals(mnuDigiSewerSnapshotSideScan)
                    enuVideoType = Params.pnSideScanVideoJPG
                    strFileName = "DigiSewer Side Scan"
                Case Else
                    Exit Sub
            End Select

            ' get the video file name.
            If mbolMACP = True Then
                ' In MACP mode the filter is looked up as a Manhole inspection keyed by the
                ' manhole ID. Otherwise it uses the header's own inspection type and run ID.
                strMessage = GetVideoFilter(MacpHeader.DBPath, PTHeaderOCX.enuInspectionType.Manhole, MacpHeader.MHID)
            Else
                strMessage = GetVideoFilter(ctlHeaderInfo.DBPath, ctlHeaderInfo.InspectionType, ctlHeaderInfo.Runs.RunID)
            End If

            ' With no video filter the label alone is the name, for example "DigiSewer Pano
            ' View.jpg". With a filter of "C:\Video\Run12.mpg" the result is "Run12 - DigiSewer
            ' Pano View.jpg", because the folder and extension are dropped.
            If String.IsNullOrEmpty(strMessage) Then
                strMessage = strFileName & ".jpg"
            Else
                strMessage = System.IO.Path.GetFileNameWithoutExtension(strMessage) & " - " & strFileName & ".jpg"
            End If

            ' Do the snapshot code.
            SnapshotClick(strMessage, True, enuVideoType)

            ' Update the UI.
            RegulateUI()
            Exit Sub
        Catch ex As Exception
            ' Any failure in the checks, the naming or the capture ends here, with the error shown
            ' in the status strip and a message box that includes the full exception text.
            slblSnapshotIndicator.Image = My.Resources.error16
            slblSnapshotIndicator.Text = "Error in creating DigiSewer snapshot"
            MessageBox.Show("Error in creating DigiSewer snapshot:" & Chr(13) & Chr(10) & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for the eight manhole component snapshot items. The label for the file name
    ''' comes from the clicked item's Tag, so an item with an empty Tag is ignored.
    ''' </summary>
    Private Sub ComponentSnapshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSnapshotWallExterior.Click, mnuSnapshotWallInterior.Click, mnuSnapshotChannel.Click, mnuSnapshotBench.Click, mnuSnapshotChimneyExterior.Click, mnuSnapshotChimneyInterior.Click, mnuSnapshotConeInterior.Click, mnuSnapshotConeExterior.Click
        Dim strMessage As String = ""
        Dim strFileName As String = ""

        Try
            slblSnapshotIndicator.Text = ""
            slblSnapshotIndicator.Image = Nothing

            If sender Is Nothing Then Exit Sub
            If tsbComponentSnapshot.Enabled = False Then Exit Sub
            If sender.GetType.Equals(GetType(ToolStripMenuItem)) = False Then Exit Sub
            If String.IsNullOrEmpty(CType(sender, ToolStripMenuItem).Tag) = True Then Exit Sub

            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                ' Under MIRAVEL the licence check comes before the install check, so a missing
                ' Bi-Directional licence is reported even when mobjPanorama is also Nothing.
                If Me.mbolBiDirectionalMode = False Then
                    slblSnapshotIndicator.Image = My.Resources.error16
                    slblSnapshotIndicator.Text = "The Bi-Directional license of PTPanoramo is required"
                    MessageBox.Show("The Bi-Directional license of PTPanoramo is required to take snapshots.", "License Required", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                ElseIf mobjPanorama Is Nothing Then
                    slblSnapshotIndicator.Image = My.Resources.error16
                    slblSnapshotIndicator.Text = "MIRAVEL panoramo is not installed properly."
                    MessageBox.Show("MIRAVEL panoramo is not installed properly.", "Unable to Take Snapshot", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                If mobjPanomorph Is Nothing Then
                    slblSnapshotIndicator.Image = My.Resources.error16
                    slblSnapshotIndicator.Text = "Panomorph is not installed properly."
                    MessageBox.Show("Panomorph is not installed properly.", "Unable to Take Snapshot", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                If mobjDigiSewer Is Nothing Then
                    slblSnapshotIndicator.Image = My.Resources.error16
                    slblSnapshotIndicator.Text = "DigiSewer is not installed properly."
                    MessageBox.Show("DigiSewer is not installed properly.", "Unable to Take Snapshot", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            ' The Tag text becomes the view label. For example, Tag "Bench" with filter
            ' "Run12.mpg" gives "Run12 - Bench.bmp".
            strFileName = CType(sender, ToolStripMenuItem).Tag.ToString

            ' get the video file name.
            If mbolMACP = True Then
                strMessage = GetVideoFilter(MacpHeader.DBPath, PTHeaderOCX.enuInspectionType.Manhole, MacpHeader.MHID)
            Else
                strMessage = GetVideoFilter(ctlHeaderInfo.DBPath, ctlHeaderInfo.InspectionType, ctlHeaderInfo.Runs.RunID)
            End If

            ' The naming follows the DigiSewer handler, except the extension is .bmp.
            If String.IsNullOrEmpty(strMessage) Then
                strMessage = strFileName & ".bmp"
            Else
                strMessage = System.IO.Path.GetFileNameWithoutExtension(strMessage) & " - " & strFileName & ".bmp"
            End If

            ' Every component item passes pnLeftVideoJPG. Only the file name differs between them.
            SnapshotClick(strMessage, True, Params.pnLeftVideoJPG)

            RegulateUI()

            Exit Sub
        Catch ex As Exception
            slblSnapshotIndicator.Image = My.Resources.error16
            slblSnapshotIndicator.Text = "Error in creating component snapshot"
            MessageBox.Show("Error in creating component snapshot:" & Chr(13) & Chr(10) & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click
        Try
            ' Delegates to the toolbar Save handler with the same sender and arguments, so menu
            ' and toolbar save take the same path. Exceptions are ignored here.
            tsbSave_Click(sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuDebugLoadDemoHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDebugLoadDemoHeader.Click
        Try
            ' Fills both the standard header and the MACP header with demo data.
            ctlHeaderInfo.DemoFill()
            MacpHeader.DemoFill(False)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuHelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpContents.Click
        Try
            ' Opens the table of contents of the help file set on HelpProvider1.
            Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.TableOfContents)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuFileImportHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileImportHeader.Click
        Dim objImport As Import = Nothing
        Try
            ' Without a header database connection there is nothing to import into, so no dialog
            ' is shown.
            If ctlHeaderInfo.ConnData Is Nothing Then Exit Sub

            objImport = New Import
            ' Only under Aries with a Panomorph object is idle processing interrupted while the
            ' modal import dialog is open. The Finally block sets it back on every exit path.
            If My.Settings.LicensedProduct = My.MySettings.Products.Aries AndAlso Me.mobjPanomorph Is Nothing = False Then
                mobjPanomorph.InterruptIdle = True
            End If
            objImport.TargetHeader = Me.ctlHeaderInfo
            ' The MACP header is given as a second target only in MACP mode.
            If mbolMACP = True Then
                objImport.MACPTargetHeader = MacpHeader
            End If
            objImport.ShowDialog(Me)
        Catch ex As Exception
            MessageBox.Show("Error showing the import window." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The dialog is disposed in Finally, so it is released even if ShowDialog throws.
            If objImport Is Nothing = False Then
                objImport.Dispose()
            End If
            objImport = Nothing

            If My.Settings.LicensedProduct = My.MySettings.Products.Aries AndAlso Me.mobjPanomorph Is Nothing = False Then
                mobjPanomorph.InterruptIdle = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the about dialog with a partner set chosen by licensed product. For a product outside
    ''' the three named ones, Partners is never called.
    ''' </summary>
    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim objAbout As New DraneDex
        Try
            objAbout.AboutMode = True
            If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
                objAbout.Partners(False, True, True, False, "Partners")
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                objAbout.Partners(False, True, False, True, "Partners")
                ' Under Aries the Panomorph idle loop is paused while the dialog is modal. The
                ' Finally block re-checks the same condition to resume it.
                If Me.mobjPanomorph Is Nothing = False Then
                    mobjPanomorph.InterruptIdle = True
                End If
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                objAbout.Partners(False, True, False, False, "Partners")
            End If
            objAbout.ShowDialog(Me)
        Catch ex As Exception

        Finally
            If objAbout Is Nothing = False Then
                objAbout.Dispose()
            End If
            objAbout = Nothing

            If My.Settings.LicensedProduct = My.MySettings.Products.Aries AndAlso Me.mobjPanomorph Is Nothing = False Then
                mobjPanomorph.InterruptIdle = False
            End If

        End Try
    End Sub

    ''' <summary>
    ''' The Static flag keeps its value between calls, so a second click that arrives while
    ''' ConfigureGPS is still running does nothing. bolDoExec makes sure only the call that set the
    ''' flag clears it, even when ConfigureGPS throws.
    ''' </summary>
    Private Sub mnuToolsConfigureGPS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsConfigureGPS.Click
        Static bolInConfigureGPS As Boolean = False
        Dim bolDoExec As Boolean

        bolDoExec = False
        Try
            If bolInConfigureGPS = False Then
                bolDoExec = True
                bolInConfigureGPS = True
                ctlDetail.ConfigureGPS()
            End If
        Catch ex As Exception
            MessageBox.Show("Error configuring GPS information." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If bolDoExec = True Then
                bolInConfigureGPS = False
            End If
        End Try
    End Sub

    Private Sub mnuToolsAssociatePTD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsAssociatePTD.Click
        Dim objFileType As FileTypeAssociation

        Try
            ' Sets up a shell association for the .ptd extension under the document type
            ' "PTPanoramo.pt", with an empty default icon.
            objFileType = New FileTypeAssociation(".ptd")
            objFileType.DocumentType = "PTPanoramo.pt"
            objFileType.DefaultIcon = ""
            ' The command quotes both the exe path and %1, so paths with spaces survive. For
            ' example: "C:\App\RalnoVo.exe" "%1".
            objFileType.ShellOpenCommand = Chr(34) & Application.ExecutablePath & Chr(34) & " " & Chr(34) & "%1" & Chr(34)
            ' The menu check mark shows whether the stored command holds this executable's path,
            ' compared without regard to case. An access failure skips this line, so the check
            ' mark stays as it was.
            mnuToolsAssociatePTD.Checked = objFileType.ShellOpenCommand.ToUpper.Contains(Application.ExecutablePath.ToUpper)
            objFileType = Nothing
        Catch UnauthorizedException As UnauthorizedAccessException
            ' Lack of permission gets its own message. Every other error shows the full exception
            ' text.
            MessageBox.Show("The current user does not have access to set the associated program for .PTD files." & Chr(13) & Chr(10) & "Please try again later.", "Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("Error associating PTDs." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuToolsOverrideIPFTypeCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsOverrideIPFTypeCheck.Click
        Try
            ' The check mark is flipped first, and the saved setting is then copied from it, so
            ' the two cannot drift apart.
            mnuToolsOverrideIPFTypeCheck.Checked = Not (mnuToolsOverrideIPFTypeCheck.Checked)
            My.Settings.OverrideIPFTypeCheck = mnuToolsOverrideIPFTypeCheck.Checked
            My.Settings.Save()
        Catch ex As Exception
            MessageBox.Show("Error overriding IPF type check." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user reorder the fields of the visible header control and stores that order per
    ''' customer in My.Settings. The customer is identified by the database file name.
    ''' </summary>
    Private Sub mnuPopupHeaderChangeHeaderOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupHeaderChangeHeaderOrder.Click
        Dim objCursor As New MouseCursor
        Dim bolInList As Boolean = False
        Dim objCustomerItem As My.CustomerInfo = Nothing
        Dim objHeaderCtl As AxPTHeaderOCX.AxPTHeader = Nothing

        Try
            ' The Header tab takes precedence over the Inlet/Outlet tab. If neither is visible,
            ' nothing happens.
            If Me.tpgHeader.Visible = True Then
                objHeaderCtl = ctlHeaderInfo
            ElseIf Me.tpgInletOutlet.Visible = True Then
                objHeaderCtl = ctlInletOutletHeader
            Else
                Exit Sub
            End If

            If objHeaderCtl.DBPath Is Nothing OrElse objHeaderCtl.DBPath.Length <= 0 Then
                ' nothing to do.
                Exit Sub
            End If


            ' Settings change only when ChangeSortOrder returns True. Otherwise the handler ends
            ' without saving.
            If objHeaderCtl.ChangeSortOrder() = True Then
                ' make sure list exists.
                If My.Settings.CustomersInfo Is Nothing = True Then
                    My.Settings.CustomersInfo = New System.Collections.Generic.List(Of My.CustomerInfo)
                End If

                ' find if this file is already in the list

                For Each objCustomerItem In My.Settings.CustomersInfo
                    ' The match ignores case and drops folder and extension. For example,
                    ' "C:\Data\City.mdb" matches a stored name of "city".
                    If objCustomerItem.Name.ToUpper = System.IO.Path.GetFileNameWithoutExtension(objHeaderCtl.DBPath).ToUpper Then
                        bolInList = True
                        Exit For
                    End If
                Next

                ' if we didnt find this item in our list - create a new one.
                If bolInList = False Then
                    ' A new entry takes the file name with its original case, but it is only added
                    ' to the list after its order has been set.
                    objCustomerItem = New My.CustomerInfo
                    objCustomerItem.Name = System.IO.Path.GetFileNameWithoutExtension(objHeaderCtl.DBPath)
                End If

                ' set the sort order.
                Select Case objHeaderCtl.InspectionType
                    Case PTHeaderOCX.enuInspectionType.Mainline
                        ' SortOrder is split on ";". For example, "A;B;C" becomes three entries,
                        ' and an empty SortOrder gives a list holding one empty string. Only the
                        ' list for the current inspection type is replaced, and an inspection type
                        ' outside these three sets none.
                        objCustomerItem.MainlineHeaderOrder = New System.Collections.Generic.List(Of String)(objHeaderCtl.SortOrder.Split(";"))
                    Case PTHeaderOCX.enuInspectionType.Manhole
                        objCustomerItem.ManholeHeaderOrder = New System.Collections.Generic.List(Of String)(objHeaderCtl.SortOrder.Split(";"))
                    Case PTHeaderOCX.enuInspectionType.InletOutlet
                        objCustomerItem.InletOutletHeaderOrder = New System.Collections.Generic.List(Of String)(objHeaderCtl.SortOrder.Split(";"))
                End Select

                ' If we didnt find this item in our list - add it.
                If bolInList = False Then
                    My.Settings.CustomersInfo.Add(objCustomerItem)
                End If

                My.Settings.Save()
            End If
        Catch ex As Exception
            MessageBox.Show("Error changing header sort order." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The MouseCursor created at the start is disposed on every path.
            objCursor.Dispose()

            objHeaderCtl = Nothing
            objCustomerItem = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the header context menu unless the visible tab has usable data. The Header tab needs
    ''' its database file to exist on disk, and the Inlet/Outlet tab needs a connection object. Any
    ''' other tab never shows the menu.
    ''' </summary>
    Private Sub mnuPopupHeader_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuPopupHeader.Opening
        Try
            If Me.tpgHeader.Visible = True Then
                If System.IO.File.Exists(ctlHeaderInfo.DBPath) = False Then
                    ' Dont Show the popup.
                    e.Cancel = True
                    Exit Sub
                End If
            ElseIf Me.tpgInletOutlet.Visible = True Then
                If ctlInletOutletHeader.ConnData Is Nothing = True Then
                    ' Dont Show the popup.
                    e.Cancel = True
                    Exit Sub
                End If
            Else
                e.Cancel = True
                Exit Sub
            End If
        Catch ex As Exception
            ' Do nothing.
        End Try
    End Sub

    ''' <summary>
    ''' The incident context menu opens only when the detail control has an ADODB connection in the
    ''' open state. A null connection, or one in any other state, cancels it.
    ''' </summary>
    Private Sub mnuPopupIncident_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuPopupIncident.Opening
        Try
            If ctlDetail.Connection Is Nothing Then
                e.Cancel = True
                Exit Sub
            End If

            If ADODB.ObjectStateEnum.adStateOpen <> ctlDetail.Connection.State Then
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuPopupIncidentConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupIncidentConfiguration.Click
        Try
            ' Exceptions from the admin screen are shown with their full text.
            ctlDetail.Admin()
        Catch ex As Exception
            MessageBox.Show("Error configuring incident information." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click
        FileOpen()
    End Sub

    Private Sub mnuToolsLocatedMIRAVELScanner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsLocatedMIRAVELScanner.Click
        LocateMIRAVELScanner()
    End Sub

    Private Sub mnuFileLaunchMIRAVELScanner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileLaunchMIRAVELScanner.Click
        LaunchScanner()
    End Sub

    ''' <summary>
    ''' Asks for a shelf number, then generates a transfer code for the licensed product and shows
    ''' it to the user. Cancelling the shelf dialog ends the handler with nothing generated.
    ''' </summary>
    Private Sub mnuToolsTransferProductLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsTransferProductLicense.Click
        Dim objShelf As Shelf = Nothing
        Dim strProductCode As String
        Dim strSerial As String
        Try
            objShelf = New Shelf
            If objShelf.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

            ' "I" is the fallback, used for MIRAVEL and for any product other than Aries or
            ' DigiSewer.
            strProductCode = "I"
            If My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
                strProductCode = "M"
            ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
                strProductCode = "D"
            End If
            strSerial = ""
            ' The licensing version decides which transfer routine is used. Both take the same
            ' product code, shelf number and fixed third argument.
            If GenFuncs.Version6OrLaterLicensing() = True Then
                strSerial = ElraVik.CodeValidate.TransferLicensev6(strProductCode, objShelf.ShelfNumber, "XXXX-XXXX")
            Else
                strSerial = ElraVik.CodeValidate.TransferLicense(strProductCode, objShelf.ShelfNumber, "XXXX-XXXX")
            End If
            ' An empty result is treated as a failed transfer, and the form stays open.
            If strSerial.Length <= 0 Then
                MessageBox.Show("Generating transfer code failed.", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            MessageBox.Show("Give the following number to Contoso Software:" & vbNewLine & vbNewLine & strSerial, "Shelf Code", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' The main form is closed only after the user has dismissed the message box that shows
            ' the code.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Error in transferring license." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Shelf dialog is disposed on every path, including the early exit when the user
            ' cancels.
            If (objShelf Is Nothing) = False Then
                objShelf.Dispose()
            End If
            objShelf = Nothing
        End Try

    End Sub

#End Region

End Class
End Namespace
