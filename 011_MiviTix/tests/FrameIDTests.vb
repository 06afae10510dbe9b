' xUnit tests of FrameID and Common against a real Jet data file. xUnit creates a new FrameIDTests
' instance for each test, so each test gets its own GUID-named folder holding a five-byte video
' and a data file. That file has one run, manhole and connection, plus one row at frame 120 in
' each of Details, Attachments and AdditionalData; Dispose deletes the folder. The expected values
' are built directly with ElraVik.StringEncrypt, which pins the chain: VideoID = encrypt(MD5 of
' the video, key) and FrameID = encrypt(frame number text, VideoID).
Imports MiviTix

Public Class FrameIDTests
    Implements IDisposable

    Private ReadOnly Key As String = "*" & Chr(234) & "&{" & vbFormFeed & "J("
    ''' <summary>
    ''' The "N" format gives 32 hex digits without hyphens, so no two test instances share a folder.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "FrameIDTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Db As String

    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "run1.mpg"), "video")
        Db = Path.Combine(Folder, "Data.ptd")
        File.WriteAllBytes(Db, New Byte() {})
        ' All statements run in order on one connection, so the CREATE TABLE statements must come
        ' before the inserts that fill them.
        Execute("CREATE TABLE Runs (RunID COUNTER PRIMARY KEY, MPEGPath TEXT(255))",
                "CREATE TABLE Manholes (MHID COUNTER PRIMARY KEY, Video_File TEXT(255))",
                "CREATE TABLE Connections (ConnectionID COUNTER PRIMARY KEY, Video_File TEXT(255))",
                "CREATE TABLE Details (DetailID COUNTER PRIMARY KEY, RunID LONG, MHID LONG, ConnectionID LONG, VideoFrameNumber LONG)",
                "CREATE TABLE Attachments (AttachmentID COUNTER PRIMARY KEY, RunID LONG, MHID LONG, ConnectionID LONG, DetailID LONG, VideoFrameNumber LONG)",
                "CREATE TABLE AdditionalData (RunID LONG, MHID LONG, ConnectionID LONG, DetailID LONG, VideoFrameNumber LONG, DataValue TEXT(50))",
                "INSERT INTO Runs (MPEGPath) VALUES ('run1.mpg')",
                "INSERT INTO Manholes (Video_File) VALUES ('NOVIDEO')",
                "INSERT INTO Connections (Video_File) VALUES ('NOVIDEO')",
                "INSERT INTO Details (RunID, MHID, ConnectionID, VideoFrameNumber) VALUES (1, 0, 0, 120)",
                "INSERT INTO Attachments (RunID, MHID, ConnectionID, DetailID, VideoFrameNumber) VALUES (1, 0, 0, 1, 120)",
                "INSERT INTO AdditionalData (RunID, MHID, ConnectionID, DetailID, VideoFrameNumber, DataValue) VALUES (1, 0, 0, 1, 120, 'x')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Private Sub Execute(ParamArray sql() As String)
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Db)
            conn.Open()
            For Each s As String In sql
                Using cmd As New OleDb.OleDbCommand(s, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Every value is turned into text with ToString, so a NULL field reads back as an empty
    ''' string.
    ''' </summary>
    Private Function Column(table As String, col As String) As String()
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Db)
            conn.Open()
            Using cmd As New OleDb.OleDbCommand("SELECT " & col & " FROM " & table, conn)
                Using r As OleDb.OleDbDataReader = cmd.ExecuteReader()
                    Dim values As New List(Of String)
                    While r.Read() : values.Add(r(0).ToString()) : End While
                    Return values.ToArray()
                End Using
            End Using
        End Using
    End Function

    <Fact>
    Public Sub UpdateDB_FillsVideoAndFrameIDsOfEveryTable()
        Assert.True(FrameID.UpdateDB(Db, Key))
        Dim videoID As String = FrameID.GetVideoID(Db, 2, 1)
        ' The third argument of GetVideoID names run 1, the only run in the file.
        Assert.Equal(ElraVik.StringEncrypt.EncryptText(FrameID.CalcFile(Path.Combine(Folder, "run1.mpg")), Key, True), videoID)
        Dim expected As String = ElraVik.StringEncrypt.EncryptText("120", videoID, True)
        Assert.Equal({expected}, Column("Details", "FrameID"))
        Assert.Equal({expected}, Column("Attachments", "FrameID"))
        Assert.Equal({expected}, Column("AdditionalData", "FrameID"))
        ' A manhole whose video is NOVIDEO is expected to get an empty VideoID.
        Assert.Equal({""}, Column("Manholes", "VideoID"))
    End Sub

    <Fact>
    Public Sub UpdateDB_FillsTheOtherTablesWhenAdditionalDataHasItsOwnKey()
        ' AdditionalData is rebuilt with its own counter key and a MEMO column, so UpdateDB must
        ' still fill the other tables when that table is laid out differently.
        Execute("DROP TABLE AdditionalData",
                "CREATE TABLE AdditionalData (ID COUNTER PRIMARY KEY, RunID LONG, MHID LONG, ConnectionID LONG, DetailID LONG, VideoFrameNumber LONG, IncData MEMO)",
                "INSERT INTO AdditionalData (RunID, MHID, ConnectionID, DetailID, VideoFrameNumber, IncData) VALUES (1, 0, 0, 1, 120, 'x')")
        Assert.True(FrameID.UpdateDB(Db, Key))
        Dim expected As String = ElraVik.StringEncrypt.EncryptText("120", FrameID.GetVideoID(Db, 2, 1), True)
        Assert.Equal({expected}, Column("Details", "FrameID"))
    End Sub

    <Fact>
    Public Sub WrongKeyOrMissingFile_ChangesNothing()
        ' A wrong key returns False and, per the final assert, does not even add the VideoID
        ' column to Runs.
        Assert.False(FrameID.UpdateDB(Db, "other key"))
        Assert.False(FrameID.FillFrameID(Db, "Details", "other key"))
        Assert.False(FrameID.UpdateDB(Path.Combine(Folder, "missing.ptd"), Key))
        Assert.Equal("", FrameID.GetVideoID(Path.Combine(Folder, "missing.ptd"), 2, 1))
        ' Column throws OleDbException when the column is missing, which is how the test proves
        ' that the schema is unchanged.
        Assert.Throws(Of OleDb.OleDbException)(Sub() Column("Runs", "VideoID"))
    End Sub

    <Fact>
    Public Sub UpdateDB_RollsBackWhenAStepFails()
        ' Without Attachments a later step of UpdateDB fails, and the asserts expect the columns
        ' added by the earlier steps to be gone as well.
        Execute("DROP TABLE Attachments")
        Assert.False(FrameID.UpdateDB(Db, Key))
        Assert.Throws(Of OleDb.OleDbException)(Sub() Column("Runs", "VideoID"))
        Assert.Throws(Of OleDb.OleDbException)(Sub() Column("Details", "FrameID"))
    End Sub

    <Fact>
    Public Sub CompactDBJRO_KeepsTheDataAndCalcFileGivesTheMD5()
        Assert.True(FrameID.CompactDBJRO(Db, ""))
        ' After compacting with a password, the plain connection used by Column must still read
        ' the data.
        Assert.True(FrameID.CompactDBJRO(Db, "password"))
        Assert.Equal({"run1.mpg"}, Column("Runs", "MPEGPath"))
        ' The expected hash is the MD5 of the ASCII text "video", compared in lower case so the
        ' case of the hex returned by CalcFile does not matter.
        Assert.Equal(String.Concat(Security.Cryptography.MD5.Create().ComputeHash(Text.Encoding.ASCII.GetBytes("video")).Select(Function(b) b.ToString("x2"))),
                     FrameID.CalcFile(Path.Combine(Folder, "run1.mpg")).ToLowerInvariant())
        ' A missing file gives an empty string instead of an exception.
        Assert.Equal("", FrameID.CalcFile(Path.Combine(Folder, "missing.mpg")))
    End Sub

