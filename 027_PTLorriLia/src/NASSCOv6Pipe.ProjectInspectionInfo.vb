' Draws the Project Information and Inspection Information panels of a PDF report from the current
' inspection data row, and declares enums and structures used elsewhere in the module. Each draw
' routine gets a rectangle ByRef whose left, top and width fix where it draws. It stacks
' label-and-box rows downward, mostly adding a row only when the row's table has the matching
' column, then writes the used height back into the rectangle and has FrameDrawPDF frame the area
' under a title. Both routines read shared module state: mInspectionRow as the data source, C1PDF
' as the drawing target, and mTableFont and mDataBoxPen for text and box outlines, so all of these
' must be set before either routine is called.
Option Explicit On

Imports C1.C1Pdf
Partial Module NASSCOv6Pipe

    ''' <summary>
    ''' The values 1, 2 and 4 are distinct bits, so an Or of any of them gives a unique sum, for
    ''' example itManhole Or itLateral is 5.
    ''' </summary>
    Public Enum InspectionType
        itManhole = 1
        itMainline = 2
        itLateral = 4
    End Enum
#Region "Regional constants & variables for creation of the report"

    ''' <summary>
    ''' Pairs an integer value range (axMin to axMax) with the start and end points of the line it
    ''' spans; as a Structure it is copied on assignment.
    ''' </summary>
    Private Structure Axis
        Public axMin As Integer
        Public axMax As Integer
        Public axStart As PointF
        Public axEnd As PointF
    End Structure

    ''' <summary>
    ''' Plain layout settings with no behaviour; being a Structure, assigning one variable to
    ''' another copies every field.
    ''' </summary>
    Private Structure PipeLine
        Public Thumbnails As Boolean
        Public SelectAllThumbnails As Boolean
        Public PrintTotals As Boolean
        Public PipeX As Integer
        Public DataX As Integer
        Public PipeTop As Integer
        Public PipeBottom As Integer
        Public Width As Integer
        Public EndPointRadius As Integer
        Public LateralDiameter As Integer
        Public Color As Color
        Public PipeBorder As Boolean
        Public PipeLengthInMM As Integer
        Public DistanceInMMFirst As Integer
        Public DistanceInMMLast As Integer
        Public DetailsWidth As Integer
    End Structure
    ''' <summary>
    ''' A value type, so assignment copies its fields, but SeverityList is a Dictionary reference
    ''' that copies share, and it stays Nothing until something assigns it.
    ''' </summary>
    Public Structure Report
        Public ColumnSpacing As Single
        Public RowSeparators As Boolean
        Public AutoSubDisable As Boolean
        Public PicSepX As Single
        Public PicSepY As Single
        Public ColSeparators As Boolean
        Public MHLabels As Boolean
        Public DetailsY As Single
        Public IndexTableY As Single
        Public DetailHeadingSpacing As Single
        Public DiscVolume As String
        Public VideoFile As String
        Public VideoPath As String
        Public MH_Upstream As String
        Public MH_Downstream As String

        Public MH_Upstream_Depth As Single
        Public MH_Downstream_Depth As Single

        Public MH_UpstreamField As String
        Public MH_DownstreamField As String
        Public Upstream As Boolean
        Public ReportImageName As String
        Public PDFPath As String
        Public FooterLeft As String
        Public FooterCenter As String
        Public FooterRight As String
        Public AutoSavePDF As Boolean
        Public PDFOnly As Boolean
        Public ReportName As String
        Public DateField As String
        Public DateFormat As String
        Public TimeField As String
        Public TimeFormat As String
        Public SeverityList As Dictionary(Of String, String)
        Public PrintMeasurementsFromDSMH As Boolean
        Public MeasurementsFromDSMHChar As String
        Public IncludeInlineLaterals As Boolean
    End Structure

#End Region

#Region "C1/PDF Actual Report Construction"

