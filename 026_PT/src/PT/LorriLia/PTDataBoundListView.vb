' Shows a DataTable's rows in a ListView and ties its selection to the table's CurrencyManager
' from the BindingContext. Assigning DataTable rebuilds the columns and items and tags each item
' with its DataRow. It then sorts the manager's DataView and orders the items to match through a
' comparer, so an item index equals a currency position. Selection changes set the position, and
' position changes select the item. Window messages on the list and on its header, which is
' subclassed once the control is created, block column resizing, and scroll messages raise Scroll.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Namespace PT.LorriLia
Public Class PTDataBoundListview
    Inherits ListView

    ''' <summary>
    ''' Raised for each horizontal or vertical scroll message, before the base ListView processes
    ''' it.
    ''' </summary>
    Public Event Scroll(ByVal sender As Object, ByVal e As EventArgs)

    Private mobjHeader As HeaderControl = Nothing
    Private mdtData As DataTable = Nothing
    ''' <summary>
    ''' Replaced on each Bind; its CurrentChanged handler is removed first so an old manager cannot
    ''' drive this list.
    ''' </summary>
    Private cm As CurrencyManager = Nothing
    Private dv As DataView = Nothing

    <Category("Data")> _
    Public Property DataTable() As DataTable
        Get
            Return mdtData
        End Get
        Set(value As DataTable)
            mdtData = value
            ' Every assignment rebuilds the list, even with the same table; Nothing just empties
            ' it.
            Bind()
        End Set
    End Property

    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        Try
            ' Only the first selected item counts; since items follow DataView order, its index is
            ' a valid currency position.
            If Me.SelectedIndices.Count > 0 AndAlso Not cm Is Nothing Then
                cm.Position = SelectedIndices(0)
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Ctrl with the keypad plus key is marked handled and kept from the base ListView.
        If e.KeyValue = Keys.Add And e.Modifiers = Keys.Control Then
            e.Handled = True
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overrides Sub OnColumnClick(e As System.Windows.Forms.ColumnClickEventArgs)
        MyBase.OnColumnClick(e)

        Try
            ' Toggles between ascending and descending, starting ascending from None. The key is
            ' always the first column's header text, whichever column was clicked; the brackets
            ' allow names with spaces.
            If Me.Sorting = SortOrder.None Or Me.Sorting = SortOrder.Descending Then
                Me.Sorting = SortOrder.Ascending
                dv.Sort = "[" & Me.Columns(0).Text & "] ASC"
            ElseIf Me.Sorting = SortOrder.Ascending Then
                Me.Sorting = SortOrder.Descending
                dv.Sort = "[" & Me.Columns(0).Text & "] DESC"
            End If
            ' The comparer snapshots row positions when built, so a new one is needed after each
            ' Sort change; assigning it re-sorts the items.
            Me.ListViewItemSorter = New DataViewOrderComparer(dv)
        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub cm_CurrentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' A position outside Items, such as -1 for an empty list, throws and is ignored.
            Me.Items(cm.Position).Selected = True
        Catch ex As System.Exception

        End Try

    End Sub
    Private Sub Bind()
        Dim dtDataset As DataSet = Nothing
        Try
            If Not cm Is Nothing Then
                RemoveHandler cm.CurrentChanged, AddressOf cm_CurrentChanged
                cm = Nothing
            End If
            Me.Clear()
            ' The old sorter holds positions from the previous view, so it is dropped before new
            ' items are added.
            Me.ListViewItemSorter = Nothing
            If Not mdtData Is Nothing Then
                ' BindingContext needs a data source and member name, so the table is bound through
                ' its DataSet (or a new one wrapping it) by TableName.
                dtDataset = mdtData.DataSet
                If dtDataset Is Nothing Then
                    dtDataset = New DataSet
                    dtDataset.Tables.Add(mdtData)
                End If
                ' BindingContext hands back one manager per source and member, so controls bound
                ' to the same DataSet and table share this position.
                cm = CType(Me.BindingContext(dtDataset, mdtData.TableName), CurrencyManager)
                AddHandler cm.CurrentChanged, AddressOf cm_CurrentChanged
                dv = CType(cm.List, DataView)
                For Each dcCol As DataColumn In mdtData.Columns
                    Me.Columns.Add(dcCol.ColumnName, dcCol.ColumnName)
                Next
                For Each obj As Object In mdtData.Rows
                    Dim lvwItem As New ListViewItem
                    For Each dcCol As DataColumn In mdtData.Columns
                        ' Columns follow table order, so the first table column fills the item
                        ' text and the rest become subitems in order.
                        If Me.Columns(dcCol.ColumnName).Index = 0 Then
                            lvwItem.Text = obj(dcCol.ColumnName).ToString()
                        Else
                            lvwItem.SubItems.Add(obj(dcCol.ColumnName).ToString)
                        End If
                    Next
                    lvwItem.Tag = obj
                    Me.Items.Add(lvwItem)
                Next

                ' Starts ascending by the first column, so the first header click switches to
                ' descending.
                Me.Sorting = SortOrder.Ascending
                dv.Sort = "[" & Me.Columns(0).Text & "] ASC"
                Me.ListViewItemSorter = New DataViewOrderComparer(dv)
            End If
        Catch ex As System.Exception

        End Try
    End Sub

