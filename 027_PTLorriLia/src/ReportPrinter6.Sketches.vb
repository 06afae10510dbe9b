' Draws the picture parts of an inspection report onto the shared PDF document gC1PDF, using class
' fields for the print area, fonts, colors and data. DrawTopView lays out a legend and a circle,
' then hands that circle to DrawConnections. DrawConnections reads the MHRuns rows for
' mCurrentMHID and, for each row, calls DrawPipe and DrawDirectionArrow at an angle taken from the
' row's clock position, then writes the pipe numbers gathered at each position. DrawSideView
' scales an embedded profile image and lays red dimension lines built from mrsInspection fields
' over it, with DrawArrow supplying the arrowheads. Page2RenderPDF starts a new page, stacks four
' info blocks below a header row, frames each block and ends with the footer.
Option Strict Off
Option Explicit On
Imports System.Math
Imports C1.C1Pdf

Partial Public Class ReportPrinter6

    '------------------------------------------------------------------------------
    ' DrawMACPLogo
    ' Places the MACP logo at the top right corner of the page
    '------------------------------------------------------------------------------


    Private Sub DrawMACPLogo()

        ' The executing assembly is needed only in the fallback branch, where the logo is read
        ' from an embedded resource.
        Dim cAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim rectString As RectangleF
        Dim rectMACP As RectangleF
        ' A 72 by 72 square whose right edge meets mPrintRect.Right; with Right = 540 the square
        ' starts at X = 468.
        rectMACP.Height = 72
        rectMACP.Width = 72
        rectMACP.Y = mPrintRect.Top
        rectMACP.X = mPrintRect.Right - rectMACP.Width

        ' Both fonts are sized in pixels: 16 for the main word and 8 for the two small lines under
        ' it.
        Dim fontMACP As New Font("Copperplate Gothic Bold", 16, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim fontCertified As New Font("Copperplate Gothic Bold", 8, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim formatString As New StringFormat

        ' System.Drawing.Font substitutes another family when the requested one is not installed,
        ' so comparing Name tells whether the drawn badge can use it; otherwise the embedded image
        ' is drawn instead.
        If fontMACP.Name = "Copperplate Gothic Bold" Then
            formatString.Alignment = StringAlignment.Center
            formatString.LineAlignment = StringAlignment.Center
            With gC1PDF

                Dim cc As Color = System.Drawing.Color.FromArgb(130, 3, 3)
                Dim bd As New SolidBrush(cc)
                Dim pp As New Pen(bd)
                ' FillArc with a 360 degree sweep fills a whole disc. Each later disc is inset
                ' further: 72 wide dark, then 68 bright, 54 dark and 52 medium. That leaves a 2
                ' unit dark rim, a 7 unit bright ring, a 1 unit dark line and a medium center.
                .FillArc(bd, rectMACP, 0, 360)

                cc = System.Drawing.Color.FromArgb(240, 26, 38)
                Dim br As New SolidBrush(cc)

                .FillArc(br, RectangleF.Inflate(rectMACP, -2, -2), 0, 360)
                .FillArc(bd, RectangleF.Inflate(rectMACP, -9, -9), 0, 360)

                cc = System.Drawing.Color.FromArgb(194, 21, 27)
                Dim bb As New SolidBrush(cc)

                .FillArc(bb, RectangleF.Inflate(rectMACP, -10, -10), 0, 360)

                ' The word box is 64 wide, starts 30 left of center and ends 14 above center. With
                ' the square at Top 0 and center 36, MACP's box top is 22, Certified's is 36 and
                ' Software's is 42.
                rectString.Height = fontMACP.Height
                rectString.Y = rectMACP.Top + (rectMACP.Height / 2) - 14
                rectString.Width = 64
                rectString.X = rectMACP.Left + (rectMACP.Width / 2) - 30
                gC1PDF.DrawString("MACP", fontMACP, Brushes.Black, rectString, formatString)

                rectString.Height = fontCertified.Height
                rectString.Y = rectMACP.Top + (rectMACP.Height / 2)
                rectString.Width = 48
                rectString.X = rectMACP.Left + (rectMACP.Width / 2) - 23
                gC1PDF.DrawString("Certified", fontCertified, Brushes.Black, rectString, formatString)
                ' Only Y changes, so Software keeps the width and centering used for Certified.
                rectString.Y = rectString.Y + 6
                gC1PDF.DrawString("Software", fontCertified, Brushes.Black, rectString, formatString)

            End With
        Else
            ' The image is scaled into the same 72 unit square, aligned to its top right.
            Dim s As System.IO.Stream = cAssembly.GetManifestResourceStream("PT.LorriLia.MACPLogo528.png")
            Dim logo As Image = Image.FromStream(s)
            gC1PDF.DrawImage(logo, rectMACP, ContentAlignment.TopRight, ImageSizeModeEnum.Scale)
            ' Image.FromStream keeps reading from its stream while the image lives, so the image
            ' is disposed before the stream.
            logo.Dispose()
            s.Dispose()
        End If
        ' Reached from both branches, so the fonts and format are released whether or not the font
        ' was found.
        fontMACP.Dispose()
        fontCertified.Dispose()
        formatString.Dispose()

    End Sub

    Private Sub DrawTopView(ByVal recSketch As RectangleF)
        Dim recText As RectangleF
        Dim recOutlet As RectangleF
        Dim recInlet As RectangleF
        Dim recLegend As RectangleF
        Dim pPipeStart As PointF
        Dim pPipeEnd As PointF
        Dim sizeLegend As SizeF
        Dim olePen As Pen
        Dim sfCenter As StringFormat
        Dim sfRight As StringFormat

        sfRight = New StringFormat
        sfCenter = New StringFormat
        olePen = New Pen(Color.Aquamarine)

        sfCenter.Alignment = StringAlignment.Center
        sfCenter.LineAlignment = StringAlignment.Center
        sfRight.Alignment = StringAlignment.Far

        ' The legend box sits 18 units in from the sketch's top left corner. It is 112 by 60 with
        ' corners rounded by 2.
        recLegend.X = recSketch.X + 18
        recLegend.Y = recSketch.Y + 18
        recLegend.Width = 112
        recLegend.Height = 60

        gC1PDF.DrawRectangle(Pens.LightGray, recLegend, New SizeF(2, 2))

        ' The caption is measured and centered on the legend's top edge, half its height above it.
        ' The white fill hides the border behind the text, like a group box caption.
        sizeLegend = gC1PDF.MeasureString("Legend", mTableFont, -1, sfCenter)
        recText.Size = sizeLegend
        recText.X = recLegend.X + 12
        recText.Y = recLegend.Y - (sizeLegend.Height / 2)
        gC1PDF.FillRectangle(Brushes.White, recText)
        gC1PDF.DrawString("Legend", mTableFont, Brushes.Black, recText, sfCenter)

        ' recInlet is used as a label box 72 wide with right-aligned text, so the labels end 78
        ' units right of the legend's left edge. The first label sits 12 units below the legend's
        ' top.
        recInlet.Y = recLegend.Y + 12
        recInlet.X = recLegend.X + 6
        recInlet.Width = 72
        recInlet.Height = 46

        ' recOutlet is a 72 square passed to DrawDirectionArrow, which draws at a radius of half
        ' its height. At X = 72 its center is at x 108, and angle PI/2 puts the arrow between x
        ' 136 and 152, level with that center.
        recOutlet.Width = 72
        recOutlet.Height = recOutlet.Width

        gC1PDF.DrawString("Inlet Symbol:", mTableFont, New SolidBrush(mcInlet), recInlet, sfRight)

        pPipeEnd.X = recInlet.Right
        pPipeEnd.Y = recInlet.Top + 7
        pPipeStart.Y = pPipeEnd.Y
        pPipeStart.X = pPipeEnd.X + 14

        olePen.Width = 5

        recOutlet.X = 72
        recOutlet.Y = recLegend.Y - 17

        ' With Y = recLegend.Y - 17 the square's center is at recLegend.Y + 19, near the first
        ' label line.
        DrawDirectionArrow(recOutlet, PI / 2, False)

        ' Each further label moves down one table font line. Moving the square 16 down below puts
        ' the outlet sample at recLegend.Y + 35.
        recInlet.Y = recInlet.Y + mcTableFontHeight
        pPipeStart.Y = pPipeStart.Y + mcTableFontHeight
        pPipeEnd.Y = pPipeStart.Y

        gC1PDF.DrawString("Outlet Symbol:", mTableFont, New SolidBrush(mcOutlet), recInlet, sfRight)

        olePen.Color = mcOutlet
        olePen.Width = 6

        recOutlet.Y = recOutlet.Y + 16
        recOutlet.X = 72

        DrawDirectionArrow(recOutlet, PI / 2, True)

        recInlet.Y = recInlet.Y + mcTableFontHeight
        gC1PDF.DrawString("PipeID:", mTableFont, Brushes.Black, recInlet, sfRight)
        ' The " # " marker is drawn right after the right-aligned label, starting at the label
        ' box's right edge.
        recInlet.X = recInlet.X + recInlet.Width
        gC1PDF.DrawString(" # ", mTableFont, Brushes.Black, recInlet)

        ' The barrel circle is 72 across, centered 35% across and halfway down the sketch. With a
        ' sketch at X 0 and 400 wide, its center x is 140 and X is 104.
        recOutlet.X = recSketch.X + (recSketch.Width * 0.35) - (recOutlet.Width / 2)
        recOutlet.Y = recSketch.Y + (recSketch.Height * 0.5) - (recOutlet.Height / 2)

        gC1PDF.DrawArc(Pens.Black, recOutlet, 0, 360)

        DrawConnections(recOutlet)
        sfRight.Dispose()
        sfCenter.Dispose()


    End Sub

    Private Sub DrawConnections(ByVal recBarrel As RectangleF)
        Dim oRS As ADODB.Recordset
        Dim bOutlet As Boolean
        Dim angle As Single
        Dim dAngle As Single
        Dim pPipeStart As PointF
        Dim pPipeEnd As PointF
        Dim pPipeCenter As PointF
        Dim pPipeNumber As PointF
        Dim recCenter As RectangleF
        Dim recPipe As RectangleF
        Dim sfCenter As StringFormat
        Dim i As Integer
        Dim iclock As Long
        Dim strPipe As String
        Dim sql As String
        Dim shipoff As Single
        Dim shipoffx As Single
        Dim shipoffy As Single
        ' Indexed directly by Clock_Position, so the index runs 0 to 12. The label loop at the end
        ' reads positions 1 to 12.
        Dim strConnections(12) As String
        sfCenter = New StringFormat

        oRS = New ADODB.Recordset

        sfCenter.Alignment = StringAlignment.Center
        sfCenter.LineAlignment = StringAlignment.Center
        sfCenter.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.FitBlackBox

        'convert the rect center to a point without decimals
        pPipeCenter = (New Point(CInt(recBarrel.X + recBarrel.Width / 2), CInt(recBarrel.Y + recBarrel.Height / 2)))

        ' Pipe ends lie 20% beyond the circle's edge; a radius of 36 gives 43.2.
        shipoff = (recBarrel.Height / 2) * 1.2

        sql = "SELECT * FROM MHRuns WHERE MHID = " & mCurrentMHID
        ' A static, read-only cursor allows the rewind with MoveFirst for the second pass.
        oRS.Open(sql, mconLorriLiaMACP, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
        Do While oRS.EOF = False
            iclock = oRS.Fields("Clock_Position").Value
            strPipe = oRS.Fields("Pipe_Number").Value.ToString

            ' An unset array element is Nothing, which VB string comparison treats as equal to "".
            ' Duplicate positions are joined, so pipes 1 and 2 at clock 3 give "1,2".
            If strConnections(iclock) = "" Then
                strConnections(iclock) = strPipe
            Else
                strConnections(iclock) += "," + strPipe
            End If

            oRS.MoveNext()
        Loop

        ' With no rows nothing is rewound, and both loops are skipped.
        If oRS.RecordCount > 0 Then
            oRS.MoveFirst()
        End If

        Do Until oRS.EOF
            i = i + 1

            bOutlet = oRS.Fields("Outgoing").Value

            ' -30 * Clock + 180 = Angle in degree
            angle = ((CLng(oRS.Fields("Clock_Position").Value) * -30) + 180)

            ' calculate angle in radians
            dAngle = ((angle * 2 * PI) / 360)

            ' Sin drives X and Cos drives Y, and page Y grows downward. Clock 3 gives angle 90,
            ' which points right; clock 12 gives -180 (sin 0, cos -1), which points up; clock 6
            ' gives 0, which points down.
            shipoffx = (Sin(dAngle) * shipoff)
            shipoffy = (Cos(dAngle) * shipoff)

            ' For radius 36 at clock 3, the end point is 43.2 units right of the center.
            pPipeEnd.X = pPipeCenter.X + shipoffx
            pPipeEnd.Y = pPipeCenter.Y + shipoffy

            pPipeStart.X = pPipeCenter.X + (1.1 * shipoffx)
            pPipeStart.Y = pPipeCenter.Y + (1.1 * shipoffy)

            pPipeNumber.X = pPipeCenter.X + (0.6 * shipoffx)
            pPipeNumber.Y = pPipeCenter.Y + (0.6 * shipoffy)

            recPipe.Width = 4
            recPipe.Height = recPipe.Width

            If bOutlet Then
                recPipe.X = pPipeStart.X - (recPipe.Width / 2)
                recPipe.Y = pPipeStart.Y - (recPipe.Height / 2)
            Else
                recPipe.X = pPipeNumber.X - (recPipe.Width / 2)
                recPipe.Y = pPipeNumber.Y - (recPipe.Height / 2)
            End If

            ' DrawPipe starts 70% of the way out, at 0.84 of the radius, so each pipe crosses the
            ' circle's edge. The direction arrow is drawn on the circle itself at the same angle.
            DrawPipe(pPipeCenter, pPipeEnd, bOutlet)
            DrawDirectionArrow(recBarrel, dAngle, bOutlet)
            oRS.MoveNext()
        Loop
        ' The labels below come only from strConnections, so the recordset can be closed first.
        oRS.Close()

        'Start Pipe Numbers
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Near

        ' Labels use the same clock-to-angle rule at 1.5 times the radius, 54 units out for radius
        ' 36. Each measured text box is centered on that point.
        For i = 1 To 12
            angle = ((i * -30) + 180)

            ' calculate angle in radians
            dAngle = ((angle * 2 * PI) / 360)
            shipoff = (recBarrel.Height / 2) * 1.5
            shipoffx = (Sin(dAngle) * shipoff)
            shipoffy = (Cos(dAngle) * shipoff)

            pPipeEnd.X = pPipeCenter.X + shipoffx
            pPipeEnd.Y = pPipeCenter.Y + shipoffy


            ' Positions with no rows stay Nothing and get no label.
            If Not strConnections(i) Is Nothing Then
                recCenter.Size = gC1PDF.MeasureString(strConnections(i).ToString, mTableFont, -1, sf)
                recCenter.X = pPipeEnd.X - recCenter.Width / 2
                recCenter.Y = pPipeEnd.Y - recCenter.Height / 2

                gC1PDF.DrawString(strConnections(i).ToString, mTableFont, Brushes.Black, recCenter, sf)
            End If

        Next
        sfCenter.Dispose()
        sf.Dispose()


    End Sub


    Private Sub DrawDirectionArrow(ByVal recBarrel As RectangleF, ByVal alpha As Single, ByVal bOutlet As Boolean)
        Dim pCenter As PointF
        Dim pArrowTopLeft As PointF
        Dim pArrowBottomRight As PointF
        Dim pAnchor As PointF
        Dim box As PointF
        Dim pCap As PointF
        Dim pTop As PointF
        Dim arrowPoints(3) As PointF
        Dim bDirectionArrow As Pen
        Dim bDirectionArrowFill As SolidBrush
        Dim iTopRight As Long
        Dim iBottomLeft As Long
        Dim ishipoff As Single

        ' The arrow is placed on the circle of radius half the rectangle's height around its
        ' center, with the same Sin-for-X, Cos-for-Y angle rule as DrawConnections.
        pCenter.X = recBarrel.Left + (recBarrel.Width / 2)
        pCenter.Y = recBarrel.Top + (recBarrel.Height / 2)

        ishipoff = (recBarrel.Height / 2)
        ' Values are rounded to whole numbers; a radius of 36 gives 44 and 28, the outer and inner
        ' ends along the ray.
        iTopRight = CLng(ishipoff + 8)
        iBottomLeft = CLng(ishipoff - 8)

        box.X = pCenter.X + (iBottomLeft * Sin(alpha))
        box.Y = pCenter.Y + (iBottomLeft * Cos(alpha))
        pCap.X = pCenter.X + (iTopRight * Sin(alpha))
        pCap.Y = pCenter.Y + (iTopRight * Cos(alpha))

        ' These two points lie on the circle, 0.06 radians to either side of the ray, about 2.2
        ' units off it at radius 36, and form the head's sides.
        pTop.X = pCenter.X + (ishipoff * Sin(alpha + 0.06))
        pTop.Y = pCenter.Y + (ishipoff * Cos(alpha + 0.06))
        pAnchor.X = pCenter.X + (ishipoff * Sin(alpha - 0.06))
        pAnchor.Y = pCenter.Y + (ishipoff * Cos(alpha - 0.06))

        bDirectionArrow = New Pen(Color.White)
        bDirectionArrowFill = New SolidBrush(Color.White)

        ' Outlet and inlet differ only in color here and in which way the head points below.
        If bOutlet = True Then
            bDirectionArrow.Color = mcOutlet
            bDirectionArrowFill.Color = mcOutlet
        Else
            bDirectionArrow.Color = mcInlet
            bDirectionArrowFill.Color = mcInlet
        End If

        bDirectionArrow.Width = 1
        bDirectionArrow.Width = 1

        arrowPoints(1) = pTop
        arrowPoints(3) = pAnchor

        If bOutlet Then
            ' An outlet points outward. The shaft runs from radius 28 to 39, and the polygon's tip
            ' is at 44 with its middle point at 39.
            pArrowBottomRight.X = pCenter.X + ((ishipoff + 3) * Sin(alpha))
            pArrowBottomRight.Y = pCenter.Y + ((ishipoff + 3) * Cos(alpha))
            gC1PDF.DrawLine(bDirectionArrow, box, pArrowBottomRight)
            arrowPoints(0) = pCap
            arrowPoints(2) = pArrowBottomRight
        Else
            ' An inlet points inward. The shaft runs from radius 44 to 33, and the polygon's tip
            ' is at 28 with its middle point at 33.
            pArrowTopLeft.X = pCenter.X + ((ishipoff - 3) * Sin(alpha))
            pArrowTopLeft.Y = pCenter.Y + ((ishipoff - 3) * Cos(alpha))
            gC1PDF.DrawLine(bDirectionArrow, pCap, pArrowTopLeft)
            arrowPoints(0) = box
            arrowPoints(2) = pArrowTopLeft
        End If

        ' Four points in order: the tip, one side point, the point on the ray, then the other side
        ' point.
        gC1PDF.FillPolygon(bDirectionArrowFill, arrowPoints)

    End Sub

    ''' <summary>
    ''' NASSCOv6Pipe's arrowhead, drawn into this report's document.
    ''' </summary>
    Private Sub DrawArrow(ByVal x As Single, ByVal y As Single, ByVal strDirection As String, ByVal fill As Brush)
        NASSCOv6Pipe.DrawArrow(x, y, strDirection, fill, gC1PDF)
    End Sub

    Private Sub DrawPipe(ByVal centerpoint As PointF, ByVal endpoint As PointF, ByVal bOutlet As Boolean)

        Dim pStart As PointF
        Dim pipe As Pen


        ' The pipe covers the outer 30% of the center-to-end segment. With center y 100 and end y
        ' 57, the start is at y 69.9.
        pStart.X = centerpoint.X + ((endpoint.X - centerpoint.X) * 0.7)
        pStart.Y = centerpoint.Y + ((endpoint.Y - centerpoint.Y) * 0.7)

        pipe = New Pen(Color.White)

        pipe.Width = 8
        gC1PDF.DrawLine(pipe, pStart, endpoint)

        If bOutlet Then
            pipe.Color = mcOutlet
            pipe.Width = 6
        Else
            pipe.Color = mcInlet
            pipe.Width = 5
        End If

        ' The arrow cap sits at the outer end for both kinds, so the pipe's arrowhead always
        ' points away from the circle.
        pipe.EndCap = Drawing.Drawing2D.LineCap.ArrowAnchor
        pipe.StartCap = Drawing.Drawing2D.LineCap.Round
        pipe.SetLineCap(Drawing.Drawing2D.LineCap.ArrowAnchor, Drawing.Drawing2D.LineCap.Round, Drawing.Drawing2D.DashCap.Flat)
        gC1PDF.DrawLine(pipe, pStart, endpoint)

        pipe.Dispose()

    End Sub

    Private Sub DrawSideView(ByVal recSketch As RectangleF)
        Dim formatString As New StringFormat
        Dim recText As RectangleF
        Dim cover As Image
        Dim sTopToInv As String
        Dim sWallDiam As String
        Dim sCoverSize As String
        Dim recMeasurement As RectangleF
        Dim s As System.IO.Stream
        Dim cAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim pArrowPoints(4) As PointF
        Dim penFLine As Pen
        Dim penMLine As Pen
        Dim halfWidth As Single
        Dim fontTiny As New Font("Arial", 8, FontStyle.Bold)
        penFLine = New Pen(Color.Red, 0)
        penMLine = New Pen(Color.Black, 0)
        formatString.Alignment = StringAlignment.Center
        formatString.LineAlignment = StringAlignment.Center

        s = cAssembly.GetManifestResourceStream("PT.LorriLia.MHProfile.PNG")
        cover = Image.FromStream(s)

        With mrsInspection
            ' Top to inv
            If .Fields("Rim_to_Invert").Value.ToString.Length > 0 Then
                sTopToInv = .Fields("Rim_to_Invert").Value.ToString & MeasurementUnits("Rim_to_Invert")
            Else
                sTopToInv = "?" & MeasurementUnits("Rim_to_Invert")
            End If

            ' Wall Diam
            If .Fields("Wall_Diam").Value.ToString.Length > 0 Then
                sWallDiam = .Fields("Wall_Diam").Value.ToString & MeasurementUnits("Wall_Diam")
            Else
                sWallDiam = "?" & MeasurementUnits("Wall_Diam")
            End If

            ' Cover Size
            If .Fields("Cover_Size").Value.ToString.Length > 0 Then
                sCoverSize = .Fields("Cover_Size").Value.ToString & MeasurementUnits("Cover_Size")
            Else
                sCoverSize = "?" & MeasurementUnits("Cover_Size")
            End If
        End With

        ' The image box is 108 wide and 90% of the sketch's height, centered 75% across. A sketch
        ' at 0,0 that is 400 by 300 gives a box at X 246, Y 15, 270 tall.
        recMeasurement.Width = 108
        recMeasurement.Height = recSketch.Height * 0.9
        recMeasurement.X = recSketch.Left + (recSketch.Width * 0.75) - (recMeasurement.Width / 2)
        recMeasurement.Y = recSketch.Top + (recSketch.Height / 2) - (recMeasurement.Height / 2)

        halfWidth = recMeasurement.Width / 2

        ' Point 0 starts 2 below the box's top right. Point 1 sits straight below it at the box
        ' height minus 13, so in that example y runs from 17 to 274.
        pArrowPoints(0).X = recMeasurement.Right
        pArrowPoints(0).Y = recMeasurement.Top + 2

        pArrowPoints(1).X = pArrowPoints(0).X
        pArrowPoints(1).Y = pArrowPoints(0).Y + recMeasurement.Height - 13

        pArrowPoints(2).X = pArrowPoints(1).X - recMeasurement.Width
        pArrowPoints(2).Y = pArrowPoints(1).Y

        pArrowPoints(3).X = pArrowPoints(2).X
        pArrowPoints(3).Y = pArrowPoints(2).Y - (recMeasurement.Height * 0.75)

        'pArrowPoints 4 = pArrowPoint 0 minus half width
        pArrowPoints(4).X = pArrowPoints(0).X - halfWidth
        pArrowPoints(4).Y = pArrowPoints(0).Y

        With gC1PDF

            ' The profile image is scaled into the measurement box and aligned to its top right.
            .DrawImage(cover, recMeasurement, ContentAlignment.TopRight, ImageSizeModeEnum.Scale)

            'Rim to invert line and arrows
            pArrowPoints(0).X += 20
            pArrowPoints(1).X = pArrowPoints(0).X
            .DrawLine(penFLine, pArrowPoints(0), pArrowPoints(1))

            ' The label is centered on the vertical line's midpoint, and the white fill hides the
            ' line behind the text.
            recText.Size = .MeasureString(sTopToInv, fontTiny)
            recText.Y = pArrowPoints(0).Y + ((pArrowPoints(1).Y - pArrowPoints(0).Y) / 2) - (recText.Height / 2)
            recText.X = pArrowPoints(0).X - (recText.Width / 2)
            .FillRectangle(Brushes.White, recText)

            .DrawString(sTopToInv, fontTiny, Brushes.Black, recText, formatString)

            ' The direction codes U, D, L and R are passed through unchanged to
            ' NASSCOv6Pipe.DrawArrow.
            DrawArrow(pArrowPoints(0).X, pArrowPoints(0).Y, "U", Brushes.Red)
            DrawArrow(pArrowPoints(1).X, pArrowPoints(1).Y, "D", Brushes.Red)
            ' A black tick 12 wide is centered on the line's top: from box right + 14 to right +
            ' 26.
            pArrowPoints(0).X += -6
            pArrowPoints(1).X = pArrowPoints(0).X + 12
            pArrowPoints(1).Y = pArrowPoints(0).Y
            .DrawLine(penMLine, pArrowPoints(0), pArrowPoints(1))


            ' The base line runs at the vertical line's bottom from box right - 36 to box right +
            ' 26, point 1's X from the tick above.
            pArrowPoints(0).X = recMeasurement.Right - 36
            pArrowPoints(0).Y += (recMeasurement.Height - 13)
            pArrowPoints(1).Y = pArrowPoints(0).Y
            .DrawLine(penMLine, pArrowPoints(0), pArrowPoints(1))

            ' The wall line runs 42 above the box bottom, from right - 74 to right - 10. Its label
            ' is centered on it and raised by 1.
            pArrowPoints(0).X = recMeasurement.Right - 74
            pArrowPoints(0).Y = recMeasurement.Bottom - 42
            pArrowPoints(1).X = recMeasurement.Right - 10
            pArrowPoints(1).Y = pArrowPoints(0).Y

            .DrawLine(penFLine, pArrowPoints(0), pArrowPoints(1))

            recText.Size = .MeasureString(sWallDiam, fontTiny)
            recText.Y = pArrowPoints(0).Y - recText.Height / 2 - 1
            recText.X = pArrowPoints(0).X + ((pArrowPoints(1).X - pArrowPoints(0).X) / 2) - recText.Width / 2
            .FillRectangle(Brushes.White, recText)
            .DrawString(sWallDiam, fontTiny, Brushes.Black, recText, formatString)

            DrawArrow(pArrowPoints(0).X, pArrowPoints(0).Y, "L", Brushes.Red)
            DrawArrow(pArrowPoints(1).X, pArrowPoints(1).Y, "R", Brushes.Red)


            'Cover Size arrows at top
            pArrowPoints(0).X = recMeasurement.Right - 44
            pArrowPoints(0).Y = recMeasurement.Top + 18
            pArrowPoints(1).X = recMeasurement.Right - 12
            pArrowPoints(1).Y = pArrowPoints(0).Y

            .DrawLine(penFLine, pArrowPoints(0), pArrowPoints(1))

            ' The box is sized from a fixed sample text, not sCoverSize, so its placement 5 left
            ' of the line does not depend on the value's length.
            recText.Size = .MeasureString("999 mm", fontTiny)
            recText.Y = pArrowPoints(0).Y - recText.Height / 2 - 1
            recText.X = pArrowPoints(0).X - recText.Width - 5
            .DrawString(sCoverSize, fontTiny, Brushes.Black, recText, formatString)

            DrawArrow(pArrowPoints(0).X, pArrowPoints(0).Y, "L", Brushes.Red)
            DrawArrow(pArrowPoints(1).X, pArrowPoints(1).Y, "R", Brushes.Red)


            pArrowPoints(0).Y = recMeasurement.Top + 6
            pArrowPoints(1).X = pArrowPoints(0).X
            pArrowPoints(1).Y = pArrowPoints(0).Y + 12

        End With
        ' As in the logo, the image is disposed before the stream it was read from.
        cover.Dispose()
        s.Dispose()
        formatString.Dispose()
        fontTiny.Dispose()

    End Sub

    '------------------------------------------------------------------------------
    ' Page2RenderPDF 
    '------------------------------------------------------------------------------
    Private Sub Page2RenderPDF()
        Dim r As Rectangle
        Dim r2 As Rectangle
        Dim r3 As Rectangle
        Dim r4 As Rectangle
        Dim r5 As Rectangle

        gC1PDF.NewPage()

        ' The blocks stack downward with 14 unit gaps. With mPrintRect.Top = 36 they span 36 to
        ' 53, 67 to 272, 286 to 416, 430 to 560 and 574 to 742.
        r.Width = mPrintRect.Width
        r.Height = 17
        r.X = mPrintRect.Left
        r.Y = mPrintRect.Top

        ' The 17 unit header row spans the full print width.
        DrawAdditionalComponentInfo(r)

        '-----------------------------------------------------------------
        ' Cover | Insert Frame
        '-----------------------------------------------------------------
        r2.Width = mPrintRect.Width
        r2.Height = 205
        r2.X = mPrintRect.Left
        r2.Y = r.Bottom + 14

        DrawInfoCover(r2)

        '-----------------------------------------------------------------
        ' Frame Frame
        '-----------------------------------------------------------------
        r3.Width = r2.Width
        r3.Height = 130
        r3.X = r2.X
        r3.Y = r2.Bottom + 14
        DrawInfoFrame(r3)

        '-----------------------------------------------------------------
        ' Chimney | Cone Frame
        '-----------------------------------------------------------------
        r4.Width = r2.Width
        r4.Height = 130
        r4.X = r2.X
        r4.Y = r3.Bottom + 14
        DrawInfoChimneyCone(r4)

        '-----------------------------------------------------------------
        ' Wall | Bench | Channel Frame
        '-----------------------------------------------------------------
        r5.Width = r2.Width
        r5.Height = 168
        r5.X = r2.X
        r5.Y = r4.Bottom + 14

        DrawInfoWallBenchChannel(r5)

        ' The frames are drawn after all four blocks, so their borders lie on top of the block
        ' contents.
        FrameDrawPDF("Cover | Insert", r2)
        FrameDrawPDF("Frame", r3)
        FrameDrawPDF("Chimney | Cone", r4)
        FrameDrawPDF("Wall | Bench | Channel", r5)

        FooterDraw(2)

    End Sub

End Class
