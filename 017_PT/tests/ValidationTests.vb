Imports System.Data
Imports PT.NASSCO

''' <summary>Validation of a LorriLia file, its compliance report and log, and its rules.</summary>
Public Class ValidationTests

    Private Class Result
        Public Validator As NASSCOValidate
        Public Problems As DataTable
    End Class

    ''' <summary>Runs the procedural validation the utility starts and waits for FileValidated.</summary>
    Private Shared Function Validate(ptd As String, Optional proceduralOnly As Boolean = True, Optional macp As Boolean = False, Optional native As Boolean = True) As Result
        Dim done As New Threading.ManualResetEvent(False)
        Dim v As New NASSCOValidate
        AddHandler v.FileValidated, Sub(f, a) done.Set()
        v.LorriLiaNative = native
        v.FileToValidate = ptd
        v.ValidationMajorVersion = 6
        v.NoMessages = True
        v.ProceduralOnly = proceduralOnly
        v.ValidateNASSCOData(macp)
        Dim t = Now
        While Not done.WaitOne(50) AndAlso (Now - t).TotalSeconds < 60
            Application.DoEvents()
        End While
        Assert.True(done.WaitOne(0), "validation did not finish")
        Dim dt = CType(GetType(NASSCOValidate).GetField("mdtDataProblems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(v), DataTable)
        Return New Result With {.Validator = v, .Problems = dt}
    End Function

    Private Shared Function ProblemsOf(r As Result, inspectionId As Long) As String()
        Return r.Problems.Rows.Cast(Of DataRow).Where(Function(d) CLng(d("InspectionID")) = inspectionId).Select(Function(d) d("Description").ToString).ToArray()
    End Function

    <Fact>
    Public Sub Validation_marks_the_faulty_inspection_and_writes_report_and_log()
        Dim ptd = LorriLiaFile(NewFolder("validation"))
        Dim r = Validate(ptd)
        Assert.True(r.Validator.InvalidSource)
        Assert.Equal("|2|", r.Validator.InvalidInspections(2))
        Assert.True(File.Exists(r.Validator.ComplianceReportPath))
        Assert.StartsWith("%PDF", File.ReadAllText(r.Validator.ComplianceReportPath).Substring(0, 4))
        Dim log = File.ReadAllText(r.Validator.ValidationLogFileName)
        Assert.Contains("MH2-MH3 on 02-May-2020", log)
        Assert.DoesNotContain("MH1-MH2", log)
    End Sub

    <Fact>
    Public Sub Procedural_rules_on_good_and_bad_rows()
        Dim ptd = LorriLiaFile(NewFolder("rules"))
        Exec(ptd, "INSERT INTO Runs (RunID, Surveyor_Name, [Date], Upstream_MH, Downstream_MH, [Height_(Diameter)], Width, Shape, Material) VALUES (3,'Cy','2020-05-03','MH3','MH4',12,12,'Circular','VCP');" &
                  "INSERT INTO Details (DetailID, RunID, ConditionCode, Footage) VALUES (10,3,'AMH',0),(12,3,'AMH',50),(13,3,'OBR',60);INSERT INTO Details (DetailID, RunID, ConditionCode, Footage, Percentage) VALUES (11,3,'MWL',0,5);")
        Dim r = Validate(ptd)
        Assert.Empty(ProblemsOf(r, 1))
        Dim bad = ProblemsOf(r, 2)
        Assert.Contains(bad, Function(p) p.Contains("start with an Access Point"))
        Assert.Contains(bad, Function(p) p.Contains("[CC]") AndAlso p.Contains("clock position"))
        Assert.Contains(ProblemsOf(r, 3), Function(p) p.Contains("beyond the ending access point"))
    End Sub

    ' A circular pipe (Shape as the header control, exporter and importer write it) needs
    ' no width, nor a circular manhole connection a Diam_2; a square cover (the template's
    ' Cover_Shape list offers it) is a valid shape. A manhole entered in the MACP header is valid,
    ' whatever the case of its values (Jet compares without case), and so are its exported
    ' connections; a value in no list is not, in the header or in the manhole's own conditions
    ' and connections.
    <Fact>
    Public Sub Circular_pipes_and_connections_need_one_dimension_and_a_square_cover_is_valid()
        Dim dir = NewFolder("circular")
        Dim ptd = FullLorriLiaFile(dir)
        ' A square cover, and a value from each MACP list that the exchange template checks.
        Exec(ptd, "UPDATE Manholes SET Cover_Shape = 'Square', Evidence_Surcharge = 'No', Cover_Insert_Type = 'Plastic', Cover_Frame_Fit = 'Good', " &
             "Hole_Diameter = '<= 1/2 inch (13mm)', Frame_Seal_Inflow = 'Infil Weeper', Chimney_InI = 'None', Cone_Type = 'Flattop', " &
             "Channel_Installed = 'Not Known', Channel_Type = 'Formed', Channel_Exposure = 'Closed', Bench_Lining = 'Epoxy', " &
             "Weather = 'Damp', Location_Code = 'Woods', [Pre-Cleaning] = 'Jetting', Bench_Present = 'Partial', Access_Type = 'Wet Well', " &
             "GPS_Accuracy = 'Nearest Meter', MH_Use = 'Force Main', Potential_for_Runoff = 'Sheeting', Purpose = 'Not known';" &
             "INSERT INTO Manholes (MHID, Manhole_Number, Surveyed_By, [Date], [Time], Weather) VALUES (6,'MH8','Ann','2020-05-04','11:30','Foggy')")
        Assert.DoesNotContain(ProblemsOf(Validate(ptd), 2), Function(p) p.Contains("Pipe Width"))
        Dim r = Validate(ptd, False, True)
        Dim manhole = ProblemsOf(r, 5)
        Assert.DoesNotContain(manhole, Function(p) p.Contains("Diam_2"))
        Assert.Equal({"Invalid MACP Code: 'MWL' (DetailID = 30)", "Connection Pipe #1 (Incoming): Invalid Pipe Connection Material 'PVC'", "Connection Pipe #2 (Outgoing): Invalid Pipe Connection Material 'VCP'"}, manhole.Where(Function(p) p.Contains("Invalid")).ToArray())
        Assert.Contains("Invalid Weather value: 'Foggy'", ProblemsOf(r, 6))
        Dim mdb = Path.Combine(dir, "MH.mdb")
        Using nx As New NASSCOExchange
            nx.ExportVersionTarget = 6
            nx.LorriLiaDBPath = ptd
            nx.MACPDBPath = mdb
            ExportTests.Export(nx, True)
        End Using
        Dim exchange = Validate(mdb, False, True, False)
        Assert.DoesNotContain(exchange.Problems.Rows.Cast(Of DataRow).Select(Function(d) d("Description").ToString), Function(p) p.Contains("Invalid Pipe Direction"))
        Assert.DoesNotContain("Item cannot be found", File.ReadAllText(exchange.Validator.ValidationLogFileName))
    End Sub

    ' The structural pass (through the Jet stand-in) runs beside the procedural one and the
    ' session ends only when both are done.
    <Fact>
    Public Sub Structural_and_procedural_validation_finish_together()
        Dim ptd = LorriLiaFile(NewFolder("validationboth"))
        Exec(ptd, "UPDATE Runs SET Street = '" & New String("S"c, 70) & "' WHERE RunID = 1")
        Dim r = Validate(ptd, False)
        Assert.Equal("|1|2|", r.Validator.InvalidInspections(2))
        Assert.Contains(ProblemsOf(r, 1), Function(p) p.StartsWith("The field [Street] is limited to 64 characters."))
        Dim log = File.ReadAllText(r.Validator.ValidationLogFileName)
        Assert.Contains("Structural Validation", log)
        Assert.Contains("MH2-MH3 on 02-May-2020", log)
    End Sub

    ' An imperial continuous defect of exactly 3.3 feet is long enough.
    <Fact>
    Public Sub A_continuous_defect_of_exactly_3_3_feet_is_long_enough()
        Dim ptd = LorriLiaFile(NewFolder("continuous"))
        Exec(ptd, "INSERT INTO Details (DetailID, RunID, ConditionCode, Footage, Position_From, Continuous) VALUES (7,1,'CL',20,3,'S01'),(8,1,'CL',23.3,3,'F01')")
        Assert.DoesNotContain(ProblemsOf(Validate(ptd), 1), Function(p) p.Contains("must extend at least"))
    End Sub

    ' A lateral of an exchange file, its codes in LACP_Code, gets the access point checks: the
    ' test lateral starts with AMH but has no ending access point.
    <Fact>
    Public Sub A_lateral_of_an_exchange_file_without_its_ending_access_point_is_reported()
        Dim mdb = ImportTests.ExchangeFile(NewFolder("exchangelateral"), False)
        Dim lateral = Validate(mdb, native:=False).Problems.Rows.Cast(Of DataRow).Where(Function(d) CInt(d("InspectionType")) = NASSCOExchange.InspectionTypes.itLateral).Select(Function(d) d("Description").ToString)
        Assert.Contains(lateral, Function(p) p.Contains("An ending Access Point code"))
        Assert.DoesNotContain(lateral, Function(p) p.Contains("must start with an Access Point"))
    End Sub

    ' Under strict validation a reversal is asked for no size change code when neither survey
    ' records a height, nor for a material change code that is logged on either survey.
    <Fact>
    Public Sub A_reversal_is_asked_for_no_change_code_that_it_needs_not_or_has()
        Dim mdb = ImportTests.ExchangeFile(NewFolder("reversal"), False)
        Exec(mdb, "UPDATE Inspections SET Height = NULL, Material = 'PVC'; UPDATE Inspections SET Material = 'VCP', Reverse_Setup = (SELECT MIN(InspectionID) FROM Inspections) WHERE InspectionID > (SELECT MIN(InspectionID) FROM Inspections); UPDATE Conditions SET PACP_Code = 'MMC' WHERE ConditionID = (SELECT MAX(ConditionID) FROM Conditions)")
        Dim problems = ValidateStrict(mdb).Problems.Rows.Cast(Of DataRow).Select(Function(d) d("Description").ToString).ToList
        Assert.DoesNotContain(problems, Function(p) p.Contains("[MSC]"))
        Assert.DoesNotContain(problems, Function(p) p.Contains("[MMC]"))
    End Sub

    ' Under strict validation a lateral is not given the reversal problems of the pipe whose
    ' InspectionID it shares (its own table has no Reverse_Setup).
    <Fact>
    Public Sub A_lateral_is_not_given_the_reversal_problems_of_the_pipe_with_its_ID()
        Dim mdb = ImportTests.ExchangeFile(NewFolder("reversallateral"), False)
        Exec(mdb, "UPDATE Inspections SET Reverse_Setup = 1 WHERE InspectionID = 2; UPDATE LACP_Conditions SET InspectionID = 2; UPDATE LACP_Inspections SET InspectionID = 2")
        Dim rows = ValidateStrict(mdb).Problems.Rows.Cast(Of DataRow).Where(Function(d) d("Description").ToString.Contains("Reversal of InspectionID = 1"))
        Assert.NotEmpty(rows)
        Assert.DoesNotContain(rows, Function(d) CInt(d("InspectionType")) = NASSCOExchange.InspectionTypes.itLateral)
    End Sub

    ''' <summary>Validates an exchange file with the strict validation setting on.</summary>
    Private Shared Function ValidateStrict(mdb As String) As Result
        Dim settings = GetType(NASSCOUtility).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings.GetType().GetProperty("ImportStrict").SetValue(settings, True)
        Try
            Return Validate(mdb, native:=False)
        Finally
            settings.GetType().GetProperty("ImportStrict").SetValue(settings, False)
        End Try
    End Function

    <Fact>
    Public Sub A_clean_file_reports_no_problems_and_no_report()
        Dim ptd = LorriLiaFile(NewFolder("clean"))
        Exec(ptd, "DELETE FROM Details WHERE RunID = 2; DELETE FROM Runs WHERE RunID = 2;")
        Dim r = Validate(ptd)
        Assert.False(r.Validator.InvalidSource)
        Assert.Equal("", r.Validator.ComplianceReportPath)
        Assert.Null(r.Validator.InvalidInspections(2))
    End Sub
End Class
