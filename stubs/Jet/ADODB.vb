Imports System.Runtime.InteropServices

Namespace ADODB

    ''' <summary>
    ''' These declarations are the Jet stand-in's own ADODB types (no COM library stands behind
    ''' them); the classes in ADODBClasses.vb implement the interfaces.
    ''' </summary>
    Public Enum BookmarkEnum
        adBookmarkCurrent = 0 'Default. Bookmark of the current record
        adBookmarkFirst = 1   'Bookmark of the first record
        adBookmarkLast = 2    'Bookmark of the last record
    End Enum

    ''' <summary>
    ''' DispId values must match the type library; DispId(0) is the member that DefaultMember names.
    ''' </summary>
    <ComImport()> <System.Reflection.DefaultMember("Parameters")> <Guid("00000508-0000-0010-8000-00AA006D2EA4")> Public Interface Command15
        Inherits _ADO

        <DispId(0)> ReadOnly Property Parameters() As Parameters
    End Interface

    <ComImport()> <System.Reflection.DefaultMember("Parameters")> <Guid("0000054E-0000-0010-8000-00AA006D2EA4")> Public Interface Command25
        Inherits Command15
        ''' <summary>
        ''' Shadows redeclares the inherited member, so calls made through a Command25 reference
        ''' bind to this declaration rather than Command15's.
        ''' </summary>
        <DispId(0)> Shadows ReadOnly Property Parameters() As Parameters

    End Interface

    <Guid("00000521-0000-0010-8000-00AA006D2EA4")> _
    Public Enum ConnectModeEnum
        adModeUnknown = 0                                         '//Indicates that the permissions have not yet been set or cannot be determined.
        adModeRead = 1                                            '//Indicates read-only permissions.
        adModeWrite = 2                                           '//Indicates write-only permissions.
        ''' <summary>
        ''' 3 is adModeRead Or adModeWrite, so the mode values combine as bit flags.
        ''' </summary>
        adModeReadWrite = 3                                       '//Indicates read/write permissions.
        adModeShareDenyRead = 4                                   '//Prevents others from opening a connection with read permissions.
        adModeShareDenyWrite = 8                                  '//Prevents others from opening a connection with write permissions.
        adModeShareExclusive = 12                                 '//sum of adModeShareDenyRead and adModeShareDenyWrite. Prevents others from opening a connection.
        adModeShareDenyNone = 16                                  '//Prevents others from opening a connection with any permissions.
        ''' <summary>
        ''' 4194304 is &amp;H400000, a separate bit that is combined with the share flags rather
        ''' than used alone.
        ''' </summary>
        adModeRecursive = 4194304                                 '//Used with adModeShareDeny to propagate sharing restrictions to all sub-records of the current Record.
    End Enum

    <ComImport()> <Guid("00000515-0000-0010-8000-00AA006D2EA4")> <System.Reflection.DefaultMember("ConnectionString")> Public Interface Connection15
        Inherits _ADO
        <DispId(0)> Property ConnectionString() As String
    End Interface

    <Guid("0000051B-0000-0010-8000-00AA006D2EA4")> _
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1 'Does not specify the type of cursor
        adOpenForwardOnly = 0  'Default. Uses a forward-only cursor
        adOpenKeyset = 1       'Uses a keyset cursor
        adOpenDynamic = 2      'Uses a dynamic cursor
        adOpenStatic = 3       'Uses a static cursor
    End Enum

    ''' <summary>
    ''' Brackets are needed because Error is a Visual Basic keyword; [Property] below uses them for
    ''' the same reason.
    ''' </summary>
    <ComImport()> <Guid("00000500-0000-0010-8000-00AA006D2EA4")> <System.Reflection.DefaultMember("Description")> Public Interface [Error]
        <DispId(0)> ReadOnly Property Description() As String

    End Interface

    <ComImport()> <System.Reflection.DefaultMember("Value")> <Guid("00000569-0000-0010-8000-00AA006D2EA4")> _
    Public Interface Field
        Inherits Field20
        ''' <summary>
        ''' DispId 500 is also used for _Connection.Properties, so the same dispatch number applies
        ''' on both interfaces.
        ''' </summary>
        <DispId(500)> Shadows ReadOnly Property Properties() As Properties
        <DispId(1100)> ReadOnly Property Name() As String
        ''' <summary>
        ''' Visual Basic only treats properties that take arguments as default, so callers must read
        ''' .Value explicitly.
        ''' </summary>
        <DispId(0)> Shadows Property Value() As Object
        ReadOnly Property Type() As DataTypeEnum
        ReadOnly Property DefinedSize() As Integer
        ReadOnly Property Attributes() As Integer

    End Interface

    <ComImport()> <System.Reflection.DefaultMember("Value")> <Guid("0000054C-0000-0010-8000-00AA006D2EA4")> Public Interface Field20
        Inherits _ADO
        <DispId(0)> Shadows Property Value() As Object
    End Interface

    <ComImport()> <Guid("00000564-0000-0010-8000-00AA006D2EA4")> _
    Public Interface Fields
        Inherits Fields20
        ''' <summary>
        ''' Index is marshalled as a VARIANT, so either an ordinal or a field name can be passed,
        ''' e.g. Fields(0) or Fields("Name").
        ''' </summary>
        <DispId(0)> Default Shadows ReadOnly Property Item(<[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Index As Object) As Field
    End Interface
    ''' <summary>
    ''' Each level of the Fields chain redeclares Item so that indexing through any of these
    ''' interfaces returns a Field.
    ''' </summary>
    <ComImport()> <Guid("00000506-0000-0010-8000-00AA006D2EA4")> Public Interface Fields15
        Inherits _Collection
        <DispId(0)> Default Shadows ReadOnly Property Item(<[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Index As Object) As Field

    End Interface
    <ComImport()> <Guid("0000054D-0000-0010-8000-00AA006D2EA4")> Public Interface Fields20
        Inherits Fields15
        <DispId(0)> Default Shadows ReadOnly Property Item(<[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Index As Object) As Field

    End Interface

    ''' <summary>
    ''' No member has the value 0; adLockReadOnly starts at 1, and -1 leaves the choice to the
    ''' provider.
    ''' </summary>
    <Guid("0000051D-0000-0010-8000-00AA006D2EA4")> _
    Public Enum LockTypeEnum
        adLockUnspecified = -1     'Does not specify a lock
        adLockReadOnly = 1         'Read-only records

        '//Pessimistic locking, record by record. The provider locks records immediately after editing.
        adLockPessimistic = 2

        '//Optimistic locking, record by record.The provider locks records only when calling the Update method.
        adLockOptimistic = 3

        '//Optimistic batch updates.Required for batch update mode
        adLockBatchOptimistic = 4
    End Enum

    <ComImport()> <Guid("0000050D-0000-0010-8000-00AA006D2EA4")> Public Interface Parameters

        Inherits _DynaCollection
        <DispId(0)> Default Shadows ReadOnly Property Item(<[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Index As Object) As Parameter

    End Interface
    <ComImport()> <Guid("00000504-0000-0010-8000-00AA006D2EA4")> Public Interface Properties
        Inherits _Collection
        <DispId(0)> Default Shadows ReadOnly Property Item(<[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Index As Object) As [Property]
    End Interface

    <ComImport()> <Guid("00000503-0000-0010-8000-00AA006D2EA4")> <System.Reflection.DefaultMember("Value")> Public Interface [Property]
        <DispId(0)> Property Value() As Object
    End Interface

    <ComImport()> <System.Reflection.DefaultMember("Fields")> <Guid("0000050E-0000-0010-8000-00AA006D2EA4")> Public Interface Recordset15
        Inherits _ADO

        ''' <summary>
        ''' Each Recordset interface redeclares Fields at DispId 0 so that indexing through any
        ''' interface in the chain reaches the same collection.
        ''' </summary>
        <DispId(0)> ReadOnly Property Fields() As Fields
    End Interface

    <ComImport()> <System.Reflection.DefaultMember("Fields")> <Guid("0000054F-0000-0010-8000-00AA006D2EA4")> _
   Public Interface Recordset20

        Inherits Recordset15
        <DispId(0)> Shadows ReadOnly Property Fields() As Fields

    End Interface
    <ComImport()> <Guid("00000555-0000-0010-8000-00AA006D2EA4")> <System.Reflection.DefaultMember("Fields")> Public Interface Recordset21
        Inherits Recordset20

        <DispId(0)> Shadows ReadOnly Property Fields() As Fields

    End Interface

    ''' <summary>
    ''' The values are signs; Find defaults to adSearchForward when no direction is passed.
    ''' </summary>
    <Guid("00000547-0000-0010-8000-00AA006D2EA4")> _
    Public Enum SearchDirectionEnum
        adSearchForward = 1   'Search forward from the current record
        adSearchBackward = -1 'Search backward from the current record
    End Enum

    ''' <summary>
    ''' Execute returns the Recordset, and RecordsAffected is filled only when a variable is
    ''' supplied; Options of -1 leaves command evaluation to the provider.
    ''' </summary>
    <ComImport()> <System.Reflection.DefaultMember("Parameters")> <Guid("B08400BD-F9D1-4D02-B856-71D5DBA123E9")> Public Interface _Command
        Inherits Command25

        '//Identifies the active Connection object.
        <DispId(1)> Shadows Property ActiveConnection() As Connection
        '//Defines the text of the command you wish to execute.
        <DispId(2)> Shadows Property CommandText() As String
        Property CommandType() As CommandTypeEnum
        Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter


        '[(optional, out) Variant * RecordsAffected,  (optional,in) Variant * Parameters,  (optional,in) long Options]Recordset* Execute();
        <DispId(5)> Shadows Function Execute(<[Optional]()> <Out()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByRef RecordsAffected As Object, <[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByRef Parameters As Object, <[In]()> Optional ByVal Options As Integer = -1) As Recordset

        <DispId(0)> Shadows ReadOnly Property Parameters() As Parameters

    End Interface

    ''' <summary>
    ''' ConnectionString is redeclared at DispId 0 here as well, matching the DefaultMember
    ''' attribute on this interface.
    ''' </summary>
    <ComImport()> <System.Reflection.DefaultMember("ConnectionString")> <Guid("00000550-0000-0010-8000-00AA006D2EA4")> Public Interface _Connection
        Inherits Connection15
        <DispId(500)> ReadOnly Property Properties() As Properties

        <DispId(0)> Shadows Property ConnectionString() As String


        '//Closes an open Connection and any dependent objects.
        <DispId(5)> Shadows Sub Close()

        '//Begins a new transaction.
        <DispId(7)> Shadows Function BeginTrans() As Integer

        '//Saves any changes and ends the current transaction.
        <DispId(8)> Shadows Sub CommitTrans()

        '//Cancels any changes made during the current transaction and ends the transaction.
        <DispId(9)> Shadows Sub RollbackTrans()

        '//Opens a new Connection  '//An optional String containing a user ID value to use when establishing the connection.
        '//An optionalString containing a password value to use when establishing the connection.
        '//Optional. long value that determines how the provider should evaluate the ConnectionString argument.
        <DispId(10)> Shadows Sub Open(<[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal ConnectionString As String = "", <[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal UserID As String = "", <[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Optional ByVal Password As String = "", <[In]()> Optional ByVal Options As Integer = -1)

        '//Specifies the available permissions for modifying data in a Connection.
        <DispId(16)> Shadows Property Mode() As ConnectModeEnum
        '//Specifies the name of the provider.
        <DispId(17)> Shadows Property Provider() As String

        ''' <summary>
        ''' State is a bitmask of object-state flags, so test it with And rather than equality.
        ''' </summary>
        <DispId(18)> ReadOnly Property State() As Integer
        Function Execute(CommandText As String, <[Optional]()> ByRef RecordsAffected As Object, Optional Options As Integer = -1) As Recordset
    End Interface

    ''' <summary>
    ''' RecordCount can return -1 when the cursor cannot count, for example adOpenForwardOnly, so
    ''' loops should test EOF instead.
    ''' </summary>
    <ComImport()> <Guid("00000556-0000-0010-8000-00AA006D2EA4")> <System.Reflection.DefaultMember("Fields")> Public Interface _Recordset
        Inherits Recordset21
        '//Indicates whether or not the current record pointer is at the end of the Recordset.
        <DispId(1006)> ReadOnly Property EOF() As Boolean
        ReadOnly Property BOF() As Boolean
        ReadOnly Property State() As Integer
        ReadOnly Property EditMode() As EditModeEnum
        Property ActiveConnection() As Object
        Sub MoveNext()
        Sub MovePrevious()
        Sub Delete(Optional AffectRecords As AffectEnum = AffectEnum.adAffectCurrent)
        Sub UpdateBatch(Optional AffectRecords As AffectEnum = AffectEnum.adAffectAll)
        '//Returns the Fields collection for the Recordset.
        <DispId(0)> Shadows ReadOnly Property Fields() As Fields
        '//Returns the number of records in a Recordset object.
        <DispId(1010)> ReadOnly Property RecordCount() As Integer


        '[Variant * FieldList,  Variant * Values]void AddNew();
        <DispId(1012)> Shadows Sub AddNew(<[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal FieldList As Object, <[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Values As Object)


        ' void CancelUpdate();
        <DispId(1013)> Shadows Sub CancelUpdate()

        ' void Close();
        <DispId(1014)> Shadows Sub Close()

        ' void MoveFirst();
        <DispId(1020)> Shadows Sub MoveFirst()

        ' void MoveLast();
        <DispId(1021)> Shadows Sub MoveLast()


        '[(optional) Variant * Source,  (optional) _Connection * ActiveConnection,  (optional) CursorTypeEnum CursorType = adOpenUnspecified,  (optional) LockTypeEnum LockType = adLockUnspecified,  (optional) long Options = -1]void Open();
        <DispId(1022)> Shadows Sub Open(<[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Source As Object, <[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal ActiveConnection As Object, <[In]()> Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, <[In]()> Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, <[In]()> Optional ByVal Options As Integer = -1)


        '[(optional) Variant * Fields,  (optional) Variant * Values]
        <DispId(1025)> Shadows Sub Update(<[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Fields As Object, <[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Values As Object)


        '[in] BSTR Criteria,  (optional,in) long SkipRecords = 0,  (optional,in) SearchDirectionEnum SearchDirection = adSearchForward,  (optional,in) Variant Start]
        <DispId(1058)> Shadows Sub Find(<[In]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal Criteria As String, <[In]()> <[Optional]()> <System.Runtime.InteropServices.DefaultParameterValue(0)> ByVal SkipRecords As Integer, <[In]()> <[Optional]()> <System.Runtime.InteropServices.DefaultParameterValue(SearchDirectionEnum.adSearchForward)> ByVal SearchDirection As SearchDirectionEnum, <[In]()> <[Optional]()> <MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal Start As Object)
    End Interface


End Namespace
