Imports System.IO

Namespace PT.LorriLia
''' <summary>
''' The scanner launch (File menu and toolbar): starts the MIRAVEL scanner program, first asking
''' for it where the saved location does not hold it, on the IPF film the open inspection needs.
''' </summary>
Partial Public Class RalnoVo

    Private Sub LaunchScanner()
        Try
            If Not File.Exists(My.Settings.MIRAVELScannerLocation) Then LocateMIRAVELScanner()
            If Not File.Exists(My.Settings.MIRAVELScannerLocation) Then Exit Sub
            Dim psi As New ProcessStartInfo(My.Settings.MIRAVELScannerLocation) With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(My.Settings.MIRAVELScannerLocation)}
            If mstrTempIPFPath.Length > 0 Then psi.Arguments = """" & mstrTempIPFPath & """"
            Process.Start(psi).Dispose()
        Catch ex As Exception
            MessageBox.Show("Error launching MIRAVEL Scanner program." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

End Class
End Namespace
