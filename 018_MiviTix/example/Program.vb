' Does the host's part for BelsaLio (018_MiviTix): initialise ScanExplorer, load a project, set a
' position, create a graphic, read parameters and close, printing every answer and event.
' Usage: BelsaLioExample.exe [project file]; without one it writes a 25 m project to the temp folder.
Module Program
    Sub Main(ByVal args() As String)
        Dim project As String
        If args.Length > 0 Then
            project = args(0)
        Else
            project = Path.Combine(Path.GetTempPath(), "BelsaLioExample.prj")
            File.WriteAllLines(project, {"NAME=Example pipe", "DISTANCE_START=0", "DISTANCE_END=25000"})
        End If

        Using scanEx As New BelsaLio()
            AddHandler scanEx.Response, Sub(msg, params) Console.WriteLine("  event " & msg & " (" & params & ")")
            Console.WriteLine("Init: " & scanEx.InitializeStandard(Path.GetDirectoryName(project)))
            Console.WriteLine("Load " & project & ": " & scanEx.LoadProject(project))
            Console.WriteLine("Distances: " & scanEx.CurrentStartDistance_M & " m to " & scanEx.CurrentEndDistance_M & " m")
            Console.WriteLine("SetPosition 12.5 m, 3 h: " & scanEx.SetPosition(12.5, BelsaLio.Clock.Three))
            Dim points() As BelsaLio.Point = {New BelsaLio.Point(12500, 2, 150), New BelsaLio.Point(12800, 4, 150)}
            Console.WriteLine("CreateGraphic: " & scanEx.CreateGraphic(BelsaLio.GraphicTypes.Rectangle, Drawing.Color.Red, 2, _
                BelsaLio.DashStyles.Dash, "Crack", "CL", False, True, True, False, False, BelsaLio.FrameSizes.Top4x3, _
                BelsaLio.DrawingModes.SideScan, points))
            For Each p As BelsaLio.Params In {BelsaLio.Params.Version, BelsaLio.Params.NextGraphicID, BelsaLio.Params.Distance_M, _
                BelsaLio.Params.Clock, BelsaLio.Params.GAUGE, BelsaLio.Params.Photo_SideScan, BelsaLio.Params.pnFrontViewVideoJPG}
                Console.WriteLine("GetParam " & p.ToString & ": " & scanEx.GetParam(p))
            Next
            Console.WriteLine("Close: " & scanEx.Close())
        End Using
    End Sub
End Module
