' Validates inspection data on two BackgroundWorker threads, one for procedural checks and one for
' structural checks, and coordinates how they finish. The structural worker first reads the
' exchange version from either a LorriLia or a NASSCO database. It then runs either the MH or the
' pipe structural pass, depending on mbMACPFile. Each completion handler sets its own finished
' flag and checks the other worker's flag. The final report and the FileValidated,
' InvalidSourceDetected and NonCompliantSourceDetected events therefore follow the second worker
' to finish, or the procedural worker alone when ProceduralOnly is set. LateralFieldLoop copies
' one lateral record from a source recordset into a destination recordset, logs required fields
' that have no data, and retries the Update through ErrorTranslate.
Imports System.Math
Imports System.IO
Imports System.ComponentModel
Imports ADOX
Imports ADODB
Imports System.Runtime.InteropServices


Namespace PT.NASSCO
Partial Public Class NASSCOValidate

#Region "Enumerations"
    Private Enum DefectType
        Structural = 1
        Maintenance = 2
    End Enum
    ''' <summary>
    ''' Category passed to LogDataProblem; LateralFieldLoop logs both missing required fields and
    ''' caught exceptions as dpStructural.
    ''' </summary>
    Private Enum DataProblem
        dpStructural = -1
        dpStructuralWithReplacement = 2
        dpProcedural = 0
        dpProceduralFoolish = 4
        dpUnclear = 5
        dpProceduralWithReplacement = 6
    End Enum
    ''' <summary>
    ''' Values 1 through 16 are distinct powers of two, so they can be combined bitwise, and
    ''' itUndefined (0) shares no bit with them; lateral problems are logged with itLateral.
    ''' </summary>
    Private Enum InspectionTypes
        itUndefined = 0
        itManhole = 1
        itMainline = 2
        itLateral = 4
        itGrout = 8
        itMHConnection = 16
    End Enum
    Private Enum ProblemTypes
        ptNone = 0
        ptStartWithoutFinish = 1
        ptFinishWithoutStart = 2
        ptBadName = 3
        ptOrphaned = 4
        ptDuplicate = 5
    End Enum
    ''' <summary>
    ''' Numbered consecutively from 0 to 13, one member per condition attribute from ID through
    ''' MHStep.
    ''' </summary>
    Private Enum ConditionFields
        cfID = 0
        cfCode = 1
        cfDistance = 2
        cfVideoCounter = 3
        cfContinuous = 4
        cfValue1 = 5
        cfValue2 = 6
        cfValuePercent = 7
        cfJoint = 8
        cfClockFrom = 9
        cfClockTo = 10
        cfRemarks = 11
        cfMHComponent = 12
        cfMHStep = 13
    End Enum
#End Region

#Region "Structures"
    ''' <summary>
    ''' Being a Structure, a DefectCode is copied on assignment, and a new one has InspectionType
    ''' itUndefined and ProblemID ptNone because both enums have a member equal to 0.
    ''' </summary>
    Private Structure DefectCode
        Dim InspectionType As InspectionTypes
        Dim InspectionID As Long
        Dim ContinuousCode As String
        Dim ConditionCode As String
        Dim DetailID As Long
        Dim Distance As Single
        Dim Percentage As Integer
        Dim Dimension1 As Single
        Dim Dimension2 As Single
        Dim ClockAt As Integer
        Dim ClockTo As Integer
        Dim Comment As String
        Dim ProblemID As ProblemTypes
    End Structure

#End Region

#Region "Events"
    ''' <summary>
    ''' FileValidated carries the validated source path and the abort flag, and is raised by
    ''' whichever completion handler closes the session.
    ''' </summary>
    Public Delegate Sub FileValidatedEventHandler(ByVal dataFile As String, ByVal aborted As Boolean)
    Public Delegate Sub InspectionAnalyzedEventHandler(ByVal SegmentID As String)
    Public Delegate Sub InvalidInspectionDetectedEventHandler(ByVal inspectionType As Integer, ByVal InspectionID As Long)
    Public Delegate Sub InvalidSourceDetectedEventHandler()
    Public Delegate Sub NonCompliantSourceDetectedEventHandler()
    ''' <summary>
    ''' Each worker reports its own percentage through its own event, so procedural and structural
    ''' progress are tracked separately.
    ''' </summary>
    Public Delegate Sub ProgressChangedProcEventHandler(ByVal percentage As Integer)
    Public Delegate Sub ProgressChangedStructEventHandler(ByVal percentage As Integer)

#End Region

#Region "Constant Declarations"

#End Region

#Region "External Calls"

#End Region

#Region "Public Variables"

#End Region

#Region "Private Variables"

#End Region

