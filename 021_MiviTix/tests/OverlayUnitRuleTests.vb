' The framing, checksum, CRC and reply-parsing rules the XBob4, iPek, MIRAVEL, Rausch, K2, ProData
' and ISTOSD drivers rest on, and the row bookkeeping and sensor ranges they share.
Imports MiviTix
Imports Microsoft.Win32
Imports MiviTix.Tests.OverlayJobTests

Public Class OverlayUnitRuleTests

    <Fact>
    Public Sub Rausch_data_frame_with_a_bad_checksum_is_refused_and_asked_again()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As RauschUnit = CType(Unit("RAUSCH", "COM61"), RauschUnit)
            Dim overlay As IGOB = Detect("COM61", IGOB.OverlayTypes.Rausch)
            Try
                u.Moving = False
                ' With the counter still at 33.3, the first good frame gives exactly that reading.
                u.Counter = 33.3
                ' Cleared so that Received holds only the replies to this read.
                u.ClearReceived()
                ' The next two data frames from the unit carry a bad checksum, and the third one
                ' is good.
                u.CorruptReplies = 2
                ' A single read of Location must get past both bad frames and return the good
                ' value.
                Assert.Equal(33.3F, overlay.Location)
                ' CorruptReplies counts down once per corrupted frame, so 0 shows both bad frames
                ' were sent.
                Assert.Equal(0, u.CorruptReplies)
                ' Each bad frame was answered with NAK, the good one with ACK.
                Assert.Equal(2, u.Received.Count(Function(c) c = ChrW(21)))
                Assert.EndsWith(ChrW(6), u.Received)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Rausch_read_gives_up_when_every_data_frame_has_a_bad_checksum()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As RauschUnit = CType(Unit("RAUSCH", "COM67"), RauschUnit)
            Dim overlay As IGOB = Detect("COM67", IGOB.OverlayTypes.Rausch)
            Try
                u.Moving = False
                u.Counter = 33.3
                ' This first read succeeds and becomes the last good reading.
                Assert.Equal(33.3F, overlay.Location)
                ' The new value 44.4 never arrives cleanly, so it must not be what the read
                ' returns.
                u.Counter = 44.4
                u.CorruptReplies = 1000
                Dim got As Single = 0
                ' The read runs on a background thread, so a read that never gives up cannot hold
                ' the test past the 20-second join.
                Dim reader As New Thread(Sub() got = overlay.Location)
                reader.IsBackground = True
                reader.Start()
                Dim ended As Boolean = reader.Join(20000)
                ' The number of frames sent is how far the count fell from 1000.
                Dim frames As Integer = 1000 - u.CorruptReplies
                u.CorruptReplies = 0
                Assert.True(ended, "the read was still asking again after " & frames & " bad frames")
                ' The first frame and ten asked again, then the last good reading stays.
                Assert.Equal(11, frames)
                Assert.Equal(33.3F, got)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub K2_reply_with_a_bad_CRC_gets_one_resend_of_the_request()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As K2Unit = CType(Unit("K2", "COM62"), K2Unit)
            Dim overlay As IGOB = Detect("COM62", IGOB.OverlayTypes.K2)
            Try
                u.Moving = False
                ' After one bad reply, the driver resends once and the second reply is good, so
                ' the request appears twice and the preset holds.
                u.CorruptStatus = 1
                overlay.Location = 12.5F
                ' SentCount counts exact matches, so only this preset's request, with 12.5 written
                ' as 012.500, is counted.
                Assert.Equal(2, SentCount(u, "DIST=012.500"))
                Assert.Equal(12.5F, overlay.Location)
                ' Two bad replies in a row: the request goes out twice and is given up.
                u.CorruptStatus = 2
                overlay.Location = 14.5F
                Assert.Equal(2, SentCount(u, "DIST=014.500"))
                ' Both corrupt replies were used up, and no third request followed them.
                Assert.Equal(0, u.CorruptStatus)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    Private Shared Function SentCount(ByVal u As K2Unit, ByVal text As String) As Integer
        ' The list is read under its own lock so the count sees a whole list.
        SyncLock u.Requests
            Return u.Requests.Where(Function(r) r = text).Count
        End SyncLock
    End Function

    <Fact>
    Public Sub K2_takes_the_serial_number_the_unit_expects()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As K2Unit = CType(Unit("K2", "COM63"), K2Unit)
            Dim overlay As IGOB = Detect("COM63", IGOB.OverlayTypes.K2)
            Try
                u.Moving = False
                ' The unit now expects serial 7, so the preset below lands only if the driver
                ' sends that serial.
                u.Serial = 7
                overlay.Location = 12.5F
                Until(Function() u.Counter = 12.5)
                Assert.Equal(12.5, u.Counter)
                Assert.Equal(12.5F, overlay.Location)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub A_row_after_a_removed_location_row_still_reaches_the_unit()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("IPEK", "COM64")
            Dim overlay As IGOB = Detect("COM64", IGOB.OverlayTypes.iPek)
            Try
                overlay.Data.Add("Main St, 8 in VCP")
                ' The rows sit at indexes 0, 1 and 2 before the middle one becomes a location row.
                Dim footage As IDataRow = overlay.Data.Add("")
                Dim note As IDataRow = overlay.Data.Add("Inspector J. Smith")
                ' The unit draws its own counter, so iPek drops a location row at once.
                footage.DataType = IDataRow.ValueType.Location
                ' Dropping the location row leaves two rows and moves the note from index 2 to
                ' index 1.
                Assert.Equal(2, overlay.Data.Count)
                Assert.Equal(1, note.Index)
                ' The edit after the shift must still reach the unit, so the driver has to use the
                ' row's new index.
                note.RawData = "Lateral at 3 o'clock"
                Until(Function() u.ScreenText.Contains("Lateral at 3 o'clock"))
                Assert.Contains("Lateral at 3 o'clock", u.ScreenText)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub IPek_tilt_is_read_when_enabled_over_its_whole_range()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        ' The driver reads its tilt only when the preferences switch it on (the registry of this machine).
        Const Prefs As String = "SOFTWARE\Mirelia Technologies\LorriLia Scan\Prefs"
        ' Whether the key already existed decides the cleanup: a key that existed loses only the
        ' two values, and otherwise the whole tree created here is deleted.
        Dim existed As Boolean = Registry.LocalMachine.OpenSubKey(Prefs) IsNot Nothing
        Try
            ' Legacy tilt, new tilt, then legacy tilt whose reply comes after two stray bytes.
            For pass As Integer = 0 To 2
                Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(Prefs)
                    ' Tilt reading is switched on in every pass; the second value is "True" only
                    ' on pass 1.
                    key.SetValue("iPekInclinationEnable", "True")
                    key.SetValue("iPekNewInclination", (pass = 1).ToString)
                End Using
                ' Pass 2 uses the subclass below, which puts extra bytes ahead of the tilt reply.
                Using u As OverlayUnit = If(pass = 2, New IPekWithBytesBeforeTilt("COM65"), Unit("IPEK", "COM65"))
                    Dim overlay As IGOB = Detect("COM65", IGOB.OverlayTypes.iPek)
                    Try
                        Assert.True(overlay.CameraInclination.Enabled)
                        u.Moving = False
                        ' Each pass must read back a tilt of 8.0, within 0.05.
                        u.Inclination = 8.0
                        Until(Function() Math.Abs(overlay.CameraInclination.Value - 8) < 0.05)
                        Assert.Equal(8.0, overlay.CameraInclination.Value, 1)
                    Finally
                        overlay.ReleaseObject()
                    End Try
                End Using
            Next
        Finally
            If existed Then
                Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(Prefs, True)
                    key.DeleteValue("iPekInclinationEnable", False)
                    key.DeleteValue("iPekNewInclination", False)
                End Using
            Else
                ' Deletes the parent of Prefs and everything below it, without throwing if it is
                ' already gone.
                Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Mirelia Technologies\LorriLia Scan", False)
            End If
        End Try
    End Sub

    ''' <summary>An iPek whose legacy tilt reply comes after two stray bytes.</summary>
    Private Class IPekWithBytesBeforeTilt
        Inherits IPekUnit
        Public Sub New(ByVal port As String)
            MyBase.New(port)
        End Sub
        Protected Overrides Sub Receive(ByVal data As Byte())
            ' For a request whose second and third bytes are 32 and 1, the bytes 6, 0, 0 go out
            ' first and the base class then answers as usual; the length check guards both index
            ' reads.
            If data.Length > 2 AndAlso data(1) = 32 AndAlso data(2) = 1 Then Send(New Byte() {6, 0, 0})
            MyBase.Receive(data)
        End Sub
    End Class

    <Fact>
    Public Sub Colours_go_out_as_unit_commands_and_the_XBob4_screen_size_is_read_from_it()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using u As OverlayUnit = Unit("XBOB4", "COM66")
            Dim overlay As IGOB = Detect("COM66", IGOB.OverlayTypes.XBob4)
            Try
                ' Rows and columns come from the cursor report after a move past the corner.
                Assert.Equal(XBob4Unit.Rows, CType(overlay.Fonts.ActiveFont, IFont).Rows)
                Assert.Equal(XBob4Unit.Columns, CType(overlay.Fonts.ActiveFont, IFont).Columns)
                overlay.ColorSet(IDataRow.DataColor.Black, IDataRow.DataColor.White)
                overlay.Data.Add("Main St")
                overlay.Refresh(IDataRow.ValueType.Normal, True)
                ' The row is sent after an escape cursor move to 0;0 and an escape attribute
                ' sequence that follows from the colour choice.
                Assert.True(u.WaitFor(ChrW(27) & "[0;0H" & ChrW(27) & "[74mMain St"))
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
        Using u As K2Unit = CType(Unit("K2", "COM66"), K2Unit)
            Dim overlay As IGOB = Detect("COM66", IGOB.OverlayTypes.K2)
            Try
                ' The K2 starts with no outline, and black-on-white text must switch it to INVERT
                ' once the row is refreshed.
                Assert.Equal("NONE", u.Outline)
                overlay.ColorSet(IDataRow.DataColor.Black, IDataRow.DataColor.White)
                overlay.Data.Add("Main St")
                overlay.Refresh(IDataRow.ValueType.Normal, True)
                Until(Function() u.Outline = "INVERT")
                Assert.Equal("INVERT", u.Outline)
            Finally
                overlay.ReleaseObject()
            End Try
        End Using
    End Sub

End Class
