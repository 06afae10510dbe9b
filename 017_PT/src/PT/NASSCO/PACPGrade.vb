' Grades one pipe inspection with PACP-style code tables, reading its defect rows from a Jet
' database through ADO. GradingCalc reads each row for InspectionID, grades the row's code for
' structure and for O&M, and adds the results to shared grade-total arrays and defect counters.
' The rating, index and quick-rating properties are all derived from those arrays and counters.
' Call IncidentSourceFile, and set WriteScores and IsMetric, before the first GradingCalc: the
' connection is opened lazily on that call, in read or read/write mode, and is reused until
' CloseConnection. The source flag picks between two table layouts; with WriteScores set in the PT
' layout, per-row scores and inspection totals are written back, and events report each graded
' row, the finished inspection and unlisted codes.
Option Strict Off
Option Explicit On
Namespace PT.NASSCO
Public Class PACPGrade

    ''' <summary>
    ''' Key that selects rows: matched against RunID in the PT layout and InspectionID in the other,
    ''' and against RunID when totals are written to Runs.
    ''' </summary>
    Private m_InspectionID As Long

    ''' <summary>
    ''' Indexed by grade level 1 to 5, with slot 0 left at zero. Each slot holds the grade times the
    ''' number of defects at that grade, so three grade-3 defects leave 9 in slot 3.
    ''' </summary>
    Private marr_StructGradeTotals(5) As Integer
    ''' <summary>
    ''' Same layout as the structural totals, for O&amp;M grades.
    ''' </summary>
    Private marr_OMGradeTotals(5) As Integer

     
    ''' <summary>
    ''' Number of graded occurrences, counting each repeat of a continuous defect; this is the
    ''' divisor for the index properties.
    ''' </summary>
    Private mDefectCountStruct As Integer 
    Private mDefectCountOM As Integer 

    
    ''' <summary>
    ''' Score of the row most recently graded, multiplied by its repeat count before IncidentGraded
    ''' fires, and exposed through the IncidentScore properties.
    ''' </summary>
    Private m_IncidentScoreStruct As Integer
    Private m_IncidentScoreOM As Integer

    ''' <summary>
    ''' Selects the divisor, 1.524 or 5, that turns a continuous defect's length into a repeat
    ''' count.
    ''' </summary>
    Private m_bIsMetric As Boolean
    ''' <summary>
    ''' Chooses the connection mode when the connection is first opened and the cursor type on each
    ''' read, and gates every write back.
    ''' </summary>
    Private m_bWriteScores As Boolean 

    Private mIncidentSourceFile As String 
    Private mconSource As ADODB.Connection 
    ''' <summary>
    ''' True selects the Details and Runs tables, keyed by RunID, with their own field names; false
    ''' selects Conditions, keyed by InspectionID.
    ''' </summary>
    Private mbolPTSource As Boolean 

    Private mstrGradingLogPath As String 

    ''' <summary>
    ''' Fields of the current row, refilled on each pass of GradingCalc's loop.
    ''' </summary>
    Private Structure Incident
        Friend Footage As Single
        Friend Code As String
        Friend Continuous As String
        Friend PositionFrom As Integer
        Friend PositionTo As Integer
        Friend Dimension1 As Single
        Friend Percentage As Single

    End Structure


    ''' <summary>
    ''' Raised once at the end of a GradingCalc run whose data could be opened, after any totals are
    ''' written.
    ''' </summary>
    Public Event InspectionGraded()

    ''' <summary>
    ''' Raised after each row, while IncidentScoreStructural and IncidentScoreOM hold that row's
    ''' score times its repeat count.
    ''' </summary>
    Public Event IncidentGraded()

    ''## This event will detect unknown PACP codes from diff source applications or different versions
    Public Event UnknownIncident(ByVal strCode As String, ByVal bStructural As Boolean)

    Public Sub CloseConnection()
        ' Errors are ignored so this can be called even when no connection was ever opened.
        On Error Resume Next
        mconSource.Close()
        mconSource = Nothing
    End Sub

    Public Sub ShellLogFile()
        ' Falls back to the same temp-folder log the constructor sets. The file is opened with its
        ' associated program only if it exists.
        If (mstrGradingLogPath Is Nothing) Then
            mstrGradingLogPath = My.Computer.FileSystem.SpecialDirectories.Temp & "\NASSCOGrading.log"
        End If
        If (System.IO.File.Exists(mstrGradingLogPath)) Then
            Process.Start(mstrGradingLogPath)
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the Jet file named by IncidentSourceFile opens, read/write (ADO mode 3)
    ''' with WriteScores set and read-only (mode 1) otherwise. On False, the unopened connection is
    ''' left in mconSource for the caller to discard.
    ''' </summary>
    Private Function OpenConnection() As Boolean
        Dim strProviderName As String
        mconSource = New ADODB.Connection
        strProviderName = "Microsoft.Jet.OLEDB.4.0"

        With mconSource
            Try
                .Provider = strProviderName
                .ConnectionString = "Data Source=" & mIncidentSourceFile
                If m_bWriteScores = True Then
                    .Mode = 3
                Else
                    .Mode = 1
                End If
                .Properties("Jet OLEDB:Database Password").Value = "YOUR_DB_PASSWORD"
                .Open()
                OpenConnection = True
            Catch exCom As System.Runtime.InteropServices.COMException
                Select Case exCom.ErrorCode
                    Case -2147467259 '## OLE DB Inacessable File Path or Name is wrong
                        ' The user gets one retry; choosing Cancel falls through to return False
                        ' below.
                        If MessageBox.Show(exCom.Message, "Error Opening Connection", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = _
                            DialogResult.Retry Then
                            Try
                                .Open()
                                OpenConnection = True
                                Exit Function
                            Catch ex As Exception
                                OpenConnection = False
                                Exit Function
                            End Try
                        End If
                    Case Else
                        OpenConnection = False
                        Exit Function
                End Select
                OpenConnection = False
            End Try
        End With
    End Function
    ''' <summary>
    ''' Must run before the first GradingCalc, which builds the connection from this path; later
    ''' calls keep that connection until CloseConnection.
    ''' </summary>
    Public Sub IncidentSourceFile(ByVal strIncidentSourceDB As String, ByVal bLorriLia As Boolean)
        mIncidentSourceFile = strIncidentSourceDB
        mbolPTSource = bLorriLia

    End Sub
    ''' <summary>
    ''' Default indexer over the structural totals; GradeLevel must be 0 to 5 or the array access
    ''' throws.
    ''' </summary>
    Default Public ReadOnly Property StructGradeTotals(ByVal GradeLevel As Integer) As Integer
        Get
            StructGradeTotals = marr_StructGradeTotals(GradeLevel)
        End Get
    End Property

    Public ReadOnly Property OMGradeTotals(ByVal GradeLevel As Integer) As Integer
        Get
            OMGradeTotals = marr_OMGradeTotals(GradeLevel)
        End Get
    End Property


    '## PACP 5.0 specification for "Structural Index (avg)=Structural Rating / # of Defects"


    Public ReadOnly Property StructRating() As Integer
        Get
            ' Gives the sum of grades over all structural defects, since each slot already holds
            ' grade times count.
            StructRating = marr_StructGradeTotals(1) + marr_StructGradeTotals(2) + _
                        marr_StructGradeTotals(3) + marr_StructGradeTotals(4) + _
                        marr_StructGradeTotals(5)
        End Get
    End Property

    Public ReadOnly Property OMRating() As Integer
        Get
            OMRating = marr_OMGradeTotals(1) + marr_OMGradeTotals(2) + _
                        marr_OMGradeTotals(3) + marr_OMGradeTotals(4) + _
                        marr_OMGradeTotals(5)
        End Get
    End Property

    Public ReadOnly Property StructQuick() As String
        Get
            StructQuick = QuickGrade(True, False)
        End Get
    End Property

    Public ReadOnly Property OMQuick() As String
        Get
            OMQuick = QuickGrade(False, True)
        End Get
    End Property

    Public ReadOnly Property StructIndex() As String
        Get
            If (mDefectCountStruct > 0) Then
                ' Example: a rating of 44 over 14 defects gives 3.142857, returned as "3.143". An
                ' empty string stands for no defects.
                StructIndex = Math.Round(StructRating / mDefectCountStruct, 3).ToString
            Else
                StructIndex = ""
            End If
        End Get
    End Property

    Public ReadOnly Property OMIndex() As String
        Get
            If (mDefectCountOM > 0) Then
                OMIndex = Math.Round(OMRating / mDefectCountOM, 3).ToString
            Else
                OMIndex = ""
            End If
        End Get
    End Property
    '## Overall = Sum of Structural and O/M
    Public ReadOnly Property OverallTotals(ByVal GradeLevel As Integer) As Integer
        Get
            ' Grade-level bounds are the same as for the two indexers.
            OverallTotals = marr_StructGradeTotals(GradeLevel) + marr_OMGradeTotals(GradeLevel)
        End Get
    End Property

    Public ReadOnly Property OverallQuick() As String
        Get
            Dim strOverallQuick As String
            strOverallQuick = QuickGrade(True, True)
            OverallQuick = strOverallQuick
        End Get
    End Property

    Public ReadOnly Property OverallIndex() As String
        Get
            ' Both counters are summed, so the divisor is every graded occurrence of either kind.
            If (mDefectCountStruct + mDefectCountOM) > 0 Then
                OverallIndex = Math.Round(OverallRating / (mDefectCountStruct + mDefectCountOM), 3).ToString
            Else
                OverallIndex = ""
            End If
        End Get
    End Property

    '## PACP 5.0 Overall Rating = Structural Rating + O/M Rating
    Public ReadOnly Property OverallRating() As Integer
        Get
            OverallRating = (marr_StructGradeTotals(1) + marr_StructGradeTotals(2) + _
                        marr_StructGradeTotals(3) + marr_StructGradeTotals(4) + _
                        marr_StructGradeTotals(5)) + _
                        (marr_OMGradeTotals(1) + marr_OMGradeTotals(2) + _
                        marr_OMGradeTotals(3) + marr_OMGradeTotals(4) + _
                        marr_OMGradeTotals(5))

            '## Apparently no way of currently overriding the Rating by a
            '## one defect that requires:
            '## any +5 "Immediate Repair" (COMM does not use 5 grading) 
        End Get
    End Property

    '## Long Integer
    Public Property InspectionID() As Long
        Get
            InspectionID = m_InspectionID
        End Get
        Set(ByVal Value As Long)
            m_InspectionID = Value
        End Set
    End Property


    ' Incident variables
    Public ReadOnly Property IncidentScoreStructural() As Integer
        Get
            IncidentScoreStructural = m_IncidentScoreStruct
        End Get
    End Property

    Public ReadOnly Property IncidentScoreOM() As Integer
        Get
            IncidentScoreOM = m_IncidentScoreOM
        End Get
    End Property
    Public Property IsMetric() As Boolean
        Get
            IsMetric = m_bIsMetric
        End Get
        Set(ByVal Value As Boolean)
            m_bIsMetric = Value

        End Set
    End Property

    ''' <summary>
    ''' Set this before the first GradingCalc; the mode chosen at that open stays until the
    ''' connection is closed and reopened.
    ''' </summary>
    Public Property WriteScores() As Boolean
        Get
            WriteScores = m_bWriteScores
        End Get
        Set(ByVal Value As Boolean)
            m_bWriteScores = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets the totals, reads the rows, expands continuous defects into repeat counts, grades
    ''' each occurrence, optionally writes scores, then raises InspectionGraded. Errors go to the
    ''' handler at the end, which skips failed conversions of bad or null field values.
    ''' </summary>
    Public Sub GradingCalc()
        On Error GoTo gradeError
        Dim bCantOpen As Boolean

        Dim tempCountPTDir As Integer
        Dim tempCountCode As Integer
        Dim r_tmp As ADOR.Recordset
        Dim tempSingleDir As Single
        Dim strCodeFldName As String = "PACP Code"
        Dim strContDurationFldName, strFootageFldName As String
        Dim strValuePercentFldName As String = "Value Percent"
        Dim strSQL As String
        Dim strValue1stDimensionFldName As String = "Value 1st Dimension"
        Dim strValue2ndDimensionFldName As String = "Value 2nd Dimension"

        Dim strClockAtFromFldName As String = "Clock At/From"
        Dim strClockToFldName As String = "Clock To"
        Dim strMsg As String

        ' Reset so a second call for another inspection does not add to the previous totals.
        mDefectCountStruct = 0
        mDefectCountOM = 0
        ReDim marr_StructGradeTotals(5)
        ReDim marr_OMGradeTotals(5)

        If mbolPTSource = True Then
            strSQL = "SELECT * FROM Details WHERE RunID = " & m_InspectionID
        Else
            strSQL = "SELECT * FROM Conditions WHERE InspectionID = " & m_InspectionID
        End If
        Dim thisIncident As Incident
        Dim r_Incident As ADOR.Recordset = New ADOR.Recordset
        ' Opened only on the first call. A failed open is reset to Nothing so the next call tries
        ' again.
        If (mconSource Is Nothing) Then
            bCantOpen = Not OpenConnection()
            If bCantOpen Then mconSource = Nothing
        End If
        If Not bCantOpen Then
            With r_Incident
                If m_bWriteScores = True Then
                    ' A keyset, pessimistic cursor lets the loop update the current row's score
                    ' fields; otherwise a static read-only cursor is enough.
                    .Open(strSQL, mconSource, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                Else
                    .Open(strSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                End If

                Do Until .EOF
                    ' Clearing matters because the handler's Resume Next skips a field that fails
                    ' conversion, so without it the previous row's value would carry over. A null
                    ' field reads as an empty string and fails that way.
                    thisIncident.Continuous = "" 'clear
                    thisIncident.Percentage = 0 'clear
                    thisIncident.PositionFrom = 0 'clear
                    thisIncident.PositionTo = 0 'clear

                    thisIncident.Dimension1 = 0 'clear
                    thisIncident.Footage = 0 'clear

                    If mbolPTSource = True Then
                        strFootageFldName = "Footage"
                        thisIncident.Code = .Fields("ConditionCode").Value.ToString
                        ' CInt rounds the percentage to a whole number before it is stored in the
                        ' Single.
                        thisIncident.Percentage = CInt(.Fields("Percentage").Value.ToString)
                        thisIncident.PositionFrom = CInt(.Fields("Position_From").Value.ToString)

                        thisIncident.PositionTo = CInt(.Fields("Position_To").Value.ToString)
                        thisIncident.Dimension1 = CSng(.Fields("Dimension1").Value.ToString)


                    Else
                        strFootageFldName = "Distance"
                        ' These names come from variables because the handler can switch them to
                        ' underscore spellings partway through a run.
                        thisIncident.Code = .Fields(strCodeFldName).Value.ToString
                        thisIncident.Percentage = CInt(.Fields(strValuePercentFldName).Value.ToString)
                        thisIncident.PositionFrom = CInt(.Fields(strClockAtFromFldName).Value.ToString)
                        thisIncident.PositionTo = CInt(.Fields(strClockToFldName).Value.ToString)
                        thisIncident.Dimension1 = CSng(.Fields(strValue1stDimensionFldName).Value.ToString)

                    End If


                    thisIncident.Footage = CSng(.Fields(strFootageFldName).Value.ToString)

                    thisIncident.Continuous = .Fields("Continuous").Value.ToString

                    ' An "F" prefix marks the finish of a continuous defect. The rest of the value
                    ' links it to its start row, which carries the same suffix after an "S".
                    If (Left(thisIncident.Continuous, 1) = "F") Then
                        strContDurationFldName = Right(thisIncident.Continuous, Len(thisIncident.Continuous) - 1)

                        r_tmp = New ADOR.Recordset
                        If mbolPTSource = True Then
                            ' Quotes are doubled so the suffix stays inside the SQL string
                            ' literal.
                            strSQL = "SELECT * FROM Details WHERE RunID = " & m_InspectionID & " AND Continuous = 'S" & Replace(strContDurationFldName, "'", "''") & "'"
                        Else
                            strSQL = "SELECT * FROM Conditions WHERE InspectionID = " & m_InspectionID & " AND Continuous = 'S" & Replace(strContDurationFldName, "'", "''") & "'"
                        End If
                        ' A static cursor is used so RecordCount reports the actual row count.
                        r_tmp.Open(strSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

                        ' to handle reduced PACP methods
                        If r_tmp.RecordCount = 1 Then
                            'Calculate difference in footage
                            tempSingleDir = thisIncident.Footage - CSng(r_tmp.Fields(strFootageFldName).Value)
                            ' The length is divided by 5 ft or 1.524 m per occurrence and rounded
                            ' on assignment to an Integer. Example: start at 10 and finish at 32
                            ' feet gives 22 / 5 = 4.4, so 4 occurrences.
                            If m_bIsMetric = True Then
                                tempCountPTDir = tempSingleDir / 1.524
                            Else
                                tempCountPTDir = tempSingleDir / 5
                            End If
                        Else
                            ' With no start row, or more than one, the defect counts once.
                            tempCountPTDir = 1
                        End If

                        r_tmp.Close()
                        r_tmp = Nothing
                    ElseIf (Left(thisIncident.Continuous, 1) = "S") Then
                        ' The start row is graded through its finish row, so here it counts zero
                        ' times.
                        tempCountPTDir = 0 'we want to totally ignore this record for processing.
                    Else
                        tempCountPTDir = 1
                    End If


                    ' Grades the same row once per occurrence; a count of zero or less skips the
                    ' body.
                    For tempCountCode = 1 To tempCountPTDir  'No need to change here

                        'Call the grading function to determine the grade struct or OM
                        m_IncidentScoreStruct = 0
                        ' The function returns a digit string or an empty string. An empty one
                        ' fails conversion to Integer, the handler resumes past it, and the zero
                        ' set just before remains.
                        m_IncidentScoreStruct = StructGradeCalc(thisIncident.Code, _
                                    thisIncident.PositionFrom, thisIncident.PositionTo, thisIncident.Percentage)
                        'Increment Count
                        If m_IncidentScoreStruct > 0 Then
                            ' The slot index equals the score, so only 1 to 5 reach this point.
                            mDefectCountStruct = mDefectCountStruct + 1
                            'It could be more than 1 defect because of the CodeConversion.WoDefault for th Meter or Feet
                            'Increment Grade
                            marr_StructGradeTotals(m_IncidentScoreStruct) = _
                                       marr_StructGradeTotals(m_IncidentScoreStruct) + m_IncidentScoreStruct

                        End If
                        ' Zeroed first for the same reason as the structural score: an empty
                        ' result leaves this value in place.
                        m_IncidentScoreOM = 0
                        m_IncidentScoreOM = OMGradeCalc(thisIncident.Code, thisIncident.Percentage)
                        'Increment Count
                        If m_IncidentScoreOM > 0 Then
                            mDefectCountOM = mDefectCountOM + 1
                            'It could be more than 1 defect because of the CodeConversion.WoDefault for th Meter or Feet
                            'Increment Grade
                            marr_OMGradeTotals(m_IncidentScoreOM) = _
                                marr_OMGradeTotals(m_IncidentScoreOM) + m_IncidentScoreOM
                        End If

                    Next

                    ' Populate correct values when processing continuous conditions
                    m_IncidentScoreStruct = m_IncidentScoreStruct * tempCountPTDir
                    ' For a start row the count is zero, so the scores reported next are zero.
                    m_IncidentScoreOM = m_IncidentScoreOM * tempCountPTDir

                    RaiseEvent IncidentGraded()
                    ' Write scores to PACP InspectionTable
                    If m_bWriteScores = True Then
                        ' Only the PT layout stores per-row scores, and a score of zero leaves the
                        ' field as it was.
                        If mbolPTSource = True Then
                            'The individual scores could be updated here.
                            If m_IncidentScoreStruct > 0 Then
                                .Fields("Structural_Score").Value = m_IncidentScoreStruct
                            End If
                            If m_IncidentScoreOM > 0 Then
                                .Fields("O&M_Score").Value = m_IncidentScoreOM
                            End If
                            ' Commits this row before MoveNext.
                            .Update()
                        End If
                    End If
                    .MoveNext()
                Loop
                .Close()

            End With
            ' Totals are written only after every row is counted, because they are derived from
            ' the full arrays.
            If m_bWriteScores = True Then
                If mbolPTSource = True Then
                    InspectionScoresWritePT()
                Else
                    InspectionScoresWriteNASSCO()
                End If
            End If
            RaiseEvent InspectionGraded()
        End If
        ' Keeps the normal path out of the handler.
        Exit Sub
gradeError:
        Select Case Err.Number
            ' For these errors execution continues after the failing statement, leaving its target
            ' at the value cleared or set before. A row can therefore be graded with zeros in
            ' place of unreadable fields.
            Case 13 ' Type mismatch
                Resume Next
            Case 6 ' Overflow
                Resume Next
            Case 94 ' Invalid use of Null
                Resume Next
            ' Error 3265 is a missing field name. Switch to the underscore spellings of the non-PT
            ' field names and retry the failing statement; the PT field names are not changed.
            ' If they are already switched, or the source is PT, grading stops with a message.
            Case 3265 '## This change was needed because the PACP schema was changed
                If mbolPTSource = True Or strCodeFldName = "PACP_Code" Then
                    strMsg = "Error " & CStr(Err.Number) & ": " & Err.Description & vbCrLf & "in GradingCalc."
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                    MessageBox.Show(strMsg, "Intercepted Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                strCodeFldName = "PACP_Code"
                strValuePercentFldName = "Value_Percent"
                strValue1stDimensionFldName = "Value_1st_Dimension"
                strValue2ndDimensionFldName = "Value_2nd_Dimension"
                strClockAtFromFldName = "Clock_At_From"
                strClockToFldName = "Clock_To"
                Resume
            Case Else
                strMsg = "Error " & CStr(Err.Number) & ": " & Err.Description & vbCrLf & "in GradingCalc." & vbCrLf & _
                    "The error occured at line: "
                System.Windows.Forms.Cursor.Current = Cursors.Default
                ' Retry reruns the failing statement and Ignore skips it. Abort, or closing the
                ' box, ends grading without raising InspectionGraded.
                Select Case MessageBox.Show(strMsg, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Fills the Runs row for this RunID with totals per grade level, the ratings, indices and
    ''' quick ratings, then saves it with Update.
    ''' </summary>
    Private Sub InspectionScoresWritePT()
        Dim strSQL As String
        Dim rsInspection As ADOR.Recordset
        Try
            rsInspection = New ADOR.Recordset
            strSQL = "SELECT * FROM Runs WHERE RunID = " & m_InspectionID
            rsInspection.Open(strSQL, mconSource, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            With rsInspection
                Dim iIndex As Integer
                For iIndex = 1 To 5
                    .Fields("Structural_Grade_" & CStr(iIndex)).Value = StructGradeTotals(iIndex)
                    .Fields("O&M_Grade_" & CStr(iIndex)).Value = OMGradeTotals(iIndex)
                    .Fields("Overall_Grade_" & CStr(iIndex)).Value = OverallTotals(iIndex)
                Next

                ' Same value as StructRating.
                .Fields("Structural_Rating").Value = marr_StructGradeTotals(1) + marr_StructGradeTotals(2) + _
                        marr_StructGradeTotals(3) + marr_StructGradeTotals(4) + _
                        marr_StructGradeTotals(5)
                .Fields("O&M_Rating").Value = OMRating
                .Fields("Overall_Rating").Value = OverallRating

                ' Val turns the empty index that marks no defects into 0.
                .Fields("Structural_Index").Value = Val(StructIndex)
                .Fields("O&M_Index").Value = Val(OMIndex)
                .Fields("Overall_Index").Value = Val(OverallIndex)
                .Fields("Structural_Quick").Value = StructQuick
                .Fields("O&M_Quick").Value = OMQuick
                .Fields("Overall_Quick").Value = OverallQuick
                .Update()
            End With
            rsInspection.Close()
            rsInspection = Nothing
        Catch ex As Exception
            ' Rethrown to the caller, where GradingCalc's error handler receives it.
            Throw
        Finally
            ' The recordset is still open here only after an exception. Any pending edit is
            ' cancelled before closing so the partial changes are discarded.
            If rsInspection IsNot Nothing AndAlso rsInspection.State <> ADOR.ObjectStateEnum.adStateClosed Then
                If rsInspection.EditMode <> ADOR.EditModeEnum.adEditNone Then rsInspection.CancelUpdate()
                rsInspection.Close()
            End If
        End Try
    End Sub

    Private Sub InspectionScoresWriteNASSCO()

    End Sub

    ''' <summary>
    ''' Counts clock positions covered, inclusive, wrapping past 12: 3 to 5 gives 3, and 11 to 2
    ''' gives 13 - 11 + 2 = 4. Both zero mean the full circumference, 12; both equal mean that one
    ''' position. Only one end
    ''' zero counts as a single position.
    ''' </summary>
    Private Function ClocksSpanned(ByVal iClockFrom As Integer, ByVal iClockTo As Integer) As Integer
        If iClockFrom = 0 And iClockTo = 0 Then
            ClocksSpanned = 12
        ElseIf iClockFrom > 0 And iClockTo = 0 Then
            ClocksSpanned = 1
        ElseIf iClockTo > 0 And iClockFrom = 0 Then
            ClocksSpanned = 1
        ElseIf iClockTo = iClockFrom Then
            ClocksSpanned = 1
        ElseIf iClockTo > iClockFrom Then
            ClocksSpanned = iClockTo - iClockFrom + 1
        ElseIf iClockFrom > iClockTo Then
            ClocksSpanned = 13 - iClockFrom + iClockTo
        Else
            ClocksSpanned = 1
        End If
    End Function

    '## NASSCO Grade & PACP 5.0 Rating Codes  
    Public Function StructGradeCalc(ByVal strCode As String, _
                                    ByVal iClockFrom As Integer, _
                                    ByVal iClockTo As Integer, _
                                    ByVal sngPercentage As Single) As String

        ' Returns the structural grade as "1" to "5", or "" when the code has none. Most codes map
        ' to a fixed grade; "B" and "H" depend on the clock positions covered, and "D" and "MWLS"
        ' depend on the percentage.
        Dim intGrade As Integer
        Dim iSeverity As Integer

        '## Structural Rating Options
        '## Code = 1 - Cracking Circumferential (CC)
        '## Code = 1 - Cracking Longitudinal (CL)
        '## Code = 2 - Cracking Multiple (CM)
        '## Code = 1 - Joints Offset Minor (JOM)
        '## Code = 2 - Joints Offset Major (JOL) i.e. 2 for LorriLia
        '## Code = 1 - Joints Separated Minor (JSM)
        '## Code = 2 - Joints Separated Major (JSL)

        '## iClockFrom = 0  iClockTo = 0 Incident affecting entire pipe
        '## iClockFrom = 3  iClockTo = 3 Incident limited to clock position 3 o'clock
        '## iClockFrom = 9 iClockTo = 12 Incident on the eastern half of the pipe
        '## iClockFrom = 11 iClockTo = 4 Incident on the northern half of the pipe
        iSeverity = ClocksSpanned(iClockFrom, iClockTo)

        '## Code = 4 - Root Intrusion (RI R1 R2 R3)
        '## CodeConversion.WoDefault = 1.524 for LorriLia with Metric AUnits
        '## CodeConversion.WoDefault = 5 for LorriLia with English units 
        '## CodeConversion.WoDefault = 1 for LorriLia with easyPACP or PACP units
        'Sealant Lining Failure Codes Per User Changes
        Select Case strCode

            Case "CC", "JOM", "JSM", "JAM", "SRI", "SRIC", "SRIM", "SRIZ"
                'Structural Category 1
                intGrade = 1
            Case "CL", "CS", "FC", "JOL", "JSL", "JAL", "SSS", "SSSC", "SSSM", "SSSZ", "WFC", "WFL", "WFS", "MMS"
                'Structural Category 2
                intGrade = 2

            Case "CM", "FL", "FS", "SAV", "SAVC", "SAVM", "SAVZ", "SAP", "SAPC", "SAPM", "SAPZ", "SCP", "LFAS", "LFDC", "LFD", "LFDE", "LFB", "LFCS", "LFOC", "LFUC", "LFBK", "LFW", "WFM", "DB", "MMM", "MML", "LFBU", "LFDL", "LFPH", "LFRS", "SRP", "SRPC", "SRPM", "SRPZ"
                'Structural Category 3
                intGrade = 3
            Case "FM", "SAM", "SAMC", "SAMM", "SAMZ", "RPLD", "RPPD", "RPRD", "MB", "CH2", "FH2"

                'Structural Category 4
                intGrade = 4


            Case "BSV", "BVV", "HSV", "HVV", "XP", "XB", "DH", "DV", "SRV", "SRVC", "SRVM", "SRVZ", "SRC", "SRCC", "SRCM", "SRCZ", "SMW", "SMWC", "SMWM", "SMWZ", "DI", "CH3", "CH4", "FH3", "FH4" 'HB3 HB4 CB3 CB4
                'Structural Category 5
                intGrade = 5

            ' The grade grows with clock positions covered: one gives 3, two give 4, three or more
            ' give 5. Both clocks zero count as 12 and 11 to 2 spans 4, so both give 5.
            Case "B", "H"
                'Note Clock 9 to 6 o'clock = Bottom
                'Note Clock 3 + 4 + 5 OR Clock 5 to 9 o'clock = West

                Select Case iSeverity
                    Case 1
                        'Clock from=3 Clock to=3
                        '24/2 = 8
                        intGrade = 3
                    Case 2
                        'Clock from=3 Clock to=4
                        '24/2 = 8
                        intGrade = 4
                    Case Else
                        'Clock from=3 to 5 o'clock
                        'AMbiguou, Is it a 3 4 or 5 o'clock position,  = 24 inches
                        intGrade = 5
                End Select

            ' A percentage up to 10 gives 4; anything above gives 5.
            Case "D"
                'Number of laterals at throat per 25" of barrel length
                'Each occurance counts as FH3 fault 
                'Percentage sealed off 
                If sngPercentage <= 10 Then
                    'Less than 10 % sealed off
                    intGrade = 4
                Else
                    'Greater than 10 % sealed off
                    intGrade = 5
                End If
            Case "MWLS"
                ' Bands: up to 30 gives 2, up to 50 gives 3, above 50 gives 4, so 40 gives 3.
                If sngPercentage <= 30 Then
                    'sz e= 20%-<30%
                    intGrade = 2
                ElseIf sngPercentage <= 50 Then
                    'size = 30%-<50%
                    intGrade = 3
                Else
                    intGrade = 4
                    'size=50%-100%
                End If
            ' Recognised codes with no structural grade; listing them keeps UnknownIncident from
            ' firing.
            Case "SZC", "SZM", "SZZ", "LFAC", "LFZ", "RPL", "RPP", "RPR", "RPZ", "RPZD", "DAE", "DAGS", "DAR", "DAZ", "DSC", "DSF", "DSGV", "DSZ", "DNF", "DNGV", "DNZ", "RFB", "RFL", "RFC", "RFJ", "RTB", "RTL", "RTC", "RTJ", "RMB", "RML", "RMC", "RMJ", "RBB", "RBL", "RBC", "RBJ", "IW", "ID", "IR", "IG", "IS", "OBB", "OBM", "OBI", "OBJ", "OBC", "OBP", "OBS", "OBN", "OBR", "OBZ", "VR", "VC", "VZ", "GTPJ", "GTPL", "GTFJ", "GTFL", "GTUJ", "GTUL", "GRT", "TF", "TFC", "TFB", "TFD", "TFI", "TFA", "TB", "TBC", "TBB", "TBD", "TBI", "TBA", "TS", "TSC", "TSB", "TSD", "TSI", "TSA", "TR", "TRD", "TRI", "ISSR", "ISSRH", "ISSRB", "ISSRL", "ISGT", "ISZ", "LL", "LLU", "LLD", "LR", "LRU", "LRD", "LU", "LD", "ACO", "ACOM", "ACOP", "ACOH", "ADP", "AJB", "AM", "AMH", "AOC", "ATC", "AWA", "AWW", "ACB", "AEP", "MCU", "MSC", "MGO", "MGP", "MMC", "MLC", "MJL", "MSA", "MWL", "MWM", "MY", "MYV", "MYN"
                intGrade = 0

            Case Else
                RaiseEvent UnknownIncident(strCode, True)
                intGrade = 0
        End Select

        ' A zero grade becomes an empty string, not "0".
        If intGrade > 0 Then StructGradeCalc = intGrade.ToString Else StructGradeCalc = ""
    End Function

    '## PACP O&M-Structural Ratings Codes 
    Public Function OMGradeCalc(ByVal strCode As String, ByVal sngPercentage As Single) As String
        ' Returns the O&M grade as "1" to "5", or "" when there is none. Some code groups are
        ' banded by percentage instead of having a fixed grade.
        Dim intGrade As Integer
        Select Case strCode
            Case "RFL", "RFC", "RF", "VC", "VZ", "RFJ"
                intGrade = 1
            Case "RFB", "RTL", "RTC", "RT", "RTJ", "IW", "VR", "TFD", "TBC", "TSD", "TRD"
                intGrade = 2
            Case "RTB", "RML", "RMC", "RM", "RMJ", "ID", "TBD", "MYN"
                intGrade = 3
            Case "RMB", "RBL", "RBC", "RB", "RBJ", "IR", "MCU"
                intGrade = 4
            Case "RBB", "IG", "MYV"
                intGrade = 5

            Case "DAE", "DAGS", "DAR", "DAZ", "DSC", "DSF", "DSGV", "DSZ", "DNF", "DNGV", "DNZ", "OBB", "OBM", "OBI", "OBJ", "OBC", "OBP", "OBS", "OBN", "OBR", "OBZ", "ISSR", "ISSRH", "ISSRB", "ISSRL", "ISGT", "ISZ"
                ' Bands are inclusive at 10, 20 and 30, so 15 gives 3 and 35 gives 5.
                If sngPercentage <= 10 Then
                    intGrade = 2
                ElseIf sngPercentage <= 20 Then
                    intGrade = 3
                ElseIf sngPercentage <= 30 Then
                    intGrade = 4
                Else
                    intGrade = 5
                End If

            Case "TFI", "TBI", "TSI", "TRI"
                If sngPercentage <= 10 Then
                    intGrade = 2
                ElseIf sngPercentage <= 20 Then
                    intGrade = 3
                ElseIf sngPercentage <= 30 Then
                    intGrade = 4
                Else
                    intGrade = 5
                End If

            Case "LL", "LLU", "LLD", "LR", "LRU", "LRD", "LU", "LD"
                ' Above 20 the grade jumps straight to 4; this group never yields 3.
                If sngPercentage <= 10 Then
                    intGrade = 1
                ElseIf sngPercentage <= 20 Then
                    intGrade = 2
                Else '30%-50% missing just for now...
                    intGrade = 4
                End If

            Case "MWM"
                ' Below 50 there is no grade and, since the code is listed, no UnknownIncident
                ' event.
                If sngPercentage >= 50 And sngPercentage < 75 Then
                    intGrade = 4
                ElseIf sngPercentage >= 75 Then
                    intGrade = 5
                Else
                    intGrade = 0
                End If


            ' Known codes with no O&M grade; listing them keeps UnknownIncident from firing.
            Case "CC", "CL", "CM", "CH2", "CH3", "CH4", "CS", "FC", "FL", "FM", "FH2", "FH3", "FH4", "FS", "B", "BSV", "BVV", "H", "HSV", "HVV", "XP", "XB", "D", "DH", "DV", "JOM", "JOL", "JSM", "JSL", "JAM", "JAL", "SRIC", "SSSC", "SAVC", "SAPC", "SAMC", "SRVC", "SRPC", "SRCC", "SMWC", "SZC", "SRIM", "SSSM", "SAVM", "SAPM", "SAMM", "SRVM", "SRPM", "SRCM", "SMWM", "SZM", "SRIZ", "SSSZ", "SAVZ", "SAPZ", "SAMZ", "SRVZ", "SRPZ", "SRCZ", "SMWZ", "SZZ", "SCP", "LFD", "LFDE", "LFB", "LFCS", "LFAC", "LFOC", "LFUC", "LFBK", "LFAS", "LFBU", "LFDC", "LFDL", "LFPH", "LFRS", "LFW", "LFZ", "WFC", "WFL", "WFM", "WFS", "RPL", "RPLD", "RPP", "RPPD", "RPR", "RPRD", "RPZ", "RPZD", "DB", "MB", "DI", "MMS", "MMM", "MML", "GTPJ", "GTPL", "GTFJ", "GTFL", "GTUJ", "GTUL", "GRT", "TF", "TFC", "TFB", "TFA", "TB", "TBB", "TBA", "TS", "TSC", "TSB", "TSA", "TR", "IS", "ACO", "ACOM", "ACOP", "ACOH", "ADP", "AJB", "AM", "AMH", "AOC", "ATC", "AWA", "AWW", "ACB", "AEP", "MSC", "MGO", "MGP", "MMC", "MLC", "MJL", "MSA", "MWL", "MWLS", "MY"
                intGrade = 0

            Case Else
                RaiseEvent UnknownIncident(strCode, False)
                intGrade = 0
        End Select

        If intGrade > 0 Then OMGradeCalc = intGrade.ToString() Else OMGradeCalc = ""

    End Function

    Private Function Number2Letter(ByVal defectCount As Integer) As String
        On Error GoTo ErrorTrap
        ' Counts 0 to 9 stay as digits.
        If defectCount >= 0 And defectCount <= 9 Then
            Number2Letter = defectCount.ToString
        ElseIf defectCount > 9 And defectCount <= 139 Then
            ' "\" is integer division, so each letter covers five counts: 10 to 14 give "A",
            ' 15 to 19 give "B".
            Number2Letter = Chr(65 + ((defectCount - 10) \ 5))
        Else
            ' Counts above 139, and negative counts, give "Z". A count of 139 maps to (129 \ 5) =
            ' 25 and is also "Z".
            Number2Letter = "Z"
        End If
        Exit Function
ErrorTrap:
        ' Any error also yields "Z", so QuickGrade gets exactly one character in every case.
        Number2Letter = "Z"

    End Function

    ''' <summary>
    ''' Builds the four-character quick rating: the highest grade present followed by its count as
    ''' one character, then the next grade present with its count. Example: four grade-4 and twelve
    ''' grade-3 defects give totals 16 and 36, hence "44" then "3A", so "443A". A single grade is
    ''' padded with "00" and none gives "0000"; the flags choose structural, O&amp;M, or both
    ''' summed.
    ''' </summary>
    Private Function QuickGrade(ByVal bStruct As Boolean, ByVal bOM As Boolean) As String
        Dim iGrade As Integer
        Dim iAvg As Integer
        QuickGrade = ""
        For iGrade = 5 To 1 Step -1
            If bStruct = True And bOM = False Then
                ' Totals are multiples of the grade, so this division recovers the exact count.
                iAvg = marr_StructGradeTotals(iGrade) / iGrade
            ElseIf bOM = True And bStruct = False Then
                iAvg = marr_OMGradeTotals(iGrade) / iGrade
            ElseIf bOM = True And bStruct = True Then
                iAvg = (marr_StructGradeTotals(iGrade) + marr_OMGradeTotals(iGrade)) / iGrade
            Else
                iAvg = 0
            End If
            If iAvg > 0 Then
                QuickGrade = QuickGrade & iGrade & Number2Letter(iAvg)
                ' Each pair is two characters, so stopping at four keeps the two highest grades
                ' present.
                If Len(QuickGrade) = 4 Then Exit For
            End If
        Next
        If Len(QuickGrade) = 0 Then QuickGrade = "0000"
        If Len(QuickGrade) = 2 Then QuickGrade = QuickGrade & "00"
    End Function
    ''' <summary>
    ''' Sets the default log path in the user's temp folder, which ShellLogFile opens.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim strTemp As String
        strTemp = My.Computer.FileSystem.SpecialDirectories.Temp
        mstrGradingLogPath = My.Computer.FileSystem.CombinePath(strTemp, "NASSCOGrading.log")
    End Sub

    Private Property adOpenKeyset() As Object

End Class
End Namespace
