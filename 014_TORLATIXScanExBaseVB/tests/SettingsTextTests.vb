' Analyser, print and layout settings lines; form state; print cell.
Public Class SettingsTextTests
    <Fact>
    Public Sub AnalyserSettings_RoundTripThroughTheLine_AndAShortLineGivesTheFallbacks()
        Dim a As New clsAnalyserSettings()
        a.sLabelJoint = "J" : a.oPenJoints.Width = 3 : a.oPenLaterals.DashStyle = Drawing2D.DashStyle.Dot
        a.eGraphicLateral = enmGraphicTool.Ellipse : a.iMinLateralProbabilty = 70
        ' The second object is built from the first one's line, so equal lines mean every field
        ' survived the round trip.
        Dim b As New clsAnalyserSettings(a.ToString)
        Assert.Equal(a.ToString, b.ToString)
        Assert.Equal(3.0!, b.oPenJoints.Width)
        Assert.Equal(Drawing2D.DashStyle.Dot, b.oPenLaterals.DashStyle)
        Assert.Equal(enmGraphicTool.Ellipse, b.eGraphicLateral)
        ' A line with too few fields is not read field by field: though it starts with False,
        ' bInsertJoints stays True and the joint pen keeps its green dash-dot fallback.
        Dim c As New clsAnalyserSettings("False;False")
        Assert.True(c.bInsertJoints)
        Assert.Equal(Color.Green.ToArgb, c.oPenJoints.Color.ToArgb)
        Assert.Equal(Drawing2D.DashStyle.DashDot, c.oPenJoints.DashStyle)
    End Sub

    <Fact>
    Public Sub Pen2String_WritesThreeFields_String2DashStyleReadsNameOrNumber()
        Using p As New Pen(Color.FromArgb(255, 1, 2, 3), 2)
            p.DashStyle = Drawing2D.DashStyle.DashDotDot
            Assert.Equal("2;" & Color.FromArgb(255, 1, 2, 3).ToArgb & ";DashDotDot", Pen2String(p))
        End Using
        Assert.Equal(Drawing2D.DashStyle.Dash, String2DashStyle("dash"))
        ' Enum.Parse takes a number given as text as well as a name; DashStyle value 2 is Dot.
        Assert.Equal(Drawing2D.DashStyle.Dot, String2DashStyle("2"))
        Assert.Equal(enmGraphicTool.Measure2D, String2GraphicTool(GraphicTool2String(enmGraphicTool.Measure2D)))
    End Sub

    <Fact>
    Public Sub PrintSettings_RoundTrip_ZeroMarginFallsBack_WrongCountKeepsDefaults()
        Dim line As String = "1;9;Pipe;Letter;2;False;30;0;12;10"
        Dim s As New clsPrintSettings(line)
        ' The eighth field, 0, comes back as 15.
        Assert.Equal("1;9;Pipe;Letter;2;False;30;15;12;10", s.ToString)
        Assert.Equal(s.ToString, New clsPrintSettings(s.ToString.Split(";"c)).ToString)
        ' Three fields instead of ten leave every default in place.
        Assert.Equal(New clsPrintSettings().ToString, New clsPrintSettings("a;b;c").ToString)
        ' A ';' inside the label is written as '_', so the line keeps its ten fields.
        Assert.Equal("1;9;Pipe_1;Letter;2;False;30;15;12;10", New clsPrintSettings(New clsPrintSettings(line) With {.filterLabel = "Pipe;1"}.ToString).ToString)
    End Sub

    <Fact>
    Public Sub WndLayout_WritesFortyOneFields()
        ' The ';' in the name becomes '_' in field 0; field 27 holds the front view type as its
        ' number (Panorama = 1), and field 40 holds the 3D view's top-most flag.
        Dim l As New clsWndLayout("my;layout") With {.frontviewType = enmFrontViewType.Panorama, .d3dviewIsTopMost = True}
        Dim f() As String = l.ToString.Split(";"c)
        Assert.Equal(clsWndLayout.stdString.Split(";"c).Length, f.Length)
        Assert.Equal("my_layout", f(0))
        Assert.Equal("1", f(27))
        Assert.Equal("True", f(40))
    End Sub

    <Fact>
    Public Sub FormState_RestoresWhatMaximizeSaved_AndPrintCellDrawsItsSeparator()
        Using frm As New Form With {.Bounds = New Rectangle(10, 20, 300, 200), .TopMost = False}
            frm.Show()
            Dim state As New clsFormState
            Dim before As Rectangle = frm.Bounds
            ' Maximize records the form's state and makes it top-most; Restore must bring back the
            ' same bounds and a sizable border.
            state.Maximize(frm)
            Assert.True(state.IsMaximized)
            Assert.True(frm.TopMost)
            state.Restore(frm)
            Assert.False(state.IsMaximized)
            Assert.Equal(before, frm.Bounds)
            Assert.Equal(FormBorderStyle.Sizable, frm.FormBorderStyle)
        End Using
        Using page As New Bitmap(60, 30), g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            Dim cell As New clsPrintCell("", "", SystemFonts.DefaultFont, SystemFonts.DefaultFont, New Rectangle(0, 0, 40, 20), 1, 1, True)
            cell.Draw(g)
            ' The cell's rectangle ends at x = 40, so the black pixel there at mid-height is the
            ' separator drawn on its right edge.
            Assert.Equal(Color.Black.ToArgb, page.GetPixel(40, 10).ToArgb)
        End Using
    End Sub
End Class
