' Builds a PDF report for one pipe inspection, either a mainline or a lateral, from a SQLite
' database and saves it beside that database, optionally opening it in a PDF viewer.
' StandardReport drives the whole run: it loads the inspection row and the Variables table into
' module fields, reads formats and flags from them, then renders the header, the observations or
' top view, snapshots, inclinometer charts, inline laterals and footers, in that order. The
' rendering routines share module-level state: the current inspection row, GUID and type, the unit
' choice, column widths and the chart axes. Inline laterals overwrite that state for each lateral,
' so they are rendered last, before the footers.
Imports System.Data.SqlClient
Imports C1.C1Pdf
Imports System.Drawing.Printing
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Linq
Imports System.IO

Partial Module NASSCOv6Pipe

#Region "Declares"
    ''' <summary>
    ''' Set from outside the module; nothing in the code shown reads it.
    ''' </summary>
    Public CustomLogo As Image
    ''' <summary>
    ''' Rows of the Variables table, read by name through VariableGet and VariableGetBoolean; it
    ''' stays Nothing until StandardReport loads it.
    ''' </summary>
    Private mVariablesTable As DataTable

    Private mInspectionGUID As Guid
    Private mbPACP As Boolean
    Private mbWSA As Boolean
    Private mbIncludeSnapshots As Boolean
    Private mShellOutput As Boolean
    Private mReportName As String

    ''' <summary>
    ''' Size in characters of the buffer that FindExecutable writes the viewer path into.
    ''' </summary>
    Private Const FLN_MAX As Integer = 256


    Private mColWidthDesc As Integer
    Private mColWidthComment As Integer
    Private mCurrentY As Integer

    Private mDateFormatPrint As String
    Private mTimeFormatPrint As String
    Private mDateFormatNC As String
    Private mTimeFormatNC As String
    ''' <summary>
    ''' Keyed by Guid; nothing in the code shown reads or fills it.
    ''' </summary>
    Private mdictCaptions As Dictionary(Of Guid, String)

    Private mBlock1IsImage As Boolean
    Private mBlock2IsImage As Boolean
    Private mLateralNC As String
    ''' <summary>
    ''' Field names taken from between the braces of mLateralNC, kept in step with it by the
    ''' NamingConventionLat setter.
    ''' </summary>
    Private mNamingConventionFieldsLat As List(Of String)
    Private mReportProperties As Report

    ''' <summary>
    ''' The ANSI export writes the associated program's path into lpResult, so the caller must pass
    ''' a string already long enough to hold it.
    ''' </summary>
    Private Declare Ansi Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDirectory As String, ByVal lpResult As String) As Long

    Private mTableFont As New Font("Calibri", 10, FontStyle.Regular, GraphicsUnit.Point)
    Private mFontColumnHeaders As New Font("Calibri", 12)
    Private mFontDetailTable As New Font("Calibri", 9)
    Private mFrameFont As New Font("Calibri", 14, FontStyle.Regular, GraphicsUnit.Point)
    Private mcolPTRed As Color = Color.FromArgb(0, 200, 28, 28)
    Private mLinearDisplayUnitsBig As Units = Units.feet
    Private mLinearDisplayUnitsSmall As Units = Units.inches
    Private mColWidth(9) As Integer
    ''' <summary>
    ''' Points reserved at the page bottom; the angle chart is placed just above this band.
    ''' </summary>
    Private mFooterHeight As Integer = 12
    Private mHeaderBottom As Integer = 100
    Private mDataBoxPen As New Pen(Brushes.LightSlateGray, 0)
    Private mAxisH As New Axis
    Private mAxisVangle As New Axis
    Private mAxisVdepth As New Axis
    Private videoimage As String = "89504E470D0A1A0A0000000D494844520000004A00000028080600000059EC6C20000000097048597300000B1300000B1301009A9C18000003E74944415468DEED9A4B4C5C6514C77F87D6D0604A5D880B5B13575A1B174D172E9A32CC40185228226231269AA8614269A56182C00C3343CC3CCAC3AA8DAD26154D8DC6921609218434D00C30C49D8931A9A469E3C618131718172A8986FB1D179426B594C73C907BE12C6F72CFB9F777CF77CEFF3BF7135565DB56B79DCB5DEC8A44049106A012104037C9B3DE02CE46A3D15F372A6857575741341A9D97FF66542412118176A01328DC841F7750C11F8BC57EC975A04824F288404734160BDE032A1C0A1520F211F0FA265F093F0075F178FC76AE0284C3E103C025E0603C1ECFBF0B2AD4D9998FC81740BD4DCAC66DC09B48247ECAB6E35028F422F021B017984B241245776B94AA76A36A1748004F015F7606839567BABBFFCC86C3CE60300F88005D40DE7DC53C1008540BF86DD88C8A8116209EA9A34020F0B8C005A0F6815D4F551B6D2C127C1DEDEDE77AFBFAD2CEAA8EF6F6C388F42B1C58511EA8317B6C2C710A815D405AA0DADADA4E08F4A25AB8AA8EB28CB16C0CCA4A47E7B5B6B6EE16911E544F9AB50ACEADA6CEFD7EFF7E817E1539B22E656E8CD93A905A5A5E00CE1BD8C73A1264A946391ED0E9E6E63C1189DC69FF3BD2DAEB393DA3DE3A756AAF889C57D5DA8C36C54E0675B2A9E9B0887CAAAACF643C3D702AA8138D8D4D22D2ABAABBB33266B11C06CAE7F3158A488F4093C95247775C46353434EC032EAB6A7136FD3A2EA38C310781E26C2B43C7C90363CC422EFC2E2E3DCB720E28CB92DC817250465996A58820DB19B5B2A9EAB76ACC25E00DC93628CB419BE2CB0303BF016FBE5C5F3F0BC411D9B5DDF556B02B57AFBEF7D2F1E33730E622224F6E77BD15ECEBC1C189BABABA7235E613C02322998172F25E6F6868E8C7DADADA63AADA0334A70B6B4B4C0F868787E781D3353535B3C6983E11294C0B94B545067723232317ABABAB678D31FD88EC5F7F8D72903C58CD464747BFA9AAAAF262CC05E0F9F581DA6233F3B1B1B19FAB8E1EAD53D5771009AD67E9EDB0F17BEF4C0BD6B56B0B40B8A2A2E2068BBFCF1F5B4B46DD44F5881D2929DC14913FD2BD7F7C7CFC8AD7EBBDA5AA9F091C5AADEB9D65F157F2A37603257066E2FAF57F32F1313131F17D7979B9D7A89E035E5D36CE527D2A2B2B7B05F86A31B66DECFD6432D99A4D8765A5A50144A2C043772ECD2593C9A27BCE47957A3C6F03EFDA04D22022AF4D4E4EFE9D6DC7A51ECF31E063E009606E726AAAE8BE13776EB7DB0FF4A55B2437C80644C4373535F557AE0278DCEEA7153E070E4D4F4FE7CB72D2A0A4A4A412E8059EDD64807E073E10E89E4EA516721DCC5D52B24721984AA502F2200DE572B99E63F1B0EBC3C0FF2DDD97EAE6772232984AA5364C21BB5CAE8299999979D93E3EBD36FB1765F694B70F61B88A0000000049454E44AE426082"

    ''' <summary>
    ''' Setting this switches both display units together: meters and millimeters, or feet and
    ''' inches.
    ''' </summary>
    Public Property IsMetric() As Boolean
        Get
            Return mbMetric
        End Get
        Set(ByVal value As Boolean)
            mbMetric = value
            If mbMetric Then
                mLinearDisplayUnitsBig = Units.meters
                mLinearDisplayUnitsSmall = Units.millimeters
            Else
                mLinearDisplayUnitsSmall = Units.inches
                mLinearDisplayUnitsBig = Units.feet
            End If
        End Set
    End Property
    Public Property DemoMode() As Boolean
    Public Property SupportMode() As Boolean
    Public Property ShellOutput() As Boolean
        Get
            Return mShellOutput
        End Get
        Set(ByVal value As Boolean)
            mShellOutput = value
        End Set
    End Property
    Public Property ReportName() As String
        Get
            Return mReportName
        End Get
        Set(ByVal value As String)
            mReportName = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the path also derives the primary inspection folder from its directory part; if that
    ''' throws, the error is swallowed and the folder keeps its previous value.
    ''' </summary>
    Public Property DBPath() As String
        Get
            Return mDBPath
        End Get
        Set(ByVal value As String)
            'Existence should have already been validated elsewhere.
            mDBPath = value
            Try
                mInspectionFolderPrimary = Path.GetDirectoryName(mDBPath)
            Catch ex As Exception

            End Try

        End Set
    End Property
    ''' <summary>
    ''' Each set re-parses the braced field names, so LateralVideoPath always works with fields from
    ''' the current convention.
    ''' </summary>
    Public Property NamingConventionLat() As String
        Get
            Return mLateralNC
        End Get
        Set(ByVal value As String)
            mLateralNC = value
            mNamingConventionFieldsLat = NamingConventionFieldsLat(mLateralNC)
        End Set
    End Property
    Public Property Block1IsImage() As Boolean
        Get
            Return mBlock1IsImage
        End Get
        Set(ByVal value As Boolean)
            mBlock1IsImage = value
        End Set
    End Property
    Public Property Block2IsImage() As Boolean
        Get
            Return mBlock2IsImage
        End Get
        Set(ByVal value As Boolean)
            mBlock2IsImage = value
        End Set
    End Property

    Public Property InspectionGUID() As Guid
        Get
            Return mInspectionGUID
        End Get
        Set(ByVal value As Guid)
            mInspectionGUID = value
        End Set
    End Property

    Private mInspectionType As InspectionType


    ''' <summary>
    ''' Worked out from mDBPath on every call; StandardReport uses it both for the default report
    ''' name and as the save location.
    ''' </summary>
    Private Function InspectionFolder() As String

        Return Path.GetDirectoryName(mDBPath)

    End Function

    ''' <summary>
    ''' Returns "" when the table is not loaded or no row matches, because indexing an empty Select
    ''' result throws and the catch swallows it.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Function VariableGet(ByVal variableName As String) As String

        Dim strTmp As String = ""
            Dim stSelectFilter As String
            Dim foundVariableRow As DataRow
            Try
                If mVariablesTable IsNot Nothing Then
                stSelectFilter = "VariableName = '" & variableName & "'"
                foundVariableRow = mVariablesTable.Select(stSelectFilter)(0)
                    strTmp = foundVariableRow.Item("VariableValue").ToString
                End If
        Catch ex As Exception
            strTmp = ""
        End Try
        ' In .NET format strings lowercase m means minutes, so for DateFormat only, "dd/mm/yyyy"
        ' becomes "dd/MM/yyyy" to print the month.
        If variableName = "DateFormat" Then
            strTmp = strTmp.Replace("m", "M")
        End If
        Variableget = strTmp

    End Function

    ''' <summary>
    ''' Gives False when the table is missing, the name is absent (.First throws on no match), the
    ''' value is empty, or the value does not convert with CBool.
    ''' </summary>
    Private Function VariableGetBoolean(ByVal variablename As String) As Boolean
        Dim stSelectFilter As String

        Dim foundVariableRow As DataRow
        Dim strTmp As String = ""
        Dim bTmp As Boolean
        Try
            If mVariablesTable IsNot Nothing Then
                stSelectFilter = "VariableName = '" & variablename & "'"
                foundVariableRow = mVariablesTable.Select(stSelectFilter).First

                strTmp = foundVariableRow.Item("VariableValue").ToString
                If String.IsNullOrEmpty(strTmp) Then
                    bTmp = False
                Else
                    Try
                        bTmp = CBool(strTmp)
                    Catch ex As Exception
                        bTmp = False
                    End Try
                End If
            End If
        Catch ex As Exception
            bTmp = False
        End Try
        Return bTmp
    End Function


    ''' <summary>
    ''' For example, "{AssetID}_{Distance}.mpg" yields AssetID and Distance; text outside braces is
    ''' skipped. A "}" with no "{" before it adds an empty name, and Nothing input shows the
    ''' NullReferenceException message and returns an empty list.
    ''' </summary>
    Private Function NamingConventionFieldsLat(ByVal nc As String) As List(Of String)
        'Extract the Naming convention Fields, trimming them:
        'The NCFields are the words within {braces}
        'It should be possible to handle spaces, but not needed in my test cases:
        'To do that, I would modify the code that replaces the "{field}" with the concrete value
        'the replacement should be done with cleaned values, not braced values.
        Dim inNCField As Boolean
        Dim tmp As String = ""
        Dim lst As New List(Of String)
        Dim ch As String
        Try
            For i As Integer = 0 To nc.Length - 1
                ch = nc.Substring(i, 1)
                Select Case ch
                    Case "{"
                        inNCField = True
                    Case "}"
                        inNCField = False
                        lst.Add(tmp)
                        tmp = ""
                    Case Else
                        If inNCField Then tmp &= ch
                End Select
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return lst
    End Function

    ''' <summary>
    ''' StandardReport replaces this row with the one it loads, so a row set here only lasts until
    ''' the next report run.
    ''' </summary>
    Public Sub InspectionParent(ByVal inspectionRow As DataRow)
        mInspectionRow = inspectionRow
    End Sub


