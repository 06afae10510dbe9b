' Draws three regions of a report page into the PDF held in gC1PDF, using values from the current
' row of the mrsInspection recordset. The regions are asset details with GPS data, additional
' component info, and project info. Each routine stacks rows from top to bottom: a right-aligned
' label on the left and an outlined data box on the right. After each row, the label and box
' rectangles move down by the row height plus a gap. All three share the class fields gC1PDF,
' mrsInspection and mTableFont, and the asset routine also uses mcolPTRed. Each routine creates
' its own StringFormat and Font objects and disposes them at its end. The asset routine reads unit
' settings from a new GPSDevice once, then uses them to format every coordinate and elevation
' through GPSFormat.
Imports MiviTix
Imports MiviTix.GPSDevice

Partial Public Class ReportPrinter6


    ''' <summary>
    ''' Fills recAsset with fifteen asset rows, a gray separator line, a red "GPS Information"
    ''' header and three GPS rows. Example with recAsset.Top = 100: the first row sits at Y 112 and
    ''' the fifteenth at 392. The separator is at 416, the header at 420, and the GPS rows at 440,
    ''' 460 and 480.
    ''' </summary>
    Private Sub DrawAssetInfo(ByVal recAsset As RectangleF)

        Dim szMarker As SizeF
        Dim recLabel As RectangleF
        Dim recData As RectangleF
        Dim brushPTRed As SolidBrush
        Dim strTemp As String

        'format strings used for writing text in printing area
        Dim str2Center As StringFormat = New StringFormat
        Dim str2Left As StringFormat = New StringFormat

        'define bold fonts used for writing information in printing area
        Dim fntBold As Font = New Font(mTableFont, FontStyle.Bold)
        Dim fntRedBold As Font     'Red font used for titles

        Dim linearConversion As Linear_Units
        Dim directionalConversion As Directional_Units
        Dim decimalPlaces As Integer
        Dim degreeConversion As Angular_Units
        Dim cGPS As GPSDevice = New GPSDevice

        ' The GPSDevice is used only to read its four unit settings. They are captured once before
        ' any drawing, so the coordinate and elevation rows are formatted with the same units.
        linearConversion = cGPS.LinearUnits
        directionalConversion = cGPS.DirectionalUnits
        degreeConversion = cGPS.AngularUnits
        decimalPlaces = cGPS.DecimalPlaces
        cGPS = Nothing


        ' The same 2 by 2 size is passed with every box this routine draws, so all boxes look
        ' alike.
        szMarker.Height = 2
        szMarker.Width = szMarker.Height
        'shink the rect down to do the real content
        recLabel.X = recAsset.Left + 2
        ' The label column is inset 2 from the left and 12 from the top, and is 79 wide. The data
        ' box starts 4 past the label and its width is recAsset.Width - 91. Example: width 300
        ' gives a box from Left+85 to Left+294, leaving 6 units at the right edge.
        recLabel.Y = recAsset.Top + 12
        recLabel.Width = 79
        recLabel.Height = 16
        recData.X = recLabel.Right + 4
        recData.Y = recLabel.Y
        recData.Height = recLabel.Height
        recData.Width = recAsset.Width - recLabel.Width - 12

        'text format for printing area
        str2Center.Alignment = StringAlignment.Far
        ' Although named str2Center, this format uses Far alignment, so each label ends flush
        ' against the gap before its box. Both formats center text vertically in the 16-unit row.
        str2Center.LineAlignment = StringAlignment.Center
        str2Left.Alignment = StringAlignment.Near
        str2Left.LineAlignment = StringAlignment.Center

        'do owner
        ' -----------------------------------------------------------------------------------------------------
        gC1PDF.DrawString("System Owner:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        Dim strOwner As String
        strOwner = ""
        ' A database null in Value turns into an empty string through ToString, so a missing owner
        ' leaves the box blank and nothing is thrown.
        strOwner = mrsInspection.Fields("Owner").Value.ToString()
        ' Inflate with -2, 0 returns a copy narrowed by 2 units on each side with the height
        ' unchanged. This keeps text off the box border: a 209-wide box gives a 205-wide text
        ' area.
        gC1PDF.DrawString(strOwner, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do drainage area
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4 '03/07/07 changed 2 to 4
        ' Every row moves down by the label height plus 4, so rows repeat every 20 units.
        ' recData.Y must follow recLabel.Y, or the box would stay on the previous row.
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Drainage Area:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Drainage_Area").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do street
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        ' Street, City, Manhole Number and Rim to Grade use the bold label font. The other labels
        ' use mTableFont.
        gC1PDF.DrawString("Street:", fntBold, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Street").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do city
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("City:", fntBold, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("City").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do MH Number
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Manhole Number:", fntBold, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Manhole_Number").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do Rim_to_Invert
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Rim to Invert:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        If mrsInspection.Fields("Rim_to_Invert").Value.ToString().Length > 0 Then
            ' The value and the suffix from MeasurementUnits are drawn only when the field is
            ' non-empty. A blank field therefore leaves an empty box instead of a lone units
            ' suffix. The same rule holds for the next two rows.
            gC1PDF.DrawString(mrsInspection.Fields("Rim_to_Invert").Value.ToString() & MeasurementUnits("Rim_to_Invert"), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)
        End If

        'do Grade_to_Invert
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Grade to Invert:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        If mrsInspection.Fields("Grade_to_Invert").Value.ToString().Length > 0 Then
            gC1PDF.DrawString(mrsInspection.Fields("Grade_to_Invert").Value.ToString() & MeasurementUnits("Grade_to_Invert"), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)
        End If

        'do Rim_to_Grade
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Rim to Grade:", fntBold, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        If mrsInspection.Fields("Rim_to_Grade").Value.ToString().Length > 0 Then
            gC1PDF.DrawString(mrsInspection.Fields("Rim_to_Grade").Value.ToString() & MeasurementUnits("Rim_to_Grade"), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)
        End If

        'do MH_Use
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("MH Use:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("MH_Use").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do Year Built
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Year Built:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Year_Built").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do Year Rehabed
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Year Renewed:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Year_Renewed").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do Category
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Category:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Category").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do Location Code
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Location Code:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Location_Code").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do Potential for Runoff
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Runoff Potential:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Potential_for_Runoff").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        'do MH_Access_Options
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Access Point Type:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Access_Type").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)

        ' The gap here is 8 instead of 4, to set off the separator line. The line runs 12 units in
        ' from both sides of recAsset.
        recLabel.Y = recLabel.Y + recLabel.Height + 8
        'separator line
        gC1PDF.DrawLine(Pens.Gray, recAsset.X + 12, recLabel.Y, recAsset.Right - 12, recLabel.Y)
        'shrink it down after the header
        'header
        recLabel.Y = recLabel.Y + 4

        ' fntRedBold refers to the same Font object as fntBold, so disposing fntBold at the end
        ' also ends it. The red colour comes from the brush, not from the font.
        fntRedBold = fntBold
        brushPTRed = New SolidBrush(mcolPTRed)
        ' The header uses a default StringFormat, so it is drawn top-left. Its rectangle spans the
        ' full recAsset width and is one row high.
        gC1PDF.DrawString("GPS Information", fntRedBold, brushPTRed, New RectangleF(recLabel.X, recLabel.Y, recAsset.Width, recData.Height), New StringFormat)

        ' col 3 change coord system and location
        recLabel.Width = 84
        ' The GPS labels get a wider column of 84. recData.X and its width are derived from
        ' recLabel, so both must be recomputed here. Example: width 300 gives a box at Left+90
        ' that is 204 wide.
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Width = recAsset.Width - recLabel.Width - 12
        recData.X = recLabel.Right + 4
        recData.Y = recLabel.Y
        'Coordinate_System
        gC1PDF.DrawString("Coordinate System:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw data
        strTemp = mrsInspection.Fields("Coordinate_System").Value.ToString()   'CoordinateSystem
        ' The accuracy is appended in brackets only when present. A system value "S" with accuracy
        ' "3" prints as "S [3]", while an empty accuracy prints "S" alone.
        If mrsInspection.Fields("GPS_Accuracy").Value.ToString().Length > 0 Then
            strTemp = strTemp & " [" & mrsInspection.Fields("GPS_Accuracy").Value.ToString() & "]"
        End If
        gC1PDF.DrawString(strTemp, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)


        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        'Coordinate
        gC1PDF.DrawString("Coordinates:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' Coordinates are drawn only when both fields are non-empty. The box itself is drawn in
        ' every case.
        If mrsInspection.Fields("Northing").Value.ToString().Length > 0 And mrsInspection.Fields("Easting").Value.ToString().Length > 0 Then
            Dim bEmptyCoordinates As Boolean
            ' The compare is a string compare, so only an exact "0" in both fields counts as
            ' empty. "0.0", or a single zero field, is still printed.
            bEmptyCoordinates = mrsInspection.Fields("Northing").Value.ToString() = "0" And mrsInspection.Fields("Easting").Value.ToString() = "0"
            If Not bEmptyCoordinates Then
                ' draw location
                If IsNumeric(mrsInspection.Fields("Northing").Value) Then
                    ' The choice depends on Northing alone. When Northing is numeric, both values
                    ' go through GPSFormat as latitude and longitude with the captured units.
                    ' Otherwise the raw values are joined with one space.
                    strTemp = GPSFormat(mrsInspection.Fields("Northing").Value, CoordType.ctLatitude, degreeConversion, directionalConversion, linearConversion, decimalPlaces)
                    strTemp = strTemp & " " & GPSFormat(mrsInspection.Fields("Easting").Value, CoordType.ctLongitude, degreeConversion, directionalConversion, linearConversion, decimalPlaces)
                Else
                    'backwards compatibility
                    strTemp = CStr(mrsInspection.Fields("Northing").Value)
                    strTemp = strTemp & " " & mrsInspection.Fields("Easting").Value
                End If
                gC1PDF.DrawString(strTemp, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)
            End If
        End If

        'do Elevation
        ' -----------------------------------------------------------------------------------------------------
        recLabel.Y = recLabel.Y + recLabel.Height + 4
        recData.Y = recLabel.Y
        gC1PDF.DrawString("Elevation:", mTableFont, Brushes.Black, recLabel, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recData, szMarker)
        ' draw values
        Try
            ' Formatting is tried before the emptiness check below. Any exception from GPSFormat
            ' leaves strTemp empty. The unit word follows the captured linear setting: only
            ' luMeters gives " meters", and every other value gives " feet".
            strTemp = GPSFormat(mrsInspection.Fields("Elevation").Value, CoordType.ctElevation, degreeConversion, directionalConversion, linearConversion, decimalPlaces)
            If linearConversion = Linear_Units.luMeters Then
                strTemp = strTemp & " meters"
            Else
                strTemp = strTemp & " feet"
            End If
        Catch ex As Exception
            strTemp = ""
        End Try


        ' The elevation is drawn only when the field is non-empty and not exactly "0", so a zero
        ' elevation shows as an empty box.
        If mrsInspection.Fields("Elevation").Value.ToString().Length > 0 Then
            Dim bEmptyElevation As Boolean
            bEmptyElevation = mrsInspection.Fields("Elevation").Value.ToString() = "0"
            If Not bEmptyElevation Then
                gC1PDF.DrawString(strTemp, mTableFont, Brushes.Black, RectangleF.Inflate(recData, -2, 0), str2Left)
            End If
        End If
        ' The disposals come after the last DrawString, because every row above uses these formats
        ' and fntBold, including through fntRedBold.
        str2Center.Dispose()
        str2Left.Dispose()
        fntBold.Dispose()


    End Sub  ' DrawAssetInfo


    ''' <summary>
    ''' The info displayed on this portion of the page is used to populate the header on a 
    ''' per Line Segment basis.  This info is interpreted differently by different organizations.
    ''' This function draws that info in the top of the blank header page does not already
    ''' display this information in the header.
    ''' </summary>
    Private Sub DrawAdditionalComponentInfo(ByVal recAddtlCompInfo As RectangleF)
        Dim szMarker As SizeF
        Dim rectHead As RectangleF
        Dim recDataLoc As RectangleF
        Dim rectHeadLnInfo As RectangleF
        Dim rectHeadLnInfoData As RectangleF
        Dim rectHeadRT As RectangleF

        'format strings used for writing text in printing area
        Dim str2Left As StringFormat = New StringFormat
        Dim str2Center As StringFormat = New StringFormat
        Dim str2LeftCenter As StringFormat = New StringFormat
        Dim str2CenterCenter As StringFormat = New StringFormat

        'define bold fonts used for writing information in printing area
        Dim fntBold As Font = New Font(mTableFont, FontStyle.Bold)

        Dim strTemp As String = ""    'work string
        Dim fntData As Font     'Data font from header

        'fill out for header - Title only in font header this is ripped from the header
        fntData = New Font("Calibri", 9, FontStyle.Regular, GraphicsUnit.Point)
        szMarker.Height = 2
        szMarker.Width = szMarker.Height
        ' Unlike the other two regions, the label here starts exactly at the region's corner with
        ' no inset. It is 140 wide, and the box starts at Left+144 with width W-148, so the box
        ' ends 4 units short of the right edge.
        rectHead.X = recAddtlCompInfo.Left
        rectHead.Y = recAddtlCompInfo.Top
        rectHead.Width = 140
        rectHead.Height = 16
        recDataLoc.X = rectHead.Right + 4
        recDataLoc.Y = rectHead.Y
        recDataLoc.Height = rectHead.Height
        recDataLoc.Width = recAddtlCompInfo.Width - rectHead.Width - 8
        rectHeadLnInfo.Height = 48
        rectHeadLnInfo.Width = recDataLoc.Width
        rectHeadLnInfo.X = recDataLoc.X
        rectHeadLnInfoData.Height = 36
        rectHeadLnInfoData.Width = recDataLoc.Width
        rectHeadLnInfoData.X = recDataLoc.X
        rectHeadRT.Height = 24
        rectHeadRT.Width = recDataLoc.Width
        rectHeadRT.X = recDataLoc.X

        str2Center.Alignment = StringAlignment.Far
        str2Center.LineAlignment = StringAlignment.Center
        str2LeftCenter.Alignment = StringAlignment.Far
        str2LeftCenter.LineAlignment = StringAlignment.Near
        str2Left.Alignment = StringAlignment.Near
        str2Left.LineAlignment = StringAlignment.Center
        str2CenterCenter.Alignment = StringAlignment.Near
        str2CenterCenter.LineAlignment = StringAlignment.Near


        ' The label and box are drawn before the Try, so they appear even when the value cannot be
        ' drawn.
        gC1PDF.DrawString("Additional Component Info:", mTableFont, Brushes.Black, rectHead, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recDataLoc, szMarker)
        ' draw values
        Try
            ' Any exception from reading the AdditionalComponentInfo field or drawing it is
            ' swallowed, which leaves the box empty and lets the page continue.
            gC1PDF.DrawString(mrsInspection.Fields("AdditionalComponentInfo").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recDataLoc, -2, 0), str2Left)
        Catch ex As Exception

        End Try
        ' Every StringFormat and Font created in this routine is disposed here. Nothing drawn
        ' above keeps a reference to them.
        str2Left.Dispose()
        str2Center.Dispose()
        str2LeftCenter.Dispose()
        str2CenterCenter.Dispose()
        fntBold.Dispose()
        fntData.Dispose()

    End Sub


    ''' <summary>
    ''' The info displayed on this portion of the page is used to populate the header on a 
    ''' per Line Segment basis.  This info is interpreted differently by different organizations.
    ''' This function draws that info in the top of the blank header page does not already
    ''' display this information in the header.
    ''' </summary>
    Private Sub DrawProjectInfo(ByVal recProj As RectangleF)
        Dim szMarker As SizeF
        Dim rectHead As RectangleF
        Dim recDataLoc As RectangleF
        Dim rectHeadLnInfo As RectangleF
        Dim rectHeadLnInfoData As RectangleF
        Dim rectHeadRT As RectangleF

        'format strings used for writing text in printing area
        Dim str2Left As StringFormat = New StringFormat
        Dim str2Center As StringFormat = New StringFormat
        Dim str2LeftCenter As StringFormat = New StringFormat
        Dim str2CenterCenter As StringFormat = New StringFormat

        'define bold fonts used for writing information in printing area
        Dim fntBold As Font = New Font(mTableFont, FontStyle.Bold)

        Dim strTemp As String = ""    'work string
        Dim fntData As Font     'Data font from header

        'fill out for header - Title only in font header this is ripped from the header
        fntData = New Font("Calibri", 9, FontStyle.Regular, GraphicsUnit.Point)
        szMarker.Height = 2
        szMarker.Width = szMarker.Height
        ' The layout is inset 2 and 12 like the asset region, with a label 85 wide. The box starts
        ' at Left+91 and is W-97 wide, ending 6 units from the right edge.
        rectHead.X = recProj.Left + 2
        rectHead.Y = recProj.Top + 12
        rectHead.Width = 85
        rectHead.Height = 16
        recDataLoc.X = rectHead.Right + 4
        recDataLoc.Y = rectHead.Y
        recDataLoc.Height = rectHead.Height
        recDataLoc.Width = recProj.Width - rectHead.Width - 12
        rectHeadLnInfo.Height = 48
        rectHeadLnInfo.Width = recDataLoc.Width
        rectHeadLnInfo.X = recDataLoc.X
        rectHeadLnInfoData.Height = 36
        rectHeadLnInfoData.Width = recDataLoc.Width
        rectHeadLnInfoData.X = recDataLoc.X
        rectHeadRT.Height = 24
        rectHeadRT.Width = recDataLoc.Width
        rectHeadRT.X = recDataLoc.X

        str2Center.Alignment = StringAlignment.Far
        str2Center.LineAlignment = StringAlignment.Center
        str2LeftCenter.Alignment = StringAlignment.Far
        str2LeftCenter.LineAlignment = StringAlignment.Near
        str2Left.Alignment = StringAlignment.Near
        str2Left.LineAlignment = StringAlignment.Center
        str2CenterCenter.Alignment = StringAlignment.Near
        str2CenterCenter.LineAlignment = StringAlignment.Near


        gC1PDF.DrawString("Project:", mTableFont, Brushes.Black, rectHead, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recDataLoc, szMarker)
        ' draw values
        Try
            ' Only the Project and Work Order values are wrapped in a Try with an empty Catch. An
            ' exception from the Customer, PO Number or Additional Info fields is not caught here
            ' and reaches the caller.
            gC1PDF.DrawString(mrsInspection.Fields("Project").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recDataLoc, -2, 0), str2Left)
        Catch ex As Exception

        End Try

        ' Rows repeat every 20 units. With recProj.Top = 100, the rows sit at 112, 132, 152 and
        ' 172, and the Additional Info box spans 192 to 216.
        rectHead.Y = rectHead.Y + rectHead.Height + 4
        recDataLoc.Y = rectHead.Y
        ' setup rect for line and draw box
        gC1PDF.DrawString("Work Order:", mTableFont, Brushes.Black, rectHead, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recDataLoc, szMarker)
        ' draw values
        Try
            gC1PDF.DrawString(mrsInspection.Fields("WorkOrder").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recDataLoc, -2, 0), str2Left)
        Catch ex As Exception

        End Try

        rectHead.Y = rectHead.Y + rectHead.Height + 4
        recDataLoc.Y = rectHead.Y
        ' setup rect for line and draw box
        gC1PDF.DrawString("Survey Customer:", mTableFont, Brushes.Black, rectHead, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recDataLoc, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Customer").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recDataLoc, -2, 0), str2Left)

        rectHead.Y = rectHead.Y + rectHead.Height + 4
        recDataLoc.Y = rectHead.Y
        ' setup rect for line and draw box
        gC1PDF.DrawString("PO Number:", mTableFont, Brushes.Black, rectHead, str2Center)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, recDataLoc, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("PO_Number").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(recDataLoc, -2, 0), str2Left)

        ' Additional Info uses rectHeadRT, which is 24 tall instead of 16 and shares the X and
        ' width of recDataLoc. Its label uses Far/Near alignment to sit at the top right beside
        ' the taller box. The value uses Near/Near alignment to start at the box's top-left.
        rectHead.Y = rectHead.Y + rectHead.Height + 4
        rectHeadRT.Y = rectHead.Y
        ' setup rect for line and draw box
        gC1PDF.DrawString("Additional Info:", mTableFont, Brushes.Black, rectHead, str2LeftCenter)
        ' draw box
        gC1PDF.DrawRectangle(Pens.LightSlateGray, rectHeadRT, szMarker)
        ' draw values
        gC1PDF.DrawString(mrsInspection.Fields("Additional_Info").Value.ToString(), mTableFont, Brushes.Black, RectangleF.Inflate(rectHeadRT, -2, 0), str2CenterCenter)
        ' Every StringFormat and Font made in this routine is released once drawing is finished.
        str2Left.Dispose()
        str2Center.Dispose()
        str2LeftCenter.Dispose()
        str2CenterCenter.Dispose()
        fntBold.Dispose()
        fntData.Dispose()


    End Sub


End Class
