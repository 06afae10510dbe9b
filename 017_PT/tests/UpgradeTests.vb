Imports PT.NASSCO

''' <summary>PTPACPUpgrade, as export, Convert and Prisma's New/F3 run it on an older LorriLia file.</summary>
Public Class UpgradeTests

    ' The MACP and LACP 6.0 stages move values through Jet's UPDATE … INNER JOIN
    ' (ChangeRequirenessField, Evidence_Surcharge, Channel_Installed, legacy FBEM/FBES codes,
    ' Tap_Location) and UPDATE t AS A SET A.x, and add the LACP fitting codes to the template's
    ' ConditionCodes.
    <Fact>
    Public Sub Upgrade_of_an_older_file_moves_its_values_into_the_version_6_columns()
        Dim ptd = Path.Combine(NewFolder("upgrade"), "Old.ptd")
        File.Copy(LorriLiaTemplate, ptd, True)
        ' The template as MACP/LACP 5 had it: yes/no surcharge and channel, lateral Tap_Location
        ' and Measured_From, without the columns that 6.0 adds.
        Exec(ptd, "UPDATE Variables SET VariableValue = '5' WHERE VariableName IN ('MACPMajorVersion', 'LACPMajorVersion');" &
                  String.Concat({"Cover_Type_Hatch_Single", "Cover_Type_Hatch_Double", "Cover_Condition_Restraint_Missing", "Cover_Condition_Restraint_Defective",
                                 "Insert_Condition_Corroded", "Adjustment_Ring_Material", "Seal_Condition_Missing", "InspectionLevel", "AdditionalComponentInfo",
                                 "Evidence_Surcharge", "Channel_Installed"}.Select(Function(c) "ALTER TABLE Manholes DROP COLUMN " & c & ";")) &
                  "ALTER TABLE Manholes ADD COLUMN Evidence_Surcharge BIT; ALTER TABLE Manholes ADD COLUMN Channel_Installed BIT;" &
                  "ALTER TABLE Details DROP COLUMN Step; ALTER TABLE MHRuns DROP COLUMN Pipe_Condition;" &
                  "ALTER TABLE Connections DROP COLUMN Clock_Position; ALTER TABLE Connections DROP COLUMN IsImperial; ALTER TABLE Connections DROP COLUMN Start_Manhole;" &
                  "ALTER TABLE Connections ADD COLUMN Reverse_Setup BIT; ALTER TABLE Connections ADD COLUMN Measured_From TEXT(50);" &
                  "INSERT INTO Manholes (MHID, Manhole_Number, Evidence_Surcharge, Channel_Installed) VALUES (5, 'MH9', -1, 0);" &
                  "INSERT INTO Runs (RunID, Upstream_MH, Downstream_MH) VALUES (1, 'MH1', 'MH2');" &
                  "INSERT INTO Connections (ConnectionID, Tap_Location, Measured_From) VALUES (7, '12', 'MH1');" &
                  "INSERT INTO RunsConns (RunID, ConnectionID) VALUES (1, 7);" &
                  "INSERT INTO Details (DetailID, ConnectionID, ConditionCode, Comment) VALUES (20, 7, 'FBEM', 'Old'), (21, 7, 'FBES', NULL);")
        ' A failed step shows the upgrade's Abort/Retry/Ignore box: Abort ends it with False.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Visible)
                               If box IsNot Nothing Then box.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Abort").PerformClick()
                           End Sub
        t.Start()
        Dim upgrade As New PTPACPUpgrade
        upgrade.LorriLiaPACPDB = ptd
        Dim upgraded = upgrade.UpgradeDB()
        t.Dispose()
        Assert.True(upgraded)
        Assert.Equal("Yes/Not known/INVALID", Scalar(ptd, "SELECT Evidence_Surcharge || '/' || Channel_Installed || '/' || MH_Use FROM Manholes"))
        Assert.Equal("MGO Old; Legacy Code: FBEM|MGO Legacy Code: FBES", Scalar(ptd, "SELECT group_concat(ConditionCode || ' ' || Comment, '|') FROM Details"))
        Assert.Equal("12.0/Upstream/INVALID", Scalar(ptd, "SELECT Distance || '/' || Start_Manhole || '/' || Lateral_Segment_Reference FROM Connections"))
        Assert.Equal(16L, CLng(Scalar(ptd, "SELECT COUNT(*) FROM ConditionCodes WHERE ConditionCode LIKE 'FBE__%' AND Used")))
    End Sub

End Class