#Region "Public Fucntions"
    ''' <summary>
    ''' DBNull and any value whose ToString is empty count as no data; for example, a numeric 0
    ''' gives "0", length 1, and returns True, while an empty string returns False. LateralFieldLoop
    ''' uses this to choose between copying a source value and treating the field as missing.
    ''' </summary>
    Function HasData(ByVal fieldValue As Object) As Boolean
        'this finciton returns true if the fieldvalue holds and acceptable value, otherwise, false if NULL

        If IsDBNull(fieldValue) Then Return False
        If fieldValue.ToString.Length <= 0 Then Return False
        Return True

    End Function

#End Region

#Region "Private Functions"

    Private Sub mBGWValidateNASSCOProc_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles mBGWValidateNASSCOProc.ProgressChanged
        RaiseEvent ProgressChangedProc(e.ProgressPercentage)

    End Sub

    Private Sub mBGWValidateNASSCOProc_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mBGWValidateNASSCOProc.RunWorkerCompleted
        ' The flag is set before the other worker's flag is checked, so if the structural worker
        ' completes later, its handler sees this one as done and produces the final report itself.
        mbProceduralValidationComplete = True
        Dim bValidationFinished As Boolean
        If ProceduralOnly Then
            'procedural validation complete.
            bValidationFinished = True
        ElseIf mbStructuralValidationComplete Then
            'end of validation session if the structural validation was completed alredy as well.
            bValidationFinished = True
        End If

        If Not mValidationItemTotalProc = mValidationItemCountProc Then
            'item not processed count: mValidationItemTotalProc - mValidationItemCountProc
        End If

        If bValidationFinished Then
            ' The compliance report runs before any event is raised; in this handler FileValidated
            ' comes last, after InvalidSourceDetected and NonCompliantSourceDetected.
            ComplianceReport(False)

            If mbNonComplianceInvalid Then
                RaiseEvent InvalidSourceDetected()
            End If

            If Not mValidationItemTotalStruct = mValidationItemCountStruct Then
                'item not processed count: mValidationItemTotalStruct - mValidationItemCountStruct
            End If

            If mbNonComplianceWarning Then
                RaiseEvent NonCompliantSourceDetected()
            End If

            RaiseEvent FileValidated(mValidationSourcePath, mbAbort)
        End If

    End Sub

    Private Sub mBGWValidateNASSCOStruct_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBGWValidateNASSCOStruct.DoWork

        ' The version is read and stored in msngSourceMajorVersion before the structural pass
        ' starts, and the Boolean passed to the version readers matches mbMACPFile.
        If mbMACPFile Then  'reads in from MACP file
            If mbValidateLorriLia Then
                msngSourceMajorVersion = GetExchangeVersionLorriLia(True, mstrLorriLiaDB)
            Else 'Else validates a NASSCO MACP Database
                msngSourceMajorVersion = GetExchangeVersionNASSCO(True, mstrNASSCODB)
            End If
            BGValidateNASSCOMHStructural()
        Else
            If mbValidateLorriLia Then
                msngSourceMajorVersion = GetExchangeVersionLorriLia(False, mstrLorriLiaDB)
            Else 'Else validates a NASSCO MACP Database
                msngSourceMajorVersion = GetExchangeVersionNASSCO(False, mstrNASSCODB)
            End If
            BGValidateNASSCOPipeStructural()
        End If

    End Sub

    Private Sub mBGWValidateNASSCOStruct_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles mBGWValidateNASSCOStruct.ProgressChanged
        RaiseEvent ProgressChangedStruct(e.ProgressPercentage)

    End Sub

    Private Sub mBGWValidateNASSCOStruct_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mBGWValidateNASSCOStruct.RunWorkerCompleted
        ' This handler does not consult ProceduralOnly; the final report runs here only if the
        ' procedural worker has already set its completion flag.
        mbStructuralValidationComplete = True
        If mbProceduralValidationComplete Then
            'other validation worker has finished the validation process
            ComplianceReport(False)
            ' Here FileValidated is raised before InvalidSourceDetected and
            ' NonCompliantSourceDetected, the reverse of the procedural handler's order.
            RaiseEvent FileValidated(mValidationSourcePath, mbAbort)

            If Not mValidationItemTotalProc = mValidationItemCountProc Then
                'item not processed count: mValidationItemTotalProc - mValidationItemCountProc
            End If

            If Not mValidationItemTotalStruct = mValidationItemCountStruct Then
                'item not processed count: mValidationItemTotalStruct - mValidationItemCountStruct
            End If

            If mbNonComplianceInvalid Then
                RaiseEvent InvalidSourceDetected()
            End If

            If mbNonComplianceWarning Then
                RaiseEvent NonCompliantSourceDetected()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The copy is driven by the destination recordset's columns. Source columns with no
    ''' destination counterpart are ignored, and destination columns absent from the source are only
    ''' checked for being required.
    ''' </summary>
    Private Sub LateralFieldLoop(ByRef rsSourceLaterals As ADOR.Recordset, _
                                 ByRef rsDestLaterals As ADOR.Recordset, _
                                 ByVal MainlineIDdest As Long)
        ' Any exception that reaches the outer Catch skips the Update for this lateral and is
        ' logged as a structural problem.
        Dim LateralID As Long
        Try
            Dim success As Boolean
            Dim first As Boolean
            Dim fieldnamestring As String
            ' LorriLia sources may name the key ConnectionID, Connections.ConnectionID or
            ' RunsConns.ConnectionID depending on the query. If none of these exists, LateralID
            ' stays 0 and problems are logged against 0.
            If mbValidateLorriLia Then
                If FieldExists(rsSourceLaterals, "ConnectionID") Then
                    LateralID = rsSourceLaterals.Fields("ConnectionID").Value
                ElseIf FieldExists(rsSourceLaterals, "Connections.ConnectionID") Then
                    LateralID = rsSourceLaterals.Fields("Connections.ConnectionID").Value
                ElseIf FieldExists(rsSourceLaterals, "RunsConns.ConnectionID") Then
                    LateralID = rsSourceLaterals.Fields("RunsConns.ConnectionID").Value
                End If
            Else
                ' For NASSCO sources InspectionID is read without a FieldExists check, so a source
                ' lacking it throws, and the outer Catch logs the error.
                LateralID = rsSourceLaterals.Fields("InspectionID").Value
            End If

            Dim FieldItem As ADODB.Field
            For Each FieldItem In rsDestLaterals.Fields
                Select Case FieldItem.Name
                    Case "InspectionID"
                        'don't touch: this was used to place the correct foreign key pointer for the condition comments
                    Case "PACPInspectionID"
                        ' Only a positive MainlineIDdest is written; 0 or a negative value leaves
                        ' the destination's existing PACPInspectionID unchanged.
                        If Not MainlineIDdest <= 0 Then
                            rsDestLaterals.Fields("PACPInspectionID").Value = MainlineIDdest
                        End If
                    ' Material is also kept in mstrCurrentMaterial; a DBNull source value becomes
                    ' an empty string through ToString and is written that way.
                    Case "Material"
                        'this value is assigned during the validation of this file
                        mstrCurrentMaterial = rsSourceLaterals.Fields("Material").Value.ToString
                        FieldItem.Value = mstrCurrentMaterial
                    Case Else
                        If mbValidateLorriLia Then
                            ' LorriLia column names differ from the destination names and are
                            ' mapped through LorriLiaFieldName. NASSCO sources use the destination
                            ' names directly.
                            fieldnamestring = LorriLiaFieldName(FieldItem.Name)
                        Else
                            fieldnamestring = FieldItem.Name
                        End If
                        If FieldExists(rsSourceLaterals, fieldnamestring) Then
                            ' When the destination field is required, a present column holding
                            ' DBNull or an empty value is treated like a missing column: the
                            ' problem is logged and -1 is written. If the field is not required,
                            ' the destination keeps the value it already had.
                            If HasData(rsSourceLaterals.Fields(fieldnamestring).Value) Then
                                FieldItem.Value = rsSourceLaterals.Fields(fieldnamestring).Value
                            ElseIf DestinationFieldIsRequired(FieldItem.Properties("BASETABLENAME").Value.ToString, FieldItem.Name) Then
                                LogDataProblem(mCurrentInspectionNameStruct, "The field [" & FieldItem.Name & "] is required.", DataProblem.dpStructural, True, InspectionTypes.itLateral, LateralID)
                                FieldItem.Value = -1
                            End If
                        Else
                            If DestinationFieldIsRequired(FieldItem.Properties("BASETABLENAME").Value.ToString, FieldItem.Name) Then
                                LogDataProblem(mCurrentInspectionNameStruct, "The field [" & FieldItem.Name & "] is required.", DataProblem.dpStructural, True, InspectionTypes.itLateral, LateralID)
                                FieldItem.Value = -1
                            End If
                        End If
                End Select
            Next 'Field

            'UPDATE THE CURRENT RECORD
            'sometimes, the Update method gets tired and needs to take a break.
            success = True
            first = True
            Dim ell As Exception
            Dim Message As String
            ' The Update is retried while first stays True. Success clears it, and so can
            ' ErrorTranslate, which receives first along with the recordset. When first comes back
            ' False from ErrorTranslate, the pending changes are cancelled and success is cleared.
            Do While first
                Try
                    rsDestLaterals.Update()
                    first = False
                Catch ell
                    Message = ell.Message
                    ErrorTranslate(mCurrentInspectionNameStruct, Message, rsDestLaterals, first, InspectionTypes.itLateral, LateralID)
                    If Not first Then
                        success = False
                        rsDestLaterals.CancelUpdate()
                    End If
                End Try
            Loop
        Catch ex As Exception
            LogDataProblem(mCurrentInspectionNameStruct, ex.Message, DataProblem.dpStructural, True, InspectionTypes.itLateral, LateralID)
        End Try
        ' These run after the outer Try, so every lateral raises InspectionAnalyzed and advances
        ' structural progress, including one whose copy ended in a logged exception.
        RaiseEvent InspectionAnalyzed(mCurrentInspectionNameStruct)

        IncrementProgressStruct()

    End Sub

#End Region

#Region "Property Declarations"

#End Region

#Region "Property Procedures"

#End Region

End Class
End Namespace
