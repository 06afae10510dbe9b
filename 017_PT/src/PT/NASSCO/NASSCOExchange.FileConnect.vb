' Connects this class to the PACP/LACP and MACP exchange databases, checks continuous defect codes
' in the PT run data before export, and empties exported inspection records. The two connect
' functions store an ADO connection in a class field (mconPLACP or mconMACP). They record the file
' version in msngNASSCOFileVersion. The clearing routines then query those fields, so a successful
' connect call has to come first. Validation reads runs and details through mconPT and filters
' them by mstrInspectionList. Clearing deletes the child rows first and then resets the parent row
' in place, using ADOX column metadata to decide what each field can be reset to.
Imports System.io
Imports System.IO.Ports
Imports System.runtime.InteropServices.Marshal
Imports C1.Win.C1Command
Imports PT.NASSCO.NassEDB
Imports System.Reflection
Imports System.Data.SqlClient
Imports ADOR
Imports ADOX


Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable

#Region " Member Declarations "

#End Region

#Region " Connector Session Methods "

#Region " Database Handling Method "

    ''' <summary>
    ''' Returns True after confirming the PACP/LACP file exists, opening mconPLACP on it and
    ''' test-opening each exchange table. Returns False when the file is missing, after telling the
    ''' user and blanking mstrPLACPFilePath. There is no error handler here, so an error from a
    ''' table open goes back to the caller instead of producing False.
    ''' </summary>
    Private Function PLACPFileConnect(ByVal bReadOnly As Boolean) As Boolean

        'Performs the connection to the PACP/LACP Exchange File as specified by the user.

        If File.Exists(mstrPLACPFilePath) Then

            ' bReadOnly is passed through so the connection mode agrees with the cursor and lock
            ' types chosen for each table below.
            mconPLACP = TempADODB_OLEDB_Connection(mstrPLACPFilePath, bReadOnly, False)

            'Read the PACP/LACP version
            'provided from the source file.
            msngNASSCOFileVersion = GetExchangeVersion(False, False)

            ' Lateral tables are opened only for version 4.4 and later. A 4.3 file, for example,
            ' goes straight to the mainline Inspections and Conditions tables, so it never has to
            ' contain LACP_Inspections or LACP_Conditions.
            If msngNASSCOFileVersion >= 4.4 Then

                'Open a static version of the database for CUD.
                Dim srsLACPInspections As New ADOR.Recordset
                Dim strSQL As String
                strSQL = "SELECT * FROM LACP_Inspections"


                ' Read-only sessions get a static, read-only cursor and writable sessions get a
                ' keyset cursor with pessimistic locking; the same pairing is used for every table
                ' opened in the two connect functions.
                If bReadOnly Then
                    srsLACPInspections.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                Else
                    srsLACPInspections.Open(strSQL, mconPLACP, _
                            ADOR.CursorTypeEnum.adOpenKeyset, _
                            ADOR.LockTypeEnum.adLockPessimistic)
                End If


                ' The recordset is closed without reading a row. Opening it only proves the table
                ' can be queried in the requested mode before the connection is reported as ready.
                srsLACPInspections.Close()

                'Open a static version of the database for CUD
                strSQL = "SELECT * FROM LACP_Conditions"
                Dim srsLACPConditions As New ADOR.Recordset

                If bReadOnly Then
                    srsLACPConditions.Open(strSQL, mconPLACP, _
                        ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                Else
                    srsLACPConditions.Open(strSQL, mconPLACP, _
                            ADOR.CursorTypeEnum.adOpenKeyset, _
                            ADOR.LockTypeEnum.adLockPessimistic)
                End If

                srsLACPConditions.Close()

            End If

            'Open a static version of the database for CUD.
            Dim rsPLACPInspections As New ADOR.Recordset
            Dim sql As String
            sql = "SELECT * FROM Inspections"


            If bReadOnly Then
                rsPLACPInspections.Open(sql, mconPLACP, _
                    ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsPLACPInspections.Open(sql, mconPLACP, _
                        ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)
            End If

            rsPLACPInspections.Close()

            'Open a static version of the database for CUD
            sql = "SELECT * FROM Conditions"
            Dim rsPLACPConditions As New ADOR.Recordset

            If bReadOnly Then
                rsPLACPConditions.Open(sql, mconPLACP, _
                    ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsPLACPConditions.Open(sql, mconPLACP, _
                        ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)
            End If

            rsPLACPConditions.Close()
            rsPLACPConditions = Nothing

            'Add this file to our Most Recently Used list.
            My.Settings.MRUFilePLACP = mstrPLACPFilePath

            ' This point is reached only after every test open succeeded: four tables for version
            ' 4.4 and later, two otherwise.
            Return True

        Else

            Dim strErrorMsg As String
            strErrorMsg = "The PACP/LACP specified exchange database does not exist: " & ControlChars.NewLine & ControlChars.NewLine & mstrPLACPFilePath

            MessageBox.Show(strErrorMsg, "File Not Found", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Blanking the path means the failed location is not kept as the current PACP/LACP
            ' file.
            mstrPLACPFilePath = ""
            Return False

        End If

    End Function

    ''' <summary>
    ''' Returns True when the MACP file exists, its tables open, and its recorded version is listed
    ''' or the user agrees to continue. Returns False when the file is missing or the user declines
    ''' an unlisted version. The result is assigned to the function name, so it is decided before
    ''' the manifest recordset is closed.
    ''' </summary>
    Private Function MACPFileConnect(ByVal bReadOnly As Boolean) As Boolean

        'Performs the connection to the MACP Exchange File as specified by the user.

        mconMACP = New ADODB.Connection

        If File.Exists(mstrMACPFilePath) Then

            ' For writable sessions the file's attributes are reset to Normal, which removes a
            ' read-only attribute before the file is opened for writing.
            If bReadOnly = False Then
                'Ensure the file to be written to can be written to.
                File.SetAttributes(mstrMACPFilePath, FileAttributes.Normal)
            End If

            mconMACP = TempADODB_OLEDB_Connection(mstrMACPFilePath, bReadOnly, False)

            Dim sql As String
            sql = "SELECT * FROM MH_Inspections"

            Dim rsMACPMHInspections As New ADOR.Recordset

            'Open a static version of the database for CUD.
            If bReadOnly Then
                rsMACPMHInspections.Open(sql, mconMACP, _
                   ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsMACPMHInspections.Open(sql, mconMACP, _
                        ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)
            End If

            rsMACPMHInspections.Close()

            'Open a static version of the database for CUD
            sql = "SELECT * FROM MH_Conditions"
            Dim rsMACPConditions As New ADOR.Recordset

            If bReadOnly Then
                rsMACPConditions.Open(sql, mconMACP, _
                    ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsMACPConditions.Open(sql, mconMACP, _
                        ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)
            End If

            rsMACPConditions.Close()
            rsMACPConditions = Nothing

            'Add this file to our Most Recently Used list.
            My.Settings.MRUFileMACP = mstrMACPFilePath

            ' MACP_Version is read from the exchange file itself, and its last row is taken as the
            ' version in force.
            Dim rsExchgManifest As ADOR.Recordset

            'Determine what version of NASSCO Exchange to use.
            sql = "SELECT * FROM MACP_Version"
            rsExchgManifest = New ADOR.Recordset

            If bReadOnly Then
                rsExchgManifest.Open(sql, mconMACP, _
                    ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsExchgManifest.Open(sql, mconMACP, _
                        ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)
            End If

            ' MoveLast expects MACP_Version to hold at least one row; no ORDER BY is given, so
            ' "last" is whatever order the provider returns.
            rsExchgManifest.MoveLast()
            ' Val reads the leading number of the Version text, so "4.4" gives 4.4 and text with
            ' no leading digits gives 0, which falls into the prompt branch below. The file
            ' version and the export target receive the same value.
            msngNASSCOFileVersion = Val(rsExchgManifest.Fields("Version").Value)
            ExportVersionTarget = Val(rsExchgManifest.Fields("Version").Value)

            ' ###### VERSION CONTROL SECTION

            Select Case ExportVersionTarget

                ' Only these four values are accepted without asking; a file reporting 5, for
                ' example, goes to the prompt.
                Case 6, 4.4, 4.3, 4.2

                    MACPFileConnect = True

                Case Else

                    Dim sMsg As String
                    sMsg = "The file [" & mstrMACPFilePath & "] is version " & rsExchgManifest.Fields("Version").Value.ToString
                    sMsg += ", which is not a supported export target.  Updates to this structure have been issued by NASSCO"
                    sMsg += " and may cause unexpected behavior or errors while exporting.  "
                    sMsg += ControlChars.NewLine & ControlChars.NewLine
                    sMsg += "Would you like to attempt the export anyway?"

                    Dim intRtn As Integer = MessageBox.Show(sMsg, "MACP Version Unsupported", MessageBoxButtons.YesNo)

                    ' Yes lets the export proceed against an unlisted structure. Any other answer
                    ' returns False, while the connection opened above remains assigned to
                    ' mconMACP.
                    If intRtn = Windows.Forms.DialogResult.Yes Then
                        MACPFileConnect = True
                    Else
                        MACPFileConnect = False
                    End If

            End Select

            ' ###################################

            rsExchgManifest.Close()
            rsExchgManifest = Nothing

        Else

            'The MACP file does not exist.

            Dim strErrorMsg As String

            ' An empty path gets its own message, so the user can tell "nothing chosen" apart from
            ' "chosen file not found".
            If mstrMACPFilePath.Length > 0 Then
                strErrorMsg = "The MACP Exchange file [" & mstrMACPFilePath & "] does not exist."
            Else
                strErrorMsg = "No MACP Exchange file specified."
            End If

            MsgBox(strErrorMsg, MsgBoxStyle.Critical, "Invalid NASSCO Exchange File")

            mstrMACPFilePath = ""
            MACPFileConnect = False

        End If

    End Function

#End Region

#Region " Data Validation Methods "

    ''' <summary>
    ''' Returns True when every run selected for export has each Start continuous code matched by a
    ''' Finish code, and False otherwise. Runs and their details are read through mconPT with
    ''' static, read-only cursors.
    ''' </summary>
    Private Function ValidatePTContinuous(ByVal PTConnection As ADODB.Connection) As Boolean

        Dim rs As ADOR.Recordset
        Dim rsPTDetails As ADOR.Recordset
        Dim sql As String
        Dim col As Collection
        Dim strKey As String
        Dim lngInspectionID As Long
        Dim strInspectionDesc As String
        Dim strStartKey As String
        Dim strRemoveKey As String
        Dim strError As String
        Dim IncludeInspection As Boolean
        Dim UserAbort As Boolean

        ' Unstructured handling is used because a Finish code without a Start is detected as an
        ' error raised by Collection.Remove. The numeric statement labels are what Erl reports in
        ' the default message.
        On Error GoTo ErrorHandler

        'Loop through each run.
100:    sql = "SELECT * FROM Runs"

102:    rs = New ADOR.Recordset
104:    rs.Open(sql, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

106:    Do While Not rs.EOF

            'Gather the necessary information about the inspection.
108:        lngInspectionID = rs.Fields("RunID").Value
            ' Builds the run description as upstream and downstream manhole joined by a dash, used
            ' only in messages.
            strInspectionDesc = rs.Fields("Upstream_MH").Value.ToString & "-" & rs.Fields("Downstream_MH").Value.ToString

            'Only validate the inspection if it is in our export list.
            If mstrInspectionList = "" Then
                IncludeInspection = True
            Else
                ' The export list wraps each ID in pipes. With a list of "|12|40|", run 40 is
                ' included but run 4 is not, because "|4|" does not occur in it.
                IncludeInspection = mstrInspectionList.Contains("|" & lngInspectionID & "|")
            End If

            ' Runs outside the list are skipped and cannot make the result False. In the first
            ' pass below, a repeated Start value in one run makes Collection.Add raise a
            ' duplicate-key error, which goes to the default handler rather than the error 5 case.
            If IncludeInspection Then

110:            sql = "SELECT * FROM Details WHERE RunID = " & lngInspectionID

112:            rsPTDetails = New ADOR.Recordset
114:            rsPTDetails.Open(sql, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

116:            col = New Collection

                'First pass:  Collect all continuous start defects.
118:            Do While Not rsPTDetails.EOF

                    'Only operate on Continuous Code Details.
120:                If Not IsDBNull(rsPTDetails.Fields("Continuous").Value) Then

122:                    strKey = rsPTDetails.Fields("Continuous").Value.ToString.ToUpper

                        'Only process the Start Continuous codes.
124:                    If Left(strKey, 1) = "S" Then
126:                        strStartKey = rsPTDetails.Fields("DetailID").Value.ToString & ";"
128:                        strStartKey = strStartKey & rsPTDetails.Fields("ConditionCode").Value.ToString & ";"
130:                        strStartKey = strStartKey & strKey

132:                        col.Add(strStartKey, strKey, , )
                        End If

                    End If

134:                rsPTDetails.MoveNext()

                Loop

                'Second pass:  Remove all start defects that have a finish defect.
136:            If rsPTDetails.RecordCount > 0 Then
138:                rsPTDetails.MoveFirst()
                End If

140:            Do While Not rsPTDetails.EOF

                    'Only operate on Continuous Code Details.
142:                If Not IsDBNull(rsPTDetails.Fields("Continuous").Value) Then

144:                    strKey = rsPTDetails.Fields("Continuous").Value.ToString.ToUpper

                        'Only process the Finish Continuous codes.
146:                    If Left(strKey, 1) = "F" Then
148:                        strRemoveKey = Replace(strKey, "F", "S")
150:                        col.Remove(strRemoveKey)
                        End If

                    End If

152:                rsPTDetails.MoveNext()

                Loop

                ' At this point the first pass has added one entry per Start code, keyed by the
                ' upper-cased Continuous value (for example "S01"). The second pass has removed
                ' the key formed by changing F to S ("F01" becomes "S01"). Replace changes every F
                ' in the value, not just the first letter.
                rsPTDetails.Close()

                'If there are any remaining values in the 
                'collection here, these codes are invalid.
154:            If col.Count > 0 Then

                    ' Any entries left over are Start codes with no matching Finish. The message
                    ' names the run but not the individual code.
                    strError = "Inspection [" & strInspectionDesc & "] contains a Starting Continuous Defect Code"
                    strError = strError & " that does not have a corresponding Finish Continuous Defect Code."

                    strError = strError & ControlChars.NewLine & ControlChars.NewLine

                    strError = strError & "This condition must be resolved before Inspection data can be exported."

                    MessageBox.Show(strError, "Validation Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)

156:                UserAbort = True
                    ' The detail loops have already ended, so Exit Do leaves the Runs loop, and no
                    ' later run is checked after the first unmatched Start.
                    Exit Do

                End If

            End If

158:        rs.MoveNext()

        Loop

160:    ValidatePTContinuous = Not UserAbort

162:    rs.Close()
164:    rs = Nothing

168:    rsPTDetails = Nothing

        ' Exit Function keeps normal completion from running into the handler.
        Exit Function

ErrorHandler:

        ' Select the Error Handling Option
        Select Case Err.Number
            ' Error 5 is what Collection.Remove raises for a key that is not present, meaning a
            ' Finish code with no earlier Start in the same run. Resume Next continues with the
            ' following detail and later runs, so more messages can appear, but the final result
            ' is already False.
            Case 5
                strError = "Inspection [" & strInspectionDesc & "] contains the Finish Continuous Defect Code "
                strError = strError & rsPTDetails.Fields("ConditionCode").Value.ToString
                strError = strError & " [" & strKey & "].  "
                strError = strError & ControlChars.NewLine & "The corresponding Start Continuous Defect is missing."

                strError = strError & ControlChars.NewLine & ControlChars.NewLine

                strError = strError & "This must condition must be resolved before inspection data can be exported."

                MsgBox(strError, MsgBoxStyle.Exclamation, "Validation Failed")
                UserAbort = True
                Resume Next
        End Select

        ' Default Error Handling
        strError = "Error " & Err.Number & ": " & Err.Description
        strError = strError & ControlChars.NewLine & "in NASSCOExchange.ValidatePTContinuous."
        ' Erl gives the most recent numeric label executed, so the message points at the failing
        ' statement; for example, 114 means the Details open failed.
        strError = strError & ControlChars.NewLine & "The error occurred at line: " & Erl()

        ' Display the Error to the User
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        ' Abort closes any open recordset and leaves with the function's default result False.
        ' Retry re-executes the failing statement, and Ignore continues after it.
        Select Case MessageBox.Show(strError, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            Case System.Windows.Forms.DialogResult.Abort
                If Not rsPTDetails Is Nothing AndAlso rsPTDetails.State <> ADOR.ObjectStateEnum.adStateClosed Then rsPTDetails.Close()
                If Not rs Is Nothing AndAlso rs.State <> ADOR.ObjectStateEnum.adStateClosed Then rs.Close()
                Exit Function
            Case System.Windows.Forms.DialogResult.Retry
                Resume
            Case System.Windows.Forms.DialogResult.Ignore
                Resume Next
        End Select

    End Function

#End Region

#Region " Data Maintenance Methods "

    ''' <summary>
    ''' Empties one inspection in the mainline tables (bLateral False) or the lateral tables
    ''' (bLateral True): it deletes the inspection's condition rows, then resets the inspection
    ''' row's fields while keeping the row itself. Nothing is changed unless exactly one inspection
    ''' row matches InspectionID.
    ''' </summary>
    Private Sub PLACPInspectionClear(ByVal InspectionID As Long, ByVal bLateral As Boolean)

        'Clears all conditions associated with the specified InspectionID.
        Dim rsInspections As ADOR.Recordset
        Dim rsConditions As ADOR.Recordset
        Dim sql As String

        Dim strTableI As String
        Dim strTableC As String

        If bLateral Then
            strTableI = "LACP_Inspections"
            strTableC = "LACP_Conditions"
        Else
            strTableI = "Inspections"
            strTableC = "Conditions"
        End If

        sql = "SELECT * FROM " & strTableI & " WHERE InspectionID = " & InspectionID
        rsInspections = New ADOR.Recordset
        rsInspections.Open(sql, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, _
                ADOR.LockTypeEnum.adLockPessimistic)

        ' No matching row, or a duplicated ID, skips all clearing; the recordset is still closed
        ' below.
        If rsInspections.RecordCount = 1 Then

            sql = "SELECT * FROM " & strTableC & " WHERE InspectionID = " & InspectionID
            rsConditions = New ADOR.Recordset

            'First, do a blocked delete on the Conditions table.
            Try
                ' Each condition row is deleted in turn and the deletions are committed with
                ' UpdateBatch. Any error here is shown to the user, and the inspection fields are
                ' still cleared afterwards.
                rsConditions.Open(sql, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)

                Do While Not rsConditions.EOF
                    rsConditions.Delete(ADOR.AffectEnum.adAffectCurrent)
                    rsConditions.MoveNext()
                Loop

                rsConditions.UpdateBatch(ADOR.AffectEnum.adAffectAll)
                rsConditions.Close()
                rsConditions = Nothing

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error Clearing Inspection Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            'Now delete each field in the Inspections record except for the ID.
            Dim catDatabase As ADOX.Catalog
            catDatabase = New ADOX.Catalog

            ' The catalog uses the inspection recordset's connection, so column metadata comes
            ' from the same file being edited.
            catDatabase.ActiveConnection = rsInspections.ActiveConnection

            Try

                Dim prpForeign As Boolean
                Dim prpNullable As Boolean
                Dim prpZeroLength As Boolean

                'Loop through all fields in order to retrieve metadata properties.
                For Each fldIn As ADOR.Field In rsInspections.Fields

                    ' The flags are reset for each field, so a failed property lookup leaves that
                    ' field treated as not nullable, not zero-length and not in a foreign key,
                    ' instead of inheriting the previous field's values.
                    prpNullable = False
                    prpZeroLength = False
                    prpForeign = False

                    Try
                        prpNullable = catDatabase.Tables(strTableI).Columns(fldIn.Name).Properties("Nullable").Value
                    Catch ex2 As Exception

                    End Try

                    Try
                        prpZeroLength = catDatabase.Tables(strTableI).Columns(fldIn.Name).Properties("Jet OLEDB:Allow Zero Length").Value
                    Catch ex2 As Exception

                    End Try

                    'Check to see if a key exists on the field; if so, do not clear.
                    'Applied primarily to inspectionID, commentID.
                    Try

                        ' Only foreign keys are examined, and column names are compared without
                        ' regard to case. A field found in any foreign key keeps its value.
                        For Each ky As ADOX.Key In catDatabase.Tables(strTableI).Keys
                            If ky.Type = ADOX.KeyTypeEnum.adKeyForeign Then
                                For Each col As ADOX.Column In ky.Columns
                                    If col.Name.ToUpper = fldIn.Name.ToUpper Then
                                        prpForeign = True
                                        Exit For
                                    End If
                                Next
                                If prpForeign Then Exit For
                            End If
                        Next

                    Catch ex2 As Exception

                    End Try

                    'We do not want to forcibly clear the time here --
                    'this is universal externally; neither is it appropriate to clear the
                    'inspectionid
                    Select Case fldIn.Name

                        ' Date, Time and InspectionID keep their values so the emptied row stays
                        ' identifiable.
                        Case "Date", "Time", "InspectionID"

                        Case Else
                            ' Worked cases: a Boolean column becomes False, a nullable column
                            ' becomes Null, and a required text column that allows zero length
                            ' becomes "". A required column that allows neither keeps its old
                            ' value.
                            If prpForeign = False Then
                                If fldIn.Type <> ADOR.DataTypeEnum.adBoolean Then
                                    If prpNullable Then
                                        fldIn.Value = DBNull.Value
                                    ElseIf prpZeroLength Then
                                        fldIn.Value = ""
                                    End If
                                Else
                                    fldIn.Value = False
                                End If
                            End If
                    End Select

                Next

                ' One Update writes every field change for the single row; a COM error from it or
                ' from any assignment above is shown to the user.
                rsInspections.Update()

            Catch ex As System.Runtime.InteropServices.COMException

                MessageBox.Show(ex.Message, "Error Clearing Inspection Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally

                ' The catalog is detached from the shared connection whether or not clearing
                ' succeeded.
                catDatabase.ActiveConnection = Nothing
                catDatabase = Nothing

            End Try

        End If

        ' Any error raised while closing is ignored, so clearing never fails at this step.
        Try
            rsInspections.Close()
        Catch ex As Exception

        End Try


        rsInspections = Nothing

        'NOTE:  Inspection is not cleared.

    End Sub

    ''' <summary>
    ''' For exactly one MH_Inspections row, deletes its MH_Conditions and MH_Connections rows, then
    ''' resets the row's fields by the same metadata rules as PLACPInspectionClear.
    ''' </summary>
    Private Sub MACPInspectionClear(ByVal InspectionID As Long)

        'Clears all conditions associated with the specified InspectionID.
        Dim rsInspections As ADOR.Recordset
        Dim rsConditions As ADOR.Recordset
        Dim rsMHConnections As ADOR.Recordset

        Dim sql As String

        sql = "SELECT * FROM MH_Inspections WHERE InspectionID = " & InspectionID
        rsInspections = New ADOR.Recordset
        rsInspections.Open(sql, mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, _
                ADOR.LockTypeEnum.adLockPessimistic)

        If rsInspections.RecordCount = 1 Then

            sql = "SELECT * FROM MH_Conditions WHERE InspectionID = " & InspectionID
            rsConditions = New ADOR.Recordset

            'First, do a blocked delete on the Conditions table.
            Try
                rsConditions.Open(sql, mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)

                Do While Not rsConditions.EOF
                    rsConditions.Delete(ADOR.AffectEnum.adAffectCurrent)
                    rsConditions.MoveNext()
                Loop

                rsConditions.UpdateBatch(ADOR.AffectEnum.adAffectAll)
                rsConditions.Close()
                rsConditions = Nothing

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error Clearing Inspection Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            sql = "SELECT * FROM MH_Connections WHERE InspectionID = " & InspectionID
            rsMHConnections = New ADOR.Recordset

            'Second, do a blocked delete on the MH_Connections table.
            Try
                ' Connections are deleted in their own Try block, so a failure while deleting
                ' conditions does not prevent this step.
                rsMHConnections.Open(sql, mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)

                Do While Not rsMHConnections.EOF
                    rsMHConnections.Delete(ADOR.AffectEnum.adAffectCurrent)
                    rsMHConnections.MoveNext()
                Loop

                rsMHConnections.UpdateBatch(ADOR.AffectEnum.adAffectAll)
                rsMHConnections.Close()
                rsMHConnections = Nothing

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error Clearing MH Connection Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            'Now delete each field in the Inspections record except for the ID.
            Dim catDatabase As ADOX.Catalog
            catDatabase = New ADOX.Catalog

            catDatabase.ActiveConnection = rsInspections.ActiveConnection

            Try

                Dim prpForeign As Boolean
                Dim prpNullable As Boolean
                Dim prpZeroLength As Boolean

                'Loop through all fields in order to retrieve metadata properties.
                For Each fldIn As ADOR.Field In rsInspections.Fields

                    prpNullable = False
                    prpZeroLength = False
                    prpForeign = False

                    Try
                        prpNullable = catDatabase.Tables("MH_Inspections").Columns(fldIn.Name).Properties("Nullable").Value
                    Catch ex2 As Exception

                    End Try

                    Try
                        prpZeroLength = catDatabase.Tables("MH_Inspections").Columns(fldIn.Name).Properties("Jet OLEDB:Allow Zero Length").Value
                    Catch ex2 As Exception

                    End Try

                    'Check to see if a key exists on the field; if so, do not clear.
                    'Applied primarily to inspectionID, commentID.
                    Try

                        For Each ky As ADOX.Key In catDatabase.Tables("MH_Inspections").Keys
                            If ky.Type = ADOX.KeyTypeEnum.adKeyForeign Then
                                For Each col As ADOX.Column In ky.Columns
                                    If col.Name.ToUpper = fldIn.Name.ToUpper Then
                                        prpForeign = True
                                        Exit For
                                    End If
                                Next
                                If prpForeign Then Exit For
                            End If
                        Next

                    Catch ex2 As Exception

                    End Try

                    'Do not clear identifying table fields or commentid/inspectionid.
                    Select Case fldIn.Name

                        ' Manhole_Number is kept in addition to Date, Time and InspectionID.
                        Case "Manhole_Number", "Date", "Time", "InspectionID"
                        Case Else

                            If prpForeign = False Then

                                If fldIn.Type <> ADOR.DataTypeEnum.adBoolean Then

                                    If prpNullable Then
                                        fldIn.Value = DBNull.Value
                                    ElseIf prpZeroLength Then
                                        fldIn.Value = ""
                                    End If

                                Else

                                    fldIn.Value = False

                                End If

                            End If
                    End Select

                Next

                rsInspections.Update()

            Catch ex As System.Runtime.InteropServices.COMException

                ' A pending edit is cancelled after a COM failure, so the row's partial changes
                ' are discarded before the recordset is closed.
                If rsInspections.EditMode <> ADOR.EditModeEnum.adEditNone Then rsInspections.CancelUpdate()
                MessageBox.Show(ex.Message, "Error Clearing Inspection Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally

                catDatabase.ActiveConnection = Nothing
                catDatabase = Nothing

            End Try

        End If

        ' This Close is not wrapped in a Try block, so an error from it reaches the caller.
        rsInspections.Close()

        rsInspections = Nothing

        'NOTE:  Inspection is not cleared.

    End Sub

#End Region

#End Region


End Class
End Namespace
