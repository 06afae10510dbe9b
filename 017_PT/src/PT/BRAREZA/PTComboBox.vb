Namespace PT.BRAREZA
Public Class PTComboBox
    Inherits ComboBox

    <DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case (m.Msg)
            Case &H20A   ' WM_MOUSEWHEEL: We won't allow the combobox "roll" without clicking on it.
                ' Wheel messages reach the base control only while the list is open, so a closed
                ' box keeps its selection.
                If (Me.DroppedDown) Then
                    MyBase.WndProc(m)
                End If
            Case Else
                MyBase.WndProc(m)

        End Select
    End Sub


End Class
End Namespace
