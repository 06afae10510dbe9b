' Sets up the application framework so that only one copy runs, with visual styles and Windows
' authentication, saving settings on exit and shutting down when frmMain closes.
Namespace My
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            ' Any other forms still open do not keep the application running after the main form
            ' closes.
            Me.ShutdownStyle = ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.frmMain
        End Sub

    End Class
End Namespace
