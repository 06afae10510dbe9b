' Keeps an ordered list of display rows for a COM-visible component, and adds, finds, removes and
' pages them. Add hooks each row's change, data-request and column events and re-raises them as
' the collection's own events. Remove and Clear unhook those same five handlers, raising
' RowRemoving first. A row's Index is its list position, which Renumber restores after each single
' removal. AvailableColumns is pushed into every row when set and copied into each new row, while
' AvailableRows sets the page height in lines that PageData uses to split the rows' text into
' pages.
#Region " Option Statements "

Option Explicit On 
Option Strict On

#End Region

Imports System.Collections
Imports System.ComponentModel
Imports System.Runtime.InteropServices

#Region " DisplayData "

<Guid("39E664E3-706D-4040-87C0-99A6968F5A68"), ComVisible(True)> _
Public Class [DisplayData]
    Inherits [Component]
    Implements IDisplayData

#Region " Class Data "

    ''' <summary>
    ''' Raised when a row's relayed event arrives, with the index that row supplies, and by Add with
    ''' the new row's Index.
    ''' </summary>
    Public Event RawDataChanged(ByVal Index As Integer)
    Public Event ColorChanged(ByVal Index As Integer)
    Public Event ShowDynamicChanged(ByVal Index As Integer)
    Public Event ColumnChangeRequest(ByVal NewColumnNumber As Integer)
    Public Event RowRemoving(ByVal row As IDataRow)

    ''' <summary>
    ''' The ByRef string lets a handler fill in data a row asked for; RowDataRequest relays it, so
    ''' the handler's value flows back to the requesting row.
    ''' </summary>
    Friend Event DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType)

    ''' <summary>
    ''' Rows in display order; Dispose sets this to Nothing, after which Count returns 0.
    ''' </summary>
    <ComVisible(False)> Private mcolRows As [ArrayList] = Nothing
    <ComVisible(False)> Private mintColumns As Integer = 0
    ''' <summary>
    ''' Page height in lines, used by PageData to decide when a page is full.
    ''' </summary>
    <ComVisible(False)> Private mintRows As Integer = 0

#End Region

#Region " Class Properties "

