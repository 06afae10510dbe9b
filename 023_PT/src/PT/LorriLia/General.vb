' Shared helpers for the LorriLia library tools: a ListView column sorter, registry reads and
' writes under HKEY_LOCAL_MACHINE, ADO connections to Jet database files, a MySQL connection,
' key-field lookups, a recursive file search and a relative-path builder. KeyFieldsGet is the main
' data path. It opens the database named by gstrLibraryDBPath through ConnectionADO and reads a
' semicolon list from the Variables table. When that list is empty it falls back to
' NamingConventionFields, which pulls brace-delimited names out of an MPEG filter value.
' gstrLibraryDBPath must therefore be set before KeyFieldsGet is called. GetFiles and FileSearch
' share the module field mMatchingFiles.
Imports System.Reflection
Imports System.Management
Imports System.IO
Imports System.Security.AccessControl
Imports ADODB
Imports MySql.Data.MySqlClient
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace PT.LorriLia
Module General
#Region "Comparer Class"
    ''' <summary>
    ''' Orders ListView items by the text of a single subitem column; the column index and direction
    ''' are fixed when the comparer is built, so changing either needs a new instance.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Private order As SortOrder

        Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
            col = column
            Me.order = order
        End Sub

        ''' <summary>
        ''' String.Compare is case-sensitive and culture-aware, so numbers compare as text and "10"
        ''' sorts before "9". Descending only negates the result: "b" against "a" gives a positive
        ''' value that becomes negative, which puts "b" first. SortOrder.None sorts ascending, and
        ''' an item with too few subitems for col throws.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim returnVal As Integer = -1
            returnVal = [String].Compare(CType(x, ListViewItem).SubItems(col).Text, _
                                        CType(y, ListViewItem).SubItems(col).Text)

            If order = SortOrder.Descending Then
                returnVal *= -1

            End If

            Return returnVal
        End Function
    End Class
#End Region
    ''' <summary>
    ''' Module-wide state shared by every caller; gstrLibraryDBPath is the database file that
    ''' KeyFieldsGet reads.
    ''' </summary>
    Public gbolAdmin As Boolean
    Public gstrInspectionDBPath As String
    Public gstrLibraryDBPath As String
    Public gstrLibraryName As String
    Public gconLibraryADO As ADODB.Connection

    Public Enum ReturnTypes
        [Boolean] = 0
        [String] = 1
        [Integer] = 2
        [Long] = 3
    End Enum

    ''' <summary>
    ''' The values are distinct powers of two, yet the code here only ever tests a single value:
    ''' NamingConventionFields and KeyFieldsGet treat Mainline, and any value they don't name, as
    ''' the main-line case.
    ''' </summary>
    Public Enum InspectionType As Integer
        Manhole = 1
        Mainline = 2
        Lateral = 4
        MHRun = 16
    End Enum
    Public Enum GroupingLevel
        YYYY
        YYYY_Q
        YYYY_MM
    End Enum

    Public Enum TransferBehavior
        Overwrite
        Leave
        Ask
    End Enum


    Public Sub TraceInit()
    End Sub

#Region "RegistryCode"
    ''' <summary>
    '''   Reads a value from the application's key under HKEY_LOCAL_MACHINE.
    ''' </summary>
    ''' <param name="strValueName">The name of the registry value.</param>
    ''' <param name="DefaultValue">Not required, default value is an empty string.</param>
    ''' <param name="ReturnType">The type of registry data.  Default is String.</param>
    ''' <returns>Returns an object</returns>
    Public Function GetRegValue(ByVal strValueName As String, _
     Optional ByVal DefaultValue As Object = "", _
     Optional ByVal ReturnType As ReturnTypes = ReturnTypes.String) As Object
        Dim regKey As RegistryKey = Nothing
        Dim strSubKey As String
        Dim strTemp As String = ""
        Try
            ' The key path is built from the assembly's company name and title, as
            ' SOFTWARE\<company>\<title>; OpenSubKey opens it read-only and yields Nothing when
            ' the key is missing.
            strSubKey = "SOFTWARE\" & My.Application.Info.CompanyName
            strSubKey += "\" & My.Application.Info.Title
            regKey = Registry.LocalMachine.OpenSubKey(strSubKey)
            Select Case ReturnType
                Case General.ReturnTypes.[Boolean]
                    Try
                        ' When the key is missing, regKey is Nothing and GetValue throws, so each
                        ' inner Catch returns DefaultValue unchanged; the same happens when the
                        ' stored value can't be converted, for example the string "yes" to
                        ' Boolean.
                        Return CType(regKey.GetValue(strValueName, _
                          DefaultValue), Boolean)
                    Catch ex As Exception
                        Return DefaultValue
                    End Try
                Case General.ReturnTypes.Integer
                    Try
                        Return CType(regKey.GetValue(strValueName, _
                          DefaultValue), Integer)
                    Catch ex As Exception
                        Return DefaultValue
                    End Try
                Case General.ReturnTypes.Long
                    Try
                        Return CType(regKey.GetValue(strValueName, _
                          DefaultValue), Long)
                    Catch ex As Exception
                        Return DefaultValue
                    End Try
                Case Else
                    Try
                        strTemp = CType(regKey.GetValue(strValueName, _
                          DefaultValue), String)
                        Return strTemp
                    Catch ex As Exception
                        Return DefaultValue
                    End Try
            End Select
        Catch ex As Exception
            ' Reached only if building the key path or opening the key fails; the error goes to
            ' Trace and the caller still gets DefaultValue.
            Trace.WriteLine(ex.ToString)
            Return DefaultValue
        Finally
            If regKey IsNot Nothing Then regKey.Close()
            Trace.Flush()
        End Try
    End Function

    Public Sub SetRegValue(ByVal strValueName As String, _
     ByVal strValueData As String)
        Dim regKey As RegistryKey = Nothing
        Try
            ' Uses a fixed key path, opened writable and created when absent; writing under
            ' HKEY_LOCAL_MACHINE generally needs administrative rights, and any failure is shown
            ' in a message box rather than passed to the caller.
            regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Example Software\LorriLia Library Agent", True)
            If regKey Is Nothing Then
                regKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Example Software\LorriLia Library Agent")
            End If
            regKey.SetValue(strValueName, strValueData)
        Catch ex As Exception
            MessageBox.Show("Error setting registry value: " & ex.Message)
            Trace.WriteLine(ex.ToString)
        Finally
            If regKey IsNot Nothing Then regKey.Close()
            Trace.Flush()
        End Try
    End Sub

    Public Function RunningIDE() As Boolean
        Try
            Return False
        Catch
            Return True
        End Try
    End Function

