' Upgrades a Jet inspection database to version 6 of the PACP, MACP and LACP standards, and adds
' user-defined columns to Runs. Assigning LorriLiaPACPDB opens mconPT and loads the standard flags
' and stored versions from Variables. PACPExchangeDB separately reads an exchange file's
' PACP_Version. UpgradeDB then runs, in order, the pre-4 PACP additions, PT_NASSCOUpdate with its
' code and pick-list helpers, and one transaction per standard, all on mconPT. The stages share
' the loaded flags and versions, and PT_NASSCOUpdate and each block record their new version in
' Variables. CustomFieldAdd works alone on the same connection.
Option Explicit On
Imports ADODB
Imports ADOX
Namespace PT.LorriLia
    Partial Public Class PTPACPUpgrade
        ''' <summary>
        ''' Connection to the inspection database, opened read/write by LorriLiaPACPDB. Every
        ''' upgrade and custom-field method works through it, so LorriLiaPACPDB must be assigned
        ''' first.
        ''' </summary>
        Private mconPT As Connection
        ''' <summary>
        ''' Connection to the exchange database, opened read-only by PACPExchangeDB and used only to
        ''' read PACP_Version.
        ''' </summary>
        Private mconPACP As Connection
        ''' <summary>
        ''' Set by DBVersionGet from the exchange database; 2.0 when its PACP_Version table is
        ''' absent.
        ''' </summary>
        Private msngPACPMajorVersion As Single
        ''' <summary>
        ''' Loaded from Variables.PACPMajorVersion, or 2.0 when the row is missing. UpgradeDB
        ''' compares it against 4, 4.4 and 6. PT_NASSCOUpdate raises it to 4.4 in memory, but the
        ''' 6.0 written by UpgradeDB goes only to the table.
        ''' </summary>
        Private msngPTPACPVersion As Single   'Version of PTPACP table
        ''' <summary>
        ''' Loaded from Variables.LACPMajorVersion, or 0 when that row is missing. UpgradeDB's LACP
        ''' block runs while it is below 6. The 6.0 that the block stores goes to the table only, so
        ''' this field keeps its old value until LorriLiaPACPDB is assigned again.
        ''' </summary>
        Private msngPTLACPVersion As Single    'Version of PTLACP table
        ''' <summary>
        ''' Loaded from Variables.MACPMajorVersion, with 0 as the default. UpgradeDB runs its MACP
        ''' block only while this is below 6: a stored 5.4 runs it and 6.0 skips it. The block's own
        ''' 6.0 write does not update this field.
        ''' </summary>
        Private msngPTMACPVersion As Single   'Version of PTMACP table
        ''' <summary>
        ''' These three flags are False when their Variables row is missing, or when its value is
        ''' Null or does not convert to Boolean.
        ''' </summary>
        Private mbolPTPACP As Boolean           'Does the LorriLia database use PACP
        ''' <summary>
        ''' Gates UpgradeDB's MACP block together with msngPTMACPVersion. With this False the
        ''' Manholes and MHRuns changes never run, even for a database whose MACP version is 0.
        ''' </summary>
        Private mbolPTMACP As Boolean
        ''' <summary>
        ''' Gates the LACP block, the last stage UpgradeDB runs. False leaves the Connections table
        ''' and the lateral codes untouched, whatever msngPTLACPVersion holds.
        ''' </summary>
        Private mbolPTLACP As Boolean

        ''' <summary>
        ''' Returns the PACP version read by LorriLiaPACPDB, or 4.4 once PT_NASSCOUpdate has run. A
        ''' completed UpgradeDB does not raise it to 6.
        ''' </summary>
        Public ReadOnly Property PTNASSCOVersion() As Single
            Get
                ' Before LorriLiaPACPDB has been assigned this returns 0, the default of an
                ' unassigned Single, not the 2.0 used for a missing Variables row.
                PTNASSCOVersion = msngPTPACPVersion
            End Get
        End Property

        ''' <summary>
        ''' Opens the inspection database at the path in Value, then loads the three standard flags
        ''' and versions from Variables. Each assignment opens a new connection. There is no error
        ''' handler outside the guarded reads, so a file that will not open, or a missing Variables
        ''' table, raises to the caller.
        ''' </summary>
        Public WriteOnly Property LorriLiaPACPDB() As String
            Set(ByVal Value As String)
                ' One variable serves all six Variables lookups. Each lookup gets a new Recordset
                ' object and closes it before the next, so only one lookup is open on mconPT at a
                ' time.
                Dim rs As Recordset
                Dim strSQL As String
                ' A second assignment closes the earlier connection before replacing it, so the
                ' object always works on the file assigned last. Only a State exactly equal to
                ' adStateOpen triggers the Close; an object in any other state is simply replaced.
                If mconPT IsNot Nothing AndAlso mconPT.State = ObjectStateEnum.adStateOpen Then mconPT.Close()
                mconPT = New Connection
                With mconPT
                    ' The Jet 4.0 OLE DB provider opens Access .mdb files; both connections in
                    ' this class use it.
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    ' Value is placed after Data Source= unchanged, so the whole assigned text is
                    ' taken as the file path.
                    .ConnectionString = "Data Source=" & Value
                    ' Write access is needed because UpgradeDB, PT_NASSCOUpdate, CustomFieldAdd
                    ' and SetVariable all change this database through mconPT.
                    .Mode = ConnectModeEnum.adModeReadWrite
                    ' This Jet-specific property exists in Properties only after Provider has been
                    ' set, so it must come after the Provider assignment and before Open.
                    .Properties("Jet OLEDB:Database Password").Value = "<DB_PASSWORD>"
                    ' When Open raises, mconPT already refers to the new, unopened connection. The
                    ' flags and versions still hold whatever an earlier assignment loaded, or
                    ' their defaults on a new instance.
                    .Open()
                End With
                'Are PACP records called out for this database?
                strSQL = "SELECT * FROM Variables WHERE VariableName = 'PACP'"
                rs = New Recordset
                ' The row is found by exact VariableName. If several rows carry the same name,
                ' only the first one returned is read, here and in the five lookups below.
                rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                ' A static cursor gives an exact RecordCount rather than -1.
                If rs.RecordCount > 0 Then
                    ' Preset to False so that a failed conversion under Resume Next leaves the
                    ' flag off, not at a value from an earlier assignment.
                    mbolPTPACP = False
                    ' Resume Next covers only the single read; GoTo 0 restores normal raising for
                    ' the rest of the property.
                    On Error Resume Next
                    ' The Variant is converted to Boolean on assignment. Zero gives False, any
                    ' other number gives True, and the texts True and False convert by name. Null,
                    ' or text that is neither numeric nor True/False, raises, and Resume Next
                    ' swallows the error.
                    mbolPTPACP = rs.Fields("VariableValue").Value
                    On Error GoTo 0
                Else
                    ' Without a PACP row the database is treated as not using PACP, so UpgradeDB
                    ' skips both the pre-4 stage and the version-6 PACP block. Of the PACP stages,
                    ' only PT_NASSCOUpdate can still run.
                    mbolPTPACP = False
                End If
                rs.Close()
                'Are MACP records called out for this database?
                strSQL = "SELECT * FROM Variables WHERE VariableName = 'MACP'"
                rs = New Recordset
                rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                ' This repeats the guarded read of the PACP flag for MACP. The flag and the MACP
                ' version below are read independently, so a database can carry a version row with
                ' the flag off. In that case the MACP block still does not run.
                If rs.RecordCount > 0 Then
                    mbolPTMACP = False
                    On Error Resume Next
                    mbolPTMACP = rs.Fields("VariableValue").Value
                    On Error GoTo 0
                Else
                    mbolPTMACP = False
                End If
                rs.Close()
                'Are LACP records called out for this database?
                strSQL = "SELECT * FROM Variables WHERE VariableName = 'LACP'"
                rs = New Recordset
                rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                ' LACP uses the same guarded read. A row whose value fails to convert leaves LACP
                ' off instead of stopping the property.
                If rs.RecordCount > 0 Then
                    mbolPTLACP = False
                    On Error Resume Next
                    mbolPTLACP = rs.Fields("VariableValue").Value
                    On Error GoTo 0
                Else
                    mbolPTLACP = False
                End If
                rs.Close()

                'Get PACP Major Version number used by this database
                strSQL = "SELECT * FROM Variables WHERE VariableName = 'PACPMajorVersion'"
                rs = New Recordset
                rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                ' The stored PACP version drives three tests in UpgradeDB. Below 4 with the flag
                ' set runs the pre-4 stage, below 4.4 runs PT_NASSCOUpdate whatever the flag, and
                ' below 6 with the flag set runs the PACP block. For example, a stored 4.0 with
                ' the flag set skips the pre-4 stage and runs the other two, while 4.4 runs only
                ' the PACP block.
                If rs.RecordCount > 0 Then
                    ' Unguarded read: a Null or non-numeric VariableValue raises to the caller.
                    ' Stored text such as "6.0" converts to 6.
                    msngPTPACPVersion = rs.Fields("VariableValue").Value
                Else
                    ' With no row the database counts as the oldest PACP version. With the PACP
                    ' flag set, the pre-4, 4.4 and 6 stages all run; the 4.4 stage runs even
                    ' without the flag.
                    msngPTPACPVersion = 2.0            'set to default value
                End If
                rs.Close()

                'Get MACP Major Version number used by this database
                strSQL = "SELECT * FROM Variables WHERE VariableName = 'MACPMajorVersion'"
                rs = New Recordset
                rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                If rs.RecordCount > 0 Then
                    ' This read is unguarded, like the PACP version. A Null or non-numeric value
                    ' raises out of the property after mconPT, the three flags and the PACP
                    ' version are already set, and the LACP version keeps its earlier value.
                    msngPTMACPVersion = rs.Fields("VariableValue").Value
                Else
                    ' 0 makes a database flagged for MACP with no version row get the full MACP
                    ' upgrade; LACP below uses the same default.
                    msngPTMACPVersion = 0           'set to default value
                End If
                rs.Close()

                'Get LACP Major Version number used by this database
                strSQL = "SELECT * FROM Variables WHERE VariableName = 'LACPMajorVersion'"
                rs = New Recordset
                rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
                If rs.RecordCount > 0 Then
                    ' A stored value of 6 or more suppresses the LACP block even with the flag
                    ' set. For example, "5.4" gives 5.4 and runs the block, while "6.0" gives 6
                    ' and skips it.
                    msngPTLACPVersion = rs.Fields("VariableValue").Value
                Else
                    msngPTLACPVersion = 0            'set to default value
                End If
                rs.Close()
                ' Only the last Recordset reference is dropped. mconPT stays open for UpgradeDB,
                ' CustomFieldAdd and the other methods that use it.
                rs = Nothing
            End Set
        End Property

        ''' <summary>
        ''' Parameterised write-only property. The path comes from strDB and the assigned Value is
        ''' ignored, so callers write PACPExchangeDB(path) = anything.
        ''' </summary>
        Public WriteOnly Property PACPExchangeDB(ByVal strDB As String) As Object
            Set(ByVal Value As Object)
                ' An error while creating or opening the connection jumps to ErrHandler.
                ' DBVersionGet has its own handler, so errors raised inside it are dealt with
                ' there and do not come back here.
                On Error GoTo ErrHandler
                ' Each assignment replaces the exchange connection with a new object; unlike
                ' LorriLiaPACPDB, no earlier exchange connection is closed first.
                mconPACP = New Connection
                With mconPACP
                    ' No Jet database password property is set for the exchange file, unlike the
                    ' inspection database.
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    ' strDB is placed after Data Source= as given, so the key passed in the
                    ' property's parentheses is the whole file path.
                    .ConnectionString = "Data Source=" & strDB
                    ' The exchange file is only queried here, never written.
                    .Mode = ConnectModeEnum.adModeRead
                    ' When Open fails with any code other than the generic one, the handler shows
                    ' the message and resumes after Open. DBVersionGet then runs against an
                    ' unopened connection, and its own handler deals with the error that follows.
                    .Open()
                End With
                ' Reached after a successful Open. It is also reached after an Open error other
                ' than -2147467259, once that error's message has been shown.
                Call DBVersionGet()
                ' Keeps the success path out of ErrHandler. Without it, the Select would run with
                ' Err.Number 0, fall to Case Else and show an error box.
                Exit Property

