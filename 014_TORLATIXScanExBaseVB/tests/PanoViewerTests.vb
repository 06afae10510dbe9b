' The panorama viewer wrapper joined to 005's viewer.
Public Class PanoViewerTests
    <Fact>
    Public Sub ShowAtADistance_ReadsItBack_FollowsTheMenu_AndSnapshots()
        ' The form is shown so that both window handles exist before the viewer is created on
        ' them.
        Using frm As New Form With {.ClientSize = New Size(320, 240)}, pnl As New Panel With {.Dock = DockStyle.Fill}
            frm.Controls.Add(pnl)
            frm.Show()
            Dim viewer As New clsPanoViewer(frm.Handle, pnl.Handle, "film.ipf")
            viewer.ViewPhiDeg = 30
            viewer.Show(True, 12345)
            Assert.Equal(12345, viewer.GetDistanceMM())
            ' The menu command three above the server's lowest ID changes the view angle: 30 is
            ' set before, 45 is read after.
            viewer.SendMenuCommand(viewer.GetServerMinMenuID() + 3)
            viewer.GetDistanceMM()
            Assert.Equal(45, viewer.ViewPhiDeg)
            Dim bmp As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".bmp")
            Assert.True(viewer.DigPicture(bmp))
            Assert.True(System.IO.File.Exists(bmp))
            System.IO.File.Delete(bmp)
            viewer.Dispose()
            Assert.False(viewer.IsCreated)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutAViewer_EveryCallIsSkipped()
        ' Made without windows, the viewer skips every call: Show does nothing, and the queries
        ' return -1, 0 and False instead of failing.
        Dim viewer As New clsPanoViewer()
        viewer.Show(True, 1000)
        Assert.False(viewer.IsCreated)
        Assert.Equal(-1, viewer.GetServerMinMenuID())
        Assert.Equal(0, viewer.GetDistanceMM())
        Assert.False(viewer.DigPicture("x.bmp"))
    End Sub
End Class
