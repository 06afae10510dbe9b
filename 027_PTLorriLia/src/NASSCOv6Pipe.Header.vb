' Draws the header section of a pipe inspection report onto the shared C1PDF document and keeps
' track of the vertical position where the next content goes. PDFRenderHeader runs the sequence:
' StaticDraw first, because it sets mHeaderBottom, which places the tables; then the title, the
' project, inspection and asset tables, the top sketch, and an optional grading table. It leaves
' mCurrentY just below the header for the detail rows. CommonAppDataM finds template files under
' the common application data folder, preferring the newest versioned subfolder.
' DetailColumnHeaders draws one row of column captions and advances mCurrentY past it.
' DrawDimension and CameraDirImage are drawing helpers that share mPrintRect and the C1PDF
' document.
Imports C1.C1Pdf

Partial Friend Module NASSCOv6Pipe

    ''' <summary>
    ''' Draws one header row of seven captions, widths taken from mColWidth(1) to mColWidth(7), at
    ''' mCurrentY and indented from the left print edge. The caption set depends on mbWSA, and in
    ''' non-metric mode the first caption shows feet instead of meters.
    ''' </summary>
    Private Sub DetailColumnHeaders(ByVal Indent As Integer, ByVal style As String)
        Dim fnt As New Font("Calibri", 9)
        Dim rct As New RectangleF
        rct.Height = 16
        rct.Width = mColWidth(1)
        rct.X = mPrintRect.Left + Indent
        rct.Y = mCurrentY

        ' Slots 1 to 7 hold the captions; slot 0 and slots 8 to 9 are never assigned.
        Dim i(9) As String
        If Not mbWSA Then
            If mbMetric Then
                i(1) = "Meters"
            Else
                i(1) = "Feet"
            End If

            i(2) = "Code"
            i(3) = "Clock"
            i(4) = "Length"
            i(5) = "Value"
            i(6) = "Description"
            i(7) = "Comment"

            rct.Width = mColWidth(1)
            DrawCell(i(1), rct, msfR, style, Color.Black)
            rct.Width = mColWidth(2)
            DrawCell("Code", rct, msfC, style, Color.Black)
            rct.Width = mColWidth(3)
            DrawCell("Clock", rct, msfC, style, Color.Black)

            rct.Width = mColWidth(4)
            DrawCell("Length", rct, msfR, style, Color.Black)

            rct.Width = mColWidth(5)
            DrawCell("Value", rct, msfC, style, Color.Black)
            rct.Width = mColWidth(6)
            DrawCell("Description", rct, msfL, style, Color.Black)
            rct.Width = mColWidth(7)
            ' mColWidthComment is only updated on this branch; the mbWSA branch leaves its earlier
            ' value unchanged.
            mColWidthComment = mColWidth(7)
            DrawCell("Comment", rct, msfL, style, Color.Black)
        Else
            ' Under mbWSA the first column is always "Meters", whatever mbMetric says, and the
            ' quantification and score columns replace length and value.
            i(1) = "Meters"
            i(2) = "Code⁺"
            i(3) = "Quantifications"
            i(4) = "Clock"
            i(5) = "Score"
            i(6) = "Description"
            i(7) = "Comment"

            rct.Width = mColWidth(1)
            DrawCell(i(1), rct, msfR, style, Color.Black)
            rct.Width = mColWidth(2)
            DrawCell(i(2), rct, msfC, style, Color.Black)
            rct.Width = mColWidth(3)
            DrawCell(i(3), rct, msfC, style, Color.Black)
            rct.Width = mColWidth(4)
            DrawCell(i(4), rct, msfC, style, Color.Black)
            rct.Width = mColWidth(5)
            DrawCell(i(5), rct, msfC, style, Color.Black)
            rct.Width = mColWidth(6)
            DrawCell(i(6), rct, msfL, style, Color.Black)
            rct.Width = mColWidth(7)
            DrawCell(i(7), rct, msfL, style, Color.Black)
        End If

        ' The test is case-sensitive, so only a style string containing lowercase "header" gets
        ' the full-width rule under the row.
        If style.Contains("header") Then
            C1PDF.DrawLine(New Pen(Brushes.Black, 0), New Point(CInt(mPrintRect.Left + Indent), CInt(rct.Bottom)),
                       New Point(CInt(mPrintRect.Right), CInt(rct.Bottom)))
        End If

        ' The row is 16 high, so mCurrentY moves down 17: the row plus one point of spacing.
        mCurrentY = CInt(mCurrentY + rct.Height + 1)
    End Sub
    ''' <summary>
    ''' Centres the title across the print width, 12 below the top, at 22 pt. The title is first
    ''' drawn in WhiteSmoke and then in black shifted 0.75 right and down, which gives a faint
    ''' offset edge. Demo and support notices are added depending on those module flags.
    ''' </summary>
    Private Sub TitleDraw(ByVal title As String)
        Dim fnt As Font
        Dim fname As String = "Calibri"
        Dim bigfont, f As Font
        Dim rct As New RectangleF
        Dim strFormat As New StringFormat
        strFormat.Alignment = StringAlignment.Center
        strFormat.LineAlignment = StringAlignment.Center
        fnt = New Font(fname, 22)
        Dim s As String

        ' The row height comes from measuring one character, so it fits a single line of 22 pt
        ' text.
        rct.Height = C1PDF.MeasureString("X", fnt).Height
        rct.Y = mPrintRect.Y + 12
        rct.X = mPrintRect.X
        rct.Width = mPrintRect.Width
        C1PDF.DrawString(title, fnt, Brushes.WhiteSmoke, rct, strFormat)
        rct.X = CType(rct.Left + 0.75, Single)
        rct.Y = CType(rct.Top + 0.75, Single)
        f = New Font("Calibri", 8, FontStyle.Regular, GraphicsUnit.Point)
        bigfont = New Font("Segoe UI", 32, FontStyle.Bold, GraphicsUnit.Point)
        C1PDF.DrawString(title, fnt, Brushes.Black, rct, strFormat)
        Dim r As New RectangleF

        If DemoMode Then
            s = "For non-production, demonstration use only."
            r.Height = C1PDF.MeasureString("X", f).Height
            r.X = mPrintRect.Left
            r.Width = mPrintRect.Width
            ' The demo notice sits directly under the shifted title rectangle, in red 8 pt.
            r.Y = rct.Bottom
            C1PDF.DrawString(s, f, Brushes.Red, r, strFormat)
        End If
        If SupportMode Then
            s = "licensed only for" & vbCrLf & "support & testing"
            ' The support notice fills and is centred in the whole print rectangle, so it overlays
            ' the page behind the other header content.
            C1PDF.DrawString(s, bigfont, Brushes.OrangeRed, mPrintRect, strFormat)
        End If
        fnt.Dispose()
        f.Dispose()
        bigfont.Dispose()
    End Sub

    ''' <summary>
    ''' With no filename, returns the application's folder under common application data. Otherwise
    ''' it returns that folder joined with filename, or, when getLatest is set, the copy found in
    ''' the newest versioned subfolder. It searches all subdirectories for files with that name.
    ''' </summary>
    Private Function CommonAppDataM(Optional ByVal filename As String = "", Optional ByVal getLatest As Boolean = False) As String
        Dim dLatest As Single
        Dim CommonAppData As String = ""
        Dim s As String
        Dim latestPath As String = Nothing
        Dim d As Single
        Dim vLatest As New Version("0.0.0.0")
        CommonAppData = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Global.My.Application.Info.Title)
        If filename.Length = 0 Then Return CommonAppData
        ' Forward slashes are turned into backslashes so a relative subpath combines correctly and
        ' can serve as a GetFiles search pattern.
        filename = filename.Replace("/", "\")
        s = System.IO.Path.Combine(CommonAppData, filename)
        If getLatest Then
            Dim vCur As Version
            ' DirectoryInfo.GetFiles throws if the application's common data folder does not exist
            ' yet.
            Dim files As New System.IO.DirectoryInfo(CommonAppData)
            For Each dFile As System.IO.FileInfo In files.GetFiles(filename, System.IO.SearchOption.AllDirectories)
                d = 0.0F : vCur = Nothing
                If dFile.Directory.Name.ToLower.StartsWith("v") Then
                    ' Every "v" and "V" is removed from the folder name. Names that are plain
                    ' numbers, such as "v1.00" giving 1, go the numeric way; dotted names, such as
                    ' "v2.0.1", go through Version.TryParse.
                    Dim tmp As String = dFile.Directory.Name.Replace("v", "")
                    tmp = tmp.Replace("V", "")
                    If IsNumeric(tmp) Then
                        d = CSng(tmp)
                        If d > dLatest Then
                            ' A numeric folder only wins while no dotted version has been found.
                            ' With folders v1.00 and v2.0.1, v2.0.1 is chosen in either scan
                            ' order: if v1.00 comes first it is overwritten, and if it comes
                            ' second it is ignored.
                            If vLatest = New Version(0, 0, 0, 0) Then
                                dLatest = d
                                latestPath = dFile.FullName
                            End If
                        End If

                    ElseIf Version.TryParse(tmp, vCur) AndAlso vCur > vLatest Then
                        vLatest = vCur
                        latestPath = dFile.FullName
                    End If
                End If
            Next

            ' Neither form matched, so the result is the "v1.00" subfolder path. An existing copy
            ' at the root of the data folder, or else in the install folder, is moved there. If no
            ' copy exists, the returned path still points to a file that is not there.
            If dLatest = 0.0F And vLatest = New Version(0, 0, 0, 0) Then
                '   this is the original from version 1, so move it into a standard folder in the common app data folder and return the path for that
                Dim dfltDir As String = System.IO.Path.Combine(CommonAppData, "v1.00")
                latestPath = System.IO.Path.Combine(dfltDir, filename)
                If System.IO.File.Exists(s) Then
                    If Not System.IO.Directory.Exists(dfltDir) Then
                        System.IO.Directory.CreateDirectory(dfltDir)
                    End If
                    '   move the file into a default folder in the common app data folder
                    System.IO.File.Move(s, latestPath)
                Else
                    '   so there is no file in the common app data folder, is yet maybe one is in the designated root of the Startup Path, aka the application install directory
                    s = System.IO.Path.Combine(Global.My.Application.Info.DirectoryPath, filename)
                    If System.IO.File.Exists(s) Then
                        '   so it exists in the application directory, so move it
                        If Not System.IO.Directory.Exists(dfltDir) Then
                            System.IO.Directory.CreateDirectory(dfltDir)
                        End If
                        '   move the file into a default folder in the common app data folder
                        System.IO.File.Move(s, latestPath)
                    End If
                End If
            End If

            Return latestPath
        Else
            Return s
        End If
    End Function

    ''' <summary>
    ''' Fills two corner blocks at the top of the page. The left block is 36 high and the right
    ''' block 54 high, each a third of the print width wide. A flag chooses whether each block shows
    ''' an image file or an RTF file.
    ''' </summary>
    Private Sub StaticDraw(ByVal block1isImage As Boolean, ByVal block2isImage As Boolean)
        '   allow for   a six line by 45 character block to display the proper template text from RTF files or as an image
        Dim fb() As Byte
        Dim s() As String = New String(3) {}
        ' Each of the four template paths is taken from the newest versioned folder, so the moves
        ' done in CommonAppDataM can happen here.
        s(0) = CommonAppDataM("ReportImage1", True)
        s(1) = CommonAppDataM("ReportImage2", True)
        s(2) = CommonAppDataM("ReportText1.rtf", True)
        s(3) = CommonAppDataM("ReportText2.rtf", True)

        Dim imBlock1, imBlock2 As Image
        Dim B As System.IO.MemoryStream
        Dim r As New RectangleF
        r.Height = 36
        r.Width = mPrintRect.Width / 3
        r.Y = mPrintRect.Top
        r.X = mPrintRect.Left

        Dim rc2 As RectangleF = r
        rc2.Height = 54
        rc2.X = mPrintRect.Right - rc2.Width
        ' The header bottom follows the taller right block: top + 54 + 8. It is set before
        ' anything is drawn, so PDFRenderHeader gets it even when no template file exists.
        mHeaderBottom = CInt(rc2.Bottom + 8)
        Dim txtBlock1, txtBlock2 As String
        If block1isImage And System.IO.File.Exists(s(0)) Then
            ' The file is copied into a MemoryStream, so the file handle is closed before
            ' Image.FromStream reads from the copy.
            Using fs As New System.IO.FileStream(s(0), IO.FileMode.Open)
                ReDim fb(CInt(fs.Length))
                fs.Read(fb, 0, CInt(fs.Length))
                B = New System.IO.MemoryStream()
                B.Write(fb, 0, fb.Length)
                B.Position = 0
                fs.Close()
            End Using

            imBlock1 = Image.FromStream(B)
            ' Scale mode fits the image inside the block rectangle, aligned to the top left.
            C1PDF.DrawImage(imBlock1, r, ContentAlignment.TopLeft, ImageSizeModeEnum.Scale)
            imBlock1.Dispose()
            B.Dispose()
            imBlock1 = Nothing
        End If
        If block2isImage And System.IO.File.Exists(s(1)) Then
            Using fs As New System.IO.FileStream(s(1), IO.FileMode.Open)
                ReDim fb(CInt(fs.Length))
                fs.Read(fb, 0, CInt(fs.Length))
                B = New System.IO.MemoryStream()
                B.Write(fb, 0, fb.Length)
                B.Position = 0
                fs.Close()
            End Using

            imBlock2 = Image.FromStream(B)
            C1PDF.DrawImage(imBlock2, rc2, ContentAlignment.TopLeft, ImageSizeModeEnum.Scale)
            imBlock2.Dispose()
            B.Dispose()
            imBlock2 = Nothing
        End If

        If Not block1isImage And System.IO.File.Exists(s(2)) Then
            txtBlock1 = System.IO.File.ReadAllText(s(2))
            ' Left RTF text gets two thirds of the page width, so it can run under the right
            ' block's column. The right block keeps its one-third width.
            r.Width = mPrintRect.Width * 2 / 3
            C1PDF.DrawStringRtf(txtBlock1, Nothing, Nothing, r)
        End If
        If Not block2isImage And System.IO.File.Exists(s(3)) Then
            txtBlock2 = System.IO.File.ReadAllText(s(3))
            C1PDF.DrawStringRtf(txtBlock2, Nothing, Nothing, rc2)
        End If
    End Sub
    ''' <summary>
    ''' Produces the whole first-page header and sets mCurrentY for what follows. It may also render
    ''' the observations immediately, depending on the inspection table's columns.
    ''' </summary>
    Private Sub PDFRenderHeader()
        Dim tblHeader As New Rectangle
        StaticDraw(mBlock1IsImage, mBlock2IsImage)
        If mInspectionType = InspectionType.itLateral Then
            ' For lateral inspections, a non-empty auxiliary inspection folder selects the inline
            ' lateral title.
            If mInspectionFolderAux Is Nothing Then
                TitleDraw("Lateral Inspection Report")
            Else
                TitleDraw("Inline Lateral")
            End If
        Else
            TitleDraw("Pipeline Inspection Report")
        End If
        tblHeader.Height = 420
        ' Two columns with a 12-point gutter. Asset info takes the left column; project info (122
        ' high) and inspection info (420 − 134 = 286 high) stack in the right column.
        tblHeader.Width = CInt((mPrintRect.Width - 12) / 2)
        tblHeader.Location = New Point(CInt(mPrintRect.Left), mHeaderBottom)

        '-----Inspection information defined by table ----------
        Dim rct1 As New RectangleF     'rectangle for project info
        rct1.Width = tblHeader.Width
        rct1.Height = 122
        rct1.X = tblHeader.Right + 12
        rct1.Y = tblHeader.Y

        Dim rct2 As New RectangleF     'rectangle for inspection info
        rct2.Width = tblHeader.Width
        rct2.Height = tblHeader.Height - (rct1.Height + 12)
        rct2.X = rct1.X
        rct2.Y = rct1.Bottom + 12


        Dim rctTopSketch As New Rectangle     'rectangle for top sketch
        rctTopSketch.Width = CInt(mPrintRect.Width)
        rctTopSketch.Height = 140
        rctTopSketch.X = tblHeader.X

        DrawProjectInfo(rct1)
        rct2.Y = rct1.Bottom + 12
        DrawInspectionInfo(rct2)
        ' The asset table's height is reset to reach the bottom of the inspection box, so both
        ' columns end level.
        tblHeader.Height = CInt(rct2.Bottom) - tblHeader.Top
        DrawAssetInfo(tblHeader)

        ' The sketch spans the full print width, 140 high, 12 below the tables; lateral
        ' inspections use the lateral sketch.
        rctTopSketch.Y = tblHeader.Bottom + 12
        If mInspectionType = InspectionType.itLateral Then
            DrawTopSketchLateral(rctTopSketch)
        Else
            DrawTopSketch(rctTopSketch)
        End If
        If mbWSA Then
            Dim r As New RectangleF
            r.Width = mPrintRect.Width
            r.Height = 75
            r.X = tblHeader.X
            r.Y = rctTopSketch.Bottom + 12
            ' The grading table is 75 high, 12 below the sketch; the mCurrentY step below matches
            ' these numbers.
            DrawGradingInfo(r)

        End If
        ' Detail rows start 12 below the sketch, or 12 below the grading table when it is drawn.
        mCurrentY = rctTopSketch.Bottom + 12
        If mbWSA Then mCurrentY += 75 + 12

        ' Observations are rendered here only when the inspection table has neither a
        ' Certificate_Number nor a Start_Node column.
        If Not mInspectionRow.Table.Columns.Contains("Certificate_Number") AndAlso Not mInspectionRow.Table.Columns.Contains("Start_Node") Then
            PDFRenderObservations(False)
        End If
    End Sub

    ''' <summary>
    ''' Draws a dimension: two extension lines from the measured points, a dimension line with an
    ''' arrow at each end, and the label text centred on it. A white band behind the label breaks
    ''' the line. offset is how far from the points the dimension line lies, and the extension lines
    ''' reach 4 farther.
    ''' </summary>
    Private Sub DrawDimension(ByVal pt1 As PointF, ByVal pt2 As PointF, ByVal measurement As String, ByVal offset As Single, ByVal bNormalDir As Boolean, ByVal bVertical As Boolean, ByVal fntDim As Font)

        Dim pen As New Pen(Brushes.Black, 0)
        Dim ptc11 As New PointF
        Dim ptc12 As New PointF
        Dim ptc21 As New PointF
        Dim ptc22 As New PointF

        If bVertical Then     'vertical dimension
            ptc11.Y = pt1.Y
            ptc12.Y = pt2.Y

            ptc21.Y = pt1.Y
            ptc22.Y = pt2.Y

            If bNormalDir Then        'dimension right of line
                ' For a vertical dimension, the line is placed beyond whichever point lies farther
                ' in the chosen direction, so both extension lines clear the feature.
                If pt1.X >= pt2.X Then
                    ptc21.X = pt1.X + offset
                    ptc11.X = pt1.X + offset + 4
                Else
                    ptc21.X = pt2.X + offset
                    ptc11.X = pt2.X + offset + 4
                End If

            Else                   'dimension left of line
                If pt1.X <= pt2.X Then
                    ptc21.X = pt1.X - offset
                    ptc11.X = pt1.X - offset - 4
                Else
                    ptc21.X = pt2.X - offset
                    ptc11.X = pt2.X - offset - 4
                End If

            End If


            ptc12.X = ptc11.X
            ptc22.X = ptc21.X


        Else    'horizontal dimension
            ptc11.X = pt1.X
            ptc12.X = pt2.X

            ptc21.X = pt1.X
            ptc22.X = pt2.X

            If bNormalDir Then        'dimension up of line
                ' Example: pt1.Y = 100, pt2.Y = 90, offset 10 gives a dimension line at Y 110,
                ' with extension lines from each point down to Y 114.
                If pt1.Y >= pt2.Y Then
                    ptc21.Y = pt1.Y + offset
                    ptc11.Y = pt1.Y + offset + 4
                Else
                    ptc21.Y = pt2.Y + offset
                    ptc11.Y = pt2.Y + offset + 4
                End If

            Else                   'dimension down of line
                ' In this direction the position is taken from pt1 only, whatever pt2.Y is.
                ptc21.Y = pt1.Y - offset
                ptc11.Y = pt1.Y - offset - 4
            End If

            ptc12.Y = ptc11.Y
            ptc22.Y = ptc21.Y
        End If

        C1PDF.DrawLine(pen, pt1, ptc11)
        C1PDF.DrawLine(pen, pt2, ptc12)
        C1PDF.DrawLine(pen, ptc21, ptc22)

        Dim rct As New RectangleF
        rct.Size = C1PDF.MeasureString(measurement, fntDim)

        If bVertical Then
            ' Arrows are drawn at the dimension line ends; vertical dimensions use "U" at pt1's
            ' end and "D" at pt2's end.
            DrawArrow(ptc21.X, ptc21.Y, "U", Brushes.Black)
            DrawArrow(ptc22.X, ptc22.Y, "D", Brushes.Black)
        Else
            DrawArrow(ptc21.X, ptc21.Y, "L", Brushes.Black)
            DrawArrow(ptc22.X, ptc22.Y, "R", Brushes.Black)
        End If

        Dim rctBG As New RectangleF
        If bVertical Then
            rct.X = ptc21.X - rct.Width / 2
            rct.Y = pt1.Y + (pt2.Y - pt1.Y) / 2 - rct.Height / 2
            rctBG.Width = 6
            rctBG.Height = rct.Height
            rctBG.X = ptc21.X - rctBG.Width / 2
            rctBG.Y = rct.Top
        Else
            ' If the span minus 22 is narrower than the label, the label goes 4 below the line;
            ' otherwise it is centred vertically on it. A span of 50 with a 30-wide label gives 28
            ' < 30, so it goes below.
            If (System.Math.Abs(pt2.X - pt1.X) - 22) < rct.Width Then
                rct.Y = ptc21.Y + 4
            Else
                rct.Y = ptc21.Y - rct.Height / 2
            End If

            rct.X = pt1.X + (pt2.X - pt1.X) / 2 - rct.Width / 2
            rctBG.Height = 6
            rctBG.Width = rct.Width
            rctBG.Y = rct.Y + rct.Height / 2 - rctBG.Height / 2
            rctBG.X = rct.Left
        End If

        ' The band is only 6 thick, so it masks the line where the label crosses it without hiding
        ' neighbouring drawing.
        C1PDF.FillRectangle(Brushes.White, rctBG)

        C1PDF.DrawString(measurement, fntDim, Brushes.Black, rct)

    End Sub
    '   camera direction image

    Private Function CameraDirImage() As Image
        ' The hex text in videoimage is turned into bytes, and the bitmap is read from them. The
        ' stream is left open because a Bitmap built from a stream needs that stream for the
        ' image's lifetime.
        Dim b() As Byte = ReadBytesBack(videoimage)
        Dim S As New System.IO.MemoryStream(b)
        Return New Bitmap(S)
    End Function
    ''' <summary>
    ''' Reads a string of two-digit hexadecimal pairs into bytes, one byte per pair; for example
    ''' "0AFF" gives 10 and 255. The input is expected to have an even length.
    ''' </summary>
    Private Function ReadBytesBack(data As String) As Byte()
        Dim b(CInt(data.Length / 2) - 1) As Byte
        For i As Integer = 0 To data.Length - 1 Step 2
            b(CInt(i / 2)) = Convert.ToByte(data.Substring(i, 2), 16)
        Next

        Return b

    End Function

End Module
