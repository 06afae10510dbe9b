Option Strict Off
Option Explicit On

Imports ADOR
Imports C1.Win.C1Command
Imports C1.Win.C1List
Imports System.IO
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable

#Region "PACP Importing"
    ''' <summary>
    ''' Copies the current PACP inspection into the LorriLia Runs table, then its conditions into
    ''' Details. A RunID below 0 adds a new run, otherwise the matching run is edited and its
    ''' details are replaced. mrsPACPInspections must be on the inspection to copy and mrsPTRuns
    ''' must be open.
    ''' </summary>
    Private Sub ImportPACPSegment(ByVal RunID As Long)
        Dim blnEditMode As Boolean

        ' Errors go to the handler by number, and most are resumed at the next statement, so a
        ' field that fails to copy is left as it was and the loop carries on.
        On Error GoTo VBErrorHandler
100:    If RunID < 0 Then
102:        mrsPTRuns.AddNew()
        Else
104:        mrsPTRuns.MoveFirst()
106:        mrsPTRuns.Find("RunID = " & RunID)
108:        blnEditMode = True
        End If

110:    Dim lngPTRunID As Long = mrsPTRuns.Fields("RunID").Value()

        'added for new connection implementations 
112:    mcolIDLink.Add("PACPID" & mrsPACPInspections.Fields("InspectionID").Value.ToString, lngPTRunID)

114:    mbolInvalidHeader = False

        Dim lngValue As Long, fldField As Field, strFieldName As String
116:    For Each fldField In mrsPTRuns.Fields
118:        strFieldName = PACPFieldNormalize(fldField.Name)
120:        Select Case fldField.Name
                ' These fields are never copied from the exchange record.
                Case "RunID", "EndFrame", "DesignSlope", "Structural_Grading", "O_&_M_Grading", "GIS_Map"
122:                'do nothing
                Case "MPEGPath"
124:                fldField.Value = VideoImport(mbolRelativePaths, InspectionTypes.itMainline, mrsPACPInspections.Fields("InspectionID").Value)
                Case "DiscName"
                    fldField.Value = mrsPACPInspections.Fields("Media_Label")
126:
                ' Only a positive Reverse_Setup is copied; null or zero leaves the field
                ' unchanged.
                Case "Reverse_Setup_ID"
                    'This is because of a peculiarity with this field sometimes coming across as 0.
128:                If Not IsDBNull(mrsPACPInspections.Fields("Reverse_Setup").Value) Then
130:                    If mrsPACPInspections.Fields("Reverse_Setup").Value > 0 Then
132:                        fldField.Value = mrsPACPInspections.Fields("Reverse_Setup")
                        End If
                    End If
134:
                ' PT field names are mapped through PACPFieldNormalize to exchange column names; a
                ' missing column raises 3265, which is resumed, so that field is skipped.
                Case Else
136:                fldField.Value = mrsPACPInspections.Fields(strFieldName)
            End Select
138:
            ' A multiple-step error above cancelled the row, so nothing more is written to it.
            If mbolInvalidHeader Then Exit Sub
        Next fldField

        ' - Import PLACP Custom Fields
142:    PLACPCustomImport(CLng(mrsPACPInspections.Fields("InspectionID").Value), False)

144:    mrsPTRuns.Update()

        'import lateral data referenced in PACP pipe section data 
        ImportRelatedLatInspection(CLng(mrsPACPInspections.Fields("InspectionID").Value))
        ' rsPACLat holds the LorriLia Details rows and rsLACP the exchange Conditions rows for
        ' this inspection.
        Dim rsPACLat As Recordset, rsLACP As Recordset
146:    rsPACLat = New Recordset
148:    rsLACP = New Recordset

        'once the PACP Run Info is filled out proceed to fill in the Segment Info (aka Details) and the Conditions
150:    If Not (mbolInvalidHeader) Then

            Dim strSQL As String, lngAddedDefectCode As Long

152:        If blnEditMode Then
                'clear out all segment details 
154:            strSQL = "SELECT * FROM Details WHERE RunID = " & RunID
156:            rsPACLat.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

158:            While Not rsPACLat.EOF
160:                rsPACLat.Delete(AffectEnum.adAffectCurrent)
164:                rsPACLat.Update()
162:                rsPACLat.MoveNext()
                End While
            Else
