Imports System
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.ComponentModel
Imports ADOR

Imports C1.Win.C1Command
Imports C1.C1Pdf

Imports VB = Microsoft.VisualBasic

Namespace PT.NASSCO
Partial Public Class NASSCOExchange

#Region " Variables "

    'Path variables

    'Recordsets for our two databases

    'Key Variables

    'Warning flags

    'String used to store comments for a custom PLACP inspection

    'String used to store the name of a segment.
    'IE: [US_MH]-[DS_MH] [Inspection Purpose]

    'String used to decide if only inspections contained in the
    'List will be exported.
    'Format: "|34|35|37|49|68|134|"


    'The frame rate used to convert between VCR Time and Counter for PACP exports from PT collections

    'Object to hold the connection to the NASSCO Exchange Database

    ''' <summary>
    ''' Event raised after each PACP Inspection has successfully been exported to a NASSCO Destination
    ''' </summary>
    ''' <remarks></remarks>

#End Region

#Region " Private Sub ExportMainlineSegments "

    ''' <summary>
    ''' Loops through the PT runs and exports each mainline inspection with its details and media
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExportMainlineSegments()

        ' Most handled errors resume at the next statement, so a failed assignment is skipped and
        ' that field keeps its prior or default value while the run carries on.
        On Error GoTo ErrorHandler

        Dim lngCurrentID As Long
        Dim lngConditionID As Long
        Dim intRunID As Integer
        Dim lngFindID As Long
        Dim bolInspectionError As Boolean
        Dim bolExportingDetails As Boolean

        'Variables for a single inspection export
        Dim strFieldName As String
        Dim strPACPField As String
        Dim lngMaxLength As Long
        Dim strErrMsg As String
        Dim strLogEntry As String
        Dim s As String
        Dim sngVCRTime As Single
        Dim strUpstream As String
        Dim strDownstream As String
        Dim strPipeSegmentRef As String
        Dim strBasePath As String
        Dim strMPEG As String
        Dim strVideoLocation As String
        Dim rsInspection As Recordset
        Dim rsTempDetails As Recordset
        Dim rsMedia As Recordset

        'Get the structure versions of both databases
        msngPTStructureVersion = GetExchangeVersion(True, False)
        ' Both versions are read once per export: the PT version decides whether ConditionID is
        ' read, and the NASSCO version picks code downgrading and how pictures are stored.
        msngNASSCOFileVersion = GetExchangeVersion(False, False)

        Dim pair As KeyValuePair(Of String, Long)

        ' Starts as the inclusion test, then is reused to hold the result of the duplicate lookup.
        Dim skipCompressedMain As Boolean

        'Determine if the file passed in (mstrPTFilePath) uses metric values
        mbIsMetric = IsMetric(mstrPTFilePath)

        'Loop through until there are no more inspection records
100:    Do Until mrsPTRuns.EOF

102:        Application.DoEvents()
104:        If mbolAbort = True Then Exit Do

            ' Checked once per run, so a run that has started always finishes before the export
            ' stops; mbolAbort is set too so the caller sees the cancel.
            If mBGWExport.CancellationPending Then
                mbolAbort = True
                Exit Do
            End If

            ' RunID is converted once and used for the list test, the skip list and the Reverse
            ' Setup links.
            intRunID = CInt(mrsPTRuns.Fields("RunID").Value)

            'Check whether this record is included in the inspection list
            skipCompressedMain = False

            ' An empty list means every run is a candidate.
            If mstrInspectionList <> "" Then
                ' The ID is wrapped in pipes so one ID cannot match inside another: with
                ' "|34|35|", RunID 3 searches "|3|", finds nothing and is skipped.
                If InStr(mstrInspectionList, "|" & CStr(intRunID) & "|") = 0 Then
                    skipCompressedMain = True
                Else
                    skipCompressedMain = False
                End If
            End If

            'check if this record is included in the skip list
            skipCompressedMain = skipCompressedMain Or mlstInspectionSkipMain.Contains(intRunID)

            'Increment the inspection counter
116:        lngCurrentID = lngCurrentID + 1

            'Retrieve Values for the current inspection
124:        strUpstream = mrsPTRuns.Fields("Upstream_MH").Value.ToString
            strDownstream = mrsPTRuns.Fields("Downstream_MH").Value.ToString
            strPipeSegmentRef = mrsPTRuns.Fields("Pipe_Segment_Reference").Value.ToString
