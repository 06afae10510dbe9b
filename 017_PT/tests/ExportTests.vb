' These tests export a fixture LorriLia file through NASSCOExchange into exchange databases, then
' query the output to check inspections, conditions, laterals, media, manholes and time codes.
' Each test builds its fixture and sets the target version, source and destination paths on a new
' exchanger. It then calls Export, which starts a PLACP or MACP export and blocks until
' InspectionsExchanged fires. The assertions run only after the Using block has disposed the
' exchanger.
Imports PT.NASSCO

''' <summary>Exports of a LorriLia file into NASSCO exchange files.</summary>
Public Class ExportTests

    ''' <summary>Runs an export through NASSCOExchange and waits for InspectionsExchanged.</summary>
    Friend Shared Sub Export(nx As NASSCOExchange, macp As Boolean)
        Dim done As Boolean
        ' The lambda ignores its arguments and only sets the captured local, so any raise of
        ' InspectionsExchanged ends the wait below.
        AddHandler nx.InspectionsExchanged, Sub(p, a) done = True
        If macp Then nx.MACPExport() Else nx.PLACPExport()
        Dim t = Now
        ' The loop polls for up to 60 seconds. DoEvents processes pending window messages so a
        ' completion delivered through the message loop can run, and Sleep keeps the loop from
        ' spinning.
        While Not done AndAlso (Now - t).TotalSeconds < 60
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' If the event never fires within the time limit, the test fails here rather than hanging.
        Assert.True(done, "the export did not finish")
    End Sub

    Private Shared Function ExportPipes(dir As String, version As Single, ParamArray skips As String()) As String
        Dim ptd = FullLorriLiaFile(dir)
        File.WriteAllText(Path.Combine(dir, "run1.mpg"), "video")
        ' This points run 1 at the dummy video just written, which is the only source for the
        ' Video_Name checked in the first test.
        Exec(ptd, "UPDATE Runs SET MPEGPath = '" & Path.Combine(dir, "run1.mpg") & "' WHERE RunID = 1")
        Dim mdb = Path.Combine(dir, "Out.mdb")
        Using nx As New NASSCOExchange
            nx.ExportVersionTarget = version
            nx.LorriLiaDBPath = ptd
            nx.PACPorLACP_DBPath = mdb
            ' Skips are read as pairs of list index and value. An odd count makes skips(i + 1) run
            ' past the end.
            For i = 0 To skips.Length - 1 Step 2
                nx.InspectionListSkip(CInt(skips(i))) = skips(i + 1)
            Next
            ' False selects PLACPExport, which fills the Inspections and LACP tables that the
            ' callers query.
            Export(nx, False)
        End Using
        Return mdb
    End Function

    <Fact>
    Public Sub Pipes_and_laterals_are_exported_to_a_new_v6_exchange_file()
        Dim mdb = ExportPipes(NewFolder("export"), 6)
        Assert.Equal("6.0.2", Scalar(mdb, "SELECT Version FROM PACP_Version"))
        Assert.Equal("MH1-MH2;MH2-MH3", Scalar(mdb, "SELECT group_concat(Upstream_MH || '-' || Downstream_MH, ';') FROM Inspections"))
        ' Only Ann's conditions are taken, in ConditionID order, so the expected list runs from
        ' the starting AMH to the closing AMH of one inspection.
        Assert.Equal("AMH,MWL,CL,AMH", Scalar(mdb, "SELECT group_concat(PACP_Code) FROM (SELECT PACP_Code FROM Conditions c JOIN Inspections i ON c.InspectionID = i.InspectionID WHERE Surveyed_By = 'Ann' ORDER BY ConditionID)"))
        Assert.Equal("L1", Scalar(mdb, "SELECT Lateral_Segment_Reference FROM LACP_Inspections"))
        Assert.Equal(2L, CLng(Scalar(mdb, "SELECT COUNT(*) FROM LACP_Conditions")))
        Assert.Equal("run1.mpg", Scalar(mdb, "SELECT Video_Name FROM Media_Inspections m JOIN Inspections i ON m.InspectionID = i.InspectionID WHERE Upstream_MH = 'MH1'"))
    End Sub

    ' A partial export leaves out the inspections that validation found invalid.
    <Fact>
    Public Sub A_partial_export_skips_the_listed_inspections()
        ' Index 2 gets "|2|" and index 4 gets "|7|". The test expects this to leave only MH1-MH2
        ' and no lateral inspections.
        Dim mdb = ExportPipes(NewFolder("exportskip"), 6, "2", "|2|", "4", "|7|")
        Assert.Equal("MH1-MH2", Scalar(mdb, "SELECT group_concat(Upstream_MH || '-' || Downstream_MH, ';') FROM Inspections"))
        Assert.Equal(0L, CLng(Scalar(mdb, "SELECT COUNT(*) FROM LACP_Inspections")))
    End Sub

    <Fact>
    Public Sub An_export_to_v4_4_uses_that_template()
        ' 4.4F is a Single literal, matching the Single parameter of ExportPipes.
        Dim mdb = ExportPipes(NewFolder("exportv44"), 4.4F)
        Assert.Equal("4.4.2", Scalar(mdb, "SELECT Version FROM PACP_Version"))
        Assert.Equal(2L, CLng(Scalar(mdb, "SELECT COUNT(*) FROM Inspections")))
    End Sub

    <Fact>
    Public Sub Manholes_are_exported_with_their_pipe_connections()
        Dim dir = NewFolder("exportmh")
        Dim ptd = FullLorriLiaFile(dir)
        Dim mdb = Path.Combine(dir, "MH.mdb")
        Using nx As New NASSCOExchange
            nx.ExportVersionTarget = 6
            nx.LorriLiaDBPath = ptd
            nx.MACPDBPath = mdb
            ' An abort of an earlier run does not stop this one.
            nx.Abort()
            Export(nx, True)
        End Using
        Assert.Equal("MH9", Scalar(mdb, "SELECT Manhole_Number FROM MH_Inspections"))
        ' Ordering by Pipe_Number puts the In connection before the Out connection.
        Assert.Equal("In|PVC|8.0;Out|VCP|10.0", Scalar(mdb, "SELECT group_concat(Direction || '|' || Material || '|' || Height, ';') FROM (SELECT * FROM MH_Connections ORDER BY Pipe_Number)"))
        Assert.Equal(1L, CLng(Scalar(mdb, "SELECT COUNT(*) FROM MH_Connections c JOIN MH_Inspections i ON c.InspectionID = i.InspectionID WHERE c.Pipe_Number = 2")))
    End Sub

    ' Frame 1790 at 29.97 frames a second is 59.7 s, which carries into the minute: 000100.
    <Fact>
    Public Sub A_condition_time_just_under_a_minute_is_written_as_one_minute()
        Dim dir = NewFolder("exportvcr")
        Dim ptd = LorriLiaFile(dir)
        Exec(ptd, "UPDATE Details SET VideoFrameNumber = 1790 WHERE DetailID = 3")
        Dim mdb = Path.Combine(dir, "Out.mdb")
        Using nx As New NASSCOExchange
            nx.ExportVersionTarget = 6
            ' With time codes on, detail 3's frame number becomes the VCR_Time of the CL condition
            ' checked below.
            nx.ExportTimeCode = True
            nx.LorriLiaDBPath = ptd
            nx.PACPorLACP_DBPath = mdb
            Export(nx, False)
        End Using
        Assert.Equal("000100", Scalar(mdb, "SELECT VCR_Time FROM Conditions WHERE PACP_Code = 'CL'"))
    End Sub
End Class
