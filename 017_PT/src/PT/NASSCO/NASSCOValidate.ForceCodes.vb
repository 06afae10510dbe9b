' Validates one inspection's condition records and header row, reporting every finding through
' LogDataProblem instead of a return value. ValidatePACPForceCodes checks the start point, water
' level, ending access point or MSA, observations past the end, and code counts.
' ValidateNASSCOPipeHeaderProcedural range-checks the header fields, checks GPS, and compares the
' total length with the greatest logged distance, then checks shape and dimensions. Both subs
' choose tables the same way: mbValidateLorriLia selects the Details/Footage layout or the
' Conditions/Distance layout, and mCurrentInspectionTypeProc selects lateral or mainline. Both
' read the shared fields mbIsMetric and mCurrentInspectionNameProc, and the header sub also writes
' mstrCurrentMaterial.
Imports System.Windows.Forms

Namespace PT.NASSCO
    Partial Public Class NASSCOValidate
        Implements IDisposable

        'Checks for valid PACP force codes.
        Private Sub ValidatePACPForceCodes(ByVal conPACPData As ADODB.Connection, ByVal InspectionID As Long)
            ' Works in passes over one reused recordset. A first-row query reads the starting
            ' distance. A start-only pass looks for a starting access point and a water level. An
            ' optional whole-inspection MWL lookup runs for versions before 6. A positive-distance
            ' pass finds ending codes, and a final query looks for rows past the last ending code.
            ' Flags and counters from these passes decide which problems are logged at the end, so
            ' the passes must run in this order.
            Dim strSQL As String, strStartSQL As String, strXField As String
            Dim strError As String
            ' blnHasAMH is set only by the start pass. lngASACount collects access point codes
            ' from both the start pass and the positive pass, so one start plus one end gives the
            ' expected count of 2.
            Dim blnHasAMH As Boolean, blnHasASA As Boolean, lngASACount As Long
            ' blnHasMWL means a water level at zero, or, before version 6, one found anywhere.
            ' blnHasWL means one read at a nonzero distance; under version 6 it switches the
            ' message to the shiftable-MWL wording.
            Dim blnHasWL As Boolean, blnHasMWL As Boolean, blnHasMWLS As Boolean
            ' MSADistance keeps the distance of the last ending code read in the ascending
            ' positive pass, so it ends at the farthest one. It stays 0 when none is found.
            ' lngMSACount counts MSA codes apart from access points.
            Dim mwlDistance As Single, lngMSACount As Long, MSADistance As Single, strDefaultDistance As String
            Dim dblDistance As Single, strDistanceAlias As String, ProblemSeverity As DataProblem
            Dim PACPCode As String

            strDefaultDistance = "[Unknown Distance]"
            Try
