' Renders the later pages of the inspection PDF: a page with a pipe-connections box above an
' incidents table, pages of snapshot images, a notice page, and footer text. Every routine draws
' into the shared gC1PDF document inside the print area mPrintRect. Page 3 and the snapshot pages
' start a new page only when the document already holds more than one page, and they stamp a left
' footer through FooterDraw. The incidents table reads Details rows for mCurrentMHID into eleven
' fixed columns, and the snapshots are image files found beside the inspection's video file,
' ordered by SnapshotSort. FooterOverlay writes "Page n of m" on every page, so it only gives
' correct totals once all pages exist.
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ReportPrinter6

    '****************************************************************************************************
    'This part outputs the data into the report
    '****************************************************************************************************

    Private Sub DrawInfoIncidents(ByVal recBorder As RectangleF)
        ' boolAlternate starts False, so the first data row is unshaded; it flips after each
        ' record, so every second row gets light-gray cells.
        Dim boolAlternate As Boolean
        Dim boolSkip As Boolean
        Dim brush As SolidBrush
        Dim c As Color
        ' columnX() holds each column's left X and width() its width, both indexed 1 to 11; index 0
        ' is not used.
        Dim columnX() As Long
        Dim width() As Long
        Dim Fld As ADODB.Field

        Dim rec As RectangleF
        Dim rs As ADODB.Recordset
        Dim RemarksRange As Long
        Dim rowTop As Long
        Dim sFormat As StringFormat
        Dim sFormatCenter As StringFormat
        Dim sFormatLeft As StringFormat
        Dim sFormatRight As StringFormat
        Dim sFormatTrunk As StringFormat
        Dim sFormatComment As StringFormat
        Dim ts As String

        Dim fntHeader As Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
        Dim fnt As Font = New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)

        sFormatCenter = New StringFormat
        sFormatLeft = New StringFormat
        sFormatRight = New StringFormat
        sFormatTrunk = New StringFormat
        sFormatComment = New StringFormat
        rs = New ADODB.Recordset
        ReDim columnX(11)
        ReDim width(11)
        ts = ""

        c = Color.FromArgb(64, 64, 64)
        brush = New SolidBrush(c)

        ' RemarksRange is the base column width: the border width less 6 points of margin on each
        ' side, split eleven ways. For a width of 562 it is 550 / 11 = 50, giving Depth 40,
        ' Manhole Component 68, Code 40, CT, 1st and 2nd 35 each, % 30, J and S 20 each, and Clock
        ' 50.
        RemarksRange = CLng((recBorder.Width - 12) / 11)
        sFormatCenter.Alignment = StringAlignment.Center
        sFormatCenter.LineAlignment = StringAlignment.Far
        ' Despite its name, sFormatLeft centers text both ways and is the default for data cells.
        ' sFormatTrunk right-aligns the Depth column, and sFormatRight left-aligns the Remarks
        ' heading.
        sFormatLeft.Alignment = StringAlignment.Center
        sFormatLeft.LineAlignment = StringAlignment.Center
        sFormatRight.Alignment = StringAlignment.Near
        sFormatRight.LineAlignment = StringAlignment.Far
        sFormatTrunk.Alignment = StringAlignment.Far
        sFormatTrunk.LineAlignment = StringAlignment.Center
        sFormatComment.Alignment = StringAlignment.Near
        sFormatComment.LineAlignment = StringAlignment.Center

        ' The header row sits 6 points in from the border and 12 below its top. Its height of 1.5
        ' font heights leaves room for the two-line Depth heading.
        rec.X = recBorder.X + 6
        rec.Y = recBorder.Y + 12
        rec.Height = CSng(fntHeader.Height * 1.5)
        rec.Width = CSng(RemarksRange - 10)

        '-- depth field
        columnX(1) = CLng(rec.X)
        ' Each header cell's X and width are saved so that data cells line up under it. Every next
        ' cell starts at the previous rec.Right, so the columns touch.
        width(1) = CLng(rec.Width)

        gC1PDF.FillRectangle(brush, rec)
        ts = "Depth" & vbCrLf & "(" & MeasurementUnits("Depth") & ")"
        gC1PDF.DrawString(ts, fntHeader, Brushes.White, rec, sFormatTrunk)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange + 18)
        columnX(2) = CLng(rec.X)
        width(2) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("Manhole Component", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange - 10)
        columnX(3) = CLng(rec.X)
        width(3) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("Code", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange - 15)
        columnX(4) = CLng(rec.X)
        width(4) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("CT", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange - 15)
        columnX(5) = CLng(rec.X)
        width(5) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("1st", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange - 15)
        columnX(6) = CLng(rec.X)
        width(6) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("2nd", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange - 20)
        columnX(7) = CLng(rec.X)
        width(7) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("%", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange - 30)
        columnX(8) = CLng(rec.X)
        width(8) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("J", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = CSng(RemarksRange - 30)
        columnX(9) = CLng(rec.X)
        width(9) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("S", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        rec.Width = RemarksRange
        columnX(10) = CLng(rec.X)
        width(10) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("Clock", fntHeader, Brushes.White, rec, sFormatCenter)

        rec.X = rec.Right
        ' Remarks takes whatever width is left, so the row fills the border less its 12-point
        ' margin. With a width of 562 the ten other columns add to 373, and Remarks gets 562 - 373
        ' - 12 = 177.
        rec.Width = recBorder.Width - width(1) - width(2) - width(3) - width(4) - width(5) _
            - width(6) - width(7) - width(8) - width(9) - width(10) - 12
        columnX(11) = CLng(rec.X)
        width(11) = CLng(rec.Width)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("Remarks", fntHeader, Brushes.White, rec, sFormatRight)
        ' rowTop holds the header's bottom edge, where the first data row starts.
        rowTop = CLng(rec.Bottom)

        ' The Dimension banner shares its top with the 1st and 2nd header cells and is half their
        ' height, so it covers their upper half. Their labels stay visible beneath it because they
        ' are bottom-aligned.
        rec.X = CSng(columnX(5))
        rec.Width = CSng(width(5) + width(6))
        rec.Height = CSng(fntHeader.Height * 0.75)
        gC1PDF.FillRectangle(brush, rec)
        gC1PDF.DrawString("Dimension", fntHeader, Brushes.White, rec, sFormatCenter)

        ' The header's Depth text is not carried into the first data cells.
        ts = ""
        ' Sorting by Footage, then Component, then VideoFrameNumber lists the rows in depth order.
        Dim sql As String = "SELECT * FROM Details WHERE MHID = " & mCurrentMHID & " ORDER BY Footage, Component, VideoFrameNumber"
        Try
            rs.Open(sql, mconLorriLiaMACP, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Every data row is 12 points high.
            rec.Height = 12

            While Not rs.EOF
                ' The first pass starts at the header's bottom and clears rowTop, so each later
                ' row stacks directly under the previous cell's bottom.
                If rowTop > 0 Then
                    rec.Y = rowTop
                    rowTop = 0
                Else
                    rec.Y = rec.Bottom
                End If

                ' The loop stops at the first record that would cross the border's bottom edge,
                ' and no later record is drawn by this method.
                If rec.Y + rec.Height > recBorder.Bottom Then
                    Exit While
                End If
                ' Cells are placed by field name, not by column order. Any field without a case
                ' below, such as VideoFrameNumber or Position_To, is skipped as a cell of its own.
                For Each Fld In rs.Fields
                    sFormat = sFormatLeft
                    boolSkip = False
                    Select Case Fld.Name
                        Case "Footage"
                            rec.X = CSng(columnX(1))
                            rec.Width = CSng(width(1))

                            ' A footage of 12.5 prints as "12.5" when imperial and as "12.50"
                            ' otherwise, right-aligned through sFormatTrunk.
                            If mIsImperial Then
                                ts = CSng(Fld.Value).ToString("0.0")
                            Else
                                ts = CSng(Fld.Value).ToString("0.00")
                            End If
                            sFormat = sFormatTrunk

                        Case "Component"
                            rec.X = CSng(columnX(2))
                            rec.Width = CSng(width(2))
                            ts = CStr(AlternateValue("Component", Fld.Value.ToString))

                        Case "ConditionCode"
                            rec.X = CSng(columnX(3))
                            rec.Width = CSng(width(3))

                        Case "Continuous"
                            rec.X = CSng(columnX(4))
                            rec.Width = CSng(width(4))

                        Case "Dimension1"
                            rec.X = CSng(columnX(5))
                            rec.Width = CSng(width(5))
                            ' The unit suffix is added only when a value is present. An empty or
                            ' null value leaves ts empty, so the generic conversion below prints
                            ' nothing.
                            If Fld.Value.ToString.Length > 0 Then
                                ts = Fld.Value.ToString & MeasurementUnits("Dimension1")
                            End If

                        Case "Dimension2"
                            rec.X = CSng(columnX(6))
                            rec.Width = CSng(width(6))
                            If Fld.Value.ToString.Length > 0 Then
                                ts = Fld.Value.ToString & MeasurementUnits("Dimension2")
                            End If

                        Case "Percentage"
                            rec.X = CSng(columnX(7))
                            rec.Width = CSng(width(7))
                            If Fld.Value.ToString.Length > 0 Then
                                ts = Fld.Value.ToString & "%"
                            End If

                        Case "Joint_Number"
                            rec.X = CSng(columnX(8))
                            rec.Width = CSng(width(8))

                        Case "Step"
                            rec.X = CSng(columnX(9))
                            rec.Width = CSng(width(9))

                        Case "Position_From"
                            rec.X = CSng(columnX(10))
                            rec.Width = CSng(width(10))
                            ' With From 3 and To 9 this gives "03 to 09"; an empty Position_To
                            ' gives just "03". Position_To is printed only here.
                            If Not IsDBNull(Fld.Value) Then
                                ts = Fld.Value.ToString.PadLeft(2, "0"c)
                                If rs.Fields("Position_To").Value.ToString.Length > 0 Then
                                    ts = ts & " to " & rs.Fields("Position_To").Value.ToString.PadLeft(2, "0"c)
                                End If
                            End If

                        Case "Comment"
                            rec.X = CSng(columnX(11))
                            rec.Width = CSng(width(11))
                            sFormat = sFormatComment
                        Case Else
                            '-- no room available on the output
                            boolSkip = True
                    End Select
                    If Not boolSkip Then
                        ' Shading is filled cell by cell, so only the drawn columns get gray.
                        If boolAlternate Then
                            gC1PDF.FillRectangle(Brushes.LightGray, rec)
                        End If
                        ' An empty ts means no case above formatted the value. A Boolean Step
                        ' prints "S" or a blank, any other Boolean prints True or False, and
                        ' everything else uses ToString, which is empty for a null.
                        If ts = "" Then
                            If Fld.Type = ADODB.DataTypeEnum.adBoolean Then
                                If Fld.Name = "Step" Then
                                    If CBool(Fld.Value) Then
                                        ts = "S"
                                    Else
                                        ts = ""
                                    End If
                                Else
                                    ts = CBool(Fld.Value).ToString
                                End If
                            Else
                                ts = Fld.Value.ToString
                            End If
                        End If
                        gC1PDF.DrawString(ts, fnt, Brushes.Black, rec, sFormat)
                        ' Resetting ts matters because the fallback above treats an empty ts as
                        ' "not yet formatted" for the next field.
                        ts = ""
                    End If
                Next Fld
                boolAlternate = Not boolAlternate
                rs.MoveNext()
            End While
        Catch ex As Exception
            ' The message includes the SQL text. Afterwards the method still closes the recordset
            ' and disposes its fonts and formats.
            MessageBox.Show("Error Opening Incidents" & vbCrLf & sql & vbCrLf & ex.Message, "Data Access Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' The state bit is tested because a failed Open leaves the recordset closed, and Close
            ' would then fail.
            If (rs.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then
                rs.Close()
            End If
        End Try
        fntHeader.Dispose()
        fnt.Dispose()
        sFormatCenter.Dispose()
        sFormatLeft.Dispose()
        sFormatRight.Dispose()
        sFormatTrunk.Dispose()
        sFormatComment.Dispose()
    End Sub


    Private Sub Page3RenderPDF()

        Dim sFormat As StringFormat = New StringFormat
        Dim rec As Rectangle
        Dim rec2 As Rectangle

        ' A new page is started only when the document already has more than one page; otherwise
        ' this section draws on the current page.
        If gC1PDF.Pages.Count > 1 Then
            gC1PDF.NewPage()
        End If

        rec = New Rectangle
        rec.Width = CInt(mPrintRect.Width)
        ' The pipe-connections box is 160 points high, and the incidents box is 546 high, starting
        ' 12 below it.
        rec.Height = 160
        rec.X = CInt(mPrintRect.X)
        rec.Y = CInt(mPrintRect.Y)

        rec2 = New Rectangle
        rec2.Width = CInt(mPrintRect.Width)
        rec2.Height = 546
        rec2.X = CInt(mPrintRect.X)
        rec2.Y = rec.Bottom + 12

        FrameDrawPDF("Pipe Connections", rec)
        DrawInfoPipeConnections(rec)

        FrameDrawPDF("Incidents", rec2)
        DrawInfoIncidents(rec2)
        FooterDraw(3)
        sFormat.Dispose()
    End Sub

    ''' <summary>
    ''' The comparison used by fileList.Sort puts null or empty names first, then paths that do not
    ''' exist, then existing files by creation time, oldest first. For two existing files created a
    ''' second apart, the older one compares as -1; equal times return 0.
    ''' </summary>
    Private Function SnapshotSort(ByVal x As String, ByVal y As String) As Integer
        If (String.IsNullOrEmpty(x) And String.IsNullOrEmpty(y)) Then
            Return 0
        End If

        If (String.IsNullOrEmpty(x) And Not String.IsNullOrEmpty(y)) Then
            Return -1
        End If

        If (Not String.IsNullOrEmpty(x) And String.IsNullOrEmpty(y)) Then
            Return 1
        End If

        ' Existence is settled before creation times are read, so GetCreationTime is compared only
        ' when both files exist.
        If (Not File.Exists(x) And Not File.Exists(y)) Then
            Return 0
        End If

        If (File.Exists(x) And Not File.Exists(y)) Then
            Return 1
        End If

        If (Not File.Exists(x) And File.Exists(y)) Then
            Return -1
        End If

        If (File.GetCreationTime(x).Ticks > File.GetCreationTime(y).Ticks) Then
            Return 1
        End If

        If (File.GetCreationTime(x).Ticks < File.GetCreationTime(y).Ticks) Then
            Return -1
        End If

        Return 0
    End Function

    Private Sub PageSnapshotsRenderPDF()
        Dim fileList As List(Of String)
        Dim rec As RectangleF
        Dim vidFile As String = ""
        Dim folder As String

        folder = ""

        Dim p As System.Drawing.PointF = mPrintRect.Location

        Dim s As System.Drawing.SizeF = New Drawing.SizeF(mPrintRect.Width, 718.0F)
        rec = New RectangleF(p, s)

        '-- Snapshots
        If Not IsDBNull(mrsInspection.Fields("Video_File").Value) Then
            vidFile = mrsInspection.Fields("Video_File").Value.ToString()
        End If

        If String.IsNullOrEmpty(vidFile) Then
            Return
        End If

        If vidFile.ToUpper() = "NOVIDEO" Then
            Return
        End If

        ' A relative video path is resolved against the folder of the connection's Data Source
        ' value.
        If Not Path.IsPathRooted(vidFile) Then
            vidFile = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(CStr(CType(mrsInspection.ActiveConnection, ADODB.Connection).Properties("Data Source").Value)), vidFile))
        End If

        If Not Directory.Exists(Path.GetDirectoryName(vidFile)) Then
            Return
        End If

        folder = Path.GetDirectoryName(vidFile)

        ' Only .bmp and .jpg files directly in the video file's folder are gathered. The two lists
        ' are joined and then sorted together.
        fileList = New List(Of String)(Directory.GetFiles(folder, "*.bmp", SearchOption.TopDirectoryOnly))
        fileList.AddRange(Directory.GetFiles(folder, "*.jpg", SearchOption.TopDirectoryOnly))

        If (fileList.Count <= 0) Then
            Return
        End If

        fileList.Sort(AddressOf SnapshotSort)

        ' One page is drawn for each group of six images. For example, 13 files give z = 0, 1 and
        ' 2, holding 6, 6 and 1 pictures.
        For z As Integer = 0 To (fileList.Count - 1) \ 6
            If gC1PDF.Pages.Count > 1 Then
                gC1PDF.NewPage()
            End If

            FrameDrawPDF("Snapshots", rec)

            Dim pictures As List(Of String)
            pictures = New List(Of String)

            ' When y runs past the end of the list, the out-of-range exception ends the last,
            ' partial group.
            For y As Integer = (z * 6) To (z * 6) + 5
                Try
                    pictures.Add(fileList(y))
                Catch ex As Exception
                    Exit For
                End Try
            Next

            DrawSnapshots(rec, pictures.ToArray())

            ' Snapshot pages carry footer numbers from 4 upward.
            FooterDraw(4 + z)
        Next

    End Sub

    ''' <summary>
    ''' The footer rectangle starts 12 points above the print area's bottom and is 24 high, so it
    ''' straddles that edge. FooterOverlay uses the same rectangle for its right-aligned page count,
    ''' so both texts share one line.
    ''' </summary>
    Private Sub FooterDraw(ByVal Page As Long)
        Dim fnt As Font

        fnt = New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)

        Dim sFormat As StringFormat = New StringFormat
        Dim recFooter As RectangleF = New RectangleF
        recFooter.Width = mPrintRect.Width
        recFooter.Y = mPrintRect.Bottom - 12
        recFooter.Height = 24
        recFooter.X = mPrintRect.X

        Dim safeName As String
        ' safeName is mUniqueName with one fixed character sequence replaced by a colon before
        ' printing.
        safeName = mUniqueName.Replace("˸˸˸˸˸：", ":")
        sFormat.Alignment = StringAlignment.Near
        gC1PDF.DrawString("MACP Inspection: " & safeName, fnt, Brushes.Black, recFooter, sFormat)
        fnt.Dispose()
        sFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Every existing page is revisited, so Pages.Count is the final total only if this runs after
    ''' all pages are rendered. CurrentPage is zero-based, which is why it is set to I - 1.
    ''' </summary>
    Private Sub FooterOverlay()

        Dim fnt As Font

        Dim I As Integer

        fnt = New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)

        Dim sFormat As StringFormat = New StringFormat
        Dim recFooter As RectangleF = New RectangleF

        recFooter.Width = mPrintRect.Width
        recFooter.Y = mPrintRect.Bottom - 12
        recFooter.Height = 24
        recFooter.X = mPrintRect.X

        sFormat.Alignment = StringAlignment.Far

        For I = 1 To gC1PDF.Pages.Count
            gC1PDF.CurrentPage = I - 1
            gC1PDF.DrawString("Page " & I & " of " & gC1PDF.Pages.Count, fnt, Brushes.Black, recFooter, sFormat)
        Next
        fnt.Dispose()
        sFormat.Dispose()

    End Sub

    Private Sub PageUnderConstructionRenderPDF()
        Dim recText As RectangleF
        Dim fnt12 As Font
        Dim fnt08 As Font
        Dim rec As Rectangle

        rec = New Rectangle()
        ' The notice frame takes the top third of the print area less 12 points, and is 12 points
        ' narrower than the print area.
        rec.Height = CInt((mPrintRect.Height * (1 / 3)) - 12)
        rec.Width = CInt(mPrintRect.Width - 12)
        Dim sFormat As StringFormat
        Dim sText As String
        rec.Location = New Point(CInt(mPrintRect.Left), CInt(mPrintRect.Top))

        FrameDrawPDF("Notice", rec)

        sFormat = New StringFormat
        fnt12 = New Font("Arial", 12)
        fnt08 = New Font("Arial", 8)

        sFormat.LineAlignment = StringAlignment.Near
        sFormat.Alignment = StringAlignment.Center

        recText.Width = rec.Width
        recText.Height = rec.Height - 12

        recText.X = rec.X
        ' The headline sits 24 points below the print area's top, and the second line starts 16
        ' points above the frame's bottom. Both are centered across the frame's width.
        recText.Y = mPrintRect.Top + 24
        sText = "This NASSCO-Certified application is designed to manage MACP inspection data electronically."
        gC1PDF.DrawString(sText, fnt12, Brushes.Black, recText, sFormat)

        recText.Y = rec.Bottom - 16
        sText = "The NASSCO-designed MACP INSPECTION FORM is available for "
        sText &= "inspections coded manually with pen and paper."
        gC1PDF.DrawString(sText, fnt08, Brushes.Black, recText, sFormat)
        sFormat.Dispose()
        fnt12.Dispose()
        fnt08.Dispose()

    End Sub

End Class
