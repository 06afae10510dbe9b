' Draws a block of labelled, outlined value boxes for wall, step, bench and channel details onto
' the shared GlobalReport.gC1PDF document, reading every value from the current row of
' mrsInspection. All positions derive from the passed border rectangle. The same label and box
' rectangles are reused row by row, moved down by the table font height plus a small gap. Labels
' are right-aligned against their boxes, and values are left-aligned inside boxes outlined in
' SlateGray. Option Strict Off lets the Channel_Installed value be compared with True through late
' binding.
Option Strict Off
Option Explicit On

Imports C1.C1Pdf
Imports System.Drawing

Partial Public Class ReportPrinter6
    'Inspection recordset - for data that is not tape (i.e. dreaded code)

    Private Sub DrawInfoWallBenchChannel(ByVal recBorder As RectangleF)
        ' recLeft and recRight hold the left and right labels, rBox2 and rBox3 the matching value
        ' boxes, and rBox1 a single wide box spanning both value columns for rows with only one
        ' value.
        Dim recLeft As RectangleF = New RectangleF
        Dim recRight As RectangleF = New RectangleF
        Dim formatFieldAt As StringFormat = New StringFormat
        Dim formatFieldBefore As StringFormat = New StringFormat
        Dim rBox1 As New RectangleF
        Dim rBox2 As New RectangleF
        Dim rBox3 As New RectangleF
        Dim str As String = ""
        ' Used twice: as a 2-point horizontal inset that keeps value text off the box outline, and
        ' as the corner size passed to DrawRectangle.
        Dim mSizeMargin As New SizeF(2, 2)
        ' Data is right justified
        formatFieldAt.Alignment = StringAlignment.Far
        formatFieldAt.LineAlignment = StringAlignment.Center
        ' Data is left justified
        formatFieldBefore.Alignment = StringAlignment.Near
        formatFieldBefore.LineAlignment = StringAlignment.Center
        recLeft.Y = recBorder.Top + 12
        recLeft.X = recBorder.Left + 6
        recLeft.Width = GlobalReport.gC1PDF.MeasureString("Exterior Wall Coating/Liner:", mTableFont).Width
        ' Worked layout for border left L: label L+6..L+136, rBox1/rBox2 start at L+140, rBox2
        ' ends L+290, recRight spans L+294..L+380, rBox3 spans L+384..L+534.
        recLeft.Width = 130
        recLeft.Height = mcTableFontHeight
        rBox1.Height = recLeft.Height
        rBox1.Y = recLeft.Y
        rBox1.X = recLeft.Right + 4
        rBox2.Height = rBox1.Height
        rBox2.Width = 150
        rBox2.Location = rBox1.Location
        recRight.Y = recLeft.Y
        recRight.X = rBox2.Right + 4
        recRight.Width = 86
        recRight.Height = recLeft.Height
        rBox3.Width = 150
        rBox3.Height = rBox1.Height
        rBox3.Y = rBox2.Y
        rBox3.X = recRight.Right + 4

        ' Continuing the example, 534 - 140 = 394, so the wide box runs from the left value box's
        ' start to the right value box's end.
        rBox1.Width = rBox3.Right - rBox2.Left
        GlobalReport.gC1PDF.DrawString("Wall Material:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
        ' RectangleF.Inflate returns a new rectangle 2 points narrower on each side and leaves
        ' rBox1 unchanged, so the outline below still uses the full box.
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Wall_Material").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox1, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox1, mSizeMargin)

        ' Every row repeats this resync: recLeft sets the row's Y, and each other rectangle is
        ' copied from it. rBox2 gets rBox1's whole Location because, as a structure, it does not
        ' follow rBox1 on its own.
        recLeft.Y = recLeft.Y + (mcTableFontHeight + 3)
        rBox1.Y = recLeft.Y
        recRight.Y = recLeft.Y
        rBox3.Y = recLeft.Y
        rBox2.Location = rBox1.Location
        str = mrsInspection.Fields("Wall_BySize").Value.ToString
        ' A non-empty Wall_BySize gives a two-dimension value "diam × bysize", each with its
        ' MeasurementUnits suffix; otherwise only the diameter is shown under a different label.
        If str.Length > 0 Then
            GlobalReport.gC1PDF.DrawString("Wall Size:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
            str = mrsInspection.Fields("Wall_Diam").Value.ToString + MeasurementUnits("Wall_Diam")
            str = str + " " + ChrW(215) + " " + mrsInspection.Fields("Wall_BySize").Value.ToString + MeasurementUnits("Wall_BySize")
        Else
            GlobalReport.gC1PDF.DrawString("Wall Diameter:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
            str = mrsInspection.Fields("Wall_Diam").Value.ToString + MeasurementUnits("Wall_Diam")
        End If
        ' The size text is drawn only when Wall_Diam is not DBNull, even if Wall_BySize has a
        ' value; the empty box outline is still drawn.
        If Not IsDBNull(mrsInspection.Fields("Wall_Diam").Value) Then
            GlobalReport.gC1PDF.DrawString(str, mTableFont, Brushes.Black, RectangleF.Inflate(rBox2, -mSizeMargin.Width, 0), formatFieldBefore)
        End If
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox2, mSizeMargin)
        GlobalReport.gC1PDF.DrawString("Wall Depth:", mTableFont, Brushes.Black, recRight, formatFieldAt)
        ' Depth text is skipped for a DBNull depth so no unit suffix appears on its own; the label
        ' and outline always appear.
        If Not IsDBNull(mrsInspection.Fields("Wall_Depth").Value) Then
            str = mrsInspection.Fields("Wall_Depth").Value.ToString + MeasurementUnits("Wall_Depth")
            GlobalReport.gC1PDF.DrawString(str, mTableFont, Brushes.Black, RectangleF.Inflate(rBox3, -mSizeMargin.Width, 0), formatFieldBefore)
        End If
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox3, mSizeMargin)

        recLeft.Y = recLeft.Y + (mcTableFontHeight + 3)
        rBox1.Y = recLeft.Y
        recRight.Y = recLeft.Y
        rBox3.Y = recLeft.Y
        rBox2.Location = rBox1.Location
        GlobalReport.gC1PDF.DrawString("Wall Coating/Liner, Interior:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Wall_Lining_Interior").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox2, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox2, mSizeMargin)
        GlobalReport.gC1PDF.DrawString("Exterior:", mTableFont, Brushes.Black, recRight, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Wall_Lining_Exterior").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox3, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox3, mSizeMargin)

        recLeft.Y = recLeft.Y + (mcTableFontHeight + 3)
        rBox1.Y = recLeft.Y
        recRight.Y = recLeft.Y
        rBox3.Y = recLeft.Y
        rBox2.Location = rBox1.Location
        ' In this row the label and value are placed on the right before the left ones. Both rBox2
        ' and rBox3 end up outlined.
        GlobalReport.gC1PDF.DrawString("Step Material:", mTableFont, Brushes.Black, recRight, formatFieldAt)
        str = mrsInspection.Fields("Step_Material").Value.ToString
        GlobalReport.gC1PDF.DrawString(str, mTableFont, Brushes.Black, RectangleF.Inflate(rBox3, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox2, mSizeMargin)
        GlobalReport.gC1PDF.DrawString("Manhole Steps:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Step_Number").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox2, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox3, mSizeMargin)

        ' The wider gap of 6 instead of 3 sets the bench group apart from the wall rows; only
        ' recLeft and rBox1 move here because the row uses the full-width box.
        recLeft.Y = recLeft.Y + (mcTableFontHeight + 6)
        rBox1.Y = recLeft.Y
        GlobalReport.gC1PDF.DrawString("Bench Material:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Bench_Material").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox1, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox1, mSizeMargin)

        ' recRight, rBox2 and rBox3 have not moved since the step row, so all of them are resynced
        ' here before the two-column bench row.
        recLeft.Y = recLeft.Y + (mcTableFontHeight + 3)
        rBox1.Y = recLeft.Y
        recRight.Y = recLeft.Y
        rBox3.Y = recLeft.Y
        rBox2.Location = rBox1.Location
        GlobalReport.gC1PDF.DrawString("Bench Coating/Liner:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Bench_Lining").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox2, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox2, mSizeMargin)
        GlobalReport.gC1PDF.DrawString("Bench Present:", mTableFont, Brushes.Black, recRight, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Bench_Present").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox3, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox3, mSizeMargin)

        ' The wider gap of 6 again separates the channel group.
        recLeft.Y = recLeft.Y + (mcTableFontHeight + 6)
        rBox1.Y = recLeft.Y
        recRight.Y = recLeft.Y
        rBox3.Y = recLeft.Y
        rBox2.Location = rBox1.Location
        GlobalReport.gC1PDF.DrawString("Channel Material:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Channel_Material").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox2, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox2, mSizeMargin)
        GlobalReport.gC1PDF.DrawString("Channel Installed:", mTableFont, Brushes.Black, recRight, formatFieldAt)
        ' A value equal to True prints "Yes" and anything else that compares prints "No". If the
        ' late-bound comparison throws, for example for a value that cannot be converted to
        ' Boolean, the raw field text is shown instead.
        Try
            If mrsInspection.Fields("Channel_Installed").Value = True Then
                str = "Yes"
            Else
                str = "No"
            End If
        Catch ex As Exception
            str = mrsInspection.Fields("Channel_Installed").Value.ToString
        End Try
        GlobalReport.gC1PDF.DrawString(str, mTableFont, Brushes.Black, RectangleF.Inflate(rBox3, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox3, mSizeMargin)

        recLeft.Y = recLeft.Y + (mcTableFontHeight + 3)
        rBox1.Y = recLeft.Y
        recRight.Y = recLeft.Y
        rBox3.Y = recLeft.Y
        rBox2.Location = rBox1.Location
        GlobalReport.gC1PDF.DrawString("Channel Type:", mTableFont, Brushes.Black, recLeft, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Channel_Type").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox2, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox2, mSizeMargin)
        GlobalReport.gC1PDF.DrawString("Channel Exposure:", mTableFont, Brushes.Black, recRight, formatFieldAt)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Channel_Exposure").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(rBox3, -mSizeMargin.Width, 0), formatFieldBefore)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, rBox3, mSizeMargin)
        ' Both StringFormat objects are used by every DrawString above, so they are disposed only
        ' after the last row is drawn.
        formatFieldAt.Dispose()
        formatFieldBefore.Dispose()
    End Sub
End Class
