' Stands in for ADODB (Microsoft ActiveX Data Objects) over the Jet provider: Connection, Recordset,
' Field(s), Command and Parameter, working on the data file through System.Data.SQLite (JetSql.vb). A
' recordset reads its rows when opened; Update, Delete and UpdateBatch write them back to the one table
' the rows come from, found by its key (or SQLite's row id).
Imports System.Data.SQLite
Imports System.Runtime.InteropServices

Namespace ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
        adStateConnecting = 2
        adStateExecuting = 4
        adStateFetching = 8
    End Enum

    Public Enum EditModeEnum
        adEditNone = 0
        adEditInProgress = 1
        adEditAdd = 2
        adEditDelete = 4
    End Enum

    Public Enum CommandTypeEnum
        adCmdUnspecified = -1
        adCmdText = 1
        adCmdTable = 2
        adCmdStoredProc = 4
        adCmdUnknown = 8
        adCmdFile = 256
        adCmdTableDirect = 512
    End Enum

    Public Enum ExecuteOptionEnum
        adOptionUnspecified = -1
        adAsyncExecute = 16
        adAsyncFetch = 32
        adExecuteNoRecords = 128
    End Enum

    Public Enum ParameterDirectionEnum
        adParamUnknown = 0
        adParamInput = 1
        adParamOutput = 2
        adParamInputOutput = 3
        adParamReturnValue = 4
    End Enum

    Public Enum AffectEnum
        adAffectCurrent = 1
        adAffectGroup = 2
        adAffectAll = 3
        adAffectAllChapters = 4
    End Enum

    <Flags()> Public Enum FieldAttributeEnum
        adFldUnspecified = -1
        adFldMayDefer = 2
        adFldUpdatable = 4
        adFldUnknownUpdatable = 8
        adFldFixed = &H10
        adFldIsNullable = &H20
        adFldMayBeNull = &H40
        adFldLong = &H80
        adFldRowID = &H100
        adFldKeyColumn = &H8000
    End Enum

    Public Enum DataTypeEnum
        adEmpty = 0
        adTinyInt = 16
        adSmallInt = 2
        adInteger = 3
        adBigInt = 20
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adUnsignedBigInt = 21
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDecimal = 14
        adNumeric = 131
        adBoolean = 11
        adError = 10
        adUserDefined = 132
        adVariant = 12
        adIDispatch = 9
        adIUnknown = 13
        adGUID = 72
        adDate = 7
        adDBDate = 133
        adDBTime = 134
        adDBTimeStamp = 135
        adBSTR = 8
        adChar = 129
        adVarChar = 200
        adLongVarChar = 201
        adWChar = 130
        adVarWChar = 202
        adLongVarWChar = 203
        adBinary = 128
        adVarBinary = 204
        adLongVarBinary = 205
        adChapter = 136
        adFileTime = 64
        adPropVariant = 138
        adVarNumeric = 139
        adArray = &H2000
    End Enum

    <ComImport()> <Guid("00000534-0000-0010-8000-00AA006D2EA4")> Public Interface _ADO
        ReadOnly Property Properties() As Properties
    End Interface

    <ComImport()> <Guid("00000512-0000-0010-8000-00AA006D2EA4")> Public Interface _Collection
        Inherits IEnumerable
        ReadOnly Property Count() As Integer
        Sub Refresh()
    End Interface

    <ComImport()> <Guid("00000513-0000-0010-8000-00AA006D2EA4")> Public Interface _DynaCollection
        Inherits _Collection
        Sub Append(Item As Object)
        Sub Delete(Index As Object)
    End Interface

    <ComImport()> <Guid("00000535-0000-0010-8000-00AA006D2EA4")> <CoClass(GetType(RecordsetClass))> Public Interface Recordset
        Inherits _Recordset
    End Interface

    <ComImport()> <Guid("00000514-0000-0010-8000-00AA006D2EA4")> <CoClass(GetType(ConnectionClass))> Public Interface Connection
        Inherits _Connection
    End Interface

    <ComImport()> <Guid("00000507-0000-0010-8000-00AA006D2EA4")> <CoClass(GetType(CommandClass))> Public Interface Command
        Inherits _Command
    End Interface

    <ComImport()> <Guid("0000050C-0000-0010-8000-00AA006D2EA4")> Public Interface Parameter
        Inherits _ADO
        Property Name() As String
        Property Value() As Object
        Property Type() As DataTypeEnum
        Property Direction() As ParameterDirectionEnum
        Property Size() As Integer
    End Interface

    ''' <summary>Named values (Jet OLEDB:Database Password, Data Source, BASETABLENAME, …); a name not yet set reads as Nothing.</summary>
    Public Class PropertiesClass
        Implements Properties

        Private ReadOnly _items As New List(Of PropertyClass)

        ''' <summary>
        ''' Looking up a name that is not in the list adds it with a null value and does not fail,
        ''' whereas ADO raises its "Item cannot be found in the collection" error. An ordinal out of
        ''' range raises the .NET list's ArgumentOutOfRangeException here, not a COM error.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As [Property] Implements Properties.Item
            Get
                If TypeOf Index Is String Then
                    Dim p As PropertyClass = _items.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If p Is Nothing Then
                        p = New PropertyClass(CStr(Index), Nothing)
                        _items.Add(p)
                    End If
                    Return p
                End If
                Return _items(CInt(Index))
            End Get
        End Property

        Friend Sub SetValue(name As String, value As Object)
            Item(name).Value = value
        End Sub

        Friend Function GetValue(name As String) As Object
            Dim p As PropertyClass = _items.Find(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            Return If(p Is Nothing, Nothing, p.Value)
        End Function

        Public ReadOnly Property Count As Integer Implements _Collection.Count
            Get
                Return _items.Count
            End Get
        End Property

        Public Sub Refresh() Implements _Collection.Refresh
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class PropertyClass
        Implements [Property]
        Public ReadOnly Name As String
        Friend Sub New(name As String, value As Object)
            Me.Name = name : Me.Value = value
        End Sub
        Public Property Value As Object Implements [Property].Value
    End Class

    Public Class ConnectionClass
        Implements Connection

        Private _cs As String = ""
        Private _provider As String = "Microsoft.Jet.OLEDB.4.0"
        Private ReadOnly _props As New PropertiesClass()
        Private _db As SQLiteConnection
        Private _tx As SQLiteTransaction

        Public Property ConnectionString As String Implements Connection15.ConnectionString, _Connection.ConnectionString
            Get
                Return _cs
            End Get
            Set(value As String)
                _cs = If(value, "")
            End Set
        End Property

        Public Property Provider As String Implements _Connection.Provider
            Get
                Return _provider
            End Get
            Set(value As String)
                _provider = value
            End Set
        End Property

        ''' <summary>
        ''' Mode is only stored, and the file opens the same way whatever it holds, whereas in ADO a
        ''' mode such as adModeRead limits what the connection may do.
        ''' </summary>
        Public Property Mode As ConnectModeEnum Implements _Connection.Mode

        Public ReadOnly Property Properties As Properties Implements _Connection.Properties, _ADO.Properties
            Get
                Return _props
            End Get
        End Property

        Public ReadOnly Property State As Integer Implements _Connection.State
            Get
                Return If(_db Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Friend ReadOnly Property Db As SQLiteConnection
            Get
                If _db Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.", &H800A0E78)
                Return _db
            End Get
        End Property

        Friend ReadOnly Property Transaction As SQLiteTransaction
            Get
                Return _tx
            End Get
        End Property

        ''' <summary>
        ''' UserID and Password are not used here, whereas ADO passes them to the provider when it
        ''' opens the connection.
        ''' </summary>
        Public Sub Open(Optional ConnectionString As String = "", Optional UserID As String = "", Optional Password As String = "", Optional Options As Integer = -1) Implements _Connection.Open
            If _db IsNot Nothing Then Throw New COMException("Operation is not allowed when the object is open.", &H800A0E79)
            If Not String.IsNullOrEmpty(ConnectionString) Then _cs = ConnectionString
            Dim file As String = JetSql.DataSourceOf(_cs)
            If String.IsNullOrEmpty(file) Then
                file = JetSql.NativePath(Convert.ToString(_props.GetValue("Data Source")))
                If String.IsNullOrEmpty(file) AndAlso Not _cs.Contains("=") Then file = JetSql.NativePath(_cs)
            End If
            Try
                _db = JetSql.OpenFile(file, False)
            Catch ex As Exception
                Throw New COMException(ex.Message, &H80004005)
            End Try
            _props.SetValue("Data Source", file)
        End Sub

        Public Sub Close() Implements _Connection.Close
            If _db Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.", &H800A0E78)
            ' Closing with a transaction open rolls it back quietly here, whereas ADO raises an
            ' error when Close is called while a transaction is in progress.
            If _tx IsNot Nothing Then _tx.Rollback() : _tx = Nothing
            _db.Dispose()
            _db = Nothing
        End Sub

        ''' <summary>
        ''' A second call fails and the result is always 1. For a provider that supports nested
        ''' transactions, ADO instead starts a nested transaction and returns its nesting level.
        ''' </summary>
        Public Function BeginTrans() As Integer Implements _Connection.BeginTrans
            If _tx IsNot Nothing Then Throw New COMException("Nested transactions are not supported.", &H80004005)
            _tx = Db.BeginTransaction()
            Return 1
        End Function

        Public Sub CommitTrans() Implements _Connection.CommitTrans
            If _tx Is Nothing Then Throw New COMException("No transaction is active.", &H800A0CAE)
            _tx.Commit() : _tx = Nothing
        End Sub

        Public Sub RollbackTrans() Implements _Connection.RollbackTrans
            If _tx Is Nothing Then Throw New COMException("No transaction is active.", &H800A0CAE)
            _tx.Rollback() : _tx = Nothing
        End Sub

        ''' <summary>Runs a statement; a SELECT hands back an open static recordset, anything else a closed one.</summary>
        Public Function Execute(CommandText As String, <[Optional]()> ByRef RecordsAffected As Object, Optional Options As Integer = -1) As Recordset Implements _Connection.Execute
            Dim rs As New RecordsetClass()
            Dim first As List(Of JetSql.Token) = JetSql.Solid(JetSql.Tokenize(CommandText))
            If first.Count > 0 AndAlso (first(0).IsWord("SELECT") OrElse first(0).Text = "(") OrElse (Options And CommandTypeEnum.adCmdTable) <> 0 AndAlso (Options And ExecuteOptionEnum.adExecuteNoRecords) = 0 Then
                rs.Open(CommandText, Me, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly, Options)
                RecordsAffected = 0
            Else
                RecordsAffected = RunNonQuery(CommandText, Nothing)
            End If
            Return rs
        End Function

        Friend Function RunNonQuery(sql As String, params As IList(Of Object)) As Integer
            Try
                Return JetSql.Run(Db, _tx, sql, params, False, CommandBehavior.Default, Nothing)
            Catch ex As OleDb.OleDbException
                Throw New COMException(ex.Message, ex.ErrorCode)
            End Try
        End Function
    End Class

    Public Class ParameterClass
        Implements Parameter
        Public Property Name As String = "" Implements Parameter.Name
        Public Property Value As Object Implements Parameter.Value
        Public Property Type As DataTypeEnum Implements Parameter.Type
        Public Property Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput Implements Parameter.Direction
        Public Property Size As Integer Implements Parameter.Size
        Public ReadOnly Property Properties As Properties = New PropertiesClass() Implements _ADO.Properties
    End Class

    Public Class ParametersClass
        Implements Parameters
        Private ReadOnly _items As New List(Of Parameter)
        Default Public ReadOnly Property Item(Index As Object) As Parameter Implements Parameters.Item
            Get
                ' A name that is not present makes First throw the .NET InvalidOperationException,
                ' not ADO's "Item cannot be found in the collection" COM error.
                If TypeOf Index Is String Then Return _items.First(Function(p) String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _items(CInt(Index))
            End Get
        End Property
        Public Sub Append(Item As Object) Implements _DynaCollection.Append
            _items.Add(DirectCast(Item, Parameter))
        End Sub
        Public Sub Delete(Index As Object) Implements _DynaCollection.Delete
            _items.Remove(Me.Item(Index))
        End Sub
        Public ReadOnly Property Count As Integer Implements _Collection.Count
            Get
                Return _items.Count
            End Get
        End Property
        ''' <summary>
        ''' Empty body here, whereas ADO's Parameters.Refresh asks the provider for the command's
        ''' parameter information.
        ''' </summary>
        Public Sub Refresh() Implements _Collection.Refresh
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class CommandClass
        Implements Command

        Private ReadOnly _params As New ParametersClass()

        Public Property ActiveConnection As Connection Implements _Command.ActiveConnection
        Public Property CommandText As String = "" Implements _Command.CommandText
        Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdText Implements _Command.CommandType
        Public ReadOnly Property Properties As Properties = New PropertiesClass() Implements _ADO.Properties

        Public ReadOnly Property Parameters As Parameters Implements Command15.Parameters, Command25.Parameters, _Command.Parameters
            Get
                Return _params
            End Get
        End Property

        Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter Implements _Command.CreateParameter
            Return New ParameterClass() With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>Runs the command with its parameters (or the ones passed); a SELECT hands back its rows.</summary>
        Public Function Execute(<[Optional]()> <Out()> ByRef RecordsAffected As Object, <[In]()> <[Optional]()> ByRef Parameters As Object, Optional Options As Integer = -1) As Recordset Implements _Command.Execute
            Dim conn As ConnectionClass = DirectCast(ActiveConnection, ConnectionClass)
            If conn Is Nothing Then Throw New COMException("The connection cannot be used to perform this operation.", &H800A0E7D)
            Dim values As New List(Of Object)
            If TypeOf Parameters Is Array Then
                values.AddRange(DirectCast(Parameters, Array).Cast(Of Object))
            Else
                ' Each parameter is sent as an input value whatever its Direction, and nothing is
                ' written back after the run. ADO instead fills output and return-value parameters
                ' from the provider.
                For Each p As Parameter In _params
                    values.Add(p.Value)
                Next
            End If
            Dim sql As String = If(CommandType = CommandTypeEnum.adCmdTable OrElse CommandType = CommandTypeEnum.adCmdTableDirect, "SELECT * FROM [" & CommandText & "]", CommandText)
            Dim first As List(Of JetSql.Token) = JetSql.Solid(JetSql.Tokenize(sql))
            Dim rs As New RecordsetClass()
            If first.Count > 0 AndAlso first(0).IsWord("SELECT") AndAlso (Options = -1 OrElse (Options And ExecuteOptionEnum.adExecuteNoRecords) = 0) Then
                rs.OpenWith(sql, conn, values, LockTypeEnum.adLockReadOnly)
                RecordsAffected = 0
            Else
                RecordsAffected = conn.RunNonQuery(sql, values)
            End If
            Return rs
        End Function
    End Class

    ''' <summary>The fields of a recordset, by name (any case) or ordinal.</summary>
    Public Class FieldsClass
        Implements Fields, ADOR.Fields

        Private ReadOnly _rs As RecordsetClass

        Friend Sub New(rs As RecordsetClass)
            _rs = rs
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Field Implements Fields.Item, Fields15.Item, Fields20.Item
            Get
                Dim f As FieldClass = _rs.FieldAt(Index)
                If f Is Nothing Then Throw New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", &H800A0CC1)
                Return f
            End Get
        End Property

        Private ReadOnly Property ADORItem(Index As Object) As ADOR.Field Implements ADOR.Fields.Item
            Get
                Return DirectCast(Item(Index), FieldClass)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements _Collection.Count
            Get
                Return _rs.FieldList.Count
            End Get
        End Property

        Public Sub Refresh() Implements _Collection.Refresh
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _rs.FieldList.GetEnumerator()
        End Function
    End Class

    Public Class FieldClass
        Implements Field, ADOR.Field

        Private ReadOnly _rs As RecordsetClass
        Friend ReadOnly Column As DataColumn
        Friend ReadOnly BaseColumn As String
        Friend ReadOnly BaseTable As String
        Friend ReadOnly JetType As JetSchema.JetType
        Friend ReadOnly AllowNull As Boolean
        Friend ReadOnly IsKey As Boolean
        Friend ReadOnly IsAutoIncrement As Boolean
        Friend ReadOnly IsRowId As Boolean
        Private ReadOnly _props As New PropertiesClass()

        Friend Sub New(rs As RecordsetClass, column As DataColumn, schema As DataRow)
            _rs = rs
            Me.Column = column
            BaseColumn = Convert.ToString(schema("BaseColumnName"))
            BaseTable = Convert.ToString(schema("BaseTableName"))
            JetType = JetSchema.TypeOfDecl(Convert.ToString(schema("DataTypeName")))
            ' The declared size (TEXT(50)) comes as ColumnSize; a text without one is a memo.
            Dim size As Integer = If(TypeOf schema("ColumnSize") Is Integer, CInt(schema("ColumnSize")), 0)
            If JetType.Code = DataTypeEnum.adLongVarWChar AndAlso size > 0 AndAlso size < 65536 Then JetType.Code = DataTypeEnum.adVarWChar : JetType.Size = size : JetType.IsLong = False
            AllowNull = Not (TypeOf schema("AllowDBNull") Is Boolean) OrElse CBool(schema("AllowDBNull"))
            IsKey = TypeOf schema("IsKey") Is Boolean AndAlso CBool(schema("IsKey"))
            IsAutoIncrement = TypeOf schema("IsAutoIncrement") Is Boolean AndAlso CBool(schema("IsAutoIncrement"))
            ' An INTEGER PRIMARY KEY alone is the row id: AddNew numbers it as a Jet COUNTER, and it stays writable.
            If IsKey AndAlso String.Equals(Convert.ToString(schema("DataTypeName")), "INTEGER", StringComparison.OrdinalIgnoreCase) Then
                IsRowId = schema.Table.Select("IsKey = True AND BaseTableName = '" & BaseTable.Replace("'", "''") & "'").Length = 1
            End If
            _props.SetValue("BASETABLENAME", BaseTable)
            _props.SetValue("BASECOLUMNNAME", BaseColumn)
            _props.SetValue("ISAUTOINCREMENT", IsAutoIncrement)
            _props.SetValue("KEYCOLUMN", IsKey)
            _props.SetValue("Nullable", AllowNull)
        End Sub

        Public ReadOnly Property Name As String Implements Field.Name
            Get
                Return Column.Caption
            End Get
        End Property

        Public Property Value As Object Implements Field.Value, Field20.Value
            Get
                Return _rs.CurrentRow()(Column)
            End Get
            Set(v As Object)
                If IsAutoIncrement Then Throw New COMException("Field cannot be updated.", &H80040E21)
                If TypeOf v Is FieldClass Then v = DirectCast(v, FieldClass).Value ' a Field stands for its default property, Value
                _rs.SetValue(Column, v)
            End Set
        End Property

        Public ReadOnly Property Type As DataTypeEnum Implements Field.Type
            Get
                Return CType(JetType.Code, DataTypeEnum)
            End Get
        End Property

        Private ReadOnly Property ADORType As ADOR.DataTypeEnum Implements ADOR.Field.Type
            Get
                Return CType(JetType.Code, ADOR.DataTypeEnum)
            End Get
        End Property

        Public ReadOnly Property DefinedSize As Integer Implements Field.DefinedSize
            Get
                Select Case JetType.Code
                    Case DataTypeEnum.adVarWChar : Return JetType.Size
                    Case DataTypeEnum.adLongVarWChar, DataTypeEnum.adLongVarBinary : Return 536870910
                    Case DataTypeEnum.adSmallInt, DataTypeEnum.adBoolean : Return 2
                    Case DataTypeEnum.adUnsignedTinyInt : Return 1
                    Case DataTypeEnum.adInteger, DataTypeEnum.adSingle : Return 4
                    Case DataTypeEnum.adGUID : Return 16
                    Case DataTypeEnum.adNumeric : Return 19
                    Case Else : Return 8
                End Select
            End Get
        End Property

        Public ReadOnly Property Attributes As Integer Implements Field.Attributes
            Get
                Dim a As FieldAttributeEnum = If(_rs.Updatable AndAlso Not IsAutoIncrement, FieldAttributeEnum.adFldUpdatable, 0)
                If AllowNull Then a = a Or FieldAttributeEnum.adFldIsNullable Or FieldAttributeEnum.adFldMayBeNull
                If JetType.IsLong Then a = a Or FieldAttributeEnum.adFldLong Else If JetType.Code <> DataTypeEnum.adVarWChar Then a = a Or FieldAttributeEnum.adFldFixed
                If IsKey Then a = a Or FieldAttributeEnum.adFldKeyColumn
                Return a
            End Get
        End Property

        Public ReadOnly Property Properties As Properties Implements Field.Properties, _ADO.Properties
            Get
                Return _props
            End Get
        End Property
    End Class

    Public Class RecordsetClass
        Implements Recordset, ADOR.Recordset

        Private _conn As ConnectionClass
        Private _ownsConn As Boolean
        Private _table As DataTable
        Private ReadOnly _rows As New List(Of DataRow)
        Private _pos As Integer
        Private _deletedHere As Boolean
        Private _posBeforeAdd As Integer
        Private _lock As LockTypeEnum = LockTypeEnum.adLockReadOnly
        Private _edit As EditModeEnum = EditModeEnum.adEditNone
        Private _baseTable As String
        Private ReadOnly _keys As New List(Of DataColumn)
        Private ReadOnly _keyNames As New List(Of String)
        Private ReadOnly _pending As New List(Of KeyValuePair(Of EditModeEnum, DataRow))
        Friend ReadOnly FieldList As New List(Of FieldClass)
        Private ReadOnly _fields As FieldsClass
        Private ReadOnly _props As New PropertiesClass()

        Public Sub New()
            _fields = New FieldsClass(Me)
        End Sub

        Public ReadOnly Property Properties As Properties Implements _ADO.Properties
            Get
                Return _props
            End Get
        End Property

        Public ReadOnly Property Fields As Fields Implements _Recordset.Fields, Recordset15.Fields, Recordset20.Fields, Recordset21.Fields
            Get
                CheckOpen()
                Return _fields
            End Get
        End Property

        Private ReadOnly Property ADORFields As ADOR.Fields Implements ADOR.Recordset.Fields
            Get
                CheckOpen()
                Return _fields
            End Get
        End Property

        Private Sub ADOROpen(Source As Object, ActiveConnection As Object, CursorType As ADOR.CursorTypeEnum, Optional LockType As ADOR.LockTypeEnum = ADOR.LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1) Implements ADOR.Recordset.Open
            Open(Source, ActiveConnection, CType(CInt(CursorType), CursorTypeEnum), CType(CInt(LockType), LockTypeEnum), Options)
        End Sub

        Friend Function FieldAt(index As Object) As FieldClass
            If TypeOf index Is String Then
                Dim f As FieldClass = FieldList.Find(Function(x) String.Equals(x.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                If f Is Nothing Then f = FieldList.Find(Function(x) String.Equals(x.BaseColumn, CStr(index), StringComparison.OrdinalIgnoreCase))
                Return f
            End If
            Dim i As Integer = CInt(index)
            Return If(i >= 0 AndAlso i < FieldList.Count, FieldList(i), Nothing)
        End Function

        Friend ReadOnly Property Updatable As Boolean
            Get
                Return _lock <> LockTypeEnum.adLockReadOnly AndAlso _baseTable IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property State As Integer Implements _Recordset.State
            Get
                Return If(_table Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean Implements _Recordset.EOF
            Get
                CheckOpen()
                Return _pos >= _rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean Implements _Recordset.BOF
            Get
                CheckOpen()
                Return _pos < 0 OrElse _rows.Count = 0
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer Implements _Recordset.RecordCount
            Get
                CheckOpen()
                Return _rows.Count
            End Get
        End Property

        Public ReadOnly Property EditMode As EditModeEnum Implements _Recordset.EditMode
            Get
                CheckOpen()
                Return _edit
            End Get
        End Property

        Public Property ActiveConnection As Object Implements _Recordset.ActiveConnection
            Get
                Return _conn
            End Get
            Set(value As Object)
                If value Is Nothing Then
                    _conn = Nothing : _ownsConn = False
                ElseIf TypeOf value Is String Then
                    _conn = New ConnectionClass() : _conn.Open(CStr(value)) : _ownsConn = True
                Else
                    _conn = DirectCast(value, ConnectionClass) : _ownsConn = False
                End If
            End Set
        End Property

        Private Sub CheckOpen()
            If _table Is Nothing Then Throw New COMException("Operation is not allowed when the object is closed.", &H800A0E78)
        End Sub

        Private Shared Function NoCurrent() As COMException
            Return New COMException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.", &H800A0BCD)
        End Function

        Friend Function CurrentRow() As DataRow
            CheckOpen()
            If _deletedHere OrElse _pos < 0 OrElse _pos >= _rows.Count Then Throw NoCurrent()
            Return _rows(_pos)
        End Function

        Friend Sub SetValue(column As DataColumn, value As Object)
            If Not Updatable Then Throw New COMException("Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.", &H800A0CB3)
            Dim row As DataRow = CurrentRow()
            If _edit = EditModeEnum.adEditNone Then
                row.BeginEdit()
                _edit = EditModeEnum.adEditInProgress
            End If
            Dim d As DateTime
            If column.DataType Is GetType(DateTime) AndAlso TypeOf value Is String AndAlso JetSql.TryJetDate(CStr(value), d) Then value = d
            row(column) = If(value Is Nothing, DBNull.Value, value)
        End Sub

        ''' <summary>
        ''' CursorType is not used here, so every recordset reads all its rows, gives a true
        ''' RecordCount and can move backwards. In ADO a forward-only cursor reports RecordCount as
        ''' -1 and allows only forward moves.
        ''' </summary>
        Public Sub Open(<[Optional]()> Source As Object, <[Optional]()> ActiveConnection As Object, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1) Implements _Recordset.Open
            If _table IsNot Nothing Then Throw New COMException("Operation is not allowed when the object is open.", &H800A0E79)
            If TypeOf Source Is CommandClass Then
                ' A command as the source runs on its own connection with its parameters.
                Dim cmd As CommandClass = DirectCast(Source, CommandClass)
                Dim values As New List(Of Object)
                For Each p As Parameter In cmd.Parameters
                    values.Add(p.Value)
                Next
                OpenWith(cmd.CommandText, DirectCast(cmd.ActiveConnection, ConnectionClass), values, If(LockType = LockTypeEnum.adLockUnspecified, LockTypeEnum.adLockReadOnly, LockType))
                Return
            End If
            If ActiveConnection IsNot Nothing AndAlso Not TypeOf ActiveConnection Is Reflection.Missing Then Me.ActiveConnection = ActiveConnection
            If _conn Is Nothing Then Throw New COMException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.", &H800A0E7D)
            Dim sql As String = CStr(Source)
            Dim s As List(Of JetSql.Token) = JetSql.Solid(JetSql.Tokenize(sql))
            If Options <> -1 AndAlso (Options And (CommandTypeEnum.adCmdTable Or CommandTypeEnum.adCmdTableDirect)) <> 0 OrElse
               (s.Count = 1 AndAlso (s(0).Kind = JetSql.Tk.Word OrElse s(0).Kind = JetSql.Tk.Ident)) Then
                sql = "SELECT * FROM [" & s(0).Name() & "]"
            End If
            OpenWith(sql, _conn, Nothing, If(LockType = LockTypeEnum.adLockUnspecified, LockTypeEnum.adLockReadOnly, LockType))
        End Sub

        ''' <summary>Reads every row of the query, with SQLite's key columns for finding the rows again.</summary>
        Friend Sub OpenWith(sql As String, conn As ConnectionClass, params As IList(Of Object), lock As LockTypeEnum)
            _conn = conn
            _lock = lock
            Dim r As SQLiteDataReader = Nothing
            Try
                JetSql.Run(conn.Db, conn.Transaction, sql, params, True, CommandBehavior.KeyInfo, r)
            Catch ex As OleDb.OleDbException
                Throw New COMException(ex.Message, ex.ErrorCode)
            End Try
            Dim table As New DataTable()
            Using r
                Dim schema As DataTable = r.GetSchemaTable()
                Dim bases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To r.FieldCount - 1
                    Dim srow As DataRow = schema.Rows(i)
                    Dim hidden As Boolean = i >= r.VisibleFieldCount
                    Dim name As String = r.GetName(i)
                    Dim colName As String = name
                    If table.Columns.Contains(colName) Then colName = Convert.ToString(srow("BaseTableName")) & "." & name
                    While table.Columns.Contains(colName) : colName &= "_" : End While
                    Dim t As Type = r.GetFieldType(i)
                    Dim col As DataColumn = table.Columns.Add(If(hidden, "__key" & i, colName), If(t Is Nothing, GetType(Object), t))
                    col.Caption = If(table.Columns.Count > 1 AndAlso FieldList.Exists(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)), colName, name)
                    ' Jet names both columns of a repeated name by their tables (Details.ConditionCode).
                    Dim first As FieldClass = FieldList.Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
                    If first IsNot Nothing AndAlso first.BaseTable <> "" Then first.Column.Caption = first.BaseTable & "." & name
                    If Not hidden Then
                        FieldList.Add(New FieldClass(Me, col, srow))
                        If Convert.ToString(srow("BaseTableName")) <> "" Then bases.Add(Convert.ToString(srow("BaseTableName")))
                    End If
                    If TypeOf srow("IsKey") Is Boolean AndAlso CBool(srow("IsKey")) Then
                        _keys.Add(col)
                        _keyNames.Add(If(hidden, "rowid", Convert.ToString(srow("BaseColumnName"))))
                    End If
                Next
                ' Only rows of one table can be written back; the key must belong to that table.
                If bases.Count = 1 Then _baseTable = bases.First()
                For k As Integer = _keys.Count - 1 To 0 Step -1
                    Dim srow As DataRow = schema.Rows(table.Columns.IndexOf(_keys(k)))
                    If Not String.Equals(Convert.ToString(srow("BaseTableName")), _baseTable, StringComparison.OrdinalIgnoreCase) Then
                        _keys.RemoveAt(k) : _keyNames.RemoveAt(k)
                    End If
                Next
                If _keys.Count = 0 Then _baseTable = Nothing
                Dim values(r.FieldCount - 1) As Object
                table.BeginLoadData()
                While r.Read()
                    For i As Integer = 0 To r.FieldCount - 1
                        values(i) = JetSchema.ReadValue(r, i)
                    Next
                    _rows.Add(table.LoadDataRow(values, True))
                End While
                table.EndLoadData()
            End Using
            _table = table
            _pos = 0
            _edit = EditModeEnum.adEditNone
        End Sub

        ''' <summary>
        ''' An edit in progress and any pending batch changes are dropped without error here,
        ''' whereas ADO raises an error when Close is called during an edit in immediate update
        ''' mode.
        ''' </summary>
        Public Sub Close() Implements _Recordset.Close
            CheckOpen()
            _table = Nothing
            _rows.Clear() : FieldList.Clear() : _keys.Clear() : _keyNames.Clear() : _pending.Clear()
            _baseTable = Nothing
            _edit = EditModeEnum.adEditNone
            If _ownsConn AndAlso _conn IsNot Nothing Then _conn.Close()
            _conn = Nothing : _ownsConn = False
        End Sub

        Private Sub FinishEdit()
            If _edit <> EditModeEnum.adEditNone Then Update(Type.Missing, Type.Missing)
        End Sub

        ''' <summary>
        ''' On an empty recordset this sets the position to 0 without error, whereas ADO raises its
        ''' "Either BOF or EOF is True" error when MoveFirst is called with both BOF and EOF true.
        ''' </summary>
        Public Sub MoveFirst() Implements _Recordset.MoveFirst
            CheckOpen() : FinishEdit()
            _pos = 0 : _deletedHere = False
        End Sub

        ''' <summary>
        ''' On an empty recordset this sets the position to -1 without error, whereas ADO raises an
        ''' error for MoveLast when both BOF and EOF are true.
        ''' </summary>
        Public Sub MoveLast() Implements _Recordset.MoveLast
            CheckOpen() : FinishEdit()
            _pos = _rows.Count - 1 : _deletedHere = False
        End Sub

        Public Sub MoveNext() Implements _Recordset.MoveNext
            CheckOpen() : FinishEdit()
            If _pos >= _rows.Count AndAlso Not _deletedHere Then Throw NoCurrent()
            If Not _deletedHere Then _pos += 1
            _deletedHere = False
        End Sub

        Public Sub MovePrevious() Implements _Recordset.MovePrevious
            CheckOpen() : FinishEdit()
            If _pos < 0 OrElse _rows.Count = 0 Then Throw NoCurrent()
            _pos -= 1 : _deletedHere = False
        End Sub

        Public Sub AddNew(<[Optional]()> FieldList As Object, <[Optional]()> Values As Object) Implements _Recordset.AddNew
            CheckOpen() : FinishEdit()
            If Not Updatable Then Throw New COMException("Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.", &H800A0CB3)
            _posBeforeAdd = _pos
            Dim row As DataRow = _table.NewRow()
            _table.Rows.Add(row)
            _rows.Add(row)
            _pos = _rows.Count - 1 : _deletedHere = False
            _edit = EditModeEnum.adEditAdd
            ' Jet gives an AutoNumber its value at AddNew, before Update.
            For Each f As FieldClass In Me.FieldList.Where(Function(x) (x.IsAutoIncrement OrElse x.IsRowId) AndAlso String.Equals(x.BaseTable, _baseTable, StringComparison.OrdinalIgnoreCase))
                Dim seq As String = If(Convert.ToInt32(JetSql.Scalar(_conn.Db, _conn.Transaction, "SELECT COUNT(*) FROM sqlite_master WHERE name = 'sqlite_sequence'")) > 0, "(SELECT seq FROM sqlite_sequence WHERE name = ?)", "(SELECT 0 WHERE ? IS NOT NULL)")
                Using cmd As New SQLiteCommand("SELECT MAX(IFNULL(" & seq & ", 0), IFNULL((SELECT MAX([" & f.BaseColumn & "]) FROM [" & _baseTable & "]), 0))", _conn.Db, _conn.Transaction)
                    cmd.Parameters.Add(New SQLiteParameter() With {.Value = _baseTable})
                    Dim nextId As Long = Convert.ToInt64(cmd.ExecuteScalar())
                    For Each r As DataRow In _rows
                        If Not IsDBNull(r(f.Column)) Then nextId = Math.Max(nextId, Convert.ToInt64(r(f.Column)))
                    Next
                    row(f.Column) = nextId + 1
                End Using
            Next
            If FieldList IsNot Nothing AndAlso Not TypeOf FieldList Is Reflection.Missing Then Update(FieldList, Values)
        End Sub

        Public Sub CancelUpdate() Implements _Recordset.CancelUpdate
            CheckOpen()
            If _edit = EditModeEnum.adEditAdd Then
                Dim row As DataRow = _rows(_pos)
                _rows.RemoveAt(_pos)
                _table.Rows.Remove(row)
                _pos = _posBeforeAdd
            ElseIf _edit = EditModeEnum.adEditInProgress Then
                _rows(_pos).CancelEdit()
            End If
            _edit = EditModeEnum.adEditNone
        End Sub

        Public Sub Update(<[Optional]()> Fields As Object, <[Optional]()> Values As Object) Implements _Recordset.Update
            CheckOpen()
            If Fields IsNot Nothing AndAlso Not TypeOf Fields Is Reflection.Missing Then
                If TypeOf Fields Is Array Then
                    Dim names As Array = DirectCast(Fields, Array), vals As Array = DirectCast(Values, Array)
                    For k As Integer = 0 To names.Length - 1
                        _fields(names.GetValue(k)).Value = vals.GetValue(k)
                    Next
                Else
                    _fields(Fields).Value = Values
                End If
            End If
            If _edit = EditModeEnum.adEditNone Then Return
            Dim row As DataRow = _rows(_pos)
            Dim mode As EditModeEnum = _edit
            _edit = EditModeEnum.adEditNone
            If row.RowState <> DataRowState.Added Then row.EndEdit()
            If _lock = LockTypeEnum.adLockBatchOptimistic Then
                _pending.Add(New KeyValuePair(Of EditModeEnum, DataRow)(mode, row))
            Else
                Write(mode, row)
            End If
        End Sub

        ''' <summary>
        ''' AffectRecords is ignored, so only the current row is deleted, whereas ADO's
        ''' adAffectGroup deletes the rows that pass the current Filter.
        ''' </summary>
        Public Sub Delete(Optional AffectRecords As AffectEnum = AffectEnum.adAffectCurrent) Implements _Recordset.Delete
            Dim row As DataRow = CurrentRow()
            If Not Updatable Then Throw New COMException("Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.", &H800A0CB3)
            If _edit = EditModeEnum.adEditAdd Then CancelUpdate() : Return
            If _edit = EditModeEnum.adEditInProgress Then row.CancelEdit() : _edit = EditModeEnum.adEditNone
            If _lock = LockTypeEnum.adLockBatchOptimistic Then
                _pending.Add(New KeyValuePair(Of EditModeEnum, DataRow)(EditModeEnum.adEditDelete, row))
            Else
                Write(EditModeEnum.adEditDelete, row)
            End If
            _rows.RemoveAt(_pos)
            _deletedHere = True
        End Sub

        ''' <summary>
        ''' AffectRecords is ignored, so every pending change is written, whereas ADO can limit the
        ''' batch to the current row or to the filtered group.
        ''' </summary>
        Public Sub UpdateBatch(Optional AffectRecords As AffectEnum = AffectEnum.adAffectAll) Implements _Recordset.UpdateBatch
            CheckOpen() : FinishEdit()
            For Each p As KeyValuePair(Of EditModeEnum, DataRow) In _pending.ToArray()
                Write(p.Key, p.Value)
                _pending.Remove(p)
            Next
        End Sub

        ''' <summary>Writes one row back to the base table, and reads it again (new key, defaults).</summary>
        Private Sub Write(mode As EditModeEnum, row As DataRow)
            Dim db As SQLiteConnection = _conn.Db
            Dim cols As List(Of FieldClass) = FieldList.Where(Function(f) f.BaseColumn <> "" AndAlso String.Equals(f.BaseTable, _baseTable, StringComparison.OrdinalIgnoreCase)).ToList()
            Using cmd As New SQLiteCommand("", db, _conn.Transaction)
                Dim where As String = String.Join(" AND ", _keyNames.Select(Function(k) "[" & k & "] = ?"))
                Select Case mode
                    Case EditModeEnum.adEditAdd
                        Dim setCols As List(Of FieldClass) = cols.Where(Function(f) Not IsDBNull(row(f.Column))).ToList()
                        cmd.CommandText = "INSERT INTO [" & _baseTable & "] (" & String.Join(", ", setCols.Select(Function(f) "[" & f.BaseColumn & "]")) & ") VALUES (" &
                                          String.Join(", ", setCols.Select(Function(f) "?")) & ")"
                        If setCols.Count = 0 Then cmd.CommandText = "INSERT INTO [" & _baseTable & "] DEFAULT VALUES"
                        For Each f As FieldClass In setCols
                            cmd.Parameters.Add(New SQLiteParameter() With {.Value = row(f.Column)})
                        Next
                    Case EditModeEnum.adEditDelete
                        cmd.CommandText = "DELETE FROM [" & _baseTable & "] WHERE " & where
                    Case Else
                        cmd.CommandText = "UPDATE [" & _baseTable & "] SET " & String.Join(", ", cols.Select(Function(f) "[" & f.BaseColumn & "] = ?")) & " WHERE " & where
                        For Each f As FieldClass In cols
                            cmd.Parameters.Add(New SQLiteParameter() With {.Value = row(f.Column)})
                        Next
                End Select
                If mode <> EditModeEnum.adEditAdd Then
                    For Each k As DataColumn In _keys
                        cmd.Parameters.Add(New SQLiteParameter() With {.Value = row(k, If(row.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current))})
                    Next
                End If
                Try
                    cmd.ExecuteNonQuery()
                    If mode <> EditModeEnum.adEditDelete Then JetSql.YesNoNullsToNo(db, _conn.Transaction, _baseTable)
                Catch ex As SQLiteException
                    Throw New COMException(ex.Message, &H80004005)
                End Try
            End Using
            If mode = EditModeEnum.adEditAdd Then
                Dim rowid As Long = db.LastInsertRowId
                Using cmd As New SQLiteCommand("SELECT " & String.Join(", ", cols.Select(Function(f) "[" & f.BaseColumn & "]").Concat(_keyNames.Select(Function(k) "[" & k & "]"))) &
                                               " FROM [" & _baseTable & "] WHERE rowid = ?", db, _conn.Transaction)
                    cmd.Parameters.Add(New SQLiteParameter() With {.Value = rowid})
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then
                            For i As Integer = 0 To cols.Count - 1
                                row(cols(i).Column) = JetSchema.ReadValue(r, i)
                            Next
                            For i As Integer = 0 To _keys.Count - 1
                                row(_keys(i)) = JetSchema.ReadValue(r, cols.Count + i)
                            Next
                        End If
                    End Using
                End Using
            End If
            If mode <> EditModeEnum.adEditDelete Then row.AcceptChanges()
        End Sub

        ''' <summary>Moves to the next row (SkipRecords on, in SearchDirection) that meets a criterion such as "Name = 'x'".</summary>
        Public Sub Find(Criteria As String, <[Optional]()> <DefaultParameterValue(0)> SkipRecords As Integer, <[Optional]()> <DefaultParameterValue(SearchDirectionEnum.adSearchForward)> SearchDirection As SearchDirectionEnum, <[Optional]()> Start As Object) Implements _Recordset.Find
            CheckOpen() : FinishEdit()
            Dim dir As Integer = If(SearchDirection = SearchDirectionEnum.adSearchBackward, -1, 1)
            Dim i As Integer = _pos
            ' Only the first and last bookmarks are recognised here. Any other Start value leaves
            ' the search at the current row, whereas ADO starts from the row that bookmark marks.
            If Start IsNot Nothing AndAlso Not TypeOf Start Is Reflection.Missing Then
                Select Case CInt(Start)
                    Case BookmarkEnum.adBookmarkFirst : i = 0
                    Case BookmarkEnum.adBookmarkLast : i = _rows.Count - 1
                End Select
            End If
            If _deletedHere AndAlso dir < 0 Then i -= 1
            _deletedHere = False
            i += SkipRecords * dir
            ' The criteria go to DataTable.Select, so compound expressions joined by AND or OR are
            ' accepted here. ADO's Find takes a condition on a single column only and raises an
            ' error for anything more.
            Dim matches As New HashSet(Of DataRow)(_table.Select(Criteria))
            While i >= 0 AndAlso i < _rows.Count
                If matches.Contains(_rows(i)) Then _pos = i : Return
                i += dir
            End While
            _pos = If(dir > 0, _rows.Count, -1)
        End Sub
    End Class

End Namespace
