Imports System.IO

Namespace PT.LorriLia
''' <summary>
''' The program's event log: LogEvent writes a line of text to the log file, starting the file anew
''' when NewFile is set and adding to it otherwise. A log that can't be written is skipped.
''' </summary>
Friend Module Log
    Friend Sub LogEvent(ByVal FilePath As String, ByVal Text As String, ByVal NewFile As Boolean)
        Try
            If NewFile Then
                File.WriteAllText(FilePath, Text)
            Else
                File.AppendAllText(FilePath, Text)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Module
End Namespace
