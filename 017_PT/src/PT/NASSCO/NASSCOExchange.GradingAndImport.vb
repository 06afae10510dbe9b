Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable





#Region "Grading Confirmation Methods"

    Private Function TempADODB_OLEDB_Connection(ByVal filepath As String, ByVal bReadOnly As Boolean, ByVal bLorriLia As Boolean) As ADODB.Connection
        Dim tempConnection As ADODB.Connection
        Dim provider As String
        Dim cError As COMException

        'Create Object
        tempConnection = New ADODB.Connection

        'Create and open the connection 
        'Try 32-bit connection first
        provider = "Microsoft.Jet.OLEDB.4.0"
        Try
            With tempConnection
                .Provider = provider
                .ConnectionString = "Data Source=" & filepath
                .Mode = ADODB.ConnectModeEnum.adModeReadWrite
                .Properties("Jet OLEDB:Database Password").Value = "DATABASE_PASSWORD"
                .Open()
            End With
        Catch COMex As COMException
            'The "COMException" handles that 32-bit provider isn't installed for Access 2007 (OLEDB.4.0).
            cError = COMex
            ' Only this error code falls back to the ACE provider. Any other open failure is shown
            ' to the user and returns Nothing.
            If cError.ErrorCode = -2146824582 Then
                'Try the Microsoft database engine OLEDB.12.0 (32/64 bit) for Access 2007/2010
                provider = "Microsoft.ACE.OLEDB.12.0"

                tempConnection.Provider = provider
                ' On the ACE retry, the password is set only for LorriLia files. The first attempt
                ' always sets it. If the retry Open fails, the exception is not caught here and
                ' reaches the caller.
                If bLorriLia Then 'File has a password on it
                    tempConnection.Properties("Jet OLEDB:Database Password").Value = "DATABASE_PASSWORD"
                End If
                tempConnection.Open()
            Else
                System.Windows.Forms.MessageBox.Show("Error opening database file " & filepath & ": " & cError.Message)

                tempConnection = Nothing
            End If
        End Try

        Return tempConnection
    End Function

    Public Function LorriLiaFileGrade() As Boolean
        Dim tempCon As ADODB.Connection
        Dim rs As ADOR.Recordset
        Dim objPACPGrade As PACPGrade
        Dim strSQL As String

        mbolAbort = False
        ' Connect to the LorriLia data file
        tempCon = TempADODB_OLEDB_Connection(mstrPTFilePath, False, True)
        If tempCon Is Nothing Then Return False

        ' Confirm that the grading fields exist in both the Runs and Details tables.
        GradingFieldConfirm(tempCon, True)

        ' Loop Runs table. Set grading properties (InspectionID, IsMetric), execute assessment for each segment.
        rs = New ADOR.Recordset
        strSQL = "SELECT * FROM Runs"
        rs.Open(strSQL, tempCon, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        'Create new grading object
        objPACPGrade = New PACPGrade

        With objPACPGrade
            .IncidentSourceFile(mstrPTFilePath, True)

            Do While Not rs.EOF
                If mbolAbort Then Exit Do

                ' Rows that already have an Overall_Rating are left alone unless regrading was
                ' requested.
                If IsDBNull(rs.Fields("Overall_Rating").Value) Or mbRegradeInspections = True Then
                    .InspectionID = CLng(rs.Fields("RunID").Value)
                    ' IsImperial takes precedence over IsMetric. If the row has neither column,
                    ' the class-wide metric setting applies.
                    If FieldExists(rs, "IsImperial") Then
                        .IsMetric = Not CType(rs.Fields("IsImperial").Value, Boolean)
                    ElseIf FieldExists(rs, "IsMetric") Then
                        .IsMetric = CType(rs.Fields("IsMetric").Value, Boolean)
                    Else
                        .IsMetric = mbIsMetric
                    End If
                    .WriteScores = True
                    .GradingCalc()
                End If

                ' Raised for every row, graded or not, so listeners can count progress over the
                ' whole Runs table.
                RaiseEvent InspectionGraded()
                rs.MoveNext()
            Loop

            rs.Close()

            ' Close connection
            .CloseConnection()
        End With

        'Destroy the object
        objPACPGrade = Nothing
        rs = Nothing

        ' Close the LorriLia data file connection
        tempCon.Close()
        tempCon = Nothing

        Return True
    End Function

    ''' <summary>
    ''' The percentage is count / total * 100, rounded by CInt to the nearest even value on ties.
    ''' For example, 1 of 8 gives 12.5, which reports 12. mExchangeItemTotal must be nonzero: a zero
    ''' total gives infinity or NaN, and CInt throws.
    ''' </summary>
    Private Sub IncrementProgress(ByVal bImport As Boolean)
        mExchangeItemCount += 1
        If bImport Then
            mBGWImport.ReportProgress(CInt(mExchangeItemCount / mExchangeItemTotal * 100))
        Else
            mBGWExport.ReportProgress(CInt(mExchangeItemCount / mExchangeItemTotal * 100))
        End If
    End Sub

    Private Sub GradingFieldConfirm(ByVal objCon As ADODB.Connection, ByVal bLorriLia As Boolean)
        Dim lngFieldCount As Long
        Dim rsTemp As ADOR.Recordset
        Dim lngError As Long
        Dim strTableName As String
        Dim strDetailTableName As String
        Dim strValueTest As String
        Dim bContinue As Boolean

        Dim catAdd As ADOX.Catalog
        Dim colAdd As ADOX.Column

        On Error GoTo ErrorHandler

        rsTemp = New ADOR.Recordset

        ' Confirm that the grading fields exist in both the inspection and condition tables. Create a column for each grade if needed.
        If bLorriLia Then
            strTableName = "Runs"
            strDetailTableName = "Details"
        Else
            strTableName = "Inspections"
            strDetailTableName = "Conditions"
        End If

        rsTemp.Open(strTableName, objCon, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        ' Confirm that the grading fields exist in the table.
        lngFieldCount = 1
        ' A missing column raises error 3265, which the handler turns into bContinue = True before
        ' resuming, so the loop stops at the first missing grading field. A null value raises
        ' error 94 and is resumed, so null data never counts as missing.
        Do

            strValueTest = rsTemp.Fields(GradeFieldTranslate(lngFieldCount, bLorriLia)).Value.ToString
            If bContinue Then Exit Do ' field does not exist in table, exit loop immediately, high performance

            lngFieldCount += 1
        Loop Until lngFieldCount > 24

        rsTemp.Close()

        rsTemp.Open(strDetailTableName, objCon, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        ' Confirm that the Structural_Score & O&M_Score field exists in the table.
        strValueTest = rsTemp.Fields("Structural_Score").Value.ToString
        strValueTest = rsTemp.Fields("O&M_Score").Value.ToString

        rsTemp.Close()
        rsTemp = Nothing

        ' One missing column from either table is enough to enter this block, which then appends
        ' all 24 grading columns and both score columns.
        If bContinue Then

            ' Create grading column
            catAdd = New ADOX.Catalog
            catAdd.ActiveConnection = objCon
            lngFieldCount = 1
            Do
                colAdd = New ADOX.Column
                With colAdd
                    .ParentCatalog = catAdd
                    .Name = GradeFieldTranslate(lngFieldCount, bLorriLia)

                    ' Column types follow the same numbering: 1-6, 9-14 and 17-22 are integers; 7,
                    ' 15 and 23 are text of at most 4 characters; 8, 16 and 24 are singles.
                    Select Case lngFieldCount
                        Case 1 To 6, 9 To 14, 17 To 22
                            .Type = ADOX.DataTypeEnum.adInteger
                        Case 7, 15, 23
                            .Type = ADOX.DataTypeEnum.adVarWChar
                            .DefinedSize = 4
                        Case 8, 16, 24
                            .Type = ADOX.DataTypeEnum.adSingle
                    End Select

                    .Properties("Jet OLEDB:Allow Zero Length").Value = True
                    .Properties("Nullable").Value = True
                End With
                catAdd.Tables(strTableName).Columns.Append(colAdd, ADOX.DataTypeEnum.adVarWChar)
                colAdd = Nothing

                lngFieldCount += 1
            Loop Until lngFieldCount > 24

            ' Create the Structural_Score & O&M_Score column
            For lngFieldCount = 1 To 2
                colAdd = New ADOX.Column
                With colAdd
                    .ParentCatalog = catAdd
                    Select Case lngFieldCount
                        Case 1
                            .Name = "Structural_Score"
                        Case 2
                            .Name = "O&M_Score"
                    End Select
                    .Type = ADOX.DataTypeEnum.adInteger
                    .Properties("Jet OLEDB:Allow Zero Length").Value = True
                    .Properties("Nullable").Value = True
                End With
                catAdd.Tables(strDetailTableName).Columns.Append(colAdd, ADOX.DataTypeEnum.adVarWChar)
                colAdd = Nothing
            Next
            colAdd = Nothing
            catAdd = Nothing

        End If

        If rsTemp IsNot Nothing Then
            If rsTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rsTemp.Close()
            rsTemp = Nothing
        End If


        Exit Sub

' Errors 94, 3265 and -2147217858 are expected while probing columns and resume silently. Any
' other error asks the user: Retry reruns the failing line, Ignore skips it, and Abort closes the
' recordset and leaves without adding columns.
ErrorHandler:

        lngError = Err.Number
        Select Case lngError
            Case 94 ' Invalid use of null
                Resume Next
            Case 3265 'Column "XXXXX" does not exist
                bContinue = True
                Resume Next
            Case -2147217858 'Query results cannot be updated
                Resume Next
            Case Else
                Select Case System.Windows.Forms.MessageBox.Show(Err.Description, ProcedureName, System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore, System.Windows.Forms.MessageBoxIcon.Error)
                    Case Windows.Forms.DialogResult.Retry
                        Resume 'Resume execution at the same line that caused the error.
                    Case Windows.Forms.DialogResult.Ignore
                        Resume Next 'Resume execution with the line after the one that caused the error
                    Case Else
                        If rsTemp IsNot Nothing Then
                            If rsTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rsTemp.Close()
                            rsTemp = Nothing
                        End If
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Maps field numbers 1-24 to column names in three blocks of eight (Structural, O&amp;M,
    ''' Overall): five grades, then Rating, Quick and Index. For example, 10 gives "O&amp;M Grade
    ''' 2", or "O&amp;M_Grade_2" for a LorriLia file. Any number outside 1-24 returns "".
    ''' </summary>
    Private Function GradeFieldTranslate(ByVal lngField As Long, ByVal bLorriLia As Boolean) As String
        GradeFieldTranslate = ""

        Select Case lngField
            Case 1 To 5
                GradeFieldTranslate = "Structural Grade " & CStr(lngField)
            Case 6
                GradeFieldTranslate = "Structural Rating"
            Case 7
                GradeFieldTranslate = "Structural Quick"
            Case 8
                GradeFieldTranslate = "Structural Index"
            Case 9 To 13
                GradeFieldTranslate = "O&M Grade " & CStr(lngField - 8)
            Case 14
                GradeFieldTranslate = "O&M Rating"
            Case 15
                GradeFieldTranslate = "O&M Quick"
            Case 16
                GradeFieldTranslate = "O&M Index"
            Case 17 To 21
                GradeFieldTranslate = "Overall Grade " & CStr(lngField - 16)
            Case 22
                GradeFieldTranslate = "Overall Rating"
            Case 23
                GradeFieldTranslate = "Overall Quick"
            Case 24
                GradeFieldTranslate = "Overall Index"
        End Select

        If bLorriLia Then
            GradeFieldTranslate = Replace(GradeFieldTranslate, " ", "_")
        End If
    End Function

    Private Function ProcedureName() As String
        ' Purpose: Returns the current procedure name from the error handler
        Dim stkX As StackFrame
        ' Frame 1 is the caller, so this returns the name of the method whose error handler called
        ' it. It does not return ProcedureName itself.
        stkX = New StackFrame(1)
        ProcedureName = stkX.GetMethod.Name

    End Function

