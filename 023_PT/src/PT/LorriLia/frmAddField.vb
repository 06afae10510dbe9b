' Adds a new column to the Runs table and can also store a list of allowed values for it in
' FieldValues. cmdAdd_Click opens an OLE DB connection and runs an ALTER TABLE whose type clause
' comes from DDLDataType. The value list is stored only if that step succeeds. UIRefresh keeps the
' size controls and the value list in step with the chosen data type. UIInitialize resets the form
' on load and again after a successful add, and the dialog closes with OK only when every step it
' attempted succeeded.
Imports OleDb

Namespace PT.LorriLia
Public Class frmAddField

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim DbConnect As OleDbConnection = New OleDbConnection()
        Dim SqlCmd As OleDbCommand
        Dim SqlStr As String
        Dim DBConnectBuilder As OleDbConnectionStringBuilder = New OleDbConnectionStringBuilder()
        Dim ReturnValue As Boolean
        Dim strTempFieldValues As String = ""

        Try


            DbConnect = New OleDbConnection

            ' In SQL Server mode gstrLibraryDBPath is used as the whole connection string;
            ' otherwise it is treated as a file path for the Jet provider.
            If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
                DbConnect.ConnectionString = gstrLibraryDBPath
            Else
                DBConnectBuilder.Provider = "Microsoft.Jet.OLEDB.4.0"
                DBConnectBuilder.DataSource = gstrLibraryDBPath
                DBConnectBuilder("Jet OLEDB:Database Password") = "<database-password>"
                DbConnect.ConnectionString = DBConnectBuilder.ConnectionString
            End If

            DbConnect.Open()
            ' Closing brackets in the name are doubled so it stays one bracketed identifier, e.g.
            ' a]b becomes [a]]b]. DDLDataType supplies its own leading space, so an empty result
            ' adds no type clause.
            SqlStr = "ALTER TABLE Runs ADD COLUMN [" & txtFieldName.Text.Replace("]", "]]") & "]" + DDLDataType()

            SqlCmd = New OleDbCommand(SqlStr, DbConnect)
            Dim AlterCmdFlag As Boolean = True

            ' Only an OleDbException from the ALTER is caught here; a false ReturnValue skips the
            ' value-list insert and keeps the dialog open.
            Try
                SqlCmd.ExecuteNonQuery()
                Me.tssStatus.Text = ""
                Me.tssStatus.Image = Nothing
                ReturnValue = True
            Catch exp As OleDbException
                Me.tssStatus.Text = exp.Message
                Me.tssStatus.Image = ImageList1.Images("exclam")
                ReturnValue = False
                Trace.WriteLine(exp.Message & ":" & ControlChars.NewLine & SqlStr)

            End Try


            ' Each line gets ";||" appended, and a ";" is placed before every line after the
            ' first, so the lines "red" and "blue" give "red;||;blue;||".
            For Each val As String In txtFieldValues.Lines
                If strTempFieldValues.Length > 0 Then
                    strTempFieldValues = strTempFieldValues & ";"
                End If
                strTempFieldValues = strTempFieldValues & val & ";||"
            Next

            ' The row is written only after the column was created; Typed_Value is the inverse of
            ' the limit-to-list box.
            If ReturnValue AndAlso strTempFieldValues.Length > 0 Then
                SqlStr = "INSERT INTO FieldValues(FieldName, FieldValue, Typed_Value) VALUES(?, ?, ?)"
                Try
                    SqlCmd = New OleDbCommand(SqlStr, DbConnect)
                    SqlCmd.Parameters.AddWithValue("@FieldName", txtFieldName.Text)
                    SqlCmd.Parameters.AddWithValue("@FieldValue", strTempFieldValues)
                    SqlCmd.Parameters.AddWithValue("@Typed_Value", Not chkLimitToList.Checked)
                    SqlCmd.ExecuteNonQuery()
                Catch ex As Exception
                    ReturnValue = False
                    Me.tssStatus.Text = ex.Message
                    Me.tssStatus.Image = ImageList1.Images("exclam")
                End Try
            End If

            ' This is reached only when no OleDbException escaped; one raised earlier jumps to the
            ' outer catch instead.
            DbConnect.Close()
        Catch exp As OleDbException
            Me.tssStatus.Text = exp.Message
            ReturnValue = False
            Trace.WriteLine(exp.Message)

            Me.tssStatus.Image = ImageList1.Images("exclam")
        End Try

        ' UIInitialize clears the inputs before the dialog returns OK.
        If ReturnValue = True Then
            UIInitialize()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds the type clause for the ALTER TABLE from the data type combo, compared
    ''' case-insensitively through ToUpper. Blank is treated as Text. A size of 40 gives "
    ''' TEXT(40)", and an empty or zero size gives " TEXT(25)". Unknown types and any exception
    ''' return "", which leaves the column type to the database.
    ''' </summary>
    Private Function DDLDataType() As String
        Dim stype As String

        Try
            stype = cboDataType.Text.ToUpper
            If stype = "TEXT" OrElse stype = "" Then
                If Val(txtSize.Text) > 0 Then
                    DDLDataType = " TEXT(" & Val(txtSize.Text) & ")"
                Else
                    DDLDataType = " TEXT(25)"
                End If
            ElseIf stype = "NUMBER" Then
                ' UIRefresh empties txtSize whenever Number is chosen, so in this dialog's flow
                ' the size combo picks the type: Double, Single, or INTEGER otherwise.
                If Val(txtSize.Text) = 0 Then
                    If cboSizeNumber.Text = "Double" Then
                        DDLDataType = " FLOAT"
                    ElseIf cboSizeNumber.Text = "Single" Then
                        DDLDataType = " REAL"
                    Else
                        DDLDataType = " INTEGER"
                    End If
                Else
                    DDLDataType = " SINGLE"
                End If
            ElseIf stype = "MEMO" Then
                DDLDataType = " MEMO"
            ElseIf stype = "DATE/TIME" Then
                DDLDataType = " DATETIME"
            ElseIf stype = "YES/NO" Then
                DDLDataType = " YESNO"
            Else
                DDLDataType = ""
            End If
        Catch ex As Exception
            DDLDataType = ""
            Exit Function
        End Try
    End Function

    Private Sub frmAddField_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UIInitialize()
    End Sub

    Private Sub UIInitialize()
        Me.txtFieldName.Clear()
        Me.txtFieldValues.Clear()
        Me.chkLimitToList.Checked = False
        Me.cboDataType.Text = "Text"
        Me.txtSize.Text = "64"
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Shows the upper limit of the chosen numeric size in the status strip, but only while the
    ''' Number size combo is visible.
    ''' </summary>
    Private Sub cboSizeNumber_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSizeNumber.SelectedIndexChanged
        ' show min and max values of numeric size types

        If cboSizeNumber.Visible Then
            Select Case cboSizeNumber.Text
                Case "Long Integer"
                    tssStatus.Text = "Maximum value: 2,147,483,647"
                Case "Integer"
                    tssStatus.Text = "Maximum value: 32,767"
                Case "Single"
                    tssStatus.Text = "Maximum value: 3.402823×10³⁸"
                Case "Double"
                    tssStatus.Text = "Maximum value: 1.79769313486231×10³⁰⁸"
            End Select

            ' A size name not matched above keeps the previous status text but still gets the info
            ' icon.
            tssStatus.Image = ImageList1.Images("info")
        Else
            tssStatus.Text = ""
            tssStatus.Image = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Clears any earlier error or limit message before the controls are rearranged for the new
    ''' type.
    ''' </summary>
    Private Sub cboDataType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDataType.SelectedIndexChanged
        tssStatus.Text = ""
        tssStatus.Image = Nothing

        UIRefresh()
    End Sub

    ''' <summary>
    ''' Only Text enables the size box, and Number swaps it for the size combo. The value list
    ''' applies to Text and Number only. Clearing txtSize when it is disabled makes Val return 0,
    ''' which DDLDataType relies on for Number. Returning to Text restores 64 if the box is empty.
    ''' </summary>
    Private Sub UIRefresh()

        cboSizeNumber.Visible = (cboDataType.Text = "Number")
        txtSize.Visible = Not cboSizeNumber.Visible
        txtSize.Enabled = (cboDataType.Text = "Text")
        txtFieldValues.Enabled = (cboDataType.Text = "Text") Or (cboDataType.Text = "Number")
        chkLimitToList.Enabled = txtFieldValues.Enabled
        lblFieldValues.Enabled = txtFieldValues.Enabled
        lblFieldSize.Enabled = (txtSize.Enabled And txtSize.Visible) Or (cboSizeNumber.Enabled And cboSizeNumber.Visible)
        If txtSize.Enabled = False Then
            txtSize.Text = ""
        ElseIf txtSize.Text = "" Then
            txtSize.Text = "64"
        End If

        ' Defaults the numeric size to Long Integer, which DDLDataType maps to INTEGER.
        If cboSizeNumber.Text = "" And cboSizeNumber.Visible Then
            cboSizeNumber.Text = "Long Integer"
        End If

    End Sub


    Private Sub txtFieldName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFieldName.TextChanged
        ' Add stays disabled until a name is typed, so the ALTER never runs with an empty
        ' identifier.
        cmdAdd.Enabled = txtFieldName.Text.Length > 0
    End Sub

    Private Sub txtFieldValues_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFieldValues.TextChanged

        If txtFieldName.Text.Length > 0 Then
            AcceptButton = Nothing
        Else
            AcceptButton = cmdAdd
        End If

        Dim result As String = ""

        ' Each line is cut to the Text field size, e.g. with size 5, "abcdefg" becomes "abcde". If
        ' the size box is empty, Val gives 0 and every non-empty line is cut to nothing. Lines are
        ' rejoined with CR LF.
        If cboDataType.Text = "Text" Then

            For Each s As String In txtFieldValues.Lines
                If result.Length > 0 Then
                    result = result & ControlChars.NewLine
                End If

                If s.Length > Val(txtSize.Text) Then
                    result = result & s.Substring(0, CInt(Val(txtSize.Text)))
                Else
                    result = result & s
                End If
            Next

            ' make sure textbox lines are truncated to the DB field length
            ' Only a changed text is set back: setting it puts the caret at the start, and Mono's
            ' Enter inserts a bare line feed, which differs from the rebuilt text.
            If result <> String.Join(ControlChars.NewLine, txtFieldValues.Lines) Then txtFieldValues.Text = result

        End If


    End Sub
End Class
End Namespace
