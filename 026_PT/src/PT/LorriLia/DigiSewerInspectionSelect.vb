' Lets the user pick one inspection row from a private copy of a DataSet. Only inspections with a
' flagged scan file are kept, and the host must confirm that file through the ValidatePath event
' and a matching section row must exist. The caller sets Data before showing the form, handles
' ValidatePath, then reads DialogResult and SelectedRow. On load, rows that fail are removed: with
' none left the form closes with OK and no row, with one left that row is chosen without showing
' the grid, and otherwise the grid lists them for the OK and Cancel buttons.
Imports System.Data
Imports System.ComponentModel

Namespace PT.LorriLia
Public Class DigiSewerInspectionSelect
    ''' <summary>
    ''' Owned by this form and disposed and cleared when it closes, so Data must be assigned again
    ''' before each showing.
    ''' </summary>
    Private mData As DataSet = Nothing
    Private mSelectedRow As DataRow = Nothing
    ''' <summary>
    ''' Handlers get a scan file path and set Result to True to keep the inspection; with no handler
    ''' Result stays False and every inspection is dropped.
    ''' </summary>
    Public Event ValidatePath(ByVal Path As String, ByRef Result As Boolean)


    Public Property Data() As DataSet
        Get
            Return mData
        End Get
        Set(ByVal value As DataSet)
            ' Storing a copy means removing rows and writing node values during load never touch
            ' the caller's DataSet; Nothing makes the load cancel.
            If value IsNot Nothing Then
                mData = value.Copy
            Else
                mData = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' A row of the private copy's SI_T table, whose DataSet is disposed when the form closes;
    ''' Nothing after Cancel or when no inspection qualified.
    ''' </summary>
    Public ReadOnly Property SelectedRow() As DataRow
        Get
            Return mSelectedRow
        End Get
    End Property

    Private Sub DigiSewerInspectionSelect_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If mData IsNot Nothing Then
                mData.Dispose() : mData = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DigiSewerInspectionSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' With no data there is nothing to choose, so the dialog cancels before any table is
            ' read.
            If mData Is Nothing Then
                mSelectedRow = Nothing
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
                Return
            End If
            '
            Dim intRow As Integer = 0
            ' intRow advances only when a row is kept, because removing a row shifts the next one
            ' into the same index; e.g. with rows A, B, C and B removed, C is examined at index 1.
            Do While intRow < mData.Tables("SI_T").Rows.Count
                Dim InspectionRow As DataRow = mData.Tables("SI_T").Rows(intRow)
                ' Only inspections whose SI_ScanExFlag is -1 are candidates; the null test comes
                ' first so the comparison never sees DBNull.
                If IsDBNull(InspectionRow.Item("SI_ScanExFlag")) OrElse InspectionRow.Item("SI_ScanExFlag") <> -1 Then
                    mData.Tables("SI_T").Rows.Remove(InspectionRow)
                Else
                    ' An observation counts only if it is unchanged, linked to this inspection
                    ' through SO_Inspecs_ID, flagged -1 and carrying a file name.
                    Dim MyObservations As EnumerableRowCollection(Of DataRow) = From observation As DataRow In mData.Tables("SO_T") Where observation.RowState = DataRowState.Unchanged AndAlso observation.Item("SO_Inspecs_ID") = InspectionRow.Item("SI_ID") AndAlso Not IsDBNull(observation.Item("SO_ScanExFlag1")) AndAlso observation.Item("SO_ScanExFlag1") = -1 AndAlso Not IsDBNull(observation.Item("SO_ScanExFilename1"))
                    If MyObservations.Count <= 0 Then
                        mData.Tables("SI_T").Rows.Remove(InspectionRow)
                    Else
                        Dim blnValidated As Boolean = False
                        ' Only the first matching observation's file name is checked.
                        RaiseEvent ValidatePath(MyObservations(0).Item("SO_ScanExFilename1"), blnValidated)
                        If Not blnValidated Then
                            mData.Tables("SI_T").Rows.Remove(InspectionRow)
                        Else
                            ' An inspection whose section is not found is dropped.
                            Dim MySections As EnumerableRowCollection(Of DataRow) = From section In mData.Tables("S_T") Where section.Item("S_ID") = InspectionRow.Item("SI_Section_ID")
                            If MySections.Count <= 0 Then
                                mData.Tables("SI_T").Rows.Remove(InspectionRow)
                            Else
                                ' Copying the section's nodes into the inspection gives the grid
                                ' its Start and End columns.
                                InspectionRow.Item("SI_OrigStartNode") = MySections(0).Item("S_StartNode")
                                InspectionRow.Item("SI_OrigEndNode") = MySections(0).Item("S_EndNode")
                                intRow += 1
                            End If
                        End If
                    End If
                End If
            Loop
            ' Commits the node edits so every remaining row is Unchanged.
            mData.AcceptChanges()
            '
            If mData.Tables("SI_T").Rows.Count <= 0 Then
                mSelectedRow = Nothing
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
                Return
            ElseIf mData.Tables("SI_T").Rows.Count = 1 Then
                ' A single candidate is chosen without showing the grid.
                mSelectedRow = mData.Tables("SI_T").Rows(0)
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
                Return
            End If
            '
            dgvInfo.MultiSelect = False
            dgvInfo.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvInfo.DataSource = mData
            dgvInfo.DataMember = "SI_T"
            ' Names are compared in upper case so the match ignores case; listed columns get
            ' captions and formats, Start and End move to the first two display positions, and all
            ' others are hidden.
            For Each column As DataGridViewColumn In dgvInfo.Columns
                Select Case column.Name.ToUpper
                    Case "SI_AutoNumber".ToUpper
                        column.HeaderText = "Inspection Number"
                    Case "SI_InspectionDir".ToUpper
                        column.HeaderText = "Direction"
                    Case "SI_InspectedLengthFeet".ToUpper
                        column.HeaderText = "Televised Length"
                        ' e.g. 12.5 displays as 12.50.
                        column.DefaultCellStyle.Format = "0.00"
                    Case "SI_Operator".ToUpper
                        column.HeaderText = "Operator"
                    Case "SI_ReasonOfInspection".ToUpper
                        column.HeaderText = "Purpose"
                    Case "SI_InspectionStartTime".ToUpper
                        column.HeaderText = "Time"
                        column.DefaultCellStyle.Format = "hh:mm tt"
                    Case "SI_InspDate".ToUpper
                        column.HeaderText = "Date"
                        column.DefaultCellStyle.Format = "MMM dd, yyyy"
                    Case "SI_Customer".ToUpper
                        column.HeaderText = "Customer"
                    Case "SI_OrigStartNode".ToUpper
                        column.HeaderText = "Start"
                        column.DisplayIndex = 0
                    Case "SI_OrigEndNode".ToUpper
                        column.HeaderText = "End"
                        column.DisplayIndex = 1
                    Case Else
                        column.Visible = False
                End Select
            Next
            '
        Catch ex As Exception
            ' Any failure is reported as Cancel with no selection.
            mSelectedRow = Nothing
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The grid is bound to SI_T, so a selected item is a DataRowView whose Row is the
        ' inspection row; with MultiSelect off, index 0 is the one selected row.
        mSelectedRow = CType(dgvInfo.SelectedRows(0).DataBoundItem, DataRowView).Row
        ' Setting DialogResult closes a form shown modally.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        mSelectedRow = Nothing
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
End Namespace
