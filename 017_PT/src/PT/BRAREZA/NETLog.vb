' Keeps up to four plain-text logs in the user's temp folder, each named from the application
' title: UI activity, application flow, a tally of common events, and a free-form custom log. Each
' writer sub opens its StreamWriter on first use through CreateLogFile or CreateCustomLogFile,
' then writes one line. Streams stay open until CloseLogs, and FlushLogs or the Shell subs push
' buffered text to disk. A timed flow entry needs TimeStamp called first, with its result passed
' to LogFlow, which appends the elapsed milliseconds and undoes the indent TimeStamp added. After
' a failed write, mostly error 70 or 91, the shared mbolLogFailure flag makes every writer skip
' logging for the rest of the process.
Imports System.IO

Namespace PT.BRAREZA
''' <summary>
''' Because this is a Module, every field is shared process-wide, so all forms that log through
''' these subs write to the same open streams and the same indent level.
''' </summary>
Module NETLog


    ''' <summary>
    ''' Each value is an index into mlngEventCount. ceNA (0) means no tally, so LogFlow counts only
    ''' values above it.
    ''' </summary>
    Public Enum enuCommonEvent
        ceNA
        ceOpenConnection
        ceInterfaceResize
        ceReadOnlyCheck
        ceToolBarRefresh
    End Enum
    ''' <summary>
    ''' Selects which log CreateLogFile opens and which files ShellLogFiles shows. Neither of them
    ''' acts on ltCustom, because the custom log is handled by CreateCustomLogFile and
    ''' ShellCustomLog.
    ''' </summary>
    Public Enum enuLogType
        ltAll
        ltUI
        ltFlow
        ltCommonEvent
        ltCustom
    End Enum
    ''' <summary>
    ''' Each path is filled in when its stream is opened. Until then it is Nothing, which
    ''' File.Exists treats as a missing file.
    ''' </summary>
    Private mlogUI_FilePath As String
    ''' <summary>
    ''' Never cleared in this module, so once it turns True every logging sub returns without
    ''' writing, even after CloseLogs.
    ''' </summary>
    Private mbolLogFailure As Boolean
    Private mlogFlow As StreamWriter
    Private mlogCustom As StreamWriter
    Private mlogUI As StreamWriter
    Private mlogCommonEvent As StreamWriter
    Private mlogFlow_FilePath As String
    Private mlogCommonEvent_FilePath As String
    Private mlogCustom_FilePath As String
    ''' <summary>
    ''' Slots 0 to 4 follow the enuCommonEvent values.
    ''' </summary>
    Private mlngEventCount(4) As Long
    Private mlstEventCount As List(Of Integer)
    Private mbAppend As Boolean
    ''' <summary>
    ''' Raised by TimeStamp and lowered only by a timed LogFlow call. TabString turns each level
    ''' into three spaces, not a tab character.
    ''' </summary>
    Private mlngIndentLevel As Long       ' Number of tabs to indent in TimeStamp

    ''' <summary>
    ''' CreateLogFile reads this only when it opens a stream. Set it before the first write, or
    ''' before writing again after CloseLogs, for it to take effect. False empties the file and True
    ''' appends to it. The custom log ignores it and uses the OverWrite argument instead.
    ''' </summary>
    Public Property AppendToLogs() As Boolean
        Get
            Return mbAppend
        End Get
        Set(ByVal value As Boolean)
            mbAppend = value
        End Set
    End Property

    Public Sub FlushLogs()
        ' Resume Next lets a failure on one stream, such as a writer that is already closed, skip
        ' only that flush, so the other logs are still flushed.
        On Error Resume Next

        If Not mlogFlow Is Nothing Then
            mlogFlow.Flush()
        End If
        If Not mlogUI Is Nothing Then
            mlogUI.Flush()
        End If
        If Not mlogCommonEvent Is Nothing Then
            mlogCommonEvent.Flush()
        End If
        If Not mlogCustom Is Nothing Then
            mlogCustom.Flush()
        End If

    End Sub

    Public Sub CloseLogs()
        On Error Resume Next

        If Not mlogFlow Is Nothing Then
            mlogFlow.Flush()
            mlogFlow.Close()
        End If
        If Not mlogUI Is Nothing Then
            mlogUI.Flush()
            mlogUI.Close()
        End If
        If Not mlogCommonEvent Is Nothing Then
            mlogCommonEvent.Flush()
            mlogCommonEvent.Close()
        End If
        If Not mlogCustom Is Nothing Then
            mlogCustom.Flush()
            mlogCustom.Close()
        End If

        ' Clearing the references makes the next write find Nothing and reopen the file through
        ' CreateLogFile, which empties it again unless AppendToLogs is True.
        mlogFlow = Nothing
        mlogUI = Nothing
        mlogCommonEvent = Nothing
        mlogCustom = Nothing

    End Sub

    Public ReadOnly Property CustomLog_FilePath() As String
        Get
            Return mlogCustom_FilePath
        End Get
    End Property

    Public ReadOnly Property FlowLog_FilePath() As String
        Get
            Return mlogFlow_FilePath
        End Get
    End Property

    ''' <summary>
    ''' Reads the flow log from the start and keeps only the last line read, so the cost grows with
    ''' the file size. Returns "" when the file is missing or empty.
    ''' </summary>
    Public ReadOnly Property LastFlowLogEntry() As String
        Get
            Dim strMost_Recent As String = ""
            Dim WorkingStreamReader As StreamReader

            ' Builds the same path CreateLogFile would, so the property works before any flow
            ' entry has been written in this process, for example to read a file from a previous
            ' run.
            If mlogFlow_FilePath = "" Then
                mlogFlow_FilePath = Path.GetTempPath() & My.Application.Info.Title & " Application Flow.log"
            End If

            If File.Exists(mlogFlow_FilePath) Then
                ' FileShare.ReadWrite is needed because mlogFlow may hold the file open for
                ' writing. Text still buffered in mlogFlow is not on disk yet, so call FlushLogs
                ' first to see the newest entry.
                WorkingStreamReader = New StreamReader(New FileStream(mlogFlow_FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))

                Do While WorkingStreamReader.EndOfStream = False
                    strMost_Recent = WorkingStreamReader.ReadLine
                Loop

                WorkingStreamReader.Close()
                WorkingStreamReader.Dispose()

                WorkingStreamReader = Nothing
            End If

            Return strMost_Recent
        End Get
    End Property

    ''' <summary>
    ''' Writes one indented line to the application flow log. When CE names a common event, it also
    ''' adds one to that event's slot in mlngEventCount. Pass the value returned by TimeStamp as
    ''' StartTime to have the elapsed time appended; zero means an untimed entry.
    ''' </summary>
    Public Sub LogFlow(ByVal strEvent As String, Optional ByVal CE As enuCommonEvent = enuCommonEvent.ceNA, Optional ByVal StartTime As Long = 0)
        ' The numeric labels on the body lines are what Erl() reports in the error dialog below.
        On Error GoTo errHandler

