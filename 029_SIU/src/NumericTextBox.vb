''' <summary>
''' A text box for a number: it takes digits, one decimal separator and a leading minus sign, and
''' raises DoubleClick, which MainForm uses to unlock and set the compensation value.
''' </summary>
Public Class NumericTextBox
    Inherits System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.StandardClick Or ControlStyles.StandardDoubleClick, True)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim strSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim strKept As String = Me.Text.Remove(Me.SelectionStart, Me.SelectionLength)

        If Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) Then
            'always taken
        ElseIf e.KeyChar.ToString() = strSeparator AndAlso Not strKept.Contains(strSeparator) Then
            'one separator
        ElseIf e.KeyChar = "-"c AndAlso Me.SelectionStart = 0 AndAlso Not strKept.Contains("-") Then
            'a leading sign
        Else
            e.Handled = True
        End If

        MyBase.OnKeyPress(e)
    End Sub
End Class