#Region " Rube Goldberg "

    ''' <summary>
    ''' Returns the first row whose DataType matches enuType. Normal is never searched, so asking
    ''' for it yields Nothing, as do no match and any error. The Finally clearing currRow does not
    ''' change the result, which Return has already taken.
    ''' </summary>
    Protected Friend Function Row(Optional ByVal enuType As IDataRow.ValueType = IDataRow.ValueType.Location) As IDataRow
        ' for internal use only
        Dim currRow As IDataRow = Nothing

        Try
            If enuType <> IDataRow.ValueType.Normal Then
                For Each currRow In Me
                    If currRow.DataType = enuType Then Return currRow
                Next

                currRow = Nothing
            End If

            Return currRow
        Catch ex1 As Threading.ThreadAbortException
            ' ResetAbort cancels the abort, so the thread keeps running instead of having the
            ' exception rethrown at the end of this handler.
            Threading.Thread.ResetAbort()
            Return Nothing
        Catch ex As Exception
            ' Ignore all errors
            Return Nothing
        Finally
            currRow = Nothing
        End Try
    End Function

#End Region

    Protected Friend Property AvailableColumns() As Integer
        Get
            Return mintColumns
        End Get
        Set(ByVal New_Columns As Integer)
            Dim objRow As DataRow = Nothing
            Try
                ' The value is stored before the loop, so rows added later still get it through
                ' Add even if updating an existing row throws partway.
                mintColumns = New_Columns
                For Each objRow In mcolRows
                    objRow.AvailableColumns = mintColumns
                Next
            Catch ex1 As Threading.ThreadAbortException
                Threading.Thread.ResetAbort()
            Catch ex As Exception
                ' Gobble errors
            Finally
                objRow = Nothing
            End Try
        End Set
    End Property

    Protected Friend Property AvailableRows() As Integer
        Get
            Return mintRows
        End Get
        Set(ByVal newRows As Integer)
            mintRows = newRows
        End Set
    End Property

#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Friend constructor: only code in the same assembly can create a collection.
    ''' </summary>
    Friend Sub New()
        Try
            mcolRows = New ArrayList
        Catch ex1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DataChanged(ByVal Index As Integer)
        RaiseEvent RawDataChanged(Index)
    End Sub

    Private Sub DataColorChanged(ByVal Index As Integer)
        RaiseEvent ColorChanged(Index)
    End Sub

    Private Sub DataDynamicChanged(ByVal Index As Integer)
        RaiseEvent ShowDynamicChanged(Index)
    End Sub

    Private Sub RowDataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType)
        RaiseEvent DataRequest(strData, Type)
    End Sub

    ''' <summary>
    ''' Accepts only DataRow instances: any other IDataRow makes the CType throw, which returns
    ''' Nothing before anything is added.
    ''' </summary>
    Public Function Add(ByRef objData As IDataRow) As IDataRow Implements IDisplayData.Add
        Dim objRow As DataRow = Nothing

        Try
            objRow = CType(objData, DataRow)
            ' The index is the list position; Remove renumbers the rows after a removed one.
            objRow.SetIndex() = mcolRows.Add(objData)
            ' Every new row starts on page 1 and takes the collection's current column count.
            objRow.SetPage() = 1
            objRow.AvailableColumns = Me.AvailableColumns
            ' These five handlers must match the RemoveHandler calls in both Remove overloads and
            ' Clear, so that removed rows stop being relayed.
            AddHandler objRow.RawDataChanged, AddressOf DataChanged
            AddHandler objRow.ColorChanged, AddressOf DataColorChanged
            AddHandler objRow.ShowDynamicChanged, AddressOf DataDynamicChanged
            AddHandler objRow.DataRequest, AddressOf RowDataRequest
            AddHandler objRow.ColumnChange, AddressOf ColumnChange
            RaiseEvent RawDataChanged(objData.Index)
            Return objData
        Catch ex1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            objRow = Nothing
        End Try
    End Function

    Private Sub ColumnChange(ByVal NewAvailableColumns As Integer)
        RaiseEvent ColumnChangeRequest(NewAvailableColumns)
    End Sub

    ''' <summary>
    ''' Creates the row itself; RawData is assigned before the handlers are attached, so anything
    ''' the row raises during that assignment is not relayed, and only the explicit RawDataChanged
    ''' below reports the new row.
    ''' </summary>
    Public Function Add(ByVal strRawData As String) As IDataRow Implements IDisplayData.Add
        Dim objRow As DataRow = Nothing

        Try
            objRow = New DataRow
            objRow.SetIndex() = mcolRows.Add(objRow)
            objRow.SetPage() = 1
            objRow.RawData = strRawData
            objRow.AvailableColumns = Me.AvailableColumns
            AddHandler objRow.RawDataChanged, AddressOf DataChanged
            AddHandler objRow.ColorChanged, AddressOf DataColorChanged
            AddHandler objRow.ShowDynamicChanged, AddressOf DataDynamicChanged
            AddHandler objRow.DataRequest, AddressOf RowDataRequest
            AddHandler objRow.ColumnChange, AddressOf ColumnChange
            RaiseEvent RawDataChanged(objRow.Index)
            Return objRow
        Catch ex1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            objRow = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shadows the base member and returns 0 once Dispose has released the list.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements IDisplayData.Count
        Get
            If Not mcolRows Is Nothing Then
                Return mcolRows.Count
            End If

            Return 0
        End Get
    End Property

    ''' <summary>
    ''' An index outside 0 to Count - 1 makes ArrayList throw, so the result is Nothing.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal intIndex As Integer) As IDataRow
        Get
            Try
                Return CType(mcolRows.Item(intIndex), IDataRow)
            Catch ex1 As Threading.ThreadAbortException
                Threading.Thread.ResetAbort()
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Matches RawData case-insensitively by comparing upper-cased copies and returns the first
    ''' hit; a Nothing key makes the comparison throw, which yields Nothing.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal strRawData As String) As IDataRow
        Get
            Dim currIDataRow As IDataRow = Nothing
            Dim booFound As Boolean = False
            Try
                For Each currIDataRow In Me
                    If currIDataRow.RawData.ToUpper = strRawData.ToUpper Then
                        booFound = True
                        Exit For
                    End If
                Next
                ' booFound is needed because after a For Each that runs to the end, currIDataRow
                ' still holds the last row, which would otherwise be returned as a false match.
                If booFound Then
                    Return currIDataRow
                Else
                    Return Nothing
                End If
            Catch ex1 As Threading.ThreadAbortException
                Threading.Thread.ResetAbort()
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Enumerates the live list, so adding or removing rows during a For Each over this collection
    ''' makes the ArrayList enumerator throw.
    ''' </summary>
    Public Shadows Function GetEnumerator() As IEnumerator Implements IDisplayData.GetEnumerator
        Return (mcolRows.GetEnumerator)
    End Function

    ''' <summary>
    ''' RowRemoving is raised while the row is still listed and hooked, so handlers see its current
    ''' Index. The remaining rows are then renumbered; this overload does not dispose the row.
    ''' </summary>
    Public Sub Remove(ByVal intIndex As Integer) Implements IDisplayData.Remove
        Dim objRow As DataRow = Nothing

        Try
            objRow = CType(mcolRows.Item(intIndex), DataRow)
            If Not objRow Is Nothing Then
                RaiseEvent RowRemoving(objRow)
                RemoveHandler objRow.RawDataChanged, AddressOf DataChanged
                RemoveHandler objRow.ColorChanged, AddressOf DataColorChanged
                RemoveHandler objRow.ShowDynamicChanged, AddressOf DataDynamicChanged
                RemoveHandler objRow.DataRequest, AddressOf RowDataRequest
                RemoveHandler objRow.ColumnChange, AddressOf ColumnChange
                mcolRows.Remove(objRow)
                Renumber()
            End If
        Catch ex1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Catch ex As Exception
        Finally
            objRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets the caller's variable to Nothing through ByRef and disposes the row after it leaves the
    ''' list; ArrayList.Remove ignores a row that is not listed, but that row is still unhooked and
    ''' disposed.
    ''' </summary>
    Public Sub Remove(ByRef objRow As IDataRow) Implements IDisplayData.Remove
        Dim actRow As DataRow = Nothing

        Try
            actRow = CType(objRow, DataRow)
            RaiseEvent RowRemoving(actRow)
            RemoveHandler actRow.RawDataChanged, AddressOf DataChanged
            RemoveHandler actRow.ColorChanged, AddressOf DataColorChanged
            RemoveHandler actRow.ShowDynamicChanged, AddressOf DataDynamicChanged
            RemoveHandler actRow.DataRequest, AddressOf RowDataRequest
            RemoveHandler actRow.ColumnChange, AddressOf ColumnChange
            mcolRows.Remove(objRow)
            Renumber()
            actRow.Dispose()
            objRow = Nothing
        Catch ex1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Catch ex As Exception
            ' Don't care about exceptions
        Finally
            actRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets each row's Index to its place in the list again after a row was removed.
    ''' </summary>
    Private Sub Renumber()
        ' For example, with rows at 0 to 3, removing row 1 renumbers the old rows 2 and 3 to 1 and
        ' 2.
        For intIndex As Integer = 0 To mcolRows.Count - 1
            CType(mcolRows(intIndex), DataRow).SetIndex() = intIndex
        Next
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Each Remove(0) raises RowRemoving and unhooks the first row, shrinking Count until
            ' the loop ends; the rows themselves are not disposed here.
            Do While Count > 0
                Remove(0)
            Loop
            If mcolRows IsNot Nothing Then mcolRows.Clear()
            mcolRows = Nothing
        Catch ex1 As System.Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Catch ex As Exception
            ' Ignore all exceptions
        Finally
            ' Repeats the release and always calls the base Dispose, even if removal failed.
            mcolRows = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Counts CR-separated lines of each row's displayable text to lay the rows out on pages of
    ''' mintRows lines, collecting only page intPage's text, prefixed by the ColorString of its
    ''' first row. intTotalPages returns the page count; intStartingRow, an offset in lines, shrinks
    ''' on the requested page by the lines it consumes and becomes 0 once a row is placed normally.
    ''' </summary>
    Protected Friend Function PageData(ByRef intStartingRow As Integer, Optional ByVal intPage As Integer = 1, Optional ByRef intTotalPages As Integer = 1) As String
        Dim objRow As DataRow = Nothing
        Dim strData As String
        Dim intStartingRowFirstPage As Integer = intStartingRow
        Dim intStartingRowNormalPages As Integer
        Dim intRowsOnPage As Integer = 0
        Dim intRowsInString As Integer
        Dim intCurrPage As Integer = 1
        Dim strPageVals As String = ""
        Dim intStartRow As Integer = intStartingRow

        Try
            intStartingRowNormalPages = intStartingRow
            intTotalPages = 1
            For Each objRow In mcolRows
                Do Until objRow Is Nothing
                    strData = objRow.DisplayableData(False)
                    ' Rows with no displayable text take no lines and are skipped.
                    If strData.Length <= 0 Then Exit Do
                    If strPageVals.Length <= 0 And intCurrPage = intPage Then strPageVals = objRow.ColorString
                    ' Split always gives at least one piece, so a one-line row counts 1.
                    intRowsInString = strData.Split(ControlChars.Cr).Length
                    ' With offset 0 this holds only for a one-line row at the top of a page, e.g.
                    ' 0 - 0 - 0 - 1 + 1 = 0, so that row is placed without checking the page
                    ' height.
                    If (intStartingRowFirstPage - intStartingRowNormalPages - intRowsOnPage - intRowsInString + 1) >= 0 Then
                        ' We've skipped the row with this string, because the top row is scrolled off
                        ' the first page
                        If intCurrPage = intPage Then strPageVals = String.Concat(strPageVals, strData, vbCrLf)
                        intRowsOnPage += intRowsInString
                        Exit Do
                    End If
                    ' Rows that fit wholly inside the remaining starting offset are consumed from
                    ' it, yet are still counted and, on the requested page, still collected.
                    If intStartingRowNormalPages - intRowsInString >= 0 Then
                        intStartingRowNormalPages -= intRowsInString
                        If intCurrPage = intPage Then intStartingRow -= intRowsInString
                        If intCurrPage = intPage Then strPageVals = String.Concat(strPageVals, strData, vbCrLf)
                        intRowsOnPage += intRowsInString
                        Exit Do
                    End If
                    ' Otherwise the row is placed if it fits in the remaining mintRows lines, and
                    ' any leftover starting offset is used up here.
                    If mintRows - intRowsOnPage - intRowsInString >= 0 Then
                        ' This row can fit on this page
                        intRowsOnPage += intRowsInString
                        intRowsInString -= intStartingRowNormalPages
                        intStartingRowNormalPages = 0
                        If intCurrPage = intPage Then intStartingRow = 0
                        intStartingRowFirstPage += intRowsInString
                        If intCurrPage <> intPage Then Exit Do
                        strPageVals = String.Concat(strPageVals, strData, vbCrLf)
                        Exit Do
                    Else
                        ' No room: a new page starts with the counters reset from the original
                        ' offset, and the Do loop places the same row again. For example, with
                        ' mintRows 3, offset 0 and five one-line rows, rows 1 to 3 fill page 1 and
                        ' row 4 opens page 2, so page 1 returns three lines and intTotalPages ends
                        ' as 2.
                        intCurrPage += 1
                        intTotalPages += 1
                        intStartingRowFirstPage = intStartRow
                        intStartingRowNormalPages = intStartRow
                        intRowsOnPage = 0
                    End If
                Loop
                objRow = Nothing
            Next
            ' Each collected row ends with vbCrLf; only the final one is trimmed.
            If strPageVals.Length >= 2 AndAlso strPageVals.LastIndexOf(vbCrLf) = strPageVals.Length - 2 Then
                strPageVals = strPageVals.Substring(0, strPageVals.Length - 2)
            End If
            Return strPageVals
        Catch ex As Exception
            Return ""
        Finally
            objRow = Nothing
        End Try
    End Function

    ' Bulk add function
    Public Sub BulkAdd(ByVal strBulkData As String) Implements IDisplayData.BulkAdd
        Dim arrRows() As String = Nothing
        Dim strCurrVal As String = ""
        Dim strCurrRow As String = ""

        Try
            ' Pieces are joined without the separator, and a piece that is exactly vbCrLf ends a
            ' row. For example, "a;b;" & vbCrLf & ";c" splits into a, b, vbCrLf and c and adds
            ' rows "ab" and "c"; a vbCrLf piece with nothing before it adds an empty row.
            arrRows = strBulkData.Split(";"c)
            strCurrRow = ""
            For Each strCurrVal In arrRows
                If strCurrVal.Equals(vbCrLf) Then
                    Me.Add(strCurrRow)
                    strCurrRow = ""
                Else
                    strCurrRow &= strCurrVal
                End If
            Next

            ' Trailing text that is not followed by a vbCrLf piece still becomes a row.
            If strCurrRow.Length > 0 Then
                Me.Add(strCurrRow)
                strCurrRow = ""
            End If
        Catch ex1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Catch ex As Exception
            ' Ignore errors
        End Try
    End Sub

    ' The DisplayData.Clear method. Basically the same code that is in DisplayData.Dispose, except
    '            it raises the RowRemoveing event
    Public Sub Clear() Implements IDisplayData.Clear
        Dim currIDataRow As IDataRow = Nothing

        Try
            ' Raises RowRemoving and unhooks every row before emptying the list at once; rows are
            ' neither disposed nor renumbered, so each keeps its last Index.
            For Each currIDataRow In mcolRows
                RaiseEvent RowRemoving(currIDataRow)
                Dim actRow As DataRow = CType(currIDataRow, DataRow)
                RemoveHandler actRow.RawDataChanged, AddressOf DataChanged
                RemoveHandler actRow.ColorChanged, AddressOf DataColorChanged
                RemoveHandler actRow.ShowDynamicChanged, AddressOf DataDynamicChanged
                RemoveHandler actRow.DataRequest, AddressOf RowDataRequest
                RemoveHandler actRow.ColumnChange, AddressOf ColumnChange
            Next
            mcolRows.Clear()
        Catch ex1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class

#End Region
