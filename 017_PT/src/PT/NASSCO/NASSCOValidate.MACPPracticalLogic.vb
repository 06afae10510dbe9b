' Applies manhole inspection consistency and completeness rules to a single field of the current
' recordset row. Each violation is reported through LogDataProblem against the manhole inspection
' type and the given inspection ID. The caller passes in the name of the field being visited. A
' first Select Case runs for every schema version, and a second runs only when
' msngValidationMajorVersion is 6 or higher. Severity depends on that version, and several rules
' also depend on mMHInspectionLevel; both are class state read here and set elsewhere in
' NASSCOValidate, as is mCurrentInspectionNameProc, which labels every logged problem. Columns
' that only newer schemas have are probed inside local Try blocks or with FieldExists, so older
' recordsets can still be checked.
Option Strict Off
Option Explicit On

Imports ADOR

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
	Implements IDisposable
	
	''' <summary>
	''' Produces no return value; its only effect is calls to LogDataProblem. A rule fires only when
	''' its trigger field's name is passed in, so a row is checked in full only if the caller visits
	''' every relevant field name. A rule that reads many fields is attached to one trigger field,
	''' so it is reported only when that field is visited. The whole body sits inside a Try with an
	''' empty Catch. A DBNull flag (CBool of DBNull throws InvalidCastException) or a column missing
	''' from rs therefore ends every remaining check for this call, and nothing is logged for it.
	''' </summary>
	Private Sub MACPPracticalLogic(ByVal strFieldName As String, ByVal rs As Recordset, ByVal InspectionID As Long)
        '-------------------------------------------------------
        Dim blnTemp As Boolean
        ' Severity used by only some of the checks: the leftover-value messages when no adjustment
        ' ring is present, and the Frame 'Missing' conflicts. From version 6 it is dpProcedural,
        ' before that dpUnclear. Most other checks pass a fixed severity no matter which version
        ' is in use.
        Dim dpProblem As DataProblem
        Dim strProblem As String
        Dim strChannelInstalled As String
        Dim IsCheckedSpecial As Boolean
        '-------------------------------------------------------
        Try

            'Version 6 raises the advisory messages from 'unclear' to 'procedural'
            If msngValidationMajorVersion >= 6 Then
                dpProblem = DataProblem.dpProcedural
            Else
                dpProblem = DataProblem.dpUnclear
            End If

            'IDEMA Practical Completeness instructions
            Select Case strFieldName

                ' 'Sound' rules out each of the five cover condition flags tested below. Each
                ' conflicting flag that is also True logs its own message, so a row with Sound,
                ' Cracked and Broken all set logs two problems. These conflicts are always
                ' dpProcedural, even before version 6.
                Case "Cover_Condition_Sound"
                    ' The trigger flag is read with CBool first. If it is DBNull the cast throws
                    ' and the outer Catch ends the method, so none of the conflict checks below
                    ' run for that row.
                    If CBool(rs.Fields(strFieldName).Value) Then
                        If CBool(rs.Fields("Cover_Condition_Cracked").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Cover Condition cannot be both 'Sound' and 'Cracked'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Cover_Condition_Broken").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Cover Condition cannot be both 'Sound' and 'Broken'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Cover_Condition_Corroded").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Cover Condition cannot be both 'Sound' and 'Corroded'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Cover_Condition_BoltsMissing").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Cover Condition cannot be both 'Sound' and have 'Bolts Missing'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Cover_Condition_Missing").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Cover Condition cannot be both 'Sound' and 'Missing'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                    End If

                ' Only the Cracked/Broken pair is tested here. Sound/Cracked is already reported
                ' when Cover_Condition_Sound is visited, and testing it again here would log the
                ' same conflict twice for one row.
                Case "Cover_Condition_Cracked"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        If CBool(rs.Fields("Cover_Condition_Broken").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Cover Condition cannot be both 'Cracked' and 'Broken'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                    End If

                ' Same pattern as the cover rules, applied to the four insert condition flags. The
                ' fallen-insert conflict uses its own wording rather than the "cannot be both"
                ' form.
                Case "Insert_Condition_Sound"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        If CBool(rs.Fields("Insert_Condition_PoorlyFitting").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Insert Condition cannot be both 'Sound' and 'Poorly Fitting'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Insert_Condition_Cracked").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Insert Condition cannot be both 'Sound' and 'Cracked'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Insert_Condition_Leaking").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Insert Condition cannot be both 'Sound' and 'Leaking'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Insert_Condition_InsertFell").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Inserts that have fallen cannot be described as 'Sound'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                    End If

                ' Ring 'Sound' conflicts with each of five ring condition flags. Each conflict is
                ' logged separately and is always dpProcedural.
                Case "Ring_Condition_Sound"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        If CBool(rs.Fields("Ring_Condition_Cracked").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Ring Condition cannot be both 'Sound' and 'Cracked'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Ring_Condition_Broken").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Ring Condition cannot be both 'Sound' and 'Broken'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Ring_Condition_Corroded").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Ring Condition cannot be both 'Sound' and 'Corroded'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Ring_Condition_Leaking").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Ring Condition cannot be both 'Sound' and 'Leaking'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Ring_Condition_PoorInstall").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Ring Condition cannot be both 'Sound' and 'Poorly Installed'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                    End If

                ' When Sound is True, only the four conflicting frame flags are checked. When
                ' Sound is False, the Else branch requires at least one of five frame flags, which
                ' include Coated; Coated is not treated as a conflict with Sound. Example: all
                ' five are False under version 6, so "At least one Frame Condition must be
                ' specified." is logged. The same row under version 5 logs nothing.
                Case "Frame_Condition_Sound"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        If CBool(rs.Fields("Frame_Condition_Cracked").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Sound' and 'Cracked'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Frame_Condition_Broken").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Sound' and 'Broken'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Frame_Condition_Missing").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Sound' and 'Missing'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Frame_Condition_Corroded").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Sound' and 'Corroded'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                    Else
                        ' 'The Frame and cover condition must be specified. (If only the cover elements are annotated, the inspection is deficient.)
                        blnTemp = False
                        blnTemp = blnTemp Or CBool(rs.Fields("Frame_Condition_Cracked").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Frame_Condition_Broken").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Frame_Condition_Missing").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Frame_Condition_Corroded").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Frame_Condition_Coated").Value)

                        ' The version gate applies only to this completeness rule. The Sound
                        ' conflicts above are checked for every version. Both operands of And are
                        ' evaluated, which is harmless here because both are plain values.
                        If Not blnTemp And msngValidationMajorVersion >= 6 Then
                            strProblem = "At least one Frame Condition must be specified."
                            LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        End If
                    End If

                ' The seal rules follow the same two-way shape as the frame rules. Sound conflicts
                ' with Cracked, Loose and Offset. When Sound is False, at least one seal flag must
                ' be set from version 6.
                Case "Seal_Condition_Sound"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        If CBool(rs.Fields("Seal_Condition_Cracked").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Seal Condition cannot be both 'Sound' and 'Cracked'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Seal_Condition_Loose").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Seal Condition cannot be both 'Sound' and 'Loose'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Seal_Condition_Offset").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Seal Condition cannot be both 'Sound' and 'Offset'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)

                    Else
                        blnTemp = False
                        blnTemp = blnTemp Or CBool(rs.Fields("Seal_Condition_Cracked").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Seal_Condition_Loose").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Seal_Condition_Offset").Value)
                        ' Seal_Condition_Missing is read inside its own Try. If the column is
                        ' absent, the exception stops here instead of reaching the outer Catch,
                        ' blnTemp keeps the value built from the first three flags, and the
                        ' completeness check below still runs.
                        Try
                            blnTemp = blnTemp Or CBool(rs.Fields("Seal_Condition_Missing").Value)
                        Catch ex As Exception

                        End Try
                        If msngValidationMajorVersion >= 6 And Not blnTemp Then
                            strProblem = "At least one Frame Seal Condition must be specified."
                            LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        End If
                    End If

                ' Same single-pair check as for the cover: Cracked and Broken cannot both be set.
                ' Sound/Cracked for the frame is reported under Frame_Condition_Sound.
                Case "Frame_Condition_Cracked"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        'Cracked and Broken are mutually exclusive
                        If CBool(rs.Fields("Frame_Condition_Broken").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Cracked' and 'Broken'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                    End If

                ' Solid and Vented is the only cover type pair checked for conflict. The other
                ' cover type flags are only counted in the "at least one Cover Type" rule further
                ' down.
                Case "Cover_Type_Solid"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        If CBool(rs.Fields("Cover_Type_Vented").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Cover Type cannot be both 'Solid' and 'Vented'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                    End If

                ' Runs when Cover_Insert_Type is visited. It first finds out whether any insert
                ' condition flag is set, because what that means depends on whether an insert
                ' exists. Corroded is read in its own Try so that schemas without that column
                ' still reach the decision below.
                Case "Cover_Insert_Type"
                    blnTemp = False
                    blnTemp = blnTemp Or CBool(rs.Fields("Insert_Condition_Sound").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Insert_Condition_PoorlyFitting").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Insert_Condition_Cracked").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Insert_Condition_Leaking").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Insert_Condition_InsertFell").Value)
                    Try
                        blnTemp = blnTemp Or CBool(rs.Fields("Insert_Condition_Corroded").Value)
                    Catch ex As Exception
                        'New field for 6.0, not present in 5.0
                    End Try

                    ' "No insert" means HasData rejects the value or its text is exactly "None".
                    ' OrElse skips the text comparison once HasData has already said there is
                    ' nothing. Example: type "None" with Leaking True is logged, as dpProcedural
                    ' from version 6 and dpUnclear before. With any other type text and every flag
                    ' False, version 6 logs "At least one Insert Condition must be specified."
                    If Not HasData(rs.Fields("Cover_Insert_Type").Value) OrElse rs.Fields("Cover_Insert_Type").Value.ToString = "None" Then
                        If blnTemp Then
                            strProblem = "Insert conditions are not used when there is no cover insert."
                            If msngValidationMajorVersion >= 6 Then
                                LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            Else
                                LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpUnclear, True, InspectionTypes.itManhole, InspectionID)
                            End If
                        End If
                    Else
                        ' For cover insert present, at least one insert condition must be checked
                        If Not blnTemp And msngValidationMajorVersion >= 6 Then
                            strProblem = "At least one Insert Condition must be specified."
                            LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        End If
                    End If

                ' Same structure as the insert rule, applied to the six adjustment ring flags,
                ' Sound included. None of these reads is wrapped in a Try, so a schema missing any
                ' of the six columns ends the method here through the outer Catch.
                Case "Adjustment_Ring_Type"
                    blnTemp = False
                    blnTemp = blnTemp Or CBool(rs.Fields("Ring_Condition_Sound").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Ring_Condition_Cracked").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Ring_Condition_Broken").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Ring_Condition_Corroded").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Ring_Condition_Leaking").Value)
                    blnTemp = blnTemp Or CBool(rs.Fields("Ring_Condition_PoorInstall").Value)

                    ' When there is no ring, each leftover value is reported on its own with
                    ' dpProblem: any condition flag, a height, or a material. A row with type
                    ' "None", Cracked True and a height filled in logs two messages.
                    If Not HasData(rs.Fields("Adjustment_Ring_Type").Value) OrElse rs.Fields("Adjustment_Ring_Type").Value.ToString = "None" Then
                        ' No adjustment ring
                        If blnTemp Then
                            strProblem = "Adjustment Ring conditions are not used when there is no adjustment ring."
                            LogDataProblem(mCurrentInspectionNameProc, strProblem, dpProblem, True, InspectionTypes.itManhole, InspectionID)
                        End If
                        If HasData(rs.Fields("Adjustment_Ring_Height").Value) Then
                            strProblem = "Adjustment Ring Height is not used when there is no adjustment ring."
                            LogDataProblem(mCurrentInspectionNameProc, strProblem, dpProblem, True, InspectionTypes.itManhole, InspectionID)
                        End If
                        ' If the material column is absent, only this last leftover check is
                        ' skipped. The condition and height messages above have already been
                        ' logged by then.
                        Try
                            If HasData(rs.Fields("Adjustment_Ring_Material").Value) Then
                                strProblem = "Adjustment Ring Material is not used when there is no adjustment ring."
                                LogDataProblem(mCurrentInspectionNameProc, strProblem, dpProblem, True, InspectionTypes.itManhole, InspectionID)
                            End If
                        Catch ex As Exception
                            'Field is new in 6.0, so there will be schemas that don't have it
                        End Try
                    Else
                        ' For adjustment ring present, at least one ring condition must be checked
                        If msngValidationMajorVersion >= 6 Then

                            ' A ring is present and the version is 6 or higher, so at least one
                            ' ring condition flag must be set. This is always dpProcedural, unlike
                            ' the no-ring messages, which use dpProblem.
                            If Not blnTemp Then
                                strProblem = "At least one Insert Adjustment Ring Condition must be specified."
                                LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If

                            'An Adjustment Ring Material is required when an adjustment ring is present.

                            If FieldExists(rs, "Adjustment_Ring_Material") Then
                                ' If the material column exists, an empty value is reported as a
                                ' required field. If the column does not exist, the Else branch
                                ' logs the same message, so a version 6 row with a ring and no
                                ' such column always gets this problem.
                                If Not HasData(rs.Fields("Adjustment_Ring_Material").Value) Then
                                    strProblem = "The field [Adjustment_Ring_Material] is required."
                                    LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                            Else
                                If msngValidationMajorVersion >= 6 Then
                                    strProblem = "The field [Adjustment_Ring_Material] is required."
                                    LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                            End If
                        End If
                    End If

                ' The Frame 'Missing' conflicts use dpProblem, while the Frame 'Sound' conflicts
                ' are always dpProcedural. Example: a version 5 row with Missing and Coated both
                ' True logs "cannot be both 'Missing' and 'Coated'" as dpUnclear.
                Case "Frame_Condition_Missing"
                    If CBool(rs.Fields(strFieldName).Value) Then
                        'Missing and Cracked are mutually exclusive
                        If CBool(rs.Fields("Frame_Condition_Cracked").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Missing' and 'Cracked'.", dpProblem, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Frame_Condition_Broken").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Missing' and 'Broken'.", dpProblem, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Frame_Condition_Coated").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Missing' and 'Coated'.", dpProblem, True, InspectionTypes.itManhole, InspectionID)
                        If CBool(rs.Fields("Frame_Condition_Corroded").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Frame Condition cannot be both 'Missing' and 'Corroded'.", dpProblem, True, InspectionTypes.itManhole, InspectionID)

                    Else

                        ' When the frame is not missing and the version is 6 or higher, the frame
                        ' measurements become required. Frame_Material and Frame_Offset_Distance
                        ' are required at every inspection level. Width, depth and clear opening
                        ' are required only when mMHInspectionLevel is above 1. Each missing value
                        ' logs its own message.
                        If msngValidationMajorVersion >= 6 Then
                            If Not HasData(rs.Fields("Frame_Material").Value) Then
                                LogDataProblem(mCurrentInspectionNameProc, "The field [Frame_Material] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If
                            ' IDEMA Practical Completeness - Applicable only to BH and BR (NOT MH)
                            'Frame_Bearing_Surface_Width AND Frame_Bearing_Surface_Depth are required based on IDEMA Practical Completeness
                            '                                   (otherwise, the inspection is deficient)
                            If mMHInspectionLevel > 1 Then
                                If Not HasData(rs.Fields("Frame_Bearing_Surface_Width").Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, "The field [Frame_Bearing_Surface_Width] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                                If Not HasData(rs.Fields("Frame_Bearing_Surface_Depth").Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, "The field [Frame_Bearing_Surface_Depth] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                                If Not HasData(rs.Fields("Frame_Clear_Open_Diam").Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, "The field [Frame_Clear_Opening_Diameter] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                            End If
                            If Not HasData(rs.Fields("Frame_Offset_Distance").Value) Then
                                LogDataProblem(mCurrentInspectionNameProc, "The field [Frame_Offset_Distance] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If

                            'Seal inflow only required if the seal has not been entered as missing - check newer schema field first
                            'Depending on the year and version, this field may not exist
                            If FieldExists(rs, "Seal_Condition_Missing") Then
                                If Not CBool(rs.Fields("Seal_Condition_Missing").Value) Then
                                    If Not HasData(rs.Fields("Frame_Seal_Inflow").Value) Then
                                        LogDataProblem(mCurrentInspectionNameProc, "The field [Frame_Seal_Inflow] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                    End If
                                End If
                            Else
                                If msngValidationMajorVersion >= 6.0 AndAlso Not HasData(rs.Fields("Frame_Seal_Inflow").Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, "The field [Frame_Seal_Inflow] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If
                            End If

                        End If
                    End If

            End Select

            ' The second Select runs only from version 6. A version 5 recordset visiting
            ' Surface_Type_Other, Hole_Number, Bench_Present and the other field names below gets
            ' no checks for them at all.
            If msngValidationMajorVersion >= 6 Then

                Select Case strFieldName

                    ' Runs on Surface_Type_Other, which is also one of the six flags counted. The
                    ' rule holds as long as any surface flag, including Other itself, is True.
                    Case "Surface_Type_Other"
                        ' 'The Surface Type must be specified. 
                        blnTemp = False
                        blnTemp = blnTemp Or CBool(rs.Fields("Surface_Type_Asphalt").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Surface_Type_ConcretePavement").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Surface_Type_ConcreteCollar").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Surface_Type_GrassDirt").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Surface_Type_Gravel").Value)
                        blnTemp = blnTemp Or CBool(rs.Fields("Surface_Type_Other").Value)
                        ' ' If none are checked, then report error
                        If Not blnTemp Then
                            strProblem = "At least one Surface Type must be specified."
                            LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                        End If

                    ' Applies only when mMHInspectionLevel is above 1. A hole diameter is required
                    ' when the cover is neither solid nor missing. The And makes both CBool reads
                    ' run, and AndAlso then checks the value. Example: Solid False, Missing False
                    ' and an empty diameter logs the problem; Solid True logs nothing.
                    Case "Hole_Diameter"
                        'If a manhole cover type is not solid, or the cover is not missing, 
                        '        then a hole diameter value must be specified by the operator. If the type is solid or the cover is missing, 
                        '        then a hole diameter value is not required.
                        ' BH and BR only
                        If mMHInspectionLevel > 1 Then
                            If Not CBool(rs.Fields("Cover_Type_Solid").Value) And Not CBool(rs.Fields("Cover_Condition_Missing").Value) AndAlso Not HasData(rs.Fields("Hole_Diameter").Value) Then
                                strProblem = "The field [Hole_Diameter] is required."
                                LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If
                        End If

                    ' Same condition as the hole diameter, but with no level check, so it applies
                    ' at every inspection level. A DBNull in either cover flag throws and ends the
                    ' method before the value is checked.
                    Case "Hole_Number"
                        ' BH,BR,MH
                        'If the manhole cover is not missing, then a hole number value must be specified by the operator.
                        '        If the cover type is solid or the cover is missing, then a hole number value is not required.
                        If Not CBool(rs.Fields("Cover_Type_Solid").Value) And Not CBool(rs.Fields("Cover_Condition_Missing").Value) Then
                            If Not HasData(rs.Fields("Hole_Number").Value) Then
                                strProblem = "The field [Hole_Number] is required."
                                LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If
                        End If

                    ' The three conflicting flags are joined with Or, so any number of them set
                    ' logs a single dpUnclear message, not one per flag. BoltsMissing is not part
                    ' of this test.
                    Case "Cover_Condition_Missing"
                        If CBool(rs.Fields(strFieldName).Value) Then
                            If CBool(rs.Fields("Cover_Condition_Cracked").Value) Or
                                CBool(rs.Fields("Cover_Condition_Broken").Value) Or
                                CBool(rs.Fields("Cover_Condition_Corroded").Value) Then
                                strProblem = "When a manhole cover is declared missing, other cover condition descriptors are not used.  This restriction is not covered in the Reference Manual, "
                                strProblem = strProblem & "but is provided by NASSCO to software vendors."
                                LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpUnclear, True, InspectionTypes.itManhole, InspectionID)
                            End If
                        Else

                            If msngValidationMajorVersion >= 6 Then

                                ' When the cover is not missing, at least one cover type must be
                                ' set. The three newer type flags share one Try. If
                                ' Cover_Type_Hatch_Single is absent, Hatch_Double and Lamphole are
                                ' skipped as well, and the count relies on the six older flags.
                                blnTemp = False
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Solid").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Vented").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Gasketed").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Bolted").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Inner_Cover").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Locking").Value)
                                Try
                                    blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Hatch_Single").Value)
                                    blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Hatch_Double").Value)
                                    blnTemp = blnTemp Or CBool(rs.Fields("Cover_Type_Lamphole").Value)
                                Catch
                                    'Not present in older schemas
                                End Try
                                If Not blnTemp Then
                                    strProblem = "At least one Cover Type must be specified."
                                    LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                                ' Cover_Condition_Missing is counted here, but this branch runs
                                ' only when it is False, so it never makes the group pass. The two
                                ' restraint flags share a Try, so an absent first column also
                                ' skips the second.
                                blnTemp = False
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_Sound").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_Cracked").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_Broken").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_Corroded").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_BoltsMissing").Value)
                                blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_Missing").Value)
                                Try
                                    blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_Restraint_Missing").Value)
                                    blnTemp = blnTemp Or CBool(rs.Fields("Cover_Condition_Restraint_Defective").Value)
                                Catch ex As Exception
                                    'Not present in older schemas
                                End Try

                                If Not blnTemp Then
                                    strProblem = "At least one Cover Condition must be specified."
                                    LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                                ' Each cover field below is checked on its own, so a row missing
                                ' all four logs four separate "is required" messages.
                                If Not HasData(rs.Fields("Cover_Frame_Fit").Value) Then
                                    strProblem = "The field [Cover_Frame_Fit] is required."
                                    LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                                If Not HasData(rs.Fields("Cover_Shape").Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, "The field [Cover_Shape] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                                If Not HasData(rs.Fields("Cover_Size").Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, "The field [Cover_Size] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                                If Not HasData(rs.Fields("Cover_Material").Value) Then
                                    LogDataProblem(mCurrentInspectionNameProc, "The field [Cover_Material] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                End If

                                'BH and BR only
                                If mMHInspectionLevel > 1 Then
                                    ' Applies only when mMHInspectionLevel is above 1. The bearing
                                    ' diameter is required, and a second width measurement depends
                                    ' on Cover_Shape.
                                    If Not HasData(rs.Fields("Cover_Bearing_Surface_Dia").Value) Then  'This value is referred to as the "Cover Size" on the form
                                        strProblem = "The field [Cover_Bearing_Surface_Dia] is required."
                                        LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                    End If

                                    ' The width measurement depends on the shape text. "Square"
                                    ' requires it, with a message that names squares. Any other
                                    ' text except "Circular" requires it with the general message.
                                    ' "Circular", or a shape HasData rejects, needs no width.
                                    ' Example: "Rectangular" with an empty width logs the general
                                    ' non-circular message.
                                    If HasData(rs.Fields("Cover_Shape").Value) Then
                                        If rs.Fields("Cover_Shape").Value.ToString = "Square" Then
                                            If Not HasData(rs.Fields("Cover_Bearing_Surface_Dia_Width").Value) Then
                                                strProblem = "The field [Cover_Bearing_Surface_Dia_Width] is required for all non-circular shapes (including squares)."
                                                LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                            End If
                                        Else
                                            If rs.Fields("Cover_Shape").Value.ToString <> "Circular" Then
                                                If Not HasData(rs.Fields("Cover_Bearing_Surface_Dia_Width").Value) Then
                                                    strProblem = "The field [Cover_Bearing_Surface_Dia_Width] is required for all non-circular shapes."
                                                    LogDataProblem(mCurrentInspectionNameProc, strProblem, DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                                End If
                                            End If
                                        End If
                                    End If

                                End If

                            End If

                        End If

                    ' This complements the Seal 'Sound' case. That case never tests Missing, so
                    ' the Sound and Missing conflict is reported only from here, and only from
                    ' version 6. Each conflicting flag logs separately.
                    Case "Seal_Condition_Missing"
                        If CBool(rs.Fields(strFieldName).Value) Then
                            If CBool(rs.Fields("Seal_Condition_Cracked").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Seal Condition cannot be both 'Missing' and 'Cracked'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            If CBool(rs.Fields("Seal_Condition_Loose").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Seal Condition cannot be both 'Missing' and 'Loose'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            If CBool(rs.Fields("Seal_Condition_Offset").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Seal Condition cannot be both 'Missing' and 'Offset'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            If CBool(rs.Fields("Seal_Condition_Sound").Value) Then LogDataProblem(mCurrentInspectionNameProc, "Seal Condition cannot be both 'Missing' and 'Sound'.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)

                        End If

                    ' A DBNull Bench_Present skips all bench checks. When the value is "None", the
                    ' bench material and bench lining must not be filled in.
                    Case "Bench_Present"
                        'If the Bench Present value is "None", no Bench Material or Bench Lining may be specified.
                        'Otherwise, for BH and BR, a Bench Material is required.

                        If Not IsDBNull(rs.Fields(strFieldName).Value) Then
                            If rs.Fields(strFieldName).Value.ToString = "None" Then
                                ' Value.ToString on a DBNull gives an empty string, so a null
                                ' material passes this length test. A filled-in material is logged
                                ' as dpUnclear, while the lining message below is dpProcedural.
                                If rs.Fields("Bench_Material").Value.ToString.Length > 0 Then
                                    LogDataProblem(mCurrentInspectionNameProc, "A Bench (or partial Bench) must be present to specify a Bench Material.", DataProblem.dpUnclear, True, InspectionTypes.itManhole, InspectionID)
                                End If
                                If rs.Fields("Bench_Lining").Value.ToString.Length > 0 Then
                                    ' Lining text that contains "none" in any letter case is
                                    ' accepted. Example: "NONE" lowercases to "none" and logs
                                    ' nothing, while any other non-empty lining is logged.
                                    If Not rs.Fields("Bench_Lining").Value.ToString.ToLower.Contains("none") Then
                                        LogDataProblem(mCurrentInspectionNameProc, "A Bench (or partial Bench) must be present to specify a Bench Lining Material.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                    End If
                                End If
                            Else
                                ' A bench is present (any value other than "None"), so bench
                                ' material is required, but only when mMHInspectionLevel is above
                                ' 1. Lower levels get no bench material check in this branch.
                                If mMHInspectionLevel > 1 Then
                                    If IsDBNull(rs.Fields("Bench_Material")) OrElse rs.Fields("Bench_Material").Value.ToString.Length = 0 Then
                                        LogDataProblem(mCurrentInspectionNameProc, "Bench Material is required when a bench is present in Level 2 MACP inspections.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                                    End If
                                End If
                            End If
                        End If

                    Case "Channel_Installed"
                        'Now must be in branch manholes, regardless of this field.

                        IsCheckedSpecial = True
                        If IsDBNull(rs.Fields("Channel_Installed").Value) Then
                            IsCheckedSpecial = False
                        Else
                            strChannelInstalled = rs.Fields("Channel_Installed").Value.ToString
                            Select Case strChannelInstalled
                                Case "False", "N", "Z", "Not known", "No", "0", ""
                                    IsCheckedSpecial = False
                            End Select
                        End If

                        ' When mMHInspectionLevel is above 1, all three channel fields are
                        ' required whatever Channel_Installed holds. Each is checked on its own,
                        ' so an empty row logs three messages.
                        If mMHInspectionLevel > 1 Then
                            If IsDBNull(rs.Fields("Channel_Material")) OrElse rs.Fields("Channel_Material").Value.ToString.Length = 0 Then
                                LogDataProblem(mCurrentInspectionNameProc, "The field [Channel_Material] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If

                            If IsDBNull(rs.Fields("Channel_Type")) OrElse rs.Fields("Channel_Type").Value.ToString.Length = 0 Then
                                LogDataProblem(mCurrentInspectionNameProc, "The field [Channel_Type] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If

                            If IsDBNull(rs.Fields("Channel_Exposure")) OrElse rs.Fields("Channel_Exposure").Value.ToString.Length = 0 Then
                                LogDataProblem(mCurrentInspectionNameProc, "The field [Channel_Exposure] is required.", DataProblem.dpProcedural, True, InspectionTypes.itManhole, InspectionID)
                            End If
                        End If

                End Select
            End If


        Catch ex As Exception

        End Try

    End Sub
	
End Class
End Namespace
