' Builds a small data file with the Jet OLE DB provider and then drives FrameID over it the way a
' caller would, printing each result. Main first reports system and registry facts through Common.
' It then creates a dummy video and the data file and lets UpdateDB fill every table. Next it adds
' one more observation and one more run, fills them on their own with FillFrameID and FillVideoID,
' compacts the file and lists each frame with its FrameID. Each database step opens and closes its
' own connection, so Main holds no connection while FrameID works on the file.
Imports System.Reflection
Imports MiviTix

' The caller's part (the LorriLia Library Agent): it checks the system, keeps a registry value, and
' has FrameID fill the video and frame IDs of a small LorriLia data file that it creates.
<Assembly: AssemblyCompany("VelviRix")>
<Assembly: AssemblyTitle("LorriLia Library Agent")>

Module Program

    ' The key that the callers pass to FrameID.
    Private ReadOnly CallerKey As String = "*" & Chr(234) & "&{" & vbFormFeed & "J("

    Function Main(args() As String) As Integer
        ' Without an argument a fixed folder under the temp path is reused across runs, which is
        ' why CreateDataFile deletes an older data file first.
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "FrameIDExample"))
        Directory.CreateDirectory(folder)
        Console.WriteLine("OS: " & Common.OSVersion() & "  XP: " & Common.IsWindowsXP() & "  Vista: " & Common.IsWindowsVista() & "  7: " & Common.IsWindows7() & "  8: " & Common.IsWindows8())
        Console.WriteLine("Admin: " & Common.IsAdmin() & "  User: " & Common.UserName() & "  Machine: " & Common.MachineName())
        ' Written and then read back with a default, so a value that was not stored prints
        ' "(none)" instead of failing.
        Common.SetRegValue("ExampleValue", "42")
        Console.WriteLine("Registry value read back: " & CStr(Common.GetRegValue("ExampleValue", "(none)")))

        Dim video As String = Path.Combine(folder, "run1.mpg")
        ' Only the content matters: CalcFile hashes the bytes, so any text serves as a video here.
        File.WriteAllBytes(video, Text.Encoding.ASCII.GetBytes("not really a video"))
        Dim db As String = Path.Combine(folder, "Example.ptd")
        CreateDataFile(db)
        ' The media pointers are kept relative to the data file.
        Console.WriteLine("Relative path: " & Common.RelativePathTo(db, Path.Combine(folder, "Video", "run1.mpg")))
        ' Per the tests, CalcFile gives the MD5 of the file as hex, the value UpdateDB encrypts
        ' with the key into the run's VideoID.
        Console.WriteLine("CalcFile: " & FrameID.CalcFile(video))
        Console.WriteLine("UpdateDB: " & FrameID.UpdateDB(db, CallerKey))
        Console.WriteLine("GetVideoID(run 1): " & FrameID.GetVideoID(db, 2, 1))
        ' A later observation and a later run, filled on their own.
        Execute(db, "INSERT INTO Details (RunID, MHID, ConnectionID, VideoFrameNumber) VALUES (?, ?, ?, ?)", 1, 0, 0, 480)
        Console.WriteLine("FillFrameID(Details): " & FrameID.FillFrameID(db, "Details", CallerKey))
        ' The new run stores the full video path instead of a relative name and gets RunID 2,
        ' because the counter continues after run 1.
        Execute(db, "INSERT INTO Runs (MPEGPath) VALUES (?)", video)
        Console.WriteLine("FillVideoID(Runs): " & FrameID.FillVideoID(db, "Runs", "MPEGPath", CallerKey))
        Console.WriteLine("GetVideoID(run 2): " & FrameID.GetVideoID(db, 2, 2))
        ' Called with an empty password string, as the tests also do before reading the file again
        ' through a plain connection.
        Console.WriteLine("CompactDBJRO: " & FrameID.CompactDBJRO(db, ""))
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            conn.Open()
            ' These are the three tables whose rows carry a VideoFrameNumber, so each printed row
            ' pairs a frame with the FrameID filled for it.
            For Each table As String In New String() {"Details", "Attachments", "AdditionalData"}
                Using cmd As New OleDb.OleDbCommand("SELECT VideoFrameNumber, FrameID FROM " & table, conn)
                    Using r As OleDb.OleDbDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Console.WriteLine(table & ": frame " & r(0).ToString() & " -> FrameID " & r(1).ToString())
                        End While
                    End Using
                End Using
            Next
        End Using
        Return 0
    End Function

    ''' <summary>A LorriLia-style data file: one run with its video, a manhole, a connection, observations.</summary>
    Sub CreateDataFile(db As String)
        ' Removing an older file makes every COUNTER column start again at 1, which the fixed IDs
        ' in the rows below depend on.
        If File.Exists(db) Then File.Delete(db)
        File.WriteAllBytes(db, New Byte() {})
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            conn.Open()
            For Each sql As String In New String() {
                "CREATE TABLE Runs (RunID COUNTER PRIMARY KEY, MPEGPath TEXT(255))",
                "CREATE TABLE Manholes (MHID COUNTER PRIMARY KEY, Video_File TEXT(255))",
                "CREATE TABLE Connections (ConnectionID COUNTER PRIMARY KEY, Video_File TEXT(255))",
                "CREATE TABLE Details (DetailID COUNTER PRIMARY KEY, RunID LONG, MHID LONG, ConnectionID LONG, VideoFrameNumber LONG)",
                "CREATE TABLE Attachments (AttachmentID COUNTER PRIMARY KEY, RunID LONG, MHID LONG, ConnectionID LONG, DetailID LONG, Filename TEXT(255), VideoFrameNumber LONG)",
                "CREATE TABLE AdditionalData (RunID LONG, MHID LONG, ConnectionID LONG, DetailID LONG, VideoFrameNumber LONG, DataValue TEXT(50))"}
                Using cmd As New OleDb.OleDbCommand(sql, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' Each entry holds the SQL text first and then its values in placeholder order; DetailID 1
        ' and 2 in the last two rows are the frame-120 and frame-360 details, inserted in that
        ' order.
        Dim rows As New List(Of Object()) From {
                New Object() {"INSERT INTO Runs (MPEGPath) VALUES (?)", "run1.mpg"},
                New Object() {"INSERT INTO Manholes (Video_File) VALUES (?)", "NOVIDEO"},
                New Object() {"INSERT INTO Connections (Video_File) VALUES (?)", "NOVIDEO"},
                New Object() {"INSERT INTO Details (RunID, MHID, ConnectionID, VideoFrameNumber) VALUES (?, ?, ?, ?)", 1, 0, 0, 120},
                New Object() {"INSERT INTO Details (RunID, MHID, ConnectionID, VideoFrameNumber) VALUES (?, ?, ?, ?)", 1, 0, 0, 360},
                New Object() {"INSERT INTO Attachments (RunID, MHID, ConnectionID, DetailID, Filename, VideoFrameNumber) VALUES (?, ?, ?, ?, ?, ?)", 1, 0, 0, 1, "snap1.jpg", 120},
                New Object() {"INSERT INTO AdditionalData (RunID, MHID, ConnectionID, DetailID, VideoFrameNumber, DataValue) VALUES (?, ?, ?, ?, ?, ?)", 1, 0, 0, 2, 360, "Extra"}}
        For Each row As Object() In rows
            ' row(0) is the SQL; the remaining items become the ParamArray.
            Execute(db, CStr(row(0)), row.Skip(1).ToArray())
        Next
    End Sub

    Sub Execute(db As String, sql As String, ParamArray values() As Object)
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            conn.Open()
            Using cmd As New OleDb.OleDbCommand(sql, conn)
                For k As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & k, values(k))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Module
