' Helpers for the Library Agent tests: inspection files made from the LorriLia template that
' data/install.sh installs, a main form started as the program starts it, and access to the
' form's own routines.
Imports System.Reflection
Imports PT.LorriLia

''' <summary>
''' Tests reach these members without a qualifier because they sit in a module, as JobTests does
''' with NewRoot, MakeInspection and Invoke; the only state the tests share lives in My.Settings and
''' in files under the user's folders.
''' </summary>
Friend Module Fixture
    Friend Const Template As String = "/usr/local/share/CommonFiles/VelviRix/NASSCOv6.src"
    ' The MariaDB test database that .ci/run starts and fills (README).
    Friend ReadOnly MySqlServer As String = If(Environment.GetEnvironmentVariable("LORRILIA_MYSQL_SERVER"), "127.0.0.1")
    ''' <summary>
    ''' An environment variable overrides the default, as for the server; the two-argument If falls
    ''' back only when the variable is unset (Nothing), so a set but empty variable is used as it
    ''' is.
    ''' </summary>
    Friend ReadOnly MySqlDatabase As String = If(Environment.GetEnvironmentVariable("LORRILIA_MYSQL_DATABASE"), "lorrilia_test")
    ' stubs/Programs: the explorer.exe, notepad.exe, msaccess.exe and viewer stand-ins.
    Friend ReadOnly ProgramsFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/Programs"))

    ''' <summary>
    ''' Each call gets its own folder, named with a GUID in "N" form (32 hex digits, no hyphens), so
    ''' no test sees another's files; Staging and Archive start out empty.
    ''' </summary>
    Friend Function NewRoot() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "la-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "Staging"))
        Directory.CreateDirectory(Path.Combine(root, "Archive"))
        Return root
    End Function

    ''' <summary>Makes Staging\name\NASSCOv6.ptd with one mainline inspection and one observation.</summary>
    Friend Function MakeInspection(root As String, name As String, up As String, down As String, day As Integer) As String
        ' The file name is always NASSCOv6.ptd, which the template-filter test counts on; the
        ' folder name is what the inspection list shows and what Status looks up.
        Dim folder As String = Path.Combine(root, "Staging", name)
        Directory.CreateDirectory(folder)
        Dim ptd As String = Path.Combine(folder, "NASSCOv6.ptd")
        File.Copy(Template, ptd, True)
        ' RunID is fixed at 1 so the Details and Attachments rows below attach to this one run.
        ' The day is padded to two digits: day 2 gives #2024-03-02#.
        Exec(ptd, "INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH, [Date], Street) VALUES (1, '" & up & "', '" & down & "', #2024-03-" & day.ToString("00") & "#, 'Main St')")
        Exec(ptd, "INSERT INTO Details (RunID, ConditionCode, Footage) VALUES (1, 'CL', 12.5)")
        Exec(ptd, "INSERT INTO Attachments (RunID, Filename, FileLocation) VALUES (1, 'snap.jpg', '')")
        Return ptd
    End Function

    Friend Function MakeLibrary(path As String) As String
        File.Copy(Template, path, True)
        Return path
    End Function

    ''' <summary>
    ''' A new Jet connection is opened for each statement and closed after a successful Execute; a
    ''' failing statement's exception reaches the test.
    ''' </summary>
    Friend Sub Exec(db As String, sql As String)
        Dim c As New ADODB.ConnectionClass()
        c.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        c.Execute(sql)
        c.Close()
    End Sub

    ''' <summary>
    ''' Only the first column of the first row comes back, as an Object the caller converts (CLng
    ''' for a COUNT). Return reads it before Finally closes the connection, which also happens when
    ''' the query throws.
    ''' </summary>
    Friend Function Scalar(db As String, sql As String) As Object
        Dim c As New ADODB.ConnectionClass()
        c.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
        Try
            Dim rs As ADODB.Recordset = c.Execute(sql)
            Return rs.Fields(0).Value
        Finally
            c.Close()
        End Try
    End Function

    ''' <summary>
    ''' Methods are matched by name and argument count only, among public and non-public instance
    ''' methods, so Private handlers such as FindPTDs are reachable; if none match, First throws
    ''' InvalidOperationException.
    ''' </summary>
    Friend Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Dim m As MethodInfo = target.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public) _
            .First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            ' The routine's own exception is rethrown so a test sees its real failure instead of
            ' TargetInvocationException; the stack trace restarts here.
            Throw ex.InnerException
        End Try
    End Function

    Friend Sub SetField(target As Object, name As String, value As Object)
        ' Only non-public instance fields are searched; a name that isn't found makes GetField
        ' return Nothing and this line throw NullReferenceException. GetField below behaves the
        ' same.
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    Friend Function GetField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Friend ReadOnly Property StagingPathsFile As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "LorriLia Library Agent", "StagingPaths.txt")
        End Get
    End Property

    ' The user.config that Mono's settings provider keeps for this process.
    Friend ReadOnly Property SettingsFile As String
        Get
            ' The provider type is looked up by name inside the assembly that defines
            ' SettingsProvider; the property read next is static, so GetValue is given Nothing as
            ' its target.
            Dim provider As Type = GetType(Configuration.SettingsProvider).Assembly.GetType("System.Configuration.CustomizableFileSettingsProvider")
            Return CStr(provider.GetProperty("UserLocalFullPath", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing, Nothing))
        End Get
    End Property

    ''' <summary>
    ''' done is tested before each pass, so a condition that is already true returns at once;
    ''' reaching the limit also just returns, leaving any failure to the test's next assertion.
    ''' </summary>
    Friend Sub Pump(done As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until done() OrElse DateTime.Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Starts the main form on a library and archive folder, with the staging folder checked.</summary>
    Friend Function NewForm(library As String, archive As String, staging As String, Optional keepStagingPaths As Boolean = False) As frmMain
        If Not keepStagingPaths Then File.Delete(StagingPathsFile)
        ' One Default settings instance serves the whole test run, so each setting a test may
        ' change is put back to a known value before every form starts.
        With Global.My.MySettings.Default
            .CallUpgrade = False
            .AutoSearch = False
            .LibraryStatusCheck = True
            .LibraryType = 0
            .TransferDisabled = False
            .TransferOnly = False
            .TransferBehavior = General.TransferBehavior.Ask
            .AutoDelete = False
            .DeleteAfter = 999
            .NoLibrary = False
            .MRUTemplateFilter = ""
            .MRULibrary = library
            .MRUArchiveDir = archive
        End With
        Dim f As New frmMain()
        f.Show()
        Application.DoEvents()
        If staging IsNot Nothing Then f.lvwStagingPaths.Items.Add(staging, staging, "").Checked = True
        Return f
    End Function

    ''' <summary>Find (the Find button) and wait for the list.</summary>
    Friend Sub Find(f As frmMain)
        Invoke(f, "FindPTDs")
    End Sub

    ''' <summary>
    ''' Reads the named sub-item of the first item whose text equals folder; when two items share
    ''' that text only the first is read, and when none does, First throws.
    ''' </summary>
    Friend Function Status(f As frmMain, folder As String, column As String) As String
        Return f.lvwInspections.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = folder).SubItems(column).Text
    End Function
End Module
