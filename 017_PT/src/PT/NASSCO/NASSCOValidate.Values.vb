' Validates exchange-format inspection data against empty template databases and a logic database,
' and supplies the helpers that work needs. ValidateNASSCOData builds the shared problem table and
' starts the background workers. WarningLevelCheck later reads that table to set the warning and
' invalid flags and to raise one event per invalid inspection. Values are checked against lookup
' tables on the destination connection mconDest, dates are parsed with a fallback for compact
' text, and problem rows are labelled with readable inspection names. Template and logic files are
' searched for in the application folder, under common program files and in a folder read from the
' machine registry.
Imports ADODB
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace PT.NASSCO
Partial Public Class NASSCOValidate

    ' determines whether a value is valid
    Private Function NASSCOValueValidate(ByVal strValidationTable As String, ByVal value As Object, ByVal TargetField As ADOR.Field) As Boolean

        ' A null value passes only when the target field is not marked non-nullable, either in its
        ' recordset attributes or in the catalog. A non-null value passes only when the named
        ' lookup table holds a matching row.
        Dim rsValidation As New ADOR.Recordset
        Dim strSql As String
        Dim ValidateNASSCOValue As Boolean

        ' The starting "required" answer comes from the field attributes: a clear adFldIsNullable
        ' bit means the column rejects nulls.
        ValidateNASSCOValue = (TargetField.Attributes And ADOR.FieldAttributeEnum.adFldIsNullable) = 0
        ' The recordset attributes may report a column as nullable, so the base table's catalog
        ' definition is checked as a second source.
        If ValidateNASSCOValue = False Then ValidateNASSCOValue = DestinationFieldIsRequired(TargetField.Properties("BASETABLENAME").Value.ToString, TargetField.Name)

        If IsDBNull(value) Then
            ' Null is valid exactly when the field is not required, so the required flag is
            ' inverted.
            Return ValidateNASSCOValue = False
        Else

            ' The two manhole lookup tables key their entries on a Code column; every other lookup
            ' table uses a Value column.
            If strValidationTable = "Valid_MH_Components" Or strValidationTable = "Valid_MH_Codes" Then
                ' Single quotes are doubled so that a value such as O'Brien still forms one string
                ' literal.
                strSql = "SELECT * FROM [" & strValidationTable & "] WHERE Code = '" & value.ToString.Replace("'", "''") & "'"
            Else
                strSql = "SELECT * FROM [" & strValidationTable & "] WHERE Value = '" & value.ToString.Replace("'", "''") & "'"
            End If

            Try
                ' A static cursor makes RecordCount report the real row count instead of -1.
                rsValidation.Open(strSql, mconDest, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                ValidateNASSCOValue = rsValidation.RecordCount > 0
                rsValidation.Close()
            Catch ex As Exception
                ' Any failure, such as a missing lookup table, treats the value as invalid.
                ValidateNASSCOValue = False
            End Try
            rsValidation = Nothing
        End If

        Return ValidateNASSCOValue

    End Function
    ''' <summary>
    ''' Reads the base table's column definition through an ADOX catalog on mconDest. A missing
    ''' table or column, or any other error, yields False, so the value is not forced to be present.
    ''' </summary>
    Private Function DestinationFieldIsRequired(ByVal tableName As String, ByVal fieldName As String) As Boolean
        Dim Catalog As New ADOX.Catalog

        Try
            Catalog.ActiveConnection = mconDest
            ' A column without the adColNullable flag cannot hold nulls and is therefore required.
            If (Catalog.Tables(tableName).Columns(fieldName).Attributes And ADOX.ColumnAttributesEnum.adColNullable) = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    'Describes why a source value does not fit the target field
    Private Function TypeMismatchDescription(ByVal objTargetField As ADOR.Field, ByVal objSourceField As ADOR.Field) As String
        Dim strDescription As String = ""

        ' The message is chosen by the family of the target type. For example, the text "abc" sent
        ' to an adInteger field named Depth gives "The field [Depth] requires a numeric value.
        ' The value 'abc' is not valid."
        Select Case objTargetField.Type
            Case ADOR.DataTypeEnum.adNumeric, ADOR.DataTypeEnum.adDouble, ADOR.DataTypeEnum.adSingle, ADOR.DataTypeEnum.adSmallInt, _
                ADOR.DataTypeEnum.adBigInt, ADOR.DataTypeEnum.adDecimal, ADOR.DataTypeEnum.adInteger
                strDescription = "The field [" & objTargetField.Name & "] requires a numeric value.  The value '" & objSourceField.Value.ToString & "' is not valid."
            Case ADOR.DataTypeEnum.adDate, ADOR.DataTypeEnum.adDBTimeStamp, ADOR.DataTypeEnum.adDBDate, ADOR.DataTypeEnum.adDBTime
                strDescription = "The field [" & objTargetField.Name & "] requires a valid date\time.  The value '" & objSourceField.Value.ToString & "' is not valid."
            Case Else
                ' For other types the message shows the ADO enum member's name, such as
                ' adVarWChar, rather than a friendly description.
                strDescription = "The field [" & objTargetField.Name & "] requires the data format [" & objTargetField.Type.ToString & "].  The value '" & objSourceField.Value.ToString & "' is not valid."
        End Select

        Return strDescription
    End Function

    'parses text for a date value, returns a .NET date
    Private Function DateParse(ByVal strDate As String, ByVal bStructural As Boolean, ByVal InspectionID As Long) As Date

        ' The culture-aware general parser is tried first. If it fails, an eight-character string
        ' is read as year, month and day packed together. Anything else becomes the default Date,
        ' and a structural problem is logged unless bStructural is True.
        Try
            Return DateTime.Parse(strDate)
        Catch
            If strDate.Length = 8 Then
                Dim strYear As String
                Dim strDay As String
                Dim strMonth As String

                ' For "20190315" this gives year 2019, month 03 and day 15.
                strYear = Left$(strDate, 4)
                strMonth = Mid$(strDate, 5, 2)
                strDay = Mid$(strDate, 7, 2)

                Dim strNewDate As String = strDay & "-" & strMonth & "-" & strYear

                Try
                    ' CInt throws for non-digit parts, and the Date constructor throws for
                    ' out-of-range parts such as month 13; both cases land in the Catch below.
                    Return New Date(CInt(strYear), CInt(strMonth), CInt(strDay))
                Catch
                    If bStructural = False Then _
                                LogDataProblem(mCurrentInspectionNameProc, "Invalid Date: " & strDate, DataProblem.dpStructural, True, mCurrentInspectionTypeProc, InspectionID)
                    ' New Date() is midnight on 1 January of year 1, which callers receive in
                    ' place of an unreadable date.
                    Return New Date()
                End Try
            Else
                If bStructural = False Then _
                                LogDataProblem(mCurrentInspectionNameProc, "Invalid Date: " & strDate, DataProblem.dpStructural, True, mCurrentInspectionTypeProc, InspectionID)
                Return New Date()
            End If
        End Try

    End Function

    'Locates the empty exchange file used for validation
    Private Function EmptyExchangeFile(ByVal MACP As Boolean, ByVal version As Single) As String
        ' Returns the expected path of the empty template for the given standard and version. The
        ' search tries the application folder, then a fixed subfolder of common program files,
        ' then a folder named in the registry.
        Dim strFile As String = ""
        Dim strPath As String
        Dim strMessage As String
        Dim strFolder As String

        If MACP Then
            ' Select Case True lets the last MACP case cover any version from 6.0 up to, but not
            ' including, 6.1.
            Select Case True
                Case version = 2.2F
                Case version = 4.2F
                    strFile = "MACPv425.src"
                Case version = 4.3F
                    strFile = "MACPv432.src"
                Case version = 4.4F
                    strFile = "MACPv440.src"
                Case version >= 6.0F And version < 6.1F
                    strFile = "MACPv605.src"
            End Select

            strPath = Path.Combine(My.Application.Info.DirectoryPath, strFile)
            If Not File.Exists(strPath) Then
                strPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Example Software\" & strFile)
                If Not File.Exists(strPath) Then
                    Try
                        ' A registry read or conversion failure is swallowed, leaving strPath at
                        ' the common program files candidate.
                        strFolder = CStr(GetRegValueM("MACPExchangeFolder", VariantType.String))
                        strPath = Path.Combine(strFolder, strFile)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Else
            ' PACP versions must match exactly. Versions 4.1 and 4.2 share one template, and so do
            ' 6.0, 6.02 and 6.03.
            Select Case version
                Case 2.2F
                    strFile = "PACPExchangev22.src"
                Case 4.2F, 4.1F
                    strFile = "PACPv420.src"
                Case 4.3F
                    strFile = "PACPv432.src"
                Case 4.4F
                    strFile = "PACP_LACPv442.src"
                Case 6.0F, 6.03F, 6.02F
                    strFile = "PACP_LACPv602.src"
            End Select

            strPath = Path.Combine(My.Application.Info.DirectoryPath, strFile)
            If Not File.Exists(strPath) Then
                strPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Example Software\" & strFile)
                If Not File.Exists(strPath) Then
                    Try
                        strFolder = CStr(GetRegValueM("PACPExchangeFolder", VariantType.String))
                        strPath = Path.Combine(strFolder, strFile)
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If

        ' The message box only informs the user; the missing path is still returned, so callers
        ' must cope with a file that is not there.
        If Not File.Exists(strPath) Then
            strMessage = "Validation requires empty NASSCO Exchange files for data validation.  Exchange file compliance cannot be established."
            strMessage = strMessage & vbCrLf & "Expected file location: " & strPath
            MessageBox.Show(strMessage, "Missing File", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If

        Return strPath
    End Function

    ''' <summary>
    ''' Must run before WarningLevelCheck, because it recreates the problem table that the check
    ''' reads. The MACP flag is stored in a field for later use.
    ''' </summary>
    Public Sub ValidateNASSCOData(bMACP As Boolean)

        mbMACPFile = bMACP

        ' Each call starts a fresh problem table, discarding problems from any earlier run. The
        ' table is created before either worker starts.
        mdtDataProblems = New DataTable
        mdtDataProblems.Columns.Add("InspectionName", GetType(String))
        mdtDataProblems.Columns.Add("Description", GetType(String))
        mdtDataProblems.Columns.Add("ProblemType", GetType(DataProblem))
        mdtDataProblems.Columns.Add("ProblemLevel", GetType(String))
        mdtDataProblems.Columns.Add("InspectionType", GetType(Integer))
        mdtDataProblems.Columns.Add("WarningOnly", GetType(Boolean))
        mdtDataProblems.Columns.Add("TimeStamp", GetType(DateTime))
        mdtDataProblems.Columns.Add("InspectionID", GetType(Long))

        ' The structural worker is skipped when only procedural checks are wanted; the procedural
        ' worker is always started, so both can run at once.
        If Not ProceduralOnly Then
            mBGWValidateNASSCOStruct = New BackgroundWorker
            mBGWValidateNASSCOStruct.WorkerReportsProgress = True
            mBGWValidateNASSCOStruct.WorkerSupportsCancellation = True
            mBGWValidateNASSCOStruct.RunWorkerAsync()
        End If

        mBGWValidateNASSCOProc = New BackgroundWorker
        mBGWValidateNASSCOProc.WorkerReportsProgress = True
        mBGWValidateNASSCOProc.WorkerSupportsCancellation = True
        mBGWValidateNASSCOProc.RunWorkerAsync()

    End Sub
    ''' <summary>
    ''' Sweeps the problem table once. Unclear and replacement problems only raise the warning flag,
    ''' while procedural, structural and foolish-procedural problems mark the data invalid and
    ''' record the inspection ID in the list for its inspection type.
    ''' </summary>
    Private Sub WarningLevelCheck()
        Dim DataProblemType As DataProblem

        ' Any error, such as a null InspectionType, silently abandons the rest of the sweep and
        ' leaves the lists partly filled.
        Try
            ' The ID lists are rebuilt on each call, but the two compliance flags are only set
            ' here and are never cleared.
            mlstInvalidInspectionsMain = New List(Of Long)
            mlstInvalidInspectionsMH = New List(Of Long)
            mlstInvalidInpsectionsLat = New List(Of Long)

            For Each drProblem As DataRow In mdtDataProblems.Rows
                DataProblemType = CType(drProblem("ProblemType"), DataProblem)
                If DataProblemType = DataProblem.dpUnclear Or _
                    DataProblemType = DataProblem.dpStructuralWithReplacement Or _
                    DataProblemType = DataProblem.dpProceduralWithReplacement Then
                    mbNonComplianceWarning = True
                End If
                If DataProblemType = DataProblem.dpProcedural Or _
                    DataProblemType = DataProblem.dpStructural Or _
                    DataProblemType = DataProblem.dpProceduralFoolish Then
                    mbNonComplianceInvalid = True
                    ' The Contains test means InvalidInspectionDetected fires once per inspection
                    ' ID per type, even when that inspection has many problems.
                    Select Case CType(drProblem("InspectionType"), MHLatMain)
                        Case MHLatMain.Main
                            If Not mlstInvalidInspectionsMain.Contains(drProblem("InspectionID")) Then _
                                mlstInvalidInspectionsMain.Add(drProblem("InspectionID")) : RaiseEvent InvalidInspectionDetected(CInt(drProblem("InspectionType")), CLng(drProblem("InspectionID")))
                        Case MHLatMain.Lateral
                            If Not mlstInvalidInpsectionsLat.Contains(drProblem("InspectionID")) Then _
                                mlstInvalidInpsectionsLat.Add(drProblem("InspectionID")) : RaiseEvent InvalidInspectionDetected(CInt(drProblem("InspectionType")), CLng(drProblem("InspectionID")))
                        Case MHLatMain.MH
                            If Not mlstInvalidInspectionsMH.Contains(drProblem("InspectionID")) Then _
                                mlstInvalidInspectionsMH.Add(drProblem("InspectionID")) : RaiseEvent InvalidInspectionDetected(CInt(drProblem("InspectionType")), CLng(drProblem("InspectionID")))
                    End Select
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a readable label for an inspection record. Any unexpected error gives "Unidentifiable
    ''' Segment".
    ''' </summary>
    Private Function NASSCOInspectionName(ByVal rsNASSCO As ADOR.Recordset, ByVal inspType As InspectionTypes) As String
        Dim InspectionDate As Date
        Dim strDate As String
        Dim strTime As String = ""
        Dim strName As String = ""

        Dim bUseManhole As Boolean

        Try
            If IsDBNull(rsNASSCO.Fields("Date").Value) Then
                ' A null date becomes a placeholder, so strDate is empty later only when a
                ' non-date value's own text is empty.
                strDate = "|Unknown Date|"
            Else
                Try
                    InspectionDate = CType(rsNASSCO.Fields("Date").Value, Date)
                    ' A date of 15 March 2019 is shown as "15-Mar-2019"; a value that will not
                    ' convert is shown as its raw text.
                    strDate = InspectionDate.ToString("dd-MMM-yyyy")
                Catch ex As Exception
                    strDate = rsNASSCO.Fields("Date").Value.ToString
                End Try
            End If
            If Not IsDBNull(rsNASSCO.Fields("Time").Value) Then
                Dim InspectionTime As Date

                Try
                    InspectionTime = CType(rsNASSCO.Fields("Time").Value, Date)
                    ' Times are shown like "2:05 PM"; manhole labels do not use them.
                    strTime = InspectionTime.ToString("h:mm tt")
                Catch ex As Exception
                    strTime = rsNASSCO.Fields("Time").Value.ToString
                End Try
            End If
            ' A manhole label is the manhole number plus the date. If that field is missing, an
            ' empty string is returned.
            If inspType = InspectionTypes.itManhole Then
                Dim strManhole As String = ""
                Try
                    If mbValidateLorriLia Then
                        strManhole = rsNASSCO.Fields("Manhole_Number").Value.ToString & " on " & strDate
                    Else
                        strManhole = rsNASSCO.Fields("Manhole_Number").Value.ToString & " on " & strDate
                    End If
                Catch
                    bUseManhole = True
                End Try

                Return strManhole
            ElseIf inspType = InspectionTypes.itLateral Then
                ' FieldExists guards against recordsets that lack the reference column, which
                ' would otherwise throw.
                If FieldExists(rsNASSCO, "Lateral_Segment_Reference") Then
                    strName = rsNASSCO.Fields("Lateral_Segment_Reference").Value.ToString
                Else
                    strName = "Unnamed Lateral"
                End If
                If strDate.Length > 0 Then strName = strName & " on " & strDate
                If strTime.Length > 0 Then strName = strName & " at " & strTime
            Else
                Try
                    ' Main labels join the upstream and downstream manholes with a hyphen, giving
                    ' for example "MH1-MH2 on 15-Mar-2019 at 2:05 PM".
                    strName = rsNASSCO.Fields("Upstream_MH").Value.ToString & "-" & rsNASSCO.Fields("Downstream_MH").Value.ToString
                Catch
                    bUseManhole = True
                End Try
                ' The underscore column names are tried first; if reading them fails, the same
                ' names with spaces are used.
                If bUseManhole Then strName = rsNASSCO.Fields("Upstream MH").Value.ToString & "-" & rsNASSCO.Fields("Downstream MH").Value.ToString
                ' When both custom settings are on, the pipe segment reference is put in front of
                ' the label, or "Empty PSR" when it is null or blank.
                If My.MySettings.Default.BrilelioCustom Then
                    If My.MySettings.Default.BrilelioPipeSegmentCompliance Then
                        If IsDBNull(rsNASSCO.Fields("Pipe_Segment_Reference").Value) OrElse String.IsNullOrEmpty(rsNASSCO.Fields("Pipe_Segment_Reference").Value.ToString) Then
                            strName = "Empty PSR " & strName
                        Else

                            strName = rsNASSCO.Fields("Pipe_Segment_Reference").Value.ToString & " " & strName
                        End If
                    End If
                End If

                If strDate.Length > 0 Then
                    strName = strName & " on " & strDate
                    If strTime.Length > 0 Then strName = strName & " at " & strTime
                Else
                    ' Without a date, the Purpose text, when present, is appended instead of date
                    ' and time.
                    If Not IsDBNull(rsNASSCO.Fields("Purpose").Value) Then strName = strName & " " & rsNASSCO.Fields("Purpose").Value.ToString
                End If
            End If
            Return strName
        Catch ex As Exception
            Return "Unidentifiable Segment"
        End Try

    End Function


    'Grabs values from the registry.
    Private Function GetRegValueM(ByVal ValueName As String, ByVal ReturnType As VariantType) As Object

        ' Reads a value from the exchange key under HKEY_LOCAL_MACHINE and converts it to the
        ' requested type.
        Dim KeyStr As String = "SOFTWARE\Example Software\NASSCO Exchange"
        Dim RegStr As String = "HKEY_LOCAL_MACHINE" & "\" & KeyStr
        Dim ValueReturn As String

        ' Registry.GetValue returns the supplied empty string when the value is missing, but
        ' Nothing when the key itself is missing.
        ValueReturn = Microsoft.Win32.Registry.GetValue(RegStr, ValueName, "")

        Select Case ReturnType
            Case VariantType.Boolean
                'Return False if an empty string
                If ValueReturn = "" Then
                    Return False
                Else
                    ' CType accepts "True", "False" or numeric text here. Any other text throws to
                    ' the caller, as do the numeric conversions below.
                    Return CType(ValueReturn, Boolean)
                End If
            Case VariantType.Decimal
                Return CType(ValueReturn, Decimal)
            Case VariantType.Double
                Return CType(ValueReturn, Double)
            Case VariantType.Single
                Return CType(ValueReturn, Single)
            Case VariantType.Integer
                Return CType(ValueReturn, Integer)
            Case Else
                ' Strings and any other requested type get the raw text back.
                Return ValueReturn
        End Select
    End Function
    ' Determines if the material is metal.  PACP logic requires this information.
    Private Function IsMetal(ByVal MaterialCode As String) As Boolean
        ' Matches whole material names, not short codes. Any other text, including an empty
        ' string, counts as non-metal.
        Select Case MaterialCode
            Case "Cast Iron", "Ductile Iron Pipe", "Plastic/Steel Composite", "Steel Pipe", _
            "Corrugated Metal Pipe"
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Chooses the logic database by version, finds it and opens a read-only connection in
    ''' mconLogic. On the first call only, it also caches the logic version. Problems are appended
    ''' to mstrValidationLogProc rather than thrown.
    ''' </summary>
    Private Sub LogicFileConnect(ByVal version As Single)
        Dim strLogicFileName As String
        Dim strCPDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
        Dim str As String

        ' For example, 4.2 and below use the v420 file, 4.4 uses v442, and 6.0 or later uses v603.
        If version <= 4.2 Then
            str = "PACPLogicv420.src"
        ElseIf version < 6 Then
            str = "PACPLogicv442.src"
        Else
            str = "PACPLogicv603.src"
        End If

        'The default location of the file, meaning that this is what it should be
        mstrLogicDB = IO.Path.Combine(strCPDirectory, "Example Software\" & str)
        strLogicFileName = mstrLogicDB
        ' The search order differs from the template files: common program files first, then the
        ' application folder, then the directory of the file path stored under PACPLogicFile.
        If Not File.Exists(mstrLogicDB) Then
            'A possibility if the MSI file is not run for final installation.
            '6.1.2 Onward -- Check application directory next.
            mstrLogicDB = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, str)
            If Not File.Exists(mstrLogicDB) Then
                Dim KeyStr As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Example Software\NASSCO Exchange"
                Dim strPath As String
                Try
                    strPath = IO.Path.GetDirectoryName(CType(Microsoft.Win32.Registry.GetValue(KeyStr, "PACPLogicFile", ""), String))
                    mstrLogicDB = IO.Path.Combine(strPath, str)
                Catch ex As Exception

                End Try
                ' The logged path is the first default candidate, not the last place tried.
                If Not File.Exists(mstrLogicDB) Then mstrValidationLogProc &= vbCrLf & "Missing Logic Validation File: " & strLogicFileName
            End If
        End If

        If File.Exists(mstrLogicDB) Then
            ' A new connection replaces mconLogic each time the file is found.
            mconLogic = New Connection
            Try
                With mconLogic
                    .Provider = mProvider
                    .ConnectionString = "Data Source=" & mstrLogicDB
                    .Mode = ADODB.ConnectModeEnum.adModeRead
                    .Open()
                End With
                ' mPACPLogicVersion acts as a cache: once it is non-zero, later connections skip
                ' the version query.
                If mPACPLogicVersion = 0 Then
                    Dim rsVer As New ADOR.Recordset
                    Dim strSql As String

                    strSql = "SELECT * FROM PACP_Version"

                    rsVer = New ADOR.Recordset
                    rsVer.Open(strSql, mconLogic, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    ' The last row of PACP_Version is taken as the current version.
                    rsVer.MoveLast()

                    ' Val reads the leading number from the text, so "6.03" gives 6.03. Text with
                    ' no leading number gives 0, so the query runs again on the next call.
                    mPACPLogicVersion = CType(Val(rsVer.Fields("Version").Value), Single)
                    rsVer.Close()
                    rsVer = Nothing
                End If
            Catch ex As Exception
                mstrValidationLogProc &= vbCrLf & "Logic Validation File could not be read: " & mstrLogicDB & " " & ex.Message
            End Try
        End If


    End Sub
    ''' <summary>
    ''' Follows the same search and connection steps as LogicFileConnect, but picks the file by a
    ''' flag: v442 when v4 is True, otherwise v603. Failures to open or read the file are ignored
    ''' without a log entry.
    ''' </summary>
    Private Sub LogicFileConnectOld(Optional ByVal v4 As Boolean = False)
        Dim strLogicFileName As String
        Dim strCPDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
        Dim str As String

        If v4 Then
            str = "PACPLogicv442.src"
        Else
            str = "PACPLogicv603.src"
        End If

        'The default location of the file, meaning that this is what it should be
        mstrLogicDB = IO.Path.Combine(strCPDirectory, "Example Software\" & str)
        strLogicFileName = mstrLogicDB
        If Not File.Exists(mstrLogicDB) Then
            'A possibility if the MSI file is not run for final installation.
            '6.1.2 Onward -- Check application directory next.
            mstrLogicDB = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, str)
            If Not File.Exists(mstrLogicDB) Then
                Dim KeyStr As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Example Software\NASSCO Exchange"
                Dim strPath As String
                Try
                    strPath = IO.Path.GetDirectoryName(CType(Microsoft.Win32.Registry.GetValue(KeyStr, "PACPLogicFile", ""), String))
                    mstrLogicDB = IO.Path.Combine(strPath, str)
                Catch ex As Exception

                End Try
                If Not File.Exists(mstrLogicDB) Then mstrValidationLogProc &= vbCrLf & "Missing Logic Validation File: " & strLogicFileName
            End If
        End If

        If File.Exists(mstrLogicDB) Then
            mconLogic = New Connection
            Try
                With mconLogic
                    .Provider = mProvider
                    .ConnectionString = "Data Source=" & mstrLogicDB
                    .Mode = ADODB.ConnectModeEnum.adModeRead
                    .Open()
                End With
                If mPACPLogicVersion = 0 Then
                    Dim rsVer As New ADOR.Recordset
                    Dim strSql As String

                    strSql = "SELECT * FROM PACP_Version"

                    rsVer = New ADOR.Recordset
                    rsVer.Open(strSql, mconLogic, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    rsVer.MoveLast()

                    mPACPLogicVersion = CType(Val(rsVer.Fields("Version").Value), Single)
                    rsVer.Close()
                    rsVer = Nothing
                End If
            Catch ex As Exception

            End Try
        End If


    End Sub

End Class
End Namespace
