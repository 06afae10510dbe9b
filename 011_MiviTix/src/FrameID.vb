' Maintains video and frame identifiers in a password-protected Jet database, and compacts or
' strips the password from such databases through the JRO component. GetVideoID reads a stored
' VideoID for one inspection. FillVideoID hashes each referenced video file with MD5 and stores
' the result, encrypted with Key, as VideoID. FillFrameID encrypts each row's VideoFrameNumber
' with its inspection's VideoID into FrameID. UpdateDB runs these steps in one transaction and
' fills the Runs, Manholes and Connections VideoIDs before any FrameID, because FrameID needs
' them. Each public Shared worker has an instance twin for COM callers, and the private helpers
' either join a caller's transaction passed ByRef or open their own connection and transaction.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports OleDb
Imports ElraVik.StringEncrypt

''' <summary>
''' The three GUIDs are, in order, the COM class, interface and events identifiers and repeat the
''' constants below; changing any of them changes the COM identity that registered clients bind to.
''' </summary>
<ComClass("4fb9e1ba-d95e-4b50-86b1-f0eaa5378ce8", "2559dd66-ef58-453d-835b-417e1f8412c7", "d1524e54-29dd-4c6e-b73e-155beee923c8")>
Public Class FrameID

    ''' <summary>
    ''' Kept equal to the first, second and third GUID of the ComClass attribute above.
    ''' </summary>
    Public Const ClassId As String = "4fb9e1ba-d95e-4b50-86b1-f0eaa5378ce8"
    Public Const InterfaceId As String = "2559dd66-ef58-453d-835b-417e1f8412c7"
    Public Const EventsId As String = "d1524e54-29dd-4c6e-b73e-155beee923c8"

#Region "Public methods"

    ''' <summary>
    ''' COM clients reach only instance members, so each ...COM method forwards its arguments
    ''' unchanged to the Shared worker of the same name.
    ''' </summary>
    Public Function GetVideoIDCOM(DBPath As String, InspectionType As Integer, InspectionID As Integer) As String
        Return GetVideoID(DBPath, InspectionType, InspectionID)
    End Function

    ''' <summary>
    ''' Returns the VideoID text for one inspection, or "" for bad arguments, a missing file, a
    ''' missing row or any database error; no exception escapes.
    ''' </summary>
    Public Shared Function GetVideoID(DBPath As String, InspectionType As Integer, InspectionID As Integer) As String
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim Command As OleDb.OleDbCommand = Nothing
        Try
            If String.IsNullOrEmpty(DBPath) Then
                Return ""
            End If
            ' Only types 1, 2 and 4 pass; 2 reaches the Runs query through Case Else, while 3 or 0
            ' return "" before the database is opened.
            If InspectionType <> 1 And InspectionType <> 2 And InspectionType <> 4 Then
                Return ""
            End If
            If InspectionID <= 0 Then
                Return ""
            End If
            If Not File.Exists(DBPath) Then
                Return ""
            End If
            ' The database password is the DecryptText result with NUL characters removed; the
            ' same expression recurs in every method that opens a connection, so a change must be
            ' made in all of them.
            Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                    DBPath & ";Jet OLEDB:Database Password=" & _
                    "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
            Connection.Open()
            Command = Connection.CreateCommand()
            ' Maps the type to its table and id column: 1 to Manholes.MHID, 4 to
            ' Connections.ConnectionID, and 2 to Runs.RunID.
            Select Case InspectionType
                Case 1  'MH
                    Command.CommandText = "SELECT VideoID FROM Manholes WHERE MHID = " & _
                            CStr(InspectionID)
                Case 4  'Connection
                    Command.CommandText = "SELECT VideoID FROM Connections WHERE ConnectionID = " & _
                            CStr(InspectionID)
                Case Else   'Run & LateralRun
                    Command.CommandText = "SELECT VideoID FROM Runs WHERE RunID = " & _
                            CStr(InspectionID)
            End Select
            
            ' With no matching row ExecuteScalar yields Nothing and ToString throws, which the
            ' Catch turns into "".
            Return Command.ExecuteScalar.ToString
        Catch ex As Exception
            Return ""
        Finally
            ' Runs on every return path, including the early validation returns, where Command and
            ' Connection are still Nothing and are skipped.
            If Command IsNot Nothing Then
                Command.Dispose()
            End If
            Command = Nothing
            If Connection IsNot Nothing Then
                If Connection.State <> ConnectionState.Closed Then
                    Connection.Close()
                End If
                Connection.Dispose()
            End If
            Connection = Nothing
        End Try
    End Function

#Region "Fill FrameID"

    ''' <summary>
    ''' Passes Nothing for the transaction, so FillFrameID opens, commits and closes its own
    ''' connection.
    ''' </summary>
    Public Function FillFrameIDCOM(ByVal DBPath As String, _
                                ByVal TableName As String, _
                                ByVal Key As String, _
                                Optional ByVal KeyFields As String = "") As Boolean
        Return FillFrameID(DBPath, TableName, Key, Nothing, KeyFields)
    End Function

    ''' <summary>
    ''' Writes FrameID for each row of TableName that has a VideoFrameNumber and an empty FrameID,
    ''' and returns True on success or False on bad arguments or any error. With a live Trans it
    ''' works inside the caller's transaction and neither commits nor closes it. Otherwise it owns
    ''' the connection and transaction, and because Trans is ByRef the caller's variable holds that
    ''' transaction during the call and is reset to Nothing at the end. KeyFields, a comma-separated
    ''' column list, replaces the default select list.
    ''' </summary>
    Public Shared Function FillFrameID(ByVal DBPath As String, _
                                ByVal TableName As String, _
                                ByVal Key As String, _
                                Optional ByRef Trans As OleDb.OleDbTransaction = Nothing, _
                                Optional ByVal KeyFields As String = "") As Boolean
        Dim Adapter As OleDb.OleDbDataAdapter = Nothing
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim dt As DataTable = Nothing
        Dim CreatedTransaction As Boolean = False
        Try
            ' A transaction whose Connection is Nothing counts as absent, so the method opens its
            ' own instead of failing on Trans.Connection below.
            If Trans IsNot Nothing AndAlso Trans.Connection IsNot Nothing Then
                CreatedTransaction = False
            Else
                CreatedTransaction = True
            End If
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If String.IsNullOrEmpty(TableName) Then
                Return False
            End If
            If String.IsNullOrEmpty(Key) Then
                Return False
            Else
                ' Key has to equal one fixed string exactly. Any other value returns False before
                ' the database is touched, so callers cannot pass an arbitrary key.
                If Key <> "*" & Chr(234) & "&{" & vbFormFeed & "J(" Then
                    Return False
                End If
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If
            ' QuoteName throws ArgumentException for an empty name or one containing an inner
            ' bracket; the Catch turns that into False.
            TableName = QuoteName(TableName)

            ' Only in this case is Trans assigned; from here on all commands run through
            ' Trans.Connection, whichever side owns it.
            If CreatedTransaction Then
                Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                    DBPath & ";Jet OLEDB:Database Password=" & _
                    "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
                Connection.Open()
                Trans = Connection.BeginTransaction()
            End If

            Dim Schema As DataTable = Nothing
            ' Reads at most one row only to obtain the schema; KeyInfo makes GetSchemaTable fill
            ' the IsKey column that the loops below test.
            Dim SchemaCommand As New OleDbCommand(String.Format("SELECT TOP 1 * FROM {0}", TableName), Trans.Connection)
            SchemaCommand.Transaction = Trans
            Dim Reader As OleDb.OleDbDataReader = SchemaCommand.ExecuteReader(CommandBehavior.KeyInfo)
            Schema = Reader.GetSchemaTable
            SchemaCommand.Dispose()
            Reader.Close()
            Reader = Nothing

            ' When the table has key columns, this default list requires all six columns to exist,
            ' or Fill throws and the method returns False.
            Dim Query As String = "[FrameID], VideoFrameNumber, RunID, MHID, ConnectionID, DetailID"
            Dim KeyFound As Boolean = False
            ' KeyFields replaces the default column list, except that VideoFrameNumber is always
            ' read, so later code checks dt.Columns before reading the inspection id columns.
            If Not String.IsNullOrEmpty(KeyFields) Then
                Query = ""
                ' Each listed name is bracketed. For example, UpdateDB passes "[FrameID]", which
                ' gives "[FrameID], [VideoFrameNumber]", and the key columns are then added after
                ' it.
                For Each KeyField As String In KeyFields.Split(","c)
                    If String.IsNullOrEmpty(Query) Then
                        Query = QuoteName(KeyField)
                    Else
                        Query &= ", " & QuoteName(KeyField)
                    End If
                Next
                If Query.IndexOf("[VideoFrameNumber]", StringComparison.OrdinalIgnoreCase) < 0 Then
                    Query &= ", [VideoFrameNumber]"
                End If
            End If
            ' Key columns are appended because the command builder further down needs them in the
            ' select to build the UPDATE's WHERE clause.
            For Each SchemaRow As DataRow In Schema.Rows
                If Not IsDBNull(SchemaRow("IsKey")) AndAlso CBool(SchemaRow("IsKey")) Then
                    KeyFound = True
                    Query &= ", " & SchemaRow("ColumnName").ToString
                End If
            Next
            ' With no key column the list is rebuilt from every column, but the command builder
            ' still needs a key; for AdditionalData, UpdateDB runs CheckKeys first so that a
            ' primary key exists.
            If Not KeyFound Then
                'add all columns
                Query = ""
                For Each SchemaRow As DataRow In Schema.Rows
                    If String.IsNullOrEmpty(Query) Then
                        Query &= SchemaRow("ColumnName").ToString
                    Else
                        Query &= "," & SchemaRow("ColumnName").ToString
                    End If
                Next
            End If
            Schema.Dispose()
            Schema = Nothing

            ' The filter limits the work to unfilled rows, so a second run skips rows that already
            ' have a FrameID.
            Adapter = New OleDb.OleDbDataAdapter("SELECT " & Query & " FROM " & _
                            TableName & " WHERE (NOT VideoFrameNumber IS NULL) AND " & _
                            "( (FrameID IS NULL) OR (FrameID = '') )", Trans.Connection)
            Adapter.SelectCommand.Transaction = Trans
            dt = New DataTable
            Adapter.Fill(dt)

            ' The checks inside repeat the SQL filter on the loaded row before any lookup is made.
            For Each datarow As DataRow In dt.Rows
                If Not IsDBNull(datarow.Item("VideoFrameNumber")) Then
                    If IsDBNull(datarow.Item("FrameID")) OrElse String.IsNullOrEmpty(datarow.Item("FrameID").ToString) Then
                        'look for VideoID
                        Dim VideoID As String = ""
                        Dim Command As OleDb.OleDbCommand = Nothing
                        ' The first positive id wins in the order RunID, MHID, ConnectionID. For
                        ' example, RunID 0 with MHID 12 queries Manholes for MHID 12. Each IndexOf
                        ' test covers a KeyFields list that omits the column.
                        If dt.Columns.IndexOf("RunID") >= 0 AndAlso _
                                Not IsDBNull(datarow("RunID")) AndAlso _
                                CInt(datarow("RunID")) > 0 Then
                            'has run id
                            Command = New OleDb.OleDbCommand("SELECT VideoID FROM Runs WHERE RunID = " & CInt(datarow("RunID")), Trans.Connection)
                        ElseIf dt.Columns.IndexOf("MHID") >= 0 AndAlso _
                                Not IsDBNull(datarow("MHID")) AndAlso _
                                CInt(datarow("MHID")) > 0 Then
                            'is mh inspection
                            Command = New OleDb.OleDbCommand("SELECT VideoID FROM Manholes WHERE MHID = " & CInt(datarow("MHID")), Trans.Connection)
                        ElseIf dt.Columns.IndexOf("ConnectionID") >= 0 AndAlso _
                                Not IsDBNull(datarow("ConnectionID")) AndAlso _
                                CInt(datarow("ConnectionID")) > 0 Then
                            'is lateral inspection
                            Command = New OleDb.OleDbCommand("SELECT VideoID FROM Connections WHERE ConnectionID = " & CInt(datarow("ConnectionID")), Trans.Connection)
                        End If
                        ' With no usable id, Command stays Nothing, VideoID stays "" and the row
                        ' is left unchanged.
                        If Command IsNot Nothing Then
                            Command.Transaction = Trans
                            ' A missing Runs, Manholes or Connections row makes ExecuteScalar
                            ' return Nothing, and ToString then throws; the error is swallowed so
                            ' that one row cannot abort the whole table.
                            Try
                                VideoID = Command.ExecuteScalar.ToString
                            Catch innerex As Exception
                                'no video for this inspection or something else wrong
                            End Try
                            Command.Dispose()
                        End If
                        Command = Nothing

                        ' Rows whose inspection has no VideoID yet keep an empty FrameID, so a
                        ' later run after FillVideoID can still fill them.
                        If Not String.IsNullOrEmpty(VideoID) Then
                            ' The encryption key here is the inspection's VideoID, not Key, so the
                            ' same frame number gives different FrameIDs under different videos.
                            datarow.Item("FrameID") = datarow.Item("VideoFrameNumber").ToString.EncryptText(VideoID, True)
                        End If
                    End If
                End If
            Next

            ' The command builder derives the UPDATE from the select above and the key columns it
            ' contains; the UPDATE must be enlisted in Trans like every other command on the
            ' connection.
            Adapter.UpdateCommand = (New OleDb.OleDbCommandBuilder(Adapter)).GetUpdateCommand()
            Adapter.UpdateCommand.Transaction = Trans
            ' Update sends only the rows changed in the loop; untouched rows produce no
            ' statements.
            Adapter.Update(dt)

            ' A transaction passed in by the caller is never committed here; only the caller
            ' decides about commit.
            If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Commit()

            Return True
        Catch ex As Exception
            ' On a shared transaction nothing is rolled back here; the caller sees False and rolls
            ' back itself, as UpdateDB does.
            If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
            End If
            dt = Nothing
            If Adapter IsNot Nothing Then
                Adapter.Dispose()
            End If
            Adapter = Nothing
            ' Disposal and the reset of the ByRef Trans apply only to a transaction this call
            ' created, so a caller's transaction survives.
            If CreatedTransaction Then
                If Trans IsNot Nothing Then
                    Trans.Dispose()
                End If
                Trans = Nothing
                If Connection IsNot Nothing Then
                    If Connection.State <> ConnectionState.Closed Then
                        Connection.Close()
                    End If
                    Connection.Dispose()
                End If
                Connection = Nothing
            End If
        End Try
    End Function

#End Region

#Region "Fill VideoID"

    ''' <summary>
    ''' Passes Nothing for the transaction, so FillVideoID runs in its own connection and
    ''' transaction.
    ''' </summary>
    Public Function FillVideoIDCOM(ByVal DBPath As String, _
                               ByVal TableName As String, _
                               ByVal VideoPathFieldName As String, _
                               ByVal Key As String) As Boolean
        Return FillVideoID(DBPath, TableName, VideoPathFieldName, Key, Nothing)
    End Function

    ''' <summary>
    ''' Stores an encrypted hash of each row's video file in VideoID for rows whose VideoID is empty
    ''' and whose VideoPathFieldName column is set. It returns True on success and False on bad
    ''' arguments or any error, with the same transaction ownership rules as FillFrameID.
    ''' </summary>
    Public Shared Function FillVideoID(ByVal DBPath As String, _
                                ByVal TableName As String, _
                                ByVal VideoPathFieldName As String, _
                                ByVal Key As String, _
                                Optional ByRef Trans As OleDb.OleDbTransaction = Nothing) As Boolean
        Dim Adapter As OleDb.OleDbDataAdapter = Nothing
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim dt As DataTable = Nothing
        Dim CreatedTransaction As Boolean = False
        Try
            ' A transaction without a Connection is treated as absent, as in FillFrameID.
            If Trans IsNot Nothing AndAlso Trans.Connection IsNot Nothing Then
                CreatedTransaction = False
            Else
                CreatedTransaction = True
            End If

            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If String.IsNullOrEmpty(TableName) Then
                Return False
            End If
            If String.IsNullOrEmpty(VideoPathFieldName) Then
                Return False
            End If
            If String.IsNullOrEmpty(Key) Then
                Return False
            Else
                ' Key passes only as the fixed string; the same value later encrypts each VideoID.
                If Key <> "*" & Chr(234) & "&{" & vbFormFeed & "J(" Then
                    Return False
                End If
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If
            ' Both names are bracketed for the SQL; the bracketed VideoPathFieldName then has its
            ' brackets stripped again wherever it indexes a DataRow, whose column names carry
            ' none.
            TableName = QuoteName(TableName)
            VideoPathFieldName = QuoteName(VideoPathFieldName)

            If CreatedTransaction Then
                Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                    DBPath & ";Jet OLEDB:Database Password=" & _
                    "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
                Connection.Open()
                Trans = Connection.BeginTransaction()
            End If

            Dim Schema As DataTable = Nothing
            ' Reads one row only for schema with key information, as in FillFrameID.
            Dim SchemaCommand As New OleDbCommand(String.Format("SELECT TOP 1 * FROM {0}", TableName), Trans.Connection)
            SchemaCommand.Transaction = Trans
            Dim Reader As OleDb.OleDbDataReader = SchemaCommand.ExecuteReader(CommandBehavior.KeyInfo)
            Schema = Reader.GetSchemaTable
            SchemaCommand.Dispose()
            Reader.Close()
            Reader = Nothing

            ' Unlike FillFrameID, this keeps the path and VideoID columns when the table has no
            ' key, so the UPDATE can only be built for keyed tables.
            Dim Query As String = VideoPathFieldName & ", [VideoID]"
            For Each SchemaRow As DataRow In Schema.Rows
                If Not IsDBNull(SchemaRow("IsKey")) AndAlso CBool(SchemaRow("IsKey")) Then
                    Query &= ", " & SchemaRow("ColumnName")
                End If
            Next
            Schema.Dispose()
            Schema = Nothing

            ' Only rows with an empty VideoID and a non-empty path are loaded, so rows already
            ' filled are never hashed again.
            Adapter = New OleDb.OleDbDataAdapter("SELECT " & Query & " FROM " & _
                            TableName & " WHERE ((VideoID IS NULL) OR (VideoID = '')) AND " & _
                            "(NOT " & VideoPathFieldName & " IS NULL) AND " & _
                            "(NOT " & VideoPathFieldName & " = '' )", Trans.Connection)
            Adapter.SelectCommand.Transaction = Trans
            dt = New DataTable
            Adapter.Fill(dt)

            For Each datarow As DataRow In dt.Rows
                ' Repeats the SQL filter on the loaded row before the path is resolved.
                If Not IsDBNull(datarow.Item(VideoPathFieldName.Replace("[", "").Replace("]", ""))) AndAlso _
                        Not String.IsNullOrEmpty(datarow.Item(VideoPathFieldName.Replace("[", "").Replace("]", "")).ToString) Then
                    If IsDBNull(datarow.Item("VideoID")) OrElse String.IsNullOrEmpty(datarow.Item("VideoID")) Then
                        Dim VideoPath As String = ""
                        ' A rooted path is used as stored. A relative one is resolved against the
                        ' database's folder: for a database at D:\Jobs\a.mdb, "Video\r1.mpg"
                        ' becomes D:\Jobs\Video\r1.mpg. The marker NOVIDEO, in any letter case,
                        ' resolves to no path.
                        If Path.IsPathRooted(datarow.Item(VideoPathFieldName.Replace("[", "").Replace("]", "")).ToString) Then
                            VideoPath = datarow.Item(VideoPathFieldName.Replace("[", "").Replace("]", "")).ToString
                        Else
                            If datarow.Item(VideoPathFieldName.Replace("[", "").Replace("]", "")).ToString.ToUpper <> "NOVIDEO" Then
                                VideoPath = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(DBPath), datarow.Item(VideoPathFieldName.Replace("[", "").Replace("]", "")).ToString))
                            End If
                        End If
                        ' A path that does not resolve to an existing file leaves VideoID empty,
                        ' so the row is picked up again on a later run once the file is present.
                        If Not String.IsNullOrEmpty(VideoPath) AndAlso File.Exists(VideoPath) Then
                            ' CalcFile gives the file's MD5 as 32 lowercase hex characters (or ""
                            ' if reading fails), which is then encrypted with Key.
                            Dim VideoID As String = CalcFile(VideoPath)
                            VideoID = VideoID.EncryptText(Key, True)
                            datarow.Item("VideoID") = VideoID
                        End If
                    End If
                End If
            Next

            ' Builds and runs the UPDATE from the key columns in the select, enlisted in Trans, as
            ' in FillFrameID.
            Adapter.UpdateCommand = (New OleDb.OleDbCommandBuilder(Adapter)).GetUpdateCommand()
            Adapter.UpdateCommand.Transaction = Trans
            Adapter.Update(dt)

            ' Commits only a transaction this call opened; a caller's transaction is left open.
            If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Commit()

            Return True
        Catch ex As Exception
            If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
            End If
            dt = Nothing
            If Adapter IsNot Nothing Then
                Adapter.Dispose()
            End If
            Adapter = Nothing
            If CreatedTransaction Then
                If Trans IsNot Nothing Then
                    Trans.Dispose()
                End If
                Trans = Nothing
                If Connection IsNot Nothing Then
                    If Connection.State <> ConnectionState.Closed Then
                        Connection.Close()
                    End If
                    Connection.Dispose()
                End If
                Connection = Nothing
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Forwards to the Shared UpdateDB for COM callers.
    ''' </summary>
    Public Function UpdateDBCOM(ByVal DBPath As String, ByVal Key As String) As Boolean
        Return UpdateDB(DBPath, Key)
    End Function

    ''' <summary>
    ''' Brings a database up to date in one transaction. For each of Runs, Manholes and Connections
    ''' it adds VideoID if missing and fills it, then for Details, Attachments and AdditionalData it
    ''' adds FrameID if missing and fills it. It returns True only if every step succeeds; otherwise
    ''' everything is rolled back.
    ''' </summary>
    Public Shared Function UpdateDB(ByVal DBPath As String, ByVal Key As String) As Boolean
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim Trans As OleDb.OleDbTransaction = Nothing
        Dim ExistsFrameID As Boolean = False
        Dim ExistsVideoID As Boolean = False

        Try
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If String.IsNullOrEmpty(Key) Then
                Return False
            Else
                ' Rejects any Key other than the fixed string; the value is passed on unchanged to
                ' every fill step.
                If Key <> "*" & Chr(234) & "&{" & vbFormFeed & "J(" Then
                    Return False
                End If
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                    DBPath & ";Jet OLEDB:Database Password=" & _
                    "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
            Connection.Open()
            ' Every helper below gets this one transaction ByRef, so a failure at any table undoes
            ' the columns and values of all earlier tables.
            Trans = Connection.BeginTransaction()

            'Update Runs
            'create videoid field as needed
            If Not CreateTextField(DBPath, "[Runs]", "[VideoID]", ExistsVideoID, Trans) Then
                Trans.Rollback()
                Return False
            End If
            'fill videoid for each row as needed (if this was done, the column already existed...)
            If Not ExistsVideoID Then
                ' CreateTextField resets ExistsVideoID on each call, so a table is filled only
                ' when its VideoID column was created just now; a table that already had the
                ' column is not refilled here.
                If Not FillVideoID(DBPath, "[Runs]", "[MPEGPath]", Key, Trans) Then
                    Trans.Rollback()
                    Return False
                End If
            End If

            'Update Manholes
            'create videoid field as needed
            If Not CreateTextField(DBPath, "[Manholes]", "[VideoID]", ExistsVideoID, Trans) Then
                Trans.Rollback()
                Return False
            End If
            'fill videoid for each row as needed (if this was done, the column already existed...)
            If Not ExistsVideoID Then
                ' Manholes and Connections keep the video path in Video_File, while Runs uses
                ' MPEGPath.
                If Not FillVideoID(DBPath, "[Manholes]", "[Video_File]", Key, Trans) Then
                    Trans.Rollback()
                    Return False
                End If
            End If

            'Update Connections
            'create videoid field as needed
            If Not CreateTextField(DBPath, "[Connections]", "[VideoID]", ExistsVideoID, Trans) Then
                Trans.Rollback()
                Return False
            End If
            'fill videoid for each row as needed (if this was done, the column already existed...)
            If Not ExistsVideoID Then
                If Not FillVideoID(DBPath, "[Connections]", "[Video_File]", Key, Trans) Then
                    Trans.Rollback()
                    Return False
                End If
            End If

            'Update Details
            'create frameid field as needed
            If Not CreateTextField(DBPath, "[Details]", "[FrameID]", ExistsFrameID, Trans) Then
                Trans.Rollback()
                Return False
            End If
            'update frameid for each row as needed
            If Not ExistsFrameID Then
                ' Runs after all VideoID fills, and inside the same transaction, so the lookups
                ' inside FillFrameID see the uncommitted VideoIDs. With no KeyFields, it uses the
                ' default six-column list.
                If Not FillFrameID(DBPath, "[Details]", Key, Trans) Then
                    Trans.Rollback()
                    Return False
                End If
            End If

            'Update Attachments
            'create frameid field as needed
            If Not CreateTextField(DBPath, "[Attachments]", "[FrameID]", ExistsFrameID, Trans) Then
                Trans.Rollback()
                Return False
            End If
            'update frameid for each row as needed
            If Not ExistsFrameID Then
                If Not FillFrameID(DBPath, "[Attachments]", Key, Trans) Then
                    Trans.Rollback()
                    Return False
                End If
            End If

            'Update AdditionalData
            'create frameid field as needed
            If Not CreateTextField(DBPath, "[AdditionalData]", "[FrameID]", ExistsFrameID, Trans) Then
                Trans.Rollback()
                Return False
            End If
            'update frameid for each row as needed
            If Not ExistsFrameID Then
                ' AdditionalData gets a primary key first if it has none, because FillFrameID's
                ' update needs key columns.
                If Not CheckKeys(DBPath, "[AdditionalData]", Key, Trans) Then
                    Trans.Rollback()
                    Return False
                End If
                ' Passes "[FrameID]" as KeyFields, so only FrameID, VideoFrameNumber and the key
                ' columns are selected; without RunID, MHID or ConnectionID in that list, no row
                ' finds a VideoID unless one of them is part of the key.
                If Not FillFrameID(DBPath, "[AdditionalData]", Key, Trans, "[FrameID]") Then
                    Trans.Rollback()
                    Return False
                End If
            End If

            ' The single commit point; every early False return above has already rolled back.
            Trans.Commit()
            Return True
        Catch ex As Exception
            ' Reached when a helper throws outside its own handling; the finally then disposes the
            ' transaction and closes the connection.
            If Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If Trans IsNot Nothing Then
                Trans.Dispose()
            End If
            Trans = Nothing
            If Connection IsNot Nothing Then
                If Connection.State <> ConnectionState.Closed Then
                    Connection.Close()
                End If
                Connection.Dispose()
            End If
            Connection = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compacts a database with the JRO component.  If CurrentPassword is empty, the default database password is removed instead.
    ''' </summary>
    Public Function CompactDBJROCOM(ByVal DBPath As String, ByVal CurrentPassword As String) As Boolean
        ' Forwards to the Shared CompactDBJRO for COM callers.
        Return CompactDBJRO(DBPath, CurrentPassword)
    End Function


    ''' <summary>
    ''' Compacts a database with the JRO component.  If CurrentPassword is empty, the default database password is removed instead.
    ''' </summary>
    Public Shared Function CompactDBJRO(ByVal DBPath As String, ByVal CurrentPassword As String) As Boolean
        'NOTE:  JRO requires a file name of the WRITABLE database
        Dim jro As JRO.JetEngine = Nothing
        ' Holds the temporary destination path; the Catch uses it to tell whether the original was
        ' already replaced.
        Dim temp As String = ""
        Try
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            ' With no password given, the work goes to RemoveDBPasswordJRO using the default
            ' database password, so the compacted result has no password.
            If String.IsNullOrEmpty(CurrentPassword) Then
                Return RemoveDBPasswordJRO(DBPath, "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
            Else
                jro = New JRO.JetEngine
                ' GetTempFileName creates an empty file, which is deleted at once because
                ' CompactDatabase needs a destination that does not yet exist.
                temp = System.IO.Path.GetTempFileName()
                If File.Exists(temp) Then
                    File.Delete(temp)
                End If
                ' Source and destination use the same password, so the compacted copy stays
                ' protected.
                jro.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath & ";Jet OLEDB:Database Password=" & CurrentPassword, _
                                    "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & temp & _
                                    ";Jet OLEDB:Database Password=" & CurrentPassword)
                ' The original is deleted and replaced only after a compacted copy exists.
                If File.Exists(temp) Then
                    File.Delete(DBPath)
                    File.Move(temp, DBPath)
                End If

                Return True
            End If
        Catch ex As Exception
            ' If the failure came after the original was deleted but before the move, the
            ' compacted copy is moved into its place; otherwise any leftover temporary file is
            ' removed.
            If Not File.Exists(DBPath) And File.Exists(temp) Then
                File.Move(temp, DBPath)
                File.Delete(temp)
            ElseIf File.Exists(temp) Then
                File.Delete(temp)
            End If
            Return False
        Finally
            jro = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the Shared RemoveDBPasswordJRO for COM callers.
    ''' </summary>
    Public Function RemoveDBPasswordJROCOM(ByVal DBPath As String, ByVal CurrentPassword As String) As Boolean
        Return RemoveDBPasswordJRO(DBPath, CurrentPassword)
    End Function

    ''' <summary>
    ''' Compacts DBPath into a temporary file without a password and then replaces the original with
    ''' it, returning False on a bad path or any error.
    ''' </summary>
    Public Shared Function RemoveDBPasswordJRO(ByVal DBPath As String, ByVal CurrentPassword As String) As Boolean
        'NOTE:  JRO requires a file name of the WRITABLE database
        Dim jro As JRO.JetEngine = Nothing
        Dim temp As String = ""
        Try
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            jro = New JRO.JetEngine
            ' The empty temporary file is removed because CompactDatabase needs a destination that
            ' does not yet exist.
            temp = System.IO.Path.GetTempFileName()
            If File.Exists(temp) Then
                File.Delete(temp)
            End If
            ' The destination connection string has no password part, which is what drops the
            ' password from the result.
            jro.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath & ";Jet OLEDB:Database Password=" & CurrentPassword, _
                                "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & temp)
            ' The original is deleted only once the new copy exists.
            If File.Exists(temp) Then
                File.Delete(DBPath)
                File.Move(temp, DBPath)
            End If

            Return True
        Catch ex As Exception
            ' Restores the compacted copy if the original was already deleted; otherwise any
            ' leftover temporary file is deleted.
            If Not File.Exists(DBPath) And File.Exists(temp) Then
                File.Move(temp, DBPath)
                File.Delete(temp)
            ElseIf File.Exists(temp) Then
                File.Delete(temp)
            End If
            Return False
        Finally
            jro = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the Shared CalcFile for COM callers.
    ''' </summary>
    Public Function CalcFileCOM(ByVal filepath As String) As String
        Return CalcFile(filepath)
    End Function

    ''' <summary>
    ''' Returns the MD5 of the whole file as lowercase hex, or "" for an empty path, a missing file
    ''' or a read error.
    ''' </summary>
    Public Shared Function CalcFile(ByVal filepath As String) As String
        Try
            If String.IsNullOrEmpty(filepath) Then
                Return ""
            End If
            If Not File.Exists(filepath) Then
                Return ""
            End If
            ' Opened read-only, so files on read-only media can still be hashed.
            Using Stream As New FileStream(filepath, FileMode.Open, FileAccess.Read)
                Using MD5 As New MD5CryptoServiceProvider

                    ' MD5 gives 16 bytes, which ByteArrayToString turns into 32 hex characters.
                    Dim hash() As Byte = MD5.ComputeHash(Stream)
                    Return ByteArrayToString(hash)
                End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Forwards to the Shared CreateIDFields for COM callers.
    ''' </summary>
    Public Function CreateIDFieldsCOM(ByVal DBPath As String) As Boolean
        Return CreateIDFields(DBPath)
    End Function

    ''' <summary>
    ''' Adds the VideoID columns to Runs, Manholes and Connections and the FrameID columns to
    ''' Details and Attachments in one transaction, without filling any values. Columns that already
    ''' exist count as success.
    ''' </summary>
    Public Shared Function CreateIDFields(ByVal DBPath As String) As Boolean
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim Trans As OleDb.OleDbTransaction = Nothing

        Try
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                    DBPath & ";Jet OLEDB:Database Password=" & _
                    "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
            Connection.Open()
            Trans = Connection.BeginTransaction()

            ' Passing Nothing for the ByRef Exists argument discards whether the column existed;
            ' only success or failure matters here.
            If Not CreateTextField(DBPath, "[Runs]", "[VideoID]", Nothing, Trans) Then
                Trans.Rollback()
                Return False
            End If
            If Not CreateTextField(DBPath, "[Manholes]", "[VideoID]", Nothing, Trans) Then
                Trans.Rollback()
                Return False
            End If
            If Not CreateTextField(DBPath, "[Connections]", "[VideoID]", Nothing, Trans) Then
                Trans.Rollback()
                Return False
            End If
            If Not CreateTextField(DBPath, "[Details]", "[FrameID]", Nothing, Trans) Then
                Trans.Rollback()
                Return False
            End If
            If Not CreateTextField(DBPath, "[Attachments]", "[FrameID]", Nothing, Trans) Then
                Trans.Rollback()
                Return False
            End If

            ' Commits the added columns together; any earlier failure has already rolled back all
            ' of them.
            Trans.Commit()
            Return True
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If Trans IsNot Nothing Then
                Trans.Dispose()
            End If
            Trans = Nothing
            If Connection IsNot Nothing Then
                If Connection.State <> ConnectionState.Closed Then
                    Connection.Close()
                End If
                Connection.Dispose()
            End If
            Connection = Nothing
        End Try
    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' if the table has no key field(s) then add all its fields as the PK.
    ''' </summary>
    Private Shared Function CheckKeys(ByVal DBPath As String, _
                                ByVal TableName As String, _
                                ByVal Key As String, _
                                Optional ByRef Trans As OleDb.OleDbTransaction = Nothing) As Boolean
        ' Key is only checked against the fixed string and plays no other part. The transaction
        ' rules match FillFrameID: a live Trans is joined, otherwise a private connection and
        ' transaction are created and closed.
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim CreatedTransaction As Boolean = False
        Try
            If Trans IsNot Nothing AndAlso Trans.Connection IsNot Nothing Then
                CreatedTransaction = False
            Else
                CreatedTransaction = True
            End If
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If String.IsNullOrEmpty(TableName) Then
                Return False
            End If
            If String.IsNullOrEmpty(Key) Then
                Return False
            Else
                If Key <> "*" & Chr(234) & "&{" & vbFormFeed & "J(" Then
                    Return False
                End If
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            If CreatedTransaction Then
                Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                    DBPath & ";Jet OLEDB:Database Password=" & _
                    "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
                Connection.Open()
                Trans = Connection.BeginTransaction()
            End If

            Dim Schema As DataTable = Nothing
            ' Reads one row only to get the schema with IsKey filled.
            Dim SchemaCommand As New OleDbCommand(String.Format("SELECT TOP 1 * FROM {0}", TableName), Trans.Connection)
            SchemaCommand.Transaction = Trans
            Dim Reader As OleDb.OleDbDataReader = SchemaCommand.ExecuteReader(CommandBehavior.KeyInfo)
            Schema = Reader.GetSchemaTable
            SchemaCommand.Dispose()
            Reader.Close()
            Reader = Nothing

            Dim KeyFound As Boolean = False
            Dim Fields As String = ""
            ' Stops at the first key column, since then nothing needs adding. Otherwise it
            ' collects every column except FrameID, compared without regard to case.
            For Each SchemaRow As DataRow In Schema.Rows
                If Not IsDBNull(SchemaRow("IsKey")) AndAlso CBool(SchemaRow("IsKey")) Then
                    KeyFound = True
                    Exit For
                ElseIf String.Equals(SchemaRow("ColumnName").ToString, "FrameID", StringComparison.OrdinalIgnoreCase) Then
                    ' FrameID, which FillFrameID fills next, is still Null here, and a key over Null fails.
                Else
                    If String.IsNullOrEmpty(Fields) Then
                        Fields &= SchemaRow("ColumnName")
                    Else
                        Fields &= "," & SchemaRow("ColumnName")
                    End If
                End If
            Next
            ' A table that already has a key is left unchanged and reported as success.
            If KeyFound Then
                Schema.Dispose()
                Schema = Nothing
                Return True
            Else
                ' Makes all the collected columns together the primary key. For example, columns
                ' RunID, Code and FrameID give "ALTER TABLE [AdditionalData] ADD PRIMARY KEY
                ' (RunID,Code)". Duplicate or Null values in those columns make the ALTER fail,
                ' and the method returns False.
                Dim SOSCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand("ALTER TABLE " & TableName & " ADD PRIMARY KEY (" & Fields & ")", Trans.Connection)
                SOSCmd.Transaction = Trans
                Dim Result As Integer = SOSCmd.ExecuteNonQuery
                SOSCmd.Dispose()
                SOSCmd = Nothing

                Schema.Dispose()
                Schema = Nothing

                ' Commits only when this call opened the transaction.
                If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Commit()
                Return True
            End If
        Catch ex As Exception
            If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If CreatedTransaction Then
                If Trans IsNot Nothing Then
                    Trans.Dispose()
                End If
                Trans = Nothing
                If Connection IsNot Nothing Then
                    If Connection.State <> ConnectionState.Closed Then
                        Connection.Close()
                    End If
                    Connection.Dispose()
                End If
                Connection = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Adds FieldName to TableName as a 255-character text column. It returns True when the column
    ''' was added, and also when the specific error below occurs; in that case Exists is set to
    ''' True. Every other failure returns False. A caller's transaction is joined and left open;
    ''' otherwise a private connection and transaction are opened, committed and closed.
    ''' </summary>
    Private Shared Function CreateTextField(ByVal DBPath As String, _
                                ByVal TableName As String, _
                                ByVal FieldName As String, _
                                Optional ByRef Exists As Boolean = False, _
                                Optional ByRef Trans As OleDb.OleDbTransaction = Nothing) As Boolean
        Dim SOSCmd As OleDb.OleDbCommand = Nothing
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim CreatedTransaction As Boolean = False
        Try
            ' Cleared first so that a caller reusing one variable across tables, as UpdateDB does,
            ' never sees a stale True from an earlier table.
            Exists = False
            If Trans IsNot Nothing AndAlso Trans.Connection IsNot Nothing Then
                CreatedTransaction = False
            Else
                CreatedTransaction = True
            End If
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If String.IsNullOrEmpty(TableName) Then
                Return False
            End If
            If String.IsNullOrEmpty(FieldName) Then
                Return False
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            If CreatedTransaction Then
                Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                    DBPath & ";Jet OLEDB:Database Password=" & _
                    "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
                Connection.Open()
                Trans = Connection.BeginTransaction()
            End If

            SOSCmd = Trans.Connection.CreateCommand()
            SOSCmd.Transaction = Trans
            ' Names arrive already bracketed from the callers, for example "[Runs]" and
            ' "[VideoID]", and are inserted unquoted.
            SOSCmd.CommandText = "ALTER TABLE " & TableName & " ADD COLUMN " & FieldName & " VARCHAR(255)"
            SOSCmd.ExecuteNonQuery()

            If CreatedTransaction Then Trans.Commit()

            Return True
        Catch ex As OleDbException
            If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Rollback()
            ' This one error code is taken to mean that the column is already there; any other
            ' database error is a failure.
            If ex.ErrorCode = &H80040E21 Then
                Exists = True
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If CreatedTransaction AndAlso Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If SOSCmd IsNot Nothing Then
                SOSCmd.Dispose()
            End If
            SOSCmd = Nothing
            If CreatedTransaction Then
                If Trans IsNot Nothing Then
                    Trans.Dispose()
                End If
                Trans = Nothing
                If Connection IsNot Nothing Then
                    Connection.Close()
                    Connection.Dispose()
                End If
                Connection = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Encrypts each Attachments VideoFrameNumber with Key into FrameID and then clears
    ''' VideoFrameNumber. Unlike FillFrameID, it uses Key rather than the VideoID, touches every
    ''' row, and lets CreateTextField commit the column on its own connection before this connection
    ''' opens.
    ''' </summary>
    <Obsolete()> _
    Private Shared Function FillAttachmentFrameID(ByVal DBPath As String, _
                                ByVal Key As String) As Boolean
        Dim Adapter As OleDb.OleDbDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim Cmdbuilder As OleDb.OleDbCommandBuilder = Nothing
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim Trans As OleDb.OleDbTransaction = Nothing
        Try
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            If Not CreateTextField(DBPath, "[Attachments]", "[FrameID]") Then
                Return False
            End If

            Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                DBPath & ";Jet OLEDB:Database Password=" & _
                "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
            Connection.Open()
            Trans = Connection.BeginTransaction()

            'define the command
            Adapter = New OleDb.OleDbDataAdapter("SELECT [Filename], [VideoFrameNumber], [FrameID] FROM Attachments", Connection)
            Adapter.SelectCommand.Transaction = Trans
            Cmdbuilder = New OleDb.OleDbCommandBuilder(Adapter)
            ' GetUpdateCommand(True) names the UPDATE parameters after the source columns instead
            ' of numbering them.
            Adapter.UpdateCommand = Cmdbuilder.GetUpdateCommand(True)

            'fill the dataset
            ds = New DataSet
            Adapter.Fill(ds)

            'loop through the datarows and update as needed
            Dim FrameID As String
            ' Rows with an empty or Null frame number are left unchanged; each converted row loses
            ' its frame number once FrameID is set.
            For Each datarow As DataRow In ds.Tables(0).Rows
                If Not IsDBNull(datarow.Item("VideoFrameNumber")) Then
                    FrameID = datarow.Item("VideoFrameNumber").ToString
                    If Not String.IsNullOrEmpty(FrameID) Then
                        FrameID = FrameID.EncryptText(Key, True)
                        datarow.Item("FrameID") = FrameID
                        datarow.Item("VideoFrameNumber") = DBNull.Value
                    End If
                End If
            Next

            'push changes to the database
            Adapter.Update(ds)

            'commit changes
            Trans.Commit()

            Return True
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            ds = Nothing
            If Cmdbuilder IsNot Nothing Then
                Cmdbuilder.Dispose()
            End If
            Cmdbuilder = Nothing
            If Adapter IsNot Nothing Then
                Adapter.Dispose()
            End If
            Adapter = Nothing
            If Trans IsNot Nothing Then
                Trans.Dispose()
            End If
            Trans = Nothing
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
            Connection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does for Details what FillAttachmentFrameID does for Attachments: it encrypts
    ''' VideoFrameNumber with Key into FrameID and clears the number, on its own connection and
    ''' transaction.
    ''' </summary>
    <Obsolete()> _
    Private Shared Function FillDetailFrameID(ByVal DBPath As String, _
                                ByVal Key As String) As Boolean
        Dim Adapter As OleDb.OleDbDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim Cmdbuilder As OleDb.OleDbCommandBuilder = Nothing
        Dim Connection As OleDb.OleDbConnection = Nothing
        Dim Trans As OleDb.OleDbTransaction = Nothing
        Try
            If String.IsNullOrEmpty(DBPath) Then
                Return False
            End If
            If Not File.Exists(DBPath) Then
                Return False
            End If

            If Not CreateTextField(DBPath, "[Details]", "[FrameID]") Then
                Return False
            End If

            Connection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                DBPath & ";Jet OLEDB:Database Password=" & _
                "8D4B-7616-7BF1-7550".DecryptText((Chr(4) & Chr(214) & Chr(243) & "{"), "", True).Replace(vbNullChar, ""))
            Connection.Open()
            Trans = Connection.BeginTransaction()

            'define the command
            Adapter = New OleDb.OleDbDataAdapter("SELECT [DetailID], [VideoFrameNumber], [FrameID] FROM Details", Connection)
            Adapter.SelectCommand.Transaction = Trans
            Cmdbuilder = New OleDb.OleDbCommandBuilder(Adapter)
            Adapter.UpdateCommand = Cmdbuilder.GetUpdateCommand(True)

            'fill the dataset
            ds = New DataSet
            Adapter.Fill(ds)

            'loop through the datarows and update as needed
            Dim FrameID As String
            ' Only rows with a non-empty frame number are changed; the others keep their values.
            For Each datarow As DataRow In ds.Tables(0).Rows
                If Not IsDBNull(datarow.Item("VideoFrameNumber")) Then
                    FrameID = datarow.Item("VideoFrameNumber").ToString
                    If Not String.IsNullOrEmpty(FrameID) Then
                        FrameID = FrameID.EncryptText(Key, True)
                        datarow.Item("FrameID") = FrameID
                        datarow.Item("VideoFrameNumber") = DBNull.Value
                    End If
                End If
            Next

            'push changes to the database
            Adapter.Update(ds)

            'commit changes
            Trans.Commit()

            Return True
        Catch ex As Exception
            If Trans IsNot Nothing Then Trans.Rollback()
            Return False
        Finally
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            ds = Nothing
            If Cmdbuilder IsNot Nothing Then
                Cmdbuilder.Dispose()
            End If
            Cmdbuilder = Nothing
            If Adapter IsNot Nothing Then
                Adapter.Dispose()
            End If
            Adapter = Nothing
            If Trans IsNot Nothing Then
                Trans.Dispose()
            End If
            Trans = Nothing
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
            Connection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Name trimmed and wrapped in exactly one pair of brackets. For example, "Runs" and "
    ''' [Runs] " both give "[Runs]". An empty name, or one with a bracket inside, such as "a]b",
    ''' throws ArgumentException; a Nothing Name would throw at Trim.
    ''' </summary>
    Private Shared Function QuoteName(ByVal Name As String) As String
        Dim Inner As String = Name.Trim()
        ' Strips one enclosing pair only, so names already bracketed by the callers are not
        ' double-wrapped.
        If Inner.Length >= 2 AndAlso Inner.StartsWith("[") AndAlso Inner.EndsWith("]") Then
            Inner = Inner.Substring(1, Inner.Length - 2)
        End If
        If Inner.Length = 0 OrElse Inner.IndexOfAny(New Char() {"["c, "]"c}) >= 0 Then
            Throw New ArgumentException("Invalid name: " & Name)
        End If
        Return "[" & Inner & "]"
    End Function

    ''' <summary>
    ''' Converts each byte to two hex digits. For example, bytes 0A and FF give "0aff".
    ''' </summary>
    Private Shared Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Dim sb As New Text.StringBuilder(arrInput.Length * 2)
        For i As Integer = 0 To arrInput.Length - 1
            sb.Append(arrInput(i).ToString("X2"))
        Next
        ' X2 produces uppercase digits; lowering them fixes the case, so equal files always give
        ' the same string.
        Return sb.ToString().ToLower
    End Function

#End Region

End Class
