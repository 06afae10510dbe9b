' Lays out and drives the data-exchange and grading tabs of the utility form. Two initializers
' size and place each control relative to the ones already placed, and number the tab order from
' the shared mTabIndex counter. The grading initializer copies sizes and locations from
' exchange-tab controls, so it must run after TabInitializePACPDataExchange. The file pickers
' write the chosen path into both the exchange and grading boxes, record it in settings or the MRU
' list, clear the status panel and call UIRefresh. Toggling export and import saves the mode,
' reloads the NASSCO path from MRUNASSCOFileGet and probes that database to tick the manhole or
' pipeline option.
Option Strict Off
Option Explicit On

Imports System.IO

Namespace PT.NASSCO
    Partial Public Class NASSCOUtility
        Inherits System.Windows.Forms.Form


#Region "PACP Data Exchange"

        ''' <summary>
        ''' Positions every control on the exchange tab top to bottom, each from the bounds of a
        ''' control set earlier, so reordering blocks changes the layout. It also seeds initial
        ''' values from My.MySettings: the data file path, the multi-segment export flag, the
        ''' import/export mode and the visibility of the validate and convert buttons.
        ''' </summary>
        Private Sub TabInitializePACPDataExchange()
            ' Errors jump to ErrorHandler below. A type mismatch skips the failing statement
            ' silently, and any other error asks the user to abort, retry or ignore.
            On Error GoTo ErrorHandler

            Dim lLastTab As Integer
            Dim lCtrl As Control
            Dim lFlatStyle As FlatStyle
            Dim lPTFile As String = ""

            ' The tab page takes the counter as it stands. Each later block increments mTabIndex
            ' before assigning it, so tab order follows the order of the statements in this
            ' method.
            tpDataExchange.TabIndex = mTabIndex

            lPTFile = My.MySettings.Default.PTFile
            lFlatStyle = FlatStyle.Popup


            'LorriLia Data File
            lCtrl = lblPTFileExchange
            ' The saved path is used only when the box is empty, is longer than three characters
            ' and ends in PTL or PTD in any case. For example "C:\x\a.ptd" fills both boxes, while
            ' "C:\x\a.mdb" leaves both untouched.
            If txtFile_PTExchange.Text = "" Then
                If lPTFile.Length > 3 Then
                    If lPTFile.ToUpper.EndsWith("PTL") Or lPTFile.ToUpper.EndsWith("PTD") Then
                        NETLog.LogFlow("Set LorriLia Data file to [" & lPTFile & "]", NETLog.enuCommonEvent.ceNA, 0L)
                        txtFile_PTExchange.Text = lPTFile
                        txtFile_PTGrade.Text = lPTFile
                    End If
                End If
            Else
                ' When a path is already present, the grading box mirrors it, so both tabs start
                ' on the same file.
                txtFile_PTGrade.Text = txtFile_PTExchange.Text
            End If

            lCtrl.BackColor = Color.Transparent
            ' lCtrl is typed as Control so the same position and tab-order statements work on
            ' labels, boxes, buttons and frames alike.
            lCtrl.Top = 8
            lCtrl.Left = 8
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = lblPTFileExchange2
            lCtrl.BackColor = Color.Transparent
            lCtrl.Top = lblPTFileExchange.Top
            ' The second label sits directly right of the first at the same top.
            ' ExchangeTypeChanged shows it only in import mode.
            lCtrl.Left = lblPTFileExchange.Right
            lCtrl = Nothing

            lCtrl = txtFile_PTExchange
            lCtrl.MinimumSize = New Size(542, 28)
            lCtrl.Left = 16
            ' The width leaves a 64-pixel margin, the small button and a 12-pixel gap. With a
            ' client width of 800 and a button width of 30, that gives 800 - 64 - 30 - 12 = 694.
            ' MinimumSize keeps the box at least 542 wide on narrow forms.
            lCtrl.Width = Me.ClientRectangle.Width - 64 - mcSmallButtonWidth - 12
            lCtrl.Top = lblPTFileExchange.Bottom + 6
            ' The path box is left out of keyboard tabbing. The NASSCO and grading boxes copy this
            ' TabStop value.
            lCtrl.TabStop = False
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = cmdFileOpen_PTExchange
            lCtrl.Top = txtFile_PTExchange.Top
            lCtrl.Height = txtFile_PTExchange.Height
            lCtrl.Left = txtFile_PTExchange.Right + 6
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl.Text = ""
            lCtrl.Width = mcSmallButtonWidth
            cmdFileOpen_PTExchange.FlatStyle = lFlatStyle
            lCtrl = Nothing

            lCtrl = cmdValidatePT
            lCtrl.Top = cmdFileOpen_PTExchange.Top
            lCtrl.Height = cmdFileOpen_PTExchange.Height
            lCtrl.Left = cmdFileOpen_PTExchange.Right + 6
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            ' The validate buttons are visible only when the ShowValidate setting is on.
            lCtrl.Visible = My.MySettings.Default.ShowValidate
            lCtrl.Width = mcSmallButtonWidth
            cmdValidatePT.FlatStyle = lFlatStyle
            lCtrl = Nothing

            'NASSCO Files
            lCtrl = lblNASSCOFileExchange
            ' The NASSCO section starts 12 pixels below the data file box and aligns with the
            ' first label.
            lCtrl.Top = txtFile_PTExchange.Bottom + 12
            lCtrl.Left = lblPTFileExchange.Left
            lCtrl.BackColor = Color.Transparent
            lCtrl.AutoSize = True
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = txtFile_NASSCOExchange
            lCtrl.Left = txtFile_PTExchange.Left
            lCtrl.Top = lblNASSCOFileExchange.Bottom + 6
            lCtrl.MinimumSize = txtFile_PTExchange.MinimumSize
            lCtrl.Width = txtFile_PTExchange.Width
            lCtrl.TabStop = txtFile_PTExchange.TabStop
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = cmdFileOpen_NASSCOExchange
            lCtrl.Top = txtFile_NASSCOExchange.Top
            lCtrl.Height = cmdFileOpen_PTExchange.Height
            lCtrl.Left = txtFile_NASSCOExchange.Right + 6
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl.Text = ""
            lCtrl.Width = cmdFileOpen_PTExchange.Width
            cmdFileOpen_NASSCOExchange.FlatStyle = lFlatStyle
            lCtrl = Nothing

            lCtrl = cmdFileNew_NASSCOExchange
            lCtrl.Top = txtFile_NASSCOExchange.Top
            lCtrl.Height = cmdFileOpen_PTExchange.Height
            ' The new-file button is positioned but then hidden, so the validate button below
            ' takes the branch that places it after the open button.
            lCtrl.Left = cmdFileOpen_NASSCOExchange.Right + 4
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl.Visible = False
            cmdFileNew_NASSCOExchange.FlatStyle = lFlatStyle
            lCtrl = Nothing

            lCtrl = cmdValidateNASSCO
            lCtrl.Top = cmdFileOpen_NASSCOExchange.Top
            lCtrl.Height = cmdFileOpen_NASSCOExchange.Height
            If cmdFileNew_NASSCOExchange.Visible Then
                lCtrl.Left = cmdFileNew_NASSCOExchange.Right + 4
            Else
                lCtrl.Left = cmdFileOpen_NASSCOExchange.Right + 4
            End If
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl.Width = cmdValidatePT.Width
            lCtrl.Visible = My.MySettings.Default.ShowValidate
            cmdValidateNASSCO.FlatStyle = lFlatStyle
            lCtrl = Nothing

            lCtrl = chkAutoExportMulti
            lCtrl.BackColor = Color.Transparent
            lCtrl.Left = txtFile_NASSCOExchange.Left
            lCtrl.Top = txtFile_NASSCOExchange.Bottom + 4
            ' ExchangeTypeChanged enables this box only in export mode.
            chkAutoExportMulti.Checked = My.MySettings.Default.ExportToMultiSegmentDB
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            'Duplicate Options
            lCtrl = fraDuplicates
            lCtrl.BackColor = Color.Transparent
            lCtrl.Top = chkAutoExportMulti.Bottom + 8
            lCtrl.Left = txtFile_PTExchange.Left
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = lblDuplicates
            lCtrl.AutoSize = True
            ' ChrW(AscW(...)) of a single character yields that same character, so the text simply
            ' ends with an ellipsis.
            lCtrl.Text = "When potential duplicates are found in the inspection collection, this utility should" & ChrW(AscW("…"))
            lCtrl.BackColor = Color.Transparent
            lCtrl.Left = 8
            ' mcFrameItemTop is the offset used for the first item in each frame, so the label and
            ' optExport start at the same height in their frames.
            lCtrl.Top = mcFrameItemTop
            lCtrl.Width = fraDuplicates.Width - 8
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optOverwrite
            lCtrl.AutoSize = True
            lCtrl.BackColor = Color.Transparent
            lCtrl.Left = 24
            ' The four duplicate options stack 4 pixels apart, each from the bottom of the one
            ' above it (Top + Height equals Bottom).
            lCtrl.Top = lblDuplicates.Bottom + 4
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optDuplicate
            lCtrl.AutoSize = True
            lCtrl.BackColor = Color.Transparent
            lCtrl.Left = optOverwrite.Left
            lCtrl.Top = optOverwrite.Top + optOverwrite.Height + 4
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optSkip
            lCtrl.AutoSize = True
            lCtrl.BackColor = Color.Transparent
            lCtrl.Left = optOverwrite.Left
            lCtrl.Height = optOverwrite.Height
            lCtrl.Top = optDuplicate.Top + optDuplicate.Height + 4
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optAsk
            lCtrl.AutoSize = True
            lCtrl.BackColor = Color.Transparent
            lCtrl.Left = optOverwrite.Left
            lCtrl.Top = optSkip.Top + optSkip.Height + 4
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            ' The frame's height is the last option's bottom plus 9, but never less than 170. If
            ' optAsk.Bottom is 140, that gives 149, raised to 170. If it is 180, the height
            ' becomes 189.
            lLastTab = optAsk.Bottom + 9
            If lLastTab < 170 Then lLastTab = 170
            fraDuplicates.Height = lLastTab


            ' The frame's width comes from optPipeline's width before optPipeline is resized
            ' further down. Its height is half the duplicates frame minus 4, with CInt rounding
            ' half to even. A height of 170 gives 85 - 4 = 81, so the two stacked frames span 81 +
            ' 8 + 81 = 170. A height of 171 gives 85.5, which rounds to 86, minus 4, so 82.
            lCtrl = fraExchangeType
            lCtrl.BackColor = Color.Transparent
            lCtrl.Width = optPipeline.Width + 16
            lCtrl.Height = CInt(fraDuplicates.Height / 2) - 4
            ' The frame is right-aligned with a right margin equal to fraDuplicates.Left,
            ' mirroring the left margin.
            lCtrl.Left = tpDataExchange.ClientRectangle.Width - lCtrl.Width - fraDuplicates.Left
            lCtrl.Top = fraDuplicates.Top
            lCtrl = Nothing

            lCtrl = fraInfrastructure
            lCtrl.BackColor = Color.Transparent
            lCtrl.Width = fraExchangeType.Width
            lCtrl.Top = fraExchangeType.Bottom + 8
            lCtrl.Left = fraExchangeType.Left
            lCtrl.Height = fraExchangeType.Height
            lCtrl = Nothing

            ' This must follow the exchange-type frame's placement, because it stretches the
            ' duplicates frame to end 6 pixels before that frame. The label's width and maximum
            ' size are then reset so its text wraps within the new width, at most 48 pixels tall.
            fraDuplicates.Width = fraExchangeType.Left - 6 - fraDuplicates.Left
            lblDuplicates.MaximumSize = New Size(fraDuplicates.ClientRectangle.Width - 8, 48)
            lblDuplicates.Width = (fraDuplicates.Width - 8)

            lCtrl = optExport
            lCtrl.BackColor = Color.Transparent
            lCtrl.Text = "Expo&rt"
            lCtrl.Top = mcFrameItemTop
            lCtrl.Left = 12
            lCtrl.Height = optOverwrite.Height
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optImport
            lCtrl.BackColor = Color.Transparent
            lCtrl.Text = "&Import"
            lCtrl.Top = optExport.Bottom + 4
            lCtrl.Left = optExport.Left
            lCtrl.Height = optExport.Height
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            ' Changing Checked raises CheckedChanged, which runs ExchangeTypeChanged. That saves
            ' the mode, loads the NASSCO path and probes the inspection type during layout. If the
            ' option was already checked, the event does not fire.
            If My.MySettings.Default.ImportMode Then
                optImport.Checked = True
            Else
                optExport.Checked = True
            End If

            ' The pipeline and manhole options reuse optExport's top, left and height, and the
            ' pipeline option is then widened to 180.
            lCtrl = optPipeline
            lCtrl.BackColor = Color.Transparent
            lCtrl.Top = optExport.Top
            lCtrl.Left = optExport.Left
            lCtrl.Height = optExport.Height
            lCtrl.Width = 180
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optMH
            lCtrl.BackColor = Color.Transparent
            lCtrl.Top = optPipeline.Bottom + 4
            lCtrl.Left = optPipeline.Left
            lCtrl.Height = optPipeline.Height
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = cmdExport
            lCtrl.Top = fraDuplicates.Bottom + 8
            lCtrl.Left = fraDuplicates.Left
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            ' The import button takes the export button's exact size and spot. ExchangeTypeChanged
            ' keeps only one of them visible.
            lCtrl = cmdImport
            lCtrl.Size = cmdExport.Size
            lCtrl.Location = cmdExport.Location
            lCtrl = Nothing

            lCtrl = cmdConvert
            lCtrl.Size = cmdImport.Size
            lCtrl.Left = cmdImport.Right + 8
            lCtrl.Top = cmdImport.Top
            ' The convert button sits right of the import button and is shown only when
            ' ConvertEnabled is set.
            lCtrl.Visible = My.MySettings.Default.ConvertEnabled
            lCtrl = Nothing

            Exit Sub

