Imports System.Globalization

Namespace PT.NASSCO
Partial Public Class NASSCOExchange

    ''' <summary>
    ''' Turns a NASSCO date (yyyyMMdd text, or any date text) into MM/dd/yyyy, the form Jet reads
    ''' between # signs and CDate reads. Text that is no date comes back as it is.
    ''' </summary>
    Private Function NASSCODateUnformat(ByVal strDate As String) As String
        Dim dt As Date
        strDate = If(strDate, "").Trim
        If strDate.Length = 8 AndAlso IsNumeric(strDate) AndAlso _
            Date.TryParseExact(strDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
            Return dt.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        End If
        If Date.TryParse(strDate, dt) Then
            Return dt.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        End If
        Return strDate
    End Function

    ' MACP connection export and MACP inspection import (NU-9, NU-10): not written yet; they come
    ' with the export and import issues.
    Private Sub MACPConnectionsExport(ByVal PT_MHID As Object, ByVal MACPInspectionID As Long)
        Throw New NotImplementedException("MACPConnectionsExport")
    End Sub

    Private Sub ImportMHInspection(ByVal InspectionID As Long)
        Throw New NotImplementedException("ImportMHInspection")
    End Sub

End Class
End Namespace