End Class

Public Class CommonTests

    <Fact>
    Public Sub RelativePathAndRegistryValue()
        ' Same folder: the result is .\Video\a.mpg; one level deeper, the next case gives
        ' ..\a.mpg.
        Assert.Equal(Path.Combine(".", "Video", "a.mpg"), Common.RelativePathTo(Path.Combine("/data", "lib", "x.ptd"), Path.Combine("/data", "lib", "Video", "a.mpg")))
        Assert.Equal(Path.Combine("..", "a.mpg"), Common.RelativePathTo(Path.Combine("/data", "lib", "sub", "x.ptd"), Path.Combine("/data", "lib", "a.mpg")))
        ' A folder path with a trailing separator is taken as the base folder itself and gives the
        ' same result as the data file inside it.
        Assert.Equal(Path.Combine(".", "Video", "a.mpg"), Common.RelativePathTo(Path.Combine("/data", "lib") & Path.DirectorySeparatorChar, Path.Combine("/data", "lib", "Video", "a.mpg")))
        Common.SetRegValue("TestValue", "17")
        ' The key is opened directly, not through GetRegValue, so the test checks where
        ' SetRegValue actually wrote.
        Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\VelviRix\LorriLia Library Agent")
            Assert.Equal("17", CStr(k.GetValue("TestValue")))
        End Using
    End Sub

End Class