ErrorHandler:
            ' Error 13 resumes at the statement after the failing one, so a mismatched assignment
            ' is skipped without a prompt.
            Select Case Err.Number
                Case 13 'Type Mismatch
                    Resume Next
            End Select

            ' Abort resets the cursor and leaves, Retry re-runs the failing statement, Ignore
            ' skips it, and any other result leaves.
            Select Case MessageBox.Show("Error " & Err.Number & ": " & Err.Description _
                    & Environment.NewLine _
                    & "in PACPExportGrade.frmPACPExport.TabInitializePACPDataExchange." _
                    & Environment.NewLine _
                    & "The error occured at line: " & Erl(), _
                    "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                Case Windows.Forms.DialogResult.Abort
                    Me.Cursor = Cursors.Default
                    Exit Sub
                Case Windows.Forms.DialogResult.Retry
                    Resume
                Case Windows.Forms.DialogResult.Ignore
                    Resume Next
                Case Else
                    Exit Sub
            End Select

        End Sub

        ''' <summary>
        ''' Gives the grading tab the same geometry as the exchange tab by copying sizes and
        ''' locations from its controls, continuing the shared mTabIndex sequence. It must run after
        ''' TabInitializePACPDataExchange has finished, so that fraDuplicates and cmdExport already
        ''' have their final bounds.
        ''' </summary>
        Private Sub TabInitializePACPGrading()
            On Error GoTo ErrorHandler

            Dim lCtrl As Control
            Dim lFlatStyle As FlatStyle

            lFlatStyle = FlatStyle.Popup

            lCtrl = lblPTGrade
            lCtrl.Location = lblPTFileExchange.Location
            lCtrl.BackColor = Color.Transparent
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = txtFile_PTGrade
            lCtrl.MinimumSize = txtFile_PTExchange.MinimumSize
            lCtrl.Location = txtFile_PTExchange.Location
            lCtrl.Size = txtFile_PTExchange.Size
            lCtrl.TabStop = txtFile_PTExchange.TabStop
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = cmdFileOpen_PTGrade
            lCtrl.Size = cmdFileOpen_PTExchange.Size
            lCtrl.Location = cmdFileOpen_PTExchange.Location
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            cmdFileOpen_PTGrade.FlatStyle = lFlatStyle
            lCtrl = Nothing

            lCtrl = lblNASSCOGrade
            lCtrl.Location = lblNASSCOFileExchange.Location
            lCtrl.BackColor = Color.Transparent
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = txtFile_NASSCOGrade
            lCtrl.MinimumSize = txtFile_NASSCOExchange.MinimumSize
            lCtrl.Location = txtFile_NASSCOExchange.Location
            ' The size comes from the data file box, which is the same width the NASSCO exchange
            ' box copied.
            lCtrl.Size = txtFile_PTExchange.Size
            lCtrl.TabStop = txtFile_PTExchange.TabStop
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            ' The NASSCO path is carried over to grading only when ManholeMode is off. In manhole
            ' mode the grading box keeps its own text.
            If Not My.Settings.ManholeMode Then
                txtFile_NASSCOGrade.Text = txtFile_NASSCOExchange.Text
            End If

            lCtrl = cmdFileOpen_NASSCOGrade
            lCtrl.Size = cmdFileOpen_NASSCOExchange.Size
            lCtrl.Location = cmdFileOpen_NASSCOExchange.Location
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            cmdFileOpen_NASSCOGrade.FlatStyle = lFlatStyle
            lCtrl = Nothing

            lCtrl = lblNASSCOGrade
            lCtrl.Location = lblNASSCOFileExchange.Location
            lCtrl = Nothing

            'Grading Options
            lCtrl = fraGradeOptions
            lCtrl.BackColor = Color.Transparent
            ' The grading frame takes the duplicates frame's final size and location, including
            ' the width set after the exchange-type frame was placed.
            lCtrl.Size = fraDuplicates.Size
            lCtrl.Location = fraDuplicates.Location
            lCtrl = Nothing

            lCtrl = lblGrading
            lCtrl.BackColor = Color.Transparent
            lCtrl.Size = lblDuplicates.Size
            lCtrl.Location = lblDuplicates.Location
            lCtrl = Nothing

            lCtrl = optGrade_PT
            lCtrl.BackColor = Color.Transparent
            lCtrl.Size = optOverwrite.Size
            lCtrl.Location = optOverwrite.Location
            lCtrl.Text = "Gr&ade LorriLia Data File Only"
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optGrade_NASSCO
            lCtrl.BackColor = Color.Transparent
            lCtrl.Size = optGrade_PT.Size
            lCtrl.Top = optGrade_PT.Bottom + 4
            lCtrl.Left = optGrade_PT.Left
            lCtrl.Text = "Grade &PACP•LACP Data File Only"
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = optGrade_Both
            lCtrl.BackColor = Color.Transparent
            lCtrl.Size = optGrade_PT.Size
            lCtrl.Top = optGrade_NASSCO.Bottom + 4
            lCtrl.Left = optGrade_PT.Left
            lCtrl.Text = "Grade &Both"
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = chkRegrade
            lCtrl.BackColor = Color.Transparent
            lCtrl.Height = optGrade_PT.Height
            lCtrl.Top = optGrade_Both.Bottom + 8
            lCtrl.Left = optGrade_PT.Left
            ' The initial regrade state comes from the RegradeAll setting.
            chkRegrade.Checked = My.Settings.RegradeAll
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            lCtrl = cmdGrade
            ' The grade button takes the export button's spot, so the action button sits in the
            ' same place on both tabs.
            lCtrl.Location = cmdExport.Location
            lCtrl.Size = cmdExport.Size
            mTabIndex = mTabIndex + 1
            lCtrl.TabIndex = mTabIndex
            lCtrl = Nothing

            Exit Sub

ErrorHandler:
            Select Case Err.Number
                Case 13 'Type Mismatch
                    Resume Next
            End Select

            Select Case MessageBox.Show("Error " & Err.Number & ": " & Err.Description _
                    & Environment.NewLine _
                    & "in PACPExportGrade.frmPACPExport.TabInitializePACPGrading." _
                    & Environment.NewLine _
                    & "The error occured at line: " & Erl(), _
                    "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                Case Windows.Forms.DialogResult.Abort
                    Me.Cursor = Cursors.Default
                    Exit Sub
                Case Windows.Forms.DialogResult.Retry
                    Resume
                Case Windows.Forms.DialogResult.Ignore
                    Resume Next
                Case Else
                    Exit Sub
            End Select

        End Sub


        ''' <summary>
        ''' This handler is wired to both options, so one toggle can run it twice, once as one
        ''' option unchecks and once as the other checks. Each run reads the current Checked states.
        ''' </summary>
        Private Sub ExchangeTypeChanged(sender As Object, e As System.EventArgs) Handles optExport.CheckedChanged, optImport.CheckedChanged
            Dim lPath As String = ""
            Dim lExport As Boolean
            Dim lbStarting As Boolean

            lExport = optExport.Checked
            lbStarting = My.Settings.ManholeMode

            ' The mode is saved at once, so PTFileChoose and the NASSCO picker read the new
            ' ImportMode from My.Settings.
            My.Settings.ImportMode = optImport.Checked
            My.Settings.Save()
            Me.chkAutoExportMulti.Enabled = lExport

            ' Each run replaces whatever path is in the box with the MRU entry.
            txtFile_NASSCOExchange.Text = MRUNASSCOFileGet()

            If lExport Then
                cmdExport.Visible = True
                cmdImport.Visible = False
                lblPTFileExchange.Text = "Pipe&Tech File:"
                lblPTFileExchange2.Visible = False
                ' In export mode the versions frame is enabled only when the NASSCO file does not
                ' exist yet. In import mode it is always enabled.
                fraExchangeVersions.Enabled = Not System.IO.File.Exists(txtFile_NASSCOExchange.Text)
            Else
                cmdExport.Visible = False
                cmdImport.Visible = True
                lblPTFileExchange.Text = "Pipe&Tech File:"
                lblPTFileExchange2.Visible = True
                fraExchangeVersions.Enabled = True
            End If

            Call InspectionTypeSet()

        End Sub

        ''' <summary>
        ''' Decides the inspection type by which table opens in the NASSCO database, tried in order:
        ''' MACP_Version means manhole; otherwise PACP_Version or [Valid Sewer Uses] means pipeline;
        ''' otherwise neither. A database with PACP_Version but no MACP_Version ends up
        ''' pipeline-only. When the file is missing, nothing changes. When the connection fails,
        ''' both options end up unchecked.
        ''' </summary>
        Private Sub InspectionTypeSet()

            Dim lMH As Boolean
            Dim lPipeline As Boolean

            ' The connection is opened read-only with the form's mProvider, using the box's path
            ' as its data source.
            If System.IO.File.Exists(Me.txtFile_NASSCOExchange.Text) Then
                Dim lRS As New ADOR.Recordset
                Dim lCN As New ADODB.Connection

                lCN = New ADODB.Connection
                Try
                    With lCN
                        .Provider = mProvider
                        .ConnectionString = "Data Source=" & Me.txtFile_NASSCOExchange.Text
                        .Mode = ADODB.ConnectModeEnum.adModeRead
                        .Open()
                    End With

                    Try
                        lRS.Open("SELECT * FROM MACP_Version", lCN, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                        lMH = True

                    Catch ex As Exception
                        Try
                            lRS.Open("SELECT * FROM PACP_Version", lCN, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                            lPipeline = True

                        Catch ex2 As Exception
                            Try
                                lRS.Open("SELECT * FROM [Valid Sewer Uses]", lCN, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                                lPipeline = True

                            Catch ex3 As Exception
                                lPipeline = False

                            End Try

                        End Try
                    End Try
                    ' Closing is wrapped separately because, when every probe failed, the
                    ' recordset was never opened.
                    Try
                        lRS.Close()
                        lRS = Nothing

                    Catch ex As Exception

                    End Try
                    lCN.Close()
                    lCN = Nothing

                Catch exConnect As Exception

                End Try

                ' mbInspectionTypeChanging is true only while the two options are set from the
                ' probe result.
                mbInspectionTypeChanging = True
                Me.optMH.Checked = lMH
                Me.optPipeline.Checked = lPipeline
                mbInspectionTypeChanging = False

            End If

        End Sub


#End Region

#Region "CLOSE"

        ''' <summary>
        ''' Closes the form when the close button is clicked.
        ''' </summary>
        Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click

            Me.Close()

        End Sub
#End Region


#Region "LIBRARIES"

        Private Sub lblImportNote_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblImportNote.Click

        End Sub
        ''' <summary>
        ''' Creates a new file at DBPath by copying a template. It looks for the template first at a
        ''' fixed path under the common program files folder, then at the NASSCOTemplateSource
        ''' setting, then at the registry value, which it stores back into that setting without
        ''' saving it. If none of these exists, nothing is copied and no error is raised.
        ''' </summary>
        Private Sub NewLibrary(ByVal DBPath As String)
            Dim lSourcePath As String

            lSourcePath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "VelviRix\NASSCOv6.src")
            If Not File.Exists(lSourcePath) Then
                lSourcePath = My.Settings.NASSCOTemplateSource
                If Not File.Exists(lSourcePath) Then
                    lSourcePath = GetRegValueM("NASSCOTemplateSource", TypeCode.String)
                    My.Settings.NASSCOTemplateSource = lSourcePath
                End If
            End If

            If File.Exists(lSourcePath) Then
                ' An existing file at DBPath is overwritten. A failed copy is passed on to the
                ' caller.
                File.Copy(lSourcePath, DBPath, True)
            End If

        End Sub

#End Region

#Region "PT FILE"

        ''' <summary>
        ''' Both data file open buttons share one picker, so each updates the exchange and grading
        ''' boxes together.
        ''' </summary>
        Private Sub cmdFileOpen_PT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFileOpen_PTGrade.Click, cmdFileOpen_PTExchange.Click
            Call PTFileChoose()

        End Sub

        ''' <summary>
        ''' Shows the open dialog for the data file. Scan mode allows only .ptd; otherwise import
        ''' mode allows only .ptl, and export mode allows both. Because CheckFileExists is off, a
        ''' new name can be typed, and that file is created from the template through NewLibrary.
        ''' The choice goes into both boxes and the PTFile setting. Dialog errors are shown in a
        ''' message box. UIRefresh runs even when the dialog is cancelled.
        ''' </summary>
        Private Sub PTFileChoose()

            With ofd
                Try
                    .CheckFileExists = False
                    .Title = "Select a LorriLia Data File"
                    ' The dialog starts in the current file's folder only when that file exists.
                    If File.Exists(Me.txtFile_PTExchange.Text) Then
                        .InitialDirectory = Path.GetDirectoryName(Me.txtFile_PTExchange.Text)
                    End If
                    If Not ScanMode Then
                        If My.Settings.ImportMode Then
                            .Filter = "LorriLia Library (*.ptl)|" & "*.ptl"
                        Else
                            .Filter = "LorriLia Data Files (*.ptl;*.ptd)|" & "*.ptl;*.ptd"
                        End If
                    Else
                        .Filter = "LorriLia Data Files (*.ptd)|" & "*.ptd"
                    End If
                    .FileName = ""
                    If .ShowDialog() = DialogResult.OK Then
                        ' If no template is found, NewLibrary copies nothing, and the boxes still
                        ' receive the new, absent path.
                        If Not File.Exists(.FileName) Then
                            NewLibrary(.FileName)
                        End If
                        Me.txtFile_PTExchange.Text = .FileName
                        Me.txtFile_PTGrade.Text = .FileName

                        My.Settings.PTFile = .FileName
                        My.Settings.Save()

                        Call StatusClear()
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "FileDialog Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End With
            Call UIRefresh()
        End Sub

        ''' <summary>
        ''' Clears the status panel's image and text and hides the validation report link.
        ''' </summary>
        Private Sub StatusClear()

            pnlStatus.Image = Nothing
            pnlStatus.Text = ""
            lnkValidationReport.Visible = False

        End Sub

#End Region

#Region "NASSCO File"

        ''' <summary>
        ''' One picker serves both NASSCO buttons. The file must already exist only in import mode,
        ''' so export can name a new .mdb. The start folder is the data file's folder when the box
        ''' is empty, otherwise the folder of the current path when the file or its folder exists.
        ''' Any exception while working out the folder is ignored, and the dialog opens with its
        ''' previous start folder.
        ''' </summary>
        Private Sub cmdFileOpen_NASSCOExchange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFileOpen_NASSCOExchange.Click, _
        cmdFileOpen_NASSCOGrade.Click
            With ofd
                .CheckFileExists = My.Settings.ImportMode
                .Filter = "NASSCO Exchange Database (*.mdb)|" & "*.mdb"
                .Title = "NASSCO Exchange Database File"
                'Set the current project folder to start
                Try
                    If txtFile_NASSCOExchange.Text = "" Then
                        .InitialDirectory = System.IO.Path.GetDirectoryName(Me.txtFile_PTExchange.Text)
                    ElseIf System.IO.File.Exists(Me.txtFile_NASSCOExchange.Text) Then
                        .InitialDirectory = System.IO.Path.GetDirectoryName(Me.txtFile_NASSCOExchange.Text)

                    ElseIf System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Me.txtFile_NASSCOExchange.Text)) Then
                        .InitialDirectory = System.IO.Path.GetDirectoryName(Me.txtFile_NASSCOExchange.Text)
                    End If
                Catch ex As Exception

                End Try
                .FileName = ""
                If .ShowDialog() = DialogResult.OK Then
                    Me.txtFile_NASSCOExchange.Text = .FileName
                    Me.txtFile_NASSCOGrade.Text = .FileName
                    ' PermissionTest is given the chosen path with ".txt" appended, so
                    ' "C:\x\a.mdb" becomes "C:\x\a.mdb.txt".
                    PermissionTest(.FileName & ".txt")
                    ' The chosen path is recorded with MRUFileSave before the status is cleared
                    ' and the UI refreshed.
                    MRUFileSave(.FileName)
                    Call StatusClear()
                End If
            End With
            Call UIRefresh()
        End Sub

#End Region


    End Class
End Namespace
