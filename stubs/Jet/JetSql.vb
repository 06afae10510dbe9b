' Stands in for the Jet database engine (Microsoft.Jet.OLEDB.4.0 / ACE): a Jet data file is an SQLite
' file here, opened through System.Data.SQLite, and the Jet SQL that the callers write is translated
' to SQLite's dialect. A database password is accepted and ignored.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Jet SQL is split into tokens, rewritten token by token into SQLite SQL and run on an SQLite
''' connection. ALTER TABLE forms that SQLite lacks are carried out by copying the table into a new
''' one. Several Jet results are only approximated; the notes below mark where they differ.
''' </summary>
Friend Module JetSql

    ''' <summary>Reads the file name (Data Source) out of a Jet connection string.</summary>
    Friend Function DataSourceOf(connectionString As String) As String
        Dim b As New Common.DbConnectionStringBuilder()
        Try
            b.ConnectionString = connectionString
        Catch ex As ArgumentException
            Return ""
        End Try
        For Each k As String In New String() {"Data Source", "DataSource", "DBQ", "File Name"}
            If b.ContainsKey(k) Then Return NativePath(CStr(b(k)))
        Next
        Return ""
    End Function

    Friend Function NativePath(p As String) As String
        If p Is Nothing Then Return ""
        p = p.Trim().Trim(""""c)
        If Path.DirectorySeparatorChar = "/"c Then p = p.Replace("\", "/")
        Return p
    End Function

    ''' <summary>Opens the data file named by a Jet connection string; a missing file is an error, as with Jet.</summary>
    Friend Function Open(connectionString As String) As SQLiteConnection
        Dim file As String = DataSourceOf(connectionString)
        If String.IsNullOrEmpty(file) Then Throw New Exception("No Data Source in the connection string.")
        Return OpenFile(file, False)
    End Function

    Friend Function OpenFile(file As String, create As Boolean) As SQLiteConnection
        If Not create AndAlso Not IO.File.Exists(file) Then
            ' A missing file raises a FileNotFoundException here, whereas Jet through OleDb
            ' reports it as an OleDbException.
            Throw New FileNotFoundException("Could not find file '" & file & "'.", file)
        End If
        Dim c As New SQLiteConnection("Data Source=" & file & ";Pooling=False;FailIfMissing=" & (Not create).ToString())
        c.Open()
        c.BindFunction(New SQLiteFunctionAttribute("NOW", 0, FunctionType.Scalar), New JetNow())
        c.BindFunction(New SQLiteFunctionAttribute("DATE", 0, FunctionType.Scalar), New JetDate())
        Return c
    End Function

    Private Class JetNow
        Inherits SQLiteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' Gives text in the form yyyy-MM-dd HH:mm:ss, while Jet's Now() gives a Date/Time
            ' value.
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

    Private Class JetDate
        Inherits SQLiteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' Gives today at midnight as text, while Jet's Date() gives a Date/Time value.
            Return DateTime.Today.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

#Region "Tokens"

    Friend Enum Tk
        Space
        Str
        Ident
        DateLit
        Word
        Num
        Param
        Sym
    End Enum

    Friend Structure Token
        Public Kind As Tk
        Public Text As String
        Public Sub New(k As Tk, t As String)
            Kind = k : Text = t
        End Sub
        Public Function IsWord(w As String) As Boolean
            Return Kind = Tk.Word AndAlso String.Equals(Text, w, StringComparison.OrdinalIgnoreCase)
        End Function
        Public Function Name() As String
            If Kind = Tk.Ident Then Return Text.Substring(1, Text.Length - 2)
            If Kind = Tk.Str AndAlso Text.StartsWith("""") Then Return Text.Substring(1, Text.Length - 2)
            Return Text
        End Function
    End Structure

    Friend Function Tokenize(sql As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            Dim j As Integer = i + 1
            If Char.IsWhiteSpace(c) Then
                While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j)) : j += 1 : End While
                list.Add(New Token(Tk.Space, " "))
            ElseIf c = "'"c OrElse c = """"c Then
                While j < sql.Length
                    If sql(j) = c Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = c Then j += 2 : Continue While
                        j += 1 : Exit While
                    End If
                    j += 1
                End While
                list.Add(New Token(Tk.Str, sql.Substring(i, j - i)))
            ElseIf c = "["c Then
                While j < sql.Length AndAlso sql(j) <> "]"c : j += 1 : End While
                j = Math.Min(j + 1, sql.Length)
                list.Add(New Token(Tk.Ident, sql.Substring(i, j - i)))
            ElseIf c = "`"c Then
                While j < sql.Length AndAlso sql(j) <> "`"c : j += 1 : End While
                j = Math.Min(j + 1, sql.Length)
                list.Add(New Token(Tk.Ident, "[" & sql.Substring(i + 1, j - i - 2) & "]"))
            ElseIf c = "#"c AndAlso sql.IndexOf("#"c, j) > j Then
                j = sql.IndexOf("#"c, j) + 1
                list.Add(New Token(Tk.DateLit, sql.Substring(i + 1, j - i - 2)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c OrElse sql(j) = "$"c) : j += 1 : End While
                list.Add(New Token(Tk.Word, sql.Substring(i, j - i)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso j < sql.Length AndAlso Char.IsDigit(sql(j))) Then
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                list.Add(New Token(Tk.Num, sql.Substring(i, j - i)))
            ElseIf c = "@"c AndAlso sql.Length >= i + 10 AndAlso sql.Substring(i, 10).Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase) Then
                j = i + 10
                list.Add(New Token(Tk.Word, "last_insert_rowid()"))
            ElseIf c = "?"c Then
                list.Add(New Token(Tk.Param, "?"))
            ElseIf c = "@"c AndAlso j < sql.Length AndAlso (Char.IsLetter(sql(j)) OrElse sql(j) = "_"c) Then
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c) : j += 1 : End While
                list.Add(New Token(Tk.Param, "?"))
            ElseIf (c = "<"c OrElse c = ">"c OrElse c = "!"c OrElse c = "|"c) AndAlso j < sql.Length AndAlso "=>|".IndexOf(sql(j)) >= 0 Then
                j += 1
                list.Add(New Token(Tk.Sym, sql.Substring(i, 2)))
            Else
                list.Add(New Token(Tk.Sym, c.ToString()))
            End If
            i = j
        End While
        Return list
    End Function

    ''' <summary>The tokens without the blanks.</summary>
    Friend Function Solid(tokens As List(Of Token)) As List(Of Token)
        Return tokens.Where(Function(t) t.Kind <> Tk.Space).ToList()
    End Function

    Friend Function Join(tokens As IEnumerable(Of Token)) As String
        Dim sb As New StringBuilder()
        For Each t As Token In tokens
            If t.Kind = Tk.DateLit Then
                sb.Append(DateLiteral(t.Text))
            Else
                sb.Append(t.Text)
            End If
        Next
        Return sb.ToString()
    End Function

    Friend Function DateLiteral(text As String) As String
        Dim d As DateTime
        If Not TryJetDate(text, d) Then
            ' An unreadable #…# literal goes through as a plain quoted string here, whereas Jet
            ' rejects it as a syntax error in the date.
            Return "'" & text.Replace("'", "''") & "'"
        End If
        Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
    End Function

    ''' <summary>Text read as a Jet Date/Time: a time without a date falls on Jet's day zero, 30 Dec 1899.</summary>
    Friend Function TryJetDate(text As String, ByRef d As DateTime) As Boolean
        If Not DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, d) AndAlso
           Not DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, d) Then Return False
        If d.Date = DateTime.MinValue Then d = New DateTime(1899, 12, 30).Add(d.TimeOfDay)
        Return True
    End Function

    ''' <summary>Splits a batch at its top-level semicolons.</summary>
    Friend Function SplitStatements(sql As String) As List(Of List(Of Token))
        Dim result As New List(Of List(Of Token))
        Dim cur As New List(Of Token)
        For Each t As Token In Tokenize(sql)
            If t.Kind = Tk.Sym AndAlso t.Text = ";" Then
                If Solid(cur).Count > 0 Then result.Add(cur)
                cur = New List(Of Token)
            Else
                cur.Add(t)
            End If
        Next
        If Solid(cur).Count > 0 Then result.Add(cur)
        Return result
    End Function

#End Region

#Region "Translation"

    Private ReadOnly TypeMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"YESNO", "BIT"}, {"LOGICAL", "BIT"}, {"LOGICAL1", "BIT"}, {"BOOLEAN", "BIT"},
        {"MEMO", "TEXT"}, {"LONGTEXT", "TEXT"}, {"LONGCHAR", "TEXT"}, {"NOTE", "TEXT"}, {"NTEXT", "TEXT"},
        {"LONG", "INT"}, {"INTEGER", "INT"}, {"INTEGER4", "INT"}, {"INT4", "INT"},
        {"SHORT", "SMALLINT"}, {"INTEGER2", "SMALLINT"},
        {"BYTE", "TINYINT"}, {"INTEGER1", "TINYINT"},
        {"SINGLE", "SINGLE"}, {"REAL", "SINGLE"}, {"FLOAT4", "SINGLE"}, {"IEEESINGLE", "SINGLE"},
        {"NUMBER", "DOUBLE"}, {"FLOAT8", "DOUBLE"}, {"IEEEDOUBLE", "DOUBLE"},
        {"CURRENCY", "MONEY"}, {"DATE", "DATETIME"}, {"TIME", "DATETIME"}, {"TIMESTAMP", "DATETIME"},
        {"GUID", "GUID"}, {"UNIQUEIDENTIFIER", "GUID"},
        {"OLEOBJECT", "BLOB"}, {"LONGBINARY", "BLOB"}, {"GENERAL", "BLOB"}, {"IMAGE", "BLOB"},
        {"STRING", "VARCHAR"}, {"ALPHANUMERIC", "VARCHAR"}}

    Private ReadOnly TextTypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"TEXT", "VARCHAR", "CHAR", "NVARCHAR", "NCHAR"}

    Private ReadOnly CounterTypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"COUNTER", "AUTOINCREMENT", "IDENTITY"}

    Private ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "ADD", "COLUMN", "TABLE", "ALTER", "CREATE", "CONSTRAINT", "KEY", "PRIMARY", "FOREIGN", "NOT", "NULL", "DEFAULT",
        "REFERENCES", "UNIQUE", "DROP", "ON", "INDEX"}

    ''' <summary>
    ''' Translates one Jet statement to SQLite: #dates#, &amp; (and + beside text) concatenation,
    ''' UPDATE … INNER JOIN, DISTINCTROW, TOP n, Jet type names in DDL (text columns compare
    ''' without case), COUNTER columns, and ? or @name parameters (bound by position).
    ''' </summary>
    Friend Function Translate(stmt As List(Of Token)) As String
        stmt = UpdateJoin(stmt)
        Dim s As List(Of Token) = Solid(stmt)
        If s.Count = 0 Then Return ""
        Dim isDdl As Boolean = (s(0).IsWord("CREATE") AndAlso s.Count > 1 AndAlso s(1).IsWord("TABLE")) OrElse s(0).IsWord("ALTER")
        Dim isIndexDdl As Boolean = (s(0).IsWord("CREATE") OrElse s(0).IsWord("DROP")) AndAlso s.Any(Function(t) t.IsWord("INDEX"))
        Dim outp As New List(Of Token)
        Dim limit As String = Nothing
        Dim i As Integer = 0
        Dim depth As Integer = 0
        While i < stmt.Count
            Dim t As Token = stmt(i)
            Dim prev As Token = LastSolid(outp, 0)
            Dim prev2 As Token = LastSolid(outp, 1)
            If t.Kind = Tk.Sym AndAlso t.Text = "(" Then depth += 1
            If t.Kind = Tk.Sym AndAlso t.Text = ")" Then depth -= 1
            If t.Kind = Tk.Sym AndAlso t.Text = "&" Then
                ' Jet's & reads Null as an empty string, so "ab" & Null gives "ab". SQLite's ||
                ' gives NULL when either side is NULL, so here the same expression comes out NULL.
                outp.Add(New Token(Tk.Sym, "||"))
            ElseIf t.Kind = Tk.Sym AndAlso t.Text = "+" AndAlso (prev.Kind = Tk.Str OrElse (NextSolid(stmt, i + 1) > 0 AndAlso stmt(NextSolid(stmt, i + 1)).Kind = Tk.Str)) Then
                ' Jet's + joins text to text.
                outp.Add(New Token(Tk.Sym, "||"))
            ElseIf t.Kind = Tk.Sym AndAlso t.Text = "\" Then
                ' Jet's integer division; SQLite divides integers as integers.
                outp.Add(New Token(Tk.Sym, "/"))
            ElseIf t.IsWord("MOD") Then
                outp.Add(New Token(Tk.Sym, "%"))
            ElseIf t.IsWord("DISTINCTROW") Then
                ' Jet's DISTINCTROW drops duplicate source records, not duplicate output rows.
                ' SQLite's DISTINCT compares only the selected columns, so queries over joins can
                ' return fewer rows here than under Jet.
                outp.Add(New Token(Tk.Word, "DISTINCT"))
            ElseIf t.IsWord("TOP") AndAlso limit Is Nothing AndAlso depth = 0 AndAlso (prev.IsWord("SELECT") OrElse prev.IsWord("DISTINCT")) Then
                Dim n As Integer = NextSolid(stmt, i + 1)
                If n >= 0 AndAlso stmt(n).Kind = Tk.Num Then
                    ' Jet's TOP n with ORDER BY also returns every row tied with the last one.
                    ' SQLite's LIMIT n stops at exactly n rows.
                    limit = stmt(n).Text
                    i = n + 1
                    Dim p As Integer = NextSolid(stmt, i)
                    ' PERCENT is dropped, so TOP 10 PERCENT returns 10 rows here instead of a
                    ' tenth of the rows as in Jet.
                    If p >= 0 AndAlso stmt(p).IsWord("PERCENT") Then i = p + 1
                    Continue While
                End If
                outp.Add(t)
            ElseIf isIndexDdl AndAlso t.IsWord("WITH") Then
                ' Everything from WITH on is dropped. Index options such as WITH PRIMARY or WITH
                ' DISALLOW NULL, which Jet enforces, therefore have no effect here.
                Exit While
            ElseIf isIndexDdl AndAlso s(0).IsWord("DROP") AndAlso t.IsWord("ON") Then
                Exit While
            ElseIf isDdl AndAlso t.IsWord("WITH") AndAlso NextSolid(stmt, i + 1) >= 0 AndAlso
                   (stmt(NextSolid(stmt, i + 1)).IsWord("COMPRESSION") OrElse stmt(NextSolid(stmt, i + 1)).IsWord("COMP")) Then
                i = NextSolid(stmt, i + 1) + 1
                Continue While
            ElseIf isDdl AndAlso t.Kind = Tk.Word AndAlso IsTypePosition(prev, prev2) Then
                If CounterTypes.Contains(t.Text) Then
                    outp.Add(New Token(Tk.Word, "INTEGER PRIMARY KEY AUTOINCREMENT"))
                    i += 1
                    ' Skip a seed/increment "(1,1)" and a PRIMARY KEY that the column repeats.
                    Dim n As Integer = NextSolid(stmt, i)
                    ' Jet honours a seed and step, so COUNTER(100,5) numbers 100, 105, …. Here
                    ' both are discarded and SQLite's AUTOINCREMENT starts at 1 and steps by 1.
                    If n >= 0 AndAlso stmt(n).Text = "(" Then
                        While n < stmt.Count AndAlso stmt(n).Text <> ")" : n += 1 : End While
                        i = n + 1
                        n = NextSolid(stmt, i)
                    End If
                    If n >= 0 AndAlso stmt(n).IsWord("CONSTRAINT") Then
                        Dim m As Integer = NextSolid(stmt, NextSolid(stmt, n + 1) + 1)
                        If m >= 0 AndAlso stmt(m).IsWord("PRIMARY") Then n = m
                    End If
                    If n >= 0 AndAlso stmt(n).IsWord("PRIMARY") Then i = NextSolid(stmt, n + 1) + 1
                    Continue While
                End If
                Dim mapped As String = Nothing
                outp.Add(If(TypeMap.TryGetValue(t.Text, mapped), New Token(Tk.Word, mapped), t))
                If TextTypes.Contains(outp(outp.Count - 1).Text) Then
                    ' Jet compares text without case: the column takes SQLite's NOCASE, after its size.
                    Dim n As Integer = NextSolid(stmt, i + 1)
                    If n >= 0 AndAlso stmt(n).Text = "(" Then
                        While stmt(n).Text <> ")" : n += 1 : End While
                        outp.AddRange(stmt.GetRange(i + 1, n - i))
                        i = n
                    End If
                    ' SQLite's NOCASE folds only the ASCII letters A–Z. Letters outside ASCII,
                    ' which Jet compares without regard to case, still compare case-sensitively
                    ' here.
                    outp.Add(New Token(Tk.Word, " COLLATE NOCASE"))
                End If
            Else
                outp.Add(t)
            End If
            i += 1
        End While
        Dim sql As String = Join(outp).Trim()
        If limit IsNot Nothing Then sql &= " LIMIT " & limit
        Return sql
    End Function

    ''' <summary>
    ''' Jet's UPDATE a INNER JOIN b ON cond SET a.x = … [WHERE w] in SQLite's form (3.33+):
    ''' UPDATE a SET x = … FROM b WHERE (cond) [AND (w)]; SQLite also names the columns to set
    ''' without their table (UPDATE t AS a SET a.x = …). Other statements come back unchanged.
    ''' </summary>
    Private Function UpdateJoin(stmt As List(Of Token)) As List(Of Token)
        Dim s As List(Of Token) = Solid(stmt)
        If s.Count = 0 OrElse Not s(0).IsWord("UPDATE") Then Return stmt
        Dim joinAt As Integer = -1, onAt As Integer = -1, setAt As Integer = -1, whereAt As Integer = stmt.Count
        Dim depth As Integer = 0
        For k As Integer = 0 To stmt.Count - 1
            If stmt(k).Text = "(" Then depth += 1
            If stmt(k).Text = ")" Then depth -= 1
            If depth <> 0 Then Continue For
            If setAt < 0 AndAlso joinAt < 0 AndAlso stmt(k).IsWord("JOIN") Then
                joinAt = k
            ElseIf setAt < 0 AndAlso joinAt >= 0 AndAlso onAt < 0 AndAlso stmt(k).IsWord("ON") Then
                onAt = k
            ElseIf setAt < 0 AndAlso stmt(k).IsWord("SET") Then
                setAt = k
            ElseIf setAt >= 0 AndAlso whereAt = stmt.Count AndAlso stmt(k).IsWord("WHERE") Then
                whereAt = k
            End If
        Next
        If setAt < 0 OrElse (joinAt >= 0 AndAlso onAt < 0) Then Return stmt
        Dim headEnd As Integer = setAt
        If joinAt >= 0 Then
            Dim kind As Integer = joinAt - 1
            While stmt(kind).Kind = Tk.Space : kind -= 1 : End While
            If stmt(kind).IsWord("LEFT") OrElse stmt(kind).IsWord("RIGHT") Then Return stmt
            headEnd = If(stmt(kind).IsWord("INNER"), kind, joinAt)
        End If
        Dim outp As New List(Of Token)(stmt.Take(headEnd))
        outp.Add(stmt(setAt))
        Dim itemStart As Boolean = True
        depth = 0
        For k As Integer = setAt + 1 To whereAt - 1
            Dim t As Token = stmt(k)
            If itemStart AndAlso t.Kind <> Tk.Space Then
                itemStart = False
                Dim dot As Integer = NextSolid(stmt, k + 1)
                If dot > 0 AndAlso stmt(dot).Text = "." Then k = dot : Continue For
            End If
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            If depth = 0 AndAlso t.Text = "," Then itemStart = True
            outp.Add(t)
        Next
        If joinAt < 0 Then
            outp.AddRange(stmt.Skip(whereAt))
            Return outp
        End If
        outp.AddRange(Tokenize(" FROM "))
        outp.AddRange(stmt.Skip(joinAt + 1).Take(onAt - joinAt - 1))
        outp.AddRange(Tokenize(" WHERE ("))
        outp.AddRange(stmt.Skip(onAt + 1).Take(setAt - onAt - 1))
        outp.AddRange(Tokenize(")"))
        If whereAt < stmt.Count Then
            outp.AddRange(Tokenize(" AND ("))
            outp.AddRange(stmt.Skip(whereAt + 1))
            outp.AddRange(Tokenize(")"))
        End If
        Return outp
    End Function

    Private Function IsTypePosition(prev As Token, prev2 As Token) As Boolean
        If prev.Kind <> Tk.Ident AndAlso Not (prev.Kind = Tk.Word AndAlso Not Keywords.Contains(prev.Text)) AndAlso
           Not (prev.Kind = Tk.Str AndAlso prev.Text.StartsWith("""")) Then Return False
        Return (prev2.Kind = Tk.Sym AndAlso (prev2.Text = "(" OrElse prev2.Text = ",")) OrElse prev2.IsWord("COLUMN") OrElse prev2.IsWord("ADD")
    End Function

    Private Function LastSolid(list As List(Of Token), skip As Integer) As Token
        For k As Integer = list.Count - 1 To 0 Step -1
            If list(k).Kind <> Tk.Space Then
                If skip = 0 Then Return list(k)
                skip -= 1
            End If
        Next
        Return New Token(Tk.Space, "")
    End Function

    Friend Function NextSolid(list As List(Of Token), from As Integer) As Integer
        For k As Integer = from To list.Count - 1
            If list(k).Kind <> Tk.Space Then Return k
        Next
        Return -1
    End Function

    Friend Function CountParams(stmt As List(Of Token)) As Integer
        Return stmt.Where(Function(t) t.Kind = Tk.Param).Count()
    End Function

