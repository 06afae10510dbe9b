' Copies each manhole inspection from the PT database into the MACP exchange database. For every
' PT inspection row it finds, creates or skips the matching MACP inspection row and fills its
' columns by same-name mapping, downgrading values for targets up to 4.4 and upgrading them for PT
' structures older than 6. It then exports connections, custom data, media and images, writes each
' PT condition detail into MH_Conditions, and exports each detail's attachments. Progress is
' shared through module state: the cursors mrsPTMHInspections and mrsMACPInspections, mExportLog,
' mbolRaiseWarning and mstrExtraComment. A single On Error handler resumes past known failures so
' one bad value does not stop the run; MACPv44InvalidMaterials separately checks material values
' against Valid_Materials.
Option Strict Off
Option Explicit On

Imports PT.APWN
Imports PT.NASSCO.MACPv44
Imports ADODB
Imports ADOX
Imports ADOR
Imports System.Data
Imports System.Math
Imports System.IO

Namespace PT.NASSCO
Partial Public Class NASSCOExchange


#Region "Manholes"

#Region "MACP Export"

    ''' <summary>
    ''' Writes each LorriLia manhole inspection into the MACP database, then its condition rows,
    ''' media, images and per-incident attachments, logging warnings and failures as it goes.
    ''' </summary>
    Private Sub ExportMHInspections()
        ' Every runtime error in this sub, including errors in the nested detail and attachment
        ' loops, jumps to Err_Handler, and most cases resume at the statement after the one that
        ' failed.
        On Error GoTo Err_Handler

        Dim RSPT As ADOR.Recordset
        Dim RSPTI As ADOR.Recordset
        Dim RSAttachments As ADOR.Recordset
        Dim lngManHoleID As Long
        Dim lngInspectionID As Long
        Dim lngMHID As Long
        Dim lngConditionID As Long
        Dim strValue As String
        Dim strFieldName As String
        Dim strSQL As String
        Dim strPath As String = ""
        Dim strMediaFile As String = ""
        Dim iField As ADOR.Field
        Dim sng As Single
        Dim s As String
        Dim boolError As Boolean
        Dim boolInspectionAborted As Boolean
        Dim boolSkipInspection As Boolean
        Dim strError As String
        Dim strErrorTitle As String
        Dim sngFrameRate As Single

        Dim iLen As Long

        RSPT = New ADOR.Recordset
        RSPTI = New ADOR.Recordset

        ' The structure version is rounded to one decimal place and read before the loop, because
        ' every text copy and condition code below chooses UpgradeValue when it is under 6.
        msngPTStructureVersion = Round(GetExchangeVersion(True, True), 1)

        ' Each pass ends with IncrementProgress and MoveNext, whether the inspection was written
        ' or skipped, so progress advances once per PT row.
        While Not mrsPTMHInspections.EOF
            ' A cancel request from the background worker also sets mbolAbort, so any later stage
            ' that checks the flag sees the cancellation.
            If mbolAbort Then
                Exit While
            ElseIf mBGWExport.CancellationPending Then
                mbolAbort = True
                Exit While
            End If
            ' Only the error handler sets this flag, when the MACP inspection row fails validation
            ' on Update.
            boolInspectionAborted = False

            With mrsPTMHInspections
                ' A manhole in the skip list (invalid in a partial export) counts as skipped.
                lngManHoleID = If(mlstInspectionSkipMH.Contains(CInt(.Fields("MHID").Value)), 0, NASSCODuplicateMHFind(.Fields("Manhole_Number").Value.ToString, _
                                                     .Fields("Date").Value.ToString, _
                                                     .Fields("Time").Value.ToString))
                boolSkipInspection = False

                ' A lookup result of 0 skips the inspection, -1 appends a new MACP row, and any
                ' other value is taken as an existing InspectionID, which is located and cleared
                ' before it is overwritten.
                Select Case lngManHoleID
                    Case 0
                        boolSkipInspection = True
                    Case -1
                        mrsMACPInspections.AddNew()
                    Case Else
                        ' MoveFirst is needed before Find because ADO Find searches forward from
                        ' the current row, so a match above the cursor would otherwise be missed.
                        mrsMACPInspections.MoveFirst()
                        mrsMACPInspections.Find("InspectionID = " & lngManHoleID)
                        MACPInspectionClear(lngManHoleID)
                End Select
            End With

            If Not boolSkipInspection Then
                ' The ID is read from the current row, whether that row was just added or found.
                ' It keys the connections, images and condition rows written later.
                lngInspectionID = mrsMACPInspections.Fields("InspectionID").Value
                lngMHID = mrsPTMHInspections.Fields("MHID").Value

                'Inits for Media Filename
                Dim strMHInspectionMediaFileName As String

                ' The name labels every log line and error message for this inspection, for
                ' example "MH-12 MHID:45".
                mstrInspectionName = mrsPTMHInspections.Fields("Manhole_Number").Value.ToString & " MHID:" & lngMHID

                ' Media paths are stored relative to the folder that holds the MACP file.
                strPath = Path.GetDirectoryName(mstrMACPFilePath)
                strMHInspectionMediaFileName = mrsPTMHInspections.Fields("Video_File").Value.ToString

                'Must check for video file location being in a copy of LorriLia/Videos folder
                If File.Exists(strMHInspectionMediaFileName) Then
                    strMediaFile = PathRelative(strPath, strMHInspectionMediaFileName)
                Else
                    'Find at same location as the LorriLia database
                    strMHInspectionMediaFileName = Path.Combine(My.Computer.FileSystem.GetParentPath(mstrPTFilePath), mrsPTMHInspections.Fields("Video_File").Value.ToString)
                    If File.Exists(strMHInspectionMediaFileName) Then
                        strMediaFile = PathRelative(strPath, strMHInspectionMediaFileName)
                    Else
                        'No known location for the physical file
                        strMediaFile = My.Computer.FileSystem.GetName(mrsPTMHInspections.Fields("Video_File").Value.ToString)
                    End If
                End If

                'Use the fields collection to build the MACP inspection
                For Each iField In mrsMACPInspections.Fields
                    ' A multiple-step error above cancelled the row, so nothing more is written to it.
                    If boolInspectionAborted Then Exit For
                    strFieldName = iField.Name

                    Select Case iField.Name
                        Case "InspectionID"
                            ' do nothing
                        Case "Sheet_Number" ' Insert Unique Record Pipe ID for GroupID
                            ' Sheet_Number carries the LorriLia GroupID.
                            iField.Value = mrsPTMHInspections.Fields("GroupID").Value
                        Case "IsImperial"
                            iField.Value = Not mbIsMetric
                        Case Else
                            ' Text is mapped to a boolean, so "Y" or "-1" gives True and "" gives
                            ' False. Any other text changes the field only for targets up to 4.4,
                            ' through DowngradeValuev44.
                            If iField.Type = ADOR.DataTypeEnum.adBoolean Then
                                Select Case mrsPTMHInspections.Fields(strFieldName).Value.ToString.ToUpper
                                    Case "YES", "TRUE", "Y", "1", "-1"
                                        iField.Value = True
                                    Case "NO", "FALSE", "OFF", "0", "N", ""
                                        iField.Value = False
                                    Case Else
                                        If ExportVersionTarget <= 4.4F Then
                                            Dim x As Object = Nothing
                                            x = DowngradeValuev44(iField.Name, mrsPTMHInspections.Fields(strFieldName).Value.ToString, ExportVersionTarget)
                                            iField.Value = x
                                        End If
                                End Select
                            Else
                                ' For targets up to 4.4, every non-boolean value goes through
                                ' DowngradeValuev44 and bypasses the length check and upgrade
                                ' below.
                                If ExportVersionTarget <= 4.4F Then
                                    ' downgrade the Value from v6.0 to v4.4
                                    Dim x As Object = Nothing
                                    x = DowngradeValuev44(iField.Name, mrsPTMHInspections.Fields(strFieldName).Value.ToString, ExportVersionTarget)
                                    iField.Value = x
                                Else
                                    ' An empty source value leaves the MACP field untouched.
                                    ' DBNull also yields "" from ToString, so nulls take this path
                                    ' too.
                                    iLen = 0
                                    iLen = mrsPTMHInspections.Fields(strFieldName).Value.ToString.Length
                                    If iLen > 0 Then
                                        If iField.Type = ADOR.DataTypeEnum.adChar Or iField.Type = ADOR.DataTypeEnum.adVarChar Or iField.Type = ADOR.DataTypeEnum.adVarWChar Or iField.Type = ADOR.DataTypeEnum.adWChar Then
                                            ' Overlong text is truncated with a logged warning: a
                                            ' 62-character value for a 50-character column is cut
                                            ' to its first 50 characters.
                                            If iLen > iField.DefinedSize Then
                                                strErrorTitle = "LorriLia MHID = " & mrsPTMHInspections.Fields("MHID").Value.ToString & "[" & mstrInspectionName & "]" & vbNewLine
                                                strErrorTitle = strErrorTitle & vbTab & "Field: " & Replace(strFieldName, "_", " ") & vbNewLine
                                                strErrorTitle = strErrorTitle & vbTab & "Value: " & mrsPTMHInspections.Fields(strFieldName).Value.ToString & vbNewLine
                                                strErrorTitle = strErrorTitle & vbTab & "Warning: This value exceeds the maximum length allowed by the MACP Exchange Database ("
                                                strErrorTitle = strErrorTitle & iField.DefinedSize & " characters).  The exported data will be truncated." & vbNewLine
                                                mExportLog.WriteLine(strErrorTitle)
                                                ' The flag tells the caller that warnings were
                                                ' written to the log.
                                                mbolRaiseWarning = True
                                                iField.Value = Left(mrsPTMHInspections.Fields(strFieldName).Value.ToString, iField.DefinedSize)
                                            Else
                                                If Not IsDBNull(mrsPTMHInspections.Fields(strFieldName).Value) Then
                                                    ' Text from a PT structure older than 6 is converted
                                                    ' by UpgradeValue. From version 6 on, it is copied
                                                    ' as is.
                                                    If msngPTStructureVersion < 6 Then
                                                        iField.Value = UpgradeValue(strFieldName, mrsPTMHInspections.Fields(strFieldName).Value.ToString)
                                                    Else
                                                        iField.Value = mrsPTMHInspections.Fields(strFieldName).Value
                                                    End If
                                                End If
                                            End If
                                        ElseIf iField.Type = ADOR.DataTypeEnum.adDate Or iField.Type = ADOR.DataTypeEnum.adDBDate Then
                                            If Not IsDBNull(mrsPTMHInspections.Fields(strFieldName).Value) Then
                                                iField.Value = mrsPTMHInspections.Fields(strFieldName).Value
                                            End If
                                        Else
                                            iField.Value = mrsPTMHInspections.Fields(strFieldName).Value
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                Next

                ' A row whose InspectionLevel stayed null after the copy is given "Level 1".
                If Not boolInspectionAborted AndAlso IsDBNull(mrsMACPInspections.Fields("InspectionLevel").Value) Then
                    mrsMACPInspections.Fields("InspectionLevel").Value = "Level 1"
                End If

                ' A validation error raised here arrives while boolError is False, so the handler
                ' treats it as a failure of the whole inspection. It cancels the row, then sets
                ' boolInspectionAborted and boolSkipInspection.
                If Not boolInspectionAborted Then mrsMACPInspections.Update()
                ' Because the handler may have set boolSkipInspection during Update, connections
                ' are exported only for rows that saved.
                If Not boolSkipInspection Then
                    MACPConnectionsExport(mrsPTMHInspections.Fields("MHID").Value, lngInspectionID)
                End If
                If Not boolInspectionAborted Then
                    ' Custom data, media and images are exported only when the MACP inspection
                    ' recordset holds rows.
                    If mrsMACPInspections.RecordCount > 0 Then
                        MACPCustomExport()
                        MACPMediaExport(strMediaFile, True, False, mrsMACPInspections.Fields("InspectionID").Value)
                        MACPInspectionImagesExport(lngMHID, lngInspectionID)
                    End If
                    mExportLog.WriteLine("Exported Inspection: " & mstrInspectionName)

                    'DETAILS
                    strSQL = "SELECT Details.*, ConditionCodes.*"
                    strSQL = strSQL & " FROM (ConditionCodes INNER JOIN Details ON ConditionCodes.ConditionCode = Details.ConditionCode) "
                    strSQL = strSQL & "WHERE Details.MHID=" & mrsPTMHInspections.Fields("MHID").Value.ToString & " ORDER BY DetailID;"
                    RSPT.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    strSQL = "SELECT * FROM MH_Conditions"
                    ' A keyset cursor with pessimistic locking allows AddNew on MH_Conditions.
                    RSPTI.Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

                    ' While this flag is True, a validation error is charged to the current
                    ' incident: only that condition row is cancelled and the inspection carries
                    ' on.
                    boolError = True
                    While Not RSPT.EOF
                        RSPTI.AddNew()
                        ' ConditionID is read right after AddNew so this incident's attachments
                        ' can be linked to it.
                        lngConditionID = RSPTI.Fields("ConditionID").Value
                        RSPTI.Fields("InspectionID").Value = lngInspectionID

                        strFieldName = "Footage"
                        RSPTI.Fields("Distance").Value = RSPT.Fields("Footage").Value

                        If mbExportTimeCode Then
                            strFieldName = "VideoFrameNumber"
                            ' The frame rate comes from the registry, and 29.97 is used when it
                            ' reads 0. Frame 4500 gives 4500 / 29.97 = 150.15, which rounds to
                            ' 150.2 seconds for Counter and VCR_Time.
                            sngFrameRate = GetRegValueM("FrameRate", TypeCode.Single)
                            If sngFrameRate = 0 Then
                                sngFrameRate = 29.97
                            End If
                            sng = Round(CLng(RSPT.Fields("VideoFrameNumber").Value) / sngFrameRate, 1)
                            RSPTI.Fields("Counter").Value = sng
                            RSPTI.Fields("VCR_Time").Value = VCRTimeFormat(sng)
                        End If

                        strFieldName = "Details.ConditionCode"

                        s = RSPT.Fields("Details.ConditionCode").Value.ToString

                        ' For targets up to 4.4, an incident whose code downgrades to MGO keeps
                        ' its Description in mstrExtraComment, unless the Description is "General
                        ' Observation", so it is added to Remarks below.
                        If ExportVersionTarget <= 4.4F Then
                            s = DowngradeValuev44("MACP_Code", s, ExportVersionTarget)
                            RSPTI.Fields("MACP_Code").Value = s

                            If s = "MGO" Then
                                If RSPT.Fields("Description").Value.ToString <> "General Observation" Then
                                    mstrExtraComment = RSPT.Fields("Description").Value.ToString
                                End If
                            End If
                        Else
                            If msngPTStructureVersion < 6 Then
                                RSPTI.Fields("MACP_Code").Value = UpgradeValue("ConditionCode", s)
                            Else
                                RSPTI.Fields("MACP_Code").Value = s
                            End If
                        End If

                        strFieldName = "Component"
                        strValue = RSPT.Fields("Component").Value.ToString
                        ' Component codes longer than three characters are converted by
                        ' UpgradeValue. Shorter codes are copied unchanged.
                        If strValue.Length > 3 Then
                            strValue = UpgradeValue("Component", RSPT.Fields("Component").Value.ToString)
                        End If
                        RSPTI.Fields("MH_Component_ID").Value = strValue

                        strFieldName = "Continuous"
                        RSPTI.Fields("Continuous").Value = RSPT.Fields("Continuous").Value

                        strFieldName = "Dimension1"
                        RSPTI.Fields("Value_1st_Dimension").Value = RSPT.Fields("Dimension1").Value

                        strFieldName = "Dimension2"
                        RSPTI.Fields("Value_2nd_Dimension").Value = RSPT.Fields("Dimension2").Value

                        strFieldName = "Percentage"
                        RSPTI.Fields("Value_Percent").Value = RSPT.Fields("Percentage").Value

                        strFieldName = "Joint_Number"
                        ' Joint is set to True only when a joint number is present; otherwise it
                        ' keeps its default.
                        If RSPT.Fields("Joint_Number").Value.ToString.Length > 0 Then
                            RSPTI.Fields("Joint").Value = True
                        End If

                        strFieldName = "Step"
                        RSPTI.Fields("Step").Value = RSPT.Fields("Step").Value

                        strFieldName = "Position_From"
                        RSPTI.Fields("Clock_At_From").Value = RSPT.Fields("Position_From").Value

                        strFieldName = "Position_To"
                        RSPTI.Fields("Clock_To").Value = RSPT.Fields("Position_To").Value

                        ' carry down any extra comment
                        ' and append to any existing comment in the incident
                        strFieldName = "Comment"
                        ' The extra comment is appended to the incident comment, so "Roots" plus
                        ' "Grease" gives "Roots; Grease". A null or empty comment gives the extra
                        ' comment alone.
                        If Len(mstrExtraComment) > 0 Then
                            ' there's an extra comment to add
                            If IsDBNull(RSPT.Fields("Comment").Value) Then
                                RSPTI.Fields("Remarks").Value = mstrExtraComment
                            Else
                                If RSPT.Fields("Comment").Value.ToString.Length > 0 Then
                                    ' concatinate extra comment = existing comment + "; " + extra comment
                                    RSPTI.Fields("Remarks").Value = RSPT.Fields("Comment").Value.ToString & "; " & mstrExtraComment
                                Else
                                    RSPTI.Fields("Remarks").Value = mstrExtraComment
                                End If
                            End If
                        Else
                            ' no extra comment
                            RSPTI.Fields("Remarks").Value = RSPT.Fields("Comment").Value
                        End If

                        ' The extra comment is cleared after each Update so it reaches only this
                        ' one condition row.
                        RSPTI.Update()
                        mstrExtraComment = ""
                        'DETAILS END

                        'ATTACHMENTS
                        strSQL = "SELECT * FROM Attachments WHERE DetailID = " & RSPT.Fields("DetailID").Value.ToString
                        ' A fresh recordset is opened for each detail's attachments. Each
                        ' attachment with a non-null Filename is exported as media tied to the
                        ' ConditionID read above.
                        RSAttachments = New ADOR.Recordset
                        RSAttachments.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                        While Not RSAttachments.EOF
                            strFieldName = "Filename"

                            If Not IsDBNull(RSAttachments.Fields("Filename").Value) Then
                                ' The flags differ from the inspection video call, which passes
                                ' True, False with an InspectionID, while attachments pass False,
                                ' True with a ConditionID.
                                MACPMediaExport(RSAttachments.Fields("FileName").Value.ToString, False, True, lngConditionID)
                            End If

                            RSAttachments.MoveNext()
                        End While
                        RSAttachments.Close()
                        'ATTACHMENTS END

                        RSPT.MoveNext()
                    End While

                    ' Resetting the flag makes a validation error outside the detail loop count as
                    ' an inspection failure again.
                    boolError = False
                    ' The static cursor reports the true row count, so the log shows for example
                    ' "12 incidents exported."
                    If RSPT.RecordCount > 0 Then
                        mExportLog.WriteLine(vbTab & RSPT.RecordCount & " incidents exported.")
                    End If

                    RSPT.Close()
                    RSPTI.Close()
                End If

                ' The event is raised for every inspection that was not skipped at lookup,
                ' including one whose row failed on Update.
                RaiseEvent InspectionExported(mrsPTMHInspections.Fields("Manhole_Number").Value.ToString)
            End If

            IncrementProgress(False)
            mrsPTMHInspections.MoveNext()
        End While

        RSAttachments = Nothing

        Exit Sub