#End Region


    Private Function GetExchangeVersion(ByVal bLorriLiaFile As Boolean, ByVal bMH As Boolean) As Single
        ' This function returns the version number of the exchange file.

        On Error GoTo ErrorHandler

        Dim rsExchange As ADOR.Recordset
        Dim sngVersion As Single 'Version of NASSCO file

        Dim strSQL As String

        rsExchange = New ADOR.Recordset

        ' Each combination of file type and manhole flag reads its version from a different table.
        ' For exchange files, the last row of the version table wins.
        If bLorriLiaFile = False And bMH = False Then
            strSQL = "SELECT * FROM PACP_Version"
            rsExchange.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            rsExchange.MoveLast()
            sngVersion = Val(rsExchange.Fields("Version").Value)
        ElseIf bLorriLiaFile = False And bMH = True Then
            strSQL = "SELECT * FROM MACP_Version"
            rsExchange.Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            rsExchange.MoveLast()
            sngVersion = Val(rsExchange.Fields("Version").Value)
        ElseIf bLorriLiaFile And bMH Then
            strSQL = "SELECT * FROM Variables WHERE VariableName = 'MACPMajorVersion'"
            rsExchange.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockReadOnly)

            rsExchange.MoveLast()
            If rsExchange.RecordCount > 0 Then
                sngVersion = rsExchange.Fields("VariableValue").Value

            Else
                ' A LorriLia file with no MACPMajorVersion row is treated as version 2.
                sngVersion = 2.0 ' Assume 2 is valid file version
            End If
        ElseIf bLorriLiaFile And bMH = False Then
            strSQL = "SELECT * FROM Variables WHERE VariableName = 'PACPMajorVersion'"
            rsExchange.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            If rsExchange.RecordCount > 0 Then
                sngVersion = CSng(rsExchange.Fields("VariableValue").Value)
            Else
                sngVersion = 2.0 ' Assume 2 is valid file version
            End If
        Else
            sngVersion = 0
        End If

        rsExchange.Close()
        rsExchange = Nothing

        Return sngVersion

