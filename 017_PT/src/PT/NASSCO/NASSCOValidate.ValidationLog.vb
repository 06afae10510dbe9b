Imports System.IO

Namespace PT.NASSCO
Partial Public Class NASSCOValidate

    ''' <summary>
    ''' Writes NASSCODataValidation.log (ValidationLogFileName): the structural and procedural log
    ''' text, then one line per data problem found, under its inspection.
    ''' </summary>
    Private Sub ValidationLogWrite()
        Try
            Using sw As New StreamWriter(mstrValidationLogFile, False)
                sw.WriteLine(mValidationSourcePath & " | " & Format(Now, "yyyy-MM-dd HH:mm:ss"))
                If Not ProceduralOnly Then sw.WriteLine(mstrValidationLogStruct)
                sw.WriteLine(mstrValidationLogProc)
                For Each dr As DataRow In mdtDataProblems.Rows
                    sw.WriteLine(CType(dr("ProblemType"), DataProblem).ToString & vbTab & dr("InspectionName").ToString & vbTab & dr("Description").ToString)
                Next
                sw.WriteLine(mdtDataProblems.Rows.Count & " data problem(s).")
            End Using
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
