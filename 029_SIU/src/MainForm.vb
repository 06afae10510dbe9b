' A Windows Forms front end that finds a serial-attached overlay device and reads and writes its
' settings through a brace-delimited text command protocol. On load it scans the serial ports,
' opening each at 57600 baud and sending a query until one reply holds the expected identifier;
' that open port stays in mobjPort and all later calls share it. Commands go out through
' SendCommData, which flushes pending input and writes under a lock on the form, and replies come
' back through GetCommData, either after a fixed short pause or in polling loops of up to five
' tries. After detection the date/time format, compensation value and status bits are read, and
' button handlers set the clock, compensation and pressure zero or start an external flashing
' tool. SendDataFrame, ParseDataFrame and CalculateChecksum build and check STX/ETX framed
' messages with a two's-complement 16-bit checksum.
Option Explicit On
Imports System.Text
Imports System.IO.Ports
Imports System.Threading
Imports System.ComponentModel
Imports System.Management
Imports System.Object


Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The one port for the whole form. TestForOverlay and DetectSentinel replace it or set it to
    ''' Nothing, and every other method checks for Nothing or IsOpen before using it. Friend makes
    ''' it reachable from other types in the assembly.
    ''' </summary>
    Friend mobjPort As SerialPort = Nothing

    ''' <summary>
    ''' Filled from the {tq} reply in TestDateTimeFormat and then assigned to a combo SelectedIndex
    ''' by implicit conversion, so it must hold digits only.
    ''' </summary>
    Private mstrDateFormat As String
    Private mstrTimeFormat As String

    ''' <summary>
    ''' Byte cap in GetCommData. Each byte read adds one character, so the length &gt; 40 test stops
    ''' the loop at 41 characters before this limit of 50 is ever passed.
    ''' </summary>
    Private mintBufferTime As Integer = 50
    ''' <summary>
    ''' Holds the second '|' field of the {zo} reply. TestForOverlay compares it with one exact type
    ''' string to decide whether pressure zeroing is enabled.
    ''' </summary>
    Private mstrOverlayType As String = ""
    ''' <summary>
    ''' Set together with the button states in every branch of TestForOverlay.
    ''' </summary>
    Private mbolOverlayDetected As Boolean = False
    ''' <summary>
    ''' Start and end markers for the framed messages built in SendDataFrame and checked in
    ''' ParseDataFrame.
    ''' </summary>
    Private STX As Char = Chr(&H2)
    Private ETX As Char = Chr(&H3)


    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        'Close the port when we close the GUI
        If Not IsNothing(mobjPort) Then
            If mobjPort.IsOpen() Then
                ' The command must go out before Close, because SendCommData returns False without
                ' writing once the port is no longer open.
                SendCommData("{zt}", False)
                mobjPort.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Order matters here: TestForOverlay has to run first, since the later steps do nothing, or
    ''' get empty replies, while mobjPort is Nothing. On success TestForOverlay already runs
    ''' TestCompensation and GetOverlayStatus itself, so both of them run twice during load.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'search for and detect the sentinel box
        TestForOverlay()

        'Test the date time format
        TestDateTimeFormat()

        'get the compensation values
        TestCompensation()

        Try

            ' The numeric text box opens as its own window at (0, 200). Any exception is shown in
            ' a message box and loading carries on.
            Dim objNumTextBox As New NumericTextBox
            objNumTextBox.Show()
            objNumTextBox.Left = 0
            objNumTextBox.Top = 200

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        ' With no port, SendCommData returns no reply, so Label5 shows only "Buffer Size: ".
        GetOverlayStatus()
    End Sub

    ''' <summary>
    ''' Has no As clause, so it returns a boxed True or False that the caller converts to Boolean.
    ''' It resets the port, opens strPortName with fixed settings, sends {S and treats the port as
    ''' the device only when the reply holds "GOB50". An empty name, a failed open or a wrong reply
    ''' returns False, and the port object stays in mobjPort until the next call or TestForOverlay
    ''' releases it.
    ''' </summary>
    Private Function DetectSentinel(ByVal strPortName As String)
        Dim strResponse As String = ""

        'Search in the list of ports specified
        If strPortName.Length > 0 Then

            'Dispose old port object if exists

            If Not mobjPort Is Nothing Then

                ' Dispose and Close each sit in their own Try, so a failure in one still lets the
                ' field be cleared below.
                Try
                    mobjPort.Dispose()        'Dispose close our connection and relase object from memory
                Catch ex As Exception

                End Try

                Try
                    mobjPort.Close()
                Catch ex1 As Exception

                End Try

                mobjPort = Nothing
            End If


            mobjPort = Nothing
            mobjPort = New SerialPort

            'Set port parameters
            With mobjPort
                ' Fixed line settings: 57600 baud, 8 data bits, no parity, one stop bit, with DTR
                ' and RTS raised.
                .BaudRate = 57600
                .DataBits = 8
                ' DiscardNull (False) and ReceivedBytesThreshold (1) keep their defaults: Mono's SerialPort
                ' throws NotImplementedException on setting them.
                .DtrEnable = True
                ' No XOn/XOff: the compensation travels as raw bytes, and a 0x11 or 0x13 among
                ' them would be taken as flow control.
                .Handshake = IO.Ports.Handshake.None
                .Parity = IO.Ports.Parity.None
                .ReadBufferSize = 1024
                ' Matters only for blocking reads. GetCommData reads only while BytesToRead > 0,
                ' so it never waits on this timeout.
                .ReadTimeout = 1500
                ' A write that runs past 2000 ms raises TimeoutException, which SendCommData
                ' handles with one drain-and-retry.
                .WriteTimeout = 2000
                .RtsEnable = True
                .StopBits = IO.Ports.StopBits.One
                ' Maps characters to bytes through the system ANSI code page. SetCompensation
                ' relies on this to send raw float bytes as a string, and TestCompensation relies
                ' on it to read them back.
                .Encoding = Encoding.Default
            End With

            'Pass port name
            mobjPort.PortName = strPortName

            'Open port
            Try
                ' A failed open puts the exception text in the status bar. IsOpen then stays False
                ' and the function returns False.
                mobjPort.Open()
            Catch ex As Exception
                Debug.WriteLine(ex.ToString())
                stsProgress.Text = ex.ToString()
            End Try


            'Check if port can open and talk with the device
            If mobjPort.IsOpen Then
                ' With bolReturnValue True, only what has arrived within about 100 ms is read, so
                ' a slower reply reads as empty and the port counts as not found.
                SendCommData("{S", True, strResponse)

                'Check device response
                If strResponse.Length > 0 And strResponse.Contains("GOB50") Then
                    'The device is a Sentinel
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tries the ports in the order GetPortNames gives and stops at the first detection. On the
    ''' chosen port it queries the identity and version again, enables the device controls and loads
    ''' compensation and status. Each of the three failure branches disables the same set of
    ''' controls and releases the port.
    ''' </summary>
    Private Sub TestForOverlay()
        Dim bolDetected As Boolean
        Dim strResponse As String = ""
        Dim strPort As String = ""
        Dim strOverlayVersion() As String

        bolDetected = False
        Label3.Text = "Info: Testing for overlay..."
        stsProgress.Text = "Testing for overlay..."

        Try
            'Search all available ports
            For Each sPort As String In IO.Ports.SerialPort.GetPortNames()
                'Get the number of the Com port
                strPort = "COM" & Val(sPort.Substring(3))

                'Try to detect the Sentinel in this port
                bolDetected = DetectSentinel(strPort)
                ' The status text names the port just tried, because it is set after
                ' DetectSentinel returns.
                stsProgress.Text = "Testing [" & strPort & "] for overlay..."
                'If a Sentinel is detected, then stop
                If bolDetected Then Exit For
            Next

            ' bolDetected holds the result for the last port tried. False means no port answered,
            ' yet mobjPort may still hold that last port.
            If bolDetected Then
                If Not IsNothing(mobjPort) Then
                    If mobjPort.IsOpen Then
                        SendCommData("{S", True, strResponse)
                        If strResponse.Length > 0 And strResponse.Contains("GOB50") Then
                            ' Drops the last character of the identity reply before showing it.
                            lblOverlayStatus.Text = strResponse.Substring(0, strResponse.Length - 1)
                            'Stop banner
                            SendCommData("{zs}")
                            '{zs}  Stop banner
                            '{zo}GOB50|1.2f|1.00|030329|10:52
                            SendCommData("{zo}", True, strResponse)

                            ' With the commented sample reply, removing "{zo" and the final
                            ' character and splitting on '|' gives "}GOB50", "1.2f", "1.00",
                            ' "030329", "10:5", so index 1 is "1.2f" and index 2 is "1.00".
                            If strResponse.Length > 0 AndAlso strResponse.Contains("{zo") Then
                                strResponse = strResponse.Replace("{zo", "")
                                strResponse = strResponse.Substring(0, strResponse.Length - 1)
                                strOverlayVersion = strResponse.Split("|")

                                ' This line sits outside the inner Try, so a reply without '|'
                                ' throws into the outer Catch before any control below is enabled.
                                mstrOverlayType = strOverlayVersion(1)

                                'Just a double check 
                                Try

                                    Label3.Text = "Info: " & strOverlayVersion(1) & " [v." & strOverlayVersion(2) & "]"
                                    stsProgress.Text = strOverlayVersion(1) & " [v." & strOverlayVersion(2) & "] Detected on: " & strPort

                                Catch ex As Exception
                                    Label3.Text = "Info: Overlay Version Failed"
                                    stsProgress.Text = "Overlay Version Failed"
                                End Try

                            End If

                            ' The controls are enabled whenever the {S reply matched, even if the
                            ' {zo} reply was empty or lacked "{zo".
                            btnProgram.Enabled = True
                            mbolOverlayDetected = True
                            cboDateFormat.Enabled = True
                            cboTimeFormat.Enabled = True
                            btnCompensation.Enabled = True
                            btnSetCompensation.Enabled = True
                            RunCompensationWizardToolStripMenuItem.Enabled = True
                            ' Only this exact type string enables the zero-pressure button.
                            If mstrOverlayType = "Deluxe Pii" Then btnZeroPressure.Enabled = True

                            ' Runs now that the port is open, so the compensation box and status
                            ' label show the values of the newly found device.
                            TestCompensation()
                            GetOverlayStatus()
                        Else
                            ' The device answered during the scan but not on the repeat query. The
                            ' port is released here so later Nothing checks skip all I/O.
                            btnProgram.Enabled = False
                            mbolOverlayDetected = False
                            cboDateFormat.Enabled = False
                            cboTimeFormat.Enabled = False
                            btnCompensation.Enabled = False
                            btnSetCompensation.Enabled = False
                            btnZeroPressure.Enabled = False
                            RunCompensationWizardToolStripMenuItem.Enabled = False
                            lblOverlayStatus.Text = "Not Found"
                            stsProgress.Text = "Overlay not detected"
                            Label3.Text = "Info: "
                            mobjPort.Dispose()
                            mobjPort.Close()
                            mobjPort = Nothing
                        End If
                    Else
                        ' The port closed between detection and the repeat query.
                        btnProgram.Enabled = False
                        mbolOverlayDetected = False
                        cboDateFormat.Enabled = False
                        cboTimeFormat.Enabled = False
                        btnCompensation.Enabled = False
                        btnSetCompensation.Enabled = False
                        btnZeroPressure.Enabled = False
                        RunCompensationWizardToolStripMenuItem.Enabled = False
                        lblOverlayStatus.Text = "Not Found"
                        stsProgress.Text = "Overlay not detected"
                        Label3.Text = "Info: "
                        mobjPort.Dispose()
                        mobjPort.Close()
                        mobjPort = Nothing
                    End If
                End If
            Else

                ' No port answered. The port from the last attempt may still be open, so it is
                ' closed and released here.
                btnProgram.Enabled = False
                mbolOverlayDetected = False
                cboDateFormat.Enabled = False
                cboTimeFormat.Enabled = False
                btnCompensation.Enabled = False
                btnSetCompensation.Enabled = False
                btnZeroPressure.Enabled = False
                RunCompensationWizardToolStripMenuItem.Enabled = False
                lblOverlayStatus.Text = "Port not open"
                stsProgress.Text = "Port not open"
                Label3.Text = "Info: "
                If Not IsNothing(mobjPort) Then
                    mobjPort.Close()
                    mobjPort.Dispose()
                    mobjPort = Nothing
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sends {tq}, then polls up to five times at 500 ms intervals, at most about 2.5 s. DoEvents
    ''' keeps the window painting during the wait.
    ''' </summary>
    Private Sub TestDateTimeFormat()
        Dim strData() As String
        Dim strResponse As String = ""
        Dim intCnt As Integer = 0

        Try

            If Not IsNothing(mobjPort) Then
                SendCommData("{tq}")

                strResponse = ""
                For intCnt = 5 To 1 Step -1
                    Application.DoEvents()
                    Thread.Sleep(500)
                    strResponse = GetCommData()
                    If strResponse.Length > 0 Then Exit For
                Next

                If strResponse.Length > 0 Then
                    ' A reply such as "{tqd1t0}" becomes "1t0" and splits on 't' into "1" and "0",
                    ' which become the date and time combo indexes.
                    strResponse = strResponse.Replace("{tqd", "")
                    strResponse = strResponse.Replace("}", "")
                    strData = strResponse.Split("t")
                    mstrDateFormat = strData(0)
                    mstrTimeFormat = strData(1)
                End If

                ' This runs even when no reply came. The fields then keep their previous text, and
                ' on the first run an unset string converts to index 0. A value outside the
                ' combo's range throws and is shown by the Catch.
                cboDateFormat.SelectedIndex = mstrDateFormat
                cboTimeFormat.SelectedIndex = mstrTimeFormat

            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True once the write has been issued, whatever the reply. It returns False when there
    ''' is no port, the port is closed or the write fails. Any reply is read after the lock is
    ''' released, with a fixed 100 ms wait, into the ByRef strReturnValue.
    ''' </summary>
    Friend Function SendCommData(ByVal Data As String, Optional ByVal bolReturnValue As Boolean = False, Optional ByRef strReturnValue As String = "") As Boolean
        Dim strResponse As String
        Dim bolSuccessful As Boolean = False

        Try
            If Not IsNothing(mobjPort) Then

                If mobjPort.IsOpen Then
                    'Send Serial data.
                    SyncLock Me
                        'Flush the port before writing
                        Do While mobjPort.BytesToRead > 0
                            ' Leftover input from earlier replies is drained before writing, so
                            ' the read that follows sees only the answer to this command.
                            mobjPort.BaseStream.Flush()
                            mobjPort.ReadExisting()
                        Loop

                        Try
                            'Write the text to the port
                            mobjPort.Write(Data)

                        Catch exTimeout As TimeoutException
                            ' On a write timeout, both buffers are cleared and the write is tried
                            ' once more. A second failure here is not caught by this Try's
                            ' handlers; it reaches the outer Catch, which returns False.
                            mobjPort.BaseStream.Flush()
                            Do While mobjPort.BytesToRead > 0
                                strResponse = mobjPort.ReadExisting()
                                mobjPort.DiscardInBuffer()
                                mobjPort.DiscardOutBuffer()
                            Loop

                            'Try to write again
                            mobjPort.Write(Data)

                        Catch ex As Exception
                            Debug.WriteLine(ex.ToString())
                            Return False
                        End Try
                    End SyncLock
                    If bolReturnValue Then
                        ' The 100 ms pause and DoEvents run outside the SyncLock, so the lock
                        ' covers only the flush and the write.
                        Thread.Sleep(100)
                        Application.DoEvents()
                        GetCommData(strReturnValue)
                    End If
                    bolSuccessful = True
                End If
            End If

            Return bolSuccessful
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Reads only bytes already in the driver buffer and never waits, so it returns "" when nothing
    ''' has arrived yet. RawData gets the text as read, while the return value has null characters
    ''' removed.
    ''' </summary>
    Private Function GetCommData(Optional ByRef RawData As String = "", Optional ByVal bolDelay As Boolean = True) As String
        Dim strReading As String = ""
        Dim intBytesRead As Integer = 0

        Try
            If Not IsNothing(mobjPort) Then
                If mobjPort.IsOpen Then

                    'Accumulate characters until the limit is reached
                    intBytesRead = 0
                    Do While mobjPort.BytesToRead > 0
                        ' Chr maps bytes 128–255 through the ANSI code page, which matches the
                        ' port's Default encoding.
                        strReading = strReading & Chr(mobjPort.ReadByte())
                        intBytesRead += 1

                        ' Or evaluates both tests. Bytes beyond 41 stay in the buffer until the
                        ' next SendCommData flush discards them.
                        If intBytesRead > mintBufferTime Or strReading.Length > 40 Then Exit Do
                    Loop

                    RawData = strReading

                    strReading = strReading.Replace(vbNullChar, "")
                End If
            End If

            Return strReading

        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
            Return ""

        End Try


    End Function

    Private Sub btnRetestOverlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetestOverlay.Click
        'rerun the test and return data if box responds
        TestForOverlay()
    End Sub

    ''' <summary>
    ''' Shows the local clock as month/day/year and hour:minute:second, each part zero-padded by
    ''' fncFormatNumber.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim strMonth As String
        Dim strDay As String
        Dim strYear As String
        Dim strHour As String
        Dim strMinute As String
        Dim strSecond As String

        strDay = fncFormatNumber(Now.Day)
        strMonth = fncFormatNumber(Now.Month)
        strYear = fncFormatNumber(Now.Year)

        strHour = fncFormatNumber(Now.Hour)
        strMinute = fncFormatNumber(Now.Minute)
        strSecond = fncFormatNumber(Now.Second)

        lblDate.Text = strMonth & "/" & strDay & "/" & strYear
        lblTime.Text = strHour & ":" & strMinute & ":" & strSecond

    End Sub

    Private Function fncFormatNumber(ByVal strNumber As String) As String

        ' The String is compared numerically with 10, so "5" becomes "05", while two-digit values
        ' and four-digit years are returned unchanged.
        If strNumber < 10 Then strNumber = "0" & strNumber

        Return strNumber
    End Function

    Private Sub btnProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProgram.Click
        Dim strTime As String
        Dim strMonth As String
        Dim strDay As String
        Dim strYear As String
        Dim strHour As String
        Dim strMinute As String
        Dim strSecond As String
        Dim strTX As String = ""
        Dim strRX As String = ""
        Dim intTry As Integer = 0
        Dim strProgramStatus As String = ""

        ' Both formats are required, because their indexes are encoded into the commands below.
        If cboTimeFormat.Text.Length = 0 Or cboDateFormat.Text.Length = 0 Then
            MsgBox("Please select both a date and time format.")
            Exit Sub
        End If

        'Send the date format
        strTX = "{tf" & (cboDateFormat.SelectedIndex.ToString + 1) & "}"
        SendCommData(strTX)

        'Set the date 
        strDay = fncFormatNumber(Now.Day)
        strMonth = fncFormatNumber(Now.Month)
        ' Keeps the last two digits of the four-digit year.
        strYear = fncFormatNumber(Now.Year).Substring(2)


        strHour = fncFormatNumber(Now.Hour)
        strMinute = fncFormatNumber(Now.Minute)
        strSecond = fncFormatNumber(Now.Second)

        ' The date goes out as six digits in day, month, year order, two digits each.
        strTX = "{td" & strDay & strMonth & strYear & "}"
        SendCommData(strTX)

        strRX = ""
        ' Up to five polls 500 ms apart. A reply counts only if it equals "{tdt}" exactly, so
        ' extra or partial characters read as "not set".
        For intTry = 5 To 1 Step -1
            Application.DoEvents()
            Thread.Sleep(500)
            strRX = GetCommData()
            If strRX.Length > 0 Then Exit For
        Next

        strProgramStatus = ""
        If strRX = "{tdt}" Then
            strProgramStatus = "Date set, "
        Else
            strProgramStatus = "Date not set, "
        End If

        ' Combo index 0 means 12-hour mode and any other index means 24-hour mode. The mode is
        ' appended after the six HHMMSS digits.
        If cboTimeFormat.SelectedIndex = 0 Then
            strTime = "12"
        Else
            strTime = "24"
        End If

        'Set the time
        strTX = "{tt" & strHour & strMinute & strSecond & strTime & "}"
        SendCommData(strTX)

        For intTry = 5 To 1 Step -1
            Application.DoEvents()
            Thread.Sleep(500)
            strRX = GetCommData()
            If strRX.Length > 0 Then Exit For
        Next

        If strRX = "{ttt}" Then
            strProgramStatus &= "Time set"
        Else
            strProgramStatus &= "Time not set"
        End If

        ' The status bar reports both results together, for example "Date set, Time not set".
        stsProgress.Text = strProgramStatus

    End Sub

    Private Sub btnCompensation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCompensation.Click
        TestCompensation()
        ' This text is shown even when no port is open and nothing was read.
        stsProgress.Text = "Compensation value acquired from overlay"

    End Sub

    ''' <summary>
    ''' Selects the lateral or main channel, requests the value with {cg}, and turns the four
    ''' characters after "{c" into a Single. The bytes are reversed before BitConverter.ToSingle, so
    ''' on a little-endian machine the reply carries the most significant byte first. It returns 0
    ''' when there is no port or no matching reply, and also after an exception, because execution
    ''' falls off the end of the function.
    ''' </summary>
    Friend Function TestCompensation() As Single
        Dim strResponse As String
        Dim bytValue() As Byte
        Dim sngValue As Single = 0

        Try
            If Not IsNothing(mobjPort) Then
                If chkLateral.Checked = True Then
                    SendCommData("}ml}")
                Else
                    SendCommData("}mm}")

                End If

                strResponse = ""
                SendCommData("{cg}", True, strResponse)

                If strResponse.Contains("{c") And strResponse.Contains("}") Then
                    ' Needs at least four characters after "{c", otherwise Substring throws into
                    ' the Catch. Under the ANSI encoding each character yields one byte.
                    bytValue = System.Text.Encoding.Default.GetBytes(strResponse.Substring(strResponse.IndexOf("{c") + 2, 4))
                    Array.Reverse(bytValue)
                    sngValue = BitConverter.ToSingle(bytValue, 0)
                    txtComp.Text = sngValue.ToString("0.00000000000")
                End If
            End If

            Return sngValue
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' An Optional Single defaulting to Nothing is 0, so passing 0 cannot be told apart from
    ''' passing nothing and both fall back to txtComp.Text. That text is read before
    ''' TestCompensation runs, which matters because TestCompensation overwrites the box with the
    ''' device value.
    ''' </summary>
    Friend Sub SetCompensation(Optional ByVal sngCompensation As Single = Nothing)
        Dim strCompensation As String
        Dim bytValue() As Byte

        If sngCompensation = Nothing Then sngCompensation = txtComp.Text

        ' TestCompensation also reselects the channel and refreshes txtComp, so the box shows the
        ' device value before any write.
        If sngCompensation <> TestCompensation() Then

            ' Reversed to most-significant byte first, the same order TestCompensation reads.
            ' Under the Default encoding the four bytes turn into four characters.
            bytValue = System.BitConverter.GetBytes(Single.Parse(sngCompensation))
            Array.Reverse(bytValue)

            If chkLateral.Checked = True Then
                SendCommData("}ml}")
            Else
                SendCommData("}mm}")

            End If

            strCompensation = "{cs" & System.Text.ASCIIEncoding.Default.GetString(bytValue) & "}"
            SendCommData(strCompensation)
            ' The 500 ms pause comes before the read-back at the end, which shows what the device
            ' now holds.
            Thread.Sleep(500)
            stsProgress.Text = "Compensation set"
        Else
            stsProgress.Text = "Compensation value has not changed"
        End If
        TestCompensation()
        txtComp.ReadOnly = True
    End Sub

    Private Sub btnZeroPressure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZeroPressure.Click

        Dim strResponse As String = ""
        Dim intCounter As Integer = 0

        ' Five polls 100 ms apart, about 0.5 s in all. Only an exact "{pzt}" counts as success.
        SendCommData("{pz}")

        strResponse = ""
        For intCounter = 5 To 1 Step -1
            Application.DoEvents()
            Thread.Sleep(100)
            strResponse = GetCommData()
            If strResponse.Length > 0 Then Exit For
        Next

        If strResponse = "{pzt}" Then
            stsProgress.Text = "Pressure has been zeroed"
        Else
            stsProgress.Text = "Pressure did not zero"
        End If
    End Sub

    Private Sub btnSetCompensation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetCompensation.Click, RunCompensationWizardToolStripMenuItem.Click
        Dim objCompWizard As CompensationWizardForm
        Dim strResponse As String = ""

        'Check if overlay is in manual mode
        SendCommData("{zm}", True, strResponse)
        ' Only an exact "{zm1}" blocks the wizard, so an empty or late reply lets it open.
        If strResponse = "{zm1}" Then
            'overlay is in manual mode force operator to get out of manual mode before proceeding.
            MsgBox("Please make sure the overlay is not in manual mode before proceeding.")
            Exit Sub
        End If

        'Select the lateral or main measurement
        If chkLateral.Checked = True Then
            SendCommData("}ml}")
        Else
            SendCommData("}mm}")

        End If

        'Create the wizard dialog
        objCompWizard = New CompensationWizardForm()

        'Pass reference of parent object
        objCompWizard.MainForm = Me
        ' The wizard gets this form through its MainForm property and is shown modally, so this
        ' handler waits until the wizard closes.
        objCompWizard.Icon = Me.Icon
        objCompWizard.Text = "Sentinel Distance Calibration Utility"


        'Finally, show the dialog
        objCompWizard.ShowDialog()

    End Sub

    ''' <summary>
    ''' Toggles the box between read-only and editable. When it is editable and the value differs
    ''' from the device, a confirmation triggers the write. Text that cannot be parsed throws, the
    ''' Catch swallows it, and the box simply returns to read-only.
    ''' </summary>
    Private Sub txtComp_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComp.DoubleClick
        'set the compensation

        'check if the overlay is connected
        If btnCompensation.Enabled = False Then Exit Sub

        'if editable
        If txtComp.ReadOnly = False Then
            Try
                Dim strEdited As String = txtComp.Text
                If Single.Parse(strEdited) <> TestCompensation() Then
                    If MsgBox("Would you like to set the compensation?", MsgBoxStyle.YesNo, "Set Compensation") = MsgBoxResult.Yes Then
                        'set the compensation
                        txtComp.Text = strEdited
                        ' The write goes through Button1's handler, which writes only numeric text
                        ' and then hides Button1.
                        Button1_Click(sender, e)
                        txtComp.SelectionLength = 0
                        Exit Sub
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        txtComp.ReadOnly = Not txtComp.ReadOnly
        ' Button1 is visible exactly while the box is editable.
        Button1.Visible = Not txtComp.ReadOnly

        If txtComp.ReadOnly Then txtComp.SelectionLength = 0

    End Sub

    ''' <summary>
    ''' This runs only on Button1.Click and writes only when the text is numeric.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        'value has changed so update the sentinel
        If IsNumeric(txtComp.Text) Then
            ' No argument is passed, so SetCompensation reads the value from txtComp.Text.
            SetCompensation()
            txtComp.ReadOnly = True
            Button1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Checks that the chosen file can be opened, then runs an external programming tool with fixed
    ''' device and USB arguments. Success or failure is judged only by whether the tool's output
    ''' contains "FAIL".
    ''' </summary>
    Private Sub UpdateFirmwareToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateFirmwareToolStripMenuItem.Click
        Dim FindFile As New OpenFileDialog

        'Invoke file dialog
        FindFile.Title = "Find Sentinel Firmware"
        FindFile.Filter = "Sentinel Firware Files (*.ELF)|*.elf|All files (*.*)|*.*"
        FindFile.FilterIndex = 1
        FindFile.RestoreDirectory = True

        'Check if a file was chosen
        If FindFile.ShowDialog = DialogResult.OK Then
            Try
                'Verfy if we can open the file
                Using objStream As IO.Stream = FindFile.OpenFile()
                    Debug.WriteLine(objStream.ToString)
                End Using
                If FindFile.FileName.ToString IsNot Nothing Then

                    Dim myProcess As New Process()
                    Dim output As String = ""

                    'Define the process options
                    myProcess.StartInfo.FileName = "batchisp"
                    myProcess.StartInfo.Arguments = " -device at32uc3a1256 -hardware usb -operation erase f memory flash blankcheck loadbuffer """ & FindFile.FileName.ToString & """ program verify start reset 0"
                    myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    ' Only this last WindowStyle assignment takes effect.
                    myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                    myProcess.StartInfo.RedirectStandardOutput = True
                    myProcess.StartInfo.UseShellExecute = False

                    'Start the process
                    myProcess.Start()

                    'Wait until process has finished
                    output = myProcess.StandardOutput.ReadToEnd
                    ' Standard output is read to the end before WaitForExit, so the child cannot
                    ' block on a full output pipe while this thread waits.
                    myProcess.WaitForExit()
                    myProcess.Close()

                    'Evalutate results
                    Debug.WriteLine(output)
                    If output.Contains("FAIL") Then
                        If output.Contains("Could not open USB device.") Then
                            System.Windows.Forms.MessageBox.Show("Please make sure Sentinel is plugged in at the 'Programming Port' and cycle the power")
                        Else
                            System.Windows.Forms.MessageBox.Show("The Sentinel cannot be prorammed at this time.")
                        End If
                    Else
                        System.Windows.Forms.MessageBox.Show("The Sentinel has been programmed. Turn off the unit, remove the USB cable from the 'Programming Port' and turn the power back on")
                    End If
                End If
            Catch Ex As Exception
                'Handle the unfortunately common case where the file handle cannot be created
                System.Windows.Forms.MessageBox.Show("Cannot read file from disk. Original error: " & Ex.Message)
            Finally
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Builds STX, command, one length character, the data, the two checksum bytes high byte first,
    ''' then ETX. For data "AB" the sum is 131 (&amp;H83), the checksum is &amp;HFF7D, and the frame
    ''' ends in Chr(&amp;HFF), Chr(&amp;H7D), ETX. Always returns 0.
    ''' </summary>
    Private Function SendDataFrame(ByVal strCommand As String, ByVal strData As String)
        Dim strResponse As String = ""
        Dim strTX As String = ""
        Dim bytChecksum() As Byte
        Dim bytChkVal As Byte

        bytChecksum = CalculateChecksum(strData)
        Array.Reverse(bytChecksum)

        strTX = STX
        strTX &= strCommand
        strTX &= Chr(strData.Length)
        strTX &= strData
        For Each bytChkVal In bytChecksum
            strTX &= Chr(bytChkVal)
        Next
        strTX &= ETX

        SendCommData(strTX, True, strResponse)

        'check the response for validity
        ParseDataFrame(strResponse)

        Return 0
    End Function

    ''' <summary>
    ''' Expects STX at index 0, the command at 1–2, a length character at 4, data from 5, and two
    ''' checksum characters (high byte first) just before ETX. It returns 1 only when checksum plus
    ''' data sum equals &amp;H10000, as with 65405 + 131. An empty string throws from the first
    ''' Substring.
    ''' </summary>
    Private Function ParseDataFrame(ByVal strDataFrame As String)
        Dim strCommand As String
        Dim strData As String
        Dim bytLength As Byte
        Dim uintFrameChecksum As UInt32
        Dim uintDataSum As UInt32
        Dim uintDataChecksum As UInt32

        If (strDataFrame.Substring(0, 1) = STX) And (strDataFrame.Substring(strDataFrame.Length - 1, 1) = ETX) Then
            strCommand = "'"
            strData = ""
            bytLength = 0
            uintFrameChecksum = 0
            uintDataSum = 0
            uintDataChecksum = 0

            strCommand = strDataFrame.Substring(1, 2)
            Try
                ' A failed read leaves the length at 0, so the data is taken as empty.
                bytLength = AscW(strDataFrame.Substring(4, 1))
            Catch ex As Exception

            End Try

            strData = strDataFrame.Substring(5, bytLength)

            uintFrameChecksum = Asc(strDataFrame.Substring(strDataFrame.Length - 3, 1)) * 256
            uintFrameChecksum += Asc(strDataFrame.Substring(strDataFrame.Length - 2, 1))

            For Each item As Char In strData
                Try
                    uintDataSum += Asc(item)
                Catch ex As Exception

                End Try
            Next

            Try
                uintDataChecksum = uintFrameChecksum + uintDataSum
            Catch ex As Exception
                Debug.WriteLine(ex.ToString)
            End Try

            If uintDataChecksum = &H10000 Then
                Return 1
            End If

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Sums the character codes into a UInt16, then negates it (Not, plus 1) to form the two's
    ''' complement, and returns its bytes in machine order. Each add is checked, so a character that
    ''' would push the sum past 65535 throws, is caught and skipped.
    ''' </summary>
    Private Function CalculateChecksum(ByRef strData As String)
        Dim sint16Checksum As UInt16 = 0
        Dim bytChecksum() As Byte

        For Each chrValue As Char In strData
            Try
                sint16Checksum = sint16Checksum + Asc(chrValue)
            Catch ex As Exception

            End Try
        Next

        sint16Checksum = Not sint16Checksum
        ' For empty or zero-sum data, Not gives &HFFFF, and this checked add overflows UInt16 and
        ' throws to the caller.
        sint16Checksum += 1

        bytChecksum = BitConverter.GetBytes(sint16Checksum)

        Return bytChecksum

    End Function

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click
        GetOverlayStatus()
    End Sub

    ''' <summary>
    ''' Sends {za}, strips the "BOB STATUS: " prefix and decodes the bits of the first remaining
    ''' character. A code of &amp;H25 gives low nibble 5, so buffer size 32; bit &amp;H20 is set
    ''' (Local Video), while bits &amp;H10 and &amp;H40 are clear (EXT Video Off, NTSC Standard).
    ''' </summary>
    Private Sub GetOverlayStatus()
        Dim strResponse As String

        Try
            strResponse = ""
            SendCommData("{za}", True, strResponse)

            strResponse = strResponse.Replace("BOB STATUS: ", "")

            Label5.Text = "Buffer Size: "
            If strResponse.Length > 0 Then
                Label5.Text = "Buffer Size: " & (2 ^ (Asc(strResponse) And &HF)).ToString

                If (Asc(strResponse) And &H10) <> 0 Then
                    Label5.Text &= vbCrLf & "EXT Video On"
                Else
                    Label5.Text &= vbCrLf & "EXT Video Off"
                End If

                If (Asc(strResponse) And &H20) <> 0 Then
                    Label5.Text &= vbCrLf & "Local Video"
                Else
                    Label5.Text &= vbCrLf & "Overlay Mode"
                End If

                If (Asc(strResponse) And &H40) <> 0 Then
                    Label5.Text &= vbCrLf & "PAL Standard"
                Else
                    Label5.Text &= vbCrLf & "NTSC Standard"
                End If

            End If


        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub
End Class
