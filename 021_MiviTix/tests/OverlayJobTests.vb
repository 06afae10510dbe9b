' The jobs of MiviTix.Overlay through GOB and the device classes, each against a unit
' stand-in (stubs/OverlayUnits) on a serial line. A test that opens a line runs in a child process
' prepared for it (SerialLine.RerunPrepared).
Imports MiviTix

Public Class OverlayJobTests

    ''' <summary>Opens a stand-in of the named unit on COMnn in the working folder.</summary>
    Friend Shared Function Unit(ByVal name As String, ByVal port As String) As OverlayUnit
        Return OverlayUnit.Open(name, port)
    End Function

    ''' <summary>The units of this part and the stand-in version each reports.</summary>
    Friend Shared ReadOnly Units As Object()() = {
        New Object() {"PII", IGOB.OverlayTypes.PII, "GOB50k79"},
        New Object() {"PODACTIVE", IGOB.OverlayTypes.PODActive, "GOB41e"},
        New Object() {"PODPASSIVE", IGOB.OverlayTypes.PODPassive, "GOB40H"},
        New Object() {"VL2000", IGOB.OverlayTypes.VL2000, ""},
        New Object() {"VL3000", IGOB.OverlayTypes.VL3000, "VL3000 v3.10"},
        New Object() {"VL5000", IGOB.OverlayTypes.VL5000, "VL5000 v.2.8"},
        New Object() {"VT150", IGOB.OverlayTypes.VT150, "VT150 Post Imperial Units"}}

    ''' <summary>Runs check on each unit named (all when none), saying which unit failed.</summary>
    Friend Shared Sub ForEachUnit(ByVal check As Action(Of String, IGOB.OverlayTypes, String), ParamArray names As String())
        ' Units run in table order, and an empty names list runs all seven. The filter uses
        ' Array.IndexOf, which compares exact strings, so a name must be spelled as in entry(0),
        ' such as "PODPASSIVE" and not "PODPassive". A name missing from the table, such as
        ' "XBOB4", matches no entry and runs nothing.
        For Each entry As Object() In Units
            If names.Length > 0 AndAlso Array.IndexOf(names, entry(0)) < 0 Then Continue For
            Try
                check(CStr(entry(0)), CType(entry(1), IGOB.OverlayTypes), CStr(entry(2)))
            Catch ex As Exception
                ' The first failure ends the loop. The rethrown message gets the unit's name in
                ' front, for example "VL2000: ...", and the original exception is kept as the
                ' inner exception.
                Throw New Exception(CStr(entry(0)) & ": " & ex.Message, ex)
            End Try
        Next
    End Sub

    Friend Shared Function Detect(ByVal port As String, ByVal type As IGOB.OverlayTypes) As IGOB
        ' A fresh GOB is made for each detection. The NotNull assertion makes a failed detection
        ' fail the test at this point, instead of as a null reference later in the test.
        Dim overlay As IGOB = New GOB().GetOverlay(port, type)
        Assert.NotNull(overlay)
        Return overlay
    End Function

    Friend Shared Sub Until(ByVal condition As Func(Of Boolean), Optional ByVal timeoutMs As Integer = 5000)
        ' The condition is polled every 50 ms until it holds or the deadline passes, which is
        ' about 100 polls at the default 5000 ms. A timeout returns without any error, so each
        ' caller follows with an Assert that makes the real check.
        Dim stopAt As Date = Now.AddMilliseconds(timeoutMs)
        While Not condition() And Now < stopAt
            Thread.Sleep(50)
        End While
    End Sub

    <Fact>
    Public Sub GetOverlay_finds_each_unit_by_its_type_and_release_frees_the_port()
        ' When RerunPrepared returns True, this process has handed the test to a prepared child
        ' process, so it only returns.
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version)
                Using u As OverlayUnit = Unit(name, "COM31")
                    Dim overlay As IGOB = Detect("COM31", type)
                    Assert.Equal(type, overlay.Type)
                    Assert.Equal("COM31", overlay.Port)
                    ' Only a prefix of the reported version is checked. VL2000 expects "", which
                    ' every string starts with, so for that unit any version passes.
                    Assert.StartsWith(version, overlay.Version)
                    overlay.ReleaseObject()
                    ' After ReleaseObject, Port reads "".
                    Assert.Equal("", overlay.Port)
                    ' Released, the port can be taken again.
                    Dim again As IGOB = Detect("COM31", type)
                    again.ReleaseObject()
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Title_and_page_text_reach_the_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version)
                Using u As OverlayUnit = Unit(name, "COM32")
                    Dim overlay As IGOB = Detect("COM32", type)
                    Try
                        overlay.TitleInfo.Text = "MH-12 to MH-13"
                        overlay.Style = IGOB.OverlayStyle.TitleOnly
                        overlay.Refresh(IDataRow.ValueType.Normal, True)
                        Until(Function() u.ScreenText.Contains("MH-12 to MH-13"))
                        Assert.Contains("MH-12 to MH-13", u.ScreenText)

                        overlay.Clear()
                        ' The test waits for an empty screen before it adds page rows. This lets
                        ' the later DoesNotContain show that Clear removed the title, not that
                        ' page text wrote over it.
                        Until(Function() u.ScreenText = "")
                        ' With Style set to None, only the two Data rows are expected on the
                        ' screen.
                        overlay.Style = IGOB.OverlayStyle.None
                        overlay.Data.Add("Main St, 8 in VCP")
                        overlay.Data.Add("Inspector J. Smith")
                        overlay.Refresh(IDataRow.ValueType.Normal, True)
                        Until(Function() u.ScreenText.Contains("Inspector J. Smith"))
                        Assert.Contains("Main St, 8 in VCP", u.ScreenText)
                        Assert.Contains("Inspector J. Smith", u.ScreenText)
                        Assert.DoesNotContain("MH-12", u.ScreenText)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Counter_is_preset_and_follows_the_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version)
                Using u As OverlayUnit = Unit(name, "COM33")
                    Dim overlay As IGOB = Detect("COM33", type)
                    Try
                        u.Moving = False
                        overlay.Location = 12.5F
                        Until(Function() Math.Abs(u.Counter - 12.5) < 0.01)
                        Assert.Equal(12.5, u.Counter, 2)
                        ' Once the unit moves again, Location must rise past 13.0 on its own. The
                        ' range check allows up to 30.0 for the counter's advance during the wait.
                        u.Moving = True
                        Until(Function() overlay.Location > 13.0F)
                        Assert.InRange(overlay.Location, 13.0F, 30.0F)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Counter_is_preset_behind_the_start()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("VT150", "COM38")
            Dim overlay As IGOB = Detect("COM38", IGOB.OverlayTypes.VT150)
            Try
                u.Moving = False
                ' A negative preset is used here. The wait condition adds 5.0 because the counter
                ' is expected at -5.0.
                overlay.Location = -5.0F
                Until(Function() Math.Abs(u.Counter + 5.0) < 0.01)
                Assert.Equal(-5.0, u.Counter, 2)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub A_title_of_two_lines_shows_both()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("VL5000", "COM39")
            Dim overlay As IGOB = Detect("COM39", IGOB.OverlayTypes.VL5000)
            Try
                ' The two title lines are joined by vbCrLf. The wait is for the second line, and
                ' both lines are then checked.
                overlay.TitleInfo.Text = "MH-12 to MH-13" & vbCrLf & "Main St"
                overlay.Style = IGOB.OverlayStyle.TitleOnly
                overlay.Refresh(IDataRow.ValueType.Normal, True)
                Until(Function() u.ScreenText.Contains("Main St"))
                Assert.Contains("MH-12 to MH-13", u.ScreenText)
                Assert.Contains("Main St", u.ScreenText)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Release_clears_the_unit_screen()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Dim check As Action(Of String, IGOB.OverlayTypes, String) =
            Sub(name, type, version)
                Using u As OverlayUnit = Unit(name, "COM40")
                    Dim overlay As IGOB = Detect("COM40", type)
                    overlay.Data.Add("Main St, 8 in VCP")
                    overlay.Refresh(IDataRow.ValueType.Normal, True)
                    Until(Function() u.ScreenText.Contains("Main St"))
                    overlay.ReleaseObject()
                    ' The screen text is trimmed before it is compared to "", so the check needs
                    ' only that no visible text is left.
                    Until(Function() u.ScreenText.Trim = "")
                    Assert.Equal("", u.ScreenText.Trim)
                End Using
            End Sub
        ' The names are in upper case to match the entries in the Units table.
        ForEachUnit(check, "PII", "PODPASSIVE", "VL2000", "VL5000", "VT150")
        ' This table passes a fourth value, feet, that the shared check does not take. The adapter
        ' drops it and passes the other three values through.
        OverlayUnitJobTests.ForEachUnit(Sub(name, type, version, feet) check(name, type, version), "XBOB4", "ISTOSD")
    End Sub

    <Fact>
    Public Sub Pressure_and_inclination_follow_the_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ForEachUnit(
            Sub(name, type, version)
                Using u As OverlayUnit = Unit(name, "COM34")
                    Dim overlay As IGOB = Detect("COM34", type)
                    Try
                        u.Moving = False
                        u.Pressure = 42
                        u.Inclination = 2.5
                        overlay.GroutPressure.MaxValue = 100
                        overlay.GroutPressure.Record = True
                        overlay.CameraInclination.Record = True
                        Dim x As Single = overlay.Location     ' VL5000 reads its sensors with the counter
                        Until(Function() Math.Abs(overlay.GroutPressure.Value - 42) < 0.2 And Math.Abs(overlay.CameraInclination.Value - 2.5) < 0.1)
                        ' The precision arguments round both sides before comparing: 0 digits for
                        ' pressure, so 42.1 counts as 42, and 1 digit for inclination.
                        Assert.Equal(42.0, overlay.GroutPressure.Value, 0)
                        Assert.Equal(2.5, overlay.CameraInclination.Value, 1)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub, "PII", "VL3000", "VL5000")
    End Sub

    <Fact>
    Public Sub Pii_volume_row_shows_the_volume_and_clock_row_the_time()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As PiiUnit = CType(Unit("PII", "COM35"), PiiUnit)
            Dim overlay As IGOB = Detect("COM35", IGOB.OverlayTypes.PII)
            Try
                u.Moving = False
                u.Volume = 12.5
                overlay.VolumePerMinute.Record = True
                ' An exact Single comparison works here because 12.5 can be represented exactly in
                ' binary.
                Until(Function() overlay.VolumePerMinute.Value = 12.5F)
                Dim row As IDataRow = overlay.Data.Add("")
                row.DataType = IDataRow.ValueType.Volume
                ' A row set to Volume is expected to hold the overlay's VolumePerMinute text
                ' followed by " gal".
                Assert.Contains(overlay.VolumePerMinute.ValueString & " gal", row.RawData)

                Dim clock As IDataRow = overlay.Data.Add("")
                clock.DataType = IDataRow.ValueType.RealTimeClock
                ' This takes the first five characters of the long time pattern, for example
                ' "14:07" from "14:07:33". The test then waits for these characters in what the
                ' unit received, not in what it shows on screen.
                Dim shown As String = Now.ToString("T").Substring(0, 5)
                Until(Function() u.Received.Contains(shown))
                Assert.Contains(shown, u.Received)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Device_calls_of_a_unit_class_reach_the_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("VL3000", "COM36")
            ' Here the VL3000 class runs the detection itself, without GOB. The result is cast
            ' back to VL3000 so that its own ToggleStatusLine can be called.
            Dim vl As VL3000 = CType(New VL3000().GetOverlay("COM36", IGOB.OverlayTypes.VL3000), VL3000)
            Try
                vl.ToggleStatusLine(VL3000.StatusLine.Two)
                Assert.True(u.WaitFor(ChrW(22) & "P"))
                vl.ToggleStatusLine(VL3000.StatusLine.One)
                Assert.True(u.WaitFor(ChrW(21)))
            Finally
                vl.ReleaseObject()
            End Try
        End Using
        Using u As OverlayUnit = Unit("PII", "COM37")
            Dim overlay As IGOB = Detect("COM37", IGOB.OverlayTypes.PII)
            Try
                overlay.GroutPressure.ZeroPressure()
                Assert.True(u.WaitFor("{pz}"))
                ' The title still reaches the unit after the zero.
                overlay.TitleInfo.Text = "MH-12 to MH-13"
                overlay.Style = IGOB.OverlayStyle.TitleOnly
                overlay.Refresh(IDataRow.ValueType.Normal, True)
                Until(Function() u.ScreenText.Contains("MH-12 to MH-13"))
                Assert.Contains("MH-12 to MH-13", u.ScreenText)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

End Class
