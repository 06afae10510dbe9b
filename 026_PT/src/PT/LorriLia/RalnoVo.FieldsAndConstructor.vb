' Holds the form's inspection and mode state, its startup sequence and its splitter layout
' handlers. The constructor picks the licensed product, licenses it, creates the controls, then
' turns the licence value into mode flags. Those product settings and flags steer the paint and
' splitter handlers. The splitter handlers resize the inlet/outlet and IPF message controls and
' write splitter distances to My.Settings unless mbolIgnoreSizeSave is set.
#Region " Imports "
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.ComponentModel
Imports MiviTix
#End Region

Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

#Region " Controls "

#End Region

#Region " Properties "

    Private menuInspectionType As InspectionType = InspectionType.Mainline
    Private mstrTempAttachmentPath As String = ""
    Private mstrCameraDirectionField As String = ""
    Private mstrDetailClockFieldFocus As String = ""
    Private mstrLastDigiSewerScannerFolder As String = ""
    ''' <summary>
    ''' Starts True, so splitter moves are not saved to settings until this is set False. Both
    ''' SplitterMoved handlers check it.
    ''' </summary>
    Private mbolIgnoreSizeSave As Boolean = True
    Private mbolSaving As Boolean = False
    Private mbolDownStream As Boolean = True
    Private mbolMACP As Boolean = False
    Private mbolPACP As Boolean = False
    Private mbolOKtoClose As Boolean = True
    Private mintOKtoCloseCount As Integer = 0
    Private mbolInletOutletNeedSave As Boolean = False
    Private mbolMainNeedSave As Boolean = False
    Private mbolLastClickedNewInspection As Boolean = False
    Private mbolAbandonableInspection As Boolean = False
    Private mbolIgnoreUpdateLocation As Boolean = False
    Private mbolOkToFillHeaderFromLast As Boolean = False
    Private WithEvents mfrmPanomorphSettings As PanomorphToolbox = Nothing
    Private WithEvents mfrmUnfoldedView As UnfoldedView = Nothing
    Private WithEvents mobjPanorama As PTPanoView = Nothing
    ''' <summary>
    ''' Set in New from bit 0 of the licence value, for MIRAVEL only.
    ''' </summary>
    Private mbolBiDirectionalMode As Boolean = False
    ''' <summary>
    ''' Set in New from bit 1 of the licence value, for MIRAVEL only.
    ''' </summary>
    Private mbol3DMode As Boolean = False
    Private mbolNeedIPF As Boolean = False
    ''' <summary>
    ''' In Splitters_SplitterMoved, a non-empty path makes the IPFMessage call pass True.
    ''' </summary>
    Private mstrTempIPFPath As String = ""
    Private mbolPanoramoHasFocus As Boolean = False
    Private WithEvents mobjPanomorph As PT.Media.RenviDex
    Private WithEvents mobjPlayback As PT.Media.PTPlayback
    ''' <summary>
    ''' Set in New from bit 1 of the licence value, for Aries only.
    ''' </summary>
    Private mbolNonWatermark As Boolean = False
    Private mstrBlendInspectionDataPath As String = ""
    Private mstrBlendTargetImageFolder As String = ""
#End Region

    Private mBlendType As InspectionType = InspectionType.None

#Region " COM Objects "

    Private WithEvents mobjDigiSewer As BelsaLio = Nothing

