' Drives the Import window and the snapshot commands of the main window from start to finish,
' against Jet databases and text files built in one temp folder. Inspection makes a new inspection
' file from the installed template and binds the header controls to record 1. RunImport then opens
' Import on those headers, lets a test change options and reload, selects a row and clicks Import
' Header. Header reads a field back for the assertions. The snapshot tests call private click
' handlers through reflection inside WithDialogs, recording and closing any message box so that an
' unexpected one fails the test.
Imports PT.LorriLia

''' <summary>Header import from each source kind and snapshots into files and Attachments.</summary>
<Collection("Prisma")>
Public Class ImportSnapshotTests
    ''' <summary>
    ''' Every data, text and video file here lands in this one folder, and the same names are
    ''' overwritten on later runs. The snapshot tests also expect their pictures here, beside
    ''' target.ptd.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "prisma-import")
    Private Shared ReadOnly Template As String = Path.Combine(CommonFiles, "LorriLia Templates", "NASSCOv6.ptm")
    Private Shared ReadOnly Exchange As String = Path.Combine(CommonFiles, "VelviRix")

    ''' <summary>A data file: a copy of From (or an empty database) with the statements run on it.</summary>
    Private Shared Function DataFile(name As String, from As String, ParamArray sql As String()) As String
        Directory.CreateDirectory(Dir)
        Dim file = Path.Combine(Dir, name)
        ' Copy overwrites, so each call starts again from the source file, not from whatever an
        ' earlier test left.
        If from Is Nothing Then IO.File.WriteAllBytes(file, New Byte() {}) Else IO.File.Copy(from, file, True)
        Dim conn As New ADODB.Connection
        conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
        ' Statements run in the given order, which is why callers put each CREATE TABLE before its
        ' INSERTs.
        For Each s In sql
            conn.Execute(s)
        Next
        conn.Close()
        Return file
    End Function

    Private Shared Function TextFile(name As String, ParamArray lines As String()) As String
        Directory.CreateDirectory(Dir)
        Dim file = Path.Combine(Dir, name)
        IO.File.WriteAllText(file, String.Join(vbCrLf, lines))
        Return file
    End Function

    ''' <summary>The main window with its header on record 1 of a new inspection (manhole: also the MACP header).</summary>
    Private Shared Function Inspection(manhole As Boolean) As RalnoVo
        ' Both a Runs row and a Manholes row with id 1 are inserted whatever the kind, so
        ' GetData(1) and MHID = 1 each find a record.
        Dim file = DataFile("target.ptd", Template, "INSERT INTO Runs (RunID) VALUES (1)", "INSERT INTO Manholes (MHID) VALUES (1)")
        Dim w = MainWindow(show:=True)
        Dim conn As New ADODB.Connection
        conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
        w.ctlHeaderInfo.DBPath = file
        ' This connection stays open as the header's data connection. Attachments reads the same
        ' file over a separate ADO.NET connection.
        w.ctlHeaderInfo.ConnData = conn
        ' InspectionType is set before GetData(1) loads record 1.
        w.ctlHeaderInfo.InspectionType = If(manhole, PTHeaderOCX.enuInspectionType.Manhole, PTHeaderOCX.enuInspectionType.Mainline)
        w.ctlHeaderInfo.GetData(1)
        w.slblStagingPath.Text = file
        If manhole Then
            w.MacpHeader.DBPath = file
            ' ChangeOnID is set before MHID is assigned.
            w.MacpHeader.ChangeOnID = True
            w.MacpHeader.MHID = 1
        End If
        Return w
    End Function

    Private Shared Function Header(w As RalnoVo, field As String) As String
        ' Runs is late bound, so Field(name).Data is resolved at run time. Convert.ToString turns
        ' numbers into text, so a stored 6.5 is compared as "6.5".
        Dim runs As Object = w.ctlHeaderInfo.Runs
        Return Convert.ToString(runs.Field(field).Data)
    End Function

    ''' <summary>
    ''' The Import window on the main window's headers (as File > Import Header hands them over) with
    ''' Source set; Before runs after the load and is followed by a reload; the given row is imported, then After runs.
    ''' Returns the rows the window listed.
    ''' </summary>
    Private Shared Function RunImport(w As RalnoVo, source As String, Optional macp As Boolean = False, Optional row As Integer = 0,
                                   Optional before As Action(Of Import) = Nothing, Optional after As Action(Of Import) = Nothing) As DataTable
        Using f As New Import
            f.TargetHeader = w.ctlHeaderInfo
            If macp Then f.MACPTargetHeader = w.MacpHeader
            f.ImportSourceFile = source
            ' The window is shown without being modal and messages are pumped, so its load can
            ' read the source before the test looks at the grid.
            f.Show()
            Application.DoEvents()
            If before IsNot Nothing Then before(f)
            ' Reads again when Before may have changed options, or when loading produced no
            ' columns at all.
            If before IsNot Nothing OrElse f.dgvAssets.ColumnCount = 0 Then f.ImportFileRead()
            Dim dt = TryCast(f.dgvAssets.DataSource, DataTable)
            ' If the wanted row does not exist, nothing is imported and the header keeps its
            ' earlier values.
            If f.dgvAssets.RowCount > row Then
                ' DataGridView will not make a hidden cell current, so the first visible column is
                ' used. Setting CurrentCell raises no Click, so the handler is invoked directly.
                f.dgvAssets.CurrentCell = f.dgvAssets.Rows(row).Cells(FirstColumn(f))
                Invoke(f, "dgvAssets_Click", f.dgvAssets, EventArgs.Empty)
                f.cmdImportHeader.PerformClick()
            End If
            If after IsNot Nothing Then after(f)
            Return dt
        End Using
    End Function

    Private Shared Function FirstColumn(f As Import) As Integer
        ' First throws if every column is hidden.
        Return f.dgvAssets.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Visible).Index
    End Function

    <Fact>
    Public Sub import_header_from_the_file_menu_fills_the_header()
        Dim source = DataFile("library.ptl", Template, "INSERT INTO Runs (RunID, Street, City, Upstream_MH) VALUES (7, 'Elm St', 'Shelbyville', 'MH-3')")
        Using w = Inspection(False)
            Dim shown As Boolean
            ' The menu handler shows Import modally, so the answer does the whole import inside
            ' it. Any other modal form is simply closed.
            WithDialogs(Sub(f)
                            Dim imp = TryCast(f, Import)
                            If imp Is Nothing Then f.Close() : Exit Sub
                            shown = True
                            imp.ImportSourceFile = source
                            Invoke(imp, "ImportSourceSet", source)
                            imp.ImportFileRead()
                            imp.dgvAssets.CurrentCell = imp.dgvAssets.Rows(0).Cells(FirstColumn(imp))
                            Invoke(imp, "dgvAssets_Click", imp.dgvAssets, EventArgs.Empty)
                            imp.cmdImportHeader.PerformClick()
                            ' Closing Import lets the modal call in the job return.
                            imp.cmdClose.PerformClick()
                        End Sub,
                        Sub() Invoke(w, "mnuFileImportHeader_Click", w, EventArgs.Empty))
            Assert.True(shown)
            Assert.Equal("Elm St", Header(w, "Street"))
            Assert.Equal("MH-3", Header(w, "Upstream_MH"))
            ' The source row's RunID of 7 is not copied; the header keeps record 1.
            Assert.Equal(1, w.ctlHeaderInfo.Runs.RunID)
        End Using
    End Sub

    <Fact>
    Public Sub PTH_keeps_the_blocks_of_the_inspection_type_and_their_customer()
        ' Of the three blocks, only the middle one has TYPE=2 and a CUSTOMER. The test asserts
        ' that a mainline inspection lists just that block and takes its customer.
        Dim source = TextFile("headers.pth",
            "[Inspection Begin]", "TYPE=1", "FIELDS=Street;City", "DATA=Manhole Rd;Nowhere", "[Inspection End]",
            "[Inspection Begin]", "TYPE=2", "CUSTOMER=Springfield Works", "FIELDS=Street;City;Upstream_MH", "DATA=Main St;Springfield;MH-7", "[Inspection End]",
            "[Inspection Begin]", "TYPE=1", "FIELDS=Street", "DATA=Back Lane", "[Inspection End]")
        Using w = Inspection(False)
            Dim pthCustomer As String = Nothing
            Dim dt = RunImport(w, source, after:=Sub(f) pthCustomer = f.PTHCustomer)
            Assert.Equal(1, dt.Rows.Count)
            Assert.Equal("Springfield Works", pthCustomer)
            Assert.Equal("Main St", Header(w, "Street"))
            Assert.Equal("MH-7", Header(w, "Upstream_MH"))
        End Using
    End Sub

    <Fact>
    Public Sub PTD_and_PTL_read_the_table_of_the_inspection_type_without_keys_and_video()
        ' RunID and MPEGPath are filled here so the test can check that both columns are left out
        ' of the listed rows.
        Dim ptd = DataFile("source.ptd", Template, "INSERT INTO Runs (RunID, Street, MPEGPath) VALUES (9, 'Pine St', 'run9.mpg')")
        Using w = Inspection(False)
            Dim dt = RunImport(w, ptd)
            Assert.False(dt.Columns.Contains("RunID"))
            Assert.False(dt.Columns.Contains("MPEGPath"))
            Assert.Equal("Pine St", Header(w, "Street"))
        End Using
        Dim ptl = DataFile("source.ptl", Template, "INSERT INTO Manholes (MHID, Manhole_Number, Street) VALUES (1, 'MH-12', 'Oak Ave')")
        Using w = Inspection(True)
            RunImport(w, ptl, macp:=True)
            Assert.Equal("Oak Ave", Header(w, "Street"))
            Assert.Equal("Oak Ave", Convert.ToString(w.MacpHeader.Fields("Street").Data))
            Assert.Equal("MH-12", Convert.ToString(w.MacpHeader.Fields("Manhole_Number").Data))
        End Using
    End Sub

    <Fact>
    Public Sub PACP_exchange_marks_inspected_rows_renames_fields_and_can_show_asset_fields_only()
        ' Inspection 1 has a row in Conditions and inspection 2 has none. The test expects Status
        ' True for row 1 and DBNull for row 2, and the PACP names mapped onto the template's
        ' names, for example Up_Rim_to_Invert to Rim_to_Invert_(U).
        Dim source = DataFile("pacp.mdb", Path.Combine(Exchange, "PACP_LACPv602.src"),
            "INSERT INTO Inspections (InspectionID, Surveyed_By, Street, Direction, Up_Rim_to_Invert) VALUES (1, 'J Smith', 'Cedar St', 'D', 6.5)",
            "INSERT INTO Inspections (InspectionID, Surveyed_By, Street) VALUES (2, 'A Jones', 'Birch Ln')",
            "INSERT INTO Conditions (ConditionID, InspectionID, Distance) VALUES (1, 1, 0)")
        ' Sets a shared settings value that stays in place for the tests that run after this one.
        Global.My.MySettings.Default.ImportPACP = True
        Using w = Inspection(False)
            Dim dt = RunImport(w, source)
            Assert.Equal(2, dt.Rows.Count)
            Assert.Equal(True, dt.Select("InspectionID = 1")(0)("Status"))
            Assert.Equal(DBNull.Value, dt.Select("InspectionID = 2")(0)("Status"))
            Assert.Equal("J Smith", Header(w, "Surveyor_Name"))
            Assert.Equal("D", Header(w, "Direction_of_Survey"))
            Assert.Equal("6.5", Header(w, "Rim_to_Invert_(U)"))
            Assert.Equal("Cedar St", Header(w, "Street"))
            ' Row 1 is imported with the second PACP option chosen. Surveyed_By is then not among
            ' the columns, so Surveyor_Name keeps "J Smith" from the first import while Street
            ' becomes "Birch Ln".
            dt = RunImport(w, source, row:=1, before:=Sub(f) f.mnuOptionsPACPImports(1).PerformClick())
            Assert.False(dt.Columns.Contains("Surveyed_By"))
            Assert.Equal("Birch Ln", Header(w, "Street"))
            Assert.Equal("J Smith", Header(w, "Surveyor_Name"))
        End Using
    End Sub

    <Fact>
    Public Sub MACP_exchange_fills_both_manhole_headers()
        Dim source = DataFile("macp.mdb", Path.Combine(Exchange, "MACPv605.src"),
            "INSERT INTO MH_Inspections (InspectionID, Manhole_Number, Street) VALUES (4, 'MH-9', 'Willow Way')",
            "INSERT INTO MH_Custom_Fields (InspectionID, Custom_Field_One) VALUES (4, 'x')")
        Global.My.MySettings.Default.ImportPACP = True
        Using w = Inspection(True)
            Dim dt = RunImport(w, source, macp:=True)
            Assert.Equal(1, dt.Rows.Count)
            Assert.Equal("Willow Way", Header(w, "Street"))
            Assert.Equal("MH-9", Convert.ToString(w.MacpHeader.Fields("Manhole_Number").Data))
        End Using
    End Sub

    <Fact>
    Public Sub Neztek_CityWorks_MasterSeries_and_generic_databases_are_told_apart_and_read()
        ' Each database carries only the tables that mark its kind. In the Neztek file, key 11
        ' also appears in SRCESCTV and key 12 does not, so only row 11 gets Status True.
        Dim neztek = DataFile("neztek.mdb", Nothing,
            "CREATE TABLE CCTVFLEX (INSPKEY INT, UPID TEXT(20), DNID TEXT(20), GROUPPROJ TEXT(20), RAISEERROR TEXT(10), Street TEXT(64))",
            "CREATE TABLE SRCESCTV (INSPEKEY INT)",
            "INSERT INTO CCTVFLEX VALUES (11, 'A1', 'A2', 'G', 'N', 'Neztek St')",
            "INSERT INTO CCTVFLEX VALUES (12, 'B1', 'B2', 'G', 'N', 'Other St')",
            "INSERT INTO SRCESCTV VALUES (11)")
        Dim cityworks = DataFile("cityworks.mdb", Nothing,
            "CREATE TABLE STVINSPECTION (INSPECTIONID INT, Street TEXT(64))", "CREATE TABLE STVOBSERVATION (INSPECTIONID INT)",
            "INSERT INTO STVINSPECTION VALUES (1, 'CityWorks Ave')")
        Dim master = DataFile("master.mdb", Nothing, "CREATE TABLE SWNET (Street TEXT(64), City TEXT(64))", "INSERT INTO SWNET VALUES ('Master Rd', 'Capital')")
        Dim generic = DataFile("generic.mdb", Nothing, "CREATE TABLE Assets (Street TEXT(64), City TEXT(64))", "INSERT INTO Assets VALUES ('Generic Blvd', 'Ogdenville')")
        Using w = Inspection(False)
            ' The Before callbacks record the source kind the window chose, and having a callback
            ' also forces each source to be read again.
            Dim kinds As New List(Of Import.ImportSourceType)
            Dim dt = RunImport(w, neztek, before:=Sub(f) kinds.Add(f.ImportSource))
            Assert.Equal(True, dt.Select("INSPKEY = 11")(0)("Status"))
            Assert.Equal(DBNull.Value, dt.Select("INSPKEY = 12")(0)("Status"))
            Assert.Equal("Neztek St", Header(w, "Street"))
            RunImport(w, cityworks, before:=Sub(f) kinds.Add(f.ImportSource))
            Assert.Equal("CityWorks Ave", Header(w, "Street"))
            RunImport(w, master, before:=Sub(f) kinds.Add(f.ImportSource))
            Assert.Equal("Master Rd", Header(w, "Street"))
            RunImport(w, generic, before:=Sub(f) kinds.Add(f.ImportSource))
            Assert.Equal("Generic Blvd", Header(w, "Street"))
            Assert.Equal("Ogdenville", Header(w, "City"))
            ' The four kinds must come back in the order the sources were imported.
            Assert.Equal(New PT.LorriLia.Import.ImportSourceType() {PT.LorriLia.Import.ImportSourceType.isNeztekDB, PT.LorriLia.Import.ImportSourceType.isCityWorks, PT.LorriLia.Import.ImportSourceType.isMasterSeries, PT.LorriLia.Import.ImportSourceType.isGenericMDB}, kinds.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Delimited_text_splits_on_the_chosen_delimiter_and_on_comma_without_a_choice()
        Using w = Inspection(False)
            ' The order here is expected to match mnuOptionsTextDelims, item by item.
            Dim delimiters = {";", ",", vbTab, "|"}
            For i As Short = 0 To 3
                Dim source = TextFile("assets" & i & ".csv", "Street" & delimiters(i) & "City", "Road " & i & delimiters(i) & "Town " & i)
                ' The lambda takes this copy instead of the shared For variable.
                Dim index = i
                Dim dt = RunImport(w, source, before:=Sub(f) f.mnuOptionsTextDelims(index).PerformClick())
                Assert.Equal({"Street", "City"}, dt.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
                Assert.Equal("Town " & i, Header(w, "City"))
            Next
            ' No delimiter option is clicked for this file, so the test expects a split on commas.
            Dim plain = RunImport(w, TextFile("plain.txt", "Street,City", "Comma Ct,Ogdenville"))
            Assert.Equal(2, plain.Columns.Count)
            Assert.Equal("Comma Ct", Header(w, "Street"))
        End Using
    End Sub
    ''' <summary>The Attachments rows of the header's data file.</summary>
    Private Shared Function Attachments(w As RalnoVo) As DataTable
        ' A fresh read each time, so the table shows the rows the snapshot handlers have just
        ' written.
        Dim dt As New DataTable
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & w.ctlHeaderInfo.DBPath)
            Using da As New OleDb.OleDbDataAdapter("SELECT * FROM Attachments", conn)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    <Fact>
    Public Sub digisewer_snapshot_moves_the_scanner_picture_beside_the_inspection_and_attaches_it()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.DigiSewer
        ' The scanner project spans distances from 0 to 50000.
        Dim project = TextFile("scan.ini", "DISTANCE_START=0", "DISTANCE_END=50000")
        Using w = Inspection(False)
            Invoke(w, "CreateDigiSewerObjects", True)
            ' CreateDigiSewerObjects has just filled this private field, and the test drives the
            ' scanner through it late bound.
            Dim scanner As Object = Member(Of Object)(w, "mobjDigiSewer")
            Assert.True(CBool(scanner.LoadProject(project)))
            Assert.True(CBool(scanner.SetPosition(3.048F, MiviTix.BelsaLio.Clock.Twelve)))
            Invoke(w, "RegulateUI")
            Dim messages As New List(Of String)
            WithDialogs(Sub(f)
                            ' Every message box is recorded and closed, and the test then demands
                            ' that none appeared.
                            messages.Add(Member(Of String)(f, "msgbox_text"))
                            f.Close()
                        End Sub,
                        Sub() Invoke(w, "DigiSewerSnapshot_Click", w.mnuDigiSewerSnapshotPhoto1, EventArgs.Empty))
            Assert.True(messages.Count = 0, String.Join("|", messages))
            ' Single also requires that exactly one attachment was written.
            Dim row = Attachments(w).Rows.Cast(Of DataRow)().Single()
            Assert.Equal(1, CInt(row("RunID")))
            Assert.Equal("10", CStr(row("Location")))
            Dim file = Path.Combine(Dir, CStr(row("Filename")))
            Assert.EndsWith("DigiSewer Photo 1.jpg", file)
            Assert.True(IO.File.Exists(file))
            Using img = Drawing.Image.FromFile(file)
                Assert.Equal(640, img.Width)
            End Using
            ' A second snapshot, again with no detail selected, keeps the first one and its file.
            WithDialogs(Sub(f) f.Close(), Sub() Invoke(w, "DigiSewerSnapshot_Click", w.mnuDigiSewerSnapshotPhoto2, EventArgs.Empty))
            ' The second snapshot must add a row and leave the first file in place, giving two
            ' rows whose files both exist.
            Dim names = Attachments(w).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Filename"))).ToList()
            Assert.Equal(2, names.Count)
            Assert.All(names, Sub(n) Assert.True(IO.File.Exists(Path.Combine(Dir, n)), n))
        End Using
    End Sub

    <Fact>
    Public Sub component_snapshot_of_a_playing_video_is_attached_to_the_manhole()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.Aries
        Dim video = Path.Combine(Dir, "component.avi")
        Directory.CreateDirectory(Dir)
        If Not IO.File.Exists(video) Then
            ' ffmpeg renders a three-second 320 by 240 MJPEG test pattern once; later runs reuse
            ' the file.
            Process.Start("ffmpeg", "-loglevel error -y -f lavfi -i testsrc=size=320x240:rate=10 -t 3 -c:v mjpeg """ & video & """").WaitForExit()
        End If
        ' Video_File holds only the name, and the video sits in Dir beside this data file.
        Dim data = DataFile("component.ptd", Template, "INSERT INTO Manholes (MHID, Video_File) VALUES (1, 'component.avi')")
        Using w = MainWindow(show:=True)
            w.ProcessCommandLine(New ObjectModel.ReadOnlyCollection(Of String)({data}))
            Dim playback = Member(Of PT.Media.PTPlayback)(w, "mobjPlayback")
            w.toggPanomorph.SelectOption(2)
            Invoke(w, "mobjPanomorph_DoubleClick", w.picPanomorphVideo, EventArgs.Empty)
            ' The sleep and DoEvents give playback time to run before the snapshot is taken.
            Threading.Thread.Sleep(800)
            Application.DoEvents()
            Invoke(w, "RegulateUI")
            Dim messages As New List(Of String)
            WithDialogs(Sub(f)
                            messages.Add(Member(Of String)(f, "msgbox_text"))
                            f.Close()
                        End Sub,
                        Sub() Invoke(w, "ComponentSnapshot_Click", w.mnuSnapshotBench, EventArgs.Empty))
            ' Pauses playback before the window is disposed.
            playback.Pause()
            Assert.True(messages.Count = 0, String.Join("|", messages))
            Dim row = Attachments(w).Rows.Cast(Of DataRow)().Single()
            Assert.Equal(1, CInt(row("MHID")))
            Assert.Equal(0, CInt(row("RunID")))
            Dim file = Path.Combine(Dir, CStr(row("Filename")))
            Assert.EndsWith("Bench.bmp", file)
            Using img = Drawing.Image.FromFile(file)
                ' The width of 320 matches the generated video's frame width.
                Assert.Equal(320, img.Width)
            End Using
        End Using
    End Sub
End Class
