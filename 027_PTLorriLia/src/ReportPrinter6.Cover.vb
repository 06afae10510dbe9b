' Draws the cover section of an inspection report into the shared PDF document as rows of
' right-aligned labels beside framed value boxes, filled from fields of the current inspection
' record. DrawInfoCover places every box relative to the top-left of a border rectangle and moves
' down by the table font height plus 3 for each row. It joins groups of boolean flag fields into
' "; "-separated text. MeasurementUnits supplies the unit suffix for size values from the field
' name and the imperial flag. All drawing goes through GlobalReport.gC1PDF with mTableFont, so the
' document, font and mrsInspection must be set up before these methods run.
Imports System.Runtime.InteropServices
Imports C1.C1Pdf
Imports PT.PTSTANDARD60.StringFunctions
Imports PT.PTWATERWASTEWATER60.Defects_60

Partial Public Class ReportPrinter6

    ''' <summary>
    ''' Uses only the Top and Left of recBorder and draws ten rows downward from them. A row holds
    ''' either two label/box pairs or one label with a box spanning both columns. Nothing here
    ''' checks that the rows fit inside the border.
    ''' </summary>
    Private Sub DrawInfoCover(recBorder As RectangleF)

        ' Declaring a RectangleF as Nothing gives a zeroed structure. Every position and size is
        ' assigned below.
        Dim recLabel As RectangleF = Nothing
        Dim recData As RectangleF = Nothing
        Dim recLabel2 As RectangleF = Nothing
        Dim recData2 As RectangleF = Nothing
        Dim recData3 As RectangleF = Nothing
        Dim sFormatRight As New StringFormat
        Dim sFormatLeft As New StringFormat
        Dim sText As String = ""

        ' Passed as the last argument of every DrawRectangle in this method, so all boxes share
        ' the same corner size.
        Dim cSpace As New SizeF(2, 2)

        sFormatRight.Alignment = StringAlignment.Far
        sFormatRight.LineAlignment = StringAlignment.Center
        sFormatLeft.Alignment = StringAlignment.Near
        sFormatLeft.LineAlignment = StringAlignment.Center

        'Row 1 - Cover Shape / Cover Size

        recLabel.Y = recBorder.Top + 12
        recLabel.X = recBorder.Left + 6
        recLabel.Width = GlobalReport.gC1PDF.MeasureString("Surrounding Surfaces:", mTableFont).Width
        ' The label column is a fixed width, and labels are right-aligned into it so their right
        ' edges line up with the boxes.
        recLabel.Width = 134
        recLabel.Height = 16

        recData.Height = recLabel.Height
        recData.Y = recLabel.Y
        recData.X = recLabel.Right + 4

        recData2.Height = recData.Height
        recData2.Width = 150
        ' The left box of a two-column row starts at the same point as the full-width box.
        recData2.Location = recData.Location

        recLabel2.Y = recLabel.Y
        recLabel2.Height = recLabel.Height
        recLabel2.Width = 98
        recLabel2.X = recData2.Right + 4

        recData3.Width = 135
        recData3.Height = recData.Height
        recData3.Y = recData2.Y
        recData3.X = recLabel2.Right + 4

        ' The full-width box runs from the left box's left edge to the right box's right edge.
        ' Worked with left L: label L+6..L+140, boxes start at L+144, left box ends at L+294,
        ' second label L+298..L+396, right box L+400..L+535, so the width is 535-144 = 391.
        recData.Width = recData3.Right - recData2.Left

        GlobalReport.gC1PDF.DrawString("Cover Shape:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        ' Inflating by -2 horizontally keeps the text 2 away from each side of the box. A DBNull
        ' value turns into an empty string through ToString, so the box stays blank.
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Cover_Shape").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recData2, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData2, cSpace)

        GlobalReport.gC1PDF.DrawString("Cover Size:", mTableFont, Brushes.Black, recLabel2, sFormatRight)

        Dim sCoverSize As String
        ' With no cover size the box is drawn empty. For example, 24 with width 36 in imperial
        ' gives "24 in. × 36 in.".
        If IsDBNull(mrsInspection.Fields("Cover_Size").Value) = False Then
            sCoverSize = mrsInspection.Fields("Cover_Size").Value.ToString & MeasurementUnits("Cover_Size")
            ' The width part is added only when the width field gives non-empty text, so a single
            ' dimension prints alone.
            If mrsInspection.Fields("Cover_Size_Width").Value.ToString.Length > 0 Then
                sCoverSize += " × " & mrsInspection.Fields("Cover_Size_Width").Value & MeasurementUnits("Cover_Size")
            End If
            GlobalReport.gC1PDF.DrawString(sCoverSize, mTableFont, Brushes.Black, RectangleF.Inflate(recData3, -2, 0), sFormatLeft)
        End If
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData3, cSpace)

        ' Row advance. recData2 is not moved here; copying recData's location below puts it on the
        ' new row.
        recLabel.Y += mcTableFontHeight + 3
        recLabel2.Y = recLabel.Y
        recData.Y = recLabel.Y
        recData3.Y = recLabel.Y

        recData2.Location = recData.Location

        'Row 2 - Cover Material / Bearing Surface

        GlobalReport.gC1PDF.DrawString("Cover Material:", mTableFont, Brushes.Black, recLabel, sFormatRight)
        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Cover_Material").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recData2, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData2, cSpace)

        GlobalReport.gC1PDF.DrawString("Bearing Surface:", mTableFont, Brushes.Black, recLabel2, sFormatRight)
        ' Reuses sCoverSize and the Cover_Size units. If the diameter is DBNull, the leftover text
        ' from row 1 is not drawn because the DrawString is inside this If.
        If IsDBNull(mrsInspection.Fields("Cover_Bearing_Surface_Dia").Value) = False Then
            sCoverSize = mrsInspection.Fields("Cover_Bearing_Surface_Dia").Value & MeasurementUnits("Cover_Size")
            If mrsInspection.Fields("Cover_Bearing_Surface_Dia_Width").Value.ToString.Length > 0 Then
                sCoverSize += " × " & mrsInspection.Fields("Cover_Bearing_Surface_Dia_Width").Value & MeasurementUnits("Cover_Size")
            End If
            GlobalReport.gC1PDF.DrawString(sCoverSize, mTableFont, Brushes.Black, RectangleF.Inflate(recData3, -2, 0), sFormatLeft)
        End If
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData3, cSpace)

        recLabel.Y += mcTableFontHeight + 3
        recLabel2.Y = recLabel.Y
        recData.Y = recLabel.Y
        recData3.Y = recLabel.Y

        'Row 3 - Cover Condition

        GlobalReport.gC1PDF.DrawString("Cover Condition:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        ' Sound excludes all other flags. Otherwise each set flag adds "; " and a word, and the
        ' leading separator is stripped later. For example, Cracked and Missing give "; Cracked;
        ' Missing", which becomes "Cracked; Missing".
        If mrsInspection.Fields("Cover_Condition_Sound").Value = True Then
            sText = "Sound"
        Else
            If mrsInspection.Fields("Cover_Condition_Cracked").Value = True Then
                sText &= "; Cracked"
            End If

            If mrsInspection.Fields("Cover_Condition_Broken").Value = True Then
                sText &= "; Broken"
            End If

            If mrsInspection.Fields("Cover_Condition_Missing").Value = True Then
                sText &= "; Missing"
            End If

            If mrsInspection.Fields("Cover_Condition_Corroded").Value = True Then
                sText &= "; Corroded/Pitted"
            End If
            If mrsInspection.Fields("Cover_Condition_BoltsMissing").Value = True Then
                sText &= "; Bolts Missing"
            End If
            ' If reading this field throws, for instance when the recordset has no such column,
            ' the exception is swallowed and the flag is left out.
            Try
                If mrsInspection.Fields("Cover_Condition_Restraint_Missing").Value = True Then
                    sText &= "; Restraint Missing"
                End If

            Catch ex As Exception

            End Try

            Try
                If mrsInspection.Fields("Cover_Condition_Restraint_Defective").Value = True Then
                    sText &= "; Restraint Defective"
                End If
            Catch ex As Exception

            End Try
        End If

        ' Removes only the separator added before the first flag. No flags leaves an empty box.
        If sText.StartsWith("; ") Then sText = sText.Remove(0, 2)

        GlobalReport.gC1PDF.DrawString(sText, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData, cSpace)

        ' Must be cleared because row 4 appends with &=.
        sText = ""

        ' The next row is full-width, so only the label and the wide box move.
        recLabel.Y += mcTableFontHeight + 3
        recData.Y = recLabel.Y

        'Row 4 - Cover Type

        GlobalReport.gC1PDF.DrawString("Cover Type:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        ' Unlike Cover Condition, Solid does not exclude other flags. Solid plus Vented gives
        ' "Solid; Vented".
        If mrsInspection.Fields("Cover_Type_Solid").Value = True Then
            sText = "Solid"
        End If

        If mrsInspection.Fields("Cover_Type_Vented").Value = True Then
            sText &= "; Vented"
        End If

        If mrsInspection.Fields("Cover_Type_Gasketed").Value = True Then
            sText &= "; Gasketed"
        End If

        If mrsInspection.Fields("Cover_Type_Bolted").Value = True Then
            sText &= "; Bolted"
        End If

        If mrsInspection.Fields("Cover_Type_Inner_Cover").Value = True Then
            sText &= "; Inner Cover"
        End If

        If mrsInspection.Fields("Cover_Type_Locking").Value = True Then
            sText &= "; Locking"
        End If

        ' These three flags are read under a Try like the restraint flags above, so a failure to
        ' read one of them drops only that word.
        Try
            If mrsInspection.Fields("Cover_Type_Hatch_Single").Value = True Then
                sText &= "; Hatch Single"
            End If
        Catch ex As Exception

        End Try

        Try
            If mrsInspection.Fields("Cover_Type_Hatch_Double").Value = True Then
                sText &= "; Hatch Double"
            End If
        Catch ex As Exception

        End Try

        Try
            If mrsInspection.Fields("Cover_Type_Lamphole").Value = True Then
                sText &= "; Lamphole"
            End If
        Catch ex As Exception

        End Try


        If sText.StartsWith("; ") Then sText = sText.Remove(0, 2)

        GlobalReport.gC1PDF.DrawString(sText, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), sFormatLeft)

        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData, cSpace)

        ' The next row is two-column. recData2 is moved directly here, and recData is left behind
        ' until a full-width row needs it again.
        recLabel.Y += mcTableFontHeight + 3
        recLabel2.Y = recLabel.Y
        recData2.Y = recLabel.Y
        recData3.Y = recLabel.Y

        'Row 5 - Hole Diameter / # of Holes

        GlobalReport.gC1PDF.DrawString("Hole Diameter:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        ' The diameter goes through TextSub with no unit appended, unlike the other size fields.
        sCoverSize = TextSub(mrsInspection.Fields("Hole_Diameter").Value.ToString)
        GlobalReport.gC1PDF.DrawString(sCoverSize, mTableFont, Brushes.Black, RectangleF.Inflate(recData2, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData2, cSpace)

        GlobalReport.gC1PDF.DrawString("# of Holes:", mTableFont, Brushes.Black, recLabel2, sFormatRight)


        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Hole_Number").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recData3, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData3, cSpace)

        recLabel.Y += mcTableFontHeight + 3
        recLabel2.Y = recLabel.Y
        recData2.Y = recLabel.Y
        recData3.Y = recLabel.Y

        'Row 6 - Cover/Frame Fit / Insert Type

        GlobalReport.gC1PDF.DrawString("Cover/Frame Fit:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Cover_Frame_Fit").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recData2, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData2, cSpace)

        GlobalReport.gC1PDF.DrawString("Insert Type:", mTableFont, Brushes.Black, recLabel2, sFormatRight)

        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Cover_Insert_Type").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recData3, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData3, cSpace)

        sText = ""

        ' Clearing sText and moving recData prepare the full-width Insert Condition row.
        recLabel.Y += mcTableFontHeight + 3
        recData.Y = recLabel.Y

        'Row 7 - Insert Condition

        GlobalReport.gC1PDF.DrawString("Insert Condition:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        ' Here Sound is just one flag among the others, so "Sound; Leaking" is possible.
        If mrsInspection.Fields("Insert_Condition_Sound").Value = True Then
            sText = "Sound"
        End If

        If mrsInspection.Fields("Insert_Condition_PoorlyFitting").Value = True Then
            sText &= "; Poorly Fitting"
        End If

        If mrsInspection.Fields("Insert_Condition_Cracked").Value = True Then
            sText &= "; Cracked"
        End If

        If mrsInspection.Fields("Insert_Condition_Leaking").Value = True Then
            sText &= "; Leaking"
        End If

        If mrsInspection.Fields("Insert_Condition_InsertFell").Value = True Then
            sText &= "; Insert Fell"
        End If

        Try
            If mrsInspection.Fields("Insert_Condition_Corroded").Value = True Then
                sText &= "; Corroded"
            End If

        Catch ex As Exception

        End Try

        If sText.StartsWith("; ") Then sText = sText.Remove(0, 2)

        GlobalReport.gC1PDF.DrawString(sText, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData, cSpace)

        recLabel.Y += mcTableFontHeight + 3
        recData.Y = recLabel.Y

        'Row 8 - Adjustment Ring Material

        GlobalReport.gC1PDF.DrawString("Adjustment Ring Material:", mTableFont, Brushes.Black, recLabel, sFormatRight)
        ' The Try covers only the text. The box is still framed if the field read fails.
        Try
            GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Adjustment_Ring_Material").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), sFormatLeft)
        Catch ex As Exception

        End Try
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData, cSpace)

        recLabel.Y += mcTableFontHeight + 3
        recLabel2.Y = recLabel.Y
        recData2.Y = recLabel.Y
        recData3.Y = recLabel.Y

        'Row 9 - Adjustment Ring Type / Ring Height

        GlobalReport.gC1PDF.DrawString("Adjustment Ring Type:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        GlobalReport.gC1PDF.DrawString(mrsInspection.Fields("Adjustment_Ring_Type").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recData2, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData2, cSpace)

        GlobalReport.gC1PDF.DrawString("Ring Height:", mTableFont, Brushes.Black, recLabel2, sFormatRight)

        ' The unit is added only to non-empty text. For example, 4 becomes "4 in." imperial or "4
        ' mm" metric, and a null value gives an empty box.
        sText = mrsInspection.Fields("Adjustment_Ring_Height").Value.ToString
        If sText.Length > 0 Then
            sText += MeasurementUnits("Adjustment_Ring_Height")
            GlobalReport.gC1PDF.DrawString(sText, mTableFont, Brushes.Black, RectangleF.Inflate(recData3, -2, 0), sFormatLeft)
        End If
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData3, cSpace)


        ' Reset so the ring condition row starts from empty text.
        sText = ""

        recLabel.Y += mcTableFontHeight + 3
        recData.Y = recLabel.Y

        'Row 10 - Adjustment Ring Condition

        GlobalReport.gC1PDF.DrawString("Adjustment Ring Condition:", mTableFont, Brushes.Black, recLabel, sFormatRight)

        ' Same Sound-excludes-others rule as Cover Condition. The strip is inside the Else because
        ' "Sound" never starts with a separator.
        If mrsInspection.Fields("Ring_Condition_Sound").Value = True Then
            sText = "Sound"
        Else
            If mrsInspection.Fields("Ring_Condition_Cracked").Value = True Then
                sText &= "; Cracked"
            End If

            If mrsInspection.Fields("Ring_Condition_Broken").Value = True Then
                sText &= "; Broken"
            End If

            If mrsInspection.Fields("Ring_Condition_Corroded").Value = True Then
                sText &= "; Corroded/Pitted/Worn"
            End If

            If mrsInspection.Fields("Ring_Condition_Leaking").Value = True Then
                sText &= "; Leaking"
            End If

            If mrsInspection.Fields("Ring_Condition_PoorInstall").Value = True Then
                sText &= "; Poor Installation"
            End If


            If sText.StartsWith("; ") Then sText = sText.Remove(0, 2)
        End If

        GlobalReport.gC1PDF.DrawString(sText, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), sFormatLeft)
        GlobalReport.gC1PDF.DrawRectangle(Pens.SlateGray, recData, cSpace)
        ' The formats are disposed only after the last DrawString that uses them.
        sFormatRight.Dispose()
        sFormatLeft.Dispose()

    End Sub

    'Decimal inches into whole inches and a fraction in eighths, quarters or halves

    Private Function FractionalInches(dInches As Decimal) As String

        '' declare and set the value and the fractional portion and whole portion
        Dim iWholeValue As Int64 = CLng(Math.Truncate(dInches))
        ' Truncate rounds toward zero. 2.375 gives whole 2 and fraction 0.375. A negative value
        ' such as -1.5 gives fraction -0.5, which matches no case.
        Dim dFraction As Decimal = dInches - iWholeValue

        Dim sFractionalPortion As String

        ' The first case that is True wins. Only exact eighths, quarters and the half produce a
        ' glyph. A whole part of 0 is still printed, so 0.5 gives "0½".
        Select Case True

            Case dFraction = 0.125
                sFractionalPortion = iWholeValue & "⅛"

            Case dFraction = 0.375
                sFractionalPortion = iWholeValue & "⅜"

            Case dFraction = 0.625
                sFractionalPortion = iWholeValue & "⅝"

            Case dFraction = 0.875
                sFractionalPortion = iWholeValue & "⅞"

            Case dFraction = 0.25
                sFractionalPortion = iWholeValue & "¼"

            Case dFraction = 0.75
                sFractionalPortion = iWholeValue & "¾"

            Case dFraction = 0.5
                sFractionalPortion = iWholeValue & "½"

            ' Any other fraction, including 0, returns the full decimal text. 3.1 gives "3.1",
            ' formatted by the current culture.
            Case Else
                sFractionalPortion = dInches.ToString

        End Select

        Return sFractionalPortion

    End Function

    ''' <summary>
    ''' Draws a square box at Position with a caption 3 to its right, and marks it with × when
    ''' Checked.
    ''' </summary>
    Private Sub DrawCheckBox(Caption As String, Checked As Boolean, Position As PointF)

        Dim recCheckBox As RectangleF = Nothing
        Dim recText As RectangleF = Nothing
        Dim sFormatLeft As New StringFormat

        ' Centered both ways so the × sits in the middle of the box.
        sFormatLeft.Alignment = StringAlignment.Center
        sFormatLeft.LineAlignment = StringAlignment.Center


        recText.Size = GlobalReport.gC1PDF.MeasureString(Caption, mTableFont, -1)

        recCheckBox.Location = Position

        recCheckBox.Height = GlobalReport.gC1PDF.MeasureString("×", mTableFont, -1).Height
        ' The box is square, with its side equal to the measured height of the × glyph in the
        ' table font.
        recCheckBox.Width = recCheckBox.Height
        recText.Y = Position.Y
        recText.X = recCheckBox.Right + 3

        If Checked Then
            GlobalReport.gC1PDF.DrawString("×", mTableFont, Brushes.Black, RectangleF.Inflate(recCheckBox, -1, 0), sFormatLeft)
        End If

        ' Drawn after the mark so the frame lies on top, with a corner size of 1.
        GlobalReport.gC1PDF.DrawRectangle(Pens.Black, recCheckBox, New SizeF(1, 1))
        GlobalReport.gC1PDF.DrawString(Caption, mTableFont, Brushes.Black, recText)
        sFormatLeft.Dispose()

    End Sub

    ''' <summary>
    ''' Returns a suffix with a leading space, ready to append to a number. The unit depends on the
    ''' field name's group and mIsImperial.
    ''' </summary>
    Private Function MeasurementUnits(FieldName As String) As String

        Select Case FieldName

            Case "PressureValue"

                If mIsImperial Then
                    Return " psi"
                Else
                    Return " kPa"
                End If

            ' Cover sizes use metres in metric mode but inches in imperial mode.
            Case "Cover_Size"

                If mIsImperial Then
                    Return " in."
                Else
                    Return " m"
                End If

            ' Smaller frame, wall and ring dimensions use inches or millimetres.
            Case "Frame_Bearing_Surface_Width", "Frame_Bearing_Surface_Depth", "Frame_Clear_Open_Diam", "Frame_Offset_Distance", "Frame_Depth", "Chimney_Clear_Opening", "Wall_Diam", "Wall_BySize", "Diam_1", "Diam_2", "Dimension1", "Dimension2", "Adjustment_Ring_Height"

                If mIsImperial Then
                    Return " in."
                Else
                    Return " mm"
                End If

            ' These depths mix units: feet in imperial mode but millimetres in metric mode.
            Case "Chimney_Depth", "Cone_Depth", "Wall_Depth"

                If mIsImperial Then
                    Return " ft."
                Else
                    Return " mm"
                End If


            ' Both spellings of rim-to-invert are listed because string Select Case matching is
            ' case-sensitive under the default binary comparison.
            Case "Rim_To_Invert", "Depth", "Distance", "Rim_to_Invert"

                If mIsImperial Then
                    Return " ft."
                Else
                    Return " m"
                End If

            ' Any unlisted name, including a misspelled one, gets the same ft./m pair as the group
            ' above.
            Case Else

                If mIsImperial Then
                    Return " ft."
                Else
                    Return " m"
                End If

        End Select

    End Function


End Class
