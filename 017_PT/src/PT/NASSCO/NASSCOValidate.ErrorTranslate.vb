' Handles the error side of inspection-database validation. ErrorTranslate turns a raw database
' error text into a logged data problem, writes a fallback value into the destination recordset
' where it has one, and tells the caller through bolResume whether the record can carry on.
' ScopeQuery turns the pipe-separated ID lists into a SELECT over the right table, and LorriLia
' and non-LorriLia databases use different tables and keys. The background worker's DoWork stores
' the source exchange version first and then runs the manhole or pipe validation routine. The
' constructor sets the log file path in the temp folder, and Dispose closes the connections,
' report and fonts the class holds.
Option Explicit On
Option Strict Off

Imports ADODB
Imports ADOR
Imports C1.C1Pdf
Imports System.IO

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
    Implements IDisposable

#Region " Member Variables "

    ''' <summary>
    ''' OLE DB provider string for opening the database files through ADO.
    ''' </summary>
    Private mProvider As String = "Microsoft.Jet.OLEDB.4.0"

    'Main Log File Name and Pointer

    'Member Variables for Compliance Report Generation

    'Data Storage for Invalid Inspection ID's
    Private mlstInvalidInspectionsMain As New List(Of Long)
    ''' <summary>
    ''' IDs of inspections found invalid, kept in one list per inspection kind (mainline, lateral,
    ''' manhole).
    ''' </summary>
    Private mlstInvalidInpsectionsLat As New List(Of Long)
    Private mlstInvalidInspectionsMH As New List(Of Long)

    ''' <summary>
    ''' Set once Dispose has run, so that later calls to Dispose do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False
#End Region 'Member Variables


    ''' <summary>
    ''' Matches the error text against known substrings, and only the first matching branch runs.
    ''' Most branches log the problem against the current inspection and overwrite the offending
    ''' destination field with a fixed value that passes validation. bolResume tells the caller
    ''' whether to keep going. The return value is empty except in the catch-all branch and in some
    ''' required-field cases.
    ''' </summary>
    Private Function ErrorTranslate(ByVal strSegment As String, _
                                    ByVal strError As String, _
                                    ByRef rsDest As ADOR.Recordset, _
                                    ByRef bolResume As Boolean, _
                                    ByVal it As InspectionTypes, _
                                    ByVal InspectionID As Long) As String

        Dim strRetValue As String = ""
        Dim strTemp As String = ""
        Dim strType As String
        ' Picks the code family named in user messages: lateral gives "LACP", manhole gives
        ' "MACP", and every other type gives "PACP".
        Select Case it
            Case InspectionTypes.itLateral
                strType = "LACP"
            Case InspectionTypes.itManhole
                strType = "MACP"
            Case Else
                strType = "PACP"
        End Select
        ' Resuming is the default, and only the branches that cannot repair the row set it back to
        ' False.
        bolResume = True

        Try
            ' Messages that use spaces ("Valid Codes") go with field names that contain spaces
            ' ("PACP Code"). Messages that use underscores go with underscored field names
            ' ("PACP_Code"), so each style writes to its own column.
            If InStr(strError, "Valid Codes") > 0 Then
                strError = "[" & rsDest.Fields("PACP Code").Value.ToString & _
                           "] is not a valid " & strType & " observation code."

                LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                ' Replacing the bad code keeps the row importable, so the same row does not fail
                ' the same rule again when it is retried.
                rsDest.Fields("PACP Code").Value = "MGO"

            ElseIf strError.Contains("Valid_LACP_Codes") Then
                strError = "[" & rsDest.Fields("PACP_Code").Value.ToString & _
                           "] is not a valid " & strType & " observation code."

                '1.10.2 - PACP update
                Select Case rsDest.Fields("PACP_Code").Value.ToString
                    ' These two codes are logged in the with-replacement category and the message
                    ' names MGO as the substitute. Every other bad lateral code is logged as a
                    ' plain structural problem, but all of them are still replaced with MGO.
                    Case "FBEM", "FBES"
                        strError = strError & "  Substitution: [MGO]"
                        LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructuralWithReplacement, True, mCurrentInspectionTypeStruct, InspectionID)
                    Case Else
                        LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)
                End Select

                rsDest.Fields("PACP_Code").Value = "MGO"

            ElseIf InStr(strError, "Valid_Codes") > 0 Then
                '1.10.2
                strError = "[" & rsDest.Fields("PACP_Code").Value.ToString & _
                           "] is not a valid " & strType & " observation code."
                LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("PACP_Code").Value = "MGO"

            ElseIf InStr(strError, "Valid Flow Controls") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with an invalid " & strType & " Flow Control value.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                'Set the destination value to something valid that won't cause another validation failure
                '  by default, set to bypassed.
                rsDest.Fields("Flow Control").Value = "Bypassed"
            ElseIf InStr(strError, "Valid_Flow_Controls") > 0 Then
                '1.10.2
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Flow Control value '" & rsDest.Fields("Flow_Control").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                'Set the destination value to something valid that won't cause another validation failure
                '  by default, set to bypassed.
                rsDest.Fields("Flow_Control").Value = "Bypassed"

            ElseIf InStr(strError, "Valid Lining Methods") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with an invalid " & strType & " Lining Method value.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                'Set the destination value to something valid that won't cause another validation failure
                '  by default, set to cured in place.
                rsDest.Fields("Lining Method").Value = "Cured in Place"
            ElseIf InStr(strError, "Valid_Lining_Methods") > 0 Then
                '1.10.2
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with an invalid " & strType & " Lining Method value '" & rsDest.Fields("Lining_Method").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                'Set the destination value to something valid that won't cause another validation failure
                '  by default, set to cured in place.
                rsDest.Fields("Lining_Method").Value = "Cured in Place"

            ElseIf InStr(strError, "Valid Locations") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with an invalid " & strType & " Location value.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                'Set the destination value to something valid that won't cause another validation failure
                '  by default, set to alley.
                rsDest.Fields("Location Code").Value = "Alley"
            ElseIf InStr(strError, "Valid_LACP_Locations") > 0 Then
                '1.10.2
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Location value '" & rsDest.Fields("Location_Code").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                'Set the destination value to something valid that won't cause another validation failure
                '  by default, set to alley.
                rsDest.Fields("Location_Code").Value = "Alley"
            ElseIf InStr(strError, "Valid_Locations") > 0 Then
                '1.10.2
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Location value '" & rsDest.Fields("Location_Code").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                'Set the destination value to something valid that won't cause another validation failure
                '  by default, set to alley.
                rsDest.Fields("Location_Code").Value = "Alley"

            ElseIf InStr(strError, "Valid Materials") > 0 Or InStr(strError, "Valid_Materials") > 0 Then
                ' One test covers both spellings because the field is named "Material" in both
                ' schemas. The same holds for Pre-Cleaning, Purpose, Shape and Weather below.
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Material value '" & rsDest.Fields("Material").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Material").Value = "Other"
            ElseIf InStr(strError, "Valid Pre-Cleaning") > 0 Or InStr(strError, "Valid_Pre-Cleaning") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Pre-cleaning value '" & rsDest.Fields("Pre-Cleaning").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Pre-Cleaning").Value = "Not Known"
            ElseIf InStr(strError, "Valid Purposes") > 0 Or InStr(strError, "Valid_Purposes") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Inspection Purpose value '" & rsDest.Fields("Purpose").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Purpose").Value = "Not Known"
            ElseIf InStr(strError, "Valid Sewer Uses") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with an invalid " & strType & " Sewer Use value.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Sewer Use").Value = "Other"
            ElseIf InStr(strError, "Valid_Sewer_Uses") > 0 Then
                '1.10.2
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Sewer Use value '" & rsDest.Fields("Sewer_Use").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Sewer_Use").Value = "Other"
            ElseIf InStr(strError, "Valid Shapes") > 0 Or InStr(strError, "Valid_Shapes") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Pipe Shape value '" & rsDest.Fields("Shape").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Shape").Value = "Other"
            ElseIf InStr(strError, "Valid Survey Directions") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with an invalid " & strType & " Survey Direction value.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Direction of Survey").Value = "Downstream"
            ElseIf InStr(strError, "Valid_Survey_Directions") > 0 Then
                '1.10.2
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with the invalid " & strType & " Survey Direction value '" & rsDest.Fields("Direction").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Direction").Value = "Downstream"

            ElseIf InStr(strError, "Valid Weather") > 0 Or InStr(strError, "Valid_Weather") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Inspection is populated with an invalid " & strType & " Weather value '" & rsDest.Fields("Weather").Value.ToString & "'.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)

                rsDest.Fields("Weather").Value = "Dry"

            ElseIf InStr(strError, "Item cannot be found in the collection corresponding to the requested name or ordinal.") > 0 Then
                ' A missing field or table, or a duplicate key, cannot be repaired by substituting
                ' a value, so the caller is told not to resume.
                LogDataProblem(mCurrentInspectionNameStruct, "The Field [" & strSegment & "] in the source database can not be found in the destination database.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)
                bolResume = False
            ElseIf InStr(strError, "The Microsoft Jet database engine cannot find the input table or query") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "The Table [" & strSegment & "] can not be found in either the source database or the destination database.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)
                bolResume = False
            ElseIf InStr(strError, "duplicate values in the index") > 0 Then
                LogDataProblem(mCurrentInspectionNameStruct, "Duplicate values in the segment [" & strSegment & "] could not be imported.", DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)
                bolResume = False
            ElseIf strError.Contains("because the Required property for this field is set to True") Then
                Dim FieldName As String = FieldNameParse(strError)
                Dim strRequiredMsg As String = strError
                If Not FieldExists(rsDest, FieldName) Then
                    ' strRetValue keeps this short name even when it is not used, so this branch
                    ' can return a non-empty value. If the name has no dot, Split yields one
                    ' element, index 1 throws, and the Catch below handles it.
                    strRetValue = FieldName.Split(".")(1)
                    If FieldExists(rsDest, strRetValue) Then FieldName = strRetValue
                End If

                ' When no quoted name could be parsed, FieldName is empty and the original message
                ' is logged unchanged.
                If FieldName.Length > 0 Then
                    strError = "The field [" & FieldName & "] is required."
                End If

                'this is where we can assign a default value to incorrectly formated required fields
                If strRequiredMsg.Contains("MH_Conditions.Distance") Then
                    rsDest.Fields("Distance").Value = 0
                    bolResume = True
                ElseIf strRequiredMsg.Contains("MH_Connections.Special_Condition") Then
                    ' The connection name is added to the front so the log shows which connection
                    ' the missing Special_Condition belongs to.
                    strError = Me.mCurrentMHConNameStruct & ": " & strError
                    rsDest.Fields("Special_Condition").Value = "Force Main"
                    bolResume = True
                ElseIf strError.Contains("Surveyed_By") Then
                    rsDest.Fields(FieldName).Value = "Certified Operator"
                    bolResume = True
                Else
                    ' A required field with no default cannot be filled in, so the row is not
                    ' resumed.
                    bolResume = False
                End If
                LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)
            Else
                ' final catch so that data doesn't get lost in the log.
                LogDataProblem(mCurrentInspectionNameStruct, strError, DataProblem.dpStructural, True, mCurrentInspectionTypeStruct, InspectionID)
                ' The untranslated text is also returned, so the caller still gets the raw error
                ' for a message no branch recognized.
                strRetValue = strError
                bolResume = False
            End If

        Catch ex As Exception
            ' An exception while translating, such as a field name missing from rsDest, only shows
            ' a message box. The function then returns whatever strRetValue held, with bolResume
            ' as it was last set.
            MessageBox.Show(ex.Message)
        End Try

        Return strRetValue

    End Function

    ''' <summary>
    ''' Returns the text between the first two single quotes. For "field 'A.B' cannot", the quotes
    ''' are at positions 6 and 10, so it returns "A.B".
    ''' </summary>
    Private Function FieldNameParse(ByVal msg As String) As String
        Dim FieldNameStart As Integer = msg.IndexOf("'")
        Dim FieldNameEnd As Integer = msg.IndexOf("'", FieldNameStart + 1)


        ' The start must be greater than 0, so with no quote (-1), a quote at position 0, or no
        ' closing quote, the result is "". ErrorTranslate then keeps the original message.
        If FieldNameStart > 0 And FieldNameEnd > FieldNameStart Then
            Return msg.Substring(FieldNameStart + 1, FieldNameEnd - FieldNameStart - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The log file path is fixed here in the user's temp folder, and both non-compliance flags
    ''' start cleared.
    ''' </summary>
    Public Sub New()
        Dim strTempPath As String

        On Error GoTo ErrorHandler

        strTempPath = My.Computer.FileSystem.SpecialDirectories.Temp
        mstrValidationLogFile = My.Computer.FileSystem.CombinePath(strTempPath, "NASSCODataValidation.log")

        mbNonComplianceInvalid = False
        mbNonComplianceWarning = False

Exit Sub

ErrorHandler:
    Dim strError As String

    ' Error 5 is reported as a log file creation failure and error 57 ends the constructor
    ' silently. Any other error shows its number and description, and Resume Next continues with
    ' the statement after the one that failed.
    Select Case Err.Number
        Case 5
            strError = "Error Creating Log File [" & mstrValidationLogFile & "]"
            MsgBox(strError, MsgBoxStyle.Critical, "File Access Error")
        Case 57
            Exit Sub
        Case Else
            strError = "Error " & CStr(Err.Number) & ".  " & Err.Description & vbCrLf & "in PTView.clsPACPValidate.Class_Initialize at line " & CStr(Erl)
            MsgBox(strError)
            Resume Next
    End Select
    End Sub

    ''' <summary>
    ''' Each resource is released in its own Try, so a failure closing one does not stop the rest.
    ''' Each Finally clears the reference whether or not the close succeeded.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then

            If File.Exists(Me.mstrValidationLogFile) Then
            End If

            'close the databases.
            Try
                ' Unlike the others, this call has no Nothing test in front of it, so when the
                ' source connection was never opened the exception is swallowed by the empty
                ' Catch.
                mconSource.Close()
            Catch ex As Exception
            Finally
                mconSource = Nothing
            End Try
            Try
                If Not mconDest Is Nothing Then mconDest.Close()
            Catch ex As Exception
            Finally
                mconDest = Nothing
            End Try
            Try
                If Not mdtDataProblems Is Nothing Then mdtDataProblems.Dispose()
            Catch ex As Exception
            Finally
                mdtDataProblems = Nothing
            End Try
            Try
                If Not mComplianceReport Is Nothing Then mComplianceReport.Dispose()
            Catch ex As Exception
            Finally
                mComplianceReport = Nothing
            End Try
            Try
                If Not mfntSection Is Nothing Then mfntSection.Dispose()
                If Not mfntBody Is Nothing Then mfntBody.Dispose()
                If Not mfntTitle Is Nothing Then mfntTitle.Dispose()
            Catch ex As Exception
            Finally
                mfntSection = Nothing
                mfntBody = Nothing
                mfntTitle = Nothing
            End Try
            Try
                If Not mconLogic Is Nothing Then mconLogic.Close()
            Catch ex As Exception
            Finally
                mconLogic = Nothing
            End Try

        End If

        ' Set even when nothing was released, so any later call skips all the cleanup.
        Me.disposedValue = True

    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Finalization is suppressed because all cleanup has now run once.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region 'IDisposable Support

    ''' <summary>
    ''' Only requests cancellation. The validation routines stop only where they check the worker's
    ''' pending-cancellation flag.
    ''' </summary>
    Public Sub CancelValidation()
        mBGWValidateNASSCOProc.CancelAsync()
    End Sub

    ''' <summary>
    ''' mbMACPFile selects the manhole path or the pipe path. mbValidateLorriLia selects which
    ''' database the exchange version is read from. The version is stored before the validation
    ''' routine starts.
    ''' </summary>
    Private Sub mBGWValidateNASSCOProc_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBGWValidateNASSCOProc.DoWork

        ' The version is read with True on the manhole path and False on the pipe path, from
        ' whichever database mbValidateLorriLia selects.
        If mbMACPFile Then
            If Me.mbValidateLorriLia Then
                msngSourceMajorVersion = GetExchangeVersionLorriLia(True, Me.mstrLorriLiaDB)
            Else
                msngSourceMajorVersion = GetExchangeVersionNASSCO(True, Me.mstrNASSCODB)
            End If
            BGValidateNASSCOMHProcedural()
        Else
            If Me.mbValidateLorriLia Then
                msngSourceMajorVersion = GetExchangeVersionLorriLia(False, Me.mstrLorriLiaDB)
            Else
                msngSourceMajorVersion = GetExchangeVersionNASSCO(False, Me.mstrNASSCODB)
            End If
            BGValidateNASSCOPipeProcedural()
        End If

    End Sub

    ''' <summary>
    ''' Builds the source query for one inspection type from the matching pipe-separated ID list.
    ''' With no usable IDs it returns just the table name instead of a SELECT.
    ''' </summary>
    Private Function ScopeQuery(ByVal it As InspectionTypes) As String
        Dim lstMainlineInspectionIDs As New List(Of Long)
        Dim lstManholeInsectionIDs As New List(Of Long)
        Dim lstLateralInspectionIDs As New List(Of Long)
        Dim strQuery As String = ""
        Dim strMainlineInspectionID As String
        Dim strManholeInspectionID As String
        Dim strLateralInspectionID As String

        ' Entries whose Val is not positive are skipped. For example, "12|0|abc|7" yields 12 and
        ' 7, and an empty or Nothing list yields no IDs.
        If Not String.IsNullOrEmpty(Me.InspectionListMain) Then
            For Each strMainlineInspectionID In Me.InspectionListMain.Split("|")
                If Val(strMainlineInspectionID) > 0 Then
                    lstMainlineInspectionIDs.Add(CLng(strMainlineInspectionID))
                End If
            Next
        End If

        If Not String.IsNullOrEmpty(Me.InspectionListMH) Then
            For Each strManholeInspectionID In Me.InspectionListMH.Split("|")
                If Val(strManholeInspectionID) > 0 Then
                    lstManholeInsectionIDs.Add(CLng(strManholeInspectionID))
                End If
            Next
        End If

        If Not String.IsNullOrEmpty(Me.InspectionListLat) Then
            For Each strLateralInspectionID In Me.InspectionListLat.Split("|")
                If Val(strLateralInspectionID) > 0 Then
                    lstLateralInspectionIDs.Add(CLng(strLateralInspectionID))
                End If
            Next
        End If

        ' LorriLia databases use their own table and key names (Runs/RunID, Manholes/MHID,
        ' Connections/ConnectionID). The NASSCO side keys every table on InspectionID.
        If Me.mbValidateLorriLia Then
            Select Case it
                Case InspectionTypes.itMainline
                    If lstMainlineInspectionIDs.Count = 0 Then
                        Return "Runs"
                    End If
                    ' The IDs are joined with OR into one WHERE clause. For example, IDs 12 and 7
                    ' give "SELECT * FROM Runs WHERE (RunID = 12) OR (RunID = 7)".
                    For Each lngID As Integer In lstMainlineInspectionIDs
                        ' The first ID starts the SELECT and each later ID adds " OR " first. The
                        ' check works because strQuery is empty only before the first ID.
                        If strQuery.Length = 0 Then   ' if we have already been here we don't need "SELECT * From" because we've already done it.  Otherwise we need a Select statement.
                            strQuery = "SELECT * FROM Runs WHERE "
                        Else
                            strQuery += " OR "
                        End If
                        strQuery += "(RunID = " & lngID & ")"
                    Next
                Case InspectionTypes.itManhole
                    If lstManholeInsectionIDs.Count = 0 Then
                        Return "Manholes"
                    End If
                    For Each lngID As Integer In lstManholeInsectionIDs
                        If strQuery.Length = 0 Then
                            strQuery = "SELECT * FROM Manholes WHERE "
                        Else
                            strQuery += " OR "
                        End If
                        strQuery += "(MHID = " & lngID & ")"
                    Next
                Case InspectionTypes.itLateral
                    If lstLateralInspectionIDs.Count = 0 Then
                        Return "Connections"
                    End If
                    For Each lngID As Integer In lstLateralInspectionIDs
                        If strQuery.Length = 0 Then
                            strQuery = "SELECT * FROM Connections WHERE "
                        Else
                            strQuery += " OR "
                        End If
                        strQuery += "(ConnectionID = " & lngID & ")"
                    Next
            End Select
        Else
            Select Case it
                Case InspectionTypes.itMainline
                    If lstMainlineInspectionIDs.Count = 0 Then
                        Return "Inspections"
                    End If
                    ' Same pattern on the other schema. IDs 12 and 7 give "SELECT * FROM
                    ' Inspections WHERE (InspectionID = 12) OR (InspectionID = 7)".
                    For Each lngID As Integer In lstMainlineInspectionIDs
                        If strQuery.Length = 0 Then
                            strQuery = "SELECT * FROM Inspections WHERE "
                        Else
                            strQuery += " OR "
                        End If
                        strQuery += "(InspectionID = " & lngID & ")"
                    Next
                Case InspectionTypes.itManhole
                    If lstManholeInsectionIDs.Count = 0 Then
                        Return "MH_Inspections"
                    End If
                    For Each lngID As Integer In lstManholeInsectionIDs
                        If strQuery.Length = 0 Then
                            strQuery = "SELECT * FROM MH_Inspections WHERE "
                        Else
                            strQuery += " OR "
                        End If
                        strQuery += "(InspectionID = " & lngID & ")"
                    Next
                Case InspectionTypes.itLateral
                    If lstLateralInspectionIDs.Count = 0 Then
                        Return "LACP_Inspections"
                    End If
                    For Each lngID As Integer In lstLateralInspectionIDs
                        If strQuery.Length = 0 Then
                            strQuery = "SELECT * FROM LACP_Inspections WHERE "
                        Else
                            strQuery += " OR "
                        End If
                        strQuery += "(InspectionID = " & lngID & ")"
                    Next
            End Select
        End If

        ' This is empty only if it matches no listed case, since every listed case either returns
        ' a table name or adds at least one condition.
        Return strQuery

    End Function

End Class
End Namespace
