' Validates the continuous defect codes of one inspection against the start/finish pairing rules
' and reports each problem through LogDataProblem. ValidateContinuous reads the inspection's rows
' that carry a continuous code and sorts them into dictionaries keyed by inspection type,
' inspection ID and code. It matches each start with its finish and passes each matched pair to
' DefectWandersValidate, which uses Within2Clocks to compare clock positions. The shared fields
' mCurrentInspectionTypeProc, mCurrentInspectionNameProc, mbIsMetric, mbValidateLorriLia and
' msngValidationMajorVersion must be set before the call, and mbNonComplianceWarning is raised
' when any code is left unpaired or invalid. ComplianceFontsSet prepares the title, section and
' body fonts held in shared fields, and UnitChanges opens and steps through a query on
' LinearMeasurements through mconLogic.
Imports ADODB
Imports ADOR
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports C1.C1Pdf
Imports System.Drawing
Namespace PT.NASSCO
Partial Public Class NASSCOValidate
    Implements IDisposable

#Region "Private Variables"

#End Region

    ''' <summary>
    ''' Reads the rows for InspectionID from conSourceData in two passes. The first files each row
    ''' as a candidate, a duplicate or a bad name; the second pairs the codes and logs whatever is
    ''' left over. Any exception that escapes the inner guards ends the whole check through the
    ''' outer Catch, so problems already logged stay logged and the rest are skipped.
    ''' </summary>
    Private Sub ValidateContinuous(ByVal conSourceData As ADODB.Connection, ByVal InspectionID As Long)

        'requires at lease the code & distance fields to be mapped.
        'applies to Mainline, Manhole, and Lateral
        Dim strSQL As String = ""
        Dim StartCode As String = ""
        Dim FinishCode As String = ""
        Dim Distance As String = ""
        Dim dtlID As Long = 0
        Dim cntFinish As Integer
        Dim cntStart As Integer
        Dim dblDistance As Single
        Dim msg As String
        Dim foundStart As Boolean
        Dim foundFinish As Boolean
        Dim recSource As ADOR.Recordset = Nothing
        Dim IDLngth As Integer
        Dim startContCode As String = ""
        Dim finishContCode As String = ""
        Dim ContinuousCode As String = ""
        Dim ConditionCode As String = ""
        Dim keyTxt As String = ""
        Dim distancefield As String
        Dim ConditionCodeFldName As String
        Dim recConFldName As String

        ' Holds the first occurrence of every three-character code, keyed
        ' "<type>.<InspectionID>.<code>". Matched pairs are removed from it in the second pass, so
        ' what remains are the unpaired codes.
        Dim dicAllCodes As New Dictionary(Of String, DefectCode)
        ' Starts with the same entries as dicAllCodes and is not changed after the first pass. The
        ' pairing loop can therefore enumerate it while removing entries from dicAllCodes, which
        ' could not be modified during its own enumeration.
        Dim dicSuccessfulMatches As New Dictionary(Of String, DefectCode)
        ' Collects codes that cannot be paired: duplicates, bad names and, after the second pass,
        ' every unpaired code. Duplicate and bad-name entries get extra key segments so their keys
        ' stay unique.
        Dim dicOrphans As New Dictionary(Of String, DefectCode)

        Try
            ' LorriLia data comes from Details, keyed per inspection type, with distance in
            ' Footage. Other data comes from the per-type condition tables keyed by InspectionID,
            ' with distance in Distance.
            If mbValidateLorriLia Then
                Select Case mCurrentInspectionTypeProc
                    Case InspectionTypes.itManhole
                        strSQL = "SELECT * FROM Details WHERE (MHID = " & InspectionID & ")"
                    Case InspectionTypes.itMainline
                        strSQL = "SELECT * FROM Details WHERE (RunID = " & InspectionID & ")"
                    Case InspectionTypes.itLateral
                        strSQL = "SELECT * FROM Details WHERE (ConnectionID = " & InspectionID & ")"
                End Select
                distancefield = "Footage"
            Else
                Select Case mCurrentInspectionTypeProc
                    Case InspectionTypes.itManhole
                        strSQL = "SELECT * FROM MH_Conditions WHERE (InspectionID = " & InspectionID & ")"
                    Case InspectionTypes.itMainline
                        strSQL = "SELECT * FROM Conditions WHERE (InspectionID = " & InspectionID & ")"
                    Case InspectionTypes.itLateral
                        strSQL = "SELECT * FROM LACP_Conditions WHERE (InspectionID = " & InspectionID & ")"
                End Select
                distancefield = "Distance"
            End If

            ' Rows without a continuous value are left out at the database, so only rows that
            ' carry one are read below.
            strSQL &= " AND (Continuous IS NOT NULL)"

            'get start and finish codes first.
            Dim aDefect As DefectCode

            ' Field names are resolved once before the loop and reused for every row.
            ConditionCodeFldName = DetailFieldNameNormalize(ConditionFields.cfCode)
            recConFldName = DetailFieldNameNormalize(ConditionFields.cfID)