100:    If mbolLogFailure = False Then

102:        If mlogFlow Is Nothing Then

104:            CreateLogFile(enuLogType.ltFlow)

            End If

            ' For a timed entry, DoEvents runs first, then the 32-bit tick count is masked to an
            ' unsigned value and StartTime is subtracted. If the text ends in vbNewLine, the
            ' duration goes before that break: with StartTime 1000 and a tick of 1250, "Loaded" &
            ' vbNewLine becomes "Loaded (250 milliseconds)" & vbNewLine.
            Dim lngDuration As Single

106:        If StartTime > 0 Then

                ' Process events which have been added to the message queue in order to insure proper timing.
108:            System.Windows.Forms.Application.DoEvents()

110:            lngDuration = (GetTickCount And &HFFFFFFFFL) - StartTime

112:            If Right$(strEvent, 2) = vbNewLine Then

114:                strEvent = Left$(strEvent, Len(strEvent) - 2) & " (" & lngDuration & " milliseconds)" & vbNewLine

                Else

116:                strEvent = strEvent & " (" & lngDuration & " milliseconds)"

                End If

                ' Undoes the level TimeStamp added before the line is written, so the closing
                ' entry lines up with the text logged before TimeStamp was called. For example, at
                ' level 0 TimeStamp makes it 1, untimed entries in between get three spaces, and
                ' this timed entry is written with none.
                mlngIndentLevel = mlngIndentLevel - 1

            End If

