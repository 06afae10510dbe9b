Imports PT.LorriLia

''' <summary>
''' Does what an inspection program does with 027: makes a LorriLia data file with inspections
''' (SampleData), prints the MACP manhole report (feet, then meters for the GPS elevation), the
''' pipeline report of a mainline inspection from its observation grid, and a manhole report header
''' (HeaderDraw) into a PDF of its own; optionally shows the observation grid (PTDetailGrid).
''' Usage: PTLorriLiaExample.exe folder [metric] [grid]
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Usage: PTLorriLiaExample.exe folder [metric] [grid]")
            Return 2
        End If
        Dim folder As String = Path.GetFullPath(args(0))
        Dim metric As Boolean = args.Contains("metric")
        Dim db As String = SampleData.MakeDataFile(folder, Not metric)
        Console.WriteLine("Data file: " & db)

        ' The MACP manhole report, its GPS elevation in the receiver's linear units.
        Dim gps As New MiviTix.GPSDevice
        gps.LinearUnits = If(metric, MiviTix.GPSDevice.Linear_Units.luMeters, MiviTix.GPSDevice.Linear_Units.luFeet)
        gps.DecimalPlaces = 4
        Dim rp As New ReportPrinter6
        rp.DBPath = db
        rp.InspectionType = ReportPrinter6.InspectionTypes.itManhole
        rp.InspectionID = "1"
        rp.TargetDirectory = folder
        rp.ShellOutput = False
        rp.ReportStart()

        ' The observation grid the program shows, handed to the pipeline report.
        Dim grid As New PTControls.PTDetailGrid
        Dim form As New Form With {.Text = "Observations", .Width = 900, .Height = 300}
        grid.Dock = DockStyle.Fill
        form.Controls.Add(grid)
        If args.Contains("grid") Then
            form.Show()
            Application.DoEvents()
        End If
        grid.InspectionGUID = SampleData.MainlineGUID
        grid.DefineUnits(PTControls.PTDetailGrid.UnitSystem.millimeters_only,
                         If(metric, PTControls.PTDetailGrid.UnitSystem.meters_and_millimeters, PTControls.PTDetailGrid.UnitSystem.feet_and_inches))
        grid.DataSource = SampleData.ObservationTable(db, SampleData.MainlineGUID)
        Application.DoEvents()
        Dim pipe As New ReportPrinter6
        pipe.DBPath = db
        pipe.InspectionType = ReportPrinter6.InspectionTypes.itMainline
        pipe.InspectionID = SampleData.MainlineGUID.ToString
        pipe.InspectionRow = SampleData.InspectionRow(db)
        pipe.DetailGrid = grid.Controls.OfType(Of DataGridView)().First()
        pipe.ReportStart()

        ' The header rows of report 10 for the manhole, on a page of the caller's document.
        PT.GlobalReport.gC1PDF = New C1.C1Pdf.C1PdfDocument
        PT.GlobalReport.gCon = Nothing
        Dim header As New ReportPrinter6
        header.DBPath = db
        header.InspectionType = ReportPrinter6.InspectionTypes.itManhole
        header.InspectionID = "1"
        header.HeaderDraw(SampleData.HeaderReportID)
        Dim headerPdf As String = Path.Combine(folder, "Header.pdf")
        PT.GlobalReport.gC1PDF.Save(headerPdf)
        PT.GlobalReport.gCon.Close()
        For Each pdf As String In Directory.GetFiles(folder, "*.pdf")
            Console.WriteLine("Report: " & pdf)
        Next
        If args.Contains("grid") Then
            Threading.Thread.Sleep(1500)
            Application.DoEvents()
        End If
        Return 0
    End Function

End Module
