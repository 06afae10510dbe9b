' A settings dialog that edits and tests the MySQL server, database and login used by the program.
' On load it arranges the labels and text boxes into rows and fills them from the saved settings.
' The test button builds a connection from whatever is currently typed, opens it into the shared
' connection field and runs a test query through GetMySQLData, which reads from that same field.
' The dialog then shows the outcome as an icon and text in the status panel. OK writes only the
' server and database back to the settings; Cancel closes without saving.
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Globalization
Namespace PT.LorriLia
Public Class DBServer


    ''' <summary>
    ''' Set only by cmdTestConnection_Click, and GetMySQLData builds its command on it, so the test
    ''' click must run before any query on this form.
    ''' </summary>
    Private mobjMySQLConnection As MySqlConnection

    Private Property conn() As Object


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Only server and database are saved here; edits to the user ID and password boxes are not
        ' stored by OK.
        My.Settings.MySQLDatabase = txtDatabase.Text
        My.Settings.MySQLServer = txtServer.Text
        My.Settings.Save()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DBServer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pnlStatus.Text = ""
        pnlStatus.Image = Nothing
        pnlStatus.ImageAlign = ContentAlignment.MiddleLeft
        PositionControls()

        txtDatabase.Text = My.Settings.MySQLDatabase
        txtServer.Text = My.Settings.MySQLServer
        txtUserID.Text = My.Settings.DBUsername
        txtPassword.Text = My.Settings.DBPassword


    End Sub

    ''' <summary>
    ''' Stacks each label 8 pixels below the one above it and puts its text box 6 pixels to the
    ''' right. For example, if lblServer is 13 pixels tall, it spans 24 to 37, so lblDatabase starts
    ''' at 45.
    ''' </summary>
    Private Sub PositionControls()


        'LABEL SERVER
        lblServer.Left = 0
        lblServer.Top = 24

        'TEXT SERVER
        txtServer.Left = lblServer.Right + 6
        ' Sets the top from the label's bottom so that the label and the text box share a bottom
        ' edge, whatever their heights.
        txtServer.Top = lblServer.Bottom - txtServer.Height

        'LABEL DATABASE
        lblDatabase.Left = lblServer.Left
        lblDatabase.Top = lblServer.Bottom + 8

        'TEXT DATABASE
        txtDatabase.Left = lblDatabase.Right + 6
        txtDatabase.Top = lblDatabase.Bottom - txtDatabase.Height


        'LABEL USERID
        lblUserID.Left = lblServer.Left
        lblUserID.Top = lblDatabase.Bottom + 8

        'TEXT USERID
        txtUserID.Left = lblUserID.Right + 6
        txtUserID.Top = lblUserID.Bottom - txtUserID.Height

        'LABEL PASSWORD
        lblPassword.Left = lblServer.Left
        lblPassword.Top = lblUserID.Bottom + 8

        'TEXT PASSWORD
        txtPassword.Left = lblPassword.Right + 6
        txtPassword.Top = lblPassword.Bottom - txtPassword.Height

        'CMD TEST CONNECTION
        cmdTestConnection.Left = txtPassword.Left
        ' Lines the button up with the text box column, 24 pixels below the last box.
        cmdTestConnection.Top = txtPassword.Bottom + 24

    End Sub

    Private Sub cmdTestConnection_Click(sender As System.Object, e As System.EventArgs) Handles cmdTestConnection.Click
        Dim strError As String
        strError = ""

        ' A failed open is only recorded in strError; the test query below still runs.
        Try
            mobjMySQLConnection = New MySqlConnection
            mobjMySQLConnection.ConnectionString = PTCloudCS()
            mobjMySQLConnection.Open()

        Catch ex As Exception

            strError = ex.Message


        End Try


        Try
            Dim dtData As DataTable
            Dim strSQL As String

            strSQL = "SELECT * FROM MH_Assets"

            ' GetMySQLData logs its own failures and returns Nothing instead of throwing, so
            ' a Nothing result is reported here as a failed query.
            dtData = Me.GetMySQLData(strSQL)
            ' The length check keeps an earlier open error instead of replacing it with this
            ' generic message.
            If dtData Is Nothing AndAlso strError.Length = 0 Then
                strError = "The test query on MH_Assets could not be run."
            End If

        Catch ex As Exception

            strError = ex.Message

        End Try

        ' An empty strError means both the open and the query succeeded, and the same string then
        ' carries the success text to the panel.
        If strError.Length = 0 Then
            pnlStatus.Image = iml16.Images("Info16.png")
            strError = "Connection established successfully."

        Else
            pnlStatus.Image = iml16.Images("error16.png")

        End If

        pnlStatus.Text = strError
        mobjMySQLConnection.Close()

    End Sub


    ''' <summary>
    ''' Uses the current text box values rather than the saved settings, so a test reflects unsaved
    ''' edits. Passing True keeps the password in the returned string.
    ''' </summary>
    Private Function PTCloudCS() As String
        Dim mobjMySQLConnectionString As MySqlConnectionStringBuilder
        mobjMySQLConnectionString = New MySqlConnectionStringBuilder

        mobjMySQLConnectionString.Database = txtDatabase.Text
        mobjMySQLConnectionString.Server = txtServer.Text
        mobjMySQLConnectionString.UserID = txtUserID.Text
        mobjMySQLConnectionString.Password = txtPassword.Text

        Return mobjMySQLConnectionString.GetConnectionString(True)

    End Function


    ''' <summary>
    ''' Fills a DataTable from sqlCommand over mobjMySQLConnection. Every exception is logged and
    ''' turned into a Nothing result, so callers must treat Nothing as failure; a query that returns
    ''' no rows still gives an empty table.
    ''' </summary>
    Public Function GetMySQLData(ByVal sqlCommand As String) As DataTable

        Dim bLogSQLStatement As Boolean = False
        'Create new DataAdapter and command
        Dim mysqlAdapter As MySqlDataAdapter
        Dim MySqlCommand As MySqlCommand
        Dim mysqlTable As DataTable
        Dim strErrorMsg As String

        Try
            mysqlAdapter = New MySqlDataAdapter
            mysqlTable = New DataTable

            'Configure the DataAdapter

            'Create the MySqlCommand
            MySqlCommand = New MySqlCommand(sqlCommand, mobjMySQLConnection)
            mysqlAdapter.SelectCommand = MySqlCommand

            'Configure table to match Oracle table default

            mysqlTable.Locale = CultureInfo.InvariantCulture

            'Open the database connection and
            'Fill the DataTabe 
            Try
                mysqlAdapter.Fill(mysqlTable)

            Catch ex As MySqlException

                ' The rethrow below reaches the outer Catch, which logs again, so each MySQL error
                ' appears twice in the log.
                NETLog.LogFlow("MySQL Data Adapter Error: " & ex.Message, NETLog.enuCommonEvent.ceNA, 0)

                ' Errors are rethrown to the outer Catch, which logs them and returns Nothing;
                ' code -2147467259 is rethrown with a hint added to its message.
                Select Case ex.ErrorCode

                    Case -2147467259

                        strErrorMsg = ex.Message()
                        strErrorMsg = strErrorMsg & vbCrLf & vbCrLf & _
                           "This error can be caused by spaces or reserved words in queries.  "

                        strErrorMsg = strErrorMsg & "Enclosing field names in [brackets] may resolve the problem."
                        Throw New Exception(strErrorMsg, ex)


                    Case -2147217865 'table or view does not exists in Oracle

                        Throw

                    Case -2147217904 'Object does not exists in oracle

                        Throw

                    Case Else
                        Throw

                End Select

            End Try

            Return mysqlTable

        Catch ex As Exception

            'Log or handle exception

            NETLog.LogFlow("MySQL  Data Access Error: " & ex.Message, NETLog.enuCommonEvent.ceNA, 0)

            ' Any exception, including the wrapped one with the bracket hint, ends here. Only its
            ' message reaches the log, and the caller receives Nothing.
            Return Nothing

        End Try

    End Function


    Private Sub lblPassword_Click(sender As System.Object, e As System.EventArgs) Handles lblPassword.Click

    End Sub

    Private Sub lblUserID_Click(sender As System.Object, e As System.EventArgs) Handles lblUserID.Click

    End Sub

    Private Sub lblServer_Click(sender As System.Object, e As System.EventArgs) Handles lblServer.Click

    End Sub

    Private Sub lblDatabase_Click(sender As System.Object, e As System.EventArgs) Handles lblDatabase.Click

    End Sub

End Class
End Namespace
