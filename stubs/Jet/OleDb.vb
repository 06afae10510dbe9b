' Stands in for System.Data.OleDb with the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): the classes keep
' their names in the global namespace OleDb and hand on to System.Data.SQLite (see JetSql.vb).
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.SQLite

Namespace OleDb

    Public Enum OleDbType
        Empty = 0
        SmallInt = 2
        [Integer] = 3
        [Single] = 4
        [Double] = 5
        Currency = 6
        [Date] = 7
        BSTR = 8
        IDispatch = 9
        [Error] = 10
        [Boolean] = 11
        [Variant] = 12
        IUnknown = 13
        [Decimal] = 14
        TinyInt = 16
        UnsignedTinyInt = 17
        UnsignedSmallInt = 18
        UnsignedInt = 19
        BigInt = 20
        UnsignedBigInt = 21
        Filetime = 64
        Guid = 72
        Binary = 128
        [Char] = 129
        WChar = 130
        Numeric = 131
        DBDate = 133
        DBTime = 134
        DBTimeStamp = 135
        PropVariant = 138
        VarNumeric = 139
        VarChar = 200
        LongVarChar = 201
        VarWChar = 202
        LongVarWChar = 203
        VarBinary = 204
        LongVarBinary = 205
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Primary_Keys As New Guid("c8b522c5-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Foreign_Keys As New Guid("c8b522c4-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Indexes As New Guid("c8b5221e-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public NotInheritable Class OleDbMetaDataCollectionNames
        Public Const Columns As String = "Columns"
        Public Const Indexes As String = "Indexes"
        Public Const Tables As String = "Tables"
    End Class

    Public NotInheritable Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder
        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub
        Public Property Provider As String
            Get
                Return If(ContainsKey("Provider"), CStr(Me("Provider")), "")
            End Get
            Set(value As String)
                Me("Provider") = value
            End Set
        End Property
        Public Property DataSource As String
            Get
                Return If(ContainsKey("Data Source"), CStr(Me("Data Source")), "")
            End Get
            Set(value As String)
                Me("Data Source") = value
            End Set
        End Property
    End Class

    ''' <summary>An error from the engine, with Jet's HRESULT in ErrorCode where one is known.</summary>
    <Serializable()>
    Public NotInheritable Class OleDbException
        Inherits Runtime.InteropServices.ExternalException

        ''' <summary>
        ''' This constructor is public, unlike System.Data.OleDb, where OleDbException has no public
        ''' constructor and carries an Errors collection, which this stub lacks.
        ''' </summary>
        Public Sub New(message As String, errorCode As Integer)
            MyBase.New(message, errorCode)
        End Sub

        Friend Sub New(inner As SQLiteException)
            MyBase.New(inner.Message, JetCode(inner.Message))
        End Sub

        ''' <summary>Jet's codes: column already exists (DB_E_ERRORSOCCURRED), table or object missing, key violation.</summary>
        Private Shared Function JetCode(message As String) As Integer
            Dim m As String = If(message, "").ToLowerInvariant()
            If m.Contains("duplicate column name") OrElse m.Contains("already exists") Then Return &H80040E21
            If m.Contains("no such table") OrElse m.Contains("no such column") Then Return &H80040E37
            If m.Contains("constraint") Then Return &H80004005
            Return &H80040E14
        End Function
    End Class

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection
        Implements ICloneable

        Private _cs As String = ""
        Private _db As SQLiteConnection
        Friend CurrentTransaction As OleDbTransaction

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            _cs = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _cs
            End Get
            Set(value As String)
                _cs = If(value, "")
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return JetSql.DataSourceOf(_cs)
            End Get
        End Property

        Public ReadOnly Property Provider As String
            Get
                Return New OleDbConnectionStringBuilder(_cs).Provider
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' The version string is fixed and is returned even while the connection is closed,
                ' unlike System.Data.OleDb, where ServerVersion asks the provider and throws
                ' InvalidOperationException on a closed connection.
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(_db Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Friend ReadOnly Property Db As SQLiteConnection
            Get
                If _db Is Nothing Then Throw New InvalidOperationException("The connection is closed.")
                Return _db
            End Get
        End Property

        Public Overrides Sub Open()
            If _db IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Try
                _db = JetSql.Open(_cs)
            Catch ex As SQLiteException
                Throw New OleDbException(ex)
            End Try
            OnStateChange(New StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open))
        End Sub

        Public Overrides Sub Close()
            If _db Is Nothing Then Return
            If CurrentTransaction IsNot Nothing Then CurrentTransaction.Dispose()
            _db.Dispose()
            _db = Nothing
            OnStateChange(New StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed))
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return BeginTransaction(IsolationLevel.ReadCommitted)
        End Function

        Public Shadows Function BeginTransaction(isolationLevel As IsolationLevel) As OleDbTransaction
            If CurrentTransaction IsNot Nothing Then Throw New InvalidOperationException("OleDbConnection does not support parallel transactions.")
            ' The isolation level is only stored for the IsolationLevel property and never reaches
            ' the SQLite transaction, unlike System.Data.OleDb, which passes the requested level
            ' to the provider when it starts the transaction.
            CurrentTransaction = New OleDbTransaction(Me, Db.BeginTransaction(), isolationLevel)
            Return CurrentTransaction
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return BeginTransaction(isolationLevel)
        End Function

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Return New OleDbConnection(_cs)
        End Function

        ''' <summary>Tables, Columns, Primary_Keys, Foreign_Keys and Indexes, restricted as OLE DB orders the restrictions.</summary>
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions() As Object) As DataTable
            Dim dt As DataTable
            If schema = OleDbSchemaGuid.Tables Then
                dt = JetSchema.Tables(Db)
                Filter(dt, restrictions, "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE")
            ElseIf schema = OleDbSchemaGuid.Columns Then
                dt = JetSchema.Columns(Db)
                Filter(dt, restrictions, "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME")
            ElseIf schema = OleDbSchemaGuid.Primary_Keys Then
                dt = JetSchema.PrimaryKeys(Db)
                Filter(dt, restrictions, "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME")
            ElseIf schema = OleDbSchemaGuid.Foreign_Keys Then
                dt = JetSchema.ForeignKeys(Db)
                Filter(dt, restrictions, "PK_TABLE_CATALOG", "PK_TABLE_SCHEMA", "PK_TABLE_NAME", "FK_TABLE_CATALOG", "FK_TABLE_SCHEMA", "FK_TABLE_NAME")
            ElseIf schema = OleDbSchemaGuid.Indexes Then
                dt = JetSchema.Indexes(Db)
                Filter(dt, restrictions, "TABLE_CATALOG", "TABLE_SCHEMA", "INDEX_NAME", "TYPE", "TABLE_NAME")
            Else
                Throw New ArgumentException("The schema " & schema.ToString() & " is not supported.")
            End If
            Return dt
        End Function

        Private Shared Sub Filter(dt As DataTable, restrictions() As Object, ParamArray columns() As String)
            If restrictions Is Nothing Then Return
            For k As Integer = 0 To Math.Min(restrictions.Length, columns.Length) - 1
                Dim r As Object = restrictions(k)
                If r Is Nothing OrElse TypeOf r Is DBNull Then Continue For
                For Each row As DataRow In dt.Select()
                    If Not String.Equals(row(columns(k)).ToString(), r.ToString(), StringComparison.OrdinalIgnoreCase) Then row.Delete()
                Next
            Next
            dt.AcceptChanges()
        End Sub

        Public Overrides Function GetSchema() As DataTable
            Return GetSchema("MetaDataCollections")
        End Function

        Public Overrides Function GetSchema(collectionName As String) As DataTable
            Return GetSchema(collectionName, Nothing)
        End Function

        Public Overrides Function GetSchema(collectionName As String, restrictionValues() As String) As DataTable
            Dim r() As Object = If(restrictionValues Is Nothing, Nothing, restrictionValues.Cast(Of Object).ToArray())
            Select Case collectionName.ToUpperInvariant()
                Case "TABLES" : Return GetOleDbSchemaTable(OleDbSchemaGuid.Tables, r)
                Case "COLUMNS" : Return GetOleDbSchemaTable(OleDbSchemaGuid.Columns, r)
                Case "INDEXES" : Return GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, r)
                ' Any collection name other than the three above returns this MetaDataCollections
                ' table, and so do misspelled names. System.Data.OleDb instead throws
                ' ArgumentException for a collection it does not define.
                Case Else
                    Dim dt As New DataTable("MetaDataCollections")
                    dt.Columns.Add("CollectionName")
                    For Each n As String In New String() {"Tables", "Columns", "Indexes"}
                        dt.Rows.Add(n)
                    Next
                    Return dt
            End Select
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits DbTransaction

        Private _conn As OleDbConnection
        Private _tx As SQLiteTransaction
        Private ReadOnly _level As IsolationLevel

        Friend Sub New(conn As OleDbConnection, tx As SQLiteTransaction, level As IsolationLevel)
            _conn = conn : _tx = tx : _level = level
        End Sub

        ''' <summary>Nothing once the transaction has been committed or rolled back.</summary>
        Public Shadows ReadOnly Property Connection As OleDbConnection
            Get
                Return _conn
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _conn
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return _level
            End Get
        End Property

        Friend ReadOnly Property Inner As SQLiteTransaction
            Get
                Return _tx
            End Get
        End Property

        Public Overrides Sub Commit()
            Finish().Commit()
        End Sub

        Public Overrides Sub Rollback()
            Finish().Rollback()
        End Sub

        Private Function Finish() As SQLiteTransaction
            If _tx Is Nothing Then Throw New InvalidOperationException("This OleDbTransaction has completed; it is no longer usable.")
            Dim t As SQLiteTransaction = _tx
            _tx = Nothing
            If _conn IsNot Nothing Then _conn.CurrentTransaction = Nothing
            _conn = Nothing
            Return t
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _tx IsNot Nothing Then
                Try
                    Rollback()
                Catch ex As Exception
                End Try
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter
        Implements ICloneable

        Private _type As OleDbType = OleDbType.VarWChar
        Private _dbType As DbType = DbType.String
        Private _typeSet As Boolean

        Public Sub New()
        End Sub
        Public Sub New(name As String, value As Object)
            ParameterName = name : Me.Value = value
        End Sub
        Public Sub New(name As String, dataType As OleDbType)
            ParameterName = name : OleDbType = dataType
        End Sub
        Public Sub New(name As String, dataType As OleDbType, size As Integer)
            Me.New(name, dataType) : Me.Size = size
        End Sub
        Public Sub New(name As String, dataType As OleDbType, size As Integer, sourceColumn As String)
            Me.New(name, dataType, size) : Me.SourceColumn = sourceColumn
        End Sub

        Public Property OleDbType As OleDbType
            Get
                Return _type
            End Get
            Set(value As OleDbType)
                ' Setting OleDbType here leaves DbType unchanged, and setting DbType leaves
                ' OleDbType unchanged. In System.Data.OleDb the two are kept in step, and when
                ' neither is set they are inferred from Value; here they keep the defaults
                ' VarWChar and String.
                _type = value : _typeSet = True
            End Set
        End Property

        Public Overrides Property DbType As DbType
            Get
                Return _dbType
            End Get
            Set(value As DbType)
                _dbType = value : _typeSet = True
            End Set
        End Property

        Friend ReadOnly Property TypeSet As Boolean
            Get
                Return _typeSet
            End Get
        End Property

        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object
        Public Shadows Property Precision As Byte
        Public Shadows Property Scale As Byte

        Public Overrides Sub ResetDbType()
            ' This only clears the flag; OleDbType and DbType keep their last values. In
            ' System.Data.OleDb the reset makes the type be inferred again from Value.
            _typeSet = False
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        Public Overrides Function ToString() As String
            Return ParameterName
        End Function
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _items As New List(Of OleDbParameter)

        Public Overloads Function Add(value As OleDbParameter) As OleDbParameter
            ' Nothing is checked before the parameter is stored, unlike System.Data.OleDb. There,
            ' Add throws ArgumentNullException for Nothing and ArgumentException for a parameter
            ' already held by another collection.
            _items.Add(value)
            Return value
        End Function
        Public Overloads Overrides Function Add(value As Object) As Integer
            _items.Add(DirectCast(value, OleDbParameter))
            Return _items.Count - 1
        End Function
        Public Overloads Function Add(name As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function
        Public Overloads Function Add(name As String, dataType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(name, dataType))
        End Function
        Public Overloads Function Add(name As String, dataType As OleDbType, size As Integer) As OleDbParameter
            Return Add(New OleDbParameter(name, dataType, size))
        End Function
        Public Overloads Function Add(name As String, dataType As OleDbType, size As Integer, sourceColumn As String) As OleDbParameter
            Return Add(New OleDbParameter(name, dataType, size, sourceColumn))
        End Function
        Public Function AddWithValue(name As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function
        Public Overrides Sub AddRange(values As Array)
            For Each v As Object In values : Add(v) : Next
        End Sub
        Public Overrides Sub Clear()
            _items.Clear()
        End Sub
        Public Overrides Function Contains(value As Object) As Boolean
            Return _items.Contains(TryCast(value, OleDbParameter))
        End Function
        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function
        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_items, ICollection).CopyTo(array, index)
        End Sub
        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Public Overrides Function GetEnumerator() As IEnumerator
            Return _items.GetEnumerator()
        End Function
        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _items(index)
        End Function
        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            ' A name that matches no parameter gives IndexOf -1, so List throws
            ' ArgumentOutOfRangeException. System.Data.OleDb throws IndexOutOfRangeException for
            ' an unknown parameter name. The same applies to RemoveAt, SetParameter and Item by
            ' name.
            Return _items(IndexOf(parameterName))
        End Function
        Public Overrides Function IndexOf(value As Object) As Integer
            Return _items.IndexOf(TryCast(value, OleDbParameter))
        End Function
        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _items.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Overrides Sub Insert(index As Integer, value As Object)
            _items.Insert(index, DirectCast(value, OleDbParameter))
        End Sub
        Public Overrides ReadOnly Property IsFixedSize As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property IsSynchronized As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides Sub Remove(value As Object)
            _items.Remove(DirectCast(value, OleDbParameter))
        End Sub
        Public Overrides Sub RemoveAt(index As Integer)
            _items.RemoveAt(index)
        End Sub
        Public Overrides Sub RemoveAt(parameterName As String)
            _items.RemoveAt(IndexOf(parameterName))
        End Sub
        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _items(index) = DirectCast(value, OleDbParameter)
        End Sub
        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _items(IndexOf(parameterName)) = DirectCast(value, OleDbParameter)
        End Sub
        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _items
            End Get
        End Property
        Default Public Shadows Property Item(index As Integer) As OleDbParameter
            Get
                Return _items(index)
            End Get
            Set(value As OleDbParameter)
                _items(index) = value
            End Set
        End Property
        Default Public Shadows Property Item(parameterName As String) As OleDbParameter
            Get
                Return _items(IndexOf(parameterName))
            End Get
            Set(value As OleDbParameter)
                _items(IndexOf(parameterName)) = value
            End Set
        End Property
    End Class

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand
        Implements ICloneable

        Private _conn As OleDbConnection
        Private _tx As OleDbTransaction
        Private _text As String = ""
        Private ReadOnly _params As New OleDbParameterCollection()

        Public Sub New()
        End Sub
        Public Sub New(cmdText As String)
            _text = cmdText
        End Sub
        Public Sub New(cmdText As String, connection As OleDbConnection)
            _text = cmdText : _conn = connection
        End Sub
        Public Sub New(cmdText As String, connection As OleDbConnection, transaction As OleDbTransaction)
            _text = cmdText : _conn = connection : _tx = transaction
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
            End Set
        End Property
        ''' <summary>
        ''' CommandTimeout is stored but never used when the command runs, unlike System.Data.OleDb,
        ''' which hands the timeout to the provider.
        ''' </summary>
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean = True
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _conn
            End Get
            Set(value As OleDbConnection)
                _conn = value
            End Set
        End Property
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _conn
            End Get
            Set(value As DbConnection)
                _conn = DirectCast(value, OleDbConnection)
            End Set
        End Property
        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return _tx
            End Get
            Set(value As OleDbTransaction)
                _tx = value
            End Set
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _tx
            End Get
            Set(value As DbTransaction)
                _tx = DirectCast(value, OleDbTransaction)
            End Set
        End Property
        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _params
            End Get
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _params
            End Get
        End Property

        ''' <summary>
        ''' Cancel and Prepare do nothing in this stub.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Public Shadows Function CreateParameter() As OleDbParameter
            Return New OleDbParameter()
        End Function
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return CreateParameter()
        End Function
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim c As New OleDbCommand(_text, _conn, _tx) With {.CommandType = CommandType, .CommandTimeout = CommandTimeout}
            For Each p As OleDbParameter In _params
                c.Parameters.Add(DirectCast(p.Clone(), OleDbParameter))
            Next
            Return c
        End Function

        Private Function Run(wantReader As Boolean, behavior As CommandBehavior, ByRef reader As SQLiteDataReader) As Integer
            If _conn Is Nothing OrElse _conn.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The command requires an open and available Connection.")
            End If
            If _conn.CurrentTransaction IsNot Nothing AndAlso _tx IsNot _conn.CurrentTransaction Then
                Throw New InvalidOperationException("The command requires a transaction when the connection assigned to it is in a pending local transaction.")
            End If
            Dim sql As String = _text
            If CommandType = CommandType.TableDirect Then sql = "SELECT * FROM [" & _text & "]"
            Dim values As New List(Of Object)
            ' Only Input and InputOutput values are sent, matched by position with no regard to
            ' names. No Output, InputOutput or ReturnValue parameter receives a value afterwards,
            ' unlike System.Data.OleDb, which writes provider results back into those parameters.
            For Each p As OleDbParameter In _params
                If p.Direction = ParameterDirection.Input OrElse p.Direction = ParameterDirection.InputOutput Then values.Add(p.Value)
            Next
            Return JetSql.Run(_conn.Db, If(_tx Is Nothing, Nothing, _tx.Inner), sql, values, wantReader, behavior, reader)
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run(False, CommandBehavior.Default, Nothing)
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using r As OleDbDataReader = ExecuteReader()
                If r.Read() AndAlso r.FieldCount > 0 Then Return r.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim r As SQLiteDataReader = Nothing
            Run(True, behavior And Not CommandBehavior.CloseConnection, r)
            Return New OleDbDataReader(r, If((behavior And CommandBehavior.CloseConnection) <> 0, _conn, Nothing))
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

    ''' <summary>Reads the rows of a command; columns that SQLite adds to find rows (hidden) are left out.</summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _r As SQLiteDataReader
        Private ReadOnly _closeConn As OleDbConnection

        Friend Sub New(r As SQLiteDataReader, closeConn As OleDbConnection)
            _r = r : _closeConn = closeConn
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _r.VisibleFieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _r.IsClosed
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _r.RecordsAffected
            End Get
        End Property
        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(i))
        End Function
        Public Overrides Function GetByte(i As Integer) As Byte
            Return Convert.ToByte(GetValue(i))
        End Function
        Public Overrides Function GetBytes(i As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return _r.GetBytes(i, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(i As Integer) As Char
            Return Convert.ToChar(GetValue(i))
        End Function
        Public Overrides Function GetChars(i As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return _r.GetChars(i, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDataTypeName(i As Integer) As String
            Return _r.GetDataTypeName(i)
        End Function
        Public Overrides Function GetDateTime(i As Integer) As DateTime
            Return Convert.ToDateTime(GetValue(i))
        End Function
        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(i))
        End Function
        Public Overrides Function GetDouble(i As Integer) As Double
            Return Convert.ToDouble(GetValue(i))
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
        Public Overrides Function GetFieldType(i As Integer) As Type
            Return _r.GetFieldType(i)
        End Function
        Public Overrides Function GetFloat(i As Integer) As Single
            Return Convert.ToSingle(GetValue(i))
        End Function
        Public Overrides Function GetGuid(i As Integer) As Guid
            Return _r.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(i As Integer) As Short
            Return Convert.ToInt16(GetValue(i))
        End Function
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return Convert.ToInt32(GetValue(i))
        End Function
        Public Overrides Function GetInt64(i As Integer) As Long
            Return Convert.ToInt64(GetValue(i))
        End Function
        Public Overrides Function GetName(i As Integer) As String
            Return _r.GetName(i)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            For i As Integer = 0 To FieldCount - 1
                If String.Equals(_r.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function
        Public Overrides Function GetString(i As Integer) As String
            Return Convert.ToString(GetValue(i))
        End Function
        Public Overrides Function GetValue(i As Integer) As Object
            If i >= FieldCount Then Throw New IndexOutOfRangeException()
            Return JetSchema.ReadValue(_r, i)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function
        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return _r.IsDBNull(i)
        End Function
        Public Overrides Function NextResult() As Boolean
            Return _r.NextResult()
        End Function
        Public Overrides Function Read() As Boolean
            Return _r.Read()
        End Function
        Public Overrides Sub Close()
            _r.Close()
            If _closeConn IsNot Nothing Then _closeConn.Close()
        End Sub
        Public Overrides Function GetSchemaTable() As DataTable
            Dim dt As DataTable = _r.GetSchemaTable()
            For Each row As DataRow In dt.Select()
                If dt.Columns.Contains("IsHidden") AndAlso TypeOf row("IsHidden") Is Boolean AndAlso CBool(row("IsHidden")) Then row.Delete()
            Next
            ' Jet names no catalog or schema; SQLite's "main" would end up in built commands.
            For Each row As DataRow In dt.Rows
                If dt.Columns.Contains("BaseCatalogName") Then row("BaseCatalogName") = DBNull.Value
                If dt.Columns.Contains("BaseSchemaName") Then row("BaseSchemaName") = DBNull.Value
            Next
            dt.AcceptChanges()
            Return dt
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public NotInheritable Class OleDbRowUpdatedEventArgs
        Inherits RowUpdatedEventArgs
        Public Sub New(dataRow As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As DataTableMapping)
            MyBase.New(dataRow, command, statementType, tableMapping)
        End Sub
        Public Shadows ReadOnly Property Command As OleDbCommand
            Get
                Return DirectCast(MyBase.Command, OleDbCommand)
            End Get
        End Property
    End Class

    Public NotInheritable Class OleDbRowUpdatingEventArgs
        Inherits RowUpdatingEventArgs
        Public Sub New(dataRow As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As DataTableMapping)
            MyBase.New(dataRow, command, statementType, tableMapping)
        End Sub
        Public Shadows Property Command As OleDbCommand
            Get
                Return DirectCast(MyBase.Command, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.Command = value
            End Set
        End Property
    End Class

    Public Delegate Sub OleDbRowUpdatedEventHandler(sender As Object, e As OleDbRowUpdatedEventArgs)
    Public Delegate Sub OleDbRowUpdatingEventHandler(sender As Object, e As OleDbRowUpdatingEventArgs)

    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter
        Implements IDbDataAdapter, ICloneable

        Public Event RowUpdated As OleDbRowUpdatedEventHandler
        Public Event RowUpdating As OleDbRowUpdatingEventHandler

        Public Sub New()
        End Sub
        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub
        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub
        Public Sub New(selectCommandText As String, selectConnectionString As String)
            SelectCommand = New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
        Public Shadows Property InsertCommand As OleDbCommand
        Public Shadows Property UpdateCommand As OleDbCommand
        Public Shadows Property DeleteCommand As OleDbCommand

        Private Property IDbDataAdapter_SelectCommand As IDbCommand Implements IDbDataAdapter.SelectCommand
            Get
                Return SelectCommand
            End Get
            Set(value As IDbCommand)
                SelectCommand = DirectCast(value, OleDbCommand)
            End Set
        End Property
        Private Property IDbDataAdapter_InsertCommand As IDbCommand Implements IDbDataAdapter.InsertCommand
            Get
                Return InsertCommand
            End Get
            Set(value As IDbCommand)
                InsertCommand = DirectCast(value, OleDbCommand)
            End Set
        End Property
        Private Property IDbDataAdapter_UpdateCommand As IDbCommand Implements IDbDataAdapter.UpdateCommand
            Get
                Return UpdateCommand
            End Get
            Set(value As IDbCommand)
                UpdateCommand = DirectCast(value, OleDbCommand)
            End Set
        End Property
        Private Property IDbDataAdapter_DeleteCommand As IDbCommand Implements IDbDataAdapter.DeleteCommand
            Get
                Return DeleteCommand
            End Get
            Set(value As IDbCommand)
                DeleteCommand = DirectCast(value, OleDbCommand)
            End Set
        End Property

        Protected Overrides Function CreateRowUpdatedEvent(dataRow As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As DataTableMapping) As RowUpdatedEventArgs
            Return New OleDbRowUpdatedEventArgs(dataRow, command, statementType, tableMapping)
        End Function
        Protected Overrides Function CreateRowUpdatingEvent(dataRow As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As DataTableMapping) As RowUpdatingEventArgs
            Return New OleDbRowUpdatingEventArgs(dataRow, command, statementType, tableMapping)
        End Function
        Protected Overrides Sub OnRowUpdated(value As RowUpdatedEventArgs)
            RaiseEvent RowUpdated(Me, DirectCast(value, OleDbRowUpdatedEventArgs))
            MyBase.OnRowUpdated(value)
        End Sub
        Protected Overrides Sub OnRowUpdating(value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, DirectCast(value, OleDbRowUpdatingEventArgs))
            MyBase.OnRowUpdating(value)
        End Sub

        Private Function Clone() As Object Implements ICloneable.Clone
            ' Only SelectCommand is carried over, and it is shared rather than cloned. Insert,
            ' update and delete commands, table mappings and other settings are dropped, unlike
            ' DbDataAdapter cloning in System.Data.OleDb, which copies them.
            Return New OleDbDataAdapter(SelectCommand)
        End Function
    End Class

    ''' <summary>Builds INSERT, UPDATE and DELETE for a one-table SELECT, finding rows by the table's key.</summary>
    Public NotInheritable Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New()
            QuotePrefix = "[" : QuoteSuffix = "]"
            ' The default here is OverwriteChanges, so generated UPDATE and DELETE statements find
            ' rows by key alone. DbCommandBuilder in System.Data.OleDb defaults to
            ' CompareAllSearchableValues, which adds every searchable original value to the WHERE
            ' clause.
            ConflictOption = Data.ConflictOption.OverwriteChanges
        End Sub

        Public Sub New(adapter As OleDbDataAdapter)
            Me.New()
            DataAdapter = adapter
        End Sub

        Public Shadows Property DataAdapter As OleDbDataAdapter
            Get
                Return DirectCast(MyBase.DataAdapter, OleDbDataAdapter)
            End Get
            Set(value As OleDbDataAdapter)
                MyBase.DataAdapter = value
            End Set
        End Property

        Public Shadows Function GetUpdateCommand() As OleDbCommand
            Return DirectCast(MyBase.GetUpdateCommand(), OleDbCommand)
        End Function
        Public Shadows Function GetUpdateCommand(useColumnsForParameterNames As Boolean) As OleDbCommand
            Return DirectCast(MyBase.GetUpdateCommand(useColumnsForParameterNames), OleDbCommand)
        End Function
        Public Shadows Function GetInsertCommand() As OleDbCommand
            Return DirectCast(MyBase.GetInsertCommand(), OleDbCommand)
        End Function
        Public Shadows Function GetDeleteCommand() As OleDbCommand
            Return DirectCast(MyBase.GetDeleteCommand(), OleDbCommand)
        End Function

        ''' <summary>
        ''' The body is empty, so generated parameters keep the default VarWChar and String types.
        ''' System.Data.OleDb's OleDbCommandBuilder sets each parameter's OleDbType from the
        ''' provider type in the schema row.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(parameter As DbParameter, row As DataRow, statementType As StatementType, whereClause As Boolean)
        End Sub
        Protected Overrides Function GetParameterName(parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal.ToString()
        End Function
        Protected Overrides Function GetParameterName(parameterName As String) As String
            Return parameterName
        End Function
        Protected Overrides Function GetParameterPlaceholder(parameterOrdinal As Integer) As String
            Return "?"
        End Function
        Protected Overrides Sub SetRowUpdatingHandler(adapter As DbDataAdapter)
            Dim a As OleDbDataAdapter = DirectCast(adapter, OleDbDataAdapter)
            If a Is MyBase.DataAdapter Then
                RemoveHandler a.RowUpdating, AddressOf OnUpdating
            Else
                AddHandler a.RowUpdating, AddressOf OnUpdating
            End If
        End Sub
        Private Sub OnUpdating(sender As Object, e As OleDbRowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub
    End Class

End Namespace
