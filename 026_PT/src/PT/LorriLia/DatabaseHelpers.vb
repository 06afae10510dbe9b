Imports System.Data.Common
Imports PT.LorriLia.ControlExtensions

Namespace PT.LorriLia
Public Module DatabaseHelpers

  Friend Sub PrintColumnNames(ByVal table As DataTable)
    For Each column As DataColumn In table.Columns
    Next
  End Sub

  Friend Sub PrintRowsandColumnNames(ByVal table As DataTable)
    For Each row As DataRow In table.Rows
      For Each column As DataColumn In table.Columns
      Next
    Next
  End Sub

  Friend Sub PrintRowsandColumnNames(ByVal table() As DataRowView)
    For Each row As DataRowView In table
      For Each column As DataColumn In row.DataView.Table.Columns
      Next
    Next
  End Sub

  ''' <summary>
  ''' Inside this module, CommandType refers to this enum, not System.Data.CommandType.
  ''' </summary>
  Enum CommandType
    Insert
    Update
    [Delete]
  End Enum

  ''' <summary>
  ''' Returning True skips the failed relation and keeps loading; returning False rethrows the
  ''' exception.
  ''' </summary>
  Public Delegate Function DatabaseHelpersErrorDelegate(ByVal ex As Exception, _
                                                        ByVal Info As Dictionary(Of String, Object)) _
                                                        As Boolean

  ''' <summary>
  '''   Saves the changes made to the Table in the Database.
  ''' </summary>
  '''   <param name="drs">
  '''     A list of DataRows that have been modified in the Table to be persisted.
  '''   </param>
  '''   <param name="dt">
  '''     The modified DataTable to be persisted.
  '''   </param>
  '''   <param name="conn">
  '''     The db connection to use to persist the Table.
  '''   </param>
  '''   <param name="trans">
  '''     An optional transaction.
  '''   </param>
  '''   <param name="Error">
  '''     If an error occurs, the Exception is returned in this parameter.
  '''   </param>
  '''   <returns>
  '''     True, if the changes were saved successfully. Otherwise False.
  '''   </returns>
  Public Function SaveData(ByVal drs() As DataRow, ByVal dt As DataTable, ByVal conn As DbConnection,
                           Optional ByVal trans As DbTransaction = Nothing,
                           Optional ByRef [Error] As Exception = Nothing) As Boolean
    ' Returns False without setting [Error] when the row array is empty, an argument is missing
    ' or the connection is not open. When building the commands fails, [Error] holds the
    ' exception. One such failure is a table without a primary key, for which the command builder
    ' cannot generate update or delete commands.
    Try
      'Check to see if the DataRow can be saved.
      If drs Is Nothing OrElse drs.Length <= 0 OrElse dt Is Nothing OrElse
         conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Return False

      ' The SELECT only serves the command builder, which derives the insert, update and delete
      ' statements from it. dt.TableName must therefore match the table in the database.
      Using adapt As DbDataAdapter = DatabaseHelpers.CreateAdapter( _
                                        "SELECT * FROM [" & dt.TableName & "]", conn)
        adapt.SelectCommand.Transaction = trans
        Using builder As DbCommandBuilder = DatabaseHelpers.CreateCommandBuilder( _
                                            adapt)
          '' Insert the Insert Command ''
          adapt.InsertCommand = DatabaseHelpers.CloneCommonCommand( _
                                    builder.GetInsertCommand)
          ' The adapter receives a clone of the builder's command, and AlterCommand then puts
          ' brackets around the table and column names in that clone. This keeps names with spaces
          ' or reserved words valid in the generated SQL.
          DatabaseHelpers.AlterCommand(dt, adapt.InsertCommand)
          ' Each command gets the transaction. When a connection has a pending local transaction,
          ' ADO.NET refuses to execute a command that is not enlisted in it. With trans Nothing,
          ' the commands run outside any transaction.
          adapt.InsertCommand.Transaction = trans

          '' Insert the Update Command ''
          adapt.UpdateCommand = DatabaseHelpers.CloneCommonCommand( _
                                    builder.GetUpdateCommand)
          DatabaseHelpers.AlterCommand(dt, adapt.UpdateCommand)
          adapt.UpdateCommand.Transaction = trans

          '' Insert the Delete Command ''
          adapt.DeleteCommand = DatabaseHelpers.CloneCommonCommand( _
                                    builder.GetDeleteCommand)
          DatabaseHelpers.AlterCommand(dt, adapt.DeleteCommand)
          adapt.DeleteCommand.Transaction = trans

          Dim RowUpdated As OleDb.OleDbRowUpdatedEventHandler = Nothing
          Dim lastError As Exception = Nothing
          Try

            If TypeOf adapt Is OleDb.OleDbDataAdapter Then
              ' Runs only for OleDb adapters. After each insert it reads @@IDENTITY and writes the
              ' new auto number into the row, so child rows can refer to the key the database
              ' really assigned. No key is read back in this code for SqlClient adapters.
              RowUpdated = Sub(sender As Object, e As OleDb.OleDbRowUpdatedEventArgs)
                             If e.Errors IsNot Nothing Then lastError = e.Errors
                             If e.StatementType <> StatementType.Insert Then Return
                             If e.Row IsNot Nothing Then
                               For Each col As DataColumn In e.Row.Table.Columns
                                 If col.AutoIncrement Then
                                   Try
                                     ' @@IDENTITY reports the last identity produced on the
                                     ' current connection. It must therefore run on
                                     ' e.Command.Connection, inside the same transaction as the
                                     ' insert; a different connection would return its own value.
                                     Dim idCmd As New OleDb.OleDbCommand("SELECT @@IDENTITY", _
                                                                         e.Command.Connection)
                                     idCmd.Transaction = CType(trans, OleDb.OleDbTransaction)
                                     ' CInt throws for an identity above 2,147,483,647, and that
                                     ' exception is kept in lastError. The Return after the first
                                     ' AutoIncrement column leaves any further auto-increment
                                     ' columns unchanged.
                                     e.Row(col.ColumnName) = CInt(idCmd.ExecuteScalar())
                                     e.Status = UpdateStatus.Continue
                                     Return
                                   Catch rowex As Exception
                                     lastError = rowex
                                     Return
                                   End Try
                                 End If
                               Next
                             End If
                           End Sub
              AddHandler CType(adapt, OleDb.OleDbDataAdapter).RowUpdated, RowUpdated
            End If

            ' Update returns the number of rows affected. Zero, for example when no row had
            ' changes, is reported as False. A caller can tell that case from a failure only by
            ' [Error] being Nothing.
            If adapt.Update(drs) > 0 Then Return True
          Catch ex As Exception
            lastError = ex
          Finally
            ' The handler captures trans and lastError. It is detached on every exit path so the
            ' adapter no longer refers to them.
            If RowUpdated IsNot Nothing Then
              RemoveHandler CType(adapt, OleDb.OleDbDataAdapter).RowUpdated, RowUpdated
            End If
            ' [Error] is written on every exit from this block: the last exception or row error
            ' seen, or Nothing when no error occurred.
            [Error] = lastError
          End Try
        End Using
      End Using
      Return False
    Catch ex As Exception
      [Error] = ex
      Return False
    End Try
  End Function

  ''' <summary>
  '''   Saves the changes made to the Table in the Database.
  ''' </summary>
  '''   <param name="dt">
  '''     The modified DataTable to be persisted.
  '''   </param>
  '''   <param name="conn">
  '''     The db connection to use to persist the Table.
  '''   </param>
  '''   <param name="trans">
  '''     An optional transaction.
  '''   </param>
  '''   <param name="Error">
  '''     If an error occurs, the Exception is returned in this parameter.
  '''   </param>
  '''   <returns>
  '''     True, if the changes were saved successfully. Otherwise False.
  '''   </returns>
  Public Function SaveData(ByVal dt As DataTable, ByVal conn As DbConnection,
                           Optional ByVal trans As DbTransaction = Nothing,
                           Optional ByRef [Error] As Exception = Nothing) As Boolean
    ' Same as the row-array overload, but Update receives the whole table and sends every added,
    ' modified and deleted row. An unchanged table returns False.
    Try
      'Check to see if the DataRow can be saved.
      If dt Is Nothing OrElse conn Is Nothing OrElse
         conn.State <> ConnectionState.Open Then Return False

      Using adapt As DbDataAdapter = DatabaseHelpers.CreateAdapter( _
                                        "SELECT * FROM [" & dt.TableName & "]", conn)
        adapt.SelectCommand.Transaction = trans
        Using builder As DbCommandBuilder = DatabaseHelpers.CreateCommandBuilder( _
                                            adapt)
          '' Insert the Insert Command ''
          adapt.InsertCommand = DatabaseHelpers.CloneCommonCommand( _
                                    builder.GetInsertCommand)
          DatabaseHelpers.AlterCommand(dt, adapt.InsertCommand)
          adapt.InsertCommand.Transaction = trans

          '' Insert the Update Command ''
          adapt.UpdateCommand = DatabaseHelpers.CloneCommonCommand( _
                                    builder.GetUpdateCommand)
          DatabaseHelpers.AlterCommand(dt, adapt.UpdateCommand)
          adapt.UpdateCommand.Transaction = trans

          '' Insert the Delete Command ''
          adapt.DeleteCommand = DatabaseHelpers.CloneCommonCommand( _
                                    builder.GetDeleteCommand)
          DatabaseHelpers.AlterCommand(dt, adapt.DeleteCommand)
          adapt.DeleteCommand.Transaction = trans

          Dim RowUpdated As OleDb.OleDbRowUpdatedEventHandler = Nothing
          Dim lastError As Exception = Nothing
          Try
            If TypeOf adapt Is OleDb.OleDbDataAdapter Then
              ' Same identity read-back as in the row-array overload: only the first AutoIncrement
              ' column is filled, and only for OleDb.
              RowUpdated = Sub(sender As Object, e As OleDb.OleDbRowUpdatedEventArgs)
                             If e.Errors IsNot Nothing Then lastError = e.Errors
                             If e.StatementType <> StatementType.Insert Then Return
                             If e.Row IsNot Nothing Then
                               For Each col As DataColumn In e.Row.Table.Columns
                                 If col.AutoIncrement Then
                                   Try
                                     Dim idCmd As New OleDb.OleDbCommand("SELECT @@IDENTITY", _
                                                                         e.Command.Connection)
                                     idCmd.Transaction = CType(trans, OleDb.OleDbTransaction)
                                     e.Row(col.ColumnName) = CInt(idCmd.ExecuteScalar())
                                     e.Status = UpdateStatus.Continue
                                     Return
                                   Catch rowex As Exception
                                     lastError = rowex
                                     Return
                                   End Try
                                 End If
                               Next
                             End If
                           End Sub
              AddHandler CType(adapt, OleDb.OleDbDataAdapter).RowUpdated, RowUpdated
            End If

            If adapt.Update(dt) > 0 Then Return True
          Catch ex As Exception
            lastError = ex
          Finally
            If RowUpdated IsNot Nothing Then
              RemoveHandler CType(adapt, OleDb.OleDbDataAdapter).RowUpdated, RowUpdated
            End If
            [Error] = lastError
          End Try
        End Using
      End Using
      Return False
    Catch ex As Exception
      [Error] = ex
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Holds a relation together with the update and delete rules read from the database. The rules
  ''' are applied only after the relation has been added to its table, because ChildKeyConstraint is
  ''' created at that point and is Nothing before it.
  ''' </summary>
  Private Class DataRelationInfo
    Protected Friend Relation As System.Data.DataRelation = Nothing
    Protected Friend UpdateRule As System.Data.Rule = Rule.None
    Protected Friend DeleteRule As System.Data.Rule = Rule.None
    Sub New(ByVal Rel As System.Data.DataRelation, ByVal Update As Rule, ByVal Delete _
            As Rule)
      Me.Relation = Rel
      Me.UpdateRule = Update
      Me.DeleteRule = Delete
    End Sub
  End Class

  ''' <summary>
  ''' Brackets the table name and each column name by plain text replacement. A name is bracketed
  ''' only where it stands between spaces, after " (", or before ", " or ") ". For example, "INSERT
  ''' INTO Runs (Name, Length) VALUES (?, ?)" becomes "INSERT INTO [Runs] ([Name], [Length]) VALUES
  ''' (?, ?)". A name at the very start or end of the text, or one directly followed by another
  ''' character, is left unchanged. Exceptions are swallowed, and cmd keeps the replacements made up
  ''' to that point.
  ''' </summary>
  Public Sub AlterCommand(ByVal table As DataTable, ByRef cmd As DbCommand)
    Try
      If cmd Is Nothing OrElse table Is Nothing Then Return
      cmd.CommandText = cmd.CommandText.Replace(" " & table.TableName & " ",
                                                " [" & table.TableName & "] ")
      cmd.CommandText = cmd.CommandText.Replace(" (" & table.TableName & " ",
                                                " ([" & table.TableName & "] ")
      For Each col As DataColumn In table.Columns
        cmd.CommandText = cmd.CommandText.Replace(" " & col.ColumnName & " ",
                                                  " [" & col.ColumnName & "] ")
        cmd.CommandText = cmd.CommandText.Replace(" " & col.ColumnName & ", ",
                                                  " [" & col.ColumnName & "], ")
        cmd.CommandText = cmd.CommandText.Replace(" " & col.ColumnName & ") ",
                                                  " [" & col.ColumnName & "]) ")
        cmd.CommandText = cmd.CommandText.Replace(" (" & col.ColumnName & " ",
                                                  " ([" & col.ColumnName & "] ")
        cmd.CommandText = cmd.CommandText.Replace(" (" & col.ColumnName & ", ",
                                                  " ([" & col.ColumnName & "], ")
      Next
    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Returns the provider's "Indexes" schema collection, or Nothing when the connection is missing,
  ''' closed, or the call fails.
  ''' </summary>
  Public Function GetIndexSchema(ByVal conn As DbConnection) As DataTable
    Try
      If conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Return Nothing
      Return conn.GetSchema(OleDb.OleDbMetaDataCollectionNames.Indexes)
    Catch ex As Exception
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Returns a command with empty text bound to Conn and, when given, to Trans. Trans must come
  ''' from the same provider as Conn, or the CType throws. Any other provider gives Nothing.
  ''' </summary>
  Public Function CreateCommand(ByVal Conn As DbConnection,
                                 Optional ByVal Trans As DbTransaction = Nothing) _
                                 As System.Data.Common.DbCommand

    If Conn Is Nothing Then Return Nothing

    Select Case True
      Case TypeOf Conn Is OleDb.OleDbConnection
        If Trans Is Nothing Then
          Return New OleDb.OleDbCommand("", CType(Conn, OleDb.OleDbConnection))
        Else
          Return New OleDb.OleDbCommand("", CType(Conn, OleDb.OleDbConnection),
                                        CType(Trans, OleDb.OleDbTransaction))
        End If

      Case TypeOf Conn Is SqlClient.SqlConnection
        If Trans Is Nothing Then
          Return New SqlClient.SqlCommand("", CType(Conn, SqlClient.SqlConnection))
        Else
          Return New SqlClient.SqlCommand("", CType(Conn, SqlClient.SqlConnection),
                                          CType(Trans, SqlClient.SqlTransaction))
        End If

    End Select

    Return Nothing
  End Function

  ''' <summary>
  ''' For an unknown provider, or when Clone throws, the original command is returned. The caller
  ''' may then change the command it passed in.
  ''' </summary>
  Public Function CloneCommonCommand(ByVal cmd As DbCommand) As DbCommand
    Try
      If cmd Is Nothing Then Return Nothing

      Select Case True
        Case TypeOf cmd Is OleDb.OleDbCommand
          Return CType(cmd, OleDb.OleDbCommand).Clone

        Case TypeOf cmd Is SqlClient.SqlCommand
          Return CType(cmd, SqlClient.SqlCommand).Clone
      End Select
      Return cmd
    Catch ex As Exception
      Return cmd
    End Try

  End Function

  ''' <summary>
  ''' Builds an insert, update or delete command for one table of a Jet file from the command
  ''' builder. The connection is disposed when the Using ends, so any connection the clone carries
  ''' is closed by the time it returns. The caller must assign an open connection before executing.
  ''' Returns Nothing for an empty name or path, a missing file, or any failure.
  ''' </summary>
  Public Function CreateCommandOLEDB(ByVal TableName As String, ByVal DBPath As String, _
                                     ByVal Type As DatabaseHelpers.CommandType,
                                     Optional ByVal Pwd As String = Nothing) _
                                     As OleDb.OleDbCommand

    Dim cmd As OleDb.OleDbCommand = Nothing
    Dim dt As DataTable = Nothing

    Try
      'If the table name is null, we cant dynamically create this command.
      If String.IsNullOrEmpty(TableName) Then Return Nothing
      'If the DBPath is not valid, we cant dynamically create this command.
      If String.IsNullOrEmpty(DBPath) Then Return Nothing
      If IO.File.Exists(DBPath) = False Then Return Nothing

      'Determine if the database has a password.  If it does, make sure to
      'set the connection string appropriately.
      Dim ConnectionString As String =
        String.Concat("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=", _
                      DBPath, ";Mode=1")
      ' Mode=1 opens the file read-only, which is enough to read the schema.
      Using cnn As New OleDb.OleDbConnection(ConnectionString)
        If String.IsNullOrEmpty(Pwd) = False Then
          cnn.ConnectionString &= ";Jet OLEDB:Database Password=" & Pwd
        End If
        'Try and open the connection.  if this fails, return nothing
        cnn.Open()

        ''Create the adapter to determine the schema for the table
        Using adapt As New OleDb.OleDbDataAdapter( _
          String.Concat("SELECT * FROM [", TableName, "]"), cnn)
          dt = New DataTable
          ' SchemaType.Source loads the key columns, which the builder needs for the WHERE clauses
          ' of update and delete. Without a primary key the builder throws, and Nothing is
          ' returned.
          adapt.FillSchema(dt, SchemaType.Source)

          'Create the command builder, so it can choose the appropriate commands
          'to insert, update, or delete data for the DataTable schema fetched.
          Using builder As New OleDb.OleDbCommandBuilder(adapt)
            Select Case Type
              Case CommandType.Delete
                cmd = builder.GetDeleteCommand.Clone
              Case CommandType.Insert
                cmd = builder.GetInsertCommand.Clone
              Case CommandType.Update
                cmd = builder.GetUpdateCommand.Clone
              Case Else
                Return Nothing
            End Select
          End Using
        End Using
      End Using

      'Alter the command so all column names are wrapped in brackets
      If cmd Is Nothing OrElse dt Is Nothing Then Return Nothing
      DatabaseHelpers.AlterCommand(dt, cmd)
      Return cmd
    Catch ex As Exception
      Return Nothing
    Finally
      ' The schema table is needed only by AlterCommand, so it is disposed on every exit path.
      If dt IsNot Nothing Then
        dt.Dispose()
        dt = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Maps a DbType to the provider's type. Unlisted types fall back to OleDbType.Binary or
  ''' SqlDbType.Variant. On SQL Server, unsigned types map to signed types of the same width, so
  ''' UInt16 holds values up to 32,767 and UInt32 up to 2,147,483,647. SByte maps to TinyInt, which
  ''' holds 0 to 255.
  ''' </summary>
  Public Function CreateParameter(ByVal Cmd As DbCommand, ByVal Name As String, ByVal _
                    Type As DbType, ByVal Size As Integer, ByVal SourceColumn As String) _
                    As DbParameter
    Try
      If Cmd Is Nothing Then Return Nothing

      Select Case True
        Case TypeOf Cmd Is OleDb.OleDbCommand
          Dim OleType As OleDb.OleDbType = OleDb.OleDbType.Binary
          Select Case Type
            Case DbType.AnsiString
              OleType = OleDb.OleDbType.VarChar
            Case DbType.AnsiStringFixedLength
              OleType = OleDb.OleDbType.Char
            Case DbType.Boolean
              OleType = OleDb.OleDbType.Boolean
            Case DbType.Binary
              OleType = OleDb.OleDbType.Binary
            Case DbType.Byte
              OleType = OleDb.OleDbType.UnsignedTinyInt
            Case DbType.Currency
              OleType = OleDb.OleDbType.Currency
            Case DbType.Date
              OleType = OleDb.OleDbType.DBDate
            Case DbType.DateTime
              OleType = OleDb.OleDbType.DBTimeStamp
            Case DbType.DateTime2
              OleType = OleDb.OleDbType.DBTimeStamp
            Case DbType.DateTimeOffset
              OleType = OleDb.OleDbType.Variant
            Case DbType.Decimal
              OleType = OleDb.OleDbType.Decimal
            Case DbType.Double
              OleType = OleDb.OleDbType.Double
            Case DbType.Guid
              OleType = OleDb.OleDbType.Guid
            Case DbType.Int16
              OleType = OleDb.OleDbType.SmallInt
            Case DbType.Int32
              OleType = OleDb.OleDbType.Integer
            Case DbType.Int64
              OleType = OleDb.OleDbType.BigInt
            Case DbType.Object
              OleType = OleDb.OleDbType.Variant
            Case DbType.SByte
              OleType = OleDb.OleDbType.TinyInt
            Case DbType.Single
              OleType = OleDb.OleDbType.Single
            Case DbType.String
              OleType = OleDb.OleDbType.VarWChar
            Case DbType.StringFixedLength
              OleType = OleDb.OleDbType.WChar
            Case DbType.Time
              OleType = OleDb.OleDbType.DBTime
            Case DbType.UInt16
              OleType = OleDb.OleDbType.UnsignedSmallInt
            Case DbType.UInt32
              OleType = OleDb.OleDbType.UnsignedInt
            Case DbType.UInt64
              OleType = OleDb.OleDbType.UnsignedBigInt
            Case DbType.VarNumeric
              OleType = OleDb.OleDbType.VarNumeric
            Case DbType.Xml
              OleType = OleDb.OleDbType.Variant
          End Select
          Return CType(Cmd, OleDb.OleDbCommand).Parameters.Add( _
                                                Name, OleType, Size, SourceColumn)

        Case TypeOf Cmd Is SqlClient.SqlCommand
          Dim SqlType As SqlDbType = SqlDbType.Variant
          Select Case Type
            Case DbType.AnsiString
              SqlType = SqlDbType.VarChar
            Case DbType.AnsiStringFixedLength
              SqlType = SqlDbType.Char
            Case DbType.Boolean
              SqlType = SqlDbType.Bit
            Case DbType.Binary
              SqlType = SqlDbType.VarBinary
            Case DbType.Byte
              SqlType = SqlDbType.TinyInt
            Case DbType.Currency
              SqlType = SqlDbType.Money
            Case DbType.Date
              SqlType = SqlDbType.Date
            Case DbType.DateTime
              SqlType = SqlDbType.DateTime
            Case DbType.DateTime2
              SqlType = SqlDbType.DateTime2
            Case DbType.DateTimeOffset
              SqlType = SqlDbType.DateTimeOffset
            Case DbType.Decimal
              SqlType = SqlDbType.Decimal
            Case DbType.Double
              SqlType = SqlDbType.Float
            Case DbType.Guid
              SqlType = SqlDbType.UniqueIdentifier
            Case DbType.Int16
              SqlType = SqlDbType.SmallInt
            Case DbType.Int32
              SqlType = SqlDbType.Int
            Case DbType.Int64
              SqlType = SqlDbType.BigInt
            Case DbType.Object
              SqlType = SqlDbType.Variant
            Case DbType.SByte
              SqlType = SqlDbType.TinyInt
            Case DbType.Single
              SqlType = SqlDbType.Real
            Case DbType.String
              SqlType = SqlDbType.NVarChar
            Case DbType.StringFixedLength
              SqlType = SqlDbType.NChar
            Case DbType.Time
              SqlType = SqlDbType.Time
            Case DbType.UInt16
              SqlType = SqlDbType.SmallInt
            Case DbType.UInt32
              SqlType = SqlDbType.Int
            Case DbType.UInt64
              SqlType = SqlDbType.BigInt
            Case DbType.VarNumeric
              SqlType = SqlDbType.Variant
            Case DbType.Xml
              SqlType = SqlDbType.Xml
          End Select
          Return CType(Cmd, SqlClient.SqlCommand).Parameters.Add( _
                                                  Name, SqlType, Size, SourceColumn)
      End Select
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Returns Nothing for a provider other than OleDb or SqlClient. SQL is passed on unchecked.
  ''' </summary>
  Public Function CreateAdapter(ByVal SQL As String, _
                                ByVal Conn As DbConnection) As DbDataAdapter
    Try
      If Conn Is Nothing Then Return Nothing

      Select Case True
        Case TypeOf Conn Is OleDb.OleDbConnection
          Return New OleDb.OleDbDataAdapter(SQL, CType(Conn, OleDb.OleDbConnection))

        Case TypeOf Conn Is SqlClient.SqlConnection
          Return New SqlClient.SqlDataAdapter(SQL, CType(Conn, SqlClient.SqlConnection))
      End Select
      Return Nothing
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Tries Jet 4.0 first and, after any failure, ACE 12.0 with the same password and mode.
  ''' [ReadOnly] adds Mode=1. Returns an open connection that the caller must dispose, or Nothing.
  ''' </summary>
  Public Function CreateConnection(ByVal DBPath As String, ByVal [ReadOnly] As Boolean,
                                   Optional ByVal Pwd As String = "") As DbConnection
    Dim cnn As DbConnection = Nothing
    Try
      cnn = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                                       DBPath)
      If String.IsNullOrEmpty(Pwd) = False Then
        cnn.ConnectionString &= ";Jet OLEDB:Database Password=" & Pwd
      End If
      If [ReadOnly] Then
        cnn.ConnectionString &= ";Mode=1"
      End If
      cnn.Open()
      Return cnn
    Catch mdbex As Exception
      Try
        ' The failed Jet connection is disposed before the ACE attempt, so only one connection
        ' object is ever returned.
        If cnn IsNot Nothing Then
          cnn.Dispose()
          cnn = Nothing
        End If

        cnn = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _
                                        DBPath)
        If String.IsNullOrEmpty(Pwd) = False Then
          cnn.ConnectionString &= ";Jet OLEDB:Database Password=" & Pwd
        End If
        If [ReadOnly] Then
          cnn.ConnectionString &= ";Mode=1"
        End If
        cnn.Open()
        Return cnn
      Catch accex As Exception
        If cnn IsNot Nothing Then
          cnn.Dispose()
          cnn = Nothing
        End If
        Return Nothing
      End Try
    End Try

  End Function

  ''' <summary>
  ''' Tries OleDb first. A string without a Provider keyword fails there and is retried with
  ''' SqlClient. Returns an open connection that the caller owns, or Nothing when both attempts
  ''' fail.
  ''' </summary>
  Public Function CreateConnection(ByVal ConnectionString As String) As DbConnection
    Dim cnn As DbConnection = Nothing
    Try
      cnn = New OleDb.OleDbConnection(ConnectionString)
      cnn.Open()
      Return cnn
    Catch mdbex As Exception
      If cnn IsNot Nothing Then
        If cnn.State <> ConnectionState.Closed Then cnn.Close()
        cnn.Dispose()
      End If
      cnn = Nothing
      Try
        cnn = New SqlClient.SqlConnection(ConnectionString)
        cnn.Open()
        Return cnn
      Catch sqlex As Exception
        If cnn IsNot Nothing Then
          If cnn.State <> ConnectionState.Closed Then cnn.Close()
          cnn.Dispose()
        End If
        cnn = Nothing
      End Try
      Return Nothing
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns the builder matching the adapter's provider, or Nothing for any other provider.
  ''' </summary>
  Public Function CreateCommandBuilder(ByVal Adapt As DbDataAdapter) As DbCommandBuilder
    Try
      If Adapt Is Nothing Then Return Nothing

      Select Case True
        Case TypeOf Adapt Is OleDb.OleDbDataAdapter
          Return New OleDb.OleDbCommandBuilder(CType(Adapt, OleDb.OleDbDataAdapter))

        Case TypeOf Adapt Is SqlClient.SqlDataAdapter
          Return New SqlClient.SqlCommandBuilder(CType(Adapt, SqlClient.SqlDataAdapter))
      End Select
      Return Nothing

    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Rebuilds the tables, indexes and foreign keys of a data set built by the loaders below in the
  ''' database behind conn. The data set must hold "Schema: Columns" and "Schema: Indexes";
  ''' CreateTable and CreateIndexesForTable throw ArgumentNullException without them. The first pass
  ''' creates every table with its indexes before any foreign key is added, because a key can only
  ''' reference a table that already exists. Failures are thrown; True means every step ran.
  ''' </summary>
  Public Function CreateDBFromDataSet(ByVal conn As DbConnection, _
                                      ByVal ds As DataSet, _
                                      Optional ByRef trans As DbTransaction = Nothing) _
                                      As Boolean
    Try
      If conn Is Nothing Then Throw New ArgumentNullException("conn")
      If ds Is Nothing Then Throw New ArgumentNullException("ds")

      'The first step is to create all of the Tables that will house the data.
      For Each dt As DataTable In ds.Tables
        'If the Table Name starts with the word Schema, the table can be ignored.
        '  these tables hold definitions about the tables in the database.
        If dt.TableName.IndexOf("Schema:") = 0 Then Continue For
        'If the Table is a duplicate of an existing table in the database 
        '  (there can be duplicates in the schema dataset), then ignore the table,
        '  otherwise create the table in the Database
        If DatabaseHelpers.IsDuplicateTable(dt, ds) Then Continue For

        'Create the Table in the dataset
        If CreateTable(conn, dt, ds.Tables("Schema: Columns"), trans) = False Then Throw _
                        New Exception("Failed creating table: [" & dt.TableName & "]")
        'Now that the Table theirself have been created, we MUST create the Indexes
        'for each table.
        If CreateIndexesForTable(conn, dt, ds.Tables("Schema: Indexes"), trans) = _
                       False Then Throw New Exception("Failed creating table indexes: [" _
                                                      & dt.TableName & "]")

      Next

      'Since all of the db tables in a database are normally related, we must
      '  add the foreign keys to the database to setup the relationships.
      Dim FKToDisable As New List(Of String) 'We cant disable FK in the creation process.
      ' Second pass: foreign keys, now that all tables exist. For a copy such as Employee_1, which
      ' was never created in the database, the keys are created on the original table Employee.
      For Each dt As DataTable In ds.Tables
        'If the Table Name starts with the word Schema, the table can be ignored.
        '  these tables hold definitions about the tables in the database.
        If dt.TableName.IndexOf("Schema:") = 0 Then Continue For
        'If the table is a duplicate in the database, then assign the foreign
        '  key connections to the primary parent table, not the duplicate name.
        Dim dtOriginal As DataTable = Nothing
        If DatabaseHelpers.IsDuplicateTable(dt, ds, dtOriginal) Then
          'create the tables foreign key constraints
          If CreateForeignKeysForTable(conn, dt, dtOriginal.TableName, _
                                       FKToDisable, trans) = False Then
            Throw New Exception("Failed creating table foreign keys: [" & _
                                dt.TableName & "]:[" & dtOriginal.TableName & "]")
          End If
        Else
          'create the tables foreign key constraints
          If CreateForeignKeysForTable(conn, dt, dt.TableName,
                                       FKToDisable, trans) = False Then
            Throw New Exception("Failed creating table foreign keys: [" & _
                                dt.TableName & "]")
          End If
        End If
      Next

      'Some DBMS dont support foreign key chaining.  (ms access, etc)
      If TypeOf conn Is OleDb.OleDbConnection And _
         FKToDisable.Count > 0 Then
        ' The relations collected in FKToDisable were added as enforced keys by the SQL pass. This
        ' step reopens the file through DAO and recreates them with dbRelationDontEnforce. Any
        ' error in this step is swallowed, and the method still returns True.
        Dim DBIsOpen As Boolean = False

        Dim MadeTransCommit As Boolean = False
        Try
          Dim DaoObject As DAO.DBEngine = Nothing
          Dim TargetDb As DAO.Database = Nothing
          Try
            ' DAO opens the file in exclusive mode (the second argument of OpenDatabase below), so
            ' the pending OLE DB transaction is committed and the connection is closed first. The
            ' caller's ByRef transaction is disposed here, and the Finally block hands back a new
            ' one.
            If trans IsNot Nothing Then
              trans.Commit()
              MadeTransCommit = True
              trans.Dispose()
              trans = Nothing
            End If

            If conn.State = ConnectionState.Open Then
              'Close it
              DBIsOpen = True
              conn.Close()
            End If

            'Create the Access Engine
            Dim AccessObjectClassId As New Guid("00000100-0000-0010-8000-00AA006D2EA4")
            ' If the engine can't be made, the outer Catch swallows the exception and no relation is
            ' changed.
            DaoObject = New DAO.DBEngine

            'Open the db
            Dim Pwd As String = ""
            'Determine if the database has a password.  If it does, make sure to
            'set the connection string appropriately.
            If conn.ConnectionString.Contains("Jet OLEDB:Database Password") Then
              ' The password is the text after the first "=" that follows the key, up to the next
              ' ";" or the end of the string, trimmed. For example, "...;Jet OLEDB:Database
              ' Password=pw;Mode=1" gives "pw".
              Dim st As Integer = conn.ConnectionString.IndexOf("=", _
                                        conn.ConnectionString.IndexOf( _
                                                      "Jet OLEDB:Database Password"))
              Dim en As Integer = conn.ConnectionString.IndexOf(";", st)
              If en >= 0 Then
                Pwd = conn.ConnectionString.Substring(st + 1, en - st - 1).Trim
              Else
                Pwd = conn.ConnectionString.Substring(st + 1).Trim
              End If
            End If

            If String.IsNullOrEmpty(Pwd) = True Then
              TargetDb = DaoObject.OpenDatabase(conn.DataSource, _
                                                True, False)
            Else
              TargetDb = DaoObject.OpenDatabase(conn.DataSource,
                                                True, False, ";pwd=" & Pwd)
            End If

            If TargetDb IsNot Nothing Then
              Dim MadeActionLastPass As Boolean = True
              ' Deleting and appending a relation changes TargetDb.Relations. After each recreated
              ' relation the For loop therefore exits and the scan starts again from index 0. The
              ' loop ends after a pass that changes nothing. Each handled name is removed from
              ' FKToDisable, so no relation is recreated twice.
              While MadeActionLastPass = True
                MadeActionLastPass = False
                'Iterate through each Relation
                For i As Integer = 0 To TargetDb.Relations.Count - 1
                  'If the relation name is the name of the one under development,
                  'we must set the DontEnforce constraint.  We do this by deleting
                  'the old relation and recreating it.
                  If FKToDisable.Contains(TargetDb.Relations(i).Name) Then
                    'Save the values so that we can recreate the relation.
                    Dim Name As String = TargetDb.Relations(i).Name
                    Dim TableName As String = TargetDb.Relations(i).Table
                    Dim ForeignTableName As String = TargetDb.Relations(i).ForeignTable
                    Dim ColumnName As String = TargetDb.Relations(i).Fields(0).Name
                    Dim ForeignColumnName As String = _
                                        TargetDb.Relations(i).Fields(0).ForeignName
                    ' The relation's current attributes are kept and dbRelationDontEnforce is
                    ' added. The relation is then deleted and appended again under the same name
                    ' with these attributes, so other code that looks it up by name still finds
                    ' it.
                    Dim Attributes As DAO.RelationAttributeEnum = _
                                        CType(TargetDb.Relations(i).Attributes, _
                                              DAO.RelationAttributeEnum) Or _
                                        DAO.RelationAttributeEnum.dbRelationDontEnforce


                    'Delete the relation
                    TargetDb.Relations.Delete(Name)

                    'Create the relation
                    Dim NewRel As DAO.Relation = TargetDb.CreateRelation(Name, _
                                                                         TableName, _
                                                                         ForeignTableName, _
                                                                         Attributes)
                    NewRel.Fields.Append(NewRel.CreateField(ColumnName))
                    NewRel.Fields(0).ForeignName = ForeignColumnName
                    TargetDb.Relations.Append(NewRel)

                    FKToDisable.Remove(Name)
                    MadeActionLastPass = True
                    Exit For
                  End If
                Next
              End While
            End If
          Catch ex As Exception

          Finally
            If TargetDb IsNot Nothing Then
              TargetDb.Close()
            End If
            TargetDb = Nothing
            DaoObject = Nothing
            ' The connection is reopened only if this method closed it. A new transaction is
            ' started only when the caller's was committed above, and it goes back through ByRef
            ' trans. From here on the caller must use that new object, not the one it passed in.
            If DBIsOpen = True And conn.State <> ConnectionState.Open Then _
              conn.Open()
            If conn.State = ConnectionState.Open And MadeTransCommit = True Then
              trans = conn.BeginTransaction()
            End If
          End Try
        Catch ex As Exception

        End Try
      End If
      Return True
    Catch ex As Exception
      Throw ex
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Builds one ALTER TABLE ... ADD CONSTRAINT ... FOREIGN KEY statement per parent relation of dt,
  ''' on the table named DataTableName. That name differs from dt.TableName when dt is a copy. For
  ''' example, relation R1 from Manholes.ID to Runs.MH_ID with cascading updates gives "ALTER TABLE
  ''' [Runs] ADD CONSTRAINT [R1] FOREIGN KEY ([MH_ID]) REFERENCES [Manholes] ([ID])ON UPDATE CASCADE
  ''' ON DELETE NO ACTION ;" (line breaks left out). Returns True when dt has no parent relations.
  ''' </summary>
  Public Function CreateForeignKeysForTable(ByVal conn As DbConnection, _
      ByVal dt As DataTable, ByVal DataTableName As String, _
      ByRef FKToDisable As List(Of String),
      Optional ByVal trans As DbTransaction = Nothing) As Boolean

    Dim cmd As DbCommand = Nothing
    Dim DidOpenConnection As Boolean = False
    Dim RetVal As Boolean
    Dim sql As String = ""
    Dim openchar As String = "["
    Dim closechar As String = "]"
    Try
      ' Created here when Nothing. The caller sees the new list through ByRef.
      If FKToDisable Is Nothing Then FKToDisable = New List(Of String)

      For Each rel As DataRelation In dt.ParentRelations
        sql &= "ALTER TABLE " & openchar & DataTableName & closechar & _
                " ADD CONSTRAINT " & openchar & rel.RelationName & closechar & _
                " FOREIGN KEY (" & vbCrLf
        For Each col As DataColumn In rel.ChildColumns
          sql &= openchar & col.ColumnName & closechar & "," & vbCrLf
        Next
        ' A parent table that is a copy (Name_N) is referenced under its original name, because
        ' copies are never created in the database.
        Dim ParentTableName As DataTable = Nothing
        If DatabaseHelpers.IsDuplicateTable(rel.ParentTable, dt.DataSet, _
                                            ParentTableName) = True Then
          ' Substring drops the trailing "," and CRLF (3 characters) left by the column loop. For
          ' example, "[A],\r\n[B],\r\n" becomes "[A],\r\n[B]" before ") REFERENCES" is added.
          sql = sql.Substring(0, sql.Length - ("," & vbCrLf).Length) & ") REFERENCES " & _
                openchar & ParentTableName.TableName & closechar & " (" & vbCrLf
        Else
          sql = sql.Substring(0, sql.Length - ("," & vbCrLf).Length) & ") REFERENCES " & _
                openchar & rel.ParentTable.TableName & closechar & " (" & vbCrLf
        End If
        For Each col As DataColumn In rel.ParentColumns
          sql &= openchar & col.ColumnName & closechar & "," & vbCrLf
        Next

        sql = sql.Substring(0, sql.Length - ("," & vbCrLf).Length) & ")"
        ' A relation without ChildKeyConstraint was loaded as unenforced. On Access, its name is
        ' collected for the DAO pass in CreateDBFromDataSet. On other servers, a NOCHECK
        ' CONSTRAINT statement follows, so the key exists but is not checked.
        If rel.ChildKeyConstraint IsNot Nothing Then

          sql &= "ON UPDATE "
          Select Case rel.ChildKeyConstraint.UpdateRule
            Case System.Data.Rule.Cascade
              sql &= "CASCADE "
            Case System.Data.Rule.SetDefault
              sql &= "SET DEFAULT "
            Case System.Data.Rule.SetNull
              sql &= "SET NULL "
            Case Else
              sql &= "NO ACTION "
          End Select

          sql &= "ON DELETE "
          Select Case rel.ChildKeyConstraint.DeleteRule
            Case System.Data.Rule.Cascade
              sql &= "CASCADE "
            Case System.Data.Rule.SetDefault
              sql &= "SET DEFAULT "
            Case System.Data.Rule.SetNull
              sql &= "SET NULL "
            Case Else
              sql &= "NO ACTION "
          End Select
        Else
          sql &= "ON UPDATE NO ACTION ON DELETE NO ACTION;"

          'Try and create the foreign key relation
          If TypeOf conn Is OleDb.OleDbConnection Then
            FKToDisable.Add(rel.RelationName)
          Else
            'OLEDB Dbms dont support foreign key chaining.  Therefore, we need to do 
            '  a rule setup for the foreign key here.
            sql &= "ALTER TABLE " & openchar & DataTableName & closechar & _
                    " NOCHECK CONSTRAINT " & openchar & rel.RelationName & closechar
          End If
        End If

        sql &= ";"
      Next

      'Trim the string
      sql = sql.Trim
      'Create a command to handle the new table in the database
      If String.IsNullOrEmpty(sql) Then Return True

      Select Case True
        Case TypeOf conn Is SqlClient.SqlConnection
          cmd = New SqlClient.SqlCommand( _
                  sql, CType(conn, SqlClient.SqlConnection), _
                  CType(trans, SqlClient.SqlTransaction))

        Case TypeOf conn Is OleDb.OleDbConnection
          cmd = New OleDb.OleDbCommand( _
                  sql, CType(conn, OleDb.OleDbConnection), CType(trans, _
                                                                 OleDb. _
                                                                 OleDbTransaction))

        Case TypeOf conn Is Odbc.OdbcConnection
          cmd = New Odbc.OdbcCommand( _
                  sql, CType(conn, Odbc.OdbcConnection), CType(trans, _
                                                               Odbc. _
                                                               OdbcTransaction))

      End Select
      ' A provider other than SqlClient, OleDb or Odbc gets no command, and the method returns
      ' False.
      If cmd Is Nothing Then Return False

      ' The connection is opened only when it is closed, and it is closed again only in that case.
      ' A caller's open connection and transaction are left as they were.
      If conn.State = ConnectionState.Closed Then
        conn.Open()
        DidOpenConnection = True
      End If

      If TypeOf conn Is OleDb.OleDbConnection Then
        'Does not appear to support multiple sql commands in one execution.
        For Each strSQL As String In sql.Split(";"c)
          ' Splitting on ";" leaves empty pieces wherever two ";" meet or at the end, and these
          ' are skipped.
          If String.IsNullOrEmpty(strSQL.Trim) = True Then Continue For
          cmd.CommandText = strSQL.Trim
          cmd.ExecuteNonQuery()
        Next
      Else
        cmd.ExecuteNonQuery()
      End If

      If DidOpenConnection = True Then conn.Close()
      RetVal = True
    Catch ex As Exception
      Throw ex
    Finally
      If cmd IsNot Nothing Then cmd.Dispose()
      cmd = Nothing

      If DidOpenConnection = True AndAlso conn IsNot Nothing Then
        If conn.State <> ConnectionState.Closed Then conn.Close()
      End If
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Creates the indexes listed for dt in IndexSchema that are not primary keys, one column per
  ''' statement; primary keys are left to CreateTable. IndexSchema needs the columns TABLE_NAME,
  ''' COLUMN_NAME, PRIMARY_KEY and UNIQUE. Returns True when there is nothing to create.
  ''' </summary>
  Public Function CreateIndexesForTable(ByVal conn As DbConnection, _
                                        ByVal dt As DataTable, _
                                        ByVal IndexSchema As DataTable, _
                                        Optional ByVal trans As DbTransaction = _
                                        Nothing) As Boolean
    Dim cmd As DbCommand = Nothing
    Dim DidOpenConnection As Boolean = False
    Dim RetVal As Boolean
    Dim sql As String = ""
    Dim openchar As String = "["
    Dim closechar As String = "]"
    Try
      If conn Is Nothing Then Throw New ArgumentNullException("conn")
      If dt Is Nothing Then Throw New ArgumentNullException("dt")
      ' The sort set next is what FindRows searches on. It replaces any sort a caller had set on
      ' DefaultView.
      If IndexSchema Is Nothing Then Throw New ArgumentNullException("IndexSchema")

      'Sort the IndexSchema table by TABLE_NAME
      IndexSchema.DefaultView.Sort = "TABLE_NAME"

      'Begin the loop to create the indexes.
      Dim IndexCounter As Integer = 0
      'The schema table may contain rows for other tables in the database.
      '  Find the rows for only this table.
      For Each row As DataRowView In IndexSchema.DefaultView.FindRows( _
                                       New Object() {dt.TableName})
        'Determine if the field is a primary key
        If row("PRIMARY_KEY") IsNot Nothing AndAlso _
           IsDBNull(row("PRIMARY_KEY")) = False AndAlso _
           Boolean.Parse(row("PRIMARY_KEY")) = False Then

          'Index is not a Primary Key
          'Determine if the index is for a unique constraint or not
          sql &= "CREATE "
          ' Boolean.Parse reads the value's text, so PRIMARY_KEY and UNIQUE must read "True" or
          ' "False". A row whose PRIMARY_KEY is null is skipped and gets no index.
          If row("UNIQUE") IsNot Nothing AndAlso _
             IsDBNull(row("UNIQUE")) = False AndAlso _
             Boolean.Parse(row("UNIQUE")) = True Then
            'Index is a unique constraint
            sql &= "UNIQUE "
          End If
          sql &= "INDEX "
          'We cant import all indexes as some duplicate names.  Therefore, we automatically
          '  create our own unique name for each index.
          Dim IndexName As String = row("TABLE_NAME") & row("COLUMN_NAME") & _
                                    "_INDEX" & IndexCounter.ToString("00")
          ' Names are generated, not copied from the source. Table Runs with column Name and
          ' counter 0 gives RunsName_INDEX00, and the next row gives RunsLength_INDEX01. The
          ' counter restarts on each call, so the table name in front keeps names apart across
          ' tables.
          sql &= openchar & IndexName & closechar & " "

          sql &= ("ON " & openchar & row("TABLE_NAME") & closechar & _
                  "(" & openchar & row("COLUMN_NAME") & closechar & ");" & vbCrLf)
          IndexCounter += 1
        End If
      Next

      'Trim the string
      sql = sql.Trim
      'Create a command to handle the new table in the database
      If String.IsNullOrEmpty(sql) Then Return True

      Select Case True
        Case TypeOf conn Is SqlClient.SqlConnection
          cmd = New SqlClient.SqlCommand( _
                  sql, CType(conn, SqlClient.SqlConnection), CType(trans, _
                                                               SqlClient.SqlTransaction))


        Case TypeOf conn Is OleDb.OleDbConnection
          cmd = New OleDb.OleDbCommand( _
                  sql, CType(conn, OleDb.OleDbConnection), CType(trans, OleDb. _
                                                                  OleDbTransaction))


        Case TypeOf conn Is Odbc.OdbcConnection
          cmd = New Odbc.OdbcCommand( _
                  sql, CType(conn, Odbc.OdbcConnection), CType(trans, _
                                                               Odbc.OdbcTransaction))

      End Select
      If cmd Is Nothing Then Return False

      If conn.State = ConnectionState.Closed Then
        conn.Open()
        DidOpenConnection = True
      End If

      If TypeOf conn Is OleDb.OleDbConnection Then
        'Does not appear to support multiple sql commands in one execution.
        For Each strSQL As String In sql.Split(";"c)
          If String.IsNullOrEmpty(strSQL.Trim) = True Then Continue For
          cmd.CommandText = strSQL.Trim
          cmd.ExecuteNonQuery()
        Next
      Else
        cmd.ExecuteNonQuery()
      End If

      If DidOpenConnection = True Then conn.Close()
      RetVal = True
    Catch ex As Exception
      Throw ex
    Finally
      If cmd IsNot Nothing Then cmd.Dispose()
      cmd = Nothing

      If DidOpenConnection = True AndAlso conn IsNot Nothing Then
        If conn.State <> ConnectionState.Closed Then conn.Close()
      End If
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Builds and runs one CREATE TABLE for dt. Column types come from the DataColumn types. Length,
  ''' precision, default and nullability come from the first ColumnSchema row that matches the table
  ''' and column. The primary key comes from dt's constraints. On SQL Server the key is written as
  ''' "CONSTRAINT [Runs_PK00] PRIMARY KEY NONCLUSTERED ([ID] ASC)"; on Access it is written as
  ''' "CONSTRAINT [Runs_PK00] PRIMARY KEY ([ID])".
  ''' </summary>
  Public Function CreateTable(ByVal conn As DbConnection, _
      ByVal dt As DataTable, ByVal ColumnSchema As DataTable, _
      Optional ByVal trans As DbTransaction = Nothing) As Boolean
    Dim cmd As DbCommand = Nothing
    Dim DidOpenConnection As Boolean = False
    Dim RetVal As Boolean
    Dim sql As String = ""
    Dim openchar As String = "["
    Dim closechar As String = "]"

    Try
      If conn Is Nothing Then Throw New ArgumentNullException("conn")
      If dt Is Nothing Then Throw New ArgumentNullException("dt")
      ' The sort set next is what FindRows searches on, so each lookup below is by (table name,
      ' column name). It replaces any sort a caller had set on DefaultView.
      If ColumnSchema Is Nothing Then Throw New ArgumentNullException("ColumnSchema")

      'Arrange the rows in the schema table by TABLE_NAME column
      ColumnSchema.DefaultView.Sort = "TABLE_NAME, COLUMN_NAME"

      'Create the headers for the SQL syntax
      sql = "CREATE TABLE " & openchar & dt.TableName & closechar & vbCrLf & "("
      'Create the Columns
      For Each col As DataColumn In dt.Columns
        sql &= openchar & col.ColumnName & closechar & " "
        'Determine column type and length
        If col.IsDateTimeType = True Then
          sql &= "datetime "
        ElseIf col.IsStringType = True Then
          sql &= "nvarchar"
          'Determine the length of the string
          For Each CSRow As DataRowView In ColumnSchema.DefaultView.FindRows( _
                                            New Object() {dt.TableName, col.ColumnName})
            If CSRow("CHARACTER_MAXIMUM_LENGTH") IsNot Nothing AndAlso _
                IsDBNull(CSRow("CHARACTER_MAXIMUM_LENGTH")) = False Then
              ' A maximum length of 0 means no fixed limit: Access gets nvarchar(255) and other
              ' servers get nvarchar(max). Val also gives 0 for text it cannot read as a number.
              If Val(CSRow("CHARACTER_MAXIMUM_LENGTH")) = 0.0 Then
                If TypeOf conn Is OleDb.OleDbConnection Then
                  sql &= "(255) "
                  Exit For
                End If
                sql &= "(max) "
                Exit For
              End If
              sql &= "(" & CSRow("CHARACTER_MAXIMUM_LENGTH") & ") "
              Exit For
            End If
            'The column schema does not appear to have the size.  use the default column size
            sql &= "(" & col.MaxLength & ") "
            ' Reached when the first matching schema row has a null length; DataColumn.MaxLength
            ' is used instead.
            Exit For
          Next
        ElseIf col.IsNumericType = True And Not (col.AutoIncrement And _
                                                 TypeOf conn Is OleDb.OleDbConnection) _
                                  Then
          ' Auto-increment columns on Access get no type here, because the AUTOINCREMENT(seed,
          ' step) clause added below serves as the Jet column type.
          Select Case True
            Case col.DataType.Equals(GetType(Byte))
              sql &= "tinyint "
            Case col.DataType.Equals(GetType(Short))
              sql &= "smallint "
            Case col.DataType.Equals(GetType(Int32))
              sql &= "int "
            Case col.DataType.Equals(GetType(Int64))
              sql &= "bigint "
            Case col.DataType.Equals(GetType(Single))
              sql &= "real "
            Case col.DataType.Equals(GetType(Double))
              sql &= "float "
            ' When the schema gives no precision or no scale, decimal(23,2) is used.
            Case col.DataType.Equals(GetType(Decimal))
              sql &= "decimal"
              'Determine the precision and scale
              For Each CSRow As DataRowView In ColumnSchema.DefaultView.FindRows( _
                                                  New Object() {dt.TableName, col.ColumnName})
                If CSRow("NUMERIC_PRECISION") IsNot Nothing AndAlso _
                    IsDBNull(CSRow("NUMERIC_PRECISION")) = False Then
                  If CSRow("NUMERIC_SCALE") IsNot Nothing AndAlso _
                      IsDBNull(CSRow("NUMERIC_SCALE")) = False Then
                    'A precision and scale are included
                    sql &= "(" & CSRow("NUMERIC_PRECISION") & "," & _
                                 CSRow("NUMERIC_SCALE") & ") "
                    Exit For
                  Else
                    'The scale is NOT given, include the default precision
                    sql &= "(23,2) "
                    Exit For
                  End If
                Else
                  'The precision is not given, include the default precision and scale
                  sql &= "(23,2) "
                  Exit For
                End If
              Next
            Case Else
              ' Any other numeric type, for example an unsigned one, is written as float.
              sql &= "float "
          End Select
        ElseIf col.DataType.Equals(GetType(Byte())) Then
          ' Access gets varbinary without a length; other servers get varbinary(max).
          If TypeOf conn Is OleDb.OleDbConnection Then
            sql &= "varbinary "
          Else
            sql &= "varbinary(max) "
          End If

        ElseIf col.DataType.Equals(GetType(Boolean)) Then
          sql &= "bit "
        ElseIf col.IsNumericType = False Then
          sql &= "nvarchar(max) "
        End If

        'Check to see if the column is an Auto Number Column
        If col.AutoIncrement = True Then
          Dim Seed As Integer = 1
          Dim Increment As Integer = 1
          ' A seed or step below 1 becomes 1, so a data-set column with seed -1 and step -1 is
          ' created with (1,1).
          If col.AutoIncrementSeed > 0 Then Seed = CInt(col.AutoIncrementSeed)
          If col.AutoIncrementStep > 0 Then Increment = CInt(col.AutoIncrementStep)

          If TypeOf conn Is OleDb.OleDbConnection Then
            ' Jet takes AUTOINCREMENT(seed, step) and SQL Server takes IDENTITY(seed, step). Both
            ' use the values computed above.
            sql &= "AUTOINCREMENT(" & Seed & "," & Increment & ") "
          Else
            sql &= "IDENTITY(" & Seed & "," & Increment & ") "
          End If
        End If

        ''''''
        'COL DEFAULT
        For Each CSRow As DataRowView In ColumnSchema.DefaultView.FindRows( _
                                         New Object() {dt.TableName, col.ColumnName})
          If CSRow("COLUMN_HASDEFAULT") IsNot Nothing AndAlso _
             IsDBNull(CSRow("COLUMN_HASDEFAULT")) = False AndAlso _
             CSRow("COLUMN_DEFAULT") IsNot Nothing AndAlso _
             IsDBNull(CSRow("COLUMN_DEFAULT")) = False Then
            Dim bDefault As Boolean = False
            Boolean.TryParse(CSRow("COLUMN_HASDEFAULT"), bDefault)
            If bDefault = True Then
              Dim openparam As String = "("
              Dim closeparam As String = ")"
              'MsAccess doesn't wrap defaults in ( ) parentheses.
              '  We, therefore, are going to have to check to see if it is an access db
              '  so we can add the parameters only if this is not an access db.
              If TypeOf conn Is OleDb.OleDbConnection Then
                openparam = " "
                closeparam = ""
              End If

              If col.DataType.Equals(GetType(Boolean)) Then
                Dim ss As String = CSRow("COLUMN_DEFAULT").ToString.Trim("("c, ")"c, "'"c, " "c).ToUpper
                If ss = "TRUE" OrElse ss = "YES" OrElse ss = "ON" OrElse _
                   (IsNumeric(ss) AndAlso Val(ss) <> 0) Then
                  sql &= "DEFAULT" & openparam & "1" & closeparam & " "
                Else
                  sql &= "DEFAULT" & openparam & "0" & closeparam & " "
                End If
              ElseIf col.IsStringType Then
                ' Double quotes in a text default become single quotes, so a default read as "N/A"
                ' is written as 'N/A', the form of a SQL string literal.
                sql &= "DEFAULT" & openparam & _
                       CSRow("COLUMN_DEFAULT").ToString.Replace("""", "'") & _
                       closeparam & " "
              Else
                sql &= "DEFAULT" & openparam & CSRow("COLUMN_DEFAULT") & closeparam & _
                       " "
              End If

            End If
          End If

          If CSRow("IS_NULLABLE") IsNot Nothing AndAlso _
             IsDBNull(CSRow("IS_NULLABLE")) = False Then
            ' IS_NULLABLE may be Boolean, text ("FALSE", "NO" or "0" mean not nullable) or a
            ' number (0 means not nullable). Any other column type falls back to
            ' DataColumn.AllowDBNull.
            If ColumnSchema.Columns("IS_NULLABLE").DataType.Equals(GetType(Boolean)) Then
              If Not CSRow("IS_NULLABLE") Then
                sql &= "NOT NULL "
              End If
            ElseIf ColumnSchema.Columns("IS_NULLABLE").IsStringType Then
              Select Case CSRow("IS_NULLABLE").ToString
                Case "FALSE", "NO", "0"
                  sql &= "NOT NULL "
              End Select
            ElseIf ColumnSchema.Columns("IS_NULLABLE").IsNumericType Then
              If CSRow("IS_NULLABLE") = 0 Then
                sql &= "NOT NULL "
              End If
            Else
              If col.AllowDBNull = False Then
                sql &= "NOT NULL "
              End If
            End If
          Else
            If col.AllowDBNull = False Then
              sql &= "NOT NULL "
            End If
          End If
          ' Only the first matching schema row is read. A column with no row in ColumnSchema gets
          ' neither a default nor NOT NULL.
          Exit For
        Next

        'End the column definition
        sql = sql.Trim & "," & vbCrLf
      Next

      'Create the Primary Key indexes in the table and then.
      If dt.PrimaryKey.Count > 0 Then
        'The table has a primary key.  Loop through all of the constraints and find the
        'the ones flagged as Primary Key constraints.
        For Each c As Constraint In dt.Constraints
          'determine if this constraint is a primary key constraint
          If TypeOf c Is UniqueConstraint Then
            'The constraint is a unique constraint.
            Dim uc As UniqueConstraint = CType(c, UniqueConstraint)
            'Determine if the constraint is a primary key constraint
            If uc.IsPrimaryKey Then
              'The constraint is a primary key constraint.  Add the rule into the 
              '  column definitions
              sql &= "CONSTRAINT " & openchar & c.ConstraintName & closechar & _
                                  " PRIMARY KEY "

              'Determine if the connection is a Sql connection and if so, make
              '  the constraint NON-CLUSTERED.  This will allow us to add a clustered
              '  index for performance requirements later.
              If TypeOf conn Is SqlClient.SqlConnection Then
                sql &= "NONCLUSTERED"
              End If

              sql &= _
                vbCrLf & "("
              'Add the unique constraint columns to the constraint definition
              For Each col As DataColumn In uc.Columns
                ' ASC is written only for targets other than OleDb.
                If TypeOf conn Is OleDb.OleDbConnection Then
                  sql &= openchar & col.ColumnName & closechar & "," & vbCrLf
                Else
                  sql &= openchar & col.ColumnName & closechar & " ASC," & vbCrLf
                End If
              Next
              ' Removes the ",\r\n" after the last key column, closes the column list and adds the
              ' separator that the final Substring strips again.
              sql = sql.Substring(0, sql.Length - ("," & vbCrLf).Length) & ")," & vbCrLf
              Exit For
            End If
          End If
        Next
      End If

      'Finish the table creation query
      sql = sql.Substring(0, sql.Length - ("," & vbCrLf).Length) & ");"

      'Create a command to handle the new table in the database
      Select Case True
        Case TypeOf conn Is SqlClient.SqlConnection
          cmd = New SqlClient.SqlCommand( _
                  sql, CType(conn, SqlClient.SqlConnection), CType(trans, _
                                                                  SqlClient.SqlTransaction))


        Case TypeOf conn Is OleDb.OleDbConnection
          cmd = New OleDb.OleDbCommand( _
                  sql, CType(conn, OleDb.OleDbConnection), CType(trans, OleDb. _
                                                                  OleDbTransaction))


        Case TypeOf conn Is Odbc.OdbcConnection
          cmd = New Odbc.OdbcCommand( _
                  sql, CType(conn, Odbc.OdbcConnection), CType(trans, _
                                                               Odbc.OdbcTransaction))

      End Select
      If cmd Is Nothing Then Return False

      If conn.State = ConnectionState.Closed Then
        conn.Open()
        DidOpenConnection = True
      End If

      ' The whole CREATE TABLE is a single statement, so unlike the index and key methods it is
      ' not split on ";".
      cmd.ExecuteNonQuery()
      If DidOpenConnection = True Then conn.Close()
      RetVal = True
    Catch ex As Exception
      Throw ex
    Finally
      If cmd IsNot Nothing Then cmd.Dispose()
      cmd = Nothing

      If DidOpenConnection = True AndAlso conn IsNot Nothing Then
        If conn.State <> ConnectionState.Closed Then conn.Close()
      End If
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Treats a table named &lt;existing table&gt;_&lt;number&gt; as a copy of that table and returns
  ''' the original through dtOriginal. For example, "Employee_1" matches when "Employee" is in
  ''' dsSource. "Employee_X" does not match, because X is not numeric, and neither does "Site_Info".
  ''' Any table named this way counts as a copy, whether or not a loader made it as one.
  ''' </summary>
  Public Function IsDuplicateTable(ByVal dtTest As DataTable, _
      ByVal dsSource As DataSet, _
      Optional ByRef dtOriginal As DataTable = Nothing) As Boolean
    Try
      If dtTest Is Nothing Then Throw New ArgumentNullException("dtTest")
      If dsSource Is Nothing Then Throw New ArgumentNullException("dsSource")

      'The table name will contain an underscore followed by a number if the table name
      '  already exists.  Verify that the dtTest name has an underscore
      If dtTest.TableName.Contains("_") = False Then Return False
      'Verify that the table name ends with a number.
      Dim strTableNumber As String = dtTest.TableName.Substring(dtTest.TableName. _
                                                                LastIndexOf("_") + 1)
      If IsNumeric(strTableNumber) = False Then Return False

      'The table name contains an underscore and ends with a number, retrieve what
      '  the original name might be for this dtTest table.
      Dim strOriginalName As String = dtTest.TableName.Substring(0, dtTest.TableName. _
                                                                 LastIndexOf("_"))

      'Get the original table that has this name.  If it is found, then return true
      '  because the dtTest table is a duplicate of a previous existing table
      dtOriginal = dsSource.Tables(strOriginalName)
      Return dtOriginal IsNot Nothing
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Uses SQL Server authentication. The password is optional and is left out of the connection
  ''' string when empty.
  ''' </summary>
  Public Function CreateDBDataSetFromSQL(ByVal DataSource As String, ByVal DB As String, _
      ByVal User As String, ByVal Pwd As String) As DataSet
    Try
      If String.IsNullOrEmpty(DataSource) Then Return Nothing
      If String.IsNullOrEmpty(DB) Then Return Nothing
      If String.IsNullOrEmpty(User) Then Return Nothing

      Dim cnnString As String = _
        String.Concat("Data Source=", DataSource, _
                      ";Initial Catalog=", DB, _
                      ";User Id=", User)

      If String.IsNullOrEmpty(Pwd) = False Then
        cnnString &= ";Password=" & Pwd & ";"
      End If

      Return CreateDBDataSetFromSQL(cnnString)

    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Loads every entry of the "Tables" schema collection with its data, keys, foreign-key relations
  ''' and rules. It also adds "Schema: Columns" and "Schema: Indexes", which CreateDBFromDataSet
  ''' needs. Failures are thrown, and the connection is closed in Finally.
  ''' </summary>
  Public Function CreateDBDataSetFromSQL(ByVal ConnectionString As String) As DataSet
    Dim cnn As SqlClient.SqlConnection = Nothing
    Dim adapt As SqlClient.SqlDataAdapter = Nothing
    Dim ds As DataSet = Nothing
    Dim tableSchema As DataTable = Nothing
    Dim dt As DataTable = Nothing
    Dim ConstraintCounterByTable As Integer = 0

    Try
      If String.IsNullOrEmpty(ConnectionString) Then Return Nothing

      cnn = New SqlClient.SqlConnection(ConnectionString)
      cnn.Open()

      'Create a data set to house all the tables
      ds = New DataSet
      ' With constraints enforced, adding a relation whose child rows hold values missing from the
      ' parent table throws. Any such mismatch in the source data aborts the whole load.
      ds.EnforceConstraints = True
      ds.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema


      'Load the table schema
      ''''''''''''''''''''''''''
      'Get the data table schema for all tables
      'NOTES:
      'Column names:
      '  TABLE_CATALOG 
      '  TABLE_SCHEMA 
      '  TABLE_NAME 
      '  TABLE_TYPE 
      '  DATE_CREATED
      '  DATE_MODIFIED
      'Column TABLE_TYPES (Distinct values)
      '  TABLE
      '  VIEW
      'Iterate through all of the tables
      For Each row As DataRow In cnn.GetSchema("Tables").Rows
        'Get the table name for the table under investigation
        Dim TableName As String = CStr(row("TABLE_NAME"))
        'Determine if the table already exists in the dataset
        If ds.Tables(TableName) Is Nothing Then
          'The table has not been added to the dataset.
          'Create the adapter for the table
          adapt = New SqlClient.SqlDataAdapter("SELECT * FROM [" & TableName & "]", cnn)
          adapt.TableMappings.Add("Table", TableName)
          ' AddWithKey brings primary keys and auto-increment settings into the schema.
          ' CreateTable and the command builder in SaveData depend on them.
          adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey

          'Get the schema
          dt = New DataTable
          adapt.FillSchema(dt, SchemaType.Mapped)

          ' Constraints are renamed before filling, for example Runs_PK00 or Runs_UNQ00.
          ' CreateTable writes these names into CONSTRAINT [..] in the target database, so they
          ' carry the table name to stay distinct across tables.
          ConstraintCounterByTable = 0
          'Rename the Primary Key Constraint
          For Each cst As Constraint In dt.Constraints
            If TypeOf cst Is UniqueConstraint Then
              If CType(cst, UniqueConstraint).IsPrimaryKey Then
                cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & "_PK" & _
                                     ConstraintCounterByTable.ToString("00")
              Else
                cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & _
                                     "_UNQ" & _
                                     ConstraintCounterByTable.ToString("00")
              End If
            Else
              cst.ConstraintName = CType(cst, ForeignKeyConstraint).RelatedTable.TableName & _
                                   "_FK" & _
                                   ConstraintCounterByTable.ToString("00")
            End If
            ConstraintCounterByTable += 1
          Next

          adapt.Fill(dt)
          If dt.TableName <> TableName Then
            dt.TableName = TableName
          End If

          'Add the table to the dataset
          ds.Tables.Add(dt)
          adapt.Dispose()
          adapt = Nothing
          dt = Nothing
        End If

        'Get the rules for this table
        adapt = New SqlClient.SqlDataAdapter( _
          "SELECT sys.foreign_keys.name, sys.foreign_keys.type, " & _
          "sys.foreign_keys.is_disabled, sys.foreign_keys.delete_referential_action, " & _
          "sys.foreign_keys.update_referential_action, " & _
          "sys.foreign_keys.update_referential_action_desc, " & _
          "sys.foreign_keys.delete_referential_action_desc, " & _
          "ParentTable.name AS ParentTableName, RefTable.name AS RefTableName, " & _
          "ParentColumn.name AS ParentColumnName, RefColumn.name AS RefColumnName " & _
          "FROM sys.columns AS RefColumn INNER JOIN " & _
          "sys.columns AS ParentColumn INNER JOIN " & _
          "sys.tables AS RefTable INNER JOIN " & _
          "sys.foreign_keys INNER JOIN " & _
          "sys.foreign_key_columns INNER JOIN " & _
          "sys.tables AS ParentTable ON sys.foreign_key_columns.parent_object_id = " & _
          "ParentTable.object_id ON " & _
          "sys.foreign_keys.object_id = sys.foreign_key_columns.constraint_object_id ON" & _
          " RefTable.object_id = sys.foreign_key_columns.referenced_object_id ON " & _
          "ParentColumn.object_id = sys.foreign_key_columns.parent_object_id AND " & _
          "ParentColumn.column_id = sys.foreign_key_columns.parent_column_id ON " & _
          "RefColumn.object_id = sys.foreign_key_columns.referenced_object_id AND " & _
          "RefColumn.column_id = sys.foreign_key_columns.referenced_column_id " & _
          "WHERE (ParentTable.name = @TableName)", cnn)
        ' Selects the foreign keys where this table is the child (ParentTable in the query's
        ' terms).
        adapt.SelectCommand.Parameters.AddWithValue("@TableName", TableName)
        tableSchema = New DataTable
        adapt.Fill(tableSchema)
        adapt.Dispose()
        adapt = Nothing

        'Create a list of relations that need to have rules established.
        Dim RelationsWithRules As New List(Of DataRelationInfo)
        ' Counts "RefTable:RefColumn" uses for the current table only, to decide when a lookup
        ' table needs a copy.
        Dim LookupTables As New List(Of String)

        '' Add the table parent relations foundations
        For Each rw As DataRow In tableSchema.Rows
          'Determine if this table name (the lookup table) is already included in the dataset
          'It is possible that we have duplicate lookup tables (Example: Employee_FK and Owner_FK)
          '  both link to the Employee table.  In these cases, we need to make copies
          '  of the Employee table.  One for the Employee_FK field and one for the
          '  Owner_FK field.  Sql dbms's do not allow table duplication in the db,
          '  so when the foreign keys are parsed from these dbms's, they will come
          '  with duplicate table names.  To handle this, we must tell the relation
          '  creation that the relation might link to a different table with a different
          '  constraint name.
          If IsDBNull(rw("RefTableName")) = False AndAlso _
             String.IsNullOrEmpty(rw("RefTableName").ToString) = False Then
            'Add the relation lookup table to the list so we can keep track of the number
            '  of times a lookup table is used.
            LookupTables.Add(rw("RefTableName").ToString & ":" & _
                             rw("RefColumnName").ToString)

            ' Example: if Runs has two keys to Employee.ID, the first uses Employee and the second
            ' loads a full copy named Employee_1. A third would give Employee_2. A copy already
            ' loaded for an earlier table is reused. IsDuplicateTable later maps these names back
            ' to Employee.
            If ds.Tables(rw("RefTableName").ToString) Is Nothing Or _
               NumberofTimes(LookupTables, rw("RefTableName").ToString & ":" & _
                             rw("RefColumnName").ToString) > 1 Then
              'Add the table to the dataset
              Dim lookuptable As String = ""
              'Let's create the adapter and add the table to the dataset
              adapt = New SqlClient.SqlDataAdapter( _
                String.Concat("SELECT * FROM [", rw("RefTableName").ToString, "]"), cnn)
              If NumberofTimes(LookupTables, rw("RefTableName").ToString & ":" & _
                               rw("RefColumnName").ToString) > 1 Then
                'The lookup table, Add a number to the end of the table name so 
                '  it differentiates this table while importing to sql.
                adapt.TableMappings.Add("Table", rw("RefTableName").ToString & "_" & _
                                        NumberofTimes(LookupTables,
                                                      rw("RefTableName").ToString & ":" & _
                                                      rw("RefColumnName").ToString) - _
                                                      1)
                lookuptable = rw("RefTableName").ToString & "_" & _
                              CStr(NumberofTimes(LookupTables, _
                                                 rw("RefTableName").ToString & ":" & _
                                                 rw("RefColumnName").ToString) - 1)
              Else
                'The lookup table does not exist yet in the list.  We only need to 
                '  mark this table as existing in the list.
                adapt.TableMappings.Add("Table", rw("RefTableName").ToString)
                lookuptable = rw("RefTableName").ToString
              End If

              If ds.Tables(lookuptable) Is Nothing Then
                'We need to create the table and add it to the dataset.
                dt = New DataTable
                adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey
                adapt.FillSchema(dt, SchemaType.Mapped)

                ConstraintCounterByTable = 0
                'Rename the Primary Key Constraint
                For Each cst As Constraint In dt.Constraints
                  If TypeOf cst Is UniqueConstraint Then
                    If CType(cst, UniqueConstraint).IsPrimaryKey Then
                      cst.ConstraintName = _
                          CType(cst, UniqueConstraint).Table.TableName & _
                          "_PK" & _
                          ConstraintCounterByTable.ToString("00")
                    Else
                      cst.ConstraintName = _
                          CType(cst, UniqueConstraint).Table.TableName & "_UNQ" & _
                          ConstraintCounterByTable.ToString("00")
                    End If
                  Else
                    cst.ConstraintName = _
                        CType(cst, ForeignKeyConstraint).RelatedTable.TableName & _
                        "_FK" & _
                        ConstraintCounterByTable.ToString("00")
                  End If
                  ConstraintCounterByTable += 1
                Next

                adapt.Fill(dt)
                If dt.TableName <> lookuptable Then
                  dt.TableName = lookuptable
                End If
                ds.Tables.Add(dt)
              Else
                'The Table has already been added to the dataset before.
                'Grab a reference to the Table for this relation.
                dt = ds.Tables(lookuptable)
              End If
              adapt.Dispose()
              adapt = Nothing
            Else
              'The table has already been added to the dataset before.
              'Grab a reference to the Table for this relation.
              dt = ds.Tables(rw("RefTableName").ToString)
            End If

            'Now that the child tables are processed,
            '  Create the relation and add it to the tables.
            Dim rel As DataRelation = Nothing
            ' Any referential action other than CASCADE, SET NULL or SET DEFAULT, for example
            ' NO_ACTION, leaves Rule.None.
            Dim DeleteRelation As Rule = Rule.None 'Cascade, SetNull, 
            Dim UpdateRelation As Rule = Rule.None 'Cascade, SetNull, SetDefault

            '''''''''''''''''''''
            'CREATE AND ADD THE RELATION
            'A relation requires a constraint.  If it doesnt exist, an error will occur.
            'create the relations for the table.
            '''''''''''''''''''''
            ' Retrieve the rules to create the relationship and add to the table for
            '  relationships
            ''''''''''''''''''''''''
            If IsDBNull(rw("delete_referential_action_desc")) = False Then
              '' If it is CASCADE, then a relation rule can be created.
              '  otherwise, when records are deleted, methods need to be defined elsewhere
              '  by the database developer to handle the records.
              '' Even if no rule is specified in the database, this variable
              '  will default to NO ACTION, which is a rule in itself.
              Select Case rw("delete_referential_action_desc").ToString.ToUpper.Trim
                Case "CASCADE"
                  DeleteRelation = System.Data.Rule.Cascade
                Case "SET NULL"
                  DeleteRelation = System.Data.Rule.SetNull
                Case "SET DEFAULT"
                  DeleteRelation = System.Data.Rule.SetDefault
              End Select
            End If
            If IsDBNull(rw("update_referential_action_desc")) = False Then
              '' If it is CASCADE, then a relation rule can be created.
              '  otherwise, when records are updated, methods need to be defined elsewhere
              '  by the database developer to handle the records.
              '' Even if no rule is specified in the database, this variable
              '  will default to NO ACTION, which is a rule in itself.
              Select Case rw("update_referential_action_desc").ToString.ToUpper.Trim
                Case "CASCADE"
                  UpdateRelation = System.Data.Rule.Cascade
                Case "SET NULL"
                  UpdateRelation = System.Data.Rule.SetNull
                Case "SET DEFAULT"
                  UpdateRelation = System.Data.Rule.SetDefault
              End Select
            End If

            ' A disabled key becomes a relation without constraints, so its rows are not checked
            ' and ChildKeyConstraint stays Nothing. CreateForeignKeysForTable treats such
            ' relations as keys to disable.
            If _
             IsDBNull(rw("is_disabled")) = False AndAlso rw("is_disabled") = True Then
              'Create the relation but make it non-enforcing, because the constraint
              'is disabled.
              rel = New System.Data.DataRelation(rw("name").ToString, _
                                            dt.Columns(rw("RefColumnName").ToString), _
                                            ds.Tables(TableName).Columns( _
                                              rw("ParentColumnName").ToString), False)
            Else
              'Create the relation and identify the rule.
              rel = New System.Data.DataRelation(rw("name").ToString, _
                                            dt.Columns(rw("RefColumnName").ToString), _
                                            ds.Tables(TableName).Columns( _
                                              rw("ParentColumnName").ToString), True)
            End If

            '' Add the relation to the dataset and identify if it is verified to exist 
            '  in the list that includes the tables that are in the dataset.
            Dim tempRelExists As Boolean = False
            ' A later key between the same two tables is merged into the earlier relation: the
            ' child and parent columns are appended, the merged relation takes the later key's
            ' name, and it keeps the earlier key's rules.
            For Each relInfo As DataRelationInfo In RelationsWithRules
              If relInfo.Relation.ParentTable.TableName = rel.ParentTable.TableName And _
                 relInfo.Relation.ChildTable.TableName = rel.ChildTable.TableName Then
                'The parent and child tables already exist.
                '  In this situation, there are more than one FK to the same table.
                '  We will add the parent child columns into one relation.
                Dim ParentColumns As New List(Of DataColumn)( _
                  relInfo.Relation.ParentColumns.ToArray)
                Dim ChildColumns As New List(Of DataColumn)( _
                  relInfo.Relation.ChildColumns.ToArray)

                For Each column As DataColumn In rel.ChildColumns
                  If ChildColumns.Contains(column) = False Then _
                    ChildColumns.Add(column)
                Next
                For Each column As DataColumn In rel.ParentColumns
                  If ParentColumns.Contains(column) = False Then _
                    ParentColumns.Add(column)
                Next

                Dim newrel As DataRelation = Nothing
                newrel = New DataRelation( _
                  rel.RelationName, ParentColumns.ToArray, ChildColumns.ToArray)

                relInfo.Relation = newrel

                tempRelExists = True
                Exit For
              End If
            Next

            If tempRelExists = False Then RelationsWithRules.Add( _
               New DataRelationInfo(rel, UpdateRelation, DeleteRelation))

            rel = Nothing
          End If
        Next

        'Add all of the relations to the table
        If RelationsWithRules.Count > 0 Then
          For Each relInfo As DataRelationInfo In RelationsWithRules
            ' Relations are added only after every key row is read, so a merged relation is added
            ' once. Rules are set after Add because ChildKeyConstraint exists only from then on.
            ds.Tables(TableName).ParentRelations.Add(relInfo.Relation)
            If relInfo.Relation.ChildKeyConstraint IsNot Nothing Then
              relInfo.Relation.ChildKeyConstraint.DeleteRule = relInfo.DeleteRule
              relInfo.Relation.ChildKeyConstraint.UpdateRule = relInfo.UpdateRule
            End If
          Next
        End If

        'Clear up the memory for the next table.
        RelationsWithRules.Clear()
      Next

      'add schema definitionss
      tableSchema = New DataTable
      ' The "Schema:" prefix makes CreateDBFromDataSet skip this table while still finding it by
      ' name.
      tableSchema = cnn.GetSchema("Columns")
      tableSchema.TableName = "Schema: Columns"
      ds.Tables.Add(tableSchema)

      tableSchema = Nothing

      ' The aliases TABLE_NAME, COLUMN_NAME, PRIMARY_KEY and UNIQUE give this result the column
      ' names of the OLE DB Indexes schema, which CreateIndexesForTable reads for either source.
      adapt = New SqlClient.SqlDataAdapter( _
          "SELECT DISTINCT TOP (100) PERCENT sys.tables.name AS TABLE_NAME, " & _
          "sys.columns.name AS COLUMN_NAME, sys.indexes.is_disabled, " & _
          "sys.indexes.name AS INDEX_NAME, " & _
          "sys.indexes.is_primary_key AS PRIMARY_KEY, " & _
          "sys.indexes.is_unique AS [UNIQUE]" & _
         "FROM sys.indexes INNER JOIN " & _
         "sys.columns INNER JOIN " & _
         "sys.tables INNER JOIN " & _
         "sys.index_columns ON" & _
         " sys.tables.object_id = sys.index_columns.object_id " & _
         "ON sys.columns.object_id = sys.tables.object_id AND " & _
         "sys.columns.column_id = sys.index_columns.column_id ON " & _
         "sys.indexes.index_id = sys.index_columns.index_id " & _
         "ORDER BY TABLE_NAME, COLUMN_NAME", cnn)
      tableSchema = New DataTable
      adapt.Fill(tableSchema)
      tableSchema.TableName = "Schema: Indexes"
      ds.Tables.Add(tableSchema)

      adapt.Dispose()
      adapt = Nothing
      tableSchema = Nothing

      'Return the final DataSet
      Return ds

    Catch ex As Exception
      Throw ex
    Finally
      If cnn IsNot Nothing Then
        If cnn.State <> ConnectionState.Closed Then cnn.Close()
        cnn.Dispose()
      End If
      cnn = Nothing
      If adapt IsNot Nothing Then adapt.Dispose()
      adapt = Nothing
    End Try

  End Function

  ''' <summary>
  ''' Loads one table plus the lookup tables its foreign keys refer to, and the two schema tables.
  ''' SQLString replaces SELECT *, but TableName still names the table and drives the key query.
  ''' Returns Nothing when DataSource, DB, User or TableName is empty.
  ''' </summary>
  Public Function CreateDataSetFromSQLSever(ByVal DataSource As String, _
                                            ByVal DB As String, _
                                            ByVal User As String, _
                                            ByVal Pwd As String, _
                                            ByVal TableName As String, _
                                            Optional ByVal SQLString As String = "") _
                                            As DataSet


    Dim cnn As SqlClient.SqlConnection = Nothing
    Dim adapt As SqlClient.SqlDataAdapter = Nothing
    Dim ds As DataSet = Nothing
    Dim tableSchema As DataTable = Nothing
    Dim dt As DataTable = Nothing
    Dim ConstraintCounterByTable As Integer = 0

    Try
      If String.IsNullOrEmpty(DataSource) Then Return Nothing
      If String.IsNullOrEmpty(DB) Then Return Nothing
      If String.IsNullOrEmpty(User) Then Return Nothing
      If String.IsNullOrEmpty(TableName) Then Return Nothing

      Dim cnnString As String = _
        String.Concat("Data Source=", DataSource, _
                      ";Initial Catalog=", DB, _
                      ";User Id=", User)

      cnn = New SqlClient.SqlConnection(cnnString)
      If String.IsNullOrEmpty(Pwd) = False Then
        cnn.ConnectionString &= ";Password=" & Pwd & ";"
      End If

      cnn.Open()

      'Create a data set to house all the tables
      ds = New DataSet
      ds.EnforceConstraints = True
      ds.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

      'Create the adapter for the requested table
      If String.IsNullOrEmpty(SQLString) Then
        adapt = New SqlClient.SqlDataAdapter("SELECT * FROM [" & TableName & "]", cnn)
      Else
        adapt = New SqlClient.SqlDataAdapter(SQLString, cnn)
      End If

      adapt.TableMappings.Add("Table", TableName)
      adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey

      'Load the table schema from the sql server for the table under examination
      dt = New DataTable
      adapt.FillSchema(dt, SchemaType.Mapped)

      ConstraintCounterByTable = 0
      'Rename the Primary Key Constraint
      For Each cst As Constraint In dt.Constraints
        If TypeOf cst Is UniqueConstraint Then
          If CType(cst, UniqueConstraint).IsPrimaryKey Then
            cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & _
                                 "_PK" & _
                                 ConstraintCounterByTable.ToString("00")
          Else
            cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & "_UNQ" & _
                                 ConstraintCounterByTable.ToString("00")
          End If
        Else
          cst.ConstraintName = CType(cst, ForeignKeyConstraint).RelatedTable.TableName & _
                               "_FK" & _
                               ConstraintCounterByTable.ToString("00")
        End If
        ConstraintCounterByTable += 1
      Next

      adapt.Fill(dt)
      If dt.TableName <> TableName Then
        dt.TableName = TableName
      End If

      'Add the table to the dataset
      ds.Tables.Add(dt)
      adapt.Dispose()
      adapt = Nothing
      dt = Nothing

      'Get the rules for this table
      adapt = New SqlClient.SqlDataAdapter( _
        "SELECT sys.foreign_keys.name, sys.foreign_keys.type, " & _
        "sys.foreign_keys.is_disabled, sys.foreign_keys.delete_referential_action, " & _
        "sys.foreign_keys.update_referential_action, " & _
        "sys.foreign_keys.update_referential_action_desc, " & _
        "sys.foreign_keys.delete_referential_action_desc, " & _
        "ParentTable.name AS ParentTableName, RefTable.name AS RefTableName, " & _
        "ParentColumn.name AS ParentColumnName, RefColumn.name AS RefColumnName " & _
        "FROM sys.columns AS RefColumn INNER JOIN " & _
        "sys.columns AS ParentColumn INNER JOIN " & _
        "sys.tables AS RefTable INNER JOIN " & _
        "sys.foreign_keys INNER JOIN " & _
        "sys.foreign_key_columns INNER JOIN " & _
        "sys.tables AS ParentTable ON sys.foreign_key_columns.parent_object_id = " & _
        "ParentTable.object_id ON " & _
        "sys.foreign_keys.object_id = sys.foreign_key_columns.constraint_object_id ON" & _
        " RefTable.object_id = sys.foreign_key_columns.referenced_object_id ON " & _
        "ParentColumn.object_id = sys.foreign_key_columns.parent_object_id AND " & _
        "ParentColumn.column_id = sys.foreign_key_columns.parent_column_id ON " & _
        "RefColumn.object_id = sys.foreign_key_columns.referenced_object_id AND " & _
        "RefColumn.column_id = sys.foreign_key_columns.referenced_column_id " & _
        "WHERE (ParentTable.name = @TableName)", cnn)
      adapt.SelectCommand.Parameters.AddWithValue("@TableName", TableName)

      tableSchema = New DataTable
      adapt.Fill(tableSchema)
      adapt.Dispose()
      adapt = Nothing

      'Create a list of relations that need to have rules established.
      Dim RelationsWithRules As New List(Of DataRelationInfo)
      Dim LookupTables As New List(Of String)

      '' Add the table parent relations foundations
      For Each rw As DataRow In tableSchema.Rows
        'Determine if this table name (the lookup table) is already included in the dataset
        'It is possible that we have duplicate lookup tables (Example: Employee_FK and Owner_FK)
        '  both link to the Employee table.  In these cases, we need to make copies
        '  of the Employee table.  One for the Employee_FK field and one for the
        '  Owner_FK field.  Sql dbms's do not allow table duplication in the db,
        '  so when the foreign keys are parsed from these dbms's, they will come
        '  with duplicate table names.  To handle this, we must tell the relation
        '  creation that the relation might link to a different table with a different
        '  constraint name.
        If IsDBNull(rw("RefTableName")) = False AndAlso _
           String.IsNullOrEmpty(rw("RefTableName").ToString) = False Then
          'Add the relation lookup table to the list so we can keep track of the number
          '  of times a lookup table is used.
          LookupTables.Add(rw("RefTableName").ToString & ":" & _
                           rw("RefColumnName").ToString)

          If ds.Tables(rw("RefTableName").ToString) Is Nothing Or _
             NumberofTimes(LookupTables, rw("RefTableName").ToString & ":" & _
                           rw("RefColumnName").ToString) > 1 Then
            'Add the table to the dataset
            Dim lookuptable As String = ""
            'Let's create the adapter and add the table to the dataset
            adapt = New SqlClient.SqlDataAdapter( _
              "SELECT * FROM [" & rw("RefTableName").ToString & "]", cnn)
            If NumberofTimes(LookupTables, rw("RefTableName").ToString & ":" & _
                             rw("RefColumnName").ToString) > 1 Then
              'The lookup table, Add a number to the end of the table name so 
              '  it differentiates this table while importing to sql.
              adapt.TableMappings.Add("Table", rw("RefTableName").ToString & "_" & _
                                      NumberofTimes(LookupTables, _
                                                    rw("RefTableName").ToString & ":" & _
                                                    rw("RefColumnName").ToString) - 1)
              lookuptable = rw("RefTableName").ToString & "_" & _
                            CStr(NumberofTimes(LookupTables, _
                                               rw("RefTableName").ToString & ":" & _
                                               rw("RefColumnName").ToString) - 1)
            Else
              'The lookup table does not exist yet in the list.  We only need to 
              '  mark this table as existing in the list.
              adapt.TableMappings.Add("Table", rw("RefTableName").ToString)
              lookuptable = rw("RefTableName").ToString
            End If

            If ds.Tables(lookuptable) Is Nothing Then
              'We need to create the table and add it to the dataset.
              dt = New DataTable
              adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey
              adapt.FillSchema(dt, SchemaType.Mapped)

              ConstraintCounterByTable = 0
              'Rename the Primary Key Constraint
              For Each cst As Constraint In dt.Constraints
                If TypeOf cst Is UniqueConstraint Then
                  If CType(cst, UniqueConstraint).IsPrimaryKey Then
                    cst.ConstraintName = _
                        CType(cst, UniqueConstraint).Table.TableName & _
                        "_PK" & _
                        ConstraintCounterByTable.ToString("00")
                  Else
                    cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & _
                                         "_UNQ" & _
                                         ConstraintCounterByTable.ToString("00")
                  End If
                Else
                  cst.ConstraintName = _
                      CType(cst, ForeignKeyConstraint).RelatedTable.TableName & "_FK" & _
                      ConstraintCounterByTable.ToString("00")
                End If
                ConstraintCounterByTable += 1
              Next

              adapt.Fill(dt)
              If dt.TableName <> lookuptable Then
                dt.TableName = lookuptable
              End If
              ds.Tables.Add(dt)
            Else
              'The Table has already been added to the dataset before.
              'Grab a reference to the Table for this relation.
              dt = ds.Tables(lookuptable)
            End If
            adapt.Dispose()
            adapt = Nothing
          Else
            'The table has already been added to the dataset before.
            'Grab a reference to the Table for this relation.
            dt = ds.Tables(rw("RefTableName").ToString)
          End If

          'Now that the child tables are processed,
          '  Create the relation and add it to the tables.
          Dim rel As DataRelation = Nothing
          Dim DeleteRelation As Rule = Rule.None 'Cascade, SetNull, 
          Dim UpdateRelation As Rule = Rule.None 'Cascade, SetNull, SetDefault

          '''''''''''''''''''''
          'CREATE AND ADD THE RELATION
          'A relation requires a constraint.  If it doesnt exist, an error will occur.
          'create the relations for the table.
          '''''''''''''''''''''
          ' Retrieve the rules to create the relationship and add to the table for
          '  relationships
          ''''''''''''''''''''''''
          If IsDBNull(rw("delete_referential_action_desc")) = False Then
            '' If it is CASCADE, then a relation rule can be created.
            '  otherwise, when records are deleted, methods need to be defined elsewhere
            '  by the database developer to handle the records.
            '' Even if no rule is specified in the database, this variable
            '  will default to NO ACTION, which is a rule in itself.
            Select Case rw("delete_referential_action_desc").ToString.ToUpper.Trim
              Case "CASCADE"
                DeleteRelation = System.Data.Rule.Cascade
              Case "SET NULL"
                DeleteRelation = System.Data.Rule.SetNull
              Case "SET DEFAULT"
                DeleteRelation = System.Data.Rule.SetDefault
            End Select
          End If
          If IsDBNull(rw("update_referential_action_desc")) = False Then
            '' If it is CASCADE, then a relation rule can be created.
            '  otherwise, when records are updated, methods need to be defined elsewhere
            '  by the database developer to handle the records.
            '' Even if no rule is specified in the database, this variable
            '  will default to NO ACTION, which is a rule in itself.
            Select Case rw("update_referential_action_desc").ToString.ToUpper.Trim
              Case "CASCADE"
                UpdateRelation = System.Data.Rule.Cascade
              Case "SET NULL"
                UpdateRelation = System.Data.Rule.SetNull
              Case "SET DEFAULT"
                UpdateRelation = System.Data.Rule.SetDefault
            End Select
          End If

          If _
           IsDBNull(rw("is_disabled")) = False AndAlso rw("is_disabled") = True Then
            'Create the relation but make it non-enforcing, because the constraint
            'is disabled.
            rel = New System.Data.DataRelation(rw("name").ToString, _
                                          dt.Columns(rw("RefColumnName").ToString), _
                                          ds.Tables(TableName).Columns( _
                                            rw("ParentColumnName").ToString), False)
          Else
            'Create the relation and identify the rule.
            rel = New System.Data.DataRelation(rw("name").ToString, _
                                          dt.Columns(rw("RefColumnName").ToString), _
                                          ds.Tables(TableName).Columns( _
                                            rw("ParentColumnName").ToString), True)
          End If

          '' Add the relation to the dataset and identify if it is verified to exist 
          '  in the list that includes the tables that are in the dataset.
          Dim tempRelExists As Boolean = False
          For Each relInfo As DataRelationInfo In RelationsWithRules
            If relInfo.Relation.ParentTable.TableName = rel.ParentTable.TableName And _
               relInfo.Relation.ChildTable.TableName = rel.ChildTable.TableName Then
              'The parent and child tables already exist.
              '  In this situation, there are more than one FK to the same table.
              '  We will add the parent child columns into one relation.
              Dim ParentColumns As New List(Of DataColumn)( _
                relInfo.Relation.ParentColumns.ToArray)
              Dim ChildColumns As New List(Of DataColumn)( _
                relInfo.Relation.ChildColumns.ToArray)

              For Each column As DataColumn In rel.ChildColumns
                If ChildColumns.Contains(column) = False Then _
                  ChildColumns.Add(column)
              Next
              For Each column As DataColumn In rel.ParentColumns
                If ParentColumns.Contains(column) = False Then _
                  ParentColumns.Add(column)
              Next

              Dim newrel As DataRelation = Nothing
              newrel = New DataRelation( _
                rel.RelationName, ParentColumns.ToArray, ChildColumns.ToArray)

              relInfo.Relation = newrel

              tempRelExists = True
              Exit For
            End If
          Next

          If tempRelExists = False Then RelationsWithRules.Add( _
            New DataRelationInfo(rel, UpdateRelation, DeleteRelation))

          rel = Nothing
        End If
      Next

      'Add all of the relations to the table
      If RelationsWithRules.Count > 0 Then
        For Each relInfo As DataRelationInfo In RelationsWithRules
          ds.Tables(TableName).ParentRelations.Add(relInfo.Relation)
          If relInfo.Relation.ChildKeyConstraint IsNot Nothing Then
            relInfo.Relation.ChildKeyConstraint.DeleteRule = relInfo.DeleteRule
            relInfo.Relation.ChildKeyConstraint.UpdateRule = relInfo.UpdateRule
          End If
        Next
      End If

      'Clear up the memory for the next table.
      RelationsWithRules.Clear()

      'add schema definitionss
      tableSchema = New DataTable
      tableSchema = cnn.GetSchema("Columns")
      tableSchema.TableName = "Schema: Columns"
      ds.Tables.Add(tableSchema)

      tableSchema = Nothing

      adapt = New SqlClient.SqlDataAdapter( _
          "SELECT DISTINCT TOP (100) PERCENT sys.tables.name AS TABLE_NAME, " & _
          "sys.columns.name AS COLUMN_NAME, sys.indexes.is_disabled, " & _
          "sys.indexes.name AS INDEX_NAME, " & _
          "sys.indexes.is_primary_key AS PRIMARY_KEY, " & _
          "sys.indexes.is_unique AS [UNIQUE]" & _
         "FROM sys.indexes INNER JOIN " & _
         "sys.columns INNER JOIN " & _
         "sys.tables INNER JOIN " & _
         "sys.index_columns ON" & _
         " sys.tables.object_id = sys.index_columns.object_id " & _
         "ON sys.columns.object_id = sys.tables.object_id AND " & _
         "sys.columns.column_id = sys.index_columns.column_id ON " & _
         "sys.indexes.index_id = sys.index_columns.index_id " & _
         "ORDER BY TABLE_NAME, COLUMN_NAME", cnn)
      tableSchema = New DataTable
      adapt.Fill(tableSchema)
      tableSchema.TableName = "Schema: Indexes"
      ds.Tables.Add(tableSchema)

      adapt.Dispose()
      adapt = Nothing
      tableSchema = Nothing

      'Return the final DataSet
      Return ds

    Catch ex As Exception
      Throw ex
    Finally
      If cnn IsNot Nothing Then
        If cnn.State <> ConnectionState.Closed Then cnn.Close()
        cnn.Dispose()
      End If
      cnn = Nothing
      If adapt IsNot Nothing Then adapt.Dispose()
      adapt = Nothing
    End Try

  End Function

  ''' <summary>
  ''' Opens the file through Jet 4.0 with Mode=1 (read only). Returns Nothing for an empty or
  ''' missing path.
  ''' </summary>
  Public Function CreateDBDataSetFromAccess(ByVal DBPath As String,
                                            Optional ByVal Pwd As String = "",
                                            Optional ByVal ErrorDelegate _
                                              As DatabaseHelpersErrorDelegate = Nothing) _
                                            As DataSet
    Try
      If String.IsNullOrEmpty(DBPath) Then Return Nothing
      If IO.File.Exists(DBPath) = False Then Return Nothing

      'Determine if the database has a password.  If it does, make sure to
      'set the connection string appropriately.
      Dim ConnectionString As String = _
        String.Concat("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=", _
                      DBPath, ";Mode=1")
      If String.IsNullOrEmpty(Pwd) = False Then
        ConnectionString &= ";Jet OLEDB:Database Password=" & Pwd
      End If

      Return CreateDBDataSetFromAccess(ConnectionString, ErrorDelegate)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Same result shape as the SQL Server loader. Foreign keys come from the OLE DB Foreign_Keys
  ''' schema, refined by DAO relation attributes when DAO can be opened.
  ''' </summary>
  Public Function CreateDBDataSetFromAccess(ByVal ConnectionString As String,
                                            Optional ByVal ErrorDelegate _
                                              As DatabaseHelpersErrorDelegate = Nothing) _
                                            As DataSet
    Dim AccessDB As DAO.Database = Nothing
    Dim AccessEngine As DAO.DBEngine = Nothing
    Dim cnn As OleDb.OleDbConnection = Nothing
    Dim adapt As OleDb.OleDbDataAdapter = Nothing
    Dim ds As DataSet = Nothing
    Dim tableSchema As DataTable = Nothing
    Dim dt As DataTable = Nothing
    Dim ConstraintCounterByTable As Integer = 0

    Try
      If String.IsNullOrEmpty(ConnectionString) Then Return Nothing
      cnn = New OleDb.OleDbConnection(ConnectionString)
      Try
        cnn.Open()
      Catch ex As InvalidOperationException
        ' Retried with ACE 12.0 only on InvalidOperationException, which OleDb raises when the
        ' provider is not registered. The replacement matches only when the Jet provider name is
        ' followed by ";".
        cnn.ConnectionString = cnn.ConnectionString.Replace("Microsoft.Jet.OLEDB.4.0;", _
                                                            "Microsoft.ACE.OLEDB.12.0;")
        cnn.Open()

      End Try

      'Create the Access Engine
      Try
        ' DAO is optional. If the engine or the database cannot be opened, relations are built
        ' from the OLE DB schema alone and every one is enforced.
        Dim AccessObjectClassId As New Guid("00000100-0000-0010-8000-00AA006D2EA4")
        AccessEngine =
          New DAO.DBEngine
      Catch ex As Exception
      End Try


      'Open the database
      If AccessEngine IsNot Nothing Then
        Try
          Dim Pwd As String = ""
          Dim cnb As New OleDb.OleDbConnectionStringBuilder(ConnectionString)
          If cnb.ContainsKey("Jet OLEDB:Database Password") = True Then
            Pwd = cnb.Item("Jet OLEDB:Database Password")
          End If

          If String.IsNullOrEmpty(Pwd) = True Then
            AccessDB = AccessEngine.OpenDatabase(cnn.DataSource,
                                                 True, True)
          Else
            AccessDB = AccessEngine.OpenDatabase(cnn.DataSource,
                                                 True, True, ";pwd=" & Pwd)
          End If
        Catch ex As Exception
        End Try
      End If

      'Create the dataset
      ds = New DataSet
      ds.EnforceConstraints = True
      ds.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

      'Load the table schema
      ''''''''''''''''''''''''''
      'Get the data table schema for all tables
      'NOTES:
      'Column names:
      '  TABLE_CATALOG 
      '  TABLE_SCHEMA 
      '  TABLE_NAME 
      '  TABLE_TYPE 
      '  DATE_CREATED
      '  DATE_MODIFIED
      'Column TABLE_TYPES (Distinct values)
      'NOTE: MSysbject tables should be ignored.
      '  TABLE
      '  VIEW
      'Iterate through all of the tables
      For Each row As DataRow In cnn.GetSchema("Tables").Rows
        'Get the table name for the table under investigation
        Dim TableName As String = CStr(row("TABLE_NAME"))
        'Determine if the table is a standard table or not
        If row("TABLE_TYPE") IsNot Nothing AndAlso _
           IsDBNull(row("TABLE_TYPE")) = False AndAlso _
           row("TABLE_TYPE").ToString.ToUpper <> "TABLE" Then Continue For
        'Does this table start with the name MSys
        If TableName.IndexOf("MSys") = 0 Then Continue For
        'Determine if the table already exists in the dataset
        If ds.Tables(TableName) Is Nothing Then
          'The table has not been added to the dataset.
          'Create the adapter for the table
          adapt = New OleDb.OleDbDataAdapter( _
            "SELECT * FROM [" & TableName & "]", cnn)
          adapt.TableMappings.Add("Table", TableName)
          adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey

          'Get the schema
          tableSchema = New DataTable
          ' Despite its name, tableSchema here holds the loaded table itself, not schema rows.
          adapt.FillSchema(tableSchema, SchemaType.Mapped)

          ConstraintCounterByTable = 0
          'Rename the Primary Key Constraint
          For Each cst As Constraint In tableSchema.Constraints
            If TypeOf cst Is UniqueConstraint Then
              If CType(cst, UniqueConstraint).IsPrimaryKey Then
                cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & _
                                     "_PK" & _
                                     ConstraintCounterByTable.ToString("00")
              Else
                cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & _
                                     "_UNQ" & _
                                     ConstraintCounterByTable.ToString("00")
              End If
            Else
              cst.ConstraintName = CType(cst, ForeignKeyConstraint).RelatedTable.TableName & _
                                   "_FK" & _
                                   ConstraintCounterByTable.ToString("00")
            End If
          Next

          adapt.Fill(tableSchema)
          If tableSchema.TableName <> TableName Then
            tableSchema.TableName = TableName
          End If

          'Add the table to the dataset
          ds.Tables.Add(tableSchema)
          adapt.Dispose()
          adapt = Nothing
          tableSchema = Nothing
        End If

        'Get the rules for this table
        dt = New DataTable
        ' The sixth restriction is FK_TABLE_NAME, so only keys where this table holds the foreign
        ' key are returned.
        dt = cnn.GetOleDbSchemaTable( _
          OleDb.OleDbSchemaGuid.Foreign_Keys, _
          New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, TableName})

        'Create a list of relations that need to have rules established.
        Dim RelationsWithRules As New List(Of DataRelationInfo)
        Dim LookupTables As New List(Of String)

        '' Add the table parent relations foundations
        For Each rw As DataRow In dt.Rows
          'Determine if this table name (the lookup table) is already included in the dataset
          'It is possible that we have duplicate lookup tables (Example: Employee_FK and Owner_FK)
          '  both link to the Employee table.  In these cases, we need to make copies
          '  of the Employee table.  One for the Employee_FK field and one for the
          '  Owner_FK field.  Sql dbms's do not allow table duplication in the db,
          '  so when the foreign keys are parsed from these dbms's, they will come
          '  with duplicate table names.  To handle this, we must tell the relation
          '  creation that the relation might link to a different table with a different
          '  constraint name.
          If IsDBNull(rw("PK_TABLE_NAME")) = False AndAlso _
             String.IsNullOrEmpty(rw("PK_TABLE_NAME").ToString) = False Then
            'Add the relation lookup table to the list so we can keep track of the number
            '  of times a lookup table is used.
            LookupTables.Add(rw("PK_TABLE_NAME").ToString & ":" & _
                             rw("PK_COLUMN_NAME").ToString)

            If ds.Tables(rw("PK_TABLE_NAME").ToString) Is Nothing Or _
               NumberofTimes(LookupTables, rw("PK_TABLE_NAME").ToString & ":" & _
                             rw("PK_COLUMN_NAME").ToString) > 1 Then
              'Add the table to the dataset
              Dim lookuptable As String = ""
              'Let's create the adapter and add the table to the dataset
              adapt = New OleDb.OleDbDataAdapter( _
                      "SELECT * FROM [" & rw("PK_TABLE_NAME").ToString & "]", cnn)
              If NumberofTimes(LookupTables, rw("PK_TABLE_NAME").ToString & ":" & _
                               rw("PK_COLUMN_NAME").ToString) > 1 Then
                'The lookup table, Add a number to the end of the table name so 
                '  it differentiates this table while importing to sql.
                adapt.TableMappings.Add("Table", rw("PK_TABLE_NAME").ToString & "_" & _
                                        NumberofTimes(LookupTables, _
                                                      rw("PK_TABLE_NAME").ToString & ":" & _
                                                      rw("PK_COLUMN_NAME").ToString) - 1)
                lookuptable = rw("PK_TABLE_NAME").ToString & "_" & _
                              CStr(NumberofTimes(LookupTables, _
                                                 rw("PK_TABLE_NAME").ToString & ":" & _
                                                 rw("PK_COLUMN_NAME").ToString) - 1)
              Else
                'The lookup table does not exist yet in the list.  We only need to 
                '  mark this table as existing in the list.
                adapt.TableMappings.Add("Table", rw("PK_TABLE_NAME").ToString)
                lookuptable = rw("PK_TABLE_NAME").ToString
              End If

              If ds.Tables(lookuptable) Is Nothing Then
                'We need to create the table and add it to the dataset.
                tableSchema = New DataTable
                adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey
                adapt.FillSchema(tableSchema, SchemaType.Mapped)

                ConstraintCounterByTable = 0
                'Rename the Primary Key Constraint
                For Each cst As Constraint In tableSchema.Constraints
                  If TypeOf cst Is UniqueConstraint Then
                    If CType(cst, UniqueConstraint).IsPrimaryKey Then
                      cst.ConstraintName = _
                          CType(cst, UniqueConstraint).Table.TableName & _
                          "_PK" & _
                          ConstraintCounterByTable.ToString("00")
                    Else
                      cst.ConstraintName = _
                          CType(cst, UniqueConstraint).Table.TableName & "_UNQ" & _
                          ConstraintCounterByTable.ToString("00")
                    End If
                  Else
                    cst.ConstraintName = _
                        CType(cst, ForeignKeyConstraint).RelatedTable.TableName & "_FK" & _
                        ConstraintCounterByTable.ToString("00")
                  End If
                Next

                adapt.Fill(tableSchema)
                If tableSchema.TableName <> lookuptable Then
                  tableSchema.TableName = lookuptable
                End If
                ds.Tables.Add(tableSchema)
              Else
                'The Table has already been added to the dataset before.
                'Grab a reference to the Table for this relation.
                tableSchema = ds.Tables(lookuptable)
              End If
              adapt.Dispose()
              adapt = Nothing
            Else
              'The table has already been added to the dataset before.
              'Grab a reference to the Table for this relation.
              tableSchema = ds.Tables(rw("PK_TABLE_NAME").ToString)
            End If

            'Now that the child tables are processed,
            '  Create the relation and add it to the tables.
            Dim rel As DataRelation = Nothing
            Dim DeleteRelation As Rule = Rule.None 'Cascade, SetNull, 
            Dim UpdateRelation As Rule = Rule.None 'Cascade, SetNull, SetDefault

            '''''''''''''''''''''
            'CREATE AND ADD THE RELATION
            'A relation requires a constraint.  If it doesnt exist, an error will occur.
            'create the relations for the table.
            ' Retrieve the rules to create the relationship and add to the table for
            '  relationships
            If IsDBNull(rw("DELETE_RULE")) = False Then
              '' If it is CASCADE, then a relation rule can be created.
              '  otherwise, when records are deleted, methods need to be defined elsewhere
              '  by the database developer to handle the records.
              '' Even if no rule is specified in the database, this variable
              '  will default to NO ACTION, which is a rule in itself.
              Select Case rw("DELETE_RULE").ToString.ToUpper.Trim
                Case "CASCADE"
                  DeleteRelation = System.Data.Rule.Cascade
                Case "SET NULL"
                  DeleteRelation = System.Data.Rule.SetNull
                Case "SET DEFAULT"
                  DeleteRelation = System.Data.Rule.SetDefault
              End Select
            End If
            If IsDBNull(rw("UPDATE_RULE")) = False Then
              '' If it is CASCADE, then a relation rule can be created.
              '  otherwise, when records are updated, methods need to be defined elsewhere
              '  by the database developer to handle the records.
              '' Even if no rule is specified in the database, this variable
              '  will default to NO ACTION, which is a rule in itself.
              Select Case rw("UPDATE_RULE").ToString.ToUpper.Trim
                Case "CASCADE"
                  UpdateRelation = System.Data.Rule.Cascade
                Case "SET NULL"
                  UpdateRelation = System.Data.Rule.SetNull
                Case "SET DEFAULT"
                  UpdateRelation = System.Data.Rule.SetDefault
              End Select
            End If
            ' The relation name is FK_NAME plus "_FK". DAO relations are matched against FK_NAME
            ' case-insensitively.
            Dim RelationName As String = rw("FK_NAME").ToString & "_FK"
            ' With DAO open, the DAO attributes replace the OLE DB rules, and only cascade or none
            ' is possible. A key with no DAO relation of the same name gets no relation at all,
            ' because rel stays Nothing and is skipped below.
            If AccessDB IsNot Nothing Then
              For Each rl As DAO.Relation In AccessDB.Relations
                If rl.Name.ToUpper = rw("FK_NAME").ToString.ToUpper Then
                  Dim Attributes As DAO.RelationAttributeEnum =
                    CType(rl.Attributes, DAO.RelationAttributeEnum)
                  DeleteRelation = System.Data.Rule.None
                  If (Attributes And DAO.RelationAttributeEnum.dbRelationDeleteCascade) _
                    <> 0 Then DeleteRelation = System.Data.Rule.Cascade
                  UpdateRelation = System.Data.Rule.None
                  If (Attributes And DAO.RelationAttributeEnum.dbRelationUpdateCascade) _
                    <> 0 Then UpdateRelation = System.Data.Rule.Cascade

                  If (Attributes And DAO.RelationAttributeEnum.dbRelationDontEnforce)  _
                    <> 0 Then
                    Try
                      rel = New System.Data.DataRelation(RelationName,
                                                tableSchema.Columns( _
                                                  rw("PK_COLUMN_NAME").ToString),
                                                ds.Tables(TableName).Columns(rw( _
                                                  "FK_COLUMN_NAME").ToString),
                                              False)
                    Catch ex As Exception
                      ' With no delegate the error aborts the load. The delegate receives the
                      ' exception and the keys ForeignKeyName, ParentTableName, ParentColumnName,
                      ' ChildTableName, ChildColumnName and EnforceRelation. Returning True skips
                      ' this relation and continues; returning False rethrows.
                      If ErrorDelegate Is Nothing Then Throw ex
                      Dim Dict As New Dictionary(Of String, Object)
                      Dict.Add("ForeignKeyName", RelationName)
                      Dict.Add("ParentTableName", tableSchema.TableName)
                      Dict.Add("ParentColumnName", rw("PK_COLUMN_NAME").ToString)
                      Dict.Add("ChildTableName", TableName)
                      Dict.Add("ChildColumnName", rw("FK_COLUMN_NAME").ToString)
                      Dict.Add("EnforceRelation", False)
                      If ErrorDelegate.Invoke(ex, Dict) = False Then Throw ex
                    End Try
                  Else
                    Try
                      rel = New System.Data.DataRelation(RelationName,
                                            tableSchema.Columns( _
                                              rw("PK_COLUMN_NAME").ToString),
                                            ds.Tables(TableName).Columns(
                                                rw("FK_COLUMN_NAME").ToString), True)
                    Catch ex As Exception
                      If ErrorDelegate Is Nothing Then Throw ex
                      Dim Dict As New Dictionary(Of String, Object)
                      Dict.Add("ForeignKeyName", RelationName)
                      Dict.Add("ParentTableName", tableSchema.TableName)
                      Dict.Add("ParentColumnName", rw("PK_COLUMN_NAME").ToString)
                      Dict.Add("ChildTableName", TableName)
                      Dict.Add("ChildColumnName", rw("FK_COLUMN_NAME").ToString)
                      Dict.Add("EnforceRelation", True)
                      If ErrorDelegate.Invoke(ex, Dict) = False Then Throw ex
                    End Try
                  End If
                  Exit For
                End If
              Next
            Else
              Try
                rel = New System.Data.DataRelation(RelationName,
                                            tableSchema.Columns( _
                                              rw("PK_COLUMN_NAME").ToString),
                                            ds.Tables(TableName).Columns(
                                                rw("FK_COLUMN_NAME").ToString), True)
              Catch ex As Exception
                If ErrorDelegate Is Nothing Then Throw ex
                Dim Dict As New Dictionary(Of String, Object)
                Dict.Add("ForeignKeyName", RelationName)
                Dict.Add("ParentTableName", tableSchema.TableName)
                Dict.Add("ParentColumnName", rw("PK_COLUMN_NAME").ToString)
                Dict.Add("ChildTableName", TableName)
                Dict.Add("ChildColumnName", rw("FK_COLUMN_NAME").ToString)
                Dict.Add("EnforceRelation", True)
                If ErrorDelegate.Invoke(ex, Dict) = False Then Throw ex
              End Try

            End If

            '' Add the relation to the dataset and identify if it is verified to exist 
            '  in the list that includes the tables that are in the dataset.
            Dim tempRelExists As Boolean = False
            If rel IsNot Nothing Then
              For Each relInfo As DataRelationInfo In RelationsWithRules
                If relInfo.Relation.ParentTable.TableName = rel.ParentTable.TableName And _
                   relInfo.Relation.ChildTable.TableName = rel.ChildTable.TableName Then
                  'The parent and child tables already exist.
                  '  In this situation, there are more than one FK to the same table.
                  '  We will add the parent child columns into one relation.
                  Dim ParentColumns As New List(Of DataColumn)( _
                    relInfo.Relation.ParentColumns.ToArray)
                  Dim ChildColumns As New List(Of DataColumn)( _
                    relInfo.Relation.ChildColumns.ToArray)

                  For Each column As DataColumn In rel.ChildColumns
                    If ChildColumns.Contains(column) = False Then _
                      ChildColumns.Add(column)
                  Next
                  For Each column As DataColumn In rel.ParentColumns
                    If ParentColumns.Contains(column) = False Then _
                      ParentColumns.Add(column)
                  Next

                  Dim newrel As DataRelation = Nothing
                  newrel = New DataRelation( _
                    rel.RelationName, ParentColumns.ToArray, ChildColumns.ToArray)

                  relInfo.Relation = newrel

                  tempRelExists = True
                  Exit For
                End If
              Next

              If tempRelExists = False Then RelationsWithRules.Add( _
                New DataRelationInfo(rel, UpdateRelation, DeleteRelation))

            End If
            rel = Nothing
          End If
        Next

        'Add all of the relations to the table
        If RelationsWithRules.Count > 0 Then
          For Each relInfo As DataRelationInfo In RelationsWithRules
            ds.Tables(TableName).ParentRelations.Add(relInfo.Relation)
            If relInfo.Relation.ChildKeyConstraint IsNot Nothing Then
              relInfo.Relation.ChildKeyConstraint.DeleteRule = relInfo.DeleteRule
              relInfo.Relation.ChildKeyConstraint.UpdateRule = relInfo.UpdateRule
            End If
          Next
        End If

        'Clear up the memory for the next table.
        RelationsWithRules.Clear()
      Next

      dt = New DataTable
      dt = cnn.GetSchema("Columns")
      dt.TableName = "Schema: Columns"
      ds.Tables.Add(dt)

      ' Nullability is copied from the schema onto each loaded column. Rows for tables that were
      ' not loaded throw and are ignored, and copies such as Employee_1 keep the nullability from
      ' FillSchema.
      For Each rw As DataRow In dt.Rows
        Try
          ds.Tables(rw("TABLE_NAME").ToString).Columns( _
                    rw("COLUMN_NAME").ToString).AllowDBNull = CBool(rw("IS_NULLABLE"))
        Catch ex As Exception

        End Try
      Next

      ' Turns schema defaults into DataColumn.DefaultValue so new rows start with the database
      ' defaults.
      For Each rw_Filtered As DataRow In dt.Select("COLUMN_HASDEFAULT = True")
        Dim tableNm As String = rw_Filtered("TABLE_NAME").ToString
        Dim ColumnNm As String = rw_Filtered("COLUMN_NAME").ToString
        If ds.Tables.Contains(tableNm) = False Then Continue For
        If ds.Tables(tableNm).Columns.Contains(ColumnNm) = False Then Continue For
        Dim col As DataColumn = ds.Tables(tableNm).Columns(ColumnNm)
        'Set the default value of the column for the dataset
        If col.DataType = GetType(Boolean) Then
          ' A numeric default is converted through Integer, so "-1" and "1" give True and "0"
          ' gives False.
          If IsNumeric(rw_Filtered("COLUMN_DEFAULT")) Then
            col.DefaultValue = _
              Convert.ChangeType(Integer.Parse(CStr(rw_Filtered("COLUMN_DEFAULT"))), _
                                 col.DataType)
          ElseIf IsDBNull(rw_Filtered("COLUMN_DEFAULT")) Then
            col.DefaultValue = False
          Else
            Select Case rw_Filtered("COLUMN_DEFAULT").ToString.ToUpper
              Case "YES", "ON", "TRUE"
                col.DefaultValue = True
              Case Else
                col.DefaultValue = False
            End Select
          End If
        ElseIf col.DataType = GetType(String) Then
          Dim tempstring As String = rw_Filtered("COLUMN_DEFAULT").ToString
          ' One leading and one trailing single quote are stripped, so "'N/A'" becomes "N/A".
          If tempstring.StartsWith("'") Then tempstring = _
                                                tempstring.Substring(1)
          If tempstring.EndsWith("'") Then tempstring = tempstring.Substring(0, _
                                                                        tempstring.Length _
                                                                        - 1)
          col.DefaultValue = Convert.ChangeType(tempstring, col.DataType)
        ElseIf col.DataType = GetType(Guid) Then
          Dim tmpGuid As Guid = Guid.Empty
          ' A default that is not a valid Guid leaves the column without a default.
          If Guid.TryParse(rw_Filtered("COLUMN_DEFAULT").ToString, tmpGuid) Then _
            col.DefaultValue = tmpGuid
        Else
          ' A default that Convert.ChangeType cannot convert throws and aborts the whole load.
          col.DefaultValue = Convert.ChangeType(rw_Filtered("COLUMN_DEFAULT"), _
                                                col.DataType)
        End If

      Next
      dt = Nothing


      dt = New DataTable
      dt = cnn.GetSchema("Indexes")
      dt.TableName = "Schema: Indexes"
      ds.Tables.Add(dt)
      dt = Nothing

      'Return the final DataSet
      Return ds

    Catch ex As Exception
      Throw ex
    Finally
      If AccessDB IsNot Nothing Then AccessDB.Close()
      AccessDB = Nothing
      AccessEngine = Nothing
      If cnn IsNot Nothing Then
        If cnn.State <> ConnectionState.Closed Then cnn.Close()
        cnn.Dispose()
      End If
      cnn = Nothing
      If adapt IsNot Nothing Then adapt.Dispose()
      adapt = Nothing
    End Try

  End Function

  ''' <summary>
  ''' Loads one Access table, its lookup tables and the two schema tables. Any failure returns
  ''' Nothing instead of throwing. For the tables listed below, when the file defines no foreign
  ''' keys, lookup tables are generated from the FieldValues table.
  ''' </summary>
  Public Function CreateDataSetFromAccess(ByVal DBPath As String, ByVal Pwd As String,
                                          ByVal TableName As String,
                                          Optional ByVal SQLString As String = "") _
                                          As DataSet
    Dim AccessDB As DAO.Database = Nothing
    Dim AccessEngine As DAO.DBEngine = Nothing
    Dim cnn As OleDb.OleDbConnection = Nothing
    Dim adapt As OleDb.OleDbDataAdapter = Nothing
    Dim ds As DataSet = Nothing
    Dim ValidRunTypes As DataTable = Nothing
    Dim dt As DataTable = Nothing
    Dim ConstraintCounterByTable As Integer = 0

    Try
      If String.IsNullOrEmpty(DBPath) Then Return Nothing
      If IO.File.Exists(DBPath) = False Then Return Nothing
      If String.IsNullOrEmpty(TableName) Then Return Nothing

      cnn = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                                      DBPath & ";Mode=1")
      If String.IsNullOrEmpty(Pwd) = False Then
        cnn.ConnectionString &= ";Jet OLEDB:Database Password=" & Pwd
      End If
      Try
        cnn.Open()
      Catch ex As InvalidOperationException
        cnn.ConnectionString = cnn.ConnectionString.Replace("Microsoft.Jet.OLEDB.4.0;",
                                                            "Microsoft.ACE.OLEDB.12.0;")
        cnn.Open()
      End Try

      'Create the dataset
      ds = New DataSet
      ds.EnforceConstraints = True
      ds.SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

      'Create the adapter
      If String.IsNullOrEmpty(SQLString) Then
        adapt = New OleDb.OleDbDataAdapter("SELECT * FROM [" & TableName & "]", cnn)
      Else
        adapt = New OleDb.OleDbDataAdapter(SQLString, cnn)
      End If
      adapt.TableMappings.Add("Table", TableName)
      adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey

      dt = New DataTable
      adapt.FillSchema(dt, SchemaType.Mapped)

      ConstraintCounterByTable = 0
      For Each cst As Constraint In dt.Constraints
        If TypeOf cst Is UniqueConstraint Then
          If CType(cst, UniqueConstraint).IsPrimaryKey Then
            cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & "_PK" & _
                                  ConstraintCounterByTable.ToString("00")
          Else
            cst.ConstraintName = CType(cst, UniqueConstraint).Table.TableName & "_UNQ" & _
                                  ConstraintCounterByTable.ToString("00")
          End If
        Else
          cst.ConstraintName = CType(cst, ForeignKeyConstraint).RelatedTable.TableName &
                                 "_FK" & _
                                  ConstraintCounterByTable.ToString("00")
        End If
        ConstraintCounterByTable += 1
      Next

      adapt.Fill(dt)
      If dt.TableName <> TableName Then dt.TableName = TableName
      ds.Tables.Add(dt)

      adapt.Dispose()
      adapt = Nothing
      dt = Nothing

      'Create the Access Engine
      Try
        Dim AccessObjectClassId As New Guid("00000100-0000-0010-8000-00AA006D2EA4")
        AccessEngine =
          New DAO.DBEngine
      Catch ex As Exception
      End Try

      'Open the database
      If AccessEngine IsNot Nothing Then
        Try
          If String.IsNullOrEmpty(Pwd) = True Then
            AccessDB = AccessEngine.OpenDatabase(DBPath, _
                                                 True, True)
          Else
            AccessDB = AccessEngine.OpenDatabase(DBPath,
                                                 True, True, ";pwd=" & Pwd)
          End If
        Catch ex As Exception
        End Try
      End If

      'Get table information
      'NOTES:
      'Column names:
      '  TABLE_CATALOG 
      '  TABLE_SCHEMA 
      '  TABLE_NAME 
      '  TABLE_OID
      '  COLUMN_NAME 
      '  PK_TABLE_CATALOG 
      '  PK_TABLE_SCHEMA 
      '  PK_TABLE_NAME 
      '  PK_TABLE_GUID
      '  PK_TABLE_PROPID 
      '  PK_COLUMN_NAME 
      '  PK_COLUMN_GUID 
      '  PK_COLUMN_PROPID
      '  FK_TABLE_CATALOG 
      '  FK_TABLE_SCHEMA
      '  FK_TABLE_NAME
      '  FK_TABLE_GUID 
      '  FK_TABLE_PROPID
      '  FK_COLUMN_NAME
      '  FK_COLUMN_GUID
      '  FK_COLUMN_PROPID
      '  ORDINAL  0
      '  UPDATE_RULE CASCADE
      '  DELETE_RULE CASCADE
      '  FK_NAME  SiteAttributesControllers_FK
      '  PK_NAME  Name    FK_DEFERRABILITY INITIALLY IMMEDIATE
      ValidRunTypes = New DataTable
      ValidRunTypes = cnn.GetOleDbSchemaTable( _
        OleDb.OleDbSchemaGuid.Foreign_Keys, _
        New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, TableName})

      ' FVTyped_Value carries each generated key's Typed_Value. True makes that relation
      ' unenforced; False makes it enforced.
      If ValidRunTypes.Rows.Count <= 0 AndAlso _
         (TableName = "Runs" OrElse _
          TableName = "Manholes" OrElse _
          TableName = "Connections" OrElse _
          TableName = "MHRuns") Then
        ValidRunTypes.Columns.Add("FVTyped_Value", GetType(Boolean))

        '' The reason why the old database could not work with sql on field 
        ''   values properly is because the database didnt include foreign keys.
        ''   Therefore, there is no lookup table for things like Structure Only, etc.
        ''   data in these tables is empty.
        '' Test for empty tables
        Dim dtVal As New DataTable
        Try
          ' If FieldValues cannot be read, dtVal has no columns and no lookup tables are
          ' generated.
          Dim FieldValuesAdapt As New OleDb.OleDbDataAdapter( _
            "SELECT * FROM FieldValues", cnn)
          Using FieldValuesAdapt
            FieldValuesAdapt.Fill(dtVal)
          End Using
        Catch ex As Exception

        End Try
        '' Include into the Tables the valid values for each of the field values 
        ''   tables that are based on selection.
        If dtVal IsNot Nothing AndAlso dtVal.Columns.Count > 0 Then
          '' For the Selection tables, we must convert the | delimited field to
          ''   to the valid table.
          For Each dtValRow As DataRow In dtVal.Rows
            Dim IsSelection As Boolean = False
            Dim InspectionType As Integer = 0
            Dim FieldName As String = ""
            Dim FieldValue As String = ""
            Dim Typed_Value As Boolean = False

            'Determine if we are to convert the field value into a table that lists
            'the valid values in the runs table for the field name.
            If IsDBNull(dtValRow("InspectionType")) = False Then
              InspectionType = CInt(dtValRow("InspectionType"))
            End If
            If IsDBNull(dtValRow("FieldName")) = False Then _
              FieldName = CStr(dtValRow("FieldName"))
            If IsDBNull(dtValRow("FieldValue")) = False Then _
              FieldValue = CStr(dtValRow("FieldValue"))
            If IsDBNull(dtValRow("Typed_Value")) = False Then _
              Typed_Value = CBool(dtValRow("Typed_Value"))

            ' Bits of InspectionType select the table: Manholes 1, Runs 2, Connections 4, MHRuns
            ' 16. For example, 3 applies to Manholes and Runs but not to Connections.
            Select Case TableName
              Case "Runs"
                IsSelection = ((InspectionType And 2) = 2)
              Case "Manholes"
                IsSelection = ((InspectionType And 1) = 1)
              Case "Connections"
                IsSelection = ((InspectionType And 4) = 4)
              Case "MHRuns"
                IsSelection = ((InspectionType And 16) = 16)
              Case Else
            End Select

            If IsSelection = True Then
              If ds.Tables(TableName).Columns.Contains(FieldName) = True Then
                Dim dtFV As New DataTable
                dtFV.TableName = "Valid_" & FieldName
                dtFV.Columns.Add("Value", GetType(String))
                dtFV.Columns.Add("Description", GetType(String))

                'Assign values to the lookup table
                Dim StartAt As Integer = 1
                ' Entries are split on ";". When a "|" is present, they come in value/description
                ' pairs: "A;Alpha|;B;Beta|" gives A with Alpha and B with Beta. Without "|",
                ' "A;B;C" gives three values with empty descriptions. Empty entries, such as the
                ' one after a trailing ";", are skipped.
                If FieldValue.Contains("|") = True Then StartAt = 2
                For V As Integer = 0 To FieldValue.Split(";"c).Length - 1 Step StartAt
                  If String.IsNullOrEmpty(FieldValue.Split(";"c)(V)) = True Then Continue For
                  Dim newrw As DataRow = dtFV.NewRow
                  newrw("Value") = FieldValue.Split(";"c)(V)
                  newrw("Description") = ""
                  If StartAt > 1 Then _
                    newrw("Description") = FieldValue.Split(";"c)(V + 1). _
                                                     Replace("|", "")
                  dtFV.Rows.Add(newrw)
                  ' AcceptChanges marks the generated rows Unchanged, so a later SaveData does not
                  ' insert them into the database.
                  dtFV.AcceptChanges()
                Next

                '' Add the valid field table to the dataset
                ds.Tables.Add(dtFV)

                '' Add a relation pair to the list that will establish
                ''   the relationships.
                Dim newrelrw As DataRow = ValidRunTypes.NewRow
                ' A key row is added in the shape of the Foreign_Keys schema so the shared
                ' relation code below handles it. The relation name becomes, for example,
                ' "RunsValid_Material_FK", with cascading updates and no delete rule.
                newrelrw("PK_TABLE_NAME") = "Valid_" & FieldName
                newrelrw("PK_COLUMN_NAME") = "Value"
                newrelrw("DELETE_RULE") = ""
                newrelrw("UPDATE_RULE") = "CASCADE"
                newrelrw("FK_NAME") = TableName & "Valid_" & FieldName
                newrelrw("FK_COLUMN_NAME") = FieldName
                newrelrw("FVTyped_Value") = Typed_Value

                'Add the relation pair and accept the changes so the data is read
                'as a relation.
                ValidRunTypes.Rows.Add(newrelrw)
                ValidRunTypes.AcceptChanges()

                '' Since the column in access with this feature is a Text column, 
                ''   we must convert the blank values to DBNull for the relations
                ''   to work.  likewise, when the table is no longer blank (conversion
                ''   is completed), all vbNullString should be converted into 
                ''   dbnull. 
                If ds.Tables(TableName).Columns(FieldName).AllowDBNull Then
                  ' Blank text values become DBNull, which an enforced relation accepts. A ""
                  ' value would need a matching "" row in the lookup table. AcceptChanges keeps
                  ' this conversion from being saved back as an edit.
                  For Each dtFVRW As DataRow In ds.Tables(TableName).Rows
                    If IsDBNull(dtFVRW(FieldName)) = False AndAlso _
                      dtFVRW(FieldName).ToString.Length <= 0 Then
                      dtFVRW(FieldName) = DBNull.Value
                      dtFVRW.AcceptChanges()
                    End If
                  Next
                End If

              End If
            End If
          Next
        End If

      ElseIf TableName = "Details" Then
        'Determine if Detail() Position From and To are DataTypes.
        If ds.Tables(TableName).Columns.Contains("Position_From") = True Then
          ' Only when no key exists on Position_From is a lookup of the values 1 to 12 generated.
          ' The Value column uses the column's own type so the relation can be built.
          Dim dv As New DataView(ValidRunTypes, "FK_COLUMN_NAME = 'Position_From'", "", _
                                 DataViewRowState.CurrentRows)

          If dv.Count <= 0 Then
            'No records exist that have a Position_From foreign key
            If ValidRunTypes.Columns.Contains("FVTyped_Value") = False Then _
              ValidRunTypes.Columns.Add("FVTyped_Value", GetType(Boolean))

            Dim dt_PosFrom As New DataTable
            dt_PosFrom.TableName = "Valid_Position_From"
            dt_PosFrom.Columns.Add("Value", ds.Tables(TableName).Columns( _
                                                      "Position_From").DataType)
            dt_PosFrom.Columns.Add("Description", GetType(String))

            For frx As Integer = 1 To 12
              Dim newrw As DataRow = dt_PosFrom.NewRow
              newrw("Value") = frx
              newrw("Description") = ""
              dt_PosFrom.Rows.Add(newrw)
              dt_PosFrom.AcceptChanges()
            Next

            'Add the valid field table to the dataset
            ds.Tables.Add(dt_PosFrom)

            '' Add a relation pair to the list that will establish
            ''   the relationships.
            Dim newrelrw As DataRow = ValidRunTypes.NewRow
            newrelrw("PK_TABLE_NAME") = dt_PosFrom.TableName
            newrelrw("PK_COLUMN_NAME") = "Value"
            newrelrw("DELETE_RULE") = ""
            newrelrw("UPDATE_RULE") = "CASCADE"
            newrelrw("FK_NAME") = TableName & dt_PosFrom.TableName
            newrelrw("FK_COLUMN_NAME") = "Position_From"
            newrelrw("FVTyped_Value") = False

            'Add the relation pair and accept the changes so the data is read
            'as a relation.
            ValidRunTypes.Rows.Add(newrelrw)
            ValidRunTypes.AcceptChanges()

            If ds.Tables(TableName).Columns("Position_From").AllowDBNull Then
              For Each dtFVRW As DataRow In ds.Tables(TableName).Rows
                If IsDBNull(dtFVRW("Position_From")) = False AndAlso _
                  dtFVRW("Position_From").ToString.Length <= 0 Then
                  dtFVRW("Position_From") = DBNull.Value
                  dtFVRW.AcceptChanges()
                End If
              Next
            End If
          End If
        End If

        If ds.Tables(TableName).Columns.Contains("Position_To") = True Then
          Dim dv As New DataView(ValidRunTypes, "FK_COLUMN_NAME = 'Position_To'", "", _
                                 DataViewRowState.CurrentRows)

          If dv.Count <= 0 Then
            'No records exist that have a Position_To foreign key
            If ValidRunTypes.Columns.Contains("FVTyped_Value") = False Then _
              ValidRunTypes.Columns.Add("FVTyped_Value", GetType(Boolean))

            Dim dt_PosTo As New DataTable
            dt_PosTo.TableName = "Valid_Position_To"
            dt_PosTo.Columns.Add("Value", ds.Tables(TableName).Columns( _
                                                      "Position_To").DataType)
            dt_PosTo.Columns.Add("Description", GetType(String))

            For frx As Integer = 1 To 12
              Dim newrw As DataRow = dt_PosTo.NewRow
              newrw("Value") = frx
              newrw("Description") = ""
              dt_PosTo.Rows.Add(newrw)
              dt_PosTo.AcceptChanges()
            Next

            'Add the valid field table to the dataset
            ds.Tables.Add(dt_PosTo)

            '' Add a relation pair to the list that will establish
            ''   the relationships.
            Dim newrelrw As DataRow = ValidRunTypes.NewRow
            newrelrw("PK_TABLE_NAME") = dt_PosTo.TableName
            newrelrw("PK_COLUMN_NAME") = "Value"
            newrelrw("DELETE_RULE") = ""
            newrelrw("UPDATE_RULE") = "CASCADE"
            newrelrw("FK_NAME") = TableName & dt_PosTo.TableName
            newrelrw("FK_COLUMN_NAME") = "Position_To"
            newrelrw("FVTyped_Value") = False

            'Add the relation pair and accept the changes so the data is read
            'as a relation.
            ValidRunTypes.Rows.Add(newrelrw)
            ValidRunTypes.AcceptChanges()

            If ds.Tables(TableName).Columns("Position_To").AllowDBNull Then
              For Each dtFVRW As DataRow In ds.Tables(TableName).Rows
                If IsDBNull(dtFVRW("Position_To")) = False AndAlso _
                  dtFVRW("Position_To").ToString.Length <= 0 Then
                  dtFVRW("Position_To") = DBNull.Value
                  dtFVRW.AcceptChanges()
                End If
              Next
            End If
          End If
        End If

      End If

      '' Create all of the relations included in the Creation Script that 
      ''   are stored in the ValidRunTypes datatable.

      'Create a list of relations that need to have rules established.
      Dim RelationsWithRules As New List(Of DataRelationInfo)
      Dim LookupTables As New List(Of String)

      '' Add the table parent relations foundations
      For Each rw As DataRow In ValidRunTypes.Rows
        'Determine if this table name (the lookup table) is already included in the dataset
        'It is possible that we have duplicate lookup tables (Example: Employee_FK and Owner_FK)
        '  both link to the Employee table.  In these cases, we need to make copies
        '  of the Employee table.  One for the Employee_FK field and one for the
        '  Owner_FK field.  Sql dbms's do not allow table duplication in the db,
        '  so when the foreign keys are parsed from these dbms's, they will come
        '  with duplicate table names.  To handle this, we must tell the relation
        '  creation that the relation might link to a different table with a different
        '  constraint name.
        If IsDBNull(rw("PK_TABLE_NAME")) = False AndAlso _
           String.IsNullOrEmpty(rw("PK_TABLE_NAME").ToString) = False Then
          'Add the relation lookup table to the list so we can keep track of the number
          '  of times a lookup table is used.
          LookupTables.Add(rw("PK_TABLE_NAME").ToString & ":" & _
                           rw("PK_COLUMN_NAME").ToString)

          If ds.Tables(rw("PK_TABLE_NAME").ToString) Is Nothing Or _
             NumberofTimes(LookupTables, rw("PK_TABLE_NAME").ToString & ":" & _
                           rw("PK_COLUMN_NAME").ToString) > 1 Then
            'Add the table to the dataset
            Dim lookuptable As String = ""
            'Let's create the adapter and add the table to the dataset
            adapt = New OleDb.OleDbDataAdapter( _
                    "SELECT * FROM [" & rw("PK_TABLE_NAME").ToString & "]", cnn)
            If NumberofTimes(LookupTables, rw("PK_TABLE_NAME").ToString & ":" & _
                             rw("PK_COLUMN_NAME").ToString) > 1 Then
              'The lookup table, Add a number to the end of the table name so 
              '  it differentiates this table while importing to sql.
              adapt.TableMappings.Add("Table", rw("PK_TABLE_NAME").ToString & "_" & _
                                      NumberofTimes(LookupTables, _
                                                    rw("PK_TABLE_NAME").ToString & ":" & _
                                                    rw("PK_COLUMN_NAME").ToString) - 1)
              lookuptable = rw("PK_TABLE_NAME").ToString & "_" & _
                            CStr(NumberofTimes(LookupTables, _
                                               rw("PK_TABLE_NAME").ToString & ":" & _
                                               rw("PK_COLUMN_NAME").ToString) - 1)
            Else
              'The lookup table does not exist yet in the list.  We only need to 
              '  mark this table as existing in the list.
              adapt.TableMappings.Add("Table", rw("PK_TABLE_NAME").ToString)
              lookuptable = rw("PK_TABLE_NAME").ToString
            End If

            If ds.Tables(lookuptable) Is Nothing Then
              'We need to create the table and add it to the dataset.
              dt = New DataTable
              adapt.MissingSchemaAction = MissingSchemaAction.AddWithKey
              adapt.FillSchema(dt, SchemaType.Mapped)

              ConstraintCounterByTable = 0
              'Rename the Primary Key Constraint
              For Each cst As Constraint In dt.Constraints
                If TypeOf cst Is UniqueConstraint Then
                  If CType(cst, UniqueConstraint).IsPrimaryKey Then
                    cst.ConstraintName = _
                        CType(cst, UniqueConstraint).Table.TableName & _
                        "_PK" & _
                        ConstraintCounterByTable.ToString("00")
                  Else
                    cst.ConstraintName = _
                        CType(cst, UniqueConstraint).Table.TableName & "_UNQ" & _
                        ConstraintCounterByTable.ToString("00")
                  End If
                Else
                  cst.ConstraintName = _
                      CType(cst, ForeignKeyConstraint).RelatedTable.TableName & "_FK" & _
                      ConstraintCounterByTable.ToString("00")
                End If
                ConstraintCounterByTable += 1
              Next

              adapt.Fill(dt)
              If dt.TableName <> lookuptable Then
                dt.TableName = lookuptable
              End If
              ds.Tables.Add(dt)
            Else
              'The Table has already been added to the dataset before.
              'Grab a reference to the Table for this relation.
              dt = ds.Tables(lookuptable)
            End If
            adapt.Dispose()
            adapt = Nothing
          Else
            'The table has already been added to the dataset before.
            'Grab a reference to the Table for this relation.
            dt = ds.Tables(rw("PK_TABLE_NAME").ToString)
          End If

          'Now that the child tables are processed,
          '  Create the relation and add it to the tables.
          Dim rel As DataRelation = Nothing
          Dim DeleteRelation As Rule = Rule.None 'Cascade, SetNull, 
          Dim UpdateRelation As Rule = Rule.None 'Cascade, SetNull, SetDefault

          '''''''''''''''''''''
          'CREATE AND ADD THE RELATION
          'A relation requires a constraint.  If it doesnt exist, an error will occur.
          'create the relations for the table.
          ' Retrieve the rules to create the relationship and add to the table for
          '  relationships
          If IsDBNull(rw("DELETE_RULE")) = False Then
            '' If it is CASCADE, then a relation rule can be created.
            '  otherwise, when records are deleted, methods need to be defined elsewhere
            '  by the database developer to handle the records.
            '' Even if no rule is specified in the database, this variable
            '  will default to NO ACTION, which is a rule in itself.
            Select Case rw("DELETE_RULE").ToString.ToUpper.Trim
              Case "CASCADE"
                DeleteRelation = System.Data.Rule.Cascade
              Case "SET NULL"
                DeleteRelation = System.Data.Rule.SetNull
              Case "SET DEFAULT"
                DeleteRelation = System.Data.Rule.SetDefault
            End Select
          End If
          If IsDBNull(rw("UPDATE_RULE")) = False Then
            '' If it is CASCADE, then a relation rule can be created.
            '  otherwise, when records are updated, methods need to be defined elsewhere
            '  by the database developer to handle the records.
            '' Even if no rule is specified in the database, this variable
            '  will default to NO ACTION, which is a rule in itself.
            Select Case rw("UPDATE_RULE").ToString.ToUpper.Trim
              Case "CASCADE"
                UpdateRelation = System.Data.Rule.Cascade
              Case "SET NULL"
                UpdateRelation = System.Data.Rule.SetNull
              Case "SET DEFAULT"
                UpdateRelation = System.Data.Rule.SetDefault
            End Select
          End If
          Dim RelationName As String = rw("FK_NAME").ToString & "_FK"
          ' Generated key rows have no DAO relation and take the FVTyped_Value path. Rows read
          ' from the file carry a null FVTyped_Value, so a relation made from one of them is
          ' enforced.
          If AccessDB IsNot Nothing Then
            Dim AreRelationsVerified As Boolean = False
            For Each rl As DAO.Relation In AccessDB.Relations
              If rl.Name.ToUpper = rw("FK_NAME").ToString.ToUpper Then
                Dim Attributes As DAO.RelationAttributeEnum =
                  CType(rl.Attributes, DAO.RelationAttributeEnum)
                DeleteRelation = System.Data.Rule.None
                If (Attributes And DAO.RelationAttributeEnum.dbRelationDeleteCascade)  _
                  <> 0 Then DeleteRelation = System.Data.Rule.Cascade
                UpdateRelation = System.Data.Rule.None
                If (Attributes And DAO.RelationAttributeEnum.dbRelationUpdateCascade)  _
                  <> 0 Then UpdateRelation = System.Data.Rule.Cascade

                If (Attributes And DAO.RelationAttributeEnum.dbRelationDontEnforce) _
                  <> 0 Then
                  rel = New System.Data.DataRelation(RelationName,
                                            dt.Columns(rw("PK_COLUMN_NAME").ToString),
                                            ds.Tables(TableName).Columns(
                                            rw("FK_COLUMN_NAME").ToString),
                                          False)
                Else
                  rel = New System.Data.DataRelation(RelationName,
                                            dt.Columns(rw("PK_COLUMN_NAME").ToString),
                                            ds.Tables(TableName).Columns(
                                            rw("FK_COLUMN_NAME").ToString),
                                          True)
                End If
                AreRelationsVerified = True
                Exit For
              End If
            Next

            If AreRelationsVerified = False Then
              If ValidRunTypes.Columns.Contains("FVTyped_Value") = True Then
                Dim RelationIsDisabled As Boolean = False
                If IsDBNull(rw("FVTyped_Value")) = False Then
                  RelationIsDisabled = CBool(rw("FVTyped_Value"))
                End If
                rel = New System.Data.DataRelation(RelationName,
                                          dt.Columns(rw("PK_COLUMN_NAME").ToString),
                                          ds.Tables(TableName).Columns(
                                          rw("FK_COLUMN_NAME").ToString),
                                          Not RelationIsDisabled)
              End If
            End If
          Else
            If ValidRunTypes.Columns.Contains("FVTyped_Value") = True Then
              Dim RelationIsDisabled As Boolean = False
              If IsDBNull(rw("FVTyped_Value")) = False Then
                RelationIsDisabled = CBool(rw("FVTyped_Value"))
              End If
              rel = New System.Data.DataRelation(RelationName,
                                        dt.Columns(rw("PK_COLUMN_NAME").ToString),
                                        ds.Tables(TableName).Columns(
                                        rw("FK_COLUMN_NAME").ToString),
                                        Not RelationIsDisabled)
            Else
              rel = New System.Data.DataRelation(RelationName,
                                        dt.Columns(rw("PK_COLUMN_NAME").ToString),
                                        ds.Tables(TableName).Columns(
                                        rw("FK_COLUMN_NAME").ToString),
                                        True)
            End If
          End If

          '' Add the relation to the dataset and identify if it is verified to exist 
          '  in the list that includes the tables that are in the dataset.
          Dim tempRelExists As Boolean = False
          For Each relInfo As DataRelationInfo In RelationsWithRules
            If relInfo.Relation.ParentTable.TableName = rel.ParentTable.TableName And _
               relInfo.Relation.ChildTable.TableName = rel.ChildTable.TableName Then
              'The parent and child tables already exist.
              '  In this situation, there are more than one FK to the same table.
              '  We will add the parent child columns into one relation.
              Dim ParentColumns As New List(Of DataColumn)( _
                relInfo.Relation.ParentColumns.ToArray)
              Dim ChildColumns As New List(Of DataColumn)( _
                relInfo.Relation.ChildColumns.ToArray)

              For Each column As DataColumn In rel.ChildColumns
                If ChildColumns.Contains(column) = False Then _
                  ChildColumns.Add(column)
              Next
              For Each column As DataColumn In rel.ParentColumns
                If ParentColumns.Contains(column) = False Then _
                  ParentColumns.Add(column)
              Next

              Dim newrel As DataRelation = Nothing
              newrel = New DataRelation( _
                rel.RelationName, ParentColumns.ToArray, ChildColumns.ToArray)

              relInfo.Relation = newrel

              tempRelExists = True
              Exit For
            End If
          Next

          If tempRelExists = False Then RelationsWithRules.Add( _
            New DataRelationInfo(rel, UpdateRelation, DeleteRelation))

          rel = Nothing
        End If
      Next

      'Add all of the relations to the table
      If RelationsWithRules.Count > 0 Then
        For Each relInfo As DataRelationInfo In RelationsWithRules
          ds.Tables(TableName).ParentRelations.Add(relInfo.Relation)
          If relInfo.Relation.ChildKeyConstraint IsNot Nothing Then
            relInfo.Relation.ChildKeyConstraint.DeleteRule = relInfo.DeleteRule
            relInfo.Relation.ChildKeyConstraint.UpdateRule = relInfo.UpdateRule
          End If
        Next
      End If

      'Clear up the memory for the next table.
      RelationsWithRules.Clear()

      dt = New DataTable
      dt = cnn.GetSchema("Columns")
      dt.TableName = "Schema: Columns"
      ds.Tables.Add(dt)

      For Each rw As DataRow In dt.Rows
        Try
          ds.Tables(rw("TABLE_NAME").ToString).Columns( _
                    rw("COLUMN_NAME").ToString).AllowDBNull = CBool(rw("IS_NULLABLE"))
        Catch ex As Exception

        End Try
      Next

      For Each rw_Filtered As DataRow In dt.Select("COLUMN_HASDEFAULT = True")
        Dim tableNm As String = rw_Filtered("TABLE_NAME").ToString
        Dim ColumnNm As String = rw_Filtered("COLUMN_NAME").ToString
        If ds.Tables.Contains(tableNm) = False Then Continue For
        If ds.Tables(tableNm).Columns.Contains(ColumnNm) = False Then Continue For
        Dim col As DataColumn = ds.Tables(tableNm).Columns(ColumnNm)
        'Set the default value of the column for the dataset
        If col.DataType = GetType(Boolean) Then
          If IsNumeric(rw_Filtered("COLUMN_DEFAULT")) Then
            col.DefaultValue = _
              Convert.ChangeType(Integer.Parse(CStr(rw_Filtered("COLUMN_DEFAULT"))), _
                                 col.DataType)
          ElseIf IsDBNull(rw_Filtered("COLUMN_DEFAULT")) Then
            col.DefaultValue = False
          Else
            Select Case rw_Filtered("COLUMN_DEFAULT").ToString.ToUpper
              Case "YES", "ON", "TRUE"
                col.DefaultValue = True
              Case Else
                col.DefaultValue = False
            End Select
          End If
        ElseIf col.DataType = GetType(String) Then
          Dim tempstring As String = rw_Filtered("COLUMN_DEFAULT").ToString
          If tempstring.StartsWith("'") Then tempstring = _
                                                tempstring.Substring(1)
          If tempstring.EndsWith("'") Then tempstring = tempstring.Substring(0, _
                                                                        tempstring.Length - 1)
          col.DefaultValue = Convert.ChangeType(tempstring, col.DataType)
        Else
          col.DefaultValue = Convert.ChangeType(rw_Filtered("COLUMN_DEFAULT"), _
                                                col.DataType)
        End If

      Next


      dt = Nothing

      dt = New DataTable
      dt = cnn.GetSchema("Indexes")
      dt.TableName = "Schema: Indexes"
      ' Index rows are added for each generated lookup table: Value as a unique primary key and,
      ' except for the two position tables, Description as a plain index. Only generated rows have
      ' FVTyped_Value set, so key rows read from the file are skipped.
      If ValidRunTypes IsNot Nothing AndAlso _
         ValidRunTypes.Columns.Contains("FVTyped_Value") = True Then
        For Each rw As DataRow In ValidRunTypes.Rows
          If IsDBNull(rw("FVTyped_Value")) = False Then
            Dim newrw As DataRow = dt.NewRow
            newrw("TABLE_NAME") = rw("PK_TABLE_NAME")
            newrw("INDEX_NAME") = rw("PK_TABLE_NAME") & "Value"
            newrw("PRIMARY_KEY") = True
            newrw("UNIQUE") = True
            newrw("CLUSTERED") = False
            newrw("TYPE") = 1
            newrw("COLUMN_NAME") = "Value"
            dt.Rows.Add(newrw)

            Select Case rw("PK_TABLE_NAME").ToString.ToUpper
              Case "VALID_POSITION_FROM", "VALID_POSITION_TO"
              Case Else
                newrw = dt.NewRow
                newrw("TABLE_NAME") = rw("PK_TABLE_NAME")
                newrw("INDEX_NAME") = rw("PK_TABLE_NAME") & "Description"
                newrw("PRIMARY_KEY") = False
                newrw("UNIQUE") = False
                newrw("CLUSTERED") = False
                newrw("TYPE") = 1
                newrw("COLUMN_NAME") = "Description"
                dt.Rows.Add(newrw)
            End Select

            dt.AcceptChanges()
          End If
        Next
      End If
      ds.Tables.Add(dt)
      dt = Nothing

      'Return the final DataSet
      Return ds

    Catch ex As Exception

      ' Any failure, including a relation that cannot be built, returns Nothing. The connection
      ' and DAO database are closed in Finally.
      Return Nothing
    Finally
      If AccessDB IsNot Nothing Then AccessDB.Close()
      AccessEngine = Nothing
      If cnn IsNot Nothing Then
        If cnn.State <> ConnectionState.Closed Then cnn.Close()
        cnn.Dispose()
      End If
      cnn = Nothing
      If adapt IsNot Nothing Then adapt.Dispose()
      adapt = Nothing
    End Try

  End Function

End Module
End Namespace