#End Region

    Public Function ConnectionServerADO(ByVal ConnectionString As String) As ADODB.Connection
        Dim connADO As ADODB.Connection = New ADODB.Connection
        Try
            ' An empty or Nothing string skips opening, and an open failure is reported in a
            ' message box, yet both paths return the same unopened connection object, so callers
            ' must test its State rather than check for Nothing.
            If Not (String.IsNullOrEmpty(ConnectionString)) Then
                With connADO
                    .ConnectionString = ConnectionString
                    .Mode = ADODB.ConnectModeEnum.adModeRead
                    .Open()
                    Trace.WriteLine("Opened Temporary Read-Only ADO connection to LorriLia Library via " & _
                           "ConnectionString")
                End With
                Return connADO
            End If
        Catch ex As Exception
            MessageBox.Show("Data Source: " & ConnectionString & vbNewLine & vbNewLine _
                            & ex.Message, "Error Openinging Temporary ADO Connection", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Trace.WriteLine(ex.ToString)
        End Try
        Return connADO
    End Function

    Public Function NamingConventionFields(ByVal InspType As InspectionType, ByVal DBPath As String) As System.Collections.Specialized.StringCollection
        Dim intPos As Integer
        Dim bolGroup As Boolean
        Dim strVal As String = ""
        Dim strChar As String
        Dim strField As String = ""
        Dim conADO As ADODB.Connection
        Dim rs As ADOR.Recordset
        Dim strSQL As String
        Dim scMPEGFilterFieldItems As System.Collections.Specialized.StringCollection

        scMPEGFilterFieldItems = New System.Collections.Specialized.StringCollection
        ' Returns an empty collection, never Nothing, when the file is absent, the connection
        ' fails to open, the type is MHRun, or the filter value can't be read.
        If File.Exists(DBPath) Then
            conADO = ConnectionADO(DBPath, True)
            ' ConnectionADO hands back an unopened connection on failure.
            If (conADO.State = ADODB.ObjectStateEnum.adStateOpen) Then
                rs = New ADOR.Recordset
                If (InspType <> InspectionType.MHRun) Then
                    Select Case InspType
                        Case InspectionType.Manhole
                            strSQL = "SELECT VariableValue FROM Variables WHERE VariableName = 'MH MPEG Filter'"
                        Case InspectionType.Lateral
                            strSQL = "SELECT VariableValue FROM Variables WHERE VariableName = 'Lateral MPEG Filter'"
                        Case Else
                            strSQL = "SELECT VariableValue FROM Variables WHERE VariableName = 'MPEG Filter'"
                    End Select
                    Try
                        rs.Open(strSQL, conADO, ADOR.CursorTypeEnum.adOpenStatic, _
                                ADOR.LockTypeEnum.adLockReadOnly)
                        ' A value is taken only when exactly one row matches; zero or several rows
                        ' leave strVal empty, so no fields are returned.
                        If (rs.RecordCount = 1) Then
                            strVal = rs.Fields("VariableValue").Value.ToString()
                        End If
                        rs.Close()
                    Catch ex As Exception
                        MessageBox.Show(ex.ToString)
                    End Try
                    ' Collects the text between each pair of braces and drops everything outside
                    ' them: "{Street}-{MH}_x" gives Street and MH. A "}" always adds the current
                    ' text, so a stray closing brace adds an empty entry, and a second "{" inside
                    ' a group is ignored.
                    For intPos = 1 To Len(strVal)
                        strChar = Mid(strVal, intPos, 1)
                        Select Case strChar
                            Case "{"
                                bolGroup = True
                            Case "}"
                                bolGroup = False
                                scMPEGFilterFieldItems.Add(strField)
                                strField = ""
                            Case Else
                                'some characters may be double byte for item counter
                                If (bolGroup = True) Then strField = strField & strChar
                        End Select
                    Next
                End If
                conADO.Close()
            End If
            conADO = Nothing
            System.GC.Collect()
        End If
        Return scMPEGFilterFieldItems

    End Function

    Public Function KeyFieldsGet(ByVal inspType As InspectionType) As System.Collections.Specialized.StringCollection
        Dim scKeyFields As New System.Collections.Specialized.StringCollection
        Dim strtmp As String = ""
        Dim strSQL As String
        Dim con As ADODB.Connection
        Dim rs As ADOR.Recordset
        Dim strVariableName As String

        ' Picks which Variables row names the duplicate-key fields; MHRun and Mainline both fall
        ' through to the main-line row.
        Select Case inspType
            Case InspectionType.Lateral
                strVariableName = "DuplicateKeyLateralFields"
            Case InspectionType.Manhole
                strVariableName = "DuplicateKeyMHField"
            Case Else
                strVariableName = "DuplicateKeyMainFields"
        End Select

        con = General.ConnectionADO(gstrLibraryDBPath, True)
        strSQL = "SELECT * FROM Variables WHERE VariableName = '" & strVariableName & "'"
        rs = New ADOR.Recordset
        ' There is no Catch, so an error opening the recordset, including on a connection
        ' ConnectionADO left unopened, reaches the caller. It does so only after the Finally has
        ' closed and released both objects, and errors during that cleanup are swallowed.
        Try
            rs.Open(strSQL, con, ADOR.CursorTypeEnum.adOpenStatic, _
                    ADOR.LockTypeEnum.adLockReadOnly)
            If rs.RecordCount = 1 Then
                strtmp = CType(rs.Fields("VariableValue").Value, String)
            Else
                strtmp = ""
            End If
        Finally
            Try
                If rs.State <> ADOR.ObjectStateEnum.adStateClosed Then rs.Close()
                con.Close()
                rs = Nothing
                con = Nothing
                System.GC.Collect()
            Catch ex As Exception
            End Try
        End Try

        If strtmp.Length > 0 Then
            ' The stored value is semicolon-separated, so "Street;MH;Date" gives three fields.
            ' Adjacent separators such as "A;;B" yield an empty entry, and no whitespace is
            ' trimmed. Only a wholly empty value triggers the filter fallback.
            scKeyFields.AddRange(strtmp.Split(";"c))
        Else ' try and get MPEGFilter fields if available
            scKeyFields = NamingConventionFields(inspType, gstrLibraryDBPath)
        End If
        Return scKeyFields
    End Function

    ''' <summary>
    ''' Unlike the ADO helpers, a failure here returns Nothing and shows no message, so callers must
    ''' check for Nothing; on success the caller owns the open connection and must close it.
    ''' </summary>
    Public Function ConnectionMySQL(ByVal bReadOnly As Boolean) As MySqlConnection
        Dim con As New MySqlConnection
        Try
            con.ConnectionString() = MySQLCS(bReadOnly)
            con.Open()
            Return con
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Function MySQLCS(ByVal bReadOnly As Boolean) As String
        'ReadOnly is not used here.  Everyone connects as the same general MySQL user.  Connection 
        'rights is only determined within LorriLia
        Dim mysqlRO As MySqlConnectionStringBuilder = New MySqlConnectionStringBuilder()
        mysqlRO.Database = My.Settings.MySQLDatabase
        mysqlRO.Server = (My.Settings.MySQLServer)
        mysqlRO.UserID = "PTAPP"
        mysqlRO.Password = "<MYSQL_PASSWORD>"
        ' Passing True keeps the password in the returned string, which the connection needs in
        ' order to log in.
        Return mysqlRO.GetConnectionString(True)
    End Function

    Public Function ConnectionADO(ByVal strDB As String, ByVal bReadOnly As Boolean) As ADODB.Connection
        Dim connADO As ADODB.Connection = New ADODB.Connection
        Try
            ' A missing file returns an unopened connection silently, while an open failure also
            ' shows a message box; either way, callers such as NamingConventionFields must check
            ' State before use.
            If File.Exists(strDB) Then
                With connADO
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    .ConnectionString = "Data Source=" & strDB
                    If bReadOnly Then
                        .Mode = ADODB.ConnectModeEnum.adModeRead
                    Else
                        .Mode = ADODB.ConnectModeEnum.adModeReadWrite
                    End If
                    ' Set after Provider is assigned, because the Jet-specific entry in Properties
                    ' exists only once the provider is known.
                    .Properties("Jet OLEDB:Database Password").Value = "<DATABASE_PASSWORD>"
                    .Open()
                    If bReadOnly Then
                        Trace.WriteLine("Opened Temporary Read-Only ADO connection to LorriLia Library [" & _
                                        strDB & "]")
                    Else
                        Trace.WriteLine("Opened Temporary Read-Write ADO connection to LorriLia Library [" & _
                                        strDB & "]")
                    End If

                End With
                Return connADO
            End If
        Catch ex As Exception
            MessageBox.Show("Data Source: " & strDB & vbNewLine & vbNewLine _
                            & ex.Message, "Error Openinging Temporary ADO Connection", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Trace.WriteLine(ex.ToString)
        End Try
        Return connADO
    End Function

#Region ") File Name Functions"

    ''' <summary>
    ''' Sequential layout keeps the three string fields in declaration order so they line up with
    ''' the native structure that WNetGetUniversalName fills at REMOTE_NAME_INFO_LEVEL.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure REMOTE_NAME_INFO
        Public lpUniversalName As String
        Public lpConnectionName As String
        Public lpRemainingPath As String
    End Structure

    Private Const NO_ERROR As Long = 0
    Private Const ERROR_SUCCESS As Long = 0
    Private Const MAX_PATH As Long = 260
    Private Const ERROR_MORE_DATA As Long = 234

    ''' <summary>
    ''' REMOTE_NAME_INFO_LEVEL takes the value 2 by following UNIVERSAL_NAME_INFO_LEVEL.
    ''' </summary>
    Private Enum INFO_LEVEL
        UNIVERSAL_NAME_INFO_LEVEL = 1
        REMOTE_NAME_INFO_LEVEL
    End Enum

    Private Declare Auto Function WNetGetUniversalName Lib "mpr.dll" (ByVal lpLocalPath As String, _
        ByVal dwInfoLevel As INFO_LEVEL, ByVal lpBuffer As IntPtr, ByRef lpBufferSize As Integer) As Integer

    Private Declare Auto Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String, _
        ByVal lpszRemoteName As String, ByVal cbRemoteName As Long) As Long

#End Region

#Region "File Search"

    ''' <summary>
    ''' Reset at the start of each GetFiles call and filled by FileSearch, so overlapping calls
    ''' would share one list; GetFiles returns this same list object.
    ''' </summary>
    Private mMatchingFiles As List(Of String)

    Public Function GetFiles(ByVal SearchRoot As String, ByVal ParamArray wildcards As String()) As List(Of String)
        ' Initialize the file list, then kick off a search of the file system....
        mMatchingFiles = New List(Of String)()
        FileSearch(SearchRoot, wildcards)
        Return mMatchingFiles
    End Function

    Private Sub FileSearch(ByVal SearchRoot As String, ByVal ParamArray wildcards As String())
        ' If the file system locations provided by the user are invalid, such as a non-existent
        ' search root, just return control back to the caller....
        If (String.IsNullOrEmpty(SearchRoot)) Then
            Return
        End If
        If Not Directory.Exists(SearchRoot) Then
            Return
        End If
        If wildcards Is Nothing Then
            Return
        End If
        If wildcards.Length <= 0 Then
            Return
        End If

        ' Results for each pattern are appended in turn, so a file matching two patterns, say
        ' *.mdb and *.*, is listed twice. Directory.GetFiles walks every subfolder and throws if
        ' one can't be read, and that exception reaches the GetFiles caller.
        For Each wildcard As String In wildcards
            For Each filePath As String In Directory.GetFiles(SearchRoot, _
                          wildcard, SearchOption.AllDirectories)
                mMatchingFiles.Add(filePath)
            Next
        Next
    End Sub
#End Region

#Region "File Transfer"

#Region "Utility Classes"
    Public Class PathUtil
        Public Shared Function RelativePathTo(ByVal fromDirectory As String, ByVal toPath As String) As String

            ' Empty arguments raise ArgumentNullException and a target over 255 characters raises
            ' ArgumentException; segments are later compared case-insensitively.
            If fromDirectory.Length <= 0 Then
                Throw New ArgumentNullException("fromDirectory")
            End If
            If toPath.Length <= 0 Then
                Throw New ArgumentNullException("toPath")
            End If
            If toPath.Length > 255 Then
                Throw New ArgumentException("toPath")
            End If

            'Obtain path segments
            Dim fromPath As String() = fromDirectory.Split(Path.DirectorySeparatorChar)
            Dim localToPath As String() = toPath.Split(Path.DirectorySeparatorChar)

            Dim length As Integer = Math.Min(fromPath.Length, localToPath.Length)
            Dim lastCommonRoot As Integer = -1

            'Find last shared path component
            Dim x As Integer

            ' Are we on the same drive? IE. C:\ vs. D:\ or is it a UNC path with host/share as root.
            If Path.IsPathRooted(fromDirectory) And Path.IsPathRooted(toPath) Then
                ' Different roots, such as C:\ against D:\ or two different UNC shares, have no
                ' relative form, so the target is returned unchanged; the same happens below when
                ' not even the first segment matches.
                If String.Compare(Path.GetPathRoot(fromDirectory), Path.GetPathRoot(toPath), True) <> 0 Then
                    Return toPath
                End If
            End If


            Dim relativePath As New System.Collections.Specialized.StringCollection

            ' lastCommonRoot ends as the index of the last leading segment the two paths share.
            For x = 0 To length - 1
                If String.Compare(fromPath(x), localToPath(x), True) <> 0 Then
                    Exit For
                End If

                lastCommonRoot = x
            Next

            If lastCommonRoot = -1 Then
                Return toPath
            End If


            ' Adds one ".." per non-empty source segment after the shared prefix. It then turns a
            ' single ".." into "." or drops the first "..", treating the last source segment as a
            ' file name. From C:\A\x.doc to C:\A\C\f.txt, the one ".." becomes ".", giving
            ' .\C\f.txt. From C:\A\B\x.doc to C:\A\f.txt, the two ".." become one, giving
            ' ..\f.txt.
            For x = lastCommonRoot + 1 To fromPath.Length - 1 'Build up the ..\ chain
                If fromPath(x).Length > 0 Then
                    relativePath.Add("..")
                End If
            Next

            'If We are down to the last path segment, make it reference the current directory
            If relativePath.Count = 1 Then
                relativePath(0) = "."
            ElseIf relativePath.Count > 0 Then
                relativePath.RemoveAt(0)
            End If

            'Add on the folders
            For x = lastCommonRoot + 1 To localToPath.Length - 1
                relativePath.Add(localToPath(x))
            Next

            ' When the two paths are identical nothing is collected, the array is empty and the
            ' result is an empty string.
            Dim result(relativePath.Count - 1) As String
            relativePath.CopyTo(result, 0)

            Return String.Join(Path.DirectorySeparatorChar.ToString, result)
        End Function
    End Class
#End Region


#End Region

End Module
End Namespace
