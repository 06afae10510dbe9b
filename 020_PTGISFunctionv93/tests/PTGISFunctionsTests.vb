' Runs PTGISFunctions against ArcMap with the example's Sample.mxd. Locate wraps the blocking
' LocateFeatures call in a timer that closes any modal box it opens and reports that box's
' caption. RunningMap finds the ArcMap holding a document through the application running object
' table and returns its focus map. AssertView checks the centre and scale of that map's view.
' Several tests first locate a known feature so that the view starts from known values.
Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

' The GIS functions through PTGISFunctions, with ArcMap from stubs/ESRI.ArcGIS and the example's map document.
Public Class PTGISFunctionsTests
    Private ReadOnly mapPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.mxd")
    Private ReadOnly gis As New PTGISFunctions()

    ' The focus map of the running ArcMap that holds the document.
    Private Shared Function RunningMap(ByVal document As String) As IMap
        ' Each running application's templates are compared by plain string equality with the
        ' path, so the path must be written as ArcMap holds it. Nothing is returned when no
        ' application holds the document.
        Dim rot As IAppROT = New AppROTClass
        For i = 0 To rot.Count - 1
            For j = 0 To rot(i).Templates.Count - 1
                If rot(i).Templates(j) = document Then Return CType(rot(i).Document, IMxDocument).FocusMap
            Next
        Next
        Return Nothing
    End Function

    ' Runs LocateFeatures (on document, default the sample), closing the message box it shows; caption gets that box's caption.
    Private Function Locate(ByVal layers As String, ByVal where As String, ByVal zoom As Single, ByRef caption As String, Optional ByVal document As String = Nothing) As Boolean
        Dim shown As String = Nothing
        ' Polls every 100 ms while LocateFeatures blocks. Each modal form is closed and its text
        ' kept, so the last one closed wins. If no box opens, caption stays Nothing.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal Then shown = f.Text : f.Close()
                                   Next
                               End Sub
        timer.Start()
        Try
            Return gis.LocateFeatures(If(document, mapPath), layers, where, zoom)
        Finally
            ' Runs even when LocateFeatures throws, so the timer stops and caption is still set.
            timer.Dispose()
            caption = shown
        End Try
    End Function

    Private Shared Sub AssertView(ByVal map As IMap, ByVal x As Double, ByVal y As Double, ByVal scale As Double)
        Dim extent As IEnvelope = CType(map, IActiveView).Extent
        ' The centre is the midpoint of the extent, compared to 6 decimal places.
        Assert.Equal(x, (extent.XMin + extent.XMax) / 2, 6)
        Assert.Equal(y, (extent.YMin + extent.YMax) / 2, 6)
        Assert.Equal(scale, map.MapScale, 6)
    End Sub

    <Fact>
    Public Sub VersionOK_TrueWithArcGISPresent()
        Assert.True(gis.VersionOK())
    End Sub

    <Fact>
    Public Sub GISLayers_ListsSelectableVisibleFeatureLayersAlsoInGroups()
        Assert.Equal(New String() {"Manholes", "Pipes", "Catchments"}, gis.GISLayers(mapPath))
        ' A document that does not exist gives an empty list, not an exception.
        Assert.Empty(gis.GISLayers(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Missing.mxd")))
    End Sub

    <Fact>
    Public Sub StartArcMap_StartsArcMapThatCheckInstanceFinds()
        ' A uniquely named copy that no ArcMap holds yet, so CheckInstance is False until
        ' StartArcMap opens it.
        Dim copy As String = Path.Combine(Path.GetTempPath(), "StartArcMap-" & Guid.NewGuid().ToString("N") & ".mxd")
        File.Copy(mapPath, copy)
        Try
            Assert.False(gis.CheckInstance(copy))
            Assert.True(gis.StartArcMap(copy))
            Assert.True(gis.CheckInstance(copy))
            Assert.Equal(4, RunningMap(copy).LayerCount)
        Finally
            File.Delete(copy)
        End Try
    End Sub

    <Fact>
    Public Sub LocateFeatures_SelectsTheFeatureAndZoomsToIt()
        Dim caption As String = Nothing
        ' MH-104 is a single point, so the view centres on (1100, 1120) at the requested scale,
        ' 500. Exactly one feature is selected.
        Assert.True(Locate("Manholes", "MHID = 'MH-104'", 500, caption))
        Assert.Null(caption)
        Dim map As IMap = RunningMap(mapPath)
        AssertView(map, 1100, 1120, 500)
        Dim selected As IEnumFeature = map.FeatureSelection
        Assert.NotNull(selected.Next())
        Assert.Null(selected.Next())
    End Sub

    <Theory>
    <InlineData("Manholes", "MHID IN ('MH-101', 'MH-103')", 2000, 1100, 1025, 2000)>
    <InlineData("Catchments;Manholes", "CATCHID = 'C-1'", 0, 1050, 1055, 1000)>
    <InlineData("Pipes", "DIAMETER = 300", 800, 1150, 1025, 800)>
    Public Sub LocateFeatures_CentresOnAllFoundFeaturesAtTheZoomLevel(ByVal layers As String, ByVal where As String, ByVal zoom As Single, ByVal x As Double, ByVal y As Double, ByVal scale As Double)
        Dim caption As String = Nothing
        ' Sets a known view first: MH-101 at scale 1000. In the second case zoom 0 leaves the
        ' scale at 1000, the value this first call set.
        Assert.True(Locate("Manholes", "MHID = 'MH-101'", 1000, caption))
        Assert.True(Locate(layers, where, zoom, caption))
        Assert.Null(caption)
        AssertView(RunningMap(mapPath), x, y, scale)
    End Sub

    ' Layers that share a field: each named layer zooms to its own features, so the last one,
    ' Pipes, sets the view, not the manhole that Manholes selected before it.
    <Fact>
    Public Sub LocateFeatures_SeveralLayersEachZoomToTheirOwnFeatures()
        Dim document As String = Path.Combine(Path.GetTempPath(), "Locate-" & Guid.NewGuid().ToString("N") & ".mxd")
        ' Both layers have FACILITYID "F-1". The pipe runs from (1100, 1000) to (1200, 1050), so
        ' its centre is (1150, 1025).
        File.WriteAllText(document, "<MapDocument><Map>" &
                          "<FeatureLayer name=""Manholes""><Field name=""FACILITYID"" type=""String""/><Feature FACILITYID=""F-1"" shape=""1000 1000""/></FeatureLayer>" &
                          "<FeatureLayer name=""Pipes""><Field name=""FACILITYID"" type=""String""/><Feature FACILITYID=""F-1"" shape=""1100 1000, 1200 1050""/></FeatureLayer>" &
                          "</Map></MapDocument>")
        Try
            Dim caption As String = Nothing
            Assert.True(Locate("Manholes;Pipes", "FACILITYID = 'F-1'", 1000, caption, document))
            Assert.Null(caption)
            AssertView(RunningMap(document), 1150, 1025, 1000)
        Finally
            File.Delete(document)
        End Try
    End Sub

    <Theory>
    <InlineData("Manholes;Pipes", "MHID = 'MH-999'")>
    <InlineData("Parcels", "PARCELID = '12-001'")>
    <InlineData("Manholes", "NOSUCHFIELD = 1")>
    Public Sub LocateFeatures_FindingNothingSaysSoAndKeepsTheView(ByVal layers As String, ByVal where As String)
        Dim caption As String = Nothing
        ' The view is set first on MH-102 at scale 1500. The three cases are no matching feature,
        ' an unknown layer and an unknown field; each returns False, shows the same caption and
        ' leaves that view unchanged.
        Assert.True(Locate("Manholes", "MHID = 'MH-102'", 1500, caption))
        Assert.False(Locate(layers, where, 1000, caption))
        Assert.Equal("No Matching Feature", caption)
        AssertView(RunningMap(mapPath), 1100, 1000, 1500)
    End Sub

    ' Under a window manager, which carries window states out after the call, LocateFeatures
    ' (CheckInstance: minimise, then restore) leaves the ArcMap window restored with the features.
    <Fact>
    Public Sub LocateFeatures_LeavesArcMapRestoredUnderAWindowManager()
        ' Starts a window manager process and gives it a second to come up before ArcMap is
        ' driven.
        Dim wm As Process = Process.Start(New ProcessStartInfo("openbox") With {.UseShellExecute = False})
        Try
            Threading.Thread.Sleep(1000)
            Dim caption As String = Nothing
            Assert.True(Locate("Manholes", "MHID = 'MH-104'", 500, caption))
            ' About one second of message pumping so that the window manager carries out the state
            ' changes before the state is read.
            For i = 1 To 100
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Next
            Dim rot As IAppROT = New AppROTClass
            Dim arcMap = Enumerable.Range(0, rot.Count).Select(Function(i) rot(i)).First(Function(a) a.Templates.Count > 0 AndAlso a.Templates(0) = mapPath)
            Assert.Equal(esriWindowState.esriWSNormal, CType(arcMap, IWindowPosition).State)
        Finally
            ' Killed and waited for even when an assertion fails, so no window manager outlives
            ' the test.
            wm.Kill()
            wm.WaitForExit()
        End Try
    End Sub
End Class
