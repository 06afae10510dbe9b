' Stands in for the Jet engine's catalog: the schema rowsets (tables, columns, keys, indexes) and the
' Jet column types, read from an SQLite file's own catalog (sqlite_master and its pragmas).
Imports System.Data.SQLite

Friend Module JetSchema

    ''' <summary>A declared column type as Jet reports it: the ADO/OLE DB type code, size, precision.</summary>
    Friend Structure JetType
        Public Code As Integer
        Public Size As Integer
        Public Precision As Integer
        Public Scale As Integer
        Public IsLong As Boolean
    End Structure

    Friend Function TypeOfDecl(decl As String) As JetType
        Dim t As New JetType()
        decl = If(decl, "").Trim().ToUpperInvariant()
        Dim name As String = decl
        Dim args As String() = {}
        Dim p As Integer = decl.IndexOf("("c)
        If p >= 0 Then
            name = decl.Substring(0, p).Trim()
            args = decl.Substring(p + 1).TrimEnd(")"c, " "c).Split(","c)
        End If
        If name.Contains(" ") Then name = name.Substring(0, name.IndexOf(" "c))
        Dim n1 As Integer = 0
        If args.Length > 0 Then Integer.TryParse(args(0).Trim(), n1)
        Select Case name
            Case "INT", "INTEGER", "LONG", "MEDIUMINT", "INT4", "COUNTER", "AUTOINCREMENT"
                t.Code = ADODB.DataTypeEnum.adInteger : t.Precision = 10
            Case "BIGINT", "INT8"
                t.Code = ADODB.DataTypeEnum.adBigInt : t.Precision = 19
            Case "SMALLINT", "SHORT", "INT2"
                t.Code = ADODB.DataTypeEnum.adSmallInt : t.Precision = 5
            Case "TINYINT", "BYTE"
                t.Code = ADODB.DataTypeEnum.adUnsignedTinyInt : t.Precision = 3
            Case "BIT", "BOOL", "BOOLEAN", "YESNO", "LOGICAL"
                t.Code = ADODB.DataTypeEnum.adBoolean : t.Size = 2
            Case "SINGLE"
                t.Code = ADODB.DataTypeEnum.adSingle : t.Precision = 7
            Case "REAL", "FLOAT", "DOUBLE", "NUMBER"
                t.Code = ADODB.DataTypeEnum.adDouble : t.Precision = 15
            Case "MONEY", "CURRENCY", "SMALLMONEY"
                t.Code = ADODB.DataTypeEnum.adCurrency : t.Precision = 19 : t.Scale = 4
            Case "DECIMAL", "NUMERIC"
                t.Code = ADODB.DataTypeEnum.adNumeric : t.Precision = If(n1 > 0, n1, 18)
                If args.Length > 1 Then Integer.TryParse(args(1).Trim(), t.Scale)
            Case "DATETIME", "DATE", "TIME", "TIMESTAMP", "SMALLDATETIME"
                t.Code = ADODB.DataTypeEnum.adDate
            Case "GUID", "UNIQUEIDENTIFIER"
                t.Code = ADODB.DataTypeEnum.adGUID : t.Size = 16
            Case "BLOB", "IMAGE", "BINARY", "VARBINARY", "LONGBINARY", "OLEOBJECT", "GENERAL"
                t.Code = ADODB.DataTypeEnum.adLongVarBinary : t.IsLong = True
            Case "TEXT", "MEMO", "NTEXT", "CLOB", "LONGTEXT", "LONGCHAR", "NOTE"
                If n1 > 0 AndAlso name = "TEXT" Then
                    t.Code = ADODB.DataTypeEnum.adVarWChar : t.Size = n1
                Else
                    t.Code = ADODB.DataTypeEnum.adLongVarWChar : t.IsLong = True
                End If
            Case Else
                t.Code = ADODB.DataTypeEnum.adVarWChar : t.Size = If(n1 > 0, n1, 255)
        End Select
        Return t
    End Function

    ''' <summary>The Jet type name for an ADO type code, for DDL.</summary>
    Friend Function DeclOfType(code As Integer, size As Integer, precision As Integer, scale As Integer) As String
        Select Case code
            Case ADODB.DataTypeEnum.adSmallInt : Return "SMALLINT"
            Case ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adUnsignedInt : Return "INT"
            Case ADODB.DataTypeEnum.adBigInt, ADODB.DataTypeEnum.adUnsignedBigInt : Return "BIGINT"
            Case ADODB.DataTypeEnum.adTinyInt, ADODB.DataTypeEnum.adUnsignedTinyInt : Return "TINYINT"
            Case ADODB.DataTypeEnum.adSingle : Return "SINGLE"
            Case ADODB.DataTypeEnum.adDouble : Return "DOUBLE"
            Case ADODB.DataTypeEnum.adCurrency : Return "MONEY"
            Case ADODB.DataTypeEnum.adDecimal, ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adVarNumeric : Return "DECIMAL(" & If(precision > 0, precision, 18) & "," & scale & ")"
            Case ADODB.DataTypeEnum.adBoolean : Return "BIT"
            Case ADODB.DataTypeEnum.adDate, ADODB.DataTypeEnum.adDBDate, ADODB.DataTypeEnum.adDBTime, ADODB.DataTypeEnum.adDBTimeStamp : Return "DATETIME"
            Case ADODB.DataTypeEnum.adGUID : Return "GUID"
            Case ADODB.DataTypeEnum.adBinary, ADODB.DataTypeEnum.adVarBinary, ADODB.DataTypeEnum.adLongVarBinary : Return "BLOB"
            Case ADODB.DataTypeEnum.adLongVarChar, ADODB.DataTypeEnum.adLongVarWChar : Return "TEXT"
            Case Else : Return "VARCHAR(" & If(size > 0, size, 255) & ")"
        End Select
    End Function

    ''' <summary>One value of a reader, as the declared type gives it; a value that does not fit comes back as stored.</summary>
    Friend Function ReadValue(r As SQLiteDataReader, i As Integer) As Object
        If r.IsDBNull(i) Then Return DBNull.Value
        Dim d As DateTime
        ' A Date/Time stored as text is read as Jet reads it (the provider dates a time alone today).
        If r.GetFieldType(i) Is GetType(DateTime) AndAlso r.GetFieldAffinity(i) = TypeAffinity.Text AndAlso JetSql.TryJetDate(r.GetString(i), d) Then Return d
        Try
            Return r.GetValue(i)
        Catch ex As Exception
            Return r.GetProviderSpecificValue(i)
        End Try
    End Function

    Private Function NewTable(name As String, ParamArray cols() As Object) As DataTable
        Dim dt As New DataTable(name)
        For k As Integer = 0 To cols.Length - 1 Step 2
            dt.Columns.Add(CStr(cols(k)), DirectCast(cols(k + 1), Type))
        Next
        Return dt
    End Function

    Friend Function Tables(db As SQLiteConnection) As DataTable
        Dim dt As DataTable = NewTable("Tables", "TABLE_CATALOG", GetType(String), "TABLE_SCHEMA", GetType(String), "TABLE_NAME", GetType(String),
                                      "TABLE_TYPE", GetType(String), "TABLE_GUID", GetType(Guid), "DESCRIPTION", GetType(String),
                                      "TABLE_PROPID", GetType(Long), "DATE_CREATED", GetType(DateTime), "DATE_MODIFIED", GetType(DateTime))
        ' Jet also lists its own system tables, as SYSTEM TABLE and ACCESS TABLE, and fills
        ' DATE_CREATED and DATE_MODIFIED. Here SQLite's internal tables are left out, every other
        ' row is TABLE or VIEW, and the dates stay null.
        Using cmd As New SQLiteCommand("SELECT name, type FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite_%' ORDER BY name", db)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim row As DataRow = dt.NewRow()
                    row("TABLE_NAME") = r.GetString(0)
                    row("TABLE_TYPE") = If(r.GetString(1) = "view", "VIEW", "TABLE")
                    dt.Rows.Add(row)
                End While
            End Using
        End Using
        Return dt
    End Function

    Friend Class ColumnInfo
        Public Name As String
        Public Decl As String
        Public NotNull As Boolean
        Public DefaultValue As Object
        Public PkOrdinal As Integer
        Public Ordinal As Integer
        Public AutoIncrement As Boolean
    End Class

    Friend Function ColumnsOf(db As SQLiteConnection, table As String) As List(Of ColumnInfo)
        Dim list As New List(Of ColumnInfo)
        Dim createSql As String = CStr(JetSql.Scalar(db, Nothing, "SELECT sql FROM sqlite_master WHERE name=? COLLATE NOCASE", table))
        Dim auto As Boolean = createSql IsNot Nothing AndAlso createSql.IndexOf("AUTOINCREMENT", StringComparison.OrdinalIgnoreCase) >= 0
        Using cmd As New SQLiteCommand("PRAGMA table_info([" & table & "])", db)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim c As New ColumnInfo With {
                        .Ordinal = Convert.ToInt32(r("cid")) + 1, .Name = CStr(r("name")), .Decl = Convert.ToString(r("type")),
                        .NotNull = Convert.ToInt32(r("notnull")) <> 0, .DefaultValue = r("dflt_value"), .PkOrdinal = Convert.ToInt32(r("pk"))}
                    list.Add(c)
                End While
            End Using
        End Using
        ' An INTEGER PRIMARY KEY alone is the row id, numbered by the engine as a Jet COUNTER is.
        If list.Where(Function(c) c.PkOrdinal > 0).Count() = 1 Then
            Dim pk As ColumnInfo = list.First(Function(c) c.PkOrdinal > 0)
            If pk.Decl.Trim().ToUpperInvariant() = "INTEGER" Then pk.AutoIncrement = True
        End If
        Return list
    End Function

    Friend Function Columns(db As SQLiteConnection) As DataTable
        Dim dt As DataTable = NewTable("Columns", "TABLE_CATALOG", GetType(String), "TABLE_SCHEMA", GetType(String), "TABLE_NAME", GetType(String),
                                      "COLUMN_NAME", GetType(String), "COLUMN_GUID", GetType(Guid), "COLUMN_PROPID", GetType(Long),
                                      "ORDINAL_POSITION", GetType(Long), "COLUMN_HASDEFAULT", GetType(Boolean), "COLUMN_DEFAULT", GetType(String),
                                      "COLUMN_FLAGS", GetType(Long), "IS_NULLABLE", GetType(Boolean), "DATA_TYPE", GetType(Integer),
                                      "TYPE_GUID", GetType(Guid), "CHARACTER_MAXIMUM_LENGTH", GetType(Long), "CHARACTER_OCTET_LENGTH", GetType(Long),
                                      "NUMERIC_PRECISION", GetType(Integer), "NUMERIC_SCALE", GetType(Short), "DATETIME_PRECISION", GetType(Long),
                                      "CHARACTER_SET_CATALOG", GetType(String), "CHARACTER_SET_SCHEMA", GetType(String), "CHARACTER_SET_NAME", GetType(String),
                                      "COLLATION_CATALOG", GetType(String), "COLLATION_SCHEMA", GetType(String), "COLLATION_NAME", GetType(String),
                                      "DOMAIN_CATALOG", GetType(String), "DOMAIN_SCHEMA", GetType(String), "DOMAIN_NAME", GetType(String),
                                      "DESCRIPTION", GetType(String))
        For Each table As String In JetSql.TableNames(db)
            For Each c As ColumnInfo In ColumnsOf(db, table)
                Dim t As JetType = TypeOfDecl(c.Decl)
                Dim row As DataRow = dt.NewRow()
                row("TABLE_NAME") = table
                row("COLUMN_NAME") = c.Name
                row("ORDINAL_POSITION") = c.Ordinal
                row("COLUMN_HASDEFAULT") = Not IsDBNull(c.DefaultValue)
                If Not IsDBNull(c.DefaultValue) Then row("COLUMN_DEFAULT") = c.DefaultValue.ToString()
                row("IS_NULLABLE") = Not c.NotNull AndAlso c.PkOrdinal = 0
                ' Jet reports text and memo alike as WChar; a memo has no maximum length.
                row("DATA_TYPE") = If(t.Code = ADODB.DataTypeEnum.adVarWChar OrElse t.Code = ADODB.DataTypeEnum.adLongVarWChar, ADODB.DataTypeEnum.adWChar, t.Code)
                row("COLUMN_FLAGS") = If(t.IsLong, &H80, 0) Or If(row("IS_NULLABLE"), &H60, 0) Or If(t.Size > 0 AndAlso Not t.IsLong, &H10, 0)
                If t.Code = ADODB.DataTypeEnum.adVarWChar OrElse t.Code = ADODB.DataTypeEnum.adLongVarWChar Then
                    row("CHARACTER_MAXIMUM_LENGTH") = If(t.IsLong, 0, t.Size)
                    row("CHARACTER_OCTET_LENGTH") = If(t.IsLong, 0, t.Size * 2)
                ElseIf t.Code = ADODB.DataTypeEnum.adLongVarBinary Then
                    row("CHARACTER_MAXIMUM_LENGTH") = 0
                End If
                If t.Precision > 0 Then row("NUMERIC_PRECISION") = t.Precision
                If t.Code = ADODB.DataTypeEnum.adNumeric OrElse t.Code = ADODB.DataTypeEnum.adCurrency Then row("NUMERIC_SCALE") = CShort(t.Scale)
                dt.Rows.Add(row)
            Next
        Next
        Return dt
    End Function

    Friend Function PrimaryKeys(db As SQLiteConnection) As DataTable
        Dim dt As DataTable = NewTable("Primary_Keys", "TABLE_CATALOG", GetType(String), "TABLE_SCHEMA", GetType(String), "TABLE_NAME", GetType(String),
                                      "COLUMN_NAME", GetType(String), "COLUMN_GUID", GetType(Guid), "COLUMN_PROPID", GetType(Long),
                                      "ORDINAL", GetType(Long), "PK_NAME", GetType(String))
        For Each table As String In JetSql.TableNames(db)
            For Each c As ColumnInfo In ColumnsOf(db, table).Where(Function(x) x.PkOrdinal > 0).OrderBy(Function(x) x.PkOrdinal)
                ' PK_NAME is always PrimaryKey here, whereas Jet reports the actual name of the
                ' primary key index, which DDL may have given another name.
                dt.Rows.Add(Nothing, Nothing, table, c.Name, Nothing, Nothing, c.PkOrdinal, "PrimaryKey")
            Next
        Next
        Return dt
    End Function

    Friend Class ForeignKey
        Public Name As String
        Public Table As String
        Public ForeignTable As String
        Public Columns As New List(Of String)
        Public ForeignColumns As New List(Of String)
        Public OnUpdate As String
        Public OnDelete As String
    End Class

    ''' <summary>The foreign keys of a table (the table holding the foreign columns), named as declared.</summary>
    Friend Function ForeignKeysOf(db As SQLiteConnection, table As String) As List(Of ForeignKey)
        Dim byId As New SortedDictionary(Of Integer, ForeignKey)
        Using cmd As New SQLiteCommand("PRAGMA foreign_key_list([" & table & "])", db)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim id As Integer = Convert.ToInt32(r("id"))
                    Dim fk As ForeignKey = Nothing
                    If Not byId.TryGetValue(id, fk) Then
                        fk = New ForeignKey With {.Table = CStr(r("table")), .ForeignTable = table,
                                                 .OnUpdate = CStr(r("on_update")), .OnDelete = CStr(r("on_delete"))}
                        byId(id) = fk
                    End If
                    fk.Columns.Add(Convert.ToString(r("to")))
                    fk.ForeignColumns.Add(CStr(r("from")))
                End While
            End Using
        End Using
        ' Names come from "CONSTRAINT name FOREIGN KEY (cols) REFERENCES parent" in the table's SQL.
        Dim createSql As String = CStr(JetSql.Scalar(db, Nothing, "SELECT sql FROM sqlite_master WHERE name=? COLLATE NOCASE", table))
        Dim names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If createSql IsNot Nothing Then
            Dim s As List(Of JetSql.Token) = JetSql.Solid(JetSql.Tokenize(createSql))
            For k As Integer = 0 To s.Count - 4
                If s(k).IsWord("CONSTRAINT") AndAlso s(k + 2).IsWord("FOREIGN") Then
                    Dim m As Integer = k + 5
                    Dim cols As New List(Of String)
                    While m < s.Count AndAlso s(m).Text <> ")"
                        If s(m).Text <> "," Then cols.Add(s(m).Name())
                        m += 1
                    End While
                    If m + 2 < s.Count Then names(String.Join(",", cols) & "|" & s(m + 2).Name()) = s(k + 1).Name()
                End If
            Next
        End If
        Dim list As New List(Of ForeignKey)
        For Each fk As ForeignKey In byId.Values.Reverse()
            Dim key As String = String.Join(",", fk.ForeignColumns) & "|" & fk.Table
            If Not names.TryGetValue(key, fk.Name) Then fk.Name = fk.Table & fk.ForeignTable
            list.Add(fk)
        Next
        Return list
    End Function

    Friend Function ForeignKeys(db As SQLiteConnection) As DataTable
        Dim dt As DataTable = NewTable("Foreign_Keys", "PK_TABLE_CATALOG", GetType(String), "PK_TABLE_SCHEMA", GetType(String), "PK_TABLE_NAME", GetType(String),
                                      "PK_COLUMN_NAME", GetType(String), "PK_COLUMN_GUID", GetType(Guid), "PK_COLUMN_PROPID", GetType(Long),
                                      "FK_TABLE_CATALOG", GetType(String), "FK_TABLE_SCHEMA", GetType(String), "FK_TABLE_NAME", GetType(String),
                                      "FK_COLUMN_NAME", GetType(String), "FK_COLUMN_GUID", GetType(Guid), "FK_COLUMN_PROPID", GetType(Long),
                                      "ORDINAL", GetType(Long), "UPDATE_RULE", GetType(String), "DELETE_RULE", GetType(String),
                                      "PK_NAME", GetType(String), "FK_NAME", GetType(String), "DEFERRABILITY", GetType(Short))
        For Each table As String In JetSql.TableNames(db)
            For Each fk As ForeignKey In ForeignKeysOf(db, table)
                For k As Integer = 0 To fk.Columns.Count - 1
                    Dim row As DataRow = dt.NewRow()
                    row("PK_TABLE_NAME") = fk.Table
                    row("PK_COLUMN_NAME") = fk.Columns(k)
                    row("FK_TABLE_NAME") = fk.ForeignTable
                    row("FK_COLUMN_NAME") = fk.ForeignColumns(k)
                    row("ORDINAL") = k + 1
                    row("UPDATE_RULE") = If(fk.OnUpdate = "NO ACTION", "NO ACTION", fk.OnUpdate)
                    row("DELETE_RULE") = If(fk.OnDelete = "NO ACTION", "NO ACTION", fk.OnDelete)
                    ' The referenced key is always named PrimaryKey here, whereas Jet reports the
                    ' name of the index the relation actually uses.
                    row("PK_NAME") = "PrimaryKey"
                    row("FK_NAME") = fk.Name
                    row("DEFERRABILITY") = CShort(3)
                    dt.Rows.Add(row)
                Next
            Next
        Next
        Return dt
    End Function

    Friend Function Indexes(db As SQLiteConnection) As DataTable
        Dim dt As DataTable = NewTable("Indexes", "TABLE_CATALOG", GetType(String), "TABLE_SCHEMA", GetType(String), "TABLE_NAME", GetType(String),
                                      "INDEX_CATALOG", GetType(String), "INDEX_SCHEMA", GetType(String), "INDEX_NAME", GetType(String),
                                      "PRIMARY_KEY", GetType(Boolean), "UNIQUE", GetType(Boolean), "CLUSTERED", GetType(Boolean),
                                      "TYPE", GetType(Integer), "FILL_FACTOR", GetType(Integer), "INITIAL_SIZE", GetType(Integer),
                                      "NULLS", GetType(Integer), "SORT_BOOKMARKS", GetType(Boolean), "AUTO_UPDATE", GetType(Boolean),
                                      "NULL_COLLATION", GetType(Integer), "ORDINAL_POSITION", GetType(Long), "COLUMN_NAME", GetType(String),
                                      "COLUMN_GUID", GetType(Guid), "COLUMN_PROPID", GetType(Long), "COLLATION", GetType(Short),
                                      "CARDINALITY", GetType(Decimal), "PAGES", GetType(Integer), "FILTER_CONDITION", GetType(String),
                                      "INTEGRATED", GetType(Boolean))
        For Each table As String In JetSql.TableNames(db)
            For Each ix As IndexInfo In IndexesOf(db, table)
                For k As Integer = 0 To ix.Columns.Count - 1
                    Dim row As DataRow = dt.NewRow()
                    row("TABLE_NAME") = table
                    row("INDEX_NAME") = ix.Name
                    row("PRIMARY_KEY") = ix.Primary
                    row("UNIQUE") = ix.Unique
                    row("CLUSTERED") = False
                    row("TYPE") = 1
                    row("NULLS") = 1
                    row("ORDINAL_POSITION") = k + 1
                    row("COLUMN_NAME") = ix.Columns(k)
                    ' COLLATION is always 1 (ascending), even for a column indexed DESC, which OLE
                    ' DB would report as 2.
                    row("COLLATION") = CShort(1)
                    dt.Rows.Add(row)
                Next
            Next
        Next
        Return dt
    End Function

    Friend Class IndexInfo
        Public Name As String
        Public Primary As Boolean
        Public Unique As Boolean
        Public Columns As New List(Of String)
    End Class

    ''' <summary>The indexes of a table; the primary key is the index "PrimaryKey", as Jet names it.</summary>
    Friend Function IndexesOf(db As SQLiteConnection, table As String) As List(Of IndexInfo)
        Dim list As New List(Of IndexInfo)
        Dim cols As List(Of ColumnInfo) = ColumnsOf(db, table)
        Dim rowidPk As ColumnInfo = cols.FirstOrDefault(Function(c) c.AutoIncrement)
        If rowidPk IsNot Nothing Then list.Add(New IndexInfo With {.Name = "PrimaryKey", .Primary = True, .Unique = True, .Columns = New List(Of String) From {rowidPk.Name}})
        Dim found As New List(Of IndexInfo)
        Using cmd As New SQLiteCommand("PRAGMA index_list([" & table & "])", db)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim origin As String = Convert.ToString(r("origin"))
                    ' The index of a UNIQUE constraint comes back under the name SQLite generated
                    ' for it, starting with sqlite_autoindex_, not under a name Jet would give it.
                    found.Add(New IndexInfo With {.Name = If(origin = "pk", "PrimaryKey", CStr(r("name"))), .Primary = origin = "pk",
                                                  .Unique = Convert.ToInt32(r("unique")) <> 0, .Columns = New List(Of String) From {CStr(r("name"))}})
                End While
            End Using
        End Using
        For Each ix As IndexInfo In found
            Dim sqliteName As String = ix.Columns(0)
            ix.Columns.Clear()
            Using cmd As New SQLiteCommand("PRAGMA index_info([" & sqliteName & "])", db)
                Using r = cmd.ExecuteReader()
                    While r.Read() : ix.Columns.Add(Convert.ToString(r("name"))) : End While
                End Using
            End Using
            list.Add(ix)
        Next
        Return list
    End Function

End Module