118:        mlogFlow.WriteLine(TabString() & strEvent)

120:        If CE > enuCommonEvent.ceNA Then

                ' tally the event
122:            mlngEventCount(CE) = mlngEventCount(CE) + 1

            End If

        End If

        Exit Sub
errHandler:
        ' Error 70 (permission denied) and error 91 (object not set, as when the stream could not
        ' be opened) turn logging off for good instead of interrupting the user.
        Select Case Err.Number
            Case 70
                'The user has canceled this file from another application
                mbolLogFailure = True
                Exit Sub
            Case 91
                ' The STD log file has not been opened. So, no need to log.
                mbolLogFailure = True
                Exit Sub
            Case Else
                ' Restores the normal cursor so the dialog is usable if a wait cursor was showing.
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogFlow." & vbNewLine & "The error occured at line: " & Erl()
                ' Retry runs the failing statement again, Ignore carries on with the statement
                ' after it, and Abort or closing the dialog drops the rest of this entry.
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Writes strEvent without indent to the custom log and, when StartTime is non-zero, appends
    ''' the elapsed milliseconds exactly as LogFlow does. It neither lowers mlngIndentLevel nor
    ''' tallies events.
    ''' </summary>
    Public Sub LogCustom(ByVal strEvent As String, Optional ByVal StartTime As Long = 0)
        On Error GoTo errHandler

100:    If mbolLogFailure = False Then

102:        If mlogCustom Is Nothing Then

104:            CreateCustomLogFile(My.Application.Info.Title & " Custom.log", True)

            End If

            ' On first use the custom log is created as "<title> Custom.log" in the temp folder
            ' with OverWrite True, so any file of that name is emptied. Call CreateCustomLogFile
            ' beforehand to choose another name or to append.
            Dim lngDuration As Single

106:        If StartTime > 0 Then

                ' Process events which have been added to the message queue in order to insure proper timing.
108:            System.Windows.Forms.Application.DoEvents()

110:            lngDuration = (GetTickCount And &HFFFFFFFFL) - StartTime

112:            If Right$(strEvent, 2) = vbNewLine Then

114:                strEvent = Left$(strEvent, Len(strEvent) - 2) & " (" & lngDuration & " milliseconds)" & vbNewLine

                Else

116:                strEvent = strEvent & " (" & lngDuration & " milliseconds)"

                End If

            End If

118:        mlogCustom.WriteLine(strEvent)

        End If

        Exit Sub
errHandler:
        ' Handled the same way as in LogFlow: errors 70 and 91 stop all logging, and any other
        ' error asks the user.
        Select Case Err.Number
            Case 70
                'The user has canceled this file from another application
                mbolLogFailure = True
                Exit Sub
            Case 91
                ' The STD log file has not been opened. So, no need to log.
                mbolLogFailure = True
                Exit Sub
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogFlow." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Writes a sentence to the UI activity log, opening it on first use. With strAction "Click OK"
    ''' and strDialog "Options", the line reads "Click OK on the Options dialog box."
    ''' </summary>
    Public Sub LogDialogAction(ByVal strAction As String, ByVal strDialog As String)
        On Error GoTo errHandler

        If mbolLogFailure = False Then

100:        If mlogUI Is Nothing Then

101:            CreateLogFile(enuLogType.ltUI)

            End If

102:        mlogUI.WriteLine(strAction & " on the " & strDialog & " dialog box.")

        End If

        Exit Sub
errHandler:
        Select Case Err.Number
            Case 70, 91     ' File is not open
                mbolLogFailure = True
                Exit Sub
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogDialogAction." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Logs a ToolStripButton click by its ToolTipText, not its Text. With strParent "Standard" and
    ''' tooltip "Save", the line reads "Click the [Save] button on the Standard toolbar." Unlike
    ''' LogControlClick and LogMenuSelection, it keeps accelerator ampersands as they are.
    ''' </summary>
    Public Sub LogToolBarButtonClick(ByVal objButton As ToolStripButton, Optional ByVal strParent As String = "")
        On Error GoTo errHandler

        If mbolLogFailure = False Then

            If mlogUI Is Nothing Then

                CreateLogFile(enuLogType.ltUI)

            End If

            Dim strM As String

