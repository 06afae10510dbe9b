Imports PACE
Imports ADOR.CursorTypeEnum
Imports ADOR.LockTypeEnum

Imports ADOX
Imports System.Math
Imports ADODB.ParameterDirectionEnum
Imports C1.Win.C1FlexGrid
Imports NASCCOGeneral.General

Imports OblaVan.General

Namespace PT.NASSCO
Partial Public Class NASSCOValidate

#Region "Validation"

#Region "Incidents"

    ''' <summary>
    ''' Validates each condition row of one inspection against the rules tables and logs each data
    ''' problem against the inspection. The checks cover distance, dimensions, clocks, joint,
    ''' continuous flag, percentage, remarks and material. Inspection-wide checks follow the loop.
    ''' </summary>
    Private Sub ValidateNASSCOIncidentsProc(ByVal conPACPData As ADODB.Connection, _
                                            ByVal conPACPLogic As ADODB.Connection, _
                                            ByVal InspectionID As Long, ByVal bMetric As Boolean)

        'Must provide:      coPACPData - Connection object pointer to the pacp validation data file.
        '                   coPACPLogic - Connection object pointer to the pacp validation logic file.
        '                   InspectionID - Long provided by the Inspection table

        Dim ValCodes As ADOR.Recordset

        Dim ValLogic As ADOR.Recordset           'Recordset object used to hold the list of valid codes
        Dim bNoLogic As Boolean

        Dim CondCode As String

        Dim CondID As Long
        Dim Value As Long               'Long variable for temporary number storage
        Dim ValueSingle As Single       'Single variable for temporary number storage

        Dim strErrorMsg As String = ""

        Dim strDescript As String
        Dim strDataProblem As String

        Dim strCodeClause As String
        Dim strSQL As String
        Dim strConstraint As String
        Dim strUnitsText As String
        Dim AssessmentPrefix As String = ""
        Dim AssessmentPrefixValue As String = ""
        Dim CodeFieldName As String
        Dim LocationFieldName As String
        Dim strClockField As String

        Dim strCurrentError As String

        Dim strLogicVersion As String
        Dim bExpectedJoint As Boolean

        ' The logic version is formatted to one decimal, so 6 becomes "6.0" for manual references.
        strLogicVersion = Strings.Format(mPACPLogicVersion, "0.0")

        ' LorriLia data keeps all inspection types in one Details table, keyed by a different ID
        ' column per type and using Footage for distance. PACP data uses a separate table per
        ' type, each keyed by InspectionID.
        If mbValidateLorriLia Then
            If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                strSQL = "SELECT * FROM Details WHERE ConnectionID=" & InspectionID
            ElseIf mCurrentInspectionTypeProc = InspectionTypes.itManhole Then
                strSQL = "SELECT * FROM Details WHERE MHID=" & InspectionID
            Else
                strSQL = "SELECT * FROM Details WHERE RunID=" & InspectionID
            End If
            CodeFieldName = "ConditionCode"
            LocationFieldName = "Footage"
        Else
            If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                strSQL = "SELECT * FROM LACP_Conditions WHERE InspectionID=" & InspectionID
                CodeFieldName = "PACP_Code"
            ElseIf mCurrentInspectionTypeProc = InspectionTypes.itManhole Then
                strSQL = "SELECT * FROM MH_Conditions WHERE InspectionID=" & InspectionID
                CodeFieldName = "MACP_Code"
            Else
                strSQL = "SELECT * FROM Conditions WHERE InspectionID=" & InspectionID
                ' Source versions up to 2.2 name the code column with a space, and later versions
                ' use an underscore.
                If msngSourceMajorVersion <= 2.2F Then   'code field name changed from PACP Code to PACP_Code at some version of PACP 4.0
                    CodeFieldName = "PACP Code"
                Else
                    CodeFieldName = "PACP_Code"
                End If
            End If
            LocationFieldName = "Distance"
        End If

        ' Any exception in this block ends validation of the inspection and is logged against it.
        ' The remaining rows, the force-code, reversal and continuous checks, and the
        ' missing-logic note below are then all skipped.
        Try
            '   Opens a recordset to look up the current inspection
            ValCodes = New ADOR.Recordset
            ' A static cursor is used so that RecordCount is accurate after the loop. A
            ' forward-only cursor would report -1.
            ValCodes.Open(strSQL, conPACPData, adOpenStatic, adLockReadOnly)
            ' The lateral code column is LACP_Code where the file has one, as the import reads it.
            If CodeFieldName = "PACP_Code" AndAlso FieldExists(ValCodes, "LACP_Code") Then CodeFieldName = "LACP_Code"

            'Cycle through the recordset until at the end
            Do While Not ValCodes.EOF


                'Check to see if the current record contains a code
                If IsDBNull(ValCodes(CodeFieldName).Value) Then
                    ' A null code becomes "", so the length test below skips all code-specific
                    ' checks for the row.
                    CondCode = "" 'Isn't a null string
                Else
                    CondCode = ValCodes(CodeFieldName).Value.ToString() 'Condition code is set to a string
                End If

                'Check the dimensions
                For Each udfDimension As ADOR.Field In ValCodes.Fields
                    ' Every numeric field of the row is range-checked, including rows with no
                    ' condition code.
                    If FieldIsNumeric(udfDimension) Then
                        strCurrentError = DetailErrorPrefix(ValCodes)
                        ' The units flag passed here comes from mbIsMetric, not from the bMetric
                        ' parameter used to format distances.
                        NASSCOMinMaxValidate(udfDimension.Value.ToString(), mCurrentInspectionTypeProc, udfDimension.Name, Not mbIsMetric, strCurrentError, InspectionID)
                    ElseIf (udfDimension.Name = "Dimension1" Or udfDimension.Name = "Dimension2") And IsNumeric(udfDimension.Value) Then
                        strCurrentError = DetailErrorPrefix(ValCodes)
                        NASSCOMinMaxValidate(udfDimension.Value.ToString(), mCurrentInspectionTypeProc, udfDimension.Name, Not mbIsMetric, strCurrentError, InspectionID)
                    End If

                Next

                ' Only rows with a code get distance, code-specific and logic-table checks.
                If CondCode.Length > 0 Then ' Any code means there is a problem

                    ' CondID is read only for source versions above 2.2. Otherwise, messages carry
                    ' whatever strErrorMsg last held, which starts as "".
                    If msngSourceMajorVersion > 2.2F Then
                        'Get the condition ID or the detail ID for reporting
                        If mbValidateLorriLia Then
                            CondID = ValCodes.Fields("DetailID").Value
                            'NWC IDs are essentially LongIDs, so they are longs
                            strErrorMsg = " (DetailID = " & CondID & ")"
                        Else
                            CondID = ValCodes.Fields("ConditionID").Value
                            'NWC IDs are essentially LongIDs, so they are longs
                            strErrorMsg = " (ConditionID = " & CondID & ")"
                        End If
                    End If
                    'Check to see if the distance is a null value (watch for legacy conversions)
                    If IsDBNull(ValCodes(LocationFieldName).Value) Then
                        ' With no distance, later messages use "(unknown distance)" in place of a
                        ' distance, and strConstraint omits the distance.
                        strConstraint = "The code [" & CondCode & "] "
                        strUnitsText = "(unknown distance)"
                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & _
                                "requires a distance value." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                    Else
                        ValueSingle = ValCodes(LocationFieldName).Value 'Put distance into temporary variable

                        If bMetric Then
                            ' Distances are shown to one decimal, so 12.34 becomes "12.3 meters"
                            ' in metric or "12.3′" otherwise.
                            strUnitsText = Strings.Format(ValueSingle, "0.0") & " meters"
                            strConstraint = "The code [" & CondCode & "] at " & strUnitsText & " "
                        Else
                            strUnitsText = Strings.Format(ValueSingle, "0.0") & "′"
                            strConstraint = "The code [" & CondCode & "] at " & strUnitsText & " "
                        End If

                    End If
                    'Validate the code-specific information

                    Select Case CondCode

                        Case "DI"
                            If mbIsMetric Then
                                ' CInt rounds before the Mod, so 25.6 becomes 26 and passes, while
                                ' 25 is logged. A null value throws here, and the outer Catch then
                                ' ends the whole inspection.
                                If CInt(ValCodes(DetailFieldNameNormalize(ConditionFields.cfValue1)).Value) Mod 13 <> 0 Then
                                    strDataProblem = "The code [DI] is measured in millimeters to the nearest multiple of 13mm."
                                    LogDataProblem(mCurrentInspectionNameProc, strDataProblem, DataProblem.dpProceduralFoolish, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            Else
                                ' Single Mod 0.5 passes 6.5 and logs 6.25.
                                If CSng(ValCodes(DetailFieldNameNormalize(ConditionFields.cfValue1)).Value) Mod 0.5 <> 0 Then
                                    strDataProblem = "The code [DI] is measured in millimeters to the nearest ½ inch."
                                    LogDataProblem(mCurrentInspectionNameProc, strDataProblem, DataProblem.dpProceduralFoolish, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If
                        Case "SRIM", "SRIC", "SRIZ", "SAVM", "SAVC", "SAVZ", "SAPM", "SAPC", "SAPZ",
                             "SAMM", "SAMC", "SAMZ", "SRVM", "SRVC", "SRVZ", "SRPM", "SRPC", "SRPZ",
                             "SRCM", "SRCC", "SRCZ", "SMWM", "SMWC", "SMWZ", "SCPM", "SCPC", "SCPZ"
                            ' The message is chosen by the last letter of the code. Every code in
                            ' this list ends in M, C or Z.
                            If CondCode.EndsWith("M") Then
                                strDataProblem = "The modifier Mechanical (M) applies to the Surface Spalling (SSS) and Other (SZ) surface damage codes."
                            ElseIf CondCode.EndsWith("C") Then
                                strDataProblem = "The modifier Chemical (C) applies to the Surface Spalling (SSS) and Other (SZ) surface damage codes."
                            Else 'code ends in Z
                                strDataProblem = "The modifier Not evident (Z) applies to the Surface Spalling (SSS) and Other (SZ) surface damage codes."
                            End If
                            ' The manual reference depends on the validation major version, with
                            ' version 6 and later citing v6.0.
                            If msngValidationMajorVersion >= 6 Then
                                strDataProblem = strDataProblem & "  See PACP Reference Manual v6.0 page 5-33."
                            Else
                                strDataProblem = strDataProblem & "  See PACP Reference Manual v4.x page 5-33"
                            End If
                            LogDataProblem(mCurrentInspectionNameProc, "Code [" & CondCode & "] at " & strUnitsText & ": " & strDataProblem, DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)

                        Case "RPZ", "RPZD"
                            If msngValidationMajorVersion >= 6 Then
                                'Should have clocks
                                strClockField = DetailFieldNameNormalize(ConditionFields.cfClockFrom) 'Field name for the current PACP version/programming
                                ' This applies only to v6 rules. A missing Clock At/From on
                                ' RPZ/RPZD is reported as unclear rather than procedural.
                                If Not HasData(ValCodes.Fields(strClockField).Value) Then 'Clock data requirements
                                    strDataProblem = "Code [" & CondCode & "] at " & strUnitsText & ".  The PACP Reference Manual v6.0 page 5-72 indicates one or two clock references is required.  Appendix A indicates clock positions are not used.  "
                                    strDataProblem = strDataProblem & "The nature of the code (point repair) suggests that clock references would be appropriate."
                                    LogDataProblem(mCurrentInspectionNameProc, strDataProblem, DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If
                    End Select

                    'Check clock position validity, as applicable.
                    'If clock position value 1
                    strClockField = DetailFieldNameNormalize(ConditionFields.cfClockFrom) 'Field name for the current PACP version/programming
                    'Check to see if the Clock At/From value is valid
                    If Not IsDBNull(ValCodes(strClockField).Value) Then
                        ' Assigning to a Long rounds fractional clock values first, so 12.6
                        ' becomes 13 and is reported, while 12.4 becomes 12 and passes.
                        Value = ValCodes(strClockField).Value
                        If Value < 1 Or Value > 12 Then
                            LogDataProblem(mCurrentInspectionNameProc, _
                                    strConstraint & "requires clock position values between 1 and 12.  " & _
                                    Value & " is an invalid Clock At/From reference.", DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                        End If
                    End If

                    ' Check to see if the Clock To value is valid
                    strClockField = DetailFieldNameNormalize(ConditionFields.cfClockTo) 'Field name for the current PACP version/programming
                    If Not IsDBNull(ValCodes(strClockField).Value) Then
                        Value = ValCodes(strClockField).Value
                        If Value < 1 Or Value > 12 Then
                            LogDataProblem(mCurrentInspectionNameProc, _
                                    strConstraint & "requires clock position values between 1 and 12.  " & _
                                    Value & " is an invalid Clock To reference.", DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                        End If
                    End If

                    'Manhole specific validations
                    If mCurrentInspectionTypeProc = InspectionTypes.itManhole Then
                        'With manholes, if it has a step, it much occur in some part of the steps
                        If FieldExists(ValCodes, "Step") AndAlso CBool(ValCodes.Fields("Step").Value) Then
                            'The step is specified
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfMHComponent) 'Field name for the current PACP version/programming
                            If HasData(ValCodes.Fields(strClockField).Value) Then
                                ' The component is compared upper-cased, so both the letter codes
                                ' and the full words are caught in any case.
                                Select Case ValCodes.Fields(strClockField).Value.ToString.ToUpper
                                    Case "B", "C", "BENCH", "CHANNEL"
                                        strDataProblem = strConstraint + "is associated with a step; "
                                        strDataProblem = strDataProblem + "step-related codes do not apply in the Bench or Channel components."
                                        ' At this point, strErrorMsg still holds the condition ID
                                        ' unless an earlier row set it to a manual reference.
                                        strDataProblem = strDataProblem + strErrorMsg
                                        LogDataProblem(mCurrentInspectionNameProc, _
                                                   strDataProblem, DataProblem.dpProcedural, _
                                                   False, mCurrentInspectionTypeProc, _
                                                   InspectionID)
                                End Select
                            End If
                        End If
                    End If
                    'This portion checks the code table now
                    'Check to see if connection open (may be closed)
                    If Not conPACPLogic Is Nothing Then
                        ' Single quotes in the code are doubled so the SQL literal stays intact.
                        ' For example, O'X becomes O''X.
                        strSQL = "SELECT * FROM Valid_Codes WHERE Code = '" & Replace(CondCode, "'", "''") & "'"

                        ValLogic = New ADOR.Recordset
                        ValLogic.Open(strSQL, conPACPLogic, adOpenStatic, adLockReadOnly)

                        'Check to be sure the code is found (note that an illegal code was checked earlier)
                        If ValLogic.RecordCount = 1 Then 'record found
                            ' Example: " See PACP Reference Manual v6.0 page " followed by the
                            ' BookPage value. The version comes from strLogicVersion.
                            strDescript = " See PACP Reference Manual v" & strLogicVersion & " page " & ValLogic.Fields("BookPage").Value.ToString & "."
                            'Look at the cross-referenced information
                            strErrorMsg = strDescript    ' this sets the common error string to the manual reference

                            'Should some form of clock be present?
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfClockFrom) 'Field name for the current PACP version/programming
                            'Check to see if a Clock At/From value is present
                            If ValLogic.Fields("CircAtRequired").Value Then
                                If IsDBNull(ValCodes(strClockField).Value) Then 'No clock value specified
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires a starting clock position." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            Else 'Shouldn't be a Clock At/From
                                If Not IsDBNull(ValCodes(strClockField).Value) Then 'Clock value specified
                                    ' Together with the RPZ/RPZD check above, a v6 row of these
                                    ' codes is flagged whether or not it has a clock. Each path
                                    ' explains the conflicting manual guidance, and this path is
                                    ' ranked dpProceduralFoolish rather than dpProcedural.
                                    If (CondCode = "RPZ" Or CondCode = "RPZD") And msngValidationMajorVersion >= 6 Then
                                        strDataProblem = strConstraint & "cannot have an associated Clock At/From position.  The PACP Reference Manual v6.0 page 5-72 indicates one or two clock references is required.  Appendix A indicates clock positions are not used.  "
                                        strDataProblem = strDataProblem & "The nature of the code (point repair) suggests that clock references would be appropriate."
                                        LogDataProblem(mCurrentInspectionNameProc, strDataProblem, DataProblem.dpProceduralFoolish, False, mCurrentInspectionTypeProc, InspectionID)

                                    Else
                                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot have an associated Clock At/From position." & strDescript, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                    End If
                                End If
                            End If

                            'Should a join be present (or present as an implied condition)
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfJoint) 'Field name for the current PACP version/programming
                            ' Joint checks run only for codes whose logic row does not enable the
                            ' joint field.
                            If Not CBool(ValLogic.Fields("JointEnabled").Value) Then
                                If mbValidateLorriLia Then
                                    If HasData(ValCodes.Fields(strClockField).Value) Then
                                        ' The LorriLia data stores the joint as the text "J",
                                        ' while PACP tables store a boolean.
                                        bExpectedJoint = ValCodes.Fields(strClockField).Value.ToString = "J"
                                    Else
                                        bExpectedJoint = False
                                    End If
                                Else
                                    ' CBool of a null joint field throws, which the outer Catch
                                    ' turns into an early end of validation.
                                    bExpectedJoint = CBool(ValCodes.Fields(strClockField).Value)
                                End If
                                If bExpectedJoint Then 'joint is checked
                                    ' When the joint is set, codes whose joint is implied or
                                    ' neither implied nor required are reported. Codes that
                                    ' require a joint pass.
                                    If JointImplied(CondCode) Then 'But not should not be present
                                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & "implies the defect occurs at or near a joint.  The Joint field is not used.", DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                    ElseIf Not JointRequired(CondCode) Then
                                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot occur at or near a joint.", DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                    End If
                                Else 'joint is unchecked
                                    ' A missing joint on a joint-required code is reported only
                                    ' for PACP sources, because the LorriLia text flag is not
                                    ' checked here.
                                    If JointRequired(CondCode) And Not mbValidateLorriLia Then
                                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & "must occur at or near a joint. (Joint value is currently FALSE).", DataProblem.dpProceduralFoolish, False, mCurrentInspectionTypeProc, InspectionID)
                                    End If
                                End If
                            End If

                            strClockField = DetailFieldNameNormalize(ConditionFields.cfContinuous)
                            ' Any data in the continuous field is reported for codes that do not
                            ' enable it.
                            If Not CBool(ValLogic.Fields("ContinuousEnabled").Value) Then
                                If HasData(ValCodes.Fields(strClockField).Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot be logged as a continuous defect." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If

                            'Should a clock to be present?
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfClockTo) 'Field name for the current PACP version/programming
                            'Check to see if an ending clock position is present
                            If ValLogic.Fields("CircToRequired").Value Then
                                If IsDBNull(ValCodes(strClockField).Value) Then 'No clock value specified
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires an ending clock position." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If

                            'Should some form of dimension 1 be present?
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfValue1) 'Field name for the current PACP version/programming
                            'Check to see if the first dimension is present
                            If ValLogic.Fields("Value1Required").Value Then
                                If IsDBNull(ValCodes(strClockField).Value) Then 'No dimension value specified
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires a dimension value." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If

                            strClockField = DetailFieldNameNormalize(ConditionFields.cfValue2)
                            'Check to see if the second dimension is present
                            If ValLogic.Fields("Value2Required").Value Then
                                If IsDBNull(ValCodes(strClockField).Value) Then 'No dimension value specified
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires two dimension values." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If

                            strClockField = DetailFieldNameNormalize(ConditionFields.cfValuePercent)
                            'Check to see if a percentage is present
                            If ValLogic.Fields("ValuePercentRequired").Value Then
                                If IsDBNull(ValCodes(strClockField).Value) Then 'No percent value specified
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires a percentage value." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                Else
                                    ' If the logic row leaves PercentMin or PercentMax null, the
                                    ' range defaults to 0 to 100.
                                    Dim lngMinPercent As Integer = 0
                                    Dim lngMaxPercent As Integer = 100
                                    If Not IsDBNull(ValLogic.Fields("PercentMin").Value) Then
                                        lngMinPercent = CInt(ValLogic.Fields("PercentMin").Value)
                                    End If
                                    If Not IsDBNull(ValLogic.Fields("PercentMax").Value) Then
                                        lngMaxPercent = CInt(ValLogic.Fields("PercentMax").Value)
                                    End If
                                    ' CInt rounds the stored percentage before comparing, so 100.4
                                    ' becomes 100 and passes a maximum of 100.
                                    If CInt(ValCodes(strClockField).Value) < lngMinPercent Then
                                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires a percentage value of at least " & lngMinPercent & "%." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                    End If
                                    If CInt(ValCodes(strClockField).Value) > lngMaxPercent Then
                                        Select Case CondCode
                                            Case "LL", "LLU", "LLD", "LR", "LRU", "LRD", "LU", "LD" 'Unknown justification.  To catch if values are like 100, 120
                                                ' For line-bend codes, values above the maximum up
                                                ' to 200 are logged. Values above 200 get no message
                                                ' here.
                                                If CInt(ValCodes(strClockField).Value) <= 200 Then 'Within 110-200
                                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires a percentage value less than or equal to " & lngMaxPercent & "%.  Line bends greater than 90° are invalid.", DataProblem.dpProceduralFoolish, False, mCurrentInspectionTypeProc, InspectionID)
                                                End If
                                            ' Deformation percentages over the maximum are logged
                                            ' as unclear rather than procedural.
                                            Case "D", "DV", "DH"
                                                strDataProblem = strConstraint & "has a percentage value of " & ValCodes(strClockField).Value.ToString & "%.  "
                                                strDataProblem = strDataProblem & "Defect codes generally require percentage values less than or equal to 100%, but the use of percentages in the case of deformation is not clearly described."
                                                LogDataProblem(mCurrentInspectionNameProc, strDataProblem, DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                            Case Else
                                                LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires a percentage value less than or equal to " & lngMaxPercent & "%." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                        End Select
                                    End If
                                    'Check that the value is a multiple of 5
                                    ValueSingle = Val(ValCodes(strClockField).Value)
                                    ' Only multiples of 5 pass. For example, 35 gives 7 = Int(7)
                                    ' and passes, while 37 gives 7.4 and is logged.
                                    If ValueSingle / 5 <> Int(ValueSingle / 5) Then
                                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires a percentage value rounded to the nearest 5%.  The percentage value " & ValueSingle & " is considered invalid." & strErrorMsg, DataProblem.dpProceduralFoolish, False, mCurrentInspectionTypeProc, InspectionID)
                                    End If
                                End If
                            Else 'Percentage value not allowed:
                                If Not IsDBNull(ValCodes(strClockField).Value) Then 'But exists.
                                    ' Val drops trailing characters, so "15%" is reported as 15.
                                    ValueSingle = Val(ValCodes(strClockField).Value)   'Removed characters
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot have an associated percentage value.  The percentage value " & ValueSingle & " is considered invalid." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If

                            'Should remarks be present?
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfRemarks)
                            If ValLogic.Fields("RemarksRequired").Value Then
                                If IsDBNull(ValCodes(strClockField).Value) Then 'No remark value specified
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires additional remarks." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                Else 'Check for the string length
                                    ' An empty string counts as missing, the same as null.
                                    ' Whitespace-only remarks pass.
                                    If Len(ValCodes(strClockField).Value) = 0 Then
                                        LogDataProblem(mCurrentInspectionNameProc, strConstraint & "requires additional remarks." & strErrorMsg, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                    End If
                                End If
                            End If

                            If ValLogic.Fields("Obsolete").Value Then
                            End If

                            'Should a first dimension be present?
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfValue1) 'Field name for the current PACP version/programming
                            'Check to see if the first dimension is allowed
                            If Not CBool(ValLogic.Fields("Value1Enabled").Value) Then
                                If Not IsDBNull(ValCodes(strClockField).Value) Then   ' But exists
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot have an associated 1st Dimension value. " & strDescript, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If
                            'Should a second dimension be present?
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfValue2) 'Field name for the current PACP version/programming
                            ' A second dimension is accepted when the code either enables or
                            ' requires it. It is only reported when both flags are false.
                            If Not CBool(ValLogic.Fields("Value2Enabled").Value) And Not CBool(ValLogic.Fields("Value2Required").Value) Then
                                If Not IsDBNull(ValCodes(strClockField).Value) Then   ' But exists
                                    LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot have an associated 2nd Dimension value." & strDescript, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                End If
                            End If

                            'Should a clock to be present?
                            strClockField = DetailFieldNameNormalize(ConditionFields.cfClockTo) 'Field name for the current PACP version/programming
                            'Check to see if an ending clock position is allowed
                            If Not CBool(ValLogic.Fields("CircToEnabled").Value) And Not CBool(ValLogic.Fields("CircToRequired").Value) Then
                                If Not IsDBNull(ValCodes(strClockField).Value) Then   ' But exists
                                    Select Case CondCode
                                        ' For these codes, an extra Clock To value is ranked
                                        ' dpProceduralFoolish instead of dpProcedural.
                                        Case "CH3", "FH3", "CH4", "FH4", "CH2", "FH2"
                                            LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot have an associated Clock To position." & strDescript, DataProblem.dpProceduralFoolish, False, mCurrentInspectionTypeProc, InspectionID)
                                        Case Else
                                            LogDataProblem(mCurrentInspectionNameProc, strConstraint & "cannot have an associated Clock To position." & strDescript, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
                                    End Select
                                End If
                            End If

                            'Check material, if specified.
                            If Not IsDBNull(ValLogic.Fields("MaterialConstraint").Value) And Not String.IsNullOrEmpty(mstrCurrentMaterial) Then
                                If Left(ValLogic.Fields("MaterialConstraint").Value.ToString, 1) = "=" Then 'Exclusive condition
                                    If ValLogic.Fields("MaterialConstraint").Value.ToString.Contains(";") Then
                                        strCodeClause = ValLogic.Fields("MaterialConstraint").Value.ToString
                                        ' List constraints are matched on the quoted name. For
                                        ' example, "='A';'B'" contains "'B'", so material B is
                                        ' accepted. The match is case-sensitive.
                                        If Not strCodeClause.Contains("'" & mstrCurrentMaterial & "'") Then
                                            'Code exclusive to a list of materials that don't include the current one.
                                            LogDataProblem(mCurrentInspectionNameProc, _
                                                           "The code [" & CondCode & "] is not applicable to the material [" & mstrCurrentMaterial & "].", _
                                                           DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                        End If

                                    Else 'Attempt to parse these.
                                        ' For a single-value constraint, quotes and the operator
                                        ' are stripped, so "='A'" becomes "A". The result is then
                                        ' compared exactly with the current material.
                                        strCodeClause = Replace(ValLogic.Fields("MaterialConstraint").Value.ToString, "'", "")
                                        strCodeClause = Replace(strCodeClause, "=", "")
                                        If mstrCurrentMaterial <> strCodeClause Then
                                            'Code exclusive to another material
                                            LogDataProblem(mCurrentInspectionNameProc, _
                                                           "The code [" & CondCode & "] is not applicable to the material [" & mstrCurrentMaterial & "].  " & _
                                                           "See PACP Reference Manual v" & strLogicVersion & " page " & ValLogic.Fields("BookPage").Value.ToString & ".", _
                                                           DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                        End If

                                    End If
                                ElseIf Left(ValLogic.Fields("MaterialConstraint").Value.ToString, 2) = "<>" Then 'Exclusive condition
                                    ' This is the inverse of the "=" branch: here a listed
                                    ' material is the one reported.
                                    If ValLogic.Fields("MaterialConstraint").Value.ToString.Contains(";") Then
                                        strCodeClause = ValLogic.Fields("MaterialConstraint").Value.ToString
                                        If strCodeClause.Contains("'" & mstrCurrentMaterial & "'") Then
                                            'Code exclusive to a list of materials that include the current one.
                                            LogDataProblem(mCurrentInspectionNameProc, _
                                                           "The code [" & CondCode & "] is not applicable to the material [" & mstrCurrentMaterial & "].  " & _
                                                           "See PACP Reference Manual v" & strLogicVersion & " page " & ValLogic.Fields("BookPage").Value.ToString & ".", _
                                                           DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                        End If

                                    Else 'Attempt to parse these.
                                        strCodeClause = Replace(ValLogic.Fields("MaterialConstraint").Value.ToString, "'", "")
                                        strCodeClause = Replace(strCodeClause, "<>", "")
                                        If mstrCurrentMaterial = strCodeClause Then
                                            'Code exclusive to another material
                                            LogDataProblem(mCurrentInspectionNameProc, _
                                                           "The code [" & CondCode & "] is not applicable to the material [" & mstrCurrentMaterial & "].  " & _
                                                           "See PACP Reference Manual v" & strLogicVersion & " page " & ValLogic.Fields("BookPage").Value.ToString & ".", _
                                                           DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                        End If
                                    End If
                                ElseIf ValLogic.Fields("MaterialConstraint").Value.ToString = "{Metal}" Then
                                    If Not IsMetal(mstrCurrentMaterial) Then
                                        LogDataProblem(mCurrentInspectionNameProc, _
                                                       strConstraint & "only applies to metal pipe.  " & _
                                                       "Specified material: " & mstrCurrentMaterial & ".  " & _
                                                       "See PACP Reference Manual v" & strLogicVersion & " page " & ValLogic.Fields("BookPage").Value.ToString & ".", _
                                                       DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
                                    End If
                                End If
                            End If

                        End If 'recordcount=1

                        ' Only recordsets opened in this branch are closed, once per coded row.
                        ValLogic.Close()

                    Else 'dbLogic.state <> open, skip Valid_Codes checks
                        ' The flag is set for every coded row. The note about the missing logic
                        ' file is appended only once, after the loop.
                        bNoLogic = True

                    End If


                End If

                IncrementProgressProc()
                ValCodes.MoveNext()
            Loop

            ' This adds the record count after the per-row increments above.
            mProgressTracker += (ValCodes.RecordCount) 'Adjusts progress tracking based on records processed.

            ValCodes.Close()

            ' Force-code and reversal checks run only for pipe and lateral inspections. The
            ' continuous check runs for all types.
            If mCurrentInspectionTypeProc <> InspectionTypes.itManhole Then
                'Validate the force main of a LACP inspection.
                ValidatePACPForceCodes(conPACPData, InspectionID)

                'Checks for potential reversals:
                ValidatePACPReversals(conPACPData, InspectionID)
            End If

            ValidateContinuous(conPACPData, InspectionID)

            ' Release recordset objects
            ValLogic = Nothing
            ValCodes = Nothing

            If bNoLogic Then
                mstrValidationLogProc = mstrValidationLogProc & vbCrLf & "The logic file " & mstrLogicDB & " could not be located.  Validation cannot not be performed at the condition code level."
            End If

        Catch ex As Exception
            LogDataProblem(mCurrentInspectionNameProc, ex.Message, DataProblem.dpProcedural, False, mCurrentInspectionTypeProc, InspectionID)
        Finally
            If ValLogic IsNot Nothing AndAlso ValLogic.State = ADOR.ObjectStateEnum.adStateOpen Then
                ValLogic.Close()
            End If
            If ValCodes IsNot Nothing AndAlso ValCodes.State = ADOR.ObjectStateEnum.adStateOpen Then
                ValCodes.Close()
            End If
        End Try

    End Sub


#End Region

#End Region

End Class
End Namespace
