''' <summary>
''' Label that keeps its right edge fixed when its font changes by moving Left once a handle exists;
''' before that only the base handling runs.
''' </summary>
Friend Class PTLabel
    Inherits System.Windows.Forms.Label
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        If Me.IsHandleCreated Then
            Dim currentRight As Integer = Me.Right
            MyBase.OnFontChanged(e)
            Me.Left = currentRight - Me.Width
        Else
            MyBase.OnFontChanged(e)
        End If
    End Sub
End Class
