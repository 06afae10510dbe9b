' Code-behind for the utility form that batch-exports every .ptd file under a chosen folder,
' applies administrator tool codes, refreshes the About and Options tabs, and saves option
' checkboxes. The convert handler backs up each file once, then calls ExportFile and waits until
' mCycleFinished turns True again or about four seconds pass. mNoMessages stays True for the whole
' batch. Each handler that changes My.Settings saves them and then calls UIRefresh, so the form
' shows the new state.
Imports C1.Win.C1Command
Imports System.IO

Imports PT.PACP.NASSCO

Namespace PT.NASSCO
Partial Public Class NASSCOUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The values are separate bits, so scopes can be combined with Or and tested with And.
    ''' </summary>
    Private Enum SystemScope As Integer
        ''' <summary>
        ''' ssBoth = 3 is ssLorriLia Or ssNASSCO (1 Or 2).
        ''' </summary>
        ssLorriLia = 1
        ssNASSCO = 2
        ssBoth = 3
    End Enum

    Private Enum DuplicateBehaviorConstants As Integer
        dupeSkip = 0
        dupeOverwrite = 1
        dupeImport = 2
        dupeAsk = 3
    End Enum

    Private Enum MediaHandlingConstants As Integer
        mediaLeave = 0
        mediaMove = 1
        mediaCopy = 2
    End Enum

#Region "Private Members (2)"


#End Region ' Variables

#Region "Controls"

#End Region 'Controls

#Region "Form Event Handlers (1)"

    ''' <summary>
    ''' Processes the selected files in order and stops the whole batch at the first export that
    ''' times out.
    ''' </summary>
    Private Sub cmdConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConvert.Click

        Dim exportError As Boolean, backupFile As String
        With fbd
            .ShowNewFolderButton = False
            .Description = "Select a parent directory containing project inspections"
            ' The last used folder is offered first, and the new choice is stored only when the
            ' dialog returns OK.
            .SelectedPath = My.Settings.MRUProjectParent
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                My.Settings.MRUProjectParent = .SelectedPath : My.Settings.Save()

                Dim conv As New PT.NASSCO.PTPACPUpgrade
                Dim exch As New PT.NASSCO.NASSCOExchange
                Dim vald As New PT.NASSCO.NASSCOValidate
                Dim files As String() = _
                    Directory.GetFiles(.SelectedPath, "*.ptd", SearchOption.AllDirectories)
                Dim exportpath As String

                mNoMessages = True

                For Each ptdFile In files

                    ' The progress bar moves one step before each file is processed, so its value
                    ' counts files started, not files finished.
                    pgbExchange.Increment(1)
                    ' The clock starts before the backup copy and the export call, so the
                    ' four-second limit covers both.
                    Dim tick As Integer = Environment.TickCount

                    Try
                        'this step primes the pump
                        'otherwise, there is no shadow inspection created in Project.XXXXX

                        backupFile = ptdFile & ".orig"
                        ' A backup is made only the first time, so a rerun keeps the earliest
                        ' copy, for example a.ptd gives a.ptd.orig.
                        If Not File.Exists(backupFile) Then
                            File.Copy(ptdFile, backupFile)
                        End If

                        'exportfilepath can be used to fetch the current exchangepath
                        exportpath = ExportFilePath(ptdFile, True)
                        'force the exchange to happen
                        mCycleFinished = False
                        ' mCycleFinished was cleared just above, so the wait below ends only when
                        ' this export sets it True again.
                        ExportFile(ptdFile, exportpath)
                        ' Polls every 100 ms, and DoEvents lets the form handle pending events
                        ' while it waits. After more than 4000 ms since tick, the wait stops and
                        ' is marked as an error.
                        While Not (mCycleFinished)
                            System.Threading.Thread.Sleep(100)
                            Application.DoEvents()
                            If (Environment.TickCount - tick) > 4000 Then
                                exportError = True
                                Exit While
                            End If
                        End While

                    Catch ex As System.Exception
                        ' An exception is shown and processing goes on with the next file.
                        MessageBox.Show(ex.Message)
                    End Try

                    ' A timeout ends the batch, so the remaining files are not processed.
                    If (exportError) Then
                        Exit For
                    End If

                Next ptdFile
                mNoMessages = False

                StatusClear()

            End If
        End With

    End Sub

 