100:        If Len(strParent) = 0 Then
101:            strM = "Click the [" & objButton.ToolTipText & "] toolbar button."
            Else
102:            strM = "Click the [" & objButton.ToolTipText & "] button on the " & strParent & " toolbar."
            End If

103:        mlogUI.WriteLine(strM)

        End If

        Exit Sub
errHandler:
        Select Case Err.Number
            ' Only error 91 disables logging here. Any other error, including 70, goes to the
            ' dialog.
            Case 91
                ' The STD log file has not been opened. So, no need to log.
                mbolLogFailure = True
                Exit Sub
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogToolbarButtonClick." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Writes strEvent to the UI activity log exactly as given, with no indent or added wording.
    ''' </summary>
    Public Sub LogUIEvent(ByVal strEvent As String)
        On Error GoTo errHandler

        If mbolLogFailure = False Then

100:        If mlogUI Is Nothing Then

101:            CreateLogFile(enuLogType.ltUI)

            End If

102:        mlogUI.WriteLine(strEvent)

        End If

        Exit Sub
errHandler:
        Select Case Err.Number
            Case 70, 91     ' File is not open
                mbolLogFailure = True
                Exit Sub
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogUIEvent." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Opens each existing log selected by LT in its own Notepad window, so ltAll can start up to
    ''' three processes. Each stream is flushed first so its buffered lines are in the file Notepad
    ''' reads. A log that was never opened still has a Nothing path, fails File.Exists and is
    ''' skipped.
    ''' </summary>
    Public Sub ShellLogFiles(ByVal LT As enuLogType)

        Try


            If IO.File.Exists(mlogUI_FilePath) AndAlso (LT = enuLogType.ltAll Or LT = enuLogType.ltUI) Then
                If mlogUI IsNot Nothing Then mlogUI.Flush()
                Process.Start("notepad.exe", mlogUI_FilePath)
            End If

            If IO.File.Exists(mlogFlow_FilePath) AndAlso (LT = enuLogType.ltAll Or LT = enuLogType.ltFlow) Then
                If mlogFlow IsNot Nothing Then mlogFlow.Flush()
                Process.Start("notepad.exe", mlogFlow_FilePath)
            End If

            If IO.File.Exists(mlogCommonEvent_FilePath) AndAlso (LT = enuLogType.ltCommonEvent Or LT = enuLogType.ltAll) Then
                If mlogCommonEvent IsNot Nothing Then mlogCommonEvent.Flush()
                Process.Start("notepad.exe", mlogCommonEvent_FilePath)
            End If

        Catch ex As Exception

            ' Any failure, such as Notepad not starting, stops the remaining opens and is only
            ' reported to the user.
            MessageBox.Show(ex.Message, "Error Opening Log Files")

        End Try

    End Sub

    Public Sub ShellCustomLog()

        Try

            If IO.File.Exists(mlogCustom_FilePath) Then

                ' A flush failure, such as mlogCustom being Nothing, is ignored so the file still
                ' opens in Notepad.
                Try
                    mlogCustom.Flush()

                Catch ex As Exception

                End Try
                Process.Start("notepad.exe", mlogCustom_FilePath)

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message, "Error Opening Custom Log File")

        End Try

    End Sub

    ''' <summary>
    ''' Builds three spaces per indent level, so level 2 gives six spaces. A level of zero or below
    ''' gives an empty string because the loop does not run.
    ''' </summary>
    Private Function TabString() As String
        Dim lngIndex As Long
        Dim strTabs As String = ""
        For lngIndex = 1 To mlngIndentLevel
            strTabs = strTabs & "   "
        Next
        Return strTabs
    End Function

    ''' <summary>
    ''' Returns the current tick count and raises the flow indent by one. Pass the result to LogFlow
    ''' as StartTime later, which lowers the indent again. A TimeStamp without that matching call
    ''' leaves all later flow lines one level deeper.
    ''' </summary>
    Public Function TimeStamp() As Long
        ' Masking with &HFFFFFFFFL widens the signed Integer from GetTickCount to Long without the
        ' sign, so a raw value of -1 becomes 4294967295.
        TimeStamp = GetTickCount And &HFFFFFFFFL
        mlngIndentLevel = mlngIndentLevel + 1
    End Function


    ''' <summary>
    ''' Opens the common events log, replacing or appending per AppendToLogs, and writes four
    ''' tallies, each padded to four digits. For example, 7 resizes gives "0007 Primary Interface
    ''' Resizes". The ceNA slot is not written.
    ''' </summary>
    Private Sub WriteCommonEvents()
        CreateLogFile(enuLogType.ltCommonEvent)
        mlogCommonEvent.WriteLine(Format$(mlngEventCount(enuCommonEvent.ceInterfaceResize), "0000") & " Primary Interface Resizes")
        mlogCommonEvent.WriteLine(Format$(mlngEventCount(enuCommonEvent.ceReadOnlyCheck), "0000") & " Read-Only File Property Checks")
        mlogCommonEvent.WriteLine(Format$(mlngEventCount(enuCommonEvent.ceOpenConnection), "0000") & " Database Connections Established")
        mlogCommonEvent.WriteLine(Format$(mlngEventCount(enuCommonEvent.ceToolBarRefresh), "0000") & " Toolbar Refreshes")

    End Sub

    ''' <summary>
    ''' Describes a click by the control's kind and caption and writes it to the UI activity log.
    ''' Select Case True takes the first TypeOf test that matches, in the order Button, CheckBox,
    ''' ToolBarButton, MenuItem, then treats anything else as a Control.
    ''' </summary>
    Public Sub LogControlClick(ByVal UIControl As Object, Optional ByVal Parameters As String = "")
        On Error GoTo errHandler

