' Each test builds its device through NewDevice, which remembers it for Dispose and routes the
' three events into thread-safe collections that the assertions read. Coordinates arrive as one
' pipe-joined string per CoordinatesChanged, taken with a five-second wait. The constructor
' snapshots the four unit values, and Dispose closes the device and line, removes the temporary
' directory and writes the values back. Tests that use a line first call RerunPrepared and return
' at once when it returns True. Dialog tests show the form non-modally and drive it with
' PerformClick, so its handlers run on the test thread.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' GPSDevice and its two dialogs against a pseudo-terminal line (stubs/SerialLine) that the test
''' writes NMEA sentences into. A test that opens a port runs in a process prepared by SerialLine,
''' itself or in a child. The units live in the machine-wide PTGPS key: each test puts them back.
''' </summary>
Public Class GPSTests
    Implements IDisposable

    Private Const KEY As String = "SOFTWARE\Mirelia Technologies\PTGPS"
    ''' <summary>
    ''' These are the four values the device's unit and decimal setters write, so these are the ones
    ''' a test can change in the shared key.
    ''' </summary>
    Private ReadOnly mstrNames() As String = {"GPSDirectionalUnits", "GPSAngularUnits", "GPSAltitudeUnits", "GPSDecimalPlaces"}
    Private ReadOnly mobjSaved As New Dictionary(Of String, Object)
    ''' <summary>
    ''' A fresh directory per test instance, so the line and the missing "NONE" port never collide
    ''' between runs.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "gps-" & Guid.NewGuid().ToString("N"))
    Private mobjLine As SerialLine
    Private mobjDevice As GPSDevice
    Private ReadOnly mobjCoordinates As New BlockingCollection(Of String)
    Private ReadOnly mobjSentences As New ConcurrentQueue(Of String)
    Private ReadOnly mobjErrors As New ConcurrentQueue(Of String)

    Public Sub New()
        For Each strName In mstrNames
            ' A value that is absent is stored as Nothing, which tells Dispose to delete it rather
            ' than write it.
            mobjSaved(strName) = Registry.GetValue("HKEY_LOCAL_MACHINE\" & KEY, strName, Nothing)
        Next
        Directory.CreateDirectory(mstrDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The device is closed before the line, so its reading thread sees the port close rather
        ' than losing the line under it.
        If mobjDevice IsNot Nothing Then mobjDevice.COMPortClose()
        If mobjLine IsNot Nothing Then mobjLine.Dispose()
        Directory.Delete(mstrDir, True)
        Using objKey = Registry.LocalMachine.CreateSubKey(KEY)
            For Each strName In mstrNames
                ' DeleteValue is given False so that a value that is still absent raises no error.
                If mobjSaved(strName) Is Nothing Then objKey.DeleteValue(strName, False) Else objKey.SetValue(strName, mobjSaved(strName))
            Next
        End Using
    End Sub

    ''' <summary>A device whose events the test collects, with the given units.</summary>
    Private Function NewDevice(ByVal au As GPSDevice.Angular_Units, ByVal du As GPSDevice.Directional_Units,
                               ByVal lu As GPSDevice.Linear_Units, ByVal decimals As Integer) As GPSDevice
        ' The setters also write the registry, so building a device changes the shared key that
        ' Dispose restores.
        mobjDevice = New GPSDevice With {.AngularUnits = au, .DirectionalUnits = du, .LinearUnits = lu, .DecimalPlaces = decimals}
        ' The joined form lets one Assert.Equal check all four arguments; an unknown value shows
        ' as an empty segment, as in "|||False".
        AddHandler mobjDevice.CoordinatesChanged, Sub(lat, lon, elev, fix) mobjCoordinates.Add(lat & "|" & lon & "|" & elev & "|" & fix)
        AddHandler mobjDevice.SentenceReceived, Sub(s) mobjSentences.Enqueue(s)
        AddHandler mobjDevice.CommPortError, Sub(s) mobjErrors.Enqueue(s)
        Return mobjDevice
    End Function

    Private Function OpenLine() As SerialLine
        mobjLine = SerialLine.Open(Path.Combine(mstrDir, "GPS"))
        Return mobjLine
    End Function

    Private Function NextCoordinates() As String
        Dim strValue As String = Nothing
        ' On timeout strValue stays Nothing, so a silent receiver fails the next Assert.Equal
        ' instead of hanging the test.
        mobjCoordinates.TryTake(strValue, 5000)
        Return strValue
    End Function

    Private Shared Function Frame(ByVal body As String) As String
        Return GPSReceiver.Frame(body)
    End Function

    ''' <summary>
    ''' Latitude 5130.7500 N is 51 + 30.75/60 = 51.5125 degrees, longitude 00007.8000 W is -(7.8/60)
    ''' = -0.13 degrees, with an altitude of 100.0 metres and fix quality 1.
    ''' </summary>
    Private Const GGA As String = "GPGGA,120000.00,5130.7500,N,00007.8000,W,1,08,0.9,100.0,M,47.0,M,,"

    ' Open the receiver's port; its sentences give coordinates in the device's units.
    <Fact>
    Public Sub OpenedDeviceRaisesTheReceiversCoordinates()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim receiver As New GPSReceiver(OpenLine()) With {.Speed = 0, .PeriodMs = 200}
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luFeet, 5)
        Assert.True(gps.COMPortOpen(mobjLine.PortPath))
        Assert.True(gps.IsOpen)
        receiver.Start()
        ' 98.42520 feet is 30 metres times FEET_PER_METER (98.425197) shown to five places.
        Assert.Equal("+45.50000°|-73.50000°|98.42520|True", NextCoordinates())
        Assert.Contains(mobjSentences, Function(s) s.StartsWith("$GPRMC,"))
        gps.COMPortClose()
        Assert.False(gps.IsOpen)
    End Sub

    <Fact>
    Public Sub CoordinatesFollowEachUnitSystem()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        OpenLine()
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luFeet, 2)
        Assert.True(gps.COMPortOpen(mobjLine.PortPath))
        mobjLine.Write(Frame(GGA))
        ' At two places 51.5125 shows as 51.51, -0.13 as -0.13, and 100 m × 3.2808399 = 328.08399
        ' as 328.08.
        Assert.Equal("+51.51°|-0.13°|328.08|True", NextCoordinates())

        gps.AngularUnits = GPSDevice.Angular_Units.auDMS
        gps.DirectionalUnits = GPSDevice.Directional_Units.duNSEW
        gps.LinearUnits = GPSDevice.Linear_Units.luMeters
        ' The same sentence is written again; an event comes only because the new units change the
        ' shown text, since an unchanged text is not raised twice.
        mobjLine.Write(Frame(GGA))
        ' 51.5125 × 3600 = 185445 seconds gives 51°, 30' and 45"; 0.13 × 3600 = 468 seconds gives
        ' 0° 7' 48".
        Assert.Equal("51° 30' 45.00"" N|0° 7' 48.00"" W|100.00|True", NextCoordinates())

        gps.AngularUnits = GPSDevice.Angular_Units.auDDMM_MMMMM
        gps.DirectionalUnits = GPSDevice.Directional_Units.duPlusMinus
        mobjLine.Write(Frame(GGA))
        ' 51.5125 × 60 = 3090.75 minutes gives 51° 30.75'; the longitude is 7.80 minutes with a
        ' "-" sign.
        Assert.Equal("+51° 30.75'|-0° 7.80'|100.00|True", NextCoordinates())

        ' Southern and eastern, and seconds that round up carry into the minutes.
        gps.AngularUnits = GPSDevice.Angular_Units.auDMS
        gps.DirectionalUnits = GPSDevice.Directional_Units.duNSEW
        gps.DecimalPlaces = 0
        ' 3329.99999 is 33.49999998 degrees, 120599.9994 seconds, which rounds at zero places to
        ' 120600 = 33° 30' 0".
        mobjLine.Write(Frame("GPRMC,120001.00,A,3329.99999,S,15112.0000,E,0.0,0.0,151226,,,A"))
        ' RMC carries no altitude, so the 100 m kept from the last GGA is shown, now at zero
        ' places.
        Assert.Equal("33° 30' 0"" S|151° 12' 0"" E|100|True", NextCoordinates())
    End Sub

    <Fact>
    Public Sub NoFixAndBadSentencesAreHandled()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        OpenLine()
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luMeters, 1)
        Assert.True(gps.COMPortOpen(mobjLine.PortPath))

        ' No satellites: no position at all.
        mobjLine.Write(Frame("GPGGA,120000.00,,,,,0,00,,,M,,M,,"))
        ' With latitude and longitude both empty there is no position, so all three values are
        ' empty; quality 0 gives no fix.
        Assert.Equal("|||False", NextCoordinates())

        ' A bad checksum and a bad number are shown as sentences but give no coordinates; a
        ' sentence split across two reads is put together.
        Dim bad = Frame(GGA).Replace("*", "*0")
        ' "51x0.7500" fails the number parse, so this sentence is dropped after SentenceReceived.
        mobjLine.Write(bad & Frame("GPGGA,120000.00,51x0.7500,N,00007.8000,W,1,08,0.9,100.0,M,47.0,M,,"))
        Dim good = Frame(GGA)
        ' The first part has no line feed, so it waits in the device's buffer until the rest
        ' arrives.
        mobjLine.Write(good.Substring(0, 20))
        Thread.Sleep(300)
        mobjLine.Write(good.Substring(20))
        ' At one place 51.5125 shows as 51.5 and -0.13 as -0.1.
        Assert.Equal("+51.5°|-0.1°|100.0|True", NextCoordinates())
        ' Lines are trimmed before SentenceReceived, so the written text is trimmed to match.
        Assert.Contains(bad.TrimEnd(), mobjSentences)

        ' RMC without a fix: the position it still reports, marked as no fix.
        mobjLine.Write(Frame("GPRMC,120002.00,V,5130.7500,N,00007.8000,W,0.0,0.0,151226,,,N"))
        ' Status V sets the fix to False, while the position and the earlier altitude are kept.
        Assert.Equal("+51.5°|-0.1°|100.0|False", NextCoordinates())
        Assert.Empty(mobjErrors)
    End Sub

    <Fact>
    Public Sub OpenFailureRaisesCommPortError()
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luFeet, 5)
        ' The path does not exist, so opening fails, raises one CommPortError and returns False.
        Assert.False(gps.COMPortOpen(Path.Combine(mstrDir, "NONE")))
        Assert.False(gps.IsOpen)
        Assert.Single(mobjErrors)
    End Sub

    ' What GPSConfigure sets is found by a new device, as ReportPrinter6 (027) creates one.
    <Fact>
    Public Sub UnitsAndPortCarryToANewDevice()
        NewDevice(GPSDevice.Angular_Units.auDMS, GPSDevice.Directional_Units.duNSEW, GPSDevice.Linear_Units.luMeters, 7)
        Global.MiviTix.My.MySettings.Default.COMPortName = "/dev/ttyUSB3"
        ' The constructor reads the units back from the key that NewDevice's setters wrote, and
        ' the port from the setting just changed.
        Dim other As New GPSDevice()
        Assert.Equal(GPSDevice.Angular_Units.auDMS, other.AngularUnits)
        Assert.Equal(GPSDevice.Directional_Units.duNSEW, other.DirectionalUnits)
        Assert.Equal(GPSDevice.Linear_Units.luMeters, other.LinearUnits)
        Assert.Equal(7, other.DecimalPlaces)
        Assert.Equal("/dev/ttyUSB3", other.COMPortName)
    End Sub

    ''' <summary>GPSConfigure as a host shows it, with the test's line in its port list.</summary>
    Private Function ShowConfigure(ByVal gps As GPSDevice) As GPSConfigure
        Dim dlg As New GPSConfigure()
        dlg.gobjPTGPS = gps
        dlg.Show()
        Application.DoEvents()
        ' The line's path is added and selected so that Test Connection uses the test's line.
        dlg.cboCOMPorts.Items.Add(mobjLine.PortPath)
        dlg.cboCOMPorts.SelectedItem = mobjLine.PortPath
        Return dlg
    End Function

    ' Pick the port, test the connection, pick the units and decimals, OK.
    <Fact>
    Public Sub ConfigureDialogFindsTheReceiverAndSetsUnits()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim receiver As New GPSReceiver(OpenLine()) With {.PeriodMs = 200}
        receiver.Start()
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luFeet, 5)
        Using dlg = ShowConfigure(gps)
            dlg.cmdTestConnection.PerformClick()
            ' The search leaves the device open on the port where sentences came in, which IsOpen
            ' checks.
            Assert.Equal("GPS Device Found on " & mobjLine.PortPath, dlg.pnlStatus.Text)
            Assert.Contains("$GPGGA,", dlg.txtDataStream.Text)
            Assert.True(gps.IsOpen)

            dlg.optAngularUnitsDMS.Checked = True
            dlg.optDirectionalUnitsNSEW.Checked = True
            dlg.optAltitudeUnitsMeters.Checked = True
            dlg.txtDecimals.Text = "3"
            Assert.Equal(GPSDevice.Angular_Units.auDMS, gps.AngularUnits)
            Assert.Equal(GPSDevice.Directional_Units.duNSEW, gps.DirectionalUnits)
            Assert.Equal(GPSDevice.Linear_Units.luMeters, gps.LinearUnits)
            Assert.Equal(3, gps.DecimalPlaces)

            ' OK closes the test connection and saves the chosen port as the COMPortName setting.
            dlg.cmdOK.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.False(gps.IsOpen)
            Assert.Equal(mobjLine.PortPath, Global.MiviTix.My.MySettings.Default.COMPortName)
            ' Unhooks the device from the dialog before Using disposes it, as the example host
            ' does.
            dlg.gobjPTGPS = Nothing
        End Using
    End Sub

    ' A test connection still open when the dialog is closed without OK is closed with it.
    <Fact>
    Public Sub ClosingTheConfigureDialogClosesTheTestConnection()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim receiver As New GPSReceiver(OpenLine()) With {.PeriodMs = 200}
        receiver.Start()
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luFeet, 5)
        Using dlg = ShowConfigure(gps)
            dlg.cmdTestConnection.PerformClick()
            Assert.True(gps.IsOpen)
            dlg.Close()
            Assert.False(gps.IsOpen)
            dlg.gobjPTGPS = Nothing
        End Using
    End Sub

    <Fact>
    Public Sub TestConnectionReportsASilentPortAndAnOpenError()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        OpenLine()
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luFeet, 5)
        Using dlg = ShowConfigure(gps)
            dlg.cmdTestConnection.PerformClick()
            ' A line that sends nothing leaves the port closed and the button's text as it was.
            Assert.Equal("GPS Device Not Found.", dlg.pnlStatus.Text)
            Assert.False(gps.IsOpen)
            Assert.Equal("&Test Connection", dlg.cmdTestConnection.Text)

            Dim missing = Path.Combine(mstrDir, "NONE")
            dlg.cboCOMPorts.Items.Add(missing)
            dlg.cboCOMPorts.SelectedItem = missing
            dlg.cmdTestConnection.PerformClick()
            ' The status shows the message of the last CommPortError raised by the failed open.
            Assert.Equal(mobjErrors.Last(), dlg.pnlStatus.Text)
            Assert.Equal("&Test Connection", dlg.cmdTestConnection.Text)
            dlg.gobjPTGPS = Nothing
        End Using
    End Sub

    ' The port settings chosen in ConfigureComm are saved and used at the next open.
    <Fact>
    Public Sub ConfigureCommSavesThePortSettingsUsedAtOpen()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        OpenLine()
        Using dlg As New ConfigureComm()
            dlg.Show()
            Application.DoEvents()
            dlg.cmdDefault.PerformClick()
            dlg.cboBaudRate.SelectedItem = "9600"
            dlg.cboParity.SelectedItem = Parity.Even
            dlg.cboStopBits.SelectedItem = StopBits.Two
            dlg.cboDataBits.SelectedItem = "7"
            dlg.cmdOK.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
        End Using
        Dim gps = NewDevice(GPSDevice.Angular_Units.auDecimalDegrees, GPSDevice.Directional_Units.duPlusMinus, GPSDevice.Linear_Units.luFeet, 5)
        Assert.True(gps.COMPortOpen(mobjLine.PortPath))
        ' mobjPort is Friend and visible to this assembly, so the settings the open used can be
        ' read off the port.
        Assert.Equal(9600, gps.mobjPort.BaudRate)
        Assert.Equal(7, gps.mobjPort.DataBits)
        Assert.Equal(Parity.Even, gps.mobjPort.Parity)
        Assert.Equal(StopBits.Two, gps.mobjPort.StopBits)
        Assert.Equal(Handshake.None, gps.mobjPort.Handshake)
        gps.COMPortClose()
        ' With parity the line opens again, as the host opens it after GPSConfigure's Test Connection.
        Assert.True(gps.COMPortOpen(mobjLine.PortPath))
        gps.COMPortClose()
        ' Back to the defaults for the next run.
        Using dlg As New ConfigureComm()
            dlg.Show()
            dlg.cmdDefault.PerformClick()
            dlg.cmdOK.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub ConfigureCommStaysOpenWhenSavingFails()
        Dim strMessages As New List(Of String)
        ' The Forms timer ticks on this thread while the message box's modal loop runs, so it can
        ' close the box that PerformClick is blocked on.
        Using dlg As New ConfigureComm(), closer As New Windows.Forms.Timer With {.Interval = 100}
            ' Closes the message box that the failure shows, keeping its text.
            AddHandler closer.Tick,
                Sub()
                    For Each frm In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                        ' The box's text is read from a non-public field by reflection.
                        strMessages.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(frm)))
                        frm.Close()
                    Next
                End Sub
            dlg.Show()
            Application.DoEvents()
            ' No baud rate is selected, and the test expects saving to fail with a message box and
            ' the dialog not to return OK.
            dlg.cboBaudRate.SelectedIndex = -1
            closer.Start()
            dlg.cmdOK.PerformClick()
            Assert.Contains(strMessages, Function(m) m.Contains("Saving settings failed."))
            Assert.NotEqual(DialogResult.OK, dlg.DialogResult)
        End Using
    End Sub

End Class