#End Region

#Region "Execution"

    ''' <summary>
    ''' Runs a Jet batch on an open SQLite connection: each statement is translated and given its
    ''' share of the positional parameters. ALTER TABLE forms that SQLite lacks (ALTER COLUMN, ADD
    ''' PRIMARY KEY, ADD CONSTRAINT, a NOT NULL column added to a table with rows) rebuild the table.
    ''' The last statement's reader is returned when asked for, otherwise the rows affected.
    ''' </summary>
    Friend Function Run(conn As SQLiteConnection, tx As SQLiteTransaction, sql As String, params As IList(Of Object),
                        wantReader As Boolean, behavior As CommandBehavior, ByRef reader As SQLiteDataReader) As Integer
        Dim stmts As List(Of List(Of Token)) = SplitStatements(sql)
        Dim affected As Integer = 0
        Dim used As Integer = 0
        For n As Integer = 0 To stmts.Count - 1
            Dim stmt As List(Of Token) = stmts(n)
            If AlterByRebuild(conn, tx, stmt) Then Continue For
            Dim cmd As New SQLiteCommand(Translate(stmt), conn, tx)
            Dim pc As Integer = CountParams(stmt)
            For k As Integer = 0 To pc - 1
                Dim v As Object = If(params IsNot Nothing AndAlso used + k < params.Count, params(used + k), DBNull.Value)
                Dim p As New SQLiteParameter()
                p.Value = If(v Is Nothing, DBNull.Value, v)
                If TypeOf v Is Boolean Then p.DbType = DbType.Boolean
                cmd.Parameters.Add(p)
            Next
            used += pc
            Try
                If wantReader AndAlso n = stmts.Count - 1 Then
                    reader = cmd.ExecuteReader(behavior)
                    Return reader.RecordsAffected
                End If
                affected += Math.Max(0, cmd.ExecuteNonQuery())
                Dim written As List(Of Token) = Solid(stmt)
                If written.Count > 2 AndAlso (written(0).IsWord("INSERT") OrElse written(0).IsWord("UPDATE")) Then YesNoNullsToNo(conn, tx, written(If(written(0).IsWord("INSERT"), 2, 1)).Name())
            Catch ex As SQLiteException
                Throw New OleDb.OleDbException(ex)
            Finally
                If Not (wantReader AndAlso n = stmts.Count - 1) Then cmd.Dispose()
            End Try
        Next
        Return affected
    End Function

    Private Function AlterByRebuild(conn As SQLiteConnection, tx As SQLiteTransaction, stmt As List(Of Token)) As Boolean
        Dim s As List(Of Token) = Solid(stmt)
        If s.Count < 5 OrElse Not s(0).IsWord("ALTER") OrElse Not s(1).IsWord("TABLE") Then Return False
        Dim table As String = s(2).Name()
        If s(3).IsWord("ALTER") Then
            ' ALTER TABLE t ALTER [COLUMN] c newtype...
            Dim k As Integer = If(s(4).IsWord("COLUMN"), 5, 4)
            Dim col As String = s(k).Name()
            Dim def As String = Translate(Tokenize("ALTER TABLE x ADD COLUMN " & Join(stmt.Skip(stmt.IndexOf(s(k))))))
            def = def.Substring("ALTER TABLE x ADD COLUMN ".Length)
            Rebuild(conn, tx, table, Sub(items)
                                         For m As Integer = 0 To items.Count - 1
                                             If String.Equals(ItemName(items(m)), col, StringComparison.OrdinalIgnoreCase) Then items(m) = def
                                         Next
                                     End Sub)
            Return True
        End If
        If Not s(3).IsWord("ADD") Then Return False
        If s.Any(Function(t) t.IsWord("NOT")) AndAlso Not s.Any(Function(t) t.IsWord("DEFAULT")) AndAlso
           Scalar(conn, tx, "SELECT 1 FROM [" & table & "] LIMIT 1") IsNot Nothing Then
            ' Jet adds a required column to a table that has rows (they hold Null until set); SQLite
            ' refuses, so the column comes in holding '' and a rebuild then makes it required.
            Dim col As String = s(If(s(4).IsWord("COLUMN"), 5, 4)).Name()
            Exec(conn, tx, Translate(stmt) & " DEFAULT ''")
            Rebuild(conn, tx, table, Sub(items)
                                         For m As Integer = 0 To items.Count - 1
                                             If String.Equals(ItemName(items(m)), col, StringComparison.OrdinalIgnoreCase) Then items(m) = items(m).Replace(" DEFAULT ''", "")
                                         Next
                                     End Sub)
            Return True
        End If
        Dim c As Integer = 4
        If s(4).IsWord("CONSTRAINT") Then c = 6
        If c >= s.Count OrElse Not (s(c).IsWord("PRIMARY") OrElse s(c).IsWord("FOREIGN") OrElse s(c).IsWord("UNIQUE")) Then Return False
        Dim clause As String = Translate(stmt.Skip(stmt.IndexOf(s(3)) + 1).ToList())
        Dim pkCols As New List(Of String)
        If s(c).IsWord("PRIMARY") Then
            For m As Integer = c + 3 To s.Count - 1
                If s(m).Text = ")" Then Exit For
                If s(m).Text <> "," Then pkCols.Add(s(m).Name())
            Next
        End If
        Rebuild(conn, tx, table, Sub(items)
                                     If pkCols.Count > 0 Then
                                         items.RemoveAll(Function(it) Tokenize(it).Where(Function(t) t.Kind <> Tk.Space).Take(3).Any(Function(t) t.IsWord("PRIMARY")))
                                         For m As Integer = 0 To items.Count - 1
                                             ' Jet refuses a key over a column holding Null, so the key's columns become NOT NULL.
                                             If pkCols.Contains(ItemName(items(m)), StringComparer.OrdinalIgnoreCase) AndAlso
                                                items(m).IndexOf("NOT NULL", StringComparison.OrdinalIgnoreCase) < 0 Then items(m) &= " NOT NULL"
                                         Next
                                     End If
                                     items.Add(clause)
                                 End Sub)
        Return True
    End Function

    Private Function ItemName(item As String) As String
        Dim s As List(Of Token) = Solid(Tokenize(item))
        Return If(s.Count > 0, s(0).Name(), "")
    End Function

    ''' <summary>Recreates a table under a changed definition, keeping its rows and indexes.</summary>
    Friend Sub Rebuild(conn As SQLiteConnection, tx As SQLiteTransaction, table As String, change As Action(Of List(Of String)))
        Dim createSql As String = CStr(Scalar(conn, tx, "SELECT sql FROM sqlite_master WHERE type='table' AND name=? COLLATE NOCASE", table))
        If createSql Is Nothing Then Throw New OleDb.OleDbException("The table '" & table & "' does not exist.", -2147217865)
        Dim indexSql As New List(Of String)
        Using cmd As New SQLiteCommand("SELECT sql FROM sqlite_master WHERE type='index' AND sql IS NOT NULL AND tbl_name=? COLLATE NOCASE", conn, tx)
            cmd.Parameters.Add(New SQLiteParameter() With {.Value = table})
            Using r = cmd.ExecuteReader()
                While r.Read() : indexSql.Add(r.GetString(0)) : End While
            End Using
        End Using
        Dim oldCols As List(Of String) = ColumnNames(conn, tx, table)
        Dim open As Integer = createSql.IndexOf("("c)
        Dim body As String = createSql.Substring(open + 1, createSql.LastIndexOf(")"c) - open - 1)
        Dim items As New List(Of String)
        Dim depth As Integer = 0
        Dim cur As New StringBuilder()
        For Each t As Token In Tokenize(body)
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            If depth = 0 AndAlso t.Kind = Tk.Sym AndAlso t.Text = "," Then
                items.Add(cur.ToString().Trim()) : cur.Clear()
            Else
                cur.Append(t.Text)
            End If
        Next
        If cur.ToString().Trim().Length > 0 Then items.Add(cur.ToString().Trim())
        change(items)
        Dim temp As String = table & "__jet_rebuild"
        Exec(conn, tx, "CREATE TABLE [" & temp & "] (" & String.Join(", ", items) & ")")
        Dim newCols As List(Of String) = ColumnNames(conn, tx, temp)
        Dim copy As String = String.Join(", ", newCols.Where(Function(n) oldCols.Contains(n, StringComparer.OrdinalIgnoreCase)).Select(Function(n) "[" & n & "]"))
        Try
            Exec(conn, tx, "INSERT INTO [" & temp & "] (" & copy & ") SELECT " & copy & " FROM [" & table & "]")
        Catch ex As SQLiteException
            Exec(conn, tx, "DROP TABLE [" & temp & "]")
            Throw
        End Try
        Exec(conn, tx, "DROP TABLE [" & table & "]")
        Exec(conn, tx, "ALTER TABLE [" & temp & "] RENAME TO [" & table & "]")
        For Each ix As String In indexSql
            Exec(conn, tx, ix)
        Next
    End Sub

    Friend Function ColumnNames(conn As SQLiteConnection, tx As SQLiteTransaction, table As String) As List(Of String)
        Dim cols As New List(Of String)
        Using cmd As New SQLiteCommand("PRAGMA table_info([" & table & "])", conn, tx)
            Using r = cmd.ExecuteReader()
                While r.Read() : cols.Add(CStr(r("name"))) : End While
            End Using
        End Using
        Return cols
    End Function

    Friend Sub Exec(conn As SQLiteConnection, tx As SQLiteTransaction, sql As String)
        Using cmd As New SQLiteCommand(sql, conn, tx)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Jet keeps no Null in a Yes/No column: after a write to the table, a Null in a BIT column is stored as No.</summary>
    Friend Sub YesNoNullsToNo(conn As SQLiteConnection, tx As SQLiteTransaction, table As String)
        Dim sets As Object = Scalar(conn, tx, "SELECT group_concat('[' || name || '] = IFNULL([' || name || '], 0)', ', ') || ' WHERE ' || group_concat('[' || name || '] IS NULL', ' OR ') " &
                                    "FROM pragma_table_info(?) WHERE type = 'BIT' COLLATE NOCASE", table)
        If sets IsNot Nothing Then Exec(conn, tx, "UPDATE [" & table & "] SET " & CStr(sets))
    End Sub

    Friend Function Scalar(conn As SQLiteConnection, tx As SQLiteTransaction, sql As String, ParamArray values() As Object) As Object
        Using cmd As New SQLiteCommand(sql, conn, tx)
            For Each v As Object In values
                cmd.Parameters.Add(New SQLiteParameter() With {.Value = v})
            Next
            Dim o As Object = cmd.ExecuteScalar()
            Return If(TypeOf o Is DBNull, Nothing, o)
        End Using
    End Function

    ''' <summary>The tables of the file (not SQLite's own), in name order.</summary>
    Friend Function TableNames(conn As SQLiteConnection) As List(Of String)
        Dim names As New List(Of String)
        Using cmd As New SQLiteCommand("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' ORDER BY name", conn)
            Using r = cmd.ExecuteReader()
                While r.Read() : names.Add(r.GetString(0)) : End While
            End Using
        End Using
        Return names
    End Function

#End Region

End Module
