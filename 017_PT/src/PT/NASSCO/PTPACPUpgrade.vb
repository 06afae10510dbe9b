' Upgrades an Access-format system database in place, choosing which stages to run from flags and
' major-version numbers kept as rows of its Variables table. The LorriLiaPACPDB setter opens the
' shared read/write connection and copies those rows into fields. UpgradeDB takes its decisions
' from those fields alone, so the setter has to run before it, and each stage that runs writes its
' new version back as text through the same connection. Column changes go through
' ChangeRequirenessField, which rebuilds a column by way of a temporary copy, or through plain
' ALTER TABLE commands. Pick lists are single FieldValues rows holding 'Label;|Code|;' strings.
' PACPExchangeDB stands apart from this: it uses a second, read-only connection and only yields
' the exchange file's version.
Namespace PT.NASSCO
''' <summary>
''' Upgrades a LorriLia system database to newer PACP, MACP and LACP releases. Set LorriLiaPACPDB
''' first: it opens mconPT and reads the flags and versions that every upgrade step checks.
''' </summary>
Public Class PTPACPUpgrade
    ''' <summary>
    ''' Read/write connection to the LorriLia system database. Every schema change, data update and
    ''' transaction in this class runs on it.
    ''' </summary>
    Private mconPT As ADODB.Connection

    ''' <summary>
    ''' Second connection, opened read-only by PACPExchangeDB and queried only by DBVersionGet.
    ''' Nothing in the upgrade path uses it, so UpgradeDB never writes to the exchange file.
    ''' </summary>
    Private mconPACP As ADODB.Connection

    ''' <summary>
    ''' Exchange file's version, filled by DBVersionGet from the last row of PACP_Version, or set to
    ''' 2 when that query fails with error -2147217865. It is independent of msngPTPACPVersion,
    ''' which describes the system database.
    ''' </summary>
    Private msngPACPMajorVersion As Single
    ''' <summary>
    ''' System database's PACP major version as loaded by LorriLiaPACPDB, or 2 when no
    ''' PACPMajorVersion row exists. UpgradeDB tests it against 4 for the first stage and against 6
    ''' for the PACP stage, and PT_NASSCOUpdate tests it against 4.4, so the value read decides
    ''' which of those three run.
    ''' </summary>
    Private msngPTPACPVersion As Single
    ''' <summary>
    ''' LACP major version as loaded by LorriLiaPACPDB. It is 0 when there is no row, so a database
    ''' flagged for LACP but lacking the row still passes UpgradeDB's &lt; 6 test and gets the LACP
    ''' stage.
    ''' </summary>
    Private msngPTLACPVersion As Single
    ''' <summary>
    ''' MACP major version, loaded the same way as the LACP one and also 0 when the row is missing.
    ''' The MACP stage of UpgradeDB runs when it is below 6 and the MACP flag is set.
    ''' </summary>
    Private msngPTMACPVersion As Single

    ''' <summary>
    ''' PACP flag from the Variables row named 'PACP'. It is False when the row is missing or its
    ''' value can't be turned into a Boolean. It gates the pre-4 stage and the PACP version-6 stage
    ''' of UpgradeDB, but not PT_NASSCOUpdate.
    ''' </summary>
    Private mbolPTPACP As Boolean
    ''' <summary>
    ''' MACP flag, read the same way as the PACP one; only the MACP stage of UpgradeDB checks it.
    ''' </summary>
    Private mbolPTMACP As Boolean
    ''' <summary>
    ''' LACP flag, read the same way as the PACP one; only the LACP stage of UpgradeDB checks it.
    ''' </summary>
    Private mbolPTLACP As Boolean

    ''' <summary>
    ''' Returns the PACP version as read by LorriLiaPACPDB. PT_NASSCOUpdate is the only method here
    ''' that changes it afterwards, and only to 4.4.
    ''' </summary>
    ReadOnly Property PTNASSCOVersion() As Single
        Get
            ' The field is 0 until LorriLiaPACPDB has been assigned. When UpgradeDB's PACP stage
            ' stores "6.0" in the table it leaves this field alone. Afterwards the getter still
            ' reports the loaded value, or 4.4 if PT_NASSCOUpdate ran, until LorriLiaPACPDB is
            ' assigned again.
            Return msngPTPACPVersion
        End Get

    End Property

    ''' <summary>
    ''' Opens the LorriLia system database at the path in Value. It then loads the three standard
    ''' flags and the three major versions from the Variables table. Each lookup is a separate query
    ''' on VariableName.
    ''' </summary>
    WriteOnly Property LorriLiaPACPDB() As String
        Set(ByVal Value As String)
            Dim strCommand As String
            Dim rstData As ADODB.Recordset

            ' A fresh connection is created on every assignment; an open earlier one is closed first.
            If mconPT IsNot Nothing AndAlso mconPT.State = ADODB.ObjectStateEnum.adStateOpen Then mconPT.Close()
            ' Every later query in this setter and every upgrade method uses this object. After a
            ' complete run of the setter, the fields below describe the database opened here; if a
            ' later step throws, the connection stays open with only some fields refreshed.
            mconPT = New ADODB.Connection

            'First try to set up for Jet; if error number given use Access/ACE connection statement
            Try
                ' The Jet attempt comes first. If it fails with the specific code checked below,
                ' the same connection object is retried with the ACE provider.
                With mconPT
                    'This connection string works for Access/Jet (Office 2003 and older)
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    ' Only the file path goes into ConnectionString; the provider, mode and
                    ' password are set as separate properties.
                    .ConnectionString = "Data Source=" & Value
                    ' Read/write mode matters because UpgradeDB, SetVariable and the other writers
                    ' all reuse this connection rather than opening their own.
                    .Mode = ADODB.ConnectModeEnum.adModeReadWrite
                    .Properties("Jet OLEDB:Database Password").Value = "<database password>"
                    ' A failure here surfaces as a COMException, and the Catch below uses its
                    ' ErrorCode to choose between the ACE retry and a reported error.
                    .Open()
                End With
            Catch exCom As System.Runtime.InteropServices.COMException
                ' Only this ErrorCode leads to the ACE retry. The retry has no handler of its own,
                ' so if its Open also fails, the new exception goes straight to the caller without
                ' the message box that other codes get.
                If exCom.ErrorCode = -2146824582 Then
                    'This connection string works for Access/ACE (Office 2007 and newer)
                    mconPT.Provider = "Microsoft.ACE.OLEDB.12.0"
                    ' Mode and the password property are set again on the same connection object
                    ' before reopening. The Data Source given in the Try block is not assigned a
                    ' second time here.
                    mconPT.Mode = ADODB.ConnectModeEnum.adModeReadWrite
                    mconPT.Properties("Jet OLEDB:Database Password").Value = "<database password>"
                    Call mconPT.Open()
                Else
                    MessageBox.Show("Error opening database file " & Value & ": " & exCom.Message)
                    ' On any other open error, after the message, the error goes on to the caller
                    ' and the Variables queries below do not run.
                    Throw
                End If
            End Try

            'Check the version of PACP in the Lorrilia System Database
            strCommand = "SELECT * FROM Variables WHERE VariableName = 'PACP'"
            rstData = New ADODB.Recordset
            ' A static, read-only cursor makes RecordCount the real number of matching rows. A
            ' forward-only cursor can report -1, which would fail the > 0 test below even when the
            ' row exists.
            rstData.Open(strCommand, mconPT, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            'If a record returned, set mbolPTPACP
            If rstData.RecordCount > 0 Then
                ' The flag is cleared before the conversion, so a value that makes CType throw
                ' still leaves False once the Catch swallows the exception. If several 'PACP' rows
                ' exist, only the first one is read.
                mbolPTPACP = False
                Try
                    ' Text such as 'True' or 'False' converts directly. A Null VariableValue
                    ' throws, because DBNull can't be cast to Boolean, and that lands in the
                    ' Catch.
                    mbolPTPACP = CType(rstData.Fields("VariableValue").Value, Boolean)
                Catch ex As Exception
                    'leave it as false
                End Try
            Else
                mbolPTPACP = False
            End If

            ' Each recordset is closed before the variable is pointed at the next one, so at most
            ' one of these read cursors is open on mconPT at a time.
            rstData.Close()

            'Check the version of MACP in the Lorrilia System Database
            strCommand = "SELECT * FROM Variables WHERE VariableName = 'MACP'"
            rstData = New ADODB.Recordset
            rstData.Open(strCommand, mconPT, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            'If a record returned, set mbolPTMACP
            If rstData.RecordCount > 0 Then
                ' Same pattern as the PACP flag: a missing row, a Null, or text that CType rejects
                ' all give False, which keeps UpgradeDB's MACP stage from running.
                mbolPTMACP = False
                Try
                    mbolPTMACP = CType(rstData.Fields("VariableValue").Value, Boolean)
                Catch ex As Exception
                    'leave it as false
                End Try
            Else
                mbolPTMACP = False
            End If

            rstData.Close()

            'Check the version of LACP in the Lorrilia System Database
            strCommand = "SELECT * FROM Variables WHERE VariableName = 'LACP'"
            rstData = New ADODB.Recordset
            rstData.Open(strCommand, mconPT, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            'If a record returned, set mbolPTLACP
            If rstData.RecordCount > 0 Then
                ' LACP flag, handled like the other two; False here skips UpgradeDB's LACP stage
                ' whatever the LACP version says.
                mbolPTLACP = False
                Try
                    mbolPTLACP = CType(rstData.Fields("VariableValue").Value, Boolean)
                Catch ex As Exception
                    'leave it as false
                End Try
            Else
                mbolPTLACP = False
            End If

            rstData.Close()

            'Check the PACP version in the LorriLia System Database
            strCommand = "SELECT * FROM Variables WHERE VariableName = 'PACPMajorVersion'"
            rstData = New ADODB.Recordset
            rstData.Open(strCommand, mconPT, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            'If a record returned, set msngPTPACPVersion
            If rstData.RecordCount > 0 Then
                ' Unlike the flags, this conversion sits outside any Try. A Null or non-numeric
                ' VariableValue throws out of the setter after mconPT is open and the three flags
                ' are loaded, but before any version field is refreshed, so those fields keep
                ' their earlier values.
                msngPTPACPVersion = CType(rstData.Fields("VariableValue").Value, Single)
            Else
                'Assume PACP Version 2.0
                msngPTPACPVersion = 2
            End If

            rstData.Close()

            'Check the MACP version in the LorriLia System Database
            strCommand = "SELECT * FROM Variables WHERE VariableName = 'MACPMajorVersion'"
            rstData = New ADODB.Recordset
            rstData.Open(strCommand, mconPT, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            'If a record returned, set msngPTMACPVersion
            If rstData.RecordCount > 0 Then
                ' With no row this becomes 0, which is below UpgradeDB's threshold of 6, so the
                ' MACP flag alone then decides whether the MACP stage runs.
                msngPTMACPVersion = CType(rstData.Fields("VariableValue").Value, Single)
            Else
                'Assume no MACP variable
                msngPTMACPVersion = 0
            End If

            rstData.Close()

            'Check the LACP version in the LorriLia System Database
            strCommand = "SELECT * FROM Variables WHERE VariableName = 'LACPMajorVersion'"
            rstData = New ADODB.Recordset
            rstData.Open(strCommand, mconPT, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)


            'If a record returned, set msngPTLACPVersion
            If rstData.RecordCount > 0 Then
                ' With '.' as the culture's decimal separator, a "6.0" written by an earlier
                ' upgrade converts to 6 here. That fails the < 6 test and keeps the LACP stage
                ' from running again.
                msngPTLACPVersion = CType(rstData.Fields("VariableValue").Value, Single)
            Else
                'Assume no LACP variable
                msngPTLACPVersion = 0
            End If

            rstData.Close()

            ' Only the recordset object is released here; the connection stays open for the
            ' upgrade methods.
            rstData = Nothing
        End Set
    End Property
    ''' <summary>
    ''' Opens a PACP exchange file read-only with the Jet provider and reads its version. Unlike
    ''' LorriLiaPACPDB, there is no ACE fallback.
    ''' </summary>
    WriteOnly Property PACPExchangeDB() As String
        Set(ByVal Value As String)
            ' Any error raised by the statements in this setter, including Open, jumps to
            ' ErrHandler below.
            On Error GoTo ErrHandler

            'Open the PACP database
            mconPACP = New ADODB.Connection
            With mconPACP
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .ConnectionString = "Data Source=" & Value
                ' Read mode is enough because the only query on this connection is DBVersionGet's
                ' SELECT.
                .Mode = ADODB.ConnectModeEnum.adModeRead
                .Open()
            End With

            ' DBVersionGet reads through mconPACP, so it has to follow the Open. It fills
            ' msngPACPMajorVersion and handles its own errors.
            Call DBVersionGet()

            ' Leaves before the handler, so a successful open doesn't fall into ErrHandler.
            Exit Property

ErrHandler:
            Select Case Err.Number
                ' For this code the Select does nothing and control reaches End Set, so the setter
                ' returns quietly. When the error comes from Open, DBVersionGet is not called and
                ' msngPACPMajorVersion keeps whatever value it had.
                Case -2147467259
                    'Do Not Report File Format Not Recognized Error
                Case Else
                    ' Erl() gives the most recent numeric label reached; this setter defines none,
                    ' so the message shows 0 here.
                    MsgBox("Error " & CStr(Err.Number) & ".  " & Err.Description & vbCrLf & "in PACPExportGrade.clsPTPACPUpgrade.PACPExchangeDB at line " & CStr(Erl()), MsgBoxStyle.OkOnly)
                    ' Resume Next continues after the failing statement. After a failed Open, that
                    ' means DBVersionGet still runs on the unopened connection and reports through
                    ' its own handler.
                    Resume Next
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Takes the exchange file's version from its PACP_Version table over mconPACP: the cursor
    ''' moves to the last row, and that row's Version becomes msngPACPMajorVersion. With rows
    ''' holding 4 and then 6, the result is 6, since only the last row is read. The query has no
    ''' ORDER BY, so 'last' means last in the order the provider returns. The numeric labels inside
    ''' let Erl() report where a failure happened.
    ''' </summary>
    Private Sub DBVersionGet()
        ' Every failure below goes to Errorhandler, which either defaults the version or shows a
        ' message.
        On Error GoTo Errorhandler

101:    Dim rstPACP As New ADODB.Recordset
102:    Dim strCommand As String

103:    strCommand = "SELECT * FROM PACP_Version"
104:    rstPACP.Open(strCommand, mconPACP, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

105:    rstPACP.MoveLast()

106:    msngPACPMajorVersion = CType(rstPACP.Fields("Version").Value, Single)


107:    rstPACP.Close()

108:    rstPACP = Nothing

        ' Skips the handler after a successful read.
        Exit Sub

' The handler chooses between a silent default and a message, by error code.
Errorhandler:
109:    Select Case Err.Number
            ' This error code is handled without a message: the version is taken as 2 and the
            ' method ends. That is the same default LorriLiaPACPDB uses when the system database
            ' has no PACPMajorVersion row.
            Case -2147217865
110:            msngPACPMajorVersion = 2
111:            Exit Sub
            ' Anything else, such as MoveLast on a table with no rows, shows the code, the
            ' description and the last label. Resume Next then carries on with the statement after
            ' the one that failed, so the version field may keep its earlier value.
            Case Else
112:            MsgBox("Error " & CStr(Err.Number) & ".  " & Err.Description & vbCrLf & "in PACPExportGrade.clsPACPValidate.DBVersionGet at line " & CStr(Erl()), MsgBoxStyle.OkOnly)
114:            Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Adds two entries to the Material pick list held in one FieldValues row: PCCP right after the
    ''' PVC entry, and SB right after the RPM entry, each only when its text is not already present.
    ''' For example, '...Polyvinyl Chloride;|PVC|;Reinforced...' becomes '...Polyvinyl
    ''' Chloride;|PVC|;Pre-stressed Concrete Cylinder Pipe;|PCCP|;Reinforced...'. The anchors
    ''' include their trailing ';', so an anchor at the very end of the list without one is not
    ''' matched. Replace then leaves the string unchanged, though Update still writes it back.
    ''' </summary>
    Private Sub PT_NASSCOUpdateFieldValues()
        ' Errors go to ErrHandler, where error 3021 is treated as the Material row being absent.
        On Error GoTo ErrHandler

100:    Dim rstTemp As New ADODB.Recordset
101:    Dim strCommand As String
        ' Whole Material list from the first matching row, as a run of 'Label;|Code|;' entries.
        ' The second check reads this string as already changed by the first.
        Dim strValues As String
        ' Entry being added, with its trailing ';' so it slots in between the anchor and the entry
        ' that followed it. InStr with CompareMethod.Binary makes the presence check
        ' case-sensitive.
        Dim strValue As String

102:    strCommand = "SELECT * FROM FieldValues WHERE FieldName = 'Material'"

104:    rstTemp.Open(strCommand, mconPT, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)

106:    strValues = rstTemp.Fields("FieldValue").Value.ToString

108:    strValue = "Pre-stressed Concrete Cylinder Pipe;|PCCP|;"
110:    If InStr(strValues, strValue, CompareMethod.Binary) = 0 Then
112:        strValues = Replace(strValues, "Polyvinyl Chloride;|PVC|;", "Polyvinyl Chloride;|PVC|;" & strValue, 1, -1, CompareMethod.Binary)

114:        rstTemp.Fields("FieldValue").Value = strValues

116:        rstTemp.Update()
        End If

118:    strValue = "Segmented Block;|SB|;"
120:    If InStr(strValues, strValue, CompareMethod.Binary) = 0 Then
122:        strValues = Replace(strValues, "Reinforced Plastic Pipe (Truss Pipe);|RPM|;", "Reinforced Plastic Pipe (Truss Pipe);|RPM|;" & strValue, 1, -1, CompareMethod.Binary)

124:        rstTemp.Fields("FieldValue").Value = strValues

126:        rstTemp.Update()
        End If

128:    rstTemp.Close()

        ' Normal exit, so the handler below is not reached.
        Exit Sub

ErrHandler:
        Select Case Err.Number
            ' 3021 comes from reading FieldValue when the query found no Material row, because the
            ' recordset then has no current record. The user gets a message, and the method
            ' returns without writing anything.
            Case 3021
                MsgBox("The pre-defined PACP Materials list is not properly defined for this database.  Contact Contoso Software for assistance.", MsgBoxStyle.Exclamation, "PACP Template Error")
                ' The recordset is closed only if its Open succeeded, since closing an unopened
                ' one would raise a new error inside the handler.
                If rstTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rstTemp.Close()
                Exit Sub
            Case Else
                MsgBox("Error " & CStr(Err.Number) & ".  " & Err.Description & vbCrLf & "in PACPExportGrade.clsPTPACPUpgrade.PT_NASSSCOUpdateFieldValues at line " & CStr(Erl()), MsgBoxStyle.OkOnly)
                ' Resume Next after the message means a failed Update is followed by the next
                ' InStr check and the Close, rather than ending the method.
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Runs the upgrade stages over mconPT in a fixed order. First comes a pre-4 PACP stage, when
    ''' the PACP flag is set and the version is below 4. Then PT_NASSCOUpdate runs, followed by
    ''' PACP, MACP and LACP stages, each guarded by its flag and a version below 6. Each of those
    ''' three runs inside its own transaction and writes "6.0" to its MajorVersion row before
    ''' committing. True comes back once control reaches the end of the body, including runs where
    ''' the dialog's Retry or Ignore let it get there; a permission error or Abort yields False.
    ''' </summary>
    Public Function UpgradeDB() As Boolean

        ' Every failing statement in the body jumps to ErrorHandler. Errors inside
        ' ChangeRequirenessField, AdminFieldAdd, PT_NASSCOUpdate and GetPrimaryKeyFieldName are
        ' dealt with by their own handlers and don't reach this one.
        On Error GoTo ErrorHandler

100:    Dim rstTemp As New ADODB.Recordset
101:    Dim bolReturn As Boolean = False
102:    Dim strSQL As String
        ' Reused in three ways: as the rewritten Shape list, where ';Trapezoid;' becomes
        ' ';Trapezoidal;'; as the rewritten Sewer_Use list, where ';Process;' becomes
        ' ';Processes;'; and as the text of error messages. Both Replace calls match only entries
        ' with a ';' on each side.
        Dim strMSG As String
        ' New Weather list for the pre-4 stage. It replaces the stored list outright, so entries
        ' such as 'Dry;|1|;' take numeric codes whatever the row held before. Its last entry has
        ' no trailing ';'.
        Dim strTemp As String
        ' Full Location_Code list written in the pre-4 stage, coded A to M, then Y and Z. The LACP
        ' stage inserts the same text when no Location_Code row remains after its delete.
        Dim strMHFields As String
        Dim strSQLValues As String
        ' One command bound to mconPT serves every statement of the three version-6 stages. It is
        ' handed to ChangeRequirenessField and GetPrimaryKeyFieldName, so their schema changes run
        ' on the connection that holds the open transaction. Recordsets in those stages open on
        ' cmdAccess.ActiveConnection, which is that same connection.
        Dim cmdAccess As ADODB.Command
        ' Open transaction depth. ADO's BeginTrans returns the new nesting level, 1 for a
        ' top-level transaction, and each stage subtracts one after CommitTrans, so the value is
        ' back at 0 between stages. The loop after the handler rolls back while it is above 0,
        ' which limits the rollback to a stage still open when the error struck.
        Dim lngTrans As Long
        ' Catalog used in the MACP stage to find the Manholes index that covers Location_Code.
        ' That index is deleted before ChangeRequirenessField rebuilds the column. After the
        ' rebuild, CREATE INDEX adds a plain index named Location_Code without a uniqueness
        ' requirement.
        Dim adocat As ADOX.Catalog
        ' Column of the index being examined; the inner loop compares its name with Location_Code.
        Dim adocol As ADOX.Column
        ' Set once a matching index has been deleted, so the outer loop ends too and no index is
        ' examined after the collection has changed. Only the first index containing Location_Code
        ' is removed.
        Dim bolColumnFound As Boolean
        Dim lngLoop As Long
        ' The loop runs from 0 to Indexes.Count - 1, so a Manholes table without indexes skips it
        ' entirely.
        Dim lngFirst As Long
        ' Primary-key column of MHRuns as read from the catalog. When the lookup returns empty,
        ' the MACP stage falls back to 'MHRunID' for the self-join that ChangeRequirenessField
        ' uses on Special_Condition.
        Dim strMHRunsPrimaryKeyID As String

        ' Work of the pre-4 stage. Four condition codes (IS, ISSRL, LFDL, LFPH) are appended to
        ' ConditionCodes. Then the Weather, Shape, Sewer_Use and Location_Code rows in FieldValues
        ' are rewritten, each located with Find; MoveFirst sits between searches because a failed
        ' Find leaves the cursor at EOF. Finally AdminFieldAdd adds two Runs columns. None of this
        ' runs inside a transaction.
        strSQL = "SELECT * FROM ConditionCodes"
        ' A keyset, pessimistic cursor lets AddNew and Update write. It is opened before the flag
        ' test, and when the pre-4 stage is skipped it stays open until the close that follows
        ' that stage.
        rstTemp.Open(strSQL, mconPT, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)

        'If the LorriLia System Database is PACP_E (Version 1), update to Version 2
103:    If mbolPTPACP And msngPTPACPVersion < 4 Then
            'Add new Condition Codes
104:        rstTemp.AddNew()
105:        rstTemp.Fields("ConditionCode").Value = "IS"
106:        rstTemp.Fields("Description").Value = "Infiltration - Stain"
107:        rstTemp.Fields("ConditionCategory").Value = "Infiltration"
108:        rstTemp.Update()

109:        rstTemp.AddNew()
110:        rstTemp.Fields("ConditionCode").Value = "ISSRL"
111:        rstTemp.Fields("Description").Value = "Intruding Seal Material - Sealing Ring:  Loose/Poorly Fitting"
112:        rstTemp.Fields("ConditionCategory").Value = "Intruding Seal Material"
113:        rstTemp.Update()

114:        rstTemp.AddNew()
115:        rstTemp.Fields("ConditionCode").Value = "LFDL"
116:        rstTemp.Fields("Description").Value = "Lining Failure - Delaminating"
117:        rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
118:        rstTemp.Update()

119:        rstTemp.AddNew()
120:        rstTemp.Fields("ConditionCode").Value = "LFPH"
121:        rstTemp.Fields("Description").Value = "Lining Failure - Pinhole"
122:        rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
123:        rstTemp.Update()

124:        rstTemp.Close()

            'Change the weather field to numerals
125:        strSQL = "SELECT * FROM FieldValues"
126:        rstTemp.Open(strSQL, mconPT, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
127:        rstTemp.Find("FieldName = 'Weather'")
128:        If Not rstTemp.EOF Then
129:            strTemp = "Dry;|1|;"
130:            strTemp = strTemp & "Heavy Rain;|2|;"
131:            strTemp = strTemp & "Light Rain;|3|;"
132:            strTemp = strTemp & "Snow;|4|;"
133:            strTemp = strTemp & "Saturated;|5|;"
134:            strTemp = strTemp & "Damp;|6|;"
135:            strTemp = strTemp & "Very Dry;|7|"

136:            rstTemp.Fields("FieldValue").Value = strTemp

137:            rstTemp.Update()
            End If

138:        rstTemp.MoveFirst()

            'Change the Shape Field from Trapezoid to Trapezoidal
139:        rstTemp.Find("FieldName = 'Shape'")

140:        If Not rstTemp.EOF Then
141:            strMSG = Replace(rstTemp.Fields("FieldValue").Value.ToString, ";Trapezoid;", ";Trapezoidal;", 1, -1, CompareMethod.Binary)

142:            rstTemp.Fields("FieldValue").Value = strMSG

143:            rstTemp.Update()
            End If

144:        rstTemp.MoveFirst()

            'Change the Use Field from Process to Processes
145:        rstTemp.Find("FieldName = 'Sewer_Use'")

146:        If Not rstTemp.EOF Then
147:            strMSG = Replace(rstTemp.Fields("FieldValue").Value.ToString, ";Process;", ";Processes;", 1, -1, CompareMethod.Binary)

148:            rstTemp.Fields("FieldValue").Value = strMSG

149:            rstTemp.Update()
            End If

150:        rstTemp.MoveFirst()

            'Change the Location Code to Numerals
151:        rstTemp.Find("FieldName = 'Location_Code'")

152:        If Not rstTemp.EOF Then
153:            strMHFields = "Main Highway - Urban;|A|;"
154:            strMHFields = strMHFields & "Main Highway - Suburban/Rural;|B|;"
155:            strMHFields = strMHFields & "Light Highway;|C|;"
156:            strMHFields = strMHFields & "Easement/Right of Way;|D|;"
157:            strMHFields = strMHFields & "Woods;|E|;"
158:            strMHFields = strMHFields & "Sidewalk;|F|;"
159:            strMHFields = strMHFields & "Parking Lot;|G|;"
160:            strMHFields = strMHFields & "Alley;|H|;"
161:            strMHFields = strMHFields & "Ditch;|I|;"
162:            strMHFields = strMHFields & "Building;|J|;"
163:            strMHFields = strMHFields & "Creek;|K|;"
164:            strMHFields = strMHFields & "Railway;|L|;"
165:            strMHFields = strMHFields & "Airport;|M|;"
166:            strMHFields = strMHFields & "Yard;|Y|;"
167:            strMHFields = strMHFields & "Other;|Z|"

168:            rstTemp.Fields("FieldValue").Value = strMHFields

169:            rstTemp.Update()
            End If

170:        rstTemp.Close()

171:        Call AdminFieldAdd()

        End If 'PTPACP And PTPACPVersion < 4

        ' If the pre-4 stage ran, it already closed the recordset, so this close only matters when
        ' that stage was skipped. PT_NASSCOUpdate runs next whatever the PACP flag says; its only
        ' guard is a version below 4.4. For a version-2 database it follows the pre-4 stage and
        ' relies on the IS, ISSRL, LFDL and LFPH codes that stage added, since it looks them up
        ' with Find.
        If rstTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rstTemp.Close()
172:    Call PT_NASSCOUpdate()

173:    rstTemp = Nothing

        'Open the LorriLia database
174:    cmdAccess = New ADODB.Command

175:    cmdAccess.ActiveConnection = mconPT

176:    If mbolPTPACP And msngPTPACPVersion < 6 Then

            'begin the transaction
177:        lngTrans = mconPT.BeginTrans

            'Allow Required Node Points
178:        Call ChangeRequirenessField("Runs", "Media_Label", False, "TEXT", 64, "", "RunID", 0, cmdAccess)

            'Add Buckling to the Condition Categories List
179:        cmdAccess.CommandText = "INSERT INTO ConditionCategories (ConditionCategory, Used, Color, Print) VALUES ('Buckling', 1, 0, 1)"
180:        cmdAccess.Execute()

            'Add the Condition Codes to the lists
181:        rstTemp = New ADODB.Recordset
182:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KD'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
183:        If rstTemp.EOF Then
184:            rstTemp.AddNew()
185:            rstTemp.Fields("ConditionCode").Value = "KD"
186:            rstTemp.Fields("Description").Value = "Buckling Dimpling"
187:            rstTemp.Fields("Used").Value = True
188:            rstTemp.Fields("Color").Value = 0
189:            rstTemp.Fields("Connection").Value = False
190:            rstTemp.Fields("Manhole").Value = False
191:            rstTemp.Fields("InspectionType").Value = 2
192:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
193:            rstTemp.Fields("ModifierRequired").Value = False
194:            rstTemp.Fields("Structural").Value = False
            Else
195:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 2
            End If
196:        rstTemp.Update()
197:        rstTemp.Close()
198:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KI'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
199:        If rstTemp.EOF Then
200:            rstTemp.AddNew()
201:            rstTemp.Fields("ConditionCode").Value = "KI"
202:            rstTemp.Fields("Description").Value = "Inverse Curvature"
203:            rstTemp.Fields("Used").Value = True
204:            rstTemp.Fields("Color").Value = 0
205:            rstTemp.Fields("Connection").Value = False
206:            rstTemp.Fields("Manhole").Value = False
207:            rstTemp.Fields("InspectionType").Value = 2
208:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
209:            rstTemp.Fields("ModifierRequired").Value = False
210:            rstTemp.Fields("Structural").Value = False
            Else
211:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 2
            End If
212:        rstTemp.Update()
213:        rstTemp.Close()
214:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KW'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
215:        If rstTemp.EOF Then
216:            rstTemp.AddNew()
217:            rstTemp.Fields("ConditionCode").Value = "KW"
218:            rstTemp.Fields("Description").Value = "Buckling Wall"
219:            rstTemp.Fields("Used").Value = True
220:            rstTemp.Fields("Color").Value = 0
221:            rstTemp.Fields("Connection").Value = False
222:            rstTemp.Fields("Manhole").Value = False
223:            rstTemp.Fields("InspectionType").Value = 2
224:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
225:            rstTemp.Fields("ModifierRequired").Value = False
226:            rstTemp.Fields("Structural").Value = False
            Else
227:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 2
            End If
228:        rstTemp.Update()
229:        rstTemp.Close()
230:        rstTemp = Nothing

            'Add the Run level x & y fieldname
231:        cmdAccess.CommandText = "ALTER TABLE Runs ADD COLUMN Northing VARCHAR(50) NULL"
232:        cmdAccess.Execute()
233:        cmdAccess.CommandText = "ALTER TABLE Runs ADD COLUMN Easting VARCHAR(50) NULL"
234:        cmdAccess.Execute()
235:        cmdAccess.CommandText = "ALTER TABLE Runs ADD COLUMN Elevation VARCHAR(50) NULL"
236:        cmdAccess.Execute()
237:        cmdAccess.CommandText = "ALTER TABLE Runs ADD COLUMN Coordinate_System VARCHAR(50) NULL"
238:        cmdAccess.Execute()
239:        cmdAccess.CommandText = "ALTER TABLE Runs ADD COLUMN GPS_Accuracy VARCHAR(50) NULL"
240:        cmdAccess.Execute()

            'Add the the GPS_Accuracy field to the list
241:        rstTemp = New ADODB.Recordset
242:        rstTemp.Open("SELECT * FROM FieldValues WHERE FieldName = 'GPS_Accuracy'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
243:        If rstTemp.EOF Then
244:            rstTemp.AddNew()
245:            rstTemp.Fields("FieldName").Value = "GPS_Accuracy"
246:            rstTemp.Fields("FieldValue").Value = "Nearest Meter;||;Sub-Meter;||;Survey Level;||"
247:            rstTemp.Fields("Typed_Value").Value = False
248:            rstTemp.Fields("InspectionType").Value = 2
            Else
249:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 2
            End If
250:        rstTemp.Update()
251:        rstTemp.Close()
252:        rstTemp = Nothing

            'Update the PACPVersion Variable
253:        rstTemp = New ADODB.Recordset
254:        rstTemp.Open("SELECT * FROM Variables WHERE VariableName = 'PACPMajorVersion'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
255:        If rstTemp.EOF Then
256:            rstTemp.AddNew()
257:            rstTemp.Fields("VariableName").Value = "PACPMajorVersion"
258:            rstTemp.Fields("VariableValue").Value = "6.0"
            Else
259:            rstTemp.Fields("VariableValue").Value = "6.0"
            End If
260:        rstTemp.Update()
261:        rstTemp.Close()
262:        rstTemp = Nothing

            'commit the transaction
263:        mconPT.CommitTrans()

264:        lngTrans = lngTrans - 1

        End If 'PTPACP And PTPACPVersion < 6

        'Update if Macp
265:    If mbolPTMACP And msngPTMACPVersion < 6 Then
            'begin the transaction
266:        lngTrans = mconPT.BeginTrans

            'Add Buckling to the Condition Categories List
267:        cmdAccess.CommandText = "INSERT INTO ConditionCategories (ConditionCategory, Used, Color, Print) VALUES ('Buckling', 1, 0, 1)"
268:        cmdAccess.Execute()

            'Add the Condition Codes to the lists
269:        rstTemp = New ADODB.Recordset
270:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KD'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
271:        If rstTemp.EOF Then
272:            rstTemp.AddNew()
273:            rstTemp.Fields("ConditionCode").Value = "KD"
274:            rstTemp.Fields("Description").Value = "Buckling Dimpling"
275:            rstTemp.Fields("Used").Value = True
276:            rstTemp.Fields("Color").Value = 0
277:            rstTemp.Fields("Connection").Value = False
278:            rstTemp.Fields("Manhole").Value = False
279:            rstTemp.Fields("InspectionType").Value = 1
280:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
281:            rstTemp.Fields("ModifierRequired").Value = False
282:            rstTemp.Fields("Structural").Value = False
            Else
283:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 1
            End If
284:        rstTemp.Update()
285:        rstTemp.Close()
286:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KI'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
287:        If rstTemp.EOF Then
288:            rstTemp.AddNew()
289:            rstTemp.Fields("ConditionCode").Value = "KI"
290:            rstTemp.Fields("Description").Value = "Inverse Curvature"
291:            rstTemp.Fields("Used").Value = True
292:            rstTemp.Fields("Color").Value = 0
293:            rstTemp.Fields("Connection").Value = False
294:            rstTemp.Fields("Manhole").Value = False
295:            rstTemp.Fields("InspectionType").Value = 1
296:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
297:            rstTemp.Fields("ModifierRequired").Value = False
298:            rstTemp.Fields("Structural").Value = False
            Else
299:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 1
            End If
300:        rstTemp.Update()
301:        rstTemp.Close()
302:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KW'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
303:        If rstTemp.EOF Then
304:            rstTemp.AddNew()
305:            rstTemp.Fields("ConditionCode").Value = "KW"
306:            rstTemp.Fields("Description").Value = "Buckling Wall"
307:            rstTemp.Fields("Used").Value = True
308:            rstTemp.Fields("Color").Value = 0
309:            rstTemp.Fields("Connection").Value = False
310:            rstTemp.Fields("Manhole").Value = False
311:            rstTemp.Fields("InspectionType").Value = 1
312:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
313:            rstTemp.Fields("ModifierRequired").Value = False
314:            rstTemp.Fields("Structural").Value = False
            Else
315:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 1
            End If
316:        rstTemp.Update()
317:        rstTemp.Close()
318:        rstTemp = Nothing

            'Allow Required Benches
319:        Call ChangeRequirenessField("Manholes", "Rim_to_Grade", False, "REAL", 0, "", "MHID", 2, cmdAccess)

            'Allow Manhole Use to be Required
320:        Call ChangeRequirenessField("Manholes", "MH_Use", True, "TEXT", 15, "'INVALID'", "MHID", 0, cmdAccess)

            'Allow Required Purposes
321:        Call ChangeRequirenessField("Manholes", "Purpose", True, "TEXT", 64, "'INVALID'", "MHID", 0, cmdAccess)

            'Allow Top Access to be Insert Type
322:        Call ChangeRequirenessField("Manholes", "Pre-Cleaning", False, "TEXT", 15, "", "MHID", 0, cmdAccess)

            'Remove Requirement for Unique Table
323:        adocat = New ADOX.Catalog
324:        adocat.ActiveConnection = cmdAccess.ActiveConnection

325:        bolColumnFound = False

326:        lngFirst = 0
327:        For lngLoop = lngFirst To adocat.Tables("Manholes").Indexes.Count - 1
328:            For Each adocol In adocat.Tables("Manholes").Indexes(lngLoop).Columns
329:                If adocol.Name = "Location_Code" Then
330:                    adocat.Tables("Manholes").Indexes.Delete(lngLoop)
331:                    bolColumnFound = True
                        ' Leaves the column loop at once after the delete, so no further columns
                        ' of the deleted index are examined.
                        Exit For
                    End If
                Next 'adocol

333:            If bolColumnFound Then Exit For
            Next 'lngLoop

335:        adocat = Nothing

336:        'Allow Required Location Code
337:        Call ChangeRequirenessField("Manholes", "Location_Code", True, "TEXT", 30, "'INVALID'", "MHID", 0, cmdAccess)

338:        cmdAccess.CommandText = " CREATE INDEX Location_Code ON Manholes(Location_Code)"
339:        cmdAccess.Execute()

340:        'Allow Required Access Type
341:        Call ChangeRequirenessField("Manholes", "Access_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)

342:        'Replace Overflow flags with Fields to record number of Covers
343:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Cover_Type_Hatch_Single BIT DEFAULT 0"
344:        cmdAccess.Execute()
345:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Cover_Type_Hatch_Double BIT DEFAULT 0"
346:        cmdAccess.Execute()
347:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Cover_Type_Hatch_Lamphole BIT DEFAULT 0"
348:        cmdAccess.Execute()
349:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Cover_Condition_Restraint_Missing BIT DEFAULT 0"
350:        cmdAccess.Execute()
351:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Cover_Condition_Restraint_Defective BIT DEFAULT 0"
352:        cmdAccess.Execute()

353:        'Allow required Cover Insert Type
354:        Call ChangeRequirenessField("Manholes", "Cover_Insert_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)
355:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Insert_Condition_Corroded BIT DEFAULT 0"
356:        cmdAccess.Execute()

357:        'Allow required Adjustment Ring Type
358:        Call ChangeRequirenessField("Manholes", "Adjustment_Ring_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)
359:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Adjustment_Ring_Material TEXT(50) NULL"
360:        cmdAccess.Execute()
361:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Seal_Condition_Missing BIT DEFAULT 0"
362:        cmdAccess.Execute()

363:        'Allow Required Materials
364:        Call ChangeRequirenessField("Manholes", "Chimney_Material1", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)
365:        Call ChangeRequirenessField("Manholes", "Cone_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)
366:        Call ChangeRequirenessField("Manholes", "Cone_Material", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)
367:        Call ChangeRequirenessField("Manholes", "Wall_Material", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)
368:        Call ChangeRequirenessField("Manholes", "Bench_Present", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdAccess)

369:        'Change Evidence_Surcharge & Channel_Installed
370:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Evidence_Surcharge_TEMP TEXT(50) NOT NULL"
371:        cmdAccess.Execute()
372:        cmdAccess.CommandText = "UPDATE Manholes AS A INNER JOIN Manholes AS B ON A.MHID = B.MHID SET A.Evidence_Surcharge_TEMP = IIF(B.Evidence_Surcharge = 0, 'Not known', 'Yes')"
373:        cmdAccess.Execute()
374:        cmdAccess.CommandText = "ALTER TABLE Manholes DROP COLUMN Evidence_Surcharge"
375:        cmdAccess.Execute()
376:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Evidence_Surcharge TEXT(50) NOT NULL"
377:        cmdAccess.Execute()
378:        cmdAccess.CommandText = "UPDATE Manholes AS A INNER JOIN Manholes AS B ON A.MHID = B.MHID SET A.Evidence_Surcharge = B.Evidence_Surcharge_TEMP"
379:        cmdAccess.Execute()
380:        cmdAccess.CommandText = "ALTER TABLE Manholes DROP COLUMN Evidence_Surcharge_TEMP"
381:        cmdAccess.Execute()

382:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Channel_Installed_TEMP TEXT(255) NOT NULL"
383:        cmdAccess.Execute()
384:        cmdAccess.CommandText = "UPDATE Manholes AS A INNER JOIN Manholes AS B ON A.MHID = B.MHID SET A.Channel_Installed_TEMP = IIF(B.Channel_Installed = 0, 'Not known', 'Yes')"
385:        cmdAccess.Execute()
386:        cmdAccess.CommandText = "ALTER TABLE Manholes DROP COLUMN Channel_Installed"
387:        cmdAccess.Execute()
388:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN Channel_Installed TEXT(255) NOT NULL"
389:        cmdAccess.Execute()
390:        cmdAccess.CommandText = "UPDATE Manholes AS A INNER JOIN Manholes AS B ON A.MHID = B.MHID SET A.Channel_Installed = B.Channel_Installed_TEMP"
391:        cmdAccess.Execute()
392:        cmdAccess.CommandText = "ALTER TABLE Manholes DROP COLUMN Channel_Installed_TEMP"
393:        cmdAccess.Execute()

394:        'Allow required step number
395:        Call ChangeRequirenessField("Manholes", "Step_Number", True, "SMALLINT", 0, "-1", "MHID", 0, cmdAccess)

396:        'Add Level of Inspection
397:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN InspectionLevel TEXT(10) NULL"
398:        cmdAccess.Execute()
399:        Call ChangeRequirenessField("Manholes", "InspectionLevel", True, "TEXT", 10, "'Level 1'", "MHID", 0, cmdAccess)

400:        cmdAccess.CommandText = "ALTER TABLE Manholes ADD COLUMN AdditionalComponentInfo TEXT(255) NULL"
401:        cmdAccess.Execute()

402:        cmdAccess.CommandText = "ALTER TABLE Details ADD COLUMN Step BIT DEFAULT 0"
403:        cmdAccess.Execute()

404:        cmdAccess.CommandText = "ALTER TABLE MHRuns ADD COLUMN Pipe_Condition TEXT(50) NULL"
405:        cmdAccess.Execute()
406:        strMHRunsPrimaryKeyID = GetPrimaryKeyFieldName("MHRuns", cmdAccess)
407:        If Len(strMHRunsPrimaryKeyID) <= 0 Then
408:            strMHRunsPrimaryKeyID = "MHRunID"
            End If
409:        Call ChangeRequirenessField("MHRuns", "Special_Condition", True, "TEXT", 50, "'INVALID'", strMHRunsPrimaryKeyID, 0, cmdAccess)

410:        'Allow Adjustment Ring Materials to be COMPOSITE
411:        cmdAccess.CommandText = "INSERT INTO FieldValues (FieldName, FieldValue, Typed_Value, InspectionType) VALUES ('Adjustment_Ring_Material', 'Cast Iron;|CAS|;Concrete (non-reinforced);|CN|;Concrete (reinforced);|CR|;Ductile Iron;|DI|;Fiberglass Reinforced;|FR|;Polyethylene;|PE|;Plastic/Steel Composite;|PSC|;Polyvinyl Chloride;|PVC|;Steel;|S|;Not Known;|XXX|;Other;|ZZZ|',  0, 1)"
412:        cmdAccess.Execute()
413:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Adjustable;||;Solid;||;None;||' WHERE FieldName = 'Adjustment_Ring_Type' AND InspectionType = 1"
414:        cmdAccess.Execute()

            'New Material Dropdowns
415:        cmdAccess.CommandText = "UPDATE Manholes SET Bench_Material = 'Other' WHERE Bench_Material = 'Cast Iron' OR Bench_Material = 'Ductile Iron Pipe' OR Bench_Material = 'Glass Reinforced Cement' OR Bench_Material = 'Pitch Fiber (Orangeburg)' OR Bench_Material = 'Reinforced Plastic Pipe (Truss Pipe)' OR Bench_Material = 'Steel Pipe' OR Bench_Material = 'Transite Pipe' OR Bench_Material = 'Wood'"
416:        cmdAccess.Execute()
417:        cmdAccess.CommandText = "UPDATE Manholes SET Channel_Material = 'Other' WHERE Channel_Material = 'Cast Iron' OR Channel_Material = 'Ductile Iron Pipe' OR Channel_Material = 'Glass Reinforced Cement' OR Channel_Material = 'Pitch Fiber (Orangeburg)' OR Channel_Material = 'Reinforced Plastic Pipe (Truss Pipe)' OR Channel_Material = 'Steel Pipe' OR Channel_Material = 'Transite Pipe' OR Channel_Material = 'Wood'"
418:        cmdAccess.Execute()
419:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Other' WHERE Chimney_Material1 = 'Cast Iron' OR Chimney_Material1 = 'Ductile Iron Pipe' OR Chimney_Material1 = 'Glass Reinforced Cement' OR Chimney_Material1 = 'Pitch Fiber (Orangeburg)' OR Chimney_Material1 = 'Reinforced Plastic Pipe (Truss Pipe)' OR Chimney_Material1 = 'Steel Pipe' OR Chimney_Material1 = 'Transite Pipe' OR Chimney_Material1 = 'Wood'"
420:        cmdAccess.Execute()
421:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Other' WHERE Chimney_Material2 = 'Cast Iron' OR Chimney_Material2 = 'Ductile Iron Pipe' OR Chimney_Material2 = 'Glass Reinforced Cement' OR Chimney_Material2 = 'Pitch Fiber (Orangeburg)' OR Chimney_Material2 = 'Reinforced Plastic Pipe (Truss Pipe)' OR Chimney_Material2 = 'Steel Pipe' OR Chimney_Material2 = 'Transite Pipe' OR Chimney_Material2 = 'Wood'"
422:        cmdAccess.Execute()
423:        cmdAccess.CommandText = "UPDATE Manholes SET Cone_Material = 'Other' WHERE Cone_Material = 'Cast Iron' OR Cone_Material = 'Ductile Iron Pipe' OR Cone_Material = 'Glass Reinforced Cement' OR Cone_Material = 'Pitch Fiber (Orangeburg)' OR Cone_Material = 'Reinforced Plastic Pipe (Truss Pipe)' OR Cone_Material = 'Steel Pipe' OR Cone_Material = 'Transite Pipe' OR Cone_Material = 'Wood'"
424:        cmdAccess.Execute()
425:        cmdAccess.CommandText = "UPDATE Manholes SET Wall_Material = 'Other' WHERE Wall_Material = 'Cast Iron' OR Wall_Material = 'Ductile Iron Pipe' OR Wall_Material = 'Glass Reinforced Cement' OR Wall_Material = 'Pitch Fiber (Orangeburg)' OR Wall_Material = 'Reinforced Plastic Pipe (Truss Pipe)' OR Wall_Material = 'Steel Pipe' OR Wall_Material = 'Transite Pipe' OR Wall_Material = 'Wood'"
426:        cmdAccess.Execute()
427:        cmdAccess.CommandText = "UPDATE Manholes SET Bench_Material = 'Concrete (non-reinforced)' WHERE Bench_Material = 'Concrete Pipe (non-reinforced)' OR Bench_Material = 'Concrete segments (bolted)' OR Bench_Material = 'Concrete segments (unbolted)'"
428:        cmdAccess.Execute()
429:        cmdAccess.CommandText = "UPDATE Manholes SET Channel_Material = 'Concrete (non-reinforced)' WHERE Channel_Material = 'Concrete Pipe (non-reinforced)' OR Channel_Material = 'Concrete segments (bolted)' OR Channel_Material = 'Concrete segments (unbolted)'"
430:        cmdAccess.Execute()
431:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Concrete (non-reinforced)' WHERE Chimney_Material1 = 'Concrete Pipe (non-reinforced)' OR Chimney_Material1 = 'Concrete segments (bolted)' OR Chimney_Material1 = 'Concrete segments (unbolted)'"
432:        cmdAccess.Execute()
433:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Concrete (non-reinforced)' WHERE Chimney_Material2 = 'Concrete Pipe (non-reinforced)' OR Chimney_Material2 = 'Concrete segments (bolted)' OR Chimney_Material2 = 'Concrete segments (unbolted)'"
434:        cmdAccess.Execute()
435:        cmdAccess.CommandText = "UPDATE Manholes SET Cone_Material = 'Concrete (non-reinforced)' WHERE Cone_Material = 'Concrete Pipe (non-reinforced)' OR Cone_Material = 'Concrete segments (bolted)' OR Cone_Material = 'Concrete segments (unbolted)'"
436:        cmdAccess.Execute()
437:        cmdAccess.CommandText = "UPDATE Manholes SET Wall_Material = 'Concrete (non-reinforced)' WHERE Wall_Material = 'Concrete Pipe (non-reinforced)' OR Wall_Material = 'Concrete segments (bolted)' OR Wall_Material = 'Concrete segments (unbolted)'"
438:        cmdAccess.Execute()
439:        cmdAccess.CommandText = "UPDATE Manholes SET Bench_Material = 'Concrete (reinforced)' WHERE Bench_Material = 'Reinforced Concrete Pipe'"
440:        cmdAccess.Execute()
441:        cmdAccess.CommandText = "UPDATE Manholes SET Channel_Material = 'Concrete (reinforced)' WHERE Channel_Material = 'Reinforced Concrete Pipe'"
442:        cmdAccess.Execute()
443:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Concrete (reinforced)' WHERE Chimney_Material1 = 'Reinforced Concrete Pipe'"
444:        cmdAccess.Execute()
445:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Concrete (reinforced)' WHERE Chimney_Material2 = 'Reinforced Concrete Pipe'"
446:        cmdAccess.Execute()
447:        cmdAccess.CommandText = "UPDATE Manholes SET Cone_Material = 'Concrete (reinforced)' WHERE Cone_Material = 'Reinforced Concrete Pipe'"
448:        cmdAccess.Execute()
449:        cmdAccess.CommandText = "UPDATE Manholes SET Wall_Material = 'Concrete (reinforced)' WHERE Wall_Material = 'Reinforced Concrete Pipe'"
450:        cmdAccess.Execute()
451:        cmdAccess.CommandText = "UPDATE Manholes SET Bench_Material = 'Fiberglass Reinforced' WHERE Bench_Material = 'Fiberglass Reinforced Pipe'"
452:        cmdAccess.Execute()
453:        cmdAccess.CommandText = "UPDATE Manholes SET Channel_Material = 'Fiberglass Reinforced' WHERE Channel_Material = 'Fiberglass Reinforced Pipe'"
454:        cmdAccess.Execute()
455:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Fiberglass Reinforced' WHERE Chimney_Material1 = 'Fiberglass Reinforced Pipe'"
456:        cmdAccess.Execute()
457:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Fiberglass Reinforced' WHERE Chimney_Material2 = 'Fiberglass Reinforced Pipe'"
458:        cmdAccess.Execute()
459:        cmdAccess.CommandText = "UPDATE Manholes SET Cone_Material = 'Fiberglass Reinforced' WHERE Cone_Material = 'Fiberglass Reinforced Pipe'"
460:        cmdAccess.Execute()
461:        cmdAccess.CommandText = "UPDATE Manholes SET Wall_Material = 'Fiberglass Reinforced' WHERE Wall_Material = 'Fiberglass Reinforced Pipe'"
462:        cmdAccess.Execute()
463:        cmdAccess.CommandText = "UPDATE Manholes SET Bench_Material = 'Corrugated Metal' WHERE Bench_Material = 'Corrugated Metal Pipe'"
464:        cmdAccess.Execute()
465:        cmdAccess.CommandText = "UPDATE Manholes SET Channel_Material = 'Corrugated Metal' WHERE Channel_Material = 'Corrugated Metal Pipe'"
466:        cmdAccess.Execute()
467:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Corrugated Metal' WHERE Chimney_Material1 = 'Corrugated Metal Pipe'"
468:        cmdAccess.Execute()
469:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Corrugated Metal' WHERE Chimney_Material2 = 'Corrugated Metal Pipe'"
470:        cmdAccess.Execute()
471:        cmdAccess.CommandText = "UPDATE Manholes SET Cone_Material = 'Corrugated Metal' WHERE Cone_Material = 'Corrugated Metal Pipe'"
472:        cmdAccess.Execute()
473:        cmdAccess.CommandText = "UPDATE Manholes SET Wall_Material = 'Corrugated Metal' WHERE Wall_Material = 'Corrugated Metal Pipe'"
474:        cmdAccess.Execute()
475:        cmdAccess.CommandText = "UPDATE Manholes SET Bench_Material = 'Vitrified Clay' WHERE Bench_Material = 'Vitrified Clay Pipe'"
476:        cmdAccess.Execute()
477:        cmdAccess.CommandText = "UPDATE Manholes SET Channel_Material = 'Vitrified Clay' WHERE Channel_Material = 'Vitrified Clay Pipe'"
478:        cmdAccess.Execute()
479:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Vitrified Clay' WHERE Chimney_Material1 = 'Vitrified Clay Pipe'"
480:        cmdAccess.Execute()
481:        cmdAccess.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Vitrified Clay' WHERE Chimney_Material2 = 'Vitrified Clay Pipe'"
482:        cmdAccess.Execute()
483:        cmdAccess.CommandText = "UPDATE Manholes SET Cone_Material = 'Vitrified Clay' WHERE Cone_Material = 'Vitrified Clay Pipe'"
484:        cmdAccess.Execute()
485:        cmdAccess.CommandText = "UPDATE Manholes SET Wall_Material = 'Vitrified Clay' WHERE Wall_Material = 'Vitrified Clay Pipe'"
486:        cmdAccess.Execute()
487:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Asbestos Cement;|AC|;Brick;|BR|;Corrugated Metal;|CM|;Concrete (non-reinforced);|CN|;Concrete (reinforced);|CR|;Clay Tile;|CT|;Fiberglass Reinforced;|FR|;Polyethylene;|PE|;Polypropylene;|PP|;Plastic/Steel Composite;|PSC|;Polyvinyl Chloride;|PVC|;Vitrified Clay;|VC|;Not Known;|XXX|;Other;|ZZZ|' WHERE (FieldName = 'Bench_Material' OR FieldName = 'Channel_Material' OR FieldName = 'Chimney_Material1' OR FieldName = 'Chimney_Material2' OR FieldName = 'Cone_Material' OR FieldName = 'Wall_Material') AND InspectionType = 1"
488:        cmdAccess.Execute()
489:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Shape = 'Other' WHERE Cover_Shape = 'Arched' OR Cover_Shape = 'Barrel' OR Cover_Shape = 'Horsehoe' OR Cover_Shape = 'Trapezodial' OR Cover_Shape = 'U-Shaped'"
490:        cmdAccess.Execute()
491:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Shape = 'Oval' WHERE Cover_Shape = 'Egg Shaped '"
492:        cmdAccess.Execute()
493:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Circular;|C|;Oval;|O|;Rectangular;|R|;Square;|S|;Other;|Z|' WHERE FieldName = 'Cover_Shape' AND InspectionType = 1"
494:        cmdAccess.Execute()
495:        cmdAccess.CommandText = "INSERT INTO FieldValues (FieldName, FieldValue, Typed_Value, InspectionType) VALUES ('Evidence_Surcharge', 'Yes;|Y|;No;|N|;Not known;|Z|',  0, 1)"
496:        cmdAccess.Execute()
497:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Material = 'Other' WHERE Cover_Material = 'Asbestos Cement' OR Cover_Material = 'Brick' OR Cover_Material = 'Corrugated Metal Pipe' OR Cover_Material = 'Clay Tile' OR Cover_Material = 'Glass Reinforced Cement' OR Cover_Material = 'Pitch Fiber (Orangeburg)' OR Cover_Material = 'Polypropylene' OR Cover_Material = 'Transite Pipe' OR Cover_Material = 'Vitrified Clay Pipe' OR Cover_Material = 'Wood'"
498:        cmdAccess.Execute()
499:        cmdAccess.CommandText = "UPDATE Manholes SET Frame_Material = 'Other' WHERE Frame_Material = 'Asbestos Cement' OR Frame_Material = 'Brick' OR Frame_Material = 'Corrugated Metal Pipe' OR Frame_Material = 'Clay Tile' OR Frame_Material = 'Glass Reinforced Cement' OR Frame_Material = 'Pitch Fiber (Orangeburg)' OR Frame_Material = 'Polypropylene' OR Frame_Material = 'Transite Pipe' OR Frame_Material = 'Vitrified Clay Pipe' OR Frame_Material = 'Wood'"
500:        cmdAccess.Execute()
501:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Material = 'Concrete (non-reinforced)' WHERE Cover_Material = 'Concrete Pipe (non-reinforced)' OR Cover_Material = 'Concrete segments (bolted)' OR Cover_Material = 'Concrete segments (unbolted)'"
502:        cmdAccess.Execute()
503:        cmdAccess.CommandText = "UPDATE Manholes SET Frame_Material = 'Concrete (non-reinforced)' WHERE Frame_Material = 'Concrete Pipe (non-reinforced)' OR Frame_Material = 'Concrete segments (bolted)' OR Frame_Material = 'Concrete segments (unbolted)'"
504:        cmdAccess.Execute()
505:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Material = 'Ductile Iron' WHERE Cover_Material = 'Ductile Iron Pipe'"
506:        cmdAccess.Execute()
507:        cmdAccess.CommandText = "UPDATE Manholes SET Frame_Material = 'Ductile Iron' WHERE Frame_Material = 'Ductile Iron Pipe'"
508:        cmdAccess.Execute()
509:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Material = 'Fiberglass Reinforced' WHERE Cover_Material = 'Fiberglass Reinforced Pipe'"
510:        cmdAccess.Execute()
511:        cmdAccess.CommandText = "UPDATE Manholes SET Frame_Material = 'Fiberglass Reinforced' WHERE Frame_Material = 'Fiberglass Reinforced Pipe'"
512:        cmdAccess.Execute()
513:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Material = 'Concrete (reinforced)' WHERE Cover_Material = 'Reinforced Concrete Pipe'"
514:        cmdAccess.Execute()
515:        cmdAccess.CommandText = "UPDATE Manholes SET Frame_Material = 'Concrete (reinforced)' WHERE Frame_Material = 'Reinforced Concrete Pipe'"
516:        cmdAccess.Execute()
517:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Material = 'Plastic/Steel Composite' WHERE Cover_Material = 'Reinforced Plastic Pipe (Truss Pipe)'"
518:        cmdAccess.Execute()
519:        cmdAccess.CommandText = "UPDATE Manholes SET Frame_Material = 'Plastic/Steel Composite' WHERE Frame_Material = 'Reinforced Plastic Pipe (Truss Pipe)'"
520:        cmdAccess.Execute()
521:        cmdAccess.CommandText = "UPDATE Manholes SET Cover_Material = 'Steel' WHERE Cover_Material = 'Steel Pipe'"
522:        cmdAccess.Execute()
523:        cmdAccess.CommandText = "UPDATE Manholes SET Frame_Material = 'Steel' WHERE Frame_Material = 'Steel Pipe'"
524:        cmdAccess.Execute()
525:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Cast Iron;|CAS|;Concrete (non-reinforced);|CN|;Concrete (reinforced);|CR|;Ductile Iron;|DI|;Fiberglass Reinforced;|FR|;Polyethylene;|PE|;Plastic/Steel Composite;|PSC|;Polyvinyl Chloride;|PVC|;Steel;|S|;Not Known;|XXX|;Other;|ZZZ|' WHERE (FieldName = 'Cover_Material' OR FieldName = 'Frame_Material') AND InspectionType = 1"
526:        cmdAccess.Execute()
527:        cmdAccess.CommandText = "UPDATE Manholes SET Inspection_Status = 'Descent Inspection' WHERE Inspection_Status = 'Decent Inspection'"
528:        cmdAccess.Execute()
529:        cmdAccess.CommandText = "UPDATE Manholes SET Inspection_Status = 'Traffic' WHERE Inspection_Status = 'NI Traffic'"
530:        cmdAccess.Execute()
531:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Buried or Marked;||;Descent Inspection;||;Traffic;||;No Access;||;Not Found;||;Not Opened;||;Remote Inspection;||;Surcharged/Debris;||;Surface Inspection;||' WHERE FieldName = 'Inspection_Status' AND InspectionType = 1"
532:        cmdAccess.Execute()
533:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Yes;|Y|;No;|N|;Not Known;|Z|' WHERE FieldName = 'Channel_Installed' AND InspectionType = 1"
534:        cmdAccess.Execute()
535:        cmdAccess.CommandText = "INSERT INTO FieldValues (FieldName, FieldValue, Typed_Value, InspectionType) VALUES ('InspectionLevel', 'Level 1;||;Level 2;||',  0, 1)"
536:        cmdAccess.Execute()
537:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Maintenance related;|A|;Infiltration and Inflow investigation;|B|;Post rehabilitation survey;|C|;Pre rehabilitation survey;|D|;Pre acceptance - new sewers;|E|;Routine assessment;|F|;Capital Improvement Program Assessment;|G|;Resurvey for any reason;|H|;Sewer System Evaluation Survey;|I|;Not Known;|Z|' WHERE FieldName = 'Purpose' AND InspectionType = 1"
538:        cmdAccess.Execute()

            'Corrected Default Seal_Condition values
539:        cmdAccess.CommandText = "UPDATE MHRuns SET Seal_Condition = 'Defective' WHERE Seal_Condition <> 'Sound' AND (NOT Seal_Condition IS NULL) AND (Seal_Condition <> '')"
540:        cmdAccess.Execute()
541:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Defective;|D|;Sound;|S|' WHERE FieldName = 'Seal_Condition' AND InspectionType = 16"
542:        cmdAccess.Execute()

543:        cmdAccess.CommandText = "UPDATE Manholes SET Step_Material = 'Other' WHERE Step_Material = 'Asbestos Cement' OR Step_Material = 'Concrete Pipe (non-reinforced)' OR Step_Material = 'Concrete segments (bolted)' OR Step_Material = 'Concrete segments (unbolted)' OR Step_Material = 'Clay Tile' OR Step_Material = 'Fiberglass Reinforced Pipe' OR Step_Material = 'Glass Reinforced Cement' OR Step_Material = 'Pitch Fiber (Orangeburg)' OR Step_Material = 'Plastic/Steel Composite' OR Step_Material = 'Reinforced Concrete Pipe' OR Step_Material = 'Reinforced Plastic Pipe (Truss Pipe)' OR Step_Material = 'Transite Pipe' OR Step_Material = 'Vitrified Clay Pipe' OR Step_Material = 'Wood' OR Step_Material = 'Not known'"
544:        cmdAccess.Execute()
545:        cmdAccess.CommandText = "UPDATE Manholes SET Step_Material = 'Metal' WHERE Step_Material = 'Cast Iron' OR Step_Material = 'Corrugated Metal Pipe' OR Step_Material = 'Ductile Iron Pipe' OR Step_Material = 'Steel Pipe'"
546:        cmdAccess.Execute()
547:        cmdAccess.CommandText = "UPDATE Manholes SET Step_Material = 'Plastic' WHERE Step_Material = 'Polyethylene' OR Step_Material = 'Polypropylene' OR Step_Material = 'Polyvinyl Chloride'"
548:        cmdAccess.Execute()
549:        cmdAccess.CommandText = "UPDATE FieldValues SET FieldValue = 'Brick;|B|;Metal;|M|;Other;|Z|;Plastic;|P|' WHERE FieldName = 'Step_Material' AND InspectionType = 1"
550:        cmdAccess.Execute()

            'Update the MACPVersion Variable
551:        rstTemp = New ADODB.Recordset
552:        rstTemp.Open("SELECT * FROM Variables WHERE VariableName = 'MACPMajorVersion'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
553:        If rstTemp.EOF Then
554:            rstTemp.AddNew()
555:            rstTemp.Fields("VariableName").Value = "MACPMajorVersion"
556:            rstTemp.Fields("VariableValue").Value = "6.0"
            Else
557:            rstTemp.Fields("VariableValue").Value = "6.0"
            End If
558:        rstTemp.Update()
559:        rstTemp.Close()
560:        rstTemp = Nothing

            'commit the transaction
561:        mconPT.CommitTrans()

562:        lngTrans = lngTrans - 1

        End If 'PTMACP And PTMACPVersion < 6

        'Upgrade LACP

563:    If mbolPTLACP And msngPTLACPVersion < 6 Then
            'begin the transaction
564:        lngTrans = mconPT.BeginTrans

565:        cmdAccess.CommandText = "UPDATE Details INNER JOIN Details AS B ON Details.DetailID = B.DetailID SET Details.ConditionCode = 'MGO', Details.Comment = IIF(B.Comment IS NULL, '', B.Comment + '; ') + 'Legacy Code: ' + B.ConditionCode WHERE Details.ConditionCode = 'FBEM' OR Details.ConditionCode = 'FBES'"
566:        cmdAccess.Execute()

567:        cmdAccess.CommandText = "DELETE FROM ConditionCodes WHERE ConditionCode = 'FBEM' OR ConditionCode = 'FBES'"
568:        cmdAccess.Execute()

569:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEMD', 'Fitting Mitered Bend Down', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
570:        cmdAccess.Execute()

571:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEML', 'Fitting Mitered Bend Left', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
572:        cmdAccess.Execute()

573:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEMLD', 'Fitting Mitered Bend Left Down', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
574:        cmdAccess.Execute()

575:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEMLU', 'Fitting Mitered Bend Left Up', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
576:        cmdAccess.Execute()

577:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEMR', 'Fitting Mitered Bend Right', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
578:        cmdAccess.Execute()

579:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEMRD', 'Fitting Mitered Bend Right Down', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
580:        cmdAccess.Execute()

581:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEMRU', 'Fitting Mitered Bend Right Up', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
582:        cmdAccess.Execute()

583:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBEMU', 'Fitting Mitered Bend Up', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
584:        cmdAccess.Execute()

585:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESD', 'Fitting Sweep Bend Down', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
586:        cmdAccess.Execute()

587:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESL', 'Fitting Sweep Bend Left ', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
588:        cmdAccess.Execute()

589:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESLD', 'Fitting Sweep Bend Left Down', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
590:        cmdAccess.Execute()

591:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESLU', 'Fitting Sweep Bend Left Up', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
592:        cmdAccess.Execute()

593:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESR', 'Fitting Sweep Bend Right', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
594:        cmdAccess.Execute()

595:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESRD', 'Fitting Sweep Bend Right Down', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
596:        cmdAccess.Execute()

597:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESRU', 'Fitting Sweep Bend Right Up', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
598:        cmdAccess.Execute()

599:        cmdAccess.CommandText = "INSERT INTO ConditionCodes ([ConditionCode], [Description], [Used], [Color], [Connection], [Manhole], [InspectionType], [ConditionCategory], [ModifierRequired], [Structural]) VALUES ('FBESU', 'Fitting Sweep Bend Up', -1, 0, 0, 0, 4, 'Fitting', 0, -1)"
600:        cmdAccess.Execute()

            'Add the Condition Codes to the lists
601:        rstTemp = New ADODB.Recordset
602:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KD'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
603:        If rstTemp.EOF Then
604:            rstTemp.AddNew()
605:            rstTemp.Fields("ConditionCode").Value = "KD"
606:            rstTemp.Fields("Description").Value = "Buckling Dimpling"
607:            rstTemp.Fields("Used").Value = True
608:            rstTemp.Fields("Color").Value = 0
609:            rstTemp.Fields("Connection").Value = False
610:            rstTemp.Fields("Manhole").Value = False
611:            rstTemp.Fields("InspectionType").Value = 4
612:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
613:            rstTemp.Fields("ModifierRequired").Value = False
614:            rstTemp.Fields("Structural").Value = False
            Else
615:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 4
            End If
617:        rstTemp.Update()
618:        rstTemp.Close()
619:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KI'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
620:        If rstTemp.EOF Then
621:            rstTemp.AddNew()
622:            rstTemp.Fields("ConditionCode").Value = "KI"
623:            rstTemp.Fields("Description").Value = "Inverse Curvature"
624:            rstTemp.Fields("Used").Value = True
625:            rstTemp.Fields("Color").Value = 0
626:            rstTemp.Fields("Connection").Value = False
627:            rstTemp.Fields("Manhole").Value = False
628:            rstTemp.Fields("InspectionType").Value = 4
629:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
630:            rstTemp.Fields("ModifierRequired").Value = False
631:            rstTemp.Fields("Structural").Value = False
            Else
632:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 4
            End If
634:        rstTemp.Update()
635:        rstTemp.Close()
636:        rstTemp.Open("SELECT * FROM ConditionCodes WHERE ConditionCode = 'KW'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
637:        If rstTemp.EOF Then
638:            rstTemp.AddNew()
639:            rstTemp.Fields("ConditionCode").Value = "KW"
640:            rstTemp.Fields("Description").Value = "Buckling Wall"
641:            rstTemp.Fields("Used").Value = True
642:            rstTemp.Fields("Color").Value = 0
643:            rstTemp.Fields("Connection").Value = False
644:            rstTemp.Fields("Manhole").Value = False
645:            rstTemp.Fields("InspectionType").Value = 4
646:            rstTemp.Fields("ConditionCategory").Value = "Buckling"
647:            rstTemp.Fields("ModifierRequired").Value = False
648:            rstTemp.Fields("Structural").Value = False
            Else
649:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 4
            End If
651:        rstTemp.Update()
652:        rstTemp.Close()
653:        rstTemp = Nothing

654:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN Clock_Position SMALLINT NULL"
655:        cmdAccess.Execute()
656:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN IsImperial BIT DEFAULT -1"
657:        cmdAccess.Execute()

658:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN Northing VARCHAR(50) NULL"
659:        cmdAccess.Execute()
660:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN Easting VARCHAR(50) NULL"
661:        cmdAccess.Execute()
662:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN Elevation VARCHAR(50) NULL"
663:        cmdAccess.Execute()
664:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN Coordinate_System VARCHAR(50) NULL"
665:        cmdAccess.Execute()

666:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN GPS_Accuracy VARCHAR(50) NULL"
667:        cmdAccess.Execute()
668:        rstTemp = New ADODB.Recordset
669:        rstTemp.Open("SELECT * FROM FieldValues WHERE FieldName = 'GPS_Accuracy'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
670:        If rstTemp.EOF Then
671:            rstTemp.AddNew()
672:            rstTemp.Fields("FieldName").Value = "GPS_Accuracy"
673:            rstTemp.Fields("FieldValue").Value = "Nearest Meter;||;Sub-Meter;||;Survey Level;||"
674:            rstTemp.Fields("Typed_Value").Value = False
675:            rstTemp.Fields("InspectionType").Value = 4
            Else
676:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 4
            End If
678:        rstTemp.Update()
679:        rstTemp.Close()
680:        rstTemp = Nothing

681:        cmdAccess.CommandText = "UPDATE Connections AS A INNER JOIN Connections AS B ON B.ConnectionID = A.ConnectionID Set A.Distance = IIF(B.Distance IS NULL, B.Tap_Location, B.Distance)"
682:        cmdAccess.Execute()
683:        cmdAccess.CommandText = "ALTER TABLE Connections DROP COLUMN Tap_Location"
684:        cmdAccess.Execute()
685:        cmdAccess.CommandText = "ALTER TABLE Connections DROP COLUMN Reverse_Setup"
686:        cmdAccess.Execute()

687:        cmdAccess.CommandText = "ALTER TABLE Connections ADD COLUMN Start_Manhole VARCHAR(10) NULL"
688:        cmdAccess.Execute()

689:        cmdAccess.CommandText = "UPDATE Connections AS A SET A.Start_Manhole = 'Upstream' WHERE A.ConnectionID IN (SELECT Connections.ConnectionID FROM ((Runs INNER JOIN RunsConns ON RunsConns.RunID = Runs.RunID) INNER JOIN Connections ON Connections.ConnectionID = RunsConns.ConnectionID) WHERE Connections.Measured_From = Runs.Upstream_MH)"
690:        cmdAccess.Execute()
691:        cmdAccess.CommandText = "UPDATE Connections AS A SET A.Start_Manhole = 'Downstream' WHERE A.ConnectionID IN (SELECT Connections.ConnectionID FROM ((Runs INNER JOIN RunsConns ON RunsConns.RunID = Runs.RunID) INNER JOIN Connections ON Connections.ConnectionID = RunsConns.ConnectionID) WHERE Connections.Measured_From = Runs.Downstream_MH)"
692:        cmdAccess.Execute()

693:        cmdAccess.CommandText = "ALTER TABLE Connections DROP COLUMN Measured_From"
694:        cmdAccess.Execute()
695:        cmdAccess.CommandText = "INSERT INTO FieldValues (FieldName, FieldValue, Typed_Value, InspectionType) VALUES ('Start_Manhole', 'Upstream;|U|;Downstream;|D|',  0, 4)"
696:        cmdAccess.Execute()

697:        cmdAccess.CommandText = "UPDATE Connections SET Location_Code = 'Other' WHERE Location_Code = 'Metallic Surface'"
698:        cmdAccess.Execute()

699:        cmdAccess.CommandText = "DELETE FROM FieldValues WHERE FieldName = 'Location_Code' AND InspectionType = 4"
700:        cmdAccess.Execute()
701:        rstTemp = New ADODB.Recordset
702:        rstTemp.Open("SELECT * FROM FieldValues WHERE FieldName = 'Location_Code'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
703:        If rstTemp.EOF Then
704:            rstTemp.AddNew()
705:            rstTemp.Fields("FieldName").Value = "Location_Code"
706:            rstTemp.Fields("FieldValue").Value = "Main Highway - Urban;|A|;Main Highway - Suburban/Rural;|B|;Light Highway;|C|;Easement/Right of Way;|D|;Woods;|E|;Sidewalk;|F|;Parking Lot;|G|;Alley;|H|;Ditch;|I|;Building;|J|;Creek;|K|;Railway;|L|;Airport;|M|;Yard;|Y|;Other;|Z|"
707:            rstTemp.Fields("Typed_Value").Value = False
708:            rstTemp.Fields("InspectionType").Value = 4
            Else
709:            rstTemp.Fields("InspectionType").Value = CInt(rstTemp.Fields("InspectionType").Value) Or 4
            End If
711:        rstTemp.Update()
712:        rstTemp.Close()
713:        rstTemp = Nothing

            'Allow Required Lateral Segement Reference
714:        ChangeRequirenessField("Connections", "Lateral_Segment_Reference", True, "TEXT", 35, "'INVALID'", "ConnectionID", 0, cmdAccess)

            'Update the LACPVersion Variable
715:        rstTemp = New ADODB.Recordset
716:        rstTemp.Open("SELECT * FROM Variables WHERE VariableName = 'LACPMajorVersion'", cmdAccess.ActiveConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
717:        If rstTemp.EOF Then
718:            rstTemp.AddNew()
719:            rstTemp.Fields("VariableName").Value = "LACPMajorVersion"
720:            rstTemp.Fields("VariableValue").Value = "6.0"
            Else
721:            rstTemp.Fields("VariableValue").Value = "6.0"
            End If
723:        rstTemp.Update()
724:        rstTemp.Close()
725:        rstTemp = Nothing

            'commit the transaction
727:        mconPT.CommitTrans()

728:        lngTrans = lngTrans - 1
        End If

730:    bolReturn = True

        ' Example: a database flagged only for PACP, with PACPMajorVersion 2, runs the pre-4
        ' stage. PT_NASSCOUpdate then stores 4.4, the PACP stage passes its < 6 test and stores
        ' 6.0, and MACP and LACP are skipped. In each version-6 stage, KD, KI and KW are added
        ' with that stage's InspectionType bit (PACP 2, MACP 1, LACP 4), or get the bit ORed in if
        ' they exist. So KD added by PACP as 2 becomes 2 Or 1 = 3 after the MACP stage.
        Return bolReturn

' Handler for the body. A permission error shows its message and falls through the Select to the
' rollback loop; -2147217887 cancels the pending recordset edit and resumes; anything else offers
' Abort, Retry or Ignore.
ErrorHandler:
731:    Select Case Err.Number
            ' For this code the message tells the user that the database is read-only. Afterwards
            ' the Select ends and execution reaches the rollback loop, so the current stage's
            ' transaction is undone and the function ends with False.
            Case -2147217911
732:            strMSG = "The LorriLia Library must be updated to the match the lastest changes to the NASSCO data exchange format." & vbCrLf & vbCrLf
733:            strMSG = strMSG & "The Library is currently read-only; set the Libary permissions to read/write and try again."
734:            Call MessageBox.Show(strMSG, "Permission Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' CancelUpdate discards the rstTemp row being added or edited when its Update fails
            ' with this code. Resume Next then continues with the Close that follows.
            Case -2147217887
736:            rstTemp.CancelUpdate()
737:            Resume Next
            ' Other errors restore the default cursor and ask the user. The message carries Erl(),
            ' the most recent numeric label the body reached.
            Case Else
738:            strMSG = "Error " & CStr(Err.Number) & ": " & Err.Description & vbCrLf & _
                  "in UpgradeDB." & vbCrLf & _
                  "The error occurred at line: " & CStr(Erl())
740:            System.Windows.Forms.Cursor.Current = Cursors.Default
741:            Select Case MessageBox.Show(strMSG, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    ' Abort returns False at once, without passing through the rollback loop
                    ' below.
                    Case DialogResult.Abort
                        'User chose Abort.
742:                    Return bolReturn

                    ' Retry runs the failing statement again.
                    Case DialogResult.Retry
                        'User chose Retry.
743:                    Resume

                    ' Ignore skips the failing statement and continues, so the stage can still
                    ' commit and the function can still return True.
                    Case DialogResult.Ignore
                        'User chose Ignore.
744:                    Resume Next
                End Select
        End Select

745:    Do While lngTrans > 0
746:        mconPT.RollbackTrans()
747:        lngTrans = lngTrans - 1
        Loop
748:    bolReturn = False

    End Function

    ''' <summary>
    ''' Rebuilds one column with a new type, size and nullability while keeping its data. It adds
    ''' FieldName_TEMP with the new definition, copies each row's value across (Nulls become
    ''' DefaultRequiredValue when MakeRequired is set), drops the original, and re-adds it under the
    ''' old name. It then copies the values back and drops the temporary column. Example: MH_Use,
    ''' TEXT, 15, "'INVALID'" gives ADD COLUMN [MH_Use_TEMP] TEXT(15) NOT NULL, then SET
    ''' A.[MH_Use_TEMP] = IIF(B.[MH_Use] IS NULL, 'INVALID', B.[MH_Use]). DefaultRequiredValue is
    ''' spliced in as SQL, so text needs its own quotes and numbers such as -1 need none.
    ''' </summary>
    Private Function ChangeRequirenessField(ByVal TableName As String, ByVal FieldName As String, ByVal MakeRequired As Boolean, ByVal FieldType As String, ByVal FieldSize As Integer, ByVal DefaultRequiredValue As String, ByVal IDFieldName As String, ByVal Precision As Integer, ByVal cmd As ADODB.Command) As Boolean

        ' Errors go to ErrHandler, where the dialog decides whether a failed step stops the
        ' rebuild.
        On Error GoTo ErrHandler

100:    Dim bolReturn As Boolean = False
        ' Becomes '(n)' for a positive FieldSize and stays empty otherwise, so TEXT with 50
        ' becomes TEXT(50) while SMALLINT with 0 stays bare.
        Dim strSize As String
        ' NOT NULL or NULL, used for both the temporary column and the final one so they share one
        ' definition. REAL columns don't use it: they are built through ADOX as adSingle with the
        ' given Precision and get adColNullable only when MakeRequired is False, as for
        ' Rim_to_Grade with precision 2.
        Dim strNull As String
        ' Filled only for error codes other than -2147217887, and shown in the dialog after the
        ' Select.
        Dim strMSG As String

101:    Dim adocat As ADOX.Catalog
102:    Dim adocol As ADOX.Column

103:    If MakeRequired Then
104:        strNull = "NOT NULL"
        Else
105:        strNull = "NULL"
        End If

106:    If FieldSize > 0 Then
107:        strSize = "(" & CStr(FieldSize) & ")"
        Else
108:        strSize = ""
        End If
109:    If FieldType = "REAL" Then
            'Use API Functions
110:        adocat = New ADOX.Catalog
111:        adocat.ActiveConnection = cmd.ActiveConnection

112:        adocol = New ADOX.Column
113:        adocol.Name = FieldName & "_TEMP"

114:        If MakeRequired = False Then _
                adocol.Attributes = ADOX.ColumnAttributesEnum.adColNullable

115:        adocol.Precision = Precision

116:        adocol.Type = ADOX.DataTypeEnum.adSingle
117:        adocol.ParentCatalog = adocat

118:        adocat.Tables(TableName).Columns.Append(adocol, ADOX.DataTypeEnum.adVarWChar)
119:        adocol = Nothing
120:        adocat = Nothing
        Else

            'Add Temporary Field
121:        cmd.CommandText = "ALTER TABLE [" & TableName & "] ADD COLUMN [" & FieldName & "_TEMP] " & FieldType & strSize & " " & strNull
122:        cmd.Execute()

        End If

        'Change Null Values to Default
123:    cmd.CommandText = "UPDATE [" & TableName & "] AS A INNER JOIN [" & TableName & "] AS B ON A.[" & IDFieldName & "] = B.[" & IDFieldName & "] SET A.[" & FieldName & "_TEMP] = "
124:    If MakeRequired Then
125:        cmd.CommandText = cmd.CommandText & "IIF(B.[" & FieldName & "] IS NULL, " & DefaultRequiredValue & ", B.[" & FieldName & "])"
        Else
126:        cmd.CommandText = cmd.CommandText & "B.[" & FieldName & "]"
        End If
127:    cmd.Execute()

        'Remove 'Text' Version
128:    cmd.CommandText = "ALTER TABLE [" & TableName & "] DROP COLUMN [" & FieldName & "]"
129:    cmd.Execute()

130:    If FieldType = "REAL" Then
            'Use API Functions
131:        adocat = New ADOX.Catalog
132:        adocat.ActiveConnection = cmd.ActiveConnection

133:        adocol = New ADOX.Column
134:        adocol.Name = FieldName

135:        If MakeRequired = False Then _
                adocol.Attributes = ADOX.ColumnAttributesEnum.adColNullable

136:        adocol.Precision = Precision

137:        adocol.Type = ADOX.DataTypeEnum.adSingle
138:        adocol.ParentCatalog = adocat

139:        adocat.Tables(TableName).Columns.Append(adocol, ADOX.DataTypeEnum.adVarWChar)
140:        adocol = Nothing
141:        adocat = Nothing
        Else
            'Add Field
142:        cmd.CommandText = "ALTER TABLE [" & TableName & "] ADD COLUMN [" & FieldName & "] " & FieldType & strSize & " " & strNull
143:        cmd.Execute()

        End If

        'Move Non-Null Values Back
144:    cmd.CommandText = "UPDATE [" & TableName & "] AS A INNER JOIN [" & TableName & "] AS B ON A.[" & IDFieldName & "] = B.[" & IDFieldName & "] SET A.[" & FieldName & "] = B.[" & FieldName & "_TEMP]"
145:    cmd.Execute()

        'Remove Temporary Field
146:    cmd.CommandText = "ALTER TABLE [" & TableName & "] DROP COLUMN [" & FieldName & "_TEMP]"
147:    cmd.Execute()

148:    bolReturn = True

        ' Reached after all six steps, including steps that failed with -2147217887 and were
        ' skipped. The copies are written as UPDATE A INNER JOIN B ON A.[IDFieldName] =
        ' B.[IDFieldName], so IDFieldName must name a column of TableName. UpgradeDB passes MHID,
        ' RunID, ConnectionID or the MHRuns key found by GetPrimaryKeyFieldName.
        Return bolReturn

ErrHandler:
149:    Select Case Err.Number
            ' This code is passed over without a message; Resume Next moves to the following step,
            ' so the rebuild continues.
            Case -2147217887
150:            Resume Next
            ' Any other code builds a message naming this method and Erl(), the last numeric label
            ' reached, which the dialog after End Select then shows.
            Case Else
152:            strMSG = "Error " & CStr(Err.Number) & ": " & Err.Description & vbCrLf & _
                     "in ChangeRequirednessField." & vbCrLf & _
                     "The error occurred at line: " & CStr(Erl())
        End Select
154:    System.Windows.Forms.Cursor.Current = Cursors.Default
155:    Select Case MessageBox.Show(strMSG, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            ' Abort returns False at once, and steps already run stay in effect. UpgradeDB invokes
            ' this with Call, so it ignores the result and continues with its next statement.
            Case DialogResult.Abort
                'User chose Abort.
156:            Return bolReturn

            ' Retry repeats the step that failed.
            Case DialogResult.Retry
                'User chose Retry.
157:            Resume

            ' Ignore moves on to the next step of the rebuild.
            Case DialogResult.Ignore
                'User chose Ignore.
158:            Resume Next
        End Select

159:    bolReturn = False

    End Function

    ''' <summary>
    ''' Adds a 255-character text column to Runs and records its name in Variables. The column name
    ''' is strFieldName with spaces turned into underscores and ']' removed, wrapped in brackets, so
    ''' 'Pipe Owner' gives [Pipe_Owner]. The variable is named 'PACP' followed by strCustom_Field_X,
    ''' and it stores strFieldName as given, spaces included, not the column name. Nothing here runs
    ''' inside a transaction.
    ''' </summary>
    Public Sub CustomFieldAdd(ByVal strFieldName As String, ByVal strCustom_Field_X As String)

        ' Errors from the ALTER TABLE, and from SetVariable, which has no handler of its own, come
        ' to ErrHandler here.
        On Error GoTo ErrHandler

100:    Dim cmdAccess As ADODB.Command

        ' Built from the cleaned name. Other characters, such as '[' or quotes, pass through
        ' unchanged into the bracketed identifier.
        Dim strSQL As String
        Dim strVar As String
        Dim strMSG As String
101:    Dim rstTemp As ADODB.Recordset

        'Open the active database
102:    cmdAccess = New ADODB.Command

103:    cmdAccess.ActiveConnection = mconPT

        'Add the custom field to the Runs Table
110:    strSQL = "ALTER TABLE Runs ADD COLUMN [" & Replace(Replace(strFieldName, " ", "_"), "]", "") & "] VARCHAR(255)"

112:    cmdAccess.CommandText = strSQL

114:    cmdAccess.Execute()

        'Change variable value
116:    cmdAccess = Nothing

117:    Call SetVariable("PACP" & strCustom_Field_X, strFieldName)

        ' Normal exit after the variable is written.
        Exit Sub

ErrHandler:
181:    Select Case Err.Number
            ' This code is skipped silently. Resume Next continues, so a failed ALTER still lets
            ' SetVariable record the name.
            Case -2147217887
182:            Resume Next
            ' Other codes build a message with Erl(), the last numeric label reached, shown by the
            ' dialog below.
            Case Else
184:            strMSG = "Error " & CStr(Err.Number) & ": " & Err.Description & vbCrLf & _
                  "in CustomFieldAdd." & vbCrLf & _
                  "The error occurred at line: " & CStr(Erl())
        End Select
186:    System.Windows.Forms.Cursor.Current = Cursors.Default
187:    Select Case MessageBox.Show(strMSG, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            ' Abort returns with whatever already ran left in place.
            Case DialogResult.Abort
                'User chose Abort.
                Return

            Case DialogResult.Retry
                'User chose Retry.
                Resume

            Case DialogResult.Ignore
                'User chose Ignore.
                Resume Next
            ' Any other dialog result also returns without further work.
            Case Else
                Return
        End Select

    End Sub

    ''' <summary>
    ''' Looks up a table's primary-key column through the ADOX catalog of the command's connection
    ''' and returns its name. It returns an empty string when the table has no primary key or any
    ''' step fails, and UpgradeDB uses that empty result to fall back to a fixed name.
    ''' </summary>
    Private Function GetPrimaryKeyFieldName(ByVal TableName As String, ByVal cmd As ADODB.Command) As String
        ' Any failure goes to ErrHandler, which returns strReturn as it stands: empty unless a key
        ' had already been found.
        On Error GoTo ErrHandler
        ' The empty string is the no-key result; the caller tests its length.
        Dim strReturn As String = ""
        Dim adocat As ADOX.Catalog
        Dim adokey As ADOX.Key
        Dim adotab As ADOX.Table

        adocat = New ADOX.Catalog
        ' Binding the catalog to the command's connection makes it read the schema of the database
        ' UpgradeDB is changing.
        adocat.ActiveConnection = cmd.ActiveConnection

        ' Raises an error when TableName doesn't exist, which sends control to ErrHandler with
        ' strReturn still empty.
        adotab = adocat.Tables(TableName)

        ' Keys holds primary, foreign and unique keys; only the primary one is used, and the loop
        ' stops at the first one found.
        For Each adokey In adotab.Keys
            If adokey.Type = ADOX.KeyTypeEnum.adKeyPrimary Then
                ' For a primary key over several columns, only the first column's name is
                ' returned.
                strReturn = adokey.Columns.Item(0).Name
                Exit For
            End If
        Next
        Return (strReturn)

ErrHandler:
        adocat = Nothing
        ' Same result as the normal path, with the catalog released first.
        Return (strReturn)
    End Function

    ''' <summary>
    ''' Adds two LONG columns, Reverse_Setup_ID and Sheet_Number, to Runs using its own command on
    ''' mconPT. UpgradeDB calls it only at the end of the pre-4 stage, outside any transaction.
    ''' </summary>
    Private Sub AdminFieldAdd()
        ' Errors go to ErrHandler, where -2147217887 is passed over so that a failure of the first
        ' ALTER still lets the second run.
        On Error GoTo ErrHandler

100:    Dim cmdAccess As New ADODB.Command
        Dim strSQL As String
        Dim strMSG As String

        'Open the active database
101:    cmdAccess.ActiveConnection = mconPT

        'Add a field to the Runs Table to record the Reverse Setup
102:    strSQL = "ALTER TABLE Runs ADD COLUMN Reverse_Setup_ID LONG"
103:    cmdAccess.CommandText = strSQL
104:    cmdAccess.Execute()

        'Add a field to the Runs Table to record the Sheet Number
105:    strSQL = "ALTER TABLE Runs ADD COLUMN Sheet_Number LONG"
106:    cmdAccess.CommandText = strSQL
107:    cmdAccess.Execute()

        'Release object
108:    cmdAccess = Nothing

        Exit Sub

ErrHandler:
109:    Select Case Err.Number
            Case -2147217887
110:            Resume Next
            ' Other codes build a message with Erl(), the last numeric label reached, for the
            ' dialog below.
            Case Else
112:            strMSG = "Error " & CStr(Err.Number) & ": " & Err.Description & vbCrLf & _
                              "in AdminFieldAdd." & vbCrLf & _
                              "The error occurred at line: " & CStr(Erl())
        End Select
114:    System.Windows.Forms.Cursor.Current = Cursors.Default
115:    Select Case MessageBox.Show(strMSG, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            ' Abort returns, skipping any ALTER not yet run; UpgradeDB carries on regardless,
            ' because this Sub returns nothing.
            Case DialogResult.Abort
                'User chose Abort.
116:            Return

            ' Retry repeats the ALTER that failed.
            Case DialogResult.Retry
                'User chose Retry.
117:            Resume

            ' Ignore continues with the next statement.
            Case DialogResult.Ignore
                'User chose Ignore.
118:            Resume Next
            Case Else 'Should never happen
119:            Return
        End Select

    End Sub

    ''' <summary>
    ''' Brings the system database to version 4.4 when its loaded version is below that. It adds
    ''' PressureValue, WorkOrder and Project columns to Runs, then the codes from
    ''' PT_NASSCOUpdateCodes and the Material entries from PT_NASSCOUpdateFieldValues, and finally
    ''' stores '4.4' in Variables and in msngPTPACPVersion. It does not check the PACP flag, and
    ''' none of it runs inside a transaction. The version is written even after errors, since the
    ''' handler resumes past them.
    ''' </summary>
    Private Sub PT_NASSCOUpdate()
        ' Errors here, and from SetVariable, which has no handler, come to ErrHandler. Failures
        ' inside PT_NASSCOUpdateCodes and PT_NASSCOUpdateFieldValues are caught by their own
        ' handlers.
        On Error GoTo ErrHandler

100:    Dim cmdPT As ADODB.Command
        Dim strCommand As String

101:    If msngPTPACPVersion < 4.4 Then

102:        cmdPT = New ADODB.Command
103:        cmdPT.ActiveConnection = mconPT

105:        strCommand = "ALTER TABLE Runs ADD COLUMN PressureValue SINGLE"
106:        cmdPT.CommandText = strCommand
107:        cmdPT.Execute()

109:        strCommand = "ALTER TABLE Runs ADD COLUMN WorkOrder VARCHAR(20)"
110:        cmdPT.CommandText = strCommand
111:        cmdPT.Execute()

113:        strCommand = "ALTER TABLE Runs ADD COLUMN Project VARCHAR(64)"
114:        cmdPT.CommandText = strCommand
115:        cmdPT.Execute()

121:        PT_NASSCOUpdateCodes()
122:        PT_NASSCOUpdateFieldValues()

123:        SetVariable("PACPMajorVersion", "4.4")
            ' Keeping the field in step lets UpgradeDB's later < 6 test see 4.4. A Single 4.4
            ' widened to Double is slightly above the Double literal 4.4 (about 4.4000001), so on
            ' a later run a loaded 4.4 fails the < 4.4 test and this method does nothing.
            msngPTPACPVersion = 4.4

        End If

124:    cmdPT = Nothing

        ' Normal exit, whether or not the upgrade ran.
        Exit Sub

ErrHandler:
125:    Select Case Err.Number
            ' This code is passed over silently, so a failed ALTER doesn't stop the remaining
            ' columns, codes, list entries or the version write.
            Case -2147217887
126:            Resume Next
            ' Other errors show a message and also resume after the failing statement, so the
            ' method keeps going to its end.
            Case Else
128:            MsgBox("Error " & CStr(Err.Number) & ".  " & Err.Description & vbCrLf & "in PACPExportGrade.clsPTPACPUpgrade.PT_NASSCOUpdate at line " & CStr(Erl()), MsgBoxStyle.OkOnly)
130:            Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Edits ConditionCategories and ConditionCodes, opened by table name, through one keyset,
    ''' pessimistic recordset. It adds the Grout category and 20 codes: 17 with InspectionType 7,
    ''' and TR, TRD and TRI with 3. It then uses Find to set the category and Structural on IS,
    ''' ISSRL, LFDL and LFPH, and to set InspectionType to 2 on twelve TF and TS codes. 7 holds the
    ''' bits 1, 2 and 4 that UpgradeDB ORs in, and 3 holds 1 and 2. The TF and TS updates assign 2
    ''' outright, so a stored 3 becomes 2.
    ''' </summary>
    Private Sub PT_NASSCOUpdateCodes()
        ' Each Find starts from the first row (adBookmarkFirst), so the lookups don't depend on
        ' where the previous one stopped. When a code is missing, Find leaves the recordset at
        ' EOF, and the field assignment that follows raises an error that lands in ErrHandler.
        On Error GoTo ErrHandler

100:    Dim rstTemp As ADODB.Recordset

101:    rstTemp = New ADODB.Recordset

102:    rstTemp.Open("ConditionCategories", mconPT, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)

104:    rstTemp.AddNew()

106:    rstTemp.Fields("ConditionCategory").Value = "Grout"
107:    rstTemp.Fields("Print").Value = True

108:    rstTemp.Update()

110:    rstTemp.Close()

112:    rstTemp.Open("ConditionCodes", mconPT, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)

114:    rstTemp.AddNew()

116:    rstTemp.Fields("ConditionCode").Value = "CH2"

118:    rstTemp.Fields("Description").Value = "Crack Longitudinal Hinge, 2"

120:    rstTemp.Fields("InspectionType").Value = 7

122:    rstTemp.Fields("ConditionCategory").Value = "Crack"
123:    rstTemp.Fields("Structural").Value = False

124:    rstTemp.Update()

126:    rstTemp.AddNew()

128:    rstTemp.Fields("ConditionCode").Value = "CH3"

130:    rstTemp.Fields("Description").Value = "Crack Longitudinal Hinge, 3"

132:    rstTemp.Fields("InspectionType").Value = 7

134:    rstTemp.Fields("ConditionCategory").Value = "Crack"
135:    rstTemp.Fields("Structural").Value = False

136:    rstTemp.Update()

138:    rstTemp.AddNew()

140:    rstTemp.Fields("ConditionCode").Value = "CH4"

142:    rstTemp.Fields("Description").Value = "Crack Longitudinal Hinge, 4"

144:    rstTemp.Fields("InspectionType").Value = 7

146:    rstTemp.Fields("ConditionCategory").Value = "Crack"
147:    rstTemp.Fields("Structural").Value = False

148:    rstTemp.Update()

150:    rstTemp.AddNew()

152:    rstTemp.Fields("ConditionCode").Value = "FH2"

154:    rstTemp.Fields("Description").Value = "Fracture Longitudinal Hinge, 2"

156:    rstTemp.Fields("InspectionType").Value = 7

158:    rstTemp.Fields("ConditionCategory").Value = "Fracture"
159:    rstTemp.Fields("Structural").Value = False

160:    rstTemp.Update()

162:    rstTemp.AddNew()

164:    rstTemp.Fields("ConditionCode").Value = "FH3"

166:    rstTemp.Fields("Description").Value = "Fracture Longitudinal Hinge, 3"

168:    rstTemp.Fields("InspectionType").Value = 7

170:    rstTemp.Fields("ConditionCategory").Value = "Fracture"
171:    rstTemp.Fields("Structural").Value = False

172:    rstTemp.Update()

174:    rstTemp.AddNew()

176:    rstTemp.Fields("ConditionCode").Value = "FH4"

178:    rstTemp.Fields("Description").Value = "Fracture Longitudinal Hinge, 4"

180:    rstTemp.Fields("InspectionType").Value = 7

182:    rstTemp.Fields("ConditionCategory").Value = "Fracture"
183:    rstTemp.Fields("Structural").Value = False

184:    rstTemp.Update()

186:    rstTemp.AddNew()

188:    rstTemp.Fields("ConditionCode").Value = "GRT"

190:    rstTemp.Fields("Description").Value = "Grout done at Location"

192:    rstTemp.Fields("InspectionType").Value = 7

194:    rstTemp.Fields("ConditionCategory").Value = "Grout"
195:    rstTemp.Fields("Structural").Value = False

196:    rstTemp.Update()


198:    rstTemp.AddNew()

200:    rstTemp.Fields("ConditionCode").Value = "GTFJ"

202:    rstTemp.Fields("Description").Value = "Grout Air Test Fail Joint"

204:    rstTemp.Fields("InspectionType").Value = 7

206:    rstTemp.Fields("ConditionCategory").Value = "Grout"
207:    rstTemp.Fields("Structural").Value = False

208:    rstTemp.Update()

210:    rstTemp.AddNew()

212:    rstTemp.Fields("ConditionCode").Value = "GTFL"

214:    rstTemp.Fields("Description").Value = "Grout Air Test Fail Lateral"

216:    rstTemp.Fields("InspectionType").Value = 7

218:    rstTemp.Fields("ConditionCategory").Value = "Grout"
219:    rstTemp.Fields("Structural").Value = False

220:    rstTemp.Update()

222:    rstTemp.AddNew()

224:    rstTemp.Fields("ConditionCode").Value = "GTPJ"

226:    rstTemp.Fields("Description").Value = "Grout Air Test Pass Joint"

228:    rstTemp.Fields("InspectionType").Value = 7

230:    rstTemp.Fields("ConditionCategory").Value = "Grout"
231:    rstTemp.Fields("Structural").Value = False

232:    rstTemp.Update()

234:    rstTemp.AddNew()

236:    rstTemp.Fields("ConditionCode").Value = "GTPL"

238:    rstTemp.Fields("Description").Value = "Grout Air Test Pass Lateral"

240:    rstTemp.Fields("InspectionType").Value = 7

242:    rstTemp.Fields("ConditionCategory").Value = "Grout"
243:    rstTemp.Fields("Structural").Value = False

244:    rstTemp.Update()

246:    rstTemp.AddNew()

248:    rstTemp.Fields("ConditionCode").Value = "GTUJ"

250:    rstTemp.Fields("Description").Value = "Grout Air Test Unable Joint"

252:    rstTemp.Fields("InspectionType").Value = 7

254:    rstTemp.Fields("ConditionCategory").Value = "Grout"
255:    rstTemp.Fields("Structural").Value = False

256:    rstTemp.Update()

258:    rstTemp.AddNew()

260:    rstTemp.Fields("ConditionCode").Value = "GTUL"

262:    rstTemp.Fields("Description").Value = "Grout Air Test Unable Lateral"

264:    rstTemp.Fields("InspectionType").Value = 7

266:    rstTemp.Fields("ConditionCategory").Value = "Grout"
267:    rstTemp.Fields("Structural").Value = False

268:    rstTemp.Update()

270:    rstTemp.AddNew()

272:    rstTemp.Fields("ConditionCode").Value = "LFAS"

274:    rstTemp.Fields("Description").Value = "Lining Failure Annular Space"

276:    rstTemp.Fields("InspectionType").Value = 7

278:    rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
279:    rstTemp.Fields("Structural").Value = False

280:    rstTemp.Update()

282:    rstTemp.AddNew()

284:    rstTemp.Fields("ConditionCode").Value = "LFBU"

286:    rstTemp.Fields("Description").Value = "Lining Failure Bulges"

288:    rstTemp.Fields("InspectionType").Value = 7

290:    rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
291:    rstTemp.Fields("Structural").Value = False
292:    rstTemp.Update()

294:    rstTemp.AddNew()

296:    rstTemp.Fields("ConditionCode").Value = "LFDC"

298:    rstTemp.Fields("Description").Value = "Lining Failure Discoloration"

300:    rstTemp.Fields("InspectionType").Value = 7

302:    rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
303:    rstTemp.Fields("Structural").Value = False

304:    rstTemp.Update()

306:    rstTemp.AddNew()

308:    rstTemp.Fields("ConditionCode").Value = "LFRS"

310:    rstTemp.Fields("Description").Value = "Lining Failure Resin Slug"

312:    rstTemp.Fields("InspectionType").Value = 7

314:    rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
315:    rstTemp.Fields("Structural").Value = False

316:    rstTemp.Update()

318:    rstTemp.AddNew()

320:    rstTemp.Fields("ConditionCode").Value = "TR"

322:    rstTemp.Fields("Description").Value = "Tap Rehabilitated"

324:    rstTemp.Fields("InspectionType").Value = 3

326:    rstTemp.Fields("ConditionCategory").Value = "Tap"
327:    rstTemp.Fields("Structural").Value = False
328:    rstTemp.Update()

330:    rstTemp.AddNew()

332:    rstTemp.Fields("ConditionCode").Value = "TRD"

334:    rstTemp.Fields("Description").Value = "Tap Rehabilitated Defective"

336:    rstTemp.Fields("InspectionType").Value = 3

338:    rstTemp.Fields("ConditionCategory").Value = "Tap"
339:    rstTemp.Fields("Structural").Value = False

340:    rstTemp.Update()

342:    rstTemp.AddNew()

344:    rstTemp.Fields("ConditionCode").Value = "TRI"

346:    rstTemp.Fields("Description").Value = "Tap Rehabilitated Intruding"

348:    rstTemp.Fields("InspectionType").Value = 3

350:    rstTemp.Fields("ConditionCategory").Value = "Tap"
351:    rstTemp.Fields("Structural").Value = False

352:    rstTemp.Update()

        'Change the IS Condition Code Category
354:    rstTemp.Find("ConditionCode='IS'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

356:    rstTemp.Fields("ConditionCategory").Value = "Infiltration"
357:    rstTemp.Fields("Structural").Value = False
358:    rstTemp.Update()

        'Change the ISSRL Condition Code Category
360:    rstTemp.Find("ConditionCode='ISSRL'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

362:    rstTemp.Fields("ConditionCategory").Value = "Intruding Seal Material"
363:    rstTemp.Fields("Structural").Value = False
364:    rstTemp.Update()

        'Change the LFDL Condition Code Category
366:    rstTemp.Find("ConditionCode='LFDL'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

368:    rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
369:    rstTemp.Fields("Structural").Value = False
370:    rstTemp.Update()

        'Change the LFPH Condition Code Category
372:    rstTemp.Find("ConditionCode='LFPH'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

374:    rstTemp.Fields("ConditionCategory").Value = "Lining Failure"
375:    rstTemp.Fields("Structural").Value = False

376:    rstTemp.Update()

        'Allow Tapping to be recorded in the Tap Categories
378:    rstTemp.Find("ConditionCode='TF'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

380:    rstTemp.Fields("InspectionType").Value = 2

382:    rstTemp.Update()

384:    rstTemp.Find("ConditionCode='TFB'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

386:    rstTemp.Fields("InspectionType").Value = 2

388:    rstTemp.Update()

390:    rstTemp.Find("ConditionCode='TFA'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

392:    rstTemp.Fields("InspectionType").Value = 2

394:    rstTemp.Update()

396:    rstTemp.Find("ConditionCode='TFC'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

398:    rstTemp.Fields("InspectionType").Value = 2

400:    rstTemp.Update()

402:    rstTemp.Find("ConditionCode='TFD'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

404:    rstTemp.Fields("InspectionType").Value = 2

406:    rstTemp.Update()

408:    rstTemp.Find("ConditionCode='TFI'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

410:    rstTemp.Fields("InspectionType").Value = 2

412:    rstTemp.Update()

414:    rstTemp.Find("ConditionCode='TS'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

416:    rstTemp.Fields("InspectionType").Value = 2

418:    rstTemp.Update()

420:    rstTemp.Find("ConditionCode='TSB'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

422:    rstTemp.Fields("InspectionType").Value = 2

424:    rstTemp.Update()

426:    rstTemp.Find("ConditionCode='TSA'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

428:    rstTemp.Fields("InspectionType").Value = 2

430:    rstTemp.Update()

432:    rstTemp.Find("ConditionCode='TSC'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

434:    rstTemp.Fields("InspectionType").Value = 2

436:    rstTemp.Update()

438:    rstTemp.Find("ConditionCode='TSD'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

440:    rstTemp.Fields("InspectionType").Value = 2

442:    rstTemp.Update()

444:    rstTemp.Find("ConditionCode='TSI'", , ADODB.SearchDirectionEnum.adSearchForward, ADODB.BookmarkEnum.adBookmarkFirst)

446:    rstTemp.Fields("InspectionType").Value = 2

448:    rstTemp.Update()

450:    rstTemp.Close()

        ' Normal exit after the recordset is closed.
        Exit Sub

ErrHandler:
451:    Select Case Err.Number
            ' For this code, the pending row or edit is cancelled so the next AddNew or Find
            ' starts from a clean state, and execution resumes after the failing statement.
            Case -2147217887
452:            rstTemp.CancelUpdate()
453:            Resume Next
            ' Other errors show a message and resume too. A missing code therefore produces a
            ' message for each failing assignment and Update, and then the next Find carries on.
            Case Else
456:            MsgBox("Error " & CStr(Err.Number) & ".  " & Err.Description & vbCrLf & "in PACPExportGrade.clsPTPACPUpgrade.PT_NASSCOUpdateCodes at line " & CStr(Erl()), MsgBoxStyle.OkOnly)
458:            Resume Next
        End Select
    End Sub
    ''' <summary>
    ''' Writes one Variables row, inserting it when no row has that name and otherwise overwriting
    ''' the first match. Single quotes in the name are doubled for the WHERE clause only, so a name
    ''' A'B is queried as 'A''B' but stored as given. There is no handler here, so an error goes to
    ''' the On Error handler of the caller, PT_NASSCOUpdate or CustomFieldAdd.
    ''' </summary>
    Private Sub SetVariable(ByVal strVariableName As String, ByVal strVariableValue As String)
        Dim rstTemp As ADODB.Recordset

        Dim strSQL As String
        strSQL = "SELECT * FROM Variables WHERE VariableName = '" & Replace(strVariableName, "'", "''") & "'"
        rstTemp = New ADODB.Recordset
        ' A keyset, pessimistic cursor lets the row be added or edited in place.
        rstTemp.Open(strSQL, mconPT, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)

        ' EOF straight after Open means no row has this name.
        If rstTemp.EOF Then
            rstTemp.AddNew()

            rstTemp.Fields("VariableName").Value = strVariableName
            rstTemp.Fields("VariableValue").Value = strVariableValue

            rstTemp.Update()
        Else
            ' VariableName is written back unchanged. If several rows share the name, only the
            ' first is updated.
            rstTemp.Fields("VariableName").Value = strVariableName
            rstTemp.Fields("VariableValue").Value = strVariableValue

            rstTemp.Update()
        End If

        ' The recordset is closed after the single Update, so nothing stays locked on mconPT.
        rstTemp.Close()

        rstTemp = Nothing
    End Sub
End Class
End Namespace
