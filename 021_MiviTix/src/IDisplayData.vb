Imports System.Runtime.InteropServices

''' <summary>
''' Class used to hold all of the DataRow objects that make up the output on the overlay.Format of the mesasge follows byte 110.
''' </summary>
''' <remarks></remarks>
<Guid("9B9F8505-9CFB-43f1-A0FE-25ABE6B136DB"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IDisplayData
    Inherits System.Collections.IEnumerable

    ''' <summary>
    ''' Adds a new DataRow object built from the raw data to the collection.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Function Add(ByVal strRawData As String) As IDataRow

    ''' <summary>
    ''' Add an existing DataRow object to the collection. Returns the DataRow.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Function Add(ByRef objData As IDataRow) As IDataRow

    ''' <summary>
    ''' Remove a DataRow object based on the actual object.
    ''' </summary>
    ''' <param name="objRow"></param>
    ''' <remarks></remarks>
    Sub Remove(ByRef objRow As IDataRow)

    ''' <summary>
    ''' Remove a DataRow object based on the index.
    ''' </summary>
    ''' <param name="intIndex"></param>
    ''' <remarks></remarks>
    Sub Remove(ByVal intIndex As Integer)

    ''' <summary>
    ''' Bulk adds additional DataRow object(s) to the collection.
    ''' </summary>
    ''' <param name="strBulkData"></param>
    ''' <remarks></remarks>
    Sub BulkAdd(ByVal strBulkData As String)

    ''' <summary>
    ''' Clears all objects from the collection.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Clear()

    ''' <summary>
    ''' Number of objects that are contained in the collection.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Count() As Integer
End Interface