ErrHandler:
                Select Case Err.Number
                    ' Ends the property silently. DBVersionGet does not run, so
                    ' msngPACPMajorVersion keeps its previous value (0 on a new instance). This is
                    ' the generic provider failure code, so any open failure reported with it
                    ' takes this silent path.
                    Case -2147467259 ' file not found
                    Case Else
                        ' Erl gives 0 here, because no statement in this property carries a
                        ' numeric line label. The methods that do have labels report the last
                        ' label reached.
                        MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in " _
                            & "PACPExportGrade.clsPTPACPUpgrade.PACPExchangeDB at line " _
                            & Erl())
                        ' After the message, execution continues at the statement after the
                        ' failing one.
                        Resume Next
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Reads the major version from the last row of PACP_Version. There is no ORDER BY, so
        ''' "last" is the last row Jet returns. Val reads the leading number with "." as the decimal
        ''' point whatever the locale: "6.0" gives 6, "4.4 draft" gives 4.4, and text with no
        ''' leading number gives 0.
        ''' </summary>
        Private Sub DBVersionGet()
            ' Called from PACPExchangeDB after mconPACP has been opened, or after its Open error
            ' has been shown.
            On Error GoTo ErrHandler
            Dim strSQL As String
            Dim rs As Recordset

            ' Every row and column is fetched, but only the Version field of the final row
            ' returned is read.
            strSQL = "SELECT * FROM PACP_Version"
            rs = New Recordset
            ' A static cursor gives a scrollable recordset for MoveLast. An empty PACP_Version
            ' table makes MoveLast raise because there is no row to move to. That error goes to
            ' Case Else, so the user sees a message and the stored major version is not changed.
            rs.Open(strSQL, mconPACP, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

103:        rs.MoveLast()
104:        msngPACPMajorVersion = Val(rs.Fields("Version").Value) 'PACP standard, major
105:        rs.Close()
106:        rs = Nothing

            ' Keeps the success path from falling into the handler below.
            Exit Sub
' Erl in the message below reports the label of the last labelled statement run, for example 103
' when MoveLast fails or 104 when Version cannot be read. A failure in rs.Open reports 0, because
' no label has been passed by then.
ErrHandler:
107:        Select Case Err.Number
                ' Exchange files without a PACP_Version table are treated as version 2.0.
                Case -2147217865 ' table not found
108:                msngPACPMajorVersion = 2.0
109:                Exit Sub
                ' Other errors are shown and resumed at the next statement, so
                ' msngPACPMajorVersion can keep an earlier value.
                Case Else
110:                MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in " _
                        & "PACPExportGrade.clsPACPValidate.DBVersionGet at line " _
                        & Erl())
111:                Resume Next
112:        End Select
        End Sub

        ''' <summary>
        ''' Inserts the PCCP and SB entries into the single Material pick-list row. Each entry has
        ''' the form "Description;|Code|;", and a new entry is spliced in right after an anchor
        ''' entry. For example, "...Polyvinyl Chloride;|PVC|;..." becomes "...Polyvinyl
        ''' Chloride;|PVC|;Pre-stressed Concrete Cylinder Pipe;|PCCP|;...".
        ''' </summary>
        Private Sub PT_NASSCOUpdateFieldValues()
            On Error GoTo ErrHandler
            ' rsPT is declared without New and assigned by the first statement, so it refers to an
            ' object by the time any later statement can fail and the handler tests its State.
            Dim rsPT As Recordset
            Dim strPTSQL As String
            ' The InStr test keeps a rerun from adding a second copy. The anchor ends in ";", so
            ' an anchor that is the last entry (written without a trailing ";") is not matched. In
            ' that case Replace changes nothing and the unchanged list is written back.
            Dim strPTList As String
            ' The PCCP step updates strPTList in memory before the SB step runs, so the SB test
            ' and its Replace work on the list that already includes PCCP. Each step writes the
            ' whole list back with its own Update. Replace changes every occurrence of the anchor,
            ' so an anchor that appears twice receives the new entry twice. Only the first
            ' Material row is read and written if several exist.
            Dim strStatementBold As String

100:        rsPT = New Recordset
102:        strPTSQL = "SELECT * FROM FieldValues WHERE FieldName = 'Material'"
104:        rsPT.Open(strPTSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
106:        strPTList = rsPT.Fields("FieldValue").Value

            'PCCP
108:        strStatementBold = "Pre-stressed Concrete Cylinder Pipe;|PCCP|;"
110:        If InStr(strPTList, strStatementBold) = 0 Then
112:            strPTList = Replace(strPTList, "Polyvinyl Chloride;|PVC|;", _
                    "Polyvinyl Chloride;|PVC|;" & strStatementBold)
114:            rsPT.Fields("FieldValue").Value = strPTList
116:            rsPT.Update()
            End If

            'SB
118:        strStatementBold = "Segmented Block;|SB|;"
120:        If InStr(strPTList, strStatementBold) = 0 Then
122:            strPTList = Replace(strPTList, "Reinforced Plastic Pipe (Truss Pipe);|RPM|;", _
                    "Reinforced Plastic Pipe (Truss Pipe);|RPM|;" & strStatementBold)
124:            rsPT.Fields("FieldValue").Value = strPTList
126:            rsPT.Update()
            End If

128:        rsPT.Close()

            ' Keeps the success path out of the handler. The Material recordset has already been
            ' closed above.
            Exit Sub
ErrHandler:
            Select Case Err.Number
                ' Error 3021 (no current record) is raised when FieldValues has no Material row;
                ' the list is then left untouched and the user is told.
                Case 3021 'empty field presented
                    MsgBox("The pre-defined PACP Materials list is not properly defined for this " _
                    & "database.  Contact Northbay Pipe Software for assistance.", _
                    MsgBoxStyle.Exclamation, "PACP Template Error")
                    ' A 3021 arises after Open has succeeded, so the recordset is normally open at
                    ' this point. The State test still keeps Close from raising a second error
                    ' inside the handler if it is not.
                    If rsPT.State = ObjectStateEnum.adStateOpen Then rsPT.Close()
                    Exit Sub
                Case Else
                    ' Erl reports the numeric label last reached, for example 106 when FieldValue
                    ' cannot be read or 116 when the PCCP Update fails.
                    MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in " _
                        & "PACPExportGrade.clsPTPACPUpgrade.PT_NASSSCOUpdateFieldValues at line " _
                        & Erl())
                    ' Other errors are shown, and execution resumes at the next statement.
                    Resume Next
            End Select
        End Sub

        ''' <summary>
        ''' Brings the inspection database up to version 6 in a fixed order. The order is the pre-4
        ''' PACP changes, then PT_NASSCOUpdate, then one block each for PACP, MACP and LACP. A block
        ''' runs only when its flag is True and its stored version is below 6. Each block writes
        ''' "6.0" to Variables before it commits.
        ''' </summary>
        Public Function UpgradeDB() As Boolean
            ' Because the handler cancels a duplicate and resumes, a pre-4 condition code that
            ' already exists is skipped and the next AddNew carries on. Rerunning the pre-4 stage
            ' therefore leaves existing ConditionCodes rows as they were and adds only the missing
            ' ones.
            On Error GoTo ErrHandler
100:        Dim cmdUpgrade As Command
            ' Holds the nesting level returned by BeginTrans (1 here) while a block is open, and
            ' is brought back to 0 after that block commits. The handler rolls back that many
            ' levels.
            Dim lngUpgrade As Long
            ' Declared As New so it exists for the pre-4 block. Once set to Nothing it stays
            ' Nothing until the next New Recordset, which is why the handler tests it.
            Dim rsAdmin As New Recordset
101:        Dim strSQL As String
            ' Holds each new pick list in the pre-4 stage. Weather and Location_Code are rebuilt
            ' in full, while Shape and Sewer_Use get a single rename through Replace. That rename
            ' matches only an entry with ";" on both sides, so a list whose first entry is
            ' Trapezoid keeps it. MoveFirst before each Find is needed because Find searches
            ' forward from the current row. A missing FieldName leaves the recordset at EOF, and
            ' that list is skipped.
            Dim strWork As String
            ' ADOX catalog, used only to find and delete the index that covers
            ' Manholes.Location_Code.
            Dim cat As Catalog
            ' Every column of every Manholes index is compared by name, so an index on several
            ' columns that includes Location_Code is deleted as a whole.
            Dim colIndex As Column
            ' Indexes are walked by position, so a match can be deleted by that same position. The
            ' index recreated afterwards covers Location_Code alone, under the name Location_Code.
            Dim lngIndex As Long
            ' Ends the outer index loop once an index has been deleted, so at most one index
            ' covering Location_Code is removed.
            Dim blnIndexFound As Boolean
            ' Key column of MHRuns. Falls back to "MHRunID" when GetPrimaryKeyFieldName finds
            ' none.
            Dim strPK As String

            ' Stays False unless the end of the function is reached without Abort.
            UpgradeDB = False

102:        strSQL = "SELECT * FROM ConditionCodes"
103:        rsAdmin.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

            'Upgrade from PTPACP, versions before 4.0
104:        If mbolPTPACP And msngPTPACPVersion < 4 Then
105:            rsAdmin.AddNew()
106:            rsAdmin.Fields("ConditionCode").Value = "IS"
107:            rsAdmin.Fields("Description").Value = "Infiltration - Stain"
108:            rsAdmin.Fields("ConditionCategory").Value = "Infiltration"
109:            rsAdmin.Update()

110:            rsAdmin.AddNew()
111:            rsAdmin.Fields("ConditionCode").Value = "ISSRL"
112:            rsAdmin.Fields("Description").Value = "Intruding Seal Material - Sealing Ring:  Loose/Poorly Fitting"
113:            rsAdmin.Fields("ConditionCategory").Value = "Intruding Seal Material"
114:            rsAdmin.Update()

115:            rsAdmin.AddNew()
116:            rsAdmin.Fields("ConditionCode").Value = "LFDL"
117:            rsAdmin.Fields("Description").Value = "Lining Failure - Delaminating"
118:            rsAdmin.Fields("ConditionCategory").Value = "Lining Failure"
119:            rsAdmin.Update()

120:            rsAdmin.AddNew()
121:            rsAdmin.Fields("ConditionCode").Value = "LFPH"
122:            rsAdmin.Fields("Description").Value = "Lining Failure - Pinhole"
123:            rsAdmin.Fields("ConditionCategory").Value = "Lining Failure"
124:            rsAdmin.Update()
125:            rsAdmin.Close()

126:            strSQL = "SELECT * FROM FieldValues"
127:            rsAdmin.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

128:            rsAdmin.Find("FieldName = 'Weather'")
129:            If Not rsAdmin.EOF Then
130:                strWork = "Dry;|1|;"
131:                strWork = strWork & "Heavy Rain;|2|;"
132:                strWork = strWork & "Light Rain;|3|;"
133:                strWork = strWork & "Snow;|4|;"
134:                strWork = strWork & "Saturated;|5|;"
135:                strWork = strWork & "Damp;|6|;"
136:                strWork = strWork & "Very Dry;|7|"
137:                rsAdmin.Fields("FieldValue").Value = strWork
138:                rsAdmin.Update()
                End If

139:            rsAdmin.MoveFirst()
140:            rsAdmin.Find("FieldName = 'Shape'")
141:            If Not rsAdmin.EOF Then
142:                strWork = Replace(rsAdmin.Fields("FieldValue").Value, ";Trapezoid;", _
                          ";Trapezoidal;")
143:                rsAdmin.Fields("FieldValue").Value = strWork
144:                rsAdmin.Update()
                End If

145:            rsAdmin.MoveFirst()
146:            rsAdmin.Find("FieldName = 'Sewer_Use'")
147:            If Not rsAdmin.EOF Then
148:                strWork = Replace(rsAdmin.Fields("FieldValue").Value, ";Process;", _
                          ";Processes;")
149:                rsAdmin.Fields("FieldValue").Value = strWork
150:                rsAdmin.Update()
                End If

151:            rsAdmin.MoveFirst()
152:            rsAdmin.Find("FieldName = 'Location_Code'")
153:            If Not rsAdmin.EOF Then
154:                strWork = "Main Highway - Urban;|A|;"
155:                strWork = strWork & "Main Highway - Suburban/Rural;|B|;"
156:                strWork = strWork & "Light Highway;|C|;"
157:                strWork = strWork & "Easement/Right of Way;|D|;"
158:                strWork = strWork & "Woods;|E|;"
159:                strWork = strWork & "Sidewalk;|F|;"
160:                strWork = strWork & "Parking Lot;|G|;"
161:                strWork = strWork & "Alley;|H|;"
162:                strWork = strWork & "Ditch;|I|;"
163:                strWork = strWork & "Building;|J|;"
164:                strWork = strWork & "Creek;|K|;"
165:                strWork = strWork & "Railway;|L|;"
166:                strWork = strWork & "Airport;|M|;"
167:                strWork = strWork & "Yard;|Y|;"
168:                strWork = strWork & "Other;|Z|"
169:                rsAdmin.Fields("FieldValue").Value = strWork
170:                rsAdmin.Update()
                End If
171:            rsAdmin.Close()

172:            Call AdminFieldAdd()
            End If

            ' ConditionCodes is opened before the pre-4 test whatever the flag. When the pre-4
            ' stage is skipped, the recordset is still open here and must be closed. When the
            ' stage ran, it was already closed, and the State test avoids a second Close.
            If rsAdmin.State = ObjectStateEnum.adStateOpen Then rsAdmin.Close()
