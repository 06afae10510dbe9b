Imports ADODB
Namespace PT.LorriLia
''' <summary>
''' Copies inspection runs from a Jet database into the library database; only the Runs table is
''' handled here.
''' </summary>
Module DBMerge
    Private mconInspectionDB As OleDb.OleDbConnection
    Private mconLibrary As OleDb.OleDbConnection

    Private mlngPTDRunID As Long

    ''' <summary>
    ''' Both connections must be open before AddRuns, which closes them when it ends. A failed open
    ''' is written to the console and rethrown, so AddRuns does not run.
    ''' </summary>
    Public Sub AddToLibrary(ByVal LibraryPath As String, ByVal InspectionDBPath As String)


        'Open database connections
        DBConnectionOpen(InspectionDBPath, False)
        DBConnectionOpen(LibraryPath, True)

        'Iterate through all runs, adding them as needed
        AddRuns()

    End Sub

    ''' <summary>
    ''' IsLibrary chooses which module field receives the new open connection, so one helper serves
    ''' both databases.
    ''' </summary>
    Private Sub DBConnectionOpen(ByVal strPath As String, ByVal IsLibrary As Boolean)


        Try

            'Create ADO.NET connection
            Dim DBConnectBuilder As New OleDb.OleDbConnectionStringBuilder


            'Create string to connect to mdb or accdb
            With DBConnectBuilder

                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .DataSource = strPath

                .Item("Jet OLEDB:Database Password") = "YOUR_DB_PASSWORD"
            End With

            If IsLibrary Then
                mconLibrary = New OleDb.OleDbConnection
                mconLibrary.ConnectionString = DBConnectBuilder.ConnectionString
                mconLibrary.Open()
            Else
                mconInspectionDB = New OleDb.OleDbConnection
                mconInspectionDB.ConnectionString = DBConnectBuilder.ConnectionString
                mconInspectionDB.Open()
            End If


        Catch ex As Exception

            Console.WriteLine("Error connecting to database: '{0}'", ex)
            If IsLibrary AndAlso mconInspectionDB IsNot Nothing Then mconInspectionDB.Dispose()
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Every inspection row is appended as a new library row; nothing here looks up runs already in
    ''' the library.
    ''' </summary>
    Private Sub AddRuns()


        'Declare variables
        Dim daInspectionRuns As OleDb.OleDbDataAdapter
        Dim daLibraryRuns As OleDb.OleDbDataAdapter
        Dim dsInspectionRuns As DataSet
        Dim dsLibraryRuns As DataSet
        Dim drInspectionRun As DataRow
        Dim drLibraryRun As DataRow
        Dim dcInspectionCol As DataColumn


        'Set up tablename variable
        Dim strTableName As String = "Runs"

        'Initialize variables with default values
        daLibraryRuns = Nothing
        dsLibraryRuns = Nothing
        daInspectionRuns = Nothing
        dsInspectionRuns = Nothing

        Try

            'Call class methods to connect insections db and library db
            daLibraryRuns = New OleDb.OleDbDataAdapter("SELECT * FROM Runs", mconLibrary)
            dsLibraryRuns = New DataSet
            daLibraryRuns.Fill(dsLibraryRuns, "Runs")

            daInspectionRuns = New OleDb.OleDbDataAdapter("SELECT * FROM Runs", mconInspectionDB)
            dsInspectionRuns = New DataSet
            daInspectionRuns.Fill(dsInspectionRuns, "Runs")

            'Step through each run, append new runs or update existing runs
            For Each drInspectionRun In dsInspectionRuns.Tables("Runs").Rows

                'Create new datarow
                drLibraryRun = dsLibraryRuns.Tables("Runs").NewRow

                ' Columns are copied by name, so each copied inspection column must exist in
                ' library Runs. A missing one throws, and the Catch skips Update, so no rows are
                ' written.
                For Each dcInspectionCol In dsInspectionRuns.Tables("Runs").Columns

                    Select Case dcInspectionCol.ColumnName.ToUpper


                        ' RunID is not copied into the new row; mlngPTDRunID keeps only the last
                        ' row's value.
                        Case "RUNID"
                            'Set the private member variable for the run number
                            mlngPTDRunID = drInspectionRun("RunID")

                        ' The name is upper-cased first, so any casing of this column is skipped
                        ' too.
                        Case "O_&_M_GRADING"

                        Case Else

                            drLibraryRun(dcInspectionCol.ColumnName) = drInspectionRun(dcInspectionCol.ColumnName)

                    End Select


                Next

                ' Added rows get the Added state, which is what Update turns into INSERTs; the
                ' filled library rows stay Unchanged.
                dsLibraryRuns.Tables("Runs").Rows.Add(drLibraryRun)

            Next


            ' The builder takes its INSERT from the SELECT * schema. The brackets quote names
            ' holding symbols such as "&".
            Dim cbInstance As New OleDb.OleDbCommandBuilder(daLibraryRuns)
            cbInstance.QuotePrefix = "["
            cbInstance.QuoteSuffix = "]"
            daLibraryRuns.InsertCommand = cbInstance.GetInsertCommand


            daLibraryRuns.Update(dsLibraryRuns, "Runs")


        Catch myException As Exception

            'Prompt the user with the error message 
            MessageBox.Show(myException.Message, myException.GetType().ToString(), _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Finally

            'Clean up
            If dsInspectionRuns IsNot Nothing Then dsInspectionRuns.Dispose()
            If dsLibraryRuns IsNot Nothing Then dsLibraryRuns.Dispose()
            If daInspectionRuns IsNot Nothing Then daInspectionRuns.Dispose()
            If daLibraryRuns IsNot Nothing Then daLibraryRuns.Dispose()
            ' Both connections end closed, so another AddRuns call needs AddToLibrary to reopen
            ' them.
            mconLibrary.Close()
            mconInspectionDB.Close()
            mconLibrary.Dispose()
            mconInspectionDB.Dispose()
            mconLibrary = Nothing

        End Try


    End Sub


    Private Sub AddManholes()

    End Sub

    Private Sub AddLaterals()

    End Sub

    Private Sub AddDetails()

    End Sub

    Private Sub AddAttachements()

    End Sub

    Private Sub AddVideos()

    End Sub


End Module
End Namespace
