' Stores and reads named string values in a Variables table of a password-protected Jet database,
' opening one connection per call. Both functions check the path and name, query the row by name
' with a positional parameter, and release the table, adapter, command and connection in Finally.
' Errors never reach the caller: SetVariable returns False and GetVariable returns an empty
' string, so an unset value and a failure look alike.
Imports OleDb
Imports System.IO

Namespace PT.LorriLia
Friend Class VariableData
    ''' <summary>
    ''' Inserts the name when no row has it, otherwise updates the existing row; True only if the
    ''' statement changed at least one row.
    ''' </summary>
    Public Shared Function SetVariable(ByVal DBPath As String, ByVal VariableName As String, ByVal VariableValue As String) As Boolean
        Dim Connection As OleDbConnection = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim Data As OleDbDataAdapter = Nothing
        Dim dt As DataTable = Nothing
        '
        Try
            ' A Nothing path or name throws here and is caught, giving False just as an empty one
            ' does.
            If DBPath.Length <= 0 Then Return False
            If Not System.IO.File.Exists(DBPath) Then Return False
            If VariableName.Length <= 0 Then Return False
            '
            Connection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & DBPath & """;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER")
            Connection.Open()
            Cmd = Connection.CreateCommand
            Cmd.CommandText = "SELECT VariableValue FROM Variables WHERE VariableName = ?"
            ' OLE DB binds ? placeholders by position, so the parameter name is only a label.
            Cmd.Parameters.AddWithValue("@VariableName", VariableName)
            Data = New OleDbDataAdapter(Cmd)
            dt = New DataTable
            Data.Fill(dt)
            If dt.Rows.Count <= 0 Then
                Cmd.CommandText = "INSERT INTO Variables (VariableName, VariableValue) VALUES (?, ?)"
                Cmd.Parameters.Clear()
                Cmd.Parameters.AddWithValue("@VariableName", VariableName)
                Cmd.Parameters.AddWithValue("@VariableValue", VariableValue)
            Else
                ' The value is added before the name to follow the placeholder order here;
                ' swapped, the value would be searched for as a name.
                Cmd.CommandText = "UPDATE Variables SET VariableValue = ? WHERE VariableName = ?"
                Cmd.Parameters.Clear()
                Cmd.Parameters.AddWithValue("@VariableValue", VariableValue)
                Cmd.Parameters.AddWithValue("@VariableName", VariableName)
            End If
            '
            Return Cmd.ExecuteNonQuery > 0
        Catch ex As Exception
            Return False
        Finally
            ' Finally runs after every Return, including the early validation exits, so cleanup
            ' always happens.
            If dt IsNot Nothing Then dt.Dispose() : dt = Nothing
            If Data IsNot Nothing Then Data.Dispose() : Data = Nothing
            If Cmd IsNot Nothing Then Cmd.Dispose() : Cmd = Nothing
            If Connection IsNot Nothing Then If Connection.State = ConnectionState.Open Then Connection.Close()
            If Connection IsNot Nothing Then Connection.Dispose() : Connection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching row's value as text; a missing row, a null value or any error
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function GetVariable(ByVal DBPath As String, ByVal VariableName As String) As String
        Dim Connection As OleDbConnection = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim Data As OleDbDataAdapter = Nothing
        Dim dt As DataTable = Nothing
        '
        Try
            If DBPath.Length <= 0 Then Return ""
            If Not System.IO.File.Exists(DBPath) Then Return ""
            If VariableName.Length <= 0 Then Return ""
            '
            Connection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & DBPath & """;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER")
            Connection.Open()
            Cmd = Connection.CreateCommand
            Cmd.CommandText = "SELECT VariableValue FROM Variables WHERE VariableName = ?"
            Cmd.Parameters.AddWithValue("@VariableName", VariableName)
            Data = New OleDbDataAdapter(Cmd)
            dt = New DataTable
            Data.Fill(dt)
            If dt.Rows.Count <= 0 Then Return ""
            If dt.Rows(0).Item("VariableValue") IsNot Nothing AndAlso Not dt.Rows(0).Item("VariableValue").Equals(DBNull.Value) Then
                Return dt.Rows(0).Item("VariableValue").ToString
            Else
                Return ""
            End If
            '
        Catch ex As Exception
            Return ""
        Finally
            If dt IsNot Nothing Then dt.Dispose() : dt = Nothing
            If Data IsNot Nothing Then Data.Dispose() : Data = Nothing
            If Cmd IsNot Nothing Then Cmd.Dispose() : Cmd = Nothing
            If Connection IsNot Nothing Then If Connection.State = ConnectionState.Open Then Connection.Close()
            If Connection IsNot Nothing Then Connection.Dispose() : Connection = Nothing
        End Try
    End Function
End Class
End Namespace
