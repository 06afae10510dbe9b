' Lays out the "Asset Information" panel of a PDF inspection report as one column of label and
' value rows inside a given rectangle, then frames that rectangle. Which rows appear depends on
' which columns the current inspection row's table holds, so one routine serves several data
' layouts. Manhole names and depths fall back to report-level properties when their columns are
' absent. It reads module state shared across NASSCOv6Pipe: the C1PDF document, the inspection
' DataRow, fonts, the box pen, unit settings and the WSA, PACP and metric flags, all of which must
' be set before DrawAssetInfo runs. Rows stack on a running Y position, so the order of the blocks
' is their top-to-bottom order on the page.
Imports C1.C1Pdf

Partial Module NASSCOv6Pipe

    '-------------------------------------------
    'draw asset data to page
    '-------------------------------------------
    Private Sub DrawAssetInfo(ByVal recAsset As RectangleF)

        ' Passed as the SizeF argument to every DrawRectangle call below. Set to 2 by 2, it gives
        ' each value box the same corner size.
        Dim szAddress As SizeF
        Dim sMHDown As String
        ' Bold in PACP mode and regular otherwise. Only the Material, Street, City and Town labels
        ' use it, so those rows are emphasised only in that mode.
        Dim fntPACPHeader As Font
        Dim fntFieldHeader As Font
        Dim sHeightName As String
        ' recItem is the label column. recMultiItem is the full-width value box to its right.
        ' recMultiItemBig is a taller copy of it used only for the address. recBox holds the depth
        ' and rim values and has the same X and width as recMultiItem.
        Dim recMultiItem As RectangleF
        Dim recMultiItemBig As RectangleF
        Dim recBox As RectangleF
        Dim recItem As RectangleF
        Dim sConduitUse As String
        ' sfLabel right-aligns labels against their value boxes. sfData left-aligns single-line
        ' values and centres them vertically. sfDataR top-aligns the address so wrapped lines
        ' start at the top of its taller box.
        Dim sfLabel As New StringFormat
        Dim sfData As StringFormat
        Dim sfDataR As New StringFormat
        Dim sfDataBig As New StringFormat
        sfData = New StringFormat
        ' Created here with a bold style from the table font, and disposed at the end of the
        ' method together with fntPACPHeader.
        fntFieldHeader = New Font(mTableFont, FontStyle.Bold)
        Dim strMetric As String = ""
        Dim strFrom As String
        Dim sOwnerVal As String

        ' The upstream and downstream names are kept in variables because the Location row later
        ' appends whichever one Start_Manhole refers to.
        Dim strUSMH As String
        strUSMH = Nothing
        sMHDown = Nothing
        szAddress.Height = 2!
        szAddress.Width = szAddress.Height

        ' The first row starts 2 points in from the left edge and 12 points below the top of
        ' recAsset. Nothing changes X afterwards except resets to this same value.
        recItem.X = recAsset.Left + 2.0!
        recItem.Y = recAsset.Top + 12.0!
        ' WSA layouts get a label column 3 points wider, which narrows every value box by the same
        ' amount, because the box width is derived from this width.
        If mbWSA Then
            recItem.Width = 82.0!
        Else
            recItem.Width = 79.0!
        End If
        ' Every normal row is 16 points tall and each block advances by 16 + 4 = 20 points. The
        ' address row is the exception and advances by 28.
        recItem.Height = 16.0!

        recMultiItem.X = recItem.Right + 4.0!
        recMultiItem.Y = recItem.Y
        recMultiItem.Height = recItem.Height
        ' The value box fills what the label column leaves, minus 2 left margin, 4 gap and 6 right
        ' margin. Example: recAsset at Left 10 with Width 300, non-WSA: labels span 12 to 91, and
        ' boxes run from 95 with width 300 - 79 - 12 = 209, ending at 304, which is 6 inside the
        ' right edge at 310.
        recMultiItem.Width = recAsset.Width - recItem.Width - 12.0!

        ' The address box is 24 points tall instead of 16, so a long address can wrap onto a
        ' second line. Its Y is set only when that row is drawn.
        recMultiItemBig.Height = 24!
        recMultiItemBig.Width = recMultiItem.Width
        recMultiItemBig.X = recMultiItem.X

        ' Adding and subtracting 0 leave recBox identical to recMultiItem in X and width. Only its
        ' Y is tracked separately, by the depth and rim rows.
        recBox.Width = recMultiItem.Width - 0.0!
        recBox.Height = recMultiItem.Height
        recBox.X = recMultiItem.X + 0.0!

        sfLabel.Alignment = StringAlignment.Far
        sfLabel.LineAlignment = StringAlignment.Center

        sfData.Alignment = StringAlignment.Near
        sfData.LineAlignment = StringAlignment.Center

        sfDataBig.Alignment = StringAlignment.Far
        sfDataBig.LineAlignment = StringAlignment.Near

        ' Near on both axes anchors the text to the top-left, which the wrapping address needs.
        ' The single-line rows use sfData instead.
        sfDataR.Alignment = StringAlignment.Near
        sfDataR.LineAlignment = StringAlignment.Near

        'ASSET OWNER IF EXISTS
        If mInspectionRow.Table.Columns.Contains("Asset_Owner") Then
            ' Every block follows the same steps: draw the label in recItem, draw the value box,
            ' draw the value inset 2 points horizontally, add 20 to recItem.Y, then copy that Y to
            ' the boxes. Omitting the copy would draw the next box at the previous row's height.
            C1PDF.DrawString("Asset Owner:", fntFieldHeader, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            sOwnerVal = ""
            ' A DBNull owner gives an empty string through ToString, so the row and its empty box
            ' are still drawn.
            sOwnerVal = mInspectionRow("Asset_Owner").ToString
            C1PDF.DrawString(sOwnerVal, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'UPSTREAM MH LABEL AND DATA
        C1PDF.DrawString("Upstream MH:", fntFieldHeader, Brushes.Black, recItem, sfLabel)
        ' The upstream manhole row is always drawn. Its value comes from the inspection column
        ' when the column exists and from the report properties otherwise.
        C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
        If mInspectionRow.Table.Columns.Contains("Upstream_MH") Then
            strUSMH = mInspectionRow("Upstream_MH").ToString
        Else 'other pipeassets
            strUSMH = mReportProperties.MH_Upstream
        End If
        C1PDF.DrawString(strUSMH, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
        recItem.Y = recItem.Y + (recItem.Height + 4.0!)
        recMultiItem.Y = recItem.Y
        ' recBox is synced here because the depth and rim rows that follow draw into recBox, not
        ' recMultiItem.
        recBox.Y = recItem.Y
        recItem.X = recItem.X + 0.0!
        If mbPACP Then
            fntPACPHeader = New Font(mTableFont, FontStyle.Bold)
        Else
            fntPACPHeader = New Font(mTableFont, FontStyle.Regular)
        End If
        ' At most one upstream depth row is drawn, chosen in this order: the Rim_to_Invert_(U)
        ' column, then the USMH_Depth column, then the report property. A column that exists but
        ' is empty still claims the row over the later options.
        If mInspectionRow.Table.Columns.Contains("Rim_to_Invert_(U)") Then
            C1PDF.DrawString("Rim to Invert:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            ' The box is always drawn, but a value is written only when the field text is
            ' non-empty. The stored value is treated as millimetres and RenderMeasurement converts
            ' it to the large display unit.
            If mInspectionRow("Rim_to_Invert_(U)").ToString().Length > 0 Then
                C1PDF.DrawString(RenderMeasurement(CSng(mInspectionRow("Rim_to_Invert_(U)")), Units.millimeters,
                                                   mLinearDisplayUnitsBig), mTableFont, Brushes.Black,
                                 RectangleF.Inflate(recBox, -2, 0), sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
            recItem.X = recItem.X + 0
        ElseIf mInspectionRow.Table.Columns.Contains("USMH_Depth") Then
            C1PDF.DrawString("USMH Depth:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            If mInspectionRow("USMH_Depth").ToString().Length > 0 Then
                C1PDF.DrawString(RenderMeasurement(CSng(mInspectionRow("USMH_Depth")), Units.millimeters,
                                                   mLinearDisplayUnitsBig), mTableFont, Brushes.Black,
                                 RectangleF.Inflate(recBox, -2, 0), sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
            recItem.X = recItem.X + 0
        ElseIf mReportProperties.MH_Upstream_Depth > 0 Then
            C1PDF.DrawString("USMH Depth:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            C1PDF.DrawString(RenderMeasurement(mReportProperties.MH_Upstream_Depth, Units.millimeters,
                                               mLinearDisplayUnitsBig), mTableFont, Brushes.Black,
                             RectangleF.Inflate(recBox, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
            recItem.X = recItem.X + 0
        End If
        ' Rim to grade sits outside the depth chain, so it can appear under any of the three depth
        ' variants or on its own.
        If mInspectionRow.Table.Columns.Contains("Rim_to_Grade_(U)") Then
            C1PDF.DrawString("Rim to Grade:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            If mInspectionRow("Rim_to_Grade_(U)").ToString().Length > 0 Then
                C1PDF.DrawString(RenderMeasurement(CSng(mInspectionRow("Rim_to_Grade_(U)")), Units.millimeters,
                                                   mLinearDisplayUnitsBig), mTableFont, Brushes.Black,
                                 RectangleF.Inflate(recBox, -2, 0), sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
        End If


        'DOWNSTREAM MH LABEL AND DATA FIELDS
        C1PDF.DrawString("Downstream MH:", fntFieldHeader, Brushes.Black, recItem, sfLabel)
        ' Mirrors the upstream block: this row is always drawn, and its value comes from the
        ' column or from the report property.
        C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
        If mInspectionRow.Table.Columns.Contains("Downstream_MH") Then
            sMHDown = mInspectionRow("Downstream_MH").ToString
        Else 'other pipeassets
            sMHDown = mReportProperties.MH_Downstream
        End If
        C1PDF.DrawString(sMHDown, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
        recItem.Y = recItem.Y + (recItem.Height + 4.0!)
        recMultiItem.Y = recItem.Y
        recBox.Y = recItem.Y
        ' Resets the label column to its starting X. Since no earlier step moves X, this has the
        ' same value it started with.
        recItem.X = recAsset.Left + 2.0!
        ' Same precedence as upstream: the Rim_to_Invert_(D) column, then the DSMH_Depth column,
        ' then the report property when it is greater than zero.
        If mInspectionRow.Table.Columns.Contains("Rim_to_Invert_(D)") Then
            C1PDF.DrawString("Rim to Invert:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            If mInspectionRow("Rim_to_Invert_(D)").ToString().Length > 0 Then
                C1PDF.DrawString(RenderMeasurement(CSng(mInspectionRow("Rim_to_Invert_(D)")), Units.millimeters,
                                                   mLinearDisplayUnitsBig), mTableFont, Brushes.Black,
                                 RectangleF.Inflate(recBox, -2, 0), sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
            recItem.X = recItem.X + 0
        ElseIf mInspectionRow.Table.Columns.Contains("DSMH_Depth") Then
            C1PDF.DrawString("DSMH Depth:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            If mInspectionRow("DSMH_Depth").ToString().Length > 0 Then
                C1PDF.DrawString(
                    RenderMeasurement(CSng(mInspectionRow("DSMH_Depth")), Units.millimeters, mLinearDisplayUnitsBig),
                    mTableFont, Brushes.Black, RectangleF.Inflate(recBox, -2, 0), sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
            recItem.X = recItem.X + 0
        ElseIf mReportProperties.MH_Downstream_Depth > 0 Then
            C1PDF.DrawString("DSMH Depth:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            C1PDF.DrawString(RenderMeasurement(mReportProperties.MH_Downstream_Depth, Units.millimeters,
                                               mLinearDisplayUnitsBig), mTableFont, Brushes.Black,
                             RectangleF.Inflate(recBox, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
            recItem.X = recItem.X + 0
        End If

        'RIM TO GRADE DATA
        If mInspectionRow.Table.Columns.Contains("Rim_to_Grade_(D)") Then
            ' Downstream rim to grade is independent of the downstream depth chain, just as on the
            ' upstream side.
            C1PDF.DrawString("Rim to Grade:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recBox, szAddress)
            If mInspectionRow("Rim_to_Grade_(D)").ToString().Length > 0 Then
                C1PDF.DrawString(RenderMeasurement(CSng(mInspectionRow("Rim_to_Grade_(D)")), Units.millimeters,
                                                   mLinearDisplayUnitsBig), mTableFont, Brushes.Black,
                                 RectangleF.Inflate(recBox, -2, 0), sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recBox.Y = recItem.Y
            recMultiItem.Y = recItem.Y
        End If


        'ADDRESS LABEL AND DATA FIELDS
        If mInspectionRow.Table.Columns.Contains("Connection_Address") Then
            ' recMultiItemBig only receives a Y here. Its X and width were copied from
            ' recMultiItem at setup and stay fixed.
            recMultiItemBig.Y = recItem.Y
            C1PDF.DrawString("Address:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItemBig, szAddress)
            ' The label stays 16 points tall and vertically centred, so it lines up with the first
            ' line of the top-aligned address inside the 24-point box.
            C1PDF.DrawString(mInspectionRow("Connection_Address").ToString(), mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItemBig, -2, 0), sfDataR)
            ' Advances by the big box's 24 plus the 4-point gap, 28 in all. recMultiItem.Y is then
            ' resynced so the next row clears the taller box.
            recItem.Y = recItem.Y + (recMultiItemBig.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        ' Only one reference row appears. Pipe_Segment_Reference wins over Conduit_Reference when
        ' both columns exist.
        If mInspectionRow.Table.Columns.Contains("Pipe_Segment_Reference") Then
            recItem.X = recAsset.Left + 2.0!
            C1PDF.DrawString("PSR:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Pipe_Segment_Reference").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0),
                             sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        ElseIf mInspectionRow.Table.Columns.Contains("Conduit_Reference") Then
            recItem.X = recAsset.Left + 2.0!
            C1PDF.DrawString("Conduit Reference:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Conduit_Reference").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0),
                             sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'SIZE & SHAPE 10
        sHeightName = Nothing
        ' Picks the column that holds the pipe height, preferring Height_(Diameter), then Height,
        ' then Size. If none exists, sHeightName stays Nothing and the size row is skipped.
        If mInspectionRow.Table.Columns.Contains("Height_(Diameter)") Then
            sHeightName = "Height_(Diameter)"
        ElseIf mInspectionRow.Table.Columns.Contains("Height") Then
            sHeightName = "Height"
        ElseIf mInspectionRow.Table.Columns.Contains("Size") Then
            sHeightName = "Size"
        End If

        ' WSA layouts add an extra 6-point gap above the size row, and so above everything below
        ' it.
        If mbWSA Then
            recItem.Y = recItem.Y + 6.0!
            recMultiItem.Y = recItem.Y
        End If
        ' The row advances even when the height value is DBNull. In that case an empty box is
        ' drawn, keeping the spacing the same.
        If Not String.IsNullOrEmpty(sHeightName) AndAlso mInspectionRow.Table.Columns.Contains(sHeightName) Then
            C1PDF.DrawString("Pipe Size:", fntFieldHeader, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            If Not IsDBNull(mInspectionRow(sHeightName)) Then
                ' Pipe dimensions use the small display unit, while lengths, depths and distances
                ' elsewhere use the large one.
                strMetric = RenderMeasurement(CSng(mInspectionRow(sHeightName)), Units.millimeters,
                                              mLinearDisplayUnitsSmall)
                ' Val of the width text is 0 for a DBNull or empty width, so the width is appended
                ' only when it is a positive number. Example: height 300 and width 450 give the
                ' rendered height, " × ", then the rendered width.
                If mInspectionRow.Table.Columns.Contains("Width") AndAlso
                   Val(mInspectionRow("Width").ToString) > 0 Then
                    strMetric = strMetric & " × " & RenderMeasurement(CSng(mInspectionRow("Width")), Units.millimeters,
                                                                      mLinearDisplayUnitsSmall)
                End If

                If mInspectionRow.Table.Columns.Contains("Shape") Then
                    ' Shape is appended after " | " even when it is empty, which leaves a trailing
                    ' separator.
                    strMetric = strMetric & " | " & mInspectionRow("Shape").ToString()
                End If

                C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0),
                                 sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'LOCATION FROM 5 MH
        If mInspectionRow.Table.Columns.Contains("Distance") Then
            C1PDF.DrawString("Location:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            ' A DBNull distance yields an empty measurement. Any "from" text is still appended to
            ' it, so the value can begin with " from ".
            strMetric = If(IsDBNull(mInspectionRow("Distance")), "", RenderMeasurement(CSng(mInspectionRow("Distance")), Units.millimeters, mLinearDisplayUnitsBig))
            ' A Measured_From column takes precedence, and its text is used as written.
            ' Start_Manhole is used only when Measured_From is absent.
            If mInspectionRow.Table.Columns.Contains("Measured_From") Then
                strFrom = mInspectionRow("Measured_From").ToString
                If Not String.IsNullOrEmpty(strFrom) Then
                    strMetric = strMetric + " from " + strFrom
                End If
            ElseIf mInspectionRow.Table.Columns.Contains("Start_Manhole") Then
                strFrom = mInspectionRow("Start_Manhole").ToString
                If Not String.IsNullOrEmpty(strFrom) Then
                    ' The match ignores case because of ToLower, and "downstream" is tested first.
                    ' The name appended is the one shown in the manhole row above, which may come
                    ' from the report properties. If neither word appears, nothing is appended.
                    If strFrom.ToLower.Contains("downstream") Then
                        strMetric = strMetric + " from " + sMHDown
                    ElseIf strFrom.ToLower.Contains("upstream") Then
                        strMetric = strMetric + " from " + strUSMH
                    End If
                End If
            End If
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If


        'MATERIAL 4
        C1PDF.DrawString("Material:", fntPACPHeader, Brushes.Black, recItem, sfLabel)
        ' Material is drawn with no column check, so the inspection table must contain a Material
        ' column. Indexing a DataRow by a missing column name raises an exception.
        C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
        'HARD MATERIAL NAMES
        C1PDF.DrawString(mInspectionRow("Material").ToString, mTableFont, Brushes.Black,
                         RectangleF.Inflate(recMultiItem, -2, 0), sfData)
        recItem.Y = recItem.Y + (recItem.Height + 4.0!)
        recMultiItem.Y = recItem.Y

        'ANTICIPATED LENGTH & LINEAR UNIT
        If mInspectionRow.Table.Columns.Contains("Anticipated_Length") Then
            C1PDF.DrawString("Anticipated Length:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            If Not IsDBNull(mInspectionRow("Anticipated_Length")) Then
                ' A DBNull anticipated length leaves the box empty but still advances the row.
                strMetric = RenderMeasurement(CSng(mInspectionRow("Anticipated_Length")), Units.millimeters,
                                              mLinearDisplayUnitsBig)

                'UNIT LENGTH
                If mInspectionRow.Table.Columns.Contains("Conduit_Unit_Length") AndAlso
                   Val(mInspectionRow("Conduit_Unit_Length").ToString) > 0 Then
                    ' The unit length is appended only when Val gives a positive number. For
                    ' example, a 2000 mm unit length adds " | ", the rendered length in the large
                    ' display unit, and " units".
                    strMetric = strMetric & " | " & _
                                RenderMeasurement(CSng(mInspectionRow("Conduit_Unit_Length")), Units.millimeters,
                                                  mLinearDisplayUnitsBig) & " units"
                End If
                C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            End If
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Jointing_Method") Then
            C1PDF.DrawString("Jointing Method:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            strMetric = mInspectionRow("Jointing_Method").ToString
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'LONGITUDINAL REFERENCE POINT
        If mInspectionRow.Table.Columns.Contains("Longitudinal_Reference_Point") Then
            C1PDF.DrawString("Reference Point:", fntFieldHeader, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Longitudinal_Reference_Point").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'YEAR INSTALLED
        If mInspectionRow.Table.Columns.Contains("Year_Installed") Then
            C1PDF.DrawString("Year Installed:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            strMetric = mInspectionRow("Year_Installed").ToString
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'SYSTEM NAME
        If mInspectionRow.Table.Columns.Contains("Conduit_System_Name") Then
            ' System Name gets an extra 6-point gap above it, which sets it and the rows after it
            ' apart from the block above.
            recItem.Y = recItem.Y + 6.0!
            recMultiItem.Y = recItem.Y
            C1PDF.DrawString("System Name:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Conduit_System_Name").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'STREET
        If mInspectionRow.Table.Columns.Contains("Street") Then
            C1PDF.DrawString("Street:", fntPACPHeader, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Street").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        ElseIf mInspectionRow.Table.Columns.Contains("Street_Name") Then
            ' When only Street_Name exists, the row is labelled "Location:" with the bold
            ' field-header font rather than the PACP header font used for "Street:".
            C1PDF.DrawString("Location:", fntFieldHeader, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Street_Name").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'CITY
        If mInspectionRow.Table.Columns.Contains("City") Then
            C1PDF.DrawString("City:", fntPACPHeader, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("City").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        ElseIf mInspectionRow.Table.Columns.Contains("Town_Name") Then
            ' Town_Name is the fallback when there is no City column, and it shares City's label
            ' font and position.
            C1PDF.DrawString("Town\Locality:", fntPACPHeader, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Town_Name").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'DIRECTORY
        If mInspectionRow.Table.Columns.Contains("Directory_Reference") Then
            C1PDF.DrawString("Directory Ref.:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Directory_Reference").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0),
                             sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'RATES  6.   OWNER
        If mInspectionRow.Table.Columns.Contains("Owner") Then
            ' This reads the Owner column. It is separate from the Asset_Owner row at the top, so
            ' both can appear on the same page.
            C1PDF.DrawString("System Owner:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            sOwnerVal = ""
            sOwnerVal = mInspectionRow("Owner").ToString
            C1PDF.DrawString(sOwnerVal, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If


        'RATES  7.  DRAINAGE AREA(NEW FOR 6.0 DB v60024)
        If mInspectionRow.Table.Columns.Contains("Drainage_Area") Then
            C1PDF.DrawString("Drainage Area:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Drainage_Area").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'RATES  8.  SEWER USE, SEWER_CATEGORY, CONDUIT USE, CONDUIT OPERATION 
        sConduitUse = Nothing
        If mInspectionRow.Table.Columns.Contains("Sewer_Use") Then
            sConduitUse = "Sewer_Use"
        ElseIf mInspectionRow.Table.Columns.Contains("Conduit_Use") Then
            sConduitUse = "Conduit_Use"
        End If

        ' Sewer_Use takes precedence over Conduit_Use. Each one appends its own secondary column
        ' only when that value is non-empty.
        If mInspectionRow.Table.Columns.Contains("Sewer_Use") Then
            C1PDF.DrawString("Sewer Use:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            strMetric = mInspectionRow("Sewer_Use").ToString
            If mInspectionRow.Table.Columns.Contains("Sewer_Category") Then
                ' Example: use "Foul" with category "A" renders as "Foul | Category A", and an
                ' empty category leaves just "Foul".
                If mInspectionRow("Sewer_Category").ToString.Length > 0 Then _
                   strMetric = strMetric & " | Category " & mInspectionRow("Sewer_Category").ToString
            End If
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        ElseIf mInspectionRow.Table.Columns.Contains("Conduit_Use") Then
            C1PDF.DrawString("Conduit Use:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            strMetric = mInspectionRow("Conduit_Use").ToString
            If mInspectionRow.Table.Columns.Contains("Conduit_Operation") Then
                If mInspectionRow("Conduit_Operation").ToString.Length > 0 Then _
                   strMetric = strMetric & " | " & mInspectionRow("Conduit_Operation").ToString
            End If
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Location_Type") Then
            C1PDF.DrawString("Location Type:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            strMetric = mInspectionRow("Location_Type").ToString
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Land_Ownership") Then
            C1PDF.DrawString("Land Ownership:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            strMetric = mInspectionRow("Land_Ownership").ToString
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Lining_Method") Then
            C1PDF.DrawString("Lining Method:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Lining_Method").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'SPECIAL PIPE CORNER FOR (HOM & HM-COMM)
        If mInspectionRow.Table.Columns.Contains("Clock_Position") Then
            C1PDF.DrawString("Position:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            sOwnerVal = mInspectionRow("Clock_Position").ToString
            ' The suffix is added only to a non-empty position, so a DBNull or blank clock
            ' position leaves an empty box instead of a bare " o'clock".
            If Not String.IsNullOrEmpty(sOwnerVal) Then sOwnerVal = sOwnerVal & " o'clock"
            C1PDF.DrawString(sOwnerVal, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'TOTAL LENGTH AND LINEAR UNITS
        If mInspectionRow.Table.Columns.Contains("Total_Length") Then
            C1PDF.DrawString("Length:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            ' Total length uses metres or feet chosen by mbMetric, not the display-unit settings
            ' used by the other length rows.
            If IsDBNull(mInspectionRow("Total_Length")) Then
                strMetric = ""
            ElseIf mbMetric Then
                strMetric = RenderMeasurement(CSng(mInspectionRow("Total_Length")), Units.millimeters, Units.meters)
            Else 'imperial feet
                strMetric = RenderMeasurement(CSng(mInspectionRow("Total_Length")), Units.millimeters, Units.feet)
            End If

            'JOINT LENGTH
            If mInspectionRow.Table.Columns.Contains("Pipe_Joint_Length") AndAlso
               Val(mInspectionRow("Pipe_Joint_Length").ToString) > 0 Then
                ' The joint length uses the same metres or feet choice as the total length, so
                ' both parts of the value share one unit.
                strMetric = strMetric & " | " & _
                            RenderMeasurement(CSng(mInspectionRow("Pipe_Joint_Length")), Units.millimeters, If(mbMetric, Units.meters, Units.feet)) &
                            " joints"
            End If
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        'YEAR LAID AND YEAR RENEWED
        If mInspectionRow.Table.Columns.Contains("Year_Laid") Then
            ' Year_Renewed is appended after " | renewed " only when it is non-empty, so an empty
            ' renewal leaves just the laid year.
            strMetric = mInspectionRow("Year_Laid").ToString
            If mInspectionRow.Table.Columns.Contains("Year_Renewed") AndAlso
               mInspectionRow("Year_Renewed").ToString.Length > 0 Then
                strMetric = strMetric + " | renewed " + mInspectionRow("Year_Renewed").ToString
            End If
            C1PDF.DrawString("Year Built:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(strMetric, mTableFont, Brushes.Black, RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If
        If mInspectionRow.Table.Columns.Contains("Location_Code") Then
            C1PDF.DrawString("Location Code:", mTableFont, Brushes.Black, recItem, sfLabel)
            C1PDF.DrawRectangle(mDataBoxPen, recMultiItem, szAddress)
            C1PDF.DrawString(mInspectionRow("Location_Code").ToString, mTableFont, Brushes.Black,
                             RectangleF.Inflate(recMultiItem, -2, 0), sfData)
            recItem.Y = recItem.Y + (recItem.Height + 4.0!)
            recMultiItem.Y = recItem.Y
        End If

        ' Called after all rows are drawn and given the whole recAsset rectangle, not the final Y.
        ' The rows start 12 points below its top edge.
        FrameDrawPDF("Asset Information", recAsset)
        ' Both header fonts were created in this method, so they are disposed here. The string
        ' formats are not disposed.
        fntPACPHeader.Dispose()
        fntFieldHeader.Dispose()

    End Sub

End Module
