' Copies manhole inspections from a source database into the target MH_Inspections table, checking
' and repairing field values on the way, and then copies each saved manhole's condition rows into
' MH_Conditions and its pipe connection rows into MH_Connections. The mbValidateLorriLia flag
' chooses the source layout: Manholes, Details and MHRuns, or MH_Inspections, MH_Conditions and
' MH_Connections. Recognised columns are checked by NASSCOValueValidate against a named list.
' Failures are logged through LogDataProblem and are mostly replaced by a fixed fallback or by a
' SubstituteValue result, which can depend on the major version. Child rows are copied only after
' the parent row's Update succeeds, and they are linked to the parent through the target's new
' InspectionID. Progress advances per manhole, condition row and connection row against a total
' counted up front, cancellation is checked between manholes, and WarningLevelCheck plus two
' compliance events close the run.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace PT.NASSCO
Partial Public Class NASSCOValidate

    Implements System.IDisposable 'Needed for cleanup

#Region " Member Variables "
    '***************************************************************************************************
#End Region 'Member variables 

#Region " Methods "
    '***************************************************************************************************
#Region " Background Process Methods "
    '***************************************************************************************************
    Private Sub BGValidateNASSCOMHStructural()
        'Purpose: Validate the NASSCO manhole data and prepare for import to the target Access DB
        Dim rsManhole As ADOR.Recordset
        ' rsManhole, rsDetails and rsLines read the source. rsManhole2, rsConditions and rsLines2
        ' write the target tables, and rsCount only adds row counts to the progress total.
        Dim rsManhole2 As ADOR.Recordset
        Dim rsDetails As ADOR.Recordset
        Dim rsConditions As ADOR.Recordset
        Dim rsLines As ADOR.Recordset
        Dim rsLines2 As ADOR.Recordset
        Dim rsCount As ADOR.Recordset
        ' InspectionID holds the source key of the manhole being copied; it selects the child rows
        ' and tags log entries. NewInspectionID holds the target row's InspectionID, which is
        ' written into the child rows as their parent link.
        Dim InspectionID As Long
        Dim NewInspectionID As Long
        Dim sSQL As String
        Dim strMsg As String
        Dim sPipeCondition As String
        Dim strText As String
        Dim ex As Exception
        ' WriteLine marks that SubstituteValue produced a usable replacement. That switches the
        ' log category to dpStructuralWithReplacement and, in most cases, stores the replacement
        ' instead of the fixed fallback.
        Dim WriteLine As Boolean
        ' bRetryUpdate drives the Update retry loops. bRequiredFieldRoutingOK turns False only
        ' when a manhole row had to be cancelled, and then none of that manhole's conditions or
        ' connections are copied.
        Dim bRetryUpdate As Boolean
        Dim bRequiredFieldRoutingOK As Boolean
        Dim fldCurrent As ADOR.Field
        Dim ex2 As Exception
        Dim com As COMException
        Dim ex3 As Exception
        Dim com2 As COMException
        Dim fldCurrentPipe As ADOR.Field
        Dim com3 As COMException
        Dim com4 As COMException
        Dim fldCurrentLines As ADOR.Field
        Dim com5 As COMException
        Dim ex5 As Exception
        Dim vPipeCondition As Object
        Dim vSealCondition As Object
        Dim com6 As COMException
        Dim com7 As COMException


        ' The child recordsets are created once, then opened and closed again for every manhole,
        ' so each one must be closed before the next manhole's Open on the same object.
        rsManhole = New ADOR.Recordset
        rsConditions = New ADOR.Recordset
        rsLines = New ADOR.Recordset
        rsDetails = New ADOR.Recordset
        rsManhole2 = New ADOR.Recordset
        rsLines2 = New ADOR.Recordset

        ' The structural log heading below is assigned rather than appended, so the log text from
        ' any earlier run is replaced by the heading before validation starts.
        strText = ""

        '*********************************************************************************************
        '*** Begin Manhole/Inspections Validation
        '*********************************************************************************************
        mstrValidationLogStruct = "...::: MACP Structural Data Validation :::..." & vbNewLine
        ' LogicFileConnect receives the same major version that the code below uses to choose
        ' validation lists and substitutions.
        LogicFileConnect(msngValidationMajorVersion)

        ' The target side always uses MH_Inspections, MH_Conditions and MH_Connections; only the
        ' source table names depend on the layout flag.
        If mbValidateLorriLia Then
            sSQL = "SELECT * FROM Manholes"
        Else
            sSQL = "SELECT * FROM MH_Inspections"
        End If

        'Open Source MH_Inspections (MANHOLES)
        rsManhole = New ADOR.Recordset
        rsManhole2 = New ADOR.Recordset
        Try
            ' A static cursor makes RecordCount return the full row count, which seeds the
            ' progress total with one unit per manhole.
            rsManhole.Open(sSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            mValidationItemTotalStruct = rsManhole.RecordCount
        Catch ex
            ' A failed open is only logged. rsManhole then stays closed, which the state check
            ' before the copy loop uses to skip copying altogether.
            mstrValidationLogStruct = mstrValidationLogStruct & vbNewLine & ex.Message
        End Try

        ' Each count sits in its own Try, so a missing or unreadable table only loses its share of
        ' the total and adds its message to the log.
        Try
            rsCount = New ADOR.Recordset
            If mbValidateLorriLia Then
                sSQL = "SELECT * FROM Details WHERE MHID > 0"
                rsCount.Open(sSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsCount.Open("MH_Conditions", mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            End If
            ' The progress total is manholes plus conditions plus connections, because
            ' IncrementProgressStruct runs once per row of each kind. For example, 10 manholes, 40
            ' conditions and 25 connections give 75. For LorriLia sources only Details rows with
            ' MHID > 0 count as manhole conditions.
            mValidationItemTotalStruct = mValidationItemTotalStruct + rsCount.RecordCount
            ' The count recordsets are closed at once; only their RecordCount is used.
            rsCount.Close()
            rsCount = Nothing
        Catch ex
            mstrValidationLogStruct = mstrValidationLogStruct & vbNewLine & ex.Message
        End Try

        ' Connections are counted without a filter: MHRuns for LorriLia sources, MH_Connections
        ' otherwise, one progress unit per row.
        Try
            rsCount = New ADOR.Recordset
            If mbValidateLorriLia Then
                sSQL = "SELECT * FROM MHRuns"
                rsCount.Open(sSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            Else
                rsCount.Open("MH_Connections", mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            End If
            mValidationItemTotalStruct = mValidationItemTotalStruct + rsCount.RecordCount
            rsCount.Close()
            rsCount = Nothing
        Catch ex
            mstrValidationLogStruct = mstrValidationLogStruct & vbNewLine & ex.Message
        End Try

        'Open Destination MH_Inspections
        If mconDest Is Nothing Then
            ' An existing mconDest is reused as it stands. A new connection is opened, read-write,
            ' only when none is set, at the path ValidationTargetPath returns for the current
            ' major version.
            mconDest = New ADODB.Connection
            With mconDest
                .Provider = mProvider
                .ConnectionString = "Data Source=" & ValidationTargetPath(True, msngValidationMajorVersion)
                .Mode = ConnectModeEnum.adModeReadWrite
                .Open()
            End With
        End If

        Try
            sSQL = "SELECT * FROM MH_Inspections"
            ' A keyset cursor with pessimistic locking gives an updatable recordset, which AddNew
            ' and Update need. The SELECT also returns the rows already in the target, and new
            ' rows are added after them.
            rsManhole2.Open(sSQL, mconDest, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        Catch ex
            mstrValidationLogStruct = mstrValidationLogStruct & vbNewLine & ex.Message
        End Try


        ' If either the source or the target inspection table failed to open, nothing
        ' is copied, but the compliance checks at the end still run.
        If rsManhole.State = ADOR.ObjectStateEnum.adStateOpen And rsManhole2.State = ADOR.ObjectStateEnum.adStateOpen Then
            Try
                ' One pass copies one manhole: first its own fields, then, if that row was saved,
                ' its conditions and connections.
                Do While Not rsManhole.EOF
                    ' The inspection type is set back to itManhole for every manhole row before
                    ' any logging for that row.
                    mCurrentInspectionTypeStruct = InspectionTypes.itManhole
                    ' The name computed here labels the log entries for this manhole and for its
                    ' condition rows.
                    mCurrentInspectionNameStruct = NASSCOInspectionName(rsManhole, mCurrentInspectionTypeStruct)

                    'determine measurement type
                    If CBool(rsManhole.Fields.Item("IsImperial").Value) Then
                        mbIsMetric = False
                    Else
                        mbIsMetric = True
                    End If

                    ' AddNew opens a pending target row. Every assignment in the field loop goes
                    ' into it, and nothing is written until Update succeeds below.
                    rsManhole2.AddNew()

                    ' When the source has no InspectionLevel column but the target does, the level
                    ' defaults to 1. Without this the column would get no value, because the field
                    ' loop only visits source columns.
                    If Not FieldExists(rsManhole, "InspectionLevel") Then
                        If FieldExists(rsManhole2, "InspectionLevel") Then
                            'Assign the InspectionLevel field to 1 because the source data did not provide this value
                            rsManhole2.Fields("InspectionLevel").Value = 1
                        End If
                    End If

                    If mbValidateLorriLia Then
                        ' LorriLia sources key manholes by MHID. The source ID tags log entries and
                        ' selects the source child rows; target rows are linked by NewInspectionID.
                        InspectionID = rsManhole.Fields("MHID").Value
                    Else
                        ' For the non-LorriLia layout the source key is InspectionID, the same
                        ' column name the target uses for its own key.
                        InspectionID = rsManhole.Fields("InspectionID").Value
                    End If

                    'Validate & copy MH_Inspections data to new table 
                    For Each fldCurrent In rsManhole.Fields

                        ' WriteLine is cleared for every field, so a substitution found for one
                        ' column cannot change the log category of the next.
                        WriteLine = False

                        ' Most cases follow one pattern. NASSCOValueValidate checks the value
                        ' against the named list and also receives the target field; a failed
                        ' check is logged for this manhole and usually replaced with a fixed
                        ' fallback.
                        Select Case fldCurrent.Name
                            Case "InspectionID", "MHID"
                                ' NewInspectionID is read from the pending target row when the
                                ' source key column is reached. It is then reused to link this
                                ' manhole's condition and connection rows.
                                NewInspectionID = rsManhole2.Fields("InspectionID").Value
                            Case "Bench_Lining", "Wall_Lining_Interior", "Wall_Lining_Exterior", "Chimney_Lining_Interior", "Chimney_Lining_Exterior", _
                                "Cone_Lining_Interior", "Cone_Lining_Exterior"
                                ' The lining, cover shape and inflow/infiltration cases only log a
                                ' failed check. They make no assignment of their own; the target
                                ' field is handed to NASSCOValueValidate together with the value.
                                If Not NASSCOValueValidate("Valid_MH_Linings", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Lining Material in field [" & fldCurrent.Name & "]: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                            Case "Cover_Shape"
                                If NASSCOValueValidate("Valid_Shapes", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Cover Shape: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                            Case "Frame_Seal_Inflow", "Chimney_InI"
                                If NASSCOValueValidate("Valid_MH_Inflow_Infiltration", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Infiltration Descriptor in field [" & fldCurrent.Name & "]: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                            Case "Chimney_Material1", "Chimney_Material2", "Cone_Material", "Bench_Material", "Wall_Material", "Channel_Material"
                                ' Before major version 6, materials are checked against
                                ' Valid_Materials and replaced with "Not Known". From version 6
                                ' the Valid_CNWABECH_Materials list applies and the fallback is
                                ' "Other". In both branches the log quotes what SubstituteValue
                                ' returns, while the field receives the fixed fallback.
                                If msngValidationMajorVersion < 6 Then
                                    If NASSCOValueValidate("Valid_Materials", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                        ' A null or empty material gets its own message, and
                                        ' SubstituteValue is asked with an empty string instead of
                                        ' the value's text.
                                        If HasData(fldCurrent.Value) Then
                                            strMsg = "Invalid Material in field [" & fldCurrent.Name & "]: '" & fldCurrent.Value.ToString & "'.  Substitution: '" & SubstituteValue(fldCurrent.Name, fldCurrent.Value.ToString, msngValidationMajorVersion) & "'"
                                        Else
                                            strMsg = "Invalid null Material in field [" & fldCurrent.Name & "].  Substitution: '" & SubstituteValue(fldCurrent.Name, "", msngValidationMajorVersion) & "'"
                                        End If
                                        LogDataProblem(mCurrentInspectionNameStruct, strMsg, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields(fldCurrent.Name).Value = "Not Known"
                                    Else
                                        rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                    End If
                                Else
                                    If NASSCOValueValidate("Valid_CNWABECH_Materials", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then

                                        If HasData(fldCurrent.Value) Then
                                            strMsg = "Invalid Material in field [" & fldCurrent.Name & "]: '" & fldCurrent.Value.ToString & "'.  Substitution: '" & SubstituteValue(fldCurrent.Name, fldCurrent.Value.ToString, msngValidationMajorVersion) & "'"
                                        Else
                                            strMsg = "Invalid null Material in field [" & fldCurrent.Name & "].  Substitution: '" & SubstituteValue(fldCurrent.Name, "", msngValidationMajorVersion) & "'"
                                        End If
                                        LogDataProblem(mCurrentInspectionNameStruct, strMsg, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields(fldCurrent.Name).Value = "Other"
                                    Else
                                        rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                    End If
                                End If
                            Case "Cover_Material", "Adjustment_Ring_Material", "Frame_Material"
                                ' Before version 6 these three columns are handled only when the
                                ' target table has them. If SubstituteValue returns text, that
                                ' text is stored and logged as a replacement. If it returns an
                                ' empty string, the field gets "Other" and the entry is a plain
                                ' structural problem.
                                If msngValidationMajorVersion < 6 Then
                                    If FieldExists(rsManhole2, fldCurrent.Name) Then
                                        If NASSCOValueValidate("Valid_Materials", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                            strText = "Invalid Material in field [" & fldCurrent.Name & "]: '" & fldCurrent.Value.ToString & "'"
                                            strMsg = SubstituteValue(fldCurrent.Name, fldCurrent.Value.ToString, msngValidationMajorVersion)
                                            If strMsg.Length > 0 Then
                                                strText = strText & ".  Substitution: '" & strMsg & "'"
                                                WriteLine = True
                                            End If
                                            If WriteLine Then
                                                LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                                rsManhole2.Fields(fldCurrent.Name).Value = strMsg
                                            Else
                                                LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                                rsManhole2.Fields(fldCurrent.Name).Value = "Other"
                                            End If
                                        Else
                                            rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                        End If
                                    End If
                                Else
                                    ' From version 6 the stored value is "Other" whatever
                                    ' SubstituteValue returns; the substitution only decides the
                                    ' log category. For a null value any non-empty substitution
                                    ' counts. For other values only one that differs from the
                                    ' original text counts, so a substitution returning the same
                                    ' text logs as dpStructural.
                                    If NASSCOValueValidate("Valid_CVARFR_Materials", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                        If Not HasData(fldCurrent.Value) Then
                                            strText = "Invalid null Material in field [" & fldCurrent.Name & "]."
                                            strMsg = SubstituteValue(fldCurrent.Name, "", msngValidationMajorVersion)
                                            If strMsg.Length > 0 Then
                                                strText = strText & ".  Substitution: '" & strMsg & "'"
                                                WriteLine = True
                                            End If
                                        Else
                                            strText = "Invalid Material in field [" & fldCurrent.Name & "]: '" & fldCurrent.Value.ToString & "'"
                                            strMsg = SubstituteValue(fldCurrent.Name, fldCurrent.Value.ToString, msngValidationMajorVersion)
                                            If Not (fldCurrent.Value.ToString = strMsg) Then
                                                strText = strText & ".  Substitution: '" & strMsg & "'"
                                                WriteLine = True
                                            End If
                                        End If
                                        If WriteLine Then
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                        Else
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        End If
                                        rsManhole2.Fields(fldCurrent.Name).Value = "Other"
                                    Else
                                        rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                    End If
                                End If

                            Case "Date"
                                '* Migrate Date entry to new format
                                Try
                                    ' A missing date is required: it is logged and the fixed date
                                    ' "01-JAN-1998" is stored. Otherwise DateParse converts the
                                    ' text, and any exception from it or from the assignment
                                    ' stores the current time instead.
                                    If IsDBNull(fldCurrent.Value) Then
                                        LogDataProblem(mCurrentInspectionNameStruct, "The Date field is required.", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields("Date").Value = "01-JAN-1998"
                                    Else
                                        rsManhole2.Fields(fldCurrent.Name).Value = DateParse(fldCurrent.Value.ToString, True, InspectionID)
                                    End If
                                Catch ex
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Date Structure: " & fldCurrent.Value.ToString, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Date").Value = Now
                                End Try

                            Case "Pre-Cleaning"
                                ' A pre-cleaning value that fails the list check is logged and
                                ' stored as "Not Known"; a passing value is copied unchanged.
                                If NASSCOValueValidate("Valid_Pre-Cleaning", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Pre-Cleaning value: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Pre-Cleaning").Value = "Not Known"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Weather"
                                ' A weather value that fails the check is stored as "Dry" after
                                ' logging.
                                If NASSCOValueValidate("Valid_Weather", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Weather value: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Weather").Value = "Dry"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Location_Code"
                                ' A location code that fails the check is stored as "Other" after
                                ' logging.
                                If NASSCOValueValidate("Valid_Locations", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Location Code: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Location_Code").Value = "Other"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Channel_Type"
                                ' Channel type and channel exposure only log a failed check, with
                                ' no assignment in this case, like the lining columns.
                                If NASSCOValueValidate("Valid_MH_Channel_Types", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Channel Type: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                            Case "Channel_Exposure"
                                If NASSCOValueValidate("Valid_MH_Channel_Exposures", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    LogDataProblem(mCurrentInspectionNameStruct, "Invalid Channel Exposure: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                            Case "Step_Material"
                                ' A failed step material is replaced with "Other" only when the
                                ' source had data. An empty or null value that fails is copied as
                                ' it is and not logged.
                                If NASSCOValueValidate("Valid_MH_Step_Materials", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    If HasData(fldCurrent.Value) Then
                                        LogDataProblem(mCurrentInspectionNameStruct, "Invalid Step Material: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields(fldCurrent.Name).Value = "Other"
                                    Else
                                        rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                    End If
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Bench_Present"
                                ' Bench_Present is required. A null gets the "required" message
                                ' and any other failing value the "invalid" one, and both store
                                ' "Yes".
                                If NASSCOValueValidate("Valid_MH_Bench_Present", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    If Not HasData(fldCurrent.Value) Then
                                        LogDataProblem(mCurrentInspectionNameStruct, "The field [Bench Present] is required.", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    Else
                                        LogDataProblem(mCurrentInspectionNameStruct, "Invalid Bench Presence: '" & fldCurrent.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    End If
                                    rsManhole2.Fields(fldCurrent.Name).Value = "Yes"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Inspection_Status"
                                ' A null status is logged as required and stored as "Surface
                                ' Inspection". A non-null failing status uses SubstituteValue's
                                ' text when it differs from the original; otherwise it also falls
                                ' back to "Surface Inspection".
                                If NASSCOValueValidate("Valid_MH_Inspection_Status", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    If IsDBNull(fldCurrent.Value) Then
                                        strText = "The Inspection Status field is required and must contain a valid status code."
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields(fldCurrent.Name).Value = "Surface Inspection"
                                    Else
                                        strText = "Invalid Inspection Status: '" & fldCurrent.Value.ToString & "'"
                                        strMsg = SubstituteValue("Inspection_Status", fldCurrent.Value.ToString, msngValidationMajorVersion)
                                        ' In this single-line If both statements after Then are
                                        ' conditional, so the substitution text is added to the
                                        ' message only when WriteLine is set.
                                        If Not (fldCurrent.Value.ToString = strMsg) Then WriteLine = True : strText = strText & ".  Substitution: '" & strMsg & "'"
                                        If WriteLine Then
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                            rsManhole2.Fields(fldCurrent.Name).Value = strMsg
                                        Else
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                            rsManhole2.Fields(fldCurrent.Name).Value = "Surface Inspection"
                                        End If
                                    End If
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Access_Type"
                                ' A null and an invalid access type get different messages, but
                                ' both store "Manhole".
                                If NASSCOValueValidate("Valid_MH_Access_Points", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    If IsDBNull(fldCurrent.Value) Then
                                        strText = "The Access Type field is required and must contain a valid access point."
                                    Else
                                        strText = "Invalid Access Type: '" & fldCurrent.Value.ToString & "'"
                                    End If
                                    LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields(fldCurrent.Name).Value = "Manhole"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "GPS_Accuracy"
                                ' A failing GPS accuracy value is logged and stored as "Nearest
                                ' meter".
                                If NASSCOValueValidate("Valid_MH_AccuracyOfGPS", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid GPS Accuracy Value: '" & fldCurrent.Value.ToString & "'"
                                    LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("GPS_Accuracy").Value = "Nearest meter"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Adjustment_Ring_Type"
                                ' There are three outcomes. A differing, non-empty substitution is
                                ' stored. A differing but empty substitution is logged as "[Null]"
                                ' and nothing is assigned here. An unchanged substitution logs a
                                ' plain problem and stores "Solid". Example: value "X" with
                                ' SubstituteValue returning "" logs "Substitution: [Null]" and
                                ' leaves the field unassigned.
                                If NASSCOValueValidate("Valid_MH_Adjustment_Ring_Types", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid MH Adjustment Ring Type: '" & fldCurrent.Value.ToString & "'"
                                    strMsg = SubstituteValue("Adjustment_Ring_Type", fldCurrent.Value.ToString, msngValidationMajorVersion)
                                    If Not (fldCurrent.Value.ToString = strMsg) Then
                                        WriteLine = True
                                        If strMsg.Length = 0 Then
                                            strText = strText & ".  Substitution: [Null]"
                                        Else
                                            strText = strText & ".  Substitution: '" & strMsg & "'"
                                        End If
                                    End If
                                    If WriteLine Then
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                        If strMsg.Length > 0 Then rsManhole2.Fields(fldCurrent.Name).Value = strMsg
                                    Else
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields("Adjustment_Ring_Type").Value = "Solid"
                                    End If
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "MH_Use"
                                ' A failing sewer use is logged and stored as "Other".
                                If NASSCOValueValidate("Valid_Sewer_Uses", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid MH Use: '" & fldCurrent.Value.ToString & "'"
                                    LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("MH_Use").Value = "Other"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Cover_Insert_Type"
                                ' The null message speaks of an access point, but the check is
                                ' against the Valid_MH_Cover_Insert_Types list.
                                If NASSCOValueValidate("Valid_MH_Cover_Insert_Types", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    If IsDBNull(fldCurrent.Value) Then
                                        strText = "The Cover Insert Type field is required and must contain a valid access point."
                                    Else
                                        strText = "Invalid Cover Insert Type: '" & fldCurrent.Value.ToString & "'"
                                    End If
                                    ' The version boundary here is "<= 6", unlike the "< 6" used
                                    ' for materials. Up to version 6 the text "None" is logged as
                                    ' a "[Null]" replacement and not assigned, and any other
                                    ' failure becomes "Other". Above version 6 every failure
                                    ' becomes "Other".
                                    If msngValidationMajorVersion <= 6 Then
                                        If fldCurrent.Value.ToString = "None" Then
                                            strText = strText & ".  Substitution: [Null]"
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                        Else
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                            rsManhole2.Fields(fldCurrent.Name).Value = "Other"
                                        End If
                                    Else
                                        rsManhole2.Fields(fldCurrent.Name).Value = "Other"
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    End If
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Cover_Frame_Fit"
                                ' A failing cover/frame fit is logged and stored as "Good".
                                If NASSCOValueValidate("Valid_MH_Cover_Frame_Fit", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid Cover Frame Fit: '" & fldCurrent.Value.ToString & "'"
                                    LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Cover_Frame_Fit").Value = "Good"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Potential_for_Runoff"
                                ' A failing runoff potential is logged and stored as "None".
                                If NASSCOValueValidate("Valid_MH_Potential_Runoff", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid Potential for Runoff Value: '" & fldCurrent.Value.ToString & "'"
                                    LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Potential_for_Runoff").Value = "None"
                                Else
                                    rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                End If

                            Case "Hole_Diameter"
                                ' A failing hole diameter is logged and stored as the list text
                                ' "<= 1/2 inch (13mm)".
                                If NASSCOValueValidate("Valid_MH_Cover_Hole_Diameter", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid Cover Hole Diameter: " & fldCurrent.Value.ToString
                                    LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Hole_Diameter").Value = "<= 1/2 inch (13mm)"
                                Else
                                    rsManhole2.Fields("Hole_Diameter").Value = fldCurrent.Value
                                End If

                            Case "Cone_Type"
                                ' A failing cone type is logged and stored as "Conical off
                                ' centered".
                                If NASSCOValueValidate("Valid_MH_Cone_Types", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid Cone Type: '" & fldCurrent.Value.ToString & "'"
                                    LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    rsManhole2.Fields("Cone_Type").Value = "Conical off centered"
                                Else
                                    rsManhole2.Fields("Cone_Type").Value = fldCurrent.Value
                                End If

                            Case "Purpose"
                                ' Purpose uses the same three outcomes as Adjustment_Ring_Type,
                                ' with the fallback text "Not known" when the substitution equals
                                ' the original.
                                If NASSCOValueValidate("Valid_MH_Purposes", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                    strText = "Invalid Inspection Purpose: '" & fldCurrent.Value.ToString & "'"
                                    strMsg = SubstituteValue("Purpose", fldCurrent.Value.ToString, msngValidationMajorVersion)
                                    If Not (fldCurrent.Value.ToString = strMsg) Then
                                        WriteLine = True
                                        If strMsg.Length = 0 Then
                                            strText = strText & ".  Substitution: [Null]"
                                        Else
                                            strText = strText & ".  Substitution: '" & strMsg & "'"
                                        End If
                                    End If
                                    If WriteLine Then
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                        If strMsg.Length > 0 Then rsManhole2.Fields(fldCurrent.Name).Value = strMsg
                                    Else
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields("Purpose").Value = "Not known"
                                    End If
                                Else
                                    rsManhole2.Fields("Purpose").Value = fldCurrent.Value
                                End If

                            Case "Evidence_Surcharge", "Channel_Installed" 'Migrate boolean 'not known' entry to false, log an error
                                ' From version 6 these two columns are checked against
                                ' Valid_CI_EOS, and a failure stores "No"; a passing value gets no
                                ' assignment in this case.
                                If msngValidationMajorVersion >= 6 Then
                                    If NASSCOValueValidate("Valid_CI_EOS", fldCurrent.Value, rsManhole2.Fields(fldCurrent.Name)) = False Then
                                        If fldCurrent.Name = "Evidence_Surcharge" Then
                                            strText = "Invalid Evidence of Surcharge Value: '" & fldCurrent.Value.ToString & "'"
                                        Else
                                            strText = "Invalid Channel Installed Value: '" & fldCurrent.Value.ToString & "'"
                                        End If
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields(fldCurrent.Name).Value = "No"
                                    End If
                                Else
                                    ' Before version 6 only the exact text "Not Known" is handled:
                                    ' it is logged as a replacement and stored as False. Any other
                                    ' value gets no assignment in this case.
                                    If fldCurrent.Value.ToString = "Not Known" Then
                                        If fldCurrent.Name = "Evidence_Surcharge" Then
                                            strText = "Invalid Evidence of Surcharge Value: 'Not Known'.  Substitution: [False]"
                                        Else
                                            strText = "Invalid Channel Installed Value: 'Not Known'.  Substitution: [False]"
                                        End If
                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itManhole, InspectionID)
                                        rsManhole2.Fields(fldCurrent.Name).Value = False
                                    End If
                                End If

                            ' Every other source column is copied into a target column of the same
                            ' name, when one exists. Boolean targets are given a converted value
                            ' first, and other target types take the source value as it is.
                            Case Else
                                Try
                                    If FieldExists(rsManhole2, fldCurrent.Name) Then
                                        If rsManhole2.Fields(fldCurrent.Name).Type = ADOR.DataTypeEnum.adBoolean Then
                                            ' The texts are compared after ToUpper. Example: "y"
                                            ' becomes "Y" and maps to True, and "-1" also maps to
                                            ' True. A null gives an empty string from ToString and
                                            ' so becomes False. Any other text is logged as a type
                                            ' mismatch and left unassigned.
                                            Select Case fldCurrent.Value.ToString.ToUpper
                                                Case "YES", "TRUE", "Y", "1", "-1"
                                                    rsManhole2.Fields(fldCurrent.Name).Value = True
                                                Case "NO", "FALSE", "OFF", "0", "N", ""
                                                    rsManhole2.Fields(fldCurrent.Name).Value = False
                                                Case Else
                                                    LogDataProblem(mCurrentInspectionNameStruct, TypeMismatchDescription(rsManhole2.Fields(fldCurrent.Name), fldCurrent), DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                            End Select
                                        Else
                                            rsManhole2.Fields(fldCurrent.Name).Value = fldCurrent.Value
                                        End If
                                    End If
                                Catch com
                                    ' &H80020005 is the COM type-mismatch code, logged with
                                    ' TypeMismatchDescription's text; other COM errors are logged
                                    ' with their own message. Only COMException is caught here, so
                                    ' any other exception reaches the outer handler and ends the
                                    ' copy loop.
                                    Select Case com.ErrorCode
                                        Case &H80020005
                                            LogDataProblem(mCurrentInspectionNameStruct, TypeMismatchDescription(rsManhole2.Fields(fldCurrent.Name), fldCurrent), DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                        Case Else
                                            LogDataProblem(mCurrentInspectionNameStruct, com.Message, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                    End Select
                                End Try

                                ' A second check runs for integer target columns, after the copy
                                ' above, against the source value.
                                If FieldExists(rsManhole2, fldCurrent.Name) Then
                                    ' Errors raised in this check, such as a failed numeric
                                    ' conversion of text, are dropped by the empty Catch, so the
                                    ' field keeps what the copy above stored.
                                    Try
                                        If rsManhole2.Fields(fldCurrent.Name).Type = ADOR.DataTypeEnum.adBigInt Or rsManhole2.Fields(fldCurrent.Name).Type = ADOR.DataTypeEnum.adInteger Or rsManhole2.Fields(fldCurrent.Name).Type = ADOR.DataTypeEnum.adSmallInt Then
                                            If Not IsDBNull(fldCurrent.Value) Then
                                                ' Fractions are detected by comparing the single and
                                                ' rounded long forms. Example: 2.5 gives CSng 2.5
                                                ' but CLng 2, so it is logged; 3.0 gives 3 and 3 and
                                                ' passes. The value itself is not changed.
                                                If CSng(fldCurrent.Value) <> CLng(fldCurrent.Value) Then
                                                    LogDataProblem(mCurrentInspectionNameStruct, "The field [" & fldCurrent.Name & "] requires whole numbers.  The value " & fldCurrent.Value.ToString & " is not valid.", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                                End If
                                            Else
                                                ' The BASETABLENAME property of the source field
                                                ' names the table passed to
                                                ' DestinationFieldIsRequired. A null in a required
                                                ' integer column is logged and stored as -1.
                                                If DestinationFieldIsRequired(fldCurrent.Properties("BASETABLENAME").Value.ToString, fldCurrent.Name) Then 'if this is a required field in PACP at the destination version, we must put something in it
                                                    LogDataProblem(mCurrentInspectionNameStruct, "The field [" & fldCurrent.Name & "] is required.", DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                                                    rsManhole2.Fields(fldCurrent.Name).Value = -1
                                                End If
                                            End If
                                        End If
                                    Catch ex2
                                    End Try
                                End If

                        End Select

                    Next
                    bRetryUpdate = True 'Set this flag to true, set it to false if we get an error in the next block
                    ' bRequiredFieldRoutingOK starts True for every manhole and becomes False only
                    ' in the Catch below, when the row is cancelled.
                    bRequiredFieldRoutingOK = True

                    '3-9-2012
                    'Now call the Batch Update loop to save memory.
                    While bRetryUpdate = True
                        ' Update is tried again as long as bRetryUpdate is still True after
                        ' ErrorTranslate has handled the error for this row. Once it is False, the
                        ' pending row is cancelled and the manhole counts as not routed.
                        Try
                            rsManhole2.Update()
                            bRetryUpdate = False
                        Catch com4
                            strMsg = com4.Message
                            ErrorTranslate(mCurrentInspectionNameStruct, strMsg, rsManhole2, bRetryUpdate, InspectionTypes.itManhole, InspectionID)
                            If bRetryUpdate = False Then
                                bRequiredFieldRoutingOK = False
                                rsManhole2.CancelUpdate()
                            End If
                        End Try
                    End While


                    ' Conditions and connections are copied only for a manhole whose row was
                    ' saved. Otherwise its child rows are skipped, but the manhole still adds one
                    ' to the progress below.
                    If bRequiredFieldRoutingOK Then

                        'Copy MH_Conditions Data to 'IF' statement based on IsLorrilia.  Inspection ID vs. MHID
                        If mbValidateLorriLia Then
                            ' LorriLia condition rows come from Details filtered by MHID, the same
                            ' table whose MHID > 0 rows were counted for progress.
                            sSQL = "SELECT * FROM Details WHERE MHID = " & InspectionID
                            rsDetails.Open(sSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                            sSQL = "MH_Conditions"
                            ' The target MH_Conditions table is opened by name, with an updatable
                            ' cursor, each time a manhole's conditions are copied, and it is
                            ' closed after them.
                            rsConditions.Open(sSQL, mconDest, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                        Else
                            'Open Source MH_Conditions (Inspection Conditions)
                            sSQL = "SELECT * FROM MH_Conditions WHERE InspectionID = " & InspectionID
                            ' Condition rows are selected by the source InspectionID, a numeric
                            ' value placed directly into the SQL text.
                            rsDetails.Open(sSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                            sSQL = "MH_Conditions"
                            rsConditions.Open(sSQL, mconDest, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                        End If

                        ' Each source condition row gets one AddNew on the target. The row is kept
                        ' or cancelled by the retry loop after its fields.
                        While Not rsDetails.EOF
                            rsConditions.AddNew()
                            'Validate & copy MH_Conditions data to new table
                            For Each fldCurrentPipe In rsDetails.Fields
                                ' This Try swallows any exception not handled inside, so one bad
                                ' column does not stop the row, and the row still reaches Update.
                                Try

                                    'Copy MH_Component table & validate
                                    Select Case NASSCOFieldName(fldCurrentPipe.Name)
                                        ' ConditionID is not copied to the target row.
                                        Case "ConditionID"
                                        Case "InspectionID"
                                            ' Both source parent keys, InspectionID here and MHID
                                            ' below, are replaced by NewInspectionID, so the
                                            ' condition points at the target manhole row.
                                            rsConditions.Fields("InspectionID").Value = NewInspectionID
                                        Case "MHID"
                                            rsConditions.Fields("InspectionID").Value = NewInspectionID
                                        Case "MH_Component_ID", "Component"
                                            ' A null or invalid component is stored as "B". The
                                            ' log cites DetailID for LorriLia sources and
                                            ' ConditionID otherwise.
                                            If IsDBNull(fldCurrentPipe.Value) Then
                                                If (mbValidateLorriLia) Then
                                                    LogDataProblem(mCurrentInspectionNameStruct, "The field MACP_Component_ID is required and must contain a valid MACP Component. (DetailID = " & rsDetails.Fields("DetailID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                Else
                                                    LogDataProblem(mCurrentInspectionNameStruct, "The field MACP_Component_ID is required and must contain a valid MACP Component. (ConditionID = " & rsDetails.Fields("ConditionID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                End If
                                                rsConditions.Fields("MH_Component_ID").Value = "B"
                                            Else
                                                If NASSCOValueValidate("Valid_MH_Components", fldCurrentPipe.Value, rsConditions.Fields("MH_Component_ID")) = False Then
                                                    If mbValidateLorriLia Then
                                                        LogDataProblem(mCurrentInspectionNameStruct, "Invalid MH Component: '" & fldCurrentPipe.Value.ToString & "' (DetailID = " & rsDetails.Fields("DetailID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                    Else
                                                        LogDataProblem(mCurrentInspectionNameStruct, "Invalid MH Component: '" & fldCurrentPipe.Value.ToString & "' (ConditionID = " & rsDetails.Fields("ConditionID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                    End If
                                                    rsConditions.Fields("MH_Component_ID").Value = "B"
                                                Else
                                                    rsConditions.Fields("MH_Component_ID").Value = fldCurrentPipe.Value
                                                End If
                                            End If
                                        Case "MACP_Code", "ConditionCode"
                                            ' A null condition code is logged as required, citing
                                            ' the row's DetailID or ConditionID, and stored as
                                            ' "MGO".
                                            If IsDBNull(fldCurrentPipe.Value) Then
                                                If mbValidateLorriLia Then
                                                    LogDataProblem(mCurrentInspectionNameStruct, "The field MACP_Code is required and must contain a valid MACP Condition Code. (DetailID = " & rsDetails.Fields("DetailID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                Else
                                                    LogDataProblem(mCurrentInspectionNameStruct, "The field MACP_Code is required and must contain a valid MACP Condition Code. (ConditionID = " & rsDetails.Fields("ConditionID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                End If
                                                rsConditions.Fields("MACP_Code").Value = "MGO"
                                            Else
                                                ' When SubstituteValue returns text that differs
                                                ' from the code, that text is stored and logged as a
                                                ' replacement, without the DetailID or ConditionID
                                                ' reference. Otherwise the row's ID is cited and
                                                ' "MGO" is stored.
                                                If NASSCOValueValidate("Valid_MH_Codes", fldCurrentPipe.Value, rsConditions.Fields("MACP_Code")) = False Then
                                                    strText = "Invalid MACP Code: '" & fldCurrentPipe.Value.ToString & "'"
                                                    ' WriteLine is cleared here because this loop has no
                                                    ' per-field reset of its own.
                                                    WriteLine = False
                                                    strMsg = SubstituteValue("MACP_Code", fldCurrentPipe.Value.ToString, msngValidationMajorVersion)
                                                    If Not (fldCurrentPipe.Value.ToString = strMsg) Then WriteLine = True : strText = strText & ".  Substitution: '" & strMsg & "'"
                                                    If WriteLine Then
                                                        LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, False, InspectionTypes.itManhole, InspectionID)
                                                        rsConditions.Fields("MACP_Code").Value = strMsg
                                                    Else
                                                        If mbValidateLorriLia Then
                                                            LogDataProblem(mCurrentInspectionNameStruct, strText & " (DetailID = " & rsDetails.Fields("DetailID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                        Else
                                                            LogDataProblem(mCurrentInspectionNameStruct, strText & " (ConditionID = " & rsDetails.Fields("ConditionID").Value.ToString & ")", DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                        End If
                                                        rsConditions.Fields("MACP_Code").Value = "MGO"
                                                    End If
                                                Else
                                                    rsConditions.Fields("MACP_Code").Value = fldCurrentPipe.Value
                                                End If
                                            End If
                                        Case Else
                                            Try
                                                ' Other columns are copied to the target column with
                                                ' the mapped name, when that column exists.
                                                If FieldExists(rsConditions, NASSCOFieldName(fldCurrentPipe.Name)) Then
                                                    rsConditions.Fields(NASSCOFieldName(fldCurrentPipe.Name)).Value = fldCurrentPipe.Value
                                                End If
                                            Catch com2
                                                ' On a COM error, a column the destination marks as
                                                ' required is filled with what PlaceholderValue
                                                ' returns for the target field, so the row can still
                                                ' be saved. The error is logged either way.
                                                If DestinationFieldIsRequired(rsConditions.Fields(NASSCOFieldName(fldCurrentPipe.Name)).Properties("BASETABLENAME").Value.ToString, NASSCOFieldName(fldCurrentPipe.Name)) Then
                                                    rsConditions.Fields(NASSCOFieldName(fldCurrentPipe.Name)).Value = PlaceholderValue(rsConditions.Fields(NASSCOFieldName(fldCurrentPipe.Name)))
                                                End If
                                                Select Case com2.ErrorCode
                                                    Case &H80020005
                                                        LogDataProblem(mCurrentInspectionNameStruct, TypeMismatchDescription(rsConditions.Fields(NASSCOFieldName(fldCurrentPipe.Name)), fldCurrentPipe), DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                    Case Else
                                                        LogDataProblem(mCurrentInspectionNameStruct, com2.Message, DataProblem.dpStructural, False, InspectionTypes.itManhole, InspectionID)
                                                End Select
                                            End Try

                                    End Select
                                Catch ex3
                                End Try
                            Next

                            bRetryUpdate = True 'Set this flag to true, set it to false if we get an error in the next block
                            ' This is the same retry rule as for the manhole row, except that a
                            ' cancelled condition row does not affect the remaining rows or the
                            ' manhole.
                            While bRetryUpdate = True
                                Try
                                    rsConditions.Update()
                                    bRetryUpdate = False
                                Catch com5
                                    ErrorTranslate(mCurrentInspectionNameStruct, com5.Message, rsConditions, bRetryUpdate, InspectionTypes.itManhole, InspectionID)
                                    If bRetryUpdate = False Then
                                        rsConditions.CancelUpdate()
                                    End If
                                End Try
                            End While

                            ' Progress advances once per condition row, saved or not, matching the
                            ' count added to the total up front.
                            IncrementProgressStruct()
                            rsDetails.MoveNext()
                        End While
                        ' Both condition recordsets are closed here so the same objects can be
                        ' reopened for the next manhole.
                        rsDetails.Close()
                        rsConditions.Close()

                        'Copy MH_Connections Data to new table
                        If mbValidateLorriLia Then
                            ' Connection rows are selected by the source key: MHID in MHRuns for
                            ' LorriLia sources, InspectionID in MH_Connections otherwise.
                            sSQL = "SELECT * FROM MHRuns WHERE MHID = " & InspectionID
                        Else
                            sSQL = "SELECT * FROM MH_Connections WHERE InspectionID = " & InspectionID
                        End If
                        rsLines.Open(sSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                        sSQL = "MH_Connections"
                        ' The target MH_Connections table is opened per manhole, like
                        ' MH_Conditions, and closed after its rows.
                        rsLines2.Open(sSQL, mconDest, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

                        While Not rsLines.EOF
                            ' LorriLia marks direction in a Boolean "Outgoing" column; other
                            ' sources use a "Direction" text column. sSQL is reused here to hold
                            ' that column name.
                            If Me.mbValidateLorriLia Then
                                sSQL = "Outgoing"
                            Else
                                sSQL = "Direction"
                            End If
                            ' The connection name built from the pipe number and the direction
                            ' column prefixes every connection log message below and is passed to
                            ' ErrorTranslate on a failed Update.
                            mCurrentMHConNameStruct = MACPConnectionName(rsLines.Fields("Pipe_Number"), rsLines.Fields(sSQL))

                            ' Each source connection row starts one pending target row, filled by
                            ' the field loop and saved by the retry loop that follows.
                            rsLines2.AddNew()
                            For Each fldCurrentLines In rsLines.Fields
                                'validate values copied to rsLines2
                                WriteLine = False
                                ' WriteLine is cleared just above for each field, so substitution
                                ' flags stay per column here as well.
                                Select Case fldCurrentLines.Name
                                    ' Both the source parent key and the LorriLia run ID are
                                    ' replaced by the target manhole's new ID.
                                    Case "InspectionID", "MHRunID"
                                        rsLines2.Fields("InspectionID").Value = NewInspectionID
                                    ' ConnectionID is not copied to the target row.
                                    Case "ConnectionID"
                                    Case "Material"
                                        ' Connection materials are checked against Valid_Materials
                                        ' whatever the major version. A failure is logged and
                                        ' stored as "Vitrified Clay Pipe".
                                        If NASSCOValueValidate("Valid_Materials", fldCurrentLines.Value, rsLines2.Fields(fldCurrentLines.Name)) = False Then
                                            LogDataProblem(mCurrentInspectionNameStruct, mCurrentMHConNameStruct & ": Invalid Pipe Connection Material '" & fldCurrentLines.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            rsLines2.Fields(fldCurrentLines.Name).Value = "Vitrified Clay Pipe"
                                        Else
                                            rsLines2.Fields(fldCurrentLines.Name).Value = fldCurrentLines.Value
                                        End If
                                    Case "Outgoing"
                                        ' The LorriLia Boolean becomes the target's "Out" or "In"
                                        ' text.
                                        If CBool(rsLines.Fields("Outgoing").Value) Then
                                            rsLines2.Fields("Direction").Value = "Out"
                                        Else
                                            rsLines2.Fields("Direction").Value = "In"
                                        End If
                                    Case "Shape"
                                        ' A failing connection shape is logged and stored as
                                        ' "Circular".
                                        If NASSCOValueValidate("Valid_Shapes", fldCurrentLines.Value, rsLines2.Fields(fldCurrentLines.Name)) = False Then
                                            LogDataProblem(mCurrentInspectionNameStruct, mCurrentMHConNameStruct & ": Invalid Pipe Shape '" & fldCurrentLines.Value.ToString & "'", DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            rsLines2.Fields(fldCurrentLines.Name).Value = "Circular"
                                        Else
                                            rsLines2.Fields(fldCurrentLines.Name).Value = fldCurrentLines.Value
                                        End If
                                    Case "Pipe_Condition"
                                        ' Blank values are turned into DBNull before the check, so
                                        ' empty text and null are validated the same way.
                                        vPipeCondition = fldCurrentLines.Value

                                        If HasData(vPipeCondition) = False Then
                                            vPipeCondition = DBNull.Value
                                        End If
                                        ' A failing pipe condition is replaced only when
                                        ' SubstituteValue returns different text. Otherwise it is
                                        ' logged with no assignment.
                                        If Not NASSCOValueValidate("Valid_MH_Pipe_Seal_Conditions", vPipeCondition, rsLines2.Fields(fldCurrentLines.Name)) Then
                                            strText = mCurrentMHConNameStruct & ": Invalid Pipe Condition: '" & fldCurrentLines.Value.ToString & "'"
                                            strMsg = SubstituteValue("Pipe_Condition", fldCurrentLines.Value.ToString, msngValidationMajorVersion)
                                            If Not (fldCurrentLines.Value.ToString = strMsg) Then WriteLine = True : strText = strText & ".  Substitution: '" & strMsg & "'"
                                            If WriteLine Then
                                                LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itMHConnection, InspectionID)
                                                rsLines2.Fields(fldCurrentLines.Name).Value = strMsg
                                            Else
                                                LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            End If
                                        Else
                                            'Special Condition Code Pass Through ie: Connect with Special_Condition
                                            If HasData(fldCurrentLines.Value) Then
                                                ' A value that passes but is empty is not assigned,
                                                ' so the target field gets no value from this
                                                ' column.
                                                rsLines2.Fields(fldCurrentLines.Name).Value = fldCurrentLines.Value
                                            End If
                                        End If
                                    Case "Seal_Condition"
                                        ' Seal condition follows the same rules as pipe condition
                                        ' and uses the same Valid_MH_Pipe_Seal_Conditions list.
                                        vSealCondition = fldCurrentLines.Value

                                        If HasData(vSealCondition) = False Then
                                            vSealCondition = DBNull.Value
                                        End If
                                        If Not NASSCOValueValidate("Valid_MH_Pipe_Seal_Conditions", vSealCondition, rsLines2.Fields(fldCurrentLines.Name)) Then
                                            strText = mCurrentMHConNameStruct & ": Invalid Pipe Seal Condition: '" & fldCurrentLines.Value.ToString & "'"
                                            strMsg = SubstituteValue("Seal_Condition", fldCurrentLines.Value.ToString, msngValidationMajorVersion)
                                            If Not (fldCurrentLines.Value.ToString = strMsg) Then WriteLine = True : strText = strText & ".  Substitution: '" & strMsg & "'"
                                            If WriteLine Then
                                                LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructuralWithReplacement, True, InspectionTypes.itMHConnection, InspectionID)
                                                rsLines2.Fields(fldCurrentLines.Name).Value = strMsg
                                            Else
                                                LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            End If
                                        Else
                                            'Special Condition Code Pass Through ie: Connect with Special_Condition
                                            If HasData(fldCurrentLines.Value) Then
                                                rsLines2.Fields(fldCurrentLines.Name).Value = fldCurrentLines.Value
                                            End If
                                        End If
                                    Case "Special_Condition"
                                        ' A null or invalid special condition gets its own
                                        ' message, and both store "Force Main".
                                        If NASSCOValueValidate("Valid_MH_Pipe_Special_Conditions", fldCurrentLines.Value, rsLines2.Fields(fldCurrentLines.Name)) = False Then
                                            If IsDBNull(fldCurrentLines.Value) Then
                                                strText = mCurrentMHConNameStruct & ": The field [Special_Condition] is required."
                                            Else
                                                strText = mCurrentMHConNameStruct & ": Invalid Pipe Special Condition: '" & fldCurrentLines.Value.ToString & "'"
                                            End If
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            rsLines2.Fields("Special_Condition").Value = "Force Main"
                                        Else
                                            rsLines2.Fields(fldCurrentLines.Name).Value = fldCurrentLines.Value
                                        End If
                                    Case "Clock_Position"
                                        ' Clock_Position must be present and numeric. Example: "3"
                                        ' passes IsNumeric and is copied, while "3 o'clock" is
                                        ' logged as a type mismatch and stored as 1, the same
                                        ' value used for a null.
                                        If IsDBNull(fldCurrentLines.Value) Then
                                            strText = mCurrentMHConNameStruct & ": The field [Clock_Position] is required."
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            rsLines2.Fields("Clock_Position").Value = 1
                                        ElseIf IsNumeric(fldCurrentLines.Value) Then
                                            rsLines2.Fields("Clock_Position").Value = fldCurrentLines.Value
                                        Else
                                            strText = mCurrentMHConNameStruct & ": " & TypeMismatchDescription(rsLines2.Fields("Clock_Position"), fldCurrentLines)
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            rsLines2.Fields("Clock_Position").Value = 1
                                        End If
                                    Case "Pipe_Number"
                                        ' A null pipe number is logged as required and stored as
                                        ' 1; any other value is copied unchecked.
                                        If IsDBNull(fldCurrentLines.Value) Then
                                            strText = mCurrentMHConNameStruct & ": The field [Pipe_Number] is required."
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            rsLines2.Fields("Pipe_Number").Value = 1
                                        Else
                                            rsLines2.Fields("Pipe_Number").Value = fldCurrentLines.Value
                                        End If
                                    Case "Direction"
                                        ' A failing direction is logged and stored as "In".
                                        ' LorriLia sources have no Direction column and set it
                                        ' from Outgoing above instead.
                                        If NASSCOValueValidate("Valid_MH_Pipe_Direction", fldCurrentLines.Value, rsLines2.Fields(fldCurrentLines.Name)) = False Then
                                            strText = mCurrentMHConNameStruct & ": Invalid Pipe Direction: '" & fldCurrentLines.Value.ToString & "'"
                                            LogDataProblem(mCurrentInspectionNameStruct, strText, DataProblem.dpStructural, True, InspectionTypes.itMHConnection, InspectionID)
                                            rsLines2.Fields("Direction").Value = "In"
                                        Else
                                            rsLines2.Fields(fldCurrentLines.Name).Value = fldCurrentLines.Value
                                        End If
                                    Case Else
                                        ' Unlisted columns are copied by name when the target has
                                        ' them. A COM error during the copy is dropped without a
                                        ' log entry.
                                        Try
                                            If FieldExists(rsLines2, fldCurrentLines.Name) Then
                                                rsLines2.Fields(fldCurrentLines.Name).Value = fldCurrentLines.Value
                                            End If
                                        Catch com3
                                        End Try
                                End Select

                            Next

                            bRetryUpdate = True 'Set this flag to true, set it to false if we get an error in the next block
                            ' This is the same retry rule as for conditions. ErrorTranslate here
                            ' receives the connection name as its label, and itManhole as the
                            ' inspection type.
                            While bRetryUpdate = True
                                Try
                                    rsLines2.Update()
                                    bRetryUpdate = False 'Didn't give me an error, so lets exit.
                                Catch com6
                                    ErrorTranslate(mCurrentMHConNameStruct, com6.Message, rsLines2, bRetryUpdate, InspectionTypes.itManhole, InspectionID)
                                    If bRetryUpdate = False Then
                                        rsLines2.CancelUpdate()
                                    End If
                                End Try
                            End While

                            ' Progress advances once per connection row, saved or not.
                            IncrementProgressStruct()
                            rsLines.MoveNext()
                        End While
                        ' Both connection recordsets are closed so they can be reopened for the
                        ' next manhole.
                        rsLines2.Close()
                        rsLines.Close()

                        ' The event argument is mCurrentMHConNameStruct, the name set for the last
                        ' connection row read. With no connection rows it keeps the value it held
                        ' before.
                        RaiseEvent InspectionAnalyzed(mCurrentMHConNameStruct)
                        ' Cancellation is checked once per saved manhole, after its children. Exit
                        ' Do skips that manhole's own progress step and goes straight to closing
                        ' the target.
                        If mBGWValidateNASSCOStruct.CancellationPending Then mbAbort = True : Exit Do
                    End If 'check bRequiredFieldRoutingOK

                    ' Each manhole adds one progress step, whether or not its row was saved.
                    IncrementProgressStruct()
                    rsManhole.MoveNext()
                Loop

                Try
                    ' The target recordset and connection are closed after the loop; errors while
                    ' closing are ignored.
                    rsManhole2.Close()
                    mconDest.Close()
                Catch com7
                End Try

                ' An exception anywhere in the copy loop ends the loop; it is logged, and the
                ' recordsets and connection still open are closed in the Catch.
                rsManhole.Close()
            Catch ex5
                ' The entry is logged under the name and source key of the manhole being copied
                ' when the exception was raised.
                LogDataProblem(mCurrentInspectionNameStruct, ex5.Message, DataProblem.dpStructural, True, InspectionTypes.itManhole, InspectionID)
                Try
                    ' Cleanup closes whichever of these objects is still open; errors during
                    ' cleanup are ignored, so the original exception stays the only log entry.
                    If rsDetails.State = ADOR.ObjectStateEnum.adStateOpen Then rsDetails.Close()
                    If rsLines.State = ADOR.ObjectStateEnum.adStateOpen Then rsLines.Close()
                    If rsManhole.State = ADOR.ObjectStateEnum.adStateOpen Then rsManhole.Close()
                    If mconDest.State = ADODB.ObjectStateEnum.adStateOpen Then mconDest.Close()
                Catch ex
                End Try
            End Try
        End If

        'Now let's tally and throw some events if needed
        WarningLevelCheck()

        ' The two events are raised independently, from the flags as they stand after
        ' WarningLevelCheck, so one run can raise both, either or neither.
        If mbNonComplianceInvalid Then
            RaiseEvent InvalidSourceDetected()
        End If

        If mbNonComplianceWarning Then
            RaiseEvent NonCompliantSourceDetected()
        End If

    End Sub
#End Region 'Background process methods

#End Region 'Methods
End Class
End Namespace
