' Helpers that build fresh folders and SQLite data files for the tests. NewFolder gives each test
' an empty folder under the temp path. LorriLiaFile copies the LorriLia template and inserts two
' runs with their details, and FullLorriLiaFile adds a lateral and a manhole on top of that. Exec
' and Scalar open and dispose a new connection on every call, so the file is closed again before
' the utility under test reads it.
Imports System.Data.SQLite
Imports Microsoft.Win32

''' <summary>
''' Data files for the tests: copies of the templates that data/install.sh puts under
''' /usr/local/share/CommonFiles, filled with a few inspections.
''' </summary>
Friend Module TestData
    Friend Const CommonFiles As String = "/usr/local/share/CommonFiles"
    ''' <summary>
    ''' This template is copied both as a project (.ptd) here and as an empty library (.ptl) by the
    ''' import tests.
    ''' </summary>
    Friend ReadOnly LorriLiaTemplate As String = Path.Combine(CommonFiles, "VelviRix", "NASSCOv6.src")
    Friend ReadOnly ExchangeTemplate As String = Path.Combine(CommonFiles, "VelviRix", "PACP_LACPv602.src")

    Friend Function NewFolder(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "nu-tests", name)
        ' Any folder left by an earlier run is removed, so a test always starts with no files;
        ' tests that pass the same name share one folder.
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Friend Sub Exec(file As String, sql As String)
        Using c As New SQLiteConnection("Data Source=" & file)
            c.Open()
            Using cmd = c.CreateCommand()
                ' Callers pass several statements joined by ";" and rely on System.Data.SQLite
                ' running all of them in one ExecuteNonQuery.
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Friend Function Scalar(file As String, sql As String) As Object
        Using c As New SQLiteConnection("Data Source=" & file)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                ' Returns the first column of the first row, or Nothing if there is no row;
                ' COUNT(*) comes back as Int64, which is why callers compare it with CLng and 2L.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A LorriLia file with one sound inspection (RunID 1) and one faulty one (RunID 2).</summary>
    Friend Function LorriLiaFile(dir As String) As String
        Dim ptd = Path.Combine(dir, "Project.ptd")
        File.Copy(LorriLiaTemplate, ptd, True)
        ' Run 1 has a full header; run 2 has fewer header fields and a CC at footage -3. DetailIDs
        ' interleave across runs (2 is run 1's MWL), so run 1 ordered by DetailID reads AMH, MWL,
        ' CL, AMH.
        Exec(ptd, "INSERT INTO Runs (RunID, Surveyor_Name, Certificate_Number, Owner, [Date], [Time], Upstream_MH, Downstream_MH, Direction_of_Survey, [Height_(Diameter)], Width, Shape, Material, Sewer_Use, Length_Surveyed, Purpose) VALUES (1,'Ann','U-123-456','City','2020-05-01','09:15','MH1','MH2','D',12,12,'Circular','VCP','SS',100,'A');" &
                  "INSERT INTO Runs (RunID, Surveyor_Name, [Date], Upstream_MH, Downstream_MH, [Height_(Diameter)], Shape, Material) VALUES (2,'Bob','2020-05-02','MH2','MH3',12,'Circular','VCP');" &
                  "INSERT INTO Details (DetailID, RunID, ConditionCode, Footage, Position_From) VALUES (1,1,'AMH',0,NULL),(3,1,'CL',10,3),(4,1,'AMH',100,NULL);" &
                  "INSERT INTO Details (DetailID, RunID, ConditionCode, Footage) VALUES (5,2,'CC',-3);" &
                  "INSERT INTO Details (DetailID, RunID, ConditionCode, Footage, Percentage) VALUES (2,1,'MWL',0,5),(6,2,'MWL',0,5);")
        Return ptd
    End Function

    ''' <summary>The LorriLia file with a lateral of run 1 (ConnectionID 7) and a manhole (MHID 5) with two pipes.</summary>
    Friend Function FullLorriLiaFile(dir As String) As String
        Dim ptd = LorriLiaFile(dir)
        ' Lateral 7 hangs on run 1 through RunsConns at 40 ft, clock 9, with details 20 and 21.
        ' Manhole 5 gets pipe 1 (incoming, 8) and pipe 2 (outgoing, 10), plus one MWL detail.
        Exec(ptd, "INSERT INTO Connections (ConnectionID, Lateral_Segment_Reference, Surveyed_By, [Date], Distance, Clock_Position, [Height_(Diameter)], Shape, Material) VALUES (7,'L1','Ann','2020-05-01',40,9,6,'Circular','PVC');" &
                  "INSERT INTO RunsConns (RunID, ConnectionID, Distance, Clock_Position) VALUES (1,7,40,9);" &
                  "INSERT INTO Details (DetailID, ConnectionID, ConditionCode, Footage, Position_From) VALUES (20,7,'AMH',0,NULL),(21,7,'CL',5,9);" &
                  "INSERT INTO Manholes (MHID, Manhole_Number, Surveyed_By, [Date], [Time]) VALUES (5,'MH9','Ann','2020-05-04','10:30');" &
                  "INSERT INTO MHRuns (MHRunID, MHID, Pipe_Number, Clock_Position, Outgoing, Material, Shape, Diam_1, Special_Condition, Video_Path) VALUES (1,5,1,6,0,'PVC','Circular',8,'None',''),(2,5,2,12,1,'VCP','Circular',10,'None','');" &
                  "INSERT INTO Details (DetailID, MHID, ConditionCode, Footage, Component) VALUES (30,5,'MWL',1,'D');")
        Return ptd
    End Function

    ''' <summary>Points the utility's template setting (HKLM, as the install does) at the LorriLia template.</summary>
    Friend Sub RegisterTemplate()
        ' Writes to the HKEY_LOCAL_MACHINE hive, so the test process needs write access there.
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Peninsular Technologies\NASSCO Exchange", "NASSCOTemplateSource", LorriLiaTemplate)
    End Sub
End Module
