Namespace PT.Media
''' <summary>
''' The control's own window for the large unfolded view of the whole pipe, used while the host
''' gives no window of its own (LargeUnfoldedDisplayHandle zero). Created hidden.
''' </summary>
Public Class BigUnfolded
    Inherits Form

    Friend WithEvents PictureBox1 As PictureBox

    Public Sub New()
        PictureBox1 = New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.FromArgb(32, 32, 32)}
        Controls.Add(PictureBox1)
        Text = "Unfolded View"
        ShowInTaskbar = False
        Size = New Size(800, 300)
    End Sub
End Class
End Namespace