100:
                Dim rsConditions As New ADOR.Recordset

                ' In the Details layout, lateral rows are keyed by ConnectionID and mainline rows
                ' by RunID, with distance in Footage. The other layout keys LACP_Conditions or
                ' Conditions by InspectionID, with distance in Distance. strSQL lists every row by
                ' distance; strStartSQL lists only rows at the start.
                If mbValidateLorriLia Then
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM Details " & _
                            "WHERE ConnectionID = " & InspectionID & " " & _
                            "ORDER BY Footage"
                        strStartSQL = "SELECT * FROM Details " & _
                            "WHERE ConnectionID = " & InspectionID & " " & _
                            "AND Footage = 0"
                    Else
                        strSQL = "SELECT * FROM Details " & _
                            "WHERE RunID = " & InspectionID & " " & _
                            "ORDER BY Footage"
                        ' Only this start query uses <= 0, so mainline Details rows at negative
                        ' footage also count as start rows. The other three start queries match
                        ' exactly 0.
                        strStartSQL = "SELECT * FROM Details " & _
                            "WHERE RunID = " & InspectionID & " " & _
                            "AND Footage <= 0"
                    End If
                    ' strDistanceAlias names the distance column so that every later Fields lookup
                    ' works on either layout.
                    strDistanceAlias = "Footage"
                Else
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM LACP_Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "ORDER BY Distance"
                        strStartSQL = "SELECT * FROM LACP_Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "AND Distance = 0"
                    Else
                        strSQL = "SELECT * FROM Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "ORDER BY Distance"
                        strStartSQL = "SELECT * FROM Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "AND Distance = 0"
                    End If
                    strDistanceAlias = "Distance"
                End If

                ' A static cursor is used so that RecordCount returns the real row count; these
                ' checks rely on RecordCount > 0.
                rsConditions.Open(strSQL, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                If rsConditions.RecordCount > 0 Then
                    'Distance at which the first observation was logged.
                    dblDistance = rsConditions.Fields(strDistanceAlias).Value
                    If mbIsMetric Then
                        strDefaultDistance = Format(dblDistance, "0.0") & " meters."
                    Else
                        strDefaultDistance = Format(dblDistance, "0.0") & "′."
                    End If
                End If
                rsConditions.Close()

                ' The start pass reads only start-distance rows, so codes logged further along
                ' cannot set blnHasAMH or blnHasMWL.
                rsConditions.Open(strStartSQL, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                ' strXField holds the code column for this layout. The positive pass reuses it,
                ' and so does the lateral pre-6 MWL query.
                strXField = DetailFieldNameNormalize(ConditionFields.cfCode)
                ' The lateral code column is LACP_Code where the file has one, as the import reads it.
                If strXField = "PACP_Code" AndAlso FieldExists(rsConditions, "LACP_Code") Then strXField = "LACP_Code"

                Do While Not rsConditions.EOF
                    'Grab field index.
                    Try
                        ' A missing column raises an exception here, which is caught and turned
                        ' into an empty code. An empty code matches no Case and sets no flag.
                        PACPCode = rsConditions.Fields(strXField).Value.ToString
                    Catch ex As Exception
                        PACPCode = ""
                    End Try
110:
                    Select Case PACPCode
                        ' Any of these codes at the start counts as the starting access point and
                        ' adds one to lngASACount.
                        Case "AMH", "AWA", "ADP", "ATC", "AOC", "AM", "AWW", "AJB", "ACOM", "ACOP", "ACOH", "ACB", "AEP"   'Has ASA or AM
112:
                            blnHasAMH = True
                            lngASACount += 1
                        ' These four codes count only on lateral inspections. A mainline
                        ' inspection that starts with one of them alone still gets the
                        ' missing-start problem.
                        Case "AML", "AW", "AWD", "ACOS"   'Postadditions should only be used in tap/connection inspections.
                            If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                                blnHasAMH = True
                                lngASACount += 1
                            End If
114:
                        Case "MWL"
116:
                            ' Rows in this pass sit at the start distance, so the Else branch is
                            ' reached only for negative mainline Details footage. mwlDistance
                            ' keeps the last value read for the version 6 message.
                            mwlDistance = rsConditions.Fields(strDistanceAlias).Value
                            'Some modern formats record a MWL at 0.0 and then an MWLS at some observed level.
                            If mwlDistance = 0 Then
                                blnHasMWL = True
                            Else
                                blnHasWL = True
                            End If
118:
                        ' An MWLS at zero sets blnHasMWL as well, so a zero-distance MWLS alone
                        ' meets the water level requirement.
                        Case "MWLS"
                            mwlDistance = rsConditions.Fields(strDistanceAlias).Value
                            'Some modern formats record a MWL at 0.0 and then an MWLS at some observed level.
                            If mwlDistance = 0 Then
120:
                                blnHasMWLS = True
                                blnHasMWL = True
                            Else
                                blnHasWL = True
                            End If
126:
                    End Select
                    ' The loop leaves as soon as both a start access point and any water level
                    ' flag are seen. Start rows after that point are not read, so a second access
                    ' code at zero logged after the water level does not add to lngASACount.
                    If blnHasAMH = True AndAlso (blnHasMWL Or blnHasWL Or blnHasMWLS) Then Exit Do
128:
                    rsConditions.MoveNext()
                Loop
130:
                rsConditions.Close()

                'Validity check for MWL codes (only required before version 6)
                If Not blnHasMWL And msngValidationMajorVersion < 6 Then
                    ' Before version 6 the water level may sit at any distance. This lookup
                    ' ignores distance, and any MWL row sets blnHasMWL. From version 6 on, only
                    ' the zero-distance pass counts.
                    If mbValidateLorriLia Then
                        If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                            strSQL = "SELECT * FROM Details " & _
                                "WHERE ConnectionID = " & InspectionID & " " & _
                                "AND ConditionCode = 'MWL'"
                        Else
                            strSQL = "SELECT * FROM Details " & _
                                "WHERE RunID = " & InspectionID & " " & _
                                "AND ConditionCode = 'MWL'"
                        End If
                    Else
                        If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                            strSQL = "SELECT * FROM LACP_Conditions " & _
                                "WHERE InspectionID = " & InspectionID & " " & _
                                "AND " & strXField & " = 'MWL'"
                        Else
                            strSQL = "SELECT * FROM Conditions " & _
                                "WHERE InspectionID = " & InspectionID & " " & _
                                "AND PACP_Code = 'MWL'"
                        End If
                    End If

                    rsConditions.Open(strSQL, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    ' Only the existence of a match matters here; the rows themselves are not
                    ' read.
                    If rsConditions.RecordCount > 0 Then blnHasMWL = True
                    rsConditions.Close()
                End If

                ' The positive pass takes rows strictly past zero in ascending order. Start-point
                ' codes are therefore not counted twice, and MSADistance finishes at the farthest
                ' ending code.
                If mbValidateLorriLia Then
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM Details " & _
                            "WHERE ConnectionID = " & InspectionID & " " & _
                            "AND Footage > 0 " & _
                            "ORDER BY Footage"
                    Else
                        strSQL = "SELECT * FROM Details " & _
                            "WHERE RunID = " & InspectionID & " " & _
                            "AND Footage > 0 " & _
                            "ORDER BY Footage"
                    End If
                Else
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM LACP_Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "AND Distance > 0 " & _
                            "ORDER BY Distance"
                    Else
                        strSQL = "SELECT * FROM Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "AND Distance > 0 " & _
                            "ORDER BY Distance"
                    End If
                End If

134:
                rsConditions.Open(strSQL, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                'Check for an end-of-inspection termination code if any non-zero footage logged.
136:

                Do While Not rsConditions.EOF
                    ' DBNull is tested directly here instead of caught, and a null code becomes
                    ' empty and matches nothing.
                    If IsDBNull(rsConditions.Fields(strXField).Value) Then
                        PACPCode = ""
                    Else
                        PACPCode = rsConditions.Fields(strXField).Value.ToString
                    End If
40:

                    Select Case PACPCode
                        ' The same access point codes now count as ending codes, and each one adds
                        ' to lngASACount. For example, a start plus two endings gives 3, which the
                        ' count check below reports.
                        Case "AMH", "AWA", "ADP", "ATC", "AOC", "AM", "AWW", "AJB", "ACOM", "ACOP", "ACOH", "ACB", "AEP"   'Has ASA or AM
142:
                            blnHasASA = True

                            MSADistance = rsConditions.Fields(strDistanceAlias).Value
                            lngASACount += 1
                        Case "AML", "AW", "AWD", "ACOS"   'Postadditions should only be used in tap/connection inspections.
                            If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                                blnHasASA = True
                                MSADistance = rsConditions.Fields(strDistanceAlias).Value
                                lngASACount += 1
                            End If
                        ' MSA sets blnHasASA because an abandoned survey needs no ending access
                        ' point. It adds to lngMSACount rather than lngASACount.
                        Case "MSA"
                            blnHasASA = True
                            MSADistance = rsConditions.Fields(strDistanceAlias).Value
                            lngMSACount += 1
144:
                    End Select

146:
                    rsConditions.MoveNext()
                Loop

                ' The state check lets Close run only on an open recordset.
                If rsConditions.State = ADODB.ObjectStateEnum.adStateOpen Then
                    rsConditions.Close()
                End If

                ' Only the start pass sets blnHasAMH, so an access point logged at a nonzero
                ' distance does not satisfy this check.
                If Not blnHasAMH Then
                    If Not mbIsMetric Then
                        strError = "Inspections must start with an Access Point code logged at 0.0 feet."
                    Else
                        strError = "Inspections must start with an Access Point code logged at 0.0 meters."
                    End If
                    LogDataProblem(mCurrentInspectionNameProc, strError, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                End If

                'Log procedural problem if no water level code logged.
                If Not blnHasMWL Then
                    ' A missing water level is dpUnclear for laterals and dpProcedural for
                    ' mainline. The shiftable-MWL message below always uses
                    ' dpProceduralWithReplacement.
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        ProblemSeverity = DataProblem.dpUnclear
                    Else
                        ProblemSeverity = DataProblem.dpProcedural
                    End If

                    'Versions older than 6.0 do not require the MWL at 0.0
                    If msngValidationMajorVersion < 6 Then
                        ' This branch is reached only when neither the start pass nor the
                        ' whole-inspection lookup found an MWL.
                        LogDataProblem(mCurrentInspectionNameProc, _
                            "Inspections must include a water level code [MWL].", _
                            ProblemSeverity, False, mCurrentInspectionTypeProc, InspectionID)
                    Else
                        ' blnHasWL comes from the start pass. mwlDistance shows the last MWL or
                        ' MWLS distance that pass read.
                        If blnHasWL Then    'Has MWL, but logged at something other than 0.0
                            If mbIsMetric Then
                                strError = "Inspections must include a water level code [MWL] logged at 0.0 meters. The MWL logged at " & mwlDistance.ToString("0.0") & " meters can be shifted for compliance."
                            Else
                                strError = "Inspections must include a water level code [MWL] logged at 0.0 feet. The MWL logged at " & mwlDistance.ToString("0.0") & " feet can be shifted for compliance."
                            End If
                            LogDataProblem(mCurrentInspectionNameProc, strError, DataProblem.dpProceduralWithReplacement, False, mCurrentInspectionTypeProc, InspectionID)
                        Else
                            If mbIsMetric Then
                                LogDataProblem(mCurrentInspectionNameProc, _
                                    "Inspections must include a water level code [MWL] logged at 0.0 meters.", _
                                    ProblemSeverity, False, mCurrentInspectionTypeProc, InspectionID)
                            Else
                                LogDataProblem(mCurrentInspectionNameProc, _
                                    "Inspections must include a water level code [MWL] logged at 0.0 feet.", _
                                    ProblemSeverity, False, mCurrentInspectionTypeProc, InspectionID)
                            End If
                        End If
                    End If
                End If
                ' This looks for any row past the farthest ending code. For example, with an
                ' ending AMH at 250.0 and a defect at 260.0 the count is 1 and a problem is
                ' logged. With no ending code, MSADistance is 0, so any positive-distance row
                ' triggers it.
                If mbValidateLorriLia Then
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM Details " & _
                            "WHERE ConnectionID = " & InspectionID & " " & _
                            "AND Footage > " & MSADistance
                    Else
                        strSQL = "SELECT * FROM Details " & _
                            "WHERE RunID = " & InspectionID & " " & _
                            "AND Footage > " & MSADistance
                    End If
                Else
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM LACP_Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "AND Distance > " & MSADistance
                    Else
                        strSQL = "SELECT * FROM Conditions " & _
                            "WHERE InspectionID = " & InspectionID & " " & _
                            "AND Distance > " & MSADistance
                    End If
                End If

                rsConditions.Open(strSQL, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                If rsConditions.RecordCount > 0 Then
                    ' The wording depends only on whether any MSA was counted, not on which code
                    ' set MSADistance.
                    If lngMSACount > 0 Then
                        LogDataProblem(mCurrentInspectionNameProc, _
                            "This inspection includes defects or observations logged beyond the point at which the survey was abandoned.", _
                            DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                    Else
                        LogDataProblem(mCurrentInspectionNameProc, _
                            "This inspection includes defects or observations logged beyond the ending access point.", _
                            DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                    End If
                End If
                If rsConditions.State = ADODB.ObjectStateEnum.adStateOpen Then
                    rsConditions.Close()
                End If

                'Finally check the number of "exit" codes logged:
                '       There should be exactly one MSA or one ASA if the above code check didn't flag a source-field check error
152:
                ' This fires only when the positive pass saw neither an ending access point nor an
                ' MSA.
                If Not blnHasASA Then
                    'Only flag if there's an error here
                    LogDataProblem(mCurrentInspectionNameProc, _
                                   "An ending Access Point code or the Survey Abandoned code [MSA] must be logged.", _
                                   DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                End If
                'Access points
                If lngASACount <> 2 Then
                    ' Worked cases. Start only (count 1, no ending): silent here, since the
                    ' missing-end problem is already logged. Start plus MSA (1 and 1): silent.
                    ' Count 0, or 3 or more, or an ending with no start (1 with blnHasASA set and
                    ' no MSA): logged.
                    If Not blnHasASA And lngASACount = 1 Then
                        'Make no comment on access point count if no AMH & exactly one access point.
                    Else
                        If lngASACount = 1 And lngMSACount = 1 Then
                            'Do nothing---covered in MSA out of bounds function above if invalid
                        Else
                            LogDataProblem(mCurrentInspectionNameProc, _
                                       "All pipe inspections must have exactly two Access Point codes, or a starting Access Point and the Survey Abandoned code [MSA].", _
                                       DataProblem.dpProcedural, False, _
                                       mCurrentInspectionTypeProc, InspectionID)
                        End If
                    End If
                Else
                    ' Two access points plus any MSA is also reported. For example, counts of 2
                    ' and 1 give the same message as a wrong access point count.
                    If lngMSACount <> 0 Then
                        LogDataProblem(mCurrentInspectionNameProc, _
                            "All pipe inspections must have exactly two Access Point codes, or a starting Access Point and the Survey Abandoned code [MSA].", _
                            DataProblem.dpProcedural, False, _
                            mCurrentInspectionTypeProc, InspectionID)
                        'If there's some reason you would need to log one of the two access points
                        'after the inspection is logged as abandoned, adjust this rule accordingly.
                    End If
                End If
                ' This check runs on its own, so three MSAs plus a wrong count produce two
                ' separate problems.
                If lngMSACount > 1 Then
                    LogDataProblem(mCurrentInspectionNameProc, _
                        "The inspection includes too many Survey Abandoned codes (" & lngMSACount & "). [MSA] can only be logged once per inspection.", _
                        DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                End If

162:
                ' The recordset was already closed above, so only the reference is released here.
                rsConditions = Nothing

            Catch ex As Exception
            End Try
        End Sub

        'Procedural checks not covered by corresponding code validity check functions
        Private Sub ValidateNASSCOPipeHeaderProcedural(ByVal conPACPData As ADODB.Connection, ByVal InspectionID As Long)
            ' Reads the inspection's header row and checks it in order: it stores the material,
            ' range-checks each numeric field, and validates GPS. In strict mode it compares total
            ' length with the farthest logged distance and checks shape and material. For mainline
            ' it then checks width and height. Every check works on the same open header
            ' recordset.
            Dim strIDField As String, strSQL As String, objField As ADOR.Field
            ' lngTotalLength is a Single that holds the header total length rounded to one
            ' decimal.
            Dim lngTotalLength As Single, strTable As String
            Dim blnHasAdditionalInfo As Boolean
            Dim sngLastAccessPointDistance As Single
            Dim strFieldNameDB As String
            Dim sngPipeWidth As Single, sngPipeHeight As Single
            Try
102:
                Dim rsMaterial As New ADOR.Recordset

                ' strTable records the header table chosen. strIDField names the distance column
                ' of the matching conditions table, which the length check reads later.
                If mbValidateLorriLia Then
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM Connections WHERE ConnectionID = " & InspectionID
                        strTable = "Connections"
                    Else
                        strSQL = "SELECT * FROM Runs WHERE RunID = " & InspectionID
                        strTable = "Runs"
                    End If
                    strIDField = "Footage"
                Else
                    If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                        strSQL = "SELECT * FROM LACP_Inspections WHERE InspectionID = " & InspectionID
                        strTable = "LACP_Inspections"
                    Else
                        strSQL = "SELECT * FROM Inspections WHERE InspectionID = " & InspectionID
                        strTable = "Inspections"
                    End If
                    strIDField = "Distance"
                End If

106:
                rsMaterial = New ADOR.Recordset
108:

                rsMaterial.Open(strSQL, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                ' Stores the header material, converted to text, in the class field
                ' mstrCurrentMaterial, so it reflects the header validated most recently.
                mstrCurrentMaterial = rsMaterial.Fields("Material").Value.ToString
                ' Every column that FieldIsNumeric accepts goes to NASSCOMinMaxValidate as text.
                ' The column's name is normalized with 4.4, and the negated metric flag is passed
                ' along.
                For Each objField In rsMaterial.Fields
                    If FieldIsNumeric(objField) Then
                        strFieldNameDB = NASSCOFieldNameNormalize(objField.Name, 4.4)
                        If strFieldNameDB = "Tap_Location" Then
                            'Slight hack-workaround to keep Tap Location from being validated as numeric.
                            'Will move all but one tap code to other, so not treating it as Tap footage any more in NASSCO 4.4.
                        End If
                        NASSCOMinMaxValidate(objField.Value.ToString, mCurrentInspectionTypeProc, strFieldNameDB, Not mbIsMetric, "", InspectionID)
                    End If
                Next

                ' GPSCoordinatesValidate receives the open header recordset, so it must run before
                ' rsMaterial is closed.
                GPSCoordinatesValidate(rsMaterial, InspectionID)

                '...end check for valid material.
100:

                ' My.Settings.ImportStrict controls only the length, shape and material checks.
                ' The mainline width and height checks below run in either mode.
                If My.Settings.ImportStrict Then
                    'Strict mode checks
110:
                    lngTotalLength = 0
                    ' A null total length leaves 0, which skips the length comparison.
                    If Not IsDBNull(rsMaterial.Fields(NASSCOFieldName("Total_Length")).Value) Then lngTotalLength = rsMaterial.Fields(NASSCOFieldName("Total_Length")).Value

112:
                    ' Rounding to one decimal affects both the comparison and the value printed in
                    ' the message.
                    lngTotalLength = Math.Round(lngTotalLength, 1)
114:
                    ' A zero or negative total length means no conditions query is run at all.
                    If lngTotalLength > 0 Then
                        If mbValidateLorriLia Then
                            If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                                strSQL = "SELECT * " & _
                                    "FROM Details " & _
                                    "WHERE ConnectionID = " & InspectionID & " " & _
                                    "ORDER BY Footage DESC"
                            Else
                                strSQL = "SELECT * " & _
                                    "FROM Details " & _
                                    "WHERE RunID = " & InspectionID & " " & _
                                    "ORDER BY Footage DESC"
                            End If

                        Else
116:
                            ' Laterals read LACP_Conditions and mainline inspections read
                            ' Conditions.
                            If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                                strSQL = "SELECT * " & _
                                 "FROM LACP_Conditions " & _
                                    "WHERE InspectionID = " & InspectionID & " " & _
                                    "ORDER BY Distance DESC"
                            Else
                                strSQL = "SELECT * " & _
                                 "FROM Conditions " & _
                                    "WHERE InspectionID = " & InspectionID & " " & _
                                    "ORDER BY Distance DESC"
                            End If
                        End If
118:
                        Dim rsSegmentData As New ADOR.Recordset
120:
                        ' Descending order puts the farthest logged distance in the first row.
                        rsSegmentData.Open(strSQL, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

122:

                        If rsSegmentData.RecordCount = 0 Then
                            'No length is bad...unless you're a manhole.
                        Else
124:
                            ' Only the first row is read, and it holds the greatest distance in
                            ' strIDField.
                            sngLastAccessPointDistance = Val(rsSegmentData.Fields(strIDField).Value)
126:
                            ' The tolerance is strict. For example, a total of 100.0 against a
                            ' farthest distance of 96.5 differs by 3.5 and goes on to the MSA
                            ' test, while 97.0 differs by 3.0 and passes.
                            If Math.Abs(sngLastAccessPointDistance - lngTotalLength) > 3 Then
128:
                                ' When FindCode reports an MSA, the mismatch is not logged,
                                ' because an abandoned survey ends short of the total length.
                                If Not FindCode(conPACPData, InspectionID, InspectionID, "MSA") Then
130:
                                    LogDataProblem(mCurrentInspectionNameProc, _
                                        "For surveys that are not abandoned, the Total Length (" & lngTotalLength & _
                                        ") should match the maximum Distance (" & sngLastAccessPointDistance & ") logged during the inspection.", _
                                        DataProblem.dpUnclear, True, _
                                        mCurrentInspectionTypeProc, InspectionID)
                                End If

                            End If
                        End If
                        rsSegmentData.Close()
                    End If
132:

                    'Pipe shape check.
                    If rsMaterial.Fields("Shape").Value.ToString = "Rectangular" And rsMaterial.Fields("Material").Value.ToString = "Vitrified Clay Pipe" Then
                        'VCP is always a circle (Or pear, but that's a lining issue,
                        '   and we deal with those as Circular + Lining).
134:
                        ' Only the exact texts "Rectangular" and "Vitrified Clay Pipe" together
                        ' trigger this dpUnclear problem.
                        LogDataProblem(mCurrentInspectionNameProc, _
                                    "Vitrified Clay Pipe is not rectangular.", _
                                    DataProblem.dpUnclear, True, _
                                    mCurrentInspectionTypeProc, InspectionID)
                    End If
136:


                    'This probably never gets tripped, either by a NASSCO or any other format.
                    'It should be pre-emptively caught by the Other_Material_Type clamp.
                    If rsMaterial.Fields("Material").Value.ToString = "ZZZ" Then
138:
                        ' Despite its name, the flag is set when Additional_Info is null or empty,
                        ' so the message below is logged only when the description is missing.
                        If IsDBNull(rsMaterial.Fields("Additional_Info").Value) Then
140:
                            blnHasAdditionalInfo = True
                        Else
142:
                            If Len(rsMaterial.Fields("Additional_Info").Value.ToString) = 0 Then
144:
                                blnHasAdditionalInfo = True
                            End If
                        End If
146:
                        If blnHasAdditionalInfo Then
148:
                            LogDataProblem(mCurrentInspectionNameProc, _
                                "Pipe Material should be described in the Additional Information field.", _
                                DataProblem.dpProcedural, True, _
                                mCurrentInspectionTypeProc, InspectionID)
                        End If
                    End If
                End If

                'Interpret height/width separately for circular/non-circular pipes.
                If mCurrentInspectionTypeProc = InspectionTypes.itMainline Then
                    ' Width is read only for mainline inspections, and a null width counts as 0.
                    If IsDBNull(rsMaterial.Fields("Width").Value) Then
                        sngPipeWidth = 0
                    Else
                        sngPipeWidth = rsMaterial.Fields("Width").Value
                    End If
                    ' A null shape converts to an empty string, which does not equal "Circular".
                    Dim strPipeShape As String = rsMaterial.Fields("Shape").Value.ToString
154:
                    'For non-circular pipe, there must be a non-zero width specified ("diameter" is used to specify circular pipe width.)
                    If Not strPipeShape = "Circular" And sngPipeWidth = 0 Then
156:
                        ' Square pipes get dpProceduralFoolish. Every other non-circular shape
                        ' gets dpProcedural with its shape name in the message.
                        If (strPipeShape = "Square") Then
                            LogDataProblem(mCurrentInspectionNameProc, _
                                "All non-circular pipes must have a non-zero Pipe Width dimension specified (including square pipes).", _
                                DataProblem.dpProceduralFoolish, True, _
                                InspectionTypes.itMainline, InspectionID)
                        Else
                            LogDataProblem(mCurrentInspectionNameProc, _
                                strPipeShape & " pipes must have a non-zero Pipe Width dimension specified.", _
                                DataProblem.dpProcedural, True, _
                                InspectionTypes.itMainline, InspectionID)

                        End If

                    End If
                    ' A circular pipe is compared only when a width was given. The height column
                    ' is "Height_(Diameter)" in the Details layout and "Height" otherwise, and a
                    ' null height leaves 0.
                    If strPipeShape = "Circular" AndAlso sngPipeWidth > 0 Then
                        ' The height column is named differently in each database format
                        If mbValidateLorriLia Then
                            If Not IsDBNull(rsMaterial.Fields("Height_(Diameter)").Value) Then sngPipeHeight = rsMaterial.Fields("Height_(Diameter)").Value
                        Else
                            If Not IsDBNull(rsMaterial.Fields("Height").Value) Then sngPipeHeight = rsMaterial.Fields("Height").Value
                        End If

                        ' The Single values are compared exactly. For example, 12 by 12 passes,
                        ' while height 10 and width 12 log "[10×12]". A null height with width 12
                        ' is logged as "[0×12]".
                        If Not sngPipeWidth = sngPipeHeight Then
                            ' Height and width should be equal for circular pipe
                            Dim strErr As String = _
                                "A pipe with the dimensions [" & sngPipeHeight & "×" & sngPipeWidth & "] is not circular. "
                            LogDataProblem(mCurrentInspectionNameProc, _
                                strErr, _
                                DataProblem.dpProcedural, True, _
                                InspectionTypes.itMainline, InspectionID)
                        End If
                    End If
                End If

150:

                ' The header recordset is closed only after every check that reads it has run.
                rsMaterial.Close()

158:
                rsMaterial = Nothing

            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Returns True for the six ADO character and long-character field types and False for any
        ''' other type. If reading the type raises an error, it shows the message in a MessageBox
        ''' and returns False.
        ''' </summary>
        Private Function FieldIsText(ByVal objField As ADOR.Field) As Boolean
            Try
                Select Case objField.Type
                    Case ADOR.DataTypeEnum.adChar, ADOR.DataTypeEnum.adVarChar, ADOR.DataTypeEnum.adVarWChar, ADOR.DataTypeEnum.adWChar, ADOR.DataTypeEnum.adLongVarChar, ADOR.DataTypeEnum.adLongVarWChar
                        FieldIsText = True
                    Case Else
                        FieldIsText = False
                End Select
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error checking field type")
                FieldIsText = False
            End Try
        End Function



    End Class

End Namespace
