Namespace PT.LorriLia
''' <summary>
''' The inspection jobs' members that the given files call and do not hold (open, new, save, tag,
''' locate, scanner launch, row selection). Their bodies come with the inspection, import/snapshot
''' and video issues; until then each says so when it is reached.
''' </summary>
Partial Public Class RalnoVo

    Private Sub FileOpen()
        Throw New NotImplementedException("FileOpen: inspection jobs")
    End Sub

    Private Function SaveData() As Boolean
        Throw New NotImplementedException("SaveData: inspection jobs")
    End Function

    Private Sub TagObservation()
        Throw New NotImplementedException("TagObservation: inspection jobs")
    End Sub

    Private Sub LaunchScanner()
        Throw New NotImplementedException("LaunchScanner: inspection jobs")
    End Sub

    Private Sub UpdateLocation()
    End Sub

    Private Sub UpdateIncidentListMeasureFrom()
    End Sub

    Private Sub StartNewInspection(ByVal DBPath As String, ByVal Type As InspectionType)
        Throw New NotImplementedException("StartNewInspection: inspection jobs")
    End Sub

    Private Sub OpenInspection(ByVal DBPath As String, ByVal IPFPath As String, ByVal Type As InspectionType, ByVal NewInspection As Boolean, ByVal InspectionID As Integer)
        Throw New NotImplementedException("OpenInspection: inspection jobs")
    End Sub

    Private Sub lvwDetails_RowSelected(ByVal index As Integer) Handles lvwDetails.RowSelected
    End Sub

    Private Sub MainlineCustomerMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        StartNewInspection(DirectCast(sender, PTToolstripMenuItem).DBPath, InspectionType.Mainline)
    End Sub

    Private Sub MainlineCustomerMenufromIPF_Click(ByVal sender As Object, ByVal e As EventArgs)
        Throw New NotImplementedException("New mainline inspection from IPF: inspection jobs")
    End Sub

    Private Sub ManholeCustomerMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        StartNewInspection(DirectCast(sender, PTToolstripMenuItem).DBPath, InspectionType.Manhole)
    End Sub

    Private Sub ManholeCustomerMenufromIPF_Click(ByVal sender As Object, ByVal e As EventArgs)
        Throw New NotImplementedException("New manhole inspection from IPF: inspection jobs")
    End Sub

End Class
End Namespace
