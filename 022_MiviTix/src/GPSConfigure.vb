''' <summary>
''' Dialog that edits the settings of gobjPTGPS. Option and decimal changes are applied to it at
''' once, and the port name is applied on OK.
''' </summary>
Friend Class GPSConfigure

#Region "Declarations"

    ''' <summary>Performs an Invoke operation for update the display after a NMEA data stream was received.</summary>
    ''' <param name="text">Data to be inserted into the NMEA Data Stream.</param>
    ''' <remarks></remarks>
    Private Delegate Sub InsertNewNMEASentenceCallback(ByVal text As String)

    ''' <summary>
    ''' Set by SentenceReceived and read by TestPortForGPSDevice after the search loop.
    ''' </summary>
    Private mbolGPSFound As Boolean         ' Was a GPS device found?
    ''' <summary>
    ''' Set only by Timer1_Tick and ends the search loop.
    ''' </summary>
    Private mbolTimeout As Boolean          ' Did the test timeout?
    ''' <summary>
    ''' Set by the CommPortError handler and cleared at the start of each test.
    ''' </summary>
    Private mstrErrDescription As String    ' Description of an Error

    ''' <summary>Required. Class that will interface with the GPS device.</summary>
    Public WithEvents gobjPTGPS As GPSDevice

#End Region

#Region "Control Events"

    ''' <summary>Setup the control to a valid initial state.</summary>
    Private Sub GPSConfigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '   Set to last Location
        Me.Location = My.Settings.ConfigureFormLocation

        Try

            '   Set default values for controls
            Select Case gobjPTGPS.DirectionalUnits
                ' Setting Checked raises CheckedChanged, which writes the same value back to
                ' gobjPTGPS. An unmatched value leaves every option unchecked.
                Case GPSDevice.Directional_Units.duNSEW
                    optDirectionalUnitsNSEW.Checked = True
                Case GPSDevice.Directional_Units.duPlusMinus
                    optDirectionalUnitsPlusMinus.Checked = True
            End Select

            Select Case gobjPTGPS.AngularUnits
                Case GPSDevice.Angular_Units.auDDMM_MMMMM
                    optAngularUnitsDM.Checked = True
                Case GPSDevice.Angular_Units.auDecimalDegrees
                    optAngularUnitsDD.Checked = True
                Case GPSDevice.Angular_Units.auDMS
                    optAngularUnitsDMS.Checked = True
            End Select

            Select Case gobjPTGPS.LinearUnits
                Case GPSDevice.Linear_Units.luFeet
                    optAltitudeUnitsFeet.Checked = True
                Case GPSDevice.Linear_Units.luMeters
                    optAltitudeUnitsMeters.Checked = True
            End Select

            With txtDecimals
                .TextAlign = HorizontalAlignment.Center
                ' Setting Text raises TextChanged, which writes the value straight back to
                ' DecimalPlaces.
                .Text = gobjPTGPS.DecimalPlaces
                ' Allowed range is 0 to 9 decimal places.
                .Max = 9
                .Min = 0
                .EnforceRange = True
            End With

            With txtDataStream
                .BackColor = System.Drawing.Color.Black
                .ForeColor = System.Drawing.Color.LimeGreen
                ' This replaces the Courier New font set in the designer.
                .Font = New System.Drawing.Font("Lucida Console", 9)
                .ReadOnly = True
            End With

            With cmdTestConnection
                ' The caption must match the port state, because cmdTestConnection_Click uses the
                ' caption to decide whether to open or close.
                If gobjPTGPS.IsOpen Then
                    .Text = "&Close Connection"
                Else
                    .Text = "&Test Connection"
                End If
            End With

            pnlStatus.Text = ""


            ' Grab available COM Ports
            Try
                ' Clear out any Items in the Listbox control
                cboCOMPorts.Items.Clear()

                Dim str As String

                For Each str In IO.Ports.SerialPort.GetPortNames()
                    cboCOMPorts.Items.Add(str)
                Next

                ' Try to set the text of this form's combobox to the current COMPort of our PTGPS class
                Try
                    ' Failures are ignored so a stored port name that can't be applied does not
                    ' stop the dialog from loading.
                    cboCOMPorts.Text = gobjPTGPS.COMPortName
                Catch ex As Exception
                    '   Do nothing
                End Try

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Fill COM Port List")
            End Try

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>Stores the last Form Location so that it will open to this location the next time the form is opened.</summary>
    ''' <remarks>It is required that you have a Setting in your Settings file called <c>ConfigureFormLocation</c>, of type <c>.NET.System.Point</c></remarks>
    Private Sub GPSConfigure_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        '   Remember Last Location 
        If Me.WindowState = FormWindowState.Normal Then
            ' The position is only saved when the window is Normal, because Location is not the
            ' restore position when minimized or maximized.
            My.Settings.ConfigureFormLocation = Me.Location
            My.Settings.Save()
        End If

        ' The test connection is not left open after the dialog ends.
        If gobjPTGPS.IsOpen Then
            gobjPTGPS.COMPortClose()
        End If

    End Sub

    ''' <summary>OK_Button_Click</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Closes the form and saves the COM Port selected.</remarks>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The result is set before Close, so the caller sees OK even when the save or the port
        ' close below throws.
        Me.DialogResult = Windows.Forms.DialogResult.OK

        '   If the user selected a COMPort
        If cboCOMPorts.Text.Length > 0 Then
            '   Save to config file
            My.Settings.COMPortName = cboCOMPorts.Text
            ' When no port is selected, the stored setting and the port name on gobjPTGPS are left
            ' unchanged.
            My.Settings.Save()

            '   Assign to PTGPS object
            gobjPTGPS.COMPortName = cboCOMPorts.Text
        End If

        ' The test connection is not left open after the dialog ends.
        If gobjPTGPS.IsOpen Then
            gobjPTGPS.COMPortClose()
        End If

        Me.Close()

    End Sub

    ''' <summary>TestConnection_Click</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Opens the connection and searches for a GPS device on the selected COM Port.</remarks>
    Private Sub cmdTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestConnection.Click

        'To test the connection, open the serial port connection
        mbolGPSFound = False
        mstrErrDescription = ""

        Try
            With gobjPTGPS
                ' The button caption also holds state. If the port is already open, or the caption
                ' says Close, this click closes instead of testing.
                If Not gobjPTGPS.IsOpen And Not cmdTestConnection.Text = "&Close Connection" Then

                    cmdTestConnection.Text = "&Close Connection"
                    pnlStatus.Image = imlGPSConfig.Images("SEARCH")

                    Dim strComPort As String

                    strComPort = cboCOMPorts.Text

                    '   Try to locate the GPS device
                    If Not TestPortForGPSDevice(strComPort) Then
                        ' mstrErrDescription is filled by the CommPortError handler while the test
                        ' runs and was cleared at the start of this click.
                        If mstrErrDescription = "" Then
                            pnlStatus.Text = "GPS Device Not Found."
                        Else
                            pnlStatus.Text = mstrErrDescription
                        End If

                        .COMPortClose()

                        pnlStatus.Image = imlGPSConfig.Images("EXCLAM")

                        cmdTestConnection.Text = "&Test Connection"
                    Else
                        pnlStatus.Text = "GPS Device Found on " & strComPort

                        pnlStatus.Image = imlGPSConfig.Images("GPS")
                    End If
                Else
                    .COMPortClose()

                    cmdTestConnection.Text = "&Test Connection"

                    pnlStatus.Text = "Connection Closed."
                    pnlStatus.Image = Nothing
                End If
            End With
        Catch ex As Exception
            pnlStatus.Text = ex.Message

            pnlStatus.Image = imlGPSConfig.Images("EXCLAM")

            ' The port is closed on any failure, so the next click starts a fresh test.
            gobjPTGPS.COMPortClose()
            cmdTestConnection.Text = "&Test Connection"
        End Try
    End Sub

    ''' <summary>Shows the New COMPort Configuration properties dialog.</summary>
    Private Sub cmdConfigureComm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfigureComm.Click

        ' Forms shown with ShowDialog are not disposed when they close, so the Finally block
        ' disposes it.
        Dim sNetFrmCommPortConfigure As ConfigureComm = Nothing

        Try

            sNetFrmCommPortConfigure = New ConfigureComm()

            If sNetFrmCommPortConfigure.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            End If

        Catch ex As Exception
            MessageBox.Show(("Error in showing ComPort Configuration window." & ControlChars.CrLf) + ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If Not sNetFrmCommPortConfigure Is Nothing Then
                sNetFrmCommPortConfigure.Dispose()
            End If
            sNetFrmCommPortConfigure = Nothing

        End Try
    End Sub

#End Region

#Region "GPSDevice Class Events"

    ''' <summary>GPSDevice.CommPortError Event trapped.</summary>
    ''' <param name="strDescription">Description of the error</param>
    Private Sub gobjPTGPS_CommPortError(ByVal strDescription As String) Handles gobjPTGPS.CommPortError

        mstrErrDescription = strDescription

    End Sub

    ''' <summary>GPSDevice.CoordinatesChanged Event trapped.</summary>
    Private Sub gobjPTGPS_CoordinatesChanged(ByVal Latitude As String, ByVal Longitude As String, ByVal Elevation As String, ByVal SatFix As Boolean) Handles gobjPTGPS.CoordinatesChanged

        ' During a test this replaces the "Looking for" status text until the test result is
        ' shown.
        pnlStatus.Text = "Latitude: " & Latitude & " | Longitude: " & Longitude

    End Sub

    ''' <summary>GPSDevice.SentenceReceived Event trapped.</summary>
    ''' <param name="strCommData">NMEA Sentence that has been received.</param>
    Private Sub gobjPTGPS_SentenceReceived(ByVal strCommData As String) Handles gobjPTGPS.SentenceReceived

        ' Any received sentence counts as finding a device. The flag is cleared at each test and
        ' read when the search loop ends.
        mbolGPSFound = True     '   Setting this equal to TRUE can be used to determine if a GPS was found on the port.

        If txtDataStream.InvokeRequired Then

            '   Do an Invoke to push the Data String into the NMEA Data Stream window.
            ' Invoke blocks the caller until the UI thread has inserted the sentence.
            Me.Invoke(New InsertNewNMEASentenceCallback(AddressOf InsertNewNMEASentence), New Object() {strCommData})

        Else

            InsertNewNMEASentence(strCommData)

        End If

    End Sub

#End Region

    ''' <summary>Sets the AngularUnits property to a value of auDecimalDegrees.</summary>
    ''' <remarks>This is a Setting that needs to be saved by the application by using My.Settings. ex: <c>My.Settings.CoordinateFormat = gobjPTGPS.AngularUnits()</c></remarks>
    Private Sub optAngularUnitsDD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAngularUnitsDD.CheckedChanged
        If optAngularUnitsDD.Checked Then
            gobjPTGPS.AngularUnits = GPSDevice.Angular_Units.auDecimalDegrees

        End If
    End Sub

    ''' <summary>Sets the AngularUnits property to a value of auDMS.</summary>
    ''' <remarks>This is a Setting that needs to be saved by the application by using My.Settings. ex: <c>My.Settings.CoordinateFormat = gobjPTGPS.AngularUnits()</c></remarks>
    Private Sub optAngularUnitsDMS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAngularUnitsDMS.CheckedChanged
        If optAngularUnitsDMS.Checked Then
            gobjPTGPS.AngularUnits = GPSDevice.Angular_Units.auDMS

        End If
    End Sub

    ''' <summary>Sets the AngularUnits property to a value of auDDMM.MMMMM.</summary>
    ''' <remarks>This is a Setting that needs to be saved by the application by using My.Settings. ex: <c>My.Settings.CoordinateFormat = gobjPTGPS.AngularUnits()</c></remarks>
    Private Sub optAngularUnitsDM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAngularUnitsDM.CheckedChanged
        If optAngularUnitsDM.Checked Then
            gobjPTGPS.AngularUnits = GPSDevice.Angular_Units.auDDMM_MMMMM

        End If
    End Sub

    ''' <summary>Set the Decimal Places property.</summary>
    ''' <remarks>This value will be stored in the PTGPS class. It will need to be stored in your app's settings file for use in the next application run. ex: <c>My.Settings.CoordinateDecimals = gobjPTGPS.DecimalPlaces()</c></remarks>
    Private Sub txtDecimals_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDecimals.TextChanged

        ' Val gives 0 for empty or non-numeric text and reads only the leading number, so "3a"
        ' gives 3. This runs on every edit, including when Load sets the text.
        gobjPTGPS.DecimalPlaces = Val(txtDecimals.Text)

    End Sub

    ''' <summary>Plus-Minus Directional Units</summary>
    ''' <remarks>This value will be stored in the PTGPS class. It will need to be stored in your app's settings file for use in the next application run. ex: <c>My.Settings.DirectionalUnits = gobjPTGPS.DirectionalUnits()</c></remarks>
    Private Sub optDirectionalUnitsPlusMinus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDirectionalUnitsPlusMinus.CheckedChanged
        If optDirectionalUnitsPlusMinus.Checked Then
            gobjPTGPS.DirectionalUnits = GPSDevice.Directional_Units.duPlusMinus

        End If
    End Sub

    ''' <summary>N-S-E-W Directional Units.</summary>
    ''' <remarks>This value will be stored in the PTGPS class. It will need to be stored in your app's settings file for use in the next application run. ex: <c>My.Settings.DirectionalUnits = gobjPTGPS.DirectionalUnits()</c></remarks>
    Private Sub optDirectionalUnitsNSEW_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDirectionalUnitsNSEW.CheckedChanged
        If optDirectionalUnitsNSEW.Checked Then
            gobjPTGPS.DirectionalUnits = GPSDevice.Directional_Units.duNSEW

        End If
    End Sub

    ''' <summary>Meter Altitude Units.</summary>
    ''' <remarks>This value will be stored in the PTGPS class. It will need to be stored in your app's settings file for use in the next application run. ex: <c>My.Settings.LinearUnits = gobjPTGPS.LinearUnits()</c></remarks>
    Private Sub optAltitudeUnitsMeters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAltitudeUnitsMeters.CheckedChanged

        If optAltitudeUnitsMeters.Checked Then
            gobjPTGPS.LinearUnits = GPSDevice.Linear_Units.luMeters

        End If

    End Sub

    ''' <summary>Feet Altitude Units.</summary>
    ''' <remarks>This value will be stored in the PTGPS class. It will need to be stored in your app's settings file for use in the next application run. ex: <c>My.Settings.LinearUnits = gobjPTGPS.LinearUnits()</c></remarks>
    Private Sub optAltitudeUnitsFeet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAltitudeUnitsFeet.CheckedChanged

        If optAltitudeUnitsFeet.Checked Then
            gobjPTGPS.LinearUnits = GPSDevice.Linear_Units.luFeet

        End If

    End Sub

    ''' <summary>Stops a search for the GPS device and continues the application.</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        '   Set the timeout flag so the search loop ends.
        mbolTimeout = True
        ' The timer fires once per search and is re-enabled by TestPortForGPSDevice.
        Timer1.Enabled = False

    End Sub

#Region "PopupMenu"

    ''' <summary>Show Popup Menu.</summary>
    Private Sub GPSConfigure_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' MouseClick on the form fires only over empty form area, not over child controls.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            mnuPopup.Show(Me, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>Show and "About" page on the popup menu.</summary>
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

        Dim strFileVers As String = My.Application.Info.Description
        Dim strAncillaryVersion As String
        Dim strDescription As String

        strAncillaryVersion = gobjPTGPS.Version
        strDescription = "GPS Hardware Configuration Interface"

        '   Display About
        MessageBox.Show(strDescription & " v" & strAncillaryVersion, ".NET Class Library Version Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

#End Region

#Region "Utilities"

    ''' <summary>Local Method that starts a search for a GPS device.</summary>
    ''' <param name="ComPortName">Communications port enumerated in the serial libraries.</param>
    ''' <returns>True if search was successful.</returns>
    ''' <remarks>Assumes that a valid COM port has been selected.</remarks>
    Private Function TestPortForGPSDevice(ByVal ComPortName As String) As Boolean

        'test the comm port and look for the GPS
        Try
            With gobjPTGPS
                Dim bolPortOpen As Boolean

                'set the comm port property of our class
                Try
                    ' A failure to set the name is only shown; opening is still attempted with the
                    ' same name.
                    .COMPortName = ComPortName
                Catch ex As Exception
                    MessageBox.Show(ex.ToString)
                End Try
                ' If the port cannot be opened, the result is False straight away, without waiting
                ' for the timer.
                bolPortOpen = .COMPortOpen(ComPortName)


                If bolPortOpen Then

                    pnlStatus.Text = "Looking for GPS device on " + ComPortName + "…"

                    '   Search for 2 seconds
                    Timer1.Interval = 2000
                    Timer1.Enabled = True
                    ' The flag is cleared after the timer is enabled. This is still in time
                    ' because the tick can only run inside DoEvents below.
                    mbolTimeout = False

                    ' Application.DoEvents lets Timer1_Tick run on this thread and set
                    ' mbolTimeout; without it this loop would never end. Clicks and other UI
                    ' events can also run while the search waits.
                    Do While Not mbolTimeout
                        Application.DoEvents()

                        Try
                            'figure out how many bytes are in the buffer, and handle them
                            ' we've got to call the buffer handling routine here because we didn't open the port in a usual manner.  Instead we want to wait until we see some data come in before
                            'we call the handling routine
                            If .mobjPort.BytesToRead > 0 Then
                                ' The port data handler is called directly here, so
                                ' SentenceReceived is raised on the UI thread during the test.
                                ' That sets mbolGPSFound and takes the non-Invoke path in the
                                ' handler.
                                gobjPTGPS.mobjPort_DataReceived(Me, Nothing)
                            End If
                        Catch ex As Exception
                            'do nothing with the error.
                            ' this error was seen when a USB GPS was unplugged
                        End Try
                    Loop
                    'loop while the timer hasn't expired.
                Else
                    'return false to indicate that the port couldn't be opened.
                    Return False
                End If

                'when we reach this line of code, we can see if we saw a message from the GPS
                Return mbolGPSFound
            End With
        Catch ex As Exception
            ' After an exception the function ends without a Return, so it gives False and the
            ' caller reports failure and closes the port.
            MessageBox.Show(ex.ToString)
        End Try

    End Function

    ''' <summary>Prepends the latest <c>SentenceReceived</c> event into the displayed list of NMEA sentences.</summary>
    ''' <param name="sentence">The latest NMEA Sentence received.</param>
    ''' <remarks>Because this code runs in the main thread, these calls need to be synchronized to be done from a background thread.
    ''' If <c>InvokeRequired</c> returns <c>true</c>, then call this function using the <c>Me.Invoke(delegate, params())</c> method.</remarks>
    Private Sub InsertNewNMEASentence(ByVal sentence As String)
        Dim strFullSentence As String = sentence & ControlChars.CrLf & txtDataStream.Text

        ' Newest sentence first, and the display is capped at 4096 characters. For example, a
        ' 30-character sentence plus CrLf on top of 4090 existing characters gives 4122, so the
        ' oldest 26 characters are dropped. The last line may be cut mid-sentence.
        If strFullSentence.Length <= 4096 Then
            txtDataStream.Text = strFullSentence
        Else
            txtDataStream.Text = strFullSentence.Substring(0, 4096)
        End If

    End Sub

#End Region

End Class
