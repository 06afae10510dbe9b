' Stands in for ADOX (ADO Extensions for DDL and Security): the catalog of a Jet data file - tables,
' their columns, indexes and keys - read from the SQLite file; appending a column or deleting an index
' changes the file.
Namespace ADOX

    Public Enum DataTypeEnum
        adEmpty = 0
        adTinyInt = 16
        adSmallInt = 2
        adInteger = 3
        adBigInt = 20
        adUnsignedTinyInt = 17
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDecimal = 14
        adNumeric = 131
        adBoolean = 11
        adGUID = 72
        adDate = 7
        adChar = 129
        adVarChar = 200
        adLongVarChar = 201
        adWChar = 130
        adVarWChar = 202
        adLongVarWChar = 203
        adBinary = 128
        adVarBinary = 204
        adLongVarBinary = 205
    End Enum

    <Flags()> Public Enum ColumnAttributesEnum
        adColFixed = 1
        adColNullable = 2
    End Enum

    Public Enum KeyTypeEnum
        adKeyPrimary = 1
        adKeyForeign = 2
        adKeyUnique = 3
    End Enum

    ''' <summary>A list by name (any case) or ordinal, as the ADOX collections are.</summary>
    Public Class Collection(Of T As Named)
        Implements IEnumerable
        Protected ReadOnly Items As New List(Of T)
        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                If TypeOf Index Is String Then
                    Dim found As T = Items.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New Runtime.InteropServices.COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", &H800A0CC1)
                    Return found
                End If
                ' An ordinal outside the list throws the List's ArgumentOutOfRangeException here,
                ' unlike ADOX, which raises the same COM error as for an unknown name.
                Return Items(CInt(Index))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Friend Sub Add(x As T)
            Items.Add(x)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class Named
        Public Property Name As String = ""
    End Class

    <Runtime.InteropServices.ProgId("ADOX.Catalog")>
    Public Class Catalog
        Private _conn As ADODB.ConnectionClass

        ''' <summary>An open ADODB connection, or a connection string to open one.</summary>
        Public Property ActiveConnection As Object
            Get
                Return _conn
            End Get
            Set(value As Object)
                If TypeOf value Is String Then
                    _conn = New ADODB.ConnectionClass()
                    _conn.Open(CStr(value))
                Else
                    _conn = DirectCast(value, ADODB.ConnectionClass)
                End If
            End Set
        End Property

        Friend ReadOnly Property Db As Data.SQLite.SQLiteConnection
            Get
                Return _conn.Db
            End Get
        End Property

        Friend ReadOnly Property Connection As ADODB.ConnectionClass
            Get
                Return _conn
            End Get
        End Property

        ''' <summary>The tables as they are now in the file.</summary>
        Public ReadOnly Property Tables As Tables
            Get
                ' The tables are rebuilt from the file on every read, so changes made elsewhere
                ' show at once, unlike ADOX, whose Tables collection keeps its contents until
                ' Refresh is called.
                Dim t As New Tables()
                For Each name As String In JetSql.TableNames(Db)
                    t.Add(New Table(Me, name))
                Next
                Return t
            End Get
        End Property
    End Class

    Public Class Tables
        Inherits Collection(Of Table)
    End Class

    Public Class Table
        Inherits Named
        Private ReadOnly _cat As Catalog

        Friend Sub New(cat As Catalog, name As String)
            _cat = cat : Me.Name = name
        End Sub

        Public ReadOnly Property Columns As Columns
            Get
                Dim c As New Columns(_cat, Name)
                For Each info As JetSchema.ColumnInfo In JetSchema.ColumnsOf(_cat.Db, Name)
                    Dim t As JetSchema.JetType = JetSchema.TypeOfDecl(info.Decl)
                    Dim col As New Column With {.Name = info.Name, .Type = CType(t.Code, DataTypeEnum), .DefinedSize = t.Size, .Precision = t.Precision,
                                                .NumericScale = CByte(t.Scale), .ParentCatalog = _cat,
                                                .Attributes = If(info.NotNull OrElse info.PkOrdinal > 0, 0, ColumnAttributesEnum.adColNullable)}
                    col.Properties("Nullable").Value = (col.Attributes And ColumnAttributesEnum.adColNullable) <> 0
                    ' Allow Zero Length is set from the type alone, true for every variable or
                    ' long text column, unlike ADOX with Jet, which reads the setting stored for
                    ' each column.
                    col.Properties("Jet OLEDB:Allow Zero Length").Value = t.Code = DataTypeEnum.adVarWChar OrElse t.Code = DataTypeEnum.adLongVarWChar
                    col.Properties("Autoincrement").Value = info.AutoIncrement
                    c.Add(col)
                Next
                Return c
            End Get
        End Property

        Public ReadOnly Property Indexes As Indexes
            Get
                Dim list As New Indexes(_cat, Name)
                For Each ix As JetSchema.IndexInfo In JetSchema.IndexesOf(_cat.Db, Name)
                    Dim i As New Index With {.Name = ix.Name, .PrimaryKey = ix.Primary, .Unique = ix.Unique}
                    For Each cn As String In ix.Columns
                        i.Columns.Add(New Column With {.Name = cn})
                    Next
                    list.Add(i)
                Next
                Return list
            End Get
        End Property

        Public ReadOnly Property Keys As Keys
            Get
                Dim list As New Keys()
                ' The primary key is always named PrimaryKey in this stub, unlike ADOX, which
                ' reports the key's own name.
                Dim pk As New Key With {.Name = "PrimaryKey", .Type = KeyTypeEnum.adKeyPrimary}
                For Each info As JetSchema.ColumnInfo In JetSchema.ColumnsOf(_cat.Db, Name).Where(Function(x) x.PkOrdinal > 0).OrderBy(Function(x) x.PkOrdinal)
                    pk.Columns.Add(New Column With {.Name = info.Name})
                Next
                If pk.Columns.Count > 0 Then list.Add(pk)
                For Each fk As JetSchema.ForeignKey In JetSchema.ForeignKeysOf(_cat.Db, Name)
                    Dim k As New Key With {.Name = fk.Name, .Type = KeyTypeEnum.adKeyForeign, .RelatedTable = fk.Table}
                    For n As Integer = 0 To fk.ForeignColumns.Count - 1
                        k.Columns.Add(New Column With {.Name = fk.ForeignColumns(n), .RelatedColumn = fk.Columns(n)})
                    Next
                    list.Add(k)
                Next
                Return list
            End Get
        End Property
    End Class

    Public Class Columns
        Inherits Collection(Of Column)
        Private ReadOnly _cat As Catalog
        Private ReadOnly _table As String

        Friend Sub New(cat As Catalog, table As String)
            _cat = cat : _table = table
        End Sub

        Friend Sub New()
        End Sub

        ''' <summary>Adds the column to the table in the file (ALTER TABLE … ADD COLUMN).</summary>
        Public Sub Append(Item As Object, Optional Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional DefinedSize As Integer = 0)
            Dim col As Column = If(TypeOf Item Is Column, DirectCast(Item, Column), New Column With {.Name = CStr(Item), .Type = Type, .DefinedSize = DefinedSize})
            If _cat Is Nothing Then Add(col) : Return
            Dim decl As String = JetSchema.DeclOfType(col.Type, col.DefinedSize, col.Precision, col.NumericScale)
            _cat.Connection.RunNonQuery("ALTER TABLE [" & _table & "] ADD COLUMN [" & col.Name & "] " & decl, Nothing)
            Add(col)
        End Sub
    End Class

    Public Class Column
        Inherits Named
        Private ReadOnly _props As New ADODB.PropertiesClass()
        Public Property Type As DataTypeEnum = DataTypeEnum.adVarWChar
        Public Property DefinedSize As Integer
        Public Property Precision As Integer
        Public Property NumericScale As Byte
        Public Property Attributes As ColumnAttributesEnum
        Public Property ParentCatalog As Catalog
        Public Property RelatedColumn As String = ""
        Public ReadOnly Property Properties As ADODB.Properties
            Get
                Return _props
            End Get
        End Property
    End Class

    Public Class Indexes
        Inherits Collection(Of Index)
        Private ReadOnly _cat As Catalog
        Private ReadOnly _table As String

        Friend Sub New(cat As Catalog, table As String)
            _cat = cat : _table = table
        End Sub

        ''' <summary>Drops the index from the file.</summary>
        Public Sub Delete(Index As Object)
            Dim ix As Index = Me.Item(Index)
            ' This stub throws for the primary key, unlike ADOX with Jet, where Indexes.Delete can
            ' drop the primary-key index by name.
            If ix.PrimaryKey Then Throw New Runtime.InteropServices.COMException("The primary key of '" & _table & "' cannot be deleted here.", &H80004005)
            _cat.Connection.RunNonQuery("DROP INDEX [" & ix.Name & "]", Nothing)
            Items.Remove(ix)
        End Sub
    End Class

    Public Class Index
        Inherits Named
        Public Property PrimaryKey As Boolean
        Public Property Unique As Boolean
        Public ReadOnly Property Columns As New Columns()
    End Class

    Public Class Keys
        Inherits Collection(Of Key)
    End Class

    Public Class Key
        Inherits Named
        Public Property Type As KeyTypeEnum
        Public Property RelatedTable As String = ""
        Public ReadOnly Property Columns As New Columns()
    End Class

End Namespace