#End Region 'Form Event Handlers

    Private Sub imgPTLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgPTLogo.Click

    End Sub

    ''' <summary>
    ''' Applies each code from the admin dialog. A leading dash switches a feature off, and matching
    ''' ignores case, so "-sw" sets SuppressWarnings to False. Unknown codes are ignored.
    ''' </summary>
    Private Sub imgPTLogo_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgPTLogo.DoubleClick
        If PTAdminCode.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim enabled As Boolean
            For Each item In PTAdminCode.ToolCodes
                If item.StartsWith("-") Then
                    ' Substring(1, Length - 1) drops only the dash; a lone "-" leaves an empty
                    ' string that matches no case.
                    enabled = False : item = item.Substring(1, item.Length - 1)
                Else
                    enabled = True
                End If
                Select Case item.ToUpper
                    Case "CV6"
                        My.Settings.ConvertEnabled = enabled
                        cmdConvert.Visible = enabled
                    Case "SW"
                        My.Settings.SuppressWarnings = enabled
                    Case "XFN"
                        My.Settings.XFN = enabled
                    Case "XTC"
                        My.Settings.XTC = enabled
                    Case "M_GR1"
                        ' These three flags are not part of My.Settings, so the Save below does
                        ' not store them.
                        m_GradingModule = enabled
                    Case "M_IM2"
                        m_ImportModule = enabled
                    Case "M_MH4"
                        m_ManholeModule = enabled
                    Case "C_EDM"
                        My.Settings.BrilelioCustom = enabled
                End Select
            Next item
            ' Settings are saved once, after all codes are applied, and the form is refreshed to
            ' match.
            My.Settings.Save()
            UIRefresh()
        End If
        ' The dialog is closed whether or not it returned OK.
        PTAdminCode.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the About text from the current settings each time that tab is selected.
    ''' </summary>
    Private Sub c1Tab_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Tab.SelectedIndexChanged
        Dim lines As String
        If c1Tab.SelectedTab Is c1Tab.TabPages("tpAbout") Then
            lines = ""
            ' Each enabled setting adds a newline and a check mark; Trim later removes the leading
            ' newline, and the text is empty when none are set.
            If My.Settings.XTC Then lines &= vbCrLf & ChrW(&H2713) & " Export Time Code"
            If My.Settings.XFN Then lines &= vbCrLf & ChrW(&H2713) & " Export Frame Number"
            If My.Settings.SuppressWarnings Then lines &= vbCrLf & ChrW(&H2713) & " Suppress Warnings"
            If My.Settings.AllowPartialExport Then lines &= vbCrLf & ChrW(&H2713) & " Allow Partial Exports"
            If My.Settings.ConvertEnabled Then lines &= vbCrLf & ChrW(&H2713) & " Conversion Enabled"
            If My.Settings.BrilelioCustom Then lines &= vbCrLf & ChrW(&H2713) & " City of Brilelio Custom Settings Enabled"
            lines = lines.Trim
            lblPowers.BackColor = Color.Transparent
            lblPowers.Text = lines
            lblPowers.Left = 4
            ' Places the label 4 pixels from the left edge and bottom edge of the tab page's
            ' client area.
            lblPowers.Top = CType(tpAbout, Control).ClientRectangle.Height - lblPowers.Height - 4
        ElseIf c1Tab.SelectedTab Is c1Tab.TabPages("tpOptions") Then
            If My.Settings.BrilelioCustom Then
                grpBrilelio.Visible = True
            Else
                grpBrilelio.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged also fires when code sets Checked, so any change is stored and saved at once;
    ''' errors are shown with the method name.
    ''' </summary>
    Private Sub chkIgnoreRimToInvertLarge_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIgnoreRimToInvertLarge.CheckedChanged
        Try

            My.Settings.BrilelioRimToInvertLargeIgnore = chkIgnoreRimToInvertLarge.Checked
            My.Settings.Save()
            UIRefresh()
        Catch ex As Exception
            MessageBox.Show("Error in [" & System.Reflection.MethodBase.GetCurrentMethod.Name & "]: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the handler above, but for the negative rim-to-invert ignore setting.
    ''' </summary>
    Private Sub chkIgnoreRimToInvertNegative_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIgnoreRimToInvertNegative.CheckedChanged
        Try

            My.Settings.BrilelioRimToInvertNegativeIgnore = chkIgnoreRimToInvertNegative.Checked
            My.Settings.Save()
            UIRefresh()
        Catch ex As Exception
            MessageBox.Show("Error in [" & System.Reflection.MethodBase.GetCurrentMethod.Name & "]: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the handlers above, but for the pipe segment compliance setting.
    ''' </summary>
    Private Sub chkPipeSegmentApply_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPipeSegmentApply.CheckedChanged
        Try

            My.Settings.BrilelioPipeSegmentCompliance = chkPipeSegmentApply.Checked
            My.Settings.Save()
            UIRefresh()
        Catch ex As Exception
            MessageBox.Show("Error in [" & System.Reflection.MethodBase.GetCurrentMethod.Name & "]: " & ex.ToString)
        End Try

    End Sub

End Class
End Namespace
