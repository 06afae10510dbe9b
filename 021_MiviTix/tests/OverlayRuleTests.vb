' The rules the overlay jobs rest on: port names, detection order and failure, compensation, the
' Pii capability mask, fonts, and the style and colour commands.
Imports MiviTix
Imports MiviTix.Tests.OverlayJobTests

Public Class OverlayRuleTests

    <Fact>
    Public Sub Port_names_are_normalised_and_device_paths_kept()
        ' A True result means the body runs in the prepared child process instead, so this copy
        ' returns at once; every test below opens the same way.
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("PII", "COM41")
            ' Three spellings of one port: a lowercase "comm" prefix, a bare number, and the
            ' unit's device path.
            For Each given As String In New String() {"comm41", "41", u.PortPath}
                Dim overlay As IGOB = Detect(given, IGOB.OverlayTypes.PII)
                ' A name starting with "/" is a device path and comes back unchanged; both other
                ' spellings come back as COM41.
                Assert.Equal(If(given.StartsWith("/"), given, "COM41"), overlay.Port)
                ' Released on each pass, since all three detections open the same unit.
                overlay.ReleaseObject()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub All_types_are_tried_in_order_and_each_failure_is_reported()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("VL2000", "COM42")
            Dim finder As New GOB
            Dim reported As New List(Of String)
            ' The handler gets error, overlay type, port and extra info; it keeps the first three
            ' in the order type, error, port, to match strings such as "PII Status COM42".
            AddHandler finder.DetectionError, Sub(e, o, p, info) reported.Add(o.ToString & " " & e.ToString & " " & p)
            Dim overlay As IGOB = finder.GetOverlay("COM42", IGOB.OverlayTypes.None)
            Assert.NotNull(overlay)
            Assert.Equal(IGOB.OverlayTypes.VL2000, overlay.Type)
            ' Each type tried before the VL2000 reports that it got no status.
            Assert.Equal(New String() {"PII Status COM42", "PODActive Status COM42", "PODPassive Status COM42", "VL3000 Status COM42"}, reported.ToArray())
            overlay.ReleaseObject()

            reported.Clear()
            Assert.Null(finder.GetOverlay("COM42", IGOB.OverlayTypes.VT150))
            Assert.Equal(New String() {"VT150 Status COM42"}, reported.ToArray())
            reported.Clear()
            ' No unit listens on COM49, so the failure is at the port itself and is reported as
            ' CommPortError rather than Status.
            Assert.Null(finder.GetOverlay("COM49", IGOB.OverlayTypes.PII))
            Assert.Equal(New String() {"PII CommPortError COM49"}, reported.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Compensation_scales_the_counter_both_ways()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' Runs only for the two POD units named at the end.
        ForEachUnit(
            Sub(name, type, version)
                Using u As OverlayUnit = Unit(name, "COM43")
                    Dim overlay As IGOB = Detect("COM43", type)
                    Try
                        u.Moving = False
                        ' Enabled as made (value 1), the counter goes out unchanged.
                        overlay.Compensation.Enabled = True
                        overlay.Location = 12.5F
                        Until(Function() u.Counter = 12.5)
                        Assert.Equal(12.5, u.Counter, 2)
                        ' At 2 the unit counts half the distance, its reports are doubled, and
                        ' the location set reads back as set.
                        overlay.Compensation.Value = 2
                        ' At value 2, setting 40 sends 40 / 2 = 20 to the unit.
                        overlay.Location = 40.0F
                        Assert.Equal(40.0F, overlay.Location)
                        Until(Function() u.Counter = 20.0)
                        Assert.Equal(20.0, u.Counter, 2)
                        ' The reverse direction: the unit reports 30, which the driver scales by 2
                        ' and shows as 60.
                        u.Counter = 30.0
                        Until(Function() overlay.Location = 60.0F)
                        Assert.Equal(60.0F, overlay.Location)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            End Sub, "PODACTIVE", "PODPASSIVE")
    End Sub

    <Fact>
    Public Sub Pii_capability_letter_enables_only_its_sensors()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' The cast is needed because Capabilities is set on PiiUnit.
        Using u As PiiUnit = CType(Unit("PII", "COM44"), PiiUnit)
            u.Capabilities = "E"    ' 69 = 64 + volume 1 + pressure 4
            Dim overlay As IGOB = Detect("COM44", IGOB.OverlayTypes.PII)
            Try
                ' The version carries the mask number, 69, after its fixed prefix.
                Assert.Equal("GOB50k69", overlay.Version)
                ' The mask has the volume and pressure bits set but not the inclination or lateral
                ' ones, so only those two sensors come on.
                Assert.True(overlay.VolumePerMinute.Enabled)
                Assert.True(overlay.GroutPressure.Enabled)
                Assert.False(overlay.CameraInclination.Enabled)
                Assert.False(overlay.Lateral.Enabled)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Fonts_are_read_from_the_unit_and_a_chosen_font_is_selected_on_it()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As GobUnit = CType(Unit("PODPASSIVE", "COM45"), GobUnit)
            Dim overlay As IGOB = Detect("COM45", IGOB.OverlayTypes.PODPassive)
            Try
                Assert.Equal(4, overlay.Fonts.Total)
                Assert.Equal(3, overlay.Fonts.FontTotal)
                Assert.Equal(1, overlay.Fonts.GraphicTotal)
                Assert.Equal(40, CType(overlay.Fonts.ActiveFont, IFont).Columns)
                Assert.Equal(16, CType(overlay.Fonts.ActiveFont, IFont).Rows)
                ' The room for text is the font's width: a 45-character row does not go out whole.
                overlay.Data.Add(New String("x"c, 45))
                ' The row is 5 characters longer than the 40 columns of the active font.
                overlay.Refresh(IDataRow.ValueType.Normal, True)
                ' A run of exactly 40 shows the row was cut at the column count rather than
                ' dropped.
                Until(Function() u.ScreenText.Contains(New String("x"c, 40)))
                Assert.Contains(New String("x"c, 40), u.ScreenText)
                Assert.DoesNotContain(New String("x"c, 41), u.ScreenText)

                ' ActiveFont is set by index but read back as an IFont, whose Index then matches.
                overlay.Fonts.ActiveFont = 2
                ' The selection goes out to the unit, which records it as its own ActiveFont.
                Until(Function() u.ActiveFont = 2)
                Assert.Equal(2, u.ActiveFont)
                Assert.Equal(2, CType(overlay.Fonts.ActiveFont, IFont).Index)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Colours_and_footage_style_go_out_as_unit_commands()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("PII", "COM46")
            Dim overlay As IGOB = Detect("COM46", IGOB.OverlayTypes.PII)
            Try
                ' The colour command and the row text must arrive together as this exact sequence.
                overlay.ColorSet(IDataRow.DataColor.Black, IDataRow.DataColor.White)
                overlay.Data.Add("Main St")
                overlay.Refresh(IDataRow.ValueType.Normal, True)
                Assert.True(u.WaitFor("{C0000{VW{OBMain St"))
                ' Cleared so the next wait matches only bytes sent after the style change.
                u.ClearReceived()
                overlay.Style = IGOB.OverlayStyle.Labels Or IGOB.OverlayStyle.FootageOnly
                ' With Labels and FootageOnly set, a location change sends the footage line,
                ' showing 5.0 as 0005.0 after its label.
                overlay.Location = 5.0F
                Assert.True(u.WaitFor("}ldFeet: 0005.0 }"))
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

End Class
