Imports System.IO
Imports MiviTix

Namespace PT.LorriLia
''' <summary>
''' The start of the main window, behind the licence gate of New: templates copied and listed in the
''' menus, the saved window layout put back, the licensed product's media objects made, the menus set
''' for the state, and a file named on the command line opened.
''' </summary>
Partial Public Class RalnoVo

    Private Sub RalnoVo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TestandCopyTemplates()
        LoadMenus()

        ' The manhole (MACP) header shares the header page with ctlHeaderInfo; RegulateUI shows one.
        MacpHeader = New MiviTix.MACPHeader
        MacpHeader.Dock = DockStyle.Fill
        MacpHeader.Visible = False
        tpgHeader.Controls.Add(MacpHeader)

        If Not My.Settings.LastSize.IsEmpty Then
            Me.Location = My.Settings.LastLocation
            Me.Size = My.Settings.LastSize
        End If
        If My.Settings.MainHorizontalSplitterSize > 0 Then spltData.SplitterDistance = My.Settings.MainHorizontalSplitterSize
        If My.Settings.MainVerticalSplitterSize > 0 AndAlso My.Settings.LicensedProduct <> My.MySettings.Products.DigiSewer Then spltPanoramo.SplitterDistance = My.Settings.MainVerticalSplitterSize
        If My.Settings.InletOutletVerticalSplitterSize > 0 Then spltInletOutlet.SplitterDistance = My.Settings.InletOutletVerticalSplitterSize
        If My.Settings.InletOutletHorizontalSplitterSize > 0 Then spltInletOutletList.SplitterDistance = My.Settings.InletOutletHorizontalSplitterSize
        mnuToolsAutoSave.Checked = My.Settings.AutoSave
        mnuToolsOverrideIPFTypeCheck.Checked = My.Settings.OverrideIPFTypeCheck

        If My.Settings.LicensedProduct = My.MySettings.Products.MIRAVEL Then
            CreatePanoramoObjects(mbolBiDirectionalMode)
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.Aries Then
            CreatePanomorphObjects()
        ElseIf My.Settings.LicensedProduct = My.MySettings.Products.DigiSewer Then
            CreateDigiSewerObjects(True)
        End If
        RegulateUI()
        mbolIgnoreSizeSave = False

        ProcessCommandLine(My.Application.CommandLineArgs)
    End Sub

    ''' <summary>Makes the MIRAVEL panoramo viewer anew (the old one is released).</summary>
    Private Sub CreatePanoramoObjects(ByVal BiDirectional As Boolean)
        If mobjPanorama IsNot Nothing Then mobjPanorama.Dispose()
        mobjPanorama = New PT.Video.PTPanoView
        mobjPanorama.AutoSave = My.Settings.AutoSave
    End Sub

    ''' <summary>Makes the Aries panomorph viewer, drawing into the panomorph and unfolded pictures, and its video player (shown in the video picture).</summary>
    Private Sub CreatePanomorphObjects()
        If mobjPanomorph IsNot Nothing Then mobjPanomorph.Dispose()
        If mobjPlayback IsNot Nothing Then mobjPlayback.Dispose()
        mobjPanomorph = New PT.Media.RenviDex
        mobjPanomorph.DisplayHandle = picPanomorph.Handle
        mobjPanomorph.UnfoldedDisplayHandle = picUnfolded.Handle
        mobjPanomorph.CameraSpeedStep = My.Settings.CameraSpeedStep
        mobjPanomorph.AccelDivisor = My.Settings.AccelDivisor
        mobjPanomorph.PlayRate = My.Settings.PlayRate
        mobjPlayback = New PT.Media.PTPlayback
        ' The video shows in picPanomorphVideo; a double click on it plays or pauses as on the picture.
        mobjPlayback.Rendering.Dock = DockStyle.Fill
        picPanomorphVideo.Controls.Add(mobjPlayback.Rendering)
        AddHandler mobjPlayback.Rendering.DoubleClick, AddressOf mobjPanomorph_DoubleClick
    End Sub

    ''' <summary>Makes the DigiSewer scanner link; Initialize starts its engine from the program's folder.</summary>
    Private Sub CreateDigiSewerObjects(ByVal Initialize As Boolean)
        If mobjDigiSewer IsNot Nothing Then mobjDigiSewer.Dispose()
        mobjDigiSewer = New BelsaLio
        If Initialize Then mobjDigiSewer.InitializeStandard(Application.StartupPath)
    End Sub

    ''' <summary>Shows (or hides) the note over the video panel that the inspection's IPF film is needed.</summary>
    Private Sub IPFMessage(ByVal IPFPath As String, ByVal Show As Boolean)
        lblIPFMessage.Text = "The IPF film of this inspection is needed."
        lblIPFName.Text = Path.GetFileName(IPFPath)
        pnlIPFMessage.Visible = Show
        If Show Then pnlIPFMessage.BringToFront()
    End Sub

    ''' <summary>Adds the PanoramoFrame field (the viewer's navigation string of an observation) to a
    ''' template's Details, Observations and Attachments tables where it is missing.</summary>
    Private Sub CreatePanoramoFrameField(ByVal TemplatePath As String)
        Try
            Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TemplatePath)
                conn.Open()
                For Each strTable As String In New String() {"Details", "Observations", "Attachments"}
                    Dim dtColumns As DataTable = conn.GetSchema("Columns", New String() {Nothing, Nothing, strTable})
                    If dtColumns.Rows.Count = 0 OrElse dtColumns.Select("COLUMN_NAME = 'PanoramoFrame'").Length > 0 Then Continue For
                    Using cmd As New OleDb.OleDbCommand("ALTER TABLE [" & strTable & "] ADD COLUMN PanoramoFrame TEXT(255)", conn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
