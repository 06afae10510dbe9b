' Lays out and loads the controls on four tabs of the NASSCO utility form: a custom PACP field
' list, an About page, import and export options, and media management. Each routine sizes and
' places controls by copying the positions of controls already placed, mostly the PT exchange file
' box, its label and its button. Those anchor controls must already have their final bounds when a
' routine runs. The option routines also copy saved values from My.Settings into checkboxes and
' radio buttons. Three routines trap errors and offer Abort, Retry or Ignore, while
' TabInitializeAbout lets exceptions reach its caller.
#Region "Option Statements"
Option Explicit On
#End Region

Namespace PT.NASSCO
Partial Public Class NASSCOUtility
    Inherits System.Windows.Forms.Form

    Private Sub TabInitializePACPCustom()
        On Error GoTo ErrHandler

        ' The heading takes the PT exchange label's location, so this tab's heading lines up with
        ' the file exchange tab.
        With Me.lblPACPCustom
            .BackColor = Color.Transparent
            .Location = Me.lblPTFileExchange.Location
            .AutoSize = True
        End With

        With Me.lvwPACPCustomFields
            .View = View.Details
            .BorderStyle = BorderStyle.None
            .BorderStyle = BorderStyle.FixedSingle
            .CheckBoxes = False
            .CheckBoxes = True
            .FullRowSelect = True
            ' Columns are cleared before adding, so running this routine again does not leave
            ' duplicate columns.
            .Columns.Clear()
            ' The first argument is the column key, which lets code find the column by name rather
            ' than by position.
            .Columns.Add("Name", "Custom Field Name", 135)
            .Columns.Add("Match", "Match", 135)
            .Columns.Add("CustomID", "CustomID", 135)
            .LabelEdit = False
            .SmallImageList = Me.imlNU
            .Top = Me.lblPACPCustom.Bottom + 8
            .Left = Me.txtFile_PTExchange.Left
            ' The list keeps a margin equal to its Left on both sides; with a client width of 600
            ' and Left 20, Width becomes 560.
            .Width = Me.tpCustom.ClientRectangle.Width - .Left * 2
            ' The height leaves room below the list for lblCheckmark plus 12 pixels; with client
            ' height 400, Top 40 and a 20-pixel label, Height is 328.
            .Height = Me.tpCustom.ClientRectangle.Height - .Top - Me.lblCheckmark.Height - 12
            .Refresh()
            ' Resizing to header text replaces the 135-pixel widths given when the columns were
            ' added.
            .AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        End With

        With Me.lblCheckmark
            .BackColor = Color.Transparent
            ' lblCheckmark depends on the list's final Bottom, so it must be placed after the list
            ' is sized.
            .Top = Me.lvwPACPCustomFields.Bottom + 4
            .Left = Me.lblPACPCustom.Left
            .Height = Me.lblPACPCustom.Height
        End With
        ' Return stops normal completion from falling into the error handler.
        Return