#End Region

    Private mbolLoadingShow As Boolean = False

    ''' <summary>
    ''' Draws a 4-pixel blue rectangle over the sender's client area. If the sender is not a
    ''' Control, the cast throws and the catch ignores it, so nothing is drawn.
    ''' </summary>
    Private Sub SplitterPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        Try
            ' The blue focus border is drawn only for MIRAVEL while the Panoramo view has focus.
            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL AndAlso mbolPanoramoHasFocus Then
                Dim g As Graphics = e.Graphics
                Dim myPen As New Pen(Brushes.Blue, 4)
                g.DrawRectangle(myPen, DirectCast(sender, Control).ClientRectangle)

                myPen.Dispose()
                myPen = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Keeps ctlInletOutletPosition square and centred in Panel2 of spltInletOutletList, using the
    ''' smaller of (width - 4) and height as its side. For example, a 304x200 panel gives 300 and
    ''' 200, so the side is 200, Top is 100 - 100 = 0 and Left is 150 - 100 = 50.
    ''' </summary>
    Private Sub InletOutletSplittlers_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles spltInletOutlet.SplitterMoved, spltInletOutletList.SplitterMoved
        Dim intWidth As Integer = 0
        Dim intHeight As Integer = 0

        Try

            intWidth = spltInletOutletList.Panel2.Width - 4
            intHeight = spltInletOutletList.Panel2.Height

            With ctlInletOutletPosition

                If intWidth < intHeight Then
                    .Width = intWidth
                    .Height = intWidth
                Else
                    .Width = intHeight
                    .Height = intHeight
                End If

                .Top = CInt(intHeight / 2 - .Height / 2)
                .Left = CInt(intWidth / 2 - .Width / 2)
            End With

            ' Both distances are saved whichever of the two splitters moved, so the settings
            ' always hold the pair as a set.
            If Not mbolIgnoreSizeSave Then
                My.Settings.InletOutletVerticalSplitterSize = Me.spltInletOutlet.SplitterDistance
                My.Settings.InletOutletHorizontalSplitterSize = Me.spltInletOutletList.SplitterDistance
                My.Settings.Save()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Splitters_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles spltPanoramo.SplitterMoved, spltData.SplitterMoved

        Try
            If Not mbolIgnoreSizeSave Then
                My.Settings.MainHorizontalSplitterSize = Me.spltData.SplitterDistance
                ' DigiSewer never stores the vertical splitter distance. The horizontal one is
                ' stored for every product.
                If My.Settings.LicensedProduct <> My.Settings.Products.DigiSewer Then My.Settings.MainVerticalSplitterSize = Me.spltPanoramo.SplitterDistance
                My.Settings.Save()
            End If

            If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then
                If Not (mobjPanorama Is Nothing) Then mobjPanorama.Resize()
                ' Redraws the IPF message after the resize. The second argument is True only when
                ' a temporary IPF path is set.
                IPFMessage(mstrTempIPFPath, (mstrTempIPFPath.Length > 0))
            ElseIf My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then
                ' Lays out the DigiSewer IPF panel. The label sits at one third of the height with
                ' 20 pixels of margin on each side, the 24-pixel-wide refresh icon is centred 12
                ' pixels below it, and the name label goes 18 pixels below the icon. For a panel
                ' 400 wide, both labels are 360 wide and the icon's left edge is at 188.
                lblIPFMessage.Location = New Point(20, CInt(pnlIPFMessage.Height / 3))
                lblIPFMessage.Size = New Size(pnlIPFMessage.Width - 40, 48)
                picRefresh.Location = New Point(CInt(pnlIPFMessage.Width / 2 - 12), lblIPFMessage.Bottom + 12)
                lblIPFName.Size = New Size(pnlIPFMessage.Width - 40, 16)
                lblIPFName.Location = New Point(20, picRefresh.Bottom + 18)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub New()

        ' Holds LicenseProduct's result. False ends the application below.
        Dim enumReturn As Boolean = False
        ' Read after LicenseProduct as feature bits. If it still holds -1 at that point, every bit
        ' test below is true.
        Dim intValue As Integer = -1

        Try
            ' Initial call to log information when launching and licensing the application
            Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Starting Application " + DateTime.Now.ToString() + ControlChars.NewLine, True)

            Try
                ' An empty LastRunVersion marks a first run, so Upgrade pulls settings from the
                ' previous application version once. Storing the version afterwards stops it from
                ' running again.
                If String.IsNullOrEmpty(My.Settings.LastRunVersion) Then
                    My.Settings.Upgrade()

                    My.Settings.LastRunVersion = My.Application.Info.Version.ToString()
                    My.Settings.Save()
                End If

                Dim appDataPath As String = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PT")
                ' Despite the .xml extension, the file is read as plain text, not parsed as XML.
                Dim PTLaunchModeFile As String = Path.Combine(appDataPath, "PrismaLaunchMode.xml")
                ' The file text must equal "1" (Aries) or "2" (DigiSewer) exactly. Any other text,
                ' including a trailing newline, selects MIRAVEL. A read error is swallowed and the
                ' saved product is kept.
                If File.Exists(PTLaunchModeFile) Then
                    Dim PrismaProduct As String = File.ReadAllText(PTLaunchModeFile)
                    If PrismaProduct = "1" Then
                        My.Settings.LicensedProduct = My.Settings.Products.Aries
                    ElseIf PrismaProduct = "2" Then
                        My.Settings.LicensedProduct = My.Settings.Products.DigiSewer
                    Else
                        My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL
                    End If
                    ' Saving makes the chosen product persist, even if the file is later removed.
                    My.Settings.Save()
                End If
            Catch ex As Exception

            End Try

            ' The licence check below needs a real product, so None falls back to MIRAVEL.
            If My.Settings.LicensedProduct = My.Settings.Products.None Then
                My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL
                My.Settings.Save()
            End If

            ' Licensing runs before InitializeComponent, so an unlicensed run stops before any
            ' control is created.
            enumReturn = LicenseProduct(intValue, True)

            If Not enumReturn Then
                SplashScreenHide()
                MessageBox.Show(My.Application.Info.Title & " is not licensed.  Please call Mirelia Technologies for assistance.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If

            ' Log the next Licensing event
            Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Application Licensed " + DateTime.Now.ToString() + ControlChars.NewLine, False)

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Initializing Complete " + DateTime.Now.ToString() + ControlChars.NewLine, False)

            Try
                ' Products other than MIRAVEL and Aries leave all three licence flags False.
                If My.Settings.LicensedProduct = My.Settings.Products.MIRAVEL Then
                    ' For MIRAVEL, bit 0 enables bidirectional mode and bit 1 enables 3D mode. For
                    ' example, 3 enables both and 2 enables 3D only.
                    mbolBiDirectionalMode = (intValue And 1) = 1
                    mbol3DMode = (intValue And 2) = 2
                ElseIf My.Settings.LicensedProduct = My.Settings.Products.Aries Then
                    mbolNonWatermark = (intValue And 1) = 1
                End If

            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' Any failure outside the inner Try blocks hides the splash screen and shows the full
            ' exception text.
            SplashScreenHide()
            MsgBox("Error in New: " + vbNewLine + ex.ToString)
        End Try
    End Sub

#Region " Form Events "

#Region " General "

    ''' <summary>
    ''' Clears TopMost each time the form is activated, so any topmost state lasts only until the
    ''' next activation.
    ''' </summary>
    Private Sub PTPanoramo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.TopMost = False
    End Sub
#End Region

#End Region

End Class
End Namespace
