' Writes plain-text activity logs into the user's temp folder: one for UI actions, one for
' indented and timed application flow, one for tallies of common events, and one custom log. Each
' writer is created lazily on first use and shared by every logging call. TimeStamp and LogFlow
' are used as a pair: TimeStamp returns a tick count and deepens the indent, and passing that
' count back to LogFlow appends the elapsed time and restores the indent. If a write or file
' creation fails with error 70 or 91, mbolLogFailure is set and every later Log call returns at
' once.
Option Explicit On

Imports System.IO
Imports System.Windows.Forms

Namespace PT.LorriLia

	Friend Module NETLog

		''' <summary>
		''' Chooses which log files CreateLogFile opens and which files ShellLogFiles shows in
		''' Notepad.
		''' </summary>
		Public Enum enuLogType
			ltAll
			ltUI
			ltFlow
			ltCommonEvent
			ltCustom
		End Enum
		''' <summary>
		''' Each value is also an index into mlngEventCount; ceNA (0) means the event is not
		''' counted.
		''' </summary>
		Public Enum enuCommonEvent
			ceNA
			ceOpenConnection
			ceInterfaceResize
			ceReadOnlyCheck
			ceToolBarRefresh
		End Enum

		''' <summary>
		''' The file paths are set by CreateLogFile or CreateCustomLogFile and read by the Shell
		''' routines and CustomLog_FilePath.
		''' </summary>
		Private mlogUI_FilePath As String

		''' <summary>
		''' Once True, all Log routines skip writing; nothing in this module sets it back to False.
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
		''' Holds indexes 0 to 4, one per enuCommonEvent value, so a CE argument can index it
		''' directly.
		''' </summary>
		Private mlngEventCount(4) As Long

		Private mlstEventCount As List(Of Integer)

		''' <summary>
		''' The number of three-space tabs TabString puts before each flow line; TimeStamp raises it
		''' and a timed LogFlow lowers it.
		''' </summary>
		Private mlngIndentLevel As Long

		''' <summary>
		''' Returns the milliseconds since the system started; it is used both for start times and
		''' for measuring durations.
		''' </summary>
		Private Declare Function GetTickCount Lib "kernel32" Alias "GetTickCount" () As UInteger

		''' <summary>
		''' On Error Resume Next lets closing continue when a writer was never created; setting the
		''' writers to Nothing makes the next Log call create its file again, which overwrites it.
		''' </summary>
		Public Sub CloseLogs()

			On Error Resume Next

			mlogFlow.Close()
			mlogUI.Close()
			mlogCommonEvent.Close()
			mlogCustom.Close()

			mlogFlow = Nothing
			mlogUI = Nothing
			mlogCommonEvent = Nothing
			mlogCustom = Nothing

Exit_Here:
			Exit Sub

		End Sub

		''' <summary>
		''' Expands the custom log path into its long form through GetLongFilename, so it returns ""
		''' when any part of the path cannot be found.
		''' </summary>
		Public ReadOnly Property CustomLog_FilePath() As String
			Get
				Return GetLongFilename(mlogCustom_FilePath)
			End Get
		End Property

		''' <summary>
		''' Writes one flow line indented by the current level; when StartTime is given, the elapsed
		''' time is appended first and the indent is lowered.
		''' </summary>
		<System.Diagnostics.DebuggerStepThrough()> _
		Public Sub LogFlow(ByVal strEvent As String, _
		  Optional ByVal CE As enuCommonEvent = enuCommonEvent.ceNA, _
		  Optional ByVal StartTime As Long = 0)

			' Holds GetTickCount minus StartTime, e.g. a start of 1000 and a current count of 1250
			' give 250, which is written as " (250 milliseconds)".
			Dim dblDuration As Single

			' Each statement carries a numeric label so that Erl in the error box can report where
			' the failure happened.
			On Error GoTo Block_Err

100:		If mbolLogFailure = True Then GoTo Exit_Here

102:		If mlogFlow Is Nothing = True Then
104:			CreateLogFile(enuLogType.ltFlow)
			End If

106:		If StartTime > 0 Then

108:			Application.DoEvents()
110:			dblDuration = GetTickCount - StartTime

112:			If Microsoft.VisualBasic.Right(strEvent, 2) = vbCrLf Then
114:				strEvent = Microsoft.VisualBasic.Left(strEvent, Len(strEvent) - 2) & _
				  " (" & dblDuration & " milliseconds)" & vbCrLf
				Else
116:				strEvent = strEvent & " (" & dblDuration & " milliseconds)"
				End If

				' Undoes the increment from the matching TimeStamp, so the closing timed line
				' lines up with the lines written before that call; an untimed call leaves the
				' level raised.
				mlngIndentLevel = mlngIndentLevel - 1
			End If

118:		mlogFlow.WriteLine(TabString() & strEvent)

120:		If CE > enuCommonEvent.ceNA Then
122:			mlngEventCount(CE) = mlngEventCount(CE) + 1
			End If

' The duration is placed before a trailing vbCrLf, so "Load" & vbCrLf becomes "Load (250
' milliseconds)" & vbCrLf, and WriteLine then adds a further blank line.
Exit_Here:
			Exit Sub

' Error 70 (permission denied) and 91 (the writer is Nothing because creation failed) disable
' logging for the rest of the run instead of showing a message.
Block_Err:
			Select Case Err.Number
				Case 70
					mbolLogFailure = True
					GoTo Exit_Here

				Case 91
					mbolLogFailure = True
					GoTo Exit_Here

				Case Else
					' Retry runs the failing statement again, Ignore continues with the statement
					' after it, and Abort resets the cursor and leaves.
					Select Case MsgBox("Error " & Err.Number & ": " & _
					  Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
					  ".NETLog.LogFlow." & vbCrLf & "The error occured at line: " & Erl, _
					  MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")

						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Appends a line to the custom log without indentation, opening "&lt;app title&gt;
		''' Custom.log" in the temp folder with overwrite on first use; a timed call does not change
		''' the indent level.
		''' </summary>
		Public Sub LogCustom(ByVal strEvent As String, _
		  Optional ByVal StartTime As Long = 0)

			' Uses the same duration and trailing-vbCrLf handling as LogFlow.
			Dim dblDuration As Single

			On Error GoTo Block_Err

