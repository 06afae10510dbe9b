' Picks one inspection record from a Jet database file and returns its InspectionID in
' SelectedInspectionID. Callers set DBPath and InspectionType and then call Init, which either
' settles the choice at once or leaves the list open for the user. FillData runs the query for the
' current type and reports the outcome as a DialogResult code. Init and Type_CheckedChanged turn
' that code into the form's own result. The mainline and lateral option buttons go through
' Type_CheckedChanged, which refills the list and may probe the other type, while cmdOK and
' cmdCancel close the form.
Namespace PT.NASSCO
Public Class ImportInspectionSelect

    ''' <summary>
    ''' Full path of the database file; FillData returns Cancel when it is empty or names no
    ''' existing file.
    ''' </summary>
    Public Property DBPath() As String = ""
    Public Property InspectionType() As NASSCOExchange.InspectionTypes = NASSCOExchange.InspectionTypes.itMainline
    ''' <summary>
    ''' -1 means no inspection is chosen; each failure and cancel path resets it to -1, and cmdOK
    ''' can still close with OK while it is -1, so callers must check it.
    ''' </summary>
    Public Property SelectedInspectionID() As Long = -1

    Private Sub ImportInspectionSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Must run after DBPath and InspectionType are set, because it branches on the type and may
    ''' fill the list and set DialogResult straight away.
    ''' </summary>
    Friend Sub Init()
        'Sets up the display of things
        Try

            ' Setting DialogResult on a form shown modally ends the dialog, so the OK and Cancel
            ' branches below can close it without user input.
            Select Case Me.InspectionType
                Case NASSCOExchange.InspectionTypes.itUndefined
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Case NASSCOExchange.InspectionTypes.itMainline
                    ' Checking an option raises Type_CheckedChanged when its state changes, and
                    ' that handler sets the type and fills the list; no branch here calls FillData
                    ' for mainline or lateral.
                    Me.optMainline.Checked = True
                Case NASSCOExchange.InspectionTypes.itLateral
                    Me.optLateral.Checked = True
                Case NASSCOExchange.InspectionTypes.itManhole
                    ' Manhole inspections have no alternate type to switch to, so both options are
                    ' hidden and the list is filled directly.
                    Me.optLateral.Visible = False
                    Me.optMainline.Visible = False

                    Select Case FillData()
                        Case Windows.Forms.DialogResult.OK
                            ' FillData already stored the single row's ID; it is read again
                            ' through the list after ValueMember points at InspectionID, so that
                            ' SelectedValue yields the key rather than the row.
                            Me.lvwInspections.SelectedIndex = 0
                            Me.lvwInspections.ValueMember = "InspectionID"
                            Me.SelectedInspectionID = CType(Me.lvwInspections.SelectedValue, Long)
                            Me.DialogResult = Windows.Forms.DialogResult.OK

                        ' With several rows the form stays open with the first entry highlighted,
                        ' and the user confirms through cmdOK.
                        Case Windows.Forms.DialogResult.Yes
                            'Multiple items, cancel pending a new screen
                            Me.lvwInspections.SelectedIndex = 0

                        Case Windows.Forms.DialogResult.None
                            'No items, return
                            Me.SelectedInspectionID = -1
                            Me.DialogResult = Windows.Forms.DialogResult.Cancel

                        Case Windows.Forms.DialogResult.Cancel
                            'Data error, bubble
                            Me.SelectedInspectionID = -1
                            Me.DialogResult = Windows.Forms.DialogResult.Cancel

                        Case Windows.Forms.DialogResult.Retry
                            'Unknown/unhandled error, bubble
                            Me.SelectedInspectionID = -1
                            Me.DialogResult = Windows.Forms.DialogResult.Cancel

                    End Select
            End Select

        Catch ex As Exception
            'Nothing to do
        End Try

    End Sub

    ''' <summary>
    ''' Returns None for no rows, OK for exactly one row with its ID already stored, Yes for several
    ''' rows, Cancel when a precondition fails, and Retry when any exception is raised.
    ''' </summary>
    Private Function FillData() As Windows.Forms.DialogResult

        'Collects the appropriate data and shows it

        Dim dt As DataTable = Nothing
        Dim oConn As OleDb.OleDbConnection = Nothing
        Dim da As OleDb.OleDbDataAdapter = Nothing

        Try
            ' Clearing the ID and the data source first means every early return leaves an empty
            ' list and no stale selection.
            SelectedInspectionID = -1
            lvwInspections.DataSource = Nothing
            lvwInspections.DataMember = ""

            ' A non-empty path, an existing file and a defined type are all required, and any miss
            ' returns Cancel before a connection is built.
            If Me.DBPath.Length <= 0 Then
                Return Windows.Forms.DialogResult.Cancel
            End If

            If IO.File.Exists(Me.DBPath) = False Then
                Return Windows.Forms.DialogResult.Cancel
            End If

            If Me.InspectionType = NASSCOExchange.InspectionTypes.itUndefined Then
                Return Windows.Forms.DialogResult.Cancel
            End If

            ' The connection is never opened here; the adapter's Fill opens it and closes it
            ' again.
            oConn = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.DBPath)

            Select Case Me.InspectionType
                Case NASSCOExchange.InspectionTypes.itMainline
                    da = New OleDb.OleDbDataAdapter("SELECT * FROM Inspections", oConn)
                Case NASSCOExchange.InspectionTypes.itLateral
                    ' Only lateral rows whose PACPInspectionID is null or 0 are listed.
                    da = New OleDb.OleDbDataAdapter("SELECT * FROM LACP_Inspections WHERE (PACPInspectionID IS NULL) OR PACPInspectionID = 0", oConn)
                Case NASSCOExchange.InspectionTypes.itManhole
                    da = New OleDb.OleDbDataAdapter("SELECT * FROM MH_Inspections", oConn)
            End Select

            dt = New DataTable
            da.Fill(dt)

            ' For example, a single row with InspectionID 42 returns OK and leaves
            ' SelectedInspectionID at 42, while two or more rows return Yes and leave it at -1 for
            ' the user to choose.
            If dt.Rows.Count <= 0 Then
                Return Windows.Forms.DialogResult.None

            ElseIf dt.Rows.Count = 1 Then
                'Only one item, don't bother showing list...
                Me.lvwInspections.DataSource = dt
                Me.lvwInspections.DisplayMember = dt.TableName
                Me.SelectedInspectionID = CType(dt.Rows(0).Item("InspectionID"), Long)
                dt = Nothing
                Return Windows.Forms.DialogResult.OK

            Else
                Me.lvwInspections.DataSource = dt
                Me.lvwInspections.DisplayMember = dt.TableName
                dt = Nothing
                Me.lvwInspections.ItemHeight = 18
                Return Windows.Forms.DialogResult.Yes
            End If

        Catch ex As Exception
            'Unknown, bubble up
            Return Windows.Forms.DialogResult.Retry

        Finally
            ' Runs on every return path, including the early Cancel returns where both objects are
            ' still Nothing.
            If da IsNot Nothing Then da.Dispose()
            da = Nothing

            If oConn IsNot Nothing Then oConn.Dispose()
            oConn = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Always ends with Cancel and closes, even if clearing the ID or the list throws.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Try
            'Hides the form
            SelectedInspectionID = -1
            lvwInspections.DataSource = Nothing

        Catch ex As Exception
            'Nothing to do
        Finally
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' The result is OK even with nothing selected, in which case SelectedInspectionID stays -1; a
    ''' failed conversion of the selected value also leaves -1.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            SelectedInspectionID = -1
            If lvwInspections.SelectedIndex >= 0 Then
                lvwInspections.ValueMember = "InspectionID"
                SelectedInspectionID = CType(lvwInspections.SelectedValue, Long)
            End If
        Catch ex As Exception
            'Do nothing
        Finally
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Both option buttons share this handler; unchecking one also raises it, but only the newly
    ''' checked button's call does any work.
    ''' </summary>
    Private Sub Type_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMainline.CheckedChanged, optLateral.CheckedChanged

        ' A Static local keeps its value between calls on this form, so it blocks nested runs
        ' caused by the code below setting Checked on an option button.
        Static InCheck As Boolean = False

        ' Only the call that set the guard clears it, so a nested call that was turned away cannot
        ' release the guard early in its Finally block.
        Dim DoneIt As Boolean = False

        Try

            'Checks, and if a change occurred, repopulates the list
            If CType(CType(sender, Windows.Forms.RadioButton).Checked, Boolean) = True Then
                If InCheck = False Then

                    InCheck = True
                    DoneIt = True

                    If optLateral.Equals(sender) = True Then
                        Me.InspectionType = NASSCOExchange.InspectionTypes.itLateral
                    Else
                        Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline
                    End If
                    Dim Result As Windows.Forms.DialogResult = FillData()

                    Select Case Result
                        Case Windows.Forms.DialogResult.Retry
                            'Returns?
                            Me.SelectedInspectionID = -1
                            Me.DialogResult = Windows.Forms.DialogResult.Cancel
                            Exit Sub 'Short circuit

                        ' The chosen type has no rows, so the other type is tried; if that one has
                        ' rows, the form switches to it instead of closing.
                        Case Windows.Forms.DialogResult.None
                            'Second chance?
                            If Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline Then
                                Me.InspectionType = NASSCOExchange.InspectionTypes.itLateral
                            Else
                                Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline
                            End If
                            Result = FillData()

                            Select Case Result
                                Case Windows.Forms.DialogResult.Retry
                                    'Returns?
                                    Me.SelectedInspectionID = -1
                                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                                    Exit Sub 'Short circuit

                                Case Windows.Forms.DialogResult.None
                                    'Nothing to do
                                    Me.SelectedInspectionID = -1
                                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                                    Exit Sub 'Short circuit

                                Case Windows.Forms.DialogResult.OK
                                    Me.lvwInspections.SelectedIndex = 0
                                    Me.lvwInspections.ValueMember = "InspectionID"
                                    Me.SelectedInspectionID = CType(Me.lvwInspections.SelectedValue, Long)
                                    Me.DialogResult = Windows.Forms.DialogResult.OK

                                Case Windows.Forms.DialogResult.Yes
                                    Me.lvwInspections.SelectedIndex = 0
                                    If Me.InspectionType = NASSCOExchange.InspectionTypes.itLateral Then
                                        ' Checking the option for the type that has rows raises
                                        ' this handler again, but InCheck turns that call away, so
                                        ' the button only follows the list.
                                        Me.optLateral.Checked = True
                                    Else
                                        Me.optMainline.Checked = True
                                    End If


                                Case Windows.Forms.DialogResult.Cancel
                                    'Returns?
                                    Me.SelectedInspectionID = -1
                                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                                    Exit Sub 'Short circuit
                            End Select

                        ' Example: mainline has one row with ID 7, so 7 is kept in OtherID and
                        ' lateral is probed. If lateral is empty or fails, the type flips back and
                        ' the dialog closes with 7. If lateral has rows, the type flips back and
                        ' the single mainline row is reloaded, and the form stays open.
                        Case Windows.Forms.DialogResult.OK
                            Me.lvwInspections.SelectedIndex = 0
                            Me.lvwInspections.ValueMember = "InspectionID"
                            Me.SelectedInspectionID = CType(Me.lvwInspections.SelectedValue, Long)
                            Dim OtherID As Long = Me.SelectedInspectionID
                            If Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline Then
                                Me.InspectionType = NASSCOExchange.InspectionTypes.itLateral
                            Else
                                Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline
                            End If
                            Result = FillData()

                            Select Case Result
                                Case Windows.Forms.DialogResult.None, Windows.Forms.DialogResult.Cancel, Windows.Forms.DialogResult.Retry
                                    If Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline Then
                                        Me.InspectionType = NASSCOExchange.InspectionTypes.itLateral
                                    Else
                                        Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline
                                    End If
                                    'handle other...
                                    Me.SelectedInspectionID = OtherID
                                    Me.DialogResult = Windows.Forms.DialogResult.OK
                                    Exit Sub

                                Case Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Yes
                                    If Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline Then
                                        Me.InspectionType = NASSCOExchange.InspectionTypes.itLateral
                                    Else
                                        Me.InspectionType = NASSCOExchange.InspectionTypes.itMainline
                                    End If
                                    ' The result is ignored here; this refill restores the
                                    ' original type's list, and FillData's single-row path stores
                                    ' the ID again.
                                    FillData()
                            End Select

                        Case Windows.Forms.DialogResult.Yes
                            'Nothing to do...
                            Me.lvwInspections.SelectedIndex = 0 'make sure to select the first one

                        Case Windows.Forms.DialogResult.Cancel
                            'Returns?
                            Me.SelectedInspectionID = -1
                            Me.DialogResult = Windows.Forms.DialogResult.Cancel
                            Exit Sub 'Short circuit
                    End Select
                End If
            End If

        Catch ex As Exception
            ' Errors are shown and the form stays open; the Finally block still releases the
            ' guard.
            MessageBox.Show("Error in CheckChanged:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If DoneIt = True Then
                InCheck = False
            End If
        End Try

    End Sub

End Class
End Namespace
