Imports System.Windows
Imports Microsoft.InteropFormTools
Imports Microsoft.VisualBasic.ControlChars
Imports ADODB

Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

#Region "USER DEFINED METHODS"
    ''' <summary>
    ''' Rebuilds the custom tab from the columns of objRS. Columns already on the standard form are
    ''' skipped. Each other column gets a combo box if FieldValues has a matching row, and a text
    ''' box otherwise. Any exception is swallowed by the outer Catch, which stops the build at that
    ''' column. The FieldValues recordset is always closed in Finally.
    ''' </summary>
    Private Sub CreateCustomFields(ByVal objRS As ADODB.Recordset)
        Dim objRSFields As ADODB.Recordset = Nothing
        Dim objField As ADODB.Field = Nothing
        Dim objTextBox As LabeledTextBox = Nothing
        Dim objComboBox As LabeledComboBox = Nothing
        Try
            ' Focus handlers are removed before the controls are rebuilt. They are added again
            ' near the end, after the new controls exist, so keep these two calls as a pair.
            SearchControls(AddressOf RemoveFocusHandlers, Nothing, Nothing, False, Nothing, MACPHeader.Operation.And)
            ClearCustomFields()

            ' Exit Try jumps to Finally, so nothing is added and the custom tab is not shown.
            If objRS Is Nothing Then
                Exit Try
            End If

            'Exit if the inspection does not have an open recordset.
            If objRS.State <> ADODB.ObjectStateEnum.adStateOpen Then
                Exit Try
            End If

            'Open a new recordset for querying
            objRSFields = New ADODB.Recordset()

            'Open the FieldValues table
            Try
                ' A failed open is ignored here. objRSFields then stays closed, the State check
                ' below fails, and every custom column gets a text box. The static, read-only
                ' cursor on the inspection's own connection lets MoveLast, MoveFirst and Find run
                ' below.
                objRSFields.Open("SELECT * FROM FieldValues", objRS.ActiveConnection, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            Catch ex As Exception
            End Try

            'Loop through each field in the recordset and add a custom field for it if necessary
            For Each objField In objRS.Fields
                ' Names are upper-cased first, so the match ignores case. Every standard column
                ' needs its own Case here. Without one, it also gets a duplicate input on the
                ' custom tab.
                Select Case objField.Name.ToUpper()
                    Case "MHID"
                        'Do nothing
                    Case "DISCNAME"
                        'Do nothing
                    Case "GIS_MAP"
                        'Do nothing
                    Case "STRUCTURAL_GRADING"
                        'Do nothing
                    Case "O_&_M_GRADING"
                        'Do nothing
                    Case "SURVEYED_BY"
                        'Do nothing
                    Case "CERTIFICATE_NUMBER"
                        'Do nothing
                    Case "OWNER"
                        'Do nothing
                    Case "CUSTOMER"
                        'Do nothing
                    Case "DRAINAGE_AREA"
                        'Do nothing
                    Case "WORKORDER"
                        'Do nothing
                    Case "PROJECT"
                        'Do nothing
                    Case "PO_NUMBER"
                        'Do nothing
                    Case "DATE"
                        'Do nothing
                    Case "TIME"
                        'Do nothing
                    Case "STREET"
                        'Do nothing
                    Case "CITY"
                        'Do nothing
                    Case "LOCATION_DETAILS"
                        'Do nothing
                    Case "MANHOLE_NUMBER"
                        'Do nothing
                    Case "PRESSUREVALUE"
                        'Do nothing
                    Case "RIM_TO_INVERT"
                        'Do nothing
                    Case "RIM_TO_GRADE"
                        'Do nothing
                    Case "GRADE_TO_INVERT"
                        'Do nothing
                    Case "MH_USE"
                        'Do nothing
                    Case "YEAR_BUILT"
                        'Do nothing
                    Case "YEAR_RENEWED"
                        'Do nothing
                    Case "MEDIA_LABEL"
                        'Do nothing
                    Case "PURPOSE"
                        'Do nothing
                    Case "CATEGORY"
                        'Do nothing
                    Case "PRE-CLEANING"
                        'Do nothing
                    Case "DATE_CLEANED"
                        'Do nothing
                    Case "WEATHER"
                        'Do nothing
                    Case "LOCATION_CODE"
                        'Do nothing
                    Case "ADDITIONAL_INFO"
                        'Do nothing
                    Case "SURFACE_TYPE_ASPHALT"
                        'Do nothing
                    Case "SURFACE_TYPE_CONCRETEPAVEMENT"
                        'Do nothing
                    Case "SURFACE_TYPE_CONCRETECOLLAR"
                        'Do nothing
                    Case "SURFACE_TYPE_GRASSDIRT"
                        'Do nothing
                    Case "SURFACE_TYPE_GRAVEL"
                        'Do nothing
                    Case "SURFACE_TYPE_OTHER"
                        'Do Nothing
                    Case "POTENTIAL_FOR_RUNOFF"
                        'Do Nothing
                    Case "ACCESS_TYPE"
                        'Do nothing
                    Case "NORTHING"
                        'Do nothing
                    Case "EASTING"
                        'Do nothing
                    Case "ELEVATION"
                        'Do nothing
                    Case "COORDINATE_SYSTEM"
                        'Do nothing
                    Case "GPS_ACCURACY"
                        'Do nothing
                    Case "INSPECTION_STATUS"
                        'Do nothing
                    Case "COVER_SHAPE"
                        'Do nothing
                    Case "COVER_SIZE"
                        'Do nothing
                    Case "COVER_SIZE_WIDTH"
                        'Do nothing
                    Case "COVER_MATERIAL"
                        'Do nothing
                    Case "COVER_TYPE_SOLID"
                        'Do nothing
                    Case "COVER_TYPE_VENTED"
                        'Do nothing
                    Case "COVER_TYPE_GASKETED"
                        'Do nothing
                    Case "COVER_TYPE_BOLTED"
                        'Do nothing
                    Case "COVER_TYPE_INNER_COVER"
                        'Do Nothing
                    Case "COVER_TYPE_LOCKING"
                        'Do nothing
                    Case "COVER_TYPE_HATCH_SINGLE"
                        'Do nothing
                    Case "COVER_TYPE_HATCH_DOUBLE"
                        'Do nothing
                    Case "COVER_TYPE_LAMPHOLE"
                        'Do nothing
                    Case "HOLE_DIAMETER"
                        'Do nothing
                    Case "HOLE_NUMBER"
                        'Do nothing
                    Case "COVER_BEARING_SURFACE_DIA"
                        'Do nothing
                    Case "COVER_BEARING_SURFACE_DIA_WIDTH"
                        'Do nothing
                    Case "COVER_FRAME_FIT"
                        'Do nothing
                    Case "COVER_CONDITION_SOUND"
                        'Do nothing
                    Case "COVER_CONDITION_CRACKED"
                        'Do Nothing
                    Case "COVER_CONDITION_BROKEN"
                        'Do nothing
                    Case "COVER_CONDITION_CORRODED"
                        'Do nothing
                    Case "COVER_CONDITION_BOLTSMISSING"
                        'Do nothing
                    Case "COVER_CONDITION_MISSING"
                        'Do nothing
                    Case "COVER_CONDITION_RESTRAINT_MISSING"
                        'Do Nothing
                    Case "COVER_CONDITION_RESTRAINT_DEFECTIVE"
                        'Do Nothing
                    Case "COVER_INSERT_TYPE"
                        'Do nothing
                    Case "INSERT_CONDITION_SOUND"
                        'Do nothing
                    Case "INSERT_CONDITION_POORLYFITTING"
                        'Do nothing
                    Case "INSERT_CONDITION_CRACKED"
                        'Do nothing
                    Case "INSERT_CONDITION_LEAKING"
                        'Do nothing
                    Case "INSERT_CONDITION_INSERTFELL"
                        'Do nothing
                    Case "INSERT_CONDITION_CORRODED"
                        'Do nothing
                    Case "ADJUSTMENT_RING_TYPE"
                        'Do nothing
                    Case "RING_CONDITION_SOUND"
                        'Do nothing
                    Case "RING_CONDITION_CRACKED"
                        'Do nothing
                    Case "RING_CONDITION_BROKEN"
                        'Do nothing
                    Case "RING_CONDITION_CORRODED"
                        'Do nothing
                    Case "RING_CONDITION_LEAKING"
                        'Do nothing
                    Case "RING_CONDITION_POORINSTALL"
                        'Do nothing
                    Case "ADJUSTMENT_RING_HEIGHT"
                        'Do nothing
                    Case "ADJUSTMENT_RING_MATERIAL"
                        'Do nothing
                    Case "FRAME_MATERIAL"
                        'Do nothing
                    Case "FRAME_BEARING_SURFACE_WIDTH"
                        'Do nothing
                    Case "FRAME_BEARING_SURFACE_DEPTH"
                        'Do nothing
                    Case "FRAME_CLEAR_OPEN_DIAM"
                        'Do nothing
                    Case "FRAME_CONDITION_SOUND"
                        'Do nothing
                    Case "FRAME_CONDITION_CRACKED"
                        'Do nothing
                    Case "FRAME_CONDITION_BROKEN"
                        'Do nothing
                    Case "FRAME_CONDITION_MISSING"
                        'Do nothing
                    Case "FRAME_CONDITION_CORRODED"
                        'Do nothing
                    Case "FRAME_CONDITION_COATED"
                        'Do nothing
                    Case "SEAL_CONDITION_SOUND"
                        'Do Nothing
                    Case "SEAL_CONDITION_CRACKED"
                        'Do nothing
                    Case "SEAL_CONDITION_LOOSE"
                        'Do nothing
                    Case "SEAL_CONDITION_OFFSET"
                        'Do nothing
                    Case "SEAL_CONDITION_MISSING"
                        'Do nothing
                    Case "FRAME_OFFSET_DISTANCE"
                        'Do nothing
                    Case "FRAME_SEAL_INFLOW"
                        'Do nothing
                    Case "FRAME_DEPTH"
                        'Do nothing
                    Case "CHIMNEY_MATERIAL1"
                        'Do nothing
                    Case "CHIMNEY_MATERIAL2"
                        'Do nothing
                    Case "CHIMNEY_CLEAR_OPENING"
                        'Do nothing
                    Case "CHIMNEY_INI"
                        'Do nothing
                    Case "CHIMNEY_DEPTH"
                        'Do nothing
                    Case "CHIMNEY_LINING_EXTERIOR"
                        'Do nothing
                    Case "CHIMNEY_LINING_INTERIOR"
                        'Do nothing
                    Case "CONE_TYPE"
                        'Do nothing
                    Case "CONE_MATERIAL"
                        'Do nothing
                    Case "CONE_DEPTH"
                        'Do nothing
                    Case "CONE_LINING_EXTERIOR"
                        'Do nothing
                    Case "CONE_LINING_INTERIOR"
                        'Do nothing
                    Case "WALL_DIAM"
                        'Do nothing
                    Case "WALL_BYSIZE"
                        'Do nothing
                    Case "WALL_MATERIAL"
                        'Do nothing
                    Case "WALL_DEPTH"
                        'Do nothing
                    Case "WALL_LINING_EXTERIOR"
                        'Do nothing
                    Case "WALL_LINING_INTERIOR"
                        'Do nothing
                    Case "BENCH_PRESENT"
                        'Do nothing
                    Case "BENCH_MATERIAL"
                        'Do nothing
                    Case "BENCH_LINING"
                        'Do nothing
                    Case "CHANNEL_INSTALLED"
                        'Do nothing
                    Case "CHANNEL_MATERIAL"
                        'Do nothing
                    Case "CHANNEL_TYPE"
                        'Do nothing
                    Case "CHANNEL_EXPOSURE"
                        'Do nothing
                    Case "STEP_NUMBER"
                        'Do nothing
                    Case "STEP_MATERIAL"
                        'Do nothing
                    Case "VIDEO_FILE"
                        'Do nothing
                    Case "ISIMPERIAL"
                        'Do nothing
                    Case "EVIDENCE_SURCHARGE"
                        'Do nothing
                    Case "ADDITIONALCOMPONENTINFO"
                        'Do nothing
                    Case "INSPECTIONLEVEL"
                        'Do nothing
                    Case "GROUPID"
                        'Do nothing
                    Case "VIDEOID"
                        'Do nothing
                    Case Else
                        ' Only columns not listed above reach this branch.
                        If objRSFields Is Nothing = False Then
                            If objRSFields.State = ADODB.ObjectStateEnum.adStateOpen Then
                                Try
                                    ' Find searches forward from the current record, so the cursor
                                    ' is rewound to the first record before each lookup. Without
                                    ' this, a column whose row lies before the previous match
                                    ' would not be found.
                                    objRSFields.MoveLast()
                                    objRSFields.MoveFirst()
                                Catch ex As Exception
                                End Try
                                ' Single quotes are doubled so the criteria string stays valid,
                                ' e.g. A'B becomes A''B. If no row matches, EOF is True.
                                objRSFields.Find("FieldName = '" & objField.Name.Replace("'", "''") & "'")
                                ' A row applies when bit 1 of InspectionType is set or the value
                                ' is 0. For example, 3 applies and 2 does not. A row that does not
                                ' apply falls through to a text box.
                                If (objRSFields.EOF = False) AndAlso (((objRSFields.Fields("InspectionType").Value And 1) = 1) Or objRSFields.Fields("InspectionType").Value = 0) Then
                                    'Add a new controls
                                    Dim arstrValues() As String = New String() {}
                                    objComboBox = New LabeledComboBox()
                                    tbpCustom.Controls.Add(objComboBox)
                                    With objComboBox
                                        .Name = "cbo" & objField.Name

                                        ' Reading Handle forces the window handle to be created.
                                        ' DoEvents pumps messages until IsHandleCreated reports
                                        ' it.
                                        While (.IsHandleCreated = False)
                                            Dim temp As IntPtr = .Handle
                                            Application.DoEvents()
                                        End While

                                        .Visible = True

                                        ' When Typed_Value is True, free text can be typed.
                                        ' Otherwise only a listed entry can be chosen.
                                        If objRSFields.Fields("Typed_Value").Value = True Then
                                            .DropDownStyle = ComboBoxStyle.DropDown
                                        Else
                                            .DropDownStyle = ComboBoxStyle.DropDownList
                                        End If

                                        ' FieldValue holds value and description items in turn,
                                        ' separated by semicolons. Each description is wrapped in
                                        ' one character on each side, which Substring strips. For
                                        ' example, A;'Alpha';B;'Beta' gives the rows (A, Alpha)
                                        ' and (B, Beta). A last item with no description after it
                                        ' is ignored. A description shorter than two characters
                                        ' throws. The outer Catch then skips all remaining columns.
                                        arstrValues = objRSFields.Fields("FieldValue").Value.ToString.Split(";"c)

                                        Dim i As Integer = 0
                                        Dim objTable As DataTable = New DataTable("Values")
                                        objTable.Columns.Add("Value", GetType(String))
                                        objTable.Columns.Add("Description", GetType(String))
                                        ' A list-only combo gets a blank first row so its value
                                        ' can be cleared. An editable combo can simply have its
                                        ' text erased.
                                        If .DropDownStyle = ComboBoxStyle.DropDownList Then
                                            Dim objRowTemp As DataRow = objTable.NewRow
                                            objRowTemp("Value") = ""
                                            objRowTemp("Description") = ""
                                            objTable.Rows.Add(objRowTemp)
                                        End If
                                        For i = arstrValues.GetLowerBound(0) To arstrValues.GetUpperBound(0) - 1 Step 2
                                            Dim objRow As DataRow = objTable.NewRow
                                            objRow("Value") = arstrValues(i)
                                            objRow("Description") = arstrValues(i + 1).Substring(1, arstrValues(i + 1).Length - 2)
                                            objTable.Rows.Add(objRow)
                                        Next
                                        .Table = objTable
                                        ' The combo shows the Value column, so its text is the
                                        ' value and not the description.
                                        .DisplayMember = "Value"
                                        .ColumnsToDisplay = New String() {"Value", "Description"}
                                        ' Tag keeps the column name unchanged, while Name carries
                                        ' the cbo prefix.
                                        .Tag = objField.Name
                                        .Anchor = CType((AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
                                        AddHandler .KeyPress, AddressOf CarriageReturn_KeyPress
                                        AddHandler .TextChanged, AddressOf ComboBox_TextChanged

                                        ' Create a new label for this combo box and set it up
                                        .ReleatedLabel = New Label
                                        tbpCustom.Controls.Add(.ReleatedLabel)
                                        With .ReleatedLabel
                                            .Name = "lbl" & objField.Name
                                            .Tag = objField.Name
                                            ' Underscores become spaces, e.g. PIPE_DEPTH becomes
                                            ' "PIPE DEPTH:".
                                            .Text = objField.Name.Replace("_", " ") & ":"
                                            .Anchor = CType((AnchorStyles.Top Or AnchorStyles.Left), AnchorStyles)
                                            .AutoSize = True
                                            .TextAlign = ContentAlignment.MiddleRight
                                            .Visible = True
                                        End With
                                    End With
                                    ' Every control added to maobjCustomFields counts toward
                                    ' showing the tab below.
                                    maobjCustomFields.Add(objComboBox)
                                End If
                            End If
                        End If
                        ' objComboBox is still Nothing when FieldValues was not open, had no
                        ' matching row, or the row did not apply.
                        If objComboBox Is Nothing Then
                            objTextBox = New LabeledTextBox
                            tbpCustom.Controls.Add(objTextBox)
                            With objTextBox
                                .Name = "txt" & objField.Name
                                .Visible = True

                                ' Same forced handle creation as for the combo box.
                                While (.IsHandleCreated = False)
                                    Dim objHandle As IntPtr = .Handle
                                    Application.DoEvents()
                                End While

                                ' Tag keeps the column name unchanged, while Name carries the txt
                                ' prefix.
                                .Tag = objField.Name
                                .Anchor = CType((AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
                                AddHandler .GotFocus, AddressOf Textbox_GotFocus
                                AddHandler .KeyPress, AddressOf CarriageReturn_KeyPress
                                AddHandler .TextChanged, AddressOf TextBox_TextChanged
                                ' Create a new label for this text box and set it up
                                .ReleatedLabel = New Label
                                tbpCustom.Controls.Add(.ReleatedLabel)
                                With .ReleatedLabel
                                    .Name = "lbl" & objField.Name
                                    .Text = objField.Name.Replace("_", " ") & ":"
                                    .Anchor = CType((AnchorStyles.Top Or AnchorStyles.Left), AnchorStyles)
                                    .AutoSize = True
                                    .TextAlign = ContentAlignment.MiddleRight
                                    .Visible = True
                                End With
                            End With
                            maobjCustomFields.Add(objTextBox)
                        End If
                        ' Both are reset for each column. Otherwise a combo from the previous
                        ' column would stop the text box fallback above.
                        objComboBox = Nothing
                        objTextBox = Nothing
                End Select
            Next

            ' The tab is added only when at least one custom control exists. An inspection with
            ' only standard columns shows no extra tab.
            If maobjCustomFields.Count > 0 Then
                tabHeader.TabPages.Add(tbpCustom)
            End If
            ' Label handlers, font, read-only state and focus handlers are applied after all
            ' custom controls exist, so the new controls are covered too.
            SearchControls(AddressOf SetLabelHandlers, Nothing, New Object() {mdictNamingConventionFields}, False, Nothing, MACPHeader.Operation.And)
            SearchControls(AddressOf UpdateFont, Nothing, Nothing, False, Nothing, MACPHeader.Operation.And)
            SearchControls(AddressOf SetReadOnly, Nothing, Nothing, False, Nothing, MACPHeader.Operation.And)
            SearchControls(AddressOf AddFocusHandlers, Nothing, Nothing, False, Nothing, MACPHeader.Operation.And)
            ' This calls the base OnResize directly, which raises Resize once the new controls are
            ' in place.
            MyBase.OnResize(New EventArgs)
        Catch ex As Exception
        Finally
            ' Close is called only on an open recordset, since the open above may have failed.
            If Not objRSFields Is Nothing AndAlso objRSFields.State = ADODB.ObjectStateEnum.adStateOpen Then objRSFields.Close()
            objRSFields = Nothing
        End Try
    End Sub

#End Region
End Class