126:        mstrSegmentName = strUpstream & "-" & mrsPTRuns.Fields("Downstream_MH").Value.ToString


            ' A non-empty Purpose is appended, so the segment name reads "US-DS Purpose" in the
            ' log.
            Dim strPurpose As String = ""
            strPurpose = mrsPTRuns.Fields("Purpose").Value.ToString


128:        If strPurpose <> "" Then
                'Add the Purpose if it is a service line
130:            mstrSegmentName = mstrSegmentName & " " & strPurpose
            End If

120:        If Not skipCompressedMain Then
122:            bolInspectionError = False
                Dim strTime As String

                ' A Null time is passed as an empty string, so the lookup matches on manholes and
                ' date alone.
                If Not IsDBNull(mrsPTRuns.Fields("Time").Value) Then
                    ' Only the time of day is kept, e.g. "14:05:00", because the date is passed
                    ' separately.
                    strTime = CDate(mrsPTRuns.Fields("Time").Value).TimeOfDay.ToString()
                Else
                    strTime = ""
                End If


                'Return the InspectionID of the inspection in the exchange database matching this run
132:            lngFindID = NASSCODuplicatePipeInspectionFind(strUpstream, _
                                                              strDownstream, _
                                                              mrsPTRuns.Fields("Date").Value.ToString, _
                                                              strTime)

134:            Select Case lngFindID
                    ' -1 means no match and a new row is added; 0 means a match that is left
                    ' alone; any other value is the InspectionID of the match to overwrite.
                    Case -1
136:                    strLogEntry = "┌New Inspection:  Segment " & mstrSegmentName

                        'Add the Inspection name to the Log
138:                    mExportLog.WriteLine(strLogEntry)
                        ' The new InspectionID is read right after AddNew, because the details,
                        ' media and lateral segments are all linked by it.
                        With mrsPACPInspections
                            'Create a new inspection
140:                        .AddNew()
                            'Get the newly assigned InspectionID
142:                        lngFindID = CInt(mrsPACPInspections.Fields("InspectionID").Value)
                        End With   'mrsPACPInspections
144:                    skipCompressedMain = False
146:                Case 0
148:                    strLogEntry = "┌Match Found:  An inspection " & mstrUniqueInspectionName & " already exists in the inspection collection; Segment skipped."
150:                    mExportLog.WriteLine(strLogEntry)
154:                    skipCompressedMain = True
156:                Case Else
158:                    strLogEntry = "┌Match Found:  An inspection " & mstrUniqueInspectionName & " already exists in the inspection collection; Exported inspection information will replace existing values."


160:                    mrsPACPInspections.MoveFirst()
162:                    mrsPACPInspections.Find("InspectionID = " & lngFindID)

                        'Log the Inspection name To the Log
164:                    mExportLog.WriteLine(strLogEntry)

                        'Clear all but the current inspection info
                        PLACPInspectionClear(lngFindID, False)
166:                    skipCompressedMain = False
                End Select

                'Loop through the PACP Fields filling in information
168:            If Not skipCompressedMain Then

                    'Add the MEPG File
170:                strBasePath = Path.GetDirectoryName(mstrPLACPFilePath)
172:                strMPEG = ""

174:                strMPEG = mrsPTRuns.Fields("MPEGPath").Value.ToString

176:                If File.Exists(strMPEG) Then
                        ' The video is first tried as stored; if that file is missing it is tried
                        ' relative to the PT file's folder; if neither exists only the bare file
                        ' name is exported.
                        strMPEG = Path.GetFullPath(strMPEG)
178:                    strVideoLocation = PathRelative(strBasePath, strMPEG)
                    Else
                        strMPEG = ""
180:                    strMPEG = Path.Combine(Path.GetDirectoryName(mstrPTFilePath), mrsPTRuns.Fields("MPEGPath").Value.ToString)
182:                    strMPEG = Path.GetFullPath(strMPEG)
184:                    If File.Exists(strMPEG) Then
186:                        strVideoLocation = PathRelative(strBasePath, strMPEG)
                        Else
188:                        strVideoLocation = Path.GetFileName(mrsPTRuns.Fields("MPEGPath").Value.ToString)
                        End If
                    End If

190:                For Each rsField As Field In mrsPACPInspections.Fields
                        If bolInspectionError Then Exit For
                        'Store the name of the field for easier access
