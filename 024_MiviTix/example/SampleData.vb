Imports System.IO

''' <summary>
''' Makes a data file (an Access file; a SQLite file through stubs/Jet) from a schema script: every
''' statement of the script (ended by ";" at the end of a line, "--" lines are comments) is run on it.
''' </summary>
Public Module SampleData

    Public Sub Build(ByVal strScript As String, ByVal strFile As String)
        File.WriteAllBytes(strFile, New Byte() {})
        Dim strText As String = String.Join(vbLf, File.ReadAllLines(strScript).Where(Function(l) Not l.TrimStart().StartsWith("--")))
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile)
            conn.Open()
            For Each strSql As String In strText.Split(New String() {";" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If strSql.Trim().TrimEnd(";"c).Length = 0 Then Continue For
                Using cmd As New OleDb.OleDbCommand(strSql.Trim().TrimEnd(";"c), conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

End Module