173:        Call PT_NASSCOUpdate()

174:        rsAdmin = Nothing

175:        cmdUpgrade = New Command
176:        cmdUpgrade.ActiveConnection = mconPT

            'PACP
177:        If mbolPTPACP And (msngPTPACPVersion < 6) Then
178:            lngUpgrade = mconPT.BeginTrans()

179:            Call ChangeRequirenessField("Runs", _
                        "Media_Label", _
                        False, _
                        "TEXT", _
                        64, _
                        "", _
                        "RunID", 0, cmdUpgrade)

180:            cmdUpgrade.CommandText = "INSERT INTO ConditionCategories " & _
                    "(ConditionCategory, Used, Color, Print) " & _
                    "VALUES ('Buckling', 1, 0, 1)"
181:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

182:            rsAdmin = New Recordset
183:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KD'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' Insert-or-flag pattern. A missing KD row is added for sewer inspections (bit 2),
                ' while an existing row keeps its other bits and gains 2, e.g. 1 (manhole) becomes
                ' 3. The MACP and LACP blocks do the same with 1 and 4, so running all three
                ' leaves 7.
                With rsAdmin
184:                If .EOF Then
185:                    .AddNew()
186:                    .Fields("ConditionCode").Value = "KD"
187:                    .Fields("Description").Value = "Buckling Dimpling"
188:                    .Fields("Used").Value = True
189:                    .Fields("Color").Value = 0
190:                    .Fields("Connection").Value = False
191:                    .Fields("Manhole").Value = False
192:                    .Fields("InspectionType").Value = 2 'SewerCode
193:                    .Fields("ConditionCategory").Value = "Buckling"
194:                    .Fields("ModifierRequired").Value = False
195:                    .Fields("Structural").Value = False
                    Else
196:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 2
                    End If
197:                .Update()
198:                .Close()
                End With

199:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KI'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' The closed recordset object is reopened for the next code rather than recreated.
                With rsAdmin
200:                If .EOF Then
201:                    .AddNew()
202:                    .Fields("ConditionCode").Value = "KI"
203:                    .Fields("Description").Value = "Inverse Curvature"
204:                    .Fields("Used").Value = True
205:                    .Fields("Color").Value = 0
206:                    .Fields("Connection").Value = False
207:                    .Fields("Manhole").Value = False
208:                    .Fields("InspectionType").Value = 2 'SewerCode
209:                    .Fields("ConditionCategory").Value = "Buckling"
210:                    .Fields("ModifierRequired").Value = False
211:                    .Fields("Structural").Value = False
                    Else
212:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 2
                    End If
213:                .Update()
214:                .Close()
                End With

215:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KW'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' Last of the three Buckling codes. rsAdmin is released after it, so the handler
                ' skips CancelUpdate for errors in the ALTER TABLE statements that follow.
                With rsAdmin
216:                If .EOF Then
217:                    .AddNew()
218:                    .Fields("ConditionCode").Value = "KW"
219:                    .Fields("Description").Value = "Buckling Wall"
220:                    .Fields("Used").Value = True
221:                    .Fields("Color").Value = 0
222:                    .Fields("Connection").Value = False
223:                    .Fields("Manhole").Value = False
224:                    .Fields("InspectionType").Value = 2 'SewerCode
225:                    .Fields("ConditionCategory").Value = "Buckling"
226:                    .Fields("ModifierRequired").Value = False
227:                    .Fields("Structural").Value = False
                    Else
228:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 2
                    End If
229:                .Update()
230:                .Close()
                End With
231:            rsAdmin = Nothing

232:            cmdUpgrade.CommandText = "ALTER TABLE Runs" & _
                    " ADD COLUMN Northing VARCHAR(50) NULL"
233:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
234:            cmdUpgrade.CommandText = "ALTER TABLE Runs" & _
                    " ADD COLUMN Easting VARCHAR(50) NULL"
235:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
236:            cmdUpgrade.CommandText = "ALTER TABLE Runs" & _
                    " ADD COLUMN Elevation VARCHAR(50) NULL"
237:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
238:            cmdUpgrade.CommandText = "ALTER TABLE Runs" & _
                    " ADD COLUMN Coordinate_System VARCHAR(50) NULL"
239:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
240:            cmdUpgrade.CommandText = "ALTER TABLE Runs" & _
                    " ADD COLUMN GPS_Accuracy VARCHAR(50) NULL"
241:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
242:            rsAdmin = New Recordset
243:            rsAdmin.Open("SELECT * FROM FieldValues " & _
                    "WHERE FieldName = 'GPS_Accuracy'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' A single GPS_Accuracy row is shared by the inspection types, and its entries
                ' carry an empty code ("Nearest Meter;||;"). An existing row gains bit 2, e.g. 4
                ' becomes 6.
                With rsAdmin
244:                If .EOF Then
245:                    .AddNew()
246:                    .Fields("FieldName").Value = "GPS_Accuracy"
247:                    .Fields("FieldValue").Value = "Nearest Meter;||;" & _
                            "Sub-Meter;||;" & _
                            "Survey Level;||"
248:                    .Fields("Typed_Value").Value = False
249:                    .Fields("InspectionType").Value = 2 'SewerCode
                    Else
250:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 2
                    End If
251:                .Update()
252:                .Close()
                End With
253:            rsAdmin = Nothing

                'Update the PACP Version in the DB
254:            rsAdmin = New Recordset
255:            rsAdmin.Open("SELECT * FROM Variables " & _
                        "WHERE VariableName = 'PACPMajorVersion'", _
                        cmdUpgrade.ActiveConnection, _
                        CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
256:            If rsAdmin.EOF Then
257:                rsAdmin.AddNew()
258:                rsAdmin.Fields("VariableName").Value = "PACPMajorVersion"
259:                rsAdmin.Fields("VariableValue").Value = "6.0"
                Else
260:                rsAdmin.Fields("VariableValue").Value = "6.0"
                End If
261:            rsAdmin.Update()
262:            rsAdmin.Close()
263:            rsAdmin = Nothing
264:            mconPT.CommitTrans()
265:            lngUpgrade -= 1
            End If

            'MACP
266:        If mbolPTMACP And (msngPTMACPVersion < 6) Then
267:            lngUpgrade = mconPT.BeginTrans()

268:            cmdUpgrade.CommandText = "INSERT INTO ConditionCategories " & _
                    "(ConditionCategory, Used, Color, Print) " & _
                    "VALUES ('Buckling', 1, 0, 1)"
269:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

270:            rsAdmin = New Recordset
271:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KD'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' Manhole bit 1. When the PACP block already ran in this call, KD holds 2 and
                ' becomes 3.
                With rsAdmin
272:                If .EOF Then
273:                    .AddNew()
274:                    .Fields("ConditionCode").Value = "KD"
275:                    .Fields("Description").Value = "Buckling Dimpling"
276:                    .Fields("Used").Value = True
277:                    .Fields("Color").Value = 0
278:                    .Fields("Connection").Value = False
279:                    .Fields("Manhole").Value = False
280:                    .Fields("InspectionType").Value = 1 'ManholeCode
281:                    .Fields("ConditionCategory").Value = "Buckling"
282:                    .Fields("ModifierRequired").Value = False
283:                    .Fields("Structural").Value = False
                    Else
284:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 1
                    End If
285:                .Update()
286:                .Close()
                End With

287:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KI'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' KI gains manhole bit 1 the same way: a KI row the PACP block created in this
                ' call holds 2 and becomes 3, and a missing one starts at 1. Later in this block,
                ' each of the six Manholes material columns is remapped before their shared pick
                ' list is rewritten for InspectionType 1. Retired values become "Other", and pipe
                ' names are shortened, so "Vitrified Clay Pipe" becomes "Vitrified Clay".
                With rsAdmin
288:                If .EOF Then
289:                    .AddNew()
290:                    .Fields("ConditionCode").Value = "KI"
291:                    .Fields("Description").Value = "Inverse Curvature"
292:                    .Fields("Used").Value = True
293:                    .Fields("Color").Value = 0
294:                    .Fields("Connection").Value = False
295:                    .Fields("Manhole").Value = False
296:                    .Fields("InspectionType").Value = 1 'ManholeCode
297:                    .Fields("ConditionCategory").Value = "Buckling"
298:                    .Fields("ModifierRequired").Value = False
299:                    .Fields("Structural").Value = False
                    Else
300:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 1
                    End If
301:                .Update()
302:                .Close()
                End With

303:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KW'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' KW is the last of the MACP Buckling codes. The Manholes changes that follow
                ' convert Evidence_Surcharge and Channel_Installed to text: each column is copied
                ' through a _TEMP column, dropped, re-added as text and copied back. A stored 0
                ' becomes "Not known" and any other value becomes "Yes". Each UPDATE joins
                ' Manholes to itself on MHID, reading the old value from B and writing it to the
                ' same row through A.
                With rsAdmin
304:                If .EOF Then
305:                    .AddNew()
306:                    .Fields("ConditionCode").Value = "KW"
307:                    .Fields("Description").Value = "Buckling Wall"
308:                    .Fields("Used").Value = True
309:                    .Fields("Color").Value = 0
310:                    .Fields("Connection").Value = False
311:                    .Fields("Manhole").Value = False
312:                    .Fields("InspectionType").Value = 1 'ManholeCode
313:                    .Fields("ConditionCategory").Value = "Buckling"
314:                    .Fields("ModifierRequired").Value = False
315:                    .Fields("Structural").Value = False
                    Else
316:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 1
                    End If
317:                .Update()
318:                .Close()
                End With
319:            rsAdmin = Nothing

320:            Call ChangeRequirenessField("Manholes", "Rim_to_Grade", False, "REAL", 0, "", "MHID", 2, cmdUpgrade)
321:            Call ChangeRequirenessField("Manholes", "MH_Use", True, "TEXT", 15, "'INVALID'", "MHID", 0, cmdUpgrade)
322:            Call ChangeRequirenessField("Manholes", "Purpose", True, "TEXT", 64, "'INVALID'", "MHID", 0, cmdUpgrade)
323:            Call ChangeRequirenessField("Manholes", "Pre-Cleaning", False, "TEXT", 15, "", "MHID", 0, cmdUpgrade)

                'Drop the index on Location_Code before changing the column
324:            cat = New Catalog
325:            cat.ActiveConnection = cmdUpgrade.ActiveConnection
326:            blnIndexFound = False
327:            For lngIndex = 0 To cat.Tables("Manholes").Indexes.Count - 1
328:                For Each colIndex In cat.Tables("Manholes").Indexes(lngIndex).Columns
329:                    If colIndex.Name = "Location_Code" Then
330:                        cat.Tables("Manholes").Indexes.Delete(lngIndex)
331:                        blnIndexFound = True
                            ' Leave the column loop right after Delete, because the Indexes
                            ' collection has shrunk. blnIndexFound then stops the outer loop
                            ' before lngIndex can run past the new Count.
                            Exit For
                        End If
                    Next colIndex
332:                If blnIndexFound Then Exit For
                Next lngIndex
333:            cat = Nothing

334:            Call ChangeRequirenessField("Manholes", "Location_Code", True, "TEXT", 30, "'INVALID'", "MHID", 0, cmdUpgrade)
335:            cmdUpgrade.CommandText = " CREATE INDEX Location_Code ON Manholes(Location_Code)"
336:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
337:            Call ChangeRequirenessField("Manholes", "Access_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)
338:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Cover_Type_Hatch_Single BIT DEFAULT 0"
339:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
340:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Cover_Type_Hatch_Double BIT DEFAULT 0"
341:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
342:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Cover_Type_Hatch_Lamphole BIT DEFAULT 0"
343:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
344:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Cover_Condition_Restraint_Missing BIT DEFAULT 0"
345:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
346:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Cover_Condition_Restraint_Defective BIT DEFAULT 0"
347:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
348:            Call ChangeRequirenessField("Manholes", "Cover_Insert_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)
349:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Insert_Condition_Corroded BIT DEFAULT 0"
350:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
351:            Call ChangeRequirenessField("Manholes", "Adjustment_Ring_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)
352:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Adjustment_Ring_Material TEXT(50) NULL"
353:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
354:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Seal_Condition_Missing BIT DEFAULT 0"
355:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
356:            Call ChangeRequirenessField("Manholes", "Chimney_Material1", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)
357:            Call ChangeRequirenessField("Manholes", "Cone_Type", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)
358:            Call ChangeRequirenessField("Manholes", "Cone_Material", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)
359:            Call ChangeRequirenessField("Manholes", "Wall_Material", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)
360:            Call ChangeRequirenessField("Manholes", "Bench_Present", True, "TEXT", 50, "'INVALID'", "MHID", 0, cmdUpgrade)

                'Convert Evidence_Surcharge to text
361:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Evidence_Surcharge_TEMP TEXT(50) NOT NULL"
362:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
363:            cmdUpgrade.CommandText = "UPDATE Manholes AS A" & _
                    " INNER JOIN Manholes AS B ON A.MHID = B.MHID" & _
                    " SET A.Evidence_Surcharge_TEMP = IIF(B.Evidence_Surcharge = 0, 'Not known', 'Yes')"
364:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
365:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " DROP COLUMN Evidence_Surcharge"
366:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
367:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Evidence_Surcharge TEXT(50) NOT NULL"
368:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
369:            cmdUpgrade.CommandText = "UPDATE Manholes AS A" & _
                    " INNER JOIN Manholes AS B ON A.MHID = B.MHID" & _
                    " SET A.Evidence_Surcharge = B.Evidence_Surcharge_TEMP"
370:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
371:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " DROP COLUMN Evidence_Surcharge_TEMP"
372:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Convert Channel_Installed to text
373:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Channel_Installed_TEMP TEXT(255) NOT NULL"
374:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
375:            cmdUpgrade.CommandText = "UPDATE Manholes AS A" & _
                    " INNER JOIN Manholes AS B ON A.MHID = B.MHID" & _
                    " SET A.Channel_Installed_TEMP = IIF(B.Channel_Installed = 0, 'Not known', 'Yes')"
376:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
377:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " DROP COLUMN Channel_Installed"
378:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
379:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN Channel_Installed TEXT(255) NOT NULL"
380:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
381:            cmdUpgrade.CommandText = "UPDATE Manholes AS A" & _
                    " INNER JOIN Manholes AS B ON A.MHID = B.MHID" & _
                    " SET A.Channel_Installed = B.Channel_Installed_TEMP"
382:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
383:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " DROP COLUMN Channel_Installed_TEMP"
384:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

385:            Call ChangeRequirenessField("Manholes", "Step_Number", True, "SMALLINT", 0, "-1", "MHID", 0, cmdUpgrade)
386:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN InspectionLevel TEXT(10) NULL"
387:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
388:            Call ChangeRequirenessField("Manholes", "InspectionLevel", True, "TEXT", 10, "'Level 1'", "MHID", 0, cmdUpgrade)
389:            cmdUpgrade.CommandText = "ALTER TABLE Manholes" & _
                    " ADD COLUMN AdditionalComponentInfo TEXT(255) NULL"
390:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
391:            cmdUpgrade.CommandText = "ALTER TABLE Details" & _
                    " ADD COLUMN Step BIT DEFAULT 0"
392:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
393:            cmdUpgrade.CommandText = "ALTER TABLE MHRuns" & _
                    " ADD COLUMN Pipe_Condition TEXT(50) NULL"
394:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
395:            strPK = GetPrimaryKeyFieldName("MHRuns", cmdUpgrade)
396:            If Len(strPK) <= 0 Then
397:                strPK = "MHRunID"
                End If
398:            Call ChangeRequirenessField("MHRuns", "Special_Condition", True, "TEXT", 50, "'INVALID'", strPK, 0, cmdUpgrade)

                'Update MACP Field Values
399:            cmdUpgrade.CommandText = "INSERT INTO FieldValues (" & _
                    "FieldName, FieldValue, Typed_Value, InspectionType)" & _
                    " VALUES ('Adjustment_Ring_Material', " & _
                    "'Cast Iron;|CAS|;" & _
                    "Concrete (non-reinforced);|CN|;" & _
                    "Concrete (reinforced);|CR|;" & _
                    "Ductile Iron;|DI|;" & _
                    "Fiberglass Reinforced;|FR|;" & _
                    "Polyethylene;|PE|;" & _
                    "Plastic/Steel Composite;|PSC|;" & _
                    "Polyvinyl Chloride;|PVC|;" & _
                    "Steel;|S|;" & _
                    "Not Known;|XXX|;" & _
                    "Other;|ZZZ|', " & _
                    " 0, 1)"
400:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
401:            cmdUpgrade.CommandText = "UPDATE FieldValues" & _
                    " SET FieldValue = 'Adjustable;||;Solid;||;None;||'" & _
                    " WHERE FieldName = 'Adjustment_Ring_Type' AND InspectionType = 1"
402:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Map retired materials to Other
403:            cmdUpgrade.CommandText = "UPDATE Manholes SET Bench_Material = 'Other'" & _
                    " WHERE Bench_Material = 'Cast Iron'" & _
                    " OR Bench_Material = 'Ductile Iron Pipe'" & _
                    " OR Bench_Material = 'Glass Reinforced Cement'" & _
                    " OR Bench_Material = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Bench_Material = 'Reinforced Plastic Pipe (Truss Pipe)'" & _
                    " OR Bench_Material = 'Steel Pipe'" & _
                    " OR Bench_Material = 'Transite Pipe'" & _
                    " OR Bench_Material = 'Wood'"
404:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
405:            cmdUpgrade.CommandText = "UPDATE Manholes SET Channel_Material = 'Other'" & _
                    " WHERE Channel_Material = 'Cast Iron'" & _
                    " OR Channel_Material = 'Ductile Iron Pipe'" & _
                    " OR Channel_Material = 'Glass Reinforced Cement'" & _
                    " OR Channel_Material = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Channel_Material = 'Reinforced Plastic Pipe (Truss Pipe)'" & _
                    " OR Channel_Material = 'Steel Pipe'" & _
                    " OR Channel_Material = 'Transite Pipe'" & _
                    " OR Channel_Material = 'Wood'"
406:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
407:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Other'" & _
                    " WHERE Chimney_Material1 = 'Cast Iron'" & _
                    " OR Chimney_Material1 = 'Ductile Iron Pipe'" & _
                    " OR Chimney_Material1 = 'Glass Reinforced Cement'" & _
                    " OR Chimney_Material1 = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Chimney_Material1 = 'Reinforced Plastic Pipe (Truss Pipe)'" & _
                    " OR Chimney_Material1 = 'Steel Pipe'" & _
                    " OR Chimney_Material1 = 'Transite Pipe'" & _
                    " OR Chimney_Material1 = 'Wood'"
408:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
409:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Other'" & _
                    " WHERE Chimney_Material2 = 'Cast Iron'" & _
                    " OR Chimney_Material2 = 'Ductile Iron Pipe'" & _
                    " OR Chimney_Material2 = 'Glass Reinforced Cement'" & _
                    " OR Chimney_Material2 = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Chimney_Material2 = 'Reinforced Plastic Pipe (Truss Pipe)'" & _
                    " OR Chimney_Material2 = 'Steel Pipe'" & _
                    " OR Chimney_Material2 = 'Transite Pipe'" & _
                    " OR Chimney_Material2 = 'Wood'"
410:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
411:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cone_Material = 'Other'" & _
                    " WHERE Cone_Material = 'Cast Iron'" & _
                    " OR Cone_Material = 'Ductile Iron Pipe'" & _
                    " OR Cone_Material = 'Glass Reinforced Cement'" & _
                    " OR Cone_Material = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Cone_Material = 'Reinforced Plastic Pipe (Truss Pipe)'" & _
                    " OR Cone_Material = 'Steel Pipe'" & _
                    " OR Cone_Material = 'Transite Pipe'" & _
                    " OR Cone_Material = 'Wood'"
412:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
413:            cmdUpgrade.CommandText = "UPDATE Manholes SET Wall_Material = 'Other'" & _
                    " WHERE Wall_Material = 'Cast Iron'" & _
                    " OR Wall_Material = 'Ductile Iron Pipe'" & _
                    " OR Wall_Material = 'Glass Reinforced Cement'" & _
                    " OR Wall_Material = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Wall_Material = 'Reinforced Plastic Pipe (Truss Pipe)'" & _
                    " OR Wall_Material = 'Steel Pipe'" & _
                    " OR Wall_Material = 'Transite Pipe'" & _
                    " OR Wall_Material = 'Wood'"
414:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Concrete (non-reinforced)
415:            cmdUpgrade.CommandText = "UPDATE Manholes SET Bench_Material = 'Concrete (non-reinforced)'" & _
                    " WHERE Bench_Material = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Bench_Material = 'Concrete segments (bolted)'" & _
                    " OR Bench_Material = 'Concrete segments (unbolted)'"
416:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
417:            cmdUpgrade.CommandText = "UPDATE Manholes SET Channel_Material = 'Concrete (non-reinforced)'" & _
                    " WHERE Channel_Material = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Channel_Material = 'Concrete segments (bolted)'" & _
                    " OR Channel_Material = 'Concrete segments (unbolted)'"
418:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
419:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Concrete (non-reinforced)'" & _
                    " WHERE Chimney_Material1 = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Chimney_Material1 = 'Concrete segments (bolted)'" & _
                    " OR Chimney_Material1 = 'Concrete segments (unbolted)'"
420:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
421:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Concrete (non-reinforced)'" & _
                    " WHERE Chimney_Material2 = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Chimney_Material2 = 'Concrete segments (bolted)'" & _
                    " OR Chimney_Material2 = 'Concrete segments (unbolted)'"
422:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
423:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cone_Material = 'Concrete (non-reinforced)'" & _
                    " WHERE Cone_Material = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Cone_Material = 'Concrete segments (bolted)'" & _
                    " OR Cone_Material = 'Concrete segments (unbolted)'"
424:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
425:            cmdUpgrade.CommandText = "UPDATE Manholes SET Wall_Material = 'Concrete (non-reinforced)'" & _
                    " WHERE Wall_Material = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Wall_Material = 'Concrete segments (bolted)'" & _
                    " OR Wall_Material = 'Concrete segments (unbolted)'"
426:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Concrete (reinforced)
427:            cmdUpgrade.CommandText = "UPDATE Manholes SET Bench_Material = 'Concrete (reinforced)'" & _
                    " WHERE Bench_Material = 'Reinforced Concrete Pipe'"
428:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
429:            cmdUpgrade.CommandText = "UPDATE Manholes SET Channel_Material = 'Concrete (reinforced)'" & _
                    " WHERE Channel_Material = 'Reinforced Concrete Pipe'"
430:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
431:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Concrete (reinforced)'" & _
                    " WHERE Chimney_Material1 = 'Reinforced Concrete Pipe'"
432:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
433:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Concrete (reinforced)'" & _
                    " WHERE Chimney_Material2 = 'Reinforced Concrete Pipe'"
434:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
435:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cone_Material = 'Concrete (reinforced)'" & _
                    " WHERE Cone_Material = 'Reinforced Concrete Pipe'"
436:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
437:            cmdUpgrade.CommandText = "UPDATE Manholes SET Wall_Material = 'Concrete (reinforced)'" & _
                    " WHERE Wall_Material = 'Reinforced Concrete Pipe'"
438:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Fiberglass Reinforced
439:            cmdUpgrade.CommandText = "UPDATE Manholes SET Bench_Material = 'Fiberglass Reinforced'" & _
                    " WHERE Bench_Material = 'Fiberglass Reinforced Pipe'"
440:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
441:            cmdUpgrade.CommandText = "UPDATE Manholes SET Channel_Material = 'Fiberglass Reinforced'" & _
                    " WHERE Channel_Material = 'Fiberglass Reinforced Pipe'"
442:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
443:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Fiberglass Reinforced'" & _
                    " WHERE Chimney_Material1 = 'Fiberglass Reinforced Pipe'"
444:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
445:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Fiberglass Reinforced'" & _
                    " WHERE Chimney_Material2 = 'Fiberglass Reinforced Pipe'"
446:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
447:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cone_Material = 'Fiberglass Reinforced'" & _
                    " WHERE Cone_Material = 'Fiberglass Reinforced Pipe'"
448:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
449:            cmdUpgrade.CommandText = "UPDATE Manholes SET Wall_Material = 'Fiberglass Reinforced'" & _
                    " WHERE Wall_Material = 'Fiberglass Reinforced Pipe'"
450:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Corrugated Metal
451:            cmdUpgrade.CommandText = "UPDATE Manholes SET Bench_Material = 'Corrugated Metal'" & _
                    " WHERE Bench_Material = 'Corrugated Metal Pipe'"
452:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
453:            cmdUpgrade.CommandText = "UPDATE Manholes SET Channel_Material = 'Corrugated Metal'" & _
                    " WHERE Channel_Material = 'Corrugated Metal Pipe'"
454:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
455:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Corrugated Metal'" & _
                    " WHERE Chimney_Material1 = 'Corrugated Metal Pipe'"
456:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
457:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Corrugated Metal'" & _
                    " WHERE Chimney_Material2 = 'Corrugated Metal Pipe'"
458:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
459:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cone_Material = 'Corrugated Metal'" & _
                    " WHERE Cone_Material = 'Corrugated Metal Pipe'"
460:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
461:            cmdUpgrade.CommandText = "UPDATE Manholes SET Wall_Material = 'Corrugated Metal'" & _
                    " WHERE Wall_Material = 'Corrugated Metal Pipe'"
462:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Vitrified Clay
463:            cmdUpgrade.CommandText = "UPDATE Manholes SET Bench_Material = 'Vitrified Clay'" & _
                    " WHERE Bench_Material = 'Vitrified Clay Pipe'"
464:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
465:            cmdUpgrade.CommandText = "UPDATE Manholes SET Channel_Material = 'Vitrified Clay'" & _
                    " WHERE Channel_Material = 'Vitrified Clay Pipe'"
466:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
467:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material1 = 'Vitrified Clay'" & _
                    " WHERE Chimney_Material1 = 'Vitrified Clay Pipe'"
468:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
469:            cmdUpgrade.CommandText = "UPDATE Manholes SET Chimney_Material2 = 'Vitrified Clay'" & _
                    " WHERE Chimney_Material2 = 'Vitrified Clay Pipe'"
470:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
471:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cone_Material = 'Vitrified Clay'" & _
                    " WHERE Cone_Material = 'Vitrified Clay Pipe'"
472:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
473:            cmdUpgrade.CommandText = "UPDATE Manholes SET Wall_Material = 'Vitrified Clay'" & _
                    " WHERE Wall_Material = 'Vitrified Clay Pipe'"
474:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

475:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Asbestos Cement;|AC|;" & _
                    "Brick;|BR|;" & _
                    "Corrugated Metal;|CM|;" & _
                    "Concrete (non-reinforced);|CN|;" & _
                    "Concrete (reinforced);|CR|;" & _
                    "Clay Tile;|CT|;" & _
                    "Fiberglass Reinforced;|FR|;" & _
                    "Polyethylene;|PE|;" & _
                    "Polypropylene;|PP|;" & _
                    "Plastic/Steel Composite;|PSC|;" & _
                    "Polyvinyl Chloride;|PVC|;" & _
                    "Vitrified Clay;|VC|;" & _
                    "Not Known;|XXX|;" & _
                    "Other;|ZZZ|'" & _
                    " WHERE (FieldName = 'Bench_Material'" & _
                    " OR FieldName = 'Channel_Material'" & _
                    " OR FieldName = 'Chimney_Material1'" & _
                    " OR FieldName = 'Chimney_Material2'" & _
                    " OR FieldName = 'Cone_Material'" & _
                    " OR FieldName = 'Wall_Material')" & _
                    " AND InspectionType = 1"
476:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Cover Shape
477:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Shape = 'Other'" & _
                    " WHERE Cover_Shape = 'Arched'" & _
                    " OR Cover_Shape = 'Barrel'" & _
                    " OR Cover_Shape = 'Horsehoe'" & _
                    " OR Cover_Shape = 'Trapezodial'" & _
                    " OR Cover_Shape = 'U-Shaped'"
478:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
479:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Shape = 'Oval'" & _
                    " WHERE Cover_Shape = 'Egg Shaped '"
480:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
481:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Circular;|C|;Oval;|O|;Rectangular;|R|;Square;|S|;Other;|Z|'" & _
                    " WHERE FieldName = 'Cover_Shape' AND InspectionType = 1"
482:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
483:            cmdUpgrade.CommandText = "INSERT INTO FieldValues (" & _
                    "FieldName, FieldValue, Typed_Value, InspectionType)" & _
                    " VALUES ('Evidence_Surcharge', " & _
                    "'Yes;|Y|;No;|N|;Not known;|Z|', " & _
                    " 0, 1)"
484:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Cover and Frame Material
485:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Material = 'Other'" & _
                    " WHERE Cover_Material = 'Asbestos Cement'" & _
                    " OR Cover_Material = 'Brick'" & _
                    " OR Cover_Material = 'Corrugated Metal Pipe'" & _
                    " OR Cover_Material = 'Clay Tile'" & _
                    " OR Cover_Material = 'Glass Reinforced Cement'" & _
                    " OR Cover_Material = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Cover_Material = 'Polypropylene'" & _
                    " OR Cover_Material = 'Transite Pipe'" & _
                    " OR Cover_Material = 'Vitrified Clay Pipe'" & _
                    " OR Cover_Material = 'Wood'"
486:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
487:            cmdUpgrade.CommandText = "UPDATE Manholes SET Frame_Material = 'Other'" & _
                    " WHERE Frame_Material = 'Asbestos Cement'" & _
                    " OR Frame_Material = 'Brick'" & _
                    " OR Frame_Material = 'Corrugated Metal Pipe'" & _
                    " OR Frame_Material = 'Clay Tile'" & _
                    " OR Frame_Material = 'Glass Reinforced Cement'" & _
                    " OR Frame_Material = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Frame_Material = 'Polypropylene'" & _
                    " OR Frame_Material = 'Transite Pipe'" & _
                    " OR Frame_Material = 'Vitrified Clay Pipe'" & _
                    " OR Frame_Material = 'Wood'"
488:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
489:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Material = 'Concrete (non-reinforced)'" & _
                    " WHERE Cover_Material = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Cover_Material = 'Concrete segments (bolted)'" & _
                    " OR Cover_Material = 'Concrete segments (unbolted)'"
490:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
491:            cmdUpgrade.CommandText = "UPDATE Manholes SET Frame_Material = 'Concrete (non-reinforced)'" & _
                    " WHERE Frame_Material = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Frame_Material = 'Concrete segments (bolted)'" & _
                    " OR Frame_Material = 'Concrete segments (unbolted)'"
492:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
493:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Material = 'Ductile Iron'" & _
                    " WHERE Cover_Material = 'Ductile Iron Pipe'"
494:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
495:            cmdUpgrade.CommandText = "UPDATE Manholes SET Frame_Material = 'Ductile Iron'" & _
                    " WHERE Frame_Material = 'Ductile Iron Pipe'"
496:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
497:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Material = 'Fiberglass Reinforced'" & _
                    " WHERE Cover_Material = 'Fiberglass Reinforced Pipe'"
498:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
499:            cmdUpgrade.CommandText = "UPDATE Manholes SET Frame_Material = 'Fiberglass Reinforced'" & _
                    " WHERE Frame_Material = 'Fiberglass Reinforced Pipe'"
500:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
501:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Material = 'Concrete (reinforced)'" & _
                    " WHERE Cover_Material = 'Reinforced Concrete Pipe'"
502:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
503:            cmdUpgrade.CommandText = "UPDATE Manholes SET Frame_Material = 'Concrete (reinforced)'" & _
                    " WHERE Frame_Material = 'Reinforced Concrete Pipe'"
504:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
505:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Material = 'Plastic/Steel Composite'" & _
                    " WHERE Cover_Material = 'Reinforced Plastic Pipe (Truss Pipe)'"
506:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
507:            cmdUpgrade.CommandText = "UPDATE Manholes SET Frame_Material = 'Plastic/Steel Composite'" & _
                    " WHERE Frame_Material = 'Reinforced Plastic Pipe (Truss Pipe)'"
508:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
509:            cmdUpgrade.CommandText = "UPDATE Manholes SET Cover_Material = 'Steel'" & _
                    " WHERE Cover_Material = 'Steel Pipe'"
510:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
511:            cmdUpgrade.CommandText = "UPDATE Manholes SET Frame_Material = 'Steel'" & _
                    " WHERE Frame_Material = 'Steel Pipe'"
512:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
513:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Cast Iron;|CAS|;" & _
                    "Concrete (non-reinforced);|CN|;" & _
                    "Concrete (reinforced);|CR|;" & _
                    "Ductile Iron;|DI|;" & _
                    "Fiberglass Reinforced;|FR|;" & _
                    "Polyethylene;|PE|;" & _
                    "Plastic/Steel Composite;|PSC|;" & _
                    "Polyvinyl Chloride;|PVC|;" & _
                    "Steel;|S|;" & _
                    "Not Known;|XXX|;" & _
                    "Other;|ZZZ|'" & _
                    " WHERE (FieldName = 'Cover_Material'" & _
                    " OR FieldName = 'Frame_Material')" & _
                    " AND InspectionType = 1"
514:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Inspection Status
515:            cmdUpgrade.CommandText = "UPDATE Manholes SET Inspection_Status = 'Descent Inspection'" & _
                    " WHERE Inspection_Status = 'Decent Inspection'"
516:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
517:            cmdUpgrade.CommandText = "UPDATE Manholes SET Inspection_Status = 'Traffic'" & _
                    " WHERE Inspection_Status = 'NI Traffic'"
518:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
519:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Buried or Marked;||;" & _
                    "Descent Inspection;||;" & _
                    "Traffic;||;" & _
                    "No Access;||;" & _
                    "Not Found;||;" & _
                    "Not Opened;||;" & _
                    "Remote Inspection;||;" & _
                    "Surcharged/Debris;||;" & _
                    "Surface Inspection;||'" & _
                    " WHERE FieldName = 'Inspection_Status' AND InspectionType = 1"
520:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
521:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Yes;|Y|;No;|N|;Not Known;|Z|'" & _
                    " WHERE FieldName = 'Channel_Installed' AND InspectionType = 1"
522:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
523:            cmdUpgrade.CommandText = "INSERT INTO FieldValues (" & _
                    "FieldName, FieldValue, Typed_Value, InspectionType)" & _
                    " VALUES ('InspectionLevel', " & _
                    "'Level 1;||;Level 2;||', " & _
                    " 0, 1)"
524:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
525:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Maintenance related;|A|;" & _
                    "Infiltration and Inflow investigation;|B|;" & _
                    "Post rehabilitation survey;|C|;" & _
                    "Pre rehabilitation survey;|D|;" & _
                    "Pre acceptance - new sewers;|E|;" & _
                    "Routine assessment;|F|;" & _
                    "Capital Improvement Program Assessment;|G|;" & _
                    "Resurvey for any reason;|H|;" & _
                    "Sewer System Evaluation Survey;|I|;" & _
                    "Not Known;|Z|'" & _
                    " WHERE FieldName = 'Purpose' AND InspectionType = 1"
526:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Seal Condition
527:            cmdUpgrade.CommandText = "UPDATE MHRuns SET Seal_Condition = 'Defective'" & _
                    " WHERE Seal_Condition <> 'Sound'" & _
                    " AND (NOT Seal_Condition IS NULL)" & _
                    " AND (Seal_Condition <> '')"
528:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
529:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Defective;|D|;Sound;|S|'" & _
                    " WHERE FieldName = 'Seal_Condition' AND InspectionType = 16"
530:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Step Material
531:            cmdUpgrade.CommandText = "UPDATE Manholes SET Step_Material = 'Other'" & _
                    " WHERE Step_Material = 'Asbestos Cement'" & _
                    " OR Step_Material = 'Concrete Pipe (non-reinforced)'" & _
                    " OR Step_Material = 'Concrete segments (bolted)'" & _
                    " OR Step_Material = 'Concrete segments (unbolted)'" & _
                    " OR Step_Material = 'Clay Tile'" & _
                    " OR Step_Material = 'Fiberglass Reinforced Pipe'" & _
                    " OR Step_Material = 'Glass Reinforced Cement'" & _
                    " OR Step_Material = 'Pitch Fiber (Orangeburg)'" & _
                    " OR Step_Material = 'Plastic/Steel Composite'" & _
                    " OR Step_Material = 'Reinforced Concrete Pipe'" & _
                    " OR Step_Material = 'Reinforced Plastic Pipe (Truss Pipe)'" & _
                    " OR Step_Material = 'Transite Pipe'" & _
                    " OR Step_Material = 'Vitrified Clay Pipe'" & _
                    " OR Step_Material = 'Wood'" & _
                    " OR Step_Material = 'Not known'"
532:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
533:            cmdUpgrade.CommandText = "UPDATE Manholes SET Step_Material = 'Metal'" & _
                    " WHERE Step_Material = 'Cast Iron'" & _
                    " OR Step_Material = 'Corrugated Metal Pipe'" & _
                    " OR Step_Material = 'Ductile Iron Pipe'" & _
                    " OR Step_Material = 'Steel Pipe'"
534:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
535:            cmdUpgrade.CommandText = "UPDATE Manholes SET Step_Material = 'Plastic'" & _
                    " WHERE Step_Material = 'Polyethylene'" & _
                    " OR Step_Material = 'Polypropylene'" & _
                    " OR Step_Material = 'Polyvinyl Chloride'"
536:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
537:            cmdUpgrade.CommandText = "UPDATE FieldValues SET FieldValue = " & _
                    "'Brick;|B|;Metal;|M|;Other;|Z|;Plastic;|P|'" & _
                    " WHERE FieldName = 'Step_Material' AND InspectionType = 1"
538:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

                'Update the MACP Version in the DB
539:            rsAdmin = New Recordset
540:            rsAdmin.Open("SELECT * FROM Variables " & _
                        "WHERE VariableName = 'MACPMajorVersion'", _
                        cmdUpgrade.ActiveConnection, _
                        CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
541:            If rsAdmin.EOF Then
542:                rsAdmin.AddNew()
543:                rsAdmin.Fields("VariableName").Value = "MACPMajorVersion"
544:                rsAdmin.Fields("VariableValue").Value = "6.0"
                Else
545:                rsAdmin.Fields("VariableValue").Value = "6.0"
                End If
546:            rsAdmin.Update()
547:            rsAdmin.Close()
548:            rsAdmin = Nothing

                'Commit MACP Upgrades
549:            mconPT.CommitTrans()
550:            lngUpgrade -= 1
            End If

            'LACP
551:        If mbolPTLACP And (msngPTLACPVersion < 6) Then
552:            lngUpgrade = mconPT.BeginTrans()

553:            cmdUpgrade.CommandText = "UPDATE Details " & _
                        "INNER JOIN Details AS B" & _
                        " ON Details.DetailID = B.DetailID" & _
                        " SET Details.ConditionCode = 'MGO', " & _
                            "Details.Comment = IIF(B.Comment IS NULL, '', B.Comment + '; ') +" & _
                                " 'Legacy Code: ' + B.ConditionCode" & _
                       " WHERE Details.ConditionCode = 'FBEM'" & _
                           " OR Details.ConditionCode = 'FBES'"
554:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

555:            cmdUpgrade.CommandText = "DELETE FROM ConditionCodes " & _
                       "WHERE ConditionCode = 'FBEM'" & _
                           " OR ConditionCode = 'FBES'"
556:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

557:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBEMD', 'Fitting Mitered Bend Down', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
558:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
559:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBEML', 'Fitting Mitered Bend Left', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
560:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
561:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                     "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                         "[Manhole], [InspectionType], [ConditionCategory], " & _
                         "[ModifierRequired], [Structural]) " & _
                         "VALUES ('FBEMLD', 'Fitting Mitered Bend Left Down', -1, 0, " & _
                             "0, 0, 4, " & _
                             "'Fitting', 0, -1)"
562:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
563:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBEMLU', 'Fitting Mitered Bend Left Up', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
564:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
565:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBEMR', 'Fitting Mitered Bend Right', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
566:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
567:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBEMRD', 'Fitting Mitered Bend Right Down', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
568:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
569:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBEMRU', 'Fitting Mitered Bend Right Up', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
570:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
571:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBEMU', 'Fitting Mitered Bend Up', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
572:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
573:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESD', 'Fitting Sweep Bend Down', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
574:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
575:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESL', 'Fitting Sweep Bend Left ', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
576:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
577:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESLD', 'Fitting Sweep Bend Left Down', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
578:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
579:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESLU', 'Fitting Sweep Bend Left Up', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
580:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
581:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESR', 'Fitting Sweep Bend Right', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
582:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
583:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESRD', 'Fitting Sweep Bend Right Down', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
584:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
585:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESRU', 'Fitting Sweep Bend Right Up', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
586:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
587:            cmdUpgrade.CommandText = "INSERT INTO ConditionCodes (" & _
                    "[ConditionCode], [Description], [Used], [Color], [Connection], " & _
                        "[Manhole], [InspectionType], [ConditionCategory], " & _
                        "[ModifierRequired], [Structural]) " & _
                        "VALUES ('FBESU', 'Fitting Sweep Bend Up', -1, 0, " & _
                            "0, 0, 4, " & _
                            "'Fitting', 0, -1)"
588:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)

589:            rsAdmin = New Recordset
590:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KD'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' Lateral bit 4. After the PACP and MACP blocks have also run, KD ends at 7 (1 Or
                ' 2 Or 4).
                With rsAdmin
591:                If .EOF Then
592:                    .AddNew()
593:                    .Fields("ConditionCode").Value = "KD"
594:                    .Fields("Description").Value = "Buckling Dimpling"
595:                    .Fields("Used").Value = True
596:                    .Fields("Color").Value = 0
597:                    .Fields("Connection").Value = False
598:                    .Fields("Manhole").Value = False
599:                    .Fields("InspectionType").Value = 4 'LateralCode
600:                    .Fields("ConditionCategory").Value = "Buckling"
601:                    .Fields("ModifierRequired").Value = False
602:                    .Fields("Structural").Value = False
                    Else
603:                    .Fields("InspectionType").Value = _
                            .Fields("InspectionType").Value Or 4
                    End If
604:                .Update()
605:                .Close()
                End With

606:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KI'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' KI gains lateral bit 4, so a KI row holding 3 from the PACP and MACP blocks ends
                ' at 7. Earlier in this block, details coded FBEM or FBES were renamed to MGO with
                ' the old code appended to Comment. "Sag" with FBEM becomes "Sag; Legacy Code:
                ' FBEM", a Null comment becomes "Legacy Code: FBEM", and an empty one becomes ";
                ' Legacy Code: FBEM". The old codes were then deleted and replaced by directional
                ' codes, each with InspectionType 4.
                With rsAdmin
607:                If .EOF Then
608:                    .AddNew()
609:                    .Fields("ConditionCode").Value = "KI"
610:                    .Fields("Description").Value = "Inverse Curvature"
611:                    .Fields("Used").Value = True
612:                    .Fields("Color").Value = 0
613:                    .Fields("Connection").Value = False
614:                    .Fields("Manhole").Value = False
615:                    .Fields("InspectionType").Value = 4 'LateralCode
616:                    .Fields("ConditionCategory").Value = "Buckling"
617:                    .Fields("ModifierRequired").Value = False
618:                    .Fields("Structural").Value = False
                    Else
619:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 4
                    End If
620:                .Update()
621:                .Close()
                End With

622:            rsAdmin.Open("SELECT * FROM ConditionCodes " & _
                    "WHERE ConditionCode = 'KW'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' KW completes the lateral Buckling codes. The Connections changes that follow
                ' fold Tap_Location into Distance, keeping any existing Distance and filling only
                ' the Null ones: a Null Distance with Tap_Location 12.5 becomes 12.5.
                ' Measured_From is then turned into Start_Manhole by matching it, through
                ' RunsConns, against the run's Upstream_MH or Downstream_MH. A connection that
                ' matches neither keeps a Null Start_Manhole, and when both match, the later
                ' Downstream update wins.
                With rsAdmin
623:                If .EOF Then
624:                    .AddNew()
625:                    .Fields("ConditionCode").Value = "KW"
626:                    .Fields("Description").Value = "Buckling Wall"
627:                    .Fields("Used").Value = True
628:                    .Fields("Color").Value = 0
629:                    .Fields("Connection").Value = False
630:                    .Fields("Manhole").Value = False
631:                    .Fields("InspectionType").Value = 4 'LateralCode
632:                    .Fields("ConditionCategory").Value = "Buckling"
633:                    .Fields("ModifierRequired").Value = False
634:                    .Fields("Structural").Value = False
                    Else
635:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 4
                    End If
636:                .Update()
637:                .Close()
                End With
638:            rsAdmin = Nothing

639:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN Clock_Position SMALLINT NULL"
640:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
641:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN IsImperial BIT DEFAULT -1"
642:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
643:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN Northing VARCHAR(50) NULL"
644:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
645:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN Easting VARCHAR(50) NULL"
646:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
647:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN Elevation VARCHAR(50) NULL"
648:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
649:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN Coordinate_System VARCHAR(50) NULL"
650:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
651:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN GPS_Accuracy VARCHAR(50) NULL"
652:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
653:            rsAdmin = New Recordset
654:            rsAdmin.Open("SELECT * FROM FieldValues " & _
                    "WHERE FieldName = 'GPS_Accuracy'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' Lateral bit 4 on the shared GPS_Accuracy row. When the PACP block ran in this
                ' call, the row holds 2 and becomes 6.
                With rsAdmin
655:                If .EOF Then
656:                    .AddNew()
657:                    .Fields("FieldName").Value = "GPS_Accuracy"
658:                    .Fields("FieldValue").Value = "Nearest Meter;||;" & _
                            "Sub-Meter;||;" & _
                            "Survey Level;||"
659:                    .Fields("Typed_Value").Value = False
660:                    .Fields("InspectionType").Value = 4 'LateralCode
                    Else
661:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 4
                    End If
662:                .Update()
663:                .Close()
                End With
664:            rsAdmin = Nothing

                'v5.4 replace Tap_Location with Distance
665:            cmdUpgrade.CommandText = "UPDATE Connections AS A " & _
                        "INNER JOIN Connections AS B" & _
                        " ON B.ConnectionID = A.ConnectionID " & _
                        "Set A.Distance = IIF(B.Distance IS NULL, B.Tap_Location, B.Distance)"
666:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
667:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " DROP COLUMN Tap_Location"
668:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
669:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " DROP COLUMN Reverse_Setup"
670:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
                'v5.4 replace Measured_From with Start_Manhole
671:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " ADD COLUMN Start_Manhole VARCHAR(10) NULL"
672:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
673:            cmdUpgrade.CommandText = "UPDATE Connections AS A" & _
                    " SET A.Start_Manhole = 'Upstream'" & _
                    " WHERE A.ConnectionID IN (SELECT Connections.ConnectionID" & _
                            " FROM ((Runs INNER JOIN RunsConns ON RunsConns.RunID = Runs.RunID)" & _
                                " INNER JOIN Connections ON Connections.ConnectionID = RunsConns.ConnectionID)" & _
                            " WHERE Connections.Measured_From = Runs.Upstream_MH)"
674:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
675:            cmdUpgrade.CommandText = "UPDATE Connections AS A" & _
                    " SET A.Start_Manhole = 'Downstream'" & _
                    " WHERE A.ConnectionID IN (SELECT Connections.ConnectionID" & _
                            " FROM ((Runs INNER JOIN RunsConns ON RunsConns.RunID = Runs.RunID)" & _
                                " INNER JOIN Connections ON Connections.ConnectionID = RunsConns.ConnectionID)" & _
                            " WHERE Connections.Measured_From = Runs.Downstream_MH)"
676:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
677:            cmdUpgrade.CommandText = "ALTER TABLE Connections" & _
                    " DROP COLUMN Measured_From"
678:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
679:            cmdUpgrade.CommandText = "INSERT INTO FieldValues (" & _
                    "FieldName, FieldValue, Typed_Value, InspectionType)" & _
                    " VALUES ('Start_Manhole', " & _
                    "'Upstream;|U|;" & _
                    "Downstream;|D|', " & _
                    " 0, 4)"
680:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
                'Update Sewer Lateral Data: retire the 4.4 Location_Code 'Metallic Surface'
681:            cmdUpgrade.CommandText = "UPDATE Connections" & _
                    " SET Location_Code = 'Other'" & _
                    " WHERE Location_Code = 'Metallic Surface'"
682:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
683:            cmdUpgrade.CommandText = "DELETE FROM FieldValues" & _
                    " WHERE FieldName = 'Location_Code' AND InspectionType = 4"
684:            cmdUpgrade.Execute(, , CommandTypeEnum.adCmdText Or ExecuteOptionEnum.adExecuteNoRecords)
685:            rsAdmin = New Recordset
686:            rsAdmin.Open("SELECT * FROM FieldValues " & _
                    "WHERE FieldName = 'Location_Code'", _
                    cmdUpgrade.ActiveConnection, _
                    CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
                ' The DELETE above removed only rows whose InspectionType is exactly 4. A
                ' Location_Code row left over for other types gains bit 4 and becomes shared; this
                ' includes a row the pre-4 block rewrote with the same list. A lateral-only row is
                ' inserted only when no Location_Code row remains, and only the first remaining
                ' row is changed.
                With rsAdmin
687:                If .EOF Then
688:                    .AddNew()
689:                    .Fields("FieldName").Value = "Location_Code"
690:                    .Fields("FieldValue").Value = "Main Highway - Urban;|A|;" & _
                            "Main Highway - Suburban/Rural;|B|;" & _
                            "Light Highway;|C|;" & _
                            "Easement/Right of Way;|D|;" & _
                            "Woods;|E|;" & _
                            "Sidewalk;|F|;" & _
                            "Parking Lot;|G|;" & _
                            "Alley;|H|;" & _
                            "Ditch;|I|;" & _
                            "Building;|J|;" & _
                            "Creek;|K|;" & _
                            "Railway;|L|;" & _
                            "Airport;|M|;" & _
                            "Yard;|Y|;" & _
                            "Other;|Z|"
691:                    .Fields("Typed_Value").Value = False
692:                    .Fields("InspectionType").Value = 4 'LateralCode
                    Else
693:                    .Fields("InspectionType").Value = .Fields("InspectionType").Value Or 4
                    End If
694:                .Update()
695:                .Close()
                End With
696:            rsAdmin = Nothing
                'Update Sewer Lateral Data: Update Table Structures
697:            Call ChangeRequirenessField("Connections", _
                        "Lateral_Segment_Reference", _
                        True, _
                        "TEXT", _
                        35, _
                        "'INVALID'", _
                        "ConnectionID", 0, cmdUpgrade)

                'Update the LACP Version in the DB
698:            rsAdmin = New Recordset
699:            rsAdmin.Open("SELECT * FROM Variables " & _
                        "WHERE VariableName = 'LACPMajorVersion'", _
                        cmdUpgrade.ActiveConnection, _
                        CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
700:            If rsAdmin.EOF Then
701:                rsAdmin.AddNew()
702:                rsAdmin.Fields("VariableName").Value = "LACPMajorVersion"
703:                rsAdmin.Fields("VariableValue").Value = "6.0"
                Else
704:                rsAdmin.Fields("VariableValue").Value = "6.0"
                End If
705:            rsAdmin.Update()
706:            rsAdmin.Close()
707:            rsAdmin = Nothing
708:            mconPT.CommitTrans()
709:            lngUpgrade -= 1
            End If

            ' Reached once every block has run. Errors resumed by the handler or ignored by the
            ' user still end here with True.
            UpgradeDB = True
            ' Ends the success path before ErrHandler. Otherwise the handler's Select would run
            ' with no error pending and show a message box.
            Exit Function

ErrHandler:
            ' -2147467259 is the same generic provider code that PACPExchangeDB treats as
            ' file-not-found. Any failure reported with that code, not only a duplicate key, is
            ' therefore resumed here without a message.
            Select Case Err.Number
                ' Duplicate keys are expected on reruns. They also arise when the MACP or LACP
                ' block inserts the 'Buckling' category that the PACP block already added, if
                ' ConditionCategory is uniquely indexed. CancelUpdate drops a pending AddNew so
                ' the recordset can be closed or reopened afterwards.
                Case -2147217887, -2147467259 ' Duplicate key value, no open recordset
                    If rsAdmin IsNot Nothing Then
                        rsAdmin.CancelUpdate()
                    End If
                    Resume Next
                Case Else
                    ' The message names the numeric label of the last labelled statement reached,
                    ' which identifies the step. For example, 233 means the ALTER that adds
                    ' Northing to Runs failed.
                    Select Case MsgBox("Error " & Err.Number & ": " & Err.Description & vbCrLf _
                            & "in PACPExportGrade.clsPTPACPUpgrade.UpgradeDB." & vbCrLf _
                            & "The error occurred at line: " & Erl(), _
                            MsgBoxStyle.Critical _
                            Or MsgBoxStyle.AbortRetryIgnore, _
                            "Error")
                        ' Abort leaves the Select and drops into the rollback loop below.
                        Case MsgBoxResult.Abort
                        Case MsgBoxResult.Retry
                            ' Retry runs the failing statement again, unchanged.
                            Resume
                        Case MsgBoxResult.Ignore
                            ' Ignore continues after the failing statement, and the open
                            ' transaction later commits with that step missing.
                            Resume Next
                    End Select
            End Select
            ' lngUpgrade is 1 only while a block's transaction is open, so this loop undoes only
            ' that block. Blocks committed earlier stay in place, and so do the pre-4 and 4.4
            ' changes, which ran without a transaction.
            While lngUpgrade > 0
                ' Undoes the work done on mconPT since the open block's BeginTrans. That includes
                ' what cmdUpgrade and the recordsets opened on its ActiveConnection did, because
                ' they run on the same connection.
                mconPT.RollbackTrans()
                ' Each block opens a single transaction level, so one rollback brings the count to
                ' 0 and ends the loop.
                lngUpgrade -= 1
            End While

            ' Only the Abort path reaches this point.
            UpgradeDB = False

        End Function

        ''' <summary>
        ''' Adds a text column of up to 255 characters to Runs for a user-defined field, and records
        ''' its display name in Variables. Spaces become underscores in the column name only: "Crew
        ''' Lead" gives column [Crew_Lead], while Variables keeps "Crew Lead" under "PACP" &amp;
        ''' strCustom_Field_X, e.g. "PACPCustom1" for "Custom1". There is no transaction, so a
        ''' failure after the ALTER leaves the column without its Variables row.
        ''' </summary>
        Public Sub CustomFieldAdd(ByVal strFieldName As String, _
            ByVal strCustom_Field_X As String)
            On Error GoTo ErrHandler

            ' A separate Command on mconPT runs the ALTER and is released before the Variables
            ' step. Only spaces in strFieldName are replaced; every other character goes into the
            ' bracketed column name as given, so "Crew-Lead" stays [Crew-Lead].
            Dim cmdUpgrade As Command
100:        cmdUpgrade = New Command

102:        cmdUpgrade.ActiveConnection = mconPT

            Dim rs As Recordset
            ' If the ALTER fails with anything other than a duplicate key, the user's choice
            ' decides what follows. Ignore goes on to write the Variables row for a column that
            ' was not added, and Abort returns before writing it.
            Dim strSQL As String
110:        strSQL = "ALTER TABLE Runs" _
                & " ADD COLUMN [" _
                & Replace(strFieldName, " ", "_") _
                & "] VARCHAR(255)"

112:        cmdUpgrade.CommandText = strSQL

114:        cmdUpgrade.Execute()

116:        cmdUpgrade = Nothing

            Dim strPTVariable As String
            ' The Variables row stores the display name, not the column name. The column name can
            ' be rebuilt from VariableValue by turning spaces into underscores, as the ALTER above
            ' did.
            strPTVariable = "PACP" & strCustom_Field_X

            ' Quotes are doubled for the SQL literal, e.g. Owner's becomes 'Owner''s'. The stored
            ' VariableName keeps the raw text.
            strSQL = "SELECT * FROM Variables" _
                & " WHERE VariableName = '" & Replace(strPTVariable, "'", "''") & "'"
            rs = New Recordset
            ' Keyset cursor, so RecordCount is exact and the row can be added or edited.
            rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            ' Upsert: a new row is added, or the existing row takes the new name.
            If rs.RecordCount = 0 Then
                ' A new Variables row gets only its name and value; any other columns take the
                ' table defaults.
                rs.AddNew()
                rs.Fields("VariableName").Value = strPTVariable
                rs.Fields("VariableValue").Value = strFieldName
            Else
                ' An existing row only gets the new display name. The column that an earlier call
                ' added under the old name stays in Runs, so renaming a custom field through this
                ' method leaves both columns in the table.
                rs.Fields("VariableValue").Value = strFieldName
            End If
            ' Update writes the new or changed row. Under pessimistic locking, the row was locked
            ' from its first edit until this call.
            rs.Update()
            rs.Close()
            Exit Sub

ErrHandler:
            Select Case Err.Number
                ' A duplicate-key error is skipped without a message.
                Case -2147217887
                    Resume Next
                Case Else
                    Select Case MsgBox("Error " & Err.Number & ": " & Err.Description & vbCrLf _
                            & "in PACPExportGrade.clsPTPACPUpgrade.CustomFieldAdd." & vbCrLf _
                            & "The error occurred at line: " & Erl(), _
                            MsgBoxStyle.Critical _
                            Or MsgBoxStyle.AbortRetryIgnore, _
                            "Error")
                        Case MsgBoxResult.Abort
                            ' Abort returns at once and keeps whatever already ran.
                            Exit Sub
                        Case MsgBoxResult.Retry
                            ' Retry repeats the failing statement unchanged, so an error that does
                            ' not depend on outside conditions, such as a column name Jet rejects,
                            ' comes straight back to the same box.
                            Resume
                        Case MsgBoxResult.Ignore
                            Resume Next
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Returns the first column of TableName's primary key, so a multi-column key yields only
        ''' its first column. Returns "" when the table has no primary key or cannot be read.
        ''' </summary>
        Private Function GetPrimaryKeyFieldName(ByVal TableName As String, _
            ByVal cmd As Command) As String
            On Error GoTo ErrHandler
            Dim cat As Catalog
            Dim idx As Key
            Dim strPK As String
            Dim tbl As Table

            ' Set to "" first, so both the path with no primary key and the error path return an
            ' empty string.
            strPK = ""

            cat = New Catalog
            ' The catalog shares the command's connection, so it reads the schema in the same
            ' session as the open transaction.
            cat.ActiveConnection = cmd.ActiveConnection
            tbl = cat.Tables(TableName)
            For Each idx In tbl.Keys
                ' Keys holds primary, unique and foreign keys alike. Only a primary key is
                ' accepted here, and Exit For keeps the first one found.
                If idx.Type = KeyTypeEnum.adKeyPrimary Then
                    ' Item(0) is the first column as ADOX lists the key's columns, so a key on
                    ' RunID and MHID, in that order, gives "RunID".
                    strPK = idx.Columns.Item(0).Name
                    Exit For
                End If
            Next idx
            GetPrimaryKeyFieldName = strPK
            Exit Function

' Any error, such as an unknown table, returns what was found so far, normally "".
ErrHandler:
            ' The catalog is released only on this path; on success, the local reference goes out
            ' of scope when the function returns.
            cat = Nothing
            GetPrimaryKeyFieldName = strPK
        End Function

        ''' <summary>
        ''' Runs when the stored PACP version is below 4.4, whatever the PACP flag. It adds
        ''' PressureValue, WorkOrder and Project to Runs, then the 4.4 codes and pick-list entries,
        ''' then records 4.4. There is no transaction. Every error is either skipped (duplicate key)
        ''' or shown and resumed, so 4.4 is recorded even when an earlier step failed.
        ''' </summary>
        Private Sub PT_NASSCOUpdate()
            On Error GoTo ErrHandler

            ' One Command on mconPT runs the three ALTER TABLE statements in turn. If any of them
            ' fails, for example because the column already exists, the handler either skips or
            ' shows the error, and the next ALTER still runs.
            Dim cmd As Command
            Dim strSQL As String

            ' A database already at 4.4 or above skips all of this.
            If msngPTPACPVersion < 4.4 Then
100:            cmd = New Command
102:            cmd.ActiveConnection = mconPT

104:            strSQL = "ALTER TABLE Runs" _
                    & " ADD COLUMN PressureValue" _
                    & " SINGLE"
106:            cmd.CommandText = strSQL
108:            cmd.Execute()

110:            strSQL = "ALTER TABLE Runs" _
                    & " ADD COLUMN WorkOrder" _
                    & " VARCHAR(20)"
112:            cmd.CommandText = strSQL
114:            cmd.Execute()

116:            strSQL = "ALTER TABLE Runs" _
                    & " ADD COLUMN Project" _
                    & " VARCHAR(64)"
118:            cmd.CommandText = strSQL
120:            cmd.Execute()

122:            Call PT_NASSCOUpdateCodes()
                ' PT_NASSCOUpdateCodes and PT_NASSCOUpdateFieldValues have their own error
                ' handlers, so their errors are dealt with inside them and do not reach this
                ' handler.
                Call PT_NASSCOUpdateFieldValues()

                ' Stored as text in Variables, where LorriLiaPACPDB reads it the next time the
                ' database is opened.
                Call SetVariable("PACPMajorVersion", "4.4")
                ' Keeps memory in step with the table, so UpgradeDB's "< 6" PACP test and
                ' PTNASSCOVersion both see 4.4.
                msngPTPACPVersion = 4.4
            End If
124:        cmd = Nothing
            Exit Sub

ErrHandler:
            Select Case Err.Number
                ' Duplicate-key errors are skipped without a message.
                Case -2147217887
                    Resume Next
                Case Else
                    ' Erl names the labelled step that failed, for example 108 for the
                    ' PressureValue ALTER.
                    MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in " _
                        & "PACPExportGrade.clsPTPACPUpgrade.PT_NASSCOUpdate at line " _
                        & Erl())
                    ' After the message the next statement runs, so a failed ALTER is followed by
                    ' the next one. SetVariable has no handler, so a failure inside it lands here,
                    ' and execution resumes after that call with the in-memory version still
                    ' raised to 4.4.
                    Resume Next
            End Select
        End Sub

        ''' <summary>
        ''' Adds the Grout category and the 4.4 condition codes, then adjusts existing codes, all
        ''' through one keyset recordset on mconPT. The recordset is opened on bare table names:
        ''' first ConditionCategories for Grout, then ConditionCodes. There, new codes are added
        ''' with AddNew, and existing ones are located with Find and edited in place. No transaction
        ''' is used, so each Update is written at once, and a duplicate is cancelled so that a rerun
        ''' inserts only what is missing.
        ''' </summary>
        Private Sub PT_NASSCOUpdateCodes()
            On Error GoTo ErrHandler
            ' The same Recordset object is closed and reopened to move from ConditionCategories to
            ' ConditionCodes, instead of being recreated.
            Dim rs As Recordset

100:        rs = New Recordset
102:        rs.Open("ConditionCategories", mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
104:        rs.AddNew()
106:        rs.Fields("ConditionCategory").Value = "Grout"
            ' The new category is marked for printing; its remaining columns take the table
            ' defaults.
            rs.Fields("Print").Value = True
108:        rs.Update()
110:        rs.Close()

112:        rs.Open("ConditionCodes", mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
114:        rs.AddNew()
116:        rs.Fields("ConditionCode").Value = "CH2"
118:        rs.Fields("Description").Value = "Crack Longitudinal Hinge, 2"
120:        rs.Fields("InspectionType").Value = 7
122:        rs.Fields("ConditionCategory").Value = "Crack"
            ' Besides code, description, type and category, only Structural is set; other columns
            ' take the table defaults.
            rs.Fields("Structural").Value = False
124:        rs.Update()
126:        rs.AddNew()
128:        rs.Fields("ConditionCode").Value = "CH3"
130:        rs.Fields("Description").Value = "Crack Longitudinal Hinge, 3"
132:        rs.Fields("InspectionType").Value = 7
134:        rs.Fields("ConditionCategory").Value = "Crack"
            ' The crack and fracture hinge codes use InspectionType 7. In the bit scheme that
            ' UpgradeDB combines with Or (1, 2 and 4), 7 carries all three bits.
            rs.Fields("Structural").Value = False
136:        rs.Update()
138:        rs.AddNew()
140:        rs.Fields("ConditionCode").Value = "CH4"
142:        rs.Fields("Description").Value = "Crack Longitudinal Hinge, 4"
144:        rs.Fields("InspectionType").Value = 7
146:        rs.Fields("ConditionCategory").Value = "Crack"
            rs.Fields("Structural").Value = False
148:        rs.Update()
150:        rs.AddNew()
152:        rs.Fields("ConditionCode").Value = "FH2"
154:        rs.Fields("Description").Value = "Fracture Longitudinal Hinge, 2"
156:        rs.Fields("InspectionType").Value = 7
158:        rs.Fields("ConditionCategory").Value = "Fracture"
            rs.Fields("Structural").Value = False
160:        rs.Update()
162:        rs.AddNew()
164:        rs.Fields("ConditionCode").Value = "FH3"
166:        rs.Fields("Description").Value = "Fracture Longitudinal Hinge, 3"
168:        rs.Fields("InspectionType").Value = 7
170:        rs.Fields("ConditionCategory").Value = "Fracture"
            rs.Fields("Structural").Value = False
172:        rs.Update()
174:        rs.AddNew()
176:        rs.Fields("ConditionCode").Value = "FH4"
178:        rs.Fields("Description").Value = "Fracture Longitudinal Hinge, 4"
180:        rs.Fields("InspectionType").Value = 7
182:        rs.Fields("ConditionCategory").Value = "Fracture"
            rs.Fields("Structural").Value = False
184:        rs.Update()

186:        rs.AddNew()
188:        rs.Fields("ConditionCode").Value = "GRT"
190:        rs.Fields("Description").Value = "Grout done at Location"
192:        rs.Fields("InspectionType").Value = 7
194:        rs.Fields("ConditionCategory").Value = "Grout"
            ' The Grout codes belong to the category inserted at the start of this method, which
            ' runs before any code. On a rerun, that category's duplicate is cancelled the same
            ' way a code's is.
            rs.Fields("Structural").Value = False
196:        rs.Update()
198:        rs.AddNew()
200:        rs.Fields("ConditionCode").Value = "GTFJ"
202:        rs.Fields("Description").Value = "Grout Air Test Fail Joint"
204:        rs.Fields("InspectionType").Value = 7
206:        rs.Fields("ConditionCategory").Value = "Grout"
            rs.Fields("Structural").Value = False
208:        rs.Update()
210:        rs.AddNew()
212:        rs.Fields("ConditionCode").Value = "GTFL"
214:        rs.Fields("Description").Value = "Grout Air Test Fail Lateral"
216:        rs.Fields("InspectionType").Value = 7
218:        rs.Fields("ConditionCategory").Value = "Grout"
            rs.Fields("Structural").Value = False
220:        rs.Update()
222:        rs.AddNew()
224:        rs.Fields("ConditionCode").Value = "GTPJ"
226:        rs.Fields("Description").Value = "Grout Air Test Pass Joint"
228:        rs.Fields("InspectionType").Value = 7
230:        rs.Fields("ConditionCategory").Value = "Grout"
            rs.Fields("Structural").Value = False
232:        rs.Update()
234:        rs.AddNew()
236:        rs.Fields("ConditionCode").Value = "GTPL"
238:        rs.Fields("Description").Value = "Grout Air Test Pass Lateral"
240:        rs.Fields("InspectionType").Value = 7
242:        rs.Fields("ConditionCategory").Value = "Grout"
            rs.Fields("Structural").Value = False
244:        rs.Update()
246:        rs.AddNew()
248:        rs.Fields("ConditionCode").Value = "GTUJ"
250:        rs.Fields("Description").Value = "Grout Air Test Unable Joint"
252:        rs.Fields("InspectionType").Value = 7
254:        rs.Fields("ConditionCategory").Value = "Grout"
            rs.Fields("Structural").Value = False
256:        rs.Update()
258:        rs.AddNew()
260:        rs.Fields("ConditionCode").Value = "GTUL"
262:        rs.Fields("Description").Value = "Grout Air Test Unable Lateral"
264:        rs.Fields("InspectionType").Value = 7
266:        rs.Fields("ConditionCategory").Value = "Grout"
            rs.Fields("Structural").Value = False
268:        rs.Update()

270:        rs.AddNew()
272:        rs.Fields("ConditionCode").Value = "LFAS"
274:        rs.Fields("Description").Value = "Lining Failure Annular Space"
276:        rs.Fields("InspectionType").Value = 7
278:        rs.Fields("ConditionCategory").Value = "Lining Failure"
            ' These lining-failure codes join LFDL and LFPH, which the pre-4 stage may have added;
            ' Find revisits those two further down.
            rs.Fields("Structural").Value = False
280:        rs.Update()
282:        rs.AddNew()
284:        rs.Fields("ConditionCode").Value = "LFBU"
286:        rs.Fields("Description").Value = "Lining Failure Bulges"
288:        rs.Fields("InspectionType").Value = 7
290:        rs.Fields("ConditionCategory").Value = "Lining Failure"
            rs.Fields("Structural").Value = False
            rs.Update()
292:        rs.AddNew()
294:        rs.Fields("ConditionCode").Value = "LFDC"
296:        rs.Fields("Description").Value = "Lining Failure Discoloration"
298:        rs.Fields("InspectionType").Value = 7
300:        rs.Fields("ConditionCategory").Value = "Lining Failure"
            rs.Fields("Structural").Value = False
302:        rs.Update()
304:        rs.AddNew()
306:        rs.Fields("ConditionCode").Value = "LFRS"
308:        rs.Fields("Description").Value = "Lining Failure Resin Slug"
310:        rs.Fields("InspectionType").Value = 7
312:        rs.Fields("ConditionCategory").Value = "Lining Failure"
            rs.Fields("Structural").Value = False
314:        rs.Update()

316:        rs.AddNew()
318:        rs.Fields("ConditionCode").Value = "TR"
320:        rs.Fields("Description").Value = "Tap Rehabilitated"
322:        rs.Fields("InspectionType").Value = 3
324:        rs.Fields("ConditionCategory").Value = "Tap"
            ' The tap rehabilitation codes use InspectionType 3, which holds bits 1 and 2 only,
            ' unlike the 7 of the codes above.
            rs.Fields("Structural").Value = False
            rs.Update()
326:        rs.AddNew()
328:        rs.Fields("ConditionCode").Value = "TRD"
330:        rs.Fields("Description").Value = "Tap Rehabilitated Defective"
332:        rs.Fields("InspectionType").Value = 3
334:        rs.Fields("ConditionCategory").Value = "Tap"
            rs.Fields("Structural").Value = False
336:        rs.Update()
338:        rs.AddNew()
340:        rs.Fields("ConditionCode").Value = "TRI"
342:        rs.Fields("Description").Value = "Tap Rehabilitated Intruding"
344:        rs.Fields("InspectionType").Value = 3
346:        rs.Fields("ConditionCategory").Value = "Tap"
            ' TRI is the last new code. Each Find below restarts at the first row
            ' (adBookmarkFirst), so their order does not matter. A code that is absent leaves the
            ' recordset at EOF, and the field writes after that Find raise errors that the handler
            ' shows and resumes past. The TF and TS codes are set to 2 outright, which drops any
            ' other bits they held.
            rs.Fields("Structural").Value = False
348:        rs.Update()

350:        rs.Find("ConditionCode='IS'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
352:        rs.Fields("ConditionCategory").Value = "Infiltration"
354:        rs.Fields("Structural").Value = False
356:        rs.Update()
358:        rs.Find("ConditionCode='ISSRL'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
360:        rs.Fields("ConditionCategory").Value = "Intruding Seal Material"
362:        rs.Fields("Structural").Value = False
364:        rs.Update()
366:        rs.Find("ConditionCode='LFDL'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
368:        rs.Fields("ConditionCategory").Value = "Lining Failure"
370:        rs.Fields("Structural").Value = False
372:        rs.Update()
374:        rs.Find("ConditionCode='LFPH'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
376:        rs.Fields("ConditionCategory").Value = "Lining Failure"
378:        rs.Fields("Structural").Value = False
380:        rs.Update()
382:        rs.Find("ConditionCode='TF'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
384:        rs.Fields("InspectionType").Value = 2 'SewerCode
386:        rs.Update()
388:        rs.Find("ConditionCode='TFB'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
390:        rs.Fields("InspectionType").Value = 2 'SewerCode
392:        rs.Update()
394:        rs.Find("ConditionCode='TFA'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
396:        rs.Fields("InspectionType").Value = 2 'SewerCode
398:        rs.Update()
400:        rs.Find("ConditionCode='TFC'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
402:        rs.Fields("InspectionType").Value = 2 'SewerCode
404:        rs.Update()
406:        rs.Find("ConditionCode='TFD'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
408:        rs.Fields("InspectionType").Value = 2 'SewerCode
410:        rs.Update()
412:        rs.Find("ConditionCode='TFI'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
414:        rs.Fields("InspectionType").Value = 2 'SewerCode
416:        rs.Update()
418:        rs.Find("ConditionCode='TS'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
420:        rs.Fields("InspectionType").Value = 2 'SewerCode
422:        rs.Update()
424:        rs.Find("ConditionCode='TSB'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
426:        rs.Fields("InspectionType").Value = 2 'SewerCode
428:        rs.Update()
430:        rs.Find("ConditionCode='TSA'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
432:        rs.Fields("InspectionType").Value = 2 'SewerCode
434:        rs.Update()
436:        rs.Find("ConditionCode='TSC'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
438:        rs.Fields("InspectionType").Value = 2 'SewerCode
440:        rs.Update()
442:        rs.Find("ConditionCode='TSD'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
444:        rs.Fields("InspectionType").Value = 2 'SewerCode
446:        rs.Update()
448:        rs.Find("ConditionCode='TSI'", 0, SearchDirectionEnum.adSearchForward, BookmarkEnum.adBookmarkFirst)
450:        rs.Fields("InspectionType").Value = 2 'SewerCode
452:        rs.Update()
454:        rs.Close()
            Exit Sub

ErrHandler:
            Select Case Err.Number
                ' A code that already exists: CancelUpdate discards the pending AddNew so the next
                ' AddNew starts clean. Existing codes are left as they are, so a rerun adds only
                ' the missing ones.
                Case -2147217887
                    rs.CancelUpdate()
                    Resume Next
                Case Else
                    ' Any other error is shown, and execution resumes at the next statement.
                    MsgBox("Error " & Err.Number & ".  " & Err.Description & vbCrLf & "in " _
                        & "PACPExportGrade.clsPTPACPUpgrade.PT_NASSCOUpdateCodes at line " _
                        & Erl())
                    Resume Next
            End Select
        End Sub

        ''' <summary>
        ''' Creates or overwrites one Variables row, outside any transaction. Quotes are doubled
        ''' only in the WHERE literal; the stored name is the raw text.
        ''' </summary>
        Private Sub SetVariable(ByVal strVariableName As String, ByVal strVariableValue As String)
            ' There is no error handler here, so a failure raises to the caller. When
            ' PT_NASSCOUpdate is the caller, its handler shows the error and resumes after the
            ' call.
            Dim strSQL As String
            Dim rs As Recordset

            strSQL = "SELECT * FROM Variables WHERE VariableName = '" & Replace(strVariableName, "'", "''") & "'"
            rs = New Recordset
            ' A keyset cursor with pessimistic locking lets the matched row be edited and saved
            ' through this same recordset.
            rs.Open(strSQL, mconPT, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
            ' EOF on this freshly opened recordset means no row matched the name.
            If rs.EOF Then
                rs.AddNew()
                rs.Fields("VariableName").Value = strVariableName
                rs.Fields("VariableValue").Value = strVariableValue
                rs.Update()
            Else
                ' Only the first matching row is rewritten. Any further rows with the same name
                ' keep their old values, and LorriLiaPACPDB also reads only the first.
                rs.Fields("VariableName").Value = strVariableName
                rs.Fields("VariableValue").Value = strVariableValue
                rs.Update()
            End If
            rs.Close()
            rs = Nothing
        End Sub
    End Class
End Namespace