192:                    strFieldName = PTFieldNormalize(rsField.Name, ExportVersionTarget)
                        'Select case is used when a value cannot
                        'be directly taken from the LorriLia Database
194:                    Select Case rsField.Name
                            ' The grade, rating, quick and index cases below are empty so those
                            ' fields are never filled from PT values.
                            Case "Video Location"
196:                            rsField.Value = strVideoLocation
198:                        Case "InspectionID"
                                'InspectionID has been filled in in a previous step
200:                        Case "Structural Grade 1", "Structural Grade 2", "Structural Grade 3", "Structural Grade 4", "Structural Grade 5"
202:                        Case "Structural Rating", "Structural Quick", "Structural Index"
204:                        Case "O&M Grade 1", "O&M Grade 2", "O&M Grade 3", "O&M Grade 4", "O&M Grade 5"
206:                        Case "O&M Rating", "O&M Quick", "O&M Index"
208:                        Case "Overall Grade 1", "Overall Grade 2", "Overall Grade 3", "Overall Grade 4", "Overall Grade 5"
210:                        Case "Overall Rating", "Overall Quick", "Overall Index"
212:                        Case "Reverse_Setup"
214:                            If FieldExists(mrsPTRuns, "Reverse_Setup_ID") Then
216:                                If Not IsDBNull(mrsPTRuns.Fields("Reverse_Setup_ID").Value) Then
218:                                    rsField.Value = mrsPTRuns.Fields("Reverse_Setup_ID")
220:                                    mcolIDLink.Add("PTID" & CStr(intRunID), lngFindID)
                                    End If
                                End If
222:                        Case "Sheet_Number"
224:                            rsField.Value = mrsPTRuns.Fields(strFieldName)
226:                        Case "IsImperial"

                                ' Without an IsImperial column the unit is inferred from the
                                ' metric test of the PT file.
                                If FieldExists(mrsPTRuns, strFieldName) Then
                                    rsField.Value = mrsPTRuns.Fields(strFieldName)
                                Else
                                    rsField.Value = Not mbIsMetric
                                End If

                            Case "Date"
                                ' A date-typed source is copied as is and a Null leaves the field
                                ' unchanged; a text source is unformatted and converted, and an
                                ' empty or invalid string raises a type mismatch that the handler
                                ' skips.
                                If mrsPTRuns.Fields("Date").Type = DataTypeEnum.adDate Or mrsPTRuns.Fields("Date").Type = DataTypeEnum.adDBDate Then
                                    'If the source where this value is being pulled from is formatted correctly then
                                    'there is no reason to unformat the value.
                                    If Not IsDBNull(mrsPTRuns.Fields(strFieldName).Value) Then
                                        rsField.Value = mrsPTRuns.Fields(strFieldName).Value
                                    End If
                                Else
                                    rsField.Value = CDate(NASSCODateUnformat(mrsPTRuns.Fields(strFieldName).Value.ToString))
                                End If

                            Case "Material"
                                ' Material is always passed through DowngradeValuev44, whatever
                                ' the target version.
                                rsField.Value = DowngradeValuev44("Material", mrsPTRuns.Fields("Material").Value.ToString, ExportVersionTarget)
258:                        Case Else
260:                            lngMaxLength = 0

                                'Get the length of the PT Field
262:                            lngMaxLength = mrsPTRuns.Fields(strFieldName).Value.ToString.Length

                                'If the length of the field is 0 then there is no need to set it in the database
