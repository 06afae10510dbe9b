' The rules the jobs rest on: duplicates by key fields, the transfer behaviours, the auto-delete
' age rule and the library type kept by Options.
Imports PT.LorriLia

<Collection("LibraryAgent")>
Public Class RuleTests

    ''' <summary>
    ''' Builds the key list DuplicateFound takes; each name given, even an empty one, becomes one
    ''' entry, in order.
    ''' </summary>
    Private Shared Function Keys(ParamArray names() As String) As Specialized.StringCollection
        Dim sc As New Specialized.StringCollection()
        sc.AddRange(names)
        Return sc
    End Function

    <Fact>
    Public Sub DuplicateFound_ComparesKeyFieldsOnly()
        ' The inspection holds run 1 on MH1 to MH2 and run 2 from MH9 with a NULL downstream
        ' manhole. The library holds run 5 on the same manholes but with its own Date and Street,
        ' and run 6, which matches run 2 including the NULL.
        Dim root As String = NewRoot()
        Dim ptd As String = MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        Exec(ptd, "INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH) VALUES (2, 'MH9', NULL)")
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Exec(libFile, "INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH, [Date], Street) VALUES (5, 'MH1', 'MH2', #2024-03-01#, 'Other St')")
        Exec(libFile, "INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH) VALUES (6, 'MH9', NULL)")
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Nothing)
        Dim con As ADODB.Connection = General.ConnectionADO(ptd, True)
        Dim rs As New ADOR.Recordset
        Try
            ' The library connection is set before DuplicateFound is called and is closed in
            ' Finally with the other handles.
            General.gconLibraryADO = General.ConnectionADO(libFile, False)
            ' Ordered by RunID, so the recordset starts on run 1 and the MoveNext below lands on
            ' run 2.
            rs.Open("SELECT * FROM Runs ORDER BY RunID", con, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            ' The arguments sit in an array because MethodInfo.Invoke copies ByRef results back
            ' into it. The fifth slot starts at 0 and afterwards holds the matching library RunID,
            ' 5 for run 1. The calls through Invoke below check only the returned Boolean.
            Dim args() As Object = {rs, Keys("Upstream_MH", "Downstream_MH", "Date"), "SELECT * FROM Runs", "RunID", 0L}
            Dim m = GetType(frmMain).GetMethod("DuplicateFound", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Assert.True(CBool(m.Invoke(f, args)))
            Assert.Equal(5L, CLng(args(4)))
            ' Street alone does not match, and a key list of empty names matches nothing either.
            Assert.False(CBool(Invoke(f, "DuplicateFound", rs, Keys("Street"), "SELECT * FROM Runs", "RunID", 0L)))
            Assert.False(CBool(Invoke(f, "DuplicateFound", rs, Keys("", ""), "SELECT * FROM Runs", "RunID", 0L)))
            rs.MoveNext()
            ' Run 2 matches run 6 although both have NULL in Downstream_MH, so NULL key values
            ' compare as equal here.
            args = {rs, Keys("Upstream_MH", "Downstream_MH"), "SELECT * FROM Runs", "RunID", 0L}
            Assert.True(CBool(m.Invoke(f, args)))
            Assert.Equal(6L, CLng(args(4)))
        Finally
            rs.Close()
            con.Close()
            General.gconLibraryADO.Close()
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' For a run whose folder already exists under Archive, each behaviour maps to one
    ''' TransferStatus text, while ArchiveStatus reads Archived in every case.
    ''' </summary>
    <Theory>
    <InlineData(General.TransferBehavior.Ask, "Ready To Transfer (Prompt to Overwrite)")>
    <InlineData(General.TransferBehavior.Overwrite, "Ready To Transfer (Overwrite)")>
    <InlineData(General.TransferBehavior.Leave, "Will Not Transfer (In Archive)")>
    Public Sub TransferStatus_OfArchivedInspection_FollowsBehaviour(behaviour As Integer, expected As String)
        Dim root As String = NewRoot()
        MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        Directory.CreateDirectory(Path.Combine(root, "Archive", "MH1_MH2"))
        Dim f As frmMain = NewForm(MakeLibrary(Path.Combine(root, "Lib.ptl")), Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            ' The setting is shared My.Settings state, so each test that depends on it sets it
            ' before Find.
            Global.My.MySettings.Default.TransferBehavior = behaviour
            Find(f)
            Assert.Equal("Archived", Status(f, "MH1_MH2", "ArchiveStatus"))
            Assert.Equal(expected, Status(f, "MH1_MH2", "TransferStatus"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Transfer_Leave_KeepsExistingArchiveCopyAndLibrary()
        Dim root As String = NewRoot()
        Dim ptd As String = MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        Dim archived As String = Path.Combine(root, "Archive", "MH1_MH2")
        Directory.CreateDirectory(archived)
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            Global.My.MySettings.Default.TransferBehavior = General.TransferBehavior.Leave
            Find(f)
            ' With Leave, processing the one listed item copies no .ptd into the existing archive
            ' folder. It writes no CopyLog.txt beside the inspection, and the library keeps zero
            ' runs.
            Invoke(f, "ProcessItem", f.lvwInspections.Items(0))
            Assert.False(File.Exists(Path.Combine(archived, "NASSCOv6.ptd")))
            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(ptd), "CopyLog.txt")))
            Assert.Equal(0L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Runs")))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>A staging folder is deleted only when its age in days is above DeleteAfter.</summary>
    <Theory>
    <InlineData(-1, False)>
    <InlineData(0, True)>
    Public Sub AutoDelete_RemovesStagingFolderOnlyPastTheAge(deleteAfter As Integer, kept As Boolean)
        Dim root As String = NewRoot()
        Dim ptd As String = MakeInspection(root, "MH1_MH2", "MH1", "MH2", 1)
        Dim libFile As String = MakeLibrary(Path.Combine(root, "Lib.ptl"))
        Dim f As frmMain = NewForm(libFile, Path.Combine(root, "Archive"), Path.Combine(root, "Staging"))
        Try
            Global.My.MySettings.Default.TransferBehavior = General.TransferBehavior.Overwrite
            Global.My.MySettings.Default.AutoDelete = True
            ' A staging folder made moments ago is 0 days old. With DeleteAfter -1, 0 > -1, so the
            ' folder is removed and kept is False. With 0, 0 > 0 fails, so the folder stays.
            Global.My.MySettings.Default.DeleteAfter = deleteAfter
            Find(f)
            Invoke(f, "ProcessItem", f.lvwInspections.Items(0))
            Assert.Equal(kept, Directory.Exists(Path.GetDirectoryName(ptd)))
            ' Either way, the inspection is archived and its one run reaches the library.
            Assert.True(File.Exists(Path.Combine(root, "Archive", "MH1_MH2", "NASSCOv6.ptd")))
            Assert.Equal(1L, CLng(Scalar(libFile, "SELECT COUNT(*) FROM Runs")))
        Finally
            ' AutoDelete is turned back off so later tests do not lose their staging folders.
            Global.My.MySettings.Default.AutoDelete = False
            f.Close()
        End Try
    End Sub

    <Theory>
    <InlineData(Globals.DatabaseType.SQLiteFileType)>
    <InlineData(Globals.DatabaseType.SDFFileType)>
    Public Sub Options_OK_KeepsTheLibraryType(type As Integer)
        Dim root As String = NewRoot()
        Dim f As frmMain = NewForm(MakeLibrary(Path.Combine(root, "Lib.ptl")), Path.Combine(root, "Archive"), Nothing)
        Try
            Global.My.MySettings.Default.LibraryType = type
            ' The form is shown and messages are pumped so its load code runs before OK is
            ' clicked. For both types, OK must leave LibraryType as it was.
            Using o As New frmOptions()
                o.Show()
                Application.DoEvents()
                o.OK_Button.PerformClick()
            End Using
            Assert.Equal(type, Global.My.MySettings.Default.LibraryType)
        Finally
            Global.My.MySettings.Default.LibraryType = 0
            f.Close()
        End Try
    End Sub
End Class
