' Builds the snapshot pages and the observation ("Conditions") table of the PDF report through the
' module-level C1PDF document. DetailCycle walks ObsGrid twice: first to measure row heights, then
' to draw rows either as a shaded table or beside a top-view pipe drawing with leader lines. While
' drawing, it fills mdictCaptions, keyed by observation GUID. PDFRenderSnapshots later reads that
' dictionary to caption JPEG snapshots, so observations must be rendered before snapshots for
' those captions to appear. SetDetailColumnWidths must run before DetailCycle, because DetailCycle
' reads mColWidth, mColWidthDesc and mColWidthComment. Layout state such as mPrintRect,
' mFooterHeight and mCurrentY is shared through module fields.
#Region " Imports "

Imports System.Drawing.Imaging
Imports System.Collections.Generic
Imports System.Math
Imports C1.C1Pdf
Imports ExifLibrary
Imports System.Drawing.Drawing2D

#End Region

Partial Module NASSCOv6Pipe
#Region " Members "

#End Region

#Region " Properties "

#End Region

#Region " Snapshots "

    ''' <summary>
    ''' Lays the snapshot list out two columns wide and four rows tall per page, starting a new page
    ''' when the ninth image arrives. bPrimary chooses both the list and the page title. The text
    ''' after the first ";" of each entry is used as the image path; with no ";" the whole entry is
    ''' the path. A path whose file is missing leaves its slot empty but still uses it up.
    ''' </summary>
    Private Sub PDFRenderSnapshots(ByVal bPrimary As Boolean)

        Dim imageRow As Integer

        Dim listImages As List(Of String) = SnapshotList(bPrimary)

        Dim rectContent As RectangleF = mPrintRect
        ' The usable area is the print rectangle without the footer band at the bottom.
        rectContent.Height = mPrintRect.Height - mFooterHeight

        Dim fontCaption As New Font("Calibri", 9)
        Dim rectFrame As New RectangleF
        ' The four image rows share the content height after a 12-unit band at the top for the
        ' frame title.
        rectFrame.Height = (rectContent.Height - 12 - 0) / 4
        Dim rectDesc As New RectangleF
        rectDesc.Height = C1PDF.MeasureString("X" + vbCrLf + "X" + vbCrLf + "X", fontCaption).Height + 2
        ' The caption box holds two caption lines plus 8 units of padding; this value replaces the
        ' one set on the line above.
        rectDesc.Height = C1PDF.MeasureString("X" + vbCrLf + "X", fontCaption).Height + 8
        Dim rectImage As New RectangleF
        rectImage.Height = rectFrame.Height - rectDesc.Height
        ' Width follows from height at a 3:2 ratio. Example: a frame 160 tall with a 30-unit
        ' caption gives an image 130 tall and 195 wide.
        rectImage.Width = rectImage.Height * 720 / 480
        rectDesc.Width = rectImage.Width
        rectFrame.Width = rectImage.Width

        Dim sDesc As String
        ' The two columns get three equal gaps: left, middle and right. Example: content width 540
        ' with 195-wide frames gives (540 - 390) / 3 = 50.
        Dim xGap As Single = (rectContent.Width - (2 * rectFrame.Width)) / 3  'col gap

        ' An empty list adds no page at all.
        If listImages.Count > 0 Then

            C1PDF.NewPage()
            If bPrimary Then
                FrameDrawPDF("Snapshots", rectContent)
            Else
                FrameDrawPDF("Lateral Snapshots", rectContent)
            End If

            imageRow = 1
            Dim xcol As Integer

            Dim propDesc As ExifProperty = Nothing
            Dim sTitle As String = Nothing

            ' xcol cycles 1 to 2 and imageRow cycles 1 to 4, so each page takes eight images.
            For Each path As String In listImages
                xcol += 1

                If xcol > 2 Then
                    xcol = 1
                    imageRow += 1
                End If

                If imageRow > 4 Then
                    imageRow = 1
                    C1PDF.NewPage()
                    ' Every overflow page gets this title, lateral lists included.
                    FrameDrawPDF("Snapshots (continued)", rectContent)
                End If

                sDesc = path.Substring(path.IndexOf(";") + 1)

                ' Column 1 sits one gap in from the left, and column 2 sits two gaps plus one
                ' frame width in. With a 50 gap and 195 frames, that is left+50 and left+295.
                rectFrame.X = (mPrintRect.Left + xcol * xGap + ((xcol - 1) * rectFrame.Width))
                rectFrame.Y = mPrintRect.Top + 12 + (((imageRow - 1) * (rectFrame.Height + 0)))

                If IO.File.Exists(sDesc) Then

                    Dim Img As Image = Image.FromFile(sDesc)

                    rectImage.Location = rectFrame.Location
                    rectDesc.Y = rectImage.Bottom
                    ' The caption box has the image's width, so it sits directly under the image
                    ' with the same left edge.
                    rectDesc.X = rectImage.Left + (rectImage.Width / 2) - (rectDesc.Width / 2)

                    C1PDF.DrawImage(Img, rectImage, ContentAlignment.TopCenter, C1.C1Pdf.ImageSizeModeEnum.Scale)

                    ' Drawing white outlines with corner sizes 8 down to 0 over the image edge
                    ' paints out its corners, giving the picture a rounded white border.
                    For ctr As Integer = 8 To 0 Step -1
                        Dim roundSize As New SizeF(ctr, ctr)
                        C1PDF.DrawRectangle(New Pen(Brushes.White, 1), rectImage, roundSize)
                    Next

                    ' For JPEGs, the EXIF ImageDescription is the first choice of caption. It is
                    ' replaced by the mdictCaptions entry whose GUID matches the EXIF
                    ' ImageUniqueID. Any exception inside the Try keeps whatever title was set
                    ' before it.
                    If ImageFormat.Jpeg.Equals(Img.RawFormat) Then
                        sTitle = Nothing
                        propDesc = Nothing
                        Try

                            Dim imageFile As ExifLibrary.ImageFile = ExifLibrary.ImageFile.FromFile(sDesc)
                            If imageFile.Properties.TryGetValue(ExifTag.ImageDescription, propDesc) Then
                                sTitle = propDesc.Value.ToString
                            End If

                            ' If the unique-ID tag is absent, propDesc keeps its earlier value. A
                            ' value that does not parse as a GUID makes Guid.Parse throw into the
                            ' empty Catch.
                            imageFile.Properties.TryGetValue(ExifTag.ImageUniqueID, propDesc)
                            Dim ni As Guid = Guid.Parse(CStr(propDesc.Value))
                            If Not ni = Guid.Empty AndAlso mdictCaptions.ContainsKey(ni) Then
                                sTitle = mdictCaptions.Item(ni)
                            End If

                        Catch ex As Exception
                        End Try
                    Else
                        ' Non-JPEG images take their caption from the file name instead.
                        sTitle = DescFromFile(sDesc)
                    End If

                    ' Disposing here releases the file that Image.FromFile keeps open for the
                    ' image's lifetime.
                    Img.Dispose()

                    If Not String.IsNullOrEmpty(sTitle) Then
                        C1PDF.DrawString(sTitle, fontCaption, Brushes.Black, rectDesc)
                    End If
                End If
            Next

        End If
    End Sub

    Private Function DescFromFile(path As String) As String
        ' assume file is name@dist.ext
        Dim fName As String = System.IO.Path.GetFileNameWithoutExtension(path)
        Dim descr As String = fName.Replace("@", " at ")
        If descr.EndsWith("ft") Then
            descr = descr.Substring(0, (descr.Length - 2)) + " ft."
        End If
        Return descr
    End Function

