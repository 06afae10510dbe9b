' Copies the structural condition rows of one inspection from a source database into the matching
' conditions table of a destination database. Each destination field is filled from the source
' field with the mapped name, and any value that cannot be stored is logged. The source table, key
' column and field names depend on mbValidateLorriLia and on mCurrentInspectionTypeStruct, while
' the destination table is chosen from the inspType argument. Smaller helpers check whether a
' recordset has a field, build a code-and-distance prefix for detail messages, and decide whether
' a code implies or requires a joint.
Option Strict Off
Option Explicit On
Imports C1.Win.C1Command.C1CommandHolder
Imports C1.Win.C1Command
Imports C1.TextCtrls
Imports ADOR
Imports ADODB
Imports System.Runtime.InteropServices
Namespace PT.NASSCO
Partial Public Class NASSCOValidate

    ''' <summary>
    ''' Progress advances once per source row, whether the rows are copied or skipped. Because the
    ''' source query follows mCurrentInspectionTypeStruct and the destination table follows
    ''' inspType, the two are picked independently.
    ''' </summary>
    Private Sub ValidateNASSCOIncidentsStruct(ByVal inspType As InspectionTypes, ByVal InspectionIDSource As Long, ByVal InspectionIDDest As Long)
        Dim rs As New ADOR.Recordset
        Dim rsd As New ADOR.Recordset
        Dim sngFootage As Single
        Dim structFieldName As String
        Dim strSQL As String
        Dim strCodeFieldName As String
        Dim strFootageFieldName As String
        Dim sFootage As String
        Dim strError As String
        Dim lngRecords As Integer
        Dim bRetry As Boolean

        ' sFootage is reused across rows and refreshed only when the destination has a Distance
        ' field, so the uncoded-row message shows the most recent distance read.
        sFootage = ""

        Try
            ' LorriLia sources keep every condition in one Details table, keyed by a different ID
            ' column for each inspection type, with Footage as the distance column. NASSCO sources
            ' use one table per type, keyed by InspectionID, with Distance as the distance column.
            If mbValidateLorriLia Then
                If mCurrentInspectionTypeStruct = InspectionTypes.itLateral Then
                    strSQL = "SELECT * FROM Details WHERE ConnectionID = " & InspectionIDSource
                ElseIf mCurrentInspectionTypeStruct = InspectionTypes.itManhole Then
                    strSQL = "SELECT * FROM Details WHERE MHID = " & InspectionIDSource
                Else
                    strSQL = "SELECT * FROM Details WHERE RunID = " & InspectionIDSource
                End If
                strCodeFieldName = "ConditionCode"
                strFootageFieldName = "Footage"
            Else
                If mCurrentInspectionTypeStruct = InspectionTypes.itLateral Then
                    strSQL = "SELECT * FROM LACP_Conditions WHERE InspectionID=" & InspectionIDSource
                    strCodeFieldName = "PACP_Code"
                ElseIf mCurrentInspectionTypeStruct = InspectionTypes.itManhole Then
                    strSQL = "SELECT * FROM MH_Conditions WHERE InspectionID=" & InspectionIDSource
                    strCodeFieldName = "MACP_Code"
                Else
                    strSQL = "SELECT * FROM Conditions WHERE InspectionID=" & InspectionIDSource
                    ' The mainline code name is normalized against the source major version, the
                    ' same way the other copied field names are.
                    strCodeFieldName = NASSCOFieldNameNormalize("PACP_Code", msngSourceMajorVersion)
                End If
                strFootageFieldName = "Distance"
            End If

            ' A static, read-only cursor gives a usable RecordCount for the skip loop below.
            rs.Open(strSQL, _
                mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            ' A destination ID of 0 means there is nowhere to write, so the rows are only counted
            ' for progress.
            If InspectionIDDest = 0 Then
                For lngRecords = 1 To rs.RecordCount
                    IncrementProgressStruct()
                Next
            Else

                ' A keyset cursor with pessimistic locking allows AddNew and Update on the
                ' destination table opened by name.
                If inspType = InspectionTypes.itLateral Then
                    rsd.Open("LACP_Conditions", mconDest, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                ElseIf inspType = InspectionTypes.itManhole Then
                    rsd.Open("MH_Conditions", mconDest, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                Else
                    rsd.Open("Conditions", mconDest, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                End If

                Try
                    While Not rs.EOF
                        rsd.AddNew()
                        For Each fld As ADOR.Field In rsd.Fields
                            Select Case fld.Name
                                ' ConditionID and VCR_Time have empty branches, so they are never
                                ' assigned from the source.
                                Case "ConditionID"
                                Case "VCR_Time"
                                Case "InspectionID"
                                    fld.Value = InspectionIDDest
                                Case "Joint"
                                    If mbValidateLorriLia Then
                                        ' LorriLia sources store the joint as text, so the flag is
                                        ' true only when Joint_Number is exactly "J".
                                        fld.Value = rs.Fields("Joint_Number").Value.ToString = "J"
                                    Else
                                        fld.Value = rs.Fields("Joint").Value
                                    End If
                                ' Distance comes from the source footage column as a Single; for
                                ' example, 12.345 is reported as "12.3 feet". A Null source value
                                ' makes CSng throw, which is caught by the handler around the loop
                                ' and ends the copy of the remaining rows.
                                Case "Distance"
                                    sngFootage = CSng(rs.Fields(strFootageFieldName).Value)
                                    If mbIsMetric = True Then
                                        sFootage = Format(sngFootage, "0.0") & " meters"
                                    Else
                                        sFootage = Format(sngFootage, "0.0") & " feet"
                                    End If

                                    fld.Value = sngFootage
                                Case Else
                                    ' Every other field is mapped to its source name. Fields with
                                    ' no source counterpart are left unset.
                                    If mbValidateLorriLia Then
                                        structFieldName = LorriLiaFieldName(fld.Name)
                                    Else
                                        structFieldName = NASSCOFieldNameNormalize(fld.Name, msngSourceMajorVersion)
                                    End If
                                    If FieldExists(rs, structFieldName) Then
                                        Try
                                            If FieldIsText(fld) = True Then
                                                ' Text is length-checked before it is assigned. For
                                                ' example, a DefinedSize of 4 with source value
                                                ' "ABCDE" (5 characters) is logged. An over-long
                                                ' value in a field ending "_Code" is replaced by
                                                ' "MGO", while other over-long text fields stay
                                                ' unset.
                                                If fld.DefinedSize < rs.Fields(structFieldName).Value.ToString.Length Then

                                                    strError = "The field [" & fld.Name & "] is limited to " & fld.DefinedSize & " characters.  "
                                                    strError = strError & "The value " & rs.Fields(structFieldName).Value.ToString & " is too long."

                                                    LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructural, False, mCurrentInspectionTypeStruct, InspectionIDSource)

                                                    If fld.Name.ToString.EndsWith("_Code") Then fld.Value = "MGO"

                                                Else
                                                    fld.Value = rs.Fields(structFieldName).Value
                                                End If
                                            Else
                                                fld.Value = rs.Fields(structFieldName).Value
                                            End If
                                        Catch ex As Exception
                                            ' A failure on one field is logged and copying
                                            ' continues with the next field, so the row may still
                                            ' be saved without that value.
                                            strError = "The value of field [" & fld.Name & "] could not be stored.  " & ex.Message
                                            LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructural, False, mCurrentInspectionTypeStruct, InspectionIDSource)
                                        End Try
                                    End If
                            End Select
                        Next
                        IncrementProgressStruct()
                        ' Update is where required-field and constraint errors surface. A Null
                        ' code gets a dedicated message that includes the row's distance.
                        Try
                            rsd.Update()
                        Catch ex As Exception
                            If ex.Message.Contains("_Code' cannot contain a Null value") Then
                                strError = "The defect or observation at " & sFootage & " is uncoded.  The code field is always required."
                                LogDataProblem(mCurrentInspectionNameStruct, strError, _
                                    DataProblem.dpStructural, False, _
                                    mCurrentInspectionTypeStruct, InspectionIDSource)
                            Else
                                strError = ex.Message
                                ' Other errors go to ErrorTranslate, and bRetry then decides below
                                ' whether the row is retried or discarded.
                                Call ErrorTranslate(mCurrentInspectionNameStruct, strError, rsd, bRetry, _
                                    mCurrentInspectionTypeStruct, InspectionIDSource)
                            End If
                            ' Cancelling clears the pending new row so the next AddNew starts
                            ' clean. If a retried Update throws again, the error reaches the
                            ' handler around the loop and the remaining rows are not copied.
                            If bRetry = False Then
                                rsd.CancelUpdate()
                            Else
                                rsd.Update()
                            End If
                        End Try
                        rs.MoveNext()
                    End While
                Catch ex As Exception
                    LogDataProblem(mCurrentInspectionNameStruct, ex.Message, DataProblem.dpStructural, False, mCurrentInspectionTypeStruct, InspectionIDSource)
                    ' Any half-built row is discarded before the recordset is closed.
                    If rsd.EditMode <> ADODB.EditModeEnum.adEditNone Then rsd.CancelUpdate()
                End Try

                If rsd.State = ADODB.ObjectStateEnum.adStateOpen Then rsd.Close()
            End If

            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            rs = Nothing
            rsd = Nothing
        Catch ex As Exception
            LogDataProblem(mCurrentInspectionNameStruct, ex.Message, DataProblem.dpStructural, False, mCurrentInspectionTypeStruct, InspectionIDSource)
            ' The outer handler closes whichever recordsets are still open after logging.
            If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            If rsd IsNot Nothing AndAlso rsd.State = ADODB.ObjectStateEnum.adStateOpen Then rsd.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The MinimalExceptions setting picks the strategy. One branch scans field names
    ''' case-insensitively; the other does an indexed lookup and treats a COMException as "missing".
    ''' Any other exception type propagates to the caller.
    ''' </summary>
    Private Function FieldExists(ByVal objRS As ADOR.Recordset, ByVal strField As String) As Boolean
        If My.Settings.MinimalExceptions Then
            Dim f As ADOR.Field
            For Each f In objRS.Fields
                If strField.ToUpper = f.Name.ToUpper Then Return True
            Next
            Return False
        Else
            Try
                Dim strVal As String = objRS.Fields(strField).Value.ToString
                Return True
            Catch er As COMException
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' The code field name here follows mCurrentInspectionTypeProc, not the Struct type used by the
    ''' copy routine. A typical result is "Code [ABC] at 12.3m: ".
    ''' </summary>
    Private Function DetailErrorPrefix(ByVal rsDetails As ADOR.Recordset) As String
        Dim strCodeFieldName As String
        Dim strFootageFieldName As String
        If mbValidateLorriLia Then
            strCodeFieldName = "ConditionCode"
            strFootageFieldName = "Footage"
        Else
            If mCurrentInspectionTypeProc = InspectionTypes.itLateral Then
                strCodeFieldName = "PACP_Code"
            ElseIf mCurrentInspectionTypeProc = InspectionTypes.itManhole Then
                strCodeFieldName = "MACP_Code"
            ElseIf msngSourceMajorVersion <= 2.2F Then
                'Some NASSCO 2.2 "incidents" tables say "PACP Code" instead of "PACP_Code"
                strCodeFieldName = "PACP Code"
            Else
                strCodeFieldName = "PACP_Code"
            End If
            strFootageFieldName = "Distance"
        End If

        Dim strFootage As String
        Dim strUnits As String

        If mbIsMetric = True Then
            strUnits = "m"
        Else
            ' A prime sign stands for feet, giving prefixes such as "at 12.3′: ".
            strUnits = "′"
        End If
        Try
            strFootage = "Code [" & rsDetails.Fields(strCodeFieldName).Value.ToString & "] at " & Format(rsDetails.Fields(strFootageFieldName).Value, "0.0") & strUnits & ": "
        Catch ex As Exception
            ' A missing column or an unformattable distance still yields a usable prefix instead
            ' of an error.
            strFootage = "[Invalid Condition Code]: "
        End Try
        Return strFootage
    End Function

    ''' <summary>
    ''' Returns True for exactly nine codes across three families (five JO/JS/JA codes, three GT..J
    ''' codes and MJL), and False for every other value.
    ''' </summary>
    Private Function JointImplied(ByVal code As String) As Boolean
        'Certain codes imply a joint:
        Select Case code
            Case "JOM", "JOL", "JSM", "JSL", "JAM" : Return True
            Case "GTFJ", "GTPJ", "GTUJ" : Return True
            Case "MJL" : Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The four R..J codes always require a joint; OBJ requires one only when
    ''' ValidationMajorVersion is 6 or higher.
    ''' </summary>
    Private Function JointRequired(ByVal code As String) As Boolean
        Select Case code
            Case "RFJ", "RBJ", "RMJ", "RTJ" : Return True
            Case "OBJ"
                If ValidationMajorVersion >= 6 Then Return True
        End Select
        Return False
    End Function

End Class
End Namespace
