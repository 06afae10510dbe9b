' The jobs for the XBob4, iPek, MIRAVEL, Rausch, K2, ProData and ISTOSD device classes,
' each through GOB against its stand-in (stubs/OverlayUnits) on a serial line, in a prepared child
' process (SerialLine.RerunPrepared).
Imports MiviTix
Imports MiviTix.Tests.OverlayJobTests

Public Class OverlayUnitJobTests

    ''' <summary>Unit, type, a part of the version the driver reads, and feet per unit of the unit's counter.</summary>
    Friend Shared ReadOnly Units As Object()() = {
        New Object() {"XBOB4", IGOB.OverlayTypes.XBob4, "4.1", 1.0},
        New Object() {"IPEK", IGOB.OverlayTypes.iPek, "iPEK Overlay Controller", 3.28084},
        New Object() {"MIRAVEL", IGOB.OverlayTypes.MIRAVEL, "02.31.2003 Version: 03", 1.0},
        New Object() {"RAUSCH", IGOB.OverlayTypes.Rausch, "CamSync 2.04", 1.0},
        New Object() {"K2", IGOB.OverlayTypes.K2, "DEVICE=K2 TITLER", 1.0},
        New Object() {"PRODATA", IGOB.OverlayTypes.ProData, "", 1.0},
        New Object() {"ISTOSD", IGOB.OverlayTypes.ISTOSD, "IST OSD V2.10", 1.0}}

    ''' <summary>Runs check on each unit named (all when none), saying which unit failed.</summary>
    Friend Shared Sub ForEachUnit(ByVal check As Action(Of String, IGOB.OverlayTypes, String, Double), ParamArray names As String())
        ' Entries are visited in table order, so with no names every unit runs, one after another,
        ' in one process.
        For Each entry As Object() In Units
            ' Array.IndexOf makes an exact, case-sensitive match, so names must be spelled as in
            ' the first column, for example "IPEK" and not "iPek".
            If names.Length > 0 AndAlso Array.IndexOf(names, entry(0)) < 0 Then Continue For
            Try
                ' Each entry is unpacked by position: name, type, version part, feet per counter
                ' unit. An entry with a wrong field type fails in these conversions and is
                ' reported like a failed check.
                check(CStr(entry(0)), CType(entry(1), IGOB.OverlayTypes), CStr(entry(2)), CDbl(entry(3)))
            Catch ex As Exception
                ' The new message starts with the unit's name and keeps the original as the inner
                ' exception; the loop stops at the first failing unit.
                Throw New Exception(CStr(entry(0)) & ": " & ex.Message, ex)
            End Try
        Next
    End Sub

    <Fact>
    Public Sub Each_unit_is_found_by_its_type_and_release_frees_the_port()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version, feet)
                Using u As OverlayUnit = Unit(name, "COM51")
                    Dim overlay As IGOB = Detect("COM51", type)
                    Assert.Equal(type, overlay.Type)
                    Assert.Equal("COM51", overlay.Port)
                    ' Only part of the version is checked; for PRODATA that part is empty, and
                    ' every version contains it.
                    Assert.Contains(version, overlay.Version)
                    overlay.ReleaseObject()
                    ' After release, the overlay reports no port.
                    Assert.Equal("", overlay.Port)
                    ' Detecting again on the same port succeeds only if the release let go of it.
                    Dim again As IGOB = Detect("COM51", type)
                    again.ReleaseObject()
                End Using
            End Sub)
    End Sub

    ' Detection among all types tries the device classes in GOB's order, so a unit late in it is
    ' probed by every class before its own; the units are split over two tests for time.
    <Fact>
    Public Sub IPek_MIRAVEL_ProData_and_Rausch_are_found_among_all_types()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' These four names and the three in the next test together cover the whole table.
        ForEachUnit(AddressOf FoundAmongAllTypes, "IPEK", "MIRAVEL", "PRODATA", "RAUSCH")
    End Sub

    <Fact>
    Public Sub XBob4_ISTOSD_and_K2_are_found_among_all_types()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(AddressOf FoundAmongAllTypes, "XBOB4", "ISTOSD", "K2")
    End Sub

    ''' <summary>
    ''' Version and feet are taken only so the method fits ForEachUnit's check signature.
    ''' </summary>
    Private Shared Sub FoundAmongAllTypes(ByVal name As String, ByVal type As IGOB.OverlayTypes, ByVal version As String, ByVal feet As Double)
        Using u As OverlayUnit = Unit(name, "COM52")
            ' Type None runs the full probe, so the type found must be the unit's own, and no
            ' class tried before it may claim the unit.
            Dim overlay As IGOB = Detect("COM52", IGOB.OverlayTypes.None)
            Assert.Equal(type, overlay.Type)
            overlay.ReleaseObject()
        End Using
    End Sub

    <Fact>
    Public Sub Title_and_page_text_reach_each_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version, feet)
                Using u As OverlayUnit = Unit(name, "COM53")
                    Dim overlay As IGOB = Detect("COM53", type)
                    Try
                        ' TitleOnly shows just the title, so the screen is checked for it before
                        ' any data rows exist.
                        overlay.TitleInfo.Text = "MH-12 to MH-13"
                        overlay.Style = IGOB.OverlayStyle.TitleOnly
                        overlay.Refresh(IDataRow.ValueType.Normal, True)
                        Until(Function() u.ScreenText.Contains("MH-12 to MH-13"))
                        Assert.Contains("MH-12 to MH-13", u.ScreenText)

                        ' ProData's clear sends nothing: its page replaces the comment text instead.
                        overlay.Clear()
                        ' Every other unit must leave a blank screen; Trim lets padding spaces
                        ' count as blank.
                        If name <> "PRODATA" Then
                            Until(Function() u.ScreenText.Trim = "")
                            Assert.Equal("", u.ScreenText.Trim)
                        End If
                        ' Style None drops the title, so the rows below are drawn without it.
                        overlay.Style = IGOB.OverlayStyle.None
                        overlay.Data.Add("Main St, 8 in VCP")
                        overlay.Data.Add("Inspector J. Smith")
                        overlay.Refresh(IDataRow.ValueType.Normal, True)
                        Until(Function() u.ScreenText.Contains("Inspector J. Smith"))
                        Assert.Contains("Main St, 8 in VCP", u.ScreenText)
                        Assert.Contains("Inspector J. Smith", u.ScreenText)
                        ' For ProData, whose clear sent nothing, this shows that the page replaced
                        ' the title text.
                        Assert.DoesNotContain("MH-12", u.ScreenText)
                        ' Line ends go out as row changes, not as text.
                        Assert.DoesNotContain(vbCr, u.ScreenText)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Rausch_centres_each_line_of_a_title_under_the_one_before()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("RAUSCH", "COM60")
            Dim overlay As IGOB = Detect("COM60", IGOB.OverlayTypes.Rausch)
            Try
                ' Worked centring: "MH-12 to MH-13" has 14 characters, so its middle is its start
                ' + 7. "Main St" has 7, so its middle is its start + 3.5. If the first starts at
                ' column 13 (middle 20), the second starts at 16 or 17, giving 19.5 or 20.5,
                ' within the one column allowed.
                overlay.TitleInfo.Text = "MH-12 to MH-13" & vbCrLf & "Main St"
                overlay.TitleInfo.Position = ITitle.TextPosition.Top Or ITitle.TextPosition.Center
                overlay.Style = IGOB.OverlayStyle.TitleOnly
                overlay.Refresh(IDataRow.ValueType.Normal, True)
                Until(Function() u.ScreenText.Contains("Main St"))
                ' Screen maps row numbers to line text, and keys and values are taken in matching
                ' order, so rows(i) is the row of lines(i).
                Dim rows As Integer() = u.Screen.Keys.ToArray()
                Dim lines As String() = u.Screen.Values.ToArray()
                Assert.Equal(2, rows.Length)
                ' The second line sits on the row just below the first.
                Assert.Equal(rows(0) + 1, rows(1))
                ' Each line is centred on the same middle column (to a column).
                Assert.InRange(lines(0).IndexOf("MH-12") + 7 - (lines(1).IndexOf("Main") + 3.5), -1, 1)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Counter_is_preset_and_follows_each_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version, feet)
                Using u As OverlayUnit = Unit(name, "COM54")
                    Dim overlay As IGOB = Detect("COM54", type)
                    ' A one-element array lets the event lambda add to a count that the test reads
                    ' afterwards.
                    Dim changes(0) As Integer
                    ' LocationChanged is found by reflection on the overlay's runtime type, so the
                    ' handler attaches to whichever driver class Detect returned.
                    overlay.GetType.GetEvent("LocationChanged").AddEventHandler(overlay, New LocationChangedDelegate(Sub() changes(0) += 1))
                    Try
                        u.Moving = False
                        ' For iPek, at 3.28084 feet per counter unit, a preset of 12.5 ft should
                        ' reach the unit as about 3.81; every other unit has a factor of 1.0.
                        overlay.Location = 12.5F
                        ' iPek counts in metres; the driver shows feet.
                        Until(Function() Math.Abs(u.Counter * feet - 12.5) < 0.05)
                        Assert.Equal(12.5, u.Counter * feet, 1)
                        ' Once the unit moves, the driver must follow its counter upward and raise
                        ' LocationChanged at least once.
                        u.Moving = True
                        Until(Function() overlay.Location > 13.0F)
                        ' Any value from 13 to 40 passes, since how far the unit has moved depends
                        ' on timing.
                        Assert.InRange(overlay.Location, 13.0F, 40.0F)
                        Assert.True(changes(0) > 0)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub)
    End Sub

    ' On a machine whose culture writes a comma decimal, the units still speak with a point.
    <Fact>
    Public Sub Counter_is_preset_and_read_on_a_comma_decimal_machine()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' The machine's culture is saved here and restored in Finally.
        Dim culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        ' DefaultThreadCurrentCulture gives threads started after this the same culture, so any
        ' thread the driver starts also formats numbers with a comma.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = Thread.CurrentThread.CurrentCulture
        Try
            ' Only units whose table factor is 1.0 run here, so counter and location compare
            ' without scaling.
            ForEachUnit(
                Sub(name, type, version, feet)
                    Using u As OverlayUnit = Unit(name, "COM59")
                        Dim overlay As IGOB = Detect("COM59", type)
                        Try
                            u.Moving = False
                            ' Both the 12.5 sent out and the 20.5 read back carry a fraction, so
                            ' each depends on the decimal separator.
                            overlay.Location = 12.5F
                            Until(Function() Math.Abs(u.Counter - 12.5) < 0.05)
                            Assert.Equal(12.5, u.Counter, 1)
                            u.Counter = 20.5
                            Until(Function() Math.Abs(overlay.Location - 20.5F) < 0.05)
                            Assert.Equal(20.5, overlay.Location, 1)
                        Finally
                            overlay.ReleaseObject()
                        End Try
                    End Using
                End Sub, "RAUSCH", "K2", "PRODATA", "ISTOSD")
        Finally
            ' Setting it to Nothing returns new threads to the system default before the old
            ' thread culture is restored.
            Globalization.CultureInfo.DefaultThreadCurrentCulture = Nothing
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub Pressure_and_inclination_follow_the_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version, feet)
                Using u As OverlayUnit = Unit(name, "COM55")
                    Dim overlay As IGOB = Detect("COM55", type)
                    Try
                        u.Moving = False
                        ' Pressure and tilt are set on the still unit; the tilt is read back from
                        ' both units.
                        u.Pressure = 42
                        u.Inclination = 2.5
                        Assert.True(overlay.CameraInclination.Enabled)
                        overlay.CameraInclination.Record = True
                        ' Only the K2 is also set to record grout pressure and checked for it.
                        If name = "K2" Then overlay.GroutPressure.Record = True
                        ' The condition waits on tilt (within 0.05) for every unit, and on
                        ' pressure (within 0.1) only when the unit is K2.
                        Until(Function() Math.Abs(overlay.CameraInclination.Value - 2.5) < 0.05 And (name <> "K2" OrElse Math.Abs(overlay.GroutPressure.Value - 42) < 0.1))
                        Assert.Equal(2.5, overlay.CameraInclination.Value, 1)
                        If name = "K2" Then Assert.Equal(42.0, overlay.GroutPressure.Value, 1)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub, "MIRAVEL", "K2")
    End Sub

    <Fact>
    Public Sub Lateral_counter_is_read_and_preset_on_the_lateral_channel()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version, feet)
                Using u As OverlayUnit = Unit(name, "COM56")
                    Dim overlay As IGOB = Detect("COM56", type)
                    ' LateralCounter is reached late-bound through Object, so the same code serves
                    ' each of the four unit classes named at the end.
                    Dim lateral As Object = u
                    Try
                        u.Moving = False
                        ' The main counter is set to 20 and must still read 20 at the end, which
                        ' shows the lateral preset did not go to it.
                        u.Counter = 20
                        ' Dividing by feet puts 7.5 ft into the unit's own units: about 2.286 for
                        ' iPek, and 7.5 for the others.
                        lateral.LateralCounter = 7.5 / feet
                        Assert.True(overlay.Lateral.Enabled)
                        ' Switching to the lateral channel makes Location report the lateral
                        ' counter instead of the main one.
                        overlay.Lateral.Value = True
                        Until(Function() Math.Abs(overlay.Location - 7.5F) < 0.05)
                        Assert.Equal(7.5, overlay.Location, 1)
                        overlay.Location = 3.0F
                        ' The 3.0 ft preset must arrive on the lateral counter, scaled back by the
                        ' same factor.
                        Until(Function() Math.Abs(CDbl(lateral.LateralCounter) * feet - 3.0) < 0.05)
                        Assert.Equal(3.0, CDbl(lateral.LateralCounter) * feet, 1)
                        Assert.Equal(20.0, u.Counter)
                        ' Rausch shows the lateral camera's picture while the lateral counter runs.
                        If name = "RAUSCH" Then Assert.Equal(1, CType(u, RauschUnit).VideoSource)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub, "IPEK", "MIRAVEL", "RAUSCH", "K2")
    End Sub

    <Fact>
    Public Sub Clock_row_shows_the_time()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version, feet)
                Using u As OverlayUnit = Unit(name, "COM58")
                    Dim overlay As IGOB = Detect("COM58", type)
                    Try
                        ' An empty row becomes the clock row once its DataType is RealTimeClock.
                        Dim clock As IDataRow = overlay.Data.Add("")
                        clock.DataType = IDataRow.ValueType.RealTimeClock
                        overlay.Refresh(IDataRow.ValueType.Normal, True)
                        ' The first five characters of the long time are what must appear; for
                        ' example, "14:07" from "14:07:33".
                        Dim shown As String = Now.ToString("T").Substring(0, 5)
                        Until(Function() u.ScreenText.Contains(shown))
                        Assert.Contains(shown, u.ScreenText)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub, "XBOB4", "RAUSCH")
    End Sub

    <Fact>
    Public Sub Device_calls_of_the_unit_classes_reach_the_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As MiravelUnit = CType(Unit("MIRAVEL", "COM57"), MiravelUnit)
            ' The driver is cast to its MIRAVEL class so that its own device calls can be made.
            Dim m As MIRAVEL = CType(Detect("COM57", IGOB.OverlayTypes.MIRAVEL), MIRAVEL)
            Try
                ' The unit stores the position 100, 20 under field key &H60.
                m.StatusLineMove(MIRAVEL.FieldDisplay.TimeWindow, 100, 20)
                Assert.Equal(New Integer() {100, 20}, u.FieldPlaces(&H60))
                m.StatusLineEnable(MIRAVEL.FieldDisplay.TimeWindow, True)
                m.StatusLineEnable(MIRAVEL.FieldDisplay.InclinometerWindow, False)
                m.ResetOverlay()
                ' The last three commands the unit executed, after the two enables and the reset,
                ' are compared as sent.
                Assert.Equal(New Integer() {32, 43, AscW("Z")}, u.Executed.Skip(u.Executed.Count - 3).ToArray())
                ' Switching to metric changes the setting held under &H25 from 3 to 4, and sets
                ' &H26 to 4 as well.
                Assert.Equal(3, u.CounterUnits(&H25))
                m.Units = IGOB.UnitTypes.Metric
                Assert.Equal(4, u.CounterUnits(&H25))
                Assert.Equal(4, u.CounterUnits(&H26))
            Finally
                m.ReleaseObject()
            End Try
        End Using
        Using u As IstOsdUnit = CType(Unit("ISTOSD", "COM57"), IstOsdUnit)
            Dim ist As ISTOSD = CType(Detect("COM57", IGOB.OverlayTypes.ISTOSD), ISTOSD)
            Try
                ist.ToggleBorder()
                ist.ToggleTime()
                ist.SendOpenMenu()
                ist.SendCounterMenu()
                ist.SendDateMenu()
                ist.SendTimeMenu()
                ' The toggles go out first on the same line, and they are checked once all four
                ' menus have arrived.
                Until(Function() u.Menus.Count = 4)
                Assert.True(u.Toggles(7))
                Assert.True(u.Toggles(28))
                ' The menus arrive in the order the four calls were made.
                Assert.Equal(New Integer() {&HC0, &HC1, &HC2, &HC3}, u.Menus.ToArray())
            Finally
                ist.ReleaseObject()
            End Try
        End Using
        Using u As K2Unit = CType(Unit("K2", "COM57"), K2Unit)
            Dim overlay As IGOB = Detect("COM57", IGOB.OverlayTypes.K2)
            Try
                u.Moving = False
                u.Pressure = 42
                ' Zeroing at 42 takes 42 as the new zero, so the value reads 0 now and 45 - 42 = 3
                ' after the rise.
                overlay.GroutPressure.ZeroPressure()
                Assert.Equal(0.0F, overlay.GroutPressure.Value)
                overlay.GroutPressure.Record = True
                u.Pressure = 45
                Until(Function() Math.Abs(overlay.GroutPressure.Value - 3) < 0.1)
                Assert.Equal(3.0, overlay.GroutPressure.Value, 1)
                ' Before the change, host units entry 2 holds FT; metric sets entries 2 and 3 to M
                ' and entry 4 to BARS.
                Assert.Equal("FT", u.HostUnits(2))
                overlay.Units = IGOB.UnitTypes.Metric
                Assert.Equal("M", u.HostUnits(2))
                Assert.Equal("M", u.HostUnits(3))
                Assert.Equal("BARS", u.HostUnits(4))
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
        Using u As ProDataUnit = CType(Unit("PRODATA", "COM57"), ProDataUnit)
            Dim overlay As IGOB = Detect("COM57", IGOB.OverlayTypes.ProData)
            Try
                ' Each move call gives one letter in call order: Up A, Down C, Left H, Right D.
                overlay.Up()
                overlay.Down()
                overlay.Left()
                overlay.Right()
                Until(Function() u.Moves.Count = 4)
                Assert.Equal("ACHD", New String(u.Moves.ToArray()))
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

End Class
