''' <summary>The command-line runs that write an ini and exit.</summary>
Public Class HeadlessTests

    ''' <summary>
    ''' Starts NASSCOUtility.exe from the test output folder under mono, wrapping each argument in
    ''' double quotes so paths with spaces stay one argument, and fails the test if the run has not
    ''' exited within 60 seconds.
    ''' </summary>
    Private Shared Sub Run(ParamArray args As String())
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NASSCOUtility.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        Using p = Process.Start(psi)
            Assert.True(p.WaitForExit(60000), "the utility did not exit")
        End Using
    End Sub

    <Fact>
    Public Sub Empty_writes_the_empty_exchange_file_for_the_version()
        Dim ini = Path.Combine(NewFolder("empty"), "Empty.ini")
        ' The run rewrites this ini in place: the first line stays as written, and the third line
        ' becomes EmptyExchange= followed by the path of the empty exchange file for MACP version
        ' 6.
        File.WriteAllLines(ini, {"MACP=True", "Version=6"})
        Run("/empty", ini)
        Dim lines = File.ReadAllLines(ini)
        Assert.Equal("MACP=True", lines(0))
        Assert.EndsWith("MACPv605.src", lines(2))
        ' Strips the EmptyExchange= key to leave the path, and checks that the named file exists.
        Assert.True(File.Exists(lines(2).Substring("EmptyExchange=".Length)))
    End Sub

    <Fact>
    Public Sub Getsettings_writes_the_saved_options()
        Dim ini = Path.Combine(NewFolder("getsettings"), "Settings.ini")
        File.WriteAllText(ini, "")
        ' From an empty ini the run writes nine key=value lines, with DuplicateBehavior at index 6
        ' and RelativePaths at index 8.
        Run("/getsettings", ini)
        Dim lines = File.ReadAllLines(ini)
        Assert.Equal(9, lines.Length)
        Assert.Matches("^DuplicateBehavior=[0-3]$", lines(6))
        Assert.Matches("^RelativePaths=(True|False)$", lines(8))
    End Sub

    <Fact>
    Public Sub Placpexport_exports_pipes_and_laterals_and_exits()
        Dim dir = NewFolder("placpexport")
        Dim ptd = FullLorriLiaFile(dir)
        Dim mdb = Path.Combine(dir, "Head.mdb")
        Dim ini = Path.Combine(dir, "config.ini")
        ' DuplicateBehavior=2 is the value the form's optDuplicate option saves.
        File.WriteAllLines(ini, {"LorriLiaDBPath=" & ptd, "PACPorLACP_DBPath=" & mdb, "DuplicateBehavior=2"})
        Run("/placpexport", ini)
        ' The full file has runs 1 and 2 and one lateral (ConnectionID 7), so the export gives 2
        ' Inspections rows and 1 LACP_Inspections row.
        Assert.Equal(2L, CLng(Scalar(mdb, "SELECT COUNT(*) FROM Inspections")))
        Assert.Equal(1L, CLng(Scalar(mdb, "SELECT COUNT(*) FROM LACP_Inspections")))
    End Sub

    <Fact>
    Public Sub Macpexport_exports_manholes_and_exits()
        Dim dir = NewFolder("macpexport")
        Dim ptd = FullLorriLiaFile(dir)
        Dim mdb = Path.Combine(dir, "HeadMH.mdb")
        Dim ini = Path.Combine(dir, "config.ini")
        File.WriteAllLines(ini, {"LorriLiaDBPath=" & ptd, "MACPDBPath=" & mdb, "DuplicateBehavior=2"})
        Run("/macpexport", ini)
        ' Manhole MH9 with its two MHRuns pipes becomes one MH_Inspections row with two
        ' MH_Connections rows.
        Assert.Equal("MH9", Scalar(mdb, "SELECT Manhole_Number FROM MH_Inspections"))
        Assert.Equal(2L, CLng(Scalar(mdb, "SELECT COUNT(*) FROM MH_Connections")))
    End Sub
End Class
