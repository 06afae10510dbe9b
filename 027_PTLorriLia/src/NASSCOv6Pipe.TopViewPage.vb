' Draws the schematic top-view page of a pipe inspection report into the C1 PDF document, and
' supplies the data and helpers that page uses. PipelineInit resolves manhole names and depths
' through MHNameResolve, then sets the pipe colour, width, horizontal position, length and
' observation distance range in mTopViewPipeProperties. PDFRenderTopView and AssetDraw read those
' values to place the vertical pipe bar, its manhole labels and the observation lists, so
' PipelineInit has to run first. GetObservations loads one inspection's observations from SQLite.
' PlotIncData plots incline samples and turns their per-distance medians into a cumulative depth
' profile.
Imports System.Data.SQLite
Imports C1.C1Pdf
Imports System.Drawing.Drawing2D
Imports System.Globalization


Imports ExifLibrary

Imports PT.PTMediaRotation

Partial Module NASSCOv6Pipe

#Region "NASSCO Private Members"

#End Region

#Region "Chart Methods"

    ''' <summary>
    ''' Draws two charts from rows with Distance and IncData columns. The first shows each raw
    ''' sample as a small dark red circle against the angle axis. The second is a depth profile
    ''' built from the per-distance medians against the depth axis, extended in gray to the pipe
    ''' end. mAxisH, mAxisVangle and mAxisVdepth must already hold their ranges and end points,
    ''' because every point is placed from them.
    ''' </summary>
    Private Sub PlotIncData(dv As DataView)
        Dim IncAngle1 As Single
        Dim NewDistance As Single
        Dim NewIncAngle As Single
        Dim dvDistance As Integer
        Dim IncAngle As Single
        Dim SameDistance As Boolean
        Dim SameDataCount As Integer
        Dim drv As DataRowView
        Dim SameDistanceAngle As Single

        ' Scale factors: a value v maps to axStart + (v - axMin) / range * pixels, so a zero range
        ' on either axis would divide by zero.
        Dim distanceRange = mAxisH.axMax - mAxisH.axMin
        Dim distanceToPix = Math.Abs(mAxisH.axEnd.X - mAxisH.axStart.X)
        Dim angleRange = mAxisVangle.axMax - mAxisVangle.axMin
        Dim angleToPix = Math.Abs(mAxisVangle.axEnd.Y - mAxisVangle.axStart.Y)
        Dim fontChart As Font
        Dim mESection As RectangleF = Nothing
        Dim lastSection As New RectangleF
        Dim sectionPen As Pen
        Dim previousSectionPen As Pen

        ' mESection is the 4 by 4 marker reused for every point; only its location changes below.
        Dim measure As New Size(4, 4)
        mESection.Size = measure

        ' Incline plot
        fontChart = New Font(mFonts.Families(0), 8)

        ' Sorting makes equal distances consecutive, which the grouping below relies on, because
        ' sortedList is restarted whenever a new distance key appears.
        dv.Sort = "Distance"

        Dim incList As Dictionary(Of Integer, Single) = New Dictionary(Of Integer, Single)
        Dim medIncList As Dictionary(Of Integer, Single) = New Dictionary(Of Integer, Single)
        Dim sortedList As New List(Of Single)
        Dim cumulativeDistance As Single = 0

        ' get radar-distances incline data
        sectionPen = New Pen(mTopViewPipeProperties.Color, mESection.Height)
        previousSectionPen = New Pen(Drawing.Brushes.Gray, sectionPen.Width)
        SameDistance = True
        For Each drv In dv
            ' The distance is converted to an Integer key, so readings whose distances round to
            ' the same whole number share one group.
            dvDistance = drv("Distance")
            IncAngle = drv("IncData")

            ' The first reading at a distance starts a group; later ones update the running mean
            ' in incList and the median of the readings so far in medIncList. For example,
            ' readings 2, 3 and 10 at one distance give a mean of 5 and a median of 3.
            If Not incList.ContainsKey(dvDistance) Then
                incList.Add(dvDistance, IncAngle)
                medIncList.Add(dvDistance, IncAngle)
                SameDataCount = 1
                SameDistanceAngle = IncAngle
                sortedList = New List(Of Single)
                sortedList.Add(IncAngle)
            Else
                SameDataCount += 1
                SameDistanceAngle += IncAngle

                sortedList.Add(IncAngle)

                incList(dvDistance) = SameDistanceAngle / SameDataCount
                medIncList(dvDistance) = MedianValue(sortedList)
            End If

            NewDistance = mAxisH.axStart.X + (dvDistance - mAxisH.axMin) / distanceRange * distanceToPix
            ' The angle axis runs from its maximum: axMax lands on axStart.Y, and each lower
            ' degree moves angleToPix / angleRange further from it.
            NewIncAngle = mAxisVangle.axStart.Y + (mAxisVangle.axMax - IncAngle) / angleRange * angleToPix

            mESection.X = NewDistance - (mESection.Width / 2)
            mESection.Y = NewIncAngle - (mESection.Height / 2)
            C1PDF.DrawEllipse(Drawing.Pens.DarkRed, mESection)
        Next drv

        ' use median incline data to plot 'smooth' incline line
        '   add incline at last known distance (first location where incline data was available)
        SameDistance = True
        ' The profile starts at the depth axis origin. lastSection has zero size here, so its
        ' centre is exactly axStart for the first segment.
        cumulativeDistance = 0
        lastSection.Location = mAxisVdepth.axStart

        Dim previousDistance As Single = 0
        Dim kvp As KeyValuePair(Of Integer, Single)
        Dim filtered As Boolean = False
        ' Each step adds sin(angle) times the distance travelled, using the previous point's
        ' angle; the first point uses its own angle over the distance from zero. For example,
        ' medians of 2° at 1000 and 4° at 3000 give 1000·sin 2° ≈ 34.9, then 34.9 + 2000·sin 2° ≈
        ' 104.7.
        For Each kvp In medIncList
            Dim deltaDistance As Integer = kvp.Key - CInt(previousDistance)
            previousDistance = kvp.Key
            If SameDistance Then
                IncAngle1 = kvp.Value
            End If
            Dim deltaDepth As Single = Math.Sin(IncAngle1 * Math.PI / 180) * deltaDistance
            IncAngle1 = kvp.Value

            cumulativeDistance += deltaDepth

            NewDistance = mAxisH.axStart.X + (previousDistance - mAxisH.axMin) / (mAxisH.axMax - mAxisH.axMin) * distanceToPix
            NewIncAngle = mAxisVdepth.axStart.Y + (mAxisVdepth.axMax - cumulativeDistance) / (mAxisVdepth.axMax - mAxisVdepth.axMin) * angleToPix
            mESection.X = NewDistance - (mESection.Width / 2)
            mESection.Y = NewIncAngle - (mESection.Height / 2)

            ' Once the accumulated depth drops below the depth axis minimum, "off scale" is
            ' written at that point and plotting stops; filtered then suppresses the end label.
            If cumulativeDistance >= mAxisVdepth.axMin Then
                Dim p1 As New PointF With {
                    .X = mESection.X + (mESection.Width / 2),
                    .Y = mESection.Y + (mESection.Height / 2)
                }
                Dim p2 As New PointF With {
                    .X = lastSection.X + (lastSection.Width / 2),
                    .Y = lastSection.Y + (lastSection.Height / 2)
                }
                ' The first segment, from the axis origin to the first point, is gray; every later
                ' segment uses the pipe colour.
                If Not SameDistance Then
                    C1PDF.DrawLine(sectionPen, p1, p2)
                Else
                    C1PDF.DrawLine(previousSectionPen, p1, p2)
                End If
                Using pointBrush As New SolidBrush(mTopViewPipeProperties.Color)
                    C1PDF.FillEllipse(pointBrush, mESection)
                End Using

            Else
                C1PDF.DrawString("off scale", fontChart, Drawing.Brushes.Red, mESection.Location)
                filtered = True
                Exit For
            End If

            ' Remembering this point lets the next segment join it, and clearing SameDistance
            ' switches later segments to the pipe colour.
            lastSection = mESection
            SameDistance = False
        Next kvp

        ' Draw dotted extension for remaining pipe section
        Dim kvpLast As KeyValuePair(Of Integer, Single)
        For Each kvp In medIncList
            If kvp.Key > kvpLast.Key Then
                kvpLast = kvp
            End If
        Next kvp


        Dim extendDistance As Integer
        ' When the pipe is longer than the last reading, the last median angle is held to the pipe
        ' end, and the extra depth is drawn as a gray point and line from the last plotted point.
        ' For example, a 5000 pipe with its last key at 3000 and 4° adds 2000·sin 4° ≈ 139.5.
        If mTopViewPipeProperties.PipeLengthInMM > kvpLast.Key Then
            extendDistance = mTopViewPipeProperties.PipeLengthInMM - kvpLast.Key
            previousDistance = mTopViewPipeProperties.PipeLengthInMM
            Dim deltaDepth As Single = Math.Sin(kvpLast.Value * Math.PI / 180) * extendDistance
            cumulativeDistance += deltaDepth

            Dim p1 As New PointF With {
                .X = mESection.X + (mESection.Width / 2),
                .Y = mESection.Y + (mESection.Height / 2)
            }

            NewDistance = mAxisH.axStart.X + (previousDistance - mAxisH.axMin) / (mAxisH.axMax - mAxisH.axMin) * distanceToPix
            NewIncAngle = mAxisVdepth.axStart.Y + (mAxisVdepth.axMax - cumulativeDistance) / (mAxisVdepth.axMax - mAxisVdepth.axMin) * angleToPix
            mESection.X = NewDistance - (mESection.Width / 2)
            mESection.Y = NewIncAngle - (mESection.Height / 2)

            C1PDF.FillEllipse(Drawing.Brushes.Gray, mESection)
            Dim p2 As New PointF With {
                .X = mESection.X + (mESection.Width / 2),
                .Y = mESection.Y + (mESection.Height / 2)
            }
            C1PDF.DrawLine(previousSectionPen, p1, p2)
        End If

        ' previousDistance is the pipe length when the extension was drawn and the last incline
        ' distance otherwise, so the label names the final plotted point.
        If medIncList.Count > 0 And Not filtered Then
            ' label the end point with its distance and depth
            Dim p As PointF
            p.X = mESection.X + 2
            p.Y = mESection.Y + 2
            C1PDF.DrawString(PointLabel(CInt(previousDistance), CInt(cumulativeDistance)), fontChart, Drawing.Brushes.Black, p)
        End If

        sectionPen.Dispose()
        previousSectionPen.Dispose()
        fontChart.Dispose()

    End Sub

#End Region

#Region "PDF Methods"
    ''' <summary>
    ''' The print rectangle with the footer band removed from its bottom; top, left and width are
    ''' unchanged.
    ''' </summary>
    Private Function PrintArea() As RectangleF
        PrintArea = New RectangleF() With {
            .Y = mPrintRect.Top,
            .X = mPrintRect.X,
            .Width = mPrintRect.Width,
            .Height = mPrintRect.Height - mFooterHeight
        }
    End Function

    ''' <summary>
    ''' Starts a new PDF page and draws the top view on it from EndPointRadius, DataX,
    ''' PipeLengthInMM and the first and last distances set by PipelineInit. The pipe top sits four
    ''' end-point radii below the print area top, and the bottom three radii above its bottom.
    ''' </summary>
    Private Sub PDFRenderTopView()
        Const label As String = "Schematic Top View"

        C1PDF.NewPage()

        Dim mPrintArea As RectangleF = PrintArea()

        Dim FooterRect As RectangleF
        Dim HeaderRect As RectangleF

        ' position the top of the pipe symbol at 4 times the end point radius below the top of the print area
        mTopViewPipeProperties.PipeTop = CInt(mPrintArea.Top + 4 * mTopViewPipeProperties.EndPointRadius)

        ' position the bottom of the pipe symbol at 3 times the end point radius above the bottom of the print area
        mTopViewPipeProperties.PipeBottom = CInt(mPrintArea.Bottom - 3 * mTopViewPipeProperties.EndPointRadius)

        FooterRect.Width = mPrintRect.Width
        FooterRect.Height = mFooterHeight
        FooterRect.Y = mPrintRect.Bottom - FooterRect.Height
        FooterRect.X = mPrintRect.Left

        HeaderRect.Width = mPrintRect.Width
        HeaderRect.Height = mHeaderBottom - mPrintRect.Top
        HeaderRect.Y = mPrintRect.Top
        HeaderRect.X = mPrintRect.Left

        Try
            ' The frame is drawn before the pipe and lists so that they are drawn over it. Any
            ' exception ends the page, leaving whatever was already drawn, and is shown to the user.
            FrameDrawPDF(label, mPrintArea)

            ' position the area for print lists
            mCurrentY = mTopViewPipeProperties.PipeTop - 24

            ' set the data columns left pos
            SetDetailColumnWidths(mTopViewPipeProperties.DataX)

            ' draw the pipe asset line
            AssetDraw(mTopViewPipeProperties.PipeLengthInMM)

            ' draw the distance scale on the representative pipe
            TopViewStructDraw(mTopViewPipeProperties.DistanceInMMFirst, mTopViewPipeProperties.DistanceInMMLast, mTopViewPipeProperties.Color)

            ' print all the lists of observations
            DetailCycle(False)

        Catch ex As Exception
            MessageBox.Show($"Error in [{System.Reflection.MethodBase.GetCurrentMethod().Name}]:{vbNewLine}{ex.ToString()}",
                            "Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Fills in mReportProperties from one inspection row: the upstream and downstream manhole
    ''' names, the columns they came from and, where present, their depths. Column names come from
    ''' VariableGet, and the dedicated upstream and downstream fields are used only when both are
    ''' configured.
    ''' </summary>
    Private Sub MHNameResolve(dr As DataRow)
        Dim camDir As String
        Dim ent As String
        Dim ext As String
        Dim mhUS As String
        Dim mhDS As String
        camDir = VariableGet("CameraDirectionField")
        ent = VariableGet("EntryPointField")
        ext = VariableGet("ExitPointField")
        mhUS = VariableGet("USPointField")         ' Extra fields to allow the return of MH at those points
        mhDS = VariableGet(("DSPointField"))

        ' If either field is missing, the camera direction decides. A value starting with "u", in
        ' either case, makes the exit point the upstream manhole and the entry point the
        ' downstream one; any other value swaps them.
        If (String.IsNullOrEmpty(mhUS) Or String.IsNullOrEmpty(mhDS)) Then
            ' upstream/downstream nomenclature follows the camera direction
            If dr(camDir).ToString().ToLower().StartsWith("u") Then
                mReportProperties.MH_Upstream = dr(ext).ToString()
                mReportProperties.MH_Downstream = dr(ent).ToString()
                mReportProperties.MH_DownstreamField = ent
                mReportProperties.MH_UpstreamField = ext
                ' A depth is read from the point's column name plus "_Depth" only when that column
                ' exists and is not null; otherwise the depth keeps its earlier value.
                If dr.Table.Columns.Contains(ent + "_Depth") AndAlso Not IsDBNull(dr(ent + "_Depth")) Then mReportProperties.MH_Downstream_Depth = dr(ent + "_Depth")
                If dr.Table.Columns.Contains(ext + "_Depth") Then If Not IsDBNull(dr(ext + "_Depth")) Then mReportProperties.MH_Upstream_Depth = dr(ext + "_Depth")
            Else
                mReportProperties.MH_Upstream = dr(ent).ToString()
                mReportProperties.MH_Downstream = dr(ext).ToString()
                mReportProperties.MH_DownstreamField = ext
                mReportProperties.MH_UpstreamField = ent
                If dr.Table.Columns.Contains(ext + "_Depth") AndAlso Not IsDBNull(dr(ext + "_Depth")) Then mReportProperties.MH_Downstream_Depth = dr(ext + "_Depth")
                If dr.Table.Columns.Contains(ent + "_Depth") AndAlso Not IsDBNull(dr(ent + "_Depth")) Then mReportProperties.MH_Upstream_Depth = dr(ent + "_Depth")
            End If
        Else
            mReportProperties.MH_Downstream = dr(mhDS).ToString()
            mReportProperties.MH_Upstream = dr(mhUS).ToString()
            mReportProperties.MH_DownstreamField = mhDS
            mReportProperties.MH_UpstreamField = mhUS
            If dr.Table.Columns.Contains(mhDS + "_Depth") AndAlso Not IsDBNull(dr(mhDS + "_Depth")) Then mReportProperties.MH_Downstream_Depth = dr(mhDS + "_Depth")
            If dr.Table.Columns.Contains(mhUS + "_Depth") AndAlso Not IsDBNull(dr(mhUS + "_Depth")) Then mReportProperties.MH_Upstream_Depth = dr(mhUS + "_Depth")
        End If
    End Sub

    ''' <summary>
    ''' Prepares mTopViewPipeProperties from mInspectionRow and ObsGrid. Any error is shown to the
    ''' user and leaves the properties partly set.
    ''' </summary>
    Private Sub PipelineInit()
        Dim label As String
        Dim labelLength As Integer

        Try
            MHNameResolve(mInspectionRow)   ' Check for non-standard Manhole structures

            ' An Upstream_MH column overrides the names found by MHNameResolve, and Downstream_MH
            ' is then read unconditionally, so both columns have to exist together.
            If mInspectionRow.Table.Columns.Contains("Upstream_MH") Then
                mReportProperties.MH_Upstream = mInspectionRow("Upstream_MH").ToString()
                mReportProperties.MH_Downstream = mInspectionRow("Downstream_MH").ToString()
            End If

            ' Mainline pipes are 12 wide and every other inspection type 8. The end point radius
            ' equals the width, and the lateral diameter is half of it, 6 or 4.
            If mInspectionType = InspectionType.itMainline Then
                mTopViewPipeProperties.Color = Drawing.Color.MediumAquamarine
                mTopViewPipeProperties.Width = 12
            Else
                mTopViewPipeProperties.Color = Drawing.Color.MediumSeaGreen
                mTopViewPipeProperties.Width = 8

            End If
            mTopViewPipeProperties.EndPointRadius = mTopViewPipeProperties.Width
            mTopViewPipeProperties.LateralDiameter = CInt(mTopViewPipeProperties.Width / 2)

            ' set the left pos of the schematic pipe
            mTopViewPipeProperties.PipeX = CInt(mPrintRect.Left + 2 * mTopViewPipeProperties.EndPointRadius)

            ' make room for the longest MH label

            ' check US mh
            Dim myfont As New Font("Arial", 8)
            ' Both manhole labels are measured in Arial 8, and the wider one decides how far the
            ' pipe must sit from the left edge.
            labelLength = CInt(C1PDF.MeasureString(mReportProperties.MH_Upstream, myfont).Width)

            label = mReportProperties.MH_Downstream

            ' check ds mh
            If (C1PDF.MeasureString(label, myfont).Width > labelLength) Then
                labelLength = CInt(C1PDF.MeasureString(label, myfont).Width)
            End If

            ' PipeX starts two radii in from the left edge and moves right when half the wider
            ' label would not fit. For example, with left 36, radius 12 and an 80-wide label, 36 +
            ' 40 = 76 exceeds 60, so PipeX becomes 76.
            If (mPrintRect.Left + labelLength / 2) > mTopViewPipeProperties.PipeX Then
                ' center of the longest message is at the PrintRect.Left
                mTopViewPipeProperties.PipeX = CInt(mPrintRect.Left + labelLength / 2)
            End If

            mTopViewPipeProperties.PipeBorder = False
            ' The length comes from Total_Length, else from Anticipated_Length, else it stays 0;
            ' CInt rounds a fractional length to a whole number.
            mTopViewPipeProperties.PipeLengthInMM = 0

            ' set the total pipe length
            If mInspectionRow.Table.Columns.Contains("Total_Length") AndAlso Not IsDBNull(mInspectionRow("Total_Length")) Then
                mTopViewPipeProperties.PipeLengthInMM = CInt(mInspectionRow("Total_Length"))
            ElseIf mInspectionRow.Table.Columns.Contains("Anticipated_Length") AndAlso Not IsDBNull(mInspectionRow("Anticipated_Length")) Then
                mTopViewPipeProperties.PipeLengthInMM = CInt(mInspectionRow("Anticipated_Length"))
            End If

            mTopViewPipeProperties.PrintTotals = False
            ' Observation details start 6 points right of the pipe's end point circle.
            mTopViewPipeProperties.DataX = mTopViewPipeProperties.PipeX + mTopViewPipeProperties.EndPointRadius + 6

            ' get the first and last distances
            If ObsGrid.Rows.Count = 0 Then
                ' With no observations the distance range is the whole pipe.
                mTopViewPipeProperties.DistanceInMMFirst = 0
                mTopViewPipeProperties.DistanceInMMLast = mTopViewPipeProperties.PipeLengthInMM
            Else
                ' The first and last grid rows are taken as the smallest and largest distances,
                ' which depends on the grid being in distance order.
                mTopViewPipeProperties.DistanceInMMFirst = CInt(ObsGrid.Rows(0).Cells("DisplayDistance").Value)
                mTopViewPipeProperties.DistanceInMMLast = CInt(ObsGrid.Rows(ObsGrid.Rows.Count - 1).Cells("DisplayDistance").Value)
            End If

            ' in case the last observation has a distance greater than the expected pipe length adjust it to be at the end of the pipe
            If mTopViewPipeProperties.DistanceInMMLast > mTopViewPipeProperties.PipeLengthInMM Then
                ' An observation beyond the expected length stretches the pipe so that the last
                ' observation still lies on it.
                mTopViewPipeProperties.PipeLengthInMM = mTopViewPipeProperties.DistanceInMMLast
            End If

            mTopViewPipeProperties.DetailsWidth = CInt(mPrintRect.Width) - mTopViewPipeProperties.DataX

        Catch ex As Exception
            MessageBox.Show($"Error in [{System.Reflection.MethodBase.GetCurrentMethod().Name}]:{vbNewLine}{ex.ToString()}",
                            "Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Observation Methods"
    ''' <summary>
    ''' Returns one inspection's observations, each joined with its condition code and category. The
    ''' GUID column it filters on depends on mInspectionType, and an unlisted type is filtered as a
    ''' mainline.
    ''' </summary>
    Private Function GetObservations(InspectionGUID As Guid) As DataTable

        Dim comm As SQLiteCommand
        Dim commString As String
        Dim da As SQLiteDataAdapter
        Dim cb As SQLiteConnectionStringBuilder
        Dim conx As SQLiteConnection
        Dim criteria_code As String
        Dim li As DataTable

        Select Case mInspectionType
            Case InspectionType.itMainline
                criteria_code = "InspectionGUID = @InspectionGUID"
            Case InspectionType.itLateral
                criteria_code = "LateralInspectionGUID = @InspectionGUID"
            Case InspectionType.itManhole
                criteria_code = "MHGUID = @InspectionGUID"
            Case Else
                criteria_code = "InspectionGUID = @InspectionGUID"
        End Select

        ' SELECT * brings back every column of the three joined tables. Observations.rowid is
        ' added so that rows at equal distances keep their stored order in the ORDER BY.
        commString = "SELECT *, Observations.rowid FROM (ConditionCategories INNER JOIN ConditionCodes ON ConditionCategories.ConditionCategory = ConditionCodes.ConditionCategory) "
        commString += "JOIN Observations ON (ConditionCodes.ConditionCode = Observations.ConditionCode) "
        commString += "WHERE " + criteria_code + " "
        commString += "ORDER BY Distance, Observations.rowid"
        da = New SQLiteDataAdapter()
        li = New DataTable

        ' The connection is opened read-only on mDBPath; Fill opens and closes it itself.
        cb = New SQLiteConnectionStringBuilder With {.DataSource = mDBPath,
            .ReadOnly = True}
        conx = New SQLiteConnection(cb.ConnectionString)
        comm = New SQLiteCommand(commString, conx)

        ' The GUID is bound as a parameter rather than placed in the SQL text; the size given is
        ' its 16-byte length.
        comm.Parameters.Add("@InspectionGUID", DbType.Guid, InspectionGUID.ToByteArray.Length).Value = InspectionGUID

        da.SelectCommand = comm
        li.Locale = CultureInfo.InvariantCulture
        ' An SQLite error is only logged, so the caller gets an empty or partly filled table
        ' rather than an exception; other exception types still propagate.
        Try
            da.Fill(li)
        Catch ex As SQLiteException
            NETLog.LogFlow("SQLite Data Adapter Error: " & ex.Message, NETLog.enuCommonEvent.ceNA, 0)

        End Try

        da.Dispose()

        Return li

    End Function

#End Region

#Region "Misc methods"

    Private Function TableExists(tableName As String) As Boolean
        Try
            Dim commString = "SELECT * FROM " & tableName
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match against a fixed list of manhole codes; any other value gives
    ''' False.
    ''' </summary>
    Private Function IsManhole(code As String) As Boolean
        Select Case code
            Case "AMH", "MH", "STMH", "STMS", "STMC", "FHMH", "FHMS", "FHMC"
                Return True
            Case Else
                ' not in the list
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True only for AML or ML while the current inspection is a lateral; for every other
    ''' inspection type the result is False, whatever the code.
    ''' </summary>
    Private Function IsMainline(code As String) As Boolean
        If mInspectionType = InspectionType.itLateral Then
            Select Case code
                Case "AML", "ML"
                    Return True
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' mbWSA chooses which code set applies. Matching is exact and case-sensitive, so lowercase
    ''' codes give False.
    ''' </summary>
    Private Function IsLateral(code As String) As Boolean
        If mbWSA Then
            Select Case code
                Case "CNL", "CNT", "CNU", "CXB", "CXD", "CXF", "CXG", "CXH",
                 "CXIC", "CXLD", "CXP", "CXSE", "CXSR", "CXTD", "CXZ", "JNL",
                 "JNT", "JNU", "JXB", "JXD", "JXF", "JXJC", "JXJD", "JXLD",
                 "JXP", "JXRC", "JXRM", "JXSE", "JXTD", "JXZ"
                    Return True
                Case Else
                    Return False
            End Select

        Else
            Select Case code
                Case "TB", "TBA", "TBB", "TBC", "TBD", "TBI",
                     "TF", "TFA", "TFB", "TFC", "TFD", "TFI",
                     "TR", "TRD", "TRI",
                     "TS", "TSA", "TSB", "TSC", "TSD", "TSI",
                     "L"
                    Return True

                Case Else
                    Return False
            End Select
        End If
    End Function

    Private Function MHTop(pos As Single) As Single
        ' port the top position to the pipe
        ' if at the pipeTop, then the top place is 2 * radius above that
        ' if at the pipeBottom, then the top place is 2 pixels above that
        ' else it is one radius above that
        If pos = mTopViewPipeProperties.PipeTop Then
            ' For example, with radius 12 and PipeTop 100 the result is 78, two points below two
            ' full radii.
            Return pos - (mTopViewPipeProperties.EndPointRadius * 2) + 2
        ElseIf pos = mTopViewPipeProperties.PipeBottom Then
            Return pos - 2
        Else
            ' For example, a position of 300 with radius 12 gives 288.
            Return pos - mTopViewPipeProperties.EndPointRadius
        End If
    End Function

    ''' <summary>
    ''' Draws the silver pipe bar and then the icons. For mainline inspections it first writes the
    ''' upstream manhole name above the bar and the downstream name below it. Positions come from
    ''' PipeX, PipeTop, PipeBottom and EndPointRadius, so PipelineInit and PDFRenderTopView must
    ''' have set them.
    ''' </summary>
    Private Sub AssetDraw(LengthInMM As Integer)
        ' print the MH names only for mainline camera inspections [for now]
        Dim labelText As String
        Dim fBoundingRectangle As RectangleF
        Dim sectionSize As SizeF
        Dim myFont As Font

        If mInspectionType = InspectionType.itMainline Then

            myFont = New Font("Calibri", 9)

            labelText = mReportProperties.MH_Upstream

            ' determine the size of the text
            sectionSize = C1PDF.MeasureString(labelText, myFont)
            fBoundingRectangle.Size = sectionSize

            ' The label is centred on PipeX but never starts closer than 6 points to the print
            ' rectangle's left edge. It sits two radii plus its own height above the pipe top.
            fBoundingRectangle.X = mTopViewPipeProperties.PipeX - fBoundingRectangle.Width / 2
            If fBoundingRectangle.X < (mPrintRect.Left + 6) Then
                fBoundingRectangle.X = mPrintRect.Left + 6
            End If
            fBoundingRectangle.Y = mTopViewPipeProperties.PipeTop - 2 * mTopViewPipeProperties.EndPointRadius - fBoundingRectangle.Height
            C1PDF.DrawString(labelText, myFont, Drawing.Brushes.Black, fBoundingRectangle)

            labelText = mReportProperties.MH_Downstream

            ' determine the size of the text
            sectionSize = C1PDF.MeasureString(labelText, myFont)
            fBoundingRectangle.Size = sectionSize

            fBoundingRectangle.X = mTopViewPipeProperties.PipeX - fBoundingRectangle.Width / 2
            If fBoundingRectangle.X < (mPrintRect.Left + 6) Then
                fBoundingRectangle.X = mPrintRect.Left + 6
            End If
            ' The downstream label starts two radii below the pipe bottom, matching the gap above
            ' the upstream label.
            fBoundingRectangle.Y = mTopViewPipeProperties.PipeBottom + 2 * mTopViewPipeProperties.EndPointRadius
            C1PDF.DrawString(labelText, myFont, Drawing.Brushes.Black, fBoundingRectangle)
        End If

        ' draw the Inspection Asset (PipeLength)
        fBoundingRectangle.X = CSng(mTopViewPipeProperties.PipeX - mTopViewPipeProperties.Width / 2)

        fBoundingRectangle.Y = CSng(mTopViewPipeProperties.PipeTop)
        fBoundingRectangle.Width = mTopViewPipeProperties.Width
        fBoundingRectangle.Height = CSng(mTopViewPipeProperties.PipeBottom - mTopViewPipeProperties.PipeTop)
        ' The bar runs from PipeTop to PipeBottom and is Width wide, centred on PipeX.
        C1PDF.FillRectangle(Drawing.Brushes.Silver, fBoundingRectangle)

        ' The icons are drawn after the bar so they appear on top of it.
        IconsDraw()
    End Sub

#End Region


End Module
