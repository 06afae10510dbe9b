Option Strict Off
Option Explicit On

Namespace PT.LorriLia
Friend Class Shelf
	Inherits System.Windows.Forms.Form
	
	Const mcstrModuleName As String = "frmShelf"
	
	'The message shown to the user upon improper entry of the shelf number
	Private Const mcstrInvalidTransferTitle As String = "Invalid Shelf Code"
	Private Const mcstrTransferFormat As String = "The shelf number must be of the format xxxx-xxxx."
	
	Private mstrShelfNumber As String 'Saves the shelf number for later access by the shell module
	
	''' <summary>
	''' cmdCancel has CausesValidation off, so cancelling skips the format check on txtShelf.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Try
			'Set the shelf number as blank since a successful login was not attempted
			mstrShelfNumber = ""
			
			'A cancel button was pressed
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			
			'Hide the login form
			Me.Hide()
		Catch ex As Exception
		End Try
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Try
			'Store the shelf number and unload this form.
			mstrShelfNumber = txtShelf.Text
			' The form is hidden, not closed, so the caller can still read ShelfNumber after the
			' dialog returns.
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
			
			'Hide the requestor form
			Me.Hide()
		Catch ex As Exception
		End Try
	End Sub
	
	Private Sub frmShelf_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Try
			'Initialize the shelf number to blank
			mstrShelfNumber = ""
			
            ' The revision is padded to two digits, e.g. version 3.1 revision 5 shows "3.1.05".
            Me.Text = My.Application.Info.Title & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision.ToString("00") & " - Shelf Product License"
			
			'Disable the cmdOK button
			Me.cmdOK.Enabled = False
		Catch ex As Exception

		End Try
	End Sub
	
	Private Sub txtShelf_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtShelf.TextChanged
		Try
			'Enable the OK button now there is something in the textbox
			If txtShelf.Text.Length > 0 Then
				Me.cmdOK.Enabled = True
			Else
				Me.cmdOK.Enabled = False
			End If
		Catch ex As Exception
		End Try
	End Sub
	
	Private Sub txtShelf_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtShelf.KeyPress
		Dim KeyAscii As Short
		Try
			' Upper-casing lets lowercase a-f pass the hex check; the upper-case character is then
			' written back into the box.
			KeyAscii = Asc(eventArgs.KeyChar.ToString().ToUpper())
			' Backspace (8) must stay allowed or the user could not correct a typo.
			If ((KeyAscii >= 48) And (KeyAscii <= 57)) Or ((KeyAscii >= 65) And (KeyAscii <= 70)) Or (KeyAscii = 45) Or (KeyAscii = 8) Then
				'This is a digit, a letter between A and F, a dash or a backspace
			Else
				KeyAscii = 0
			End If
			eventArgs.KeyChar = Chr(KeyAscii)
			' Handled stops the rejected character from reaching the text box.
			If KeyAscii = 0 Then
				eventArgs.Handled = True
			End If
		Catch ex As Exception
		End Try
	End Sub
	
	Private Sub txtShelf_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtShelf.Validating
		Try
			' A code typed without its dash gets one inserted, e.g. "1A2B3C4D" becomes
			' "1A2B-3C4D", so nine characters match MaxLength.
			If Me.txtShelf.Text.Length = 8 Then
				Me.txtShelf.Text = txtShelf.Text.Substring(0, 4) & "-" & txtShelf.Text.Substring(4, 4)
			End If
			'First verify that the transfer account is in the expected format
			If Me.txtShelf.Text.Length <> 9 Then
				MessageBox.Show(mcstrTransferFormat, mcstrInvalidTransferTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Me.txtShelf.SelectionStart = 0
				Me.txtShelf.SelectionLength = txtShelf.Text.Length
			ElseIf txtShelf.Text.Split("-").Length <> 2 Then 'Error if it is not separated by a "-"
				MessageBox.Show(mcstrTransferFormat, mcstrInvalidTransferTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Me.txtShelf.SelectionStart = 0
				Me.txtShelf.SelectionLength = txtShelf.Text.Length
			End If
		Catch ex As Exception
		End Try
	End Sub
	
	' This function will return back the shelf number that was obtained when the 
	' user clicked the cmdOK button
    Public ReadOnly Property ShelfNumber() As String
        Get
            ' Blank unless OK was pressed.
            ShelfNumber = mstrShelfNumber
        End Get
    End Property
End Class
End Namespace
