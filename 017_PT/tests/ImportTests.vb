Imports PT.NASSCO

''' <summary>Imports of NASSCO exchange files into a LorriLia file.</summary>
Public Class ImportTests

    ''' <summary>Exports the full test file into a new exchange file (PACP/LACP or MACP).</summary>
    Friend Shared Function ExchangeFile(dir As String, macp As Boolean) As String
        Dim mdb = Path.Combine(dir, If(macp, "MH.mdb", "Pipes.mdb"))
        Using nx As New NASSCOExchange
            nx.ExportVersionTarget = 6
            nx.LorriLiaDBPath = FullLorriLiaFile(dir)
            If macp Then nx.MACPDBPath = mdb Else nx.PACPorLACP_DBPath = mdb
            ExportTests.Export(nx, macp)
        End Using
        Return mdb
    End Function

    Private Shared Function NewLibrary(dir As String) As String
        Dim ptl = Path.Combine(dir, "Library.ptl")
        File.Copy(LorriLiaTemplate, ptl, True)
        Return ptl
    End Function

    Private Shared Sub Import(ptl As String, mdb As String, macp As Boolean, dupe As NASSCOExchange.DuplicateBehaviorConstants, Optional moveTo As String = Nothing)
        Using nx As New NASSCOExchange
            nx.LorriLiaDBPath = ptl
            nx.DuplicateBehavior = dupe
            If moveTo IsNot Nothing Then
                nx.MediaHandling = NASSCOExchange.MediaHandlingConstants.mediaMove
                nx.VideoArchiveFolder = Directory.CreateDirectory(moveTo).FullName
                nx.SnapshotArchiveFolder = nx.VideoArchiveFolder
            End If
            If macp Then
                nx.MACPDBPath = mdb
                nx.MACPImport()
            Else
                nx.PACPorLACP_DBPath = mdb
                nx.PLACPImport()
            End If
        End Using
    End Sub

    <Fact>
    Public Sub Pipes_with_laterals_and_conditions_are_imported()
        Dim dir = NewFolder("import")
        Dim mdb = ExchangeFile(dir, False)
        Dim ptl = NewLibrary(dir)
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        Assert.Equal("MH1-MH2;MH2-MH3", Scalar(ptl, "SELECT group_concat(Upstream_MH || '-' || Downstream_MH, ';') FROM Runs"))
        Assert.Equal("AMH,MWL,CL,AMH", Scalar(ptl, "SELECT group_concat(ConditionCode) FROM (SELECT ConditionCode FROM Details d JOIN Runs r ON d.RunID = r.RunID WHERE r.Upstream_MH = 'MH1' ORDER BY DetailID)"))
        Assert.Equal("L1", Scalar(ptl, "SELECT Lateral_Segment_Reference FROM Connections"))
        Assert.Equal(2L, CLng(Scalar(ptl, "SELECT COUNT(*) FROM Details d JOIN Connections c ON d.ConnectionID = c.ConnectionID")))
        ' A time alone stays a time (on Jet's day zero) through the exchange file.
        Assert.Equal(#12/30/1899 9:15:00 AM#, Scalar(ptl, "SELECT [Time] FROM Runs WHERE Upstream_MH = 'MH1'"))
    End Sub

    ' A pipe marked as the reverse setup of another is linked to that pipe's run, not to itself.
    <Fact>
    Public Sub A_reverse_setup_is_linked_to_its_partner_run()
        Dim dir = NewFolder("importreverse")
        Dim mdb = ExchangeFile(dir, False)
        Exec(mdb, "UPDATE Inspections SET Reverse_Setup = (SELECT InspectionID FROM Inspections WHERE Upstream_MH = 'MH1') WHERE Upstream_MH = 'MH2'")
        Dim ptl = NewLibrary(dir)
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        Assert.Equal(1L, CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs r JOIN Runs p ON p.RunID = r.Reverse_Setup_ID WHERE r.Upstream_MH = 'MH2' AND p.Upstream_MH = 'MH1'")))
    End Sub

    ' The lateral keeps its place on its pipe (RunsConns) and is one connection, which the lateral
    ' pass fills with its conditions rather than finding it as a duplicate.
    <Fact>
    Public Sub An_imported_lateral_keeps_its_place_on_its_pipe()
        Dim dir = NewFolder("importlateral")
        Dim mdb = ExchangeFile(dir, False)
        Exec(mdb, "UPDATE LACP_Inspections SET Tap_Location = '55', Clock_Position = 3")
        Dim ptl = NewLibrary(dir)
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        Assert.Equal("MH1|55.0|3", Scalar(ptl, "SELECT group_concat(r.Upstream_MH || '|' || rc.Distance || '|' || rc.Clock_Position) FROM RunsConns rc JOIN Runs r ON r.RunID = rc.RunID"))
        Assert.Equal("1|2", Scalar(ptl, "SELECT COUNT(DISTINCT c.ConnectionID) || '|' || COUNT(d.DetailID) FROM Connections c LEFT JOIN Details d ON d.ConnectionID = c.ConnectionID"))
    End Sub

    ' A second inspection of a lateral, which the library refuses (its reference is indexed without
    ' duplicates), gets no place on the pipe; the lateral pass asks about it again (Abort skips it).
    <Fact>
    Public Sub A_refused_lateral_gets_no_place_on_its_pipe()
        Dim dir = NewFolder("importrefused")
        Dim mdb = ExchangeFile(dir, False)
        Exec(mdb, "CREATE TEMP TABLE t AS SELECT * FROM LACP_Inspections; UPDATE t SET InspectionID = InspectionID + 100, [Date] = datetime([Date], '+30 days');" &
                  "INSERT INTO LACP_Inspections SELECT * FROM t")
        Dim ptl = NewLibrary(dir)
        Exec(ptl, "CREATE UNIQUE INDEX LatRef ON Connections (Lateral_Segment_Reference)")
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(d) d.Visible).SelectMany(Function(d) AllButtons(d)) _
                                     .FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Abort")?.PerformClick()
        t.Start()
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        t.Dispose()
        Assert.Equal("1|1|2", Scalar(ptl, "SELECT (SELECT COUNT(*) FROM RunsConns) || '|' || (SELECT COUNT(*) FROM Connections) || '|' || (SELECT COUNT(*) FROM Details WHERE ConnectionID IS NOT NULL)"))
    End Sub

    ' With ImportFrames on, a lateral condition without a Counter gets no frame, not the one
    ' of the condition before it (10 s at 29.97 frames a second).
    <Fact>
    Public Sub A_lateral_condition_without_a_counter_gets_no_frame()
        Dim dir = NewFolder("importframes")
        Dim mdb = ExchangeFile(dir, False)
        Exec(mdb, "UPDATE LACP_Conditions SET Counter = CASE LACP_Code WHEN 'AMH' THEN 10 END")
        Dim ptl = NewLibrary(dir)
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\VelviRix\NASSCO Exchange", "ImportFrames", "True")
        Try
            Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        Finally
            Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\VelviRix\NASSCO Exchange", True).DeleteValue("ImportFrames", False)
        End Try
        Assert.Equal("AMH|300;CL|", Scalar(ptl, "SELECT group_concat(ConditionCode || '|' || ifnull(VideoFrameNumber, ''), ';') FROM (SELECT * FROM Details WHERE ConnectionID IS NOT NULL ORDER BY DetailID)"))
    End Sub

    <Fact>
    Public Sub Manholes_with_connections_are_imported()
        Dim dir = NewFolder("importmh")
        Dim mdb = ExchangeFile(dir, True)
        Dim ptl = NewLibrary(dir)
        Import(ptl, mdb, True, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        Assert.Equal("MH9", Scalar(ptl, "SELECT Manhole_Number FROM Manholes"))
        Assert.Equal("MWL", Scalar(ptl, "SELECT ConditionCode FROM Details WHERE MHID = (SELECT MHID FROM Manholes)"))
        Assert.Equal("1|0|8.0;2|1|10.0", Scalar(ptl, "SELECT group_concat(Pipe_Number || '|' || Outgoing || '|' || Diam_1, ';') FROM (SELECT * FROM MHRuns ORDER BY Pipe_Number)"))
    End Sub

    ' A lateral's image moved into the archive is attached to that lateral, not to the library's
    ' connection that has the exchange file's ID, and where it now is.
    <Fact>
    Public Sub A_moved_lateral_image_is_attached_to_its_lateral_in_the_archive()
        Dim dir = NewFolder("importlatimage")
        Dim mdb = ExchangeFile(dir, False)
        File.WriteAllText(Path.Combine(dir, "lat1.jpg"), "image")
        Exec(mdb, "INSERT INTO LACP_Media_Inspections (InspectionID, Image_Location, Image_Name) VALUES (1, '" & dir & "', 'lat1.jpg')")
        Dim ptl = NewLibrary(dir)
        Exec(ptl, "INSERT INTO Connections (ConnectionID, Lateral_Segment_Reference) VALUES (1, 'OLD')")
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport, Path.Combine(dir, "Archive"))
        Assert.Equal("L1|" & Path.Combine(dir, "Archive"), Scalar(ptl, "SELECT c.Lateral_Segment_Reference || '|' || a.FileLocation FROM Attachments a JOIN Connections c ON c.ConnectionID = a.ConnectionID"))
    End Sub

    ' A manhole pipe's image and video moved into the archive are linked where they now are.
    <Fact>
    Public Sub Moved_media_of_a_manhole_pipe_are_linked_in_the_archive()
        Dim dir = NewFolder("importmhmedia")
        Dim mdb = ExchangeFile(dir, True)
        File.WriteAllText(Path.Combine(dir, "con1.jpg"), "image")
        File.WriteAllText(Path.Combine(dir, "pipe1.mpg"), "video")
        Exec(mdb, "INSERT INTO MH_Connections_Media (ConnectionID, Image_Reference, Image_Path, Video_File) VALUES (1, 'con1.jpg', '" & dir & "', '');" &
                  "INSERT INTO MH_Connections_Media (ConnectionID, Video_File, Video_File_Path) VALUES (1, 'pipe1.mpg', '" & dir & "')")
        Dim ptl = NewLibrary(dir)
        Dim archive = Path.Combine(dir, "Archive")
        Import(ptl, mdb, True, NASSCOExchange.DuplicateBehaviorConstants.dupeImport, archive)
        Assert.Equal(archive & "|" & Path.Combine(archive, "pipe1.mpg"), Scalar(ptl, "SELECT a.FileLocation || '|' || r.Video_Path FROM Attachments a JOIN MHRuns r ON r.MHRunID = a.MHRunID"))
    End Sub

    ' A second import of the same file meets each inspection as a duplicate: skip leaves one
    ' copy, overwrite replaces it (its conditions not doubled), duplicate adds another.
    <Theory>
    <InlineData(NASSCOExchange.DuplicateBehaviorConstants.dupeSkip, 2, 6)>
    <InlineData(NASSCOExchange.DuplicateBehaviorConstants.dupeOverwrite, 2, 6)>
    <InlineData(NASSCOExchange.DuplicateBehaviorConstants.dupeImport, 4, 12)>
    Public Sub A_duplicate_inspection_is_handled_as_chosen(dupe As NASSCOExchange.DuplicateBehaviorConstants, runs As Integer, details As Integer)
        Dim dir = NewFolder("importdupe" & CInt(dupe))
        Dim mdb = ExchangeFile(dir, False)
        Dim ptl = NewLibrary(dir)
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        Exec(mdb, "UPDATE Inspections SET Street = 'Second' ")
        Import(ptl, mdb, False, dupe)
        Assert.Equal(CLng(runs), CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs")))
        Assert.Equal(CLng(details), CLng(Scalar(ptl, "SELECT COUNT(*) FROM Details WHERE RunID IS NOT NULL")))
        Assert.Equal(dupe <> NASSCOExchange.DuplicateBehaviorConstants.dupeSkip, CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs WHERE Street = 'Second'")) > 0)
    End Sub

    ' "Ask each time": each duplicate is asked about; Yes (import) and Yes (overwrite) replace it.
    <Fact>
    Public Sub Asking_about_each_duplicate_follows_the_answers()
        Dim dir = NewFolder("importask")
        Dim mdb = ExchangeFile(dir, False)
        Dim ptl = NewLibrary(dir)
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeImport)
        Exec(mdb, "UPDATE Inspections SET Street = 'Second' ")
        Dim asked As Integer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Visible)
                               If dlg Is Nothing Then Return
                               asked += 1
                               AllButtons(dlg).First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
                           End Sub
        t.Start()
        Import(ptl, mdb, False, NASSCOExchange.DuplicateBehaviorConstants.dupeAsk)
        t.Dispose()
        Assert.True(asked >= 4, "asked " & asked)
        Assert.Equal(2L, CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs WHERE Street = 'Second'")))
        Assert.Equal(2L, CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs")))
    End Sub

    Private Shared Function AllButtons(c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button).Concat(c.Controls.Cast(Of Control).SelectMany(Function(x) AllButtons(x)))
    End Function

    ' Through the form (import switched on by admin code M_IM2): the media of an imported
    ' inspection is copied or moved into the video archive.
    <Theory>
    <InlineData("optMedia_Copy", True)>
    <InlineData("optMedia_Move", False)>
    Public Sub The_form_imports_and_copies_or_moves_the_media(mediaOption As String, sourceKept As Boolean)
        Dim dir = NewFolder("importui" & mediaOption)
        Dim mdb = ExchangeFile(dir, False)
        Dim video = Path.Combine(dir, "run1.mpg")
        File.WriteAllText(video, "video")
        ' Only the sound pipe is kept (the test lateral has no ending access point), so no warning stops the import.
        Exec(mdb, "DELETE FROM Conditions WHERE InspectionID = 2; DELETE FROM Inspections WHERE InspectionID = 2;" &
                  "DELETE FROM LACP_Conditions; DELETE FROM LACP_Inspections;" &
                  "INSERT INTO Media_Inspections (InspectionID, Video_Location, Video_Name) VALUES (1, '" & dir & "', 'run1.mpg')")
        Dim ptl = NewLibrary(dir)
        Dim archive = Path.Combine(dir, "Archive")
        Using f As New NASSCOUtility
            f.Show()
            Application.DoEvents()
            UtilityJobTests.EnterAdminCodes(f, "M_IM2")
            Ctl(Of RadioButton)(f, "optImport").Checked = True
            Ctl(Of RadioButton)(f, "optPipeline").Checked = True
            Ctl(Of RadioButton)(f, "optDuplicate").Checked = True
            Ctl(Of RadioButton)(f, mediaOption).Checked = True
            Ctl(Of TextBox)(f, "txtFolder_VideoArchive").Text = archive
            Ctl(Of TextBox)(f, "txtFolder_SnapshotArchive").Text = archive
            Ctl(Of TextBox)(f, "txtFile_PTExchange").Text = ptl
            Ctl(Of TextBox)(f, "txtFile_NASSCOExchange").Text = mdb
            Ctl(Of Button)(f, "cmdImport").PerformClick()
            Dim t = Now
            While CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs")) < 1 AndAlso (Now - t).TotalSeconds < 30
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
        End Using
        Assert.Equal(1L, CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs")))
        Assert.True(File.Exists(Path.Combine(archive, "run1.mpg")))
        Assert.Equal(sourceKept, File.Exists(video))
    End Sub

    ' After an export through the form, Import imports: the exchange file (here with a faulty
    ' inspection) gets the import warning, not the export one, and the library is filled.
    <Fact>
    Public Sub After_an_export_the_form_imports()
        Dim dir = NewFolder("importafterexport")
        Dim ptd = LorriLiaFile(dir)
        Dim mdb = Path.Combine(dir, "Out.mdb")
        Dim ptl = NewLibrary(dir)
        Dim shown As New List(Of String)
        Dim t = OkEachDialog(shown)
        Using f As New NASSCOUtility
            f.Show()
            Application.DoEvents()
            UtilityJobTests.EnterAdminCodes(f, "M_IM2")
            Ctl(Of RadioButton)(f, "optPipeline").Checked = True
            Ctl(Of TextBox)(f, "txtFile_PTExchange").Text = ptd
            Ctl(Of TextBox)(f, "txtFile_NASSCOExchange").Text = mdb
            Ctl(Of Button)(f, "cmdExport").PerformClick()
            WaitFor(Function() File.Exists(mdb) AndAlso CLng(Scalar(mdb, "SELECT COUNT(*) FROM Inspections")) > 0)
            Exec(mdb, "DELETE FROM Conditions WHERE PACP_Code = 'AMH' AND Distance = 0")
            shown.Clear()
            Ctl(Of RadioButton)(f, "optImport").Checked = True
            Ctl(Of RadioButton)(f, "optMedia_Leave").Checked = True
            Ctl(Of TextBox)(f, "txtFile_PTExchange").Text = ptl
            Ctl(Of TextBox)(f, "txtFile_NASSCOExchange").Text = mdb
            Ctl(Of Button)(f, "cmdImport").PerformClick()
            WaitFor(Function() CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs")) > 0)
        End Using
        t.Dispose()
        Assert.Equal({"ImportWarning"}, shown.ToArray())
        Assert.Equal(1L, CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs")))
    End Sub

    ' A lateral of the exchange file whose CL lacks its clock is reported before the import,
    ' as the same condition on a mainline is.
    <Fact>
    Public Sub A_lateral_condition_without_its_clock_gets_the_import_warning()
        Dim dir = NewFolder("importlateralclock")
        Dim mdb = ExchangeFile(dir, False)
        Exec(mdb, "DELETE FROM Conditions WHERE InspectionID = 2; DELETE FROM Inspections WHERE InspectionID = 2;" &
                  "UPDATE LACP_Conditions SET Clock_At_From = NULL WHERE LACP_Code = 'CL'")
        Dim ptl = NewLibrary(dir)
        Dim shown As New List(Of String)
        Dim t = OkEachDialog(shown)
        Using f As New NASSCOUtility
            f.Show()
            Application.DoEvents()
            UtilityJobTests.EnterAdminCodes(f, "M_IM2")
            Ctl(Of RadioButton)(f, "optImport").Checked = True
            Ctl(Of RadioButton)(f, "optPipeline").Checked = True
            Ctl(Of RadioButton)(f, "optMedia_Leave").Checked = True
            Ctl(Of TextBox)(f, "txtFile_PTExchange").Text = ptl
            Ctl(Of TextBox)(f, "txtFile_NASSCOExchange").Text = mdb
            Ctl(Of Button)(f, "cmdImport").PerformClick()
            WaitFor(Function() CLng(Scalar(ptl, "SELECT COUNT(*) FROM Runs")) > 0)
        End Using
        t.Dispose()
        Assert.Equal({"ImportWarning"}, shown.ToArray())
        Assert.Contains("The code [CL] at 5.0", File.ReadAllText(Path.Combine(Path.GetTempPath(), "NASSCODataValidation.log")))
    End Sub

    ' Answers OK to each dialog the utility opens (not the utility or its admin codes) and notes its type.
    Private Shared Function OkEachDialog(shown As List(Of String)) As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Visible AndAlso Not TypeOf d Is NASSCOUtility AndAlso Not TypeOf d Is PT.BRAREZA.PTAdminCode)
                               If dlg Is Nothing Then Return
                               shown.Add(dlg.GetType().Name)
                               dlg.DialogResult = DialogResult.OK
                           End Sub
        t.Start()
        Return t
    End Function

    Private Shared Sub WaitFor(done As Func(Of Boolean))
        Dim t = Now
        While Not done() AndAlso (Now - t).TotalSeconds < 30
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
    End Sub

    ' In scan mode one inspection of the exchange file is picked for validation and
    ' import; the list holds the mainlines (read through OleDb), the choice gives its ID.
    <Fact>
    Public Sub Scan_mode_picks_one_inspection_of_the_exchange_file()
        Dim dir = NewFolder("scanmode")
        Dim mdb = ExchangeFile(dir, False)
        Using dlg As New ImportInspectionSelect
            dlg.DBPath = mdb
            dlg.InspectionType = NASSCOExchange.InspectionTypes.itMainline
            GetType(ImportInspectionSelect).GetMethod("Init", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, Nothing)
            Dim list = CType(dlg.Controls.Find("lvwInspections", True).Single(), C1.Win.C1List.C1List)
            Assert.Equal(2, CType(list.DataSource, DataTable).Rows.Count)
            Dim t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   list.SelectedIndex = 1
                                   CType(dlg.Controls.Find("cmdOK", True).Single(), Button).PerformClick()
                               End Sub
            t.Start()
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            Assert.Equal(CLng(Scalar(mdb, "SELECT InspectionID FROM Inspections WHERE Upstream_MH = 'MH2'")), dlg.SelectedInspectionID)
        End Using
    End Sub

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function
End Class