#End Region

#Region " Observations "

    ''' <summary>
    ''' Create a new page if needed and draw the frame
    ''' </summary>
    Private Sub PDFRenderObservations(ByVal bNew As Boolean)

        ' When bNew is True, the table starts on a fresh page below the static header blocks.
        ' Otherwise it continues on the current page from mCurrentY down to the footer.
        Dim rectContent As New System.Drawing.RectangleF
        rectContent.X = mPrintRect.Left
        rectContent.Width = mPrintRect.Width

        If bNew Then

            'Start a new page for the observation table
            C1PDF.NewPage()

            ' Redraws the page header blocks, whose bottom edge mHeaderBottom then marks.
            StaticDraw(mBlock1IsImage, mBlock2IsImage)

            rectContent.Y = mHeaderBottom
            rectContent.Height = mPrintRect.Bottom - mHeaderBottom - mFooterHeight

            ' The first row starts 12 units below the frame top, leaving room for the frame title.
            mCurrentY = mHeaderBottom + 12

        Else
            rectContent.Y = mCurrentY
            rectContent.Height = mPrintRect.Bottom - mFooterHeight - mCurrentY

            ' The frame begins at the old mCurrentY, so the rows move 12 units down from there.
            mCurrentY = rectContent.Y + 12
        End If

        FrameDrawPDF("Conditions", rectContent)

        ' Indent 2 takes room from the comment column, which absorbs the remaining width.
        ' DetailCycle(True) then draws in table mode, starting at mCurrentY.
        SetDetailColumnWidths(2)
        DetailColumnHeaders(2, "headerrow")
        DetailCycle(True)

    End Sub

    ''' <summary>
    ''' Draws one table cell and then moves cell.X right by its width. Because cell is passed ByRef,
    ''' a row is drawn by setting cell.Width and calling this once per column. Header rows get a
    ''' gray fill and border. Even rows get a light fill. Any unknown rowtype falls to the default:
    ''' no fill and the detail font.
    ''' </summary>
    Private Sub DrawCell(ByVal celltext As String,
                     ByRef cell As RectangleF,
                     ByVal sf As StringFormat,
                     ByVal rowtype As String,
                     ByVal textColor As Color)

        Dim fillBrush As Brush
        Dim cellFont As Font
        Dim linePen As Pen = Nothing

        Select Case rowtype.ToLower
            Case "header", "headerrow"
                fillBrush = New SolidBrush(Color.LightGray)
                linePen = New Pen(Brushes.DarkGray, 0)
                cellFont = mFontColumnHeaders
            Case "columnlabel"
                fillBrush = Nothing
                cellFont = mFontColumnHeaders
            Case "oddrow"
                fillBrush = Nothing
                cellFont = mFontDetailTable
            Case "evenrow"
                fillBrush = New SolidBrush(Color.WhiteSmoke)
                cellFont = New Font("Calibri", 9)
            Case Else
                fillBrush = Nothing
                cellFont = mFontDetailTable
        End Select

        If fillBrush IsNot Nothing Then
            C1PDF.FillRectangle(fillBrush, cell)
        End If

        ' The text box is inset 2 units on each side so text does not touch the borders.
        Dim newRec As New RectangleF
        newRec.X = cell.Left + 2
        newRec.Width = cell.Width - 4
        newRec.Height = cell.Height
        newRec.Y = cell.Y

        Dim fore As SolidBrush = New SolidBrush(textColor)
        C1PDF.DrawString(celltext, cellFont, fore, newRec, sf)

        ' The border is drawn after the fill and the text, so it stays visible on top.
        If linePen IsNot Nothing Then
            C1PDF.DrawRectangle(linePen, cell)
        End If

        ' Moving X here is what places the next column; callers reset cell.X at the start of each
        ' row.
        cell.X = cell.X + cell.Width

    End Sub

    ''' <summary>
    ''' Returns the WSA code joined to its characterisations by " · ", or the code alone when there
    ''' are none. The result is Nothing unless both the "WSA Code" and "Characterisations" columns
    ''' exist.
    ''' </summary>
    Private Function CombinedCode(dgvr As DataGridViewRow) As String
        CombinedCode = Nothing
        If ObsGrid.Columns.Contains("WSA Code") Then
            Dim code As String = CType(dgvr.Cells("WSA Code").FormattedValue, String)
            If ObsGrid.Columns.Contains("Characterisations") Then
                Dim charas As String = CType(dgvr.Cells("Characterisations").FormattedValue, String)
                If String.IsNullOrEmpty(charas) Then
                    CombinedCode = code
                Else
                    CombinedCode = code + " · " + charas
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the clock positions from a DataRow. A missing column, a DBNull or an empty string
    ''' leaves that side at 0. A value that cannot convert to Integer throws to the caller.
    ''' </summary>
    Private Function CombinedClock(ByVal dr As DataRow) As String
        Dim iFrom As Integer
        Dim iTo As Integer
        If dr.Table.Columns.Contains("Position_From") AndAlso dr.Table.Columns.Contains("Position_To") Then
            If Not IsDBNull(dr("Position_From")) Then
                If dr("Position_From").ToString.Length > 0 Then
                    iFrom = dr("Position_From")
                Else
                    iFrom = 0
                End If
            End If
            If Not IsDBNull(dr("Position_To")) Then
                If dr("Position_To").ToString.Length > 0 Then
                    iTo = dr("Position_To")
                Else
                    iTo = 0
                End If
            End If
        End If
        Return CombinedClock(iFrom, iTo)
    End Function

    ''' <summary>
    ''' Formats a clock range. Examples: (3, 9) gives "3-9", (4, 4) gives "4", (12, 12) gives
    ''' "12-12", (0, 6) gives "6" and (5, 0) gives "5". Two zeros, or any negative number, give "".
    ''' </summary>
    Private Function CombinedClock(ByVal iFrom As Integer, ByVal iTo As Integer) As String
        CombinedClock = ""
        Dim sS As String = "-"
        If iTo = 0 Then
            If iFrom > 0 Then
                CombinedClock = iFrom.ToString
            End If
        Else
            If iFrom > 0 And iTo > 0 Then
                If iFrom = iTo Then
                    If iFrom = 12 Then
                        CombinedClock = "12" + sS + "12"
                    Else
                        CombinedClock = iFrom.ToString
                    End If
                Else
                    CombinedClock = iFrom.ToString + sS + iTo.ToString
                End If
            ElseIf iFrom = 0 And iTo > 0 Then
                CombinedClock = iTo.ToString
            End If
        End If

    End Function

    ''' <summary>
    ''' Joins Dimension1, Dimension2 and Percent with " | " and skips the last two when they are
    ''' blank after trimming. Example: "10", "20" and " " give "10 | 20". The result is Nothing when
    ''' none of the columns exist.
    ''' </summary>
    Private Function ValueCombine(ByVal dr As DataGridViewRow) As String
        Dim Value1 As String = Nothing
        Dim Value2 As String = Nothing
        ValueCombine = Nothing

        If ObsGrid.Columns.Contains("Dimension1") Then
            Value1 = CType(dr.Cells("Dimension1").FormattedValue, String)
            If Value1.Length > 0 Then
            End If
        End If
        If ObsGrid.Columns.Contains("Dimension2") Then
            Value2 = CType(dr.Cells("Dimension2").FormattedValue, String)
            ' Only Dimension2 and Percent are trimmed before the blank test; a whitespace-only
            ' Dimension1 is kept and still earns a separator.
            If Value2.Trim.Length > 0 Then
                If Not String.IsNullOrEmpty(Value1) Then
                    Value1 += " | "
                End If
                Value1 += Value2
            End If
        End If

        If ObsGrid.Columns.Contains("Percent") Then
            Value2 = dr.Cells("Percent").FormattedValue
            If Value2.Trim.Length > 0 Then
                If Not String.IsNullOrEmpty(Value1) Then
                    Value1 += " | "
                End If
                Value1 += Value2
            End If
        End If

        Return Value1

    End Function

    ''' <summary>
    ''' Builds the long caption for one observation. Example: "Crack at 12.5 feet, 3-9 o'clock,
    ''' continuous for 2, 10 | 20 | note". Description and DisplayDistance are read outside any Try,
    ''' so a missing one throws to the caller.
    ''' </summary>
    Private Function BuildCaption(ByVal gridRow As DataGridViewRow) As String
        Dim caption As String = gridRow.Cells("Description").FormattedValue
        caption += " at "
        caption &= gridRow.Cells("DisplayDistance").FormattedValue
        If mbMetric Then
            caption += " meters"
        Else
            caption += " feet"
        End If

        Dim sClock As String
        Dim sLength As String
        Dim sComment As String
        Dim sDimension As String

        'clock
        Try
            ' Each optional part has its own Try, so a missing column drops only that part of the
            ' caption.
            sClock = CType(gridRow.Cells("Clock").FormattedValue, String)
            If Not String.IsNullOrEmpty(sClock) Then
                caption += ", " + sClock + " o'clock"
            End If
        Catch ex As Exception
        End Try

        'length
        Try
            sLength = CType(gridRow.Cells("Length").FormattedValue, String)
            If Not String.IsNullOrEmpty(sLength) Then
                caption += ", continuous for " + sLength
            End If
        Catch ex As Exception

        End Try

        'dimension
        sDimension = ValueCombine(gridRow)
        If Not String.IsNullOrEmpty(sDimension) Then
            caption += ", " + sDimension
        End If

        'comment
        Try
            sComment = CType(gridRow.Cells("Comment").FormattedValue, String)
            If Not String.IsNullOrEmpty(sComment) Then
                caption += " | " + sComment
            End If
        Catch ex As Exception
        End Try

        Return caption
    End Function

    ''' <summary>
    ''' Draw sub, recording captions, and get actual column widths
    ''' </summary>
    Private Sub DetailCycle(ByVal bGrid As Boolean)

        ' Runs in two passes over ObsGrid. The first measures every row's height; the second draws
        ' it. bGrid True draws a full-width table. False places rows beside the top-view pipe,
        ' with a red leader from each observation's point on the pipe to its data row. Each call
        ' recreates mdictCaptions, so only the last call's captions remain for the snapshot pages.
        Dim fontDetail As New Font("Calibri", 9)

        Dim yTop As Integer = mCurrentY
        Dim sRowType As String
        Dim cellColor As Color = Color.WhiteSmoke
        Dim bNeedArrowTakeoff As Boolean

        Dim cell As RectangleF 'Columns:  distance, code, clock, distance, comment, location
        cell.Width = mColWidth(1)

        Dim iLenTot As Single

        Dim cellComment As RectangleF
        Dim cellDescription As RectangleF

        Dim bIsUpstream As Boolean
        Dim sDescription As String
        Dim sComment As String

        Dim colorText As Color

        Dim dataCellX As Integer
        If bGrid Then
            ' In table mode, rows start just inside the print area. In top view, they start at the
            ' data column to the right of the pipe drawing.
            dataCellX = mPrintRect.Left + 1
        Else
            dataCellX = mTopViewPipeProperties.DataX
        End If

        cell.X = dataCellX
        cell.Y = yTop

        Dim PtArr(3) As PointF '0=Mainline data; 1=Summit (top of arrow); 2=End (bottom of arrow); 3=End (on mainline)

        Dim iArrowSide As Integer = 12 'The width of the arrow

        Dim pnLeader As New Pen(Brushes.Red, 0)
        Dim pnTakeoff As New Pen(Brushes.SlateGray, 0.5) With {
            .DashStyle = DashStyle.Dot,
            .LineJoin = LineJoin.Round
        }

        Dim ellipseBrush As New SolidBrush(mTopViewPipeProperties.Color)
        Dim PkPoint As PointF
        Dim PDataCell As PointF
        Dim ptMainEnd As PointF
        Dim ptSummit As PointF
        Dim ptArrowEnd As PointF

        PkPoint.X = mTopViewPipeProperties.PipeX

        Dim fPreviousDistance As Single = -1

        Dim yForData As Single

        If mbWSA Then
            ' The leader ends just left of the right-aligned distance text: column 1's width minus
            ' the width of a typical distance string minus 6. WSA distances use two decimals.
            PDataCell.X = mTopViewPipeProperties.DataX + mColWidth(1) - C1PDF.MeasureString("000.00", mFontDetailTable).Width - 6
        Else
            PDataCell.X = mTopViewPipeProperties.DataX + mColWidth(1) - C1PDF.MeasureString("000.0", mFontDetailTable).Width - 6
        End If

        'dictionary of captions
        mdictCaptions = New Dictionary(Of Guid, String)

        ' Half the height of "|" later puts the leader end level with the middle of a row's first
        ' text line.
        Dim sizeArrow As System.Drawing.SizeF = C1PDF.MeasureString("|", mFontDetailTable)

#Region "Main Cycle Top"

        Dim halfArrowHeight As Single = CSng(Ceiling(sizeArrow.Height / 2))
        Dim rowHeights As New Dictionary(Of Integer, Single)
        Dim totalRowsHeight As Single = 0
        ' First pass: a row's height is the taller of its wrapped comment and its wrapped
        ' description. The heights are stored by row index and summed.
        For Each dgvr As DataGridViewRow In ObsGrid.Rows
            Try
                sComment = CType(dgvr.Cells("Comment").FormattedValue, String)
                cellComment.Size = C1PDF.MeasureString(sComment, mFontDetailTable, mColWidthComment)
                cell.Height = cellComment.Height

                sDescription = CType(dgvr.Cells("Description").FormattedValue, String)
                cellDescription.Size = C1PDF.MeasureString(sDescription, mFontDetailTable, mColWidthDesc)
                If cellDescription.Height > cell.Height Then cell.Height = cellDescription.Height

                Dim dgvc As DataGridViewCell = dgvr.Cells("DisplayDistance")
                Try
                    ' A distance over 1000 needs one more digit, so the leader end moves further
                    ' left (see below) to clear the wider text.
                    If CType(dgvc.FormattedValue, Single) > 1000 Then
                        bNeedArrowTakeoff = True
                    End If
                Catch ex As Exception

                End Try

                totalRowsHeight += cell.Height

                ' A row whose measuring threw gets no entry here, so looking up its height in the
                ' second pass throws, and that row is logged and not drawn.
                rowHeights.Add(dgvr.Index, cell.Height)

            Catch ex As Exception
                Call NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
            End Try
        Next

        ' iMargin is the total height of the rows not yet drawn. It shrinks by one row after each
        ' row is drawn.
        Dim iMargin As Single = totalRowsHeight

        If bNeedArrowTakeoff Then
            PDataCell.X = mTopViewPipeProperties.DataX + mColWidth(1) - C1PDF.MeasureString("0000.0", mFontDetailTable).Width - 6
        End If

        ' iLenTot is the lowest Y the next data row may start at. It begins just above the pipe's
        ' zero point and afterwards tracks the bottom of the last drawn row.
        iLenTot = ObservationTopCalc(0, False) - halfArrowHeight

        For Each dgvr As DataGridViewRow In ObsGrid.Rows

            Try
                'spot the alternate rows so we can color them
                If dgvr.Index Mod 2 = 0 And bGrid Then
                    sRowType = "evenrow"
                Else
                    sRowType = "oddrow"
                End If

                sComment = dgvr.Cells("Comment").FormattedValue.ToString

                sDescription = dgvr.Cells("Description").FormattedValue.ToString

                'build full caption
                Dim sCaption As String = BuildCaption(dgvr)

                ' Dictionary.Add throws on a repeated ObservationGUID; that row is then logged and
                ' not drawn.
                mdictCaptions.Add(dgvr.Cells("ObservationGUID").Value, sCaption)

                If Not bGrid Then

                    ' The row counts as upstream only when a "U" column exists and its value is
                    ' False.
                    bIsUpstream = ObsGrid.Columns.Contains("U") AndAlso Not (CBool(dgvr.Cells("U").Value))
                    PkPoint.Y = ObservationTopCalc(CSng(dgvr.Cells("DisplayDistance").Value), bIsUpstream)
                    PDataCell.Y = PkPoint.Y

                    ' Three placements. The row sits level with its pipe point if it stays below
                    ' the previous row and leaves room for the remaining rows above the footer. If
                    ' the remaining rows would pass the footer, it moves up so they just fit, but
                    ' never above the previous row. Otherwise it sits directly under the previous
                    ' row. Example: limit 700, iMargin 100, point-half at 650 gives 650 + 100 >
                    ' 700, so yForData = 600.
                    If PkPoint.Y - halfArrowHeight >= iLenTot And PkPoint.Y - halfArrowHeight <= mPrintRect.Bottom - mFooterHeight - iMargin Then
                        yForData = PkPoint.Y - halfArrowHeight
                        PDataCell.Y = PkPoint.Y
                    ElseIf PkPoint.Y - halfArrowHeight + iMargin > mPrintRect.Bottom - mFooterHeight Then
                        yForData = mPrintRect.Bottom - mFooterHeight - iMargin
                        If yForData < iLenTot Then yForData = iLenTot
                        PDataCell.Y = yForData + halfArrowHeight
                    Else
                        yForData = iLenTot
                        PDataCell.Y = iLenTot + halfArrowHeight
                    End If
                    cell.Y = yForData
                End If

                Dim dgvc As DataGridViewCell

                Dim cellColor2 As Color


                cell.Width = mColWidth(1)
                cell.Height = rowHeights(dgvr.Index)
                ' A row that would cross the footer moves to a new page, and the frame, headers
                ' and, for the top view, the pipe drawing are redrawn first.
                If cell.Bottom > mPrintRect.Bottom - mFooterHeight Then
                    C1PDF.NewPage()
                    mCurrentY = mPrintRect.Top

                    If bGrid Then
                        Dim rectContent As New System.Drawing.RectangleF
                        rectContent.Width = mPrintRect.Width
                        rectContent.Y = mHeaderBottom
                        rectContent.X = mPrintRect.X
                        rectContent.Height = mPrintRect.Bottom - mHeaderBottom - mFooterHeight

                        FrameDrawPDF("Conditions (continued)", rectContent)

                        mCurrentY = mHeaderBottom + 12
                        DetailColumnHeaders(2, "headerrow")

                        cell.Y = mCurrentY

                    Else
                        FrameDrawPDF("Top View (continued)", PrintArea())

                        mCurrentY = mTopViewPipeProperties.PipeTop - 24
                        DetailColumnHeaders(mTopViewPipeProperties.DataX - mPrintRect.Left, "columnlabel")

                        AssetDraw(mTopViewPipeProperties.PipeLengthInMM)
                        TopViewStructDraw(mTopViewPipeProperties.DistanceInMMFirst, mTopViewPipeProperties.DistanceInMMLast, mTopViewPipeProperties.Color)

                        iLenTot = ObservationTopCalc(0, False) - halfArrowHeight
                        ' On a continued top-view page, the remaining rows are packed against the
                        ' footer, but never above the pipe's start.
                        yForData = mPrintRect.Bottom - mFooterHeight - iMargin
                        If yForData < iLenTot Then yForData = iLenTot

                        PDataCell.Y = yForData + halfArrowHeight
                        cell.Y = yForData

                    End If
                End If

                dgvc = dgvr.Cells("DisplayDistance")
                ' fPreviousDistance holds the previous row's distance. A row at the same distance leaves
                ' its distance cell blank and, in the top view, draws no leader or dot.
                If fPreviousDistance <> CType(dgvc.Value, Single) Then
                    DrawCell(dgvc.FormattedValue.ToString, cell, msfR, sRowType, dgvc.Style.ForeColor)
                Else
                    DrawCell("", cell, msfC, sRowType, cellColor2)
                End If

                ' WSA column order: distance, combined code, quantifications, clock, score,
                ' description, comment. Missing optional columns leave blank cells so the later
                ' columns keep their positions.
                If mbWSA Then
                    cell.Width = mColWidth(2)
                    dgvc = dgvr.Cells("Code")
                    colorText = dgvc.Style.ForeColor
                    Dim codeString As String = CombinedCode(dgvr)
                    DrawCell(codeString, cell, msfC, sRowType, colorText)

                    cell.Width = mColWidth(3)
                    If ObsGrid.Columns.Contains("Quantifications") Then
                        dgvc = dgvr.Cells("Quantifications")
                        DrawCell(dgvc.FormattedValue.ToString, cell, msfC, sRowType, Drawing.Color.Black)
                    Else
                        DrawCell("", cell, msfC, sRowType, cellColor2)
                    End If


                    cell.Width = mColWidth(4) ' clock

                    If ObsGrid.Columns.Contains("Clock") Then
                        dgvc = dgvr.Cells("Clock")
                        DrawCell(dgvc.FormattedValue.ToString, cell, msfC, sRowType, dgvc.Style.ForeColor)
                    Else
                        DrawCell("", cell, msfC, sRowType, cellColor2)
                    End If

                    cell.Width = mColWidth(5) ' score
                    If ObsGrid.Columns.Contains("Score") Then
                        dgvc = dgvr.Cells("Score")
                        Dim colorDefect As Color
                        ' The score colour depends on the defect type; any other type is black.
                        Dim sType As String = dgvr.Cells("Defect_Type").FormattedValue.ToString
                        Select Case sType
                            Case "Structural"
                                colorDefect = Color.DarkOrange
                            Case "Service"
                                colorDefect = Color.DarkSlateGray
                            Case "Masonry"
                                colorDefect = Color.Firebrick
                            Case Else
                                colorDefect = Color.Black
                        End Select
                        DrawCell(dgvc.FormattedValue.ToString, cell, msfC, sRowType, colorDefect)
                    Else
                        DrawCell("", cell, msfC, sRowType, cellColor2)
                    End If

                    cell.Width = mColWidth(6) ' desc
                    DrawCell(sDescription, cell, msfL, sRowType, colorText)

                    cell.Width = mColWidth(7) ' long comments
                    DrawCell(sComment, cell, msfL, sRowType, dgvc.Style.ForeColor)


                Else
                    ' Non-WSA column order: distance, code, clock, length, combined values,
                    ' description, comment.
                    cell.Width = mColWidth(2)

                    dgvc = dgvr.Cells("Code") 'Code
                    colorText = dgvc.Style.ForeColor
                    DrawCell(dgvc.FormattedValue.ToString, cell, msfC, sRowType, colorText)

                    cell.Width = mColWidth(3)
                    If ObsGrid.Columns.Contains("Clock") Then
                        dgvc = dgvr.Cells("Clock") 'Clock
                        DrawCell(dgvc.FormattedValue.ToString, cell, msfC, sRowType, dgvc.Style.ForeColor)
                    Else
                        DrawCell("", cell, msfC, sRowType, cellColor2)
                    End If

                    cell.Width = mColWidth(4)
                    If ObsGrid.Columns.Contains("Length") Then
                        dgvc = dgvr.Cells("Length")
                        DrawCell(dgvc.FormattedValue.ToString, cell, msfR, sRowType, dgvc.Style.ForeColor) 'Length
                    Else
                        DrawCell("", cell, msfC, sRowType, cellColor2)
                    End If

                    cell.Width = mColWidth(5)
                    DrawCell(ValueCombine(dgvr), cell, msfC, sRowType, Drawing.Color.Black) 'Values as Text

                    cell.Width = mColWidthDesc
                    DrawCell(sDescription, cell, msfL, sRowType, colorText) 'Desc

                    cell.Width = mColWidthComment
                    DrawCell(sComment, cell, msfL, sRowType, dgvc.Style.ForeColor) 'Comments

                End If

                If IsMainline(dgvr.Cells("Code").Value.ToString) Then
                    DrawMainOnLateral(PkPoint.Y)
                End If

                If bGrid Then
                    cell.Y = cell.Y + cell.Height
                Else

                    ' The leader and dot are drawn only for the first row at each distance,
                    ' matching the blank distance cell above.
                    If fPreviousDistance <> CSng(dgvr.Cells("DisplayDistance").Value) Then
                        C1PDF.DrawLine(pnLeader, PkPoint, PDataCell)
                        'Check to see if there is a length
                        If ObsGrid.Columns.Contains("Length") AndAlso
                                Not IsDBNull(dgvr.Cells("Length").Value) AndAlso
                                CSng(dgvr.Cells("Length").Value) > 0 Then
                            ptMainEnd.X = PkPoint.X
                            ' A continuous defect ends at its distance plus its length. The dotted
                            ' takeoff runs from the pipe point out to the left, down to the end
                            ' point, and back to the pipe.
                            Dim LenDistN As Single = CSng(dgvr.Cells("DisplayDistance").Value) + CSng(dgvr.Cells("Length").Value)
                            ptMainEnd.Y = ObservationTopCalc(LenDistN, bIsUpstream)
                            ptSummit.X = PkPoint.X - iArrowSide
                            ptArrowEnd.X = ptMainEnd.X - iArrowSide
                            ptSummit.Y = PkPoint.Y
                            ptArrowEnd.Y = ptMainEnd.Y
                            PtArr(0) = PkPoint
                            PtArr(1) = ptSummit
                            PtArr(2) = ptArrowEnd
                            PtArr(3) = ptMainEnd
                            C1PDF.DrawLines(pnTakeoff, PtArr)

                            ' Successive takeoffs narrow by 2 units (12, 10, 8, 6, 4) and then
                            ' restart at 12, so overlapping spans do not draw on top of each
                            ' other.
                            iArrowSide = iArrowSide - 2
                            If iArrowSide < 4 Then iArrowSide = 12
                        End If

                        ' The leader's data end gets a 3-unit dot filled with the pipe colour and
                        ' outlined in red.
                        Dim Rec As New RectangleF
                        Rec.Width = 3
                        Rec.Height = Rec.Width
                        Rec.X = PDataCell.X - (Rec.Width / 2)
                        Rec.Y = PDataCell.Y - (Rec.Height / 2)
                        C1PDF.FillEllipse(ellipseBrush, Rec)

                        C1PDF.DrawEllipse(pnLeader, Rec)

                    End If
                    iLenTot = cell.Y + cell.Height

                End If

                ' Saved after drawing so the next row can tell whether it shares this distance.
                fPreviousDistance = dgvr.Cells("DisplayDistance").Value

                cell.X = dataCellX
                iMargin -= cell.Height

            Catch ex As Exception
                Call NETLog.LogFlow(ex.Message, NETLog.enuCommonEvent.ceNA, 0)
            End Try

        Next
#End Region

    End Sub

    ''' <summary>
    ''' Sets fixed widths for the first six columns and gives the comment column whatever width is
    ''' left after Indent and 1 more unit. Example: width 540, indent 2, non-WSA: 540 - 2 - 340 - 1
    ''' = 197. WSA: 540 - 2 - 364 - 1 = 173. mColWidthDesc and mColWidthComment copy columns 6 and 7
    ''' because DetailCycle measures text with them.
    ''' </summary>
    Private Sub SetDetailColumnWidths(ByVal Indent As Integer)
        'Column widths
        If Not mbWSA Then
            If mbMetric Then
                mColWidth(1) = 40 '(Meters)
            Else
                mColWidth(1) = 34 '(Feet and Inches)
            End If

            mColWidth(2) = 34 'Code
            mColWidth(3) = 34 'ClockPosition
            mColWidth(4) = 40 'Length
            mColWidth(5) = 64  'PACP Value
            mColWidth(6) = 128 'Description
            mColWidthDesc = mColWidth(6)
            mColWidth(8) = 0
            mColWidth(9) = 0
            mColWidth(7) = CInt(mPrintRect.Width - Indent - (mColWidth(1) +
                                           mColWidth(2) +
                                           mColWidth(3) +
                                           mColWidth(4) +
                                           mColWidth(5) +
                                           mColWidth(6)) - 1) 'Observation Comments takes up the remaining width
            mColWidthComment = mColWidth(7)

        Else
            mColWidth(1) = 40 '(Meters)'Distance
            mColWidth(2) = 44 'WSA Code (Includes Characterisations as sub-columns)
            mColWidth(3) = 84 'Quantifications
            mColWidth(4) = 34 'Clock
            mColWidth(5) = 34 'Score
            mColWidth(6) = 128 'Description
            mColWidthDesc = mColWidth(6)
            mColWidth(7) = CInt(mPrintRect.Width - Indent - (mColWidth(1) +
                                           mColWidth(2) +
                                           mColWidth(3) +
                                           mColWidth(4) +
                                           mColWidth(5) +
                                           mColWidth(6)) - 1) 'Observation Comments takes up the remaining width
            mColWidthComment = mColWidth(7)
        End If
    End Sub

#End Region

End Module
