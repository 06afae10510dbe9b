' Drives MainForm end to end through its own handlers and checks both the form's labels and the
' Sentinel object's recorded state and command log. Each test first asks SerialLine.RerunPrepared
' whether to run here. It then makes a fresh working folder, opens the COM0 line, optionally
' configures a Sentinel on it and shows the form. Clicks go through PerformClick, or through
' protected OnClick and OnDoubleClick reached by reflection. Modal dialogs opened by a click are
' answered by a DialogDriver created just before it. Dispose closes the form and line, restores
' the working directory and deletes the folder.
Imports System.IO
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The jobs of the Sentinel Interface Utility, through MainForm's own handlers, against the Sentinel
''' stand-in on a pseudo-terminal line. MainForm rebuilds each port name that SerialPort.GetPortNames
''' gives ("/dev/ttyS0") as "COM" &amp; Val(…), which is COM0, so the line is linked as COM0 in a fresh
''' working folder. Each test runs in a process prepared by SerialLine (modem-control preload, code
''' page 1252), itself or in a child.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' Captured when the test object is built, so Dispose can put the process-wide working
    ''' directory back after UseFolder changes it.
    ''' </summary>
    Private ReadOnly mstrOldDir As String = Environment.CurrentDirectory
    ''' <summary>
    ''' Stays Nothing until UseFolder runs; Dispose deletes the folder only when it is set.
    ''' </summary>
    Private mstrDir As String
    Private mobjLine As SerialLine
    Private mobjSentinel As Sentinel
    ''' <summary>
    ''' Kept so Dispose can close the form if the test has not already done so.
    ''' </summary>
    Private mobjForm As MainForm

    Private Sub UseFolder()
        ' The "N" format gives the GUID as 32 hex digits without dashes, so each test gets its own
        ' folder name.
        mstrDir = Path.Combine(Path.GetTempPath(), "siu-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(mstrDir)
        Environment.CurrentDirectory = mstrDir
    End Sub

    Private Function StartWithSentinel(Optional ByVal configure As Action(Of Sentinel) = Nothing) As MainForm
        UseFolder()
        mobjLine = SerialLine.Open("COM0")
        mobjSentinel = New Sentinel(mobjLine)
        ' Runs before the form is shown because the form reads compensation and formats while
        ' starting. StartFindsTheSentinelAndReadsItsSettings expects the configured values on
        ' first display.
        If configure IsNot Nothing Then configure(mobjSentinel)
        Return ShowForm()
    End Function

    Private Function ShowForm() As MainForm
        mobjForm = New MainForm()
        mobjForm.Show()
        ' Processes queued window messages once before the test inspects the form.
        Application.DoEvents()
        Return mobjForm
    End Function

    ''' <summary>
    ''' Polls the condition for up to five seconds, pumping messages every 20 ms so timers and
    ''' handlers on this thread can run. It returns False on timeout, and callers assert on the
    ''' result.
    ''' </summary>
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim limit = DateTime.Now.AddSeconds(5)
        Do Until condition()
            If DateTime.Now > limit Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A test may have closed the form itself; closing a modeless form disposes it, so the
        ' IsDisposed check avoids a second Close.
        If mobjForm IsNot Nothing AndAlso Not mobjForm.IsDisposed Then mobjForm.Close()
        If mobjLine IsNot Nothing Then mobjLine.Dispose()
        Environment.CurrentDirectory = mstrOldDir
        ' Deleted recursively only after the working directory has moved back out of the folder.
        If mstrDir IsNot Nothing Then Directory.Delete(mstrDir, True)
    End Sub

    <Fact>
    Public Sub StartFindsTheSentinelAndReadsItsSettings()
        ' When RerunPrepared returns True, the body is not run in this process and the test
        ' returns at once. Every test starts with this check.
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim frm = StartWithSentinel(Sub(s)
                                        s.MainCompensation = 1.25F
                                        s.DateFormat = 2
                                        s.TimeFormat = 1
                                    End Sub)

        Assert.Equal("GOB50 Sentinel", frm.lblOverlayStatus.Text)
        Assert.Equal("Info: Deluxe Pii [v.1.00]", frm.Label3.Text)
        Assert.Equal("Deluxe Pii [v.1.00] Detected on: COM0", frm.stsProgress.Text)
        ' The form shows compensation with eleven decimals, so 1.25F becomes "1.25000000000".
        Assert.Equal("1.25000000000", frm.txtComp.Text)
        Assert.Equal(2, frm.cboDateFormat.SelectedIndex)
        Assert.Equal(1, frm.cboTimeFormat.SelectedIndex)
        Assert.Equal("Buffer Size: 32" & vbCrLf & "EXT Video On" & vbCrLf & "Overlay Mode" & vbCrLf & "NTSC Standard", frm.Label5.Text)
        Assert.True(frm.btnProgram.Enabled And frm.btnCompensation.Enabled And frm.btnZeroPressure.Enabled)
        ' StatusRefreshClockAndCloseSendsStop waits for Banner to turn true after Close, so it
        ' must still be false while the form is open.
        Assert.False(mobjSentinel.Banner)
    End Sub

    <Fact>
    Public Sub UpdateDateAndTimeSetsTheSentinelClockAndFormats()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim frm = StartWithSentinel()
        ' Selects the tab holding btnProgram so the button is on screen before it is clicked.
        frm.TabControl1.SelectedTab = frm.TabPage1
        frm.cboDateFormat.SelectedIndex = 3
        frm.cboTimeFormat.SelectedIndex = 1

        frm.btnProgram.PerformClick()

        Assert.Equal("Date set, Time set", frm.stsProgress.Text)
        Assert.Equal(3, mobjSentinel.DateFormat)
        Assert.Equal(1, mobjSentinel.TimeFormat)
        ' Math.Abs accepts a clock that differs from now by up to five seconds in either
        ' direction.
        Assert.InRange(Math.Abs(mobjSentinel.ClockOffset.TotalSeconds), 0, 5)
        ' The log holds the date command with today's date written as ddMMyy.
        Assert.Contains("{td" & Now.ToString("ddMMyy") & "}", mobjSentinel.Log)
    End Sub

    ' Check, edit and set (main and lateral counters)
    <Fact>
    Public Sub CompensationIsReadEditedAndWrittenForEachCounter()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim frm = StartWithSentinel()
        ' Changed after startup, so the expected "0.75000000000" proves the button reads the unit
        ' again rather than reusing the startup value.
        mobjSentinel.MainCompensation = 0.75F
        frm.btnCompensation.PerformClick()
        Assert.Equal("0.75000000000", frm.txtComp.Text)
        Assert.Equal("Compensation value acquired from overlay", frm.stsProgress.Text)

        ' A double-click unlocks the box and shows Set; Set writes the value.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.txtComp, {EventArgs.Empty})
        Assert.False(frm.txtComp.ReadOnly)
        Assert.True(frm.Button1.Visible)
        frm.txtComp.Text = "1.0625"
        frm.Button1.PerformClick()
        Assert.Equal(1.0625F, mobjSentinel.MainCompensation)
        Assert.Equal("Compensation set", frm.stsProgress.Text)
        Assert.True(frm.txtComp.ReadOnly)

        ' The lateral counter is chosen before each read and write; the main one stays.
        frm.chkLateral.Checked = True
        ' Calls SetCompensation directly, the same method the wizard's Finish uses, with the
        ' lateral box checked.
        frm.SetCompensation(1.5F)
        Assert.Equal(1.5F, mobjSentinel.LateralCompensation)
        Assert.Equal(1.0625F, mobjSentinel.MainCompensation)
        Assert.Equal("1.50000000000", frm.txtComp.Text)
        ' Writing the same value a second time reports that nothing changed.
        frm.SetCompensation(1.5F)
        Assert.Equal("Compensation value has not changed", frm.stsProgress.Text)
    End Sub

    ' Values whose raw bytes hold XON or XOFF: 0.57 is 3F 11 EB 85, 0.575 is 3F 13 33 33.
    <Fact>
    Public Sub CompensationHoldingFlowControlBytesIsReadAndWritten()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' Configured before startup so the value is read during the form's startup read.
        Dim frm = StartWithSentinel(Sub(s) s.MainCompensation = 0.57F)
        Assert.Equal("0.57000000000", frm.txtComp.Text)
        frm.SetCompensation(0.575F)
        Assert.Equal(0.575F, mobjSentinel.MainCompensation)
        ' TestCompensation reads the value back from the unit after the write.
        Assert.Equal(0.575F, frm.TestCompensation())
    End Sub

    ' Edited in the box, then a second double-click answered Yes writes the edited value and locks the box.
    <Fact>
    Public Sub CompensationEditedAndConfirmedByDoubleClickIsWritten()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim frm = StartWithSentinel(Sub(s) s.MainCompensation = 0.75F)
        Dim dblClick = GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        dblClick.Invoke(frm.txtComp, {EventArgs.Empty})
        frm.txtComp.Text = "1.0625"
        ' MessageResult is Yes, so the confirmation box is answered Yes; Single also requires that
        ' exactly one message box opened.
        Using driver As New DialogDriver() With {.MessageResult = DialogResult.Yes}
            ' The box is already unlocked from the first double-click, so this second one asks
            ' whether to set the edited value.
            dblClick.Invoke(frm.txtComp, {EventArgs.Empty})
            Assert.Equal("Would you like to set the compensation?", driver.Messages.Single())
        End Using

        Assert.Equal(1.0625F, mobjSentinel.MainCompensation)
        Assert.True(frm.txtComp.ReadOnly)
        Assert.False(frm.Button1.Visible)
    End Sub

    ' Compensation wizard
    <Fact>
    Public Sub WizardScalesTheCompensationByMeasuredOverShown()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim frm = StartWithSentinel(Sub(s) s.MainCompensation = 1.25F)
        Dim steps As New List(Of String)
        ' Returns False while lblStep is still empty, so the driver tries again on a later tick
        ' once Load has filled the step text. The entries 100 shown and 110 measured scale 1.25 to
        ' 1.375.
        Using driver As New DialogDriver(Function(dlg)
                                             Dim wiz = DirectCast(dlg, CompensationWizardForm)
                                             If wiz.lblStep.Text = "" Then Return False
                                             steps.Add(wiz.lblStep.Text)
                                             wiz.btnNext.PerformClick()
                                             wiz.txtShown.Text = "100"
                                             wiz.txtMeasured.Text = "110"
                                             wiz.btnNext.PerformClick()
                                             steps.Add(wiz.lblStep.Text)
                                             wiz.btnFinish.PerformClick()
                                             Return True
                                         End Function)
            ' The driver answers only modal forms, so this click returns after Finish has closed
            ' the wizard.
            frm.btnSetCompensation.PerformClick()
        End Using

        Assert.Contains("Current compensation: 1.25000000000", steps(0))
        Assert.Contains("New compensation: 1.37500000000", steps(1))
        ' Compared to five decimal places because the value passes through Single.
        Assert.Equal(1.375F, mobjSentinel.MainCompensation, 5)
        Assert.Equal("1.37500000000", frm.txtComp.Text)
    End Sub

    <Fact>
    Public Sub ZeroPressureZeroesTheDeluxeTransducer()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' The expected zero equals this reading, taken when Zero Pressure is clicked.
        Dim frm = StartWithSentinel(Sub(s) s.PressureReading = 0.42)
        frm.TabControl1.SelectedTab = frm.TabPage3

        frm.btnZeroPressure.PerformClick()

        Assert.Equal("Pressure has been zeroed", frm.stsProgress.Text)
        Assert.Equal(0.42, mobjSentinel.PressureZero)
    End Sub

    <Fact>
    Public Sub UpdateFirmwareProgramsTheChosenImageWithBatchisp()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim frm = StartWithSentinel()
        ' The stubs folder sits four levels above the test assembly's folder. It is put first on
        ' PATH, using the Unix ":" separator, so a batchisp found through PATH resolves to it.
        Dim stub = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(New Uri(GetType(MainFormTests).Assembly.CodeBase).LocalPath), "../../../../stubs/batchisp"))
        Dim strPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", stub & ":" & strPath)
        ' The good-image case compares flash.bin with the chosen file, so the stub is expected to
        ' write what it programs to this path.
        Environment.SetEnvironmentVariable("BATCHISP_FLASH", Path.Combine(mstrDir, "flash.bin"))
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", mstrDir) ' Mono's file dialog opens on the desktop folder
        Dim good = Path.Combine(mstrDir, "sentinel.elf")
        ' Begins with the ELF header signature. The text file written next does not, and the test
        ' expects programming to be refused for it.
        File.WriteAllBytes(good, {&H7F, AscW("E"c), AscW("L"c), AscW("F"c), 1, 2, 3})
        Dim bad = Path.Combine(mstrDir, "notes.elf")
        File.WriteAllText(bad, "not firmware")

        Try
            For Each strFile In {good, bad}
                Using driver As New DialogDriver(Function(dlg)
                                                     ' The dialog's private owner field holds the
                                                     ' chooser, whose private file-name box and open
                                                     ' button are filled and pressed like a user would.
                                                     Dim chooser = DialogDriver.Field(dlg, "owner")
                                                     DirectCast(DialogDriver.Field(chooser, "fileNameComboBox"), ComboBox).Text = strFile
                                                     DirectCast(DialogDriver.Field(chooser, "openSaveButton"), Button).PerformClick()
                                                     Return True
                                                 End Function)
                    frm.UpdateFirmwareToolStripMenuItem.PerformClick()
                    If strFile = good Then
                        Assert.Equal("The Sentinel has been programmed. Turn off the unit, remove the USB cable from the 'Programming Port' and turn the power back on", driver.Messages.Last())
                    Else
                        Assert.Equal("The Sentinel cannot be prorammed at this time.", driver.Messages.Last())
                    End If
                End Using
                If strFile = good Then Assert.Equal(File.ReadAllBytes(good), File.ReadAllBytes(Path.Combine(mstrDir, "flash.bin")))
            Next
        Finally
            Environment.SetEnvironmentVariable("PATH", strPath)
            Environment.SetEnvironmentVariable("BATCHISP_FLASH", Nothing)
            Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub StatusRefreshClockAndCloseSendsStop()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim frm = StartWithSentinel()
        ' Changed after startup; clicking Label4 must make the form read the status again for
        ' Label5 to change.
        mobjSentinel.Status = &H66

        frm.Label4.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.Label4, {EventArgs.Empty})
        Assert.Equal("Buffer Size: 64" & vbCrLf & "EXT Video Off" & vbCrLf & "Local Video" & vbCrLf & "PAL Standard", frm.Label5.Text)

        ' WaitFor pumps messages until the date label shows today in MM/dd/yyyy.
        Assert.True(WaitFor(Function() frm.lblDate.Text = Now.ToString("MM/dd/yyyy")))
        Assert.Matches("^\d\d:\d\d:\d\d$", frm.lblTime.Text)

        frm.Close()
        ' Polled because the unit may see the closing command only after Close returns; "{zt}"
        ' must be the last command logged.
        Assert.True(WaitFor(Function() mobjSentinel.Banner))
        Assert.Equal("{zt}", mobjSentinel.Log.Last())
    End Sub

    ' No unit: the port opens but nothing answers "{S".
    <Fact>
    Public Sub NoSentinelOnTheLineLeavesEveryFunctionOff()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' No Sentinel is created here, so nothing answers on the line.
        UseFolder()
        mobjLine = SerialLine.Open("COM0")
        Dim frm = ShowForm()

        Assert.Equal("Port not open", frm.lblOverlayStatus.Text)
        Assert.False(frm.btnProgram.Enabled Or frm.btnCompensation.Enabled Or frm.btnSetCompensation.Enabled Or frm.btnZeroPressure.Enabled)
        Assert.Equal("", frm.txtComp.Text)
    End Sub

    ' A device that does not answer "{S" is sent nothing more.
    <Fact>
    Public Sub OtherDeviceOnTheLineGetsNoFurtherCommands()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        UseFolder()
        mobjLine = SerialLine.Open("COM0")
        ' A ConcurrentQueue lets the line's callback add data safely from a thread other than the
        ' test's.
        Dim received As New Concurrent.ConcurrentQueue(Of String)
        mobjLine.Start(Sub(data) received.Enqueue(SerialLine.Ansi.GetString(data)))
        ShowForm()
        ' Gives the form half a second to send anything. Removing every "{S" must then leave no
        ' other text.
        Thread.Sleep(500)

        Assert.Equal("", String.Concat(received).Replace("{S", ""))
    End Sub

    ' A malformed version reply (no "|" fields) is reported and leaves the functions off.
    <Fact>
    Public Sub MalformedVersionReplyIsReportedAndLeavesFunctionsOff()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        UseFolder()
        mobjLine = SerialLine.Open("COM0")
        ' Answers "{S" with a reply that has no "|" fields and answers "{zo}", so startup gets
        ' past the probe and then fails on the reply's format.
        mobjLine.Start(Sub(data)
                           Dim strText = SerialLine.Ansi.GetString(data)
                           If strText.Contains("{S") Then mobjLine.Write("GOB50 Unit" & vbCr)
                           If strText.Contains("{zo}") Then mobjLine.Write("{zoGOB50}")
                       End Sub)
        Dim frm As MainForm
        ' The driver exists before the form is shown, so the error box raised during startup is
        ' closed and its text kept.
        Using driver As New DialogDriver()
            frm = ShowForm()
            Assert.Contains(driver.Messages, Function(m) m.Contains("IndexOutOfRangeException"))
        End Using

        ' The label still shows the raw reply text, while the function buttons stay disabled.
        Assert.Equal("GOB50 Unit", frm.lblOverlayStatus.Text)
        Assert.False(frm.btnProgram.Enabled Or frm.btnCompensation.Enabled Or frm.btnZeroPressure.Enabled)
    End Sub
End Class
