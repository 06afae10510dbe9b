' Runs xUnit tests of the MACPHeader control against a real database file. Each test gets its own
' instance, whose constructor builds a temporary folder holding a manhole file and a logic file
' made from the SQL scripts beside the test assembly. It then points the logic-file registry value
' at that copy and shows the control docked on a form. Tests bind the control through Load and
' read it back through Ctl and Data. They change or check the file behind the control's back with
' Execute and ReadBack, each over its own Jet connection. Dispose closes the form, restores or
' deletes the registry value and removes the folder.
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' MACPHeader on a form, bound to a manhole file made from the example's ManholeSample.sql, with the
''' logic file (LogicSample.sql) found through the NASSCO Exchange registry value; both are put back.
''' </summary>
Public Class MACPHeaderTests
    Implements IDisposable

    ''' <summary>
    ''' Full registry path with its root, in the form Registry.GetValue and SetValue take. Dispose
    ''' opens the same key by its path under LocalMachine, and writing there needs rights to change
    ''' the machine hive.
    ''' </summary>
    Private Const LOGIC_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\NASSCO Exchange"
    ''' <summary>
    ''' Format "N" gives 32 hex digits with no hyphens, so every instance, and so every test, works
    ''' in a folder of its own.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "macp-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mstrFile As String
    ''' <summary>
    ''' Nothing when the value did not exist before the test, which Dispose takes as the sign to
    ''' delete the value instead of writing it back.
    ''' </summary>
    Private ReadOnly mobjSavedLogic As Object
    Private ReadOnly mfrm As New Form With {.Size = New Size(820, 600)}
    Private ReadOnly mctl As MACPHeader

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
        ' CodeBase is a file URI; LocalPath turns it into a plain path, so the SQL scripts are
        ' looked for in the folder the test assembly runs from.
        Dim strHere As String = Path.GetDirectoryName(New Uri(GetType(MACPHeaderTests).Assembly.CodeBase).LocalPath)
        mstrFile = Path.Combine(mstrDir, "Manholes.ptd")
        SampleData.Build(Path.Combine(strHere, "ManholeSample.sql"), mstrFile)
        ' The logic file goes into the same temporary folder, and the registry value set just
        ' below points the control at it.
        SampleData.Build(Path.Combine(strHere, "LogicSample.sql"), Path.Combine(mstrDir, "PACPLogicv603.src"))
        ' Read before it is overwritten so Dispose can put it back.
        mobjSavedLogic = Registry.GetValue(LOGIC_KEY, "PACPLogicFile", Nothing)
        Registry.SetValue(LOGIC_KEY, "PACPLogicFile", Path.Combine(mstrDir, "PACPLogicv603.src"))
        mctl = New MACPHeader With {.Dock = DockStyle.Fill}
        mfrm.Controls.Add(mctl)
        ' Showing the form and pumping pending messages creates the window handles before any test
        ' sets properties or searches child controls.
        mfrm.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form goes first, so the control is gone before its database file and folder are
        ' deleted.
        mfrm.Close()
        mfrm.Dispose()
        If mobjSavedLogic Is Nothing Then
            Using objKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Mirelia Technologies\NASSCO Exchange", True)
                ' DeleteValue with False does not throw when the value is already gone, and the
                ' Nothing check covers a key that was never created.
                If objKey IsNot Nothing Then objKey.DeleteValue("PACPLogicFile", False)
            End Using
        Else
            Registry.SetValue(LOGIC_KEY, "PACPLogicFile", mobjSavedLogic)
        End If
        Directory.Delete(mstrDir, True)
    End Sub

    ''' <summary>
    ''' DBPath is set before ChangeOnID and MHID, because with ChangeOnID on, setting MHID is what
    ''' loads a record (LoadFirstFromANewRecordThenAnIDLoadsThatID relies on this). The default 1 is
    ''' the sample file's first record.
    ''' </summary>
    Private Sub Load(Optional ByVal intID As Integer = 1)
        mctl.DBPath = mstrFile
        mctl.ChangeOnID = True
        mctl.MHID = intID
    End Sub

    Private Function Ctl(Of T As Control)(ByVal strName As String) As T
        ' Find searches every nested container; an unknown name fails on the index, and a control
        ' of another type fails on the DirectCast.
        Return DirectCast(mctl.Controls.Find(strName, True)(0), T)
    End Function

    Private Function Data(ByVal strField As String) As String
        ' Convert.ToString turns Nothing and DBNull into "", which is how an emptied date field
        ' reads here.
        Return Convert.ToString(mctl.Fields(strField).Data)
    End Function

    ''' <summary>
    ''' Changes the file through a connection of its own, usually before Load, to set up cases such
    ''' as a dropped column or an older version number.
    ''' </summary>
    Private Sub Execute(ByVal strSql As String)
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mstrFile)
            conn.Open()
            Using cmd As New OleDb.OleDbCommand(strSql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function ReadBack(ByVal intID As Integer, ByVal strColumn As String) As String
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mstrFile)
            conn.Open()
            ' The column name is pasted into the SQL inside brackets, while the ID goes in as the
            ' positional ? parameter. With no matching row ExecuteScalar gives Nothing, and the
            ' result is "".
            Using cmd As New OleDb.OleDbCommand("SELECT [" & strColumn & "] FROM Manholes WHERE MHID = ?", conn)
                cmd.Parameters.AddWithValue("MHID", intID)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>The Tag of the field that ValidateFields sent the focus to.</summary>
    Private Function Invalid() As String
        ' A False result from ValidateFields is reported as "valid"; any other result means a
        ' field was flagged and took the focus.
        If Not mctl.ValidateFields(False) Then Return "valid"
        Dim c As Control = mctl
        ' Follows ActiveControl down through nested containers until it reaches a non-container or
        ' a container with nothing active.
        While TypeOf c Is ContainerControl AndAlso DirectCast(c, ContainerControl).ActiveControl IsNot Nothing
            c = DirectCast(c, ContainerControl).ActiveControl
        End While
        ' The Tag carries the field name, e.g. "Street" once the street box is emptied.
        Return Convert.ToString(c.Tag)
    End Function

    ' Load a record by MHID: text, combo, date, time, custom field.
    <Fact>
    Public Sub LoadsTheRecordIntoTheFields()
        Load()
        Assert.Equal("Elm Street", Ctl(Of TextBox)("txtStreet").Text)
        Assert.Equal("Sanitary", Ctl(Of ComboBox)("cboMHUse").Text)
        ' Time is compared as the field's text form, the date as a Date value.
        Assert.Equal("09:30 AM", Data("Time"))
        Assert.Equal(New Date(2024, 3, 14), CDate(mctl.Fields("Date").Data))
        Assert.Equal("B", Ctl(Of ComboBox)("cboCrew_Code").Text)
        ' Filling the fields from the file does not count as an edit.
        Assert.False(mctl.HeaderChanged)
    End Sub

    ' Save an edited record and a new one; the new ID comes back.
    <Fact>
    Public Sub SavesEditsAndNewRecords()
        Load()
        ' Setting a field's Data updates its bound text box at once.
        mctl.Fields("City").Data = "Shelbyville"
        Assert.Equal("Shelbyville", Ctl(Of TextBox)("txtCity").Text)
        Dim intID As Integer
        ' Save reports success and hands back the record's ID through its ByRef argument; an
        ' edited record keeps ID 1.
        Assert.True(mctl.Save(intID))
        Assert.Equal(1, intID)
        Assert.Equal("Shelbyville", ReadBack(1, "City"))

        mctl.AddNew()
        ' A new record has MHID -1 until it is saved.
        Assert.Equal(-1, mctl.MHID)
        ' DemoFill fills the header with demonstration values, among them the street "Any Street"
        ' read back below.
        mctl.DemoFill(False)
        Assert.True(mctl.Save(intID))
        ' The new record gets the file's next ID, 2 after the sample's record 1.
        Assert.Equal(2, intID)
        Assert.Equal("Any Street", ReadBack(2, "Street"))
        mctl.LoadFirst()
        Assert.Equal(1, mctl.MHID)
    End Sub

    ' A file from before the Video_File column loads its record and saves an edit to it.
    <Fact>
    Public Sub FileWithoutVideoFileLoadsAndSaves()
        ' Dropping the column gives the file the layout of an older one.
        Execute("ALTER TABLE Manholes DROP COLUMN Video_File")
        Load()
        Assert.Equal("Elm Street", Ctl(Of TextBox)("txtStreet").Text)
        mctl.Fields("City").Data = "Shelbyville"
        Assert.True(mctl.Save())
        Assert.Equal("Shelbyville", ReadBack(1, "City"))
    End Sub

    ' Load first on a header left at a new record loads the first record; an id set after it loads that id.
    <Fact>
    Public Sub LoadFirstFromANewRecordThenAnIDLoadsThatID()
        ' The inserted row takes the next ID, 2, which the test loads at the end.
        Execute("INSERT INTO Manholes (Street) VALUES ('Oak Street')")
        ' AddNew runs while no file is bound, leaving the header at a new record before the file
        ' is attached.
        mctl.DBPath = ""
        mctl.ChangeOnID = True
        mctl.AddNew()
        mctl.DBPath = mstrFile
        mctl.LoadFirst()
        Assert.Equal(1, mctl.MHID)
        ' With ChangeOnID on, setting the ID alone loads that record.
        mctl.MHID = 2
        Assert.Equal("Oak Street", Data("Street"))
    End Sub

    ' Backspace on a date field empties the date shown, the field and the saved record.
    <Fact>
    Public Sub BackspaceEmptiesADateAndItsRecord()
        Execute("UPDATE Manholes SET Date_Cleaned = '2024-03-20' WHERE MHID = 1")
        Load()
        Dim dtp As DateTimePicker = Ctl(Of DateTimePicker)("txtDateCleaned")
        Assert.Equal(New Date(2024, 3, 20), CDate(Data("Date_Cleaned")))
        ' OnKeyPress is protected, so it is invoked through reflection to send a Backspace
        ' (character 8) without a real keyboard; it raises the picker's KeyPress event as a key
        ' press would.
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dtp, {New KeyPressEventArgs(ChrW(8))})
        Assert.Equal("", Data("Date_Cleaned"))
        Dim intID As Integer
        Assert.True(mctl.Save(intID))
        ' The saved column is Null, which ReadBack turns into "".
        Assert.Equal("", ReadBack(1, "Date_Cleaned"))
    End Sub

    ' A new record starts blank, combos too.
    <Fact>
    Public Sub AddNewClearsTextAndCombos()
        Load()
        mctl.AddNew()
        Assert.Equal("", Ctl(Of TextBox)("txtStreet").Text)
        Assert.Equal("", Ctl(Of ComboBox)("cboMHUse").Text)
        Assert.False(Ctl(Of CheckBox)("chkCC_Sound").Checked)
    End Sub

    ' Level 1 needs the basic fields; level 2 also the depths.
    <Fact>
    Public Sub ValidatesByInspectionLevel()
        Load()
        Assert.Equal("valid", Invalid())
        ' Index 1 selects level 2, which also needs the depths; Grade_to_Invert is the field that
        ' gets the focus.
        Ctl(Of ComboBox)("cboInspectionLevel").SelectedIndex = 1
        Assert.Equal("Grade_to_Invert", Invalid())
        Ctl(Of ComboBox)("cboInspectionLevel").SelectedIndex = 0
        ' Back at level 1, an empty street makes Street the flagged field.
        Ctl(Of TextBox)("txtStreet").Text = ""
        Assert.Equal("Street", Invalid())
    End Sub

    ''' <summary>
    ''' Checking Missing clears and disables Sound. With Missing cleared again, checking Broken
    ''' clears and disables Cracked, even though Cracked was checked just before.
    ''' </summary>
    <Fact>
    Public Sub CoverConditionMissingClearsTheOthersAndBrokenClearsCracked()
        Load()
        Ctl(Of CheckBox)("chkCC_Missing").Checked = True
        Assert.False(Ctl(Of CheckBox)("chkCC_Sound").Checked)
        Assert.False(Ctl(Of CheckBox)("chkCC_Sound").Enabled)
        ' Missing is cleared first so the Broken rule is seen on its own.
        Ctl(Of CheckBox)("chkCC_Missing").Checked = False
        Ctl(Of CheckBox)("chkCC_Cracked").Checked = True
        Ctl(Of CheckBox)("chkCC_Broken").Checked = True
        Assert.False(Ctl(Of CheckBox)("chkCC_Cracked").Checked)
        Assert.False(Ctl(Of CheckBox)("chkCC_Cracked").Enabled)
    End Sub

    ' Measurements are clamped and rounded by the logic file's Valid_MinMax rules.
    <Fact>
    Public Sub ClampsAndRoundsMeasurementsByTheLogicFile()
        Load()
        Dim txtRim = Ctl(Of TextBox)("txtRimToInvert")
        txtRim.Text = "250"
        ' ValidateChildren raises the Validating events, which is where the clamping and rounding
        ' happen.
        mctl.ValidateChildren()
        ' 250 is above this field's maximum and comes back as 100.0.
        Assert.Equal("100.0", txtRim.Text)
        Dim txtCover = Ctl(Of TextBox)("txtCoverSize")
        txtCover.Text = "30.3"
        mctl.ValidateChildren()
        ' 30.3 comes back rounded to 30.250, shown with three decimals.
        Assert.Equal("30.250", txtCover.Text)
        txtCover.Text = "5"
        mctl.ValidateChildren()
        ' 5 is below the minimum and is raised to 12.000.
        Assert.Equal("12.000", txtCover.Text)
    End Sub

    ' The naming convention fills its pattern from the fields; an invalid header gets a time stamp.
    <Fact>
    Public Sub ResolvesTheNamingConvention()
        Load()
        ' Built from the sample record's fields with the .mpg extension.
        Assert.Equal("MH-17_Elm Street.mpg", mctl.ResolveNamingConvention())
        Ctl(Of TextBox)("txtStreet").Text = ""
        ' With Street empty the header is invalid, and the name ends in .ptv instead.
        Assert.EndsWith(".ptv", mctl.ResolveNamingConvention())
    End Sub

    ' A MACP file older than version 5 stays read-only.
    <Fact>
    Public Sub OldVersionFilesAreReadOnly()
        ' MACPMajorVersion in the Variables table holds the file's major version, here set below
        ' 5.
        Execute("UPDATE Variables SET VariableValue = '4' WHERE VariableName = 'MACPMajorVersion'")
        Load()
        ' Clearing ReadOnly is refused for such a file, and its fields stay disabled.
        mctl.ReadOnly = False
        Assert.True(mctl.ReadOnly)
        Assert.False(Ctl(Of TextBox)("txtStreet").Enabled)
    End Sub

    ' The host empties the header with DBPath "" and MHID -1.
    <Fact>
    Public Sub EmptyPathReleasesTheHeader()
        mctl.DBPath = ""
        ' ID -1 with an empty path is how a host empties the header; Load afterwards must bind
        ' again as usual.
        mctl.MHID = -1
        Assert.Equal("", mctl.DBPath)
        Load()
        Assert.Equal("Elm Street", Data("Street"))
    End Sub

    ' Configure GPS in degrees, minutes and seconds, signed: a western longitude keeps its minus.
    <Fact>
    Public Sub ConfigureGPSInDMSKeepsTheSignOfAWesternLongitude()
        Const GPS_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS"
        Dim astrNames() As String = {"GPSAngularUnits", "GPSDirectionalUnits", "GPSAltitudeUnits", "GPSDecimalPlaces"}
        ' Each value is read before the test, Nothing where missing, so the Finally block can put
        ' it back or delete it.
        Dim aobjSaved() As Object = Array.ConvertAll(astrNames, Function(n) Registry.GetValue(GPS_KEY, n, Nothing))
        Try
            Load()
            Dim tsp = Ctl(Of ToolStrip)("tspGPS")
            ' A Windows Forms timer ticks on this thread while messages are pumped, so it can find
            ' and answer the configuration dialog opened by the click below.
            Dim tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms
                        ' The dialog is found among the open forms by its type name.
                        If f.GetType().Name = "GPSConfigure" Then
                            ' Stopped first so the dialog is answered only once.
                            tmr.Stop()
                            DirectCast(f.Controls.Find("optAngularUnitsDMS", True)(0), RadioButton).Checked = True
                            DirectCast(f.Controls.Find("optDirectionalUnitsPlusMinus", True)(0), RadioButton).Checked = True
                            DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                            Exit For
                        End If
                    Next
                End Sub
            tmr.Start()
            tsp.Items("tspbConfigureGPS").PerformClick()
            ' -73° 30' is 73.5 degrees with its western minus kept; the latitude carries an
            ' explicit plus.
            Assert.StartsWith("-73° 30'", Ctl(Of TextBox)("txtGPSX").Text)
            Assert.StartsWith("+45° 30'", Ctl(Of TextBox)("txtGPSY").Text)
        Finally
            ' CreateSubKey opens the key writable, creating it if absent; values that did not
            ' exist before are deleted, the others written back.
            Using objKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Mirelia Technologies\PTGPS")
                For i As Integer = 0 To astrNames.Length - 1
                    If aobjSaved(i) Is Nothing Then objKey.DeleteValue(astrNames(i), False) Else objKey.SetValue(astrNames(i), aobjSaved(i))
                Next
            End Using
        End Try
    End Sub

    ' Get GPS: Configure GPS takes the receiver's port, Get GPS puts its fix into X, Y and Z.
    <Fact>
    Public Sub GetGPSReadsTheReceiversFix()
        ' When RerunPrepared returns True the body is skipped.
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using line As SerialLine = SerialLine.Open("/dev/ttyUSB31")
            ' The receiver on the line sends the fix that the assertions below expect in the saved
            ' record.
            Dim receiver As New GPSReceiver(line) With {.Speed = 0, .PeriodMs = 200, .Latitude = 51.5125, .Longitude = -0.13, .Altitude = 100}
            receiver.Start()
            Load()
            Dim tsp = Ctl(Of ToolStrip)("tspGPS")
            Dim tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms
                        If f.GetType().Name = "GPSConfigure" Then
                            tmr.Stop()
                            ' The port is typed into the combo as the device path the receiver is
                            ' on.
                            f.Controls.Find("cboCOMPorts", True)(0).Text = "/dev/ttyUSB31"
                            DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                            Exit For
                        End If
                    Next
                End Sub
            tmr.Start()
            tsp.Items("tspbConfigureGPS").PerformClick()
            tsp.Items("tspbGetGPS").PerformClick()
            Assert.True(mctl.Save())
            ' Northing holds the latitude, Easting the longitude and Elevation the altitude. Val
            ' reads them with a dot decimal, and the last argument is the number of decimals
            ' compared.
            Assert.Equal(51.5125, Val(ReadBack(1, "Northing")), 4)
            Assert.Equal(-0.13, Val(ReadBack(1, "Easting")), 4)
            Assert.Equal(100.0, Val(ReadBack(1, "Elevation")), 1)
            ' The receiver sends no more before its line closes.
            receiver.PeriodMs = Threading.Timeout.Infinite
            Threading.Thread.Sleep(500)
        End Using
    End Sub

End Class
