' Stands in for JRO (Microsoft Jet and Replication Objects): JetEngine.CompactDatabase copies a data
' file into a new, compacted one (SQLite's VACUUM INTO); the passwords in the two strings are ignored.
Namespace JRO

    <Runtime.InteropServices.ProgId("JRO.JetEngine")>
    Public Class JetEngine

        Public Sub CompactDatabase(SourceConnection As String, Destconnection As String)
            Dim target As String = JetSql.DataSourceOf(Destconnection)
            If String.IsNullOrEmpty(target) Then Throw New ArgumentException("No Data Source in the destination connection string.")
            If IO.File.Exists(target) Then Throw New IO.IOException("The database '" & target & "' already exists.")
            Using db As Data.SQLite.SQLiteConnection = JetSql.Open(SourceConnection)
                Using cmd As New Data.SQLite.SQLiteCommand("VACUUM INTO ?", db)
                    cmd.Parameters.Add(New Data.SQLite.SQLiteParameter() With {.Value = target})
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub


    End Class

End Namespace
