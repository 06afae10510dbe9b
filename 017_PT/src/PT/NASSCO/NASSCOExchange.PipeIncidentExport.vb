' Copies the observation rows of one sewer inspection from the PT database (mconPT) into the PACP
' or LACP conditions table of the exchange database (mconPLACP), and links photos and video to
' each new row. ExportPipeIncidents reads Details joined to ConditionCodes for one run or
' connection. It adds one condition row per detail, using JointRequired for the joint flag, and
' passes each attachment or video to PLACPv4MediaExport. Both connections must already be open.
' The routines share class state: mExportLog collects failures, mstrExtraComment is used up by the
' first saved row, and msngFrameRate is set to a default when it is zero. ValidationErrorTranslate
' turns database validation messages into lines in mstrLogSection and fallback field values.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports PT.APPLICATIONCONFIGURATIONLib
Imports PT.XMLFUNCTIONSLib
Imports PT.XMLSHAPELib
Imports System.Runtime.InteropServices

Namespace PT.NASSCO
Partial Public Class NASSCOExchange

    'Defaults

    'Database Connections


#Region "NASSCO PACP Functions"



    ''' <summary>
    ''' Returns True only for OBJ, RFJ, RBJ, RMJ and RTJ; every other code, including the listed
    ''' JO*, GT*J and MJL ones, returns False. For example, "JOM" gives False and "RBJ" gives True.
    ''' </summary>
    Private Function JointRequired(ByVal code As String) As Boolean
        Select Case code
            Case "JOM", "JOL", "JSM", "JSL", "JAM" : Return False
            Case "GTFJ", "GTPJ", "GTUJ" : Return False
            Case "MJL" : Return False
            Case "OBJ" : Return True
            Case "RFJ", "RBJ", "RMJ", "RTJ" : Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' isLateral chooses both the source filter column (RunID or ConnectionID) and the target table
    ''' (Conditions or LACP_Conditions). NASSCOInspectionID is written as the parent key of each new
    ''' row. When mbExportVideoToConditions is set, videoLocation is linked to every condition that
    ''' saves. If one row fails to save, the error is logged and the loop continues; any other
    ''' exception ends the loop for all remaining details.
    ''' </summary>
    Private Sub ExportPipeIncidents(ByVal isLateral As Boolean, ByVal NASSCOInspectionID As Integer, ByVal PTInspectionID As Integer, ByVal videoLocation As String)
        Dim lngConditionID As Integer
        Dim lngFrameNo As Long
        Dim sngVCRTime As Single
        Dim rsICONDITIONS As ADOR.Recordset

        Dim rsSDETAILS As ADOR.Recordset
        Dim rsSATTACH As ADOR.Recordset
        Dim lstrCondition As String
        Dim lstrReference As String
        Dim lstrValue As String

        rsSDETAILS = New ADOR.Recordset
        rsICONDITIONS = New ADOR.Recordset
        'Load the condition codes details

        Try
            ' Both joined tables are selected with *, so the shared ConditionCode column has to be
            ' read by its qualified name further down.
            lstrCondition = "SELECT Details.*, ConditionCodes.*"
            lstrCondition += " FROM (ConditionCodes INNER JOIN Details ON ConditionCodes.ConditionCode = Details.ConditionCode) "
            If Not isLateral Then
                ' ORDER BY DetailID makes the condition rows come out in the same order as the
                ' source details.
                lstrCondition += "WHERE Details.RunID=" & PTInspectionID & " ORDER BY DetailID;"
                ' The source is opened as a static, read-only snapshot, while the target below
                ' uses a keyset cursor with pessimistic locking so AddNew and Update can write to
                ' it.
                rsSDETAILS.Open(lstrCondition, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                lstrCondition = "SELECT * FROM Conditions"
                rsICONDITIONS.Open(lstrCondition, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            Else
                lstrCondition += "WHERE Details.ConnectionID=" & PTInspectionID & " ORDER BY DetailID;"
                rsSDETAILS.Open(lstrCondition, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                lstrCondition = "SELECT * FROM LACP_Conditions"
                rsICONDITIONS.Open(lstrCondition, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            End If

            Do While Not rsSDETAILS.EOF
                rsICONDITIONS.AddNew()
                rsICONDITIONS.Fields("InspectionID").Value = NASSCOInspectionID

                ' The ConditionID is read straight after AddNew and kept as the key for the media
                ' rows this detail produces later.
                lngConditionID = rsICONDITIONS.Fields("ConditionID").Value
                lstrValue = "Footage"
                rsICONDITIONS.Fields("Distance").Value = rsSDETAILS.Fields("Footage").Value
                'export the time code
                If mbExportTimeCode Then
                    lstrValue = "VideoFrameNumber"
                    ' A frame rate of zero is replaced with 29.97 and stored back in the field, so
                    ' later calls reuse it.
                    If msngFrameRate = 0 Then
                        msngFrameRate = 29.97
                    End If
                    ' A null frame number is treated as frame 0, which gives a counter of 0.0.
                    If IsDBNull(rsSDETAILS.Fields("VideoFrameNumber").Value) Then
                        lngFrameNo = 0
                    Else
                        lngFrameNo = rsSDETAILS.Fields("VideoFrameNumber").Value
                    End If
                    ' The time is in seconds, rounded to one decimal. For example, frame 300 at
                    ' 29.97 gives 10.0099…, which rounds to 10.0.
                    sngVCRTime = Math.Round(lngFrameNo / msngFrameRate, 1)
                    rsICONDITIONS.Fields("Counter").Value = sngVCRTime
                    ' Counter gets the raw seconds and VCR_Time gets the same value formatted by
                    ' VCRTimeFormat.
                    rsICONDITIONS.Fields("VCR_Time").Value = VCRTimeFormat(sngVCRTime)
                End If

                lstrValue = "Details.ConditionCode"
                lstrReference = rsSDETAILS.Fields("Details.ConditionCode").Value.ToString
                ' Source structures older than version 6 have their codes passed through
                ' UpgradeValue first, so the downgrade below always starts from a current code.
                If msngPTStructureVersion < 6 Then
                    lstrReference = UpgradeValue("ConditionCode", lstrReference)
                End If
                ' Targets of 4.4 or lower get codes put through DowngradeValuev44. Newer targets
                ' get the code unchanged.
                ' The lateral code column is LACP_Code where the file has one, as the import reads it.
                Dim strCodeField As String = If(isLateral AndAlso FieldExists(rsICONDITIONS, "LACP_Code"), "LACP_Code", "PACP_Code")
                If ExportVersionTarget <= 4.4F Then
                    rsICONDITIONS.Fields(strCodeField).Value = DowngradeValuev44("PACP_Code", lstrReference, ExportVersionTarget)
                Else
                    rsICONDITIONS.Fields(strCodeField).Value = lstrReference
                End If

                lstrValue = "Continuous"
                rsICONDITIONS.Fields("Continuous").Value = rsSDETAILS.Fields("Continuous").Value
                lstrValue = "Dimension1"
                rsICONDITIONS.Fields(PACPFieldNormalize("Value 1st Dimension")).Value = rsSDETAILS.Fields("Dimension1").Value
                lstrValue = "Dimension2"
                rsICONDITIONS.Fields(PACPFieldNormalize("Value 2nd Dimension")).Value = rsSDETAILS.Fields("Dimension2").Value
                lstrValue = "Percentage"
                rsICONDITIONS.Fields(PACPFieldNormalize("Value Percent")).Value = rsSDETAILS.Fields("Percentage").Value
                lstrValue = "Joint_Number"
                ' The Joint flag is only ever set to True here; otherwise the new row keeps its
                ' default. A null Joint_Number turns into an empty string through ToString, so it
                ' counts as no joint number.
                If JointRequired(lstrReference) OrElse rsSDETAILS.Fields("Joint_Number").Value.ToString.Length > 0 Then
                    rsICONDITIONS.Fields("Joint").Value = True
                End If
                lstrValue = "Position_From"
                rsICONDITIONS.Fields(PACPFieldNormalize("Clock At/From")).Value = rsSDETAILS.Fields("Position_From").Value
                lstrValue = "Position_To"
                rsICONDITIONS.Fields(PACPFieldNormalize("Clock To")).Value = rsSDETAILS.Fields("Position_To").Value
                'If extra comment is blank, nothing needs to be done
                lstrValue = "Comment"
                If Len(mstrExtraComment) > 0 Then
                    'if comment is null: set to extra comment.
                    If IsDBNull(rsSDETAILS.Fields("Comment").Value) Then
                        rsICONDITIONS.Fields("Remarks").Value = mstrExtraComment
                        'If comment is not blank, add the extra comment to it
                    ElseIf rsSDETAILS.Fields("Comment").Value.ToString.Length > 0 Then
                        ' For example, comment "Roots" with extra comment "Reinspect" gives
                        ' "Roots; Reinspect".
                        rsICONDITIONS.Fields("Remarks").Value = rsSDETAILS.Fields("Comment").Value.ToString & "; " & mstrExtraComment
                    Else
                        'else if comment is blank, set it to the extra comment
                        rsICONDITIONS.Fields("Remarks").Value = mstrExtraComment
                    End If
                Else
                    ' With no extra comment, the source comment is copied as it is, null included.
                    rsICONDITIONS.Fields("Remarks").Value = rsSDETAILS.Fields("Comment").Value
                End If

                Try
                    rsICONDITIONS.Update()
                    ' After the first row that saves, the extra comment is cleared, so it appears
                    ' on only one condition row per call.
                    mstrExtraComment = "" 'clear it there's only one comment per inspection
                Catch ex As Exception
                    ' CancelUpdate drops the failed row so the next AddNew starts clean. The
                    ' failure is logged with the source row, and the loop goes on to the next
                    ' row without writing this row's media.
                    rsICONDITIONS.CancelUpdate()
                    If isLateral Then
                        mExportLog.WriteLine(ErrorText(ex.Message, mstrUniqueLateralInspectionName, rsSDETAILS, True))
                    Else
                        mExportLog.WriteLine(ErrorText(ex.Message, mstrUniqueInspectionName, rsSDETAILS, True))
                    End If
                    ' The reader must move forward before Continue; skipping that would retry the
                    ' same failing detail forever.
                    rsSDETAILS.MoveNext()
                    Continue Do
                End Try


                ' Attachments are looked up by this detail's DetailID; each one with a non-null
                ' Filename becomes media for the condition just saved.
                lstrCondition = "SELECT * FROM Attachments WHERE DetailID = " & rsSDETAILS.Fields("DetailID").Value.ToString

                rsSATTACH = New ADOR.Recordset
                rsSATTACH.Open(lstrCondition, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                Try
                Do While Not rsSATTACH.EOF
                    lstrValue = "Filename"
                    If Not IsDBNull(rsSATTACH.Fields("Filename").Value) Then
                        ' Targets of version 4 or later get one media row per attachment, keyed to
                        ' lngConditionID. The full path is built from FileLocation plus Filename.
                        If ExportVersionTarget >= 4 Then
                            Dim photoPath = System.IO.Path.Combine(rsSATTACH.Fields("FileLocation").Value.ToString, rsSATTACH.Fields("Filename").Value.ToString)
                            PLACPv4MediaExport(photoPath, False, True, lngConditionID, isLateral)
                        Else
                            ' Older targets keep the image name on the condition row itself. Each
                            ' attachment overwrites the same field and updates again, so when
                            ' there are several, the last one's name stays.
                            rsICONDITIONS.Fields("Image Reference").Value = rsSATTACH.Fields("Filename").Value
                            rsICONDITIONS.Update()
                        End If
                    End If

                    rsSATTACH.MoveNext()
                Loop
                Finally
                    rsSATTACH.Close()
                End Try

442:            If mbExportVideoToConditions Then
444:                PLACPv4MediaExport(videoLocation, True, True, lngConditionID, isLateral)
                End If

446:            rsSDETAILS.MoveNext()
            Loop
        Catch ex As Exception
            ' Reaching this handler stops the export of every remaining detail. The recordset
            ' closes after the Try still run because they sit outside it.
            mExportLog.WriteLine(ex.Message)
        End Try
450:    If rsSDETAILS.State <> ADOR.ObjectStateEnum.adStateClosed Then rsSDETAILS.Close()
452:    If rsICONDITIONS.State <> ADOR.ObjectStateEnum.adStateClosed Then rsICONDITIONS.Close()
    End Sub

    ''' <summary>
    ''' Adds one media row. isIncident chooses the condition media tables (mediaID is a ConditionID)
    ''' or the inspection media tables (mediaID is an InspectionID), and isLateral chooses the LACP_
    ''' variant of each. Errors are logged, not raised, so a media failure never stops the caller's
    ''' loop.
    ''' </summary>
    Private Sub PLACPv4MediaExport(ByVal filePath As String, ByVal isVideo As Boolean, ByVal isIncident As Boolean, ByVal mediaID As Long, ByVal isLateral As Boolean)
        Dim rsMedia As ADOR.Recordset
        Dim videoName As String
        Dim videoLocation As String
        Try
            rsMedia = New ADOR.Recordset
            If isIncident Then
                If Not isLateral Then
                    ' The table is opened by name, and the keyset cursor with pessimistic lock
                    ' allows AddNew.
                    rsMedia.Open("Media_Conditions", mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                Else
                    rsMedia.Open("LACP_Media_Conditions", mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                End If
                rsMedia.AddNew()
                If isVideo Then
                    ' Condition videos store the file name and its directory separately, and the
                    ' directory stays absolute.
                    rsMedia.Fields("Video_File").Value = IO.Path.GetFileName(filePath)
                    rsMedia.Fields("Video_File_Path").Value = IO.Path.GetDirectoryName(filePath)
                Else
                    Dim tmpRelativePath As String
                    Dim tmpPath As String
                    rsMedia.Fields("Image_Reference").Value = IO.Path.GetFileName(filePath)
                    ' Photo paths are stored relative to the directory of mstrPLACPFilePath. Only
                    ' the directory part goes into Image_Path; the name goes into Image_Reference.
                    tmpRelativePath = PathRelative(IO.Path.GetDirectoryName(mstrPLACPFilePath), filePath)
                    tmpPath = IO.Path.GetDirectoryName(tmpRelativePath)
                    ' A trailing backslash is added. If PathRelative returns Photos\a.jpg, for
                    ' example, Image_Path becomes Photos\.
                    If Right(tmpPath, 1) <> "\" Then tmpPath = tmpPath & "\"
                    rsMedia.Fields("Image_Path").Value = tmpPath
                End If
                ' This links the media row to its parent condition.
                rsMedia.Fields("ConditionID").Value = mediaID
                rsMedia.Update()
                ' The recordset is closed here on success, so the Finally block below finds it
                ' closed and does nothing.
                rsMedia.Close()
            Else
                If Not isLateral Then
                    rsMedia.Open("Media_Inspections", mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                Else
                    rsMedia.Open("LACP_Media_Inspections", mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                End If
                videoName = IO.Path.GetFileName(filePath)
                ' Empty names and NOVIDEO in any letter case add no row; the recordset is then
                ' left open for the Finally block to close.
                If videoName.Length > 0 And Not videoName.ToUpper = "NOVIDEO" Then
                    rsMedia.AddNew()
                    rsMedia.Fields("Video_Name").Value = videoName
                    videoLocation = IO.Path.GetDirectoryName(filePath)
                    ' A bare file name such as clip.mpg has an empty directory, which becomes .\
                    ' so the location is never blank.
                    If Len(videoLocation) = 0 Then videoLocation = ".\"
                    ' For example, C:\Videos becomes C:\Videos\, and .\ is left unchanged.
                    If Right(videoLocation, 1) <> "\" Then videoLocation = videoLocation & "\"
                    rsMedia.Fields("Video_Location").Value = videoLocation
                    rsMedia.Fields("InspectionID").Value = mediaID
                    rsMedia.Update()
                    rsMedia.Close()
                End If
            End If
        Catch ex As Exception
            ' Every input and the export file path are logged together with the full exception, so
            ' the failing media row can be traced back.
            mExportLog.WriteLine("Error exporting PACP\LACP v4 Media: " & vbCrLf & "filePath:" & filePath & vbCrLf & "isVideo:" & isVideo & vbCrLf & "isIncident:" & isIncident & vbCrLf & "isLateral:" & isLateral & vbCrLf & "mediaID:" & mediaID & vbCrLf & "mstrPLACPFilePath:" & mstrPLACPFilePath & vbCrLf & ex.ToString)
        Finally
            ' This runs on failure or after the skipped-video branch. Any pending AddNew is
            ' cancelled first so Close does not try to save a half-filled row.
            If rsMedia IsNot Nothing AndAlso rsMedia.State <> ADOR.ObjectStateEnum.adStateClosed Then
                If rsMedia.EditMode <> ADOR.EditModeEnum.adEditNone Then rsMedia.CancelUpdate()
                rsMedia.Close()
            End If
        End Try
        ' The COM recordset reference is released after the attempt, whatever the outcome.
        rsMedia = Nothing

    End Sub

    ''' <summary>
    ''' Checks strError for known substrings in a fixed order, and the first match wins. Each
    ''' matched validation message adds a bullet to mstrLogSection, puts a fallback value into the
    ''' offending rsDest field, and leaves bolResume True. Missing fields, missing tables, duplicate
    ''' keys and unknown messages set bolResume False. Only an unknown message is returned as text;
    ''' every other case returns "". Column names appear both with spaces and with underscores,
    ''' matching the two message forms.
    ''' </summary>
    Private Function ValidationErrorTranslate(ByVal strSegment As String, ByVal strError As String, ByRef rsDest As ADOR.Recordset, ByRef bolResume As Boolean) As String
        ' A runtime error inside the matching, such as rsDest lacking the named column, jumps to
        ' L0 instead of reaching the caller.
        On Error GoTo L0

        ' This stays empty for every recognised message, so a non-empty result means the error was
        ' not handled here.
        Dim lstrErrText As String = ""

100:    bolResume = True
102:    If InStr(strError, "Valid Codes") > 0 Then
104:        mstrLogSection &= vbTab & "• Inspection [" & strSegment & "] is populated with an invalid PACP observation code." & vbCrLf
106:        rsDest.Fields("PACP Code").Value = "MGO"
108:    ElseIf InStr(strError, "Valid_Codes") > 0 Then
110:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP observation code '" & rsDest.Fields("PACP_Code").Value.ToString & "'" & vbCrLf
112:        rsDest.Fields("PACP_Code").Value = "MGO"
114:    ElseIf InStr(strError, "Valid Flow Controls") > 0 Then
116:        mstrLogSection &= vbTab & "• Inspection is populated with an invalid PACP Flow Control value." & vbCrLf
118:        rsDest.Fields("Flow Control").Value = "Bypassed"
120:    ElseIf InStr(strError, "Valid_Flow_Controls") > 0 Then
122:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Flow Control value '" & rsDest.Fields("Flow_Control").Value.ToString & "'" & vbCrLf
124:        rsDest.Fields("Flow_Control").Value = "Bypassed"
126:    ElseIf InStr(strError, "Valid Lining Methods") > 0 Then
128:        mstrLogSection &= vbTab & "• Inspection is populated with an invalid PACP Lining Method value." & vbCrLf
130:        rsDest.Fields("Lining Method").Value = "Cured in Place"
132:    ElseIf InStr(strError, "Valid_Lining_Methods") > 0 Then
134:        mstrLogSection &= vbTab & "• Isnpection is populated with an invalid PACP Lining Method value '" & rsDest.Fields("Lining_Method").Value.ToString & "'." & vbCrLf
136:        rsDest.Fields("Lining_Method").Value = "Cured in Place"
138:    ElseIf InStr(strError, "Valid Locations") > 0 Then
140:        mstrLogSection &= vbTab & "• Inspection is populated with an invalid PACP Location value." & vbCrLf
142:        rsDest.Fields("Location Code").Value = "Alley"
144:    ElseIf InStr(strError, "Valid_Locations") > 0 Then
146:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Location value '" & rsDest.Fields("Location_Code").Value.ToString & "'" & vbCrLf
148:        rsDest.Fields("Location_Code").Value = "Alley"
150:    ElseIf InStr(strError, "Valid Materials") > 0 Or InStr(strError, "Valid_Materials") > 0 Then
152:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Material value '" & rsDest.Fields("Material").Value.ToString & "'" & vbCrLf
154:        rsDest.Fields("Material").Value = "Other"
156:    ElseIf InStr(strError, "Valid Pre-Cleaning") > 0 Or InStr(strError, "Valid_Pre-Cleaning") > 0 Then
158:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Pre-cleaning value '" & rsDest.Fields("Pre-Cleaning").Value.ToString & "'" & vbCrLf
160:        rsDest.Fields("Pre-Cleaning").Value = "Not Known"
162:    ElseIf InStr(strError, "Valid Purposes") > 0 Or InStr(strError, "Valid_Purposes") > 0 Then
164:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Inspection Purpose value '" & rsDest.Fields("Purpose").Value.ToString & "'" & vbCrLf
166:        rsDest.Fields("Purpose").Value = "Not Known"
168:    ElseIf InStr(strError, "Valid Sewer Uses") > 0 Then
170:        mstrLogSection &= vbTab & "• Inspection is populated with an invalid PACP Sewer Use value." & vbCrLf
172:        rsDest.Fields("Sewer Use").Value = "Other"
174:    ElseIf InStr(strError, "Valid_Sewer_Uses") > 0 Then
176:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Sewer Use value '" & rsDest.Fields("Sewer_Use").Value.ToString & "'" & vbCrLf
178:        rsDest.Fields("Sewer_Use").Value = "Other"
180:    ElseIf InStr(strError, "Valid Shapes") > 0 Or InStr(strError, "Valid_Shapes") > 0 Then
182:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Pipe Shape value '" & rsDest.Fields("Shape").Value.ToString & "'" & vbCrLf
184:        rsDest.Fields("Shape").Value = "Other"
186:    ElseIf InStr(strError, "Valid Survey Directions") > 0 Then
188:        mstrLogSection &= vbTab & "• Inspection is populated with an invalid PACP Survey Direction value." & vbCrLf
190:        rsDest.Fields("Direction of Survey").Value = "Downstream"
192:    ElseIf InStr(strError, "Valid_Survey_Directions") > 0 Then
194:        mstrLogSection &= vbTab & "• Inspection is populated with the invalid PACP Survey Direction value '" & rsDest.Fields("Direction").Value.ToString & "'" & vbCrLf
196:        rsDest.Fields("Direction").Value = "Downstream"
198:    ElseIf InStr(strError, "Valid Weather") > 0 Or InStr(strError, "Valid_Weather") > 0 Then
200:        mstrLogSection &= vbTab & "• Inspection is populated with an invalid PACP Weather value '" & rsDest.Fields("Weather").Value.ToString & "'" & vbCrLf
202:        rsDest.Fields("Weather").Value = "Dry"
204:    ElseIf InStr(strError, "Item cannot be found in the collection corresponding to the requested name or ordinal.") > 0 Then
206:        mstrLogSection &= vbTab & "• The Field [" & strSegment & "] in the source database can not be found in the destination database." & vbCrLf
208:        bolResume = False
210:    ElseIf InStr(strError, "The Microsoft Jet database engine cannot find the input table or query") > 0 Then
212:        mstrLogSection &= vbTab & "• The Table [" & strSegment & "] can not be found in either the source database or the destination database." & vbCrLf
214:        bolResume = False
216:    ElseIf InStr(strError, "duplicate values in the index") > 0 Then
218:        mstrLogSection &= vbTab & "• Duplicate values in the segment [" & strSegment & "] could not be imported." & vbCrLf
220:        bolResume = False
        Else
222:
224:        lstrErrText = strError
226:        bolResume = False
        End If

228:    Return lstrErrText

L0:
230:    Select Case Err.Number
        ' Every error number lands in this branch. It shows a message box with the number,
        ' description and Erl, then Resume Next carries on with the statement after the one that
        ' failed.
        Case Else
232:        MsgBox("Error " & Err.Number & ".  " & Err.Description & vbNewLine & "in ExchangeUtility.clsPACPValidate.ErrorTranslate at line " & Erl())
234:
        End Select

236:    Resume Next
    End Function

#End Region

End Class
End Namespace
