' Draws the inspection header block of a PDF report and turns header field values into the text
' shown in page headers. DrawInspectionInfo lays out a two-column table of labels and bordered
' value boxes from the current inspection record in mrsInspection, stepping a shared label
' rectangle down the page row by row. HeaderTextSubstitute resolves header placeholders and
' reformats dates, times and, when mReportInfo.PACP is set, coded field values; it calls
' DiscNameGet for the {DiscName} token. Both helper functions use the same error handler, which
' skips one known error number and otherwise asks the user to abort, retry or ignore.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Partial Public Class ReportPrinter6

    ''' <summary>
    ''' Every row is placed from recInsp alone, so the caller must pass an area tall enough for the
    ''' whole block. With recInsp at Top 0 the eleven single-line rows run from Y 12 to Y 212 in
    ''' 20-unit steps, Location Details sits at 232 and Surface Type at 260, and the block ends at
    ''' 284.
    ''' </summary>
    Private Sub DrawInspectionInfo(recInsp As RectangleF)
        'Print the overall inspection info at the top of the report.

        Dim xrcBorder As SizeF, xrcCell As RectangleF, xrcValue As RectangleF
        Dim xrcPurpose As RectangleF, xrcLocDets As RectangleF, xrcSurfType As RectangleF
        Dim xrc As RectangleF
        ' Right-aligned, vertically centred labels line up against their value boxes; the top
        ' variant is for the taller rows, and the multi-cell format lets long text wrap from the
        ' top-left corner.
        Dim sfLeftAlign As New StringFormat, sfRightAlign As New StringFormat
        Dim sfTopAlign As New StringFormat, sfMultiCell As New StringFormat
        Dim fntCell As Font, fntPur As Font
        Dim strValue As String = ""
        Dim strPre As String

        ' Only some labels use this bold face; the others are drawn in the plain mTableFont.
        fntCell = New Font(mTableFont, FontStyle.Bold)
        fntPur = New Font("Calibri", 9, FontStyle.Regular, GraphicsUnit.Point)

        ' This 2 by 2 size is the third argument to every DrawRectangle call, so changing it
        ' changes every box in the block at once.
        xrcBorder.Height = 2
        xrcBorder.Width = xrcBorder.Height

        ' The label column is 85 wide and each row is 16 high. The 12-unit top offset leaves a gap
        ' above the first row.
        xrcCell.X = recInsp.Left + 2
        xrcCell.Y = recInsp.Top + 12
        xrcCell.Width = 85
        xrcCell.Height = 16

        ' The value box starts 4 units right of the label column. Its width subtracts the 85-unit
        ' label, the 2-unit left inset and that 4-unit gap, plus 6 units of right margin. For a
        ' recInsp width of 300 the box is 203 wide and ends 6 units inside the right edge.
        xrcValue.X = xrcCell.Right + 4
        xrcValue.Y = xrcCell.Y
        xrcValue.Height = xrcCell.Height
        xrcValue.Width = recInsp.Width - xrcCell.Width - 12

        ' These multi-line boxes share the value column's X and width and differ only in height.
        xrcLocDets.Height = 24
        xrcLocDets.Width = xrcValue.Width
        xrcLocDets.X = xrcValue.X

        xrcPurpose.Height = 36
        xrcPurpose.Width = xrcValue.Width
        xrcPurpose.X = xrcValue.X

        xrcSurfType.Height = 48
        xrcSurfType.Width = xrcValue.Width
        xrcSurfType.X = xrcValue.X

        sfRightAlign.Alignment = StringAlignment.Far
        sfRightAlign.LineAlignment = StringAlignment.Center

        sfTopAlign.Alignment = StringAlignment.Far
        sfTopAlign.LineAlignment = StringAlignment.Near

        sfLeftAlign.Alignment = StringAlignment.Near
        sfLeftAlign.LineAlignment = StringAlignment.Center

        sfMultiCell.Alignment = StringAlignment.Near
        sfMultiCell.LineAlignment = StringAlignment.Near


        'Print the data after the labels
        '-------------------------------
        gC1PDF.DrawString("Surveyed By:", fntCell, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        ' Inflate with -2, 0 returns a copy that is 2 units narrower on each side, so the text
        ' never touches the border. The same inset is used on every row.
        gC1PDF.DrawString(mrsInspection("Surveyed_By").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        ' Each row advances by its height plus a 4-unit gap, 20 in all. The value box must be
        ' moved to match, or it would stay on the previous row.
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Certificate #:", fntCell, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        gC1PDF.DrawString(mrsInspection("Certificate_Number").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Date:", fntCell, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        Dim strDate As String
        ' A DBNull date or time becomes an empty string because CDate cannot convert DBNull. If
        ' both are null the row shows only the two-space separator.
        If Not IsDBNull(mrsInspection("Date").Value) Then
            strDate = CDate((mrsInspection("Date").Value)).ToString(mstrDateFormat)
        Else
            strDate = ""
        End If
        Dim strTime As String
        If Not IsDBNull(mrsInspection("Time").Value) Then
            strTime = CDate(mrsInspection("Time").Value).ToString(mstrTimeFormat)
        Else
            strTime = ""
        End If
        ' Date and time come from separate columns and are joined on one line with two spaces
        ' between them.
        gC1PDF.DrawString(strDate & "  " & strTime, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Media Label:", mTableFont, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        gC1PDF.DrawString(mrsInspection("Media_Label").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Purpose:", mTableFont, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)

        strValue = mrsInspection("Purpose").Value.ToString
        ' Purpose text uses the smaller 9-point Calibri font so longer values fit the single-line
        ' box.
        gC1PDF.DrawString(strValue, fntPur, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Pre-Cleaning:", fntCell, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        gC1PDF.DrawString(mrsInspection("Pre-Cleaning").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Surcharge Evidence:", mTableFont, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        gC1PDF.DrawString(mrsInspection("Evidence_Surcharge").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Date Cleaned:", mTableFont, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        ' This uses the same null guard as the inspection date. strDate is reused here, so it must
        ' be reassigned on both branches.
        If Not IsDBNull(mrsInspection("Date_Cleaned").Value) Then
            strDate = CDate((mrsInspection("Date_Cleaned").Value)).ToString(mstrDateFormat)
        Else
            strDate = ""
        End If
        gC1PDF.DrawString(strDate, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Weather:", mTableFont, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        gC1PDF.DrawString(mrsInspection("Weather").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y


        gC1PDF.DrawString("Pressure:", mTableFont, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        ' Any exception while reading or drawing the pressure value is swallowed. In that case the
        ' row keeps its label and empty box, and drawing continues with the next row.
        Try
            strValue = mrsInspection("PressureValue").Value.ToString
            ' The unit text is appended only when a value exists, so an empty pressure stays blank
            ' rather than showing a lone unit.
            If strValue.Length > 0 Then strValue = strValue & MeasurementUnits("PressureValue")
            gC1PDF.DrawString(strValue, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)
        Catch ex As Exception

        End Try

        'Bump the cell to the next row
        '-----------------------------
        xrcCell.Y += xrcCell.Height + 4
        xrcValue.Y = xrcCell.Y

        gC1PDF.DrawString("Inspection Status:", mTableFont, Brushes.Black, xrcCell, sfRightAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcValue, xrcBorder)
        strValue = mrsInspection("Inspection_Status").Value.ToString
        ' The stored status text is rewritten to a different spelling for display only; the record
        ' itself is not changed.
        If strValue = "Decent Inspection" Then strValue = "Descent Inspection"
        gC1PDF.DrawString(strValue, mTableFont, Brushes.Black, RectangleF.Inflate(xrcValue, -2, 0), sfLeftAlign)
        strValue = ""

        ' From here the rows are taller, so xrcLocDets (24 high) replaces the single-line value
        ' box. xrcValue is no longer moved after this point.
        xrcCell.Y += xrcCell.Height + 4
        xrcLocDets.Y = xrcCell.Y

        ' The top-aligned label keeps the caption level with the first line of the wrapped text
        ' instead of centring it against the taller box.
        gC1PDF.DrawString("Location Details:", mTableFont, Brushes.Black, xrcCell, sfTopAlign)
        gC1PDF.DrawRectangle(Pens.LightSlateGray, xrcLocDets, xrcBorder)
        gC1PDF.DrawString(mrsInspection("Location_Details").Value.ToString, mTableFont, Brushes.Black, RectangleF.Inflate(xrcLocDets, -2, 0), sfMultiCell)

        ' The step uses the 24-unit box height rather than the 16-unit row height, so the next row
        ' clears the taller box.
        xrcCell.Y += xrcLocDets.Height + 4
        xrcLocDets.Y = xrcCell.Y

        gC1PDF.DrawString("Surface Type:", mTableFont, Brushes.Black, xrcCell, sfTopAlign)
        ' strValue is cleared so that no earlier field's text leaks into the surface list.
        strValue = ""
        ' Each true flag appends its name after a "; " separator, and only the leading separator
        ' is stripped afterwards. For example, if Asphalt is false and Gravel and Other are true,
        ' the string builds "; Gravel; Other" and becomes "Gravel; Other". If every flag is false
        ' the box is left empty.
        If (mrsInspection("Surface_Type_Asphalt").Value = True) Then strValue = "Asphalt"
        If (mrsInspection("Surface_Type_ConcretePavement").Value = True) Then strValue = strValue & "; Concrete Pavement"
        If (mrsInspection("Surface_Type_ConcreteCollar").Value = True) Then strValue = strValue & "; Concrete Collar"
        If (mrsInspection("Surface_Type_GrassDirt").Value = True) Then strValue = strValue & "; Grass/Dirt"
        If (mrsInspection("Surface_Type_Gravel").Value = True) Then strValue = strValue & "; Gravel"
        If (mrsInspection("Surface_Type_Other").Value = True) Then strValue = strValue & "; Other"
        If strValue.StartsWith("; ") Then strValue = strValue.Remove(0, 2)

        gC1PDF.DrawString(strValue, mTableFont, Brushes.Black, RectangleF.Inflate(xrcLocDets, -2, 0), sfMultiCell)
        ' This box is drawn after its text, with a darker pen than the other rows.
        gC1PDF.DrawRectangle(Pens.SlateGray, xrcLocDets, xrcBorder)

        ' The fonts and string formats were created here, so they are released here once all
        ' drawing calls have finished.
        fntCell.Dispose()
        fntPur.Dispose()
        sfLeftAlign.Dispose()
        sfRightAlign.Dispose()
        sfTopAlign.Dispose()
        sfMultiCell.Dispose()
    End Sub

    ''' <summary>
    ''' The result is built in three passes, and a later pass overwrites an earlier one. First,
    ''' placeholder tokens are replaced. Second, the configured date and time fields are
    ''' reformatted. Third, if mReportInfo.PACP is set, field values are replaced by short codes.
    ''' Any field not matched in any pass comes back as strText unchanged.
    ''' </summary>
    Private Function HeaderTextSubstitute(strText As String, strFieldName As String) As String
        ' Error 6 (overflow) resumes at the next statement. Any other error prompts the user, and
        ' Abort returns whatever value had been assigned so far.
        On Error GoTo ErrHandler

        'Predefined sub
        '------------------------------------------------
        Select Case strFieldName
            ' The current page number is accepted with or without braces and is converted
            ' implicitly to the returned string.
            Case "CurrentPage"
                HeaderTextSubstitute = gC1PDF.CurrentPage
            Case "{CurrentPage}"
                HeaderTextSubstitute = gC1PDF.CurrentPage
            Case "{DiscName}"
                HeaderTextSubstitute = DiscNameGet()
            Case "{Date}"
                HeaderTextSubstitute = Format$(Now, mReportInfo.DateFormat)
            Case "{Time}"
                HeaderTextSubstitute = Format$(Now, mReportInfo.TimeFormat)
            Case Else
                HeaderTextSubstitute = strText
        End Select
        ' The first true case wins. If DateField and TimeField name the same field, the text is
        ' formatted with the date format, a space and the time format. If neither matches, the
        ' result from the first pass stands.
        Select Case True
            Case (strFieldName = mReportInfo.DateField) And (strFieldName = mReportInfo.TimeField)
                HeaderTextSubstitute = Format(strText, mReportInfo.DateFormat & " " & mReportInfo.TimeFormat)
            Case (strFieldName = mReportInfo.DateField) And (strFieldName <> mReportInfo.TimeField)
                HeaderTextSubstitute = Format(strText, mReportInfo.DateFormat)
            Case (strFieldName = mReportInfo.TimeField) And (strFieldName <> mReportInfo.DateField)
                HeaderTextSubstitute = Format(strText, mReportInfo.TimeFormat)
        End Select


        ' Date_Cleaned is reformatted whenever PACP is set, even when AutoSubDisable turns off the
        ' code substitutions below.
        If (mReportInfo.PACP) Then
            If (Not mReportInfo.AutoSubDisable) Then
                'PACP Type data substitution is required - this is a policy component
                'IDs will be substituted
                '-------------------------------------------------------------------
                If strFieldName = "Material" Then
                    ' Material names are matched exactly, including case and punctuation. A
                    ' spelling variant falls to Case Else and is returned unchanged.
                    Select Case strText
                        Case "Asbestos Cement"
                            HeaderTextSubstitute = "AC"
                        Case "Brick"
                            HeaderTextSubstitute = "BR"
                        Case "Cast Iron"
                            HeaderTextSubstitute = "CAS"
                        Case "Clay Tile"
                            HeaderTextSubstitute = "CT"
                        Case "Concrete Pipe (non-reinforced)"
                            HeaderTextSubstitute = "CP"
                        Case "Concrete Segments (bolted)"
                            HeaderTextSubstitute = "CSB"
                        Case "Concrete Segments (unbolted)"
                            HeaderTextSubstitute = "CSU"
                        Case "Corrugated Metal Pipe"
                            HeaderTextSubstitute = "CMP"
                        Case "Ductile Iron Pipe"
                            HeaderTextSubstitute = "DIP"
                        Case "Fiberglass Reinforced Pipe"
                            HeaderTextSubstitute = "FRP"
                        Case "Glass Reinforced Cement"
                            HeaderTextSubstitute = "GRC"
                        Case "Not Known"
                            HeaderTextSubstitute = "XXX"
                        Case "Other"
                            HeaderTextSubstitute = "ZZZ"
                        Case "Pitch Fiber (Orangeburg)"
                            HeaderTextSubstitute = "OB"
                        Case "Plastic/Steel Composite"
                            HeaderTextSubstitute = "PSC"
                        Case "Polyethylene"
                            HeaderTextSubstitute = "PE"
                        Case "Polypropylene"
                            HeaderTextSubstitute = "PP"
                        Case "Polyvinyl Chloride"
                            HeaderTextSubstitute = "PVC"
                        Case "Reinforced Concrete Pipe"
                            HeaderTextSubstitute = "RCP"
                        Case "Reinforced Plastic Pipe (Truss Pipe)"
                            HeaderTextSubstitute = "RPM"
                        Case "Steel Pipe"
                            HeaderTextSubstitute = "SP"
                        Case "Transite Pipe"
                            HeaderTextSubstitute = "TTE"
                        Case "Vitrified Clay Pipe"
                            HeaderTextSubstitute = "VCP"
                        Case Else
                            HeaderTextSubstitute = strText
                    End Select
                End If

                ' Purpose names map to single-letter codes. As with materials, the match is
                ' case-sensitive.
                If strFieldName = "Purpose" Then
                    Select Case strText
                        Case "Capital Improvement Program Assessment"
                            HeaderTextSubstitute = "G"
                        Case "Infiltration/Inflow Investigation"
                            HeaderTextSubstitute = "B"
                        Case "Maintenance Related"
                            HeaderTextSubstitute = "A"
                        Case "Not Known"
                            HeaderTextSubstitute = "Z"
                        Case "Post Rehabilitation Survey"
                            HeaderTextSubstitute = "C"
                        Case "Pre-Acceptance"
                            HeaderTextSubstitute = "E"
                        Case "Pre-Rehabilitation Survey"
                            HeaderTextSubstitute = "D"
                        Case "Resurvey"
                            HeaderTextSubstitute = "H"
                        Case "Reversal"
                            HeaderTextSubstitute = "V"
                        Case "Routine Assessment"
                            HeaderTextSubstitute = "F"
                        Case Else
                            HeaderTextSubstitute = strText
                    End Select
                End If

                If strFieldName = "Lining_Method" Then
                    ' Unlike Material and Purpose, lining methods are upper-cased before matching,
                    ' so "Cured in Place" also maps to "CP". The unmatched case still returns the
                    ' original casing.
                    Select Case UCase(strText)
                        Case "CURED IN PLACE"
                            HeaderTextSubstitute = "CP"
                        Case "FOLD AND FORM OR DEFORM/REFORM"
                            HeaderTextSubstitute = "FF"
                        Case "OTHER"
                            HeaderTextSubstitute = "ZZ"
                        Case "SEGMENTED PANEL"
                            HeaderTextSubstitute = "SN"
                        Case "SEGMENTED PIPE"
                            HeaderTextSubstitute = "SP"
                        Case "SPIRAL WOUND"
                            HeaderTextSubstitute = "SW"
                        Case Else
                            HeaderTextSubstitute = strText
                    End Select
                End If

                ' Flow control values are matched without regard to case, in the same way as
                ' lining methods.
                If strFieldName = "Flow_Control" Then
                    Select Case UCase(strText)
                        Case "PLUGGED"
                            HeaderTextSubstitute = "P"
                        Case "LIFT STATION"
                            HeaderTextSubstitute = "L"
                        Case "BYPASSED"
                            HeaderTextSubstitute = "B"
                        Case "DE-WATERED USING JETTER"
                            HeaderTextSubstitute = "D"
                        Case "NOT CONTROLLED"
                            HeaderTextSubstitute = "N"
                        Case Else
                            HeaderTextSubstitute = strText
                    End Select
                End If
            End If

            If strFieldName = "Date_Cleaned" Then
                HeaderTextSubstitute = Format(strText, mReportInfo.DateFormat)
            End If
        End If

        Exit Function
ErrHandler:
        ' Error 6 (overflow) is resumed silently at the next statement, leaving the return value
        ' as last assigned.
        Select Case Err.Number
            Case 6
                Resume Next
        End Select
        ' Retry re-runs the failing statement and Ignore skips it. Abort exits and returns the
        ' value assigned so far, which is Nothing if no assignment was reached.
        Select Case MessageBox.Show(Err.Description, ProcedureName(), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            Case DialogResult.Abort
                'Exit the procedure - skip next step
                Exit Function
            Case DialogResult.Retry
                Resume
            Case DialogResult.Ignore
                Resume Next
        End Select
    End Function

    ''' <summary>
    ''' Returns the volume label when the database sits on a CD-ROM drive. Otherwise it returns the
    ''' full path two directory levels above the database file. For example, a database path of
    ''' C:\Jobs\Site1\data.mdb yields C:\Jobs.
    ''' </summary>
    Private Function DiscNameGet() As String
        On Error GoTo ErrHandler
        Dim DrvInfoObj As IO.DriveInfo

        ' DriveInfo is built from the drive root of gstrDBPath, so that path must be rooted for
        ' the drive type to be read.
        DrvInfoObj = New IO.DriveInfo(IO.Path.GetPathRoot(gstrDBPath))

        Dim strDisc As String
        If DrvInfoObj.DriveType = IO.DriveType.CDRom Then
            strDisc = DrvInfoObj.VolumeLabel
        Else
            ' GetDirectoryName is applied twice: the first call drops the file name, and the
            ' second drops its containing folder.
            strDisc = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(gstrDBPath))
        End If

        DiscNameGet = strDisc

        Exit Function
ErrHandler:
        ' Error 94 (invalid use of Null) is resumed at the next statement without showing the user
        ' a message.
        Select Case Err.Number
            Case 94
                Resume Next
        End Select
        Select Case MessageBox.Show(Err.Description, ProcedureName(), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            Case DialogResult.Abort
                'Exit the procedure - skip next step
                Exit Function
            Case DialogResult.Retry
                Resume
            Case DialogResult.Ignore
                Resume Next
        End Select

    End Function

End Class
