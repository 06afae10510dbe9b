' Side-scan positions and their conversions.
Public Class SSPosTests
    ''' <summary>
    ''' These limits are set through the type name, so they hold for every position here; xUnit runs
    ''' this before each test. With them, 12 h spans 1200 mm, 100 mm per hour from 6 h: 9 h is 300
    ''' mm, 0 h is 600 mm.
    ''' </summary>
    Public Sub New()
        sSSPos.startH = 6 : sSSPos.maxUnfoldMM = 1200 : sSSPos.maxRadiusMM = 150
    End Sub

    <Fact>
    Public Sub ClockHourAndUnfold_ConvertBothWays()
        Assert.Equal(300, New sSSPos(1.0!, 9.0!).UnfoldMM)
        Assert.Equal(9.0!, New sSSPos(1000, 300).ClockH)
        Dim p As New sSSPos(1.0!, 0.0!)
        Assert.Equal(12.0!, p.ClockH)
        Assert.Equal(600, p.UnfoldMM)
        Assert.Equal(150, p.RadiusMM)
        Assert.Equal(90.0!, New sSSPos(1.0!, 3.0!).AngleDEG)
        Assert.Equal(CSng(Math.PI), New sSSPos(1.0!, 6.0!).AngleRAD, 5)
    End Sub

    <Fact>
    Public Sub Strings_RoundTheHourAndMeasureFromTheInvertDistance()
        Dim p As New sSSPos(12.5!, 12.6!)
        Assert.Equal((12.5).ToString("0.00") & ";1", p.ToWinCanString)
        ' 15000 mm less 12.5 m gives 2.500 m; the hour 12.6 rounds to 1; False gives feet, 12.5 /
        ' 0.3048 = 41.01.
        Assert.Equal((2.5).ToString("0.000") & " m, 1h", p.GetString(True, 15000))
        Assert.Equal((-12.5).ToString("0.00") & " m", p.GetDistString(True, 0))
        Assert.Equal((41.01).ToString("0.00") & "', 1 h", p.GetString(False, 0))
    End Sub

    <Fact>
    Public Sub Vec3D_RoundTripsAndLengthsUseUnfoldAndRadius()
        Dim p As New sSSPos(2000, 0)
        Dim v As New TORLATIX.Core.clsVec3
        v.x = 0 : v.y = 100 : v.z = 2000
        p.Vec3D = v
        Assert.Equal(12.0!, p.ClockH)
        Assert.Equal(100, p.RadiusMM)
        Assert.Equal(90.0!, p.GetDegrees())
        Assert.Equal(100.0!, p.Vec3D.y, 3)
        Dim a As New sSSPos(1000, 0, 100), b As New sSSPos(1300, 400, 100)
        Assert.Equal(500.0!, a.Length2DToPos(b))
        ' Unfold 400 is 4 h, or 120°, so the chord at radius 100 is 2·100·sin 60°, whose square is
        ' 3·100²; the 2D length is √(300² + 400²) = 500.
        Assert.Equal(CSng(Math.Sqrt(300 * 300 + 3 * 100 * 100)), a.Length3DToPos(b), 1)
    End Sub
End Class
