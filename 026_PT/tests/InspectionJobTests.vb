' Drives the main window through its inspection jobs end to end. Most tests set the licensed
' product, build a named template library, open a shown main window and reach private members by
' reflection through Invoke and Member. Dialogs raised during a step are answered by the handler
' passed to WithDialogs. NewInspection is the usual entry point: it answers Yes and returns the
' staging database path shown in the status bar, and later steps query that file directly through
' Scalar. Each test drops its library in a Finally block, so a failed assertion still removes it.
Imports PT.LorriLia

''' <summary>Prisma's inspection jobs behind the licence gate.</summary>
<Collection("Prisma")>
Public Class InspectionJobTests

    ''' <summary>
    ''' Turns a type name such as Mainline into a value of the window's non-public nested
    ''' InspectionType enum. It is found by reflection because the test cannot name that type. A
    ''' name that is not a member of the enum makes Enum.Parse throw.
    ''' </summary>
    Private Shared Function Kind(w As RalnoVo, name As String) As Object
        Return [Enum].Parse(GetType(RalnoVo).GetNestedType("InspectionType", BindingFlags.NonPublic), name)
    End Function

    ''' <summary>
    ''' Clicks the button whose caption equals text once mnemonic ampersands are stripped, so a
    ''' caption "&amp;Yes" matches "Yes". A dialog with no such button is closed instead, so it is
    ''' still dismissed.
    ''' </summary>
    Private Shared Sub Answer(f As Form, text As String)
        Dim b = f.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = text)
        If b Is Nothing Then f.Close() Else b.PerformClick()
    End Sub

    ''' <summary>
    ''' Starts an inspection of the given type from the template file and answers Yes to each dialog
    ''' raised on the way. The tests treat the returned staging-path label as the path of the new
    ''' staging database.
    ''' </summary>
    Private Shared Function NewInspection(w As RalnoVo, file As String, type As String) As String
        WithDialogs(Sub(f) Answer(f, "Yes"), Sub() Invoke(w, "StartNewInspection", file, Kind(w, type), ""))
        Return w.slblStagingPath.Text
    End Function

    ''' <summary>
    ''' Opens its own Jet connection on every call, so it sees only what the window has already
    ''' written to the file. It returns the first column of the first row. Callers also use it to
    ''' run an UPDATE and ignore the result.
    ''' </summary>
    Private Shared Function Scalar(db As String, sql As String) As Object
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            conn.Open()
            Using cmd As New OleDb.OleDbCommand(sql, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' AutoSave is on. A second NewInspection on the same template gives a new staging database
    ''' with a blank header. F2 must then copy the saved header of the previous run into it.
    ''' </summary>
    <Fact>
    Public Sub new_mainline_is_saved_and_F2_fills_the_next_header_from_it()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Global.My.MySettings.Default.AutoSave = True
        Dim file = NewLibrary("PrismaMain")
        Try
            Using w = MainWindow(show:=True)
                Dim db = NewInspection(w, file, "Mainline")
                Assert.True(IO.File.Exists(db))
                Assert.Equal("PrismaMain.ptd", Path.GetFileName(db))
                ' A RunID above zero shows that a Runs row was created for the new inspection.
                Assert.True(w.ctlHeaderInfo.Runs.RunID > 0)
                Assert.True(w.tsbSave.Enabled)
                Assert.True(Member(Of Boolean)(w, "mbolAbandonableInspection"))
                Assert.Equal("PrismaMain", Global.My.MySettings.Default.LastInspection.Name)
                w.ctlHeaderInfo.Runs.Fields("Street").Data = "Elm Street"
                ' The field is set through the header's Runs fields. After SaveData it is read
                ' back through a separate connection, which proves it reached the file and is not
                ' only held by the control.
                Assert.True(CBool(Invoke(w, "SaveData")))
                Assert.Equal("Elm Street", CStr(Scalar(db, "SELECT Street FROM Runs")))
                Assert.False(Member(Of Boolean)(w, "mbolMainNeedSave"))

                ' The database paths must differ even though both inspections use the same
                ' template file.
                Dim db2 = NewInspection(w, file, "Mainline")
                Assert.NotEqual(db, db2)
                Assert.True(String.IsNullOrEmpty(Convert.ToString(w.ctlHeaderInfo.Runs.Fields("Street").Data)))
                ' The key handler is called directly with F2 rather than through a real key press,
                ' so focus plays no part.
                Invoke(w, "PTPanoramo_KeyDown", w, New KeyEventArgs(Keys.F2))
                Assert.Equal("Elm Street", Convert.ToString(w.ctlHeaderInfo.Runs.Fields("Street").Data))
            End Using
        Finally
            DropLibrary("PrismaMain")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the panorama location to 12.5 and tags an observation there. The detail control must
    ''' take that location. Once saved with code CL, the Details row's Footage must match it to
    ''' three decimal places.
    ''' </summary>
    <Fact>
    Public Sub a_tagged_observation_is_saved_at_the_video_location_and_listed()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim file = NewLibrary("PrismaTag")
        Try
            Using w = MainWindow(show:=True)
                Dim db = NewInspection(w, file, "Mainline")
                Dim pano = Member(Of Object)(w, "mobjPanorama")
                pano.Location = 12.5F
                ' The location is read back rather than using the literal 12.5, so the comparisons
                ' use whatever value the panorama object holds after the set.
                Dim location As Single = CSng(pano.Location)
                Invoke(w, "TagObservation")
                Assert.Equal(location, w.ctlDetail.iLocation)
                w.ctlDetail.iCode = "CL"
                w.ctlDetail.Save()
                ' Pending window messages are pumped before the list's row count is read.
                Application.DoEvents()
                Assert.Equal(1, w.lvwDetails.DataSource.Rows.Count)
                Assert.Equal(location, CDbl(Scalar(db, "SELECT Footage FROM Details")), 3)
                ' The list draws its header (light on black) and its row (dark on white).
                Dim dgv = w.lvwDetails.dgvDetails
                Using bmp As New Drawing.Bitmap(dgv.Width, dgv.Height)
                    dgv.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
                    Dim header = dgv.ColumnHeadersHeight, row = dgv.Rows(0).Height
                    ' Some column must hold a pixel with red above 200 inside the header band,
                    ' rows 0 to header - 1. The next line needs a pixel below 60 in the first row
                    ' band. Enumerable.Range(header, row) covers y = header to header + row - 1;
                    ' with a 23-pixel header and 22-pixel row that is 23 to 44.
                    Assert.Contains(Enumerable.Range(0, bmp.Width), Function(x) Enumerable.Range(0, header).Any(Function(y) bmp.GetPixel(x, y).R > 200))
                    Assert.Contains(Enumerable.Range(0, bmp.Width), Function(x) Enumerable.Range(header, row).Any(Function(y) bmp.GetPixel(x, y).R < 60))
                End Using
            End Using
        Finally
            DropLibrary("PrismaTag")
        End Try
    End Sub

    <Fact>
    Public Sub the_list_shows_value_1_in_inches_and_deletes_the_chosen_observation()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim file = NewLibrary("PrismaList")
        Try
            Using w = MainWindow(show:=True)
                Dim db = NewInspection(w, file, "Mainline")
                For i = 1 To 3
                    Invoke(w, "TagObservation")
                    w.ctlDetail.iCode = "CL"
                    w.ctlDetail.Save()
                Next
                Scalar(db, "UPDATE Details SET Footage = DetailID * 5, Dimension1 = 6")
                ' The grid is reloaded so it shows the values written behind the window's back.
                Invoke(w, "SetIncidentList")
                Dim dgv = w.lvwDetails.dgvDetails
                ' The stored 6 must be formatted with its inch unit, giving "6 in".
                Assert.Equal("6 in", dgv.Rows(0).Cells("Dimension1").FormattedValue)
                ' Delete Item on the first observation (5 ft) deletes that one.
                dgv.Rows(0).Selected = True
                dgv.ContextMenuStrip.Items("mnuPopupDelete").PerformClick()
                ' With the 5 ft row deleted, the smallest footage left is 10, and the grid is down
                ' to two rows.
                Assert.Equal(10.0, CDbl(Scalar(db, "SELECT MIN(Footage) FROM Details")))
                Assert.Equal(2, dgv.Rows.Count)
            End Using
        Finally
            DropLibrary("PrismaList")
        End Try
    End Sub

    ''' <summary>
    ''' A Manhole inspection switches the window into MACP mode, with the MACP header bound to the
    ''' same run ID. An outgoing record at clock position 3 must be listed and drawn as one line on
    ''' the clock. Deleting it must empty both the MHRuns table and the list, and a new one at 6
    ''' must then be stored.
    ''' </summary>
    <Fact>
    Public Sub new_manhole_is_MACP_and_its_inlets_are_drawn_on_the_clock()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim file = NewLibrary("PrismaManhole")
        Try
            Using w = MainWindow(show:=True)
                Dim db = NewInspection(w, file, "Manhole")
                Assert.True(Member(Of Boolean)(w, "mbolMACP"))
                Assert.True(w.MacpHeader.Visible)
                Assert.Equal(w.ctlHeaderInfo.Runs.RunID, w.MacpHeader.MHID)
                w.ctlInletOutletHeader.Runs.Fields("Clock_Position").Data = "3"
                w.ctlInletOutletHeader.Runs.Fields("Outgoing").Data = "True"
                w.tsbSaveInletOutlet.PerformClick()
                Assert.Equal(1, w.lvwInletOutlets.ListCount)
                Assert.Equal(1, w.ctlInletOutletPosition.DataLineCount())
                w.lvwInletOutlets.SelectedIndex = 0
                ' Any dialog raised by the delete is closed without pressing a button. The next
                ' two assertions show the delete still reached the file and the list.
                WithDialogs(Sub(f) f.Close(), Sub() w.tsbDeleteInletOutlet.PerformClick())
                Assert.Equal(0, CInt(Scalar(db, "SELECT COUNT(*) FROM MHRuns")))
                Assert.Equal(0, w.lvwInletOutlets.ListCount)
                w.tsbAddInletOutlet.PerformClick()
                w.ctlInletOutletHeader.Runs.Fields("Clock_Position").Data = "6"
                w.tsbSaveInletOutlet.PerformClick()
                ' Clock_Position is read back as a number, so the text "6" entered in the field is
                ' stored as 6.
                Assert.Equal(6, CInt(Scalar(db, "SELECT Clock_Position FROM MHRuns")))
                Assert.Equal(1, w.lvwInletOutlets.ListCount)
            End Using
        Finally
            DropLibrary("PrismaManhole")
        End Try
    End Sub

    <Fact>
    Public Sub a_mainline_after_a_manhole_shows_no_inlets_on_the_clock()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim file = NewLibrary("PrismaClock")
        Try
            Using w = MainWindow(show:=True)
                NewInspection(w, file, "Manhole")
                w.ctlInletOutletHeader.Runs.Fields("Clock_Position").Data = "3"
                w.tsbSaveInletOutlet.PerformClick()
                Assert.Equal(1, w.ctlInletOutletPosition.DataLineCount())
                ' The prompt titled Save Data is answered No, so the manhole's pending changes are
                ' not kept. Every other prompt gets Yes.
                WithDialogs(Sub(f) Answer(f, If(f.Text = "Save Data", "No", "Yes")), Sub() Invoke(w, "StartNewInspection", file, Kind(w, "Mainline"), ""))
                Assert.Equal(0, w.ctlInletOutletPosition.DataLineCount())
            End Using
        Finally
            DropLibrary("PrismaClock")
        End Try
    End Sub

    <Fact>
    Public Sub open_from_the_command_line_and_abandon_a_new_inspection()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Global.My.MySettings.Default.AutoSave = True
        Dim file = NewLibrary("PrismaOpen")
        Try
            Using w = MainWindow(show:=True)
                Dim db = NewInspection(w, file, "Mainline")
                Dim id = w.ctlHeaderInfo.Runs.RunID
                NewInspection(w, file, "Mainline")
                ' Arguments are the staging file, /I joined directly to the run ID (run 7 gives
                ' "/I7") and /T2. The window must then show the first database and run.
                w.ProcessCommandLine(New ObjectModel.ReadOnlyCollection(Of String)({db, "/I" & id, "/T2"}))
                Assert.Equal(db, w.slblStagingPath.Text)
                Assert.Equal(id, w.ctlHeaderInfo.Runs.RunID)
                ' An inspection opened from a file, rather than newly started, must not offer
                ' Abandon.
                Assert.False(w.tsbAbandon.Visible)
                NewInspection(w, file, "Mainline")
                Dim db3 = w.slblStagingPath.Text
                ' Yes to the abandon prompts must delete the whole staging folder and leave the
                ' header with no connection.
                WithDialogs(Sub(f) Answer(f, "Yes"), Sub() w.tsbAbandon.PerformClick())
                Assert.False(Directory.Exists(Path.GetDirectoryName(db3)))
                Assert.Null(w.ctlHeaderInfo.ConnData)
            End Using
        Finally
            DropLibrary("PrismaOpen")
        End Try
    End Sub

    <Fact>
    Public Sub close_asks_to_save_and_deletes_the_staging_data_on_No()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Global.My.MySettings.Default.AutoSave = False
        Dim file = NewLibrary("PrismaClose")
        Try
            ' Not wrapped in Using. The closing handler is called directly with a user-close
            ' reason and Cancel False, and the window is disposed by hand afterwards.
            Dim w = MainWindow(show:=True)
            Dim db = NewInspection(w, file, "Mainline")
            Dim asked As New List(Of String)
            WithDialogs(Sub(f)
                            asked.Add(f.Text)
                            Answer(f, If(f.Text = "Save Data", "No", "Yes"))
                        End Sub, Sub() Invoke(w, "PTPanoramo_FormClosing", w, New FormClosingEventArgs(CloseReason.UserClosing, False)))
            ' The titles are recorded in the order asked, so this also checks that Save Data comes
            ' before Delete Data.
            Assert.Equal({"Save Data", "Delete Data"}, asked)
            Assert.False(Directory.Exists(Path.GetDirectoryName(db)))
            w.Dispose()
        Finally
            DropLibrary("PrismaClose")
        End Try
    End Sub

    <Fact>
    Public Sub a_template_before_version_6_is_not_used_when_the_upgrade_is_declined()
        Dim file = NewLibrary("PrismaOld")
        Try
            VariableData.SetVariable(file, "PACPMajorVersion", "4")
            Using w = MainWindow()
                Dim result As Boolean = True
                WithDialogs(Sub(f) Answer(f, "No"), Sub() result = CBool(Invoke(w, "PTPACPUpgrade", file)))
                Assert.False(result)
            End Using
        Finally
            DropLibrary("PrismaOld")
        End Try
    End Sub

    <Fact>
    Public Sub F3_starts_a_new_inspection_from_the_last_template()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim file = NewLibrary("PrismaF3")
        Try
            Using w = MainWindow(show:=True)
                Dim db = NewInspection(w, file, "Mainline")
                w.ctlHeaderInfo.Runs.Fields("Street").Data = "Elm Street"
                Assert.True(CBool(Invoke(w, "SaveData")))
                WithDialogs(Sub(f) Answer(f, "Yes"), Sub() Invoke(w, "PTPanoramo_KeyDown", w, New KeyEventArgs(Keys.F3)))
                Assert.NotEqual(db, w.slblStagingPath.Text)
                Assert.Equal("PrismaF3.ptd", Path.GetFileName(w.slblStagingPath.Text))
            End Using
        Finally
            DropLibrary("PrismaF3")
        End Try
    End Sub

    <Fact>
    Public Sub right_click_on_the_header_and_incident_pages_opens_their_menus()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim file = NewLibrary("PrismaPopup")
        Try
            Using w = MainWindow(show:=True)
                NewInspection(w, file, "Mainline")
                Dim shown As New List(Of String)
                For Each page In {1, 2}
                    ' The tab handler is given the page index directly: 1 for the header and 2 for
                    ' incidents.
                    Invoke(w, "tabData_SelectedIndexChanged", page)
                    Dim menu = If(page = 1, w.tpgHeader, w.tpgIncident).ContextMenuStrip
                    WithDialogs(Sub(f)
                                    shown.Add(f.Text)
                                    f.Close()
                                End Sub, Sub()
                                             menu.Show(w, Drawing.Point.Empty)
                                             menu.Items(0).PerformClick()
                                         End Sub)
                Next
                Assert.Equal({"Header Sort Order", "Incident Configuration"}, shown)
            End Using
        Finally
            DropLibrary("PrismaPopup")
        End Try
    End Sub

    ''' <summary>Answers a file dialog with File (its name box and Open button); other dialogs are noted and closed.</summary>
    Private Shared Sub PickFile(f As Form, file As String, shown As List(Of String))
        ' The file dialog's controls are nested, so the whole control tree is flattened first.
        Dim all = Descendants(f).ToList()
        ' The exact-type check skips ComboBox subclasses. The DropDown style picks the editable
        ' name box rather than a drop-down list.
        Dim name = all.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
        Dim open = all.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open")
        ' A dialog lacking either control is treated as some other message: its title is recorded
        ' for the test's assertions and it is closed.
        If name Is Nothing OrElse open Is Nothing Then shown.Add(f.Text) : f.Close() : Exit Sub
        name.Text = file
        open.PerformClick()
    End Sub

    ''' <summary>
    ''' Yields every control below c depth first, each parent before its children, without c itself.
    ''' </summary>
    Private Shared Iterator Function Descendants(c As Control) As IEnumerable(Of Control)
        For Each child As Control In c.Controls
            Yield child
            For Each d In Descendants(child)
                Yield d
            Next
        Next
    End Function

    <Fact>
    Public Sub new_inspection_from_an_IPF_film_refuses_a_film_of_the_other_type()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Global.My.MySettings.Default.OverrideIPFTypeCheck = False
        NewLibrary("PrismaIPF")
        ' The two films differ in the last argument, and the one made with True is the one the
        ' mainline check refuses.
        Dim manholeFilm = VideoJobTests.MakeFilm("prisma-ipf-manhole", 3, True)
        Dim mainlineFilm = VideoJobTests.MakeFilm("prisma-ipf-mainline", 3, False)
        Try
            Using w = MainWindow(show:=True)
                ' Captions are compared upper-cased, so the template item is matched without
                ' regard to case.
                Dim item = w.mnuFileMainlineNewIPF.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text.ToUpper() = "PRISMAIPF")
                Dim shown As New List(Of String)
                WithDialogs(Sub(f) PickFile(f, manholeFilm, shown), Sub() item.PerformClick())
                Assert.Equal({"Wrong IPF Type"}, shown)
                Assert.Null(w.ctlHeaderInfo.ConnData)
                WithDialogs(Sub(f) PickFile(f, mainlineFilm, shown), Sub() item.PerformClick())
                ' shown still holds only the first message, so the second pick raised no further
                ' dialog.
                Assert.Equal(1, shown.Count)
                Assert.Equal("PrismaIPF.ptd", Path.GetFileName(w.slblStagingPath.Text))
                Assert.Equal(mainlineFilm, w.ctlHeaderInfo.MPEGPath)
                Assert.False(Member(Of Boolean)(w, "mbolNeedIPF"))
                Assert.Equal(Path.GetFileName(mainlineFilm), w.lblPanoramo1.Text)
            End Using
        Finally
            DropLibrary("PrismaIPF")
        End Try
    End Sub

    <Fact>
    Public Sub a_saved_observation_on_an_IPF_film_is_attached_with_its_still()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        NewLibrary("PrismaAttach")
        Dim film = VideoJobTests.MakeFilm("prisma-attach", 4, False)
        Try
            Using w = MainWindow(show:=True)
                Dim item = w.mnuFileMainlineNewIPF.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text.ToUpper() = "PRISMAATTACH")
                Dim shown As New List(Of String)
                WithDialogs(Sub(f) PickFile(f, film, shown), Sub() item.PerformClick())
                Invoke(w, "TagObservation")
                w.ctlDetail.iCode = "CL"
                Dim noteBox = Sub(f As Form)
                                  shown.Add(Member(Of String)(f, "msgbox_text"))
                                  f.Close()
                              End Sub
                WithDialogs(noteBox, Sub() w.ctlDetail.Save())
                ' The collected message texts, joined by "|", become the failure message.
                Assert.True(shown.Count = 0, String.Join("|", shown))
                Dim db = w.slblStagingPath.Text
                Dim name = CStr(Scalar(db, "SELECT Filename FROM Attachments WHERE DetailID = " & w.ctlDetail.DetailID))
                ' The stored Filename is relative to the staging folder, so it is combined with
                ' that folder before the existence check.
                Assert.True(IO.File.Exists(Path.Combine(Path.GetDirectoryName(db), name)), name)
                WithDialogs(noteBox, Sub() w.ctlDetail.Save())
                Assert.True(shown.Count = 0, String.Join("|", shown))
                Assert.Equal(1, CInt(Scalar(db, "SELECT COUNT(*) FROM Attachments WHERE DetailID = " & w.ctlDetail.DetailID)))
            End Using
        Finally
            DropLibrary("PrismaAttach")
        End Try
    End Sub

    <Fact>
    Public Sub tools_menu_shows_the_unfolded_view_and_the_panoramo_settings()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        NewLibrary("PrismaTools")
        Dim film = VideoJobTests.MakeFilm("prisma-tools", 4, False)
        Try
            Using w = MainWindow(show:=True)
                Dim item = w.mnuFileMainlineNewIPF.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text.ToUpper() = "PRISMATOOLS")
                Dim shown As New List(Of String)
                WithDialogs(Sub(f) PickFile(f, film, shown), Sub() item.PerformClick())
                WithDialogs(Sub(f)
                                shown.Add(f.Text)
                                f.Close()
                            End Sub, Sub() w.mnuToolsPanoramoSettings.PerformClick())
                w.mnuToolsShowUnfoldedView.PerformClick()
                Assert.Single(shown)
                Assert.True(Member(Of Form)(w, "mfrmUnfoldedView").Visible)
            End Using
        Finally
            DropLibrary("PrismaTools")
        End Try
    End Sub

    <Fact>
    Public Sub demo_header_and_an_inlet_then_report_preview_prints_the_open_manhole_inspection_to_a_PDF()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Global.My.MySettings.Default.AutoSave = True
        Dim file = NewLibrary("PrismaReport")
        Try
            Using w = MainWindow(show:=True)
                Dim db = NewInspection(w, file, "Manhole")
                Invoke(w, "mnuDebugLoadDemoHeader_Click", w, EventArgs.Empty)
                Assert.Equal("Any Street", Member(Of TextBox)(w.MacpHeader, "txtStreet").Text)
                ' An inlet whose Outgoing box is never touched, then an outlet.
                w.ctlInletOutletHeader.Runs.Fields("Clock_Position").Data = "3"
                w.tsbSaveInletOutlet.PerformClick()
                ' Add starts the second record, so the one at 3 keeps its untouched Outgoing
                ' value.
                w.tsbAddInletOutlet.PerformClick()
                w.ctlInletOutletHeader.Runs.Fields("Clock_Position").Data = "9"
                w.ctlInletOutletHeader.Runs.Fields("Outgoing").Data = "True"
                w.tsbSaveInletOutlet.PerformClick()
                Dim shown As New List(Of String)
                WithDialogs(Sub(f)
                                shown.Add(f.Text & ": " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                f.Close()
                            End Sub, Sub() w.tsbPreviewReports.PerformClick())
                Assert.Empty(shown)
                Dim pdfs = Directory.GetFiles(Path.GetDirectoryName(db), "*.pdf")
                Assert.Single(pdfs)
                ' Only the first four characters are compared, which is where the PDF signature
                ' sits.
                Assert.StartsWith("%PDF", IO.File.ReadAllText(pdfs(0)).Substring(0, 4))
                Assert.Equal("Any Street", CStr(Scalar(db, "SELECT Street FROM Manholes")))
                ' The untouched Outgoing box must be stored as 0, not left empty.
                Assert.Equal(0, CInt(Scalar(db, "SELECT Outgoing FROM MHRuns WHERE Clock_Position = 3")))
            End Using
        Finally
            DropLibrary("PrismaReport")
        End Try
    End Sub

    <Fact>
    Public Sub Report_options_open_the_settings_on_the_open_inspection_s_template()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Dim file = NewLibrary("PrismaOptions")
        Try
            Using w = MainWindow(show:=True)
                NewInspection(w, file, "Mainline")
                Assert.True(w.mnuToolsReportOptions.Enabled)
                Dim template As String = Nothing, apply As Boolean, focused As Boolean
                WithDialogs(Sub(f)
                                ' Only a Settings form is inspected. Any other dialog is simply
                                ' closed, which leaves template Nothing and both flags False, so
                                ' the assertions fail.
                                Dim s = TryCast(f, Settings)
                                If s IsNot Nothing Then
                                    template = s.lvwTemplates.SelectedItems(0).Text
                                    apply = s.tsbTemplateItemsApply.Enabled
                                    focused = s.ActiveControl Is s.txtReport
                                End If
                                f.Close()
                            End Sub, Sub() w.mnuToolsReportOptions.PerformClick())
                Assert.Equal("PrismaOptions", template, ignoreCase:=True)
                Assert.True(apply)
                Assert.True(focused)
            End Using
        Finally
            DropLibrary("PrismaOptions")
        End Try
    End Sub
End Class