264:                            If lngMaxLength > 0 Then

                                    'If the PACP Field is a text value then try to fit it into the PLACP Field
                                    If rsField.Type = DataTypeEnum.adChar Or _
                                       rsField.Type = DataTypeEnum.adVarChar Or _
                                       rsField.Type = DataTypeEnum.adVarWChar Or _
                                       rsField.Type = DataTypeEnum.adWChar Then
                                        'If the PT value is longer than the PACP field then Truncate the value
                                        'and notify the user through the error log
                                        If lngMaxLength > rsField.DefinedSize Then
                                            ' Example: a 60-character value in a 50-character
                                            ' field keeps its first 50 characters, and the full
                                            ' value is logged so nothing is lost without notice.
                                            strErrMsg = "LorriLia RunID = " & mrsPTRuns.Fields("RunID").Value.ToString & "[" & mstrSegmentName & "]" & vbNewLine
                                            strErrMsg = strErrMsg & vbTab & "Field: " & Replace(strFieldName, "_", " ") & vbNewLine
                                            strErrMsg = strErrMsg & vbTab & "Value: " & mrsPTRuns.Fields(strFieldName).Value.ToString & vbNewLine
                                            strErrMsg = strErrMsg & vbTab & "Warning: This value exceeds the maximum length allowed by the Exchange Database ("
                                            strErrMsg = strErrMsg & CStr(rsField.DefinedSize) & " characters).  The exported data will be truncated." & vbNewLine
                                            mExportLog.WriteLine(strErrMsg)
                                            mbolRaiseWarning = True

                                            rsField.Value = mrsPTRuns.Fields(strFieldName).Value.ToString.Substring(0, rsField.DefinedSize)
                                        Else
                                            ' Targets of 6.0 and later take the value unchanged;
                                            ' older targets get codes mapped down by
                                            ' DowngradeValuev44.
                                            If ExportVersionTarget >= 6.0 Then
                                                rsField.Value = mrsPTRuns.Fields(strFieldName).Value
                                            Else
                                                rsField.Value = DowngradeValuev44(strFieldName, mrsPTRuns.Fields(strFieldName).Value.ToString, ExportVersionTarget)
286:                                        End If
288:                                    End If
                                    ElseIf rsField.Type = DataTypeEnum.adDate Or rsField.Type = DataTypeEnum.adDBDate Then
                                        'DBNull.value = cannot convert System.DBNull to type Date
                                        'If the source where this value is being pulled from is formatted correctly then
                                        'there is no reason to unformat the value.
290:                                    If Not IsDBNull(mrsPTRuns.Fields(strFieldName).Value) Then
292:                                        rsField.Value = mrsPTRuns.Fields(strFieldName).Value
                                        End If
                                    Else
                                        ' Other types are copied unconverted; a value the field
                                        ' rejects raises an error that the handler deals with.
                                        rsField.Value = mrsPTRuns.Fields(strFieldName).Value
                                    End If
                                End If
                        End Select
298:                Next   ' mrsPACPInspections Record

                    'Permanently commit the change
300:                If Not bolInspectionError Then mrsPACPInspections.Update()

302:                rsInspection = New Recordset
304:                rsTempDetails = New Recordset

                    'Build the recordset for the PLACP Details
306:                If Not bolInspectionError Then
308:                    If mrsPACPInspections.RecordCount > 0 Then
                            ' Custom information and media records exist only for targets above
                            ' 2.2.
                            If ExportVersionTarget > 2.2F Then
                                'Export the Custom PLACP information
310:                            PLACPv4CustomExport(False)
                                'Export the VideoLocation
312:                            PLACPv4MediaExport(strVideoLocation, True, False, CInt(mrsPACPInspections.Fields("InspectionID").Value), False)
                            End If
                        End If

                        'Add the Inspection name to the Log
314:                    mExportLog.WriteLine("└Exported Mainline Inspection: " & mstrSegmentName & vbNewLine)


                        'Build an SQL statement that will pull the Details for the current inspection
316:                    strErrMsg = "SELECT Details.*, ConditionCodes.*"
318:                    strErrMsg = strErrMsg & "FROM (ConditionCodes INNER JOIN Details ON ConditionCodes.ConditionCode = Details.ConditionCode) "
320:                    strErrMsg = strErrMsg & "WHERE Details.RunID=" & mrsPTRuns.Fields("RunID").Value.ToString & " ORDER BY DetailID;"

                        'Retrieve the values from the LorriLia Database
