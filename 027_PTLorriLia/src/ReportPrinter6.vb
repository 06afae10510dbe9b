' Builds PDF inspection reports from a Jet database, either itself for manhole inspections or by
' handing pipeline inspections to NASSCOv6Pipe. Callers set DBPath, InspectionType and the IDs
' (through InspectionID, InspectionIDs or InspectionIDAdd), then call ReportStart. For manholes,
' MHReportC1 opens a connection, reads format variables and creates the shared gC1PDF document and
' print rectangle. It then loads each ID's Manholes row into mrsInspection, which the page
' renderers read while drawing into gC1PDF. Once every ID is done it overlays footers, names and
' saves the file, and can open it in the registered PDF viewer; several properties write
' module-level globals shared with other code.
Option Strict Off
Option Explicit On

Imports C1.C1Pdf

Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

<Microsoft.VisualBasic.ComClass("BD988710-1F8C-4a62-ACB2-2EBDC06DAFF6", "480E455E-91BA-499c-9AB9-5AF9756CF52E", "ef5c48f7-6db2-4ca6-98b1-296f767d4ee1")> _
Partial Public Class ReportPrinter6

    ''' <summary>
    ''' These three values repeat the strings in the ComClass attribute above, so a change to one
    ''' needs the same change in the other.
    ''' </summary>
    Public Const ClassId As String = "BD988710-1F8C-4a62-ACB2-2EBDC06DAFF6"
    Public Const InterfaceId As String = "480E455E-91BA-499c-9AB9-5AF9756CF52E"
    Public Const EventsId As String = "ef5c48f7-6db2-4ca6-98b1-296f767d4ee1"

    Private mReportInfo As ReportInfo
    Private mHeaderProperties As ReportHeader
    Private mstrDBPath As String 'MDB file. 
    Private mstrInspectionID As String 'Manhole ID number.
    Private mlstInspectionIDs As List(Of String) 'Collection of inspection IDs to print
    Private mstrDateFormat As String 'MDB variable determining the masking applied to the date values.
    Private mstrTimeFormat As String 'MDB variable determining the masking applied to the date values.
    Private mstrMHIDField As String 'Field name for the Manhole or Manhole_Number field.
    Private mbPTStandard As Boolean 'MDB variable for a PT Standard report flag.
    Private mbolShellOutput As Boolean = True 'Automatically launch the PDF when finished creating.
    Private mstrTargetDir As String = ""

    'Processing
    Private mconLorriLiaMACP As ADODB.Connection
    ''' <summary>
    ''' Set in MHReportC1 from the PDF page rectangle with margins of 22 points at the top, 36 at
    ''' the bottom and 36 at each side; page layouts measure their widths and left edge from it.
    ''' </summary>
    Private mPrintRect As RectangleF
    ''' <summary>
    ''' Assigned from string IDs by implicit conversion, which Option Strict Off allows; the number
    ''' is concatenated straight into the Manholes query.
    ''' </summary>
    Private mCurrentMHID As Long
    Private mCurrentRunID As Long  'Outlet Run or first of two inlet runs.
    Private mCurrentLateralID As Long
    ''' <summary>
    ''' Holds the current manhole row only while its pages render; MHReportC1 closes it and sets it
    ''' to Nothing after each ID.
    ''' </summary>
    Private mrsInspection As ADODB.Recordset
    Private mIsImperial As Boolean
    Private mUniqueName As String
    'Display
    Private mTableFont As Font = New Font("Calibri", 10, FontStyle.Regular, GraphicsUnit.Point)
    Private mFrameFont As Font = New Font("Calibri", 14, FontStyle.Regular, GraphicsUnit.Point)
    Private mcOutlet As Color = Color.Green
    Private mcInlet As Color = Color.Aquamarine
    Private mcolPTRed As Color = Color.FromArgb(0, 200, 28, 28)
    Private mcTableFontHeight = 16
    'Error Handling
    Private mDebugLevel As Integer
    'Type of Inspection
    Private mlngInspectionType As InspectionTypes = InspectionTypes.itManhole

    ''' <summary>
    ''' Length of the space-filled buffer that FindExecutable writes the viewer path into.
    ''' </summary>
    Private Const FLN_MAX As Integer = 256
    Private mReportColumnSpacing As Integer
    Private mReportDetailsY As Integer
    Private mCurrentBrush As Brush
    Private mCurrentPen As Pen
    Private mCurrentAlignment As StringFormat
    Private mCurrentPos As PointF
    Private mHeaderRowCaptionHeight As Integer 'After a print size is determined.
    Private mHeaderRowDataHeight As Integer
    Public gstrStatusWarning As String

    ''' <summary>
    ''' ANSI shell32 call that writes the path of the program associated with lpFile's type into
    ''' lpResult, so lpResult must be preallocated by the caller.
    ''' </summary>
    Private Declare Ansi Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDirectory As String, ByVal lpResult As String) As Long

    Public Property DebugLevel() As Integer
        Get
            DebugLevel = mDebugLevel
        End Get
        Set(ByVal Value As Integer)
            mDebugLevel = Value
        End Set
    End Property

    Public ReadOnly Property Version() As String
        Get
            Version = Global.My.Application.Info.Version.ToString
        End Get
    End Property

    Public Property CustomLogo() As Image
        Get
            CustomLogo = gCustomLogo
        End Get
        Set(ByVal Value As Image)
            gCustomLogo = Value
        End Set
    End Property

    Public Property LetterheadRTF() As String
        Get
            LetterheadRTF = gLetterheadPath
        End Get
        Set(ByVal Value As String)
            gLetterheadPath = Value
        End Set
    End Property

    Public Property DBPath() As String
        Get
            DBPath = mstrDBPath
        End Get
        Set(ByVal Value As String)
            mstrDBPath = Value
            ' Also copied to the global gstrDBPath so code outside this class sees the same
            ' database.
            gstrDBPath = Value
        End Set
    End Property

    Public Property InspectionRow() As System.Data.DataRow
        Get
            InspectionRow = gInspectionRow
        End Get
        Set(ByVal value As System.Data.DataRow)
            gInspectionRow = value
        End Set
    End Property

    Public Property InspectionID() As String
        Get
            InspectionID = mstrInspectionID
        End Get
        Set(ByVal Value As String)
            ' The ID is routed by inspection type: manholes convert it implicitly to a number,
            ' laterals and runs go through Val, where non-numeric text gives 0.
            mstrInspectionID = Value
            If mlngInspectionType = ReportPrinter6.InspectionTypes.itManhole Then
                mCurrentMHID = mstrInspectionID
            ElseIf mlngInspectionType = InspectionTypes.itLateral Then
                mCurrentLateralID = Val(mstrInspectionID)
            Else
                mCurrentRunID = Val(mstrInspectionID)
            End If
            ' The list is seeded with this ID only when no list exists yet; once a list exists,
            ' setting InspectionID does not change which inspections MHReportC1 prints.
            If mlstInspectionIDs Is Nothing Then
                mlstInspectionIDs = New List(Of String)
                mlstInspectionIDs.Add(mstrInspectionID)
            End If
        End Set
    End Property

    Public WriteOnly Property DetailGrid() As System.Windows.Forms.DataGridView 'Read in the report snapshots stored in the pictures field.
        Set(ByVal Value As System.Windows.Forms.DataGridView)
            gDetailsGrid = Value
        End Set
    End Property

    Public Property InspectionIDs() As List(Of String)
        Get
            InspectionIDs = mlstInspectionIDs
        End Get
        Set(ByVal Value As List(Of String))
            mlstInspectionIDs = Value
        End Set
    End Property

    Public Sub InspectionIDAdd(ByVal InspectionID As String)
        ' Creates the list on first use, so IDs can be added without a prior InspectionIDsClear;
        ' duplicates are kept and would be printed twice.
        If mlstInspectionIDs Is Nothing Then mlstInspectionIDs = New List(Of String)
        mlstInspectionIDs.Add(InspectionID)
    End Sub

    Public Sub InspectionIDsClear()
        Try
            If mlstInspectionIDs Is Nothing Then
                mlstInspectionIDs = New List(Of String)
            Else
                ' Clears the same list instance, so a list passed in through InspectionIDs is
                ' emptied for its owner as well.
                mlstInspectionIDs.Clear()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "InspectionIDsClear Method")
        End Try
    End Sub

    Public Property ShellOutput() As Boolean
        Get
            ShellOutput = mbolShellOutput
        End Get
        Set(ByVal Value As Boolean)
            mbolShellOutput = Value
        End Set
    End Property

    Public Property TargetDirectory() As String
        Get
            TargetDirectory = mstrTargetDir
        End Get
        Set(ByVal Value As String)
            mstrTargetDir = Value
        End Set
    End Property

    Public Property InspectionType() As InspectionTypes
        Get
            InspectionType = mlngInspectionType
        End Get
        Set(ByVal Value As InspectionTypes)
            mlngInspectionType = Value
            ' Switching to manhole type re-copies the stored ID into mCurrentMHID, so InspectionID
            ' and InspectionType can be set in either order.
            If mlngInspectionType = InspectionTypes.itManhole Then
                mCurrentMHID = mstrInspectionID
            End If
        End Set
    End Property

    Public Sub ReportStart()
        ' Only manhole and mainline types produce a report; any other type, such as itLateral,
        ' falls through and does nothing.
        Select Case mlngInspectionType
            Case InspectionTypes.itManhole
                MHReportC1()
            Case InspectionTypes.itMainline
                PipeReportC1()
        End Select
    End Sub

    ''' <summary>
    ''' Reads one value from the Variables table through the open mconLorriLiaMACP connection,
    ''' doubling single quotes so a name containing one stays inside the SQL literal.
    ''' </summary>
    Private Function VariableGet(ByVal VariableName As String) As String
        Dim strSQL As String
        Dim rsVar As ADODB.Recordset

        strSQL = "SELECT * FROM Variables " & _
            "WHERE VariableName = '" & VariableName.Replace("'", "''") & "'"
        rsVar = New ADODB.Recordset
        ' A static cursor is used so RecordCount is known; zero rows, more than one row or a null
        ' value all give an empty string.
        rsVar.Open(strSQL, mconLorriLiaMACP, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
        If rsVar.RecordCount = 1 Then
            If IsDBNull(rsVar.Fields("VariableValue").Value) Then
                VariableGet = ""
            Else
                VariableGet = rsVar.Fields("VariableValue").Value.ToString
            End If
        Else
            VariableGet = ""
        End If
        rsVar.Close()
    End Function

    ''' <summary>
    ''' Pipeline reports are produced by NASSCOv6Pipe, which always gets ShellOutput True whatever
    ''' this class's ShellOutput is. InspectionID is the inspection's GUID, DetailGrid its
    ''' observations, and an IsImperial column of InspectionRow picks the units.
    ''' </summary>
    Private Sub PipeReportC1()
        NASSCOv6Pipe.DBPath = mstrDBPath
        NASSCOv6Pipe.ShellOutput = True
        ' New Guid throws a FormatException when the ID is not a GUID string.
        NASSCOv6Pipe.InspectionGUID = New Guid(mstrInspectionID)
        NASSCOv6Pipe.ObsGrid = gDetailsGrid
        ' When the row or column is missing, IsMetric is left unchanged.
        If gInspectionRow IsNot Nothing AndAlso gInspectionRow.Table.Columns.Contains("IsImperial") Then NASSCOv6Pipe.IsMetric = Not CBool(gInspectionRow("IsImperial"))
        NASSCOv6Pipe.StandardReport(mlngInspectionType)
    End Sub

    ''' <summary>
    ''' Turns a stored VB6-style format into a .NET one: in a date format "m" is the month, and a
    ''' time format without AM/PM counts hours 0 to 23. "mm/dd/yyyy" gives "MM/dd/yyyy", "hh:mm" gives
    ''' "HH:mm".
    ''' </summary>
    Private Function DateFormatUpgrade(ByVal dateFormat As String) As String
        ' For example "d-mmm-yy" has no h and becomes "d-MMM-yy", while "hh:mm:ss" keeps its
        ' lowercase m as minutes.
        If dateFormat.IndexOf("h", StringComparison.OrdinalIgnoreCase) < 0 Then dateFormat = dateFormat.Replace("m", "M")
        If dateFormat.IndexOf("AM/PM", StringComparison.OrdinalIgnoreCase) < 0 AndAlso dateFormat.IndexOf("t") < 0 Then dateFormat = dateFormat.Replace("h", "H")
        Return dateFormat
    End Function

    Private Sub MHReportC1()

        Dim intIndex As Integer
        Dim MHSQL As String
        Dim Response As String
        Dim errMH As Exception
        Dim noError As Boolean
        Dim pgCount As Integer
        Dim saveFilePath As String
        Dim printPDFName As String

        'Open the database connector.
        mconLorriLiaMACP = OpenConnection(mstrDBPath, ADODB.ConnectModeEnum.adModeRead)
        ' OpenConnection has already reported a missing file, so no PDF is created and nothing is
        ' shown here.
        If mconLorriLiaMACP Is Nothing Then
            Exit Sub
        End If
        mstrDateFormat = DateFormatUpgrade(VariableGet("DateFormat"))
        mstrTimeFormat = DateFormatUpgrade(VariableGet("TimeFormat"))
        ' Val of an empty or missing variable is 0, so such a database is treated as not PT
        ' standard.
        mbPTStandard = Val(VariableGet("PTStandardVersion")) > 0
        ' One document is created per run and stored globally; pages for every inspection ID go
        ' into this single file.
        gC1PDF = New C1PdfDocument
        gC1PDF.FontType = FontTypeEnum.Embedded
        ' For example, a page rectangle of 0,0,612,792 gives a print area at X 36, Y 22, width 540
        ' and height 734.
        With mPrintRect
            .Y = gC1PDF.PageRectangle.Y + 22
            .Height = gC1PDF.PageRectangle.Height - 22 - 36
            .X = gC1PDF.PageRectangle.X + 36 'Left
            .Width = gC1PDF.PageRectangle.Width - 36 - 36
        End With

        For Each InspectionID1 As String In mlstInspectionIDs
            ' Despite its name, noError is set True below when opening the inspection fails, and a
            ' True value skips that inspection's pages.
            noError = False
            mCurrentMHID = InspectionID1
            'Open the inspection and store in mrsInspection.
            MHSQL = "SELECT * FROM Manholes WHERE MHID = " & mCurrentMHID
            mrsInspection = New ADODB.Recordset
            Try
                mrsInspection.Open(MHSQL, mconLorriLiaMACP, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
                ' PT standard databases may lack IsImperial, so its read is guarded with imperial
                ' as the default and the ID field is "Manhole". Otherwise a missing IsImperial
                ' field throws into the Catch below and the inspection is skipped.
                If Me.mbPTStandard Then
                    mIsImperial = True
                    Try
                        mIsImperial = mrsInspection.Fields("IsImperial").Value
                    Catch ex1 As Exception
                    End Try
                    mstrMHIDField = "Manhole"
                Else
                    mIsImperial = mrsInspection.Fields("IsImperial").Value
                    mstrMHIDField = "Manhole_Number"
                End If
                ' With one ID the fallback name is "<manhole> on dd-MMM-yyyy", followed by " at
                ' HHmm" when a time is stored; with several IDs a fixed collective name is used.
                If mlstInspectionIDs.Count <= 1 Then
                    mUniqueName = mrsInspection.Fields(mstrMHIDField).Value.ToString & " " &
                        "on " & Format(mrsInspection.Fields("Date").Value, "dd-MMM-yyyy")
                    If Not IsDBNull(mrsInspection.Fields("Time").Value) Then
                        If mrsInspection.Fields("Time").Value.ToString.Length > 0 Then
                            mUniqueName = mUniqueName & " " &
                            "at " & Format(mrsInspection.Fields("Time").Value, "HHmm")
                        End If
                    End If
                Else
                    mUniqueName = "Selected Manhole Inspections"
                End If
            Catch errMH
                Response = "Error Opening Inspection." & vbNewLine &
                    MHSQL & vbNewLine &
                    errMH.Message
                MessageBox.Show(Response, "Data Access Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                noError = True
            End Try
            If Not noError Then
                ' Page 1
                Page1RenderPDF()
                ' Page 2
                Page2RenderPDF()
                ' Page 3
                Page3RenderPDF()
                'Pictures page
                PageSnapshotsRenderPDF()
            End If
            ' The recordset may not be open if Open threw, so its state is checked before closing.
            If mrsInspection.State = ADODB.ObjectStateEnum.adStateOpen Then mrsInspection.Close()
            mrsInspection = Nothing

        Next

        ' Runs once over the finished document, after every inspection's pages exist.
        FooterOverlay()

        'Save the file to disk.

        printPDFName = mUniqueName
        ' A single inspection is named from the configured mask; PDFNameResolve returns "" on any
        ' failure and then the built name is used. With several IDs, the collective name is used
        ' instead.
        If mlstInspectionIDs.Count = 1 Then
            printPDFName = PDFNameResolve(mlstInspectionIDs(0))
            If String.IsNullOrEmpty(printPDFName) Then
                printPDFName = mUniqueName
            End If
        End If

        ' A name whose extension is not .pdf gets ".pdf" appended, so a name containing a dot
        ' keeps that text and still ends in .pdf.
        If System.IO.Path.GetExtension(printPDFName).ToUpper <> ".PDF" Then
            printPDFName = printPDFName & ".pdf"
        End If
        ' The connection is closed only after PDFNameResolve, which needs it open and otherwise
        ' returns "".
        mconLorriLiaMACP.Close()
        mconLorriLiaMACP = Nothing

        'If a directory is provided use it.
        If IO.Directory.Exists(mstrTargetDir) Then
            saveFilePath = IO.Path.Combine(mstrTargetDir, printPDFName)
        Else
            'Generate a print out to the DBPath's Folder named after the inspection.
            saveFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(mstrDBPath), printPDFName)
        End If
        ' On an IOException, if the first Adobe Reader process shows this file, its window is
        ' closed and the save retried once. A successful retry loops back and saves again. Any
        ' other failure is shown and ends the routine, so an older file is not opened.
        noError = False
        Do While Not noError
            Try
                gC1PDF.Save(saveFilePath)
                noError = True
                Application.DoEvents()
                GC.Collect()
            Catch ex As IO.IOException
                Dim lstAdobeReader() As Process = Process.GetProcessesByName("AcroRd32")
                ' Only the first AcroRd32 process is checked, and its window title must match the
                ' file name followed by " - Adobe Reader" exactly.
                If lstAdobeReader.Length > 0 AndAlso lstAdobeReader(0).MainWindowTitle = printPDFName & " - Adobe Reader" Then
                    lstAdobeReader(0).CloseMainWindow()
                    Try
                        gC1PDF.Save(saveFilePath)
                    Catch
                        MessageBox.Show(ex.Message, "Report Not Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End Try
                Else
                    MessageBox.Show(ex.Message, "Report Not Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End Try
        Loop
        ' Launch PDF Viewer
        If mbolShellOutput AndAlso IO.File.Exists(saveFilePath) Then
            Try
                Dim pPDFExe As String
                Dim pPDFPath As String
                Dim FoundExe As Long

                ' FindExecutable fills this buffer in place, so it must already hold FLN_MAX
                ' characters.
                pPDFExe = New String(" "c, FLN_MAX)
                pPDFPath = ""
                FoundExe = FindExecutable(saveFilePath, Nothing, pPDFExe)
                pPDFPath = pPDFExe.Trim()
                ' An empty result (up to the terminating null) means no program is registered for PDF files.
                If pPDFPath.Trim(ControlChars.NullChar).Length = 0 Then Throw New System.ComponentModel.Win32Exception(2)
                ' Passes open parameters for 100% zoom; the path is quoted so folders with spaces
                ' reach the viewer as one argument.
                Dim arg As String = "/A zoom=100=OpenActions """ & saveFilePath & """"
                System.Diagnostics.Process.Start(pPDFPath, arg)
            Catch ex As System.ComponentModel.Win32Exception
                ' Code 2 means the file was not found; it is also the code thrown above when no
                ' viewer is registered.
                If ex.NativeErrorCode = 2 Then
                    Response = "This report requires Adobe Acrobat Reader or a compatible PDF Viewer." & vbNewLine &
                    "Download a free version at http://www.adobe.com/products/reader/."
                Else
                    Response = "Error Launching PDF viewer application."
                End If
                MessageBox.Show(Response, "PDF Viewer Unavailable", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds a file name from the "MH PDF Filter" mask by replacing each {FieldName} token with
    ''' that field's value from the inspection's Manholes row. For example, the mask "{Manhole}
    ''' {Date}" with Manhole MH12 gives "MH12 " plus the formatted date plus ".pdf". Returns "" when
    ''' the connection is not open or on any error.
    ''' </summary>
    Public Function PDFNameResolve(ByVal lngInspectionID As Integer) As String

        Dim rsRow As ADODB.Recordset
        Dim rsTableConfig As ADODB.Recordset
        Dim strSQL As String
        Dim strVariable As String
        Dim strToken As String
        Dim strFieldValue As String
        Dim strMask As String

        Dim fld As ADODB.Field

        Try
            If mconLorriLiaMACP Is Nothing OrElse (mconLorriLiaMACP.State <> ADODB.ObjectStateEnum.adStateOpen) Then
                Return ""
            End If
            rsTableConfig = New ADODB.Recordset
            rsRow = New ADODB.Recordset
            strSQL = "SELECT * FROM Manholes WHERE MHID = " & lngInspectionID
            strMask = "SELECT VariableValue FROM Variables WHERE VariableName = 'MH PDF Filter'"
            rsTableConfig.Open(strMask, mconLorriLiaMACP, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            ' If the mask variable has no row, reading the field at EOF throws and the Catch
            ' returns "".
            strMask = rsTableConfig.Fields("VariableValue").Value.ToString
            rsTableConfig.Close()
            rsRow.Open(strSQL, mconLorriLiaMACP, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            For Each fld In rsRow.Fields
                strFieldValue = ""

                ' The date and time field names and their formats are looked up in Variables for
                ' every field, so each field costs several queries.
                If fld.Name = VariableGet("ManholeDateField") Then
                    ' This plain value is replaced on the next line by the value formatted with
                    ' the configured date format.
                    strFieldValue = fld.Value.ToString
                    strFieldValue = Format(fld.Value, DateFormatUpgrade(VariableGet("ManholeDateFormat")))
                ElseIf fld.Name = VariableGet("ManholeTimeField") Then
                    strFieldValue = Format(fld.Value, DateFormatUpgrade(VariableGet("ManholeTimeFormat")))
                Else
                    strFieldValue = fld.Value.ToString
                End If
                ' Tokens for these listed fields are never substituted and stay in the mask as
                ' literal text.
                Select Case fld.Name.ToUpper
                    Case "RUNID", "DISCNAME", "DESIGNSLOPE", "MPEGPATH",
                        "ENDFRAME", "GRADING", "VIDEO_FILE", "MHID", "CONNECTIONID"
                    Case Else
                        strToken = "{" & fld.Name.Trim & "}"
                        ' The token match is case-sensitive and uses the field name trimmed of
                        ' surrounding spaces; an empty value removes the token.
                        If strMask.IndexOf(strToken) >= 0 Then
                            If strFieldValue.Length > 0 Then
                                strMask = strMask.Replace(strToken, strFieldValue)
                            Else
                                strMask = strMask.Replace(strToken, "")
                            End If
                        End If
                End Select
            Next
            rsRow.Close()

            ' Handle Invalid File/Path Characters
            If strMask.IndexOf("{Report Name}") >= 0 Then strMask = strMask.Replace("{Report Name}", "") ' Find and Remove Any Invalid Tags
            If strMask.IndexOf("{Report_Name}") >= 0 Then strMask = strMask.Replace("{Report_Name}", "") ' Find and Remove Any Invalid Tags
            If strMask.Contains("-()") Then strMask = strMask.Replace("-()", "") ' Replace Any Empty () from Missing Manhole Name Field
            ' The cleanup runs after substitution, so invalid characters coming from field values
            ' are replaced as well as those in the mask.
            strMask = RemoveInvalidCharacters(strMask) ' Replace Any Bad Characters

            ' Enforce Filename Length Limit
            If strMask.Length > 255 Then strMask = System.IO.Path.GetFileNameWithoutExtension(strMask).Substring(0, 255 - System.IO.Path.GetExtension(strMask).Length) + System.IO.Path.GetExtension(strMask)

            If System.IO.Path.GetExtension(strMask).ToUpper <> ".PDF" Then
                strMask = strMask & ".pdf"
            End If

            Return strMask

        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Each of the nine characters Windows forbids in file names becomes a space, so "A/B:C" gives
    ''' "A B C"; null or empty input is returned unchanged.
    ''' </summary>
    Public Function RemoveInvalidCharacters(ByVal strFilename As String) As String

        If String.IsNullOrEmpty(strFilename) = True Then Return strFilename

        Return strFilename.Replace("\", " ").Replace("/", " ").Replace(":", " ").Replace("""", " ").Replace("?", " ").Replace("*", " ").Replace("<", " ").Replace(">", " ").Replace("|", " ")

    End Function

    ''' <summary>
    ''' Returns an open Jet connection or Nothing. An empty path fails silently, a missing file
    ''' shows a message first, and any error while opening is swallowed.
    ''' </summary>
    Private Function OpenConnection(ByVal DBPath As String, ByVal Mode As ADODB.ConnectModeEnum) As ADODB.Connection
        Dim conn As ADODB.Connection = Nothing
        Try
            If DBPath.Length <= 0 OrElse Not IO.File.Exists(DBPath) Then
                If DBPath.Length > 0 Then
                    MessageBox.Show("The data file [" & DBPath & "] does not exist." _
                            , "Invalid File", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return Nothing
            End If

            Try
                ' Clearing read-only is attempted first; if it fails, the check below still sees
                ' the attribute and picks a read-only exclusive mode.
                IO.File.SetAttributes(DBPath, IO.File.GetAttributes(DBPath) And (Not IO.FileAttributes.ReadOnly))
            Catch ex As Exception
            End Try

            conn = New ADODB.Connection
            With conn
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Properties("Jet OLEDB:Database Password").Value = "DB_PASSWORD_PLACEHOLDER"
                ' Option Strict Off lets the masked attribute value be tested directly as a
                ' Boolean.
                If System.IO.File.GetAttributes(DBPath) And System.IO.FileAttributes.ReadOnly Then
                    .Mode = ADODB.ConnectModeEnum.adModeRead Or ADODB.ConnectModeEnum.adModeShareExclusive
                Else
                    .Mode = Mode
                End If
                .ConnectionString = "Data Source=" & DBPath
                .Open()
            End With
            Return conn
        Catch ex As Exception
            ' A partly opened connection is closed so a failed attempt does not keep the file
            ' locked.
            If conn IsNot Nothing Then
                If conn.State = ADODB.ObjectStateEnum.adStateOpen Then
                    conn.Close()
                End If
            End If
            conn = Nothing
            Return Nothing
        End Try

    End Function

    Private Sub Page1RenderPDF()
        Dim ILogoK As Image
        Dim assemblyK As System.Reflection.Assembly
        Dim streamK As IO.Stream
        Dim rect As Rectangle
        rect = New Rectangle
        ' Open a stream and decode the logo image
        assemblyK = System.Reflection.Assembly.GetExecutingAssembly()
        ' The resource name must match the logo's embedded manifest name; if it does not, no
        ' stream is returned and loading the image fails.
        streamK = assemblyK.GetManifestResourceStream("PT.LorriLia.PT_Logo.bmp")
        ILogoK = Image.FromStream(streamK)

        Dim sf As New StringFormat()
        Dim rectFHeader As New RectangleF
        Dim tmpRectF As RectangleF ' A temporary RectangleF
        Dim lowerRightRectF As Rectangle
        Dim rightRectF As Rectangle
        Dim footerRectF As Rectangle
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Far
        rectFHeader.Height = 36
        rectFHeader.Width = mPrintRect.Width
        rectFHeader.Y = mPrintRect.Y + 14
        rectFHeader.X = mPrintRect.Left
        gC1PDF.ImageQuality = ImageQualityEnum.High
        ' A new page is started only when the document already holds more than two pages;
        ' otherwise drawing goes onto the current page.
        If gC1PDF.Pages.Count > 2 Then gC1PDF.NewPage()
        gC1PDF.DrawImage(ILogoK, rectFHeader, ContentAlignment.TopLeft, ImageSizeModeEnum.Scale)
        ILogoK.Dispose()
        streamK.Dispose()
        DrawMACPLogo()

        tmpRectF.Location = mPrintRect.Location
        tmpRectF.Height = 48
        tmpRectF.Width = mPrintRect.Width
        Dim strPageHeader As String = "Manhole Inspection Report"
        Try
            ' Adds the inspection level when that field exists; otherwise the heading stays plain.
            strPageHeader = strPageHeader & ": " & mrsInspection.Fields("InspectionLevel").Value.ToString
        Catch ex As Exception
        End Try
        ' Drawing the heading in light gray and then in black 0.75 points lower and to the right
        ' gives a shadow effect.
        gC1PDF.DrawString(strPageHeader, New Font("Calibri", 22, FontStyle.Bold, GraphicsUnit.Pixel), Brushes.LightGray, tmpRectF, sf)
        tmpRectF.X = tmpRectF.Left + 0.75
        tmpRectF.Y = tmpRectF.Top + 0.75
        gC1PDF.DrawString(strPageHeader, New Font("Calibri", 22, FontStyle.Bold, GraphicsUnit.Pixel), Brushes.Black, tmpRectF, sf)

        ' RectangleF Placement is measured from the Top - To be clear, we define Top Section First.
        rect.Height = 424
        rect.Width = (mPrintRect.Width - 12) / 2
        ' The top is fixed at 100 points rather than measured from mPrintRect.Y.
        rect.Location = New Point(mPrintRect.Left, 100)

        rightRectF = New Rectangle
        rightRectF.Width = rect.Width
        rightRectF.Height = 122 ' Placement + 122 Points Height = Last Row + 1 Point Line
        rightRectF.X = rect.Right + 12
        rightRectF.Y = rect.Y

        lowerRightRectF = New Rectangle
        lowerRightRectF.Width = rect.Width
        ' The lower right frame fills what is left of the left column's 424 points: 424 - (122 +
        ' 12) = 290 high, starting 12 points below the project frame.
        lowerRightRectF.Height = rect.Height - (rightRectF.Height + 12)
        lowerRightRectF.X = rightRectF.X
        lowerRightRectF.Y = rightRectF.Bottom + 12

        footerRectF = New Rectangle
        footerRectF.Width = mPrintRect.Width
        footerRectF.Height = 200
        footerRectF.X = rect.X
        ' The sketch frame spans the full print width and starts 12 points below both columns.
        footerRectF.Y = rect.Bottom + 12

        ' Each frame is drawn before its contents, so content is painted over the border and not
        ' hidden by it.
        FrameDrawPDF("Asset Information", rect)
        DrawAssetInfo(rect)

        FrameDrawPDF("Project Information", rightRectF)
        DrawProjectInfo(rightRectF)

        FrameDrawPDF("Inspection Information", lowerRightRectF)
        DrawInspectionInfo(lowerRightRectF)

        FrameDrawPDF("Sketch", footerRectF)
        DrawTopView(footerRectF)
        DrawSideView(footerRectF)
        FooterDraw(1)
        sf.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a black rounded frame with 6-point corners and writes its caption on the top border.
    ''' The caption sits on a white box, 12 points from the left edge, so the border line does not
    ''' run through the text.
    ''' </summary>
    Private Sub FrameDrawPDF(ByVal Caption As String, ByVal FrameRectF As RectangleF)
        Dim sf2 As New StringFormat()
        Dim cSize As SizeF
        Dim cRect As New RectangleF
        Dim arcSizeRect As New SizeF
        sf2.LineAlignment = StringAlignment.Near
        sf2.Alignment = StringAlignment.Center
        arcSizeRect.Height = 6
        arcSizeRect.Width = 6
        gC1PDF.DrawRectangle(Pens.Black, FrameRectF, arcSizeRect)
        cSize = gC1PDF.MeasureString(Caption, mFrameFont)
        cRect.Size = cSize
        cRect.X = FrameRectF.X + 12
        ' Placing the caption box half its height above the frame's top centres the text on the
        ' border line.
        cRect.Y = FrameRectF.Y - cSize.Height / 2
        gC1PDF.FillRectangle(Brushes.White, cRect)
        Dim cBrush As New SolidBrush(mcolPTRed)
        gC1PDF.DrawString(Caption, mFrameFont, cBrush, cRect, sf2)
        sf2.Dispose()
    End Sub

End Class
