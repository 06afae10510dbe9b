' Runs the procedural MACP checks for a background worker over manhole inspections and their pipe
' connections, switching between two source layouts by mbValidateLorriLia, which picks the key
' field (MHID or InspectionID), the connection table (MHRuns or MH_Connections), the direction
' field and the pair of size fields. It first opens the logic file and sums a progress total from
' the manhole, condition and connection row counts, then walks the manholes: every field, then
' GPS, incidents, pipe numbers and each connection row. The current inspection name, type, level
' and unit flag are reset per manhole before any check, so each logged problem carries that
' manhole's name and ID. After the loop, WarningLevelCheck runs and events are raised from the
' non-compliance flags.
Namespace PT.NASSCO
Partial Public Class NASSCOValidate

#Region " Background Workers "

#Region " Procedural Validation "


    ''' <summary>
    ''' Runs the procedural MACP checks on every manhole in scope and then on each of its pipe
    ''' connections. Problems go to LogDataProblem and exceptions to mstrValidationLogProc. An
    ''' exception that ends the manhole loop is also logged as a problem of the manhole it hit.
    ''' Cancellation is honoured only between manholes.
    ''' </summary>
    Private Sub BGValidateNASSCOMHProcedural()

        ' Declared outside the Try so the outer Catch can tag its problem with the last manhole
        ' reached; it stays 0 if the failure comes before the first manhole.
        Dim lngInspectionID As Long
        Dim rsInspections As ADOR.Recordset, rsTempInspections As ADOR.Recordset, rsConnects As ADOR.Recordset, rsTempConnections As ADOR.Recordset, rsDetails As ADOR.Recordset
        Dim sngMeasurement As Single, sngSize As Single
        Dim strSQL As String, strConnection As String, strTable As String, strNumberField As String
        Dim strCleaning As String, strSubLocation As String
        Dim F As ADOR.Field
        Dim F2 As ADOR.Field

        rsInspections = New ADOR.Recordset

        rsTempInspections = New ADOR.Recordset

        rsConnects = New ADOR.Recordset

        strCleaning = ""
        strConnection = ""
        strSubLocation = ""
        ' Set before the loop so an exception before the first manhole is still logged under the
        ' manhole type.
        mCurrentInspectionTypeProc = InspectionTypes.itManhole

        ' The log starts with this header, and every caught exception message is appended on its
        ' own line after it.
        mstrValidationLogProc = "...::: MACP Procedural Validation :::..." & vbNewLine

        'Open a connection to the NASSCO logic file.
        LogicFileConnect(msngValidationMajorVersion)

        'Build the SQL statement to query the appropriate inspection source table.
        strSQL = ScopeQuery(InspectionTypes.itManhole)

        'Grab the Manholes from the inspection table.
        rsInspections = New ADOR.Recordset()
        ' A static cursor is used so RecordCount gives the real row count; the progress total and
        ' the final tracker update both rely on it.
        rsInspections.Open(strSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        ' The progress total starts with the manhole count; condition and connection rows are
        ' added below.
        mValidationItemTotalProc = rsInspections.RecordCount

        'Grab the Manhole Conditions from the conditions table.
        Dim rsCheckTotal As ADOR.Recordset
        ' Counting failures here only append the message; the total then lacks those rows, and
        ' validation still goes on.
        Try
            rsCheckTotal = New ADOR.Recordset()
            If mbValidateLorriLia Then
                ' In the LorriLia layout, manhole conditions are the Details rows with a positive
                ' MHID; otherwise the whole MH_Conditions table is opened by name.
                rsCheckTotal.Open("SELECT DetailID FROM Details WHERE MHID > 0", mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsCheckTotal.Open("MH_Conditions", mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            End If
            ' With 10 manholes and 40 condition rows the total is 50 here; 25 connection rows
            ' below make it 75.
            mValidationItemTotalProc = mValidationItemTotalProc + rsCheckTotal.RecordCount
            rsCheckTotal.Close()
            rsCheckTotal = Nothing
        Catch ex As Exception
            mstrValidationLogProc &= vbNewLine & ex.Message
        End Try

        'Grab the Manhole Connections from the connection table.
        Try
            ' The same recordset variable is reused; it was closed and cleared above, so a fresh
            ' object is created before the next Open.
            rsCheckTotal = New ADOR.Recordset()
            If mbValidateLorriLia Then
                rsCheckTotal.Open("MHRuns", mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsCheckTotal.Open("MH_Connections", mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            End If
            mValidationItemTotalProc = mValidationItemTotalProc + rsCheckTotal.RecordCount
            rsCheckTotal.Close()
            rsCheckTotal = Nothing
        Catch ex As Exception
            mstrValidationLogProc &= vbNewLine & ex.Message
        End Try

        ' The whole manhole loop shares one Try, so an exception not caught inside it stops all
        ' remaining manholes; the Finally then closes whichever recordset is still open.
        Try

            ' If the query did not open, no manhole is checked, but the warning check and events
            ' below still run.
            If rsInspections.State = ADOR.ObjectStateEnum.adStateOpen Then

                While Not rsInspections.EOF

                    mCurrentInspectionNameProc = NASSCOInspectionName(rsInspections, InspectionTypes.itManhole)
                    mCurrentInspectionTypeProc = InspectionTypes.itManhole

                    strCleaning = rsInspections.Fields("Manhole_Number").Value.ToString
                    ' IsImperial is read as a Boolean and inverted; Not mbIsMetric is passed to
                    ' every min/max check as the imperial flag. A DBNull here makes CBool throw,
                    ' which ends the loop through the outer Catch.
                    mbIsMetric = Not CBool(rsInspections.Fields("IsImperial").Value)

                    ' A missing InspectionLevel column means Level 1. A value other than the four
                    ' listed also means Level 1.
                    If FieldExists(rsInspections, "InspectionLevel") Then
                        ' A DBNull level converts to an empty string and so falls to Case Else,
                        ' giving Level 1.
                        Select Case rsInspections.Fields("InspectionLevel").Value.ToString
                            Case "Level 1", "1"
                                mMHInspectionLevel = 1
                            Case "Level 2", "2"
                                mMHInspectionLevel = 2
                            Case Else
                                mMHInspectionLevel = 1
                        End Select
                    Else
                        mMHInspectionLevel = 1
                    End If

                    If mbValidateLorriLia Then
                        ' This key is passed to every problem log and is used to query the
                        ' manhole's connections and incidents.
                        lngInspectionID = rsInspections.Fields("MHID").Value
                    Else
                        lngInspectionID = rsInspections.Fields("InspectionID").Value
                    End If

                    'Check for violations on all available numerical fields.
                    For Each F In rsInspections.Fields

                        ' Every numeric column gets the range check first, with an empty message
                        ' prefix, so one field can produce both a range problem and a
                        ' required-field problem below.
                        If FieldIsNumeric(F) Then NASSCOMinMaxValidate(F.Value.ToString(), InspectionTypes.itManhole, F.Name, Not mbIsMetric, "", lngInspectionID)

                        Select Case F.Name

                            Case "Chimney_InI"
                                ' Chimney_InI is required only in Level 1 inspections and only
                                ' with logic version 6.0 or later.
                                If mMHInspectionLevel = 1 And msngValidationMajorVersion >= 6.0! Then
                                    If Not HasData(F.Value) Then LogDataProblem(mCurrentInspectionNameProc, "[Chimney_InI] is required in Level 1 MACP inspections.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)
                                End If

                            Case "Rim_to_Invert", "Rim_to_Grade", "Grade_to_Invert", _
                                 "Cover_Bearing_Surface_Dia", "Cover_Bearing_Surface_Dia_Width", _
                                 "Frame_Bearing_Surface_Width", "Frame_Bearing_Surface_Depth", _
                                 "Frame_Clear_Opening_Dia", _
                                 "Chimney_Depth", "Cone_Depth", "Wall_Depth"

                                ' Level 2 measurements are checked only for logic versions above
                                ' 4.4: version 4.4 skips them, version 5.0 enforces them.
                                If mMHInspectionLevel > 1 And msngValidationMajorVersion > 4.4! Then
                                    If Not HasData(F.Value) Then LogDataProblem(mCurrentInspectionNameProc, "The [" & F.Name & "] measurement is required in Level 2 MACP inspections.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)
                                End If

                            Case "Step_Material"
                                If Not HasData(F.Value) Then

                                    ' Step_Material is required only when Step_Number holds a
                                    ' numeric value above zero. With Step_Number "3" and no
                                    ' material a problem is logged; "0" or a non-numeric text logs
                                    ' nothing.
                                    If HasData(rsInspections.Fields("Step_Number").Value) Then

                                        If IsNumeric(rsInspections.Fields("Step_Number").Value) Then

                                            If Val(rsInspections.Fields("Step_Number").Value) > 0 Then
                                                LogDataProblem(mCurrentInspectionNameProc, "[" & F.Name & "] is required when steps exist.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)
                                            End If

                                        End If
                                    End If

                                End If

                            ' Pre-Cleaning is required only in Level 2 inspections, whatever the
                            ' logic version.
                            Case "Pre-Cleaning"
                                If mMHInspectionLevel > 1 Then
                                    If Not HasData(F.Value) Then LogDataProblem(mCurrentInspectionNameProc, "The field [" & F.Name & "] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)
                                End If

                            ' Three cover rules apply once a shape is given: a width needs a
                            ' standard size, unequal width and size rule out Circular and Square,
                            ' and any other shape needs a nonzero width. A Circular cover with
                            ' size 24 and width 36 is logged; a Rectangular one with those sizes
                            ' passes.
                            Case "Cover_Shape"
                                If Not IsDBNull(F.Value) Then

                                    'Check for a size width measurement without a Cover Size.
                                    If Not IsDBNull(rsInspections.Fields("Cover_Size_Width").Value) Then

                                        'If the Cover size is empty then throw an error.
                                        If IsDBNull(rsInspections.Fields("Cover_Size").Value) Then

                                            LogDataProblem(mCurrentInspectionNameProc, "Cover Size cannot have a width measurement without also having a standard size measurement.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)

                                        ElseIf CSng(rsInspections.Fields("Cover_Size_Width").Value) <> CSng(rsInspections.Fields("Cover_Size").Value) Then

                                            If F.Value.ToString = "Circular" Then
                                                LogDataProblem(mCurrentInspectionNameProc, "Cover cannot have two different size dimensions and be 'Circular'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)
                                            End If

                                            If F.Value.ToString = "Square" Then
                                                LogDataProblem(mCurrentInspectionNameProc, "Cover cannot have two different size dimensions and be 'Square'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)
                                            End If

                                        End If

                                    End If

                                    If F.Value.ToString <> "Circular" And F.Value.ToString <> "Square" Then

                                        sngSize = 0.0!

                                        Try
                                            ' A DBNull width cannot be assigned to a Single, so
                                            ' the assignment throws and sngSize keeps 0, which
                                            ' then logs the missing-width problem.
                                            sngSize = rsInspections.Fields("Cover_Size_Width").Value
                                        Catch ex As Exception
                                            ' No numeric value (probably empty) - Good!
                                            ' Carry on...
                                        End Try

                                        If sngSize = 0.0! Then
                                            LogDataProblem(mCurrentInspectionNameProc, "Covers that are not round or square must have a cover size width measurement.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, lngInspectionID)
                                        End If

                                    End If
                                End If

                            Case "Date"
                                ' Only non-null dates are parsed; DateParse receives the manhole
                                ' ID for any problem it reports.
                                If Not IsDBNull(F.Value) Then DateParse(F.Value.ToString(), False, lngInspectionID)

                            Case "Inspection_Status"
                                If Not IsDBNull(F.Value) Then

                                    Select Case F.Value.ToString

                                        ' These statuses mean no internal inspection was done. If
                                        ' InspectionDataExists finds data for the manhole, an
                                        ' unclear-type problem is logged. Exceptions here are
                                        ' logged without ending the loop.
                                        Case "No Access", "Not Found", "Buried or Marked", "Buried and Marked", "Not Opened", "Traffic", "Surface Inspection"

                                            If mbValidateLorriLia Then
                                                strNumberField = "MHID"
                                            Else
                                                strNumberField = "InspectionID"
                                            End If

                                            Try
                                                If InspectionDataExists(rsInspections.Fields(strNumberField).Value) Then
                                                    LogDataProblem(mCurrentInspectionNameProc, "Internal inspection data is not consistent with the Inspection Status: '" & F.Value.ToString & "'", DataProblem.dpUnclear, False, InspectionTypes.itManhole, lngInspectionID)
                                                End If
                                            Catch zEx As Exception
                                                mstrValidationLogProc &= vbNewLine & zEx.Message
                                            End Try

                                    End Select
                                End If

                            ' Each field in this list is routed by the inner Select: some are
                            ' required from version 6, some also go to MACPPracticalLogic, and the
                            ' rest get only the practical logic.
                            Case "Cover_Condition_Sound", "Cover_Condition_Cracked", "Cover_Type_Solid", "Insert_Condition_Sound", _
                                 "Ring_Condition_Sound", "Ring_Condition_Cracked", "Frame_Condition_Sound", "Frame_Condition_Cracked", _
                                 "Frame_Condition_Missing", "Seal_Condition_Sound", "Seal_Condition_Missing", "Bench_Present", _
                                 "Channel_Installed", "Cover_Condition_Missing", "MH_Use", "Purpose", "Cover_Insert_Type", _
                                 "Evidence_Surcharge", "Chimney_Material1", "Cone_Type", "Adjustment_Ring_Type", "Surface_Type_Other", _
                                 "Hole_Diameter", "Hole_Number"

                                Select Case F.Name

                                    ' These fields are required from logic version 6 on but get no
                                    ' practical-logic check.
                                    Case "MH_Use", "Purpose", "Evidence_Surcharge", "Chimney_Material1", "Cone_Type"

                                        If msngValidationMajorVersion >= 6 Then
                                            If Not HasData(F.Value) Then LogDataProblem(mCurrentInspectionNameProc, "The field [" & F.Name & "] is required.", DataProblem.dpProcedural, False, InspectionTypes.itManhole, lngInspectionID)
                                        End If

                                    ' These fields get both the version 6 required check and
                                    ' MACPPracticalLogic.
                                    Case "Channel_Installed", "Adjustment_Ring_Type", "Cover_Insert_Type"

                                        If msngValidationMajorVersion >= 6 Then
                                            If Not HasData(F.Value) Then LogDataProblem(mCurrentInspectionNameProc, "The field [" & F.Name & "] is required.", DataProblem.dpProcedural, False, InspectionTypes.itManhole, lngInspectionID)
                                        End If

                                        MACPPracticalLogic(F.Name, rsInspections, lngInspectionID)

                                    Case Else

                                        MACPPracticalLogic(F.Name, rsInspections, lngInspectionID)

                                End Select

                        End Select

                    Next

                    ' GPS and incident checks run once per manhole, after all its fields, using
                    ' the same key and unit setting.
                    GPSCoordinatesValidate(rsInspections, lngInspectionID)

                    'Validate the [Incidents] table.
                    ValidateNASSCOIncidentsProc(mconSource, mconLogic, lngInspectionID, mbIsMetric)

                    ' The key is a Long, so concatenating it into the SQL yields a plain number.
                    If mbValidateLorriLia Then
                        strSQL = "SELECT * FROM MHRuns WHERE MHID = " & lngInspectionID
                    Else
                        strSQL = "SELECT * FROM MH_Connections WHERE InspectionID = " & lngInspectionID
                    End If
                    ' Pipe numbers across this manhole's connections are checked before the
                    ' connection rows are walked.
                    MHConnectionPipeNumberValidate(lngInspectionID)

                    'Grab all Manhole Connections for this manhole.
                    rsConnects.Open(strSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    mCurrentInspectionTypeProc = InspectionTypes.itMHConnection

                    While Not rsConnects.EOF

                        If mbValidateLorriLia Then
                            ' The direction field, with Pipe_Number, feeds MACPConnectionName,
                            ' which builds the label prefixed to connection messages.
                            strNumberField = "Outgoing"
                        Else
                            strNumberField = "Direction"
                        End If
                        ' An exchange file holds a connection's sizes as Height and Width.
                        Dim strDiam1 As String = If(mbValidateLorriLia, "Diam_1", "Height")
                        Dim strDiam2 As String = If(mbValidateLorriLia, "Diam_2", "Width")
                        ' The Pipe_Number column and the direction column must exist in the
                        ' connection rows; a missing column throws and ends the manhole loop
                        ' through the outer Catch.
                        strConnection = MACPConnectionName(rsConnects.Fields("Pipe_Number"), rsConnects.Fields(strNumberField))

                        For Each F In rsConnects.Fields

                            Select Case F.Name

                                ' Key columns are skipped; none of the checks below applies to
                                ' them.
                                Case "ConnectionID", "MHID", "RunID"
                                    'No validation

                                Case "Diam_1", "Rim_To_Invert", "Rim_to_Invert" ' The case of Rim_to_Invert with a lower-case "I"

                                    ' Level 2 requires the size and depth fields on each
                                    ' connection. Exceptions while reading them are swallowed, so
                                    ' they neither stop the loop nor reach the log.
                                    If mMHInspectionLevel > 1 Then
                                        Try

                                            If Not HasData(F.Value) Then
                                                strCleaning = strConnection & ": A [" & F.Name & "] measurement is required for manhole connections in Level 2 MACP inspections."
                                                LogDataProblem(mCurrentInspectionNameProc, strCleaning, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, lngInspectionID)
                                            End If

                                        Catch zEx As Exception
                                            ' This is acceptable in this case.
                                            ' It's because we already evaluate this condition in the NASSCOMinMaxValidate function.
                                        End Try
                                    End If

                                Case "Material", "Shape", "Pipe_Condition", "Seal_Condition"

                                    ' Material, shape and condition values are required on
                                    ' connections in Level 2 only; read exceptions are ignored
                                    ' here as well.
                                    If mMHInspectionLevel > 1 Then
                                        Try

                                            If Not HasData(F.Value) Then
                                                strCleaning = strConnection & ": A [" & F.Name & "] value is required for manhole connections in Level 2 MACP inspections."
                                                LogDataProblem(mCurrentInspectionNameProc, strCleaning, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, lngInspectionID)
                                            End If

                                        Catch zEx As Exception
                                            ' Disregard - this is expected if the value doesn't exist.
                                        End Try
                                    End If

                            End Select

                            ' The shape checks run at every inspection level, unlike the required
                            ' checks above, and read the layout's size fields chosen before the
                            ' field loop.
                            If F.Name = "Shape" Then

                                'Make sure circular connections do not require a diam_2 field.
                                If Not IsDBNull(F.Value) Then

                                    ' Every shape other than Circular needs a second dimension. A
                                    ' Square without one is logged as dpProceduralFoolish rather
                                    ' than dpProcedural.
                                    If F.Value.ToString <> "Circular" Then

                                        'Throw a flag if there is no diam_2 field, but only if this isn't circular.
                                        If Not HasData(rsConnects.Fields(strDiam2).Value) Then

                                            If F.Value.ToString = "Square" Then
                                                LogDataProblem(mCurrentInspectionNameProc, strConnection & ": Squares (like circles) are fully described by a single dimension.  Nevertheless, the field Diam_2 is required for non-circular pipe connections.", DataProblem.dpProceduralFoolish, True, InspectionTypes.itMHConnection, lngInspectionID)
                                            Else
                                                LogDataProblem(mCurrentInspectionNameProc, strConnection & ": The field Diam_2 is required for non-circular pipe connections.", DataProblem.dpProcedural, True, InspectionTypes.itMHConnection, lngInspectionID)
                                            End If

                                        End If

                                    End If

                                End If

                                ' A second dimension needs a first. Square or Circular shapes must
                                ' have equal dimensions: a Circular connection with 8 and 10 logs
                                ' a message with "[8×10]". Unequal values for other shapes pass.
                                If HasData(rsConnects.Fields(strDiam2).Value) Then

                                    If Not HasData(rsConnects.Fields(strDiam1).Value) Then
                                        strCleaning = "Manhole connections cannot have a width dimension (Diam_2) without also specifying a height dimension (Diam_1)."
                                        LogDataProblem(mCurrentInspectionNameProc, strCleaning, DataProblem.dpProcedural, True, InspectionTypes.itMHConnection, lngInspectionID)

                                    ElseIf (F.Value.ToString = "Square" Or F.Value.ToString = "Circular") AndAlso CSng(rsConnects.Fields(strDiam2).Value) <> CSng(rsConnects.Fields(strDiam1).Value) Then
                                        strCleaning = "Manhole connections cannot have two different size dimensions"
                                        strCleaning &= " [" & rsConnects.Fields(strDiam1).Value.ToString & "×" & rsConnects.Fields(strDiam2).Value.ToString & "] "
                                        strCleaning &= "and be '" & F.Value.ToString() & "'."
                                        LogDataProblem(mCurrentInspectionNameProc, strCleaning, DataProblem.dpProcedural, True, InspectionTypes.itMHConnection, lngInspectionID)
                                    End If
                                End If

                            End If

                            ' Only numeric columns reach this block: Pipe_Number is skipped,
                            ' Clock_Position must lie from 1 to 12, and every other numeric field
                            ' is range-checked with the connection label as prefix.
                            If FieldIsNumeric(F) Then

                                Select Case F.Name

                                    ' A clock position of 13 or 0 logs a problem. The check
                                    ' compares the Single value, so a fractional value inside 1 to
                                    ' 12 passes.
                                    Case "Pipe_Number"
                                        'No validation so far.
                                    Case "Clock_Position"

136:                                    sngMeasurement = F.Value

138:                                    If sngMeasurement < 1 Or sngMeasurement > 12 Then
140:                                        LogDataProblem(mCurrentInspectionNameProc, strConnection & ": clock position values must be integers between 1 and 12.  " & CInt(sngMeasurement) & " is an invalid clock position.", DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, lngInspectionID)
                                        End If

                                    Case Else
                                        'Default criterion.  Validate as a min/max.
                                        NASSCOMinMaxValidate(F.Value.ToString(), InspectionTypes.itMHConnection, F.Name, Not mbIsMetric, strConnection & ": ", lngInspectionID)

                                End Select
                            End If

                        Next

                        ' Progress advances once per connection row.
                        IncrementProgressProc()

                        rsConnects.MoveNext()

                    End While

                    ' After a manhole's connections, the tracker adds that manhole's connection
                    ' row count, and the recordset is closed so it can be reopened for the next
                    ' manhole; opening an already open ADO recordset raises an error.
                    mProgressTracker = mProgressTracker + rsConnects.RecordCount
                    If rsConnects.State = ADOR.ObjectStateEnum.adStateOpen Then rsConnects.Close()

                    ' One more progress step counts the manhole itself.
                    IncrementProgressProc()

                    ' Cancellation is checked only here, after a manhole and all its connections
                    ' are done; mbAbort is set and the loop is left, so the remaining manholes are
                    ' never checked.
                    If mBGWValidateNASSCOProc.CancellationPending Then
                        'Someone wants us to exit this procedure.
                        mbAbort = True
                        Exit While
                    End If

                    rsInspections.MoveNext()
                End While

                ' The tracker also adds the manhole row count, whether the loop finished or was
                ' cancelled.
                mProgressTracker = mProgressTracker + rsInspections.RecordCount
                If rsInspections.State = ADOR.ObjectStateEnum.adStateOpen Then rsInspections.Close()
            End If

        Catch ex As Exception
            ' The exception message goes to the text log and also becomes a procedural problem
            ' under the current name, type and ID, which may be the manhole or a connection.
            mstrValidationLogProc &= vbNewLine & ex.Message
            LogDataProblem(mCurrentInspectionNameProc, ex.Message, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, lngInspectionID)
        Finally
            ' Both recordsets are closed if still open, so an exception or an early exit never
            ' leaves them open.
            If rsConnects.State = ADOR.ObjectStateEnum.adStateOpen Then rsConnects.Close()
            If rsInspections.State = ADOR.ObjectStateEnum.adStateOpen Then rsInspections.Close()
        End Try

        ' The warning check runs even after an exception or cancellation, using whatever problems
        ' were logged up to that point.
        WarningLevelCheck()

        ' Events are raised from the non-compliance flags as they stand after WarningLevelCheck,
        ' so both events can fire in one run.
        If mbNonComplianceInvalid = True Then
            RaiseEvent InvalidSourceDetected()
        End If

        If mbNonComplianceWarning = True Then
            RaiseEvent NonCompliantSourceDetected()
        End If

    End Sub

#End Region

#End Region

End Class
End Namespace
