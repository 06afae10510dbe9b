' Draws the grading panel and small graphics of a pipe inspection PDF report on a C1 PDF document,
' and converts distances between units for display. DrawGradingInfo frames its area with
' FrameDrawPDF, writes two group headers, then lays out a row of labelled score boxes. The values
' in those boxes come from PipeGradeScore, which reads columns of the module's current inspection
' row. DistanceInMM converts a distance to whole millimetres, and the RenderMeasurement overloads
' turn millimetres (or kPa) back into display values. Every routine relies on module state (C1PDF,
' mInspectionRow, mPrintRect, fonts, pens and colours), which must be set up before these are
' called.
Option Strict Off
Option Explicit On

Imports PT.LorriLia
Imports C1.C1Pdf
Imports System.Drawing.Drawing2D

Namespace Global.PT.LorriLia
Partial Module NASSCOv6Pipe



#Region " Drawing Methods "

    ''' <summary>
    ''' Builds a four-point arrowhead whose tip is at (x, y). Two barbs sit 10 units back and 3
    ''' units to each side, and a notch point sits on the axis between them. For "U" the barbs have
    ''' larger Y than the tip, so on a y-down page the tip points up. The direction is matched
    ''' case-insensitively, and only U, D, L and R set points 1 to 3.
    ''' </summary>
    Friend Sub DrawArrow(ByVal x As Single, ByVal y As Single, ByVal strDirection As String, ByVal fill As Brush, Optional ByVal doc As C1PdfDocument = Nothing)
        Dim points(3) As PointF
        ' Draws on the caller's document when one is passed, otherwise on the shared C1PDF.
        With If(doc, C1PDF)
            points(0).X = x
            points(0).Y = y
            Select Case strDirection.ToUpper
                Case "U" 'Up Arrow
                    points(1).X = x + 3
                    points(1).Y = y + 10
                    points(2).X = x
                    ' 6.666666667 is two thirds of the 10-unit length, so the notch sits two
                    ' thirds of the way back and gives the head a concave base.
                    points(2).Y = y + 6.666666667F
                    points(3).X = x - 3
                    points(3).Y = points(1).Y
                Case "D"
                    points(1).X = x + 3
                    points(1).Y = y - 10
                    points(2).X = x
                    points(2).Y = y - 6.666666667F
                    points(3).X = x - 3
                    points(3).Y = points(1).Y
                Case "L"
                    points(1).X = x + 10
                    points(1).Y = y - 3
                    points(2).X = x + 6.666666667F
                    points(2).Y = y
                    points(3).X = points(1).X
                    points(3).Y = y + 3
                Case "R"
                    points(1).X = x - 10
                    points(1).Y = y - 3
                    points(2).X = x - 6.666666667F
                    points(2).Y = y
                    points(3).X = points(1).X
                    points(3).Y = y + 3
            End Select
            .FillPolygon(fill, points)
        End With
    End Sub

    ''' <summary>
    ''' Draws a frame with 6-unit rounded corners and places the caption over its top border. The
    ''' caption box is sized to the measured text, starts 12 units in from the left edge and is
    ''' centred vertically on the border line. Drawing the white fill after the rectangle and before
    ''' the text blanks the border under the caption, so the caption appears to break the frame
    ''' line; drawing in another order would hide either the text or the gap.
    ''' </summary>
    Private Sub FrameDrawPDF(ByVal Caption As String, ByVal FrameRectF As System.Drawing.RectangleF)
        Dim saf As StringFormat = New StringFormat
        Dim brushText As SolidBrush
        Dim recCaption As RectangleF
        Dim fontSize As SizeF
        Dim boxSize As SizeF

        saf.LineAlignment = StringAlignment.Near
        saf.Alignment = StringAlignment.Center

        boxSize.Height = 6
        boxSize.Width = 6

        C1PDF.DrawRectangle(Pens.Black, FrameRectF, boxSize)

        fontSize = C1PDF.MeasureString(Caption, mFrameFont, -1)

        recCaption.Size = fontSize
        recCaption.X = FrameRectF.X + 12
        recCaption.Y = FrameRectF.Y - fontSize.Height / 2
        C1PDF.FillRectangle(Brushes.White, recCaption)

        brushText = New SolidBrush(mcolPTRed)
        C1PDF.DrawString(Caption, mFrameFont, brushText, recCaption, saf)
    End Sub


    ''' <summary>
    ''' Returns a whole number of millimetres rounded by CInt, which rounds halves to even. For
    ''' example, 2 ft gives 2 * 25.4 * 12 = 609.6, which rounds to 610. Units not listed are taken
    ''' as already being millimetres.
    ''' </summary>
    Private Function DistanceInMM(ByVal sngValue As Single, ByVal sourceUnits As Units) As Integer

        Select Case sourceUnits
            Case Units.feet
                Return CInt(sngValue * 25.4 * 12)
            Case Units.meters
                Return CInt(sngValue * 1000)
            Case Units.inches
                Return CInt(sngValue * 25.4)
            Case Units.millimeters
                Return CInt(sngValue)
            Case Else
                Return CInt(sngValue)
        End Select

    End Function

    ''' <summary>
    ''' Converts millimetres back to the display unit: feet and meters are rounded to one decimal,
    ''' inches to a whole number, and millimetres pass through unchanged. For example, 610 mm in
    ''' feet is 610 / 25.4 = 24.016 in, divided by 12 gives 2.001, which rounds to 2.0.
    ''' </summary>
    Private Function RenderMeasurement(ByVal mm As Integer, ByVal displayUnits As Units) As Single

        'NOTE:  This function assumes displayUnits as the source value
        '       for this conversion.  This means the 'mm' parameter is
        '       being sent as millimeters
        Select Case displayUnits
            Case Units.feet
                Return Math.Round((mm / 25.4) / 12, 1)
            Case Units.meters
                Return Math.Round((mm / 1000), 1)
            Case Units.inches
                Return CInt(mm / 25.4)
            Case Units.millimeters
                Return mm
            Case Else
                Return mm
        End Select


    End Function


    ''' <summary>
    ''' Formats a value with a unit suffix, converting only from millimetres or from kPa to psi. Any
    ''' other source unit, or kPa shown in anything but psi, returns Nothing. For example, 1500 mm
    ''' in meters gives "1.5 m", and 100 kPa gives 14.5037738, shown as "14.504 psi". Any exception
    ''' is swallowed, and the method returns whatever s held at that point.
    ''' </summary>
    Private Function RenderMeasurement(ByVal sngValue As Single, ByVal sourceUnits As Units, ByVal displayUnits As Units) As String
        Dim s As String = Nothing

        Try
            Select Case sourceUnits
                Case Units.millimeters
                    Select Case displayUnits
                        Case Units.feet
                            s = ((sngValue / 25.4) / 12).ToString("0.0") & " ft."
                        Case Units.inches
                            s = CInt(sngValue / 25.4) & " in."
                        Case Units.meters
                            s = (sngValue / 1000).ToString("0.0") & " m"
                        Case Else
                            s = CInt(sngValue) & " mm"
                    End Select
                Case Units.kPa
                    Select Case displayUnits
                        Case Units.psi
                            s = (sngValue * 0.145037738).ToString("0.000") & " psi"
                    End Select
            End Select
        Catch ex As Exception
        End Try

        Return s
    End Function

    ''' <summary>
    ''' Fills a band three pipe widths wide and 1.5 widths tall whose bottom edge lies on obsY,
    ''' centred on the top-view pipe X, then draws grey lines along its top and bottom. For example,
    ''' a width of 20 gives a 60 by 30 band with X = PipeX - 30 and Y = obsY - 30.
    ''' </summary>
    Private Sub DrawMainOnLateral(ByVal obsY As Integer)
        Dim mxRect As RectangleF
        Dim mxPen As Pen

        mxRect.Width = mTopViewPipeProperties.Width * 3
        mxRect.Height = mTopViewPipeProperties.Width * 1.5
        mxRect.Y = obsY - mxRect.Height
        mxRect.X = mTopViewPipeProperties.PipeX - (mxRect.Width / 2)

        C1PDF.FillRectangle(Brushes.MediumAquamarine, mxRect)
        mxPen = New Pen(Brushes.DimGray)
        mxPen.Width = 1
        'Top Line
        C1PDF.DrawLine(mxPen, New PointF(mxRect.X, mxRect.Y), New PointF(mxRect.X + mxRect.Width, mxRect.Y))

        'Bottom Line
        C1PDF.DrawLine(mxPen, New PointF(mxRect.X, mxRect.Y + mxRect.Height), New PointF(mxRect.X + mxRect.Width, mxRect.Y + mxRect.Height))

        Dim sngMainY As String = mReportProperties.MH_Upstream & " ◯══════◯ " & mReportProperties.MH_Downstream

    End Sub

    ''' <summary>
    ''' Maps a 1-based score slot to a column of the current inspection row. With bIgnoreCount true,
    ''' slots 1 to 8 are Peak, Mean, Total and Grade, first for structural and then for service.
    ''' With it false, each group also starts with a Defects column, giving slots 1 to 10. Other IDs
    ''' map to an empty column name.
    ''' </summary>
    Private Function PipeGradeScore(ByVal ScoreID As Integer, ByVal bIgnoreCount As Boolean) As String
        Dim FieldName As String
        Dim FieldValue As String = Nothing

        'These have only been partially tested
        If bIgnoreCount Then
            Select Case ScoreID
                Case 1
                    FieldName = "Structural_Peak"
                Case 2
                    FieldName = "Structural_Mean"
                Case 3
                    FieldName = "Structural_Total"
                Case 4
                    FieldName = "Structural_Grade"
                Case 5
                    FieldName = "Service_Peak"
                Case 6
                    FieldName = "Service_Mean"
                Case 7
                    FieldName = "Service_Total"
                Case 8
                    FieldName = "Service_Grade"
                Case Else
                    FieldName = ""
            End Select
        Else 'Normal handling
            Select Case ScoreID
                Case 1
                    FieldName = "Structural_Defects"
                Case 2
                    FieldName = "Structural_Peak"
                Case 3
                    FieldName = "Structural_Mean"
                Case 4
                    FieldName = "Structural_Total"
                Case 5
                    FieldName = "Structural_Grade"
                Case 6
                    FieldName = "Service_Defects"
                Case 7
                    FieldName = "Service_Peak"
                Case 8
                    FieldName = "Service_Mean"
                Case 9
                    FieldName = "Service_Total"
                Case 10
                    FieldName = "Service_Grade"
                Case Else
                    FieldName = ""
            End Select
        End If

        ' A missing column or a DBNull value both yield "", so the box is left blank instead of
        ' raising an error.
        If mInspectionRow.Table.Columns.Contains(FieldName) Then
            If IsDBNull(mInspectionRow(FieldName)) Then
                FieldValue = ""
            Else
                ' Mean values are read as Decimal and rounded to one place with halves away from
                ' zero, so 2.35 becomes 2.4 rather than the 2.3 that banker's rounding gives.
                If FieldName.Contains("_Mean") Then
                    FieldValue = Math.Round(CDec(mInspectionRow(FieldName)), 1, MidpointRounding.AwayFromZero).ToString
                Else
                    FieldValue = mInspectionRow(FieldName).ToString
                End If
            End If
        Else
            FieldValue = ""
        End If

        Return FieldValue
    End Function

    ''' <summary>
    ''' Lays out the grading panel: a captioned frame, two group headers each half the print width,
    ''' a row of caption labels, and below it a row of score boxes. A dotted divider separates the
    ''' structural and service halves.
    ''' </summary>
    Private Sub DrawGradingInfo(ByVal recGrading As RectangleF)
        FrameDrawPDF("Grading", recGrading)

        Dim fntText As Font
        Dim fntMedium As Font
        Dim fntLabel As Font
        Dim cornerSize As SizeF
        Dim ScoreCount As Integer
        Dim PeakBoxRect As RectangleF
        Dim TextSize As RectangleF
        Dim StructuralSize As RectangleF
        Dim strCaption As String = ""
        Dim safCenter As StringFormat
        Dim safNear As StringFormat
        Dim midLine As Pen
        Dim midTop As PointF
        Dim midBottom As PointF

        safNear = New StringFormat
        safCenter = New StringFormat
        safNear.Alignment = StringAlignment.Center
        safNear.LineAlignment = StringAlignment.Far
        safCenter.Alignment = StringAlignment.Center
        safCenter.LineAlignment = StringAlignment.Center

        fntText = New Font(mTableFont.Name, 10)
        fntLabel = New Font(mTableFont.Name, 18, FontStyle.Bold)
        fntMedium = New Font(mFonts.Families(0), 11, FontStyle.Regular)

        cornerSize.Height = 2
        cornerSize.Width = cornerSize.Height

        StructuralSize.Width = mPrintRect.Width / 2
        StructuralSize.X = recGrading.Left
        StructuralSize.Height = C1PDF.MeasureString("X", fntMedium).Height
        StructuralSize.Y = recGrading.Top + 6

        ' ScoreCount is fixed at 8, so only the first loop runs, and it calls PipeGradeScore with
        ' bIgnoreCount True. The ten-slot branch follows the same layout with an added Count
        ' column per group.
        ScoreCount = 8
        C1PDF.DrawString("Structural Defects", fntMedium, Brushes.DarkOrange, StructuralSize, safNear)

        StructuralSize.X = StructuralSize.X + StructuralSize.Width
        C1PDF.DrawString("Service Defects", fntMedium, Brushes.DarkSlateGray, StructuralSize, safNear)

        ' Each box's width is the print width, less 6 units for each of ScoreCount + 2 gaps,
        ' divided among the boxes. For example, a width of 540 gives (540 - 60) / 8 = 60.
        PeakBoxRect.Width = (mPrintRect.Width - (6 * (ScoreCount + 2))) / ScoreCount
        PeakBoxRect.Height = 28
        PeakBoxRect.X = recGrading.Left + 6
        TextSize.Width = PeakBoxRect.Width
        TextSize.X = PeakBoxRect.Left

        'Measure the text return to get the spacing
        TextSize.Height = C1PDF.MeasureString("X", fntText).Height
        ' The label row sits 2 units below the headers, and the boxes start directly beneath it,
        ' so the boxes' Y depends on both measured text heights.
        TextSize.Y = StructuralSize.Bottom + 2
        PeakBoxRect.Y = TextSize.Bottom

        If ScoreCount = 8 Then
            For ithScore As Integer = 1 To 8
                Select Case ithScore
                    Case 1, 5
                        strCaption = "Peak"
                    Case 2, 6
                        strCaption = "Mean"
                    Case 3, 7
                        strCaption = "Total"
                    Case 4, 8
                        strCaption = "Grade"
                End Select

                C1PDF.DrawString(strCaption, fntText, Brushes.Black, TextSize, safNear)
                C1PDF.DrawRectangle(mDataBoxPen, PeakBoxRect, cornerSize)
                ' The first half of the slots is drawn in the structural header colour and the
                ' second half in the service colour.
                If ithScore <= ScoreCount / 2 Then
                    C1PDF.DrawString(PipeGradeScore(ithScore, True), fntLabel, Brushes.DarkOrange, PeakBoxRect, safCenter)
                Else
                    C1PDF.DrawString(PipeGradeScore(ithScore, True), fntLabel, Brushes.DarkSlateGray, PeakBoxRect, safCenter)
                End If
                ' Each step moves right by one box plus a 6-unit gap, and after the last
                ' structural box an extra 6 units widen the gap between the groups. The label
                ' rectangle then follows the box.
                PeakBoxRect.X = PeakBoxRect.X + (PeakBoxRect.Width + 6)
                If ithScore = ScoreCount / 2 Then
                    PeakBoxRect.X = PeakBoxRect.X + 6
                End If
                TextSize.X = PeakBoxRect.X
            Next

        ElseIf ScoreCount = 10 Then
            For ithScore As Integer = 1 To 10
                Select Case ithScore
                    Case 1, 6
                        strCaption = "Count"
                    Case 2, 7
                        strCaption = "Peak"
                    Case 3, 8
                        strCaption = "Mean"
                    Case 4, 9
                        strCaption = "Total"
                    Case 5, 10
                        strCaption = "Grade"
                End Select

                C1PDF.DrawString(strCaption, fntText, Brushes.Black, TextSize, safNear)
                C1PDF.DrawRectangle(mDataBoxPen, PeakBoxRect, cornerSize)
                If ithScore <= ScoreCount / 2 Then
                    C1PDF.DrawString(PipeGradeScore(ithScore, False), fntLabel, Brushes.DarkOrange, PeakBoxRect, safCenter)
                Else
                    C1PDF.DrawString(PipeGradeScore(ithScore, False), fntLabel, Brushes.DarkSlateGray, PeakBoxRect, safCenter)
                End If
                PeakBoxRect.X = PeakBoxRect.X + (PeakBoxRect.Width + 6)
                If ithScore = ScoreCount / 2 Then
                    PeakBoxRect.X = PeakBoxRect.X + 6
                End If
                TextSize.X = PeakBoxRect.X
            Next
        End If

        ' The dotted red divider runs down the frame's horizontal centre, inset 5 units from the
        ' top and bottom.
        midTop.X = recGrading.Left + recGrading.Width / 2
        midTop.Y = recGrading.Top + 5
        midBottom.X = midTop.X
        midBottom.Y = recGrading.Bottom - 5
        midLine = New Pen(mcolPTRed)
        midLine.Width = 0.5
        midLine.DashStyle = DashStyle.Dot
        C1PDF.DrawLine(midLine, midTop, midBottom)
        ' The three fonts are created on each call, so they are disposed here once drawing is
        ' done.
        fntText.Dispose()
        fntLabel.Dispose()
        fntMedium.Dispose()

    End Sub

#End Region

End Module
End Namespace
