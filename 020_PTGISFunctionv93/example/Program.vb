' Does a caller's part of PTGISFunctions: checks the version, lists the layers of a map document,
' locates features by a where clause (ArcMap starts and zooms to them) and runs a query that finds
' nothing (its message shows until closed).
' Usage: PTGISExample [map document] [layers] [where clause] [zoom level]
Module Program
    Sub Main(ByVal args() As String)
        Dim mapPath As String = IO.Path.GetFullPath(If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.mxd")))
        Dim layers As String = If(args.Length > 1, args(1), "Manholes;Pipes")
        Dim whereClause As String = If(args.Length > 2, args(2), "MHID IN ('MH-102', 'MH-103')")
        Dim zoom As Single = If(args.Length > 3, CSng(args(3)), 1000)
        Dim gis As IPTGISFunctions = New PTGISFunctions()

        Console.WriteLine("VersionOK: " & gis.VersionOK())
        Console.WriteLine("Layers of " & mapPath & ": " & String.Join(", ", gis.GISLayers(mapPath)))
        Console.WriteLine("ArcMap running with it: " & gis.CheckInstance(mapPath))
        Console.WriteLine("LocateFeatures(" & layers & ", " & whereClause & ", " & zoom & "): " & gis.LocateFeatures(mapPath, layers, whereClause, zoom))
        Console.WriteLine("ArcMap running with it: " & gis.CheckInstance(mapPath))
        Console.WriteLine("LocateFeatures(" & layers & ", MHID = 'MH-999'): " & gis.LocateFeatures(mapPath, layers, "MHID = 'MH-999'", zoom))
    End Sub
End Module
