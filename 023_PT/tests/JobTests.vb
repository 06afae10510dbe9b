' One test per job of the Library Agent, through frmMain's own routines.
Imports PT.LorriLia

''' <summary>
''' xUnit runs the tests of one collection one at a time; these share My.Settings, the staging paths
''' file, the settings file and environment variables, so they must not run in parallel.
''' </summary>
<Collection("LibraryAgent")>
Public Class JobTests

    <Fact>
    Public Sub Start_SetsTitleLibraryAndArchive()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Sewer.ptl"))
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Nothing)
        Try
            Assert.StartsWith("LorriLia Library Agent", f.Text)
            Assert.Equal(libFile, f.txtLibrary.Text)
            Assert.Equal(Path.Combine(root, "Archive"), f.txtArchiveDir.Text)
            ' The library name is the file name without its extension: "Sewer.ptl" gives "Sewer".
            Assert.Equal("Sewer", General.gstrLibraryName)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Start_OpensWhereTheWindowWasLeft()
        Dim archive As String = Path.Combine(NewRoot(), "Archive")
        Dim f As frmMain = NewForm("", archive, Nothing)
        ' The location is changed while the form is open and must return on the next form, so it
        ' has to be stored when the form closes.
        f.Location = New Drawing.Point(37, 41)
        f.Close()
        f = NewForm("", archive, Nothing)
        Try
            Assert.Equal(New Drawing.Point(37, 41), f.Location)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Start_ReadsTheDefaultOfASettingNeverSet()
        ' Deleting user.config and reloading puts every setting back to its default; the second
        ' Reload re-reads whatever is on disk after the form closed, so "Year" must survive that
        ' round trip.
        File.Delete(SettingsFile)
        Global.My.MySettings.Default.Reload()
        NewForm("", Path.Combine(NewRoot(), "Archive"), Nothing).Close()
        Global.My.MySettings.Default.Reload()
        Assert.Equal("Year", Global.My.MySettings.Default.GroupChronoLevel)
    End Sub

    <Fact>
    Public Sub StagingPaths_SavedOnCloseAndReadAtStart()
        Dim root As String = NewRoot()
        Dim staging As String = Path.Combine(root, "Staging")
        Dim f As frmMain = NewForm("", Path.Combine(root, "Archive"), staging)
        f.Close()
        ' True keeps the staging paths file the first form wrote on Close; without it NewForm
        ' would delete the file and this form would start with an empty list.
        f = NewForm("", Path.Combine(root, "Archive"), Nothing, True)
        Try
            Dim item As ListViewItem = f.lvwStagingPaths.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = staging)
            Assert.True(item.Checked)
        Finally
            f.lvwStagingPaths.Items.Clear()
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StagingPaths_UncheckingOneKeepsOnlyTheOthersInspections()
        Dim rootA As String = NewRoot(), rootB As String = NewRoot()
        MakeInspection(rootA, "MH1_MH2", "MH1", "MH2", 1)
        MakeInspection(rootB, "MH2_MH3", "MH2", "MH3", 2)
        MakeInspection(rootB, "MH3_MH4", "MH3", "MH4", 3)
        ' The second path's name starts with the first's.
        Directory.Move(Path.Combine(rootB, "Staging"), Path.Combine(rootA, "StagingB"))
        Dim f As frmMain = NewForm("", Path.Combine(rootA, "Archive"), Path.Combine(rootA, "Staging"))
        Try
            Dim b As ListViewItem = f.lvwStagingPaths.Items.Add(Path.Combine(rootA, "StagingB"), Path.Combine(rootA, "StagingB"), "")
            b.Checked = True
            Find(f)
            Assert.Equal(3, f.lvwInspections.Items.Count)
            ' Unchecking StagingB takes its two inspections out and leaves only the one under
            ' Staging.
            b.Checked = False
            Assert.Equal({"MH1_MH2"}, f.lvwInspections.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
            b.Checked = True
            ' Checking StagingB again and running Find restores all three items before the other
            ' path is unchecked.
            Find(f)
            ' Items(0) is Staging, the path NewForm added. Its removal must spare StagingB's items
            ' although ".../Staging" is a textual prefix of ".../StagingB". The names are sorted
            ' because the list order is not part of the check.
            f.lvwStagingPaths.Items(0).Checked = False
            Assert.Equal({"MH2_MH3", "MH3_MH4"}, f.lvwInspections.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(t) t).ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Library_ChosenKeptAndCleared()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim f As frmMain = NewForm("", Path.Combine(root, "Archive"), Nothing)
        Try
            ' Setting the text alone must store the library in both MRULibrary and
            ' gstrLibraryDBPath.
            f.txtLibrary.Text = libFile
            Assert.Equal(libFile, Global.My.MySettings.Default.MRULibrary)
            Assert.Equal(libFile, General.gstrLibraryDBPath)
            Invoke(f, "mnuClearLibraryField_Click", f, EventArgs.Empty)
            Assert.Equal("", Global.My.MySettings.Default.MRULibrary)
            Assert.True(Global.My.MySettings.Default.NoLibrary)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Archive_CopyClearPaste()
        Dim root As String = NewRoot()
        Dim archive As String = Path.Combine(root, "Archive")
        Dim f As frmMain = NewForm("", archive, Nothing)
        Try
            ' Copy runs while the box still holds the archive path, so the paste after clearing
            ' must bring back that exact path.
            Invoke(f, "mnuTextCopy_Click", f, EventArgs.Empty)
            Invoke(f, "mnuClearArchiveField_Click", f, EventArgs.Empty)
            Assert.Equal("", f.txtArchiveDir.Text)
            Invoke(f, "mnuTextPaste_Click", f, EventArgs.Empty)
            Assert.Equal(archive, f.txtArchiveDir.Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Archive_RightClickShowsCopyPaste()
        Dim f As frmMain = NewForm("", Path.Combine(NewRoot(), "Archive"), Nothing)
        Try
            ' Were Mono's own text-box menu shown, its loop would hold the test: emptied as it pops up, it returns at once.
            AddHandler CType(GetField(f.txtArchiveDir, "menu"), ContextMenu).Popup, Sub(s, e) CType(s, ContextMenu).MenuItems.Clear()
            ' WndProc is protected, so it is reached through the reflection helper; the message
            ' goes straight to the box with its own handle and -1, and the form's copy-and-paste
            ' menu must then be visible.
            Invoke(f.txtArchiveDir, "WndProc", Message.Create(f.txtArchiveDir.Handle, &H7B, f.txtArchiveDir.Handle, New IntPtr(-1)))
            Assert.True(f.cmnuText.Visible)
        Finally
            f.cmnuText.Close()
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Find_ByMostCommonTemplate()
        Dim root As String = NewRoot()
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        MakeInspection(root, "MH2_MH3", "MH2", "MH3", 2)
        Directory.CreateDirectory(Path.Combine(root, "Staging", "Other"))
        ' Two NASSCOv6.ptd files against one Other.ptd: the filter must pick the template found
        ' most often and list both templates, and Find must list only the two NASSCOv6
        ' inspections.
        File.Copy(Template, Path.Combine(root, "Staging", "Other", "Other.ptd"))
        Dim f As frmMain = NewForm("", Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            Assert.Equal("NASSCOv6", f.cboTemplateFilter.Text)
            Assert.Equal(2, f.cboTemplateFilter.Items.Count)
            Find(f)
            Assert.Equal({"MH1_MH2", "MH2_MH3"}, f.lvwInspections.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(s) s).ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StatusRefresh_NewAndAddedByKeyFields()
        Dim root As String = NewRoot()
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        MakeInspection(root, "MH2_MH3", "MH2", "MH3", 2)
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        ' This library run shares Upstream_MH, Downstream_MH and Date with MH1_MH2 but has a
        ' different Street, so MH1_MH2 still counts as Added; MH2_MH3 matches nothing and stays
        ' New, Not Archived and Ready To Transfer.
        Exec(libFile, "INSERT INTO Runs (Upstream_MH, Downstream_MH, [Date], Street) VALUES ('MH1', 'MH2', #2024-03-01#, 'Other St')")
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            Find(f)
            Assert.Equal("Added", Status(f, "MH1_MH2", "LibraryStatus"))
            Assert.Equal("Will Not Transfer (In Library)", Status(f, "MH1_MH2", "TransferStatus"))
            Assert.Equal("New", Status(f, "MH2_MH3", "LibraryStatus"))
            Assert.Equal("Not Archived", Status(f, "MH2_MH3", "ArchiveStatus"))
            Assert.Equal("Ready To Transfer", Status(f, "MH2_MH3", "TransferStatus"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Transfer_CopiesToArchiveAndAddsToLibrary()
        Dim root As String = NewRoot()
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        MakeInspection(root, "MH2_MH3", "MH2", "MH3", 2)
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim log As String = Path.Combine(root, "Programs.log")
        ' Each test sets a fresh log path, so a log left by an earlier test cannot satisfy the
        ' wait below.
        Environment.SetEnvironmentVariable("PROGRAMS_LOG", log)
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            ' NewForm does not reset this setting, so it is set here and put back in Finally;
            ' otherwise later tests would launch the viewer.
            Global.My.MySettings.Default.AutoLaunchView = True
            f.gstrPTViewPath = Path.Combine(ProgramsFolder, "LorriLiaView.exe")
            Find(f)
            Assert.True(f.cmdCopy.Enabled)
            f.cmdCopy.PerformClick()
            ' The transfer counts as finished only when the worker is idle and mbInProcess is
            ' False; waiting on one of them alone could read results too early.
            Pump(Function() Not f.wrkProcess.IsBusy AndAlso Not CBool(GetField(f, "mbInProcess")))
            Assert.True(File.Exists(Path.Combine(root, "Archive", "MH1_MH2", "NASSCOv6.ptd")))
            ' CopyLog.txt is written into the staging folder before the copy, so finding it in the
            ' archive shows that it travelled with the folder.
            Assert.True(File.Exists(Path.Combine(root, "Archive", "MH2_MH3", "CopyLog.txt")))
            Assert.Equal(2L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Runs")))
            ' Both inspection files use RunID 1; the subqueries count only detail and attachment
            ' rows whose RunID exists in the library's Runs, which should be two of each for the
            ' two runs.
            Assert.Equal(2L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Details WHERE RunID IN (SELECT RunID FROM Runs)")))
            Assert.Equal("Added", Status(f, "MH2_MH3", "LibraryStatus"))
            Assert.Equal("2 inspections added", f.pnlInspCount.Text)
            Pump(Function() File.Exists(log), 10)
            ' Once the transfer ends with AutoLaunchView on, the viewer must have been started on
            ' the library with /A.
            Assert.Contains("LorriLiaView.exe " & libFile & " /A", File.ReadAllText(log))
            Assert.Equal(2L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Attachments WHERE RunID IN (SELECT RunID FROM Runs)")))
        Finally
            Global.My.MySettings.Default.AutoLaunchView = False
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Transfer_AutoDeleteKeepsAnOldInspectionThatWasNotArchived()
        ' Two staging paths each hold an eight-day-old MH1_MH2; with Leave, only the first is archived.
        Dim root As String = NewRoot()
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        Directory.Move(Path.Combine(root, "Staging"), Path.Combine(root, "StagingA"))
        ' MakeInspection creates root\Staging again, so this second MH1_MH2 has the same folder
        ' name as the one moved to StagingA, and both aim at Archive\MH1_MH2.
        Dim other As String = MakeInspection(root, "MH1_MH2", "MH9", "MH10", 9)
        For Each folder As String In {Path.Combine(root, "StagingA", "MH1_MH2"), Path.GetDirectoryName(other)}
            ' Eight days against DeleteAfter = 7 below: 8 > 7, so a folder that was archived is
            ' old enough to be deleted.
            Directory.SetLastWriteTime(folder, DateTime.Now.AddDays(-8))
        Next
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Path.Combine(root, "StagingA"))
        Try
            f.lvwStagingPaths.Items.Add(Path.Combine(root, "Staging"), Path.Combine(root, "Staging"), "").Checked = True
            ' These are changed after NewForm, which resets them; ProcessItem reads the transfer
            ' behaviour and the delete settings again for each item.
            Global.My.MySettings.Default.TransferBehavior = General.TransferBehavior.Leave
            Global.My.MySettings.Default.AutoDelete = True
            Global.My.MySettings.Default.DeleteAfter = 7
            Find(f)
            f.cmdCopy.PerformClick()
            Pump(Function() Not f.wrkProcess.IsBusy AndAlso Not CBool(GetField(f, "mbInProcess")))
            ' With Leave, whichever MH1_MH2 comes second finds Archive\MH1_MH2 already there, so
            ' it is neither copied nor added, and the library holds one run.
            Assert.Equal(1L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Runs")))
            Dim archived As String = CStr(Scalar(libFile, "SELECT Upstream_MH FROM Runs"))
            ' The processing order is not fixed, so the archived run's Upstream_MH tells which
            ' staging copy was left behind; that copy must survive because auto-delete runs only
            ' after a successful copy.
            Dim notArchived As String = If(archived = "MH1", other, Path.Combine(root, "StagingA", "MH1_MH2", "NASSCOv6.ptd"))
            Assert.True(File.Exists(notArchived))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Transfer_WithTheArchiveClearedAddsWhatWentToTheLibraryFolder()
        ' The archive box held the library's folder at Find and was cleared before the transfer.
        Dim root As String = NewRoot()
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, root, Path.Combine(root, "Staging"))
        Try
            Find(f)
            ' With the box empty, the copy goes to the library's folder (root here), and the
            ' archive check made before the library update looks there too; the run must still
            ' reach the library.
            Invoke(f, "mnuClearArchiveField_Click", f, EventArgs.Empty)
            f.cmdCopy.PerformClick()
            Pump(Function() Not f.wrkProcess.IsBusy AndAlso Not CBool(GetField(f, "mbInProcess")))
            Assert.True(File.Exists(Path.Combine(root, "MH1_MH2", "NASSCOv6.ptd")))
            Assert.Equal(1L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Runs")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CreateLibraryFromStaging()
        Dim root As String = NewRoot()
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        Dim libFile As String = Path.Combine(root, "New.ptl")
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            Find(f)
            ' The library box names New.ptl, which does not exist yet; that path must be returned,
            ' and the file must hold no runs after the strip while keeping DuplicateKeyMainFields
            ' in Variables.
            Assert.Equal(libFile, CStr(Invoke(f, "MakeLibraryFromStaging", False)))
            Assert.True(File.Exists(libFile))
            Assert.Equal(0L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Runs")))
            Assert.Equal("Upstream_MH;Downstream_MH;Date", CStr(Scalar(libFile, "SELECT VariableValue FROM Variables WHERE VariableName = 'DuplicateKeyMainFields'")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CreateLibraryFromStaging_NoLibraryWhenTheStripFails()
        ' The inspection file lacks AdditionalData, a table the strip empties.
        Dim root As String = NewRoot()
        ' The strip's first DELETE fails on the missing table and the error is passed up, so no
        ' file takes the library's name and an empty string is returned.
        Exec(MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1), "DROP TABLE AdditionalData")
        Dim libFile As String = Path.Combine(root, "New.ptl")
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            Find(f)
            Assert.Equal("", CStr(Invoke(f, "MakeLibraryFromStaging", False)))
            Assert.False(File.Exists(libFile))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Merge_AddsOnlyMissingInspections()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Exec(libFile, "INSERT INTO Runs (Upstream_MH, Downstream_MH, [Date]) VALUES ('MH1', 'MH2', #2024-03-01#)")
        Dim other As String = MakeLibrary(Path.Combine(root, "Other.ptl"))
        Exec(other, "INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH, [Date]) VALUES (7, 'MH1', 'MH2', #2024-03-01#)")
        ' Of the two runs offered, RunID 7 repeats the library's MH1-MH2 on the same date and must
        ' be skipped, while RunID 8 (MH5-MH6) is new: 1 existing + 1 added = 2.
        Exec(other, "INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH, [Date]) VALUES (8, 'MH5', 'MH6', #2024-03-05#)")
        Exec(other, "INSERT INTO Details (RunID, ConditionCode) VALUES (8, 'CL')")
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Nothing)
        Try
            ' The private flag is set through reflection before the merge routine is called
            ' directly.
            SetField(f, "mbDBQuickCompare", True)
            Invoke(f, "AddToLibraryADO", other, libFile, Globals.DatabaseType.AccessFileType)
            Assert.Equal(2L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Runs")))
            ' The Details row of RunID 8 must arrive linked to the MH5 run in the library.
            Assert.Equal("CL", CStr(Scalar(libFile, "SELECT d.ConditionCode FROM Details d INNER JOIN Runs r ON d.RunID = r.RunID WHERE r.Upstream_MH = 'MH5'")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateStructure_CopiesLibraryIntoNewStructure()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Exec(libFile, "INSERT INTO Runs (Upstream_MH, Downstream_MH, [Date]) VALUES ('MH1', 'MH2', #2024-03-01#)")
        Dim structFile As String = MakeLibrary(Path.Combine(root, "Structure.ptl"))
        ' The target gets an extra Runs column, yet the library's row must still copy across into
        ' it.
        Exec(structFile, "ALTER TABLE Runs ADD COLUMN Inspector_Notes TEXT(50)")
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Nothing)
        Try
            SetField(f, "mbDBQuickCompare", True)
            ' With both flags on, libFile's data must go into structFile; afterwards
            ' mbIncompatibleTemplates must be False and mstrInspectionAddError empty.
            SetField(f, "mbStructureOnly", True)
            Invoke(f, "AddToLibraryADO", libFile, structFile, Globals.DatabaseType.AccessFileType)
            Assert.False(CBool(GetField(f, "mbIncompatibleTemplates")))
            Assert.Equal("MH2", CStr(Scalar(structFile, "SELECT Downstream_MH FROM Runs")))
            Assert.Equal("", CStr(GetField(f, "mstrInspectionAddError")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Undo_ListsBackupsOfTheLibrary()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        ' A backup is the library's full name with ".backup" and a time stamp appended; the list
        ' shows only the file name, and SelectedBackupPath gives the full path back.
        File.Copy(libFile, libFile & ".backup03-01-2024 10 20 30")
        Using u As New UndoLibrary()
            u.FullPathToLibrary = libFile
            u.Show()
            Application.DoEvents()
            Assert.Equal({"Lib.ptl.backup03-01-2024 10 20 30"}, u.lvwBackup.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
            u.lvwBackup.Items(0).Selected = True
            Assert.Equal(libFile & ".backup03-01-2024 10 20 30", u.SelectedBackupPath)
        End Using
    End Sub

    <Fact>
    Public Sub AddField_AddsColumnAndPickList()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Nothing)
        Try
            Using a As New frmAddField()
                a.Show()
                a.txtFieldName.Text = "Crew"
                a.txtFieldValues.Text = "Day" & vbNewLine & "Night"
                ' frmAddField is given no library; it works on the one the main form opened with
                ' libFile.
                a.cmdAdd.PerformClick()
                Assert.Equal(DialogResult.OK, a.DialogResult)
            End Using
            ' COUNT(Crew) fails unless the column exists, and it counts only non-null values, so 0
            ' shows the column was added with no values in existing rows.
            Assert.Equal(0L, CLng(Scalar(libFile, "SELECT COUNT(Crew) FROM Runs")))
            ' The two lines "Day" and "Night" are stored as "Day;||;Night;||".
            Assert.Equal("Day;||;Night;||", CStr(Scalar(libFile, "SELECT FieldValue FROM FieldValues WHERE FieldName = 'Crew'")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AddField_TypedValuesStoredInTheOrderTyped()
        Dim libFile As String = MakeLibrary(Path.Combine(NewRoot(), "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, "", Nothing)
        Try
            Using a As New frmAddField()
                a.Show()
                a.txtFieldName.Text = "Shift"
                ' Typed as Mono's X11 driver hands keys to the box: one WM_CHAR each, Enter as CR.
                For Each c As Char In "Day" & vbCr & "Night"
                    ' Enter arrives as a lone CR with no LF, yet the stored list must equal the
                    ' one built from text joined with vbNewLine.
                    Invoke(a.txtFieldValues, "WndProc", Message.Create(a.txtFieldValues.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero))
                Next
                a.cmdAdd.PerformClick()
            End Using
            Assert.Equal("Day;||;Night;||", CStr(Scalar(libFile, "SELECT FieldValue FROM FieldValues WHERE FieldName = 'Shift'")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AddField_DoubleNumberKeepsFractions()
        Dim libFile As String = MakeLibrary(Path.Combine(NewRoot(), "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, "", Nothing)
        Try
            Using a As New frmAddField()
                a.Show()
                a.txtFieldName.Text = "Depth"
                a.cboDataType.Text = "Number"
                ' Number with the Double size must give a column that keeps fractions.
                a.cboSizeNumber.Text = "Double"
                a.cmdAdd.PerformClick()
                Assert.Equal(DialogResult.OK, a.DialogResult)
            End Using
            Exec(libFile, "INSERT INTO Runs (Upstream_MH, Depth) VALUES ('MH1', 2.75)")
            ' 2.75 is exact in binary (11/4), so an exact equality check on the double is
            ' meaningful.
            Assert.Equal(2.75, CDbl(Scalar(libFile, "SELECT Depth FROM Runs WHERE Upstream_MH = 'MH1'")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AddField_ColumnNotMadeAddsNoPickList()
        Dim libFile As String = MakeLibrary(Path.Combine(NewRoot(), "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, "", Nothing)
        Try
            Using a As New frmAddField()
                a.Show()
                ' Street already exists in Runs (MakeInspection writes to it), so no column is
                ' made, and no pick list row may be written either.
                a.txtFieldName.Text = "Street"
                a.txtFieldValues.Text = "Main St"
                a.cmdAdd.PerformClick()
            End Using
            Assert.Equal(0L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM FieldValues WHERE FieldName = 'Street'")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Options_SavedWithKeyFieldsWrittenToLibrary()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Nothing)
        Try
            ' Set before the dialog opens, so the dialog shows Leave and OK must keep it.
            Global.My.MySettings.Default.TransferBehavior = General.TransferBehavior.Leave
            Using o As New frmOptions()
                o.Show()
                Application.DoEvents()
                o.lvwFields.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "Street").Checked = True
                o.chkAutoDelete.Checked = True
                o.txtDeleteAfter.Text = "30"
                o.OK_Button.PerformClick()
            End Using
            Assert.Equal(CInt(General.TransferBehavior.Leave), Global.My.MySettings.Default.TransferBehavior)
            Assert.True(Global.My.MySettings.Default.AutoDelete)
            Assert.Equal(30, Global.My.MySettings.Default.DeleteAfter)
            ' The key fields are stored separated by semicolons, in an order the check does not
            ' rely on, so they are sorted; Street joins Upstream_MH, Downstream_MH and Date.
            Assert.Equal({"Date", "Downstream_MH", "Street", "Upstream_MH"}, CStr(Scalar(libFile, "SELECT VariableValue FROM Variables WHERE VariableName = 'DuplicateKeyMainFields'")).Split(";"c).OrderBy(Function(x) x).ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Options_TypeWithoutPrimaryKeyListsItsFieldsAfterATypeWithOne()
        Dim root As String = NewRoot()
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Exec(libFile, "DROP TABLE Runs")
        ' Runs gets a primary key on Upstream_MH and Downstream_MH, while Manholes below has none.
        Exec(libFile, "CREATE TABLE Runs (RunID INTEGER, Upstream_MH TEXT(50), Downstream_MH TEXT(50), Street TEXT(64), PRIMARY KEY (Upstream_MH, Downstream_MH))")
        Exec(libFile, "DROP TABLE Manholes")
        Exec(libFile, "CREATE TABLE Manholes (MHID INTEGER, Manhole_Number TEXT(50), Street TEXT(64))")
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Nothing)
        Try
            Using o As New frmOptions()
                o.Show()
                Application.DoEvents()
                ' For the first inspection type the field list starts disabled; choosing the
                ' second must enable it and fill it from Manholes with Manhole_Number and Street
                ' but not MHID.
                Assert.False(o.lvwFields.Enabled)
                o.cboInspectionType.SelectedIndex = 1
                Assert.True(o.lvwFields.Enabled)
                Assert.Equal({"Manhole_Number", "Street"}, o.lvwFields.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(x) x).ToArray())
            End Using
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Options_MySQLTestReachesServer()
        ' Only these two settings are set here; the server named by the Fixture values must be
        ' running for the test to pass.
        Global.My.MySettings.Default.MySQLServer = MySqlServer
        Global.My.MySettings.Default.MySQLDatabase = MySqlDatabase
        Using o As New frmOptions()
            o.Show()
            Application.DoEvents()
            Invoke(o, "cmdTestConnection_Click", o, EventArgs.Empty)
            Assert.Equal("Connection successfully established.", o.txtResponse.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ContextMenu_RestoreToNewAndOpenFolderAndSort()
        Dim root As String = NewRoot()
        Dim ptd As String = MakeInspection(root, "MH2_MH3", "MH2", "MH3", 2)
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        ' A CopyLog.txt in the staging folder makes MH2_MH3 read as previously copied.
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(ptd), "CopyLog.txt"), "copied")
        Dim log As String = Path.Combine(root, "Programs.log")
        Environment.SetEnvironmentVariable("PROGRAMS_LOG", log)
        ' ProgramsFolder goes first on PATH, joined with ':', so programs started by name are
        ' found there.
        Environment.SetEnvironmentVariable("PATH", ProgramsFolder & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim f As frmMain = NewForm(MakeLibrary(Path.Combine(root, "Lib.ptl")), Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            Find(f)
            ' Clicking column 0 sorts by name, which puts MH1_MH2 at index 0 and MH2_MH3 at index
            ' 1, the item selected below.
            Invoke(f, "lvwInspections_ColumnClick", f, New ColumnClickEventArgs(0))
            Assert.Equal("MH1_MH2", f.lvwInspections.Items(0).Text)
            Assert.Equal("Will Not Transfer (Previously Copied)", Status(f, "MH2_MH3", "TransferStatus"))
            f.lvwInspections.Items(1).Selected = True
            ' Restore to new must make the previously copied inspection Ready To Transfer again.
            Invoke(f, "mnuRestoreToNew_Click", f, EventArgs.Empty)
            Assert.Equal("Ready To Transfer", Status(f, "MH2_MH3", "TransferStatus"))
            Invoke(f, "mnuOpenInspectionFolder_Click", f, EventArgs.Empty)
            Pump(Function() File.Exists(log), 10)
            ' The program that opens folders must have been called with this inspection's folder.
            Assert.Contains(Path.GetDirectoryName(ptd), File.ReadAllText(log))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Help_LogAndAbout()
        Dim root As String = NewRoot()
        Dim log As String = Path.Combine(root, "Programs.log")
        Environment.SetEnvironmentVariable("PROGRAMS_LOG", log)
        Environment.SetEnvironmentVariable("PATH", ProgramsFolder & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim f As frmMain = NewForm("", Path.Combine(root, "Archive"), Nothing)
        Try
            ' The log is opened by file name through a program found on PATH.
            Invoke(f, "mnuHelpShellLogFlow_Click", f, EventArgs.Empty)
            Pump(Function() File.Exists(log), 10)
            Assert.Contains("LorriLia Library Agent Application Flow.log", File.ReadAllText(log))
            ' DraneDex is opened in AboutMode and must become visible.
            Using d As New DraneDex()
                d.AboutMode = True
                d.Show()
                Application.DoEvents()
                Assert.True(d.Visible)
            End Using
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Help_AdvancedSettingsOpensTheSavedSettingsFile()
        Dim root As String = NewRoot()
        Dim log As String = Path.Combine(root, "Programs.log")
        Environment.SetEnvironmentVariable("PROGRAMS_LOG", log)
        Environment.SetEnvironmentVariable("PATH", ProgramsFolder & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' A first form is opened and closed so that saved settings are on disk before the second
        ' form opens them.
        NewForm("", Path.Combine(root, "Archive"), Nothing).Close()
        Dim f As frmMain = NewForm("", Path.Combine(root, "Archive"), Nothing)
        Try
            Invoke(f, "mnuHelpSettings_Click", f, EventArgs.Empty)
            Pump(Function() File.Exists(log), 10)
            ' Single requires exactly one launch; the text after "notepad.exe " is the path that
            ' was opened, and that file must hold the MRUArchiveDir setting.
            Dim opened As String = File.ReadAllLines(log).Single().Substring("notepad.exe ".Length)
            Assert.Contains("<setting name=""MRUArchiveDir""", File.ReadAllText(opened))
        Finally
            f.Close()
        End Try
    End Sub
End Class
