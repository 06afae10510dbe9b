' Builds the PDF compliance report for a NASSCO validation run with the C1Pdf library, and all its
' drawing goes through shared class fields: the document (mComplianceReport), the printable area
' and a moving cursor (mptCurrent). ComplianceReport names the output file from the source path,
' sets 48-point margins, draws the title, calls Text2PDF and ValidationLogWrite, and saves only
' when the invalid or warning flag is set. DrawLegend and ValidatePTOrphans draw at the cursor and
' move it down, starting a new page when content would pass the printable bottom. FrameDrawPDF
' draws the captioned rounded boxes. ValidatePTOrphans lists Details rows whose parent rows are
' missing and sets the warning flag.
Option Explicit On

Imports System.Windows.Forms
Imports ADODB
Imports ADOR
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports C1.C1Pdf
Imports System.Math

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
    Implements IDisposable

    ''' <summary>
    ''' Draws the boxed legend that explains the report's markers. It draws at mptCurrent and leaves
    ''' mptCurrent.Y below the last legend entry. The box height is fixed in advance: the shorter
    ''' height fits the three entries shown when warnings are suppressed, and the taller one fits
    ''' all six.
    ''' </summary>
    Private Sub DrawLegend()
        Dim ptLocation As PointF
        Dim rectFrame As New RectangleF
        Dim rectMarker As New RectangleF
        Dim rectText As New RectangleF
        Dim strForeword As String = ""
        Dim sizText As SizeF
        Dim rectHeader As New RectangleF
        Dim formatFrameHeader As New StringFormat()
        Dim strNow As String
        Dim strGenerated As String

        formatFrameHeader.LineAlignment = StringAlignment.Near
        formatFrameHeader.Alignment = StringAlignment.Near

        ' Each marker is drawn 8 points left of the text column, which starts 24 points in from
        ' the printable left edge.
        mptCurrent.X = mPrintableArea.Left + 24 - 8
        rectText.X = mPrintableArea.Left + 24
        mptCurrent.Y = mptCurrent.Y + 12
        rectFrame.X = mPrintableArea.X
        rectFrame.Y = mptCurrent.Y

        If My.Settings.SuppressWarnings Then
            rectFrame.Height = 74
        Else
            rectFrame.Height = 126
        End If
        rectFrame.Width = mPrintableArea.Width

        ' If the whole box does not fit below the cursor, it moves to the top of a new page. The
        ' frame is then drawn there, so it is never split across pages.
        If rectFrame.Bottom > mPrintableArea.Bottom Then
            mptCurrent.Y = mPrintableArea.Top
            rectFrame.Y = mPrintableArea.Top
            mComplianceReport.NewPage()
        End If
        FrameDrawPDF("Legend", rectFrame)
        mptCurrent.Y = mptCurrent.Y + 10
        ' The marker circle is a 3 by 3 point rectangle, set 5 points below the top of the current
        ' line so it sits beside the text.
        rectMarker.X = mptCurrent.X + 1
        rectMarker.Y = mptCurrent.Y + 5
        rectMarker.Height = 3
        rectMarker.Width = 3

        ' Each case draws its own marker at the cursor and picks its explanation. The shared block
        ' below then wraps that text and moves the cursor. With SuppressWarnings set, the loop
        ' leaves at entry 4, so only entries 1 to 3 are drawn.
        For intCounter As Integer = 1 To 6
            Select Case intCounter
                Case 1
                    mComplianceReport.DrawString("×", mfntBody, Brushes.Red, mptCurrent)
                    strForeword = "Source data is structurally invalid.  The v" & Format(msngValidationMajorVersion, "0.0") & " exchange database will reject the data by force to maintain integrity."
                Case 2
                    mComplianceReport.FillEllipse(Brushes.Black, rectMarker)
                    strForeword = "Source data is procedurally invalid.  The data is considered invalid because it fails to conform to a procedure or behavior described in v" & Format(msngValidationMajorVersion, "0.0") & " NASSCO reference material."
                Case 3
                    strForeword = "Source data is procedurally invalid, but reasonable and accurate.  The reasoning behind the procedural requirement is unclear or unsound."
                    mComplianceReport.DrawEllipse(New Pen(Brushes.Blue, 0.5), rectMarker)
                Case 4
                    If My.Settings.SuppressWarnings Then
                        Exit For
                    End If
                    strForeword = "Source data is structurally invalid, but a substitution value has been defined that will be accepted by the v" & Format(msngValidationMajorVersion, "0.0") & " exchange database."
                    mComplianceReport.DrawString("≈", mfntBody, Brushes.DarkGreen, mptCurrent)
                Case 5
                    strForeword = "Source data is procedurally invalid, but reasonable and accurate.  A value that will be accepted by the v" & Format(msngValidationMajorVersion, "0.0") & " exchange database can be substituted."
                    mComplianceReport.DrawString("~", mfntBody, Brushes.Orange, New PointF(mptCurrent.X, mptCurrent.Y + 2))
                Case 6
                    mComplianceReport.DrawString("*", mfntBody, Brushes.Blue, New PointF(mptCurrent.X, mptCurrent.Y + 2))
                    strForeword = "Source data may be procedurally invalid.  The data is considered questionable and may result from contradictory or unclear v" & Format(msngValidationMajorVersion, "0.0") & " NASSCO reference material."
                    strForeword &= "  Some warnings may be debatable or open to interpretation."
            End Select
            ' This guard repeats the suppression rule, so entries 4 to 6 are never measured or
            ' drawn when warnings are suppressed.
            If Not My.Settings.SuppressWarnings Or intCounter < 4 Then
                ' The text is measured with a wrap width 24 points less than the printable width,
                ' because the text column starts 24 points in. The returned height, such as two
                ' lines of body font, is exactly how far the cursor moves before the next entry.
                sizText = mComplianceReport.MeasureString(strForeword, mfntBody, mPrintableArea.Width - 24)
                rectText.Y = mptCurrent.Y
                rectText.Size = sizText
                mComplianceReport.DrawString(strForeword, mfntBody, Brushes.Black, rectText, formatFrameHeader)
                mptCurrent.Y = mptCurrent.Y + sizText.Height
                rectMarker.Y = mptCurrent.Y + 5
            End If
        Next

        ' The stamp reads "Generated on", the full month name, a two-digit day and a four-digit
        ' year, then "at" and a 12-hour time with AM or PM.
        strNow = Format(Now, "MMMM dd, yyyy")
        strGenerated = Format(Now, "h:mm tt")
        strGenerated = "Generated on " & strNow & " at " & strGenerated
        ' The "by" suffix is added only when the application's title contains the name tested
        ' here.
        If My.Application.Info.Title.Contains("LorriLia") Then strGenerated &= " by LorriLia."
        sizText = mComplianceReport.MeasureString(strGenerated, mfntBody)
        ' The stamp's top is placed on the frame's bottom edge. Its width is taken from its right
        ' edge, so the text ends flush with the printable right margin.
        ptLocation.Y = rectFrame.Bottom
        ptLocation.X = mPrintableArea.Right - sizText.Width
        mComplianceReport.DrawString(strGenerated, mfntBody, Brushes.SlateGray, ptLocation)
    End Sub
    ''' <summary>
    ''' Draws a rounded rectangle with the caption set into its top border, as in a group box. The
    ''' caption font is created and disposed on each call.
    ''' </summary>
    Private Sub FrameDrawPDF(ByVal Caption As String, ByVal FrameRectF As RectangleF)

        Dim captionSize, cornerSize As SizeF
        Dim sfrmCaption As New StringFormat()
        Dim fntCaption As New Font("Calibri", 14)
        Dim captionRect As RectangleF
        Dim penErase As Pen
        Dim brushCaption As SolidBrush
        sfrmCaption.LineAlignment = StringAlignment.Near
        sfrmCaption.Alignment = StringAlignment.Center

        cornerSize.Height = 4
        cornerSize.Width = 4

        ' Corners are rounded with a radius of 4 points.
        mComplianceReport.DrawRectangle(Pens.Black, FrameRectF, cornerSize)

        captionSize = mComplianceReport.MeasureString(Caption, fntCaption)

        captionRect.Width = captionSize.Width + 2
        captionRect.Height = captionSize.Height
        captionRect.X = FrameRectF.X + 12
        ' The caption's vertical centre is placed on the frame's top edge, one point higher than
        ' the exact midpoint.
        captionRect.Y = FrameRectF.Y - (captionSize.Height / 2) - 1

        penErase = New Pen(Brushes.White)
        penErase.Width = 2

        ' A white line, 2 points wide, is drawn along the frame's top edge under the caption. It
        ' hides the border there, so the caption does not look struck through. It must be drawn
        ' before the caption, or it would cover the text.
        mComplianceReport.DrawLine(penErase, New PointF(captionRect.Left, FrameRectF.Top), New PointF(captionRect.Right, FrameRectF.Top))
        brushCaption = New SolidBrush(Color.Black)
        mComplianceReport.DrawString(Caption, fntCaption, brushCaption, captionRect, sfrmCaption)
        brushCaption.Dispose()
        penErase.Dispose()
        fntCaption.Dispose()
    End Sub

    ''' <summary>
    ''' Creates the report, fills it and saves it next to the source file. The flag parameter
    ''' chooses whether the source file is also recorded as the database that ValidatePTOrphans
    ''' opens. After this runs, an empty mPDFPath means no PDF was kept.
    ''' </summary>
    Private Sub ComplianceReport(ByVal bLorriLia As Boolean)
        Try
            Dim rectTitle As RectangleF
            Dim strFileName As String
            Dim strTitle As String
            Dim bSaved As Boolean
            Dim intRetry As Integer
            Dim formatDocumentTitle As StringFormat

            strFileName = System.IO.Path.GetFileName(mValidationSourcePath)
            If mbMACPFile Then
                ' The version is formatted with "#.0", so a major version of 7 gives "v7.0" in the
                ' title.
                strTitle = strFileName & " | MACP v" & Format(msngValidationMajorVersion, "#.0") & " Compliance Report"
            Else
                strTitle = strFileName & " | PACP · LACP v" & Format(msngValidationMajorVersion, "#.0") & " Compliance Report"
            End If
            ' For a LorriLia source, the same file is the database used by the orphan check.
            If bLorriLia Then mstrLorriLiaDB = mValidationSourcePath
            ' The file name is the title with " | " replaced by " - ", plus ".pdf". For example,
            ' "a.mdb | MACP v7.0 Compliance Report" gives "a.mdb - MACP v7.0 Compliance
            ' Report.pdf" in the source file's folder.
            mPDFPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(mValidationSourcePath), _
                    Replace(strTitle, " | ", " - ") & ".pdf")
            ' Fonts must be set before the title is measured, because the measuring uses
            ' mfntTitle.
            Call ComplianceFontsSet()

            formatDocumentTitle = New StringFormat()
            formatDocumentTitle.Alignment = StringAlignment.Center

            mComplianceReport = New C1PdfDocument()
            mComplianceReport.FontType = C1.C1Pdf.FontTypeEnum.Embedded
            mPrintableArea.X = 48
            mPrintableArea.Y = 48
            ' The printable area is the page rectangle with a 48-point margin on every side.
            mPrintableArea.Width = mComplianceReport.PageRectangle.Width - (mPrintableArea.X * 2)
            mPrintableArea.Height = mComplianceReport.PageRectangle.Height - (mPrintableArea.Y * 2)

            rectTitle.Size = mComplianceReport.MeasureString(strTitle, mfntTitle, mPrintableArea.Width)
            rectTitle.Location = mPrintableArea.Location
            mComplianceReport.DrawString(strTitle, mfntTitle, Brushes.Black, rectTitle, formatDocumentTitle)

            ' The cursor starts 6 points below the title, at the left margin. Everything written
            ' after this point continues from here.
            mptCurrent.Y = rectTitle.Bottom + 6
            mptCurrent.X = mPrintableArea.Left

            Call Text2PDF()
            Call ValidationLogWrite()

            ' Nothing is saved if neither flag was raised, and mPDFPath is cleared to show that.
            If mbNonComplianceInvalid Or mbNonComplianceWarning Then
                Do
                    Try
                        mComplianceReport.Save(mPDFPath)
                        mComplianceReport.Dispose()
                        mComplianceReport = Nothing
                        ' After a successful save, the document is disposed and the field is set
                        ' to Nothing. It cannot be drawn to again unless this method runs again.
                        GC.Collect()
                        bSaved = True
                    Catch exIO As IOException
                        ' On an I/O error, the user chooses what happens. Retry repeats the save
                        ' to the same path. Cancel gives up, clearing the path and disposing the
                        ' document.
                        If MessageBox.Show(exIO.Message, "Error Saving Compliance Report", _
                                MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning) = DialogResult.Retry Then
                            bSaved = False
                        Else
                            mPDFPath = ""
                            mComplianceReport.Dispose()
                            mComplianceReport = Nothing
                            bSaved = True
                        End If
                    Catch ex As UnauthorizedAccessException
                        ' When access is denied, the next attempt goes to the system temp folder
                        ' under the same file name. intRetry counts these failures, and the fourth
                        ' one gives up as Cancel does.
                        mPDFPath = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, System.IO.Path.GetFileName(mPDFPath))
                        intRetry += 1
                        If intRetry > 3 Then
                            mPDFPath = ""
                            mComplianceReport.Dispose()
                            mComplianceReport = Nothing
                            bSaved = True
                        End If
                    End Try
                Loop Until bSaved
            Else
                mPDFPath = ""
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the database stored in mstrLorriLiaDB read-only and collects each distinct Details ID
    ''' set whose RunID, MHID or ConnectionID has no matching row in Runs, Manholes or Connections.
    ''' It draws them into mComplianceReport, so it must run while that document exists, which means
    ''' before ComplianceReport saves and disposes it.
    ''' </summary>
    Private Sub ValidatePTOrphans()
        Dim connLorriLia As Connection
        Dim orphanRunID, orphanMHID, orphanConnectionID As Long
        Dim ptRuns As New List(Of String)
        Dim rsLorriLia, rsSearchTechDB As ADOR.Recordset
        Dim strSQL As String
        Dim exc As Exception
        Dim item As String

        connLorriLia = New Connection()
        connLorriLia.Provider() = mProvider
        connLorriLia.ConnectionString = "Data Source=" & mstrLorriLiaDB
        connLorriLia.Properties("Jet OLEDB:Database Password").Value = "DATABASE_PASSWORD_PLACEHOLDER"
        connLorriLia.Mode = ConnectModeEnum.adModeRead
        connLorriLia.Open()

        ' The connection is opened before this Try, so if opening fails, the Finally block does
        ' not run.
        Try
        rsLorriLia = New ADOR.Recordset
        rsSearchTechDB = New ADOR.Recordset
        strSQL = "SELECT DISTINCT RunID, ConnectionID, MHID FROM Details"
        rsLorriLia.Open(strSQL, connLorriLia, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        While Not rsLorriLia.EOF
            orphanRunID = 0
            orphanMHID = 0
            orphanConnectionID = 0

            ' If a field cannot be converted, the IDs not yet read stay 0. An ID of 0 or less is
            ' never looked up.
            Try
                If Not IsDBNull(rsLorriLia.Fields("RunID").Value) Then orphanRunID = CLng(rsLorriLia.Fields("RunID").Value)
                If Not IsDBNull(rsLorriLia.Fields("MHID").Value) Then orphanMHID = CLng(rsLorriLia.Fields("MHID").Value)
                If Not IsDBNull(rsLorriLia.Fields("ConnectionID").Value) Then orphanConnectionID = CLng(rsLorriLia.Fields("ConnectionID").Value)
            Catch exc
            End Try

            If orphanRunID > 0 Then
                strSQL = "SELECT RunID FROM Runs WHERE RunID = " & orphanRunID
                rsSearchTechDB.Open(strSQL, connLorriLia, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                ' Each missing ID is stored with a one-letter prefix: R for run, M for manhole, C
                ' for connection. Run entries are added once each. Manhole and connection entries
                ' are added for every distinct row that lacks a parent.
                If rsSearchTechDB.RecordCount = 0 AndAlso Not ptRuns.Contains("R" & orphanRunID) Then ptRuns.Add("R" & orphanRunID)
                rsSearchTechDB.Close()
            End If
            If orphanMHID > 0 Then
                strSQL = "SELECT MHID FROM Manholes WHERE MHID = " & orphanMHID
                rsSearchTechDB.Open(strSQL, connLorriLia, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                If rsSearchTechDB.RecordCount = 0 Then ptRuns.Add("M" & orphanMHID)
                rsSearchTechDB.Close()
            End If
            If orphanConnectionID > 0 Then
                strSQL = "SELECT ConnectionID FROM Connections WHERE ConnectionID = " & orphanConnectionID
                rsSearchTechDB.Open(strSQL, connLorriLia, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                If rsSearchTechDB.RecordCount = 0 Then ptRuns.Add("C" & orphanConnectionID)
                rsSearchTechDB.Close()
            End If

            ' Cancellation is checked once per Details row. When it is requested, mbAbort is set
            ' and the rows already found are still reported.
            If Me.mBGWValidateNASSCOProc.CancellationPending Then
                mbAbort = True
                Exit While
            End If
            rsLorriLia.MoveNext()
        End While
        Finally
            ' Recordsets are closed only if they are still open, so a failure part-way through
            ' does not cause a second error while closing.
            If rsSearchTechDB IsNot Nothing AndAlso rsSearchTechDB.State <> ADODB.ObjectStateEnum.adStateClosed Then rsSearchTechDB.Close()
            If rsLorriLia IsNot Nothing AndAlso rsLorriLia.State <> ADODB.ObjectStateEnum.adStateClosed Then rsLorriLia.Close()
            connLorriLia.Close()
        End Try
        If ptRuns.Count > 0 Then

            ' If warnings were already written, the orphan section starts on a new page, one
            ' title-font height below the top margin. Setting the flag afterwards lets
            ' ComplianceReport save the PDF even when this is the only finding.
            If mbNonComplianceWarning Then
                mComplianceReport.NewPage()
                mptCurrent.Y = mPrintableArea.Top + mfntTitle.Height
                mptCurrent.X = mPrintableArea.Left
            End If
            mbNonComplianceWarning = True
            If Not mErrorImage Is Nothing Then
                Call mComplianceReport.DrawImage(mErrorImage, New RectangleF(mptCurrent, New Size(16, 16)))
                mptCurrent.X = mptCurrent.X + 24
            End If
            mComplianceReport.DrawString("Orphaned Defect Errors", mfntSection, Brushes.Black, mptCurrent)
            mptCurrent.Y = mptCurrent.Y + mfntSection.Height
            mptCurrent.X = mPrintableArea.Left
            mComplianceReport.DrawString("The following inspections have been deleted, leaving orphaned defects:", mfntBody, Brushes.Red, mptCurrent)
            mptCurrent.Y = mptCurrent.Y + mfntBody.Height
            Dim nMarginBottom, nMarginTop As Single
            ' Entries are laid out in columns. Each entry moves down 8 points, and a column ends
            ' 12 points above the printable bottom.
            nMarginBottom = (mPrintableArea.Bottom - 12)
            nMarginTop = mptCurrent.Y
            mptCurrent.X = mPrintableArea.Left + 12
            For Each item In ptRuns
                ' The number after the one-letter prefix is parsed. For example, "M57" gives 57,
                ' and the prefix selects the label.
                orphanConnectionID = CLng(item.Substring(1, item.Length - 1))
                Select Case item.Substring(0, 1)
                    Case "R"
                        mComplianceReport.DrawString("Mainline RunID = " & orphanConnectionID, mfntBody, Brushes.Black, mptCurrent)
                        mptCurrent.Y = mptCurrent.Y + 8
                    Case "M"
                        mComplianceReport.DrawString("Manhole MHID = " & orphanConnectionID, mfntBody, Brushes.Black, mptCurrent)
                        mptCurrent.Y = mptCurrent.Y + 8
                    Case "C"
                        mComplianceReport.DrawString("Lataral ConnectionID = " & orphanConnectionID, mfntBody, Brushes.Black, mptCurrent)
                        mptCurrent.Y = mptCurrent.Y + 8
                End Select
                ' When a column is full, the next one starts 160 points to the right at the column
                ' top. For example, on the first page the columns start at X = 60, 220 and 380;
                ' the next would be at 540, which is past 480, so a new page starts. Columns on
                ' that page then start at 48, 208 and 368.
                If mptCurrent.Y > nMarginBottom Then
                    mptCurrent.Y = nMarginTop
                    mptCurrent.X += 160
                    If mptCurrent.X > 480 Then
                        mComplianceReport.NewPage()
                        mptCurrent = mPrintableArea.Location()
                        nMarginTop = mPrintableArea.Top
                    End If
                End If
            Next

            ' If a second column was used, the closing note is moved to the bottom margin so it
            ' sits below every column instead of overlapping them.
            If mptCurrent.X > mPrintableArea.Left + 12 Then mptCurrent.Y = nMarginBottom

            mptCurrent.X = mPrintableArea.Left
            mComplianceReport.DrawString(vbCrLf & "All defects carrying these inspection identifiers should also be deleted.", mfntBody, Brushes.Red, mptCurrent)
            mptCurrent.Y = mptCurrent.Y + mfntBody.Height
        End If
    End Sub

End Class
End Namespace
