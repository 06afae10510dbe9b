' Validates PACP and LACP pipe inspections from a source database in two passes. The procedural
' pass checks each inspection's header and incidents in place. The structural pass copies each
' inspection into a destination database, logging values that are too long and writes that fail as
' structural problems. Both passes handle the mainlines first, validating each mainline's laterals
' right after it, and then run a last pass over laterals whose mainline cannot be found. They
' share the source connection, the LorriLia and version flags, and per-pass progress counters and
' current inspection name and type fields, which are set before each validator call. Progress
' totals are fixed before any inspection is visited.
#Region "imports"
Imports VB = Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.IO
Imports System.Drawing

#End Region ' imports

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
    Implements IDisposable

#Region "Events"

    ''' <summary>
    ''' Raised without arguments at the end of the procedural pass when WarningLevelCheck has left
    ''' mbNonComplianceInvalid set; in this file the structural pass never raises it.
    ''' </summary>
    Public Event InvalidSourceDetected As InvalidSourceDetectedEventHandler
    ''' <summary>
    ''' Raised at the end of the procedural pass when mbNonComplianceWarning is set; it can fire
    ''' together with InvalidSourceDetected, since the two flags are tested independently.
    ''' </summary>
    Public Event NonCompliantSourceDetected As NonCompliantSourceDetectedEventHandler
    ''' <summary>
    ''' Raised with the inspection's display name after each mainline or lateral is processed; a
    ''' mainline's laterals raise it before the mainline itself does.
    ''' </summary>
    Public Event InspectionAnalyzed As InspectionAnalyzedEventHandler

#End Region ' Events

#Region "Declarations"

#End Region ' Declarations