100:    If mbolLogFailure = False Then

102:        Dim objUIC As Control
            Dim strName As String
            Dim strClick As String

            ' Form's controls logging are enabled
104:        If mlogUI Is Nothing Then

106:            CreateLogFile(enuLogType.ltUI)

            End If

108:        Select Case True
                Case TypeOf UIControl Is Button
                    Dim objButton As System.Windows.Forms.Button
                    objButton = UIControl
                    ' AccelRemove turns "&Save" into "Save", so the log shows the caption without
                    ' the accelerator marker.
                    strName = AccelRemove(objButton.Text)
110:                strClick = "Click the [" & strName & "] button."
112:
                Case TypeOf UIControl Is CheckBox
                    Dim objCheckBox As System.Windows.Forms.CheckBox
                    objCheckBox = UIControl
                    strName = AccelRemove(objCheckBox.Text)
                    strClick = "Click the [" & strName & "] CheckBox"
114:
                Case TypeOf UIControl Is ToolBarButton
                    Dim objTBB As ToolBarButton
                    objTBB = UIControl
                    ' Toolbar buttons are named by their tooltip text, not by a caption.
                    strName = AccelRemove(objTBB.ToolTipText)
116:                strClick = "Click the [" & strName & "] toolbar button."
118:
                Case TypeOf UIControl Is MenuItem
                    Dim objMenuItem As System.Windows.Forms.MenuItem
                    objMenuItem = UIControl
                    strName = AccelRemove(objMenuItem.Text)
124:                strClick = "Click the [" & strName & "] menu."
130:
                Case Else
                    ' Any other object is cast to Control and named by its Text, with ampersands
                    ' left in.
                    objUIC = UIControl
132:                strClick = "Click the [" & objUIC.Text & "] control."

            End Select

134:        mlogUI.WriteLine(strClick)

        End If

        Exit Sub