ErrHandler:
        Select Case Err.Number
            ' An error number of zero does nothing and falls through to End Sub.
            Case 0

            Case Else
                Select Case MessageBox.Show("Error " & Err.Number _
                    & ": " & Err.Description _
                    & Environment.NewLine & "in PTView.frmPACPExport.TabInitializePACPCustom." _
                    & Environment.NewLine & "The error occured at line: " & CStr(Erl), _
                    "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    ' Abort leaves with the tab partly laid out, restoring the default cursor
                    ' first.
                    Case DialogResult.Abort
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    ' Retry runs the failing statement again, and Ignore skips it and carries on
                    ' with the rest of the layout.
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Centers the logo, title and version, and then shows one badge for each certification flag
    ''' set in m_NASSCOCertifications.
    ''' </summary>
    Private Sub TabInitializeAbout()
        Dim lVersion As Version
        With Me.imgPTLogo
            .Top = 48
            ' VB division gives a Double that is rounded into the Integer Left; with a 500-pixel
            ' tab and a 201-pixel logo, 250 - 100.5 = 149.5 rounds to 150.
            .Left = Me.tpAbout.ClientRectangle.Width / 2 - Me.imgPTLogo.Width / 2
        End With

        With Me.ApplicationTitle
            .Top = Me.imgPTLogo.Bottom + 3
            .BackColor = Color.FromArgb(128, 0, 0)
            .ForeColor = Color.White
            .TextAlign = ContentAlignment.MiddleCenter
            .AutoSize = True
            .Font = New Font("Book Antiqua", 10, FontStyle.Bold Or FontStyle.Italic)
            ' When Book Antiqua is not installed, the Font constructor quietly substitutes another
            ' family, so a name check detects this and falls back to Times New Roman.
            If .Font.Name <> "Book Antiqua" Then
                .Font = New Font("Times New Roman", 10, FontStyle.Bold Or FontStyle.Italic)
            End If
            .Text = "• • • NASSCO Data Exchange Utility • • •"
            ' AutoSize is on while the font and text are set, so the height fits them. It is then
            ' turned off so the explicit width below holds.
            .AutoSize = False
            ' Width is 82% of the logo; for a 200-pixel logo that is 164, and the title is then
            ' right-aligned 2 pixels inside the logo's right edge.
            .Width = Me.imgPTLogo.Width * 82 / 100
            .Left = Me.imgPTLogo.Right - .Width - 2
        End With

        With Me.lblVersion
            .AutoSize = True
            lVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
            .Text = "v" & CStr(lVersion.Major) & "." & CStr(lVersion.Minor) & "." & Format(lVersion.Revision, "00")
            ' Width is read after the text is set with AutoSize on, so the label's right edge
            ' meets the logo's right edge.
            .Left = Me.imgPTLogo.Right - .Width
            .Top = Me.ApplicationTitle.Bottom + 4
            .TextAlign = ContentAlignment.MiddleRight
        End With

        With Me.picMACP
            .Left = Me.tpAbout.ClientRectangle.Width / 2 - .Width / 2
            ' The badge is centered vertically in the space between the title and the tab bottom;
            ' with the title Bottom at 150 and the client Bottom at 450, its center sits at 300.
            .Top = Me.ApplicationTitle.Bottom + ((Me.tpAbout.ClientRectangle.Bottom - Me.ApplicationTitle.Bottom) / 2) - .Height / 2
            ' A bitwise And tests only the MACP bit, so other certification flags do not affect
            ' this badge.
            .Visible = ((Me.m_NASSCOCertifications And PT.eNASSCOCertifications.MACP) = PT.eNASSCOCertifications.MACP)
        End With

        With Me.lblMACPVersion
            .AutoSize = False
            .Width = Me.picMACP.Width
            .Top = Me.picMACP.Bottom + 2
            .Left = Me.picMACP.Left
            .BackColor = Color.Transparent
            .TextAlign = ContentAlignment.TopCenter
            .Font = New Font("Segoe UI", 9, FontStyle.Bold)
            .Visible = ((Me.m_NASSCOCertifications And PT.eNASSCOCertifications.MACP) = PT.eNASSCOCertifications.MACP)
        End With

        With Me.picPACP
            ' The PACP badge sits 18 pixels left of the MACP badge, and the LACP badge sits 18
            ' pixels to its right, all on the same top line.
            .Left = Me.picMACP.Left - .Width - 18
            .Top = Me.picMACP.Top
            .Visible = ((Me.m_NASSCOCertifications And PT.eNASSCOCertifications.PACP) = PT.eNASSCOCertifications.PACP)
        End With

        With Me.lblPACPVersion
            .AutoSize = False
            ' All three version labels take the MACP badge's width and sit 2 pixels below it, so
            ' they line up as one row.
            .Width = Me.picMACP.Width
            .Top = Me.picMACP.Bottom + 2
            .Left = Me.picPACP.Left
            .BackColor = Color.Transparent
            .TextAlign = ContentAlignment.TopCenter
            ' The font is copied from lblMACPVersion, so that label must be configured first.
            .Font = Me.lblMACPVersion.Font
            .Visible = ((Me.m_NASSCOCertifications And PT.eNASSCOCertifications.PACP) = PT.eNASSCOCertifications.PACP)
        End With

        With Me.picLACP
            .Left = Me.picMACP.Right + 18
            .Top = Me.picMACP.Top
            .Visible = ((Me.m_NASSCOCertifications And PT.eNASSCOCertifications.LACP) = PT.eNASSCOCertifications.LACP)
        End With

        With Me.lblLACPVersion
            .AutoSize = False
            .Width = Me.picMACP.Width
            .Top = Me.picMACP.Bottom + 2
            .Left = Me.picLACP.Left
            .BackColor = Color.Transparent
            .TextAlign = ContentAlignment.TopCenter
            .Font = Me.lblMACPVersion.Font
            .Visible = ((Me.m_NASSCOCertifications And PT.eNASSCOCertifications.LACP) = PT.eNASSCOCertifications.LACP)
        End With
    End Sub

    ''' <summary>
    ''' Places the export, version, import, automation and Brilelio frames, and loads each option's
    ''' saved value.
    ''' </summary>
    Private Sub TabInitializeImportExportOptions()
        On Error GoTo ErrHandler

        With Me.fraExportOptions
            .BackColor = Color.Transparent
            ' fraExchangeVersions is still at its designer width here, since only its position and
            ' height change later.
            .Width = Me.tpOptions.ClientRectangle.Width - mcSmallButtonWidth - Me.fraExchangeVersions.Width - 4
            .Location = Me.txtFile_PTExchange.Location
            ' The frame starts 10 pixels above the PT exchange text box position.
            .Top = .Top - 10
        End With

        With Me.chkExportVideoToConditions
            .AutoSize = True
            .BackColor = Color.Transparent
            ' mcFrameItemTop is an offset inside the frame, because child controls use their
            ' container's coordinates.
            .Top = mcFrameItemTop
            .Left = Me.optOverwrite.Left
            .Height = Me.optOverwrite.Height
            .Checked = My.Settings.ExportVideoToConditions
        End With

        With Me.chkGrade4x
            .BackColor = Color.Transparent
            .Left = Me.chkExportVideoToConditions.Left
            .Size = Me.chkExportVideoToConditions.Size
            .Top = Me.chkExportVideoToConditions.Bottom + 4
            .Checked = My.Settings.Grade4x
            ' The grading checkbox still loads its saved value when m_GradingModule is false, but
            ' it cannot be changed.
            .Enabled = m_GradingModule
        End With

        With Me.optv22
            .Left = 24
            .Top = mcFrameItemTop
            ' Each version button is checked only on an exact match with ExportVersionTarget, so a
            ' stored value matching none of the five leaves all of them unchecked.
            .Checked = (My.Settings.ExportVersionTarget = 2.2F)
        End With

        With Me.optv42
            .Left = Me.optv22.Left
            .Top = Me.optv22.Bottom + 4
            .Checked = (My.Settings.ExportVersionTarget = 4.2F)
        End With

        With Me.optv43
            .Left = Me.optv42.Left
            .Top = Me.optv42.Bottom + 4
            .Checked = (My.Settings.ExportVersionTarget = 4.3F)
        End With

        With Me.optv44
            .Left = Me.optv42.Left
            .Top = Me.optv43.Bottom + 4
            .Checked = (My.Settings.ExportVersionTarget = 4.4F)
        End With

        With Me.optV6
            .Left = Me.optv42.Left
            .Top = Me.optv44.Bottom + 4
            .Checked = (My.Settings.ExportVersionTarget = 6.0F)
        End With

        With Me.fraExchangeVersions
            .BackColor = Color.Transparent
            .Left = Me.fraExportOptions.Right + 6
            .Top = Me.fraExportOptions.Top
            ' The versions frame ends 9 pixels below its last button, and the export frame takes
            ' the same height so both frames line up.
            .Height = Me.optV6.Bottom + 9
            Me.fraExportOptions.Height = .Height
        End With

        With Me.chkImportStrict
            .BackColor = Color.Transparent
            ' Copying Bounds gives the checkbox the same spot inside its own frame that the video
            ' checkbox has in the export frame.
            .Bounds = Me.chkExportVideoToConditions.Bounds
            .Checked = My.Settings.ImportStrict
        End With

        With Me.fraImportOptions
            .BackColor = Color.Transparent
            .Left = Me.fraExportOptions.Left
            .Top = Me.fraExportOptions.Bottom + 6
            .Width = Me.tpOptions.ClientRectangle.Width - mcSmallButtonWidth
            ' The frame height fits the checkbox, a 4-pixel gap, the validation note and a 6-pixel
            ' bottom margin.
            .Height = Me.chkImportStrict.Bottom + 4 + Me.lblStrictValidation.Height + 6
            ' Because the import frame is hidden, the automation frame below takes its place under
            ' the export frame.
            .Visible = False
        End With

        With Me.lblStrictValidation
            .BackColor = Color.Transparent
            .Left = Me.chkImportStrict.Left + 16
            .Top = Me.chkImportStrict.Bottom + 4
            .Width = Me.fraImportOptions.Width - .Left - 8
            ' MaximumSize pins the label to its current width and height, so AutoSize cannot grow
            ' it past the frame.
            .MaximumSize = New Size(.Width, .Height)
        End With

        With Me.fraAutomationOptions
            .BackColor = Color.Transparent
            .Left = Me.fraExportOptions.Left
            If Me.fraImportOptions.Visible Then
                .Top = Me.fraImportOptions.Bottom + 6
            Else
                .Top = Me.fraExportOptions.Bottom + 6
            End If
            .Width = Me.fraImportOptions.Width
            ' The automation frame copies the hidden import frame's size, so that frame's height
            ' calculation also sizes this one.
            .Height = Me.fraImportOptions.Height
        End With

        With Me.chkAutoExport
            .BackColor = Color.Transparent
            .Bounds = Me.chkExportVideoToConditions.Bounds
            .Checked = My.Settings.ExportToInspectionFolder
        End With

        With Me.chkPACPAutoLog
            .BackColor = Color.Transparent
            .ThreeState = False
            .Left = Me.chkExportVideoToConditions.Left
            .Top = Me.chkAutoExport.Bottom + 6
            .Height = Me.chkExportVideoToConditions.Height
            ' A fixed width of 390 is used, and chkAutoClose copies this size below.
            .Width = 390
            .Checked = My.Settings.PACPAutoLog
        End With

        With Me.chkAutoClose
            .BackColor = Color.Transparent
            .ThreeState = False
            .Left = Me.chkExportVideoToConditions.Left
            .Top = Me.chkPACPAutoLog.Bottom + 6
            .Size = Me.chkPACPAutoLog.Size
            .Checked = My.Settings.AutoCloseContinuous
        End With

        With Me.grpBrilelio
            .BackColor = Color.Transparent
            .Left = Me.fraAutomationOptions.Left
            ' The Brilelio group is stacked below the automation frame and given the same size.
            .Top = Me.fraAutomationOptions.Bottom + 6
            .Width = Me.fraAutomationOptions.Width
            .Height = Me.fraAutomationOptions.Height
            ' The Brilelio checkboxes load their settings even while this group is hidden.
            .Visible = My.Settings.BrilelioCustom
        End With

        With Me.chkIgnoreRimToInvertNegative
            .AutoSize = True
            .BackColor = Color.Transparent
            .Top = mcFrameItemTop
            .Left = Me.optOverwrite.Left
            .Height = Me.optOverwrite.Height
            .Checked = My.Settings.BrilelioRimToInvertNegativeIgnore
        End With

        With Me.chkIgnoreRimToInvertLarge
            .AutoSize = True
            .BackColor = Color.Transparent
            .Top = Me.chkIgnoreRimToInvertNegative.Bottom + 6
            .Left = Me.optOverwrite.Left
            .Height = Me.optOverwrite.Height
            .Checked = My.Settings.BrilelioRimToInvertLargeIgnore
        End With

        With Me.chkPipeSegmentApply
            .AutoSize = True
            .BackColor = Color.Transparent
            .Top = Me.chkIgnoreRimToInvertLarge.Bottom + 6
            .Left = Me.optOverwrite.Left
            .Height = Me.optOverwrite.Height
            .Checked = My.Settings.BrilelioPipeSegmentCompliance
        End With

        ' Exit Sub keeps normal completion out of the handler.
        Exit Sub

ErrHandler:
        Select Case Err.Number
            ' Error 13 is a type mismatch, for example from a setting that cannot be converted. It
            ' is skipped silently and leaves that control unchanged.
            Case 13
                Resume Next
            Case Else
                Select Case MessageBox.Show("Error " & Err.Number _
                    & ": " & Err.Description _
                    & Environment.NewLine & "in PACPExportGrade.frmPACPExport.TabInitializeImportExportOptions." _
                    & Environment.NewLine & "The error occured at line: " & CStr(Erl), _
                    "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Reuses the file exchange tab's layout for the archive folders and the duplicates frame's
    ''' layout for media handling. It then loads the saved folder paths and radio choices.
    ''' </summary>
    Private Sub TabInitializeMediaManagement()
        On Error GoTo ErrHandler

        'Tab: Media management
        Dim lFlat As FlatStyle = FlatStyle.Popup
        With Me.lblVideoArchive
            .BackColor = Color.Transparent
            .Location = Me.lblPTFileExchange.Location
            ' mTabIndex is a shared counter, raised before each assignment, so tab order follows
            ' the order of these blocks and continues from whatever value it already holds.
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
        End With

        With Me.txtFolder_VideoArchive
            .MinimumSize = Me.txtFile_PTExchange.MinimumSize
            .Size = Me.txtFile_PTExchange.Size
            ' The archive folder box takes the PT exchange box's place, so the two tabs show their
            ' fields in the same spot.
            .Location = Me.txtFile_PTExchange.Location
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
            .Text = My.Settings.ArchiveVideo
        End With

        With Me.cmdBFF_VideoArchive
            .Bounds = Me.cmdFileOpen_PTExchange.Bounds
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
            .FlatStyle = FlatStyle.Flat
        End With

        With Me.lblSnapshotArchive
            .BackColor = Color.Transparent
            .Location = Me.lblNASSCOFileExchange.Location
        End With

        With Me.txtFolder_SnapshotArchive
            .MinimumSize = Me.txtFile_PTExchange.MinimumSize
            ' The snapshot folder box takes the NASSCO exchange box's bounds, and its browse
            ' button below takes that tab's second button bounds.
            .Bounds = Me.txtFile_NASSCOExchange.Bounds
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
            .Text = My.Settings.ArchiveSnapshot
        End With

        With Me.cmdBFF_SnapshotArchive
            .Bounds = Me.cmdFileOpen_NASSCOExchange.Bounds
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
            .FlatStyle = FlatStyle.Flat
        End With

        With Me.lblImportNote
            .Font = New Font("Segoe UI", 8)
            .BackColor = Color.Transparent
            .Top = Me.txtFolder_SnapshotArchive.Bottom + 8
            ' The note spans from the folder box's left edge to the browse button's right edge.
            .Width = Me.cmdBFF_SnapshotArchive.Right - Me.txtFolder_SnapshotArchive.Left
            .Left = Me.txtFolder_SnapshotArchive.Left
            ' The note's height is twice a radio button's height, which leaves room for two lines.
            .Height = Me.optMedia_Move.Height * 2
        End With

        With Me.lblImporting
            .Visible = False
            .BackColor = Color.Transparent
            .ForeColor = Color.Red
            ' The hidden red lblImporting sits 1 pixel above the note, at a fixed Left of 272.
            .Top = Me.lblImportNote.Top - 1
            .AutoSize = True
            .Left = 272
        End With

        'frame media handling
        With Me.fraMediaHandling
            .BackColor = Color.Transparent
            ' The media frame and its label copy the duplicates frame's bounds, so both sit in the
            ' same place on their tabs.
            .Bounds = Me.fraDuplicates.Bounds
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
        End With

        With Me.lblMediaHandling
            .BackColor = Color.Transparent
            .Bounds = Me.lblDuplicates.Bounds
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
        End With

        ' The three media buttons copy the positions of the three grade buttons, in the order
        ' Move, Copy, Leave.
        With Me.optMedia_Move
            .BackColor = Color.Transparent
            .Top = Me.optGrade_PT.Top
            .Left = Me.optGrade_PT.Left
            .Height = Me.optGrade_PT.Height
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
        End With

        With Me.optMedia_Copy
            .BackColor = Color.Transparent
            .Top = Me.optGrade_NASSCO.Top
            .Left = Me.optGrade_NASSCO.Left
            .Height = Me.optGrade_NASSCO.Height
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
        End With

        With Me.optMedia_Leave
            .BackColor = Color.Transparent
            .Top = Me.optGrade_Both.Top
            .Left = Me.optGrade_Both.Left
            .Height = Me.optGrade_Both.Height
            mTabIndex = mTabIndex + 1
            .TabIndex = mTabIndex
        End With

        ' With the default AutoCheck behavior, checking one radio button clears the others in its
        ' container. If more than one setting is True, the last one assigned, Move, stays checked.
        Me.optMedia_Copy.Checked = My.Settings.MediaCopy
        Me.optMedia_Leave.Checked = My.Settings.MediaLeave
        Me.optMedia_Move.Checked = My.Settings.MediaMove

        With Me.chkRelativePaths
            .BackColor = Color.Transparent
            .TabIndex = mTabIndex
            .Top = Me.chkRegrade.Top
            .Left = Me.chkRegrade.Left
            ' The relative-paths checkbox takes the regrade checkbox's spot and matches the height
            ' of the media buttons.
            .Height = Me.optMedia_Leave.Height
        End With

        Me.chkRelativePaths.Checked = My.Settings.RelativePaths

        'frame duplicate handler
        Me.optOverwrite.Checked = My.Settings.DupeOverwrite
        ' The same rule holds for the duplicate options: if several settings are True, Ask is
        ' assigned last and stays checked.
        Me.optDuplicate.Checked = My.Settings.DupeDupe
        Me.optSkip.Checked = My.Settings.DupeSkip
        Me.optAsk.Checked = My.Settings.DupeAsk

        ' Return keeps normal completion out of the handler.
        Return
ErrHandler:
        Select Case Err.Number
            ' As in the options tab, a type mismatch is skipped, and any other error offers Abort,
            ' Retry or Ignore.
            Case 13
                Resume Next
            Case Else
                Select Case MessageBox.Show("Error " & Err.Number _
                    & ": " & Err.Description _
                    & Environment.NewLine & "in PACPExportGrade.frmPACPExport.TabInitializeMediaManagement." _
                    & Environment.NewLine & "The error occured at line: " & CStr(Erl), _
                    "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select

    End Sub

End Class
End Namespace