#Region "Thread Procedures"

    ''' <summary>
    ''' Procedural pass: it counts the work, then validates the header and incidents of every scoped
    ''' mainline and of the laterals tied to it, and finally handles laterals with no reachable
    ''' mainline. Each inspection raises InspectionAnalyzed and advances progress. Units come from
    ''' each row's IsImperial field and are stored in mbIsMetric before the incident call that takes
    ''' them.
    ''' </summary>
    Private Sub BGValidateNASSCOPipeProcedural()
        Dim lngInspectionID As Int64
        ' Set True once reading IsImperial from a mainline fails; from then on, every later
        ' mainline in this run is treated as imperial without reading the field.
        Dim lbSuccess As Boolean

        'logic file variables
        Dim rsInspections As ADOR.Recordset
        Dim rsRunsConns As ADOR.Recordset
        Dim rsLACP_Inspections As ADOR.Recordset
        Dim strSqlRS As String
        Dim ex As Exception
        Dim rsInspIDCheck As ADOR.Recordset

        ' Assigns rather than appends, so each run starts the procedural log with only its
        ' heading.
        mstrValidationLogProc = _
            "...::: PACP·LACP Procedural Validation :::..." & vbCrLf
        ' The logic file connection is opened on demand for the validation version and reused by
        ' every incident check in this pass.
        If mconLogic Is Nothing Then
            LogicFileConnect(msngValidationMajorVersion)
        End If

        rsInspections = New ADOR.Recordset
        rsLACP_Inspections = New ADOR.Recordset
        ' ScopeQuery decides which mainlines are validated; the same recordset supplies both the
        ' mainline count and the main loop.
        strSqlRS = ScopeQuery(InspectionTypes.itMainline)

        rsInspections.Open(strSqlRS, mconSource, _
            ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        ' RecordCount gives a real count here because the cursor is static; the mainline count
        ' starts the progress total.
        mValidationItemTotalProc = rsInspections.RecordCount
        ' Laterals are counted only for sources above 4.2: a 4.2 source adds nothing, while a 4.3
        ' source adds its Connections or LACP_Inspections row count.
        If msngSourceMajorVersion > 4.2F Then
            If mbValidateLorriLia Then
                rsLACP_Inspections.Open("Connections", mconSource, _
                ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsLACP_Inspections.Open("LACP_Inspections", mconSource, _
                    ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            End If
            mValidationItemTotalProc = _
                mValidationItemTotalProc + rsLACP_Inspections.RecordCount
            rsLACP_Inspections.Close()
        End If
        ' LorriLia sources count Details rows linked to a run or connection. Other sources count
        ' Conditions, plus LACP_Conditions above 4.2. Example: 10 mainlines, 4 laterals, 50
        ' conditions and 8 lateral conditions give a total of 72.
        rsRunsConns = New ADOR.Recordset
        If mbValidateLorriLia Then
            strSqlRS = "SELECT * FROM Details WHERE (RunID > 0 OR ConnectionID > 0)"
            rsRunsConns.Open(strSqlRS, mconSource, _
               ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            mValidationItemTotalProc = _
                mValidationItemTotalProc + 1 * rsRunsConns.RecordCount
            rsRunsConns.Close()
        Else
            rsRunsConns.Open("Conditions", mconSource, _
               ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            mValidationItemTotalProc = _
                mValidationItemTotalProc + 1 * rsRunsConns.RecordCount
            rsRunsConns.Close()
            If msngSourceMajorVersion > 4.2F Then
                rsRunsConns.Open("LACP_Conditions", mconSource, _
                   ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                mValidationItemTotalProc = _
                    mValidationItemTotalProc + 1 * rsRunsConns.RecordCount
                rsRunsConns.Close()
            End If
        End If
        ' Keeps the total at least 1, so an empty source still has a nonzero total; the running
        ' count restarts at zero for each run.
        If mValidationItemTotalProc = 0 Then mValidationItemTotalProc = 1
        mValidationItemCountProc = 0

        ' The whole validation, including the warning check and the source events, happens only
        ' while the mainline recordset is open.
        If rsInspections.State = ADODB.ObjectStateEnum.adStateOpen Then
            Do Until rsInspections.EOF = True

                mCurrentInspectionTypeProc = InspectionTypes.itMainline
                mCurrentInspectionNameProc = NASSCOInspectionName(rsInspections, InspectionTypes.itMainline)
                If mbValidateLorriLia Then
                    ' LorriLia mainlines are keyed by RunID and other sources by InspectionID;
                    ' this key goes to header and incident validation and to the lateral lookup
                    ' below.
                    lngInspectionID = rsInspections.Fields("RunID").Value
                Else
                    lngInspectionID = rsInspections.Fields("InspectionID").Value
                End If

                If lbSuccess Then
                    mbIsMetric = False
                Else
                    Try
                        ' IsImperial True means not metric; a null or missing field goes to the
                        ' Catch, which also sets lbSuccess for the rest of the run.
                        mbIsMetric = Not CBool(rsInspections.Fields("IsImperial").Value)
                    Catch ex
                        lbSuccess = True
                        mbIsMetric = False
                    End Try

                End If
                ' Header first, then incidents; mbIsMetric must already hold this mainline's units
                ' because the incident check takes it as an argument.
                Call ValidateNASSCOPipeHeaderProcedural(mconSource, lngInspectionID)

                Call ValidateNASSCOIncidentsProc(mconSource, mconLogic, lngInspectionID, mbIsMetric)

                ' Laterals belonging to this mainline are validated right after it. LorriLia links
                ' them through RunsConns, other sources through LACP_Inspections.PACPInspectionID.
                If msngSourceMajorVersion > 4.2F Then
                    If mbValidateLorriLia Then
                        strSqlRS = "SELECT * FROM RunsConns, Connections " & _
                           "WHERE RunID = " & lngInspectionID
                        strSqlRS = strSqlRS & _
                            " AND RunsConns.ConnectionID = Connections.ConnectionID"
                    Else
                        strSqlRS = "SELECT * FROM LACP_Inspections " & _
                            "WHERE PACPInspectionID = " & lngInspectionID
                    End If

                    ' The same recordset object is reopened for each mainline and closed after its
                    ' laterals, so it is closed again before the next mainline reopens it.
                    rsLACP_Inspections.Open(strSqlRS, mconSource, _
                        ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                    mCurrentInspectionTypeProc = InspectionTypes.itLateral
                    Do Until rsLACP_Inspections.EOF
                        mCurrentInspectionNameProc = _
                            NASSCOInspectionName(rsLACP_Inspections, InspectionTypes.itLateral)
                        ' A missing or unreadable IsImperial here is treated as imperial.
                        Try
                            mbIsMetric = Not CBool(rsLACP_Inspections.Fields("IsImperial").Value)
                        Catch ex
                            mbIsMetric = False
                        End Try
                        ' LorriLia rows come from a join of RunsConns and Connections, so the key
                        ' is read with its table prefix to pick the Connections column.
                        If mbValidateLorriLia Then
                            Call ValidateNASSCOPipeHeaderProcedural(mconSource, _
                                 rsLACP_Inspections.Fields("Connections.ConnectionID").Value)

                            Call ValidateNASSCOIncidentsProc(mconSource, mconLogic, _
                                   rsLACP_Inspections.Fields("Connections.ConnectionID").Value, mbIsMetric)
                        Else
                            Call ValidateNASSCOPipeHeaderProcedural(mconSource, _
                                rsLACP_Inspections.Fields("InspectionID").Value)

                            Call ValidateNASSCOIncidentsProc(mconSource, mconLogic, _
                                   rsLACP_Inspections.Fields("InspectionID").Value, mbIsMetric)

                        End If

                        ' Each lateral counts as one progress item, matching the lateral rows
                        ' added to the total.
                        RaiseEvent InspectionAnalyzed(mCurrentInspectionNameProc)
                        Call IncrementProgressProc()

                        rsLACP_Inspections.MoveNext()
                    Loop
                    rsLACP_Inspections.Close()
                End If
                ' The lateral loop overwrote the current name, so the mainline's name is built
                ' again before its own event.
                mCurrentInspectionNameProc = NASSCOInspectionName(rsInspections, InspectionTypes.itMainline)
                RaiseEvent InspectionAnalyzed(mCurrentInspectionNameProc)

                ' Cancellation is checked once per mainline, after its laterals; Exit Do ends only
                ' the mainline loop, so the orphan-lateral pass below still starts.
                If mBGWValidateNASSCOProc.CancellationPending Then
                    mbAbort = True
                    Exit Do
                End If

                Call IncrementProgressProc()

                rsInspections.MoveNext()
            Loop
            ' Orphan-lateral pass: it picks up laterals that none of the mainlines above reached.
            If msngSourceMajorVersion > 4.2F Then

                mCurrentInspectionTypeProc = InspectionTypes.itLateral
                ' Find laterals not in runsconns by mainline
                If mbValidateLorriLia Then
                    ' LorriLia orphans are connections that appear in no RunsConns row.
                    strSqlRS = "SELECT * FROM Connections WHERE NOT " & _
                        "Connections.ConnectionID IN " & _
                        "(SELECT DISTINCT ConnectionID FROM RunsConns) "
                    ' A fresh recordset is used because the earlier one was closed after counting.
                    rsRunsConns = New ADOR.Recordset
                    rsRunsConns.Open(strSqlRS, mconSource, _
                           ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    Do Until rsRunsConns.EOF

                        mCurrentInspectionNameProc = _
                          NASSCOInspectionName(rsRunsConns, InspectionTypes.itLateral)
                        Try
                            mbIsMetric = Not CBool(rsRunsConns.Fields("IsImperial").Value)
                        Catch ex
                            ' Assigning Nothing to a Boolean gives False, so an unreadable
                            ' IsImperial is taken as imperial.
                            mbIsMetric = Nothing
                        End Try

                        Call ValidateNASSCOPipeHeaderProcedural(mconSource, _
                          rsRunsConns.Fields("ConnectionID").Value)

                        Call ValidateNASSCOIncidentsProc(mconSource, mconLogic, _
                            rsRunsConns.Fields("ConnectionID").Value, mbIsMetric)
                        RaiseEvent InspectionAnalyzed(mCurrentInspectionNameProc)
                        Call IncrementProgressProc()

                        rsRunsConns.MoveNext()
                    Loop
                    rsRunsConns.Close()
                Else
                    rsLACP_Inspections.Open("LACP_Inspections", mconSource, _
                        ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    Do Until rsLACP_Inspections.EOF
                        ' I'm rewriting this fix from 4.2 to 4.3 because
                        ' I dont think the data is represented correctly
                        Dim CheckSuccess As Boolean = False
                        ' A lateral is orphaned when PACPInspectionID is null, zero or negative,
                        ' or names an InspectionID with no Inspections row. Example:
                        ' PACPInspectionID 17 with no Inspections row 17 is validated here; if row
                        ' 17 exists, the lateral is skipped.
                        If IsDBNull(rsLACP_Inspections.Fields("PACPInspectionID").Value) _
                            Then
                            CheckSuccess = True
                        ElseIf CLng(rsLACP_Inspections.Fields("PACPInspectionID").Value) <= 0 _
                             Then
                            CheckSuccess = True
                        Else
                            strSqlRS = "SELECT * FROM Inspections WHERE " & _
                            "InspectionID = " & _
                           rsLACP_Inspections.Fields("PACPInspectionID").Value.ToString

                            rsInspIDCheck = New ADOR.Recordset
                            rsInspIDCheck.Open(strSqlRS, mconSource, _
                            ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockPessimistic)
                            ' The static cursor makes RecordCount exact, so zero means no matching
                            ' mainline row.
                            If rsInspIDCheck.RecordCount = 0 Then
                                CheckSuccess = True

                            End If
                            rsInspIDCheck.Close()
                        End If

                        ' Orphans get the same header, incident, event and progress steps as the
                        ' laterals handled under a mainline.
                        If CheckSuccess Then
                            mCurrentInspectionNameProc = _
                                NASSCOInspectionName(rsLACP_Inspections, InspectionTypes.itLateral)
                            mbIsMetric = Not CBool(rsLACP_Inspections.Fields("IsImperial").Value)

                            Call ValidateNASSCOPipeHeaderProcedural(mconSource, _
                                 rsLACP_Inspections.Fields("InspectionID").Value)

                            Call ValidateNASSCOIncidentsProc(mconSource, mconLogic, _
                                rsLACP_Inspections.Fields("InspectionID").Value, mbIsMetric)
                            RaiseEvent InspectionAnalyzed(mCurrentInspectionNameProc)
                            Call IncrementProgressProc()
                        End If
                        ' Cancellation is checked after every LACP row, including rows skipped
                        ' because they are not orphans.
                        If mBGWValidateNASSCOProc.CancellationPending Then
                            mbAbort = True
                            Exit Do
                        End If
                        rsLACP_Inspections.MoveNext()
                    Loop

                End If

                ' Closing is guarded because the LorriLia branch never opens this recordset here.
                If rsLACP_Inspections.State = ADOR.ObjectStateEnum.adStateOpen Then rsLACP_Inspections.Close()

                rsLACP_Inspections = Nothing
            End If
            ' The mainline recordset is closed only at the end, after the orphan pass, because it
            ' stays open for the whole loop.
            If rsInspections.State = ADOR.ObjectStateEnum.adStateOpen Then rsInspections.Close()
            rsInspections = Nothing

            ' WarningLevelCheck runs after all inspections, and its two flags then decide which
            ' source events fire.
            Call WarningLevelCheck()
            If mbNonComplianceInvalid Then
                RaiseEvent InvalidSourceDetected()
            End If

            If mbNonComplianceWarning Then
                RaiseEvent NonCompliantSourceDetected()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Structural pass: each scoped source mainline is copied into the destination Inspections
    ''' table field by field, its incidents are validated against the source and destination keys,
    ''' and its laterals are written under it. A final orphan-lateral pass follows. Problems are
    ''' logged through LogDataProblem and ErrorTranslate rather than stopping the pass. The
    ''' destination connection is opened at the start and closed at the end.
    ''' </summary>
    Private Sub BGValidateNASSCOPipeStructural()
        Dim lngInpectionIDSource As Int64
        Dim lngInpectionIDDest As Int64
        ' First records whether this call opened the destination; later it is reused for the
        ' outcome of each mainline write.
        Dim lbSuccess As Boolean
        Dim strERRMsg As String
        Dim strTargetImport As String = ""
        Dim lbRetry As Boolean
        Dim strSqlRS As String
        Dim strTargetDB As String
        Dim fld As ADOR.Field
        Dim rsSource As ADOR.Recordset
        Dim rsDest As ADOR.Recordset
        Dim rsRunsConns As ADOR.Recordset
        Dim rsLACP_Inspections As ADOR.Recordset
        Dim strDestFieldName As String

        Dim lstFields As New List(Of String)

        mstrValidationLogStruct = _
            "...::: PACP·LACP Structural Validation :::..." & vbCrLf
        'destination connection
        If mconDest Is Nothing Then
            ' The destination connection uses the shared provider and the target file for the
            ' validation version, opened read-write.
            mconDest = New ADODB.Connection
            With mconDest
                .Provider = mProvider
                strTargetDB = ValidationTargetPath(False, msngValidationMajorVersion)
                ' If the target file is missing, mconDest stays Nothing and lbSuccess stays False,
                ' so the pass does nothing and shows no message.
                If File.Exists(strTargetDB) Then
                    .ConnectionString = "Data Source=" & strTargetDB
                    .Mode = ADODB.ConnectModeEnum.adModeReadWrite
                    Try
                        .Open()
                        lbSuccess = True
                    Catch ex As Exception
                        ' An open failure is shown in a message box and the pass is skipped.
                        System.Windows.Forms.MessageBox.Show(ex.Message, "Error opening DB connection")
                        mconDest = Nothing
                    End Try
                Else
                    mconDest = Nothing
                    lbSuccess = False
                End If
            End With
        End If

        ' The body runs only when this call opened the destination; an mconDest that already
        ' exists leaves lbSuccess False.
        If lbSuccess Then
            Try
                rsSource = New ADOR.Recordset
                rsDest = New ADOR.Recordset

                rsLACP_Inspections = New ADOR.Recordset
                rsRunsConns = New ADOR.Recordset

                strSqlRS = ScopeQuery(InspectionTypes.itMainline)

                rsSource.Open(strSqlRS, mconSource, _
                    ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                ' A keyset, pessimistic destination recordset lets AddNew and Update write new
                ' inspection rows.
                rsDest.Open("Inspections", mconDest, _
                    ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                mValidationItemTotalStruct = rsSource.RecordCount

                ' Laterals are counted only when both the source and the validation target are
                ' above 4.2, the same condition ValidateLaterals uses before it writes any.
                If msngValidationMajorVersion > 4.2F And msngSourceMajorVersion > 4.2F Then
                    If mbValidateLorriLia Then
                        rsLACP_Inspections.Open("Connections", mconSource, _
                        ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    Else
                        rsLACP_Inspections.Open("LACP_Inspections", mconSource, _
                            ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    End If
                    mValidationItemTotalStruct = _
                        mValidationItemTotalStruct + rsLACP_Inspections.RecordCount
                    rsLACP_Inspections.Close()

                End If
                rsRunsConns = New ADOR.Recordset
                If mbValidateLorriLia Then
                    rsRunsConns.Open("SELECT * FROM Details WHERE " & _
                        "(RunID > 0 OR ConnectionID > 0)", mconSource, ADOR.CursorTypeEnum.adOpenStatic, _
                    ADOR.LockTypeEnum.adLockReadOnly)
                    mValidationItemTotalStruct = mValidationItemTotalStruct + rsRunsConns.RecordCount
                    rsRunsConns.Close()
                Else
                    rsRunsConns.Open("Conditions", mconSource, ADOR.CursorTypeEnum.adOpenStatic, _
                        ADOR.LockTypeEnum.adLockReadOnly)
                    mValidationItemTotalStruct = mValidationItemTotalStruct + rsRunsConns.RecordCount
                    rsRunsConns.Close()
                    If msngValidationMajorVersion > 4.2F And msngSourceMajorVersion > 4.2F Then
                        rsRunsConns.Open("LACP_Conditions", mconSource, ADOR.CursorTypeEnum.adOpenStatic, _
                            ADOR.LockTypeEnum.adLockReadOnly)

                        mValidationItemTotalStruct = mValidationItemTotalStruct + rsRunsConns.RecordCount

                        rsRunsConns.Close()
                    End If

                End If
                ' Keeps the total at least 1 so an empty source still has a nonzero total.
                If mValidationItemTotalStruct = 0 Then mValidationItemTotalStruct = 1
                mValidationItemCountStruct = 0

                If rsSource.State = ADODB.ObjectStateEnum.adStateOpen And _
                    rsDest.State = ADODB.ObjectStateEnum.adStateOpen Then
                    Do Until rsSource.EOF = True
                        mCurrentInspectionTypeStruct = InspectionTypes.itMainline
                        mCurrentInspectionNameStruct = NASSCOInspectionName(rsSource, InspectionTypes.itMainline)

                        If mbValidateLorriLia Then
                            lngInpectionIDSource = rsSource.Fields("RunID").Value
                        Else
                            lngInpectionIDSource = rsSource.Fields("InspectionID").Value
                        End If

                        ' AddNew starts a destination row, and the InspectionID read straight
                        ' after is passed on as the destination parent key for incidents and
                        ' laterals.
                        rsDest.AddNew()
                        lngInpectionIDDest = rsDest.Fields("InspectionID").Value

                        'Get the field names from the source recordset
                        For Each fld In rsSource.Fields
                            If Not lstFields.Contains(fld.Name) Then
                                Try
                                    If mbValidateLorriLia Then

                                        strDestFieldName = NASSCOFieldName(fld.Name)
                                        If FieldExists(rsDest, strDestFieldName) Then
                                            ' Empty LorriLia values are skipped, so the
                                            ' destination field keeps its default.
                                            If fld.Value.ToString.Length > 0 Then
                                                If FieldIsText(rsDest.Fields(strDestFieldName)) Then
                                                    ' A text value longer than the field's DefinedSize
                                                    ' is logged and not assigned; for example, 60
                                                    ' characters for a 50-character field. The row is
                                                    ' still written without that value.
                                                    If rsDest.Fields(strDestFieldName).DefinedSize < _
                                                        fld.Value.ToString.Length Then
                                                        strERRMsg = _
                                                            "The field [" & strDestFieldName & _
                                                       "] is limited to " & rsDest.Fields(strDestFieldName).DefinedSize & " characters.  "

                                                        strERRMsg = strERRMsg & _
                                                            "The value """ & fld.Value.ToString & """ is too long."
                                                        Call LogDataProblem(mCurrentInspectionNameStruct, _
                                                            strERRMsg, DataProblem.dpStructural, False, _
                                                            mCurrentInspectionTypeStruct, lngInpectionIDSource)
                                                    Else
                                                        rsDest.Fields(strDestFieldName).Value = _
                                                            fld.Value
                                                    End If
                                                Else
                                                    ' Non-text values are assigned directly; a value the
                                                    ' field cannot take raises and is handled by the
                                                    ' Catch below.
                                                    rsDest.Fields(strDestFieldName).Value = _
                                                        fld.Value
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Non-LorriLia field names are normalized for the target
                                        ' version. InspectionID is never overwritten, so the
                                        ' destination keeps the key it assigned on AddNew.
                                        strDestFieldName = NASSCOFieldNameNormalize(fld.Name, msngValidationMajorVersion)
                                        'don't update the inspectionID field
                                        If strDestFieldName.ToUpper <> "INSPECTIONID" Then
                                            'check to see if the field name exists in the dest table
                                            If FieldExists(rsDest, strDestFieldName) Then
                                                'transfer value of the field
                                                rsDest.Fields(strDestFieldName).Value _
                                                    = fld.Value
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A field that cannot be assigned is logged and the loop moves
                                    ' on to the next field, so one bad value does not lose the
                                    ' whole row.
                                    Call LogDataProblem(mCurrentInspectionNameStruct, _
                                        "The value of field [" & fld.Name & "] could not be transferred: " & ex.Message, _
                                        DataProblem.dpStructural, False, _
                                        mCurrentInspectionTypeStruct, lngInpectionIDSource)
                                End Try

                            End If
                        Next
                        ' Update is retried while ErrorTranslate leaves lbRetry True after
                        ' handling the error. When it gives up, the edit is cancelled and the
                        ' destination ID becomes 0, which incident and lateral validation then
                        ' receive.
                        lbSuccess = True
                        lbRetry = True
                        Do
                            Try
                                'write inspection record to Edit Set database
                                rsDest.Update()
                                lbRetry = False
                            Catch ex As Exception
                                strERRMsg = ex.Message
                                ErrorTranslate(mCurrentInspectionNameStruct, strERRMsg, _
                                    rsDest, lbRetry, InspectionTypes.itMainline, lngInpectionIDSource)
                                If Not lbRetry Then
                                    lbSuccess = False
                                    lngInpectionIDDest = 0
                                    rsDest.CancelUpdate()
                                End If
                            End Try
                        Loop Until Not lbRetry
                        ' Incidents are validated only after the mainline write; then the laterals
                        ' linked to the mainline's source key are written under its destination
                        ' key.
                        Call ValidateNASSCOIncidentsStruct( _
                         InspectionTypes.itMainline, _
                             lngInpectionIDSource, _
                             lngInpectionIDDest)
                        ValidateLaterals(lngInpectionIDSource, lngInpectionIDDest)
                        ' Pumps pending Windows messages once per mainline.
                        Call System.Windows.Forms.Application.DoEvents()

                        ' ValidateLaterals changed the current type and name to a lateral's, so
                        ' both are restored before the mainline's event.
                        mCurrentInspectionTypeStruct = InspectionTypes.itMainline
                        mCurrentInspectionNameStruct = NASSCOInspectionName(rsSource, InspectionTypes.itMainline)
                        RaiseEvent InspectionAnalyzed(mCurrentInspectionNameStruct)

                        ' A cancelled mainline is not counted in progress because the increment
                        ' comes after this check.
                        If mBGWValidateNASSCOStruct.CancellationPending Then
                            mbAbort = True
                            Exit Do
                        End If

                        Call IncrementProgressStruct()
                        rsSource.MoveNext()

                    Loop
                    ' Source and destination ID 0 switch ValidateLaterals to its orphan pass. It
                    ' runs even after a cancel, and its loop checks the cancel flag after each
                    ' row.
                    ValidateLaterals(0, 0)
                    rsDest.Close()
                    rsSource.Close()
                    rsDest = Nothing
                    rsSource = Nothing
                End If
                ' WarningLevelCheck runs here too, but this pass raises no source events.
                Call WarningLevelCheck()
            Catch ex1 As Exception
                ' Any unexpected error stops the pass with a message. Open recordsets are closed,
                ' and a pending destination edit is cancelled first so that Close is not called
                ' during an edit.
                System.Windows.Forms.MessageBox.Show(ex1.Message, "Error during structural validation")
                If rsSource IsNot Nothing AndAlso rsSource.State = ADOR.ObjectStateEnum.adStateOpen Then rsSource.Close()
                If rsDest IsNot Nothing AndAlso rsDest.State = ADOR.ObjectStateEnum.adStateOpen Then
                    If rsDest.EditMode <> ADOR.EditModeEnum.adEditNone Then rsDest.CancelUpdate()
                    rsDest.Close()
                End If
            End Try
            ' mconDest is cleared so the next run opens a fresh connection.
            If mconDest.State = ADODB.ObjectStateEnum.adStateOpen Then mconDest.Close()
            mconDest = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes laterals into the destination LACP_Inspections table and validates their incidents. A
    ''' nonzero source mainline ID selects the laterals linked to that mainline. An ID of 0 scans
    ''' every source lateral and writes only the orphans. Each new row goes to LateralFieldLoop with
    ''' MainlineIDdest. Nothing happens unless both the validation and source versions are above
    ''' 4.2.
    ''' </summary>
    Private Sub ValidateLaterals( _
        ByVal MainlineIDsource As Int64, _
        ByVal MainlineIDdest As Int64)
        Dim rsLaterals As ADOR.Recordset
        Dim rsCheck As ADOR.Recordset
        Dim rsInspections As ADOR.Recordset
        Dim strSQLRS As String
        Dim lngLateralIDDest As Int64
        Dim lngLateralIDSource As Int64
        ' Despite its name, True marks the lateral as an orphan, and only such laterals are
        ' written in the orphan pass.
        Dim lbSkipLateralImport As Boolean

        rsInspections = New ADOR.Recordset
        rsLaterals = New ADOR.Recordset
        If msngValidationMajorVersion > 4.2F And msngSourceMajorVersion > 4.2F Then
            mCurrentInspectionTypeStruct = InspectionTypes.itLateral
            ' A keyset, pessimistic recordset on the destination lateral table allows AddNew for
            ' each written lateral.
            rsLaterals.Open("LACP_Inspections", mconDest, _
                ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            If MainlineIDsource = 0 Then

                If mbValidateLorriLia Then
                    rsInspections.Open("Connections", mconSource, _
                        ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                Else
                    rsInspections.Open("LACP_Inspections", mconSource, _
                               ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                End If
                Do Until rsInspections.EOF
                    lbSkipLateralImport = False
                    If mbValidateLorriLia Then
                        ' A LorriLia connection is tested by looking for any RunsConns row that
                        ' carries its ConnectionID.
                        strSQLRS = "SELECT * FROM RunsConns " & _
                              "WHERE ConnectionID = " & rsInspections.Fields("ConnectionID").Value.ToString
                        rsCheck = New ADOR.Recordset
                        rsCheck.Open(strSQLRS, mconSource, _
                        ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                        ' A LorriLia connection with no RunsConns row is an orphan.
                        If rsCheck.RecordCount = 0 Then
                            lbSkipLateralImport = True
                        End If
                        rsCheck.Close()
                    Else

                        ' I'm rewriting this fix from 4.2 to 4.3 because
                        ' I dont think the data is represented correctly
                        If IsDBNull(rsInspections.Fields("PACPInspectionID").Value) Then
                            lbSkipLateralImport = True
                        ElseIf CLng(rsInspections.Fields("PACPInspectionID").Value) <= 0 Then

                            lbSkipLateralImport = True
                        Else
                            strSQLRS = "SELECT * FROM Inspections " & _
                   "WHERE InspectionID = " & _
                   rsInspections.Fields("PACPInspectionID").Value.ToString

                            rsCheck = New ADOR.Recordset
                            rsCheck.Open(strSQLRS, mconSource, _
                   ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockPessimistic)

                            ' True when no source Inspections row matches; for example,
                            ' PACPInspectionID 17 with no row 17 is written here.
                            lbSkipLateralImport = rsCheck.RecordCount = 0
                            rsCheck.Close()
                        End If
                    End If

                    If lbSkipLateralImport Then
                        mCurrentInspectionNameStruct = NASSCOInspectionName( _
                            rsInspections, InspectionTypes.itLateral)

                        If mbValidateLorriLia Then
                            lngLateralIDSource = rsInspections.Fields("ConnectionID").Value
                        Else
                            lngLateralIDSource = rsInspections.Fields("InspectionID").Value
                        End If

                        ' The destination key is read right after AddNew, and LateralFieldLoop
                        ' then fills the row under MainlineIDdest, which is 0 in the orphan pass.
                        rsLaterals.AddNew()
                        lngLateralIDDest = rsLaterals.Fields("InspectionID").Value
                        LateralFieldLoop(rsInspections, rsLaterals, MainlineIDdest)

                        Call ValidateNASSCOIncidentsStruct( _
                            InspectionTypes.itLateral, _
                            lngLateralIDSource, _
                            lngLateralIDDest)
                    End If
                    ' Only the orphan pass checks cancellation; the linked pass always finishes
                    ' the current mainline's laterals.
                    If mBGWValidateNASSCOStruct.CancellationPending Then
                        mbAbort = True
                        Exit Do
                    End If
                    rsInspections.MoveNext()
                Loop

            Else
                If mbValidateLorriLia Then
                    ' The join supplies both the link rows and the connection fields for one run.
                    strSQLRS = "SELECT * FROM RunsConns, Connections " & _
                           "WHERE RunID = " & MainlineIDsource
                    strSQLRS = strSQLRS & _
                        " AND RunsConns.ConnectionID = Connections.ConnectionID"
                Else
                    strSQLRS = "SELECT * FROM LACP_Inspections " & _
                    "WHERE PACPInspectionID = " & MainlineIDsource
                End If

                rsInspections.Open(strSQLRS, mconSource, _
                      ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                mCurrentInspectionTypeStruct = InspectionTypes.itLateral
                Do Until rsInspections.EOF
                    mCurrentInspectionNameStruct = NASSCOInspectionName(rsInspections, InspectionTypes.itLateral)

                    If mbValidateLorriLia Then
                        ' The prefixed name picks the Connections column out of the joined field
                        ' set.
                        lngLateralIDSource = rsInspections.Fields("Connections.ConnectionID").Value
                    Else
                        lngLateralIDSource = rsInspections.Fields("InspectionID").Value
                    End If

                    rsLaterals.AddNew()
                    lngLateralIDDest = rsLaterals.Fields("InspectionID").Value
                    LateralFieldLoop(rsInspections, rsLaterals, MainlineIDdest)
                    Call ValidateNASSCOIncidentsStruct( _
                        InspectionTypes.itLateral, _
                        lngLateralIDSource, _
                        lngLateralIDDest)
                    rsInspections.MoveNext()
                Loop

            End If
            ' Both recordsets are closed before the next call opens them again.
            rsInspections.Close()
            rsLaterals.Close()
        End If
        rsInspections = Nothing
        rsLaterals = Nothing
        ' Cleared even when no check recordset was created in this call.
        rsCheck = Nothing
    End Sub

#End Region

End Class
End Namespace