ErrorHandler:

        Select Case Err.Number
            ' This error returns version 2 directly. Any other error is shown and execution
            ' continues, so the function can still return the version read so far, or 0.
            Case -2147217865
                Return 2.0
            Case Else
                MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in PACPMajorVersion at line " & Erl())
                Resume Next
        End Select

    End Function

    Public Function TemporaryExchangeFile(ByVal bMACP As Boolean, ByVal version As Single) As String
        'Copies an empty MACPExchange file or PACPExchange file to the temp directory, and returns a path to it.
        Dim destStr As String
        If bMACP Then
            destStr = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "MACPExchange_TEMP.mdb")
        Else
            destStr = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "PACPExchange_TEMP.mdb")
        End If

        Try
            ' Copy failures are ignored, and the path is returned even when no file was written
            ' there. An existing temp file with this name is overwritten.
            IO.File.Copy(EmptyExchangeFile(bMACP, version), destStr, True)
        Catch ex As Exception

        End Try

        Return destStr

    End Function


    Public Sub ValidatePT(ByVal bMACP As Boolean, ByVal version As Single)
        ' Determine whether the passed file contains all tables and fields.
        Dim PLACPTEMP As String
        Dim MACPTEMP As String
        PLACPTEMP = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "PTValidationPACP_TEMP.mdb")
        MACPTEMP = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "PTValidationMACP_TEMP.mdb")

        'Attempt to copy PACPExchange and MACPExchange to the temp directory. Both are empty databases with all the right tables.
        Try
            IO.File.Copy(EmptyExchangeFile(False, version), PLACPTEMP, True)
            IO.File.Copy(EmptyExchangeFile(True, version), MACPTEMP, True)
        Catch ex As Exception
            Exit Sub
        End Try


        ' From here on, the exchange paths point at the temp copies, and they stay that way after
        ' this call returns.
        mstrPLACPFilePath = PLACPTEMP
        mstrMACPFilePath = MACPTEMP

        ' The export fills the empty temp copy, then validation checks it against the matching
        ' inspection type.
        If bMACP Then

            'attempt MACPExport
            MACPExport()

            ValidateNASSCOFile(InspectionTypes.itManhole)
        Else

            'attempt PLACP export
            PLACPExport()

            ValidateNASSCOFile(InspectionTypes.itMainline)
        End If

    End Sub

    Public Sub PLACPImport()
        Dim lngResult As Long
        Dim lngCount As Long
        Dim lngLinkCount As Long

        Dim strSQL As String

        Dim strDestinationMH As String
        Dim strUpstreamMH As String
        Dim strDirection As String
        Dim strStartDate As String
        Dim strStartTime As String

        Dim pos As System.Collections.Generic.KeyValuePair(Of String, Long)

        Dim bSkipSegment As Boolean

        strUpstreamMH = ""
        strDestinationMH = ""
        strDirection = ""
        mstrImportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\PACP+LACP Import.log"
        mbMACPFile = False
        ' The import runs on the caller's thread; the worker carries CancelImport's request.
        mBGWImport = New BackgroundWorker With {.WorkerSupportsCancellation = True, .WorkerReportsProgress = True}

        ' The log is only reset when no writer is open. A writer still open from an earlier call
        ' keeps appending to its own file.
        If mImportLog Is Nothing Then
            Try
                If IO.File.Exists(mstrImportLogFilePath) Then
                    Try
                        IO.File.Delete(mstrImportLogFilePath)
                    Catch ex As Exception

                    End Try
                End If

                mImportLog = New IO.StreamWriter(mstrImportLogFilePath)
            Catch ex As Exception
                mImportLog = New IO.StreamWriter(IO.Stream.Null)
            End Try
        End If

        strSQL = "*** Begin Import Process " & Now() & vbCrLf
        strSQL = strSQL & "     Source: NASSCO Exchange File [" & mstrPLACPFilePath & "]" & vbCrLf
        strSQL = strSQL & "Destination: LorriLia Data File [" & mstrPTFilePath & "]"

        ' If the log file could not be created, the writer above discards what is written.
        mImportLog.WriteLine(strSQL)

        If PLACPFileConnect(True) Then

            'This dictionary is used for Upstream-Downstream link validation. It stores a list of all inspections and lateral observation
            'segments and their type.
            CustomDictionaryBuild(InspectionTypes.itMainline)
            CustomDictionaryBuild(InspectionTypes.itLateral)

            'This collection has a key made up of all the segment information in the PACP file. The value for each
            'item is the PLACPGrade object ID. If an item is found with a matching key already in the collection
            'then that item is skipped. If an item is merged then the value is used.
            mcolIDLink = New Dictionary(Of String, Long)
            mcolLatLink = New Dictionary(Of Long, Long)

            mrsPACPInspections = New ADOR.Recordset
            strSQL = "SELECT * FROM Inspections"
            mrsPACPInspections.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            If PTFileConnect(False) Then
                'get the runs table
                strSQL = "SELECT * FROM Runs"
                mrsPTRuns = New ADOR.Recordset
                mrsPTRuns.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

                ' Files older than 4.4 have no Connections table, so lateral inspections are
                ' neither opened nor imported for them.
                If msngNASSCOFileVersion >= 4.4F Then 'Connection Table introduced in v4.4.
                    'get the Lateral inspections table
                    strSQL = "SELECT * FROM Connections"
                    mrsPTLatInspections = New ADOR.Recordset()
                    Try
                        mrsPTLatInspections.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                    Catch ex As Exception
                        ' A failure to open Connections is only logged, and the mainline import
                        ' carries on.
                        mImportLog.WriteLine("Error opening LorriLia Connections table: " & ex.Message)
                    End Try

                End If

                Do Until mrsPACPInspections.EOF

                    If mBGWImport.CancellationPending Then mbolAbort = True
                    If mbolAbort Then Exit Do

                    lngCount += 1

                    Try
                        strUpstreamMH = mrsPACPInspections.Fields(PACPFieldNormalize("Upstream_MH")).Value.ToString
                        strDestinationMH = mrsPACPInspections.Fields(PACPFieldNormalize("Downstream_MH")).Value.ToString
                        strDirection = mrsPACPInspections.Fields(PACPFieldNormalize("Direction")).Value.ToString

                        mstrInspectionName = strUpstreamMH & "-" & strDestinationMH
                    Catch ex As Exception

                    End Try

                    bSkipSegment = False

                    If mstrInspectionList <> "" Then
                        ' only do the selected items
                        If InStr(mstrInspectionList, "|" & mrsPACPInspections.Fields("InspectionID").Value.ToString & "|") = 0 Then
                            ' skip
                            bSkipSegment = True
                        Else
                            ' include
                            bSkipSegment = False
                        End If
                    End If

                    If bSkipSegment Then
                        strSQL = "• Inspection Skipped:  An inspection " & mstrInspectionName & " was not imported due to it not being selected."
                        mImportLog.WriteLine(strSQL)
                    Else

                        ' A Purpose of "NOT KNOWN", in any letter case, is left out of the
                        ' inspection name.
                        If Not IsDBNull(mrsPACPInspections.Fields("Purpose").Value) Then
                            If mrsPACPInspections.Fields("Purpose").Value.ToString.ToUpper <> "NOT KNOWN" Then
                                mstrInspectionName = mstrInspectionName & " " & mrsPACPInspections.Fields("Purpose").Value.ToString
                            End If
                        End If


                        ' An unreadable Date or Time becomes an empty string and is still passed
                        ' to the duplicate lookup.
                        Try
                            strStartDate = CDate(mrsPACPInspections.Fields("Date").Value).Date.ToString("d")
                        Catch ex As Exception
                            strStartDate = ""
                        End Try

                        Try
                            strStartTime = CDate(mrsPACPInspections.Fields("Time").Value).TimeOfDay.ToString
                        Catch ex As Exception
                            strStartTime = ""
                        End Try

                        lngResult = PTDuplicateRunFind(strUpstreamMH, strDestinationMH, strStartDate, strStartTime, strDirection)

                        ' -1 means no matching run exists, so a new one is imported. 0 means the
                        ' segment is skipped. Any other value is the RunID whose values get
                        ' replaced.
                        Select Case lngResult
                            Case -1
                                strSQL = "• New Inspection:  Segment " & mstrInspectionName & " imported"
                                mImportLog.WriteLine(strSQL)
                                ImportPACPSegment(-1)
                            Case 0
                                strSQL = "• Match Found:  An inspection " & mstrUniqueInspectionName & " already exists in the inspection collection; Segment skipped."
                                mImportLog.WriteLine(strSQL)
                                mImportLog.WriteLine()
                            Case Else 'Is the runno
                                strSQL = "• Match Found:  An inspection " & mstrUniqueInspectionName & " already exists in the inspection collection; Imported inspection information will replace existing values."
                                mImportLog.WriteLine(strSQL)
                                ImportPACPSegment(lngResult)
                        End Select

                        ' Raised for new, skipped and replaced inspections, but not for ones left
                        ' out because they were not selected.
                        RaiseEvent InspectionImported(mstrUniqueInspectionName)

                    End If

                    mrsPACPInspections.MoveNext()
                Loop

                If FieldExists(mrsPTRuns, "Reverse_Setup_ID") Then

                    ' This code adds the upstream info to the reverse setup inspections.
                    For Each pos In mcolIDLink
                        lngLinkCount += 1
                        ' For example, "Reverse Setup Analysis: Inspection 3 of 10".
                        mstrStatus = "Reverse Setup Analysis: Inspection " & lngLinkCount & " of " & mcolIDLink.Count

                        ' Find needs at least one record. MoveFirst is also needed because Find
                        ' searches forward from the current row.
                        If mrsPTRuns.RecordCount <= 0 Then Exit For

                        mrsPTRuns.MoveFirst()

                        mrsPTRuns.Find("RunID = " & pos.Value.ToString, 0, ADOR.SearchDirectionEnum.adSearchForward)

                        ' When the RunID is not found, this link is skipped.
                        If mrsPTRuns.EOF Then GoTo ContinueForeach


                        If Not IsDBNull(mrsPTRuns.Fields("Reverse_Setup_ID").Value) Then

                            ' A positive Reverse_Setup_ID holds the partner's exchange InspectionID;
                            ' when that inspection was imported too, it is replaced with the
                            ' partner's RunID and saved. A zero or negative value is cleared to null.
                            If CLng(mrsPTRuns.Fields("Reverse_Setup_ID").Value) > 0 Then

                                If mcolIDLink.ContainsKey("PACPID" & mrsPTRuns.Fields("Reverse_Setup_ID").Value.ToString) Then
                                    mrsPTRuns.Fields("Reverse_Setup_ID").Value = mcolIDLink("PACPID" & mrsPTRuns.Fields("Reverse_Setup_ID").Value.ToString)

                                    mrsPTRuns.Update()
                                End If

                            Else

                                mrsPTRuns.Fields("Reverse_Setup_ID").Value = System.DBNull.Value

                            End If
                        End If
ContinueForeach:
                    Next

                End If

                'Code to import LACP lateral observations.
                If msngNASSCOFileVersion >= 4.4F Then
                    LACPStandaloneImport()
                End If

                mcolIDLink = Nothing
            End If
        End If

        ' InspectionsExchanged is raised only after the log closes without error. It reports
        ' whether the import was aborted.
        Try
            mImportLog.WriteLine("***  End Import Process " & Now() & vbCrLf)

            mImportLog.Close()

            RaiseEvent InspectionsExchanged(PACPorLACP_DBPath, mbolAbort)
        Catch ex As Exception

        End Try
        ' Cleared so the next import starts a fresh log file.
        mImportLog = Nothing

        ' Runs even when either file failed to connect.
        CloseConnections()

    End Sub

End Class


End Namespace