errHandler:
        Select Case Err.Number
            Case 91     ' The Log file is not open
                mbolLogFailure = True
                Exit Sub
            ' Error 424 (object required) and error 438 (member not supported) skip only the
            ' failing statement and carry on.
            Case 424, 438
                ' Object variable not set, don't bother.
                Resume Next
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogFlow." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Opens the stream for LT in the temp folder as "&lt;title&gt; UI Activity.log",
    ''' "&lt;title&gt; Application Flow.log" or "&lt;title&gt; Common Events.log", first closing any
    ''' stream already held for that log. AppendToLogs chooses File.AppendText over File.CreateText,
    ''' which empties the file.
    ''' </summary>
    Private Sub CreateLogFile(ByVal LT As enuLogType)
        On Error GoTo errHandler
        Dim bolRetried As Boolean
        Dim strLogFilePath As String
        Dim strTempPath As String

        strTempPath = Path.GetTempPath()

102:
        If LT = enuLogType.ltUI Or LT = enuLogType.ltAll Then

            If mlogUI IsNot Nothing Then
                mlogUI.Close()
            End If
104:        mlogUI_FilePath = strTempPath & My.Application.Info.Title & " UI Activity.log"

            ' Remembers which file to delete if opening it raises error 70.
            strLogFilePath = mlogUI_FilePath
            If mbAppend Then
                mlogUI = File.AppendText(mlogUI_FilePath)

            Else
                mlogUI = File.CreateText(mlogUI_FilePath)

            End If
106:        Exit Sub
        End If


        If LT = enuLogType.ltFlow Or LT = enuLogType.ltAll Then

            If mlogFlow IsNot Nothing Then
                mlogFlow.Close()
            End If

108:        mlogFlow_FilePath = strTempPath & My.Application.Info.Title & " Application Flow.log"

            strLogFilePath = mlogFlow_FilePath
            If mbAppend Then
                mlogFlow = File.AppendText(mlogFlow_FilePath)

            Else
                mlogFlow = File.CreateText(mlogFlow_FilePath)

            End If
110:        Exit Sub
        End If

        If LT = enuLogType.ltCommonEvent Or LT = enuLogType.ltAll Then

            If mlogCommonEvent IsNot Nothing Then
                mlogCommonEvent.Close()
            End If

112:        mlogCommonEvent_FilePath = strTempPath & My.Application.Info.Title & " Common Events.log"

            strLogFilePath = mlogCommonEvent_FilePath
            If mbAppend Then
                mlogCommonEvent = File.AppendText(mlogCommonEvent_FilePath)

            Else
                mlogCommonEvent = File.CreateText(mlogCommonEvent_FilePath)

            End If
        End If

        Exit Sub
errHandler:
        Select Case Err.Number
            ' On the first error 70, the file is deleted and the same open statement is tried
            ' again once. If it fails again the sub gives up, and when called from a writer the
            ' stream is still Nothing, so that writer's WriteLine raises error 91 and turns
            ' logging off.
            Case 70
                'The user has canceled this file from another application
                If bolRetried = False Then
                    DeleteFile(strLogFilePath)
                    bolRetried = True
                    Resume
                Else
                    Exit Sub
                End If
            ' Error 91 here is stepped over rather than reported.
            Case 91
                ' The STD log file has not been opened. So, no need to log.
                Resume Next
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.CreateLogFile." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Opens the custom log named log_FileName in the temp folder, replacing any stream already
    ''' held. Path.Combine keeps log_FileName alone if it is a rooted path. With OverWrite True an
    ''' existing file is emptied; with False it is appended to after a separator of two line breaks,
    ''' because WriteLine adds one after the vbNewLine. A missing file is always created.
    ''' </summary>
    Public Sub CreateCustomLogFile(ByVal log_FileName As String, ByVal OverWrite As Boolean)
        On Error GoTo errHandler

        Dim bolRetried As Boolean
        Dim strTempPath As String

        strTempPath = Path.GetTempPath()

        ' When no custom stream exists yet, this raises error 91. The handler steps over it with
        ' Resume Next, so the file is still opened.
        mlogCustom.Close()

        mlogCustom_FilePath = IO.Path.Combine(strTempPath, log_FileName)

        If File.Exists(mlogCustom_FilePath) Then

            If OverWrite = True Then

                mlogCustom = File.CreateText(mlogCustom_FilePath)

            Else

                mlogCustom = File.AppendText(mlogCustom_FilePath)


                mlogCustom.WriteLine("" & vbNewLine)

            End If


        Else

            mlogCustom = File.CreateText(mlogCustom_FilePath)

        End If

        Exit Sub
