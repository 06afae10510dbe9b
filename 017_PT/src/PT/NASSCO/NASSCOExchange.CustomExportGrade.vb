' Moves inspection data between the program's run records and a NASSCO exchange database through
' ADO recordsets. One routine copies template-mapped custom field values of one inspection into
' that inspection's Custom_Fields row, claiming free labels in Custom_Labels on the way. Another
' grades every inspection in the exchange file and stores the results in the custom fields whose
' labels name a rating. Two helpers translate field names between the version 3 and version 4
' naming forms. The export routine needs mconPT, mconPLACP and the inspection recordsets already
' open and positioned, while the grading routine opens the exchange connection itself when it is
' missing.
Imports System.IO
Imports ADOR

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable

#Region "PLACP Custom Field Export"
    ''' <summary>
    ''' Copies template-defined custom field values of the current run (for a lateral, of rsSource)
    ''' into the Custom_Fields (LACP_Custom_Fields) row of the current inspection. It claims the
    ''' matching label entry when that entry is null, empty or generic. Both recordsets must already
    ''' be positioned on the same inspection. "PACPCustom_Field_Two" is written to the
    ''' "Custom_Field_Two" column.
    ''' </summary>
    Private Sub PLACPv4CustomExport(isLateral As Boolean, Optional rsSource As ADOR.Recordset = Nothing)
        ' Errors jump to ErrHandler, which skips two known error numbers and otherwise asks the
        ' user to abort, retry or ignore.
        On Error GoTo ErrHandler

        Dim rsLabels As ADOR.Recordset
        Dim rsVariables As ADOR.Recordset
        Dim rsCFields As ADOR.Recordset
        Dim strSQL As String
        ' Source column name: the template's VariableValue with spaces turned into underscores; it
        ' is also the name shown in the error 3265 log message.
        Dim strCustomFieldVariable As String
        ' Serves both as the Custom_Fields column to fill and as the Field_Name to look up in
        ' Custom_Labels; Replace drops every occurrence of the PACP or LACP prefix, not just the
        ' leading one.
        Dim strFieldName As String
        Dim strDataStored As String
        Dim strCustomFieldSQL As String
        ' The inspection recordset whose current row supplies the InspectionID that keys both the
        ' Custom_Fields row and a newly added one.
        Dim rsTarget As ADOR.Recordset
        ' Stays empty for mainline runs, so the tables are Custom_Fields and Custom_Labels;
        ' laterals use LACP_Custom_Fields and LACP_Custom_Labels.
        Dim strTablePrefix As String = ""

        ' Laterals read values from the rsSource argument, so a lateral call has to pass a
        ' positioned recordset.
        If isLateral Then
            strCustomFieldSQL = "SELECT * FROM Variables WHERE VariableName LIKE 'LACPCustom_Field%'"
            strTablePrefix = "LACP_"
            rsTarget = mrsLACPInspections
        Else
            strCustomFieldSQL = "SELECT * FROM Variables WHERE VariableName LIKE 'PACPCustom_Field%'"
            rsTarget = mrsPACPInspections
            ' Any rsSource passed for a mainline call is replaced by mrsPTRuns here.
            rsSource = mrsPTRuns
        End If

        ' Cleared for each variable, then assigned when a label row is found.
        Dim blnLabelExists As Boolean 'Does the custom field already have a label from a previous PTExchange database import?
104:    rsVariables = New ADOR.Recordset
106:    rsVariables.Open(strCustomFieldSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
108:    If rsVariables.RecordCount > 0 Then
110:        strSQL = "SELECT * FROM " & strTablePrefix & "Custom_Fields WHERE InspectionID = " & _
            rsTarget.Fields("InspectionID").Value.ToString
112:        rsCFields = New ADOR.Recordset
114:        rsCFields.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            ' Each inspection gets one Custom_Fields row: an existing row is edited in place,
            ' otherwise a new row keyed by the inspection is started, and the single Update after
            ' the loop saves either one.
            If rsCFields.RecordCount = 0 Then
116:            rsCFields.AddNew()
118:            rsCFields.Fields("InspectionID").Value = rsTarget.Fields("InspectionID").Value
            End If
120:        While Not rsVariables.EOF
122:            strCustomFieldVariable = Replace(rsVariables.Fields("VariableValue").Value.ToString, " ", "_")
124:            strDataStored = ""
                ' Becomes True only when exactly one label row matches and it is Null, empty or
                ' contains "Custom Field" (it is then relabelled with the template's
                ' VariableValue), or RoughMatch finds it close to that value; any other label
                ' blocks the export of this variable.
                blnLabelExists = False
                ' A value is taken only when the source field is neither Null nor empty text; if
                ' the run lacks the named column, the lookup raises error 3265, which the handler
                ' logs and skips.
                If Not IsDBNull(rsSource.Fields(strCustomFieldVariable).Value) Then
                    If Not String.IsNullOrEmpty(rsSource.Fields(strCustomFieldVariable).Value.ToString) Then
126:                    strDataStored = rsSource.Fields(strCustomFieldVariable).Value.ToString
                    End If
                End If

128:            strFieldName = Replace(rsVariables.Fields("VariableName").Value.ToString, If(isLateral, "LACP", "PACP"), "")
130:            strSQL = "SELECT * FROM " & strTablePrefix & "Custom_Labels WHERE Field_Name = '" & Replace(strFieldName, "'", "''") & "'"
132:            rsLabels = New ADOR.Recordset
134:            rsLabels.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
136:            If rsLabels.RecordCount = 1 Then
138:                If IsDBNull(rsLabels.Fields("Label").Value) Then
140:                    rsLabels.Fields("Label").Value = rsVariables.Fields("VariableValue").Value
142:                    rsLabels.Update()
144:                    blnLabelExists = True
                    Else
146:                    If InStr(rsLabels.Fields("Label").Value.ToString, "Custom Field") > 0 _
                          Or rsLabels.Fields("Label").Value.ToString.Length = 0 Then
                            'a generic label exists already in the PLACP exchange database.
148:                        rsLabels.Fields("Label").Value = rsVariables.Fields("VariableValue").Value
150:                        rsLabels.Update()
152:                        blnLabelExists = True
154:                    ElseIf RoughMatch(rsLabels.Fields("Label").Value.ToString, rsVariables.Fields("VariableValue").Value.ToString) Then
                            'PLACP already has a label defined, but it matches LorriLia's label
156:                        blnLabelExists = True
                        Else
160:                        blnLabelExists = False
                        End If
                    End If
                Else
162:                Select Case rsVariables.Fields("VariableName").Value.ToString.ToUpper
                        ' A well-formed name with no single matching label row falls through
                        ' silently, leaving blnLabelExists False so its value is not exported;
                        ' only names outside this list are reported as a template error.
                        Case "PACPCUSTOM_FIELD_ONE", "PACPCUSTOM_FIELD_TWO", _
                                "PACPCUSTOM_FIELD_THREE", "PACPCUSTOM_FIELD_FOUR", _
                                "PACPCUSTOM_FIELD_FIVE", "PACPCUSTOM_FIELD_SIX", _
                                "PACPCUSTOM_FIELD_SEVEN", "PACPCUSTOM_FIELD_EIGHT", _
                                "PACPCUSTOM_FIELD_NINE", "PACPCUSTOM_FIELD_TEN", _
                                "LACPCUSTOM_FIELD_ONE", "LACPCUSTOM_FIELD_TWO", _
                                "LACPCUSTOM_FIELD_THREE", "LACPCUSTOM_FIELD_FOUR", _
                                "LACPCUSTOM_FIELD_FIVE", "LACPCUSTOM_FIELD_SIX", _
                                "LACPCUSTOM_FIELD_SEVEN", "LACPCUSTOM_FIELD_EIGHT", _
                                "LACPCUSTOM_FIELD_NINE", "LACPCUSTOM_FIELD_TEN"

164:                    Case Else
                            ' The message appears once for each badly named variable on every
                            ' call, and it always shows the PACP naming form.
                            Dim strMessage As String
166:                        strMessage = "The LorriLia Template Variable [" & rsVariables.Fields("VariableName").Value.ToString & _
                            "] is not properly defined.  "
168:                        strMessage += vbCrLf & "The correct syntax for PACP custom field identifiers is: " & vbCrLf & vbCrLf
170:                        strMessage += "   PACPCustom_Field_One" & vbCrLf
172:                        strMessage += "   PACPCustom_Field_Two" & vbCrLf
174:                        strMessage += "   etc."
176:                        MsgBox(strMessage, MsgBoxStyle.Information, "LorriLia Template Definition Error")
                    End Select
                End If
178:            rsLabels.Close()
180:            If blnLabelExists Then
182:                If Not strDataStored = "" Then
184:                    rsCFields.Fields(strFieldName).Value = strDataStored
                    End If
                End If
186:            rsVariables.MoveNext()
            End While
188:        rsCFields.Update()
190:        rsCFields.Close()
        End If
192:    rsVariables.Close()
        ' A normal exit bypasses the handler; rsCFields is opened, updated and closed only when at
        ' least one template variable exists.
        Exit Sub

ErrHandler:
        Select Case Err.Number
            ' Error 94 is Visual Basic's invalid use of Null; execution continues with the
            ' statement after the failing one.
            Case 94
                Resume Next
            ' Error 3265 is ADO's item-not-found on a Fields lookup; the current source column
            ' name is logged before continuing.
            Case 3265
                mExportLog.WriteLine("The PACP Custom Field [" & strCustomFieldVariable & "] does not exist in the LorriLia inspection data.")
                Resume Next
            Case Else
        End Select
        ' Any other error restores the default cursor and reports the error number, description
        ' and Erl location.
        Windows.Forms.Cursor.Current = Cursors.Default
        Dim str As String = "Error " & Err.Number & ": " & Err.Description _
                & vbCrLf & "in PLACPv4CustomExport." & vbCrLf _
                & "The error occurred at line: " & Erl()
        ' Abort closes the three recordsets and leaves the routine, Ignore continues after the
        ' failing statement, and Retry runs that statement again.
        Select Case MessageBox.Show(str, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            Case System.Windows.Forms.DialogResult.Abort
                CloseRecordset(rsLabels)
                CloseRecordset(rsCFields)
                CloseRecordset(rsVariables)
                Exit Sub
            Case System.Windows.Forms.DialogResult.Ignore
                Resume Next
            Case DialogResult.Retry
                Resume
            Case Else
                'Do nothing
        End Select
    End Sub
#End Region

#Region "X3-PACP Field Labels"
    ''' <summary>
    ''' Converts a name to the form for the exchange file version in msngNASSCOFileVersion. Below
    ''' version 4, underscores become spaces, so "Surveyed_By" gives "Surveyed By", and "Direction"
    ''' becomes "Direction of Survey". From version 4 on, spaces and slashes become underscores and
    ''' the renames below apply. The renames test the unmodified input, so "Height_(Diameter)"
    ''' returns "Height", while "Height (Diameter)" only becomes "Height_(Diameter)".
    ''' </summary>
    Private Function PACPFieldNormalize(ByVal strFieldName As String) As String
        Dim strTemp As String
        If msngNASSCOFileVersion < 4 Then
            strTemp = Replace(strFieldName, "_", " ")
            Select Case strFieldName
                Case "Direction"
                    strTemp = "Direction of Survey"
                Case Else
            End Select
        Else
            strTemp = Replace(Replace(strFieldName, " ", "_"), "/", "_")
            Select Case strFieldName 'LibVersion 3+ vs. 4+ Field names in PLACP
                Case "Surveyor_Name"
                    strTemp = "Surveyed_By"
                Case "Direction_of_Survey"
                    strTemp = "Direction"
                Case "Height_(Diameter)"
                    strTemp = "Height"
                Case "Rim_to_Invert_(U)"
                    strTemp = "Up_Rim_to_Invert"
                Case "Rim_to_Invert_(D)"
                    strTemp = "Down_Rim_to_Invert"
                Case "Grade_to_Invert_(U)"
                    strTemp = "Up_Grade_to_Invert"
                Case "Grade_to_Invert_(D)"
                    strTemp = "Down_Grade_to_Invert"
                Case "Rim_to_Grade_(U)"
                    strTemp = "Up_Rim_to_Grade"
                Case "Rim_to_Grade_(D)"
                    strTemp = "Down_Rim_to_Grade"
                Case Else
            End Select
        End If
        Return strTemp
    End Function

    ''' <summary>
    ''' Works against the caller's sngMajorDBVersion rather than msngNASSCOFileVersion. From version
    ''' 4 on, each rename is the inverse of one in PACPFieldNormalize, for example "Up_Rim_to_Grade"
    ''' gives "Rim_to_Grade_(U)", and unlisted names come back unchanged, spaces included. Below
    ''' version 4, spaces simply become underscores.
    ''' </summary>
    Private Function PTFieldNormalize(ByVal strFieldName As String, ByVal sngMajorDBVersion As Single) As String
        Dim strTemp As String
        If sngMajorDBVersion < 4 Then
            strTemp = strFieldName.Replace(" ", "_")
        Else
            Select Case strFieldName
                Case "Surveyed_By"
                    strTemp = "Surveyor_Name"
                Case "Direction"
                    strTemp = "Direction_of_Survey"
                Case "Height"
                    strTemp = "Height_(Diameter)"
                Case "Up_Rim_to_Invert"
                    strTemp = "Rim_to_Invert_(U)"
                Case "Down_Rim_to_Invert"
                    strTemp = "Rim_to_Invert_(D)"
                Case "Up_Grade_to_Invert"
                    strTemp = "Grade_to_Invert_(U)"
                Case "Down_Grade_to_Invert"
                    strTemp = "Grade_to_Invert_(D)"
                Case "Up_Rim_to_Grade"
                    strTemp = "Rim_to_Grade_(U)"
                Case "Down_Rim_to_Grade"
                    strTemp = "Rim_to_Grade_(D)"
                Case Else
                    strTemp = strFieldName
            End Select
        End If
        Return strTemp
    End Function
