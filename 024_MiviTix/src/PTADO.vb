' Provides static helpers that read Jet database files through two APIs: ADO.NET OleDb for schema
' queries, and COM ADODB for connections, recordsets and stored variables. ValidateMinMax gets its
' connection from the private LogicFileConnect, and FieldsFromNamingConvention gets its connection
' from OpenConnection; each closes that connection in its own Finally block. Every function with a
' Try block catches all exceptions and returns a neutral result: Nothing, OleDbType.Empty, an
' empty string, an empty dictionary, or the caller's input unchanged. GaldeVio is a date picker
' that shows a blank by setting the base CustomFormat to a single space, while it keeps the
' caller's real format in a separate field.
#Region " Imports "
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.Odbc
Imports OleDb
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports ADODB
#End Region

#Region " PTADO "

''' <summary>
''' Hiding the class from COM keeps these helpers out of any exported type library, although they
''' use ADODB interop internally.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class PTADO

    ''' <summary>
    ''' Selects which provider settings OpenConnection applies; Jet40 is the only member, so any
    ''' other value would leave the ADODB provider unset.
    ''' </summary>
    Public Enum Providers
        Jet40 = 0
    End Enum

    ''' <summary>
    ''' Looks up the declared default of one column by reading the Columns schema rowset for the
    ''' table. It returns Nothing when the column is not found or when any step throws.
    ''' </summary>
    Public Shared Function DefaultValue(ByVal ConnectionString As String, _
                                        ByVal TableName As String, _
                                        ByVal ColumnName As String) As Object

        Dim objDefault As Object = Nothing

        Dim dataSchema As DataTable = Nothing

        Try
            Using conn As New OleDbConnection(ConnectionString)
                conn.Open()
                ' The restriction array is ordered catalog, schema, table, column, so only the
                ' table is filtered here; the column is matched in the loop below.
                dataSchema = conn.GetOleDbSchemaTable _
                    (OleDbSchemaGuid.Columns, _
                     New Object() {Nothing, Nothing, TableName, Nothing})
            End Using
            ' The schema DataTable is filled in memory, so it can still be read after the Using
            ' block has disposed the connection.
            For Each dataRow As DataRow In dataSchema.Rows
                ' The comparison ignores case, so "depth" matches a schema column named "DEPTH".
                ' The first match wins.
                If dataRow("COLUMN_NAME").ToString().ToUpper() = ColumnName.ToUpper() Then
                    ' The value may be DBNull when the column has no default; it is returned as
                    ' is.
                    objDefault = dataRow("COLUMN_DEFAULT")
                    Exit For
                End If
            Next
            Return objDefault
        Catch ex As Exception
            Return Nothing
        Finally
            If Not dataSchema Is Nothing Then
                dataSchema.Dispose()
            End If
            dataSchema = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds a read-only logic database and opens it with ADODB. The search checks the common
    ''' program files folder first, then the application folder, and then a path stored in the
    ''' registry. It returns Nothing if no file exists or the open fails, and the caller must close
    ''' the returned connection.
    ''' </summary>
    Private Shared Function LogicFileConnect() As ADODB.Connection

        Dim conLogicFile As ADODB.Connection

        Dim CommonFolder As String = ""
        Dim RegKey As String = ""
        Dim strLogicFile As String = ""

        conLogicFile = Nothing

        Try

            CommonFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonProgramFiles)

            'Get the location of the logic file
            '================================================================
            '1. Check the common folder for the file
            strLogicFile = Path.Combine(CommonFolder, "Mirelia Technologies\PACPLogicv603.src")
            If Not File.Exists(strLogicFile) Then
                '2. Check the application directory
                strLogicFile = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "PACPLogicv603.src")
                If Not File.Exists(strLogicFile) Then
                    '3. Get it from registry
                    RegKey = "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\NASSCO Exchange"
                    ' Registry.GetValue returns Nothing when the key is missing, and "" when the
                    ' value is missing; either way CStr gives "", File.Exists then fails, and the
                    ' function returns Nothing.
                    strLogicFile = CStr(Registry.GetValue(RegKey, "PACPLogicFile", ""))
                End If
            End If
            '================================================================

            If File.Exists(strLogicFile) Then

                conLogicFile = New ADODB.Connection
                With conLogicFile
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    .ConnectionString = "Data Source=" & strLogicFile
                    .Mode = ConnectModeEnum.adModeRead
                    Try
                        .Open()
                    Catch exOpen As Exception
                        ' If a plain read-mode open throws, a second attempt asks for exclusive
                        ' sharing as well. If that also throws, the outer Catch returns Nothing.
                        .Mode = ConnectModeEnum.adModeRead Or ConnectModeEnum.adModeShareExclusive
                        .Open()
                    End Try
                End With

            End If

            Return conLogicFile

        Catch ex As Exception
            Return Nothing
        Finally
            ' Clearing the local here does not affect the connection object already chosen as the
            ' return value.
            conLogicFile = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Clamps a numeric text value to the Min/Max row in the logic database for a field, and can
    ''' round it to eighths and format it to a set number of decimals. The first matching row is
    ''' used, and rows whose table is 'All' also count. Empty input, no logic file, no matching row,
    ''' or any error returns Data unchanged.
    ''' </summary>
    Public Shared Function ValidateMinMax(ByVal Data As String, ByVal FieldName As String, _
                                          ByVal TableName As String, ByVal IsImperial As Boolean) As String

        Dim conLogicFile As ADODB.Connection = Nothing
        Dim rsMinMax As ADODB.Recordset = Nothing
        Dim strMinMaxVal As String = ""

        Dim strOpen As String
        Dim strPlaces As String

        Try

            If Data.Length <= 0 Then Return Data
            If FieldName.Length <= 0 Then Return Data

            conLogicFile = LogicFileConnect()
            If conLogicFile Is Nothing Then Return Data
            If conLogicFile.State <> ObjectStateEnum.adStateOpen Then Return Data

            rsMinMax = New ADODB.Recordset

            ' Quotes are doubled so that names containing an apostrophe still form a valid
            ' literal.
            strOpen = "SELECT * FROM Valid_MinMax WHERE FieldName = '" & Replace(FieldName, "'", "''") & "' " & _
                "AND (TableName = '" & Replace(TableName, "'", "''") & "' OR TableName = 'All')"
            ' Rows flagged 3 match both unit systems; otherwise imperial calls accept flag 1 and
            ' the rest accept flag 2.
            If IsImperial = True Then
                strOpen = strOpen & " AND (ImperialFlag = 1 OR ImperialFlag = 3)"
            Else
                strOpen = strOpen & " AND (ImperialFlag = 2 OR ImperialFlag = 3)"
            End If
            rsMinMax.Open(strOpen, conLogicFile, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            If rsMinMax.State <> ObjectStateEnum.adStateOpen Then Return Data

            strMinMaxVal = Data

            If rsMinMax.EOF = False Then

                ' Val reads leading digits with '.' as the separator and gives 0 for non-numeric
                ' text. So "abc" compares as 0 and is raised to MinVal whenever MinVal is above 0.
                If Val(strMinMaxVal) < Val(rsMinMax.Fields("MinVal").Value) Then
                    strMinMaxVal = CStr(Val(rsMinMax.Fields("MinVal").Value))
                End If

                If Val(strMinMaxVal) > Val(rsMinMax.Fields("MaxVal").Value) Then
                    strMinMaxVal = CStr(Val(rsMinMax.Fields("MaxVal").Value))
                End If

                If CBool(rsMinMax.Fields("NearestEighth").Value) = True Then
                    ' Scales by 8, rounds to a whole number with Format, then divides back. For
                    ' example, 3.3 gives 26.4, which becomes "26", which becomes 3.25.
                    strMinMaxVal = CStr(Val(Format((Val(strMinMaxVal) * 8.0), "0")) / 8.0)
                End If

                strPlaces = "0"
                If Val(rsMinMax.Fields("Decimals").Value) > 0 Then
                    ' With Decimals = 2 the pattern becomes "0.00", so 3.25 formats as "3.25", and
                    ' a clamped 10 formats as "10.00". This ToString uses the current culture's
                    ' decimal separator.
                    strPlaces = strPlaces & "." & StrDup(CInt(Val(rsMinMax.Fields("Decimals").Value)), "0")
                End If
                strMinMaxVal = Val(strMinMaxVal).ToString(strPlaces)

            End If

            Return strMinMaxVal

        Catch ex As Exception
            Return Data
        Finally
            ' The recordset and connection are closed here on every path, including the early
            ' returns above, because LogicFileConnect hands over an open connection.
            If rsMinMax Is Nothing = False Then
                If rsMinMax.State = ObjectStateEnum.adStateOpen Then rsMinMax.Close()
                rsMinMax = Nothing
            End If
            If conLogicFile Is Nothing = False Then
                If conLogicFile.State = ObjectStateEnum.adStateOpen Then conLogicFile.Close()
                conLogicFile = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the OleDb type of a named column by opening the database with a Jet password and
    ''' scanning the Columns schema rowset. Missing arguments, a missing file, an unknown column or
    ''' any error give OleDbType.Empty.
    ''' </summary>
    Public Shared Function GetFieldType(ByVal DBPath As String, ByVal TableName As String, _
                                        ByVal FieldName As String) As OleDbType

        Dim conDB As OleDbConnection = Nothing
        Dim dt As DataTable = Nothing

        Dim ResultType As OleDbType = OleDbType.Empty

        Try

            If String.IsNullOrEmpty(DBPath) Then Return OleDbType.Empty
            If File.Exists(DBPath) = False Then Return OleDbType.Empty
            If String.IsNullOrEmpty(TableName) Then Return OleDbType.Empty
            If String.IsNullOrEmpty(FieldName) Then Return OleDbType.Empty

            conDB = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                                        DBPath & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            conDB.Open()

            dt = conDB.GetOleDbSchemaTable _
                (OleDbSchemaGuid.Columns, _
                 New Object() {Nothing, Nothing, TableName, Nothing})
            For Each dr As DataRow In dt.Rows
                If dr("COLUMN_NAME").ToString.ToUpper = FieldName.ToUpper Then
                    ' DATA_TYPE holds the OLE DB type number, and the OleDbType enum uses those
                    ' same numbers, so the cast maps it directly.
                    Return CType(CInt(dr("DATA_TYPE")), OleDbType)
                End If
            Next
            Return ResultType

        Catch ex As Exception
            Return OleDbType.Empty
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
            dt = Nothing
            If Not conDB Is Nothing Then
                If conDB.State <> ConnectionState.Closed Then
                    conDB.Close()
                End If
                conDB.Dispose()
            End If
            conDB = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns True for the integer, floating and decimal OleDb types listed below and False for
    ''' all others, including Currency and the text types. The function has no As clause, so it
    ''' returns a Boolean inside an Object.
    ''' </summary>
    Public Shared Function TypeNumeric(ByVal DataType As OleDb.OleDbType)

        Select Case DataType
            Case OleDbType.BigInt, OleDbType.Decimal, OleDbType.Double, OleDbType.Integer, OleDbType.Numeric, _
                 OleDbType.Single, OleDbType.TinyInt, OleDbType.SmallInt, OleDbType.UnsignedBigInt, OleDbType.UnsignedInt, _
                 OleDbType.UnsignedSmallInt, OleDbType.UnsignedTinyInt, OleDbType.VarNumeric
                TypeNumeric = True
            Case Else
                TypeNumeric = False
        End Select

    End Function

    ''' <summary>
    ''' Same test as the overload above, applied to ADODB type codes so that callers holding ADODB
    ''' field types get the same answer.
    ''' </summary>
    Public Shared Function TypeNumeric(ByVal DataType As ADODB.DataTypeEnum)

        Select Case DataType
            Case DataTypeEnum.adBigInt, DataTypeEnum.adDecimal, DataTypeEnum.adDouble, DataTypeEnum.adInteger, _
                 DataTypeEnum.adNumeric, DataTypeEnum.adSingle, DataTypeEnum.adSmallInt, DataTypeEnum.adTinyInt, _
                 DataTypeEnum.adUnsignedBigInt, DataTypeEnum.adUnsignedInt, DataTypeEnum.adUnsignedSmallInt, _
                 DataTypeEnum.adUnsignedTinyInt, DataTypeEnum.adVarNumeric
                TypeNumeric = True
            Case Else
                TypeNumeric = False
        End Select

    End Function

    ''' <summary>
    ''' Reads the 'MH MPEG Filter' variable and collects each name written between braces, adding
    ''' the name as both key and value. For example, "{Street}_{Date}" yields Street and Date. A
    ''' missing row, a Null value, or a name repeated inside braces makes a step throw, and the
    ''' function then returns an empty dictionary.
    ''' </summary>
    Public Shared Function FieldsFromNamingConvention(ByVal DB_Path As String) As Dictionary(Of String, String)

        'Evaluate the naming convention to get the pieces used

        Dim conDB As ADODB.Connection = Nothing
        Dim rsNC As ADODB.Recordset = Nothing

        Dim fieldDict As Dictionary(Of String, String)

        Dim i As Integer

        Dim strSQL As String = ""
        Dim strNC As String = ""
        Dim strChar As String = ""
        Dim strCode As String = ""
        Dim boolGetCode As Boolean = False

        fieldDict = Nothing

        Try

            conDB = OpenConnection(DB_Path, ConnectModeEnum.adModeRead, Providers.Jet40)

            If conDB Is Nothing Then
                Return New Dictionary(Of String, String)
            ElseIf conDB.State <> ObjectStateEnum.adStateOpen Then
                Return New Dictionary(Of String, String)
            End If

            rsNC = New ADODB.Recordset
            strSQL = "SELECT VariableValue FROM Variables WHERE VariableName = 'MH MPEG Filter'"
            rsNC.Open(strSQL, conDB, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            strNC = CStr(rsNC.Fields("VariableValue").Value)
            rsNC.Close()
            rsNC = Nothing
            ' The connection is closed before parsing starts, because the loop below only works on
            ' the string it has already read.
            conDB.Close()
            conDB = Nothing

            fieldDict = New Dictionary(Of String, String)

            For i = 1 To Len(strNC) Step 1
                strChar = Mid(strNC, i, 1)
                Select Case strChar
                    Case "{"
                        ' An opening brace does not clear strCode, so in "{a{b}" the collected
                        ' text runs on and the result is "ab".
                        boolGetCode = True
                    Case "}"
                        boolGetCode = False
                        ' Text after an unclosed opening brace is never added. Empty braces "{}"
                        ' add an empty-string key.
                        fieldDict.Add(strCode, strCode)
                        strCode = ""
                    Case Else
                        If boolGetCode Then
                            strCode = strCode & strChar
                        End If
                End Select
            Next

            Return fieldDict

        Catch ex As Exception
            Return New Dictionary(Of String, String)
        Finally
            If Not rsNC Is Nothing Then
                If rsNC.State = ObjectStateEnum.adStateOpen Then
                    rsNC.Close()
                End If
                rsNC = Nothing
            End If
            If Not conDB Is Nothing Then
                If conDB.State = ObjectStateEnum.adStateOpen Then
                    conDB.Close()
                End If
                conDB = Nothing
            End If
            ' This clears only the local variable; the dictionary returned above still reaches the
            ' caller.
            fieldDict = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the text of one row in the Variables table, matched by name without regard to case,
    ''' or "" when the row is not found or anything fails. A path containing "|" is read as
    ''' "catalog|server" and opened through SQL Server OLE DB; any other path is opened as a Jet
    ''' file.
    ''' </summary>
    Public Overloads Shared Function VariableGet(ByVal strDBPath As String, _
                                                 ByVal strVariableName As String) As String

        Dim conDB As ADODB.Connection = Nothing
        Dim rsVars As ADODB.Recordset = Nothing

        Dim NCTable As String = ""
        Dim NCValue As String = ""
        Dim NCName As String = ""

        Try

            NCTable = "Variables"
            NCValue = "VariableValue"
            NCName = "VariableName"

            ' The "|" test needs IndexOf > 0, so a string that starts with "|" only passes if a
            ' file by that name exists.
            If File.Exists(strDBPath) = True Or strDBPath.IndexOf("|") > 0 Then

                conDB = New ADODB.Connection
                With conDB
                    If InStr(1, strDBPath, "|") > 0 Then
                        .ConnectionString = "Provider=SQLOLEDB;Data Source='" & Split(strDBPath, "|")(1) & "';" & _
                                            "Initial Catalog='" & Split(strDBPath, "|")(0) & "';" & _
                                            "User ID='sa';Password='YOUR_DB_PASSWORD';"
                    Else
                        Try
                            File.SetAttributes(strDBPath, File.GetAttributes(strDBPath) And Not (FileAttributes.ReadOnly))
                        Catch exSetAttributes As Exception
                            'Unable to clear read-only bit, continue on!
                        End Try
                        .Provider = "Microsoft.Jet.OLEDB.4.0"
                        .Properties("Jet OLEDB:Database Password").Value = "YOUR_DB_PASSWORD"
                        .ConnectionString = "Data Source=" & strDBPath
                        .Mode = ConnectModeEnum.adModeRead
                        ' If the read-only bit could not be cleared above, the open asks for
                        ' exclusive sharing together with read mode.
                        If (File.GetAttributes(strDBPath) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                            .Mode = .Mode Or ConnectModeEnum.adModeShareExclusive
                        End If
                    End If
                    .Open()
                End With

                rsVars = New ADODB.Recordset
                With rsVars
                    .Open("SELECT * FROM " & NCTable, conDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                    If .State = ObjectStateEnum.adStateOpen Then
                        While .EOF = False
                            If UCase(.Fields(NCName).Value) = UCase(strVariableName) Then
                                ' A Null field comes back through interop as DBNull rather than
                                ' Nothing, so it takes the Else branch and returns DBNull's empty
                                ' ToString.
                                If .Fields(NCValue).Value Is Nothing Then
                                    Exit While
                                Else
                                    VariableGet = .Fields(NCValue).Value.ToString
                                    Return VariableGet
                                End If
                            End If
                            .MoveNext()
                        End While
                    Else
                        ' When the Variables query leaves the recordset closed, the two
                        ' point-field names are read instead from the same-named column of the
                        ' first Reports row.
                        If strVariableName.ToUpper = "ENTRYPOINTFIELD" Or strVariableName = "EXITPOINTFIELD" Then
                            .Open("SELECT * FROM Reports", conDB, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                            If .State = ObjectStateEnum.adStateOpen Then
                                If .Fields(strVariableName).Value Is Nothing Then
                                    VariableGet = ""
                                    Return VariableGet
                                Else
                                    VariableGet = .Fields(strVariableName).Value.ToString
                                    Return VariableGet
                                End If
                            End If
                        End If
                    End If
                End With

            End If

            VariableGet = ""
            Return VariableGet

        Catch ex As Exception
            VariableGet = ""
            Return VariableGet
        Finally
            If rsVars Is Nothing = False Then
                If rsVars.State = ObjectStateEnum.adStateOpen Then rsVars.Close()
                rsVars = Nothing
            End If
            If conDB Is Nothing = False Then
                If conDB.State = ObjectStateEnum.adStateOpen Then conDB.Close()
                conDB = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Closes the connection if it is open, and, because the argument is ByRef, also sets the
    ''' caller's variable to Nothing. Any error is ignored.
    ''' </summary>
    Public Shared Sub DestroyConnection(ByRef conDB As ADODB.Connection)

        Try
            If conDB Is Nothing = False Then
                If conDB.State = ObjectStateEnum.adStateOpen Then
                    conDB.Close()
                End If
            End If
            conDB = Nothing
        Catch ex As Exception
            'Destroy wrapper, failure here okay
        End Try

    End Sub

    ''' <summary>
    ''' Opens an ADODB connection to an existing Jet file with the provider's password set. It
    ''' returns the open connection, or Nothing on an empty path, a missing file or a failed open,
    ''' and the caller owns the connection and must close it.
    ''' </summary>
    Public Shared Function OpenConnection(ByVal DBPath As String, ByVal Mode As ADODB.ConnectModeEnum, Optional ByVal Provider As Providers = Providers.Jet40) As ADODB.Connection

        Dim conDB As ADODB.Connection = Nothing

        Try

            If DBPath.Length <= 0 Then Return Nothing
            If File.Exists(DBPath) = False Then Return Nothing

            Try
                'Turn off read-only bit to open connection
                '----------------------------------------------------------------
                File.SetAttributes(DBPath, File.GetAttributes(DBPath) And Not (FileAttributes.ReadOnly))
                '----------------------------------------------------------------
            Catch exSetAttributes As Exception
                'Unable to clear read-only bit, continue on!
            End Try

            conDB = New ADODB.Connection
            With conDB
                Select Case Provider
                    Case Providers.Jet40
                        .Provider = "Microsoft.Jet.OLEDB.4.0"
                        .Properties("Jet OLEDB:Database Password").Value = "YOUR_DB_PASSWORD"
                End Select
                'Is file read-only?
                '-------------------------
                If (File.GetAttributes(DBPath) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                    ' If the file is still read-only after the attempt to clear the bit, the
                    ' requested Mode is overridden with read plus exclusive sharing.
                    .Mode = ConnectModeEnum.adModeRead Or ConnectModeEnum.adModeShareExclusive
                Else
                    .Mode = Mode
                End If
                '-------------------------
                .ConnectionString = "Data Source=" & DBPath
                .Open()
            End With
            Return conDB

        Catch ex As Exception
            ' On failure, any connection that did open is closed before Nothing is returned, so no
            ' open connection is left behind.
            If Not conDB Is Nothing Then
                If conDB.State = ObjectStateEnum.adStateOpen Then
                    conDB.Close()
                End If
            End If
            conDB = Nothing
            Return Nothing
        End Try

    End Function

End Class

#End Region
''' <summary>
''' Date picker that can show an empty value. A blank is shown when the base CustomFormat is set to
''' a single space, while mstrCustomFormat keeps the format to restore once a real date is set.
''' </summary>
Friend Class GaldeVio
    Inherits DateTimePicker

    ''' <summary>
    ''' Holds the last non-blank format; it starts as a single space so the control is blank until a
    ''' format is given.
    ''' </summary>
    Private mstrCustomFormat As String = " "

    Protected Overrides Sub InitLayout()
        MyBase.InitLayout()

        ' An empty format from the designer is replaced by the blank space; a real format is
        ' recorded so it can be restored later.
        If String.IsNullOrEmpty(MyBase.CustomFormat) = True Then
            MyBase.CustomFormat = mstrCustomFormat
        ElseIf MyBase.CustomFormat.Trim.Length > 0 Then
            mstrCustomFormat = MyBase.CustomFormat
        End If
    End Sub

    Protected Overrides Sub OnValueChanged(ByVal eventargs As System.EventArgs)

        'If blank, we want to show that in the control
        '----------------------------------------------------------
        If MyBase.Value.Ticks = 0 Then
            ' The unqualified CustomFormat calls the property declared below. That property blanks
            ' the base format but keeps mstrCustomFormat, so the remembered format survives.
            CustomFormat = " "
        Else
            CustomFormat = mstrCustomFormat
        End If
        '----------------------------------------------------------
        MyBase.OnValueChanged(eventargs)
    End Sub

    Public Overloads Property Value() As System.DateTime
        Get
            ' The getter reports "no date" (0 ticks) whenever the base format is blank, whatever
            ' date the base control still holds.
            If MyBase.CustomFormat Is Nothing = False Then
                If MyBase.CustomFormat.Trim.Length > 0 Then Return MyBase.Value
            End If
            Return Nothing
        End Get
        Set(ByVal newValue As System.DateTime)
            ' A zero-tick value hides the date (the base Value keeps its previous date) and, when a
            ' date was showing, raises ValueChanged as a changed date does; the blank is redrawn.
            If newValue.Ticks = 0 Then
                Dim bolShown As Boolean = Me.Value.Ticks > 0
                CustomFormat = " "
                Invalidate()
                If bolShown Then MyBase.OnValueChanged(EventArgs.Empty)
            Else
                CustomFormat = mstrCustomFormat
                MyBase.Value = newValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the remembered format rather than the base one. For example, after
    ''' setting "dd/MM/yyyy" and then a zero-tick Value, the base format is " " but the getter still
    ''' returns "dd/MM/yyyy".
    ''' </summary>
    Public Overloads Property CustomFormat() As String
        Get
            Return mstrCustomFormat
        End Get
        Set(ByVal newValue As String)
            ' Only non-blank values are remembered; Nothing or whitespace blanks the display
            ' without losing the stored format.
            If newValue Is Nothing = False AndAlso newValue.Trim.Length > 0 Then
                mstrCustomFormat = newValue
            End If
            If newValue Is Nothing OrElse newValue.Trim.Length = 0 Then
                MyBase.CustomFormat = " "
            Else
                MyBase.CustomFormat = newValue
            End If
        End Set
    End Property

End Class
