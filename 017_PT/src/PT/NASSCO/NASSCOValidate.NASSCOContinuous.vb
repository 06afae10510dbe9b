' Checks and reports continuous defect codes, which are pairs of start (S) and finish (F) markers
' on condition rows. ValidateNASSCOContinuous reads the condition rows of one inspection, pairs
' each finish with a start of the same number, and passes any unpaired code to LogDataProblem.
' LogContinuousProblems takes a dictionary of DefectCode problems, looks up each detail's
' inspection row through an ADO connection, and draws a five-row entry per problem onto
' mComplianceReport. It also records the affected inspection IDs in three lists, one per
' inspection type. GetPTData and csInspectionFile read the file named by mstrLorriLiaDB through an
' OLE DB connection into a DataTable.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.ComponentModel
Imports OleDb

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
    Implements IDisposable


    ''' <summary>
    ''' Draws one report entry per item in ProblemCodes, starting at mptCurrent.Y inside
    ''' mPrintableArea, and replaces the three invalid-inspection ID lists on each call. The rows of
    ''' an entry are inspection type, inspection name with its ID filter, problem sentence,
    ''' condition code with distance and unit, and a viewer command line for the detail. The
    ''' DefectCode supplies the type, IDs, continuous code and problem kind. The database row
    ''' supplies the name, stored code, footage and unit.
    ''' </summary>
    Private Sub LogContinuousProblems(ByVal conPT As ADODB.Connection, _
                                      ByVal ProblemCodes As Dictionary(Of String, DefectCode))
        Dim lngDetailID As Long
        Dim lngInspectionID As Long
        Dim strLocator As String
        Dim eInspectionType As InspectionTypes
        Dim strInspectionType As String
        Dim blnIsMetric As Boolean
        Dim rsComplianceLocation As ADOR.Recordset
        Dim bIsProblemDetail As Boolean
        Dim strPTView As String
        Dim rectCaption As RectangleF
        Dim rectText As RectangleF
        Dim strText As String
        Dim strConditionCode As String
        Dim strLocationSQL As String
        Dim strProblemFilter As String
        ' The bold caption font and the small locator font, along with both StringFormat objects,
        ' are disposed after the loop.
        Dim fntText As New Drawing.Font(mfntBody, FontStyle.Bold)
        Dim fntSmall As New Drawing.Font("Calibri", 6)
        Dim fmtLeft As New StringFormat
        fmtLeft.LineAlignment = StringAlignment.Center
        Dim fmtRight As New StringFormat
        fmtRight.Alignment = StringAlignment.Far
        Dim szAny As Drawing.SizeF
        Dim sProblem As String = ""
        Dim kvpCodes As KeyValuePair(Of String, DefectCode)

        ' Formulate the executable location and the initial parameter
        strPTView = """" & System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.ProgramFiles, _
                                                  "Example Software\LorriLia View\PTView.exe") & """"
        ' Both paths are wrapped in quotes so that a path containing spaces stays a single
        ' command-line argument.
        strPTView = strPTView & " """ & mstrLorriLiaDB & """"
        ' Each detail ID is appended directly after this switch, so detail 1234 produces a command
        ' ending in /D1234.
        strPTView = strPTView & " /D" ' Always /D for Inspection Detail

        ' Establish the size of the RunningHead rectangles.
        szAny = mComplianceReport.MeasureString("Inspection Name: ",
                                                fntText)
        ' The caption column is as wide as the longest caption in bold, so every right-aligned
        ' caption fits. The height of "X" sets the height of one row.
        rectCaption.Width = szAny.Width
        szAny = mComplianceReport.MeasureString("X", fntText)
        rectCaption.Height = szAny.Height
        rectCaption.Y = mptCurrent.Y
        rectCaption.X = mPrintableArea.Left
        rectText.Height = rectCaption.Height
        rectText.Y = mptCurrent.Y
        ' The text column starts four units to the right of the caption column and runs to the
        ' printable right edge.
        rectText.X = rectCaption.Right + 4
        rectText.Width = mPrintableArea.Right - rectText.X
        strText = ""

        ' Create the object that will hold the ID values for continuous defect
        ' inspections that are in compliance
        mlstInvalidInspectionsMain = New List(Of Long)
        ' These lists are new on every call, so IDs from an earlier call are dropped. An ID is
        ' added once per problem, so an inspection with several problems appears several times.
        mlstInvalidInspectionsMH = New List(Of Long)
        mlstInvalidInpsectionsLat = New List(Of Long)


        ' Preset to an undefined value.
        Dim udcCurrent As New DefectCode

        For Each kvpCodes In ProblemCodes
            udcCurrent = kvpCodes.Value
            ' Remember this row's invalid defect/inspection ID
            eInspectionType = udcCurrent.InspectionType
            lngInspectionID = udcCurrent.InspectionID
            strLocator = udcCurrent.ContinuousCode
            lngDetailID = udcCurrent.DetailID
            strConditionCode = udcCurrent.ConditionCode
            ' Each branch picks the inspection table to join with Details by its key column, a
            ' caption, the ID filter shown after the name, and the list that records the ID. For
            ' example, detail 57 under MHID 9 joins Manholes to Details and shows [MHID = 9].
            If eInspectionType = InspectionTypes.itMainline Then
                strLocationSQL = "SELECT * FROM Runs, Details WHERE Details.RunID" & _
                    " = Runs.RunID AND DetailID = " & lngDetailID
                strInspectionType = "Mainline"
                strProblemFilter = "RunID = " & lngInspectionID
                mlstInvalidInspectionsMain.Add(lngInspectionID)
            ElseIf eInspectionType = InspectionTypes.itManhole Then
                strLocationSQL = "SELECT * FROM Manholes, Details WHERE Details.MHID" & _
                    " = Manholes.MHID AND DetailID = " & lngDetailID
                strInspectionType = "Manhole"
                strProblemFilter = "MHID = " & lngInspectionID
                mlstInvalidInspectionsMH.Add(lngInspectionID)
            ElseIf eInspectionType = InspectionTypes.itLateral Then
                strLocationSQL = "SELECT * FROM Connections, Details WHERE Details.ConnectionID = " & _
                    "Connections.ConnectionID AND DetailID = " & lngDetailID
                strInspectionType = "Lateral"
                strProblemFilter = "ConnectionID = " & lngInspectionID
                mlstInvalidInpsectionsLat.Add(lngInspectionID)
            Else
                ' Any other type is treated as mainline: it joins Runs and records the ID in the
                ' mainline list.
                strLocationSQL = "SELECT * FROM Runs, Details WHERE Details.RunID" & _
                   " = Runs.RunID AND DetailID = " & lngDetailID
                strInspectionType = "[Unspecified; Assumed Mainline]"
                strProblemFilter = "RunID = " & lngInspectionID
                mlstInvalidInspectionsMain.Add(lngInspectionID)
            End If


            ' Create and open the temporary failed data recordset
            rsComplianceLocation = New ADOR.Recordset
            ' A static cursor lets RecordCount report the real row count for the empty check
            ' below.
            rsComplianceLocation.Open(strLocationSQL, conPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            ' The inner join returns nothing when the detail has no matching parent row. In that
            ' case the same recordset is reopened on the Details row alone, so the later reads of
            ' ConditionCode and Footage still have a record.
            If rsComplianceLocation.RecordCount = 0 Then
                rsComplianceLocation.Close()
                bIsProblemDetail = True
                strLocationSQL = "SELECT * FROM Details WHERE DetailID = " & lngDetailID
                rsComplianceLocation.Open(strLocationSQL, conPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
            End If

            ' Establish the Inspection Type:
            If rectCaption.Top + (rectCaption.Height * 5) > mPrintableArea.Bottom Then
                mComplianceReport.NewPage()
                rectCaption.Y = mPrintableArea.Top
                rectText.Y = rectCaption.Y
            End If
            ' Captions are right-aligned so that they end at the edge of the text column.
            mComplianceReport.DrawString("Inspection Type: ", _
                                         fntText, _
                                         Drawing.Brushes.Black, _
                                         rectCaption, _
                                         fmtRight)
            mComplianceReport.DrawString(strInspectionType, _
                                         mfntBody, _
                                         Drawing.Brushes.Black, _
                                         rectText)
            ' Move to the next line:
            rectCaption.Y = rectCaption.Y + rectCaption.Height
            rectText.Y = rectCaption.Y
            ' Print Inspection Name
            mComplianceReport.DrawString("Inspection Name: ", _
                                         fntText, _
                                         Drawing.Brushes.Black, _
                                         rectCaption, _
                                         fmtRight)
            ' The name is followed by the filter, e.g. "... [RunID = 12]", so the reader can find
            ' the inspection by its key.
            strText = NASSCOInspectionName(rsComplianceLocation, eInspectionType) & " [" & strProblemFilter & "]"
            mComplianceReport.DrawString(strText, _
                                         mfntBody, _
                                         Drawing.Brushes.Black, _
                                         rectText)
            ' Move to the next line:
            rectCaption.Y = rectCaption.Y + rectCaption.Height
            rectText.Y = rectCaption.Y

            ' Print the problem link condition
            mComplianceReport.DrawString("Problem: ", _
                                         fntText, _
                                         Drawing.Brushes.Black, _
                                         rectCaption, _
                                         fmtRight)
            ' Chooses the sentence from the problem kind stored in the entry's DefectCode.
            Select Case kvpCodes.Value.ProblemID
                Case ProblemTypes.ptFinishWithoutStart
                    sProblem = "The continuous defect [" & strLocator & "] does not have a corresponding Start code."
                Case ProblemTypes.ptStartWithoutFinish
                    sProblem = "The continuous defect [" & strLocator & "] does not have a corresponding Finish code."
                Case ProblemTypes.ptBadName
                    sProblem = "The continuous defect [" & strLocator & "] is invalid; the value must be 'S' or 'F' followed by a 2-digit number."
                Case ProblemTypes.ptDuplicate
                    sProblem = "The continuous defect [" & strLocator & "] for code " & _
                                "[" & strConditionCode & "] is ambiguous.  " & _
                                "Continuous defect identifiers must be unique."
            End Select

            ' Print the problem description
            szAny = mComplianceReport.MeasureString(sProblem, mfntBody, rectText.Width)
            rectText.Height = szAny.Height
            mComplianceReport.DrawString(sProblem, _
                                        mfntBody, _
                                        Drawing.Brushes.Black, _
                                        rectText)

            ' Move to the next line:
            rectCaption.Y = rectCaption.Y + rectText.Height
            rectText.Y = rectCaption.Y

            ' Print defect Code
            mComplianceReport.DrawString("Code: ", _
                         fntText, _
                         Drawing.Brushes.Black, _
                         rectCaption, _
                         fmtRight)
            Try
                ' When the IsImperial column is missing or null, the read or CBool throws and the
                ' unit falls back to feet.
                blnIsMetric = Not CBool(rsComplianceLocation.Fields("IsImperial").Value)
            Catch excColumnIsImperial As Exception
                blnIsMetric = False
            End Try
            ' Replaces the code that came from the DefectCode with the stored value. For example,
            ' DAE at footage 45.5 on an imperial record prints "DAE at 45.5 ft.".
            strConditionCode = rsComplianceLocation.Fields("ConditionCode").Value.ToString
            strConditionCode = strConditionCode & " at " & _
                      rsComplianceLocation.Fields("Footage").Value.ToString & _
                      CStr(IIf(blnIsMetric, " m", " ft."))
            mComplianceReport.DrawString(strConditionCode, _
                                         mfntBody, _
                                         Drawing.Brushes.Black, _
                                         rectText)
            ' Move to the next line:
            rectCaption.Y = rectCaption.Y + rectCaption.Height
            rectText.Y = rectCaption.Y

            ' Print the locator at the end of the report line
            strLocationSQL = strPTView & lngDetailID
            mComplianceReport.DrawString("Locator: ", _
                                         fntText, _
                                         Drawing.Brushes.Black, _
                                         rectCaption, _
                                         fmtRight)
            mComplianceReport.DrawString(strLocationSQL, _
                                         fntSmall, _
                                         Drawing.Brushes.Black, _
                                         rectText, _
                                         fmtLeft)
            ' Advances one and a half rows to leave a gap between entries, rounded by CInt. A
            ' height of 14.6 gives 21.9, which becomes a 22-unit step.
            rectCaption.Y = rectCaption.Y + CInt(rectCaption.Height * 1.5)
            rectText.Y = rectCaption.Y

            ' Closed on every pass because the same variable is given a new recordset at the top
            ' of the next iteration.
            rsComplianceLocation.Close()
        Next

        fntText.Dispose()
        fntSmall.Dispose()
        fmtLeft.Dispose()
        fmtRight.Dispose()

    End Sub

    ''' <summary>
    ''' Builds an OLE DB connection string for mstrLorriLiaDB using the provider held in mProvider.
    ''' When the file does not exist, it warns the user and returns an empty string. With bReadOnly
    ''' set, the Mode property is Read, so the provider opens the file for reading only.
    ''' </summary>
    Private Function csInspectionFile(ByVal bReadOnly As Boolean) As String
        Dim sConnectionstringBuilder As OleDbConnectionStringBuilder

        If Not System.IO.File.Exists(mstrLorriLiaDB) Then
            MessageBox.Show("A LorriLia file must be specified.", _
                            "LorriLia Data File Required", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            Return ""
        End If

        sConnectionstringBuilder = New OleDbConnectionStringBuilder
        With sConnectionstringBuilder
            .DataSource = mstrLorriLiaDB
            .Provider = mProvider
            .Item("Jet OLEDB:Database Password") = "<database-password>"
            If bReadOnly Then
                .Item("Mode") = "Read"
            End If
        End With
        Return sConnectionstringBuilder.ConnectionString

    End Function

    ''' <summary>
    ''' Runs sqlCommand against mstrLorriLiaDB over a read-only connection and returns the rows as a
    ''' DataTable. It returns Nothing when the file is missing or when a rethrown error reaches the
    ''' outer Catch.
    ''' </summary>
    Private Function GetPTData(ByVal sqlCommand As String) As DataTable
        Dim bPTExists As Boolean = False

        If System.IO.File.Exists(mstrLorriLiaDB) Then

            Try
                Dim dtaPT As OleDbDataAdapter
                Dim dtbPT As DataTable
                Dim cmdPT As OleDbCommand
                Dim conPT As OleDbConnection

                dtaPT = New OleDbDataAdapter
                dtbPT = New DataTable
                conPT = New OleDbConnection(csInspectionFile(True))
                cmdPT = New OleDbCommand(sqlCommand, conPT)
                dtaPT.SelectCommand = cmdPT
                ' The invariant culture makes the table's comparisons and formatting independent
                ' of the user's regional settings.
                dtbPT.Locale = System.Globalization.CultureInfo.InvariantCulture

                Try
                    ' Fill opens the closed connection itself and closes it again when it
                    ' finishes.
                    dtaPT.Fill(dtbPT)
                Catch excOLEDB As OleDbException

                    Dim strMessage As String
                    ' Specify a more helpful warning.
                    Select Case excOLEDB.ErrorCode
                        ' For this error code, a message about an unrecognized database gets a
                        ' hint about downloading the file again; any other message gets a hint
                        ' about bracketing field names. In both cases the exception is handled
                        ' here, and the table, possibly empty, is still returned.
                        Case -2147467259
                            If excOLEDB.Message.ToUpper.Contains("UNRECOGNIZED DATABASE") Then
                                strMessage = "The Inspection File [" & Path.GetFileName(mstrLorriLiaDB) & _
                                            "] is invalid or incomplete.  "
                                strMessage = strMessage & vbCrLf & vbCrLf & _
                                             "If the file is available remotely, " & _
                                             "downloading another copy may resolve the problem."
                                MessageBox.Show(strMessage, _
                                            "Unrecognized Data File", _
                                            MessageBoxButtons.OK, _
                                            MessageBoxIcon.Error)
                            Else
                                strMessage = excOLEDB.Message
                                strMessage = strMessage & vbCrLf & vbCrLf & _
                                             "This error can be caused by spaces or reserved words in queries.  "
                                strMessage = strMessage & "Enclosing field names in [brackets] may resolve the problem."
                                MessageBox.Show(strMessage, _
                                            "OLEDB Exception", _
                                            MessageBoxButtons.OK, _
                                            MessageBoxIcon.Error)
                            End If

                        ' Both remaining branches rethrow, and the outer Catch turns the failure
                        ' into Nothing. Callers therefore see the same result for a failed query
                        ' as for a missing file.
                        Case -2147217865
                            Throw

                        Case Else
                            Throw
                    End Select
                End Try
                Return dtbPT

            Catch exc As Exception
                Return Nothing
            End Try

        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Validates the continuous codes of one inspection. Each row whose Continuous value starts
    ''' with S or F is stored under a key built from ID, distance, code and continuous value.
    ''' Finishes with no start of the same number are logged first. Then every finish row removes
    ''' one matching start, and any starts left over are logged as missing a finish. Errors jump to
    ''' ErrHandler, which logs or displays them and resumes at the next statement.
    ''' </summary>
    Private Sub ValidateNASSCOContinuous(ByVal conPACPData As ADODB.Connection,
                                         ByVal InspectionID As Long)

        On Error GoTo ErrHandler
        Dim strSQLPACP As String = ""
        Dim strAdditionalDetail As String = ""
        ' Declare PACP variables
        Dim rsNASSCOPACP As ADOR.Recordset
        Dim strConditionCode As String
        Dim strDistanceField As String
        Dim strContinuous As String
        Dim strLocator As String
        Dim strUpstreamStart As String
        Dim strDistance As String
        Dim strDelimitedLocator As String
        Dim dicUnmatchedStarts As Dictionary(Of String, String)
        Dim dicUnmatchedFinishes As Dictionary(Of String, String)
        Dim kvpKeyValuePair As KeyValuePair(Of String, String)
        Dim invValue() As String
        Dim strCodeDefine As String
        Dim strContIDField As String
        Dim strCodeOffense As String
        Dim strLocation As String

        'Set fields and query tables to PACP or Lorrilia depending on inspection file type.
        If mbValidateLorriLia Then
            ' File mode reads Details filtered by the parent key column for the current inspection
            ' type, with the distance held in Footage.
            strSQLPACP = ""

            ' Establish the query.
            Select Case mCurrentInspectionTypeProc
                Case InspectionTypes.itManhole
                    strSQLPACP = "SELECT * FROM Details WHERE MHID = " & InspectionID
                Case InspectionTypes.itMainline
                    strSQLPACP = "SELECT * FROM Details WHERE RunID = " & InspectionID
                Case InspectionTypes.itLateral
                    strSQLPACP = "SELECT * FROM Details WHERE ConnectionID = " & InspectionID
            End Select
            strDistanceField = "Footage"
        Else
            ' Establish the query.
            Select Case mCurrentInspectionTypeProc
                ' Otherwise each inspection type has its own condition table, all filtered by
                ' InspectionID, with the distance held in Distance.
                Case InspectionTypes.itManhole
                    strSQLPACP = "SELECT * FROM MH_Conditions WHERE InspectionID = " & InspectionID
                Case InspectionTypes.itMainline
                    strSQLPACP = "SELECT * FROM Conditions WHERE InspectionID = " & InspectionID
                Case InspectionTypes.itLateral
                    strSQLPACP = "SELECT * FROM LACP_Conditions WHERE InspectionID = " & InspectionID
            End Select
            strDistanceField = "Distance"

        End If

        'Ensure there are values in the continuous column
        strSQLPACP = strSQLPACP & " AND Continuous IS NOT NULL"

        ' Create the recordset.
        strConditionCode = DetailFieldNameNormalize(ConditionFields.cfCode)
        ' These column names are used for every field read below and in ErrHandler.
        strContIDField = DetailFieldNameNormalize(ConditionFields.cfID)
115:    rsNASSCOPACP = New ADOR.Recordset
120:    rsNASSCOPACP.Open(strSQLPACP,
                          conPACPData,
                          ADOR.CursorTypeEnum.adOpenStatic,
                          ADOR.LockTypeEnum.adLockReadOnly)
        ' Leaves without logging anything when the recordset is not open.
        If rsNASSCOPACP.State <> ADOR.ObjectStateEnum.adStateOpen Then Exit Sub
        ' Set up the dictionaries to store the values
125:    dicUnmatchedStarts = New Dictionary(Of String, String)
        ' Keys take the form "ID;distance;code;continuous", and values hold the upper-cased
        ' continuous code. For example, key "12;45.5;DAE;S01" maps to "S01". The key separates
        ' rows, while a value repeats when one identifier is reused.
        dicUnmatchedFinishes = New Dictionary(Of String, String)
        'Populate a dictionary with the locator and code for all the codes.
130:    Do While Not rsNASSCOPACP.EOF
135:        'Get the value of the Continuous column for the current code.
140:        strContinuous = rsNASSCOPACP.Fields("Continuous").Value.ToString.ToUpper

            ' If this is a starting defect....
145:        If strContinuous.StartsWith("S") Or strContinuous.StartsWith("F") Then

                ' Versions above 2.2 key rows by the condition's own ID column. Older versions use
                ' InspectionID, which in the PACP query is the same for every row, so distance,
                ' code and continuous value must tell rows apart.
                If msngValidationMajorVersion > 2.2F Then
150:                strDelimitedLocator = rsNASSCOPACP.Fields(strContIDField).Value.ToString & ";" &
                                          rsNASSCOPACP.Fields(strDistanceField).Value.ToString & ";"
                Else
                    strDelimitedLocator = rsNASSCOPACP.Fields("InspectionID").Value.ToString & ";" &
                                      rsNASSCOPACP.Fields(strDistanceField).Value.ToString & ";"
                End If

                strDelimitedLocator = strDelimitedLocator & rsNASSCOPACP.Fields(strConditionCode).Value.ToString & ";"
                ' Assign the condition inspection code
160:            strDelimitedLocator = strDelimitedLocator & strContinuous

                ' Adding a second row with the same key raises ArgumentException, which reaches
                ' ErrHandler as error 5.
                If strContinuous.StartsWith("S") Then
165:                dicUnmatchedStarts.Add(strDelimitedLocator, strContinuous)
                Else
                    dicUnmatchedFinishes.Add(strDelimitedLocator, strContinuous)
                End If
            End If

            'Move to the next record of the inspection.
            rsNASSCOPACP.MoveNext()

        Loop

        'Return to the first record of the inspection
        If rsNASSCOPACP.RecordCount > 0 Then
            ' The first pass leaves the recordset at EOF, so it is rewound for the second pass. An
            ' empty recordset is already at EOF and is not rewound.
            rsNASSCOPACP.MoveFirst()
        End If
        ' Replace turns each F into S, so F01 is looked up as S01 among the start values. A finish
        ' with no such start is logged using the condition code from the third field of its key.
        For Each kvpKeyValuePair In dicUnmatchedFinishes
            strUpstreamStart = Replace(kvpKeyValuePair.Value, "F", "S")
            If Not dicUnmatchedStarts.ContainsValue(strUpstreamStart) Then
                LogDataProblem(mCurrentInspectionNameProc,
                               "The code [" & Split(kvpKeyValuePair.Key, ";")(2) & "] requires a starting continuous defect.",
                               DataProblem.dpProcedural,
                               False,
                               mCurrentInspectionTypeProc,
                               InspectionID)
            End If
        Next
        'Test if a continuous code has multiples of the same finishing tag.  'S' and 'F' are considered equal.
        Do While Not rsNASSCOPACP.EOF
            ' Rows with a null Continuous value are skipped, on top of the query's own IS NOT NULL
            ' filter.
            If Not IsDBNull(rsNASSCOPACP.Fields("Continuous").Value) Then
                ' Get the [Continuous] for the current code
                strContinuous = rsNASSCOPACP.Fields("Continuous").Value.ToString.ToUpper
                If Left(rsNASSCOPACP.Fields("Continuous").Value.ToString, 1) = "F" Then
                    strUpstreamStart = Replace(strContinuous, "F", "S")
                    ' The first start entry whose value matches is removed. Replace
                    ' turns every F into S, so "F01" looks up "S01".
                    For Each kvpKeyValuePair In dicUnmatchedStarts
                        ' Exit For ends the enumeration as soon as Remove has changed the
                        ' dictionary. As a result, two F01 rows consume two S01 starts, one per
                        ' row.
                        If kvpKeyValuePair.Value = strUpstreamStart Then
                            dicUnmatchedStarts.Remove(kvpKeyValuePair.Key)
                            Exit For
                        End If
                    Next
                End If
            End If

            rsNASSCOPACP.MoveNext()

        Loop

        'Create a log entry for each start and finish that does not have matching finish and start codes respectfully.
        For Each kvpKeyValuePair In dicUnmatchedStarts

            ' Index 1 of the key is the distance and index 2 the condition code. For example,
            ' "12;45.5;DAE;S01" with mbIsMetric false yields "The code [DAE] at 45.5 feet requires
            ' a closing continuous defect."
            invValue = Split(kvpKeyValuePair.Key, ";")
            strLocator = invValue(2)

            ' The unit comes from mbIsMetric, which applies to the whole validation rather than to
            ' each row.
            If mbIsMetric Then
                strDistance = Format(CType(invValue(1), Single), "0.0") & " meters"
            Else
                strDistance = Format(CType(invValue(1), Single), "0.0") & " feet"
            End If

            ' A null code field turns into an empty string in the key, so the sentence uses a
            ' placeholder name instead.
            If strLocator.Length = 0 Then
                strCodeOffense = "The [unidentified code] at " & strDistance & " requires a closing continuous defect."
            Else
                strCodeOffense = "The code [" & strLocator & "] at " & strDistance & " requires a closing continuous defect."
            End If

            LogDataProblem(mCurrentInspectionNameProc,
                           strCodeOffense,
                           DataProblem.dpProcedural,
                           False,
                           mCurrentInspectionTypeProc,
                           InspectionID)

        Next

        ' Released here because the error path resumes inside the routine instead of leaving it.
        rsNASSCOPACP.Close()
        rsNASSCOPACP = Nothing

        Exit Sub

ErrHandler:

        ' Error 5 logs a problem for the current record, naming its code and identifier, and
        ' resumes after the failing statement. When the failure is a duplicate key, that row is
        ' left out of both dictionaries.
        Select Case Err.Number

            Case 5
                LogDataProblem(mCurrentInspectionNameProc,
                               "The code [" & rsNASSCOPACP.Fields(strConditionCode).Value.ToString & "] requires a starting continuous defect. (" &
                                strContIDField & " = " & rsNASSCOPACP.Fields(strContIDField).Value.ToString & ")",
                               DataProblem.dpProcedural,
                               False,
                               mCurrentInspectionTypeProc,
                               InspectionID)
                Resume Next

            ' Any other error is shown with its number, description and Erl value, and execution
            ' continues after the failing statement.
            Case Else
                MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in ValidateNASSCOContinuous at line " & Erl())
                Resume Next

        End Select

    End Sub

End Class
End Namespace
