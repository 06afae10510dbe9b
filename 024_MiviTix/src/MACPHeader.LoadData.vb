' Loads one manhole record into this header control's child controls, and pushes single field
' changes back into them, by walking the control tree with a delegate. GetData opens the database
' read-only, picks either the first record or the one matching mlngMHID, falls back to a no-record
' state, then sets the video path, inspection level, unit system and date formats before FillData
' is run on every control. HeaderDataChanged routes one new value to the control whose Tag names
' the field, through SetNewData. SearchControls does the depth-first walk for all of these and
' folds each delegate's return into one result with CompareObjects. The flags mbolModified,
' mbolSkipNext and mbolFillingData, and the current id mlngMHID, are the state these methods
' share.
Imports PTMACPComboCtl
Imports System.Reflection
Imports System.IO
Partial Public Class MACPHeader
    Inherits UserControl

    ''' <summary>
    ''' Handles data modifications.  Sets the modified flag to TRUE, then updates controls.
    ''' </summary>
    ''' <param name="FieldName"></param>
    ''' <param name="NewData"></param>
    ''' <remarks></remarks>
    Private Sub HeaderDataChanged(ByVal FieldName As String, ByVal NewData As String, ByVal OldData As String)
        ' Set before the skip check, so a change that came from a control still counts as an edit
        ' even when the value is not written back.
        mbolModified = True

        ' SetNewData raises mbolSkipNext while it selects an exact PTMACPCombo row; while it is
        ' set, the value is not pushed into the controls, but the event below is still raised.
        If mbolSkipNext = False Then
            'Place the data into the appropriate control.
            'This will only be called for a change in FieldName.
            SearchControls(New SearchControlDelegate(AddressOf SetNewData), , {FieldName, NewData})
        End If

        ' Raised after any control update, with both the old and new values.
        RaiseEvent HeaderChangedEvent(FieldName, NewData, OldData)

    End Sub

    ''' <summary>
    ''' Loads data into the fields.  First clears the controls then searches the recordset for
    ''' the specified mhid and fills in the data fields appropriately.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetData()
        ' Both start as Nothing so the Finally block can test them even after an early Exit Sub.
        Dim cn As ADODB.Connection = Nothing
        Dim rs As ADODB.Recordset = Nothing
        Dim strFtUnit As String
        Dim strInUnit As String
        Dim strPsiUnit As String
        Dim i As Integer

        strFtUnit = "ft"
        strInUnit = "in"
        strPsiUnit = "psi"

        i = 0

        Try
            ' Exit Sub inside Try still runs Finally, so ValidateCheckboxes is called even when
            ' there is no path to load.
            If mstrDBPath.Length <= 0 Then Exit Sub

            'Open a connection to the database.
            cn = PTADO.OpenConnection(mstrDBPath, ADODB.ConnectModeEnum.adModeRead, PTADO.Providers.Jet40)
            ' A connection that could not be created or opened ends the load with no error shown.
            If (cn Is Nothing) Then
                Exit Sub
            End If

            If cn.State <> ADODB.ObjectStateEnum.adStateOpen Then
                Exit Sub
            End If

            ' ClearLabelHandlers is given the previous dictionary and run on every control before
            ' that dictionary is discarded and rebuilt from DBPath.
            If Not (mdictNamingConventionFields Is Nothing) Then
                'Call the clear handlers for those labels currently using them.
                SearchControls(New SearchControlDelegate(AddressOf ClearLabelHandlers), , {mdictNamingConventionFields})

                'Clear the naming convention dictionary's keys.
                mdictNamingConventionFields.Clear()
                mdictNamingConventionFields = Nothing
            End If

            mdictNamingConventionFields = PTADO.FieldsFromNamingConvention(DBPath)
            rs = New ADODB.Recordset

            With rs

                'Initialize the fields collection
                If mdictFields Is Nothing Then
                    ' The Fields collection is reused across loads and only emptied when it
                    ' already exists.
                    mdictFields = New Fields
                Else
                    mdictFields.Clear()
                End If

                ' Errors from Open are ignored here; the State check below is what detects a
                ' failed open.
                Try
                    ' In load-first mode the whole table is opened and the cursor sits on its
                    ' first row, so that row's MHID becomes the current one below.
                    If mbolLoadFirst = True Then
                        .Open("SELECT * FROM Manholes", cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

                    Else
                        .Open("SELECT * FROM Manholes WHERE MHID = " & mlngMHID, cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                    End If
                Catch ex As Exception
                End Try

                ' Either the query failed or no row matched; the controls are cleared and the
                ' header enters a no-record state.
                If .State <> ADODB.ObjectStateEnum.adStateOpen OrElse .EOF = True Then
                    ClearData()

                    ' After a failed open, a query on MHID 0 is opened so CreateCustomFields still
                    ' receives an open recordset carrying the table's columns.
                    If .State <> ADODB.ObjectStateEnum.adStateOpen Then
                        .Open("SELECT * FROM Manholes WHERE MHID = 0", cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                    End If
                    ' -1 marks that no record is loaded.
                    mlngMHID = -1
                    'Create the Custom Fields dependant on this recordset
                    CreateCustomFields(rs)

                    ' Video_File field may not exist in old databases
                    VideoPath = ""

                    'set cbo to no selection
                    Level = InspectionLevel.Level1

                    ' With no record, the level comes from the last used setting. Row 1 of the
                    ' combo table goes with Level 2 and row 0 with Level 1, as in the record
                    ' branch below.
                    If My.Settings.LastInspectionLevel.ToUpper = "LEVEL 2" Then
                        Level = InspectionLevel.Level2
                        cboInspectionLevel.SelectedRow = cboInspectionLevel.Table.Rows(1)
                    Else
                        cboInspectionLevel.SelectedRow = cboInspectionLevel.Table.Rows(0)
                    End If

                Else

                    If Not .EOF Then
                        mlngMHID = CLng(.Fields("MHID").Value)
                    End If

                    'Create the Custom Fields dependant on this recordset
                    CreateCustomFields(rs)

                    'Set the video file
                    Try
                        ' Nothing, DBNull and a missing column (which throws into the Catch) all
                        ' give an empty VideoPath.
                        If IsNothing(.Fields("Video_File").Value) = False Then
                            'DBNull?
                            If .Fields("Video_File").Value.GetType.Equals(GetType(DBNull)) Then
                                VideoPath = ""
                            Else
                                VideoPath = CStr(.Fields("Video_File").Value)
                            End If
                        Else
                            VideoPath = ""
                        End If
                    Catch ex As Exception
                        ' Video_File field may not exist in old databases
                        VideoPath = ""
                    End Try

                    ' Level 1 and row 0 are set first, so a missing column, a null value or any
                    ' text other than LEVEL 2 in any case leaves Level 1. For example, "level 2"
                    ' selects row 1 and "Level 3" keeps row 0.
                    Try

                        'set inspection level
                        Level = InspectionLevel.Level1
                        cboInspectionLevel.SelectedRow = cboInspectionLevel.Table.Rows(0)

                        If .Fields("InspectionLevel").Value.ToString.ToUpper = "LEVEL 2" Then
                            Level = InspectionLevel.Level2
                            cboInspectionLevel.SelectedRow = cboInspectionLevel.Table.Rows(1)
                        End If
                    Catch ex As Exception

                    End Try

                End If

                ' Imperial is the default, and only the IsImperial default read below can switch
                ' to metric.
                mbolMetricUnits = False

                Dim oValue As Object
                ' DefaultValue takes a connection string rather than the open connection; the
                ' trimmed path is wrapped in double quotes inside it.
                oValue = PTADO.DefaultValue( _
                    "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & """" & DBPath.Trim & """" & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD", "Manholes", "IsImperial")
                If oValue IsNot Nothing AndAlso System.DBNull.Value.Equals(oValue) = False Then

                    'Set the metric unit flag
                    Select Case oValue.ToString.ToUpper
                        ' Only NO, OFF or FALSE in any case mean metric. For example, "False"
                        ' gives metric, while "0" or "Yes" fall to Case Else and stay imperial.
                        Case "NO", "OFF", "FALSE"
                            mbolMetricUnits = True

                        Case Else

                    End Select

                End If
                ' Called after mbolMetricUnits is settled, so the labels follow the unit system
                ' just read.
                SetUnitLabels()

                ' An empty result leaves both pickers' current formats as they are. Otherwise
                ' every lowercase m becomes M, so "mm/dd/yyyy" becomes "MM/dd/yyyy".
                Dim strDateFormat As String = PTADO.VariableGet(DBPath, "ManholeDateFormat")
                'Try to get the laguage independant date format from the database
                If strDateFormat.Length > 0 Then
                    'PT Date time picker requires M instead of m for month
                    txtDate.CustomFormat = strDateFormat.Replace("m", "M")
                    txtDateCleaned.CustomFormat = strDateFormat.Replace("m", "M")
                End If

                'Fill the Control fields
                mbolFillingData = True
                ' mbolFillingData stays True for the whole tree walk that hands the recordset to
                ' FillData for each control.
                SearchControls(New SearchControlDelegate(AddressOf FillData), , {rs})
                mbolFillingData = False

            End With

        Catch ex As System.Exception
            ' Errors are both raised to listeners and shown to the user.
            RaiseEvent OnError(ex.ToString(), ErrorType.Database)
            MessageBox.Show(ex.ToString(), "Error")
        Finally
            ' Reset here as well, so an exception during the fill cannot leave the flag set.
            mbolFillingData = False
            ValidateCheckboxes()

            ' The recordset is closed before its connection, and only when each is actually open.
            If Not (rs Is Nothing) Then
                If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            End If

            rs = Nothing

            If Not (cn Is Nothing) Then
                If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
            End If
            cn = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Fire the specified event on the given control.
    ''' </summary>
    ''' <param name="Control"></param>
    ''' <param name="EventName"></param>
    ''' <remarks></remarks>
    Private Sub FireEvent(ByVal Control As Object, ByVal EventName As String, ByVal e As EventArgs)
        Dim mi As MethodInfo

        Try
            ' Looks up a non-public instance method named EventName and calls it with e. If no
            ' such method exists, GetMethod returns Nothing, Invoke throws, and the Catch ignores
            ' it.
            mi = Control.GetType.GetMethod(EventName, BindingFlags.NonPublic Or BindingFlags.Instance)
            mi.Invoke(Control, New Object() {e})
            mi = Nothing
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills the data objects.
    ''' </summary>
    ''' <param name="objControl"></param>
    ''' <param name="Params">Params(0) - FieldName to fill.  Params(1) - NewData information</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetNewData(ByRef objControl As Control, ByVal Params() As Object) As Object
        Dim i As Integer
        Dim bolFound As Boolean
        Dim drRange As DataRow

        'FieldName not specified
        Try
            ' Select Case True runs the first Case whose expression is True; a Nothing control
            ' matches the empty first Case and nothing happens.
            Select Case True

                Case objControl Is Nothing

                ' Params needs at least the field name and the value; with fewer, the function
                ' returns Nothing and does nothing.
                Case Not Params Is Nothing AndAlso Params.GetLength(0) > 1
                    If Params(0) Is Nothing Then Exit Function

                    If Params(0).ToString.Length <= 0 Then Exit Function

                    'Check for invalid data
                    If Params(1) Is Nothing = True Then Exit Function

                    ' Controls are matched to fields by their Tag, ignoring case, and untagged
                    ' controls are skipped.
                    If objControl.Tag Is Nothing Then Exit Function
                    If objControl.Tag.ToString.Length <= 0 Then Exit Function

                    'See if there is a match for the tag
                    If objControl.Tag.ToString.ToUpper = Params(0).ToString.ToUpper Then
                        'Put in the new data
                        Select Case True
                            ' Types are compared exactly, so subclasses not listed here are
                            ' ignored. LabeledTextBox is written through a TextBox cast.
                            Case objControl.GetType.Equals(GetType(TextBox)), objControl.GetType.Equals(GetType(LabeledTextBox))
                                CType(objControl, TextBox).Text = Params(1).ToString
                            ' Text shows the value formatted by PTGPS.GPSFormat for the control's
                            ' coordinate, and ExtraTag keeps the raw string. A non-numeric value
                            ' makes CDbl throw into the outer Catch before ExtraTag is stored.
                            Case objControl.GetType.Equals(GetType(TextBoxExtraInfo))
                                Select Case CType(objControl, TextBoxExtraInfo).Name

                                    Case txtGPSX.Name
                                        CType(objControl, TextBoxExtraInfo).Text = PTGPS.GPSFormat(CDbl(Params(1).ToString), PTGPS.CoordType.ctLongitude, ctlPTGPS)
                                    Case txtGPSY.Name
                                        CType(objControl, TextBoxExtraInfo).Text = PTGPS.GPSFormat(CDbl(Params(1).ToString), PTGPS.CoordType.ctLatitude, ctlPTGPS)
                                    Case txtGPSZ.Name
                                        CType(objControl, TextBoxExtraInfo).Text = PTGPS.GPSFormat(CDbl(Params(1).ToString), PTGPS.CoordType.ctElevation, ctlPTGPS)
                                End Select

                                'store the metric tag value
                                CType(objControl, TextBoxExtraInfo).ExtraTag = Params(1).ToString
                            Case objControl.GetType.Equals(GetType(LabeledComboBox))
                                CType(objControl, LabeledComboBox).Text = Params(1).ToString
                            Case objControl.GetType.Equals(GetType(PTMACPCombo))

                                ' The first pass wants an exact match of the DisplayMember text,
                                ' ignoring case. mbolSkipNext is raised around the selection so
                                ' that a HeaderDataChanged it triggers does not write the value
                                ' back.
                                bolFound = False
                                drRange = Nothing
                                'Find the first row
                                For Each drRange In CType(objControl, PTMACPCombo).Table.Rows
                                    If drRange(CType(objControl, PTMACPCombo).DisplayMember).ToString.ToUpper = Params(1).ToString.ToUpper Then
                                        mbolSkipNext = True
                                        CType(objControl, PTMACPCombo).SelectedRow = drRange
                                        mbolSkipNext = False
                                        bolFound = True
                                        Exit For
                                    End If
                                Next 'Next datarow of datatable

                                'couldn't find exact match, try to find a row that contains the text
                                'This works for MACP2002 where PSDC and PSRC are first code followed
                                'by other stuff
                                If Not bolFound AndAlso Params(1).ToString.Length > 0 Then
                                    ' The fallback takes the first row whose display text contains
                                    ' the value anywhere, so "AB" matches a row shown as "XABY".
                                    ' mbolSkipNext is not raised in this pass, and an empty value
                                    ' never reaches it.
                                    For Each drRange In CType(objControl, PTMACPCombo).Table.Rows
                                        If drRange(CType(objControl, PTMACPCombo).DisplayMember).ToString.ToUpper.IndexOf(Params(1).ToString.ToUpper) >= 0 Then
                                            CType(objControl, PTMACPCombo).SelectedRow = drRange
                                            bolFound = True
                                            Exit For
                                        End If
                                    Next 'Next datarow of datatable
                                End If

                            Case objControl.GetType.Equals(GetType(ComboBox))
                                ' FindString gives the first item starting with the text, ignoring
                                ' case, or -1. On -1 the first item containing the text is taken;
                                ' if none does, the combo is left with no selection.
                                CType(objControl, ComboBox).SelectedIndex = CType(objControl, ComboBox).FindString(Params(1).ToString)
                                If CType(objControl, ComboBox).SelectedIndex < 0 Then
                                    For i = 0 To CType(objControl, ComboBox).Items.Count - 1
                                        If CType(objControl, ComboBox).Items.Item(i).ToString.ToUpper.IndexOf(Params(1).ToString.ToUpper) >= 0 Then
                                            CType(objControl, ComboBox).SelectedIndex = i
                                            Exit For
                                        End If
                                    Next
                                End If
                            Case objControl.GetType.Equals(GetType(GaldeVio))
                                ' Blank or whitespace-only text clears the value. Otherwise
                                ' Date.Parse uses the current culture, and text it cannot parse
                                ' throws into the Catch, leaving the value unchanged.
                                If Params(1).ToString.Trim.Length <= 0 Then
                                    CType(objControl, GaldeVio).Value = Nothing
                                Else
                                    CType(objControl, GaldeVio).Value = Date.Parse(Params(1).ToString)
                                End If

                            Case objControl.GetType.Equals(GetType(CheckBox))
                                ' CBool accepts "True", "False" and numeric strings, so "0"
                                ' unchecks and "1" checks. Other text throws and the box keeps its
                                ' state.
                                CType(objControl, CheckBox).Checked = CBool(Params(1).ToString)

                        End Select
                    End If
            End Select
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Folds one delegate result into SearchControls' running result. With matching types, And and
    ''' Or concatenate strings and add numbers, And ANDs Booleans and Or ORs them, and Replace keeps
    ''' obj2. Mismatched types give obj1's zero value.
    ''' </summary>
    Private Function CompareObjects(ByVal obj1 As Object, ByVal obj2 As Object, ByVal Operation As Operation) As Object
        Try
            ' When only one side is Nothing, And gives the other side's zero value, and Or keeps
            ' the non-Nothing side. Replace gives obj2, which is Nothing when obj2 is the missing
            ' one.
            If obj1 Is Nothing Then
                If obj2 Is Nothing Then
                    Return Nothing
                Else

                    If Operation = Operation.And Then
                        If obj2.GetType.Equals(GetType(Boolean)) Then
                            Return False
                        ElseIf obj2.GetType.Equals(GetType(String)) Then
                            Return ""
                        ElseIf obj2.GetType.Equals(GetType(Integer)) Then
                            Return 0
                        ElseIf obj2.GetType.Equals(GetType(Long)) Then
                            Return 0L
                        ElseIf obj2.GetType.Equals(GetType(Single)) Then
                            Return 0.0F
                        ElseIf obj2.GetType.Equals(GetType(Double)) Then
                            Return 0.0
                        Else
                            Return Nothing
                        End If
                    Else
                        Return obj2
                    End If
                End If
            Else
                If obj2 Is Nothing Then
                    If Operation = Operation.And Then
                        If obj1.GetType.Equals(GetType(Boolean)) Then
                            Return False
                        ElseIf obj1.GetType.Equals(GetType(String)) Then
                            Return ""
                        ElseIf obj1.GetType.Equals(GetType(Integer)) Then
                            Return 0
                        ElseIf obj1.GetType.Equals(GetType(Long)) Then
                            Return 0L
                        ElseIf obj1.GetType.Equals(GetType(Single)) Then
                            Return 0.0F
                        ElseIf obj1.GetType.Equals(GetType(Double)) Then
                            Return 0.0
                        Else
                            Return Nothing
                        End If
                    ElseIf Operation = Operation.Or Then
                        Return obj1
                    Else
                        Return obj2
                    End If
                Else
                    ' For example, And of Integer 2 and 3 gives 5, And of True and False gives
                    ' False, and Integer 2 with Long 3 gives Integer 0.
                    If obj1.GetType.Equals(obj2.GetType) Then
                        If Operation = Operation.And Then
                            If obj1.GetType.Equals(GetType(Boolean)) Then
                                Return CBool(obj1) And CBool(obj2)
                            ElseIf obj1.GetType.Equals(GetType(String)) Then
                                Return CStr(obj1) & CStr(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Integer)) Then
                                Return CInt(obj1) + CInt(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Long)) Then
                                Return CLng(obj1) + CLng(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Single)) Then
                                Return CSng(obj1) + CSng(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Double)) Then
                                Return CDbl(obj1) + CDbl(obj2)
                            End If
                        ElseIf Operation = Operation.Or Then
                            If obj1.GetType.Equals(GetType(Boolean)) Then
                                Return CBool(obj1) Or CBool(obj2)
                            ElseIf obj1.GetType.Equals(GetType(String)) Then
                                Return CStr(obj1) & CStr(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Integer)) Then
                                Return CInt(obj1) + CInt(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Long)) Then
                                Return CLng(obj1) + CLng(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Single)) Then
                                Return CSng(obj1) + CSng(obj2)
                            ElseIf obj1.GetType.Equals(GetType(Double)) Then
                                Return CDbl(obj1) + CDbl(obj2)
                            End If
                        ElseIf Operation = Operation.Replace Then
                            Return obj2
                        End If
                        ' Reached for same-type values of unlisted types, such as Date under And
                        ' or Or, where the running value is kept.
                        Return obj1
                    Else
                        If obj1.GetType.Equals(GetType(Boolean)) Then
                            Return False
                        ElseIf obj1.GetType.Equals(GetType(String)) Then
                            Return ""
                        ElseIf obj1.GetType.Equals(GetType(Integer)) Then
                            Return 0
                        ElseIf obj1.GetType.Equals(GetType(Long)) Then
                            Return 0L
                        ElseIf obj1.GetType.Equals(GetType(Single)) Then
                            Return 0.0F
                        ElseIf obj1.GetType.Equals(GetType(Double)) Then
                            Return 0.0
                        Else
                            Return Nothing
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Overflow lands here, for example Integer.MaxValue plus 1 under And, and gives obj1's
            ' zero value.
            If obj1.GetType.Equals(GetType(Boolean)) Then
                Return False
            ElseIf obj1.GetType.Equals(GetType(String)) Then
                Return ""
            ElseIf obj1.GetType.Equals(GetType(Integer)) Then
                Return 0
            ElseIf obj1.GetType.Equals(GetType(Long)) Then
                Return 0L
            ElseIf obj1.GetType.Equals(GetType(Single)) Then
                Return 0.0F
            ElseIf obj1.GetType.Equals(GetType(Double)) Then
                Return 0.0
            Else
                Return Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Recursively searches controls for the appropriate control function to run.
    ''' </summary>
    ''' <param name="funcSearchDelegate">Delegate function that returns an object.
    ''' Prototype is Function MyFunction(ByRef objControl as Control, ByVal Params() As Object) As Object.
    ''' Where Params() is an array of objects that is passed by the SearchControls() call into this object.
    ''' </param>
    ''' <param name="objStartControl">The parent control to start with.</param>
    ''' <param name="Params">An array of parameters, that is passed directly to the funcSearchDelegate</param>
    ''' <param name="ReturnValue">Boolean flag that determines if the delegate function is to return an object.</param>
    ''' <returns></returns>
    ''' <remarks>This form is nice because we can customize the search depending on the function.  However it still
    ''' requires a Reflection call to fire an event, yeccccchhh.</remarks>
    Private Function SearchControls(ByVal funcSearchDelegate As SearchControlDelegate, _
        Optional ByVal objStartControl As Control.ControlCollection = Nothing, _
        Optional ByVal Params() As Object = Nothing, _
        Optional ByVal ReturnValue As Boolean = False, _
        Optional ByVal ReturnValueDefault As Object = Nothing, _
        Optional ByVal DefaultOperation As Operation = Operation.And _
        ) As Object
        Dim ctl As Control = Nothing
        Dim objResult As Object
        ' Starts from ReturnValueDefault; recursive calls pass the running result in here, which
        ' threads it through the children.
        objResult = ReturnValueDefault

        Try
            ' With no delegate, the function returns Nothing rather than the default.
            If funcSearchDelegate Is Nothing Then Exit Function

            'If this has not been passed, use Manholeheads root control collection
            If objStartControl Is Nothing Then objStartControl = Me.Controls

            'Loop through the controls collection
            For Each ctl In objStartControl
                Try
                    ' Off the UI thread the call is marshalled. With ReturnValue, Invoke waits and
                    ' its result is folded in; otherwise BeginInvoke only queues the call and
                    ' contributes nothing to the result.
                    If Me.InvokeRequired = True Then 'Me may be disposed - throw exception causing application to close.
                        If ReturnValue Then
                            objResult = Me.CompareObjects(objResult, Me.Invoke(funcSearchDelegate, ctl, Params), DefaultOperation)
                        Else
                            Me.BeginInvoke(funcSearchDelegate, ctl, Params)

                        End If
                    Else
                        ' On the UI thread the delegate's method is invoked through reflection on
                        ' Me, so it must be a method of this class. Its result is folded in even
                        ' when ReturnValue is False.
                        objResult = Me.CompareObjects(objResult, funcSearchDelegate.Method.Invoke(Me, Reflection.BindingFlags.Default, Nothing, New Object() {ctl, Params}, Nothing), DefaultOperation)
                    End If
                    ' Depth-first: each control is handled before its children. A throwing
                    ' delegate also skips that control's children, because the recursion shares
                    ' the same Try.
                    objResult = SearchControls(funcSearchDelegate, ctl.Controls, Params, ReturnValue, objResult, DefaultOperation)

                Catch ex As Exception
                    'Sometimes controls will throw an exception on an invoke
                End Try

            Next

            Return objResult

        Catch ex As System.Exception
            ' Any failure outside the per-control Try discards the running result.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears the value of the given control.
    ''' </summary>
    ''' <param name="objControl"></param>
    ''' <param name="Params"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Clear(ByRef objControl As Control, ByVal Params() As Object) As Object
        Try
            ' Resets a control by its exact type: ComboBox to index 0, text boxes and
            ' LabeledComboBox to empty, PTMACPCombo and GaldeVio to Nothing, CheckBox to
            ' unchecked. An empty ComboBox throws on index 0, and the Catch ignores it.
            If objControl Is Nothing Then Exit Function

            If objControl.GetType.Equals(GetType(ComboBox)) Then
                CType(objControl, ComboBox).SelectedIndex = 0
            ElseIf objControl.GetType.Equals(GetType(LabeledComboBox)) Then
                CType(objControl, LabeledComboBox).Text = ""
            ElseIf objControl.GetType.Equals(GetType(PTMACPCombo)) Then
                CType(objControl, PTMACPCombo).SelectedRow = Nothing
            ElseIf objControl.GetType.Equals(GetType(TextBox)) Or _
                objControl.GetType.Equals(GetType(LabeledTextBox)) Or _
                objControl.GetType.Equals(GetType(TextBoxExtraInfo)) Then
                CType(objControl, TextBox).Text = ""
            ElseIf objControl.GetType.Equals(GetType(CheckBox)) Then
                CType(objControl, CheckBox).Checked = False
            ElseIf objControl.GetType.Equals(GetType(GaldeVio)) Then
                CType(objControl, GaldeVio).Value = Nothing
            Else
                Exit Function
            End If
        Catch ex As Exception

        End Try
    End Function


End Class
