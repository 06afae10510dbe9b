' Prepares the databases used for validation, reads exchange-file versions and checks reversed
' inspection surveys. Callers set LorriLiaNative before FileToValidate. That setter stores the
' path in one of two fields and opens mconSource in read mode. OfficialMACPDB copies a database to
' the temp folder and opens mconDest read-write on the copy, so writes never reach the given file.
' The version readers open their own short-lived connections. ValidatePACPReversals works on a
' connection it is given and is gated by LorriLiaNative, ValidationMajorVersion and
' My.Settings.ImportStrict. mProvider is shared state: a failed Jet open switches it to ACE, and
' every later connection in the class then uses ACE.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.IO
Imports PT.PACPRoutines

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
	Implements IDisposable
	
	
	''' <summary>
	''' Decides by column type first, then by value. Character, date/time and Boolean columns give
	''' False whatever they hold, so a VarChar holding "42" gives False. Any other type, such as an
	''' integer column holding 42 or a memo column holding "42", gives whatever IsNumeric says about
	''' the value.
	''' </summary>
	Private Function FieldIsNumeric(ByVal objField As ADOR.Field) As Boolean
		
		' Only the listed types exit early; a type that is not listed, including the long text
		' types, falls through to the value test below.
		Select Case objField.Type
			Case ADOR.DataTypeEnum.adChar, ADOR.DataTypeEnum.adVarChar, ADOR.DataTypeEnum.adVarWChar, ADOR.DataTypeEnum.adWChar
				FieldIsNumeric = False
				Exit Function
				
			Case ADOR.DataTypeEnum.adDate, ADOR.DataTypeEnum.adDBDate, ADOR.DataTypeEnum.adDBTime
				FieldIsNumeric = False
				Exit Function
				
			Case ADOR.DataTypeEnum.adBoolean
				FieldIsNumeric = False
				Exit Function
		End Select
        ' With Option Strict Off the field value is passed late-bound as an Object; a Null field
        ' value is not numeric, so it gives False.
        If IsNumeric(objField.Value) Then
            FieldIsNumeric = True
        Else
            FieldIsNumeric = False
        End If
	End Function
	
	''' <summary>
	''' Runs only when LorriLiaNative is False, the inspection is not a lateral,
	''' ValidationMajorVersion is above 2 and the ImportStrict setting is on; otherwise nothing is
	''' checked or logged. Material, Height, Shape and Pipe_Joint_Length mismatches set
	''' mbNonComplianceWarning only when the matching change code is not found between the two
	''' surveys. The other mismatches are logged without setting any flag.
	''' </summary>
	Private Sub ValidatePACPReversals(ByVal conPACPData As ADODB.Connection, ByVal InspectionID As Long)
        ' Checks the Reverse_Setup field to see if this Inspection is a reversal of another one.
        ' If so, the two should have consistent:  Height, Shape, Pipe_Joint_Length, Up_ and Down_ Rim_to_Invert,
        ' _Rim_to_Grade and _Grade_to_invert, Pipe_Segment_Reference, Street, City, Material, Sewer_Use,
        ' Year_Laid, Year_Renewed, Total_Length.
        ' As well, if there have been other inspections between these two, there should be [MSC] codes logged
        ' between the two, warning if inconsistent Height, Shape, Pipe_Joint_Length or Material.
        On Error GoTo ErrorHandler
        ' VB.NET gives every name in a Dim list the trailing type, so both are Recordsets.
        ' rsReversed_Insp is opened, closed and then reopened with a new query for the second
        ' lookup, which ADO allows on a closed Recordset.
        Dim rsInspection, rsReversed_Insp As ADOR.Recordset
        Dim strQuery As String
        Dim guidClass As System.Guid
        ' LorriLia-native files skip all reversal checks, and so do laterals: the queries below read
        ' the mainline Inspections table, which a lateral's InspectionID does not key.
        If Not mbValidateLorriLia And mCurrentInspectionTypeProc <> InspectionTypes.itLateral Then
100:        If msngValidationMajorVersion > 2 And My.Settings.ImportStrict = True Then
102:            strQuery = "SELECT * FROM Inspections WHERE InspectionID IN (SELECT Reverse_Setup FROM Inspections WHERE InspectionID = " & InspectionID & ")"
104:            guidClass = New System.Guid("00000535-0000-0010-8000-00AA006D2EA4")
                ' The first query reads this survey's Reverse_Setup in a subquery, so it returns
                ' the survey being reversed, not this one; the static cursor is what makes
                ' RecordCount exact. Fields are compared only when exactly one row returns and its
                ' ID is lower than InspectionID. If survey 12 names 7, 12's run compares them,
                ' while 7 naming 12 compares nothing. An equal ID gives the self-reversal message.
                ' Values are compared as their ToString text. A matching Direction is logged,
                ' because a reversal should run the other way. Purpose must equal the literal
                ' "Reversal".
                rsReversed_Insp = New ADOR.Recordset
106:            rsReversed_Insp.Open(strQuery, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
108:            If rsReversed_Insp.RecordCount = 1 Then
110:                If CLng(rsReversed_Insp.Fields!InspectionID.Value) < InspectionID Then
                        ' Find & fetch the reversed survey
112:                    strQuery = "SELECT * FROM Inspections WHERE InspectionID = " & InspectionID
114:                    guidClass = New System.Guid("00000535-0000-0010-8000-00AA006D2EA4")
                        ' Opened only when the survey named in this one's Reverse_Setup is found and
                        ' that survey has the lower InspectionID. It is closed once the field
                        ' comparisons are done.
                        rsInspection = New ADOR.Recordset
116:                    rsInspection.Open(strQuery, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
118:                    If rsInspection.Fields("Material").Value.ToString <> rsReversed_Insp.Fields("Material").Value.ToString Then
120:                        If Not FindCode(conPACPData, InspectionID, rsReversed_Insp.Fields!InspectionID.Value, "MMC") Then
122:                            LogDataProblem(mCurrentInspectionNameProc, "This segment should have at least (1) Pipe Material Change [MMC] code logged.", DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
124:                            mbNonComplianceWarning = True
                            End If
                        End If
126:                    If rsInspection.Fields("Height").Value.ToString <> rsReversed_Insp.Fields("Height").Value.ToString Then
128:                        If Not FindCode(conPACPData, InspectionID, rsReversed_Insp.Fields!InspectionID.Value, "MSC") Then
130:                            LogDataProblem(mCurrentInspectionNameProc, "This segment should have at least (1) Pipe Size Change [MSC] code logged.", DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
132:                            mbNonComplianceWarning = True
                            End If
                        End If
134:                    If rsInspection.Fields("Shape").Value.ToString <> rsReversed_Insp.Fields("Shape").Value.ToString Then
136:                        If Not FindCode(conPACPData, InspectionID, rsReversed_Insp.Fields!InspectionID.Value, "MSC") Then
138:                            LogDataProblem(mCurrentInspectionNameProc, "This segment should have at least (1) Pipe Shape Change [MSC] code logged.", DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
140:                            mbNonComplianceWarning = True
                            End If
                        End If
142:                    If rsInspection.Fields("Pipe_Joint_Length").Value.ToString <> rsReversed_Insp.Fields("Pipe_Joint_Length").Value.ToString Then
144:                        If Not FindCode(conPACPData, InspectionID, rsReversed_Insp.Fields!InspectionID.Value, "MJL") Then
146:                            LogDataProblem(mCurrentInspectionNameProc, "This segment should have at least (1) Pipe Joint Length Change [MJL] code logged.", DataProblem.dpUnclear, False, mCurrentInspectionTypeProc, InspectionID)
148:                            mbNonComplianceWarning = True
                            End If
                        End If
150:                    If rsInspection.Fields("Direction").Value.ToString = rsReversed_Insp.Fields("Direction").Value.ToString Then
152:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Camera Direction value should be reversed.", DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
154:                    If rsInspection.Fields("Purpose").Value.ToString <> "Reversal" Then
156:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the [Purpose] field should indicate ""Reversal"" in most circumstances.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
158:                    If rsInspection.Fields("Upstream_MH").Value.ToString <> rsReversed_Insp.Fields("Upstream_MH").Value.ToString _
                        Or rsInspection.Fields("Downstream_MH").Value.ToString <> rsReversed_Insp.Fields("Downstream_MH").Value.ToString Then
160:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Upstream and Downstream MH names should be identical.", DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
162:                    If rsInspection.Fields("Pipe_Segment_Reference").Value.ToString <> rsReversed_Insp.Fields("Pipe_Segment_Reference").Value.ToString Then
164:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Pipe Segment Reference should be consistent across both surveys.", DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
166:                    If rsInspection.Fields("Up_Rim_to_Invert").Value.ToString <> rsReversed_Insp.Fields("Up_Rim_to_Invert").Value.ToString _
                        Or rsInspection.Fields("Up_Grade_to_Invert").Value.ToString <> rsReversed_Insp.Fields("Up_Grade_to_Invert").Value.ToString _
                        Or rsInspection.Fields("Up_Rim_to_Grade").Value.ToString <> rsReversed_Insp.Fields("Up_Rim_to_Grade").Value.ToString _
                        Or rsInspection.Fields("Down_Rim_to_Invert").Value.ToString <> rsReversed_Insp.Fields("Down_Rim_to_Invert").Value.ToString _
                        Or rsInspection.Fields("Down_Grade_to_Invert").Value.ToString <> rsReversed_Insp.Fields("Down_Grade_to_Invert").Value.ToString _
                        Or rsInspection.Fields("Down_Rim_to_Grade").Value.ToString <> rsReversed_Insp.Fields("Down_Rim_to_Grade").Value.ToString Then
168:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Upstream and Downstream MH measurements should be identical.", DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
170:                    If rsInspection.Fields("Street").Value.ToString <> rsReversed_Insp.Fields("Street").Value.ToString Then
172:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Street name should be spelled and capitalized consistently across both surveys.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
174:                    If rsInspection.Fields("City").Value.ToString <> rsReversed_Insp.Fields("City").Value.ToString Then
176:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the City name should be consistent across both surveys.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
178:                    If rsInspection.Fields("Sewer_Use").Value.ToString <> rsReversed_Insp.Fields("Sewer_Use").Value.ToString Then
180:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Sewer Use should be consistent across both surveys.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
182:                    If rsInspection.Fields("Total_Length").Value.ToString <> rsReversed_Insp.Fields("Total_Length").Value.ToString Then
184:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Total Length should be consistent across both surveys.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
186:                    If rsInspection.Fields("Year_Laid").Value.ToString <> rsReversed_Insp.Fields("Year_Laid").Value.ToString Or rsInspection.Fields("Year_Renewed").Value.ToString <> rsReversed_Insp.Fields("Year_Renewed").Value.ToString Then
188:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the Year Laid (and Renewed) should be consistent across both surveys.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
190:                    If rsInspection.Fields("IsImperial").Value.ToString <> rsReversed_Insp.Fields("IsImperial").Value.ToString Then
192:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is a Reversal of InspectionID = " & rsReversed_Insp.Fields("InspectionID").Value.ToString & "; the surveys should be conducted in consistent measurement units.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)
                        End If
194:                    rsInspection.Close()
196:                ElseIf CLng(rsReversed_Insp.Fields("InspectionID").Value) = InspectionID Then
198:                    LogDataProblem(mCurrentInspectionNameProc, "This survey is designated as a Reversal of itself, which is neither logical nor permissible.", DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
                    End If
                End If
200:            rsReversed_Insp.Close()
                ' Verifies if by inspected both directions there are two observations occurring at the same position at different report nos

202:            strQuery = "SELECT * FROM Inspections WHERE InspectionID = " & InspectionID
204:            guidClass = New System.Guid("00000535-0000-0010-8000-00AA006D2EA4")
                ' The second lookup rereads this survey and runs whatever the ID order is, so a
                ' missing target is reported from either side of a pair. IsDBNull is checked
                ' before CLng because CLng fails on a Null value, and a Reverse_Setup of 0 means
                ' no reversal. The lookup is keyed on InspectionID, so the multiple-surveys
                ' message fires only when more than one Inspections row carries that ID.
                rsInspection = New ADOR.Recordset
206:            rsInspection.Open(strQuery, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
208:            If Not IsDBNull(rsInspection.Fields!Reverse_Setup.Value) Then
210:                If CLng(rsInspection.Fields!Reverse_Setup.Value) <> 0 Then
212:                    strQuery = "SELECT * FROM Inspections WHERE InspectionID = " & rsInspection.Fields!Reverse_Setup.Value.ToString
214:                    rsReversed_Insp.Open(strQuery, conPACPData, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
216:                    If rsReversed_Insp.RecordCount = 0 Then
218:                        LogDataProblem(mCurrentInspectionNameProc, "This survey is designated as a Reversal of InspectionID = " & rsInspection.Fields!Reverse_Setup.Value.ToString & ", which doesn't exist.", DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
220:                    ElseIf rsReversed_Insp.RecordCount > 1 Then
222:                        LogDataProblem(mCurrentInspectionNameProc, "Multiple surveys are designated as Reversals of InspectionID = " & rsInspection.Fields!Reverse_Setup.Value.ToString & ", which is neither logical nor permissible.", DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
                    End If
224:                rsReversed_Insp.Close()
                End If
            End If
        End If
        End If
ExitSub:
        ' Keeps the normal path from falling into the handler below.
        Exit Sub
ErrorHandler:
        ' Err.Number 0 means no error is pending, so that case shows nothing.
        Select Case Err.Number
            Case 0
            Case Else
                ' Erl returns the numeric label nearest before the failing statement, which is why
                ' the statements in this method carry numeric labels.
                MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in ValidatePACPReversals at line " & Erl())
                ' Execution resumes at the statement after the one that failed, so the remaining
                ' checks still run; each failing statement raises its own message box.
                Resume Next
        End Select
    End Sub

    Public ReadOnly Property VersionConflict() As Boolean
        Get
            VersionConflict = mbolVersionConflict
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the same field FileToValidate uses when LorriLiaNative is True.
    ''' </summary>
    Public Property PT_NASSCO_DB() As String
        Get
            PT_NASSCO_DB = mstrLorriLiaDB
        End Get
        Set(ByVal value As String)
            mstrLorriLiaDB = value
        End Set
    End Property

    ''' <summary>
    ''' When True, this flag also skips every check in ValidatePACPReversals and selects the field
    ''' that FileToValidate reads and writes.
    ''' </summary>
    Public Property LorriLiaNative() As Boolean
        Get
            LorriLiaNative = mbValidateLorriLia
        End Get
        Set(ByVal value As Boolean)
            mbValidateLorriLia = value
        End Set
    End Property

    ''' <summary>
    ''' Set LorriLiaNative before this property. The setter uses that flag to choose the field to
    ''' store the path in, and whether the password property is applied.
    ''' </summary>
    Public Property FileToValidate() As String
        Get
            ' The getter follows the current flag, so changing LorriLiaNative after a set returns
            ' the other field's value, not the path just stored.
            If mbValidateLorriLia = False Then
                FileToValidate = mstrNASSCODB
            Else
                FileToValidate = mstrLorriLiaDB
            End If
        End Get
        Set(ByVal value As String)
            On Error GoTo ErrorHandler
            ' mValidationSourcePath takes the value in both modes, whichever path field is chosen
            ' below.
            mValidationSourcePath = value
            If mbValidateLorriLia = True Then
                mstrLorriLiaDB = value
            Else
                mstrNASSCODB = value
            End If
            Dim strMessage As String
            Dim guidClass As System.Guid
            ' An empty value still updates the path fields but opens nothing, and mconSource keeps
            ' whatever connection it held before.
            If Len(value) > 0 Then
                guidClass = New System.Guid("00000514-0000-0010-8000-00AA006D2EA4")
                ' Each non-empty set replaces mconSource with a new connection opened in read
                ' mode, using the current mProvider.
                mconSource = New ADODB.Connection
                With mconSource
                    .Provider = mProvider
                    .ConnectionString = "Data Source=" & value
                    .Mode = ADODB.ConnectModeEnum.adModeRead
                    ' The password is a Jet OLEDB provider property, so it has to be set before
                    ' Open and is applied only in LorriLia mode.
                    If mbValidateLorriLia = True Then
                        .Properties("Jet OLEDB:Database Password").Value = "YOUR_DATABASE_PASSWORD"
                    End If
                    .Open()
                End With
            End If
