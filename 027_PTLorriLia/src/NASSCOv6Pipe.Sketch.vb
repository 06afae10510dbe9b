' Draws the "Sketch" panel of a pipe inspection PDF through the module's shared C1PDF document,
' using two layouts. DrawTopSketchLateral shows a service box joined by a green band to a vertical
' mainline passing a central manhole, with the helpers LateralTrim (shortens the band polygon) and
' DrawConnector (draws the "mainline" leader). DrawTopSketch shows a straight pipe between two
' manhole circles. Both read the current mInspectionRow, the mFonts family and display units, and
' then the drawing order matters: rectangles are computed first and later shapes are positioned
' from earlier ones. DrawTopSketch also writes mReportProperties.Upstream before using it to
' orient the fill and the camera arrow.
Option Strict Off
Option Explicit On

Imports C1.C1Pdf
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Partial Module NASSCOv6Pipe

#Region "      Variables"

#End Region

#Region "   Private Subs"

#Region "       Sketch PDF"
    ''' <summary>
    ''' Draws the lateral sketch. The service side and direction come from the row's clock position
    ''' and direction columns. It then draws dimension lines for the offset distance, the televised
    ''' length and the total length, a camera-direction label, and the upstream and downstream
    ''' manhole names along the top and bottom edges. Everything sits in one Try with an empty
    ''' Catch. Any failing read, such as CInt on a non-numeric Clock_Position, stops drawing at that
    ''' point and leaves the sketch partly drawn.
    ''' </summary>
    Private Sub DrawTopSketchLateral(ByVal recSketch As RectangleF)
        Dim bFromService As Boolean
        Dim bServiceOnLeft As Boolean
        Dim bDownstream As Boolean
        Dim ptStartLateral As PointF
        Dim ptEndLateral As PointF
        Dim ptStart As PointF
        Dim recMH As RectangleF, recService As RectangleF, recBar As RectangleF, recBarClean As RectangleF,
            recCameraDir As RectangleF, recDimLabel As RectangleF
        ' Records which column supplied the televised ratio, so the "televised" label later reads
        ' that same column.
        Dim field_televised_length As String = "Length_Surveyed"
        Dim pct As Single
        Dim cb As Drawing2D.ColorBlend
        Dim yText As Single
        Dim l As Single
        Dim gradbrush As System.Drawing.Drawing2D.LinearGradientBrush
        Dim f As Single
        Dim sMHUpstream As String
        Dim sMHDownstream As String
        Dim fntSketchNamesPlain As Font
        Dim fntSketchMeasurements As Font
        Dim fntSketchNamesBold As Font
        Dim fntSketchTextSmall As Font
        Dim a As Single
        Dim imCameraDir As Image
        Dim gradbrushSegments As Drawing2D.LinearGradientBrush
        Dim penDash As Pen
        Dim sSketchDistance As String
        Dim penBorder As Pen
        Dim Pts() As PointF
        Dim recIntersect As RectangleF, recRoad As RectangleF
        Dim brushMH As SolidBrush
        Dim fmtHere As Drawing.StringFormat
        Dim fmtVert As Drawing.StringFormat
        Dim sCameraDir As String
        Dim e2 As Exception
        Try
            recService.Height = 48
            ' The width is the height times the golden ratio: 48 × (1 + √5) / 2 ≈ 77.7.
            recService.Width = recService.Height * (1 + System.Math.Sqrt(5)) / 2
            ' Only the first of these columns that exists is used. Measured_From counts as service
            ' when it mentions "service" or is empty, and Start_Manhole counts when it is empty.
            ' With none of the columns present, bFromService stays False.
            If mInspectionRow.Table.Columns.Contains("Camera_Direction") Then
                bFromService = mInspectionRow("Camera_Direction").ToString.ToLower.Contains("downstream")
            ElseIf mInspectionRow.Table.Columns.Contains("Direction_of_Survey") Then
                bFromService = mInspectionRow("Direction_of_Survey").ToString.ToLower.Contains("downstream")
            ElseIf mInspectionRow.Table.Columns.Contains("Measured_From") Then
                If mInspectionRow("Measured_From").ToString.ToLower.Contains("service") Then
                    bFromService = True
                Else
                    bFromService = String.IsNullOrEmpty(mInspectionRow("Measured_From").ToString)
                End If
            ElseIf mInspectionRow.Table.Columns.Contains("Start_Manhole") Then
                bFromService = String.IsNullOrEmpty(mInspectionRow("Start_Manhole").ToString)
            End If
            ' True only when Measured_From (or, failing that, Start_Manhole) contains
            ' "downstream". It decides whether the offset dimension and the mainline connector sit
            ' below or above the band.
            If mInspectionRow.Table.Columns.Contains("Measured_From") Then
                bDownstream = mInspectionRow("Measured_From").ToString.ToLower.Contains("downstream")
            ElseIf mInspectionRow.Table.Columns.Contains("Start_Manhole") Then
                bDownstream = mInspectionRow("Start_Manhole").ToString.ToLower.Contains("downstream")
            End If
            ' Clock positions 2–5 put the service on the left only when not downstream, and 7–10
            ' only when downstream. Positions 6, 11 and 12 and any other value keep False, which
            ' draws the service on the right. Example: clock 3 with bDownstream False gives the
            ' left side.
            If Not IsDBNull(mInspectionRow("Clock_Position")) Then
                Select Case CInt(mInspectionRow("Clock_Position"))
                    Case 11
                    Case 12
                    Case 2, 3, 4, 5
                        bServiceOnLeft = Not bDownstream
                    Case 7, 8, 9, 10
                        bServiceOnLeft = bDownstream
                    Case 6
                End Select
            End If
            ' Only X is set here, inset by half the box height (24) from the chosen edge. Y waits
            ' until the band points exist, because the box is centred on the band.
            If bServiceOnLeft Then
                recService.X = recSketch.X + recService.Height / 2
            Else
                recService.X = recSketch.Right - recService.Height / 2 - recService.Width
            End If

            sMHUpstream = "us mh"
            sMHDownstream = "ds mh"
            Dim iBorder = 3
            'Rectangles that form the road
            recIntersect = New RectangleF
            recRoad = New RectangleF
            Dim clrBrush2 As Color = Color.FromArgb(239, 239, 239)
            Dim clrRoad As Color = Color.FromArgb(16, 16, 16)
            brushMH = New SolidBrush(clrBrush2)
            fmtHere = New StringFormat()
            fmtHere.Alignment = StringAlignment.Center
            fmtHere.LineAlignment = StringAlignment.Center

            FrameDrawPDF("Sketch", recSketch)

            fntSketchNamesBold = New Font(mFonts.Families(0), 14, FontStyle.Regular)
            fntSketchNamesPlain = New Font(mFonts.Families(0), 11, FontStyle.Regular)
            fntSketchMeasurements = New Font(mFonts.Families(0), 11, FontStyle.Regular)
            fntSketchTextSmall = New Font(mFonts.Families(0), 9, FontStyle.Regular)
            ' A missing column throws and leaves the short "us mh"/"ds mh" defaults. An empty or
            ' N/A value is replaced by the longer "Upstream MH"/"Downstream MH" wording instead.
            Try
                sMHUpstream = mInspectionRow("Upstream_MH").ToString
                If sMHUpstream.Length = 0 Or sMHUpstream = "N\A" Or sMHUpstream = "N/A" Then
                    sMHUpstream = "Upstream MH"
                End If
                sMHDownstream = mInspectionRow("Downstream_MH").ToString
                If sMHDownstream.Length = 0 Or sMHDownstream = "N\A" Or sMHDownstream = "N/A" Then
                    sMHDownstream = "Downstream MH"
                End If
            Catch ex As Exception
            End Try

            'Rectangles that form the road
            ptStart.X = recSketch.Left + recSketch.Width / 2
            ' The manhole square is centred in the sketch. recIntersect is a 6-wide strip spanning
            ' the sketch height minus 3 at each end, centred on the manhole's left edge, and
            ' recRoad is the same strip moved one manhole width right. Together they draw the
            ' mainline walls. Example: sketch X 0 and width 400 give ptStart.X 200, recMH.X 176,
            ' recIntersect.X 173 and recRoad.X 221.
            ptStart.Y = recSketch.Top + recSketch.Height / 2
            recMH.Height = recService.Height
            recMH.Width = recService.Height
            recMH.X = ptStart.X - recMH.Width / 2
            recMH.Y = ptStart.Y - recMH.Height / 2
            recIntersect.Width = 6
            recIntersect.X = recMH.Left - recIntersect.Width / 2
            recIntersect.Y = recSketch.Top + iBorder
            recIntersect.Height = recSketch.Height - 2 * iBorder
            recRoad.Size = recIntersect.Size
            recRoad.Y = recIntersect.Y

            ' The blend runs white at both ends to black at mid-height. Both strips share this
            ' brush because recRoad has the same Y and height as recIntersect.
            gradbrush = New System.Drawing.Drawing2D.LinearGradientBrush(recIntersect, Color.Black, Color.Black, LinearGradientMode.Vertical)
            cb = New System.Drawing.Drawing2D.ColorBlend
            With cb
                .Positions = New Single() {0, 0.5, 1}
                .Colors = New Color() {Color.White, Color.Black, Color.White}
            End With
            gradbrush.InterpolationColors = cb
            C1PDF.FillRectangle(gradbrush, recIntersect)
            recRoad.X = recIntersect.X + recMH.Width
            C1PDF.FillRectangle(gradbrush, recRoad)
            ' The clean bar spans the horizontal gap between the service box and the nearer side
            ' of the manhole. It is 14 high and centred on the sketch midline, and its width is
            ' what the televised ratio scales.
            If bServiceOnLeft Then
                recBarClean.X = recService.Right
                recBarClean.Width = recMH.Left - recService.Right
            Else
                recBarClean.X = recMH.Right
                recBarClean.Width = recService.Left - recMH.Right
            End If
            recBarClean.Height = 14
            recBarClean.Y = ptStart.Y - recBarClean.Height / 2
            recBar.Height = recBarClean.Height
            Try
                ' pct is surveyed ÷ total, preferring Length_Surveyed over Televised_Length. A
                ' total of zero or less exits with pct still 0, and a DBNull or non-numeric value
                ' throws and the Catch sets 0. The ratio is not clamped, so a surveyed length
                ' above the total gives pct > 1, which later skips the partial-televised drawing.
                ' Example: 12 / 48 = 0.25.
                If mInspectionRow.Table.Columns.Contains("Length_Surveyed") AndAlso mInspectionRow.Table.Columns.Contains("Total_Length") Then
                    If Not CSng(mInspectionRow("Total_Length")) > 0 Then Exit Try
                    pct = CSng(mInspectionRow("Length_Surveyed")) / CSng(mInspectionRow("Total_Length"))
                    field_televised_length = "Length_Surveyed"
                ElseIf mInspectionRow.Table.Columns.Contains("Televised_Length") AndAlso mInspectionRow.Table.Columns.Contains("Total_Length") Then
                    If Not CSng(mInspectionRow("Total_Length")) > 0 Then Exit Try
                    pct = CSng(mInspectionRow("Televised_Length")) / CSng(mInspectionRow("Total_Length"))
                    field_televised_length = "Televised_Length"
                End If
            Catch ex As Exception
                pct = 0
            End Try
            ' When measured from service the bar is anchored at the clean bar's right end,
            ' otherwise at its left. Example: width 200 with pct 0.25 gives a 50-wide bar.
            recBar.Width = recBarClean.Width * pct
            recBar.Y = recBarClean.Y
            If bFromService Then
                recBar.X = recBarClean.Right - recBar.Width
            Else
                recBar.X = recBarClean.X
            End If
            gradbrushSegments = Nothing
            If recBar.Width > 0 Then
                Dim ptSegments1 As New PointF(0, recBar.Top)
                Dim ptSegment2 As New PointF(0, recBar.Bottom)
                Dim gradbrush2 As New System.Drawing.Drawing2D.LinearGradientBrush(ptSegments1, ptSegment2, Color.Blue, Color.Aquamarine)
                gradbrushSegments = New System.Drawing.Drawing2D.LinearGradientBrush(recBar, Color.Black, Color.Black, 90)
                cb = New System.Drawing.Drawing2D.ColorBlend
                With cb
                    .Positions = New Single() {0, 0.5, 1}
                    .Colors = New Color() {Color.MediumAquamarine, Color.MediumSpringGreen, Color.MediumAquamarine}
                End With
                gradbrushSegments.InterpolationColors = cb
            End If

            ' Vertical span of the offset dimension. When downstream it runs from the band midline
            ' down to the strip bottom; otherwise it runs from the strip top down to the midline.
            If bDownstream Then
                ptStartLateral.Y = recBarClean.Top + recBarClean.Height / 2
                ptEndLateral.Y = recIntersect.Bottom
            Else
                ptStartLateral.Y = recIntersect.Top
                ptEndLateral.Y = recBarClean.Top + recBarClean.Height / 2
            End If
            ' Drawn only when not measured from service. The endpoints take X from the right edges
            ' of both strips (service on left) or their left edges (service on right), pushed out
            ' by iBorder. They therefore sit one manhole width (48) apart horizontally, and which
            ' strip gives the start depends on whether the start is at the strip top.
            If Not bFromService Then
                If bServiceOnLeft Then
                    If ptStartLateral.Y = recIntersect.Top Then
                        ptStartLateral.X = recRoad.Right + iBorder
                        ptEndLateral.X = recIntersect.Right + iBorder
                    Else
                        ptStartLateral.X = recIntersect.Right + iBorder
                        ptEndLateral.X = recRoad.Right + iBorder
                    End If
                Else
                    If ptStartLateral.Y = recIntersect.Top Then
                        ptStartLateral.X = recIntersect.Left - iBorder
                        ptEndLateral.X = recRoad.Left - iBorder
                    Else
                        ptStartLateral.X = recRoad.Left - iBorder
                        ptEndLateral.X = recIntersect.Left - iBorder
                    End If
                End If
                ' Distance is read as millimetres. A null value leaves the dimension unlabelled.
                sSketchDistance = If(IsDBNull(mInspectionRow("Distance")), "", RenderMeasurement(CSng(mInspectionRow("Distance")), Units.millimeters, mLinearDisplayUnitsBig))
                DrawDimension(ptStartLateral, ptEndLateral, sSketchDistance, 24, bServiceOnLeft, True, fntSketchMeasurements)
            End If

            'Rectangles and shapes that make up the lateral's green segments bar
            l = Math.PI / 4
            f = recBarClean.Height
            ReDim Pts(5)
            a = f / Math.Sin(l)
            If bServiceOnLeft Then
                Pts(0).X = recIntersect.Right
                Pts(0).Y = ptStart.Y - a / 2
                Pts(1).X = Pts(0).X
                Pts(1).Y = Pts(0).Y + a
                Pts(2).X = CSng(Pts(1).X - f * 1.5)
                Pts(2).Y = CSng(Pts(1).Y - f * 1.5 / Math.Tan(l))
                Pts(3).X = recService.Right
                Pts(3).Y = Pts(2).Y
                Pts(4).Y = Pts(3).Y - f
                Pts(4).X = Pts(3).X
                Pts(5).X = CSng(Pts(0).X - (Pts(0).Y - Pts(4).Y) * Math.Tan(l))
                Pts(5).Y = Pts(4).Y
            Else
                Pts(0).X = recRoad.Left
                Pts(0).Y = ptStart.Y - a / 2
                Pts(1).X = Pts(0).X
                Pts(1).Y = Pts(0).Y + a
                Pts(2).X = CSng(Pts(1).X + f * 1.5)
                Pts(2).Y = CSng(Pts(1).Y - f * 1.5 / Math.Tan(l))
                Pts(3).X = recService.Left
                Pts(3).Y = Pts(2).Y
                Pts(4).Y = Pts(3).Y - f
                Pts(4).X = Pts(3).X
                Pts(5).X = CSng(Pts(0).X + (Pts(0).Y - Pts(4).Y) * Math.Tan(l))
                Pts(5).Y = Pts(4).Y
            End If
            penBorder = New Pen(New SolidBrush(Color.FromArgb(190, 190, 190)), 1.2)
            penBorder.DashStyle = Drawing2D.DashStyle.Dot


            ' The box is centred on the band's horizontal run (Pts(4).Y + f/2), which is why Y
            ' could not be set earlier. Example: Pts(4).Y = c−25.1 puts the box top at c−42.1.
            recService.Y = Pts(4).Y + f / 2 - recService.Height / 2
            C1PDF.FillRectangle(brushMH, recService)
            C1PDF.DrawRectangle(penBorder, recService)
            C1PDF.DrawString("service", fntSketchNamesBold, Brushes.Black, recService, fmtHere)
            ' The service box's vertical centre, used as the Y of the televised dimension's free
            ' end.
            yText = recService.Top + recService.Height / 2
            C1PDF.FillPolygon(Brushes.MediumSpringGreen, Pts, FillMode.Alternate)
            penDash = New Pen(System.Drawing.Color.FromArgb(128, 160, 128))
            C1PDF.DrawPolygon(penDash, Pts)

            'Sewer Main length triangle dimensions
            If bServiceOnLeft Then
                ptStartLateral = Pts(3)
                ptEndLateral.X = Pts(0).X
                ptEndLateral.Y = ptStart.Y
            Else
                ptStartLateral.Y = ptStart.Y
                ptStartLateral.X = Pts(0).X
                ptEndLateral.X = Pts(3).X
                ptEndLateral.Y = Pts(3).Y
            End If

            'Measurement of televised distance
            If (pct < 1 AndAlso pct > 0) Then
                Dim pts2() As PointF = LateralTrim(Pts, 1 - pct, bFromService)
                C1PDF.FillPolygon(Brushes.Gray, Pts, FillMode.Alternate)
                Dim pxLength As Single = Math.Abs(ptStartLateral.X - ptEndLateral.X) * pct
                Dim ptStartTv As PointF
                Dim ptEndTv As PointF
                ' The televised dimension starts at the end where measuring began and extends
                ' pxLength toward the other end. Measured from service it starts at the service
                ' box; otherwise it starts from the manhole side.
                If bFromService Then
                    If bServiceOnLeft Then
                        ptStartTv = ptStartLateral
                        ptEndTv.X = ptStartLateral.X + pxLength
                        ptEndTv.Y = yText
                    Else
                        ptEndTv = ptEndLateral
                        ptStartTv.X = ptEndLateral.X - pxLength
                        ptStartTv.Y = yText
                    End If
                Else
                    If bServiceOnLeft Then
                        ptEndTv = ptEndLateral
                        ptStartTv.X = ptEndLateral.X - pxLength
                        ptStartTv.Y = yText
                    Else
                        ptStartTv = ptStartLateral
                        ptEndTv.X = ptStartLateral.X + pxLength
                        ptEndTv.Y = yText
                    End If
                End If
                ' Reads the same column that produced pct and renders it from millimetres.
                sSketchDistance = RenderMeasurement(CSng(mInspectionRow(field_televised_length)), Units.millimeters, mLinearDisplayUnitsBig) & " televised"
                DrawDimension(ptStartTv, ptEndTv, sSketchDistance, 16, True, False, fntSketchTextSmall)
            End If

            'Sewer Main length line measurement
            If IsDBNull(mInspectionRow("Total_Length")) Then
                sSketchDistance = "(length not specified)"
            Else
                sSketchDistance = RenderMeasurement(CSng(mInspectionRow("Total_Length")), Units.millimeters, mLinearDisplayUnitsBig)
            End If
            DrawDimension(ptStartLateral, ptEndLateral, sSketchDistance, 36, True, False, fntSketchMeasurements)

            'Camera direction
            recCameraDir.Height = 10
            recCameraDir.Width = 74 * recCameraDir.Height / 40
            recCameraDir.Y = Pts(4).Y - recCameraDir.Height - 4
            imCameraDir = CameraDirImage()
            If Not bFromService Then
                If bServiceOnLeft Then
                    sCameraDir = "< camera direction"
                    imCameraDir.RotateFlip(RotateFlipType.RotateNoneFlipX)
                    recCameraDir.X = recBarClean.Right - recCameraDir.Width - 8
                Else
                    sCameraDir = "camera direction >"
                    recCameraDir.X = recBarClean.Left + recCameraDir.Width
                End If
            ElseIf bServiceOnLeft Then
                sCameraDir = "camera direction >"
                recCameraDir.X = recBarClean.Left + 8
            Else
                sCameraDir = "< camera direction"
                imCameraDir.RotateFlip(RotateFlipType.RotateNoneFlipX)
                recCameraDir.X = recBarClean.Right - recCameraDir.Width - 8
            End If
            ' The label is sized to its text, vertically centred on the marker, and placed on the
            ' side of the marker that matches the arrow's reading direction.
            recDimLabel.Size = C1PDF.MeasureString(sCameraDir, fntSketchNamesPlain)
            recDimLabel.Y = recCameraDir.Top + recCameraDir.Height / 2 - recDimLabel.Height / 2
            If Not bFromService Then
                If bServiceOnLeft Then
                    recDimLabel.X = recCameraDir.Left - recDimLabel.Width - 4
                Else
                    recDimLabel.X = recCameraDir.Right + 2
                End If
            ElseIf bServiceOnLeft Then
                recDimLabel.X = recCameraDir.Right + 2
            Else
                recDimLabel.X = recCameraDir.Left - recDimLabel.Width - 4
            End If
            C1PDF.DrawString(sCameraDir, fntSketchNamesPlain, Brushes.Black, recDimLabel)

            'Draw connector between MH's
            fmtVert = New StringFormat()
            fmtVert.FormatFlags = StringFormatFlags.DirectionVertical
            fmtVert.Alignment = StringAlignment.Center
            fmtVert.LineAlignment = StringAlignment.Center
            ' The "mainline" label sits 24 beyond the manhole on the side away from the service,
            ' and the connector stops 3 short of it.
            recDimLabel.Size = C1PDF.MeasureString("mainline", fntSketchNamesBold)
            If bServiceOnLeft Then
                recDimLabel.X = recMH.Right + 24
                ptEndLateral.X = recDimLabel.Left - 3
            Else
                recDimLabel.X = recMH.Left - 24 - recDimLabel.Width
                ptEndLateral.X = recDimLabel.Right + 3
            End If
            ptStartLateral.X = ptStart.X
            ' When downstream, the label sits a quarter of the strip height from the top and the
            ' connector starts at the service box's centre height on the manhole centre line.
            ' Otherwise the connector starts three quarters down and rises 8 to the label.
            If bDownstream Then
                recDimLabel.Y = recIntersect.Top + recIntersect.Height / 4
                ptStartLateral.Y = recService.Top + recService.Height / 2
                ptEndLateral.Y = recDimLabel.Top + recDimLabel.Height * 3 / 5
            Else
                ptStartLateral.Y = recIntersect.Bottom - recIntersect.Height / 4
                ptEndLateral.Y = ptStartLateral.Y - 8
                recDimLabel.Y = ptEndLateral.Y - recDimLabel.Height * 3 / 5
            End If
            C1PDF.DrawString("mainline", fntSketchNamesBold, Brushes.Black, recDimLabel)
            DrawConnector(ptStartLateral, ptEndLateral, Not bServiceOnLeft)
            ' The centred format is reused. Switching its LineAlignment to Near and then Far puts
            ' the upstream name at the sketch's top edge and the downstream name at its bottom,
            ' both horizontally centred.
            fmtHere.LineAlignment = StringAlignment.Near
            C1PDF.DrawString(sMHUpstream, fntSketchNamesPlain, Brushes.Black, recSketch, fmtHere)
            fmtHere.LineAlignment = StringAlignment.Far
            C1PDF.DrawString(sMHDownstream, fntSketchNamesPlain, Brushes.Black, recSketch, fmtHere)
        Catch e2
        End Try
    End Sub
    ''' <summary>
    ''' Shortens the band polygon so its horizontal length becomes fraction × l, where l is the run
    ''' between Pts(0) and Pts(3); the height h is kept. From service, it moves the service end
    ''' (Pts(3), Pts(4)) toward the manhole. Otherwise it moves the inner end: Pts(0) and Pts(5)
    ''' coincide and Pts(1) drops to the bottom edge, flattening the 45° bend. Example: l = 200 with
    ''' fraction 0.6 puts the moved end 120 from the fixed end. The array passed in is changed and
    ''' returned.
    ''' </summary>
    Private Function LateralTrim(pts() As PointF, fraction As Single, ByVal bFromService As Boolean) As PointF()
        Dim l As Single = Math.Abs(pts(3).X - pts(0).X)
        Dim h As Single = pts(3).Y - pts(4).Y
        ' Pts(3) right of Pts(0) means the service is on the right, so the shortening goes in the
        ' positive X direction.
        If pts(3).X > pts(0).X Then
            If bFromService Then
                pts(3).X = pts(0).X + l * fraction
                pts(3).Y = pts(2).Y
                pts(4).Y = pts(3).Y - h
                pts(4).X = pts(3).X
            Else
                pts(0).X = pts(4).X - l * fraction
                pts(0).Y = pts(4).Y
                pts(1).X = pts(0).X
                pts(1).Y = pts(2).Y
                pts(5) = pts(0)
            End If
        Else
            If bFromService Then
                pts(3).X = pts(0).X - l * fraction
                pts(3).Y = pts(2).Y
                pts(4).Y = pts(3).Y - h
                pts(4).X = pts(3).X
            Else
                pts(0).X = pts(4).X + l * fraction
                pts(0).Y = pts(4).Y
                pts(1).X = pts(0).X
                pts(1).Y = pts(2).Y
                pts(5) = pts(0)
            End If
        End If
        Return pts
    End Function
    Private Sub DrawSine(ByVal pt1 As PointF, ByVal pt2 As PointF)
        Dim grad As Single
        Dim pctDone As Single
        Dim pctY As Single
        grad = 0
        pctDone = 0
        Do
            pctY = CSng(Math.Sin(grad))
            pctDone += 0.01
        Loop Until pctDone > CSng(0.25 * Math.PI * 2)
    End Sub
    ''' <summary>
    ''' Draws two 4-wide dots at pt1 and pt2 joined by a line that runs from pt1 to an elbow at
    ''' pt2's height, then straight to pt2. The elbow is offset horizontally by dy / tan 30° ≈ 1.732
    ''' × dy, to the left when connectorOnLeft, so the first leg is 30° from horizontal. Example: a
    ''' rise of 8 puts the elbow 13.9 off. A pen width of 0 draws the thinnest line.
    ''' </summary>
    Private Sub DrawConnector(ByVal pt1 As PointF, ByVal pt2 As PointF, ByVal connectorOnLeft As Boolean)
        Dim q As Integer = 4
        Dim sb As SolidBrush = New SolidBrush(Color.Gray)
        Dim pen As New Pen(sb, 0)
        Dim pt3 As PointF
        pt3.Y = pt2.Y
        If connectorOnLeft Then
            pt3.X = pt1.X - (pt1.Y - pt2.Y) / Math.Tan(Math.PI / 6)
        Else
            pt3.X = pt1.X + (pt1.Y - pt2.Y) / Math.Tan(Math.PI / 6)
        End If
        Dim rec As New RectangleF(pt1.X - q / 2, pt1.Y - q / 2, q, q)
        C1PDF.FillEllipse(sb, rec)
        rec.X = pt2.X - q / 2
        rec.Y = pt2.Y - q / 2
        C1PDF.FillEllipse(sb, rec)
        C1PDF.DrawLine(pen, pt1, pt3)
        C1PDF.DrawLine(pen, pt3, pt2)
    End Sub
    ''' <summary>
    ''' Draws the straight-pipe sketch: two manhole circles, a bar between them filled to the
    ''' surveyed fraction, televised and total-length dimensions, and a camera-direction label.
    ''' Unlike the lateral sketch there is no surrounding Try, so a failing row read propagates to
    ''' the caller.
    ''' </summary>
    Private Sub DrawTopSketch(ByVal recSketch As RectangleF)
        Dim ic As Drawing2D.ColorBlend
        Dim acRoadGray As Color
        Dim sTotalLength As String
        Dim sMHUpstream As String = ""
        Dim sMHDownstream As String = ""
        Dim gradbrush As System.Drawing.Drawing2D.PathGradientBrush
        Dim fntSketchMeasurements As Font
        Dim fntSketchNamesBold As Font
        Dim fntSketchNamesPlain As Font
        Dim acTrenchFill As Color
        Dim Path As Drawing2D.GraphicsPath
        Dim recMHUp As RectangleF, recMHDown As RectangleF, recBarClean As RectangleF, recBar As RectangleF,
            recCameraDir As RectangleF, recDimNameLabel As RectangleF, recDimNameTextLabel As RectangleF
        Dim sSketchDistance As String
        Dim gradbrushSegments As Drawing2D.LinearGradientBrush
        Dim imCameraDir As Image
        Dim brushHole As SolidBrush
        Dim fmtHoriz As Drawing.StringFormat
        Dim sCameraDir As String
        Dim ex As Exception
        FrameDrawPDF("Sketch", recSketch)
        fntSketchNamesBold = New Font(mFonts.Families(0), 14, FontStyle.Regular)
        fntSketchNamesPlain = New Font(mFonts.Families(0), 11, FontStyle.Regular)
        fntSketchMeasurements = New Font(mFonts.Families(0), 11, FontStyle.Regular)
        sMHUpstream = mReportProperties.MH_Upstream
        sMHDownstream = mReportProperties.MH_Downstream
        ' Upstream is true when the value starts with "U". With neither column present,
        ' mReportProperties.Upstream keeps whatever value it already had.
        If mInspectionRow.Table.Columns.Contains("Direction_of_Survey") Then
            mReportProperties.Upstream = mInspectionRow("Direction_of_Survey").ToString.ToUpper.StartsWith("U")
        ElseIf mInspectionRow.Table.Columns.Contains("Camera_Direction") Then
            mReportProperties.Upstream = mInspectionRow("Camera_Direction").ToString.ToUpper.StartsWith("U")
        End If
        acTrenchFill = Color.FromArgb(239, 239, 239)
        acRoadGray = Color.FromArgb(16, 16, 16)

        brushHole = New SolidBrush(acTrenchFill)
        ' Both circles are 48 across and inset 24 from their sketch edge. They sit 38 below the
        ' sketch top, leaving room for the names drawn above them.
        recMHUp.Height = 48
        recMHUp.Width = recMHUp.Height
        recMHUp.X = recSketch.X + recMHUp.Height / 2
        recMHUp.Y = recSketch.Y + 38
        recMHDown.Height = recMHUp.Height
        recMHDown.Width = recMHUp.Height
        recMHDown.X = recSketch.Right - recMHDown.Width - recMHDown.Width / 2
        recMHDown.Y = recMHUp.Y
        recBarClean.X = recMHUp.Right
        recBarClean.Width = recMHDown.Left - recMHUp.Right
        ' The bar is 16 high, centred on the circle centres and spanning the gap between them. The
        ' trench colour is painted first so the surveyed fill and outline land on top.
        recBarClean.Height = 16
        recBarClean.Y = recMHUp.Top + recMHUp.Height / 2 - recBarClean.Height / 2
        C1PDF.FillRectangle(brushHole, recBarClean)
        recBar.Height = recBarClean.Height
        Dim pctLength As Single
        Try
            ' Same ratio and zero/exception handling as the lateral sketch, plus a third fallback:
            ' when Anticipated_Length exists and PipeLengthInMM is positive, DistanceInMMLast ÷
            ' PipeLengthInMM is used, e.g. 30000 / 60000 = 0.5.
            If mInspectionRow.Table.Columns.Contains("Length_Surveyed") AndAlso mInspectionRow.Table.Columns.Contains("Total_Length") Then
                If Not CSng(mInspectionRow("Total_Length")) > 0 Then Exit Try
                pctLength = CSng(mInspectionRow("Length_Surveyed")) / CSng(mInspectionRow("Total_Length"))
            ElseIf mInspectionRow.Table.Columns.Contains("Televised_Length") AndAlso mInspectionRow.Table.Columns.Contains("Total_Length") Then
                If Not CSng(mInspectionRow("Total_Length")) > 0 Then Exit Try
                pctLength = CSng(mInspectionRow("Televised_Length")) / CSng(mInspectionRow("Total_Length"))
            ElseIf mInspectionRow.Table.Columns.Contains("Anticipated_Length") AndAlso mTopViewPipeProperties.PipeLengthInMM > 0 Then
                pctLength = mTopViewPipeProperties.DistanceInMMLast / mTopViewPipeProperties.PipeLengthInMM
            End If
        Catch ex
            pctLength = 0
        End Try
        recBar.Width = recBarClean.Width * pctLength
        recBar.Y = recBarClean.Y
        ' When Upstream, the filled part grows from the right (downstream) end; otherwise from the
        ' left.
        If mReportProperties.Upstream Then
            recBar.X = recBarClean.Right - recBar.Width
        Else
            recBar.X = recBarClean.X
        End If

        If recBar.Width > 0 Then
            Dim ptSegments1 As New PointF(0, recBar.Top)
            Dim ptSegment2 As New PointF(0, recBar.Bottom)
            Dim gbFill As New System.Drawing.Drawing2D.LinearGradientBrush(ptSegments1, ptSegment2, Color.Blue, Color.Aquamarine)
            gradbrushSegments = New System.Drawing.Drawing2D.LinearGradientBrush(recBar, Color.Black, Color.Black, 90)
            ic = New System.Drawing.Drawing2D.ColorBlend
            With ic
                .Positions = New Single() {0, 0.5, 1}
                .Colors = New Color() {Color.MediumAquamarine, Color.MediumSpringGreen, Color.MediumAquamarine}
            End With
            gradbrushSegments.InterpolationColors = ic
            ' The visible fill is a solid brush in mTopViewPipeProperties.Color.
            C1PDF.FillRectangle(New SolidBrush(mTopViewPipeProperties.Color), recBar)
        End If
        C1PDF.DrawRectangle(Pens.Gray, recBarClean)
        'manhole circles
        Path = New System.Drawing.Drawing2D.GraphicsPath
        Path.FillMode = Drawing2D.FillMode.Alternate
        Path.AddEllipse(recMHUp)
        gradbrush = New System.Drawing.Drawing2D.PathGradientBrush(Path)
        gradbrush.CenterColor = Color.Red
        gradbrush.SurroundColors = {
                Color.Blue,
                Color.Green
                }
        Dim brushBlack As New SolidBrush(Color.FromArgb(190, 190, 190))
        Dim penCirclesOuter As New Pen(brushBlack, 6)
        ' The circles are filled and ringed after the bar, so the 6-wide gray rings cover the
        ' bar's ends where they meet the manholes.
        C1PDF.FillEllipse(brushHole, recMHUp)
        C1PDF.FillArc(brushHole, recMHDown, 0, 360)
        C1PDF.DrawArc(penCirclesOuter, recMHUp, 0, 360)
        C1PDF.DrawArc(penCirclesOuter, recMHDown, 0, 360)
        fmtHoriz = New StringFormat()
        fmtHoriz.Alignment = StringAlignment.Center
        fmtHoriz.LineAlignment = StringAlignment.Center
        C1PDF.DrawString("US", fntSketchNamesBold, Brushes.Black, recMHUp, fmtHoriz)
        C1PDF.DrawString("DS", fntSketchNamesBold, Brushes.Black, recMHDown, fmtHoriz)
        'MH Names
        recDimNameLabel.Size = C1PDF.MeasureString(sMHUpstream, fntSketchNamesPlain)
        recDimNameTextLabel.Size = C1PDF.MeasureString(sMHDownstream, fntSketchNamesPlain)
        recDimNameLabel.X = recMHUp.Left + recMHUp.Width / 2 - recDimNameLabel.Width / 2
        If recDimNameLabel.X < recSketch.Left Then recDimNameLabel.X = recSketch.Left
        recDimNameLabel.Y = recMHUp.Top - recDimNameLabel.Height - 4
        recDimNameTextLabel.Y = recDimNameLabel.Y
        recDimNameTextLabel.X = recMHDown.Left + recMHDown.Width / 2 - recDimNameTextLabel.Width / 2
        If recDimNameTextLabel.Right > recSketch.Right Then recDimNameTextLabel.X = recSketch.Right - recDimNameTextLabel.Width
        C1PDF.DrawString(sMHUpstream, fntSketchNamesPlain, Brushes.Black, recDimNameLabel, fmtHoriz)
        C1PDF.DrawString(sMHDownstream, fntSketchNamesPlain, Brushes.Black, recDimNameTextLabel, fmtHoriz)

        'Distance measurement line televised portion
        Dim ptSegMain1, ptSegMain2 As PointF
        ' Sits 2 below the bar and spans exactly the filled part. The text uses Length_Surveyed
        ' when that column exists; otherwise it uses DistanceInMMLast in millimetres, including
        ' when the ratio came from Televised_Length.
        ptSegMain1.Y = recBar.Bottom + 2
        ptSegMain1.X = recBar.Left
        ptSegMain2.X = recBar.Right
        ptSegMain2.Y = ptSegMain1.Y
        If pctLength < 1 AndAlso pctLength > 0 Then 'if less than 100% televised
            If mInspectionRow.Table.Columns.Contains("Length_Surveyed") AndAlso mInspectionRow.Table.Columns.Contains("Total_Length") Then
                sSketchDistance = CStr(RenderMeasurement(CInt(mInspectionRow("Length_Surveyed")), mLinearDisplayUnitsBig)) & " televised"
            Else
                sSketchDistance = RenderMeasurement(mTopViewPipeProperties.DistanceInMMLast, Units.millimeters, mLinearDisplayUnitsBig) & " televised"
            End If
            DrawDimension(ptSegMain1, ptSegMain2, sSketchDistance, 16, True, False, fntSketchMeasurements)
        End If
        'Distance measurement line total length
        ptSegMain1.X = recMHUp.Right
        ptSegMain2.X = recMHDown.Left
        If mTopViewPipeProperties.PipeLengthInMM <= 0 Then
            sTotalLength = "(total length not specified)"
        Else
            sTotalLength = RenderMeasurement(mTopViewPipeProperties.PipeLengthInMM, Units.millimeters, mLinearDisplayUnitsBig)
        End If
        DrawDimension(ptSegMain1, ptSegMain2, sTotalLength, 36, True, False, fntSketchMeasurements)

        'Camera direction sketch triangle
        recCameraDir.Height = 12
        recCameraDir.Width = 74 * recCameraDir.Height / 40
        recCameraDir.Y = recBarClean.Top - recCameraDir.Height - 4
        If mReportProperties.Upstream Then
            sCameraDir = "< camera direction"
            imCameraDir = CameraDirImage()
            imCameraDir.RotateFlip(RotateFlipType.RotateNoneFlipX)
            recCameraDir.X = recBarClean.Right - recCameraDir.Width - 8
        Else
            sCameraDir = "camera direction >"
            recCameraDir.X = recBarClean.Left + 8
        End If
        recDimNameLabel.Size = C1PDF.MeasureString(sCameraDir, fntSketchNamesPlain)
        recDimNameLabel.Y = recCameraDir.Top + recCameraDir.Height / 2 - recDimNameLabel.Height / 2
        If mReportProperties.Upstream Then
            recDimNameLabel.X = recCameraDir.Left - recDimNameLabel.Width - 2
        Else
            recDimNameLabel.X = recCameraDir.Right + 2
        End If
        C1PDF.DrawString(sCameraDir, fntSketchNamesPlain, Brushes.Black, recDimNameLabel)
    End Sub

#End Region

#End Region

End Module
