' Holds the shared state for checking inspection data: ADO connections to the source, destination
' and logic databases, settings for the reference databases, and fonts and layout for a PDF
' compliance report. Names, item counters and background workers come in Proc and Struct pairs, so
' each of the two validation runs keeps its own progress state. Found problems are added as rows
' to the in-memory mdtDataProblems table through LogDataProblem, and FindCode checks for a code in
' a Conditions table. The class exposes an automatic dual COM interface and raises its events
' through INASSCOValidateEvents, so COM clients can subscribe to progress and validation results.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.TextFieldParser
Imports Microsoft.VisualBasic.DateAndTime
Imports ADOX
Imports ADODB
Imports System.Security.Cryptography
Imports System.IO
Imports C1.C1Pdf
Imports C1.C1Pdf.Info

Namespace PT.NASSCO
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <ComSourceInterfaces(GetType(INASSCOValidateEvents))>
    Partial Public Class NASSCOValidate
        Implements IDisposable

        '***Public Events

        Public Event ProgressChangedProc As ProgressChangedProcEventHandler
        Public Event ProgressChangedStruct As ProgressChangedStructEventHandler
        Public Event FileValidated As FileValidatedEventHandler
        Public Event InvalidInspectionDetected As InvalidInspectionDetectedEventHandler

        '***Data Connections
        Private mconSource As ADODB.Connection
        Private mconDest As ADODB.Connection
        Private mconLogic As ADODB.Connection

        Private mstrNASSCODB As String
        Private mstrLorriLiaDB As String
        Private mbMACPFile As Boolean               'Indicates whether the source data should have an option record processed
        Private mstrOfficialPACPDB As String
        Private mstrOfficialMACPDB As String
        Private mbValidateLorriLia As Boolean
        Private mstrLogicDB As String

        '***String Variables
        Private mCurrentInspectionNameStruct As String
        Private mCurrentLatNameStruct As String
        Private mCurrentInspectionNameProc As String
        Private mCurrentLatNameProc As String
        Private mCurrentMHConNameStruct As String
        Private mCurrentMHConNameProc As String

        '***Numeric variables
        Private msngValidationMajorVersion As Single
        Private msngSourceMajorVersion As Single
        Private mPACPLogicVersion As Single 'Current major version for PACP condition logic checks
        Private mbolVersionConflict As Boolean

        '***Files
        Private mstrValidationLogFile As String
        Private mstrValidationLogProc As String
        Private mstrValidationLogStruct As String

        Private mErrorImage As Drawing.Image

        '***PDF Report Objects
        Private mfntTitle As Drawing.Font
        Private mfntBody As Drawing.Font
        Private mfntSection As Drawing.Font
        Private mptCurrent As Drawing.PointF
        Private mComplianceReport As C1PdfDocument
        Private mPrintableArea As Drawing.RectangleF

        '***Error Flags
        Private mbNonComplianceWarning As Boolean
        Private mbNonComplianceInvalid As Boolean

        Private mbAbort As Boolean
        Private mstrCurrentMaterial As String

        Private mbStructuralValidationComplete As Boolean
        Private mbProceduralValidationComplete As Boolean

        Private mNoMessages As Boolean
        Private mbIsMetric As Boolean

        Private mstrEndnotes As String
        Private mPDFPath As String

        ''' <summary>
        ''' The procedural and structural runs each have their own total and count fields, so one
        ''' run's progress values are never overwritten by the other's.
        ''' </summary>
        Private mValidationItemTotalProc As Long
        Private mValidationItemCountProc As Long

        Private mValidationItemTotalStruct As Long
        Private mValidationItemCountStruct As Long

        Private mValidationSourcePath As String

        Private mProgressTracker As Long
        Private mMHInspectionLevel As Integer

        Private mdtDataProblems As DataTable

        ''' <summary>
        ''' WithEvents lets this class handle the worker's events with Handles clauses; a separate
        ''' worker is declared for each run.
        ''' </summary>
        Private WithEvents mBGWValidateNASSCOProc As System.ComponentModel.BackgroundWorker

        Private WithEvents mBGWValidateNASSCOStruct As System.ComponentModel.BackgroundWorker

        '***These variables are only module-level
        Private mCurrentInspectionTypeStruct As InspectionTypes
        Private mCurrentInspectionTypeProc As InspectionTypes

        Private Const gclngMaxErrors As Long = 30

        ''' <summary>
        ''' Adds one row describing a problem to mdtDataProblems. That table must already exist and
        ''' have the InspectionName, Description, InspectionID, ProblemType, InspectionType and
        ''' TimeStamp columns, or the adds and assignments fail.
        ''' </summary>
        Private Sub LogDataProblem(ByVal InspectionName As String, ByVal Description As String, ByVal ProblemClass As DataProblem, ByVal bHeader As Boolean, ByVal inspType As InspectionTypes, ByVal InspectionID As Long)
            Dim drAddProblem As DataRow
            Dim bSuppress As Boolean

            ' Only unclear and replacement problems can be suppressed, and only when the
            ' SuppressWarnings setting is on; every other class falls to the empty Case Else and
            ' is always logged.
            Select Case ProblemClass
                Case DataProblem.dpUnclear, DataProblem.dpProceduralWithReplacement, DataProblem.dpStructuralWithReplacement
                    If My.Settings.SuppressWarnings Then
                        bSuppress = True
                    End If
                Case Else
            End Select

            If Not bSuppress Then
                ' Calling Rows.Add with no values appends a row with default values and returns
                ' it, so the fields below fill in that same row.
                drAddProblem = mdtDataProblems.Rows.Add()

                drAddProblem("InspectionName") = InspectionName
                drAddProblem("Description") = Description
                drAddProblem("InspectionID") = InspectionID

                ' The enum values are stored as they are, so readers of the table must convert
                ' them back to DataProblem and InspectionTypes.
                drAddProblem("ProblemType") = ProblemClass

                drAddProblem("InspectionType") = inspType

                drAddProblem("TimeStamp") = Now
            End If

        End Sub

        ''' <summary>
        ''' Returns True when at least one Conditions row belongs to either InspectionID or
        ''' ReverseID and its PACP_Code equals strCode. For example, with IDs 12 and 13, a matching
        ''' row under 13 alone is enough.
        ''' </summary>
        Private Function FindCode(ByVal conPACPData As Connection, ByVal InspectionID As Long, ByVal ReverseID As Long, ByVal strCode As String) As Boolean
            Dim rsCheckPACPCodes As New ADOR.Recordset
            Dim cmdFindCode As New ADODB.Command
            Dim strCodeValue As String
            Dim strSQL As String

            ' The IDs are Long values, so they are joined into the SQL as plain numbers; the code
            ' text goes through the ? parameter.
            strSQL = "SELECT * FROM Conditions WHERE (InspectionID = " & InspectionID & " OR InspectionID = " & ReverseID & ") AND [PACP_Code] = ?"

            ' A Nothing code becomes an empty string, so the parameter size Len + 1 is never below
            ' 1; for example, "ABC" gets size 4.
            strCodeValue = If(strCode, "")
            cmdFindCode.ActiveConnection = conPACPData
            cmdFindCode.CommandText = strSQL
            cmdFindCode.CommandType = ADODB.CommandTypeEnum.adCmdText
            cmdFindCode.Parameters.Append(cmdFindCode.CreateParameter("PACP_Code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Len(strCodeValue) + 1, strCodeValue))

            ' A static cursor is opened because ADO reports a RecordCount of -1 for forward-only
            ' cursors, and the check below depends on the real count.
            rsCheckPACPCodes.Open(cmdFindCode, , ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            If rsCheckPACPCodes.RecordCount > 0 Then
                FindCode = True
            Else
                FindCode = False
            End If

            rsCheckPACPCodes.Close()
            rsCheckPACPCodes = Nothing
        End Function

        Public Property ProceduralOnly As Boolean
        Public Property InspectionListMain As String
        Public Property InspectionListLat As String
        Public Property InspectionListMH As String


        Public Property ErrorImage As System.Drawing.Image
            Get
                Return mErrorImage
            End Get
            Set(ByVal value As System.Drawing.Image)
                mErrorImage = value
            End Set
        End Property

        '***Return the path to the fail log
        Public ReadOnly Property ValidationLogFileName() As String
            Get
                Return mstrValidationLogFile
            End Get
        End Property

        ''' <summary>
        ''' Reports only the warning flag; mbNonComplianceInvalid is not included here.
        ''' </summary>
        Public ReadOnly Property NonCompliantSource() As Boolean
            Get
                Return mbNonComplianceWarning
            End Get
        End Property

        '***IDisposable Variables

    End Class
End Namespace