322:                    rsInspection.Open(strErrMsg, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

                        'Retrieve the values from the exchange database
324:                    strErrMsg = "SELECT * FROM Conditions"
326:                    rsTempDetails.Open(strErrMsg, mconPLACP, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

                        'Declare other variables
                        Dim strCode As String
328:                    bolExportingDetails = True
                        ' Cleared only when an MWL or MWLS is met, so the shift looks at the first
                        ' such code, not the first detail.
                        Dim mbFirstRecord As Boolean = True

                        'Loop until there are no more details
330:                    Do Until rsInspection.EOF

332:                        rsTempDetails.AddNew()

                            'Link all details to the inspection
334:                        rsTempDetails.Fields("InspectionID").Value = lngFindID
336:                        If msngPTStructureVersion >= 4 Then
338:                            lngConditionID = CInt(rsTempDetails.Fields("ConditionID").Value)
                            End If

340:                        strFieldName = "Footage"

                            'Export the Distance
342:                        rsTempDetails.Fields("Distance").Value = rsInspection.Fields("Footage").Value

                            'Export the Time in the Correct Format
346:                        If mbExportTimeCode = True Then
348:                            strFieldName = "VideoFrameNumber"
350:                            'If the frame rate is 0... Stop divide by zero error
352:                            If msngFrameRate = 0 Then
354:                                msngFrameRate = 29.97F
                                End If

                                If rsInspection.Fields("VideoFrameNumber").Value.ToString <> "" Then
                                'Round the value to the nearest tenth of a second
                                sngVCRTime = Math.Round(CLng(rsInspection.Fields("VideoFrameNumber").Value) / msngFrameRate, 1)

                                ' A frame rate of 1 means the frame number is already in seconds,
                                ' so Counter gets a whole number. Otherwise, e.g., frame 900 at
                                ' 29.97 gives 30.03 s, stored as 30.0.
                                If msngFrameRate = 1 Then   'there is no framerate therefore vcr=counter
                                    rsTempDetails.Fields("Counter").Value = CInt(sngVCRTime)
                                Else
                                    rsTempDetails.Fields("Counter").Value = sngVCRTime
358:                            End If   'If msngFrameRate = 1

360:                            rsTempDetails.Fields("VCR_Time").Value = VCRTimeFormat(sngVCRTime)
                                End If
                            End If

362:                        strFieldName = "Details.ConditionCode"

                            'Export the Defect Code, convert to PLACP code first
364:                        strCode = CStr(DowngradeValuev44("PACP_Code", rsInspection.Fields("Details.ConditionCode").Value.ToString, msngNASSCOFileVersion))
366:                        strPACPField = PACPFieldNormalize("PACP Code")
368:                        rsTempDetails.Fields(strPACPField).Value = strCode

                            'A first MWL or MWLS under 10 ft is moved to the start of the segment
                            MWLShift = True
                            ' Example: a first MWL at 7.5 ft is exported at 0; a first MWL at 12
                            ' ft stays at 12, and no later MWL is moved.
                            If (strCode = "MWL" Or strCode = "MWLS") And mbFirstRecord = True Then
                                If CSng(rsInspection.Fields("Footage").Value) < 10 Then
                                    If MWLShift = True Then
                                        rsTempDetails.Fields("Distance").Value = 0
                                    End If
                                End If
                                mbFirstRecord = False
                            End If

                            '1.  Export Continuous
370:                        strFieldName = "Continuous"
372:                        rsTempDetails.Fields(strFieldName).Value = rsInspection.Fields(strFieldName).Value

                            '2.  Export 1st Dimension
374:                        strFieldName = "Dimension1"
376:                        rsTempDetails.Fields(PACPFieldNormalize("Value 1st Dimension")).Value = rsInspection.Fields(strFieldName).Value

                            '3.  Export 2nd Dimension
378:                        strFieldName = "Dimension2"
380:                        rsTempDetails.Fields(PACPFieldNormalize("Value 2nd Dimension")).Value = rsInspection.Fields(strFieldName).Value


                            '4.  Export Percentage
382:                        strFieldName = "Percentage"
384:                        rsTempDetails.Fields(PACPFieldNormalize("Value Percent")).Value = rsInspection.Fields(strFieldName).Value

                            'Export the Joint information
386:                        strFieldName = "Joint_Number"
                            ' Joint is set when the code needs it or PT has a joint number, and is
                            ' never set to False here.
                            If JointRequired(strCode) OrElse rsInspection.Fields("Joint_Number").Value.ToString.Length > 0 Then
                                rsTempDetails.Fields("Joint").Value = True
                            End If

                            '5.  Export Location
                            strFieldName = "Position_From"
                            rsTempDetails.Fields(PACPFieldNormalize("Clock At/From")).Value = rsInspection.Fields(strFieldName).Value

                            '6.  Export Position To
                            strFieldName = "Position_To"
                            rsTempDetails.Fields(PACPFieldNormalize("Clock To")).Value = rsInspection.Fields(strFieldName).Value


                            '7.  Export Comments
                            strFieldName = "Comment"
                            ' The extra comment follows the PT comment after "; ", e.g. "Roots;
                            ' extra"; with no PT comment it stands alone.
                            If Len(mstrExtraComment) > 0 Then
                                If IsDBNull(rsInspection.Fields("Comment").Value) Then
                                    rsTempDetails.Fields("Remarks").Value = mstrExtraComment
                                Else
                                    If rsInspection.Fields("Comment").Value.ToString.Length > 0 Then
                                        rsTempDetails.Fields("Remarks").Value = rsInspection.Fields("Comment").Value.ToString & "; " & mstrExtraComment
                                    Else
                                        rsTempDetails.Fields("Remarks").Value = mstrExtraComment
                                    End If
                                End If
                            Else  'No extra comment added
                                rsTempDetails.Fields("Remarks").Value = rsInspection.Fields("Comment").Value
                            End If
                            ' The detail row is committed before its pictures are handled, because
                            ' older targets write Image Reference to this same row and update it
                            ' again.
                            rsTempDetails.Update()

                            ' Cleared after the first detail written, so the extra comment appears
                            ' on one detail only.
                            mstrExtraComment = ""

                            'Export the Media
                            strErrMsg = "SELECT * FROM Attachments WHERE DetailID = " & rsInspection.Fields("DetailID").Value.ToString
                            rsMedia = New Recordset
                            rsMedia.Open(strErrMsg, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

                            'Loop through the pictures for each detail
                            Do Until rsMedia.EOF
                                strFieldName = "Filename"

                                ' Attachment rows with a Null file name are skipped.
                                If Not IsDBNull(rsMedia.Fields("Filename").Value) Then
                                    ' From version 4.0 each picture gets its own media record
                                    ' linked to the condition; before that it is written to Image
                                    ' Reference, so with several pictures only the last one stays.
                                    If msngNASSCOFileVersion >= 4.0 Then

                                        Dim picPath As String


                                        picPath = System.IO.Path.Combine(rsMedia.Fields("FileLocation").Value.ToString, rsMedia.Fields("FileName").Value.ToString)

                                        PLACPv4MediaExport(picPath, False, True, lngConditionID, False)
                                    Else
                                        rsTempDetails.Fields("Image Reference").Value = rsMedia.Fields("Filename").Value
                                        rsTempDetails.Update()
                                    End If
                                End If
                                rsMedia.MoveNext()
                            Loop
                            'Close the Recordset
440:                        rsMedia.Close()

442:                        If mbExportVideoToConditions Then
444:                            PLACPv4MediaExport(strVideoLocation, True, True, lngConditionID, False)
                            End If

                            'Get the next detail to be exported
446:                        rsInspection.MoveNext()

                        Loop

448:                    bolExportingDetails = False


                        'Because of recent changes the the temporary details table
                        'should only contain one inspections worth of data no matter
                        'what.  However, releasing the table was causing a Data access
                        'error after an overly large inspection list export.  It is assumed
                        'that this unexpected behaviour comes from the AddNew function
                        'and in particular is caused by a LOCK on this table.
                        'If the table is not removed from a LOCK state then it is going
                        'to return a warning that the current transaction could not be
                        'finished due to being locked. (Warning -2147352835)
450:                    rsInspection.Close()
452:                    rsTempDetails.Close()

                    End If  'not bolInspectionError
                End If  'not skipCompressedMain

454:            ExportLateralSegments(intRunID, lngFindID)

                ' Raised for every run that passed the inclusion tests, including a matched run
                ' that was skipped, which reaches ExportLateralSegments with an ID of 0.
                RaiseEvent InspectionExported(mstrUniqueInspectionName)

            Else
                ' Runs left out by the inspection list or the skip list are logged under this
                ' heading.
                mExportLog.WriteLine("Non-compliant Inspection Skipped: " & mstrSegmentName)
            End If  'not skipCompressedMain - inspectionlist = 0

            ' Progress advances once per run, whether it was exported or left out.
            IncrementProgress(False)

            'Move to the next run after the service connections are done
456:        mrsPTRuns.MoveNext()

        Loop
        'Clear the InspectionList
458:    mstrInspectionList = ""

460:    rsMedia = Nothing

        'Repair the Reverse Setup IDs
468:    For Each pair In mcolIDLink
            'Find the exported inspection
474:        mrsPACPInspections.MoveFirst()
476:        mrsPACPInspections.Find("InspectionID = " & pair.Value.ToString)
478:        If mrsPACPInspections.EOF = False Then
480:            If IsDBNull(mrsPACPInspections.Fields("Reverse_Setup").Value) = False AndAlso mcolIDLink.ContainsKey("PTID" & mrsPACPInspections.Fields("Reverse_Setup").Value.ToString) Then
482:                lngFindID = mcolIDLink("PTID" & mrsPACPInspections.Fields("Reverse_Setup").Value.ToString)
484:                mrsPACPInspections.Fields("Reverse_Setup").Value = lngFindID
486:                mrsPACPInspections.Update()
                Else
488:
                End If
            End If
490:    Next
492:    mcolIDLink = Nothing

        ' Keeps normal flow from falling into the handler.
        Exit Sub
ErrorHandler:
        Select Case Err.Number
            ' These four errors resume at the next statement, so one bad field or lookup leaves
            ' that value unset and the export goes on.
            Case 94    'Invalid use of Null
                Resume Next
            Case 5     'Invalid Procedure Call
                Resume Next
            Case 13    'Type Mismatch - In the event that the VideoFrameNumber is an empty string
                Resume Next
            Case 3265  'Item not found in this collection.
                Resume Next
            Case 35602
                Resume Next
            ' During detail export, the pending condition row is cancelled and logged, and the
            ' loop moves on, so one bad detail does not stop the inspection.
            Case -2147217887
                If bolExportingDetails Then

                    'When the invalid PACP data is caused by an improper Defect Code use the recordset
                    'to generate the string.
                    s = "The Segment [" & mstrSegmentName & "] contains an incident with invalid PACP data: "
                    ' For an invalid defect code, the code and its distance are added so the
                    ' detail can be found in the source.
                    If InStr(Err.Description, "Valid_Codes") > 0 Then
                        s = s & rsInspection.Fields("Details.ConditionCode").Value.ToString & " @ " & rsInspection.Fields("Footage").Value.ToString & "ft. "
                    End If
                    mExportLog.WriteLine(s & Err.Description)
                    rsTempDetails.CancelUpdate()
                    Resume Next
                End If
                ' Outside the details, the whole inspection fails: bolInspectionError stops its
                ' details from being exported, and the warning flags report it to the user.
                bolInspectionError = True
                mbInvalidPTData = True
                mbolRaiseWarning = True

                mrsPACPInspections.CancelUpdate()  'Shouldn't be necessary, but wont hurt
                s = Err.Description
                ' ErrorText may supply a fuller message; an empty result falls back to a generic
                ' failure line.
                strErrMsg = ErrorText(s, mstrSegmentName, mrsPTRuns, True)

                If strErrMsg = "" Then
                    strErrMsg = "Segment [" & mstrSegmentName & "] failed to export.  " & s
                    mExportLog.WriteLine(strErrMsg)
                Else
                    mExportLog.WriteLine(strErrMsg)
                End If

                Resume Next

            ' strFieldName is updated before each step so this message can name the source field
            ' that was being read and its value.
            Case -2147352571
                s = "The Segment [" & mstrSegmentName & "] contains an incident with invalid PACP data: "
                ' The field is read only once the details recordset is open, since the error can
                ' also occur before it is opened.
                If rsInspection IsNot Nothing AndAlso rsInspection.State = ADOR.ObjectStateEnum.adStateOpen Then
                    If IsDBNull(rsInspection.Fields(strFieldName).Value) Then
                        s = s & strFieldName & " is [Null]"
                    Else
                        s = s & strFieldName & " = " & rsInspection.Fields(strFieldName).Value.ToString
                    End If
                End If
                mbInvalidPTData = True
                mExportLog.WriteLine(s)
                Resume Next
                Resume Next

            Case Else
                ' Erl gives the nearest preceding numeric label, which is why the statements carry
                ' numbered labels.
                strErrMsg = "Error " & Err.Number & ": " & Err.Description & _
                    vbNewLine & "in ExportMainlineSegments." & _
                    vbNewLine & "The error occurred at line: " & Erl()

                ' Abort leaves the export; Retry runs the failing statement again; Ignore goes on
                ' with the next one.
                Select Case MessageBox.Show(strErrMsg, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case System.Windows.Forms.DialogResult.Abort
                        Exit Sub
                    Case System.Windows.Forms.DialogResult.Retry
                        Resume
                    Case System.Windows.Forms.DialogResult.Ignore
                        Resume Next
                End Select
        End Select
    End Sub

#End Region

End Class
End Namespace
