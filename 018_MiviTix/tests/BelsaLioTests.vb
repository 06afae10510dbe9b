' BelsaLio driving ScanExplorer (here its stand-in in stubs/ScanExplorer).
Public Class BelsaLioTests
    ''' <summary>
    ''' Each call writes a new temp project with a GUID in its name, one line per argument, so no
    ''' two tests share a project file.
    ''' </summary>
    Private Shared Function MakeProject(ByVal ParamArray lines() As String) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "BelsaLioTest_" & Guid.NewGuid.ToString("N") & ".prj")
        System.IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' Initialises against the temp folder and loads the project, failing the test at once if
    ''' either step returns False; the caller owns the returned instance and disposes it.
    ''' </summary>
    Private Shared Function Started(ByVal project As String) As BelsaLio
        Dim b As New BelsaLio()
        Assert.True(b.InitializeStandard(Path.GetTempPath()))
        Assert.True(b.LoadProject(project))
        Return b
    End Function

    <Fact>
    Public Sub LoadProject_ReadsDistancesInMetres_AndAFailedLoadKeepsThem()
        ' Project distances are in millimetres: DISTANCE_START=1500 reads back as 1.5 m and
        ' DISTANCE_END=42250 as 42.25 m.
        Using b = Started(MakeProject("NAME=x", "DISTANCE_START=1500", "DISTANCE_END=42250"))
            Assert.Equal(1.5!, b.CurrentStartDistance_M)
            Assert.Equal(42.25!, b.CurrentEndDistance_M)
            ' Loading a path that does not exist returns False, and the next assert checks that
            ' the earlier end distance is kept.
            Assert.False(b.LoadProject(Path.Combine(Path.GetTempPath(), "missing_" & Guid.NewGuid.ToString("N") & ".prj")))
            Assert.Equal(42.25!, b.CurrentEndDistance_M)
        End Using
    End Sub

    <Fact>
    Public Sub SetPosition_IsReadBackUnderBothParamNames()
        Using b = Started(MakeProject("DISTANCE_START=0", "DISTANCE_END=30000"))
            Assert.True(b.SetPosition(12.5!, BelsaLio.Clock.Nine))
            ' Distance_M and GAUGE both return the position set here, and the clock reads back as
            ' its hour number in text.
            Assert.Equal(12.5, CDbl(b.GetParam(BelsaLio.Params.Distance_M)))
            Assert.Equal("9", b.GetParam(BelsaLio.Params.Clock))
            ' 026 reads the footage through the COMInterop name.
            Assert.Equal(12.5, CDbl(b.GetParam(COMInterop.BelsaLio.Params.GAUGE)))
            ' 31 m lies beyond the 30 m end set by DISTANCE_END=30000, so SetPosition returns
            ' False.
            Assert.False(b.SetPosition(31.0!, BelsaLio.Clock.One))
        End Using
    End Sub

    <Fact>
    Public Sub CreateGraphic_SendsOneRecordWithNextIdColoursFlagsAndPoints()
        Using b = Started(MakeProject("DISTANCE_START=0", "DISTANCE_END=30000"))
            Dim sent As New List(Of String)
            AddHandler b.Response, Sub(msg, params) If msg = "GRAPHICCREATED" Then sent.Add(params)
            Dim pts() As BelsaLio.Point = {New BelsaLio.Point(100, 3, 0), New BelsaLio.Point(200, 3, 0)}
            Assert.True(b.CreateGraphic(BelsaLio.GraphicTypes.Polyline, Drawing.Color.FromArgb(10, 20, 30), 3, BelsaLio.DashStyles.Dot, _
                "L", "OP", True, False, True, False, True, BelsaLio.FrameSizes.Bottom3x2, BelsaLio.DrawingModes.CrossSection, pts, "Layer1"))
            ' FromArgb(10,20,30) appears as 10;30;20, and NUM20=2 comes before the two points,
            ' each written as its three numbers.
            Assert.Equal("1;polyline;10;30;20;3;1;L;OP;FLAGS=True,False,True,False,True,4;Layer1;0;0;crosssect;NUM20=2;100;3;0;200;3;0", sent(0))
            ' The first graphic used ID 1, so the next ID is 2.
            Assert.Equal("2", b.GetParam(BelsaLio.Params.NextGraphicID))
        End Using
    End Sub

    <Fact>
    Public Sub SnapshotParams_GiveAPictureFile()
        Using b = Started(MakeProject("DISTANCE_START=0", "DISTANCE_END=30000"))
            For Each p In {BelsaLio.Params.Photo_SideScan, BelsaLio.Params.SnapShot, BelsaLio.Params.pnSideScanVideoJPG}
                ' Each snapshot param returns the path of a new image file, which the test deletes
                ' afterwards.
                Dim file As String = b.GetParam(p)
                Assert.True(System.IO.File.Exists(file), p.ToString)
                Using img = Drawing.Image.FromFile(file)
                    Assert.True(img.Width > 0)
                End Using
                System.IO.File.Delete(file)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Dispose_ClosesTheProject()
        Dim b = Started(MakeProject("DISTANCE_START=0", "DISTANCE_END=30000"))
        Dim msgs As New List(Of String)
        AddHandler b.Response, Sub(msg, params) msgs.Add(msg)
        ' Dispose without an explicit Close raises exactly one response, PROJECTCLOSED.
        b.Dispose()
        Assert.Equal({"PROJECTCLOSED"}, msgs.ToArray())
    End Sub
End Class