#End Region

    ''' <summary>
    ''' unspecified is -1; millimeters through kPa then count up from 0 to 9, and unrecognized is
    ''' fixed at 99, apart from that run; DrawInspectionInfo passes millimeters as the unit a stored
    ''' length is read in.
    ''' </summary>
    Private Enum Units
        unspecified = -1
        millimeters
        inches
        meters
        feet
        degrees
        vermin
        gallons
        litres
        psi
        kPa
        unrecognized = 99
    End Enum
#Region "Drawing functions"

    ''' <summary>
    ''' Lays out the project rows in the fixed order Project, Owner's Job #, Operator's Job #,
    ''' Coding Standard, Job, Work Order, Survey Customer, PO Number and Owner Contact, each only
    ''' when its column exists, then at most one multi-line comment box. recProj comes back with the
    ''' same position and width and a Height that covers exactly the rows drawn.
    ''' </summary>
    Private Sub DrawProjectInfo(ByRef recProj As RectangleF)
        Dim sizData As SizeF
        Dim fntHead As Font = New Font("Calibri", 9, FontStyle.Regular, GraphicsUnit.Point)
        Dim fntHeadBold As Font = New Font(mTableFont, FontStyle.Bold)
        Dim recData As RectangleF
        Dim sfLeft As StringFormat = New StringFormat()
        Dim sfLeftNear As StringFormat
        Dim sfRight As StringFormat = New StringFormat()
        Dim sfLeftNearT As StringFormat = New StringFormat()
        sfLeftNear = New StringFormat()
        Dim strTextString As String = ""
        Dim recHeadX As RectangleF
        Dim recDataX As RectangleF
        Dim recDataAddComment As RectangleF
        Dim recDataComment As RectangleF
        Dim recDataGenComment As RectangleF
        ' This 2-by-2 size is passed to every DrawRectangle call as the corner size of the data
        ' boxes.
        sizData.Height = 2
        sizData.Width = sizData.Height

        ' Column geometry, for a recProj 300 wide: labels sit at Left+2 to Left+87, the data box
        ' starts 4 further right at Left+91 and is 300-85-12 = 203 wide, so it ends at Left+294
        ' and leaves 6 points of margin inside the frame; the first row starts 12 below Top.
        recHeadX.X = recProj.Left + 2
        recHeadX.Y = recProj.Top + 12
        recHeadX.Width = 85
        recHeadX.Height = 16

        recDataX.X = recHeadX.Right + 4
        recDataX.Y = recHeadX.Y
        recDataX.Height = recHeadX.Height
        recDataX.Width = recProj.Width - recHeadX.Width - 12
        ' The comment boxes share the data column's X and width but are taller (48, 36, 24). Their
        ' Y values follow recDataX.Y after each row so whichever one is drawn lands directly under
        ' the last single-line row.
        recDataGenComment.Height = 48
        recDataGenComment.Width = recDataX.Width
        recDataGenComment.X = recDataX.X
        recDataGenComment.Y = recDataX.Y
        recDataComment.Height = 36
        recDataComment.Width = recDataX.Width
        recDataComment.X = recDataX.X
        recDataComment.Y = recDataX.Y
        recDataAddComment.Height = 24
        recDataAddComment.Width = recDataX.Width
        recDataAddComment.X = recDataX.X
        recDataAddComment.Y = recDataX.Y

        ' The names do not match the settings: sfLeft right-aligns and vertically centres, so
        ' labels end flush against the data box; sfRight right-aligns at the top, for labels
        ' beside tall boxes; sfLeftNear left-aligns and centres values; sfLeftNearT left-aligns at
        ' the top so wrapped comment text starts on the box's first line.
        sfLeft.Alignment = StringAlignment.Far
        sfLeft.LineAlignment = StringAlignment.Center
        sfRight.Alignment = StringAlignment.Far
        sfRight.LineAlignment = StringAlignment.Near
        sfLeftNear.Alignment = StringAlignment.Near
        sfLeftNear.LineAlignment = StringAlignment.Center
        sfLeftNearT.Alignment = StringAlignment.Near
        sfLeftNearT.LineAlignment = StringAlignment.Near

        ' Each optional row draws at the current Y and then advances by 20 (row height 16 plus a
        ' 4-point gap), so a missing column leaves no blank space and the rows below move up.
        If mInspectionRow.Table.Columns.Contains("Project") Then
            ' Project
            C1PDF.DrawString("Project:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            ' Inflate by -2 horizontally insets the text 2 points from each side of the box while
            ' keeping its full height for vertical centring.
            C1PDF.DrawString(mInspectionRow("Project").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Owners_Job_Reference") Then
            ' Owners Job Reference
            C1PDF.DrawString("Owner's Job #:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Owners_Job_Reference").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Operators_Job_Reference") Then
            ' Operators Job Reference
            C1PDF.DrawString("Operator's Job #:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Operators_Job_Reference").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Standard") Then
            ' Coding Standard
            C1PDF.DrawString("Coding Standard:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Standard").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If

        If mInspectionRow.Table.Columns.Contains("Job") Then
            ' Job 
            C1PDF.DrawString("Job:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            If mInspectionRow.Table.Columns.Contains("Job") Then
                C1PDF.DrawString(mInspectionRow("Job").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
            End If

            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If
        If mInspectionRow.Table.Columns.Contains("WorkOrder") Then
            ' Work Order
            C1PDF.DrawString("Work Order:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            ' Any exception while drawing the work-order value is swallowed: its label and box
            ' still appear, possibly empty, and the layout still advances.
            Try
                C1PDF.DrawString(mInspectionRow("WorkOrder").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
            Catch ex As Exception
            End Try


            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If
        If mInspectionRow.Table.Columns.Contains("Customer") Then
            ' Survey Customer
            C1PDF.DrawString("Survey Customer:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Customer").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If

        If mInspectionRow.Table.Columns.Contains("PO_Number") Then
            ' PONumber
            C1PDF.DrawString("PO Number:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("PO_Number").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If

        ' owner contact
        If mInspectionRow.Table.Columns.Contains("Owner_Contact") Then
            ' Owner Contact
            C1PDF.DrawString("Owner Contact:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            ' The phone is appended only when its column exists and its text is non-empty, so
            ' contact X and phone Y give "X - Y", while an empty phone leaves just "X" with no
            ' trailing dash.
            strTextString = mInspectionRow("Owner_Contact").ToString
            ' adding contact phone # with contact
            If mInspectionRow.Table.Columns.Contains("Owner_Contact_Phone") Then
                If Not String.IsNullOrEmpty(mInspectionRow("Owner_Contact_Phone").ToString) Then
                    strTextString += " - " + mInspectionRow("Owner_Contact_Phone").ToString
                End If
            End If
            C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

            ' Only the comment boxes' Y is moved here because only a comment row can follow;
            ' recDataX is not drawn again in this method.
            recHeadX.Y += recHeadX.Height + 4
            recDataAddComment.Y = recHeadX.Y
            recDataComment.Y = recHeadX.Y
        End If
        ' The checks run in order Additional_Info, Comments, General_Comment and only the first
        ' column found is drawn. Additional_Info gets the 24-high box, the other two the 36-high
        ' box, and the label reads "Comments:" for both of those.
        If mInspectionRow.Table.Columns.Contains("Additional_Info") Then
            ' The optional comment
            C1PDF.DrawString("Additional Info:", mTableFont, Brushes.Black, recHeadX, sfRight)
            C1PDF.DrawRectangle(mDataBoxPen, recDataAddComment, sizData)
            strTextString = mInspectionRow("Additional_Info").ToString
            C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataAddComment, -2, 0), sfLeftNearT)

            recHeadX.Y += recDataAddComment.Height + 8
        ElseIf mInspectionRow.Table.Columns.Contains("Comments") Then
            ' The optional comment
            C1PDF.DrawString("Comments:", mTableFont, Brushes.Black, recHeadX, sfRight)
            C1PDF.DrawRectangle(mDataBoxPen, recDataComment, sizData)
            strTextString = mInspectionRow("Comments").ToString
            C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataComment, -2, 0), sfLeftNearT)

            ' Advancing by the box height plus 8 puts the frame bottom 8 points below the comment
            ' box.
            recHeadX.Y += recDataComment.Height + 8
        ElseIf mInspectionRow.Table.Columns.Contains("General_Comment") Then
            ' The optional comment
            C1PDF.DrawString("Comments:", mTableFont, Brushes.Black, recHeadX, sfRight)
            C1PDF.DrawRectangle(mDataBoxPen, recDataComment, sizData)
            strTextString = mInspectionRow("General_Comment").ToString
            C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataComment, -2, 0), sfLeftNearT)

            recHeadX.Y += recDataComment.Height + 8
        End If

        ' Height is the distance from Top to the next free row. For example, with only Project,
        ' Job and Comments present: Y runs Top+12, +20, +20 to Top+52, then +36+8 to Top+96, so
        ' the height is 96.
        recProj.Height = recHeadX.Y - recProj.Top

        ' The frame is drawn only after Height is final, so its outline wraps exactly the rows
        ' above.
        FrameDrawPDF("Project Information", recProj)
        fntHead.Dispose()
        fntHeadBold.Dispose()

    End Sub

    ''' <summary>
    ''' Lays out the inspection rows. Date/Time, an Operator or Surveyed By row, and Purpose are
    ''' always drawn; the others depend on their columns. Unlike DrawProjectInfo, Y advances by 20
    ''' before each row rather than after, so the Date row sits at the start position and the last
    ''' row's height is added at the end. recInsp comes back with its Height set to the space used.
    ''' </summary>
    Private Sub DrawInspectionInfo(ByRef recInsp As RectangleF)
        Dim sizData As SizeF
        Dim fntHead As Font = New Font("Calibri", 9, FontStyle.Regular, GraphicsUnit.Point)
        Dim fntHeadBold As Font = New Font(mTableFont, FontStyle.Bold)
        Dim recData As RectangleF
        Dim sfLeft As StringFormat = New StringFormat()
        Dim sfLeftNear As StringFormat
        Dim sfRight As StringFormat = New StringFormat()
        Dim sfLeftNearT As StringFormat = New StringFormat()
        sfLeftNear = New StringFormat()
        Dim strTextString As String = ""
        Dim recHeadX As RectangleF
        Dim recDataX As RectangleF
        Dim recDataAddComment As RectangleF
        Dim recDataComment As RectangleF
        Dim recDataGenComment As RectangleF
        Dim strDate As String = ""
        Dim strTime As String = ""
        sizData.Height = 2
        sizData.Width = sizData.Height

        recHeadX.X = recInsp.Left + 2
        recHeadX.Y = recInsp.Top + 12
        recHeadX.Width = 85
        recHeadX.Height = 16

        recDataX.X = recHeadX.Right + 4
        recDataX.Y = recHeadX.Y
        recDataX.Height = recHeadX.Height
        recDataX.Width = recInsp.Width - recHeadX.Width - 12
        recDataGenComment.Height = 48
        recDataGenComment.Width = recDataX.Width
        recDataGenComment.X = recDataX.X
        ' These comment boxes get no Y here; only recDataAddComment is positioned, when the
        ' Location Details row is drawn.
        recDataComment.Height = 36
        recDataComment.Width = recDataX.Width
        recDataComment.X = recDataX.X
        recDataAddComment.Height = 24
        recDataAddComment.Width = recDataX.Width
        recDataAddComment.X = recDataX.X

        sfLeft.Alignment = StringAlignment.Far
        sfLeft.LineAlignment = StringAlignment.Center
        sfRight.Alignment = StringAlignment.Far
        sfRight.LineAlignment = StringAlignment.Near
        sfLeftNear.Alignment = StringAlignment.Near
        sfLeftNear.LineAlignment = StringAlignment.Center
        sfLeftNearT.Alignment = StringAlignment.Near
        sfLeftNearT.LineAlignment = StringAlignment.Near

        ' Inspection Date and Time
        C1PDF.DrawString("Date:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
        C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)

        ' The en-AU culture gives a day-before-month fallback parse for date and time text that
        ' CDate could not convert.
        Dim cult As Globalization.CultureInfo = New Globalization.CultureInfo("en-AU")
        ' Date and Time are read without a Contains check, so the table must have both columns; a
        ' DBNull value leaves that half of the box empty.
        If Not IsDBNull(mInspectionRow("Date")) Then
            Try
                ' CDate is tried first. If it throws, TryParse is tried; when that also fails it
                ' leaves dteTemp at the default DateTime, and the comparison below then keeps the
                ' string empty rather than printing the default.
                strDate = CDate(mInspectionRow("Date")).ToString(mDateFormatPrint)
            Catch exd As Exception
                Dim dteTemp As DateTime
                DateTime.TryParse(mInspectionRow("Date").ToString, cult, System.Globalization.DateTimeStyles.AssumeLocal, dteTemp)
                If dteTemp <> New DateTime() Then
                    strDate = dteTemp.ToString(mDateFormatPrint)
                End If
            End Try
        Else
            strDate = ""
        End If
        If Not IsDBNull(mInspectionRow("Time")) Then
            Try
                strTime = CDate(mInspectionRow("Time")).ToString(mTimeFormatPrint)
            Catch ext As Exception
                Dim dteTemp As DateTime
                DateTime.TryParse(mInspectionRow("Time").ToString, cult, System.Globalization.DateTimeStyles.AssumeLocal, dteTemp)

                If dteTemp <> New DateTime() Then
                    strTime = dteTemp.ToString(mTimeFormatPrint)
                End If
            End Try
        Else
            strTime = ""
        End If
        ' Date and time are joined by two spaces, so when both are empty the box holds only blank
        ' spaces.
        C1PDF.DrawString(strDate + "  " + strTime, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)


        ' From here on each optional row first moves Y down by 20 and then draws, so skipped
        ' columns leave no gaps.
        If mInspectionRow.Table.Columns.Contains("Contractor") Then
            ' Contractor
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Contractor:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Contractor").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If

        ' Exactly one of these two rows is always drawn. With an Operator column it shows
        ' Operator; otherwise a "Surveyed By:" row is drawn, filled from Surveyor_Name, else
        ' Surveyed_By, and left as an empty box when neither column exists.
        If mInspectionRow.Table.Columns.Contains("Operator") Then
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            ' Operator
            C1PDF.DrawString("Operator:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Operator").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

        Else
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Surveyed By:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)

            If mInspectionRow.Table.Columns.Contains("Surveyor_Name") Then
                C1PDF.DrawString(mInspectionRow("Surveyor_Name").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
            ElseIf mInspectionRow.Table.Columns.Contains("Surveyed_By") Then

                C1PDF.DrawString(mInspectionRow("Surveyed_By").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
            End If

        End If

        If mInspectionRow.Table.Columns.Contains("Certificate_Number") Then
            ' Certificate Number
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y
            C1PDF.DrawString("Certificate #:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Certificate_Number").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If

        If mInspectionRow.Table.Columns.Contains("Start_Node") Then
            ' Start Node
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Start Node:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Start_Node").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If


        ' Direction_of_Survey takes precedence over Camera_Direction; both appear under the same
        ' label and only one row is drawn.
        If mInspectionRow.Table.Columns.Contains("Direction_of_Survey") Then
            ' Camera_Direction
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Camera Direction:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Direction_of_Survey").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        ElseIf mInspectionRow.Table.Columns.Contains("Camera_Direction") Then
            ' Camera_Direction
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Camera Direction:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Camera_Direction").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)

        End If

        ' Always display purpose, the default is an empty string
        recHeadX.Y += recHeadX.Height + 4
        recDataX.Y = recHeadX.Y

        C1PDF.DrawString("Purpose:", mTableFont, Brushes.Black, recHeadX, sfLeft)
        C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
        ' Purpose takes precedence over Inspection_Purpose. strTextString has not been assigned
        ' before this point in the method, so with neither column the empty initial value is
        ' drawn.
        If mInspectionRow.Table.Columns.Contains("Purpose") Then
            strTextString = mInspectionRow("Purpose").ToString
        ElseIf mInspectionRow.Table.Columns.Contains("Inspection_Purpose") Then
            strTextString = mInspectionRow("Inspection_Purpose").ToString
        End If
        C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)


        If mInspectionRow.Table.Columns.Contains("Inspection_Method") Then
            ' Inspection_Method
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Inspection Method:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Inspection_Method").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If

        If mInspectionRow.Table.Columns.Contains("Equipment_Details") Then
            ' Equipment_Details
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Equipment Details:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Equipment_Details").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If

        ' Cleaning
        If mInspectionRow.Table.Columns.Contains("Pre-Cleaning") Then
            ' Hydraulic cleaning instruction
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            ' Pre-Cleaning takes precedence over Cleaning, so at most one cleaning row appears,
            ' each with its own label.
            C1PDF.DrawString("Pre-Cleaning:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Pre-Cleaning").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        ElseIf mInspectionRow.Table.Columns.Contains("Cleaning") Then
            ' Hydraulic cleaning instruction
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Cleaning:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Cleaning").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If


        If mInspectionRow.Table.Columns.Contains("Reference_Point") Then
            ' Reference_Point
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Reference_Point:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Reference_Point").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If
        If mInspectionRow.Table.Columns.Contains("Date_Cleaned") Then
            ' Date_Cleaned
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y


            C1PDF.DrawString("Date Cleaned:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            If Not IsDBNull(mInspectionRow("Date_Cleaned")) Then
                ' The same day-first fallback parse as Date is used here. A DBNull value leaves the box
                ' empty, and strDate is overwritten after the inspection date has already been
                ' drawn.
                Dim CleanDate As Date
                Try
                    CleanDate = CDate(mInspectionRow("Date_Cleaned"))
                Catch exc As Exception
                    DateTime.TryParse(mInspectionRow("Date_Cleaned").ToString, cult, System.Globalization.DateTimeStyles.AssumeLocal, CleanDate)
                End Try
                ' When neither conversion can read the value, CleanDate keeps the default
                ' DateTime, which is turned into an empty string rather than printed.
                strDate = If(CleanDate <> New DateTime(), CleanDate.ToString(mDateFormatPrint), "")
                C1PDF.DrawString(strDate, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
            End If
        End If

        ' Flow Control
        If mInspectionRow.Table.Columns.Contains("Flow_Control") Then
            ' Flow control instruction
            recHeadX.Y += recHeadX.Height + 4
            ' Flow_Control and Flow_Control_Measures are checked independently, so a table with
            ' both columns gets two rows, both labelled "Flow Control:".
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Flow Control:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            strTextString = mInspectionRow("Flow_Control").ToString
            C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If
        If mInspectionRow.Table.Columns.Contains("Flow_Control_Measures") Then
            ' Flow control instruction
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Flow Control:", fntHeadBold, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Flow_Control_Measures").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If

        If mInspectionRow.Table.Columns.Contains("Length_Surveyed") Then
            ' Length surveyed 
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Length Surveyed:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            ' A DBNull length leaves the box empty; otherwise the value is converted to Single
            ' before formatting.
            If Not IsDBNull(mInspectionRow("Length_Surveyed")) Then
                ' The stored value is passed as millimetres, shown in the report's display unit.
                strTextString = RenderMeasurement(CSng(mInspectionRow("Length_Surveyed")), Units.millimeters, mLinearDisplayUnitsBig)
                C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
            End If
        End If

        If mInspectionRow.Table.Columns.Contains("Weather") Then
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Weather:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Weather").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If
        If mInspectionRow.Table.Columns.Contains("Precipitation") Then
            ' This row advances 26 instead of 20, leaving an extra 6-point gap above it. It is
            ' also labelled "Weather:", so a table with both Weather and Precipitation shows two
            ' Weather rows.
            recHeadX.Y += recHeadX.Height + 4 + 6
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Weather:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            ' Precipitation and temperature combine as "P - T" when both are non-empty. With an
            ' empty precipitation the temperature alone is shown, and with an empty temperature
            ' only the precipitation.
            strTextString = mInspectionRow("Precipitation").ToString
            If mInspectionRow.Table.Columns.Contains("Temperature") Then
                If strTextString.Length > 0 Then
                    If Not String.IsNullOrEmpty(mInspectionRow("Temperature").ToString) Then strTextString += " - " + mInspectionRow("Temperature").ToString
                Else
                    strTextString = mInspectionRow("Temperature").ToString
                End If
            End If
            C1PDF.DrawString(strTextString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If
        If mInspectionRow.Table.Columns.Contains("Tidal_Influence") Then
            recHeadX.Y += recHeadX.Height + 4
            recDataX.Y = recHeadX.Y

            C1PDF.DrawString("Tidal Influence:", mTableFont, Brushes.Black, recHeadX, sfLeft)
            C1PDF.DrawRectangle(mDataBoxPen, recDataX, sizData)
            C1PDF.DrawString(mInspectionRow("Tidal_Influence").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataX, -2, 0), sfLeftNear)
        End If

        If mInspectionRow.Table.Columns.Contains("Location_Details") Then
            recHeadX.Y += recHeadX.Height + 4
            ' Location details use the 24-high top-aligned box at the current row. The advance
            ' after it adds the box height plus 8, so the frame ends 8 points below it.
            recDataAddComment.Y = recHeadX.Y

            C1PDF.DrawString("Location Details:", mTableFont, Brushes.Black, recHeadX, sfRight)
            C1PDF.DrawRectangle(mDataBoxPen, recDataAddComment, sizData)
            C1PDF.DrawString(mInspectionRow("Location_Details").ToString, mTableFont, Brushes.Black, RectangleF.Inflate(recDataAddComment, -2, 0), sfLeftNearT)

            recHeadX.Y += recDataAddComment.Height + 8
        Else
            ' Without Location Details this adds the last single row's height of 16 plus 8, so the
            ' frame still ends 8 points below the bottom row.
            recHeadX.Y += recDataX.Height + 8
        End If

        ' For example, with only Date and Time columns: Date at Top+12, Surveyed By at +32,
        ' Purpose at +52, then the final +24 gives Top+76 and a height of 76. With
        ' Location_Details added, its box sits at +72 and the end is +104.
        recInsp.Height = recHeadX.Y - recInsp.Top

        ' The frame is drawn after Height is set, and the fonts created at the start are released
        ' only after all text is drawn.
        FrameDrawPDF("Inspection Information", recInsp)
        fntHead.Dispose()
        fntHeadBold.Dispose()

    End Sub

#End Region

End Module
