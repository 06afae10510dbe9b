' Draws parts of an inspection report into one shared C1PdfDocument and reads the inspection's
' data from a read-only SQLite file. PDFInitialize creates that document, loads the private font,
' sets the print rectangle and string formats, and picks the inspection name, so it has to run
' after mInspectionRow and mDBPath are set and before anything that draws. The top-view routines
' turn observation distances from ObsGrid into page positions using mTopViewPipeProperties;
' DrawScales draws a labelled chart grid; FooterOverlay stamps every page that exists at the
' moment it is called. GetIncData and GetDataSQLite query the database, and SnapshotList lists
' image files from an inspection folder.
Imports System.IO
Imports System.Windows.Forms
Imports System.Data
Imports OleDb
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports C1.C1Pdf
Imports System.Globalization

Module NASSCOv6Pipe
    Private mInspectionRow As DataRow 'current inspection's DataTable row containing inspection-specific information
    ''' <summary>
    ''' Path of the SQLite database file, which GetIncData and GetDataSQLite open read-only. Its
    ''' file name is also the fallback inspection name in PDFInitialize.
    ''' </summary>
    Private mDBPath As String

    ''' <summary>
    ''' Printable area in PDF points, set in PDFInitialize. FooterOverlay anchors the footer band to
    ''' its bottom edge.
    ''' </summary>
    Private mPrintRect As RectangleF

    ''' <summary>
    ''' Chooses meters or feet in the axis titles that DrawScales prints.
    ''' </summary>
    Private mbMetric As Boolean
    ''' <summary>
    ''' msfC, msfR and msfL are built once in PDFInitialize as centre, right and left alignment, all
    ''' three with Near line alignment.
    ''' </summary>
    Private msfC As StringFormat
    Private msfR As StringFormat
    Private msfL As StringFormat
    ''' <summary>
    ''' Set in PDFInitialize and printed in the footer of every page.
    ''' </summary>
    Private mInspectionName As String

    ''' <summary>
    ''' The single PDF document that every drawing routine writes to; PDFInitialize replaces it with
    ''' a new empty document each time it runs.
    ''' </summary>
    Public C1PDF As C1PdfDocument
    ''' <summary>
    ''' Rows read by TopViewStructDraw, which needs Code and DisplayDistance columns; U and Clock
    ''' columns are optional and change how rows are drawn.
    ''' </summary>
    Public ObsGrid As DataGridView
    ''' <summary>
    ''' Holds the font loaded from Technical.ttf; Families(0) supplies the graph label font and the
    ''' scale fonts in DrawScales.
    ''' </summary>
    Private mFonts As PrivateFontCollection
    Private mFontGraphLabels As Font
    ''' <summary>
    ''' SnapshotList reads mInspectionFolderPrimary or mInspectionFolderAux depending on its
    ''' argument; PDFInitialize clears the aux folder.
    ''' </summary>
    Private mInspectionFolderAux As String
    Private mInspectionFolderPrimary As String
    ''' <summary>
    ''' Page geometry of the top view pipe: centre line PipeX, PipeTop and PipeBottom, Width,
    ''' EndPointRadius, LateralDiameter, PipeLengthInMM and PipeBorder. Every millimetre-to-page
    ''' conversion in the top view uses it.
    ''' </summary>
    Private mTopViewPipeProperties As PipeLine


#Region "Top View drawing"


    ''' <summary>
    ''' For each grid row it draws a manhole as a filled circle on the pipe's centre line, or a
    ''' lateral as a box beside the pipe on the side given by its clock position. After the loop it
    ''' fills the pipe section from StartDistInMM to StopDistInMM. Any exception stops drawing at
    ''' that row and shows a message box.
    ''' </summary>
    Private Sub TopViewStructDraw(StartDistInMM As Integer, StopDistInMM As Integer, Color As Color)
        'StartDistInMM is the top of the pipe joint relative to the pipe line
        'StopDistInMM is the bottom of the pipe joint relative to the pipe line

        Dim iRowStartGrid As System.Int32
        Dim rect As New RectangleF
        Dim rect2 As New RectangleF
        ' rectStruct is the bounding square of a manhole circle; rect is the lateral box.
        Dim rectStruct As New RectangleF
        Dim iLine As System.Int32
        Dim drgrid As System.Windows.Forms.DataGridViewRow

        Dim LabelHeight As Single 'need this to calculate center of text because (LabelHeight-textheight)/2 doesn't work

        Dim y As Single 'location of structure on pipe
        Dim sCode As String

        Dim StructTop As Single

        Dim bCheckClock As Boolean
        Dim LineFillColor As Color
        Dim LineBorderColor As Color
        Dim bReverse As Boolean


        'find pipe top for desired distance
        'if pipe is reversed, StartDistInMM and StopDistInMM were set 'backwards' to the correct access sump side

        rectStruct.X = mTopViewPipeProperties.PipeX - mTopViewPipeProperties.EndPointRadius
        ' The square's side is twice EndPointRadius and its X is PipeX minus the radius, so the
        ' circle is centred on the pipe. Example: PipeX 300 and radius 10 give X 290 and width 20.
        rectStruct.Width = 2 * mTopViewPipeProperties.EndPointRadius
        rectStruct.Height = rectStruct.Width

        rect2.X = rectStruct.X
        rect2.Width = rectStruct.Width
        rect2.Height = mTopViewPipeProperties.Width * 1.5

        LineFillColor = Color
        ' The border is black only when PipeBorder is set; otherwise it matches the fill and so
        ' does not show.
        LineBorderColor = System.Drawing.Color.Black
        If mTopViewPipeProperties.PipeBorder = False Then
            LineBorderColor = Color
        End If

        Try


            ' Laterals are as wide as the pipe and as tall as LateralDiameter.
            rect.Width = mTopViewPipeProperties.Width
            rect.Height = mTopViewPipeProperties.LateralDiameter

            For Each drgrid In ObsGrid.Rows
                ' Code is tested with IsManhole and IsLateral. A row that matches neither draws
                ' nothing, though its U value still sets bReverse.
                sCode = drgrid.Cells("Code").Value.ToString
                'struct
                bReverse = False
                ' A row counts as reversed only when a U column exists and its value is False.
                ' Without the column every row is drawn forward. A DBNull in U makes CBool throw,
                ' which ends the loop through the Catch.
                If ObsGrid.Columns.Contains("U") Then
                    If CBool(drgrid.Cells("U").Value) = False Then
                        bReverse = True
                    End If
                End If
                ' Maps the row's distance to a vertical page position, mirrored from the pipe
                ' bottom when bReverse is set.
                y = ObservationTopCalc(drgrid.Cells("DisplayDistance").Value, bReverse)
                If IsManhole(sCode) Then

                    ' y is rounded to an Integer and passed to MHTop, whose result is used as the
                    ' circle's top edge.
                    rectStruct.Y = MHTop(CInt(y))

                    Using brStruct As New SolidBrush(LineFillColor)
                        C1PDF.FillEllipse(brStruct, rectStruct)
                    End Using

                    Using pStruct As New Pen(LineBorderColor)
                        C1PDF.DrawEllipse(pStruct, rectStruct)
                    End Using
                End If
                If IsLateral(sCode) Then
                    ' Centres the lateral box vertically on the observation. Example: y 400 and
                    ' LateralDiameter 12 give a top of 394.
                    rect.Y = y - (mTopViewPipeProperties.LateralDiameter / 2)

                    '2.13 
                    If ObsGrid.Columns.Contains("Clock") = False Then
                        ' Without a Clock column the side of the pipe cannot be chosen, so no
                        ' lateral is drawn.
                        bCheckClock = True
                    Else
                        bCheckClock = False
                        ' Forward rows put clock 7 to 11 to the right of the pipe and clock 1 to 5
                        ' to the left; reversed rows swap the two sides. Example: PipeX 300 and
                        ' Width 40 place clock 9 at X 320, and clock 3 at 300 - 20 - 40 = 240.
                        ' Clock 12, 6 and any other value skip the box.
                        If Not bReverse Then
                            Select Case CInt(drgrid.Cells("Clock").Value)
                                Case 7 To 11
                                    rect.X = mTopViewPipeProperties.PipeX + mTopViewPipeProperties.Width / 2

                                Case 1 To 5
                                    rect.X = mTopViewPipeProperties.PipeX - mTopViewPipeProperties.Width / 2 - rect.Width
                                Case Else
                                    bCheckClock = True
                            End Select

                        Else
                            Select Case CInt(drgrid.Cells("Clock").Value)
                                Case 7 To 11
                                    rect.X = mTopViewPipeProperties.PipeX - mTopViewPipeProperties.Width / 2 - rect.Width
                                Case 1 To 5
                                    rect.X = mTopViewPipeProperties.PipeX + +mTopViewPipeProperties.Width / 2
                                Case Else
                                    bCheckClock = True
                            End Select
                        End If
                    End If
                    ' Only the top and bottom edges are stroked; both vertical sides of the box
                    ' are left without a border.
                    If bCheckClock = False Then
                        Using brStruct As New SolidBrush(LineFillColor)
                            C1PDF.FillRectangle(brStruct, rect)
                        End Using


                        Using pStruct As New Pen(LineBorderColor)
                            C1PDF.DrawLine(pStruct, rect.Location, New PointF(rect.Right, rect.Top))
                            C1PDF.DrawLine(pStruct, New PointF(rect.Left, rect.Bottom), New PointF(rect.Right, rect.Bottom))
                        End Using
                    End If

                End If


            Next

            ' bReverse still holds the value from the last row in the loop, or False if the grid
            ' was empty. When it is set, both distances are measured from the far end. Example: a
            ' length of 50000 with start 10000 and stop 12000 passes 40000 and 38000.
            If bReverse Then
                TVPipeSectionFill(mTopViewPipeProperties.PipeLengthInMM - StartDistInMM, mTopViewPipeProperties.PipeLengthInMM - StopDistInMM, Color)

            Else
                TVPipeSectionFill(StartDistInMM, StopDistInMM, Color)
            End If


        Catch ex As Exception
            ' The message names the method and includes the full exception text, stack included.
            MessageBox.Show("Error in [" & System.Reflection.MethodBase.GetCurrentMethod.Name & "]:" & ControlChars.NewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
 
    Private Sub IconsDraw()

    End Sub
 
#End Region
    ''' <summary>
    ''' Interpolates linearly between PipeTop and PipeBottom. Example: PipeTop 100, PipeBottom 700,
    ''' length 60000 and distance 15000 give pct 0.25, which returns 250 forward or 550 reversed. A
    ''' length of zero or less forces pct to 0, giving the top when forward and the bottom when
    ''' reversed.
    ''' </summary>
    Private Function ObservationTopCalc(DistanceInMM As Single, bReverse As Boolean) As Single
        Dim pct As Single
        Dim PipeHT As Single

        ' The pipe's vertical span on the page, which the fraction of its length is scaled by.
        PipeHT = mTopViewPipeProperties.PipeBottom - mTopViewPipeProperties.PipeTop

        If mTopViewPipeProperties.PipeLengthInMM > 0 Then

            pct = DistanceInMM / mTopViewPipeProperties.PipeLengthInMM
        Else
            pct = 0
        End If

        If bReverse = False Then
            '2.08 Note that other minor routines have the identical code - make sure they're updated if this changes
            Return mTopViewPipeProperties.PipeTop + pct * PipeHT
        Else
            Return mTopViewPipeProperties.PipeBottom - pct * PipeHT
        End If


    End Function

    ''' <summary>
    ''' Fills the pipe-width rectangle between two distances, always measured down from PipeTop;
    ''' callers mirror the distances for reversed pipes. Exceptions are swallowed without any
    ''' message.
    ''' </summary>
    Private Sub TVPipeSectionFill(StartDistInMM As Integer, EndDistInMM As Integer, Color As Color)
        'assumes pipe is straight!

        Dim red As Integer, green As Integer, blue As Integer
        Dim color2 As Color
        Dim i As Integer


        Dim PipeHT As Integer
        Dim section As RectangleF
        Dim bGradientFill As Boolean

        Dim br As SolidBrush
        Dim p As Pen

        Try


            ' PipeHT is an Integer here, so the page span is rounded to whole units before any
            ' scaling.
            PipeHT = mTopViewPipeProperties.PipeBottom - mTopViewPipeProperties.PipeTop

            ' The section is centred on PipeX and is exactly the pipe's width.
            section.X = mTopViewPipeProperties.PipeX - mTopViewPipeProperties.Width / 2
            section.Width = mTopViewPipeProperties.Width
            ' Example: PipeTop 100, PipeHT 600, length 60000, start 15000 and end 30000 give Y 250
            ' and Height 150.
            section.Y = mTopViewPipeProperties.PipeTop + (StartDistInMM / mTopViewPipeProperties.PipeLengthInMM) * PipeHT
            section.Height = ((EndDistInMM - StartDistInMM) / mTopViewPipeProperties.PipeLengthInMM) * PipeHT

            ' The edge pen is black only when PipeBorder is set; otherwise it matches the fill
            ' colour.
            If mTopViewPipeProperties.PipeBorder Then
                color2 = System.Drawing.Color.Black
            Else
                color2 = Color
            End If
            br = New SolidBrush(Color)
            p = New System.Drawing.Pen(color2)


            bGradientFill = False
            If bGradientFill Then
                For i = section.Left To mTopViewPipeProperties.PipeX
                    red = red + 1
                    green = 0 + CInt(160 * (i - section.Left) / (section.Width / 2))
                    blue = 148 + CInt(107 * (i - section.Left) / section.Width)
                    p = New System.Drawing.Pen(System.Drawing.Color.FromArgb(green, blue, blue))
                    C1PDF.DrawLine(p, i, section.Top, i, section.Bottom)
                Next
                For i = section.Right To mTopViewPipeProperties.PipeX Step -1
                    green = 0 + CInt(160 * (section.Right - i) / (section.Width / 2))
                    blue = 148 + CInt(107 * (section.Right - i) / section.Width)
                    p = New System.Drawing.Pen(System.Drawing.Color.FromArgb(green, blue, blue))
                    C1PDF.DrawLine(p, i, section.Top, i, section.Bottom)
                Next
            Else
                'Filled rectangle with border
                C1PDF.FillRectangle(br, section)
                ' Only the left and right edges are stroked, so no horizontal line appears at
                ' either end of the section.
                C1PDF.DrawLine(p, section.Location, New PointF(section.X, section.Bottom))
                C1PDF.DrawLine(p, New PointF(section.Right, section.Top), New PointF(section.Right, section.Bottom))
            End If

        Catch ex As Exception
        End Try

    End Sub

