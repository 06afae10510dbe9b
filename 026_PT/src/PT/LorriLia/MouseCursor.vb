Namespace PT.LorriLia
''' <summary>
''' Shows the wait cursor while an instance lives: made at the start of a long task, disposed at its
''' end, when the cursor it found is put back.
''' </summary>
Friend Class MouseCursor
    Implements IDisposable

    Private mobjCursor As Cursor

    Public Sub New()
        mobjCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mobjCursor Is Nothing Then Exit Sub
        Cursor.Current = mobjCursor
        mobjCursor = Nothing
    End Sub
End Class
End Namespace