100:		If mbolLogFailure = True Then GoTo Exit_Here

102:		If mlogCustom Is Nothing = True Then
104:			CreateCustomLogFile(My.Application.Info.Title & " Custom.log", True)
			End If

106:		If StartTime > 0 Then

108:			Application.DoEvents()
110:			dblDuration = GetTickCount - StartTime

112:			If Microsoft.VisualBasic.Right(strEvent, 2) = vbCrLf Then
114:				strEvent = Microsoft.VisualBasic.Left(strEvent, Len(strEvent) - 2) & _
				  " (" & dblDuration & " milliseconds)" & vbCrLf
				Else
116:				strEvent = strEvent & " (" & dblDuration & " milliseconds)"
				End If
			End If

118:		mlogCustom.WriteLine(strEvent)

Exit_Here:
			Exit Sub

Block_Err:
			Select Case Err.Number
				Case 70
					mbolLogFailure = True
					GoTo Exit_Here

				Case 91
					mbolLogFailure = True
					GoTo Exit_Here

				Case Else
					Select Case MsgBox("Error " & Err.Number & ": " & _
						Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
						".NETLog.LogFlow." & vbCrLf & "The error occured at line: " & Erl, _
						MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")

						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Rebuilds a path one folder at a time: it appends "\" and, for each backslash from
		''' position 4 onward, asks Dir for the name of the entry up to that point, e.g.
		''' "C:\Temp\a.log" has backslashes at 8 and 14, so Dir("C:\Temp") and Dir("C:\Temp\a.log")
		''' are joined after "C:".
		''' </summary>
		Private Function GetLongFilename(ByVal sShortName As String) As String

			Dim i As Integer
			Dim sLongName As String
			Dim s As String

			sLongName = ""
			sShortName &= "\"
			' Starting at position 4 skips the backslash that follows the drive letter and colon.
			i = InStr(4, sShortName, "\")

Do_While:
			Do While i <> 0

				s = Dir(Left(sShortName, i - 1), FileAttribute.Directory Or _
				  FileAttribute.Hidden Or FileAttribute.System)

				' A part that Dir cannot find makes the whole result an empty string.
				If s = "" Then
					GetLongFilename = ""
					GoTo Exit_Function
				End If
				sLongName = sLongName & "\" & s
				i = InStr(i + 1, sShortName, "\")

			Loop

			GetLongFilename = Microsoft.VisualBasic.Left(sShortName, 2) & sLongName

Exit_Function:
			Exit Function

		End Function

		''' <summary>
		''' Writes a sentence such as "OK on the Options dialog box." to the UI log, creating that
		''' log first when needed.
		''' </summary>
		Public Sub LogDialogAction(ByVal strAction As String, ByVal strDialog As String)

			On Error GoTo Block_Err

			If mbolLogFailure = True Then GoTo Exit_Here

100:		If mlogUI Is Nothing = True Then
101:			CreateLogFile(enuLogType.ltUI)
			End If

102:		mlogUI.WriteLine(strAction & " on the " & strDialog & " dialog box.")

Exit_Here:
			Exit Sub

Block_Err:
			Select Case Err.Number
				Case 70
					'permission denied - file may be open by another application
					mbolLogFailure = True
					GoTo Exit_Here
				Case 91
					'object variable not set - last error writing to log file
					mbolLogFailure = True
					GoTo Exit_Here

				Case Else
					Select Case MsgBox("Error " & Err.Number & ": " & _
					  Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
					  ".NETLog.LogDialogAction." & vbCrLf & "The error occured at line: " & Erl, _
					  MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")
						'cancel, resume next, and resume error handling
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Builds the sentence from the button's ToolTipText and adds the toolbar name when
		''' strParent is not empty, e.g. "Click the [Save] button on the Main toolbar."
		''' </summary>
		Public Sub LogToolBarButtonClick(ByVal objButton As System.Windows.Forms.ToolStripButton, _
		  Optional ByVal strParent As String = "")

			Dim strTBB As String

			On Error GoTo Block_Err

			If mbolLogFailure = True Then GoTo Exit_Here

			If mlogUI Is Nothing = True Then CreateLogFile(enuLogType.ltUI)

100:		If Len(strParent) = 0 Then
101:			strTBB = "Click the [" & objButton.ToolTipText & "] toolbar button."
			Else
102:			strTBB = "Click the [" & objButton.ToolTipText & "] button on the " & strParent & " toolbar."
			End If

103:		mlogUI.WriteLine(strTBB)

Exit_Here:
			Exit Sub

Block_Err:
			Select Case Err.Number
				Case 91
					'object variable not set - last error writing to log file
					mbolLogFailure = True
					GoTo Exit_Here
				Case Else
					Select Case MsgBox("Error " & Err.Number & ": " & _
					  Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
					  ".NETLog.LogToolBarButtonClick." & vbCrLf & "The error occured at line: " & Erl, _
					  MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")
						'cancel, resume next, and resume error handling
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Writes strEvent to the UI log as given, with no formatting.
		''' </summary>
		Public Sub LogUIEvent(ByVal strEvent As String)

			On Error GoTo Block_Err

			If mbolLogFailure = True Then GoTo Exit_Here

100:		If mlogUI Is Nothing = True Then
101:			CreateLogFile(enuLogType.ltUI)
			End If

102:		mlogUI.WriteLine(strEvent)

Exit_Here:
			Exit Sub

Block_Err:
			Select Case Err.Number
				Case 70
					'permission denied - file may be open by another application
					mbolLogFailure = True
					GoTo Exit_Here
				Case 91
					'object variable not set - last error writing to log file
					mbolLogFailure = True
					GoTo Exit_Here

				Case Else
					Select Case MsgBox("Error " & Err.Number & ": " & _
					  Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
					  ".NETLog.LogUIEvent." & vbCrLf & "The error occured at line: " & Erl, _
					  MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")
						'cancel, resume next, and resume error handling
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Opens each existing log that matches LT in Notepad; with ltAll, each existing file is
		''' opened in its own Notepad window.
		''' </summary>
		Public Sub ShellLogFiles(ByVal LT As enuLogType)

			Try

				' Flushing before the launch makes buffered lines part of the file Notepad reads.
				If File.Exists(mlogUI_FilePath) = True AndAlso (LT = enuLogType.ltAll Or _
				  LT = enuLogType.ltUI) Then

100:				mlogUI.Flush()
102:				Process.Start("notepad.exe", mlogUI_FilePath)

				End If

				If File.Exists(mlogFlow_FilePath) = True AndAlso (LT = enuLogType.ltAll Or _
				  LT = enuLogType.ltFlow) Then

104:				mlogFlow.Flush()
106:				Process.Start("notepad.exe", mlogFlow_FilePath)

				End If

				If File.Exists(mlogCommonEvent_FilePath) = True AndAlso (LT = enuLogType.ltCommonEvent Or _
				  LT = enuLogType.ltAll) Then

108:				mlogCommonEvent.Flush()
110:				Process.Start("notepad.exe", mlogCommonEvent_FilePath)

				End If

			Catch ex As Exception

112:			MessageBox.Show(ex.Message, "Error Opening Log Files")

Exit_Here:
				Exit Sub

			End Try

		End Sub

		''' <summary>
		''' Flushes the custom log and opens it in Notepad when the file exists, showing any
		''' exception in a message box.
		''' </summary>
		Public Sub ShellCustomLog()
			Try
				If File.Exists(mlogCustom_FilePath) = True Then
					mlogCustom.Flush()
					Dim psi As New System.Diagnostics.ProcessStartInfo
					psi.Arguments = mlogCustom_FilePath
					psi.FileName = "notepad.exe"
					Process.Start(psi)
				End If
			Catch ex As Exception
				MessageBox.Show(ex.Message, "Error Opening Custom Log File")
			End Try
		End Sub

		''' <summary>
		''' Returns three spaces for each indent level, e.g. level 2 gives six spaces; a level of
		''' zero or less gives "".
		''' </summary>
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Function TabString() As String

			Dim strTab As String = ""

			Dim lngCtr As Long

			For lngCtr = 1 To mlngIndentLevel
				strTab &= "   "
			Next lngCtr

			TabString = strTab

		End Function

		''' <summary>
		''' Returns the start time to pass back to LogFlow and deepens the indent so the flow lines
		''' written in between are nested under it.
		''' </summary>
		Public Function TimeStamp() As Long

			TimeStamp = GetTickCount
			mlngIndentLevel = mlngIndentLevel + 1

		End Function

		''' <summary>
		''' Creates the common-events file again, overwriting it, and writes each counter padded to
		''' four digits, e.g. 7 becomes "0007 Primary Interface Resizes".
		''' </summary>
		Private Sub WriteCommonEvents()

			CreateLogFile(enuLogType.ltCommonEvent)

100:		mlogCommonEvent.WriteLine(Format(mlngEventCount(enuCommonEvent.ceInterfaceResize), "0000") & _
			  " Primary Interface Resizes")

102:		mlogCommonEvent.WriteLine(Format(mlngEventCount(enuCommonEvent.ceReadOnlyCheck), "0000") & _
			  " Read-Only File Property Checks")

104:		mlogCommonEvent.WriteLine(Format(mlngEventCount(enuCommonEvent.ceOpenConnection), "0000") & _
			  " Database Connections Established")

106:		mlogCommonEvent.WriteLine(Format(mlngEventCount(enuCommonEvent.ceToolBarRefresh), "0000") & _
			  " Toolbar Refreshes")

Exit_Here:
			Exit Sub

		End Sub

		''' <summary>
		''' Describes a click on a late-bound control in the UI log, choosing the wording by the
		''' first type test that matches.
		''' </summary>
		Public Sub LogControlClick(ByVal objControl As Object, _
		  Optional ByVal strParameters As String = "")

			Dim strControl As String
			Dim strText As String
			Dim objMenu As Menu

			' Errors 424 and 438 resume at the next statement, so a control without a Text or
			' Caption member leaves that value empty instead of stopping the call.
			On Error GoTo Block_Err

100:		If mbolLogFailure = True Then GoTo Exit_Here

102:		strControl = AccelRemove(objControl.Text)

104:		If mlogUI Is Nothing = True Then
106:			CreateLogFile(enuLogType.ltUI)
			End If

108:		Select Case True
				' Select Case True runs the first Case whose TypeOf test is True, so a control
				' that passes more than one test gets the earliest wording.
				Case TypeOf objControl Is Button
110:				strText = "Click the [" & strControl & "] button."

112:			Case TypeOf objControl Is CheckBox
					strText = "Click the [" & strControl & "] CheckBox"
114:			Case TypeOf objControl Is ToolBarButton
116:				strText = "Click the [" & objControl.ToolTipText & "] toolbar button."
118:			Case TypeOf objControl Is Menu
120:				objMenu = CType(objControl, Menu)
124:				strText = "Click the [" & strControl & "] menu."

130:			Case Else
132:				strText = "Click the [" & objControl.Caption & "] control."

			End Select

134:		mlogUI.WriteLine(strText)

Exit_Here:
			Exit Sub

Block_Err:
			Select Case Err.Number
				Case 91
					'object variable not set - last error writing to log file
					mbolLogFailure = True
					GoTo Exit_Here
				Case 424, 438 '(Object Required), (Object Does Not Support This Property)
					Resume Next

				Case Else
					Select Case MsgBox("Error " & Err.Number & ": " & _
					  Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
					  ".NETLog.LogControlClick." & vbCrLf & "The error occured at line: " & Erl, _
					  MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")

						'cancel, resume next, and resume error handling
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Closes and re-creates the file for the chosen log type under "&lt;app title&gt; ..." in
		''' the temp folder; File.CreateText overwrites any earlier file.
		''' </summary>
		Private Sub CreateLogFile(ByVal LT As enuLogType)

			Dim strFile As String
			Dim bolDeleteTried As Boolean
			Dim strTempPath As String

			' On the first creation the writer is still Nothing, so Close raises error 91, which
			' is resumed past and creation goes on.
			On Error GoTo Block_Err

			strTempPath = System.IO.Path.GetTempPath()

			'set path to,open and overwrite the appropriate log file
102:		If LT = enuLogType.ltUI Or LT = enuLogType.ltAll Then

103:			mlogUI.Close()
104:			mlogUI_FilePath = strTempPath & My.Application.Info.Title & " UI Activity.log"
				strFile = mlogUI_FilePath
				mlogUI = File.CreateText(mlogUI_FilePath)

106:			If LT = enuLogType.ltUI Then Exit Sub

			ElseIf LT = enuLogType.ltFlow Or LT = enuLogType.ltAll Then

107:			mlogFlow.Close()
108:			mlogFlow_FilePath = strTempPath & My.Application.Info.Title & " Application Flow.log"
				strFile = mlogFlow_FilePath
				mlogFlow = File.CreateText(mlogFlow_FilePath)
110:			If LT = enuLogType.ltFlow Then Exit Sub

			ElseIf LT = enuLogType.ltCommonEvent Or LT = enuLogType.ltAll Then

111:			mlogCommonEvent.Close()
112:			mlogCommonEvent_FilePath = strTempPath & My.Application.Info.Title & " Common Events.log"
				strFile = mlogCommonEvent_FilePath
				mlogCommonEvent = File.CreateText(mlogCommonEvent_FilePath)

			End If

Exit_Here:
			Exit Sub

Block_Err:

			Select Case Err.Number

				' On permission denied, the file is deleted once and the failing statement
				' retried; a second failure returns with the writer unset, and the caller's write
				' then hits error 91 and sets mbolLogFailure.
				Case 70
					'permission denied - file in use by another app
					If bolDeleteTried = False Then

						DeleteFile(strFile)
						bolDeleteTried = True
						Resume

					Else

						Exit Sub

					End If

				Case 91
					'object variable not set
					Resume Next

				Case Else

					Select Case MsgBox("Error " & Err.Number & ": " & _
					Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
					".NETLog.CreateLogFile." & vbCrLf & "The error occured at line: " & Erl, _
					MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Opens the custom log in the temp folder; when the file already exists, OverWrite chooses
		''' between truncating it and appending to it.
		''' </summary>
		Public Sub CreateCustomLogFile(ByVal log_FileName As String, ByVal OverWrite As Boolean)

			Dim bolDeleteTried As Boolean
			Dim strTempPath As String

			On Error GoTo Block_Err

			'create file path for temp dir
			strTempPath = Path.GetTempPath()

			'set path to,open and overwrite the appropriate log file
			mlogCustom.Close()
			mlogCustom_FilePath = Path.Combine(strTempPath, log_FileName)
			If File.Exists(mlogCustom_FilePath) Then
				If OverWrite = True Then
					mlogCustom = File.CreateText(mlogCustom_FilePath)
				Else
					' WriteLine(vbCrLf) writes two line breaks, leaving two empty lines between
					' the old content and this session's lines.
					mlogCustom = File.AppendText(mlogCustom_FilePath)
					mlogCustom.WriteLine(vbCrLf)
				End If
			Else
				mlogCustom = File.CreateText(mlogCustom_FilePath)
			End If

Exit_Here:
			Exit Sub

Block_Err:

			Select Case Err.Number

				' Uses the same delete-once-and-retry rule as CreateLogFile.
				Case 70
					'permission denied - file in use by another app
					If bolDeleteTried = False Then

						DeleteFile(mlogCustom_FilePath)
						bolDeleteTried = True
						Resume

					Else

						Exit Sub

					End If

				Case 91
					'object variable not set
					Resume Next

				Case Else

					Select Case MsgBox("Error " & Err.Number & ": " & _
						Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
						".NETLog.CreateLogFile." & vbCrLf & "The error occured at line: " & Erl, _
						MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		''' <summary>
		''' Returns True when the file is absent or was deleted, and False when deletion fails with
		''' permission denied.
		''' </summary>
		Private Function DeleteFile(ByVal strFile As String) As Boolean

			On Error GoTo Block_Err

			If File.Exists(strFile) Then
				File.Delete(strFile)
			End If

			DeleteFile = True

Exit_Here:
			Exit Function

Block_Err:
			Select Case Err.Number
				Case 70

					DeleteFile = False
					'permission denied - file may be open by another application
					GoTo Exit_Here

				Case Else

					Select Case MsgBox("Error " & Err.Number & ": " & _
					  Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
					  " NETLog.DeleteFile." & vbCrLf & "The error occured at line: " & Erl, _
					  MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Function

		''' <summary>
		''' Builds a sentence such as "Select [Save As…] from the [File] menu or press [Ctrl+S]."
		''' and writes it to the UI log.
		''' </summary>
		Public Sub LogMenuSelection(ByVal strCaption As String, ByVal strParents As String, _
		  ByVal strShortCut As String)

			Dim strSelectionText As String

			On Error GoTo Block_Err

			If mbolLogFailure = True Then GoTo Exit_Here

			If mlogUI Is Nothing = True Then CreateLogFile(enuLogType.ltUI)

			strCaption = AccelRemove(strCaption)

			' Replaces three dots with the single ellipsis character, e.g. "Save As..." becomes
			' "Save As…".
			strCaption = Microsoft.VisualBasic.Replace(strCaption, "...", "…")

			strSelectionText = "Select [" & strCaption & _
			  "] from the [" & strParents & "] menu"

			' Without a shortcut the sentence simply ends with a period.
			If Len(strShortCut) > 0 Then
				strSelectionText &= " or press [" & strShortCut & "]."
			Else
				strSelectionText &= "."
			End If

			mlogUI.WriteLine(strSelectionText)

Exit_Here:
			Exit Sub

Block_Err:
			Select Case Err.Number
				Case 70, 91
					mbolLogFailure = True
					GoTo Exit_Here

				Case Else
					Select Case MsgBox("Error " & Err.Number & ": " & _
						Err.Description & vbCrLf & "in " & My.Application.Info.Title & _
						".NETLog.LogMenuSelection." & vbCrLf & "The error occured at line: " & Erl, _
						MsgBoxStyle.Critical + MsgBoxStyle.AbortRetryIgnore, "Error")
						'cancel, resume next, and resume error handling
						Case MsgBoxResult.Abort
							Cursor.Current = Cursors.Default
							GoTo Exit_Here
						Case MsgBoxResult.Retry
							Resume
						Case MsgBoxResult.Ignore
							Resume Next
					End Select
			End Select

		End Sub

		'This function translates an accelerator caption
		'with a single ampersand into a non-accelerator
		'caption with no ampersands.  A caption with two
		'ampersands is simply converted to the displayed
		'character for that key, i.e. "&&" to "&".

		Private Function AccelRemove(ByVal strCaption As String) As String

			' When any "&&" is present only the doubled pairs are changed, so a single "&"
			' elsewhere in that caption stays.
			If InStr(strCaption, "&&") > 0 Then
				strCaption = Replace(Expression:=strCaption, Find:="&&", Replacement:="&")
			Else
				strCaption = Replace(Expression:=strCaption, Find:="&", Replacement:="")
			End If
			AccelRemove = strCaption
		End Function

	End Module

End Namespace