#End Region

#Region "PACP Grade Calculations"
    ''' <summary>
    ''' Returns True once the pass over the inspections ends, including when mbolAbort stops it
    ''' early, and False only when no exchange connection can be opened. It has no error handler, so
    ''' a failing ADO call propagates to the caller.
    ''' </summary>
    Public Function ExchangeFileGradeV4() As Boolean
        Dim bolLabelsDefined As Boolean
        Dim bolHasFields As Boolean
        Dim strStructScore As String = ""
        Dim strOMScore As String = ""
        Dim strOverallScore As String = ""
        Dim strStructIndex As String = ""
        Dim strOMIndex As String = ""
        Dim strOverallIndex As String = ""
        Dim strStructQuick As String = ""
        Dim strOMQuick As String = ""
        Dim strOverallQuick As String = ""


        Dim strSQL As String
        Dim rsInspections As ADOR.Recordset
        Dim rsLabels As ADOR.Recordset
        Dim rsCFields As ADOR.Recordset
        Dim strFieldLabel As String
        Dim strNormalFieldLabel As String
        Dim strNotSupported As String = ""

        rsInspections = New ADOR.Recordset
        rsLabels = New ADOR.Recordset
        rsCFields = New ADOR.Recordset
        ' Cleared at the start so a True value left from before does not stop this pass; the
        ' inspection loop checks it before each inspection.
        mbolAbort = False

        If mconPLACP Is Nothing Then
            If Not PLACPFileConnect(False) Then
                ExchangeFileGradeV4 = False
                Exit Function
            End If
        Else
            'Continue opening Inspections tables in Grading mode
        End If

        strSQL = "SELECT * FROM Custom_Labels"
        rsLabels.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        ' First pass: the labels count as free only if every row other than Custom_Field_One has a
        ' Null or empty label or one starting with "Custom Field "; each other label is appended,
        ' tab-indented, to strNotSupported.
        bolLabelsDefined = True
        Do While Not rsLabels.EOF
            Select Case rsLabels.Fields("Field_Name").Value.ToString
                Case "Custom_Field_One"
                    'Do nothing
                Case Else
                    strFieldLabel = rsLabels.Fields("Label").Value.ToString
                    If strFieldLabel.StartsWith("Custom Field ") Then
                        strFieldLabel = ""
                    End If
                    If Len(strFieldLabel) > 0 Then
                        If strNotSupported = "" Then
                            strNotSupported = vbTab & strFieldLabel
                        Else
                            strNotSupported &= vbCrLf & vbTab & strFieldLabel
                        End If
                    End If

                    ' Once any row has a real label, this stays False for the rest of the loop.
                    bolLabelsDefined = bolLabelsDefined And (strFieldLabel = "")
            End Select
            rsLabels.MoveNext()
        Loop
        ' Second pass, run only when all labels are free: it names Custom_Field_Two to
        ' Custom_Field_Ten after the nine grade results and saves every row, leaving the label of
        ' Custom_Field_One as it was.
        If bolLabelsDefined Then
            'We can add Custom Field label declaration here
            rsLabels.MoveFirst()
            Do While Not rsLabels.EOF
                Select Case rsLabels.Fields("Field_Name").Value.ToString
                    Case "Custom_Field_One"
                        'Leave Blank
                    Case "Custom_Field_Two"
                        rsLabels.Fields("Label").Value = "Structural Rating"
                    Case "Custom_Field_Three"
                        rsLabels.Fields("Label").Value = "O&M Rating"
                    Case "Custom_Field_Four"
                        rsLabels.Fields("Label").Value = "Overall Rating"
                    Case "Custom_Field_Five"
                        rsLabels.Fields("Label").Value = "Structural Index"
                    Case "Custom_Field_Six"
                        rsLabels.Fields("Label").Value = "O&M Index"
                    Case "Custom_Field_Seven"
                        rsLabels.Fields("Label").Value = "Overall Index"
                    Case "Custom_Field_Eight"
                        rsLabels.Fields("Label").Value = "Structural Quick"
                    Case "Custom_Field_Nine"
                        rsLabels.Fields("Label").Value = "O&M Quick"
                    Case "Custom_Field_Ten"
                        rsLabels.Fields("Label").Value = "Overall Quick"
                End Select
                rsLabels.Update()
                rsLabels.MoveNext()
            Loop
        Else
            'The existing labels confilict
            'We can't add Custom Field label declaration here
            strNotSupported = "The NASSCO Exchange database is not designed to accomodate grade scores.  LorriLia can store grade scores in NASSCO Custom fields, but only if the" & _
            " custom fields have not been previously defined for an alternate purpose."
        End If

        ' Third pass maps labels to columns whatever the first pass decided, so labels written by
        ' an earlier grading run are found again even though they made the first pass report a
        ' conflict. A label is upper-cased and stripped of spaces, underscores and ampersands, so
        ' "O&M Rating" becomes "OMRATING" and sets strOMScore to that row's Field_Name, such as
        ' Custom_Field_Three. When two rows match one result, the later row wins.
        rsLabels.MoveFirst()
        Do While Not rsLabels.EOF
            If IsDBNull(rsLabels.Fields("Label").Value) Then
                strNormalFieldLabel = ""
            Else
                strNormalFieldLabel = rsLabels.Fields("Label").Value.ToString.ToUpper
                strNormalFieldLabel = Replace(strNormalFieldLabel, " ", "")
                strNormalFieldLabel = Replace(strNormalFieldLabel, "_", "")
                strNormalFieldLabel = Replace(strNormalFieldLabel, "&", "")
            End If
            Select Case strNormalFieldLabel
                Case "STRUCTRATING", "STRUCTURALRATING"
                    strStructScore = rsLabels.Fields("Field_Name").Value.ToString
                Case "OMRATING", "OPERATIONALMAINTENANCERATING"
                    strOMScore = rsLabels.Fields("Field_Name").Value.ToString
                Case "OVERALLRATING", "RATING", "PIPERATING"
                    strOverallScore = rsLabels.Fields("Field_Name").Value.ToString

                Case "STRUCTINDEX", "STRUCTURALINDEX"
                    strStructIndex = rsLabels.Fields("Field_Name").Value.ToString
                Case "OMINDEX", "OPERATIONALMAINTENANCEINDEX"
                    strOMIndex = rsLabels.Fields("Field_Name").Value.ToString
                Case "OVERALLINDEX", "INDEX", "PIPEINDEX"
                    strOverallIndex = rsLabels.Fields("Field_Name").Value.ToString

                Case "STRUCTQUICK", "STRUCTURALQUICK", "STRUCTURALQUICKRATING", "STRUCTQUICKRATING"
                    strStructQuick = rsLabels.Fields("Field_Name").Value.ToString
                Case "OMQUICK", "OPERATIONALMAINTENANCEQUICK", "OMQUICKRATING", "OPERATIONALMAINTENANCEQUICKRATING"
                    strOMQuick = rsLabels.Fields("Field_Name").Value.ToString
                Case "OVERALLQUICK", "OVERALLQUICKRATING"
                    strOverallQuick = rsLabels.Fields("Field_Name").Value.ToString
                Case ""
                    'Do nothing
                Case Else

            End Select
            rsLabels.MoveNext()
        Loop

        ' After a conflict, strNotSupported holds the fixed explanation rather than the first
        ' pass's list. Grading still proceeds: inspections without a Custom_Fields row get one,
        ' and existing rows are left alone.
        If strStructScore = "" Then
            MsgBox(strNotSupported, MsgBoxStyle.Information, "Feature not supported")
        End If

        strSQL = "SELECT * FROM Inspections"

        rsInspections.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        Dim gradePACP As PACPGrade
        gradePACP = New PACPGrade
        ' A single PACPGrade instance, set up with mstrPLACPFilePath, serves every inspection and
        ' is closed after the loop.
        gradePACP.IncidentSourceFile(mstrPLACPFilePath, False)

        Do While Not rsInspections.EOF
            If mbolAbort Then
                Exit Do
            End If
            ' rsCFields is opened for each inspection and closed at the end of each iteration, so
            ' the one Recordset object can be reused.
            strSQL = "SELECT * FROM Custom_Fields WHERE InspectionID = " & _
                rsInspections.Fields("InspectionID").Value.ToString
            rsCFields.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            ' An inspection is graded when it has no Custom_Fields row, when the structural rating
            ' column is mapped and holds Null or empty text, or when mbRegradeInspections is set
            ' for a mapped column. For example, a row whose Custom_Field_Two holds "3" is skipped
            ' while mbRegradeInspections is False.
            If rsCFields.RecordCount = 0 Then
                rsCFields.AddNew()
                rsCFields.Fields("InspectionID").Value = rsInspections.Fields("InspectionID").Value
                bolHasFields = True
            ElseIf strStructScore = "" Then
                bolHasFields = False
            ElseIf IsDBNull(rsCFields.Fields(strStructScore).Value) Then
                bolHasFields = True
            Else
                bolHasFields = (rsCFields.Fields(strStructScore).Value.ToString = "") Or mbRegradeInspections
            End If

            If bolHasFields Then
                gradePACP.InspectionID = CLng(rsInspections.Fields("InspectionID").Value)
                ' The exchange file stores IsImperial, so the metric flag is its negation.
                gradePACP.IsMetric = Not CBool(rsInspections.Fields("IsImperial").Value)
                gradePACP.GradingCalc()
                ' Each result is written only to a column found by the third label pass; results
                ' for unmapped columns are computed but not stored.
                If strStructScore <> "" Then
                    rsCFields.Fields(strStructScore).Value = gradePACP.StructRating
                End If
                If strOMScore <> "" Then
                    rsCFields.Fields(strOMScore).Value = gradePACP.OMRating
                End If
                If strOverallScore <> "" Then
                    rsCFields.Fields(strOverallScore).Value = gradePACP.OverallRating
                End If

                If strStructIndex <> "" Then
                    ' Indices pass through Val and are written with three decimals: "2.5" becomes
                    ' "2.500", and text that Val cannot read gives "0.000".
                    rsCFields.Fields(strStructIndex).Value = Format(Val(gradePACP.StructIndex), "0.000")
                End If
                If strOMIndex <> "" Then
                    rsCFields.Fields(strOMIndex).Value = Format(Val(gradePACP.OMIndex), "0.000")
                End If
                If strOverallIndex <> "" Then
                    rsCFields.Fields(strOverallIndex).Value = Format(Val(gradePACP.OverallIndex), "0.000")
                End If
                If strStructQuick <> "" Then
                    rsCFields.Fields(strStructQuick).Value = gradePACP.StructQuick
                End If
                If strOMQuick <> "" Then
                    rsCFields.Fields(strOMQuick).Value = gradePACP.OMQuick
                End If
                If strOverallQuick <> "" Then
                    rsCFields.Fields(strOverallQuick).Value = gradePACP.OverallQuick
                End If

                ' Saves the new or edited row before the recordset is closed for the next
                ' inspection.
                rsCFields.Update()
            End If
            rsCFields.Close()

            rsInspections.MoveNext()
        Loop
        ' Cleanup runs only on the normal path; rsCFields was already closed inside the loop, so
        ' here it is only released.
        gradePACP.CloseConnection()
        gradePACP = Nothing

        rsInspections.Close()
        rsInspections = Nothing
        rsLabels.Close()
        rsLabels = Nothing
        rsCFields = Nothing
        ExchangeFileGradeV4 = True
        Exit Function

    End Function

#End Region

End Class
End Namespace
