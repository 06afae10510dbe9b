' Stands in for DAO (Data Access Objects, DAO.DBEngine): opens a Jet data file and lists, deletes and
' appends its relations, which are the SQLite file's foreign keys (named by their CONSTRAINT). The
' attribute dbRelationDontEnforce is kept as DEFERRABLE INITIALLY DEFERRED on the key.
Namespace DAO

    ''' <summary>
    ''' Database rebuilds Relations from every table's foreign keys and CREATE TABLE text each time
    ''' the property is read, and Relations.Append and Delete change the file by rebuilding the
    ''' foreign table through JetSql, so the connection held by Database must stay open until Close.
    ''' </summary>
    <Flags()> Public Enum RelationAttributeEnum
        dbRelationUnique = 1
        dbRelationDontEnforce = 2
        dbRelationInherited = 4
        dbRelationUpdateCascade = 256
        dbRelationDeleteCascade = 4096
        dbRelationLeft = 16777216
        dbRelationRight = 33554432
    End Enum

    <Runtime.InteropServices.ProgId("DAO.DBEngine.36")>
    Public Class DBEngine
        ''' <summary>Opens the file; the password in Connect (";pwd=…") is ignored.</summary>
        Public Function OpenDatabase(Name As String, Optional Options As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Connect As Object = Nothing) As Database
            ' Options and ReadOnly are ignored too, whereas DAO opens the file exclusive or
            ' read-only when they are True.
            Return New Database(JetSql.OpenFile(JetSql.NativePath(Name), False))
        End Function
    End Class

    Public Class Database
        Private _db As Data.SQLite.SQLiteConnection

        Friend Sub New(db As Data.SQLite.SQLiteConnection)
            _db = db
        End Sub

        Public ReadOnly Property Relations As Relations
            Get
                Dim list As New Relations(Me)
                For Each table As String In JetSql.TableNames(Db)
                    Dim createSql As String = CStr(JetSql.Scalar(Db, Nothing, "SELECT sql FROM sqlite_master WHERE name=? COLLATE NOCASE", table))
                    For Each fk As JetSchema.ForeignKey In JetSchema.ForeignKeysOf(Db, table)
                        Dim rel As New Relation With {.Name = fk.Name, .Table = fk.Table, .ForeignTable = fk.ForeignTable}
                        If fk.OnUpdate = "CASCADE" Then rel.Attributes = rel.Attributes Or RelationAttributeEnum.dbRelationUpdateCascade
                        If fk.OnDelete = "CASCADE" Then rel.Attributes = rel.Attributes Or RelationAttributeEnum.dbRelationDeleteCascade
                        If FindClause(createSql, fk.Name).IndexOf("DEFERRABLE", StringComparison.OrdinalIgnoreCase) >= 0 Then
                            rel.Attributes = rel.Attributes Or RelationAttributeEnum.dbRelationDontEnforce
                        End If
                        For n As Integer = 0 To fk.Columns.Count - 1
                            rel.Fields.Append(New Field With {.Name = fk.Columns(n), .ForeignName = fk.ForeignColumns(n)})
                        Next
                        list.Items.Add(rel)
                    Next
                Next
                Return list
            End Get
        End Property

        Friend ReadOnly Property Db As Data.SQLite.SQLiteConnection
            Get
                If _db Is Nothing Then Throw New InvalidOperationException("The database is closed.")
                Return _db
            End Get
        End Property

        Public Function CreateRelation(Optional Name As Object = Nothing, Optional Table As Object = Nothing, Optional ForeignTable As Object = Nothing, Optional Attributes As Object = Nothing) As Relation
            Return New Relation With {.Name = CStr(Name), .Table = CStr(Table), .ForeignTable = CStr(ForeignTable), .Attributes = If(Attributes Is Nothing, 0, CInt(Attributes))}
        End Function

        Public Sub Close()
            If _db IsNot Nothing Then _db.Dispose()
            _db = Nothing
        End Sub

        ''' <summary>The text of the table item "CONSTRAINT name …" in a CREATE TABLE, or "".</summary>
        Friend Shared Function FindClause(createSql As String, name As String) As String
            If createSql Is Nothing Then Return ""
            Dim items As List(Of String) = SplitItems(createSql)
            Return If(items.FirstOrDefault(Function(it) IsConstraint(it, name)), "")
        End Function

        Friend Shared Function IsConstraint(item As String, name As String) As Boolean
            Dim s As List(Of JetSql.Token) = JetSql.Solid(JetSql.Tokenize(item))
            Return s.Count > 1 AndAlso s(0).IsWord("CONSTRAINT") AndAlso String.Equals(s(1).Name(), name, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function SplitItems(createSql As String) As List(Of String)
            Dim items As New List(Of String)
            Dim open As Integer = createSql.IndexOf("("c)
            Dim depth As Integer = 0
            Dim cur As New Text.StringBuilder()
            For Each t As JetSql.Token In JetSql.Tokenize(createSql.Substring(open + 1, createSql.LastIndexOf(")"c) - open - 1))
                If t.Text = "(" Then depth += 1
                If t.Text = ")" Then depth -= 1
                If depth = 0 AndAlso t.Text = "," AndAlso t.Kind = JetSql.Tk.Sym Then
                    items.Add(cur.ToString()) : cur.Clear()
                Else
                    cur.Append(t.Text)
                End If
            Next
            items.Add(cur.ToString())
            Return items
        End Function
    End Class

    Public Class Relations
        Implements IEnumerable
        Private ReadOnly _owner As Database
        Friend ReadOnly Items As New List(Of Relation)

        Friend Sub New(owner As Database)
            _owner = owner
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Relation
            Get
                ' A name that is not in the collection throws InvalidOperationException here,
                ' where DAO raises its "Item not found in this collection" error.
                If TypeOf Index Is String Then Return Items.First(Function(r) String.Equals(r.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return Items(CInt(Index))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>Drops the foreign key from the foreign table (the table is rebuilt).</summary>
        Public Sub Delete(Name As String)
            Dim rel As Relation = Item(Name)
            JetSql.Rebuild(_owner.Db, Nothing, rel.ForeignTable, Sub(list) list.RemoveAll(Function(it) Database.IsConstraint(it, rel.Name)))
            Items.Remove(rel)
        End Sub

        ''' <summary>Adds the relation as a foreign key of the foreign table (the table is rebuilt).</summary>
        Public Sub Append(Obj As Object)
            Dim rel As Relation = DirectCast(Obj, Relation)
            Dim a As Integer = rel.Attributes
            Dim clause As String = "CONSTRAINT [" & rel.Name & "] FOREIGN KEY (" &
                String.Join(", ", rel.Fields.Items.Select(Function(f) "[" & f.ForeignName & "]")) & ") REFERENCES [" & rel.Table & "] (" &
                String.Join(", ", rel.Fields.Items.Select(Function(f) "[" & f.Name & "]")) & ")" &
                If((a And RelationAttributeEnum.dbRelationUpdateCascade) <> 0, " ON UPDATE CASCADE", "") &
                If((a And RelationAttributeEnum.dbRelationDeleteCascade) <> 0, " ON DELETE CASCADE", "") &
                If((a And RelationAttributeEnum.dbRelationDontEnforce) <> 0, " DEFERRABLE INITIALLY DEFERRED", "")
            JetSql.Rebuild(_owner.Db, Nothing, rel.ForeignTable, Sub(list) list.Add(clause))
            Items.Add(rel)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Relation
        Public Property Name As String = ""
        Public Property Table As String = ""
        Public Property ForeignTable As String = ""
        Public Property Attributes As Integer
        Public ReadOnly Property Fields As New Fields()

        Public Function CreateField(Optional Name As Object = Nothing, Optional Type As Object = Nothing, Optional Size As Object = Nothing) As Field
            ' Type and Size are ignored and the field carries no type, whereas DAO sets both on
            ' the field it creates.
            Return New Field With {.Name = CStr(Name)}
        End Function
    End Class

    Public Class Fields
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of Field)
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                If TypeOf Index Is String Then Return Items.First(Function(f) String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return Items(CInt(Index))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Sub Append(Obj As Object)
            Items.Add(DirectCast(Obj, Field))
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Field
        Public Property Name As String = ""
        Public Property ForeignName As String = ""
    End Class

End Namespace