166:            strSQL = "SELECT * FROM Details"
168:            rsPACLat.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            End If

            'get the segment conditions 
170:        strSQL = "SELECT * FROM Conditions WHERE InspectionID = " & mrsPACPInspections.Fields("InspectionID").Value.ToString

172:        rsLACP.Open(strSQL, mconPLACP, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

            'Insert Segment Details/Conditions 
            Dim sngtemp, sngFrameRate As Single

            ' A zero setting falls back to 29.97 frames per unit of Counter.
            sngFrameRate = My.Settings.FrameRate
            If sngFrameRate = 0 Then
                sngFrameRate = 29.97
            End If

174:        While Not (rsLACP.EOF)
                'Segment Info 
176:            rsPACLat.AddNew()

178:            rsPACLat.Fields("RunID").Value = lngPTRunID
180:            rsPACLat.Fields("Footage").Value = rsLACP.Fields("Distance").Value

                ' - Import Frame Numbers
                If GetRegValueM("ImportFrames", TypeCode.Boolean) AndAlso Not IsDBNull(rsLACP.Fields("Counter").Value) Then
                    sngtemp = rsLACP.Fields("Counter").Value
                    ' Frame is Counter times rate, e.g. 10 x 29.97 = 299.7.
                    rsPACLat.Fields("VideoFrameNumber").Value = sngtemp * sngFrameRate
                Else
                    ' With ImportFrames off or a null Counter the frame is stored as null.
                    rsPACLat.Fields("VideoFrameNumber").Value = DBNull.Value
                End If

                rsPACLat.Fields("ConditionCode").Value = UpgradeValue("ConditionCode", rsLACP.Fields(PACPFieldNormalize("PACP Code")).Value.ToString)

                rsPACLat.Fields("Continuous").Value = rsLACP.Fields("Continuous").Value
                rsPACLat.Fields("Dimension1").Value = rsLACP.Fields(PACPFieldNormalize("Value 1st Dimension")).Value
                rsPACLat.Fields("Dimension2").Value = rsLACP.Fields(PACPFieldNormalize("Value 2nd Dimension")).Value
                rsPACLat.Fields("Percentage").Value = rsLACP.Fields(PACPFieldNormalize("Value Percent")).Value
                ' Only a true Joint writes "J"; otherwise the field keeps the new row's default.
                If Not IsDBNull(rsLACP.Fields("Joint").Value) AndAlso rsLACP.Fields("Joint").Value Then
                    rsPACLat.Fields("Joint_Number").Value = "J"
                End If

                ' Reset first so that a null clock, which raises an error that is resumed, leaves
                ' 0 and nothing is written.
                lngValue = 0
                lngValue = rsLACP.Fields(PACPFieldNormalize("Clock At/From")).Value 'PACP clock cycle is one hour
                ' Clock values of 0 or less leave Position_From empty.
                If lngValue > 0 Then
                    rsPACLat.Fields("Position_From").Value = lngValue
                End If

                lngValue = 0
                lngValue = rsLACP.Fields(PACPFieldNormalize("Clock To")).Value 'PACP clock cycle is one hour
                If lngValue > 0 Then
                    rsPACLat.Fields("Position_To").Value = lngValue
                End If

                rsPACLat.Fields("Comment").Value = rsLACP.Fields("Remarks").Value

                ' The row is saved first because its DetailID is passed to the image import next.
                rsPACLat.Update()

                'Conditions 
                PLACPConditionImageImport(rsLACP, rsPACLat.Fields("DetailID").Value, lngPTRunID, False, mbolRelativePaths)

220:            rsLACP.MoveNext()

            End While

222:        rsPACLat.Close()
224:        rsLACP.Close()
        End If

        Exit Sub

VBErrorHandler:
        Select Case Err.Number
            Case 13
                'Ignore type mismatch
                Resume Next
            Case 3265
                'Ignore required field missing
                Resume Next
            Case 94

                Resume Next
            ' The pending Runs row is cancelled and the header is marked invalid, so this
            ' inspection gets no details or conditions.
            Case -2147217887
                'Ignore String contains imbeded primary and secondary filler characters - record already exists in database.
                mImportLog.WriteLine(Err.Description)
                mrsPTRuns.CancelUpdate()
                mbolInvalidHeader = True
                Resume Next
            Case Else

                Dim strMsg As String
                ' Erl reports the numeric line labels in this method.
                strMsg = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in ImportPACPSegment." & vbNewLine & "The error occurred at line: " & Erl()
                Select Case MessageBox.Show(strMsg, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Hand)
                    Case Windows.Forms.DialogResult.Abort
                        Exit Sub
                    Case Windows.Forms.DialogResult.Retry
                        ' Retry reruns the failing statement, so a lasting error prompts again.
                        Resume
                    Case Windows.Forms.DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select
    End Sub
#End Region '"PACP Importing"

#Region "LACP Importing"
    ''' <summary>
    ''' Imports every selected row of LACP_Inspections into Connections, using
    ''' Lateral_Segment_Reference, date and time to find an existing match.
    ''' </summary>
    Private Sub LACPStandaloneImport()
        Dim lngInspectionCounter As Long
        Dim lngInspectionID As Long
        Dim lngUniqueInspectionID As Long
        Dim strSQL As String

        ' - The below lines used to be a recordset.  For now, I will make it a string.
        Dim strInspectionDate As String
        Dim strManholeNumber As String
        Dim strImportLogLine As String
        Dim strInspectionTime As String

        ' - disregard imports for those LACP not selected
        Dim bSkipLACPimport As Boolean

        ' Any exception ends the whole lateral loop and is written to the log.
        Try
            mrsLACPInspections = New Recordset

            strSQL = "SELECT * FROM LACP_Inspections"
            mrsLACPInspections.Open(strSQL, mconPLACP, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

            ' - Link the Lateral Object and Point to their database tables
            strSQL = "SELECT * FROM Connections"
            mrsPTLatInspections = New Recordset
            mrsPTLatInspections.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

            ' - Loop through the Lateral Inspections
            While Not mrsLACPInspections.EOF
                ' Abort is checked once before each inspection.
                If mbolAbort = True Then Exit Sub
                lngInspectionCounter = lngInspectionCounter + 1
                lngInspectionID = mrsLACPInspections.Fields("InspectionID").Value

                ' - exclude LACP import in select inspections
                bSkipLACPimport = False
                ' An empty list imports every lateral; otherwise the ID must appear as "|id|", so
                ' 17 matches "|3|17|" but not "|170|".
                If LateralImportInspectionList <> "" Then
                    If InStr(LateralImportInspectionList, "|" & lngInspectionID & "|") = 0 Then
                        bSkipLACPimport = True
                    Else
                        bSkipLACPimport = False
                    End If
                End If

                If bSkipLACPimport = False AndAlso mcolLatLink.ContainsKey(lngInspectionID) Then
                    ' A lateral imported with its pipe above: its connection gets the conditions here
                    ' and is not looked up again as a duplicate.
                    mImportLog.WriteLine("• Lateral Inspection:  Lateral " & mrsLACPInspections.Fields("Lateral_Segment_Reference").Value.ToString() & " imported with its pipe")
                    ImportLatInspection(mcolLatLink(lngInspectionID))
                ElseIf bSkipLACPimport = False Then
                    'Get the inspection name to enter into the import log
                    strManholeNumber = mrsLACPInspections.Fields("Lateral_Segment_Reference").Value.ToString()
                    strInspectionDate = ""
                    strInspectionDate = mrsLACPInspections.Fields("Date").Value.ToString()
                    strInspectionTime = ""
                    strInspectionTime = mrsLACPInspections.Fields("Time").Value.ToString()
                    ' Result -1 means no match, 0 means keep the existing one, and any other value
                    ' is the ID to overwrite.
                    lngUniqueInspectionID = PTLatDuplicateFind(strManholeNumber, strInspectionDate, strInspectionTime)

                    'First check to see if the inspection already exists.
                    'If the inspection already exists, check with the user to make sure they want to over write 
                    'the current inspection with the selected inspection from the import list
                    'Or you could make them backup the existing inspection for safe keeping, by deleting it
                    'from the active inspection list, and then re-importing the wanted inspection
                    'But it's basically the same thing

                    'Check the database for a matching inspection
                    Select Case lngUniqueInspectionID
                        Case -1 'No match found, insert new inspection 
                            'Log the title of the current inspection
                            strImportLogLine = "┌New Lateral Inspection:  Lateral " & mstrUniqueInspectionName & " imported"
                            ' This second assignment replaces the first, so the log gets the "•"
                            ' line.
                            strImportLogLine = "• New Lateral Inspection:  Lateral " & mstrUniqueInspectionName & " imported"
                            mImportLog.WriteLine(strImportLogLine)

                            ImportLatInspection(-1)
                        Case 0 'Match found, don't overwrite current inspection
                            'Log the title of the current inspection
                            strImportLogLine = "┌Match Found:  Lateral " & mstrUniqueInspectionName & " already exists in the inspection collection; Segment skipped."
                            strImportLogLine = "• Match Found:  Lateral " & mstrUniqueInspectionName & " already exists in the inspection collection; Segment skipped."
                            mImportLog.WriteLine(strImportLogLine)
                            ' The blank line separates skipped entries in the log.
                            mImportLog.WriteLine()
                        Case Else 'Match found, overwrite current inspection
                            'Log the title of the current inspection
                            strImportLogLine = "┌Match Found:  Lateral " & mstrUniqueInspectionName & " already exists in the inspection collection; Imported inspection information will replace existing values."
                            strImportLogLine = "• Match Found:  Lateral " & mstrUniqueInspectionName & " already exists in the inspection collection; Imported inspection information will replace existing values."
                            mImportLog.WriteLine(strImportLogLine)
                            ImportLatInspection(lngUniqueInspectionID)
                    End Select
                End If
                ' The cursor advances for skipped inspections as well.
                mrsLACPInspections.MoveNext()
            End While
        Catch ex As Exception
            If mImportLog IsNot Nothing Then mImportLog.WriteLine(ex.Message)
        End Try
    End Sub
#End Region 'LACP Importing"

#Region "MACP Importing"
    ''' <summary>
    ''' Builds the Field_Name to label dictionary for one inspection type from the exchange file.
    ''' Versions up to 2.2 build nothing, and laterals also need 4.4 or later; in those cases the
    ''' dictionary is left as it was.
    ''' </summary>
    Private Sub CustomDictionaryBuild(ByVal InspType As InspectionTypes)
        ' - Copy over Custom Import code from PT to allow for custom fields whose labels can change
        Dim rs As Recordset
        Dim strSQL As String

        rs = New Recordset
        Try
            If msngNASSCOFileVersion > 2.2F Then

                Select Case InspType
                    ' - MACP/ManHole Custom Field Pre-processing
                    Case InspectionTypes.itManhole
                        strSQL = "SELECT * FROM MH_Custom_Labels"
                        rs.Open(strSQL, mconMACP, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

                        mdictCustomMACPFields = New Dictionary(Of String, String)

                        While Not rs.EOF
                            ' A blank or null label falls back to the field name, because
                            ' DBNull.ToString gives an empty string.
                            If rs.Fields("Label").Value.ToString.Length = 0 Then
                                ' A repeated Field_Name throws here, and the catch below leaves
                                ' the dictionary partly filled.
                                mdictCustomMACPFields.Add(rs.Fields("Field_Name").Value.ToString, rs.Fields("Field_Name").Value.ToString)
                            Else
                                mdictCustomMACPFields.Add(rs.Fields("Field_Name").Value.ToString, rs.Fields("Label").Value.ToString)
                            End If
                            rs.MoveNext()
                        End While

                        ' - Custom LACP Field Pre-processing
                    Case InspectionTypes.itLateral
                        If msngNASSCOFileVersion >= 4.4F Then
                            strSQL = "SELECT * FROM LACP_Custom_Labels"
                            rs.Open(strSQL, mconPLACP, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

                            mdictCustomLACPFields = New Dictionary(Of String, String)

                            While Not rs.EOF
                                If rs.Fields("Label").Value.ToString.Length = 0 Then
                                    mdictCustomLACPFields.Add(rs.Fields("Field_Name").Value.ToString, rs.Fields("Field_Name").Value.ToString)
                                Else
                                    mdictCustomLACPFields.Add(rs.Fields("Field_Name").Value.ToString, rs.Fields("Label").Value.ToString)
                                End If
                                rs.MoveNext()
                            End While
                        End If

                        ' - PACP Custom Field Pre-processing
                    Case InspectionTypes.itMainline
                        strSQL = "SELECT * FROM Custom_Labels"
                        rs.Open(strSQL, mconPLACP, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

                        mdictCustomPACPFields = New Dictionary(Of String, String)

                        While Not rs.EOF
                            If rs.Fields("Label").Value.ToString.Length = 0 Then
                                mdictCustomPACPFields.Add(rs.Fields("Field_Name").Value.ToString, rs.Fields("Field_Name").Value.ToString)
                            Else
                                mdictCustomPACPFields.Add(rs.Fields("Field_Name").Value.ToString, rs.Fields("Label").Value.ToString)
                            End If
                            rs.MoveNext()
                        End While

                End Select

                ' The lateral case below 4.4 never opens rs.
                If rs.State = ADOR.ObjectStateEnum.adStateOpen Then rs.Close()
                rs = Nothing
            End If

        Catch ex As Exception
            ' The exception is shown but not rethrown, so the caller carries on.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Imports all selected manhole inspections from MH_Inspections into Manholes. It writes a log
    ''' to "MACP Import.log" in the temp folder, then closes and clears the log writer at the end.
    ''' </summary>
    Public Sub MACPImport()
        On Error GoTo VBErrorHandler

        Dim lngInspectionCounter As Long
        Dim lngInspectionID As Long
        Dim lngUniqueInspectionID As Long
        Dim strSQL As String
        Dim strInspectionDate As String
        Dim strManholeNumber As String = ""
        Dim strImportLogLine As String
        Dim strInspectionTime As String
        Dim bSkipInspectionName As Boolean

100:    mstrImportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\MACP Import.log"
        mbMACPFile = True
        ' The import runs on the caller's thread; the worker carries CancelImport's request.
        mBGWImport = New System.ComponentModel.BackgroundWorker With {.WorkerSupportsCancellation = True, .WorkerReportsProgress = True}

105:    If Me.mImportLog Is Nothing Then
110:        mImportLog = New StreamWriter(mstrImportLogFilePath)
        End If

        ' - Incorporate Custom Import code from PT
        If MACPFileConnect(True) = True Then
            ' The destination is opened writable; if it cannot be opened the import stops here.
            If Not PTFileConnect(False) Then
                CloseConnections()
                mImportLog.Close()
                mImportLog = Nothing
                Exit Sub
            End If

            ' Labels must be loaded before any inspection is copied.
            CustomDictionaryBuild(InspectionTypes.itManhole)

            'Set and open the MACP Inspections recordset. This object is the default starting point for the exchange file in Version 2.x
115:        mrsMACPInspections = New Recordset

120:        strSQL = "SELECT * FROM MH_Inspections"
125:        mrsMACPInspections.Open(strSQL, mconMACP, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

            ' The static cursor counts every inspection, selected or not.
            mExchangeItemTotal = mrsMACPInspections.RecordCount ' - Progress bar measure in Maint Form

            strSQL = "SELECT * FROM Manholes"

            'Open the corresponding PT Inspections to bring them into this table
            mrsPTMHInspections = New Recordset

            mrsPTMHInspections.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

            'Loop through the inspections and import them into the active PT file.
130:        While Not (mrsMACPInspections.EOF)


            If mBGWImport.CancellationPending Then mbolAbort = True
135:            If mbolAbort Then
                    ' Leaving the loop still closes the connections and the log.
                    Exit While
                End If
140:            lngInspectionCounter = lngInspectionCounter + 1


145:            lngInspectionID = mrsMACPInspections.Fields("InspectionID").Value

                'Get the inspection name
150:            mstrInspectionName = mrsMACPInspections.Fields("Manhole_Number").Value.ToString

                'Get those inspection parts into distinct strings in order to perform a comparison for uniqueness
155:            strManholeNumber = mrsMACPInspections.Fields("Manhole_Number").Value.ToString

                bSkipInspectionName = False

                ' Same "|id|" format as the lateral list.
                If mstrInspectionList <> "" Then
                    If InStr(mstrInspectionList, "|" & mrsMACPInspections.Fields("InspectionID").Value.ToString & "|") = 0 Then
                        bSkipInspectionName = True
                    Else
                        bSkipInspectionName = False
                    End If
                End If

                ' Purpose is appended to the logged name unless it is "NOT KNOWN" in any case,
                ' e.g. "MH-12 Routine". The duplicate check below uses the manhole number alone.
                If bSkipInspectionName = False Then

160:                If Not IsDBNull(mrsMACPInspections.Fields("Purpose").Value) Then
165:                    If mrsMACPInspections.Fields("Purpose").Value.ToString().ToUpper() <> "NOT KNOWN" Then
170:                        mstrInspectionName = mstrInspectionName & " " & mrsMACPInspections.Fields("Purpose").Value.ToString()
                        End If
                    End If

                    'First check to see if the inspection already exists.
                    'If the inspection already exists, check with the user to make sure they want to over write 
                    'the current inspection with the selected inspection from the import list
                    'Or you could make them backup the existing inspection for safe keeping, by deleting it
                    'from the active inspection list, and then re-importing the wanted inspection
                    'But it's basically the same thing

                    'check the database for a matching inspection
175:                strInspectionDate = ""
180:                strInspectionDate = mrsMACPInspections.Fields("Date").Value.ToString
185:                strInspectionTime = ""
190:                strInspectionTime = mrsMACPInspections.Fields("Time").Value.ToString()
195:                lngUniqueInspectionID = PTDuplicateMHFind(strManholeNumber, strInspectionDate, strInspectionTime)


                    'Select statement to determine the results of that check
200:                Select Case lngUniqueInspectionID
                        Case -1 'No match found, insert new inspection 
                            'Log the title of the current inspection
205:                        strImportLogLine = "┌New Inspection:  Inspection " & mstrInspectionName & " imported"
210:                        mImportLog.WriteLine(strImportLogLine)

                            'Go insert the new MACP inspection information: Run info or Inspection info
                            'Then go immediately into looping through and inserting the details and then conditions for each inspection
215:                        ImportMHInspection(-1)
220:
                        ' These lines log mstrUniqueInspectionName, which this method does not
                        ' set.
                        Case 0 'Match found, don't overwrite current inspection
                            'Log the title of the current inspection
225:                        strImportLogLine = "┌Match Found:  Manhole " & mstrUniqueInspectionName & " already exists in the inspection collection; Segment skipped."
230:                        mImportLog.WriteLine(strImportLogLine)
235:                        mImportLog.WriteLine()
240:
                        Case Else 'Match found, overwrite current inspection
                            'Log the title of the current inspection
245:                        strImportLogLine = "┌Match Found:  Manhole " & mstrUniqueInspectionName & " already exists in the inspection collection; Imported inspection information will replace existing values."
250:                        mImportLog.WriteLine(strImportLogLine)

                            'Go update the existing Manhole/Inspection
255:                        ImportMHInspection(lngUniqueInspectionID)
                    End Select
                    'Go update the progress form that handles the buttons and condition bar
                    RaiseEvent InspectionImported(mstrUniqueInspectionName)
                Else
                    strImportLogLine = "Inspection Skipped:  An inspection " & mstrInspectionName & " was not imported due to it not being selected."
                    mImportLog.WriteLine(strImportLogLine)
                End If
                'Move to the next MACP inspection in the list from the exchange file
260:            mrsMACPInspections.MoveNext()
            End While
            'Once everything is done, close all ADODB_OLEDB connections, unlock the db and make sure it's fully closed.
            CloseConnections()
        Else 'MACP File Connection not found
            ' The log is still closed below when the file is missing.
            mImportLog.WriteLine("The MACP Exchange file does not exist.")
        End If


265:    mImportLog.Close()
270:    mImportLog = Nothing

        Exit Sub

VBErrorHandler:
275:    Select Case Err.Number
            Case 3265
                'Ignore required field missing
280:            Resume Next
            Case 94
                'Ignore invalid use of null
290:            Resume Next
            ' Error 35602 is resumed without a prompt.
            Case 35602
                'Ignore upgrade BLOB needed (this is handled elsewhere and the user isn't prompted if that occurs.)
300:            Resume Next
            Case Else
                Dim strMsg As String
                strMsg = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in MACPImport." & vbNewLine & "The error occurred at line: " & Erl()
                Select Case MessageBox.Show(strMsg, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Hand)
                    Case Windows.Forms.DialogResult.Abort
                        CloseConnections()
                        If mImportLog IsNot Nothing Then mImportLog.Close()
                        mImportLog = Nothing
                        Exit Sub
                    Case Windows.Forms.DialogResult.Retry
                        Resume
                    Case Windows.Forms.DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select
    End Sub
#End Region '"MACP Importing"

#Region "File Functions"
    ''' <summary>
    ''' Recordsets are closed before their connections. Resume Next lets one failed close, such as
    ''' an already closed recordset, not stop the rest.
    ''' </summary>
    Private Sub CloseConnections()
        On Error Resume Next
        'First, try to close the recordsets if they are still open
        'Then close the connection

        'Close the recordsets first to avoid locking!!!
        If mrsPTMHInspections IsNot Nothing Then
            mrsPTMHInspections.Close()
            mrsPTMHInspections = Nothing
        End If

        If mrsMACPInspections IsNot Nothing Then
            mrsMACPInspections.Close()
            mrsMACPInspections = Nothing
        End If

        If mrsLACPInspections IsNot Nothing Then
            mrsLACPInspections.Close()
            mrsLACPInspections = Nothing
        End If

        If mrsPACPInspections IsNot Nothing Then
            mrsPACPInspections.Close()
            mrsPACPInspections = Nothing
        End If

        If mrsPTLatInspections IsNot Nothing Then
            mrsPTLatInspections.Close()
            mrsPTLatInspections = Nothing
        End If

        If mrsPTRuns IsNot Nothing Then
            mrsPTRuns.Close()
            mrsPTRuns = Nothing
        End If

320:    If (mconPT IsNot Nothing) Then
            'Close the connection to the PT file.
322:        mconPT.Close()
            'Unlock the db, un-shared
            'Set the object to nothing.
324:        mconPT = Nothing
        End If

326:    If (mconMACP IsNot Nothing) Then
            'Close the connection to the MACP file.
328:        mconMACP.Close()
            'Unlock the MACP db
            'Set the object to nothing.
330:        mconMACP = Nothing
        End If

        If (mconPLACP IsNot Nothing) Then
            'Close the connection to the PLACP file
            mconPLACP.Close()
            'Unlock the PLACP db
            'Set the object to nothing.
            mconPLACP = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Prompts for a destination only when the stored path does not exist. If the dialog is
    ''' cancelled the path stays invalid, mbolAbort is set and False is returned.
    ''' </summary>
    Private Function PTFileConnect(ByVal readOnlyConnection As Boolean) As Boolean
        Dim fNew As Windows.Forms.OpenFileDialog

        'If PTFile exists, then go right into here
        If Not File.Exists(mstrPTFilePath) Then


            fNew = New Windows.Forms.OpenFileDialog
            'Make sure the filenames are valid 
            fNew.CheckFileExists = True

            'Would rather deal with handling the db file extentions myself. Lock out the ability to pick "Indiviual inspection files"

            If Not ScanMode Then
                ' .ptl files are offered only outside ScanMode.
                fNew.Filter = "LorriLia Data File (*.ptd;*.ptl)|*.ptd;*.ptl"
            Else
                fNew.Filter = "LorriLia Data File (*.ptd)|*.ptd"

            End If

            Dim strTitle As String
            If mbolExporting Then
                strTitle = "Select a LorriLia File you would like to export"
                fNew.Title = strTitle
                ' GetDirectoryName throws on an empty or invalid MRU path; this is ignored so the
                ' dialog opens at its default folder.
                Try
                    fNew.InitialDirectory = Path.GetDirectoryName(My.Settings.MRUFileMACP)
                Catch ex As Exception
                    'Ignore any exceptions
                End Try
                If fNew.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    'Get the file path, load it up in a recordset for copy and paste to the new database file (backing store)
                    mstrPTFilePath = fNew.FileName
                End If
            Else
                strTitle = "Select a LorriLia destination file you would like to target"
                fNew.Title = strTitle
                Try
                    fNew.InitialDirectory = Path.GetDirectoryName(My.Settings.MRUFilePLACP)
                Catch ex As Exception
                    'Ignore any exceptions
                End Try
                If fNew.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    'Get the file path, load it up in a recordset for copy and paste to the new database file (backing store)
                    mstrPTFilePath = fNew.FileName
                End If
            End If
        End If

        If File.Exists(mstrPTFilePath) Then
            My.Settings.MRUFileLorriLia = mstrPTFilePath
            ' Clears attributes such as read-only before opening the file for writing.
            File.SetAttributes(mstrPTFilePath, FileAttributes.Normal)
            mconPT = TempADODB_OLEDB_Connection(mstrPTFilePath, readOnlyConnection, True)
            ' A failed connection also sets abort, which the import loops check.
            mbolAbort = (mconPT Is Nothing)
        Else
            mbolAbort = True
        End If
        Return (Not mbolAbort)
    End Function
#End Region 'File Functions

End Class
End Namespace