errHandler:
        Select Case Err.Number
            ' Uses the same one-time delete-and-retry as CreateLogFile.
            Case 70
                'The user has canceled this file from another application
                If bolRetried = False Then
                    DeleteFile(mlogCustom_FilePath)
                    bolRetried = True
                    Resume
                Else
                    Exit Sub
                End If
            Case 91
                ' The STD log file has not been opened. So, no need to log.
                Resume Next
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogFlow." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Deletes strFile if it exists and returns True, also when there was nothing to delete. Error
    ''' 70 returns False instead of showing the dialog.
    ''' </summary>
    Private Function DeleteFile(ByVal strFile As String) As Boolean
        On Error GoTo errHandler
        If File.Exists(strFile) Then
            File.Delete(strFile)
        End If
        DeleteFile = True
        Exit Function
errHandler:
        Select Case Err.Number
            Case 70
                'The user has canceled this file from another application
                DeleteFile = False
                Exit Function
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String
                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.DeleteFile." & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Function
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Writes a menu choice to the UI activity log. A caption "&amp;Open...", parent "File" and
    ''' shortcut "Ctrl+O" give "Select [Open…] from the [File] menu or press [Ctrl+O]."; an empty
    ''' shortcut ends the line right after "menu".
    ''' </summary>
    Public Sub LogMenuSelection(ByVal strCaption As String, ByVal strParents As String, ByVal strShortCut As String)
        On Error GoTo errHandler

        If mbolLogFailure = False Then

            If mlogUI Is Nothing Then
                ' Form's controls logging are enabled
                CreateLogFile(enuLogType.ltUI)
            End If

            strCaption = AccelRemove(strCaption)

            ' Makes captions written with three periods log the same as those written with the
            ' ellipsis character.
            strCaption = Replace(strCaption, "...", "…")
            Dim strM As String
            strM = "Select [" & strCaption & "] from the [" & strParents & "] menu"
            If Len(strShortCut) > 0 Then
                strM = strM & " or press [" & strShortCut & "]."
            Else
                strM = strM & "."
            End If
            mlogUI.WriteLine(strM)

        End If
        Exit Sub
errHandler:
        Select Case Err.Number
            Case 91, 70     'The Log file is not open
                mbolLogFailure = True
                Exit Sub
            Case Else
                Cursor.Current = Cursors.Default
                Dim strM As String

                strM = "Error " & Err.Number & ": " & Err.Description & vbNewLine & "in " & My.Application.Info.Title _
                            & ".NETLog.LogMenuSelection" & vbNewLine & "The error occured at line: " & Erl()
                Select Case MessageBox.Show(strM, "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                    Case Else
                        Exit Sub
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' When the caption contains "&amp;&amp;", each "&amp;&amp;" becomes "&amp;" and single
    ''' ampersands are kept, so "Save &amp;&amp; E&amp;xit" becomes "Save &amp; E&amp;xit".
    ''' Otherwise every "&amp;" is removed, so "&amp;File" becomes "File".
    ''' </summary>
    Private Function AccelRemove(ByVal strCaption As String) As String

        If InStr(strCaption, "&&") > 0 Then
            strCaption = Replace(strCaption, "&&", "&")
        Else
            strCaption = Replace(strCaption, "&", "")
        End If

        Return strCaption
    End Function

    ''' <summary>
    ''' Returns the milliseconds since the system started as a signed 32-bit value. Every caller
    ''' masks it into a Long before doing arithmetic.
    ''' </summary>
    Private Declare Function GetTickCount Lib "kernel32" () As Integer

End Module
End Namespace