115:        recSource = New ADOR.Recordset
120:        recSource.Open(strSQL, conSourceData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            While recSource.EOF = False

                Try
                    ' The code is uppercased so "s01" and "S01" give the same key. A value that
                    ' cannot be read becomes empty, and an empty code falls through both branches
                    ' below, so the row is dropped without a message.
                    startContCode = recSource.Fields("Continuous").Value.ToString.ToUpper()
                Catch ex As Exception
                    startContCode = ""
                End Try
                ' Without a mapped ID field the detail ID is 0; it only shows up in the key of a
                ' duplicate.
                If FieldExists(recSource, recConFldName) Then
                    dtlID = recSource.Fields(recConFldName).Value
                Else
                    dtlID = 0
                End If
                aDefect = New DefectCode
                aDefect.InspectionType = mCurrentInspectionTypeProc
                aDefect.InspectionID = InspectionID
                ' Unlike the optional fields below, the distance is read without a guard, so the
                ' distance column must exist in the rows. An error here ends the check through the
                ' outer Catch.
                aDefect.Distance = recSource.Fields(distancefield).Value
                ' Each optional value sits in its own Try, so a field that is not mapped leaves
                ' that DefectCode property as it was instead of stopping the row.
                Try
                    aDefect.Dimension1 = recSource.Fields(DetailFieldNameNormalize(ConditionFields.cfValue1)).Value
                Catch ex As Exception

                End Try
                Try
                    aDefect.Dimension2 = recSource.Fields(DetailFieldNameNormalize(ConditionFields.cfValue2)).Value
                Catch ex As Exception
                End Try

                Try
                    aDefect.Percentage = recSource.Fields(DetailFieldNameNormalize(ConditionFields.cfValuePercent)).Value
                Catch ex As Exception
                End Try

                Try
                    aDefect.ClockAt = recSource.Fields(DetailFieldNameNormalize(ConditionFields.cfClockFrom)).Value
                Catch ex As Exception
                End Try

                Try
                    aDefect.ClockTo = recSource.Fields(DetailFieldNameNormalize(ConditionFields.cfClockTo)).Value
                Catch ex As Exception
                End Try

                Try
                    aDefect.Comment = recSource.Fields(DetailFieldNameNormalize(ConditionFields.cfRemarks)).Value.ToString
                Catch ex As Exception
                    aDefect.Comment = ""
                End Try

                ' A null code gets a placeholder so that later messages still name something.
                If IsDBNull(recSource.Fields(ConditionCodeFldName).Value) Then
                    aDefect.ConditionCode = "[unidentified code]"
                Else
                    aDefect.ConditionCode = recSource.Fields(ConditionCodeFldName).Value.ToString
                End If
                aDefect.DetailID = dtlID
                aDefect.ContinuousCode = startContCode

                ' The second pass rebuilds this same key shape with only the last segment swapped,
                ' so the two must agree.
                keyTxt = mCurrentInspectionTypeProc & "." & InspectionID & "." & startContCode

                ' Only three-character codes take part in pairing. No further check is made on the
                ' characters, so any three-character code without an "S" counts as a finish.
                If startContCode.Length = 3 Then
                    ' A repeated code for the same inspection is never paired. The first
                    ' occurrence stays in dicAllCodes and can still be matched.
                    If dicAllCodes.ContainsKey(keyTxt) Then
                        'dupicate problem
                        aDefect.ProblemID = ProblemTypes.ptDuplicate
                        ' The detail ID and the current orphan count make the key unique even when
                        ' the detail ID is 0. For example, a second S01 on detail 57 with two
                        ' orphans already filed gets the key "...S01.57.2".
                        keyTxt = keyTxt & "." & dtlID & "." & dicOrphans.Count
                        dicOrphans.Add(keyTxt, aDefect)
                    Else
                        ' This problem type is provisional. It only matters if no partner is
                        ' found, since matched entries are removed before any message is written.
                        If startContCode.ToUpper.Contains("S") Then
                            aDefect.ProblemID = ProblemTypes.ptStartWithoutFinish
                        Else
                            aDefect.ProblemID = ProblemTypes.ptFinishWithoutStart
                        End If
                        dicAllCodes.Add(keyTxt, aDefect)
                        dicSuccessfulMatches.Add(keyTxt, aDefect)
                    End If
                ElseIf startContCode.Length > 0 Then
                    ' Codes of any other non-zero length are reported as badly named; the orphan
                    ' count keeps their keys apart.
                    aDefect.ProblemID = ProblemTypes.ptBadName
                    keyTxt = keyTxt & "." & dicOrphans.Count
                    dicOrphans.Add(keyTxt, aDefect)
                End If
                recSource.MoveNext()
            End While
            If recSource.State = ADODB.ObjectStateEnum.adStateOpen Then recSource.Close()
            recSource = Nothing

            'knock out duplicates, iterate through proper Finish codes
            Dim aStartDefect As DefectCode
            ' Both members of a pair are visited, in either order. For S01 and F01: visiting S01
            ' finds F01, runs the distance and clock checks and removes F01; visiting F01 then
            ' finds S01 still present and removes it without checks. If F01 comes first it removes
            ' S01, and S01 later runs the checks and removes F01. Either way the checks run once
            ' and both entries leave dicAllCodes.
            For Each StartEntry As KeyValuePair(Of String, DefectCode) In dicSuccessfulMatches

                keyTxt = ""
                aStartDefect = StartEntry.Value
                ContinuousCode = aStartDefect.ContinuousCode
                ' Swapping the letter gives the partner code: "S01" becomes "F01" and "F01"
                ' becomes "S01".
                If ContinuousCode.Contains("S") Then
                    finishContCode = ContinuousCode.Replace("S", "F")
                ElseIf ContinuousCode.Contains("F") Then
                    finishContCode = ContinuousCode.Replace("F", "S")
                End If
                ' Only the code segment of the key is replaced, so the lookup stays within the
                ' same inspection type and ID.
                keyTxt = StartEntry.Key.Replace("." & ContinuousCode, "." & finishContCode)
                If dicAllCodes.ContainsKey(keyTxt) Then
                    'it's a match, check out distance and clocks

                    If ContinuousCode.StartsWith("S") Then
                        'start code
                        dblDistance = Math.Round(Math.Abs(aStartDefect.Distance - dicAllCodes(keyTxt).Distance), 1)
                        ' The length is the gap between the start and finish distances, rounded to
                        ' one decimal, so their order does not matter. Metric runs shorter than 1
                        ' m are logged as procedural problems.
                        If mbIsMetric Then
                            If dblDistance < 1 Then
                                msg = "The continuous defect " & aStartDefect.ConditionCode & " [" & aStartDefect.ContinuousCode & "] must extend at least 1 meter (3.3 feet).  Current distance: " _
                                    & Format(dblDistance, "0.0") & " m."
                                LogDataProblem(mCurrentInspectionNameProc, msg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                            End If
                        Else
                            ' In feet, anything under 3.3 is reported, but only a run under 3.0
                            ' counts as procedural. For example, 10.0 to 13.1 ft gives 3.1 and is
                            ' logged as unclear, while 10.0 to 12.5 gives 2.5 and is procedural.
                            If dblDistance < 3.3F Then
                                msg = "The continuous defect " & aStartDefect.ConditionCode & " [" & aStartDefect.ContinuousCode & "] must extend at least 3.3 feet (1 meter).  Current distance: " _
                                    & Format(dblDistance, "0.0") & " ft."
                                If dblDistance >= 3 Then
                                    LogDataProblem(mCurrentInspectionNameProc, msg, DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                Else
                                    LogDataProblem(mCurrentInspectionNameProc, msg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If
                        End If

                        ' The length check and the consistency check are independent, so a short
                        ' run still has its attributes compared.
                        DefectWandersValidate(StartEntry.Value, dicAllCodes(keyTxt), InspectionID)
                    End If
                    ' Removing the partner here is what lets the leftovers in dicAllCodes be
                    ' treated as unpaired.
                    dicAllCodes.Remove(keyTxt)
                End If
            Next

            'add all remaining entries into the
            'dicOrphans object
            For Each remCodes As KeyValuePair(Of String, DefectCode) In dicAllCodes
                ' A key collision throws from Add; the Catch drops that entry and carries on with
                ' the rest.
                Try
                    dicOrphans.Add(remCodes.Key, remCodes.Value)
                Catch ex As Exception
                End Try
            Next

            If dicOrphans.Count > 0 Then
                ' Any orphan raises the shared non-compliance warning, even when its problem type
                ' yields no message.
                mbNonComplianceWarning = True
                keyTxt = "we have orphans"

                'we'll keep our message in here for a little bit at least
                For Each Orphan As KeyValuePair(Of String, DefectCode) In dicOrphans
                    With Orphan.Value
                        InspectionID = .InspectionID
                        ContinuousCode = .ContinuousCode
                        ConditionCode = .ConditionCode
                        ' Each orphan produces at most one message, chosen by the problem type set
                        ' in the first pass; a matched code never reaches this point.
                        Select Case .ProblemID
                            Case ProblemTypes.ptFinishWithoutStart
                                '3.4 consistency a start code must exist
                                msg = "The continuous defect " & ConditionCode & " [" & ContinuousCode & "] does not have a corresponding Start code."
                            Case ProblemTypes.ptStartWithoutFinish
                                '3.4 consistency
                                msg = "The continuous defect " & ConditionCode & " [" & ContinuousCode & "] does not have a corresponding Finish code."
                            Case ProblemTypes.ptBadName
                                '3.4 'S' or 'F' plus 2digit number
                                msg = "The continuous defect " & ConditionCode & " [" & ContinuousCode & "] is invalid; the value must be 'S' or 'F' followed by a 2-digit number."
                            Case ProblemTypes.ptDuplicate
                                '3.4 continous defect identifiers must be unique.
                                msg = "The continuous defect number [" & ContinuousCode & "] for code [" & ConditionCode & "] is ambiguous.  Continuous defect identifiers must be unique."
                            Case Else
                                msg = ""
                        End Select
                        ' An unknown problem type leaves msg empty, so nothing is logged for it.
                        If msg.Length > 0 Then
                            LogDataProblem(mCurrentInspectionNameProc, msg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                        End If
                    End With
                Next
            End If

        Catch ex As Exception
            ' The recordset is closed here only when an error left it open; the normal path has
            ' already closed it.
            If recSource IsNot Nothing AndAlso recSource.State = ADODB.ObjectStateEnum.adStateOpen Then recSource.Close()
        End Try

    End Sub

    Private Sub UnitChanges(ByVal fieldName As String, ByVal inspType As InspectionTypes)


        Dim recProb As ADOR.Recordset
        Dim strSQL As String

        ' Single quotes in fieldName are doubled so the name stays inside the SQL string literal.
        strSQL = "SELECT * FROM LinearMeasurements WHERE FieldName = '" & Replace(fieldName, "'", "''") & "' AND InspectionType = " & inspType

        recProb = New ADOR.Recordset
        ' This query runs against mconLogic, not against the inspection's source connection.
        recProb.Open(strSQL, mconLogic, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        Dim isMetric As Boolean = True
        Dim AveMethod As String = ""

        While recProb.EOF = False

            recProb.MoveNext()
        End While
        If recProb.State = ADODB.ObjectStateEnum.adStateOpen Then recProb.Close()


        strSQL = "SELECT * FROM LinearMeasurements"
        strSQL = "SELECT DISTINCT [ImperialUnits], [MetricUnits] FROM LinearMeasurements WHERE  "


    End Sub

    ''' <summary>
    ''' Validates that the start and finish entries of a continuous defect are logged consistently.
    ''' </summary>
    Private Sub DefectWandersValidate(ByVal StartDefect As DefectCode, _
                                      ByVal FinishDefect As DefectCode, ByVal InspectionID As Long)

        Dim MatchTest As Boolean
        Dim msg As String
        Dim problemLevel As DataProblem
        Dim wanderProblemWarning As String = ""
        Dim ST1 As String
        Dim FN1 As String
        Dim strNonMatch As String

        Dim FN As Integer
        Dim ST As Integer

        Dim FN2 As Integer
        Dim ST2 As Integer

        Dim Mismatch As Boolean

        Try

            ' Both distances are shown with one decimal and a unit mark; for example, 12.34 feet
            ' becomes "12.3′".
            If mbIsMetric Then
                ST1 = Format(StartDefect.Distance, "0.0") & "m"
                FN1 = Format(FinishDefect.Distance, "0.0") & "m"
            Else
                ST1 = Format(StartDefect.Distance, "0.0") & "′"
                FN1 = Format(FinishDefect.Distance, "0.0") & "′"
            End If

            ' Before version 6, start and finish must carry identical values. The attributes are
            ' tested in a fixed order (code, clock at, clock to, value 1, value 2, percentage),
            ' and only the first difference is logged before the method returns.
            If msngValidationMajorVersion < 6 Then 'PACP Foolery (IS ME)
                problemLevel = DataProblem.dpProceduralFoolish
                strNonMatch = "The continuous defect [" & StartDefect.ConditionCode & "] starting at " & ST1 & " and ending at " & FN1
                strNonMatch &= " must be logged with the same "

                ' A comment on either end mentioning "defect wanders" adds a caution to the
                ' message; the manual reference is appended in every case.
                If StartDefect.Comment.ToLower.Contains("defect wanders") _
                    Or FinishDefect.Comment.ToLower.Contains("defect wanders") Then
                    wanderProblemWarning = "  This directive may result in inaccurate finish details, as is the case when the defect wanders."
                End If
                wanderProblemWarning &= "  See PACP Reference Manual page 4-1."

                ' With MatchTest True, each test below simply reads as "the two values differ".
                MatchTest = True


                'Code
                If MatchTest = (StartDefect.ConditionCode <> FinishDefect.ConditionCode) Then
                    Mismatch = True
                    strNonMatch &= "defect code.  Start Code: " & StartDefect.ConditionCode & ". Finish Code: " & FinishDefect.ConditionCode & _
                        "." & wanderProblemWarning
                    msg = strNonMatch

                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                    Exit Sub
                End If

                'clock from
                If MatchTest = (StartDefect.ClockAt <> FinishDefect.ClockAt) Then
                    Mismatch = True
                    strNonMatch &= "[clock at\from] position.  Start Clock At Position: " & StartDefect.ClockAt & _
                        ". Finish Clock At Position: " & FinishDefect.ClockAt & "." & wanderProblemWarning
                    msg = strNonMatch
                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                    Exit Sub
                End If

                'clock to
                If MatchTest = (StartDefect.ClockTo <> FinishDefect.ClockTo) Then
                    Mismatch = True
                    strNonMatch &= "[clock to] position.  Start Clock To Position: " & StartDefect.ClockTo & _
                        ". Finish Clock To Position: " & FinishDefect.ClockTo & "." & wanderProblemWarning
                    msg = strNonMatch
                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                    Exit Sub
                End If

                'dim1
                If MatchTest = (StartDefect.Dimension1 <> FinishDefect.Dimension1) Then
                    strNonMatch &= "value 1 dimension.  Start Value 1 Dimension: " & StartDefect.Dimension1 & _
                        ". Finish Value 1 Dimension: " & FinishDefect.Dimension1 & "." & wanderProblemWarning
                    msg = strNonMatch
                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                    Mismatch = True
                    Exit Sub
                End If

                'dim2
                If MatchTest = (StartDefect.Dimension2 <> FinishDefect.Dimension2) Then
                    Mismatch = True
                    strNonMatch &= "value 2 dimension.  Start Value 2 Dimension: " & StartDefect.Dimension2 & _
                        ". Finish Value 2 Dimension: " & FinishDefect.Dimension2 & "." & wanderProblemWarning
                    msg = strNonMatch
                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                    Exit Sub
                End If

                'percentage
                If MatchTest = (StartDefect.Percentage <> FinishDefect.Percentage) Then
                    Mismatch = True
                    strNonMatch &= "percentage values.  Start Percentage: " & StartDefect.Percentage & _
                        ". Finish Percentage: " & FinishDefect.Percentage & "." & wanderProblemWarning
                    msg = strNonMatch
                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                    Exit Sub
                End If
            Else
                ' From version 6 on, findings are logged as unclear, and one pair can produce two
                ' messages: one for percentage and one for clocks.
                problemLevel = DataProblem.dpUnclear

                '3.4 TakeOff points must be within 15
                FN2 = Math.Abs((StartDefect.Percentage - FinishDefect.Percentage))
                ' FN2 briefly holds the percentage difference; for example, 20% at the start and
                ' 40% at the finish gives 20, which is over the limit. FN2 is reused below for the
                ' finish end clock.
                If FN2 > 15 Then
                    msg = "The continuous defect [" & StartDefect.ConditionCode & "] starting at " & ST1 & " and ending at " & FN1
                    msg = msg & " cannot vary more than 15%.  The range from " & StartDefect.Percentage & "% to " & FinishDefect.Percentage & _
                        "% exceeds this limitation."

                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                End If
                'end percentage

                If StartDefect.ClockAt = 0 And StartDefect.ClockTo = 0 Then
                    ' ST counts the clock positions the start covers: 0 with no clock, 1 with only
                    ' one position set, and 12 when both are equal (the full circle). When To is
                    ' later it is To − At + 1, so 3 to 5 gives 3; across 12 it is 13 − At + To, so
                    ' 11 to 2 gives 4 (11, 12, 1, 2).
                    ST = 0
                ElseIf StartDefect.ClockAt > 0 And StartDefect.ClockTo = 0 Then
                    ST = 1
                ElseIf StartDefect.ClockTo > 0 And StartDefect.ClockAt = 0 Then
                    ST = 1
                ElseIf StartDefect.ClockAt = StartDefect.ClockTo Then
                    ST = 12
                ElseIf StartDefect.ClockTo > StartDefect.ClockAt Then
                    ST = (StartDefect.ClockTo - StartDefect.ClockAt + 1)
                ElseIf StartDefect.ClockAt > StartDefect.ClockTo Then
                    ST = ((13 - StartDefect.ClockAt) + StartDefect.ClockTo)
                End If
                ' The finish span FN follows the same rules as ST.
                If FinishDefect.ClockAt = 0 And FinishDefect.ClockTo = 0 Then
                    FN = 0
                ElseIf FinishDefect.ClockAt > 0 And FinishDefect.ClockTo = 0 Then
                    FN = 1
                ElseIf FinishDefect.ClockTo > 0 And FinishDefect.ClockAt = 0 Then
                    FN = 1
                ElseIf FinishDefect.ClockAt = FinishDefect.ClockTo Then
                    FN = 12
                ElseIf FinishDefect.ClockTo > FinishDefect.ClockAt Then
                    FN = (FinishDefect.ClockTo - FinishDefect.ClockAt + 1)
                ElseIf FinishDefect.ClockAt > FinishDefect.ClockTo Then
                    FN = ((13 - FinishDefect.ClockAt) + FinishDefect.ClockTo)
                End If

                Mismatch = False
                ' The pair is flagged when the start positions are more than two hours apart, when
                ' the end positions are, or when the spans differ by more than two.
                If Not Within2Clocks(StartDefect.ClockAt, FinishDefect.ClockAt) Then
                    Mismatch = True
                End If
                ' With no clock-to value, clock-at serves as the end, so a single-position defect
                ' compares its only position twice.
                If StartDefect.ClockTo = 0 Then
                    ST2 = StartDefect.ClockAt
                Else
                    ST2 = StartDefect.ClockTo
                End If
                If FinishDefect.ClockTo = 0 Then
                    FN2 = FinishDefect.ClockAt
                Else
                    FN2 = FinishDefect.ClockTo
                End If
                If Not Within2Clocks(ST2, FN2) Then
                    Mismatch = True
                End If
                ' Example: start 3 to 5 (span 3) and finish 4 to 9 (span 6) pass the first test
                ' but fail on ends 5 and 9 and on spans 3 and 6. Only one message is logged
                ' however many tests fail.
                If Math.Abs((FN - ST)) > 2 Then
                    Mismatch = True
                End If
                If Mismatch Then
                    msg = "The continuous defect [" & StartDefect.ConditionCode & "] starting at " & ST1 & " and ending at " & FN1
                    msg = msg & " must start and finish within two clock positions."
                    LogDataProblem(mCurrentInspectionNameProc, msg, problemLevel, False, mCurrentInspectionTypeProc, InspectionID)
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns whether two clock positions lie within two hours of each other on a 12-hour dial.
    ''' Positions 1, 2, 11 and 12 use explicit lists so the comparison wraps across 12; for example,
    ''' 11 and 1 are two apart. Other values use the plain difference, and 0 (no position) matches
    ''' only another 0.
    ''' </summary>
    Private Function Within2Clocks(ByVal Clock1 As Integer, ByVal Clock2 As Integer) As Boolean

        Within2Clocks = True
        Select Case Clock1
            Case 1
                Select Case Clock2
                    Case 1, 2, 3, 11, 12
                    Case Else
                        Within2Clocks = False
                End Select
            Case 2
                Select Case Clock2
                    Case 1, 2, 3, 4, 12
                    Case Else
                        Within2Clocks = False
                End Select
            Case 11
                Select Case Clock2
                    Case 1, 9, 10, 11, 12
                    Case Else
                        Within2Clocks = False
                End Select
            Case 12
                Select Case Clock2
                    Case 1, 2, 10, 11, 12
                    Case Else
                        Within2Clocks = False
                End Select
            Case Else
                ' Zero against a non-zero position is never within range, even though 0 and 1
                ' differ by only one.
                If (Clock1 = 0 And Clock2 <> 0) Or (Clock1 <> 0 And Clock2 = 0) Then
                    Within2Clocks = False
                Else
                    Within2Clocks = (Math.Abs((Clock2 - Clock1)) <= 2)
                End If
        End Select

    End Function

#Region "Nonsorted Private Calls"

    ''' <summary>
    ''' Builds the title, section and body fonts in the preferred family. When a family is not
    ''' installed, the Font constructor substitutes another, so comparing FontFamily.Name shows
    ''' whether the preferred one was found. The body then falls back to Arial and the title and
    ''' section to the backup family, with no second check.
    ''' </summary>
    Private Sub ComplianceFontsSet()
        Dim PrefFontFamily As String = "Calibri"
        Dim BackupFontFamily As String = "Franklin Gothic"

        mfntTitle = New Font(PrefFontFamily, 18, FontStyle.Bold)
        mfntSection = New Font(PrefFontFamily, 12, FontStyle.Bold)
        mfntBody = New Font(PrefFontFamily, 9, FontStyle.Regular)

        If mfntBody.FontFamily.Name <> PrefFontFamily Then
            ' The Arial fallback keeps the 9-point size with the default regular style.
            mfntBody = New Font("Arial", 9)
        End If
        If mfntTitle.FontFamily.Name <> PrefFontFamily Then
            mfntTitle = New Font(BackupFontFamily, 18, FontStyle.Bold)
        End If
        If mfntSection.FontFamily.Name <> PrefFontFamily Then
            mfntSection = New Font(BackupFontFamily, 12, FontStyle.Bold)
        End If

    End Sub

#End Region

End Class
End Namespace