ExitSub:
            Exit Property
ErrorHandler:
            ' If IncomingDB file moved or renamed since GUI loaded & validated, catch error here.
            Select Case Err.Number
                ' Provider fallback: on 3706 under Jet, the field and the connection switch to
                ' ACE. Resume then reruns the statement that failed, normally Open. Because
                ' mProvider is a field, later connections also use ACE. If ACE was already in use,
                ' a message is shown and the property ends with no connection open.
                Case 3706 'can not find provider
                    If mProvider = "Microsoft.Jet.OLEDB.4.0" Then
                        mProvider = "Microsoft.ACE.OLEDB.12.0"
                        mconSource.Provider = mProvider
                        Resume
                    Else
                        MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in IncomingDB at line " & Erl())
                    End If
                ' The code treats this number as the source file having moved. The message goes
                ' only into mstrValidationLogProc, with no message box, and the property ends
                ' without retrying.
                Case -2147467259
                    strMessage = "The source file [" & value & "] has been moved or renamed.  The data exchange process cannot proceed."
                    mstrValidationLogProc = mstrValidationLogProc & vbCrLf & strMessage

                Case Else
                    MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in IncomingDB at line " & Erl())
                    mstrValidationLogProc = mstrValidationLogProc & vbCrLf & Err.Description
                    ' Any other error is both shown and logged, and execution continues after the
                    ' failing statement.
                    Resume Next
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Opens the file in read mode with the password and reads one row from the Variables table. It
    ''' returns the parsed version, 2 when no matching row exists, or 0 on any failure. Val reads
    ''' only the leading number, so "3.0" gives 3 and "4 draft" gives 4.
    ''' </summary>
    Private Function GetExchangeVersionLorriLia(ByVal bMH As Boolean, ByVal filePath As String) As Single
        Dim connection As ADODB.Connection = Nothing

        Try
            Dim sVersion As Single
            Dim rsInfo As ADOR.Recordset
            Dim strQuery As String

            Dim guidClass As System.Guid = New System.Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rsInfo = New ADOR.Recordset

            guidClass = New System.Guid("00000514-0000-0010-8000-00AA006D2EA4")
            connection = New ADODB.Connection

            guidClass = New System.Guid("00000514-0000-0010-8000-00AA006D2EA4")
            connection = New ADODB.Connection
            ' The inner Try only catches a missing provider. Its message text is matched,
            ' mProvider switches to ACE for the rest of the class, and Open is retried once. A
            ' failure on that retry reaches the outer Catch.
            Try
                With connection
                    .Provider = mProvider
                    .ConnectionString = "Data Source=" & filePath
                    .Mode = ADODB.ConnectModeEnum.adModeRead
                    .Properties("Jet OLEDB:Database Password").Value = "YOUR_DATABASE_PASSWORD"
                    .Open()
                End With
            Catch ex As Exception
                If ex.Message.Contains("Provider not found") Then
                    mProvider = "Microsoft.ACE.OLEDB.12.0"
                    connection.Provider = mProvider
                    connection.Open()
                Else
                    MessageBox.Show("Error getting NASSCO Exchange Version: " & ex.Message)
                    ' Any other open failure returns 0 after showing its message.
                    Return 0
                End If
            End Try
            ' The static cursor gives an exact RecordCount. The MACP branch moves to the last
            ' matching row, while the PACP branch reads the first, so with duplicate VariableName
            ' rows the two branches pick different rows.
            If bMH = True Then
                strQuery = "SELECT * FROM Variables WHERE VariableName = 'MACPMajorVersion'"
                rsInfo.Open(strQuery, connection, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                If rsInfo.RecordCount > 0 Then
                    rsInfo.MoveLast()
                    sVersion = CType(Val(rsInfo.Fields("VariableValue").Value), Single)
                Else
                    ' A missing variable row means version 2, not a failure.
                    sVersion = 2
                End If
            Else
                strQuery = "SELECT * FROM Variables WHERE VariableName = 'PACPMajorVersion'"
                rsInfo.Open(strQuery, connection, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                If rsInfo.RecordCount > 0 Then
                    sVersion = CType(Val(rsInfo.Fields("VariableValue").Value), Single)
                Else
                    sVersion = 2
                End If
            End If
            ' The recordset is closed only if it opened; the Finally releases the reference even
            ' when Close throws.
            Try
                If rsInfo.State = ADOR.ObjectStateEnum.adStateOpen Then
                    rsInfo.Close()
                End If
            Finally
                rsInfo = Nothing
            End Try
            Try
                connection.Close()
            Finally
                connection = Nothing
            End Try
            Return sVersion
        Catch ex As Exception
            ' 0 is returned for any failure, and Val also returns 0 for non-numeric text, so
            ' callers cannot tell these cases apart from the result alone.
            MessageBox.Show("Error getting NASSCO Exchange Version: " & ex.Message)
            If connection IsNot Nothing AndAlso connection.State = ADODB.ObjectStateEnum.adStateOpen Then
                connection.Close()
            End If
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Unlike the LorriLia reader, this one has no provider fallback and no password.
    ''' </summary>
    Private Function GetExchangeVersionNASSCO(ByVal bMH As Boolean, ByVal filePath As String) As Single
        Dim connection As ADODB.Connection = Nothing

        Try
            Dim sVersion As Single
            Dim rsInfo As ADOR.Recordset
            Dim strQuery As String

            Dim guidClass As System.Guid = New System.Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rsInfo = New ADOR.Recordset

            guidClass = New System.Guid("00000514-0000-0010-8000-00AA006D2EA4")
            connection = New ADODB.Connection

            guidClass = New System.Guid("00000514-0000-0010-8000-00AA006D2EA4")
            connection = New ADODB.Connection
            With connection
                .Provider = mProvider
                .ConnectionString = "Data Source=" & filePath
                .Mode = ADODB.ConnectModeEnum.adModeRead
                .Open()
            End With

            ' PACP path: any failure reading PACP_Version gives 2.2, not 0. That covers a missing
            ' table and an empty table, since MoveLast on an empty recordset raises an error. The
            ' version comes from the table's last row.
            If Not bMH Then
                Try

                    strQuery = "SELECT * FROM PACP_Version"
                    rsInfo.Open(strQuery, connection, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    rsInfo.MoveLast()
                    sVersion = CType(Val(rsInfo.Fields("Version").Value), Single)

                Catch ex As Exception
                    'Could be AccessMDB
                    sVersion = 2.2
                End Try

            Else
                ' MACP path: there is no inner Catch here, so a missing or empty MACP_Version
                ' table reaches the outer Catch, shows a message and returns 0.
                strQuery = "SELECT * FROM MACP_Version"
                rsInfo.Open(strQuery, connection, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                rsInfo.MoveLast()
                sVersion = CType(Val(rsInfo.Fields("Version").Value), Single)
            End If

            Try
                If rsInfo.State = ADOR.ObjectStateEnum.adStateOpen Then
                    rsInfo.Close()
                End If
            Finally
                rsInfo = Nothing
            End Try

            Try
                connection.Close()
            Finally
                connection = Nothing
            End Try
            Return sVersion

        Catch ex As Exception
            ' Closes the connection only if it was opened before the failure, then returns 0.
            MessageBox.Show("Error getting NASSCO Exchange Version: " & ex.Message)
            If connection IsNot Nothing AndAlso connection.State = ADODB.ObjectStateEnum.adStateOpen Then
                connection.Close()
            End If
            Return 0
        End Try

    End Function

    Public Property NoMessages() As Boolean
        Get
            NoMessages = mNoMessages
        End Get

        Set(ByVal value As Boolean)
            mNoMessages = value
        End Set
    End Property

    ''' <summary>
    ''' ValidatePACPReversals runs its checks only when this value is above 2.
    ''' </summary>
    Public Property ValidationMajorVersion() As Single
        Get
            ValidationMajorVersion = msngValidationMajorVersion
        End Get
        Set(ByVal value As Single)
            msngValidationMajorVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Reports mbNonComplianceInvalid, a separate flag from the mbNonComplianceWarning that
    ''' ValidatePACPReversals sets.
    ''' </summary>
    Public ReadOnly Property InvalidSource() As Boolean
        Get
            InvalidSource = mbNonComplianceInvalid
        End Get
    End Property

    ''' <summary>
    ''' Makes a fresh writable copy of the empty exchange template in the temp folder, with separate
    ''' file names for MACP and PACP, and returns the copy's path.
    ''' </summary>
    Private Function ValidationTargetPath(ByVal bMACP As Boolean, ByVal version As Single) As String
        Dim strTempPath As String = ""
        Dim emptyFilePath As String = EmptyExchangeFile(bMACP, version)
        ' If the template is missing, the temp folder is left alone and the initial value of
        ' strTempPath is returned.
        If File.Exists(emptyFilePath) Then
            If bMACP Then
                strTempPath = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "ValidationTargetMACP_TEMP.mdb")
            Else
                strTempPath = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "ValidationTargetPACP_TEMP.mdb")
            End If
            Try
                If File.Exists(strTempPath) Then
                    ' Attributes are reset first because File.Delete refuses a read-only file.
                    File.SetAttributes(strTempPath, FileAttributes.Normal)
                    File.Delete(strTempPath)
                End If
                File.Copy(emptyFilePath, strTempPath, True)
                ' File.Copy carries the template's attributes over, so they are reset again to
                ' leave the copy writable.
                File.SetAttributes(strTempPath, FileAttributes.Normal)
            Catch ex As Exception
                ' A failure only shows a message; the path is still returned, even though the copy
                ' may not be there.
                MessageBox.Show("Error clearing temporary validation target: " & strTempPath, "File Access Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End If
        Return strTempPath
    End Function

    Public Property OfficialMACPDB() As String
        Get
            OfficialMACPDB = mstrOfficialMACPDB

        End Get

        Set(ByVal Value As String)
            Dim guidClass As System.Guid
            Dim attr As FileAttributes
            ' This is the same temp file that ValidationTargetPath(True) produces, so whichever of
            ' the two runs later replaces the other's copy.
            Dim strTempPath As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "ValidationTargetMACP_TEMP.mdb")

            mstrOfficialMACPDB = Value
            Try
                ' A failed delete only shows a message; the Copy below still tries to overwrite
                ' the file.
                If File.Exists(strTempPath) Then
                    File.Delete(strTempPath)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

            ' The path field is already updated at this point, and exceptions from Copy or Open
            ' are not caught here, so they reach the caller.
            File.Copy(mstrOfficialMACPDB, strTempPath, True)
            ' This clears only the read-only bit and keeps the others; for example, ReadOnly plus
            ' Archive (1 + 32 = 33) becomes Archive alone (32).
            attr = Not FileAttributes.ReadOnly And File.GetAttributes(strTempPath)
            File.SetAttributes(strTempPath, attr)

            guidClass = New System.Guid("00000514-0000-0010-8000-00AA006D2EA4")

            ' mconDest is opened read-write on the temp copy, so writes through it never reach the
            ' file passed to the setter.
            mconDest = New ADODB.Connection
            With mconDest
                .Provider = mProvider
                .ConnectionString = "Data Source=" & strTempPath
                .Mode = ADODB.ConnectModeEnum.adModeReadWrite
                .Open()
            End With
        End Set
    End Property

End Class
End Namespace
