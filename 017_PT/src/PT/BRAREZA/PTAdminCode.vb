' Holds a dialog whose text box stores a list of tool codes as one semicolon-separated string and
' exposes it as a string array. Its buttons set DialogResult and then either close or hide the
' form.
Namespace PT.BRAREZA
Public Class PTAdminCode

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Property ToolCodes() As String()

        Get
            ' Splitting keeps empty entries, so empty text gives a one-element array holding an
            ' empty string.
            Return txtToolCode.Text.Split(";"c)
        End Get

        Set(ByVal Value As String())
            ' Joins the values with ";" and no trailing separator, so {"A", "B"} becomes "A;B".
            Dim strToolCodes As String = ""
            For Each strTmp As String In Value
                If strToolCodes.Length > 0 Then
                    strToolCodes = strToolCodes & ";"
                End If
                strToolCodes = strToolCodes & strTmp
            Next

            txtToolCode.Text = strToolCodes
        End Set
    End Property

    ''' <summary>
    ''' Hides the form rather than closing it, so the instance and its text box stay available to
    ''' the caller.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub
End Class
End Namespace
