Imports System.ComponentModel

Namespace Global.PTMACPComboCtl

    ''' <summary>
    ''' Implemented by controls that keep the label shown beside them.
    ''' </summary>
    Public Interface ILabeledControl
        Property ReleatedLabel() As System.Windows.Forms.Label
    End Interface

    ''' <summary>
    ''' A combo box whose entries are the rows of a DataTable. The box shows the DisplayMember column of
    ''' the chosen row (its Text is that value); the drop-down list shows the ColumnsToDisplay columns side
    ''' by side. The entries follow Table alone: items put into the box some other way are replaced by the
    ''' table's rows before the box is used.
    ''' </summary>
    Public Class PTMACPCombo
        Inherits ComboBox

        Private mobjTable As DataTable
        Private mastrColumns() As String = New String() {}
        Private mbolSyncing As Boolean
        Private mstrShownText As String = ""

        ''' <summary>One row of the table as an entry of the box; its text is the DisplayMember value.</summary>
        Private NotInheritable Class ComboRow
            Public ReadOnly Row As DataRow
            Private ReadOnly mobjOwner As PTMACPCombo
            Public Sub New(ByVal owner As PTMACPCombo, ByVal row As DataRow)
                mobjOwner = owner
                Me.Row = row
            End Sub
            Public Overrides Function ToString() As String
                Return mobjOwner.CellText(Row, mobjOwner.DisplayMember)
            End Function
        End Class

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        <DefaultValue(GetType(DataTable), Nothing)>
        Public Property Table() As DataTable
            Get
                Return mobjTable
            End Get
            Set(ByVal value As DataTable)
                mobjTable = value
                SyncItems()
            End Set
        End Property

        ''' <summary>The row shown, or Nothing; setting a row of Table shows it, Nothing empties the box.</summary>
        <Browsable(False), DefaultValue(GetType(DataRow), Nothing)>
        Public Property SelectedRow() As DataRow
            Get
                SyncItems()
                Dim objRow As ComboRow = TryCast(MyBase.SelectedItem, ComboRow)
                Return If(objRow Is Nothing, Nothing, objRow.Row)
            End Get
            Set(ByVal value As DataRow)
                SyncItems()
                If value Is Nothing OrElse mobjTable Is Nothing Then
                    MyBase.SelectedIndex = -1
                Else
                    MyBase.SelectedIndex = mobjTable.Rows.IndexOf(value)
                End If
            End Set
        End Property

        ''' <summary>The columns that the drop-down list shows for each row, in this order.</summary>
        Public Property ColumnsToDisplay() As String()
            Get
                Return mastrColumns
            End Get
            Set(ByVal value As String())
                mastrColumns = If(value, New String() {})
                DrawMode = If(mastrColumns.Length > 1, DrawMode.OwnerDrawFixed, DrawMode.Normal)
                SyncItems()
            End Set
        End Property

        Public Overrides Property SelectedIndex() As Integer
            Get
                Return MyBase.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SyncItems()
                MyBase.SelectedIndex = value
            End Set
        End Property

        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                SyncItems()
                MyBase.Text = value
            End Set
        End Property

        ''' <summary>A new row shown is a new Text: TextChanged follows every change of selection (once).</summary>
        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If Text <> mstrShownText Then OnTextChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            mstrShownText = Text
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            SyncItems()
            MyBase.OnEnter(e)
        End Sub

        Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
            SyncItems()
            MyBase.OnDropDown(e)
        End Sub

        ''' <summary>Makes the entries of the box the rows of Table, keeping the row shown.</summary>
        Private Sub SyncItems()
            If mobjTable Is Nothing OrElse mbolSyncing Then Return
            Dim bolSame As Boolean = (MyBase.Items.Count = mobjTable.Rows.Count)
            For i As Integer = 0 To MyBase.Items.Count - 1
                If Not bolSame Then Exit For
                Dim objItem As ComboRow = TryCast(MyBase.Items(i), ComboRow)
                bolSame = objItem IsNot Nothing AndAlso objItem.Row Is mobjTable.Rows(i)
            Next
            If bolSame Then Return

            mbolSyncing = True
            Try
                Dim objShown As ComboRow = TryCast(MyBase.SelectedItem, ComboRow)
                BeginUpdate()
                MyBase.Items.Clear()
                For Each objRow As DataRow In mobjTable.Rows
                    MyBase.Items.Add(New ComboRow(Me, objRow))
                Next
                EndUpdate()
                If objShown IsNot Nothing Then MyBase.SelectedIndex = mobjTable.Rows.IndexOf(objShown.Row)
                DropDownWidth = Math.Max(Width, ColumnWidths().Sum() + 4)
            Finally
                mbolSyncing = False
            End Try
        End Sub

        Private Function CellText(ByVal objRow As DataRow, ByVal strColumn As String) As String
            If objRow.RowState = DataRowState.Detached OrElse objRow.RowState = DataRowState.Deleted Then Return ""
            If String.IsNullOrEmpty(strColumn) OrElse Not objRow.Table.Columns.Contains(strColumn) Then
                Return If(objRow.Table.Columns.Count > 0, objRow(0).ToString(), "")
            End If
            Return objRow(strColumn).ToString()
        End Function

        ''' <summary>The width of each shown column: its widest value and a gap.</summary>
        Private Function ColumnWidths() As Integer()
            Dim aintWidths(mastrColumns.Length - 1) As Integer
            If mobjTable Is Nothing Then Return aintWidths
            For c As Integer = 0 To mastrColumns.Length - 1
                For Each objRow As DataRow In mobjTable.Rows
                    aintWidths(c) = Math.Max(aintWidths(c), TextRenderer.MeasureText(CellText(objRow, mastrColumns(c)), Font).Width + 8)
                Next
            Next
            Return aintWidths
        End Function

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < MyBase.Items.Count Then
                Dim objRow As ComboRow = TryCast(MyBase.Items(e.Index), ComboRow)
                If objRow Is Nothing OrElse (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit Then
                    TextRenderer.DrawText(e.Graphics, GetItemText(MyBase.Items(e.Index)), e.Font, e.Bounds, e.ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
                Else
                    Dim intLeft As Integer = e.Bounds.Left
                    Dim aintWidths() As Integer = ColumnWidths()
                    For c As Integer = 0 To mastrColumns.Length - 1
                        Dim rect As New Rectangle(intLeft, e.Bounds.Top, aintWidths(c), e.Bounds.Height)
                        TextRenderer.DrawText(e.Graphics, CellText(objRow.Row, mastrColumns(c)), e.Font, rect, e.ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
                        intLeft += aintWidths(c)
                    Next
                End If
            End If
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub

    End Class

    ''' <summary>A PTMACPCombo that keeps the label shown beside it (custom fields).</summary>
    Public Class LabeledComboBox
        Inherits PTMACPCombo
        Implements ILabeledControl, Global.MiviTix.ILabeledControl

        Private mobjLabel As System.Windows.Forms.Label

        Public Property ReleatedLabel() As System.Windows.Forms.Label Implements ILabeledControl.ReleatedLabel, Global.MiviTix.ILabeledControl.ReleatedLabel
            Get
                Return mobjLabel
            End Get
            Set(ByVal value As System.Windows.Forms.Label)
                mobjLabel = value
            End Set
        End Property
    End Class

    ''' <summary>A text box that keeps the label shown beside it (custom fields).</summary>
    Public Class LabeledTextBox
        Inherits TextBox
        Implements ILabeledControl, Global.MiviTix.ILabeledControl

        Private mobjLabel As System.Windows.Forms.Label

        Public Property ReleatedLabel() As System.Windows.Forms.Label Implements ILabeledControl.ReleatedLabel, Global.MiviTix.ILabeledControl.ReleatedLabel
            Get
                Return mobjLabel
            End Get
            Set(ByVal value As System.Windows.Forms.Label)
                mobjLabel = value
            End Set
        End Property
    End Class

End Namespace
