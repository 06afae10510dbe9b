Namespace My
    ''' <summary>
    ''' The start of Prisma: DraneDex shows as the splash while RalnoVo, the main window, is made (its
    ''' constructor runs the licence gate). One instance runs; a later start hands its command line
    ''' (a .ptd to open) to the running window and ends.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateSplashScreen()
            Me.SplashScreen = Global.My.Forms.DraneDex
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.My.Forms.RalnoVo
        End Sub

        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            DirectCast(Me.MainForm, Global.PT.LorriLia.RalnoVo).ProcessCommandLine(e.CommandLine)
        End Sub
    End Class
End Namespace
