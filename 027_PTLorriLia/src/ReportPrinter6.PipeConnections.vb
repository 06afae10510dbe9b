' Draws parts of a PDF report page through the class's gC1PDF object: a two-column grid of
' snapshot images with captions, and a table of pipe connections for the manhole in mCurrentMHID.
' DrawInfoPipeConnections first draws nine header cells, recording each column's left offset and
' width in arrays indexed 1 to 9. It then reads MHRuns rows ordered by Pipe_Number and drops each
' wanted field into its column by field name. AlternateValue rewrites stored values for display.
' The table also relies on class members mconLorriLiaMACP, mIsImperial and MeasurementUnits.
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic.FileIO
Imports PT.LorriLia.SharedFunctions6
Imports PT.GlobalReport

Partial Public Class ReportPrinter6

#Region "Private functions and subs"
    ''' <summary>
    ''' Translates a stored value for display according to the field it came from. Material names
    ''' become short codes, for example "Polyvinyl Chloride" gives "PVC". Component works the other
    ''' way, turning a code into words, so "CMI" gives "Chimney Interior". A field other than these
    ''' two, or a value with no matching case, comes back unchanged, so an unmapped material prints
    ''' in full.
    ''' </summary>
    Private Function AlternateValue(ByVal strField As String, _
                                    ByVal strDBValue As String) _
                             As Object

        Select Case strField
            Case "Material"
                Select Case strDBValue
                    Case "Asbestos Cement"
                        Return "AC"
                    Case "Brick"
                        Return "BR"
                    Case "Cast Iron"
                        Return "CAS"
                    Case "Corrugated Metal Pipe"
                        Return "CMP"
                    Case "Concrete Pipe (non-reinforced)"
                        Return "CP"
                    Case "Concrete Segments (bolted)"
                        Return "CSB"
                    Case "Concrete Segments (unbolted)"
                        Return "CSU"
                    Case "Clay Tile"
                        Return "CT"
                    Case "Ductile Iron Pipe"
                        Return "DIP"
                    Case "Fiberglass Reinforced Pipe"
                        Return "FRP"
                    Case "Glass Reinforced Cement"
                        Return "GRC"
                    Case "Pitch Fiber (Orangeburg)"
                        Return "OB"
                    Case "Polyethylene"
                        Return "PE"
                    Case "Polypropylene"
                        Return "PP"
                    Case "Plastic/Steel Composite"
                        Return "PSC"
                    Case "Polyvinyl Chloride"
                        Return "PVC"
                    Case "Reinforced Concrete Pipe"
                        Return "RCP"
                    Case "Reinforced Plastic Pipe (Truss Pipe)"
                        Return "RPM"
                    Case "Steel Pipe"
                        Return "SP"
                    Case "Transite Pipe"
                        Return "TTE"
                    Case "Vitrified Clay Pipe"
                        Return "VCP"
                    Case "Wood"
                        Return "WD"
                    Case "Not Known"
                        Return "XXX"
                    Case "Other"
                        Return "ZZZ"
                    Case Else
                        'Should never get here
                        Return strDBValue
                End Select
            ' Component maps from code to description, the reverse direction of the Material
            ' branch above.
            Case "Component"

                Select Case strDBValue
                    Case "B"
                        Return "Bench"
                    Case "C"
                        Return "Channel"
                    Case "CME"
                        Return "Chimney Exterior"
                    Case "CMI"
                        Return "Chimney Interior"
                    Case "COE"
                        Return "Cone Exterior"
                    Case "COI"
                        Return "Cone Interior"
                    Case "WE"
                        Return "Wall Exterior"
                    Case "WI"
                        Return "Wall Interior"
                    Case Else
                        'Return unaltered value
                        Return strDBValue
                End Select
            Case Else
                'Return unaltered value
                Return strDBValue
        End Select
    End Function
    ''' <summary>
    ''' Lays the images out as a two-column grid at fixed positions in points: each image is 252 by
    ''' 189.36, starting at X 46.8, Y 57.6, with a 36-point caption box directly beneath it. Each
    ''' caption is the file name without its folder or extension. An empty array draws nothing.
    ''' </summary>
    Private Sub DrawSnapshots(ByVal recBorder As RectangleF, ByVal Filenames As String())
        Dim recImages As RectangleF, recCaptions As RectangleF
        Dim strfCaptions As StringFormat
        Dim fntBold As Font
        Dim X As Integer

        strfCaptions = New StringFormat
        fntBold = New Font("Calibri", 11, FontStyle.Regular, GraphicsUnit.Point)
        recImages = New RectangleF
        recCaptions = New RectangleF

        recImages.Width = 252
        recImages.Height = 189.36
        recImages.X = 46.8
        recImages.Y = 57.6

        recCaptions.Width = recImages.Width
        recCaptions.Height = 36
        recCaptions.X = recImages.X
        recCaptions.Y = recImages.Bottom

        strfCaptions.Alignment = StringAlignment.Near
        strfCaptions.LineAlignment = StringAlignment.Near

        For X = 0 To Filenames.Length - 1

            ' The Using block disposes each bitmap right after drawing, so only one image file
            ' stays open and locked at a time.
            Using bmpSnapshot As New Bitmap(Filenames(X))
                gC1PDF.DrawImage(bmpSnapshot, recImages)
            End Using
            gC1PDF.DrawString(System.IO.Path.GetFileNameWithoutExtension(Filenames(X)), fntBold, Brushes.Black, recCaptions, strfCaptions)

            ' An even index has just filled the left cell, so the next image moves right by its
            ' width plus a 14.4 gap: 46.8 + 252 + 14.4 = 313.2. An odd index has filled the right
            ' cell, so X returns to 46.8 and Y drops by image plus caption height: 57.6 + 189.36 +
            ' 36 = 282.96.
            If X Mod 2 = 0 Then
                recImages.X = recImages.X + (recImages.Width + 14.4)
                recCaptions.X = recImages.X
            Else
                recImages.X = 46.8
                recImages.Y = recImages.Y + (recImages.Height + 36)
                recCaptions.X = recImages.X
                recCaptions.Y = recImages.Bottom
            End If

        Next
        strfCaptions.Dispose()
        fntBold.Dispose()

    End Sub
    ''' <summary>
    ''' Draws the pipe-connection table inside recBorder: a dark header row, then one 12-point row
    ''' per MHRuns record until the border's bottom is reached. Records that do not fit are not
    ''' drawn.
    ''' </summary>
    Private Sub DrawInfoPipeConnections(ByVal recBorder As RectangleF)
        Dim fntTitle As Font, fntData As Font
        Dim strfHeading As StringFormat, strfAlignLeft As StringFormat, strfAlignCenter As StringFormat
        Dim strfAlignRight As StringFormat, strfHeadingLeft As StringFormat
        Dim rsPipeData As ADODB.Recordset
        Dim recCell As RectangleF
        Dim lngX As Long, blnAlternateBackground As Boolean
        Dim lngWidths() As Long, lngOffsets() As Long
        Dim strText As String, strSQL As String
        Dim lngStep As Long
        Dim fld As ADODB.Field
        Dim blnSkipField As Boolean
        Dim strfCurrent As StringFormat
        Dim lngRowBreak As Long
        Dim rgbColor As System.Drawing.Color
        Dim DefaultBrush As System.Drawing.SolidBrush

        fntTitle = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
        fntData = New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)

        strfHeading = New StringFormat
        strfHeadingLeft = New StringFormat
        strfAlignLeft = New StringFormat
        strfAlignCenter = New StringFormat
        strfAlignRight = New StringFormat

        rsPipeData = New ADODB.Recordset

        ' Columns are numbered 1 to 9, so element 0 of each array is never used.
        ReDim lngOffsets(9)
        ReDim lngWidths(9)

        strText = ""
        rgbColor = System.Drawing.Color.FromArgb(64, 64, 64)
        DefaultBrush = New System.Drawing.SolidBrush(rgbColor)

        ' Column widths derive from this base. Pipe, Clock and Dir are 35, Rim to Invert 40, Shape
        ' 55, and Material, Size and Seal Condition 75 each, 425 in total before the last column.
        lngStep = 75

        strfHeading.Alignment = StringAlignment.Center
        strfHeading.LineAlignment = StringAlignment.Far

        strfAlignLeft.Alignment = StringAlignment.Near
        strfAlignLeft.LineAlignment = StringAlignment.Center

        strfAlignCenter.Alignment = StringAlignment.Center
        strfAlignCenter.LineAlignment = StringAlignment.Center

        strfAlignRight.Alignment = StringAlignment.Far
        strfAlignRight.LineAlignment = StringAlignment.Center

        strfHeadingLeft.Alignment = StringAlignment.Near
        strfHeadingLeft.LineAlignment = StringAlignment.Far

        'Table header
        recCell.X = recBorder.X + 6
        recCell.Y = recBorder.Y + 12
        ' The header row is one and a half title-font line heights tall, and the header text sits
        ' at the bottom of each cell.
        recCell.Height = fntTitle.Height * 1.5
        lngX = 1
        recCell.Width = lngStep - 40
        ' The arrays are Long, so fractional positions are rounded to whole points when the data
        ' rows reuse them.
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Pipe", fntTitle, Brushes.White, recCell, strfHeading)

        lngX = lngX + 1
        recCell.X = recCell.Right
        recCell.Width = lngStep - 40
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Clock", fntTitle, Brushes.White, recCell, strfHeading)

        lngX = lngX + 1
        recCell.X = recCell.Right
        recCell.Width = lngStep - 35
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Rim to Invert", fntTitle, Brushes.White, recCell, strfHeading)

        lngX = lngX + 1
        recCell.X = recCell.Right
        recCell.Width = lngStep - 40
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Dir", fntTitle, Brushes.White, recCell, strfHeading)

        lngX = lngX + 1
        recCell.X = recCell.Right
        recCell.Width = lngStep
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Material", fntTitle, Brushes.White, recCell, strfHeading)

        lngX = lngX + 1
        recCell.X = recCell.Right
        recCell.Width = lngStep - 20
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Shape", fntTitle, Brushes.White, recCell, strfHeading)

        lngX = lngX + 1
        recCell.X = recCell.Right
        recCell.Width = lngStep
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Size", fntTitle, Brushes.White, recCell, strfHeading)

        lngX = lngX + 1
        recCell.X = recCell.Right
        recCell.Width = lngStep
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Seal Condition", fntTitle, Brushes.White, recCell, strfHeadingLeft)

        lngX = lngX + 1
        recCell.X = recCell.Right
        ' The last column takes the remaining width. The table starts 6 in from the border, and 12
        ' is subtracted, so it also ends 6 short of the right edge. For example, a 540-wide border
        ' gives 540 - 425 - 12 = 103.
        recCell.Width = recBorder.Width - _
                        lngWidths(1) - lngWidths(2) - lngWidths(3) - lngWidths(4) - _
                        lngWidths(5) - lngWidths(6) - lngWidths(7) - lngWidths(8) - _
                        12
        lngOffsets(lngX) = recCell.X
        lngWidths(lngX) = recCell.Width

        gC1PDF.FillRectangle(DefaultBrush, recCell)
        gC1PDF.DrawString("Special Condition", fntTitle, Brushes.White, recCell, strfHeadingLeft)

        'Table Data
        strSQL = "SELECT * FROM MHRuns WHERE " & _
                        "MHID = " & mCurrentMHID & " ORDER BY " & _
                        "Pipe_Number"

        ' The static read-only cursor returns one record per pipe for this manhole, in Pipe_Number
        ' order.
        rsPipeData.Open(strSQL, mconLorriLiaMACP, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
        ' lngRowBreak holds the header's bottom so the first data row starts just under it. It is
        ' then set to 0, and later rows stack on the previous row's bottom.
        lngRowBreak = recCell.Bottom
        recCell.Height = 12

        Do While Not rsPipeData.EOF
            'Move to next line
            If lngRowBreak > 0 Then
                recCell.Y = lngRowBreak
                lngRowBreak = 0
            Else
                recCell.Y = recCell.Bottom
            End If

            'Have we filled the page height?
            If recCell.Y + recCell.Height >= recBorder.Bottom Then
                Exit Do
            End If

            ' Cells are placed by field name rather than field order, so the column order of the
            ' query does not matter. Fields not named below, including Diam_2, are skipped. Diam_2
            ' only appears inside the Size text.
            For Each fld In rsPipeData.Fields
                blnSkipField = False

                strfCurrent = strfAlignCenter

                Select Case fld.Name

                    Case "Pipe_Number"
                        recCell.X = lngOffsets(1)
                        recCell.Width = lngWidths(1)
                    Case "Clock_Position"
                        recCell.X = lngOffsets(2)
                        recCell.Width = lngWidths(2)

                        ' Clock positions are padded to two digits, so 3 prints as "03".
                        strText = fld.Value.ToString.PadLeft(2, "0"c)
                    Case "Rim_To_Invert"
                        recCell.X = lngOffsets(3)
                        recCell.Width = lngWidths(3)

                        ' A null value leaves strText empty. The fallback below then prints
                        ' DBNull's empty string. Imperial values get one decimal and metric two:
                        ' 5.456 prints as "5.5" or "5.46", followed by the unit.
                        If IsDBNull(fld.Value) Then
                            strText = ""
                        Else
                            If mIsImperial = True Then
                                strText = CSng(fld.Value.ToString).ToString("0.0")
                            Else
                                strText = CSng(fld.Value.ToString).ToString("0.00")
                            End If
                            strText = strText & " " & MeasurementUnits("Rim_To_Invert")
                        End If

                        strfCurrent = strfAlignRight
                    Case "Outgoing"
                        recCell.X = lngOffsets(4)
                        recCell.Width = lngWidths(4)

                        ' True prints "Out" and anything else "In".
                        If fld.Value = True Then
                            strText = "Out"
                        Else
                            strText = "In"
                        End If
                    Case "Material"
                        recCell.X = lngOffsets(5)
                        recCell.Width = lngWidths(5)
                        strText = AlternateValue("Material", fld.Value.ToString)
                    Case "Shape"
                        recCell.X = lngOffsets(6)
                        recCell.Width = lngWidths(6)
                    Case "Diam_1"
                        recCell.X = lngOffsets(7)
                        recCell.Width = lngWidths(7)

                        ' Size depends on Shape in the same record. Circular and Square show one
                        ' dimension with its unit after a space. Any other shape shows both
                        ' dimensions as Diam_1 plus unit, "×", then Diam_2 plus unit, with no
                        ' space before each unit.
                        Select Case rsPipeData.Fields("Shape").Value.ToString
                            Case "Circular", "Square"
                                strText = fld.Value.ToString & " " & _
                                          MeasurementUnits("Diam_1")
                            Case Else
                                strText = fld.Value.ToString & MeasurementUnits("Diam_1") & " × " & _
                                          rsPipeData.Fields("Diam_2").Value.ToString & MeasurementUnits("Diam_2")

                        End Select
                    Case "Seal_Condition"
                        recCell.X = lngOffsets(8)
                        recCell.Width = lngWidths(8)

                        strfCurrent = strfAlignLeft
                    Case "Special_Condition"
                        recCell.X = lngOffsets(9)
                        recCell.Width = lngWidths(9)

                        strfCurrent = strfAlignLeft
                    Case Else
                        blnSkipField = True
                End Select

                ' Shading is applied only to the cells of drawn fields. blnAlternateBackground
                ' starts False, so the first data row is plain and every second row is light gray.
                If Not blnSkipField Then
                    If blnAlternateBackground Then gC1PDF.FillRectangle(Brushes.LightGray, recCell)
                    ' A case that set no text prints the raw field value. strText is reset
                    ' afterwards so one cell's text cannot carry into the next.
                    If strText = "" Then
                        strText = fld.Value.ToString
                    End If
                    gC1PDF.DrawString(strText, fntData, Brushes.Black, recCell, strfCurrent)
                    strText = ""
                End If

            Next

            ' The shade flag flips once per record, not once per cell, so every cell in a row
            ' shares one background.
            blnAlternateBackground = Not blnAlternateBackground
            rsPipeData.MoveNext()
        Loop
        ' The recordset is closed only after the loop ends, whether it reached the last record or
        ' stopped at the page bottom.
        rsPipeData.Close()
        fntTitle.Dispose()
        fntData.Dispose()
        strfHeading.Dispose()
        strfHeadingLeft.Dispose()
        strfAlignLeft.Dispose()
        strfAlignCenter.Dispose()
        strfAlignRight.Dispose()


    End Sub

#End Region
End Class