#End Region

#Region "Inclinometer"


#End Region

#Region "Helpers"
    Private Sub UCMSG()
        System.Windows.Forms.MessageBox.Show("This functionality is currently being developed.", _
         "Under Construction", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Decides between a plain observation list and the top view: it adds up each row's height,
    ''' taken as the taller of its measured comment and description text. It returns True as soon as
    ''' the total is taller than the print area. For example, rows 30 points high against a
    ''' 600-point area return True on the 21st row.
    ''' </summary>
    Private Function ListIsBetter() As Boolean
        ' Must run first so that mColWidthComment and mColWidthDesc hold the wrapping widths that
        ' the measuring below uses.
        SetDetailColumnWidths(mTopViewPipeProperties.DataX)
        Dim currentRect As RectangleF
        Dim DescRect As RectangleF
        Dim CommentRect As RectangleF
        Dim str As String
        Dim iRowHeight As Single
        For Each r As DataGridViewRow In ObsGrid.Rows
            Try
                str = CStr(r.Cells("Comment").FormattedValue)
                CommentRect.Size = C1PDF.MeasureString(str, mFontDetailTable, mColWidthComment)
                currentRect.Height = CommentRect.Height
                str = CStr(r.Cells("Description").FormattedValue)
                DescRect.Size = C1PDF.MeasureString(str, mFontDetailTable, mColWidthDesc)
                If DescRect.Height > currentRect.Height Then
                    currentRect.Height = DescRect.Height
                End If
                iRowHeight += currentRect.Height
                If iRowHeight > mPrintRect.Height Then
                    Return True
                End If
            Catch ex As Exception
                NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0L)
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' The order of steps matters: the inspection row and variables must be loaded before formats
    ''' and flags are read, and PDFInitialize and PipelineInit must run before anything is drawn.
    ''' FooterOverlay runs only after every page, inline laterals included, has been created.
    ''' </summary>
    Public Sub StandardReport(ByVal it As InspectionType)
        Dim dtInspection As New DataTable
        mInspectionType = it
        If it = InspectionType.itMainline Then
            dtInspection = GetDataSQLite("SELECT * FROM Inspections WHERE InspectionGUID = @InspectionGUID", mInspectionGUID)
        ElseIf it = InspectionType.itLateral Then
            dtInspection = GetDataSQLite("SELECT * FROM LateralInspections WHERE LateralInspectionGUID = @InspectionGUID", mInspectionGUID)
        Else
            UCMSG()
        End If


        mVariablesTable = GetDataSQLite("SELECT * FROM Variables", Guid.Empty)
        ' Needs exactly one matching row; an unsupported type leaves the table empty, so the
        ' routine ends here after the message.
        If dtInspection.Rows.Count <> 1 Then
            Exit Sub
        End If


        mInspectionRow = dtInspection.Rows(0)
        mDateFormatPrint = VariableGet("DateFormat")
        mTimeFormatPrint = VariableGet("TimeFormat")

        mDateFormatNC = VariableGet("DateFormatNC")
        mTimeFormatNC = VariableGet("TimeFormatNC")

        ' Without these defaults, an empty variable would give empty date and time parts when
        ' lateral folder names are built.
        If mDateFormatNC.Length = 0 Then mDateFormatNC = "yyMMdd"
        If mTimeFormatNC.Length = 0 Then mTimeFormatNC = "HHmm"

        ' Lateral snapshots sit in a folder named by the lateral video naming convention.
        If mLateralNC Is Nothing Then NamingConventionLat = VariableGet("Lateral MPEG Filter")
        ' Missing or unparsable PACP and WSA variables both count as False.
        mbPACP = VariableGetBoolean("PACP")
        mbWSA = VariableGetBoolean("WSA")

        PDFInitialize()
        PipelineInit()

        PDFRenderHeader()

        ' If the observations would overflow one print area they are rendered as a list; otherwise
        ' the top view is drawn.
        If ListIsBetter() Then
            PDFRenderObservations(True)
        Else
            PDFRenderTopView()
        End If
        'TopView managed to reduce available space, need a new page for snaps. if Page change needed
        If mbPACP Then
        End If
        mbIncludeSnapshots = True
        If mbIncludeSnapshots Then
            PDFRenderSnapshots(True)
        End If
        PDFRenderInclinometer()
        'inline laterals are in the mainline report, on renders. but let's call the right one added for that.
        If it = InspectionType.itMainline Then
            PDFRenderInlineLaterals()
        End If

        FooterOverlay()

        Dim sFullPath As String
        ' With no name given, the report takes the name of its database's folder, so a folder
        ' named MH12 gives MH12.pdf in that same folder.
        If String.IsNullOrEmpty(mReportName) Then
            Dim di As DirectoryInfo
            di = New DirectoryInfo(InspectionFolder())
            mReportName = di.Name & ".pdf"
            sFullPath = Path.Combine(InspectionFolder(), mReportName)
        Else
            sFullPath = Path.Combine(InspectionFolder(), mReportName)
        End If

        Dim bSaved As Boolean
        ' The loop ends only when bSaved is set by a successful save, possibly after a viewer
        ' window titled for this report was asked to close. If the save still fails, a message
        ' is shown and the routine ends.
        Do Until bSaved
            Try
                C1PDF.Save(sFullPath)
                bSaved = True
            Catch ex As IO.IOException
                'file in use;
                'enumerate processes with that name;
                Dim procs As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName("AcroRd32")
                ' CloseMainWindow only posts a close request, so the immediate retry can still
                ' fail while the viewer is shutting down.
                For Each proc As Process In procs
                    If proc.MainWindowTitle = mReportName & " - Adobe Reader" Then
                        proc.CloseMainWindow()
                        Try
                            C1PDF.Save(sFullPath)
                            bSaved = True
                        Catch
                            bSaved = False
                        End Try
                    End If
                Next
                If Not bSaved Then
                    MessageBox.Show(ex.Message, "Report Not Saved", MessageBoxButtons.OK, _
                             MessageBoxIcon.Information)
                    Exit Sub
                End If
            End Try
        Loop
        ' The viewer is opened only when shell output was requested and the save actually produced
        ' a file.
        If mShellOutput AndAlso File.Exists(sFullPath) Then
            Try

                Dim exeBuffer As String
                Dim retval As Long, sCommand As String
                exeBuffer = New String(" "c, FLN_MAX)

                Dim applicationProgram As String = ""
                retval = FindExecutable(sFullPath, vbNullString, exeBuffer)
                ' Trimming removes the spaces the buffer was pre-filled with; the null check below
                ' then decides whether any path was returned.
                applicationProgram = exeBuffer.Trim
                ' An empty result (up to the terminating null) means no program is registered for PDF
                ' files.
                If applicationProgram.Trim(ControlChars.NullChar).Length = 0 Then
                    ' Throwing native error code 2 (file not found) sends a missing file
                    ' association through the same message path as a failed launch.
                    Throw New System.ComponentModel.Win32Exception(2)
                End If
                ' Quoting the path keeps a report path that contains spaces as a single argument.
                sCommand = "/A zoom=100=OpenActions """ & sFullPath & """"

                System.Diagnostics.Process.Start(applicationProgram, sCommand)
            Catch Win32Ex As System.ComponentModel.Win32Exception
                Dim sMessage As String
                ' Code 2 can come from the association check above or from Process.Start; any
                ' other Win32 failure gets the generic message.
                Select Case Win32Ex.NativeErrorCode
                    Case 2
                        sMessage = "This report requires Adobe Acrobat Reader or a compatible PDF Viewer." & vbCrLf & _
                            "Download a free version at http://www.adobe.com/products/reader/."
                    Case Else
                        sMessage = "Error Launching PDF viewer application."
                End Select
                MessageBox.Show(sMessage, "PDF Viewer Unavailable", MessageBoxButtons.OK, _
                         MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets mInspectionFolderAux to the lateral's snapshot folder. Each braced field in the
    ''' convention is replaced by that field's value from the row, then any file extension is
    ''' dropped. With "{AssetID}_{Distance}.mpg", AssetID "L7" and Distance 3048 mm in imperial
    ''' units, the result is "L7_10.0.mpg", so the folder is "L7_10.0" under the primary folder.
    ''' </summary>
    Private Sub LateralVideoPath(ByVal dr As DataRow)
        Dim sField As String
        'naming convention for gathering captions and folder location.
        Dim sConstruct As String = mLateralNC
        Dim cleanvalue As String
        Dim templatefield As String
        ' If no convention has been parsed, the auxiliary folder keeps whatever value it had
        ' before.
        If mNamingConventionFieldsLat IsNot Nothing Then

            For Each nameTmp As String In mNamingConventionFieldsLat
                templatefield = "{" & nameTmp & "}"
                If sConstruct.Contains(templatefield) Then
                    Select Case nameTmp
                        Case "Date"
                            If dr("Date") Is Nothing OrElse IsDBNull(dr("Date")) Then
                                cleanvalue = ""
                            Else
                                ' Dates and times use the naming-convention formats, which
                                ' StandardReport defaults to yyMMdd and HHmm, not the print
                                ' formats.
                                cleanvalue = CDate(dr("Date")).ToString(mDateFormatNC)
                            End If
                        Case "Time"
                            If dr("Time") Is Nothing OrElse IsDBNull(dr("Time")) Then
                                cleanvalue = ""
                            Else
                                cleanvalue = CDate(dr("Time")).ToString(mTimeFormatNC)
                            End If
                        Case "Distance"
                            If IsDBNull(dr("Distance")) Then
                                cleanvalue = ""
                            Else
                                ' Distance is treated as millimetres and written with one decimal
                                ' in the current unit, matching how video names are built.
                                cleanvalue = FormatLongDistance(CLng(dr("Distance")), mbMetric)
                            End If
                        ' Any other field is looked up as a column of the same name; a missing
                        ' column throws and becomes an empty value.
                        Case Else
                            Try
                                If IsDBNull(dr(nameTmp)) Then
                                    cleanvalue = ""
                                Else
                                    'sfield is the field in the naming convention. value is the content.
                                    cleanvalue = dr(nameTmp).ToString
                                End If
                            Catch ex As Exception
                                cleanvalue = ""
                            End Try
                    End Select
                    sConstruct = sConstruct.Replace(templatefield, cleanvalue)
                Else
                    'field not found in NC
                    NETLog.LogFlow("Naming convention field [" & nameTmp & "] is not defined", NETLog.enuCommonEvent.ceNA, 0L)
                End If

            Next

            'get the value of the field
            sField = Path.GetFileNameWithoutExtension(sConstruct)

            mInspectionFolderAux = Path.Combine(mInspectionFolderPrimary, sField)
            'with these vars we can build out the other dirs.
        End If

    End Sub

    ''' <summary>
    ''' Turns millimetres into meters (divide by 1000) or feet (divide by 304.8) and rounds to one
    ''' decimal: 1524 gives "5.0" in feet and "1.5" in meters. Math.Round on a Decimal rounds halves
    ''' to even. On failure the result is Nothing.
    ''' </summary>
    Public Function FormatLongDistance(ByVal mm As Long, ByVal bMetric As Boolean) As String
        Dim total As Decimal
        Dim strTmp As String = Nothing
        Try
            If bMetric Then
                total = CDec(mm / 1000)
            Else
                total = CDec(mm / 304.8)
            End If
            strTmp = Math.Round(total, 1).ToString("0.0")
        Catch ex As Exception
        End Try
        Return strTmp
    End Function

    ''' <summary>
    ''' Runs once for each lateral inspection whose parent GUID is the current mainline. Each
    ''' lateral starts on a new page, and the module's current row, type and GUID are replaced by
    ''' the lateral's, so anything that reads them afterwards sees the last lateral.
    ''' </summary>
    Private Sub PDFRenderInlineLaterals()
        Dim dtInlineLat As DataTable = GetDataSQLite("SELECT * FROM LateralInspections WHERE InspectionGUID = @InspectionGUID", mInspectionGUID)
        Dim ptlat As PTControls.PTDetailGrid
        For Each dr As DataRow In dtInlineLat.Rows
            mInspectionRow = dr
            mInspectionType = InspectionType.itLateral
            mInspectionGUID = CType(dr("LateralInspectionGUID"), Guid)
            C1PDF.NewPage()
            PipelineInit()
            ' Runs before the header and snapshots so that the lateral's snapshot folder is
            ' already set when they are drawn.
            LateralVideoPath(dr)
            PDFRenderHeader()
            ' A detail grid that is never shown is built only to format the lateral's observations
            ' in the chosen units; its inner grid then becomes ObsGrid for the observation
            ' renderer.
            ptlat = New PTControls.PTDetailGrid
            ptlat.DataSource = GetObservations(mInspectionGUID)
            If mbMetric Then
                ptlat.DefineUnits(PTControls.PTDetailGrid.UnitSystem.millimeters_only, PTControls.PTDetailGrid.UnitSystem.meters_and_millimeters)
            Else
                ptlat.DefineUnits(PTControls.PTDetailGrid.UnitSystem.millimeters_only, PTControls.PTDetailGrid.UnitSystem.feet_and_inches)
            End If
            ObsGrid = ptlat.dgvDetails
            PDFRenderObservations(False)
            PDFRenderSnapshots(False)
        Next
    End Sub

    ''' <summary>
    ''' Adds a page with a depth chart under the title and an angle chart anchored above the footer
    ''' band, each as wide as the print area and 9/16 as tall. A 540-point width therefore gives
    ''' charts 303.75 points high. When there is no inclinometer data, nothing is drawn and no page
    ''' is added.
    ''' </summary>
    Private Sub PDFRenderInclinometer()


        Dim dv As DataView
        Dim iMaxInclin As Integer

        Dim fontHdrHeading As Font = New Font("Calibri", 14)
        Dim fontInclinometerHeading As Font = New Font("Calibri", 18)

        Dim rectInclin As RectangleF
        Dim rectAngle As RectangleF
        Dim rectTitle As RectangleF


        rectTitle.Height = C1PDF.MeasureString("Inclination Data", fontInclinometerHeading).Height
        rectTitle.Width = mPrintRect.Width
        rectTitle.Location = mPrintRect.Location

        Dim sfc As StringFormat = New StringFormat
        sfc.LineAlignment = StringAlignment.Far
        sfc.Alignment = StringAlignment.Center


        rectInclin.X = mPrintRect.Left
        rectInclin.Width = mPrintRect.Width
        rectInclin.Height = mPrintRect.Width * 9 / 16

        'has to be some MS subtlety in this arithmetic. the difference between a depth and angle chart is 12 in img size
        'about 1 3/16 in in printout. no idea where that translates in to other units. convert to or magnify?
        rectInclin.Y = mPrintRect.Top + rectTitle.Height + 12
        rectAngle = rectInclin
        rectAngle.Y = mPrintRect.Bottom - mFooterHeight - rectAngle.Height

        dv = New DataView(GetIncData(mInspectionGUID))
        If dv.Count > 0 Then


            ' The last row's Distance sets the horizontal range, but it is never shorter than the
            ' pipe length.
            Dim MaxDepth As Integer = CInt(dv.Item(dv.Count - 1)("Distance"))

            If MaxDepth < mTopViewPipeProperties.PipeLengthInMM Then
                MaxDepth = mTopViewPipeProperties.PipeLengthInMM
            End If


            Dim sLenRounded As String = RenderMeasurement(MaxDepth, Units.millimeters, mLinearDisplayUnitsBig)

            ' Val reads only the leading number of the rendered measurement and ignores any unit
            ' text after it.
            Dim sngMaxDepth As Single = CSng(Val(sLenRounded))


            ' The axis maximum, in large display units, comes from RoundUpTo with 64 and feeds
            ' both the horizontal axis and the scales of both charts.
            iMaxInclin = (RoundUpTo(sngMaxDepth, 64))

            Dim sVdepth As String
            Dim descRect As RectangleF

            C1PDF.NewPage()
            C1PDF.DrawString("Inclination Data", fontInclinometerHeading, Brushes.Black, rectTitle, sfc)

            FrameDrawPDF("Depth", rectInclin)

            mAxisVdepth.axMax = 0
            ' The depth axis runs from -10 large units, converted to millimetres, up to 0 at the
            ' pipe invert.
            mAxisVdepth.axMin = DistanceInMM(-10, mLinearDisplayUnitsBig)

            DrawScales(rectInclin, 0, iMaxInclin, -10, 0, False)

            FrameDrawPDF("Angle", rectAngle)


            ' The horizontal axis is stored in millimetres, while the drawn scales use the same
            ' maximum in large display units.
            mAxisH.axMax = DistanceInMM(iMaxInclin, mLinearDisplayUnitsBig)
            mAxisH.axMin = 0
            mAxisVangle.axMax = 10
            mAxisVangle.axMin = -10


            DrawScales(rectAngle, 0, iMaxInclin, -10, 10, True)

            sVdepth = "*depth measured from pipe invert at upstream manhole"
            descRect.Size = C1PDF.MeasureString(sVdepth, mFontGraphLabels)
            descRect.X = rectInclin.Right - descRect.Width - 16
            descRect.Y = rectInclin.Bottom - descRect.Height - 2
            C1PDF.DrawString(sVdepth, mFontGraphLabels, Brushes.Black, descRect)

            ' Plotting comes last, after both charts and every axis range have been set.
            PlotIncData(dv)
        End If

    End Sub

    ''' <summary>
    ''' Does not sort its input; it takes the middle of the list in its given order. For 4 items it
    ''' averages indexes 1 and 2; for 5 items it returns index 2. An empty list takes the even
    ''' branch and throws on the index.
    ''' </summary>
    Private Function MedianValue(ByVal lst As List(Of Single)) As Single
        Dim iMid As Integer
        If lst.Count Mod 2 = 0 Then
            Dim i1 As Single = lst(CInt(lst.Count / 2))
            Dim i2 As Single = lst(CInt((lst.Count / 2) - 1))
            Return (i1 + i2) / 2
        Else
            iMid = CInt(lst.Count - ((lst.Count - 1) / 2))
            Return lst(iMid - 1)
        End If
    End Function
#End Region
End Module
