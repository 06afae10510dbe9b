' Stands in for ADOR (the ADO recordset library): its Recordset, Field and Fields are ADODB's, made by
' ADODB.RecordsetClass, so either library's name can hold the same object.
Imports System.Runtime.InteropServices

Namespace ADOR

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum SearchDirectionEnum
        adSearchForward = 1
        adSearchBackward = -1
    End Enum

    Public Enum EditModeEnum
        adEditNone = 0
        adEditInProgress = 1
        adEditAdd = 2
        adEditDelete = 4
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

    ''' <summary>ADOR's own enums in Open, Fields and Field.Type, so that Option Strict code needs no conversion.</summary>
    <ComImport()> <Guid("00000535-0000-0010-8000-00AA006D2EA5")> <CoClass(GetType(ADODB.RecordsetClass))> <Reflection.DefaultMember("Fields")> Public Interface Recordset
        Inherits ADODB.Recordset
        Overloads Sub Open(Source As Object, ActiveConnection As Object, CursorType As CursorTypeEnum, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
        Shadows ReadOnly Property Fields() As Fields
    End Interface

    <ComImport()> <Guid("00000569-0000-0010-8000-00AA006D2EA5")> Public Interface Field
        Inherits ADODB.Field
        Shadows ReadOnly Property Type() As DataTypeEnum
    End Interface

    <ComImport()> <Guid("00000564-0000-0010-8000-00AA006D2EA5")> Public Interface Fields
        Inherits ADODB.Fields
        Default Shadows ReadOnly Property Item(Index As Object) As Field
    End Interface

End Namespace