#Region "Communication with the HeaderControl"

    Private Structure NMHDR
        Public hwndFrom As IntPtr
        Public idFrom As Int32
        Public code As Int32
    End Structure

    Private Const WM_NOTIFY As Int32 = &H4E
    Private Const HDN_FIRST As Int32 = (0 - 300)
    ''' <summary>
    ''' With HDN_FIRST at -300 these are -306 and -326, the ANSI and Unicode begin-track codes.
    ''' </summary>
    Private Const HDN_BEGINTRACKA As Int32 = (HDN_FIRST - 6)
    Private Const HDN_BEGINTRACKW As Int32 = (HDN_FIRST - 26)
    Private Const WM_HSCROLL As Int32 = &H114
    Private Const WM_VSCROLL As Int32 = &H115
    Private Const LVM_GETHEADER As Int32 = &H101F

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim myMessage As Boolean = True

        Try
            Select Case m.Msg
                Case WM_NOTIFY
                    Dim nm As NMHDR = m.GetLParam(GetType(NMHDR)) 'it is m.GetLParam  function that returns NMHDR structure
                    If nm.code = HDN_BEGINTRACKA OrElse nm.code = HDN_BEGINTRACKW Then
                        ' A nonzero result stops the header from starting a column resize drag,
                        ' and the message is not passed on.
                        m.Result = New IntPtr(1)
                        myMessage = False
                    End If
                Case WM_HSCROLL
                    RaiseEvent Scroll(Me, New EventArgs)
                Case WM_VSCROLL
                    RaiseEvent Scroll(Me, New EventArgs)
            End Select
        Catch ex As System.Exception

        Finally
            ' In Finally so base handling still runs when the code above throws.
            If myMessage Then
                MyBase.WndProc(m)
            End If
        End Try
    End Sub

#End Region

    Private Class HeaderControl
        Inherits NativeWindow

        Private Declare Auto Function SendMessage Lib "User32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

        Private Const WM_MOUSEMOVE As Int32 = &H200
        Private Const WM_SETCURSOR As Int32 = &H20

        Private Const WM_LBUTTONDBLCLK As Int32 = &H203

        Private mlvwParent As PTDataBoundListview = Nothing

        Friend Sub New(ByVal obj As PTDataBoundListview)
            mlvwParent = obj
            ' LVM_GETHEADER needs the list's handle, which is why this is built from
            ' OnCreateControl.
            Dim hwnd As IntPtr = SendMessage(obj.Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero)
            Me.AssignHandle(hwnd)
        End Sub

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            Dim myMessage As Boolean = True

            Try
                Dim x As Long
                Dim y As Long
                Select Case m.Msg
                    Case WM_SETCURSOR, WM_LBUTTONDBLCLK 'Disable the resizing of the column by changing the cursor
                        m.Result = New IntPtr(1)
                        myMessage = False
                    Case WM_MOUSEMOVE
                        x = GET_X_LPARAM(m.LParam.ToInt64())
                        y = GET_Y_LPARAM(m.LParam.ToInt64())
                End Select
            Catch ex As System.Exception

            Finally
                If myMessage Then
                    MyBase.WndProc(m)
                End If
            End Try

        End Sub

        Protected Function GET_X_LPARAM(lParam As Long) As Long
            ' Pads the hex text and keeps its last eight digits, the low 32 bits; the low four
            ' digits are x. For &H00320064, x is &H0064 = 100, always 0 to 65535.
            Dim s1 As String = "00000000" + Hex(lParam)
            Dim s0 As String = s1.Substring(s1.Length - 8, 8)
            GET_X_LPARAM = CLng("&H" + s0.Substring(s0.Length - 4, 4))
        End Function

        Protected Function GET_Y_LPARAM(lParam As Long) As Long
            Dim s1 As String = "00000000" + Hex(lParam)
            Dim s0 As String = s1.Substring(s1.Length - 8, 8)
            ' Takes the high four of those digits: for &H00320064, y is &H0032 = 50.
            GET_Y_LPARAM = CLng("&H" + s0.Substring(0, 4))
        End Function
    End Class

    Private Class DataViewOrderComparer
        Implements System.Collections.IComparer

        Private mdicOrder As New Dictionary(Of DataRow, Integer)

        Friend Sub New(ByVal view As DataView)
            For i As Integer = 0 To view.Count - 1
                mdicOrder(view(i).Row) = i
            Next
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' With view order C, A, B, positions are C=0, A=1, B=2, so Compare(A, B) = -1 and A
            ' sorts first.
            Return PositionOf(x) - PositionOf(y)
        End Function

        Private Function PositionOf(ByVal item As Object) As Integer
            Dim pos As Integer = 0
            If mdicOrder.TryGetValue(CType(CType(item, ListViewItem).Tag, DataRow), pos) Then
                Return pos
            End If
            ' Rows missing from the snapshot sort before every known row.
            Return -1
        End Function
    End Class

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        mobjHeader = New HeaderControl(Me)
    End Sub

End Class
End Namespace
