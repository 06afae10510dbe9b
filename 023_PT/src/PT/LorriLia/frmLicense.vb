' Shows a license agreement from the application folder in a rich text box and records the user's
' choice in Agree before hiding the form. Agreeing also copies the agreement into a product-named
' folder under common application data.
Imports System.IO

Namespace PT.LorriLia
Public Class frmLicense

    Public Property AgreementName As String = "LAgreement.txt"
    Public Property Agree As Boolean


    Private Sub License_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strFile As String
        Dim strLicAgree As String = ""

        strFile = System.IO.Path.Combine(My.Application.Info.DirectoryPath, AgreementName)
        ' Any read failure is swallowed, so the box is simply filled with nothing.
        Try
            Using reader As New StreamReader(strFile)
                strLicAgree = reader.ReadToEnd()
                reader.Close()
                reader.Dispose()
            End Using
        Catch ex As Exception

        End Try
        cmdAgree.Enabled = False
        ' Rtf expects RTF markup, so the agreement file must hold RTF despite its extension.
        rtbLA.Rtf = strLicAgree
    End Sub

    Private Sub chkIAgree_CheckedChanged(sender As Object, e As EventArgs) Handles chkIAgree.CheckedChanged
        ' The agree button stays usable only while the box is checked.
        cmdAgree.Enabled = chkIAgree.Checked
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Agree = False
        Me.Hide()
    End Sub

    Private Sub cmdAgree_Click(sender As Object, e As EventArgs) Handles cmdAgree.Click
        Dim folderName As String
        Dim from As String
        Dim dest As String

        ' Copy the agreement into the Common Application Data folder,
        ' creating the folder if it does not exist yet.
        folderName = System.IO.Path.Combine(
         Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
         My.Application.Info.ProductName)
        If Not IO.Directory.Exists(folderName) Then
            IO.Directory.CreateDirectory(folderName)
        End If

        dest = System.IO.Path.Combine(folderName, AgreementName)
        from = System.IO.Path.Combine(My.Application.Info.DirectoryPath, AgreementName)
        ' Overwriting replaces an earlier copy, and a missing source throws here.
        File.Copy(from, dest, True)

        ' Set only after the copy succeeds.
        Agree = True
        Me.Hide()
    End Sub

    Private Sub lblRequired_Click(sender As Object, e As EventArgs) Handles lblRequired.Click

    End Sub

    Private Sub lblRequired_DoubleClick(sender As Object, e As EventArgs) Handles lblRequired.DoubleClick
        ' Shows the label's font description.
        MessageBox.Show(lblRequired.Font.ToString)
    End Sub
End Class
End Namespace
