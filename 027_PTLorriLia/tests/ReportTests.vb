' Drives the report printer and the detail grid against sample data files, each test in its own
' temporary folder. SampleData builds the file, Sql alters it, ManholeReport or PipeReport prints
' it, and PdfText turns the PDF back into laid-out text for the assertions. SetGps sets the
' receiver units before a manhole report, since that report's lengths and coordinates follow them.
' PipeReport clears a shared report name held by the pipe report module, so each call writes a PDF
' named after its own folder. The grid tests read the grid's inner DataGridView to check rows,
' formatted cells, access-point totals and drawn pixels.
Imports System.Data.SQLite
Imports MiviTix
Imports PT.LorriLia

''' <summary>
''' The reports as an inspection program prints them (ReportPrinter6 on a data file made from the
''' template by SampleData), read back with pdftotext; and the observation grid.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Gives each test a fresh folder, named by eight hex characters of a new GUID under
    ''' PTLorriLiaTests in the temp directory, so the PDFs found there afterwards belong to that
    ''' test alone.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "PTLorriLiaTests", Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Runs pdftotext with -layout so columns keep their horizontal order, and with "-" as the
    ''' output file so the text comes back on standard output rather than as a file.
    ''' </summary>
    Private Shared Function PdfText(ByVal pdf As String) As String
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' Standard output is read to the end before WaitForExit; waiting first could stall
            ' once the pipe's buffer fills on a long report.
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>
    ''' Sets the receiver units the manhole reports print with: linear units from the caller,
    ''' decimal degrees with N/S/E/W directions and four decimal places, as in "39.7817° N" in the
    ''' first manhole test.
    ''' </summary>
    Private Shared Sub SetGps(ByVal linear As GPSDevice.Linear_Units)
        Dim gps As New GPSDevice
        gps.LinearUnits = linear
        gps.AngularUnits = GPSDevice.Angular_Units.auDecimalDegrees
        gps.DirectionalUnits = GPSDevice.Directional_Units.duNSEW
        gps.DecimalPlaces = 4
    End Sub

    Private Shared Sub Sql(ByVal db As String, ByVal command As String, ParamArray values As Object())
        Using con As New SQLiteConnection("Data Source=" & db), cmd As New SQLiteCommand(command, con)
            con.Open()
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Prints a manhole report for the given MHID values into folder and returns every PDF there;
    ''' the *.pdf filter leaves out the data file kept in the same folder.
    ''' </summary>
    Private Shared Function ManholeReport(ByVal db As String, ByVal folder As String, ParamArray ids As String()) As String()
        Dim rp As New ReportPrinter6
        rp.DBPath = db
        rp.InspectionType = ReportPrinter6.InspectionTypes.itManhole
        For Each id As String In ids
            rp.InspectionIDAdd(id)
        Next
        rp.TargetDirectory = folder
        rp.ShellOutput = False
        rp.ReportStart()
        Return Directory.GetFiles(folder, "*.pdf")
    End Function

    <Fact>
    Public Sub ManholeReport_PrintsEveryPageOfTheInspection()
        Dim folder As String = NewFolder()
        ' True and False pick the sample's imperial and metric data files, as the units test below
        ' shows with "8.5 ft." against "8.5 m".
        Dim db As String = SampleData.MakeDataFile(folder, True)
        SetGps(GPSDevice.Linear_Units.luFeet)
        Dim pdfs = ManholeReport(db, folder, "1")

        ' Named by the 'MH PDF Filter' {Manhole_Number}_{Date}, its slashes made spaces.
        Assert.Equal({"MH-101_05 14 2024.pdf"}, pdfs.Select(Function(f) Path.GetFileName(f)).ToArray())
        Dim text As String = PdfText(pdfs(0))
        Assert.Contains("Manhole Inspection Report: Level 1", text)
        Assert.Contains("City of Springfield", text)
        Assert.Contains("05/14/2024 09:45", text)
        Assert.Contains("WGS84 [Sub-meter]", text)
        Assert.Contains("39.7817° N -89.6501° W", text)
        Assert.Contains("Cracked; Corroded/Pitted", text)
        ' Four pages for one inspection; the shared-file test below expects seven for two.
        Assert.Contains("Page 4 of 4", text)
        Assert.Contains("Roots at 3.2 ft", text)
        ' The incidents table: each code in its own column, not the header's "Depth" text.
        Assert.Matches("3\.2\s+Wall Interior\s+ISSR", text)
        Assert.Matches("0\.5\s+Chimney\s+DSV", text)
    End Sub

    <Fact>
    Public Sub DetailGrid_AccessPointStatsFollowDeletesAndReloads()
        Dim folder As String = NewFolder()
        Dim db As String = SampleData.MakeDataFile(folder, False)
        Sql(db, "INSERT INTO ConditionCategories (ConditionCategory) VALUES ('Access Points')")
        Sql(db, "UPDATE ConditionCodes SET ConditionCategory = 'Access Points' WHERE ConditionCode = 'AMH'")
        ' The end manhole measured in reverse: its distance is held as "↑ 30480.0".
        Sql(db, "UPDATE Observations SET Measured_From_Up = 0 WHERE Distance = 30480")
        ' The grid works on the sample's mainline inspection; its inner DataGridView is reached
        ' through Controls to read rows and open the context menu.
        Dim grid As New PT.LorriLia.PTControls.PTDetailGrid
        grid.InspectionGUID = SampleData.MainlineGUID
        grid.DataSource = SampleData.ObservationTable(db, SampleData.MainlineGUID)
        Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView)().First()

        ' Deleting the crack recounts the access points.
        dgv.Rows(1).Selected = True
        dgv.ContextMenuStrip.Items("mnuPopupDelete").PerformClick()
        Assert.Equal({"AMH", "TF", "RFJ", "AMH"}, dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Code").Value)).ToArray())
        ' Both AMH rows count because AMH was moved into the Access Points category above, and the
        ' farthest stays the end manhole at 30480 although it is measured from the other end.
        Assert.Equal(2, grid.TotalAccessPoints)
        Assert.Equal(30480.0F, grid.FarthestAP)

        ' A reload without the end manhole: the farthest access point is the start, at 0.
        Sql(db, "DELETE FROM Observations WHERE Distance = 30480")
        ' Setting DataSource again reloads the grid, and the totals below show they are computed
        ' afresh from the new table.
        grid.DataSource = SampleData.ObservationTable(db, SampleData.MainlineGUID)
        Assert.Equal(1, grid.TotalAccessPoints)
        Assert.Equal(0.0F, grid.FarthestAP)
    End Sub

    <Fact>
    Public Sub ManholeReport_UnitsFollowTheInspectionAndTheReceiver()
        Dim folder As String = NewFolder()
        Dim db As String = SampleData.MakeDataFile(folder, True)
        SetGps(GPSDevice.Linear_Units.luFeet)
        Dim imperial As String = PdfText(ManholeReport(db, folder, "1")(0))
        Assert.Contains("8.5 ft.", imperial)
        ' The imperial and metric figures agree: 182.4 / 0.3048 = 598.4252, printed to the four
        ' decimal places SetGps sets.
        Assert.Contains("598.4252 feet", imperial)
        Assert.Contains("24 in.", imperial)

        Dim folderM As String = NewFolder()
        Dim dbM As String = SampleData.MakeDataFile(folderM, False)
        ' The receiver is switched to meters for the metric file, so lengths print in m and mm.
        SetGps(GPSDevice.Linear_Units.luMeters)
        Dim metric As String = PdfText(ManholeReport(dbM, folderM, "1")(0))
        Assert.Contains("8.5 m", metric)
        Assert.Contains("182.4 meters", metric)
        Assert.Contains("24 m", metric)
        Assert.Contains("48 mm", metric)
    End Sub

    <Fact>
    Public Sub ManholeReport_SeveralInspectionsShareOneFile()
        Dim folder As String = NewFolder()
        Dim db As String = SampleData.MakeDataFile(folder, True)
        ' A second manhole, MHID 2, whose date is bound through @p0.
        Sql(db, "INSERT INTO Manholes (MHID, Manhole_Number, [Date], IsImperial, Street) VALUES (2, 'MH-202', @p0, 1, 'Elm Street')", New DateTime(2024, 6, 1))
        SetGps(GPSDevice.Linear_Units.luFeet)
        ' Several IDs print into one file with a fixed name instead of the per-manhole name; 7
        ' pages means the second inspection adds 3 to the 4 of the first.
        Dim pdfs = ManholeReport(db, folder, "1", "2")

        Assert.Equal({"Selected Manhole Inspections.pdf"}, pdfs.Select(Function(f) Path.GetFileName(f)).ToArray())
        Dim text As String = PdfText(pdfs(0))
        Assert.Contains("MH-101", text)
        Assert.Contains("Elm Street", text)
        Assert.Contains("Page 7 of 7", text)
    End Sub

    <Fact>
    Public Sub PipelineReport_PrintsTheGivenInspectionWithItsLateral()
        Dim folder As String = NewFolder()
        Dim db As String = SampleData.MakeDataFile(folder, True)
        ' Another inspection in the file: the report picks the one named by InspectionID.
        Sql(db, "INSERT INTO Inspections (InspectionGUID, Upstream_MH, Downstream_MH, Total_Length, Distance) VALUES (@p0, 'MH-900', 'MH-901', 1000, 0)", Guid.NewGuid())

        Dim pdf As String = PipeReport(db)
        Assert.True(File.Exists(pdf))
        Dim text As String = PdfText(pdf)
        Assert.Contains("Pipeline Inspection Report", text)
        Assert.Contains("MH-102", text)
        Assert.DoesNotContain("MH-900", text)
        ' Snapshot captions come from the observations named by the images' EXIF ImageUniqueID.
        Assert.Contains("Crack Longitudinal at 015.0 feet, 12 o'clock", text)
        Assert.Contains("Inclination Data", text)
        Assert.Contains("Inline Lateral", text)
        Assert.Contains("LAT-42", text)
        Assert.Contains("Deposits Attached Encrustation at 010.0 feet", text)
        Assert.Contains("Inspection: SEG-9", text)
    End Sub

    <Fact>
    Public Sub HeaderDraw_PrintsTheRowsOfTheReport()
        Dim folder As String = NewFolder()
        Dim db As String = SampleData.MakeDataFile(folder, True)
        ' HeaderDraw draws into the shared gC1PDF document, so a fresh one is set first. gCon is
        ' cleared beforehand and, since HeaderDraw leaves a connection in it, it is closed and
        ' cleared after saving so later tests start without one.
        PT.GlobalReport.gC1PDF = New C1.C1Pdf.C1PdfDocument
        PT.GlobalReport.gCon = Nothing
        Dim rp As New ReportPrinter6
        rp.DBPath = db
        rp.InspectionType = ReportPrinter6.InspectionTypes.itManhole
        rp.InspectionID = "1"
        rp.HeaderDraw(SampleData.HeaderReportID)
        Dim pdf As String = Path.Combine(folder, "Header.pdf")
        PT.GlobalReport.gC1PDF.Save(pdf)
        PT.GlobalReport.gCon.Close()
        PT.GlobalReport.gCon = Nothing

        ' Splitting on line feeds and dropping blank lines makes row1 + 1 and row1 + 2 the next
        ' printed lines, whatever spacing the layout adds.
        Dim lines = PdfText(pdf).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Trim.Length > 0).ToList()
        ' Row 1 side by side, its total summed over the manhole's observations (0.5 + 3.2 + 7.9).
        Dim row1 As Integer = lines.FindIndex(Function(l) l.Contains("Manhole:"))
        Assert.Matches("Manhole:\s*MH-101\s+Date:\s+05/14/2024\s+Total depth of defects:\s+11\.6", lines(row1))
        ' Row 2 (Y 999) continues below row 1, its data below the captions.
        Assert.Matches("Street\s+City\s+Purpose", lines(row1 + 1))
        Assert.Matches("Main Street\s+Springfield\s+Routine Assessment", lines(row1 + 2))
    End Sub

    <Fact>
    Public Sub DetailGrid_ShowsTheObservationsInDisplayUnits()
        Dim folder As String = NewFolder()
        Dim db As String = SampleData.MakeDataFile(folder, False)
        Dim grid As New PT.LorriLia.PTControls.PTDetailGrid
        grid.InspectionGUID = SampleData.MainlineGUID
        ' With these units the crack's DisplayDistance is formatted as "004.6", zero-padded to
        ' three digits before one decimal.
        grid.DefineUnits(PT.LorriLia.PTControls.PTDetailGrid.UnitSystem.millimeters_only, PT.LorriLia.PTControls.PTDetailGrid.UnitSystem.meters_and_millimeters)
        grid.DataSource = SampleData.ObservationTable(db, SampleData.MainlineGUID)
        Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView)().First()

        Assert.Equal(5, dgv.Rows.Count)
        Assert.Equal({"AMH", "CL", "TF", "RFJ", "AMH"}, dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Code").Value)).ToArray())
        Dim crack As DataGridViewRow = dgv.Rows(1)
        Assert.Equal("004.6", crack.Cells("DisplayDistance").FormattedValue)
        Assert.Equal("12", crack.Cells("Clock").FormattedValue)
        Assert.Equal("Crack Longitudinal", crack.Cells("Description").FormattedValue)
        Assert.Equal("Structural", crack.Cells("Category").FormattedValue)
        ' The header band (light text on black) and the Code column (dark text on a light cell) show
        ' their text; the cell is placed before the drawing, which sizes the columns afresh.
        Dim code As Drawing.Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("Code").Index, 0, False)
        Using bmp As New Drawing.Bitmap(dgv.Width, dgv.Height)
            dgv.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
            ' Any pixel with red above 200 within the header band's height counts as light text on
            ' the black header.
            Assert.Contains(Enumerable.Range(0, bmp.Width), Function(x) Enumerable.Range(0, dgv.ColumnHeadersHeight).Any(Function(y) bmp.GetPixel(x, y).R > 200))
            ' The Code cell is inset 4 pixels at the sides and 2 at top and bottom to stay clear
            ' of its borders; a red value under 100 there is dark text.
            Assert.Contains(Enumerable.Range(code.Left + 4, code.Width - 8), Function(x) Enumerable.Range(code.Top + 2, code.Height - 4).Any(Function(y) bmp.GetPixel(x, y).R < 100))
        End Using
    End Sub

    <Fact>
    Public Sub RemoveInvalidCharacters_BlanksWhatFileNamesCannotHold()
        Dim rp As New ReportPrinter6
        ' Each of the nine characters \ / : " ? * < > | becomes one space, so the ten letters come
        ' back space-separated.
        Assert.Equal("a b c d e f g h i j", rp.RemoveInvalidCharacters("a\b/c:d""e?f*g<h>i|j"))
        ' Empty input stays empty, and Nothing comes back as Nothing rather than throwing.
        Assert.Equal("", rp.RemoveInvalidCharacters(""))
        Assert.Null(rp.RemoveInvalidCharacters(Nothing))
    End Sub

    ''' <summary>Prints the pipeline report of the sample's mainline inspection in db; gives the PDF's path.</summary>
    Private Shared Function PipeReport(ByVal db As String) As String
        ' The grid is loaded as the program's window would load it, and its DataGridView is handed
        ' to the report as DetailGrid.
        Dim grid As New PT.LorriLia.PTControls.PTDetailGrid
        grid.InspectionGUID = SampleData.MainlineGUID
        grid.DefineUnits(PT.LorriLia.PTControls.PTDetailGrid.UnitSystem.millimeters_only, PT.LorriLia.PTControls.PTDetailGrid.UnitSystem.feet_and_inches)
        grid.DataSource = SampleData.ObservationTable(db, SampleData.MainlineGUID)
        Dim rp As New ReportPrinter6
        rp.DBPath = db
        rp.InspectionType = ReportPrinter6.InspectionTypes.itMainline
        rp.InspectionID = SampleData.MainlineGUID.ToString
        ' InspectionRow supplies the inspection's record, while InspectionID selects the
        ' inspection when the file holds several.
        rp.InspectionRow = SampleData.InspectionRow(db)
        rp.DetailGrid = grid.Controls.OfType(Of DataGridView)().First()
        ' The report module keeps the first report's file name for later ones; each report here
        ' is named after its own folder.
        Dim name As Reflection.FieldInfo = GetType(ReportPrinter6).Assembly.GetType("PT.LorriLia.NASSCOv6Pipe").GetField("mReportName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The field is Shared, so it is set with no target object.
        name.SetValue(Nothing, Nothing)
        rp.ReportStart()
        Dim folder As String = Path.GetDirectoryName(db)
        ' The path is the folder's own name plus .pdf inside that folder; a folder named 1a2b3c4d
        ' yields 1a2b3c4d\1a2b3c4d.pdf.
        Return Path.Combine(folder, Path.GetFileName(folder) & ".pdf")
    End Function

    <Fact>
    Public Sub PipelineReport_PrintsAnInspectionWithoutLocation()
        Dim db As String = SampleData.MakeDataFile(NewFolder(), True)
        ' Nulls the Distance of every inspection and lateral, and the lateral's survey direction
        ' is made Upstream; the report must still be produced.
        Sql(db, "UPDATE Inspections SET Distance = NULL")
        Sql(db, "UPDATE LateralInspections SET Distance = NULL, Direction_of_Survey = 'Upstream'")
        Dim text As String = PdfText(PipeReport(db))
        Assert.Contains("Pipeline Inspection Report", text)
        ' The inline lateral's sketch is drawn whole.
        Assert.Contains("service", text)
    End Sub

    <Fact>
    Public Sub PipelineReport_UncaptionedSnapshotTakesNoOtherCaption()
        Dim folder As String = NewFolder()
        Dim db As String = SampleData.MakeDataFile(folder, True)
        ' A plain JPEG sorted after the captioned snapshots.
        SampleData.Snapshot(Path.Combine(folder, "Overview.jpg"), Color.Gray, Nothing, Nothing)
        ' Exactly one match: the plain JPEG, having no EXIF ImageUniqueID, must not reuse the
        ' caption of the snapshot before it, which would make the count two.
        Assert.Single(System.Text.RegularExpressions.Regex.Matches(PdfText(PipeReport(db)), "Roots Fine Joint at 070\.0 feet"))
    End Sub

    <Fact>
    Public Sub PipelineReport_MetricLengthsAreInMeters()
        Dim db As String = SampleData.MakeDataFile(NewFolder(), False)
        ' 1219.2 mm is 1.2192 m, printed rounded to one decimal as the "1.2 m joints" expected
        ' below.
        Sql(db, "UPDATE Inspections SET Pipe_Joint_Length = 1219.2")
        Dim text As String = PdfText(PipeReport(db))
        Assert.Contains("30.5 m | 1.2 m joints", text)
        ' No "ft." anywhere shows the metric file prints no imperial unit.
        Assert.DoesNotContain("ft.", text)
    End Sub

End Class