Err_Handler:
        ' Errors listed here resume at the next statement, so the failing assignment is skipped
        ' and the export carries on. For 3265, a MACP field with no same-named LorriLia column is
        ' left unset.
        Select Case Err.Number
            Case 94  'invalid use of null
                Resume Next
            Case 5  'invalid procedure call or argument
                Resume Next
            Case 13  'type mismatch
                Resume Next
            Case 3265  'Item cannot be found in the collection corresponding to the requested name or ordinal.
                Resume Next
            Case 35602
                Resume Next
            Case -2147217887  'Validation error
                ' The boolError state, set around the detail loop, decides whether the failed row
                ' is an incident or the whole inspection.
                If boolError = True Then
                    strErrorTitle = "The Inspection [" & mstrInspectionName & "] contains an incident with invalid MACP data: "
                    ' When a code-table rule fails, the incident's code and footage are added, for
                    ' example "XYZ @ 12.5ft. ".
                    If InStr(Err.Description, "Valid_Codes") > 0 Or Err.Description.Contains("Valid_MH_Codes") Then
                        strErrorTitle &= RSPT.Fields("Details.ConditionCode").Value.ToString & " @ " & RSPT.Fields("Footage").Value.ToString & "ft. "
                    End If
                    mExportLog.WriteLine(strErrorTitle & Err.Description)
                    ' Only the pending condition row is discarded, and Resume Next continues with
                    ' the statement after the failed Update.
                    RSPTI.CancelUpdate()
                    Resume Next
                Else
                    ' The inspection is abandoned: the field loop stops, the row update is
                    ' cancelled, and the later stages that check these flags are skipped.
                    boolInspectionAborted = True
                    mbolRaiseWarning = True
                    mrsMACPInspections.CancelUpdate()
                    strErrorTitle = Err.Description
                    strError = ErrorText(strErrorTitle, mstrInspectionName, mrsPTMHInspections, False)
                    ' ErrorText may build a detailed message; when it returns "", a generic
                    ' failure line is logged instead.
                    If strError = "" Then
                        strError = "Inspection [" & mstrInspectionName & "] failed to export.  " & strErrorTitle
                        mExportLog.WriteLine(strError)
                    Else
                        mExportLog.WriteLine(strError)
                    End If
                    boolSkipInspection = True
                    Resume Next
                End If
            Case -2147352571  'Value not compatible
                ' For an incompatible value the message names the source field and its value,
                ' using strFieldName as set before each copy, then export resumes after the
                ' failing assignment.
                strErrorTitle = "The Inspection [" & mstrInspectionName & "] contains an incident with invalid PACP data: "

                ' The field is read only while the details recordset is open.
                ' strFieldName is set before each copy so this message can name the source field.
                If RSPT.State = ADOR.ObjectStateEnum.adStateOpen Then
                    If IsDBNull(RSPT.Fields(strFieldName).Value) Then
                        strErrorTitle = strErrorTitle & strFieldName & " is [Null]"
                    Else
                        strErrorTitle = strErrorTitle & strFieldName & " = " & RSPT.Fields(strFieldName).Value.ToString
                    End If
                End If
                mExportLog.WriteLine(strErrorTitle)
                Resume Next
                Resume Next
            ' Errors not handled above build a message with the error number, description and Erl
            ' line, then fall through to the dialog below.
            Case Else
                strError = "Error " & Err.Number & ": " & Err.Description & vbCrLf & "in NASSCOExchange.ExportMHInspections." & vbCrLf & "The error occured at line: " & Erl()
        End Select
        ' The cursor is reset so the user sees a normal pointer while the dialog is open.
        Cursor.Current = Windows.Forms.Cursors.Default
        ' Abort or closing the dialog leaves the sub, Retry re-runs the failing statement, and
        ' Ignore resumes after it.
        Select Case MessageBox.Show(strError, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            Case Windows.Forms.DialogResult.Abort
                Exit Sub
            Case Windows.Forms.DialogResult.Retry
                Resume
            Case Windows.Forms.DialogResult.Ignore
                Resume Next
            Case Else
                Exit Sub
        End Select


    End Sub

#End Region

    Private Function PTFieldNameObs(ByVal NASSCOFieldName As String) As String
        'Used to handle a few confusions between MACP field names and LorriLia field names.

        Select Case NASSCOFieldName
            Case "Chimney_Material1"
                Return "Chimney_Material1"
            Case Else
                Return NASSCOFieldName
        End Select
    End Function

    ''' <summary>
    ''' Checks eight material fields of the given row, each downgraded for the export target,
    ''' against Valid_Materials. It returns the unmatched ones as "Field: value" joined by ", ", or
    ''' "" when every value is found.
    ''' </summary>
    Private Function MACPv44InvalidMaterials(ByVal rs As ADOR.Recordset) As String
        Dim RSConditions As ADOR.Recordset
        Dim strSQL As String
        Dim strField As String = ""
        Dim strInvalidMaterialProblems As String = ""
        Dim strMaterial As String
        Dim i As Integer

        RSConditions = New ADOR.Recordset

        ' Each pass maps i from 1 to 8 onto one material column, so each field is checked once, in
        ' a fixed order.
        For i = 1 To 8
            Select Case i
                Case 1
                    strField = "Frame_Material"
                Case 2
                    strField = "Chimney_Material1"
                Case 3
                    strField = "Chimney_Material2"
                Case 4
                    strField = "Cone_Material"
                Case 5
                    strField = "Wall_Material"
                Case 6
                    strField = "Bench_Material"
                Case 7
                    strField = "Channel_Material"
                Case 8
                    strField = "Cover_Material"
            End Select

            strMaterial = DowngradeValuev44(strField, rs.Fields(strField).Value.ToString, ExportVersionTarget)

            ' Single quotes are doubled so the value stays inside the SQL literal: Clay's becomes
            ' 'Clay''s'.
            strSQL = "SELECT * FROM Valid_Materials WHERE Value = '" & Replace(strMaterial, "'", "''") & "'"
            ' When opening the query throws, the exception is caught and that field adds nothing
            ' to the returned list.
            Try
                RSConditions.Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                ' The static cursor returns an exact count, so 0 means the material is not a
                ' listed value.
                If RSConditions.RecordCount = 0 Then
                    If strInvalidMaterialProblems.Length = 0 Then
                        strInvalidMaterialProblems = strField & ": " & strMaterial
                    Else
                        strInvalidMaterialProblems = strInvalidMaterialProblems & ", " & strField & ": " & strMaterial
                    End If
                End If
                RSConditions.Close()
            Catch ex As Exception

            End Try


        Next i

        RSConditions = Nothing

        ' For example, an unlisted frame and cone give "Frame_Material: X, Cone_Material: Y".
        Return strInvalidMaterialProblems
    End Function
#End Region
End Class
End Namespace