#Region "TVPipeSectionFillNoBreak"
    ''' <summary>
    ''' Formats a point as "(x,y)", with both values passed through RenderMeasurement in
    ''' mLinearDisplayUnitsBig.
    ''' </summary>
    Private Function PointLabel(x As Integer, y As Integer) As String
        Dim yText As String
        Dim xText As String

        xText = RenderMeasurement(x, mLinearDisplayUnitsBig).ToString
        yText = RenderMeasurement(y, mLinearDisplayUnitsBig).ToString

        Return "(" & xText & "," & yText & ")"
    End Function
#End Region

    ''' <summary>
    ''' Draws a chart grid inside recBorder with 10 horizontal rows running from maxV at the top
    ''' down to minV, and 16 vertical columns running from minH to maxH. It adds axis titles and
    ''' value labels, records the axis endpoints in mAxisH and in mAxisVangle or mAxisVdepth, and
    ''' draws two heavier edge lines. The top and left margin is 54 and the right and bottom margin
    ''' is 16, despite the names of those variables.
    ''' </summary>
    Private Sub DrawScales(recBorder As RectangleF, minH As Single, maxH As Single, minV As Single, maxV As Single, bAngle As Boolean)
        Dim polys(3) As PointF
        Dim HorizAxisHt As Single = 54 'top and bottom margin pixels - Scale Units only
        Dim VertAxisWidth As Integer = 16 'left and right mvargin pixels - Scale Units only
        Dim lineLength As Integer = 6

        Dim labelTitle As String

        Dim rectLabel As RectangleF
        Dim sfVC As StringFormat
        Dim rect As RectangleF
        Dim font As Font
        Dim fontTitle As Font
        Dim labelVal As String
        Dim iLoop As Integer
        Dim iLabelHeight As Integer
        Dim deltaH As Single 'delta corresponds to labels
        Dim deltaV As Single
        Dim deltaX As Single 'delta corresponds to grid lines
        Dim deltaY As Single
        Dim valH As Integer
        Dim pGridLines As Pen
        Dim pEdgeLines As Pen
        Dim valV As Integer
        Dim NumVs As Integer
        Dim NumHs As Integer
        Dim sfH As StringFormat

        pGridLines = New Pen(Brushes.LightGray, 0)
        pEdgeLines = New Pen(Brushes.Black, 1)
        NumVs = 16 'defines how many vertical segments we're going to have in the grid
        rectLabel = New RectangleF
        sfVC = New StringFormat
        sfH = New StringFormat
        sfVC.Alignment = StringAlignment.Far
        sfVC.LineAlignment = StringAlignment.Center
        sfH.Alignment = StringAlignment.Center
        sfH.LineAlignment = StringAlignment.Center


        ' The title box runs between the left margin of 54 and the right margin of 16, starting 16
        ' below the top.
        rectLabel.Width = recBorder.Width - HorizAxisHt - VertAxisWidth
        rectLabel.Height = 16
        rectLabel.X = recBorder.Left + HorizAxisHt
        rectLabel.Y = recBorder.Top + VertAxisWidth
        If mbMetric Then
            labelTitle = "Distance (meters)"
        Else
            labelTitle = "Distance (feet)"
        End If


        ' Depends on PDFInitialize having loaded mFonts; Families(0) fails on an empty collection.
        fontTitle = New Font(mFonts.Families(0), 12)
        C1PDF.DrawString(labelTitle, fontTitle, Brushes.Black, rectLabel, sfH)

        valV = CInt(maxV)
        NumVs = 10
        ' deltaX is the row spacing and deltaH is the value step. Example: height 400 gives (400 -
        ' 70) / 10 = 33; maxV 10 and minV 0 give a step of 1, so the labels read 10, 9 … 0.
        deltaX = (recBorder.Height - HorizAxisHt - VertAxisWidth) / NumVs
        deltaH = (maxV - minV) / NumVs

        ' The first gridline sits 54 below the top and runs from left + 54 to right - 16.
        polys(0).Y = recBorder.Top + HorizAxisHt
        polys(0).X = recBorder.Left + HorizAxisHt
        polys(1).X = recBorder.Right - VertAxisWidth
        polys(1).Y = polys(0).Y


        mAxisH.axStart = polys(0)
        mAxisH.axEnd = polys(1)

        font = New Font(mFonts.Families(0), 8)


        Dim labelheight As SizeF
        ' Row label height comes from measuring "0.0" in mFontGraphLabels.
        labelheight = C1PDF.MeasureString("0.0", mFontGraphLabels)
        rectLabel.Height = labelheight.Height
        rectLabel.Width = HorizAxisHt - 8

        ' Labels are right-aligned in a box that ends 6 units (lineLength) left of the axis and is
        ' centred vertically on each gridline.
        rectLabel.X = recBorder.Left + HorizAxisHt - rectLabel.Width - lineLength 'xlocation depends on font
        rectLabel.Y = polys(0).Y - rectLabel.Height / 2 - 1


        ' NumVs + 1 passes draw 11 lines bounding 10 rows.
        For iLoop = 1 To NumVs + 1

            C1PDF.DrawLine(pGridLines, polys(0), polys(1))

            ' Depth charts skip the top label, and a fixed "0" is drawn at that corner later.
            ' Angle charts label every row, with negative values in red.
            If iLoop > 1 Or bAngle Then
                If bAngle Then
                    If valV < 0 Then
                        C1PDF.DrawString(valV & "°", font, Brushes.Red, rectLabel, sfVC)
                    Else
                        C1PDF.DrawString(valV & "°", font, Brushes.Black, rectLabel, sfVC)
                    End If
                Else

                    C1PDF.DrawString(valV.ToString, font, Brushes.Black, rectLabel, sfVC)
                End If

            End If

            ' valV is rounded to an Integer after each step, so a fractional step drifts from the
            ' exact values.
            valV = CInt(valV - deltaH)
            rectLabel.Y = rectLabel.Y + deltaX

            polys(0).Y = polys(0).Y + deltaX

            polys(1).Y = polys(0).Y
        Next

        ' The vertical title goes in a 16-wide strip at left + 16 and spans the plot height.
        rectLabel.Height = recBorder.Height - HorizAxisHt - VertAxisWidth
        rectLabel.Width = 16
        rectLabel.X = recBorder.Left + VertAxisWidth
        rectLabel.Y = recBorder.Top + HorizAxisHt

        If bAngle Then
            labelTitle = "Angle"
        ElseIf mbMetric Then
            labelTitle = "Depth (meters)"
        Else
            labelTitle = "Depth (feet)"
        End If

        sfH.FormatFlags = StringFormatFlags.DirectionVertical

        C1PDF.DrawString(labelTitle, fontTitle, Brushes.Black, rectLabel, sfH)

        ' Clearing the flags makes later uses of sfH draw horizontal text again.
        sfH.FormatFlags = 0


        NumHs = 16 'defines how many vertical segments we're going to have in the grid
        ' deltaY is the column spacing and deltaV is the value step. Example: width 600 gives (600
        ' - 70) / 16 = 33.125; minH 0 and maxH 160 give a step of 10.
        deltaY = (recBorder.Width - HorizAxisHt - VertAxisWidth) / NumHs
        deltaV = (maxH - minH) / NumHs
        valH = CInt(minH)

        polys(2).X = recBorder.Left + HorizAxisHt
        polys(2).Y = recBorder.Top + HorizAxisHt
        polys(3).X = polys(2).X
        polys(3).Y = recBorder.Bottom - VertAxisWidth

        ' Angle and depth charts store their vertical axis in separate fields, so each kind keeps
        ' its own endpoints.
        If bAngle Then
            mAxisVangle.axStart = polys(2)
            mAxisVangle.axEnd = polys(3)
        Else
            mAxisVdepth.axStart = polys(2)
            mAxisVdepth.axEnd = polys(3)
        End If

        For iLoop = 1 To NumHs + 1
            C1PDF.DrawLine(pGridLines, polys(2), polys(3))

            labelVal = valH.ToString
            rectLabel.Size = C1PDF.MeasureString(labelVal, font)
            rectLabel.X = polys(2).X - rectLabel.Width / 2
            rectLabel.Y = polys(2).Y - rectLabel.Height - 2

            ' Only multiples of 10 get a label, and depth charts skip the first column. Example:
            ' minH 0 and maxH 80 give a step of 5, and labels appear at 10, 20 … 80.
            If (iLoop > 1 Or bAngle) AndAlso valH / 10 = CInt(valH / 10) Then 'tenths
                C1PDF.DrawString(labelVal, font, Brushes.Black, rectLabel, sfH)

            End If

            ' valH is rounded after each step, in the same way as valV.
            valH = CInt(valH + deltaV)

            polys(2).X = polys(2).X + deltaY

            polys(3).X = polys(2).X
        Next
        'draw labels

        rect = New RectangleF()
        rect.Size = New System.Drawing.Size(16, 16)
        If bAngle = False Then
            'draw 0 on vertical axis
            rectLabel.Size = C1PDF.MeasureString("0", font)
            ' The "0" is placed 4 units left of the vertical axis, just above the top gridline.
            rectLabel.X = recBorder.Left + HorizAxisHt - rectLabel.Width - 4
            rectLabel.Y = recBorder.Top + HorizAxisHt - rectLabel.Height
            C1PDF.DrawString("0", font, Brushes.Black, rectLabel, sfH)

        End If
        ' Angle charts draw the heavy horizontal line at the fifth row. Example: maxV 90 and minV
        ' -90 give a step of 18, so that row's value is 0. Depth charts draw it at the top
        ' gridline, starting from left + 16.
        If bAngle Then
            polys(0).X = recBorder.Left + HorizAxisHt
            polys(0).Y = recBorder.Top + HorizAxisHt + (deltaX * 5) '5.08
        Else
            polys(0).X = recBorder.Left + VertAxisWidth
            polys(0).Y = recBorder.Top + HorizAxisHt
        End If
        polys(1).X = recBorder.Right - VertAxisWidth
        polys(1).Y = polys(0).Y

        C1PDF.DrawLine(pEdgeLines, polys(0), polys(1))

        ' The heavy vertical edge starts at top + 54 for angle charts or at top + 16 for depth
        ' charts, and ends at bottom - 16.
        If bAngle Then
            polys(2).Y = recBorder.Top + HorizAxisHt
        Else
            polys(2).Y = recBorder.Top + VertAxisWidth
        End If

        polys(2).X = recBorder.Left + HorizAxisHt
        polys(3).X = polys(2).X
        polys(3).Y = recBorder.Bottom - VertAxisWidth

        C1PDF.DrawLine(pEdgeLines, polys(2), polys(3))


    End Sub

    ''' <summary>
    ''' Returns the value unchanged when it is an exact multiple, otherwise the next multiple above.
    ''' Example: 23 with 10 gives Int(2.3) + 1 = 3, so 30; 20 gives 20; and -23 gives Int(-2.3) =
    ''' -3, then -2 × 10 = -20.
    ''' </summary>
    Private Function RoundUpTo(sngValue As Single, RoundTo As Integer) As Integer
        If sngValue / RoundTo = CInt(sngValue / RoundTo) Then
            Return CInt(sngValue)
        Else
            Return CInt((Int(sngValue / RoundTo) + 1) * RoundTo)
        End If
    End Function

    ''' <summary>
    ''' Returns this inspection's AdditionalData rows that have a non-null IncData. A
    ''' SQLiteException during Fill is logged through NETLog; any other exception is swallowed.
    ''' Either way the table is returned, possibly empty, and never Nothing. Fill opens and closes
    ''' the connection itself.
    ''' </summary>
    Public Function GetIncData(InspectionGUID As Guid) As DataTable
        Dim dt As DataTable = New DataTable
        Try
            Dim da As System.Data.SQLite.SQLiteDataAdapter = New System.Data.SQLite.SQLiteDataAdapter
            Dim scb As New Data.SQLite.SQLiteConnectionStringBuilder
            scb.DataSource = mDBPath
            scb.ReadOnly = True
            Dim cn As System.Data.SQLite.SQLiteConnection = New Data.SQLite.SQLiteConnection(scb.ConnectionString)
            Dim SQLText As String = "SELECT * FROM AdditionalData WHERE InspectionGUID = @InspectionGUID AND NOT IncData IS NULL"
            Dim MyCommand As SQLite.SQLiteCommand = New SQLite.SQLiteCommand(SQLText, cn)

            If Not InspectionGUID = Nothing Then
                ' The parameter size is the GUID's byte length, 16. It is added only when the GUID
                ' is not empty.
                MyCommand.Parameters.Add("@InspectionGUID", DbType.Guid, InspectionGUID.ToByteArray.Length).Value = InspectionGUID

            End If

            da.SelectCommand = MyCommand

            ' Invariant locale keeps the table's comparisons and formatting independent of the
            ' machine's culture.
            dt.Locale = CultureInfo.InvariantCulture

            Try
                da.Fill(dt)

            Catch e As Data.SQLite.SQLiteException
                NETLog.LogFlow("SQLite Data Adapter Error: " & e.Message, NETLog.enuCommonEvent.ceNA, 0)

            End Try

        Catch e As Exception

        End Try

        Return dt
    End Function


    ''' <summary>
    ''' Has to run after every page has been added, since it loops over Pages.Count and sets
    ''' CurrentPage (zero-based) on each one. In a band mFooterHeight tall at the bottom of
    ''' mPrintRect it writes "Page n of N" right-aligned and "Inspection: " with the name at the
    ''' left. Example: 3 pages give passes 1 to 3 on pages 0 to 2. CurrentPage is left on the last
    ''' page.
    ''' </summary>
    Private Sub FooterOverlay()
        Dim sSuffix As String
        Dim iTicks As Integer
        Dim sngStartX As Single
        Dim rect As RectangleF
        Dim sf1 As StringFormat
        Dim sf2 As StringFormat
        Dim font As Font

        sf1 = New StringFormat
        sf2 = New StringFormat
        rect = New RectangleF
        rect.Width = mPrintRect.Width
        rect.Y = mPrintRect.Bottom - mFooterHeight
        rect.Height = mFooterHeight
        rect.X = mPrintRect.X
        sf1.Alignment = StringAlignment.Far
        sf2.Alignment = StringAlignment.Center
        sf2.LineAlignment = StringAlignment.Center

        font = New Font("Calibri", 8, FontStyle.Regular, GraphicsUnit.Point) 'was Tahoma 8
        For iTicks = 1 To C1PDF.Pages.Count

            C1PDF.CurrentPage = iTicks - 1
            C1PDF.DrawString("Page " & iTicks & " of " & C1PDF.Pages.Count, font, Brushes.Black, rect, sf1)

            sSuffix = "Inspection: " & mInspectionName
            sngStartX = C1PDF.MeasureString(sSuffix, font).Width
            C1PDF.DrawString(sSuffix, font, Brushes.Black, rect)

        Next iTicks

    End Sub

    ''' <summary>
    ''' Reads mInspectionRow and mDBPath, so both must be set first. Errors loading Technical.ttf
    ''' from the application folder are not caught here.
    ''' </summary>
    Private Sub PDFInitialize()
        Dim sFontPath As String
        Dim videoPathField As String

        C1PDF = New C1PdfDocument
        With C1PDF
            mFonts = New PrivateFontCollection
            sFontPath = Path.Combine(Global.My.Application.Info.DirectoryPath, "Technical.ttf")
            mFonts.AddFontFile(sFontPath)
            mFontGraphLabels = New Font(mFonts.Families(0), 10)   'was Tahoma 8


            ' Embedded fonts let the PDF render the private font on machines that do not have it
            ' installed.
            .FontType = FontTypeEnum.Embedded
            .ImageQuality = ImageQualityEnum.High
            ' Insets of 22 top, 36 bottom and 36 on each side. Example: a PageRectangle of 0, 0,
            ' 612, 792 gives X 36, width 540, Y 22 and height 734.
            mPrintRect.Y = .PageRectangle.Y + 22
            mPrintRect.Height = .PageRectangle.Height - 22 - 36
            mPrintRect.X = .PageRectangle.X + 36 'left/right margin of 36pt/0.5 inch - 1 inch allows for printer margin and binding edge
            mPrintRect.Width = .PageRectangle.Width - 36 - 36

            msfC = New StringFormat
            msfC.Alignment = StringAlignment.Center
            msfC.LineAlignment = StringAlignment.Near
            msfR = New StringFormat
            msfR.Alignment = StringAlignment.Far
            msfR.LineAlignment = StringAlignment.Near
            msfL = New StringFormat
            msfL.Alignment = StringAlignment.Near
            msfL.LineAlignment = StringAlignment.Near

            '5.31
            If mInspectionRow.Table.Columns.Contains("MPEGPath") Then
                videoPathField = "MPEGPath"
            ElseIf mInspectionRow.Table.Columns.Contains("VideoPath") Then
                videoPathField = "VideoPath"
            Else
                videoPathField = ""
            End If

            ' The database file name is used when neither column exists, when the value is DBNull,
            ' or when the video name is NOVIDEO in any case.
            If videoPathField = "" OrElse IsDBNull(mInspectionRow.Item(videoPathField)) Then
                mInspectionName = System.IO.Path.GetFileNameWithoutExtension(mDBPath)
            Else
                mInspectionName = System.IO.Path.GetFileNameWithoutExtension(mInspectionRow.Item(videoPathField).ToString())
                If mInspectionName.ToUpper = "NOVIDEO" Then mInspectionName = System.IO.Path.GetFileNameWithoutExtension(mDBPath)
            End If

            mInspectionFolderAux = Nothing '5.45


        End With


    End Sub

    Private Function GetDataSQLite(sqlCommand As String, InspectionGUID As Guid) As DataTable
        Dim dt As DataTable = New DataTable
        Try
            Dim da As System.Data.SQLite.SQLiteDataAdapter = New System.Data.SQLite.SQLiteDataAdapter
            Dim scb As New Data.SQLite.SQLiteConnectionStringBuilder
            scb.DataSource = mDBPath
            scb.ReadOnly = True
            Dim cn As System.Data.SQLite.SQLiteConnection = New Data.SQLite.SQLiteConnection(scb.ConnectionString)

            Dim MyCommand As SQLite.SQLiteCommand = New SQLite.SQLiteCommand(sqlCommand, cn)

            If Not InspectionGUID = Nothing Then
                MyCommand.Parameters.Add("@InspectionGUID", DbType.Guid, InspectionGUID.ToByteArray.Length).Value = InspectionGUID

            End If

            da.SelectCommand = MyCommand

            dt.Locale = CultureInfo.InvariantCulture

            Try
                da.Fill(dt)

            Catch e As Data.SQLite.SQLiteException
                NETLog.LogFlow("SQLite Data Adapter Error: " & e.Message, NETLog.enuCommonEvent.ceNA, 0)
            End Try

        Catch e As Exception

        End Try

        Return dt
    End Function

    Private Sub DrawPACPLogo()
        '2.08 Draw PACP logo on top right corner of top left rect

        Dim bDrawLogo As Boolean = False
        Dim rect As RectangleF
        Dim rectText1 As RectangleF
        Dim rectText2 As RectangleF
        Dim font As Font
        Dim font2 As Font
        Dim sf As StringFormat
        Dim SBFClearBrush As SolidBrush
        Dim SBFInnerDarkGreenBrush As SolidBrush
        Dim SBFOuterDarkGreenBrush As SolidBrush
        Dim SBFInnerLightGreenBrush As SolidBrush
        Dim SBFOuterLightGreenBrush As SolidBrush
        Dim PFGreenPen As Pen
        Dim myLogo As Image
        Dim myStream As Stream
        Dim currAssem As System.Reflection.Assembly
        Dim combine As Boolean
        If bDrawLogo Then
            currAssem = System.Reflection.Assembly.GetExecutingAssembly

            rect.Height = 72
            rect.Width = 72
            rect.Y = mPrintRect.Top
            rect.X = mPrintRect.Right - rect.Width
            font = New Font("Copperplate Gothic Bold", 16, FontStyle.Bold, GraphicsUnit.Pixel)
            font2 = New Font("Copperplate Gothic Bold", 8, FontStyle.Regular, GraphicsUnit.Pixel)
            sf = New StringFormat

            If font.Name = "Copperplate Gothic Bold" Then
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                With C1PDF

                    SBFOuterDarkGreenBrush = New SolidBrush(Color.FromArgb(87, 114, 36))
                    PFGreenPen = New Pen(SBFOuterDarkGreenBrush)
                    .FillArc(SBFOuterDarkGreenBrush, rect, 0, 360)

                    SBFInnerLightGreenBrush = New SolidBrush(Color.FromArgb(129, 187, 66))
                    .FillArc(SBFInnerLightGreenBrush, RectangleF.Inflate(rect, -2, -2), 0, 360)
                    .FillArc(SBFOuterDarkGreenBrush, RectangleF.Inflate(rect, -9, -9), 0, 360)
                    SBFOuterLightGreenBrush = New SolidBrush(Color.FromArgb(214, 230, 167))
                    .FillArc(SBFOuterLightGreenBrush, RectangleF.Inflate(rect, -10, -10), 0, 360)

                    If combine Then
                        rectText2.Height = font.Height
                        rectText2.Y = rect.Top + rect.Height / 2 - 14
                        rectText2.Width = 64
                        rectText2.X = rect.Left + rect.Width / 2 - 30
                        .DrawString("PACP", font, Brushes.Black, rectText2, sf)

                        rectText1.Height = font2.Height
                        rectText1.Y = rect.Top + rect.Height / 2
                        rectText1.Width = 48
                        rectText1.X = rect.Left + rect.Width / 2 - 23
                        .DrawString("Certified", font2, Brushes.Black, rectText1, sf)
                        rectText1.Y = rectText1.Y + 6
                        .DrawString("Software", font2, Brushes.Black, rectText1, sf)
                    Else
                        rectText2.Height = font.Height
                        rectText2.Y = rect.Top + rect.Height / 2 - 8
                        rectText2.Width = 64
                        rectText2.X = rect.Left + rect.Width / 2 - 32
                        .DrawString("PACP", font, Brushes.Black, rectText2, sf)
                    End If

                End With
            Else
                myStream = currAssem.GetManifestResourceStream("PT.LorriLia.PACPLogo528.png")
                myLogo = Image.FromStream(myStream)
                C1PDF.DrawImage(myLogo, rect, ContentAlignment.TopRight, ImageSizeModeEnum.Scale)
            End If
        End If

    End Sub

    Private Function SnapshotList(bPrimary As Boolean) As List(Of String)
        'use FileI/O to get a list of snapshots that looks like video clips
        'If mInspectionFolderAux is set, we're doing an OVERLAY, so use the AUX files instead of primary
        Dim di As DirectoryInfo
        Dim ext As String
        Dim files As List(Of String)
        Dim shortname As String
        Dim UID As String
        Dim fil As FileInfo

        If bPrimary Then
            di = New DirectoryInfo(mInspectionFolderPrimary)
        Else
            di = New DirectoryInfo(mInspectionFolderAux)
        End If


        files = New List(Of String)
        For Each fil In di.GetFiles

            ' The extension is lower-cased, so .JPG also matches. The listed cases fall through to
            ' be added, and any other extension is skipped.
            ext = Path.GetExtension(fil.FullName).ToLower
            Select Case ext

                Case ".bmp"
                Case ".jpg"
                Case ".png"
                Case ".tif"
                Case ".gif"
                Case ".wmf"

                Case Else
                    Continue For
            End Select
            shortname = Path.GetFileNameWithoutExtension(fil.FullName)
            UID = shortname.Substring(shortname.IndexOf("@") + 1)
            files.Add(UID & ";" & fil.FullName)

        Next
        files.Sort()
        Return files
    End Function


End Module
