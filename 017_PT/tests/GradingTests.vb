Imports PT.NASSCO

''' <summary>Grading of LorriLia and exchange files from the Grading tab.</summary>
Public Class GradingTests

    <Fact>
    Public Sub Grading_scores_the_LorriLia_file_and_the_exchange_file()
        Dim dir = NewFolder("grading")
        Dim ptd = LorriLiaFile(dir)
        Exec(ptd, "INSERT INTO Details (DetailID, RunID, ConditionCode, Footage, Position_From, Position_To) VALUES (40,1,'FL',20,1,3),(41,1,'BSV',30,12,NULL)")
        Dim mdb = Path.Combine(dir, "Out.mdb")
        File.Copy(ExchangeTemplate, mdb)
        Exec(mdb, "INSERT INTO Inspections (InspectionID, Upstream_MH, Downstream_MH, IsImperial) VALUES (1,'A','B',1);" &
                  "INSERT INTO Conditions (ConditionID, InspectionID, Distance, PACP_Code, Clock_At_From, Clock_To) VALUES (1,1,0,'AMH',NULL,NULL),(2,1,20,'FL',1,3),(3,1,30,'BSV',12,NULL),(4,1,50,'AMH',NULL,NULL)")
        ' The grading module is switched on by /config; the test starts behind it, with the
        ' exchanger the Grading tab drives.
        Using nx As New NASSCOExchange
            nx.PACPorLACP_DBPath = mdb
            Assert.True(nx.ExchangeFileGradeV4())
            nx.LorriLiaDBPath = ptd
            Assert.True(nx.LorriLiaFileGrade())
        End Using
        ' FL (grade 3) and BSV (grade 5): quick rating 5131, structural rating 8 and index 4 in
        ' the exchange file's custom fields under the labels grading set.
        Assert.Equal("Structural Quick", Scalar(mdb, "SELECT Label FROM Custom_Labels WHERE Field_Name = 'Custom_Field_Eight'"))
        Assert.Equal("8|4.000|5131", Scalar(mdb, "SELECT Custom_Field_Two || '|' || Custom_Field_Five || '|' || Custom_Field_Eight FROM Custom_Fields WHERE InspectionID = 1"))
        Assert.Equal("5131", Scalar(ptd, "SELECT Structural_Quick FROM Runs WHERE RunID = 1"))
        Assert.Equal(5L, CLng(Scalar(ptd, "SELECT Structural_Grade_5 FROM Runs WHERE RunID = 1")))
    End Sub

    ' A break at one clock position (from and to equal) covers that one position and grades 3.
    <Fact>
    Public Sub A_break_at_one_clock_position_grades_3()
        Dim ptd = LorriLiaFile(NewFolder("gradingbreak"))
        Exec(ptd, "INSERT INTO Details (DetailID, RunID, ConditionCode, Footage, Position_From, Position_To) VALUES (40,1,'B',20,3,3)")
        Using nx As New NASSCOExchange
            nx.LorriLiaDBPath = ptd
            Assert.True(nx.LorriLiaFileGrade())
        End Using
        Assert.Equal("3|0", Scalar(ptd, "SELECT Structural_Grade_3 || '|' || Structural_Grade_5 FROM Runs WHERE RunID = 1"))
    End Sub
End Class
