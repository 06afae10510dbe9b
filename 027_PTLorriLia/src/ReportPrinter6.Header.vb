' Draws a report's header rows into a C1 PDF document, using layout rows and fields read through
' ADODB. HeaderDraw reads ReportHeaderRows in HeaderRowOrder and works out each row's top in
' points. It then calls HeaderRowDraw twice for each row: a measuring pass and a drawing pass,
' which share the row heights held in mHeaderRowCaptionHeight and mHeaderRowDataHeight.
' HeaderRowDraw lays out each field's caption and data rectangles left to right, takes values from
' the current manhole, lateral or run record, and leaves the next row's top in mCurrentPos.Y. When
' the rows are done, the header bottom can push mReportDetailsY further down the page.
Imports PT.LorriLia
Imports System.Drawing
Imports C1.C1Pdf
Imports ADODB

Namespace Global.PT.LorriLia
Partial Public Class ReportPrinter6

    Public Enum GPSUnits_Angular
        uaDecimalDegrees = 0
        uaDMS = 1
        uaDDMM_MMMMM = 2
    End Enum

    Public Enum GPSUnits_Directional
        udPlusMinus = 0
        udNSEW = 1
    End Enum

    Public Enum GPSUnits_Linear
        uaFeet = 0
        uaMeters = 1
    End Enum

    ''' <summary>
    ''' Only equality is tested in this file. itManhole selects MHID and the Manholes table, and
    ''' itLateral selects ConnectionID and the Connections table. Every other value, itMainline and
    ''' itUndefined included, falls back to RunID and the Runs table.
    ''' </summary>
    Public Enum InspectionTypes
        itUndefined = 0
        itManhole = 1
        itMainline = 2
        itLateral = 4
    End Enum

    ''' <summary>
    ''' NextRowY and Bottom are page positions in points, at 72 per inch.
    ''' </summary>
    Private Structure ReportHeader
        ''' <summary>
        ''' HeaderDraw sets this to 0 at the start of each header row.
        ''' </summary>
        Public RowHeight As Long
        ''' <summary>
        ''' Updated from mCurrentPos.Y after each row is drawn. A row whose Y is 999 starts from
        ''' this value.
        ''' </summary>
        Public NextRowY As Long
        ''' <summary>
        ''' Holds the last NextRowY once all rows are drawn. HeaderDraw compares it with
        ''' mReportDetailsY.
        ''' </summary>
        Public Bottom As Long
        Public FieldCount As Long
    End Structure

    Private Structure ReportInfo
        Public DateFormat As String
        Public TimeFormat As String
        Public DateField As String
        Public TimeField As String
        Public PACP As Boolean
        Public MACP As Boolean
        Public AutoSubDisable As Boolean
        ''' <summary>
        ''' When set, and the header pushes mReportDetailsY down, 16 more points are added below the
        ''' header.
        ''' </summary>
        Public MHLabels As Boolean
    End Structure

#Region "Shared Functions"
    ''' <summary>
    ''' Reads four columns from the current row, named fieldPrefix followed by "Font", "FontSize",
    ''' "FontBold" and "FontItalic". For example, the prefix "Caption" reads CaptionFont,
    ''' CaptionFontSize and so on. The recordset is not moved.
    ''' </summary>
    Private Function FontFromRS(ByVal rs As Recordset, ByVal fieldPrefix As String) As Font

        Dim fntBold As Boolean
        Dim fntItalic As Boolean
        Dim newFontStyle As FontStyle
        Dim fntName As String
        Dim fntSize As Single

        fntName = rs.Fields(fieldPrefix & "Font").Value
        fntSize = rs.Fields(fieldPrefix & "FontSize").Value
        fntBold = rs.Fields(fieldPrefix & "FontBold").Value
        fntItalic = rs.Fields(fieldPrefix & "FontItalic").Value

        ' newFontStyle starts at 0, which is Regular. Bold and italic together give Bold Or
        ' Italic.
        If fntBold = True Then newFontStyle = FontStyle.Bold
        If fntItalic = True Then newFontStyle = newFontStyle Or FontStyle.Italic

        FontFromRS = New Font(fntName, fntSize, newFontStyle)

    End Function
    Private Function ProcedureName() As String
        Dim oSB As StackFrame
        Dim oCurrent As Reflection.MethodBase

        ' Frame 1 skips this function's own frame, so the name returned is the calling method's.
        ' The error handlers use it as the message box title.
        oSB = New StackFrame(1)
        oCurrent = oSB.GetMethod

        ProcedureName = oCurrent.Name

    End Function
    ''' <summary>
    ''' The sum of a Details field over the current inspection's observations (0 when it has none).
    ''' </summary>
    Private Function FieldTotal(ByVal FieldName As String) As Single

        On Error GoTo on_Error

        Dim cmdTotal As New ADODB.Command
        Dim rsTotal As ADODB.Recordset
        Dim strKey As String = "RunID"
        Dim lngID As Long = mCurrentRunID
        ' The key column and ID follow the inspection type, matching the record HeaderRowDraw
        ' reads for the same inspection.
        If mlngInspectionType = InspectionTypes.itManhole Then strKey = "MHID" : lngID = mCurrentMHID
        If mlngInspectionType = InspectionTypes.itLateral Then strKey = "ConnectionID" : lngID = mCurrentLateralID
        cmdTotal.ActiveConnection = gCon
        ' The field name goes into the SQL text inside brackets. The ID is passed as the value of
        ' the ? parameter.
        cmdTotal.CommandText = "SELECT SUM([" & FieldName & "]) AS Total FROM Details WHERE " & strKey & " = ?"
        rsTotal = cmdTotal.Execute(, New Object() {lngID})
        ' SUM returns Null when no Details rows match, so the function keeps its default of 0.
        If Not IsDBNull(rsTotal.Fields("Total").Value) Then FieldTotal = rsTotal.Fields("Total").Value
        rsTotal.Close()

        Exit Function

on_Error:
        Dim intResult As MsgBoxResult
        ' Both branches act the same way. Ignore resumes after the failing statement, Retry runs
        ' it again, and Abort returns whatever total is set so far, 0 if none.
        Select Case Err.Number
            Case 91 'You may get a 91 error if you have not "Set" the connections object.
                intResult = MessageBox.Show(Err.Description, ProcedureName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                Select Case intResult
                    Case MsgBoxResult.Ignore
                        Resume Next
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Abort
                        Exit Function
                End Select
            Case Else
                intResult = MessageBox.Show(Err.Description, ProcedureName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                Select Case intResult
                    Case MsgBoxResult.Ignore
                        Resume Next
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Abort
                        Exit Function
                End Select
        End Select

    End Function
#End Region

    ''' <summary>
    ''' Header rows are drawn top to bottom in HeaderRowOrder. Each row's top comes from its Y and
    ''' SpaceBefore, and the row's bottom plus SpaceAfter is used by the next row when that row's Y
    ''' is 999.
    ''' </summary>
    Public Sub HeaderDraw(ByVal ReportID As Integer)

        Dim intCount As Integer
        Dim bolWrap As Boolean
        ' Drawn into the caller's document and data file, or into a new Letter page from DBPath.
        If gCon Is Nothing Then gCon = OpenConnection(mstrDBPath, ADODB.ConnectModeEnum.adModeRead)
        If gC1PDF Is Nothing Then gC1PDF = New C1PdfDocument
        ' Margins are 36 points (half an inch) on the left, right and bottom, and 22 points at the
        ' top.
        If mPrintRect.IsEmpty Then mPrintRect = RectangleF.FromLTRB(36, 22, gC1PDF.PageRectangle.Right - 36, gC1PDF.PageRectangle.Bottom - 36)
        Dim lngY As Long
        Dim lngSpaceAfter As Long
        Dim rsReportHeaderRows As ADODB.Recordset
        Dim strSQL As String
        rsReportHeaderRows = New ADODB.Recordset
        ' Stays True while the rows are drawn and is set back to False after the loop.
        gHeaderIsPrinting = True

        strSQL = "SELECT * FROM ReportHeaderRows WHERE ReportID = " & ReportID &
                     " ORDER BY HeaderRowOrder"
        rsReportHeaderRows.Open(strSQL, gCon, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

        Do While Not rsReportHeaderRows.EOF  'Table Row 


            mHeaderProperties.RowHeight = 0

            ' A Y of 999 continues below the previous row at NextRowY. Any other Y is an absolute
            ' position in inches. Both are converted at 72 points per inch, so Y 1.5 with
            ' SpaceBefore 0.25 gives 126.
            If rsReportHeaderRows.Fields("Y").Value = 999 Then 'if new Y = 999 then add spacebefore else multiple y + space before
                ' For example, NextRowY 100 with SpaceBefore 0.25 gives 100 + 18 = 118.
                lngY = mHeaderProperties.NextRowY + rsReportHeaderRows.Fields("SpaceBefore").Value * 72
            Else

                lngY = (rsReportHeaderRows.Fields("Y").Value + rsReportHeaderRows.Fields("SpaceBefore").Value) * 72

            End If
            ' Assigning to a Long rounds the result. A SpaceAfter of 0.1 gives 7.2, stored as 7.
            lngSpaceAfter = rsReportHeaderRows.Fields("SpaceAfter").Value * 72
            ' When WrapOverride is True, False is passed as bolWrap, so every caption and value in
            ' the header is drawn with NoWrap.
            bolWrap = Global.My.Settings.WrapOverride
            ' The measuring pass must come first. It resets and fills the shared row heights, and
            ' the drawing pass at the same Y then sizes every rectangle from them. Passing False
            ' for bolTableRow means captions are measured and drawn.
            HeaderRowDraw(True, Not bolWrap, CLng(rsReportHeaderRows.Fields("HeaderRow").Value), lngY, lngSpaceAfter, False)
            HeaderRowDraw(False, Not bolWrap, CLng(rsReportHeaderRows.Fields("HeaderRow").Value), lngY, lngSpaceAfter, False)
            ' mCurrentPos.Y was set by the drawing pass to the row's top plus its height plus
            ' SpaceAfter.
            mHeaderProperties.NextRowY = mCurrentPos.Y

            ' gbAbort is checked only between rows, so a row already started is drawn to the end.
            If gbAbort Then Exit Do
            rsReportHeaderRows.MoveNext()

            intCount = intCount + 1

        Loop
        mHeaderProperties.Bottom = mHeaderProperties.NextRowY

        ' The details area only moves down, never up. For example, Bottom 150 against
        ' mReportDetailsY 120 gives 150, or 166 with MHLabels.
        If mHeaderProperties.Bottom > mReportDetailsY Then
            mReportDetailsY = mHeaderProperties.Bottom
            If mReportInfo.MHLabels Then mReportDetailsY = mReportDetailsY + 16
        End If
        gHeaderIsPrinting = False
        rsReportHeaderRows.Close()
        rsReportHeaderRows = Nothing
        Exit Sub

handler:
        Select Case Err.Number
            Case 3709
                gbAbort = True
                Exit Sub
            Case 380
                Resume Next
            Case 35601
                Resume Next
            Case -2147217904 ' Header Row Order field does not exist
                MsgBox("This data file is missing the [HeaderRowOrder] field included in all version 4.x and higher LorriLia Data files." & vbNewLine & "Contact Contoso Systems for assistance.", MsgBoxStyle.Critical, "Missing Field")
                Exit Sub
            Case Else
                Select Case MessageBox.Show(Err.Description, ProcedureName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case MsgBoxResult.Ignore
                        Resume Next
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Abort
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Draws one header row's fields in DataFieldOrder. With bolMeasure True, nothing is drawn and
    ''' only the tallest caption and data heights are recorded. With it False, the strings are drawn
    ''' using those heights. bolTableRow True stops captions from being measured or drawn. The row's
    ''' bottom plus lngSpaceAfter is left in mCurrentPos.Y.
    ''' </summary>
    Private Sub HeaderRowDraw(ByVal bolMeasure As Boolean, ByVal bolWrap As Boolean, ByVal lngHeaderRowID As Long, ByVal lngHeaderRowY As Long, ByVal lngSpaceAfter As Long, ByVal bolTableRow As Boolean)

        On Error GoTo Handler

        Dim fntCaption As Font
        Dim fntDetail As Font

        Dim bolIsParent As Boolean
        Dim strSQL As String
        Dim lngStart As Integer
        Dim lngEnd As Long
        Dim strFieldname As String
        Dim strCaption As String
        Dim strFlag As String
        Dim strValue As String
        Dim rsReportHeaderFields As ADODB.Recordset
        Dim rsData As ADODB.Recordset
        Dim bolCaptionBox As Boolean
        Dim lngCombineStart As Long
        Dim lngCombineEnd As Long
        Dim strCombineFieldName As String
        Dim strTextAlignH As String
        Dim strTextAlignV As String
        Dim strExpression As String
        Dim strAlias As String
        Dim lngCaptionSuppressCounter As Long

        Dim bolIsTotal As Boolean

        Dim intCaptionX As Integer
        Dim sglCaptionY As Single
        Dim sglCaptionWidth As Single
        Dim sglCaptionHeight As Single


        Dim sglDataX As Single
        Dim sglDataY As Single
        Dim sglDataWidth As Single
        Dim sglDataHeight As Single


        rsData = New Recordset
        rsReportHeaderFields = New Recordset
        strSQL = "SELECT * FROM ReportHeaderFields WHERE HeaderRow = " & lngHeaderRowID &
                     " ORDER BY DataFieldOrder"
        rsReportHeaderFields.Open(strSQL, gCon, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

        ' A row with no fields returns before the heights are reset and before mCurrentPos.Y is
        ' moved, so the next row starts where this one would have.
        If rsReportHeaderFields.RecordCount = 0 Then Exit Sub

        Dim lngCellWidth As Long

        ' Columns share the width left after the first field's CaptionX offset and the gaps
        ' between fields. DataWidth and CaptionWidth are fractions of that width. For example, a
        ' 540 point print width with CaptionX 0.5 (36) and four fields at 8 spacing (24) leaves
        ' 480, so a CaptionWidth of 0.2 gives 96.
        lngCellWidth = CLng(mPrintRect.Width - (rsReportHeaderFields.Fields("CaptionX").Value * 72) - (mReportColumnSpacing * (rsReportHeaderFields.RecordCount - 1)))

        Dim sglCaptionHeightTwips As Single
        Dim sglDataHeightTwips As Single
        Dim c1Doc As C1PdfDocument = gC1Pdf

        lngCaptionSuppressCounter = 1
        intCaptionX = 2

        'Caption Rectangle
        Dim tCaptionRectangle As New RectangleF
        Dim tDataRectangle As New RectangleF  'Data Rectangle
        Dim bolBelow As Boolean

        ' Only the first field's CaptionX places the row. After that, each field's caption X moves
        ' on from the previous field's rectangles.
        tCaptionRectangle.X = mPrintRect.X + (rsReportHeaderFields.Fields("CaptionX").Value * 72)
        tCaptionRectangle.Y = lngHeaderRowY
        ' The measuring pass finds the row's caption and data heights; the drawing pass uses them.
        If bolMeasure Then mHeaderRowCaptionHeight = 0 : mHeaderRowDataHeight = 0
        ' On the measuring pass these heights are 0, which is enough for MeasureString. On the
        ' drawing pass they hold the measured maximums, so every caption and every value in the
        ' row has the same height.
        tCaptionRectangle.Height = mHeaderRowCaptionHeight
        tDataRectangle.Height = mHeaderRowDataHeight

        Do While Not rsReportHeaderFields.EOF 'table column width
            strCaption = ""
            strValue = ""
            'Caption 
            tDataRectangle.Width = CSng(lngCellWidth * rsReportHeaderFields.Fields("DataWidth").Value)
            tCaptionRectangle.Width = CSng(lngCellWidth * rsReportHeaderFields.Fields("CaptionWidth").Value)

            'Below Properties on Page 1 of properties
            fntCaption = FontFromRS(rsReportHeaderFields, "Caption")
            'Caption





            mCurrentBrush = New SolidBrush(ColorNormalize(rsReportHeaderFields.Fields("CaptionFontColor").Value))

            strFieldname = "CaptionBox"  'Below Properties on Page 2 of properties
            bolCaptionBox = rsReportHeaderFields.Fields("CaptionBox").Value
            strCaption = ""
            strCaption = rsReportHeaderFields.Fields("Caption").Value  'Below Properties on Page 1 of properties
            strAlias = "{TextAlign}"
            strTextAlignH = rsReportHeaderFields.Fields("CaptionAlignmentH").Value
            strTextAlignV = rsReportHeaderFields.Fields("CaptionAlignmentV").Value
            mCurrentAlignment = AlignNormalize(strTextAlignH, strTextAlignV)
            ' Setting FormatFlags replaces any flags AlignNormalize set, not only the wrap flag.
            If Not bolWrap Then mCurrentAlignment.FormatFlags = StringFormatFlags.NoWrap


            ' A caption no wider than the column spacing is neither measured nor drawn. With a
            ' spacing of 8, a 6 point caption is skipped and adds nothing to the row height.
            If tCaptionRectangle.Width - mReportColumnSpacing > 0 Then
                If Not bolTableRow Then
                    If bolMeasure Then
                        ' Each caption is measured at its own width, and the tallest one is kept.
                        mHeaderRowCaptionHeight = Math.Max(mHeaderRowCaptionHeight, c1Doc.MeasureString(strCaption, fntCaption, tCaptionRectangle.Width, mCurrentAlignment).Height)
                    Else
                        c1Doc.DrawString(strCaption, fntCaption, mCurrentBrush, tCaptionRectangle, mCurrentAlignment)
                    End If
                End If
            End If

            ' With "Below", the value sits under its caption at the same X, and the next caption
            ' starts after the spacing plus the wider of the two rectangles. Any other value puts
            ' the data to the right of the caption, with no spacing before the next caption. For
            ' example, a caption at X 36 that is 96 wide, with data 144 wide: Below puts the data
            ' at 36 and the next caption at 188; otherwise the data is at 132 and the next caption
            ' at 276.
            Select Case rsReportHeaderFields.Fields("DataPosition").Value
                Case "Below"
                    tDataRectangle.Y = tCaptionRectangle.Y + tCaptionRectangle.Height
                    tDataRectangle.X = tCaptionRectangle.X

                    tCaptionRectangle.X = tCaptionRectangle.X + mReportColumnSpacing

                    If tDataRectangle.Width > tCaptionRectangle.Width Then
                        tCaptionRectangle.X = tCaptionRectangle.X + tDataRectangle.Width
                    Else
                        tCaptionRectangle.X = tCaptionRectangle.X + tCaptionRectangle.Width
                    End If
                    ' Once any field in the row is Below, the row height becomes the caption and
                    ' data heights added together.
                    bolBelow = True

                Case Else
                    tDataRectangle.Y = tCaptionRectangle.Y
                    tDataRectangle.X = tCaptionRectangle.X + tCaptionRectangle.Width

                    tCaptionRectangle.X = tCaptionRectangle.X + tCaptionRectangle.Width + tDataRectangle.Width
            End Select

            ' The record is opened again for each field and closed at the end of that field's loop
            ' pass.
            Select Case mlngInspectionType
                Case InspectionTypes.itManhole
                    strSQL = "SELECT * FROM Manholes WHERE MHID = " & mCurrentMHID
                Case InspectionTypes.itLateral      'the lateral ID
                    strSQL = "SELECT * FROM Connections WHERE ConnectionID = " & mCurrentLateralID
                Case Else
                    strSQL = "SELECT * FROM Runs WHERE RunID = " & mCurrentRunID
            End Select
            rsData.Open(strSQL, gCon, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

            'Data
            fntDetail = FontFromRS(rsReportHeaderFields, "Data")


            mCurrentBrush = New SolidBrush(ColorNormalize(rsReportHeaderFields.Fields("DataFontColor").Value))

            strFieldname = rsReportHeaderFields.Fields("DataField").Value
            bolIsTotal = False

            ' Three DataField markers give the value without a plain column lookup. "{Total}" sums
            ' the named Details field, "Static: " uses the text after the marker as the value, and
            ' "Combine:" joins two columns. Each sets bolIsTotal so that the lookup further down
            ' is skipped.
            If InStr(strFieldname, "{Total}") > 0 Then
                strFieldname = Replace(strFieldname, "{Total}", "")
                strValue = FieldTotal(strFieldname)
                bolIsTotal = True
            End If

            ' The test runs on the name after "{Total}" has been taken out.
            If InStr(strFieldname, "Static: ") > 0 Then
                strValue = Replace(strFieldname, "Static: ", "")
                bolIsTotal = True
            End If
            If InStr(strFieldname, "Combine:") > 0 Then
                '"Combine:" used to do the similar work as "Custom Report Headers" does.
                'This allows us to retain all the properties of the fields that make up the
                'value to be displayed in the report.  Formatting, font color, etc.are retained.
                'No need to use the ugly [][] syntax.  Just "Combine:"
                'Now this is also canned.  You create a field with the functionality called "Compound".
                'Compound does not requires the "Combine:" command and it works like approproately.
                Dim strCombine As String
                ' For example, "Combine:[ - ]A,B" gives the expression " - ", leaves "A,B" once
                ' the bracketed part is removed, and produces A's value, then " - ", then B's
                ' value. Only the first pair of brackets is used.
                strCombine = Replace(rsReportHeaderFields.Fields("DataField").Value, "Combine:", "")
                lngCombineStart = InStr(strCombine, "[")
                lngCombineEnd = InStr(strCombine, "]")
                strExpression = Mid$(strCombine, lngCombineStart + 1, lngCombineEnd - lngCombineStart - 1)
                strCombine = Replace(strCombine, "[" & strExpression & "]", "")
                ' Parse trims each item, so spaces around the comma do no harm.
                strCombineFieldName = Parse(strCombine, ",", 1)
                strValue = ""
                strValue = rsData.Fields(strCombineFieldName).Value
                strCombineFieldName = Parse(strCombine, ",", 2)
                strCombine = ""
                strCombine = rsData.Fields(strCombineFieldName).Value
                strValue = strValue & strExpression & strCombine
                bolIsTotal = True

            End If

            ' strAlias tells the error handler which step failed. It is "{TextAlign}" while
            ' alignments are read and "" during the value lookup.
            strAlias = "{TextAlign}"
            strTextAlignH = rsReportHeaderFields.Fields("DataAlignmentH").Value
            strTextAlignV = rsReportHeaderFields.Fields("DataAlignmentV").Value
            mCurrentAlignment = AlignNormalize(strTextAlignH, strTextAlignV)
            If Not bolWrap Then mCurrentAlignment.FormatFlags = StringFormatFlags.NoWrap

            lngStart = intCaptionX
            strAlias = "{Indent}"
            'Indent added for certain fields
            If Not IsDBNull(rsReportHeaderFields.Fields("Indent").Value) Then
                If rsReportHeaderFields.Fields("Indent").Value = 0 Then    'the X field would be integer
                    intCaptionX = 2
                Else
                    intCaptionX = rsReportHeaderFields.Fields("Indent").Value / 15
                End If
            Else
                intCaptionX = 2
            End If
            strAlias = ""
            If Not bolIsTotal Then
                ' "{D}" is removed from the name. The column's raw value is then swapped for its
                ' description through FieldValueDescription. Without the marker, the raw column
                ' value is used as it is.
                If InStr(rsReportHeaderFields.Fields("DataField").Value, "{D}") > 0 Then
                    strFieldname = Replace(rsReportHeaderFields.Fields("DataField").Value, "{D}", "")
                    strValue = FieldValueDescription(strFieldname, rsData.Fields(strFieldname).Value)
                Else
                    strValue = rsData.Fields(strFieldname).Value
                End If
            End If

            'HeaderTextSubstitute is now (7/13/04) an Xlator of {} therm to case sensitive text.
            strValue = HeaderTextSubstitute(strValue, rsReportHeaderFields.Fields("DataField").Value)

            ' The same width rule as for captions applies. The data height is the tallest value in
            ' the row.
            If tDataRectangle.Width - mReportColumnSpacing > 0 Then
                If bolMeasure Then
                    mHeaderRowDataHeight = Math.Max(mHeaderRowDataHeight, c1Doc.MeasureString(strValue, fntDetail, tDataRectangle.Width, mCurrentAlignment).Height)
                Else
                    c1Doc.DrawString(strValue, fntDetail, mCurrentBrush, tDataRectangle, mCurrentAlignment)
                End If
            End If


            ' It is closed for each field so that the next field can open it again.
            rsData.Close()
            rsReportHeaderFields.MoveNext()

            lngCaptionSuppressCounter = lngCaptionSuppressCounter + 1

        Loop

        rsData.Close()
        rsReportHeaderFields.MoveFirst()
        ' For example, Y 100, caption height 12, data height 14 and SpaceAfter 7 give 133 when a
        ' field is Below, or 100 + 14 + 7 = 121 otherwise.
        If bolBelow Then

            mCurrentPos.Y = (lngHeaderRowY + mHeaderRowCaptionHeight + mHeaderRowDataHeight + lngSpaceAfter)

        Else
            If mHeaderRowCaptionHeight > mHeaderRowDataHeight Then
                mCurrentPos.Y = (lngHeaderRowY + mHeaderRowCaptionHeight + lngSpaceAfter)

            Else
                mCurrentPos.Y = (lngHeaderRowY + mHeaderRowDataHeight + lngSpaceAfter)

            End If
        End If
        rsReportHeaderFields.Close()
        c1Doc = Nothing
        Exit Sub
Handler:
        Select Case Err.Number
            ' Unless the failure happened while an alignment was being read, the value is blanked
            ' before carrying on.
            Case 380, 94
                Select Case strAlias
                    Case "{TextAlign}"
                    Case Else
                        strValue = ""
                End Select
                Resume Next
            Case 3265 'Item cannot be found in the collection corresponding to the requested name or ordinal.
                Select Case strAlias
                    Case "{TextAlign}"
                    Case Else

                        ' The listed names are shown as they stand. Any other missing column is
                        ' shown as "[Undefined]", and its name is put in the status warning.
                        Select Case strFieldname
                            Case "CaptionBox", "{DiscName}", "CurrentPage", "{Date}", "{Time}", "{CurrentPage}", "{TextAlign}"
                                strValue = strFieldname
                            Case Else
                                strValue = "[Undefined]"
                                gstrStatusWarning = strFieldname & " is not a valid report header field."
                        End Select
                        Resume Next
                End Select
            Case 3704 'Operation is not allowed when the object is closed.
                Resume Next
            Case 13 'Type mismatch It happens when the value of the field is "", and the type is float or integer.
                Resume Next
            Case Else
                Select Case MessageBox.Show(Err.Description, ProcedureName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case MsgBoxResult.Ignore
                        Resume Next
                    Case MsgBoxResult.Retry
                        Resume
                    Case MsgBoxResult.Abort
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Returns the 1-based item ReturnItem, trimmed. The delimiter is compared one character at a
    ''' time, so only a one-character Delim can match. For example, Parse("a, b ,c", ",", 2) gives
    ''' "b". An item past the last one gives "".
    ''' </summary>
    Function Parse(ByVal strList As String, ByVal Delim As String, ByVal ReturnItem As Long) As String

        Dim strTemp As String
        Dim lngPosition As Long
        Dim lngCount As Long
        Dim lngStopStringStart As Long

        'create a placeholder for our parsed item
        Parse = ""

        'start at the first item and first position
        lngStopStringStart = 1
        lngCount = 1

        For lngPosition = 1 To Len(strList)
            strTemp = Mid$(strList, lngPosition, 1)
            If strTemp = Delim Then
                'hit a delimiter
                If lngCount = ReturnItem Then
                    'we found the item, exit
                    Parse = Trim(Mid(strList, lngStopStringStart, lngPosition - lngStopStringStart))
                    Exit Function
                Else
                    'increment the count and move start of next item past the delim
                    lngCount = lngCount + 1
                    lngStopStringStart = lngPosition + 1
                End If
            End If
        Next lngPosition

        'the item might not have a delimiter after it, check for the end
        If lngCount = ReturnItem Then
            ' The last item has no delimiter after it, so it runs from lngStopStringStart to the
            ' end of the string. For example, item 3 of "a, b ,c" is "c".
            Parse = Trim(Right(strList, Len(strList) - lngStopStringStart + 1))
        End If

    End Function
    ''' <summary>
    ''' Looks up the option list in the first FieldValues row for the field. If "|value|" appears in
    ''' it, the value is returned as it is. Otherwise the text after "value;" and one more character
    ''' is read up to the next "|". An empty value, or an empty result, returns the value unchanged.
    ''' </summary>
    Private Function FieldValueDescription(ByVal strFieldName As String, ByVal strFieldValue As String)

        Dim strOptions As String
        Dim lngPos As Long
        Dim strTemp As String
        Dim strOptionValue As String
        Dim rsTemp As ADODB.Recordset
        Dim strSQL As String

        On Error GoTo on_Error

        strOptionValue = ""
        strTemp = ""

        If Len(strFieldValue) > 0 Then

            ' Single quotes in the field name are doubled so that they stay inside the SQL string
            ' literal.
            strSQL = "SELECT * FROM FieldValues WHERE FieldName = '" & Replace(strFieldName, "'", "''") & "'"

            rsTemp = New ADODB.Recordset
            rsTemp.Open(strSQL, gCon, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            strOptions = rsTemp.Fields("FieldValue").Value

            rsTemp.Close()
            rsTemp = Nothing

            lngPos = InStr(strOptions, "|" & strFieldValue & "|")
            If lngPos > 0 Then
                strOptionValue = strFieldValue
            Else
                ' For example, with options "|A;|Alpha|B;|Beta|" and the value "B", "B;" is found
                ' at 11, reading starts at 14, and "Beta|" is collected and becomes "Beta".
                lngPos = InStr(strOptions, strFieldValue & ";")
                lngPos = lngPos + Len(strFieldValue & ";|")

                Do While strTemp <> "|"
                    strTemp = Mid$(strOptions, lngPos, 1)
                    strOptionValue = strOptionValue & strTemp
                    ' Running past the end of the options without finding a closing "|" gives the
                    ' original value back.
                    If lngPos > Len(strOptions) Then
                        strOptionValue = strFieldValue
                        Exit Do
                    End If
                    lngPos = lngPos + 1
                Loop
                strOptionValue = Replace(strOptionValue, "|", "")
            End If
        End If

        If Len(strOptionValue) > 0 Then
            FieldValueDescription = strOptionValue
        Else
            FieldValueDescription = strFieldValue
        End If

        Exit Function
on_Error:
        Select Case MessageBox.Show(Err.Description, ProcedureName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            Case MsgBoxResult.Ignore
                Resume Next
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Abort
                Exit Function
            Case Else
                Exit Function
        End Select

    End Function

    ''' <summary>
    ''' Rewrites five fixed size-range strings in a shorter form that uses ≤ and ½. It keeps the
    ''' inches or the millimetres depending on mIsImperial. Only an exact match is rewritten, and
    ''' any other text comes back unchanged.
    ''' </summary>
    Private Function TextSub(ByVal DBValue As String) As String

        Dim strValue As String

        strValue = DBValue

        Select Case strValue

            Case "<= 1/2 inch (13mm)"
                If mIsImperial Then
                    TextSub = "≤ ½ inch"
                Else
                    TextSub = "≤ 13mm"
                End If
            Case "> 1/2 inch (13mm) <= 1 inch (25mm)"
                If mIsImperial Then
                    TextSub = "> ½ inch, ≤ 1 inch"
                Else
                    TextSub = "> 13mm, ≤ 25mm"
                End If
            Case "> 1 inch (25mm) <= 1 1/2 inch (38mm)"
                If mIsImperial Then
                    TextSub = "> 1 inch, ≤ 1½ inches"
                Else
                    TextSub = "> 25mm, ≤ 38mm"
                End If
            Case "> 1 1/2 inch (38mm) <= 2 inch(50mm)"
                If mIsImperial Then
                    TextSub = "> 1½ inches, ≤ 2 inches"
                Else
                    TextSub = "> 38mm, ≤ 50mm"
                End If
            Case "> 2 inch (50mm)"
                If mIsImperial Then
                    TextSub = "> 2 inches"
                Else
                    TextSub = "> 50mm"
                End If
            Case Else
                TextSub = DBValue
        End Select

    End Function


End Class
End Namespace
