' Moves inspection data between the PT database and NASSCO exchange .mdb files: the MACP file for
' manholes and the combined PACP/LACP file for mainlines and laterals. MACPExport and PLACPExport
' check the target path, prompt through ChooseNASSCOFile when it does not end in .mdb, and copy an
' empty template from EmptyExchangeFile when the file is missing. They then set mbMACPFile and the
' log path and start a BackgroundWorker, so the caller returns at once. BGPLACPExport connects
' both databases, writes a log, exports mainlines and then laterals inside one transaction, and
' commits or rolls back. The shared flag mbolAbort is reset by each entry point, set by Abort or
' by any failed step, and tested between export stages.
Imports System.IO
Imports C1.Win.C1Command
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace PT.NASSCO
<ComSourceInterfaces(GetType(INASSCOExchangeEvents)),
ClassInterface(ClassInterfaceType.AutoDual)>
Partial Public Class NASSCOExchange
    Implements IDisposable

    Dim strVideoLocation As String

    '2012-03-28 ALTERED ON-BEHALF
    Public Property AllowNonCompliantData As Boolean
    '2012-03-28 END

    Private Const MAX_PATH As Long = 260
    ''' <summary>
    ''' Win32 call that fills pszPath with the path from pszFrom to pszTo; each dwAttr value tells
    ''' whether that end is a directory or a file, and it returns False when the two paths share no
    ''' common root. The buffer must already hold MAX_PATH characters.
    ''' </summary>
    Public Declare Auto Function PathRelativePathTo Lib "shlwapi.dll" (ByVal pszPath As System.Text.StringBuilder, ByVal pszFrom As String, ByVal dwAttrFrom As Integer, ByVal pszTo As String, ByVal dwAttrTo As Integer) As Boolean
    ''' <summary>
    ''' Win32 directory attribute, passed for the "from" end so the parent is treated as a folder
    ''' rather than a file name.
    ''' </summary>
    Private Const FILE_ATTRIBUTE_DIRECTORY As Long = 16
    ''' <summary>
    ''' Win32 plain-file attribute, passed for the "to" end so the child is treated as a file.
    ''' </summary>
    Private Const FILE_ATTRIBUTE_NORMAL As Long = 128

    Private _ScanMode As Boolean
    Public Property ScanMode As Boolean
        Get
            Return _ScanMode
        End Get
        Set(ByVal value As Boolean)
            _ScanMode = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until MACPExport, PLACPExport, ShellLogFile or ClearLogFile fills in the path; after
    ''' an export it points to a fixed log file name in the user's Temp folder.
    ''' </summary>
    Public ReadOnly Property ExportLogPath As String
        Get
            Return mstrExportLogFilePath
        End Get
    End Property

    Public ReadOnly Property ImportLogPath As String
        Get
            Return mstrImportLogFilePath
        End Get
    End Property

    Public ReadOnly Property ValidationLogPath As String
        Get
            Return mstrValidationLogFilePath
        End Get
    End Property

    Public ReadOnly Property ValidationFailed As Boolean
        Get
            Return mbValidationFailed
        End Get
    End Property

    Private mbLateralsOnly As Boolean
    ''' <summary>
    ''' When True, BGPLACPExport skips the whole mainline pass and exports only laterals, and only
    ''' if ExportVersionTarget is above 4.2.
    ''' </summary>
    Public Property LateralsOnly As Boolean
        Get
            Return mbLateralsOnly
        End Get
        Set(ByVal value As Boolean)
            mbLateralsOnly = value
        End Set
    End Property
    Private _MWLShift As Boolean
    Public Property MWLShift As Boolean
        Get
            Return _MWLShift
        End Get
        Set(ByVal value As Boolean)
            _MWLShift = value
        End Set
    End Property
    Private _LateralImportInspectionList As String
    Public Property LateralImportInspectionList As String
        Get
            Return _LateralImportInspectionList
        End Get
        Set(ByVal value As String)
            _LateralImportInspectionList = value
        End Set
    End Property

    Private mstrInspectionList As String
    Public Property InspectionList As String
        Get
            Return mstrInspectionList
        End Get
        Set(ByVal value As String)
            mstrInspectionList = value
        End Set
    End Property

    ''' <summary>
    ''' Picks the empty template that EmptyExchangeFile copies, and gates the LACP work: a value
    ''' above 4.2 opens LACP_Inspections and runs the lateral pass, while 4.2 or below exports
    ''' mainlines only. It is also compared with the PT structure version to decide whether to log a
    ''' conflict warning.
    ''' </summary>
    Private _ExportVersionTarget As Single
    Public Property ExportVersionTarget As Single
        Get
            Return _ExportVersionTarget
        End Get
        Set(ByVal Value As Single)
            _ExportVersionTarget = Value
        End Set
    End Property

    ''' <summary>
    ''' Parses a pipe-delimited list of integers; "|3|7|" loses one leading and one trailing pipe,
    ''' becomes "3|7", and yields {3, 7}. The index is cast to InspectionTypes: manhole and lateral
    ''' each have their own list, and any other value replaces the mainline list. Each call replaces
    ''' the whole list for that type. Null or empty input leaves every list unchanged, and a
    ''' non-numeric or empty segment such as "3||7" makes CInt throw.
    ''' </summary>
    Public WriteOnly Property InspectionListSkip(ByVal it As Integer) As String
        Set(ByVal Value As String)
            If Not String.IsNullOrEmpty(Value) Then
                'Dictionary of Integers and the type of inspection to get.
                Dim intGetInspectionType As InspectionTypes
                Dim lstInspectionOnly As List(Of Integer) = New List(Of Integer)
                intGetInspectionType = CType(it, InspectionTypes)
                Dim strTemp As String
                If Value.StartsWith("|") Then
                    Value = Value.Substring(1)
                End If
                If Value.EndsWith("|") Then
                    Value = Value.Substring(0, Value.Length - 1)
                End If
                Dim lstInspectionText As List(Of String) = New List(Of String)(Value.Split("|"c))
                For Each strTemp In lstInspectionText
                    lstInspectionOnly.Add(CInt(strTemp))
                Next
                Select Case intGetInspectionType
                    Case InspectionTypes.itManhole
                        mlstInspectionSkipMH = lstInspectionOnly
                    Case InspectionTypes.itLateral
                        mlstInspectionSkipLat = lstInspectionOnly
                    Case Else
                        mlstInspectionSkipMain = lstInspectionOnly
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the worker's events can be handled; each MACPExport or PLACPExport
    ''' call that gets past its checks replaces it with a new worker.
    ''' </summary>
    Private WithEvents mBGWExport As BackgroundWorker
    Private WithEvents mBGWImport As BackgroundWorker

    ''' <summary>
    ''' Only raises CancellationPending, which the running work must poll on its own. Abort instead
    ''' sets mbolAbort, which BGPLACPExport does test between stages.
    ''' </summary>
    Public Sub CancelExport()
        mBGWExport.CancelAsync()
    End Sub

    ''' <summary>
    ''' Same as CancelExport, applied to the import worker.
    ''' </summary>
    Public Sub CancelImport()
        mBGWImport.CancelAsync()
    End Sub

    ''' <summary>
    ''' Opened by BGPLACPExport only when it is Nothing, then closed and set back to Nothing at the
    ''' end of the run so the next run opens a new writer.
    ''' </summary>
    Private mExportLog As StreamWriter
    Private mImportLog As StreamWriter
    Private mstrExportLogFilePath As String
    Private mstrImportLogFilePath As String
    Private mstrValidationLogFilePath As String
    Private mstrLogSection As String
    Private mbolExporting As Boolean
    Private mbolImporting As Boolean
    Private mstrPTFilePath As String
    Private mstrPLACPFilePath As String '**NASSCODEV 6.0 NEW
    Private mbolRelativePaths As Boolean
    ''' <summary>
    ''' Friend so other types in the assembly can request a stop. It is reset at the start of each
    ''' export entry point and in the worker, and set by Abort, by a bad target path, by a failed
    ''' template copy, by a failed connection and by a failed commit.
    ''' </summary>
    Friend mbolAbort As Boolean
    Private mbSuccess As Boolean
    ''' <summary>
    ''' These recordsets are created fresh for each run, opened with a keyset cursor and pessimistic
    ''' locking, and released at the end of the worker.
    ''' </summary>
    Private mrsMACPInspections As ADOR.Recordset
    Private mrsPACPInspections As ADOR.Recordset
    Private mrsLACPInspections As ADOR.Recordset
    Private mrsPTMHInspections As ADOR.Recordset
    Private mrsPTRuns As ADOR.Recordset
    Private mrsPTLatInspections As ADOR.Recordset
    Private mbValidationFailed As Boolean
    Private mbolInvalidHeader As Boolean
    Private mstrInspectionName As String
    Private mstrUniqueInspectionName As String
    Private mstrUniqueLateralInspectionName As String
    Private mstrMHIDFilter As String
    Private mbInvalidPTData As Boolean
    Private mbolRaiseWarning As Boolean
    Private mbolCustomFieldWarning As Boolean
    Private mstrExtraComment As String
    Private mbolAppendToLogs As Boolean
    Private mbRegradeInspections As Boolean

    Private mstrSegmentName As String 'Export only

    Private mbExportTimeCode As Boolean
    Private mbExportVideoToConditions As Boolean
    Private msngFrameRate As Single
    Private mbIsMetric As Boolean
    Private mbMACPFile As Boolean
    Private msngPTStructureVersion As Single
    Private msngNASSCOFileVersion As Single
    Private mlstInvalidInspections As List(Of String)

    ''' <summary>
    ''' Set to the number of runs in the PT database at the start of the PACP/LACP export.
    ''' </summary>
    Private mExchangeItemTotal As Long
    Private mExchangeItemCount As Long
    Private mconMACP As ADODB.Connection
    Private mconPLACP As ADODB.Connection
    Private mconPT As ADODB.Connection
    ''' <summary>
    ''' Recreated empty before each mainline pass, so entries from an earlier run do not carry over.
    ''' </summary>
    Private mcolIDLink As Dictionary(Of String, Long)
    Private mcolLatLink As Dictionary(Of Long, Long) ' LACP InspectionID → ConnectionID of this import

    Private mstrStatus As String
    Private mdupeBehavior As DuplicateBehaviorConstants
    Private m_mediaHandling As MediaHandlingConstants

    Private mdictCustomPACPFields As Dictionary(Of String, String)
    Private mdictCustomMACPFields As Dictionary(Of String, String)
    Private mdictCustomLACPFields As Dictionary(Of String, String)

    Private disposedValue As Boolean

    Public Event InspectionExported As InspectionExportedDelegate
    Public Event InspectionImported As InspectionImportedDelegate
    Public Event InspectionGraded As InspectionGradedDelegate
    Public Event InspectionsExchanged As InspectionsExchangedDelegate
    Public Event ExchangeProgressChanged As ExchangeProgressChangedDelegate

    Public Property MHInspectionFilter As String
        Get
            Return mstrMHIDFilter
        End Get
        Set(ByVal value As String)
            mstrMHIDFilter = value
        End Set
    End Property

    Public Property RelativePaths As Boolean
        Get
            RelativePaths = mbolRelativePaths
        End Get
        Set(ByVal value As Boolean)
            mbolRelativePaths = value
        End Set
    End Property

    Public Property DuplicateBehavior As DuplicateBehaviorConstants
        Get
            DuplicateBehavior = mdupeBehavior
        End Get
        Set(ByVal value As DuplicateBehaviorConstants)
            mdupeBehavior = value
        End Set
    End Property

    Public Property MediaHandling As MediaHandlingConstants
        Get
            MediaHandling = m_mediaHandling
        End Get
        Set(ByVal value As MediaHandlingConstants)
            m_mediaHandling = value
        End Set
    End Property

    Public ReadOnly Property InvalidPTData As Boolean
        Get
            Return mbInvalidPTData
        End Get
    End Property

    ''' <summary>
    ''' Path of the source PT database; BGPLACPExport writes it into the export log as the source.
    ''' </summary>
    Public Property LorriLiaDBPath As String
        Get
            Return mstrPTFilePath
        End Get
        Set(ByVal value As String)
            mstrPTFilePath = value
        End Set
    End Property

    Public Property AppendToLogs As Boolean
        Get
            Return mbolAppendToLogs
        End Get
        Set(ByVal value As Boolean)
            mbolAppendToLogs = value
        End Set
    End Property

    ''' <summary>
    ''' Target of PLACPExport. It must end in .mdb (any case) or the user is prompted, and if no
    ''' file exists there, an empty exchange template is copied to it first.
    ''' </summary>
    Public Property PACPorLACP_DBPath As String
        Get
            Return mstrPLACPFilePath
        End Get
        Set(ByVal value As String)
            mstrPLACPFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Target of MACPExport; the same .mdb check and template-copy rules as PACPorLACP_DBPath
    ''' apply.
    ''' </summary>
    Public Property MACPDBPath As String
        Get
            Return mstrMACPFilePath
        End Get
        Set(ByVal value As String)
            mstrMACPFilePath = value
        End Set
    End Property

    Public Property GradingModule As Boolean
        Get
            Return mbGradingModule
        End Get
        Set(ByVal value As Boolean)
            mbGradingModule = value
        End Set
    End Property

    Public Property RegradeInspections As Boolean
        Get
            Return mbRegradeInspections
        End Get
        Set(ByVal value As Boolean)
            mbRegradeInspections = value
        End Set
    End Property

    Public Property SnapshotArchiveFolder As String
        Get
            Return mstrSnapshotArchiveFolder
        End Get
        Set(ByVal value As String)
            mstrSnapshotArchiveFolder = value
        End Set
    End Property

    Public Property VideoArchiveFolder As String
        Get
            Return mstrVideoArchiveFolder
        End Get
        Set(ByVal value As String)
            mstrVideoArchiveFolder = value
        End Set
    End Property

    Public Property ExportTimeCode As Boolean
        Get
            Return mbExportTimeCode
        End Get
        Set(ByVal value As Boolean)
            mbExportTimeCode = value
        End Set
    End Property

    Public Property ExportVideoToConditions As Boolean
        Get
            Return mbExportVideoToConditions
        End Get
        Set(ByVal value As Boolean)
            mbExportVideoToConditions = value
        End Set
    End Property

    ''' <summary>
    ''' A stored value of 0 (including never set) reads back as 29.97, so setting 0 restores the
    ''' default; any other value, even a negative one, is returned unchanged.
    ''' </summary>
    Public Property FrameRate As Single
        Get
            If msngFrameRate = 0 Then
                Return 29.97F
            End If
            Return msngFrameRate
        End Get
        Set(ByVal value As Single)
            msngFrameRate = value
        End Set
    End Property

    Private _msngIncomingDBMajorVersion As Integer
    Private Property msngIncomingDBMajorVersion As Integer
        Get
            Return _msngIncomingDBMajorVersion
        End Get
        Set(ByVal value As Integer)
            _msngIncomingDBMajorVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Example: parent "C:\Data" and child "C:\Data\Video\a.mpg" give ".\Video\a.mpg". The API's
    ''' Boolean result is ignored; instead an empty buffer (for example, paths on different drives)
    ''' falls back to returning the child path unchanged, and any exception returns "".
    ''' </summary>
    Private Function PathRelative(ByVal strParentPath As String, ByVal strChildPath As String) As String
        'Accepts two fully qualified paths and returns the relative path
        'from the parent to the specified child. Only works if the parent
        'and child are "up" (closer to the root of the filesystem) or "down"
        'from each other.
        Dim pszPath As System.Text.StringBuilder
        Dim strResult As String

        Try
            ' The API writes into this buffer and expects it to hold at least MAX_PATH characters.
            pszPath = New System.Text.StringBuilder(Convert.ToInt32(MAX_PATH))
            PathRelativePathTo(pszPath, strParentPath, FILE_ATTRIBUTE_DIRECTORY, strChildPath, FILE_ATTRIBUTE_NORMAL)
            If pszPath.ToString.Length <= 0 Then
                pszPath = New System.Text.StringBuilder(strChildPath)
            End If
            strResult = pszPath.ToString
        Catch ex As Exception
            strResult = ""
        End Try

        PathRelative = strResult

    End Function


    ''' <summary>
    ''' Probes for the field by reading its value, because ADO raises a COMException for an unknown
    ''' field name. A field that exists but holds Null still counts as found, since DBNull's
    ''' ToString gives an empty string.
    ''' </summary>
    Private Function FieldExists(ByVal objRS As ADOR.Recordset, ByVal strField As String) As Boolean
        Dim strTest As String
        Dim bFound As Boolean
        Try
            strTest = objRS.Fields(strField).Value.ToString
            bFound = True
        Catch ex As System.Runtime.InteropServices.COMException
            bFound = False
        End Try
        FieldExists = bFound
    End Function

    ''' <summary>
    ''' Cuts the string at the first NUL character, so "abc" &amp; vbNullChar &amp; "xyz" becomes
    ''' "abc". InStr is 1-based, so intPos - 1 is the number of characters before the NUL. A string
    ''' with no NUL is returned as is.
    ''' </summary>
    Private Function StripTerminator(ByVal strInput As String) As String
        Dim intPos As Integer
        intPos = InStr(1, strInput, vbNullChar)
        If intPos > 0 Then
            StripTerminator = strInput.Substring(0, intPos - 1)
        Else
            StripTerminator = strInput
        End If
    End Function


    ''' <summary>
    ''' Opens each existing log with the program the shell associates with its extension. If a path
    ''' was never set, it falls back to the MACP log name in Temp and stores that path, so
    ''' ImportLogPath and ExportLogPath return it afterwards. A missing file is skipped silently.
    ''' </summary>
    Public Sub ShellLogFile(ByVal bImport As Boolean, ByVal bExport As Boolean)
        If bImport = True Then
            If mstrImportLogFilePath Is Nothing Then
                mstrImportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\MACP Import.log"
            End If
            If System.IO.File.Exists(mstrImportLogFilePath) Then
                Process.Start(mstrImportLogFilePath)
            End If
        End If
        If bExport = True Then
            If mstrExportLogFilePath Is Nothing Then
                mstrExportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\MACP Export.log"
            End If
            If System.IO.File.Exists(mstrExportLogFilePath) Then
                Process.Start(mstrExportLogFilePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same Temp fallback names as ShellLogFile. File.Delete does not throw when the file
    ''' is already gone, so clearing twice is harmless.
    ''' </summary>
    Public Sub ClearLogFile(ByVal import As Boolean, ByVal export As Boolean)
        If import = True Then
            If mstrImportLogFilePath Is Nothing Then
                mstrImportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\MACP Import.log"
            End If
            System.IO.File.Delete(mstrImportLogFilePath)
        End If
        If export = True Then
            If mstrExportLogFilePath Is Nothing Then
                mstrExportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\MACP Export.log"
            End If
            System.IO.File.Delete(mstrExportLogFilePath)
        End If
    End Sub

    ''' <summary>
    ''' Only raises the flag, and then pumps pending window messages so the UI stays responsive.
    ''' BGPLACPExport stops at its next mbolAbort check, not at once, and a stop after BeginTrans
    ''' skips the commit.
    ''' </summary>
    Public Sub Abort()
        mbolAbort = True
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The order matters: the path is checked and chosen first, then the file is created from the
    ''' template, then the worker starts. Any failure along the way leaves mbolAbort True and no
    ''' worker is created.
    ''' </summary>
    Public Sub MACPExport()
        mbMACPFile = True
        mbolAbort = False
        ' The extension test is case-insensitive, so ".MDB" is accepted, while ".accdb" or a
        ' missing path sends the user to the file chooser.
        If mstrMACPFilePath Is Nothing OrElse Not mstrMACPFilePath.ToLower.EndsWith(".mdb") Then
            ChooseNASSCOFile(True, True)
            ' If the chooser is cancelled or still yields a non-.mdb path, the export is abandoned
            ' without any message.
            If mstrMACPFilePath Is Nothing OrElse Not mstrMACPFilePath.ToLower.EndsWith(".mdb") Then mbolAbort = True
        End If
        If Not mbolAbort Then
            If Not System.IO.File.Exists(mstrMACPFilePath) Then
                ' The empty MACP template for the target version is copied rather than built, so
                ' the new file already has the expected tables. If the template is missing, the
                ' user is shown the expected path and nothing runs.
                Dim strEmptyDBPath As String = EmptyExchangeFile(True, ExportVersionTarget)
                If System.IO.File.Exists(strEmptyDBPath) Then
                    System.IO.File.Copy(strEmptyDBPath, mstrMACPFilePath)
                Else
                    mbolAbort = True
                    Dim strMessage As String = "Exporting requires empty NASSCO Exchange files." & vbNewLine & vbNewLine
                    strMessage = strMessage & "Expected File: " & strEmptyDBPath
                    MessageBox.Show(strMessage, "Missing File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
            ' The log path is fixed to the Temp folder for every MACP export. RunWorkerAsync
            ' returns immediately, so this method finishes before any data is written.
            If mbolAbort = False Then
                mBGWExport = New BackgroundWorker
                With mBGWExport
                    .WorkerSupportsCancellation = True
                    .WorkerReportsProgress = True
                    mbMACPFile = True
                    mstrExportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\MACP Export.log"
                    .RunWorkerAsync()
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a WHERE clause for mhid selection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Assumes white spaces have already been removed for validation</remarks>
    Private Function WHEREClause() As String
        ' Builds an OR chain from the semicolon-separated MHID filter. "12;abc; 7;" skips "abc"
        ' and the empty tail, and Long.TryParse accepts the padded " 7", giving " WHERE MHID = 12
        ' OR MHID = 7". The leading space lets the clause be appended straight after a table name,
        ' and only parsed numbers reach the SQL text. If no value parses, it returns "", so the
        ' query runs unfiltered.
        Dim LStr As String = ""
        For Each strValue As String In mstrMHIDFilter.Split(";"c)
            Dim lngMHID As Long
            If strValue.Trim.Length > 0 AndAlso Long.TryParse(strValue, lngMHID) Then
                If LStr = "" Then
                    LStr = " WHERE MHID = " & lngMHID
                Else
                    LStr = LStr & " OR MHID = " & lngMHID
                End If
            End If
        Next
        Return LStr
    End Function

    ''' <summary>
    ''' Mainline and lateral validate the PACP/LACP file, and manhole validates the MACP file. An
    ''' invalid source returns False with an error. A non-compliant source returns True only if
    ''' AllowNonCompliantData is set and the user answers Yes. A clean source returns True. Any
    ''' exception shows its message and returns False. mstrValidationLogFilePath is updated on every
    ''' successful validation call.
    ''' </summary>
    Private Function ValidateNASSCOFile(ByVal inspType As InspectionTypes) As Boolean
        Dim objValidate As NASSCOValidate
        Dim aMsg As String
        '2012-03-28 ALTERED ON-BEHALF
        Dim aBtnSel As DialogResult
        Dim aTitle As String
        '2012-03-28 END

        Try
            objValidate = New NASSCOValidate
            With objValidate
                Select Case inspType
                    Case InspectionTypes.itLateral, InspectionTypes.itMainline
                        .FileToValidate = mstrPLACPFilePath
                        .ValidateNASSCOData(False)

                    Case InspectionTypes.itManhole
                        .FileToValidate = mstrMACPFilePath
                        .ValidateNASSCOData(True)
                End Select
                mstrValidationLogFilePath = objValidate.ValidationLogFileName
                If .NonCompliantSource = True Or .InvalidSource = True Then
                    If System.IO.File.Exists(objValidate.ComplianceReportPath) Then
                        ' A failure to open the compliance report is swallowed so it cannot change
                        ' the validation outcome.
                        Try
                            Process.Start(objValidate.ComplianceReportPath)
                        Catch ex As Exception
                        End Try
                    End If
                End If
                If .InvalidSource = True Then
                    ValidateNASSCOFile = False
                    aMsg = "The data is not compliant with published PACP\LACP coding practices and cannot be imported."
                    MessageBox.Show(aMsg, "PACP\LACP Content-Level Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    If .NonCompliantSource = True Then   'data passed validation testing
                        If AllowNonCompliantData = True Then 'values coming from tabular data not properly coded
                            aMsg = "The data is not fully compliant with published PACP\LACP coding practices." & vbNewLine

                            aMsg &= "Would you like to import the sub-standard data anyway?"
                            aTitle = "PACP\LACP Content-Level Validation Error"
                            ' Both No and Cancel count as a refusal; only Yes lets the data
                            ' through.
                            aBtnSel = MessageBox.Show(aMsg, aTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            If aBtnSel = DialogResult.Yes Then
                                ValidateNASSCOFile = True
                            Else
                                ValidateNASSCOFile = False
                            End If
                        Else
                            aTitle = "PACP Content-Level Validation Error"
                            aMsg = "The incoming data is not fully compliant with published PACP\LACP coding practices and cannot be imported."
                            aBtnSel = MessageBox.Show(aMsg, aTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ValidateNASSCOFile = False
                        End If
                    Else
                        ValidateNASSCOFile = True
                    End If
                End If
            End With
            objValidate.Dispose()
            objValidate = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ValidateNASSCOFile = False
        End Try
    End Function

    ''' <summary>
    ''' Works like MACPExport but targets the PACP/LACP file, sets mbMACPFile False, and uses its
    ''' own log name. The template copy is wrapped in a Try so that an IO failure is reported and
    ''' aborts the export instead of throwing.
    ''' </summary>
    Public Sub PLACPExport()

        mbolAbort = False
        If mstrPLACPFilePath Is Nothing OrElse Not mstrPLACPFilePath.ToLower.EndsWith(".mdb") Then
            Call ChooseNASSCOFile(False, True)
            If mstrPLACPFilePath Is Nothing OrElse Not mstrPLACPFilePath.ToLower.EndsWith(".mdb") Then mbolAbort = True
        End If

        If Not mbolAbort Then
            If Not System.IO.File.Exists(mstrPLACPFilePath) Then
                'IO errors should not be allow to happen, for example file exists but not for the immediate instantiation
                Dim bExportv22 As Boolean = My.Settings.Exportv22
                Dim strEmptyDBPath As String = EmptyExchangeFile(False, ExportVersionTarget)
                If System.IO.File.Exists(strEmptyDBPath) = True Then
                    Try
                        ' The copy can fail if, for example, the target folder does not exist or
                        ' the target is locked; the error is shown and the export aborts.
                        System.IO.File.Copy(strEmptyDBPath, mstrPLACPFilePath)
                    Catch e As Exception
                        MessageBox.Show(e.Message, "Error copying empty exchange file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        mbolAbort = True
                    End Try
                Else
                    mbolAbort = True
                    Dim strMessage As String
                    strMessage = "Exporting requires empty NASSCO Exchange files." & vbNewLine & vbNewLine
                    strMessage = strMessage & "Expected File: " & strEmptyDBPath
                    MsgBox(strMessage, MsgBoxStyle.Critical, "Missing File")
                End If
            End If
            If mbolAbort = False Then
                mBGWExport = New BackgroundWorker
                With mBGWExport
                    .WorkerSupportsCancellation = True
                    .WorkerReportsProgress = True
                    mbMACPFile = False
                    mstrExportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\PACP+LACP Export.log"
                    .RunWorkerAsync()
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exports mainline runs and then laterals into the PACP/LACP exchange file, logging to
    ''' mstrExportLogFilePath. If the LorriLia connection fails, nothing is logged and no log file
    ''' is opened.
    ''' </summary>
    Private Sub BGPLACPExport()

        ' Marks an export, not an import, as in progress, and clears any abort left from an
        ' earlier run, which would otherwise stop this one at the first check.
        mbolAbort = False
        mbolExporting = True
        mbolImporting = False
        If PTFileConnect(True) Then

            ' The warning and invalid-data flags describe this run only, so they are cleared
            ' before any work.
            mbolRaiseWarning = False
            mbInvalidPTData = False
            Dim dmPTDBBT As Double
            Dim aLineNum As Integer

            Dim strNote As String
            strNote = "Begin Log"
            If mExportLog Is Nothing Then
                ' The StreamWriter(path) constructor creates or overwrites the file, so each run
                ' starts a fresh log; AppendToLogs is not consulted here.
                mExportLog = New StreamWriter(mstrExportLogFilePath)
            End If
            strNote = "*** Begin Export Process " & Now & vbNewLine
            strNote = strNote & "     Source:   LorriLia Data File [" & mstrPTFilePath & "]" & vbNewLine
            strNote = strNote & "Destination: NASSCO Exchange File [" & mstrPLACPFilePath & "]"
            mExportLog.WriteLine(strNote)
            strNote = ""
            If Not mbolAbort Then
                Application.DoEvents()
                If System.IO.File.Exists(mstrPLACPFilePath) Then
                    ' The read-only attribute is cleared before connecting so the exchange file
                    ' can be opened for writing.
                    ReadOnlyRemove(mstrPLACPFilePath)       'remove ReadOnly if it's set
                    If PLACPFileConnect(False) Then

                        ' Every write from the mainline and lateral passes goes into this one
                        ' transaction, which is committed only at the end, and only if mbolAbort
                        ' is still False.
                        mconPLACP.BeginTrans() 'Transactions
                    Else
                        mbolAbort = True    'error opening the connection
                    End If
                Else
                    If Not mbolAbort Then
                        'Lotsa useful debugging info in with this message.  This should always appear
                        MsgBox("The NASSCO Exchange File [" & mstrPLACPFilePath & "] does not exist.", MsgBoxStyle.Critical, "Exchange Failed")   'don't Exchange any records with the file has auto-created
                    End If
                    mbolAbort = True
                End If
                aLineNum = 206
                If Not mbolAbort Then
                    mrsPTRuns = New ADOR.Recordset
                    mrsPACPInspections = New ADOR.Recordset
                    mrsLACPInspections = New ADOR.Recordset
                    Dim strSQL As String

                    aLineNum = 208
                    strSQL = "SELECT * FROM Runs"

                    aLineNum = 210
                    ' A keyset cursor makes RecordCount a real count, whereas a forward-only
                    ' cursor would report -1; that count becomes the progress total.
                    mrsPTRuns.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                    mExchangeItemTotal = mrsPTRuns.RecordCount
                    aLineNum = 212
                    strSQL = "SELECT * FROM Inspections"
                    aLineNum = 214
                    mrsPACPInspections.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                    ' The LACP table is opened only for targets above 4.2: a target of 4.2 skips
                    ' it, while 6.0 opens it. The same test later decides whether laterals are
                    ' exported.
                    If ExportVersionTarget > 4.2F Then 'LACP
                        strSQL = "SELECT * FROM LACP_Inspections"
                        mrsLACPInspections.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                    End If
                    If Not mbLateralsOnly Then
                        '*****************MAINLINE***********************************************************************************************************************************************
                        aLineNum = 226
                        ' No runs is not an error: a warning is logged and the mainline pass still
                        ' runs.
                        If mrsPTRuns.RecordCount = 0 Then       'check to see if there's any mainline inspections to export
                            aLineNum = 230
                            mbolRaiseWarning = True
                            aLineNum = 232
                            strNote = "The LorriLia File [" & mstrPTFilePath & "] does not contain any mainline inspection records."
                            aLineNum = 234
                            mExportLog.WriteLine(strNote)

                        End If
                        aLineNum = 244
                        mcolIDLink = New Dictionary(Of String, Long)
                        'Check to see if data loss is going to be an issue
                        'reporting is still sloppy (i.e. we don't report which inpections can't be exported).
                        aLineNum = 264
                        ' The PT structure version is rounded to one decimal, so 6.04 becomes 6.0,
                        ' before it is compared with the target. With PT at 6.0 and a target of
                        ' 4.2, the conflict warning and both version lines are written to the log.
                        msngPTStructureVersion = CSng(Math.Round(GetExchangeVersion(True, False), 1)) 'mlPTStructureVersion is odd (ex 395) half goes to the right of the decimal (.5) maybe
                        msngNASSCOFileVersion = ExportVersionTarget

                        aLineNum = 268
                        If msngNASSCOFileVersion < msngPTStructureVersion Then
                            aLineNum = 270
                            aLineNum = 272
                            mbolRaiseWarning = True
                            aLineNum = 274
                            strNote = "Data Structure Conflict Detected: The LorriLia PACP data structure is newer than the destination PACP data structure."
                            aLineNum = 276
                            aLineNum = 278
                            mExportLog.WriteLine(strNote)
                            strNote = "Substitutions and omissions may be necessary to achieve compatibility with the target standard."
                            mExportLog.WriteLine(strNote)
                            aLineNum = 280
                            mExportLog.WriteLine("              Source (LorriLia) PACP Major Version: " & msngPTStructureVersion)
                            aLineNum = 282
                            mExportLog.WriteLine("Destination (Exchange Database) PACP Major Version: " & msngNASSCOFileVersion)
                        End If
                        ' Runs even after a version conflict; the warning only tells the user
                        ' about possible substitutions and omissions.
                        ExportMainlineSegments()
                    End If
                    aLineNum = 284
                    ' Runs and Inspections are closed before the lateral pass, but the LACP
                    ' recordset stays open for it.
                    mrsPTRuns.Close()
                    aLineNum = 286
                    mrsPACPInspections.Close()
                    If Not mbolAbort Then
                        'continue with Laterals
                        If ExportVersionTarget > 4.2F Then 'LACP
                            ' The lateral pass is skipped when the mainline pass set mbolAbort.
                            ExportLateralSegments(-1, -1)
                        End If
                        Try
                            ' The LACP recordset is only opened for targets above 4.2, so it may
                            ' still be closed here, and closing a recordset that is not open raises
                            ' an error.
                            If mrsLACPInspections.State = ADOR.ObjectStateEnum.adStateOpen Then mrsLACPInspections.Close() 'CHECK TO SEE IF IT'S OPEN FIRST
                        Catch ex As Exception

                        End Try

                        Try
                            ' If the commit fails, the transaction is rolled back and mbolAbort is
                            ' set, so the log records the run as aborted.
                            mconPLACP.CommitTrans()
                        Catch ex As Exception
                            mconPLACP.RollbackTrans()
                            mbolAbort = True
                        End Try

                    End If
                End If
                aLineNum = 288
            End If
            ' The closing line of the log reflects mbolAbort, which covers both user aborts and
            ' connection or commit failures.
            If mbolAbort Then
                mExportLog.WriteLine("***  Export Process Aborted " & Now & vbNewLine)
            Else
                mExportLog.WriteLine("***  End Export Process " & Now & vbNewLine)
            End If
            ' The writer is closed and cleared so the file is flushed and released before
            ' CloseConnections runs and the next run opens a new writer.
            mExportLog.Close()
            mExportLog = Nothing
            aLineNum = 326
            mrsPTRuns = Nothing
            aLineNum = 328
            mrsPACPInspections = Nothing
            Call Me.CloseConnections()
        End If
    End Sub

End Class
End Namespace
