' Draws the frame and the chimney/cone information panels of an inspection report into the shared
' C1Pdf document gC1PDF, reading every value from the shared recordset mrsInspection. Both methods
' build the same grid of rows. Each row has a right-aligned label column and then either one wide
' value box or a pair made of a value box, a second label and a second value box. The top-left
' corner of each grid is taken from the recBorder argument, and each row is placed a fixed step
' below the one before. The methods depend on the class-level mTableFont, mcTableFontHeight and
' MeasurementUnits. The recordset must already be positioned on the inspection being printed
' before either method is called.
Imports C1.C1Pdf

Partial Public Class ReportPrinter6

    ' Database recordsets for this class to use

    ' Font objects to be reused (for Ctype with structures passed by
    ' reference it appears we must declare these at the form/class level
    ' so they don't get re-initialized every call...

    Private Sub DrawInfoFrame(ByVal recBorder As RectangleF)

        ' draw the bounding rectangle to contain INFO (upstream/downstream conditions)
        Dim recNext As New RectangleF
        ' recName, recSeparator, recNameBorder and recValueBorder are the cells of one row.
        ' RectangleF is a structure, so each is an independent value that must be moved down
        ' explicitly whenever the row advances.
        Dim recName As New RectangleF
        Dim recSeparator As New RectangleF
        Dim recNameBorder As New RectangleF
        Dim recValueBorder As New RectangleF
        ' sizBorder is passed to every DrawRectangle call as the corner size of the box outlines.
        Dim sizBorder As New SizeF(2, 2)
        Dim stringFormatRight As New StringFormat
        Dim stringFormat As New StringFormat
        Dim sTempCondition As String = ""
        Dim sTempSeal As String = ""

        ' Labels are right-aligned so their text ends just before the value box. Both formats
        ' center text vertically within the row height.
        stringFormatRight.Alignment = StringAlignment.Far
        stringFormatRight.LineAlignment = StringAlignment.Center

        stringFormat.Alignment = StringAlignment.Near
        stringFormat.LineAlignment = StringAlignment.Center


        ' Content starts 12 units below and 6 units to the right of recBorder's top-left corner.
        recNext.Y = recBorder.Top + 12
        recNext.X = recBorder.Left + 6

        'Measure the width of the longest label we will be using
        recNext.Width = gC1PDF.MeasureString("Frame Clear Opening Diameter:", mTableFont).Width
        ' With recBorder.Left = L, the columns fall at: label L+6 to L+140, first value box L+144
        ' to L+294, second label L+298 to L+396, second value box L+400 to L+535. The 4-unit gaps
        ' come from the "+ 4" offsets below.
        recNext.Width = 134

        recNext.Height = mcTableFontHeight

        recNameBorder.Height = recNext.Height
        recNameBorder.Y = recNext.Y
        recNameBorder.X = recNext.Right + 4

        recSeparator.Height = recNameBorder.Height
        recSeparator.Width = 150
        ' Copying Location makes the left value box start exactly where the full-width box starts,
        ' so single-value rows and paired rows line up on the left.
        recSeparator.Location = recNameBorder.Location

        recName.Y = recNext.Y
        recName.X = recSeparator.Right + 4
        recName.Height = recNext.Height
        recName.Width = 98

        recValueBorder.Width = 135
        recValueBorder.Height = recNameBorder.Height
        recValueBorder.Y = recSeparator.Y
        recValueBorder.X = recName.Right + 4

        ' This is computed last because it needs recValueBorder.Right. With the offsets above the
        ' width is 535 - 144 = 391, so the wide box spans both value boxes and the second label
        ' between them.
        recNameBorder.Width = recValueBorder.Right - recSeparator.Left
        'Frame_Material

        'draw each label, separator, value and then box
        gC1PDF.DrawString("Frame Material:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        ' Inflate with -2, 0 returns a copy narrowed by 2 on each side, which pads the text inside
        ' the box and leaves recNameBorder unchanged. A null field prints as empty text through
        ' DBNull.ToString.
        gC1PDF.DrawString(mrsInspection.Fields("Frame_Material").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recNameBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recNameBorder, sizBorder)

        'Frame_Bearing_Surface_Width
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location
        Dim sValue As String
        gC1PDF.DrawString("Frame Bearing Surface Width:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        ' A null measurement leaves the box empty instead of showing the unit alone. Otherwise the
        ' value is followed by whatever MeasurementUnits returns for that field name.
        If Not IsDBNull(mrsInspection.Fields("Frame_Bearing_Surface_Width").Value) Then
            sValue = mrsInspection.Fields("Frame_Bearing_Surface_Width").Value.ToString & MeasurementUnits("Frame_Bearing_Surface_Width")
            gC1PDF.DrawString(sValue, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        End If
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)

        'Frame_Bearing_Surface_Depth
        gC1PDF.DrawString("Depth:", mTableFont, Brushes.Black, recName, stringFormatRight)
        If Not IsDBNull(mrsInspection.Fields("Frame_Bearing_Surface_Depth").Value) Then
            sValue = mrsInspection.Fields("Frame_Bearing_Surface_Depth").Value.ToString & MeasurementUnits("Frame_Bearing_Surface_Depth")
            gC1PDF.DrawString(sValue, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
        End If
        gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)

        'Frame_Clear_Open_Diam
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location
        gC1PDF.DrawString("Frame Clear Opening Diameter:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        If Not IsDBNull(mrsInspection.Fields("Frame_Clear_Open_Diam").Value) Then
            sValue = mrsInspection.Fields("Frame_Clear_Open_Diam").Value.ToString & MeasurementUnits("Frame_Clear_Open_Diam")
            gC1PDF.DrawString(sValue, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        End If
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)

        'Frame_Offset_Distance
        gC1PDF.DrawString("Frame Offset Distance:", mTableFont, Brushes.Black, recName, stringFormatRight)
        If Not IsDBNull(mrsInspection.Fields("Frame_Offset_Distance").Value) Then
            sValue = mrsInspection.Fields("Frame_Offset_Distance").Value.ToString & MeasurementUnits("Frame_Offset_Distance")
            gC1PDF.DrawString(sValue, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
        End If
        gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)

        'Frame_Condition
        'concatenate the selected conditions to the recName String for readability
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y

        gC1PDF.DrawString("Frame Condition:", mTableFont, Brushes.Black, recNext, stringFormatRight)

        ' Each flag is tested directly as a Boolean. Each True flag appends "; " plus its text,
        ' and only Sound starts without a separator.
        If mrsInspection.Fields("Frame_Condition_Sound").Value Then
            sTempCondition = "Sound"
        End If
        If mrsInspection.Fields("Frame_Condition_Cracked").Value Then
            sTempCondition = sTempCondition & "; Cracked"
        End If
        If mrsInspection.Fields("Frame_Condition_Broken").Value Then
            sTempCondition = sTempCondition & "; Broken"
        End If
        If mrsInspection.Fields("Frame_Condition_Missing").Value Then
            sTempCondition = sTempCondition & "; Missing"
        End If
        If mrsInspection.Fields("Frame_Condition_Corroded").Value Then
            sTempCondition = sTempCondition & "; Corroded/Pitted/Worn"
        End If
        '*****************************************
        'Changes to internationalize the habbd structure
        'OASES changes to retire the NASSCO fields
        If (mrsInspection.Fields("Frame_Condition_Coated").Value) Then
            ' When the Frame_Condition_Coated flag is True, the text "Bolts Missing" is printed.
            sTempCondition = sTempCondition & "; Bolts Missing"
        End If

        ' This removes the leading separator left when Sound is False. For example, Cracked and
        ' Broken alone give "; Cracked; Broken", which is trimmed to "Cracked; Broken". With no
        ' flags set, the box is drawn empty.
        If (sTempCondition.StartsWith("; ")) Then
            sTempCondition = sTempCondition.Remove(0, 2)
        End If
        '*******************************************************

        gC1PDF.DrawString(sTempCondition, mTableFont, Brushes.Black, RectangleF.Inflate(recNameBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recNameBorder, sizBorder)

        'Frame_Seal_Condition
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y

        gC1PDF.DrawString("Frame Seal Condition:", mTableFont, Brushes.Black, recNext, stringFormatRight)

        If mrsInspection.Fields("Seal_Condition_Sound").Value Then
            sTempSeal = "Sound"
        End If
        If mrsInspection.Fields("Seal_Condition_Cracked").Value Then
            sTempSeal = sTempSeal & "; Cracked"
        End If
        If mrsInspection.Fields("Seal_Condition_Loose").Value Then
            sTempSeal = sTempSeal & "; Loose/Not Attached"
        End If
        If mrsInspection.Fields("Seal_Condition_Offset").Value Then
            sTempSeal = sTempSeal & "; Offset"
        End If

        'Changes to backward compatibility (OASES)
        Try
            ' Any exception raised while reading or testing this field is caught and ignored. The
            ' seal text is still drawn, only without "Missing".
            If mrsInspection.Fields("Seal_Condition_Missing").Value Then
                sTempSeal = sTempSeal & "; Missing"
            End If
        Catch ex As Exception

        End Try

        ' The same trim rule applies: with only Loose and Offset set, "; Loose/Not Attached;
        ' Offset" becomes "Loose/Not Attached; Offset".
        If (sTempSeal.StartsWith("; ")) Then
            sTempSeal = sTempSeal.Remove(0, 2)
        End If
        '*******************************************************
        gC1PDF.DrawString(sTempSeal, mTableFont, Brushes.Black, RectangleF.Inflate(recNameBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recNameBorder, sizBorder)

        'Frame_Seal_Inflow
        recNext.Y += (mcTableFontHeight + 3)
        ' This is a paired row again, so every cell is realigned to the new Y.
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location

        gC1PDF.DrawString("Frame Seal Inflow:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        ' Inflow is printed as stored, with no unit and no null check, so a null value shows as
        ' empty text.
        gC1PDF.DrawString(mrsInspection.Fields("Frame_Seal_Inflow").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)

        'Frame_Depth
        gC1PDF.DrawString("Frame Depth:", mTableFont, Brushes.Black, recName, stringFormatRight)
        If Not IsDBNull(mrsInspection.Fields("Frame_Depth").Value) Then
            sValue = mrsInspection.Fields("Frame_Depth").Value.ToString & MeasurementUnits("Frame_Depth")
            gC1PDF.DrawString(sValue, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
            ' Unlike the other value boxes, this box is drawn only when Frame_Depth is not null. A
            ' null depth leaves no box at the right end of the last row.
            gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)
        End If
        ' Both StringFormat objects are created on each call and disposed here, after the last
        ' draw that uses them.
        stringFormatRight.Dispose()
        stringFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Builds the same grid as DrawInfoFrame, with chimney values in the left value box and cone
    ''' values in the right one. Every row except the first is a paired row.
    ''' </summary>
    Private Sub DrawInfoChimneyCone(ByVal recBorder As RectangleF)

        ' draw the bounding rectangle to contain INFO (upstream/downstream conditions)
        Dim recNext As New RectangleF
        Dim recName As New RectangleF
        Dim recSeparator As New RectangleF
        Dim recNameBorder As New RectangleF
        Dim recValueBorder As New RectangleF
        Dim sizBorder As New SizeF(2, 2)
        Dim stringFormatRight As New StringFormat
        Dim stringFormat As New StringFormat
        Dim sTempMaterial As String = ""

        stringFormatRight.Alignment = StringAlignment.Far
        stringFormatRight.LineAlignment = StringAlignment.Center

        stringFormat.Alignment = StringAlignment.Near
        stringFormat.LineAlignment = StringAlignment.Center


        recNext.Y = recBorder.Top + 12
        recNext.X = recBorder.Left + 6

        'Measure the width of the longest label we will be using
        recNext.Width = gC1PDF.MeasureString("Chimney Coating/Liner, Interior:", mTableFont).Width
        ' The fixed widths match DrawInfoFrame, so both panels place their columns at the same
        ' offsets from recBorder.Left.
        recNext.Width = 134

        recNext.Height = mcTableFontHeight

        recNameBorder.Height = recNext.Height
        recNameBorder.Y = recNext.Y
        recNameBorder.X = recNext.Right + 4

        recSeparator.Height = recNameBorder.Height
        recSeparator.Width = 150
        recSeparator.Location = recNameBorder.Location

        recName.Y = recNext.Y
        recName.X = recSeparator.Right + 4
        recName.Width = gC1PDF.MeasureString("  Chimney Depth:", mTableFont).Width
        ' The second label column is 98 wide, the same as in DrawInfoFrame, so recValueBorder
        ' starts at L+400 here too.
        recName.Width = 98
        recName.Height = recNext.Height

        recValueBorder.Width = 135
        recValueBorder.Height = recNameBorder.Height
        recValueBorder.Y = recSeparator.Y
        recValueBorder.X = recName.Right + 4

        recNameBorder.Width = recValueBorder.Right - recSeparator.Left

        'Chimney_Material1 - 2
        'draw each label, separator, value and then box
        gC1PDF.DrawString("Chimney Material:", mTableFont, Brushes.Black, recNext, stringFormatRight)

        'Material 1
        sTempMaterial = mrsInspection.Fields("Chimney_Material1").Value.ToString
        'Material 2
        If mrsInspection.Fields("Chimney_Material2").Value.ToString.Length > 0 Then
            ' Material2 is appended only when it is non-empty, with "; " added only if Material1
            ' already has text. For example, "Brick" and "Precast" give "Brick; Precast", an empty
            ' Material1 gives Material2 alone, and a null Material2 converts to "" and is skipped.
            If sTempMaterial = "" Then
                sTempMaterial = mrsInspection.Fields("Chimney_Material2").Value.ToString
            Else
                sTempMaterial = sTempMaterial & "; " & mrsInspection.Fields("Chimney_Material2").Value.ToString
            End If
        End If

        ' The combined materials go into the full-width box, and no right-hand cell is drawn on
        ' this row.
        gC1PDF.DrawString(sTempMaterial, mTableFont, Brushes.Black, RectangleF.Inflate(recNameBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recNameBorder, sizBorder)

        'Chimney_InI - Cone_Material
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location

        gC1PDF.DrawString("Chimney Infiltration/Inflow:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        ' Text fields without a null check print as stored, and a null value gives empty text
        ' through DBNull.ToString.
        gC1PDF.DrawString(mrsInspection.Fields("Chimney_InI").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)

        gC1PDF.DrawString("Cone Material:", mTableFont, Brushes.Black, recName, stringFormatRight)
        gC1PDF.DrawString(mrsInspection.Fields("Cone_Material").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)

        'Chimney_Clear_Opening - Cone_Type
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location

        gC1PDF.DrawString("Chimney Clear Opening:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        If Not IsDBNull(mrsInspection.Fields("Chimney_Clear_Opening").Value) Then
            ' sData is scoped to this If block, so each measurement block declares its own. The
            ' unit suffix comes from MeasurementUnits, keyed by the same field name.
            Dim sData As String = mrsInspection.Fields("Chimney_Clear_Opening").Value.ToString() & MeasurementUnits("Chimney_Clear_Opening")
            gC1PDF.DrawString(sData, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        End If
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)

        gC1PDF.DrawString("Cone Type:", mTableFont, Brushes.Black, recName, stringFormatRight)
        gC1PDF.DrawString(mrsInspection.Fields("Cone_Type").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)

        'Chimney_Depth - Cone_Depth
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location

        gC1PDF.DrawString("Chimney Depth:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        If Not IsDBNull(mrsInspection.Fields("Chimney_Depth").Value) Then
            Dim sData As String = mrsInspection.Fields("Chimney_Depth").Value.ToString() & MeasurementUnits("Chimney_Depth")
            gC1PDF.DrawString(sData, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        End If
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)
        gC1PDF.DrawString("Cone Depth:", mTableFont, Brushes.Black, recName, stringFormatRight)
        ' The Cone Depth box is outlined even when the value is null, so the row keeps both boxes.
        If Not IsDBNull(mrsInspection.Fields("Cone_Depth").Value) Then
            Dim sData As String = mrsInspection.Fields("Cone_Depth").Value.ToString() & MeasurementUnits("Cone_Depth")
            gC1PDF.DrawString(sData, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
        End If
        gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)

        'Chimney_Lining_Interior - Cone_Lining_Interior
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location
        ' Both columns use the same label, with the chimney value in the left box and the cone
        ' value in the right box.
        gC1PDF.DrawString("Coating/Liner, Interior:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        gC1PDF.DrawString(mrsInspection.Fields("Chimney_Lining_Interior").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)

        gC1PDF.DrawString("Coating/Liner, Interior:", mTableFont, Brushes.Black, recName, stringFormatRight)
        gC1PDF.DrawString(mrsInspection.Fields("Cone_Lining_Interior").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)

        'Chimney_Lining_Exterior - Cone_Lining_Exterior
        recNext.Y += (mcTableFontHeight + 3)
        recNameBorder.Y = recNext.Y
        recName.Y = recNext.Y
        recValueBorder.Y = recNext.Y
        recSeparator.Location = recNameBorder.Location
        ' "Exterior:" continues the Coating/Liner row above, again with the chimney on the left
        ' and the cone on the right.
        gC1PDF.DrawString("Exterior:", mTableFont, Brushes.Black, recNext, stringFormatRight)
        gC1PDF.DrawString(mrsInspection.Fields("Chimney_Lining_Exterior").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recSeparator, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recSeparator, sizBorder)

        gC1PDF.DrawString("Exterior:", mTableFont, Brushes.Black, recName, stringFormatRight)
        gC1PDF.DrawString(mrsInspection.Fields("Cone_Lining_Exterior").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recValueBorder, -2, 0), stringFormat)
        gC1PDF.DrawRectangle(Pens.SlateGray, recValueBorder, sizBorder)
        ' The per-call StringFormat objects are disposed after the final row is drawn.
        stringFormatRight.Dispose()
        stringFormat.Dispose()

    End Sub


End Class
