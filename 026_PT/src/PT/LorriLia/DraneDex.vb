' Drives a form that works either as a startup splash screen or as an About box, showing the
' application title, version, hardware ID, patent, module, partner and certification details. The
' host sets state through public members such as Partners, Certifictions, WhiteLabel, Modules and
' AboutMode. DraneDex_Load then lays everything out, with TabContentsArrange feeding
' ToolbarRefresh and TabRefresh deciding which group box is visible for mTabIndex. Methods a
' worker thread may call marshal onto the UI thread with Invoke, which waits for the call to
' finish. CheckAgreement hashes an agreement file, or falls back to a modal license dialog.
Imports System.ComponentModel

Namespace PT.LorriLia
Public NotInheritable Class DraneDex


    ''' <summary>
    ''' Bit flags that can be combined. For example, WhiteLabel passing the Integer 5 gives dpUS1
    ''' plus dpAustralia, and ShowPatents then shows the US heading, the first US link and the
    ''' Australian row.
    ''' </summary>
    <Flags()>
    Private Enum DisplayPatents
        dpUS1 = 1
        dpUS2 = 2
        dpAustralia = 4
        dpCanada = 8
        dpMexico = 16
        dpEU = 32
    End Enum

    ''' <summary>
    ''' Any exception from designer initialisation is shown in a message box instead of propagating,
    ''' so the constructor always returns an instance.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' A click anywhere on the form's own surface closes it, which lets the user dismiss the splash
    ''' screen.
    ''' </summary>
    Private Sub DraneDex_Click(sender As Object, e As EventArgs) Handles Me.Click
        Me.Close()
    End Sub

    Private Delegate Sub TabRefreshDelegate()
    Private Delegate Sub TabContentsArrangeDelegate()
    ''' <summary>
    ''' The signature matches Partners so that the same method can be re-invoked on the UI thread
    ''' with its arguments packed in an object array.
    ''' </summary>
    Private Delegate Sub PartnersDelegate(ESRI As Boolean, NASSCO As Boolean, MIRAVEL As Boolean, Aries As Boolean, Label As String)

    Private Delegate Sub SplashFormHideDelegate()
    Private Delegate Sub ShowLicenseDelegate()
    Private Delegate Sub SplashStatusUpdateDelegate(msg As String)
    Private Delegate Sub SplashAbortDelegate()


#Region " Components "
    ''' <summary>
    ''' True when the form acts as an About box, with a close button and tab buttons. False when it
    ''' acts as a splash screen with a status line.
    ''' </summary>
    Dim mbAboutMode As Boolean
    ''' <summary>
    ''' Defaults to showing the legal and patent group; ToolbarRefresh and TabRefresh read it.
    ''' </summary>
    Dim mbPatentInfo As Boolean = True
    ''' <summary>
    ''' Selects the visible group: 1 legal, 2 modules, 3 partners, 4 certifications. Load starts at
    ''' 1.
    ''' </summary>
    Dim mTabIndex As Integer
    Dim mTrademarkOther As String
    ''' <summary>
    ''' Maps module names to licensed or not licensed; LoadModules draws one row per non-blank key.
    ''' </summary>
    Dim mdictModules As Dictionary(Of String, Boolean)
    Dim mEncoderInfo As String = ""
    ''' <summary>
    ''' Stays Nothing until Partners is called. TabContentsArrange and ToolbarRefresh treat Nothing
    ''' as no partner flags and then rely on the white-label partner bitmap instead.
    ''' </summary>
    Dim mdictPartners As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' When this is still empty at Load, DisplayID computes a value and caches it here.
    ''' </summary>
    Private mHardwareID As String = Nothing
    ''' <summary>
    ''' Set by WhiteLabel when a bitmap replaces the standard logo. Load and VersionPosition read it
    ''' to choose the title colour and the version label position.
    ''' </summary>
    Dim mbWhiteLabel As Boolean
    Dim mApplicationTitleBackcolor As Color = Color.FromArgb(128, 0, 0)
    Dim mVersionString As String
    Dim mbPACP As Boolean
    Dim mbLACP As Boolean
    Dim mbMACP As Boolean

    Private mDisplayPatents As DisplayPatents
#End Region

    ''' <summary>
    ''' Stores the four partner flags under fixed keys, so that TabContentsArrange can index all
    ''' four without a missing-key error. It then relays out the tabs and toolbar so that the
    ''' partner logos and the partner button reflect the new flags.
    ''' </summary>
    Public Sub Partners(ESRI As Boolean, NASSCO As Boolean, MIRAVEL As Boolean, Aries As Boolean, Optional Label As String = "Partners")
        If Me.InvokeRequired Then
            ' Invoke blocks until the UI thread has run the call, so the caller sees the layout
            ' already updated.
            Me.Invoke(New PartnersDelegate(AddressOf Partners), New Object() {ESRI, NASSCO, MIRAVEL, Aries, Label})
        Else
            mdictPartners = New Dictionary(Of String, Boolean)
            mdictPartners.Add("ESRI", ESRI)
            mdictPartners.Add("NASSCO", NASSCO)
            mdictPartners.Add("MIRAVEL", MIRAVEL)
            mdictPartners.Add("Aries", Aries)
            grpPartners.Text = Label
            TabContentsArrange()
            ToolbarRefresh()
        End If

    End Sub
    ''' <summary>
    ''' Also chooses where ToolbarRefresh centres the form: on the parent for the About box, on the
    ''' screen for the splash screen.
    ''' </summary>
    Public Property AboutMode As Boolean
        Get
            Return mbAboutMode
        End Get
        Set(value As Boolean)
            mbAboutMode = value
            If mbAboutMode Then
                StartPosition = Windows.Forms.FormStartPosition.CenterParent
            Else
                StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            End If
            ' The status line belongs to splash mode, while the close button and tab highlight
            ' belong to About mode, so each is the inverse of the other.
            lblStatus.Visible = Not mbAboutMode
            cmdClose.Visible = mbAboutMode
            pnlHighlight.Visible = Not mbAboutMode
        End Set
    End Property
    ''' <summary>
    ''' Stores which certifications apply and their caption texts. Badge placement is done later by
    ''' ArrangeCertifications, which runs inside TabContentsArrange.
    ''' </summary>
    Public Sub Certifictions(bPACP As Boolean, bLACP As Boolean, bMACP As Boolean, vPACP As String, vLACP As String, vMACP As String)

        mbPACP = bPACP
        mbLACP = bLACP
        mbMACP = bMACP
        lblLACP.Text = vLACP
        lblPACP.Text = vPACP
        lblMACP.Text = vMACP

        ' The certification group and its button are shown as soon as any one of the three flags
        ' is set.
        If bPACP Or bLACP Or bMACP Then
            grpCertifications.Visible = True
            cmdCertifications.Visible = True
        Else
            grpCertifications.Visible = False
            cmdCertifications.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Sets the white-label picture box height to 120 scaled; for example, a scale of 1.25 gives
    ''' 150 pixels.
    ''' </summary>
    Private Sub ImageSizeWL(w As Single, h As Single, scale As Single)
        If w <= 312 And h <= 90 Then
            imgWhiteLabel.Height = 120 * scale
        Else
            imgWhiteLabel.Height = 120 * scale
        End If
    End Sub

    ''' <summary>
    ''' Shows the heading and link label for each flag that is set, then centres the patent table in
    ''' grpLegal and grows grpLegal to fit it.
    ''' </summary>
    Private Sub ShowPatents(p As DisplayPatents)
        Dim padding As Integer
        tlpPatents.AutoSizeMode = AutoSizeMode.GrowAndShrink

        ' A single US heading covers both US links, so it is shown if either US flag is set.
        lblPatentsUS.Visible = p.HasFlag(DisplayPatents.dpUS1) Or p.HasFlag(DisplayPatents.dpUS2)
        llPatentUS1.Visible = p.HasFlag(DisplayPatents.dpUS1)
        llPatentUS2.Visible = p.HasFlag(DisplayPatents.dpUS2)
        lblPatentCanada.Visible = p.HasFlag(DisplayPatents.dpCanada)
        llPatentCan1.Visible = p.HasFlag(DisplayPatents.dpCanada)
        lblPatentMexico.Visible = p.HasFlag(DisplayPatents.dpMexico)
        llPatentMex1.Visible = p.HasFlag(DisplayPatents.dpMexico)
        lblPatentAustralia.Visible = p.HasFlag(DisplayPatents.dpAustralia)
        llPatentAus1.Visible = p.HasFlag(DisplayPatents.dpAustralia)
        lblPatentEuro.Visible = p.HasFlag(DisplayPatents.dpEU)
        llPatentEur1.Visible = p.HasFlag(DisplayPatents.dpEU)

        tlpPatents.AutoSize = True
        ' Centres the table horizontally. For example, a client width of 560 and a table 200 wide
        ' give a Left of 180.
        tlpPatents.Left = (grpLegal.ClientRectangle.Width) / 2 - (tlpPatents.Width) / 2
        ' The group keeps a minimum height of 136. If the table's bottom is 140, the group grows
        ' to 152 so that a 12-pixel margin stays below the table.
        padding = 136
        If tlpPatents.Bottom + 12 > padding Then
            padding = tlpPatents.Bottom + 12
        End If
        grpLegal.Height = padding
    End Sub

    ''' <summary>
    ''' Applies white-label branding: the patent flags, an optional logo that replaces the standard
    ''' one, and an optional partner bitmap that replaces the partner logo panel.
    ''' </summary>
    Public Sub WhiteLabel(wll As Bitmap, patents As Integer, scale As Single, Optional Partners As Bitmap = Nothing)
        Try

            ShowPatents(CType(patents, DisplayPatents))

            ' Without a bitmap, the standard logo and trademark mark are restored, the patent
            ' intro text is hidden and the table takes its place. The version label is then
            ' repositioned, and the method returns.
            If wll Is Nothing Then
                mbWhiteLabel = False
                Me.imgPTLogo.Visible = True
                lblTM.Visible = True
                lblPatent.Visible = False
                tlpPatents.Top = lblPatent.Top
                imgWhiteLabel.Visible = False
                VersionPosition()
                Exit Sub
            End If

            ' The box height is set before the comparison below, which uses that height.
            ImageSizeWL(wll.Width, wll.Height, scale)

            ' Images smaller than the box in both dimensions are drawn at natural size and
            ' centred. Anything larger is zoomed to fit.
            If wll.Width < imgWhiteLabel.Width And wll.Height < imgWhiteLabel.Height Then
                imgWhiteLabel.SizeMode = PictureBoxSizeMode.CenterImage
            Else
                imgWhiteLabel.SizeMode = PictureBoxSizeMode.Zoom
            End If
            imgWhiteLabel.Image = wll

            imgPTLogo.Visible = False
            lblTM.Visible = False
            imgWhiteLabel.Visible = True
            mbWhiteLabel = True

            Me.lblCopyright2.Visible = False
            lblPatent.Visible = True
            ' The intro text begins with the running application's title.
            lblPatent.Text = String.Format("{0} features patented video indexing techology" & vbNewLine & _
                                           "licensed from Northwind Imaging:", My.Application.Info.Title)
            ' A zero height in MaximumSize leaves height free, so the auto-sized label wraps
            ' within the group width less 6 pixels.
            lblPatent.MaximumSize = New Size(grpLegal.ClientRectangle.Width - 6, 0)
            lblPatent.Left = 3
            lblPatent.ForeColor = Color.DarkSlateGray
            lblPatent.Font = New Font("Segoe UI Semibold", 8)
            lblPatent.AutoSize = True
            lblPatent.TextAlign = ContentAlignment.TopCenter

            ' The patent table sits 6 pixels under the intro label, so the label has to be sized
            ' first.
            tlpPatents.Top = lblPatent.Bottom + 6

            ' Without a partner bitmap, the partner group, its button and the trademark label are
            ' all hidden.
            If Partners Is Nothing Then
                lblTrademarkLorriLia.Visible = False
                grpPartners.Visible = False
                cmdPartners.Visible = False
            Else
                picWhiteLabelPartners.Image = Partners
                pnlPartners.Visible = False
                ' The picture is moved into grpPartners and the logo panel is hidden, so the
                ' bitmap fills the group in place of the individual logos.
                grpPartners.Controls.Add(picWhiteLabelPartners)
                ' The trademark label moves into the Partners group only when the bitmap's Tag
                ' contains "lorrilia" in any case. Otherwise it is hidden.
                If Partners.Tag IsNot Nothing AndAlso Partners.Tag.ToString.ToLower.Contains("lorrilia") Then
                    lblTrademarkLorriLia.Parent = grpPartners
                    lblTrademarkLorriLia.Top = grpPartners.ClientRectangle.Bottom - lblTrademarkLorriLia.Height - 2
                    lblTrademarkLorriLia.BringToFront()
                Else
                    lblTrademarkLorriLia.Visible = False
                End If
                picWhiteLabelPartners.Dock = DockStyle.Fill
                picWhiteLabelPartners.SizeMode = PictureBoxSizeMode.CenterImage
                picWhiteLabelPartners.Visible = True
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A value set before Load is displayed as it is. Otherwise Load computes one with DisplayID
    ''' and stores it here.
    ''' </summary>
    Public Property HardwareID As String
        Get
            Return mHardwareID
        End Get
        Set(ByVal value As String)
            mHardwareID = value
        End Set
    End Property

    ''' <summary>
    ''' Controls whether the legal group and its tab button appear; ToolbarRefresh and TabRefresh
    ''' read it.
    ''' </summary>
    Public Property PatentInfo As Boolean
        Get
            Return mbPatentInfo
        End Get
        Set(value As Boolean)
            mbPatentInfo = value
        End Set
    End Property
    Public Property EncoderInfo As String
        Get
            Return mEncoderInfo
        End Get
        Set(value As String)
            ' The text box is updated at once, and LoadModules shows or hides it and its caption
            ' according to whether the text is empty.
            mEncoderInfo = value
            txtEncoderInfo.Text = mEncoderInfo
        End Set
    End Property
    ''' <summary>
    ''' The getter creates an empty dictionary on first access, so callers can add entries through
    ''' Modules without a null check.
    ''' </summary>
    Public Property Modules As Dictionary(Of String, Boolean)
        Get
            If mdictModules Is Nothing Then
                mdictModules = New Dictionary(Of String, Boolean)
            End If
            Return mdictModules
        End Get
        Set(value As Dictionary(Of String, Boolean))
            mdictModules = value
        End Set
    End Property


    ''' <summary>
    ''' Load shows an expiry warning only for values from 1 to 100. Zero, negative and larger values
    ''' hide it.
    ''' </summary>
    Property DaysUntilExpiration As Integer

    ''' <summary>
    ''' Filled in during Load, so it is Nothing before the form has loaded.
    ''' </summary>
    Public ReadOnly Property VersionString As String
        Get
            Return mVersionString
        End Get
    End Property
    ''' <summary>
    ''' Setting a value makes the label visible, but TabContentsArrange later resets the visibility
    ''' from whether the text is empty.
    ''' </summary>
    Public Property TrademarkOther As String
        Get
            Return mTrademarkOther
        End Get
        Set(value As String)
            mTrademarkOther = value
            lblTrademarkOther.Text = mTrademarkOther
            lblTrademarkOther.Visible = True
        End Set
    End Property

    ''' <summary>
    ''' Each read creates and disposes a Graphics object for the form. Callers compare the result
    ''' with 96 to choose font sizes and panel heights.
    ''' </summary>
    Public ReadOnly Property dpi As Single
        Get
            Using graphics As Graphics = Me.CreateGraphics()
                Return graphics.DpiX
            End Using
        End Get
    End Property
    ''' <summary>
    ''' Formats the eight-character hash as two groups of four, for example "FFFFFFFF" becomes
    ''' "FFFF-FFFF". The result is cached in mHardwareID.
    ''' </summary>
    Private Function DisplayID() As String
        Dim result = "FFFFFFFF"
        ' If the lookup throws, result keeps the unformatted "FFFFFFFF" default.
        Try
            result = HardwareIDPreferredMACHash()
            result = result.Substring(0, 4) & "-" & result.Substring(4, 4)
        Catch ex As Exception
        End Try

        mHardwareID = result
        Return result

    End Function

    Public Sub CustomApplicationTitle(Backcolor As Color, width As Integer)
        mApplicationTitleBackcolor = Backcolor
        Me.ApplicationTitle.Width = width
    End Sub


    ''' <summary>
    ''' Picks a network adapter and returns the hex hash code of its physical address. A connected
    ''' wired adapter is preferred, then a wireless or other candidate, then "FFFFFFFF".
    ''' </summary>
    Private Function HardwareIDPreferredMACHash() As String
        Dim nics() As System.Net.NetworkInformation.NetworkInterface, hid As String
        nics = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
        Dim hidPreferredNic As String = Nothing, nic As System.Net.NetworkInformation.NetworkInterface
        Dim hidPreferredWireless As String = Nothing
        Dim result As String

        For Each nic In nics
            Dim adr = nic.GetPhysicalAddress
            ' Integer.ToString("X") drops leading zeros, so the string has 8 characters only when
            ' the top hex digit of the hash is non-zero. Negative hash codes always give 8.
            hid = adr.GetHashCode.ToString("X")
            Select Case nic.NetworkInterfaceType
                Case Net.NetworkInformation.NetworkInterfaceType.Ethernet, Net.NetworkInformation.NetworkInterfaceType.Ethernet3Megabit, _
                        Net.NetworkInformation.NetworkInterfaceType.FastEthernetFx, _
                        Net.NetworkInformation.NetworkInterfaceType.FastEthernetT, _
                        Net.NetworkInformation.NetworkInterfaceType.GigabitEthernet
                    ' A wired adapter that is up and gives an 8-digit hash wins at once and ends
                    ' the loop. A shorter hash is kept only as a fallback.
                    If nic.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                        If hid.Length = 8 Then
                            hidPreferredNic = hid
                            Exit For
                        Else
                            hidPreferredWireless = hid
                        End If
                    Else
                        ' A wired adapter that is down is recorded only if no fallback has been
                        ' found yet.
                        If String.IsNullOrEmpty(hidPreferredWireless) Then hidPreferredWireless = hid
                    End If
                Case Else
                    ' Wireless adapters with an 8-digit hash overwrite the fallback, so the last
                    ' one enumerated is kept.
                    If nic.NetworkInterfaceType = Net.NetworkInformation.NetworkInterfaceType.Wireless80211 Then
                        If hid.Length = 8 Then
                            hidPreferredWireless = hid
                        End If
                    End If
            End Select
        Next
        ' The fallback may have fewer than 8 digits, so it is left-padded with zeros. For example,
        ' "A1B2C" becomes "000A1B2C". This keeps DisplayID's Substring calls in range.
        If String.IsNullOrEmpty(hidPreferredNic) Then
            If String.IsNullOrEmpty(hidPreferredWireless) Then
                result = "FFFFFFFF"
            Else
                If hidPreferredWireless.Length < 8 Then
                    Do Until hidPreferredWireless.Length = 8 : hidPreferredWireless = "0" & hidPreferredWireless : Loop
                End If
                result = hidPreferredWireless
            End If
        Else
            result = hidPreferredNic
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads the file through a read-only stream that allows shared reads, and returns its MD5
    ''' digest as 32 uppercase hex characters.
    ''' </summary>
    Private Function GetMD5(filePath As String) As String
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()

        Dim stream As IO.FileStream = New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 8192)

        md5.ComputeHash(stream)
        stream.Close()
        Dim hash() As Byte = md5.Hash
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim b As Byte
        For Each b In hash
            ' X2 gives two uppercase digits per byte, so the result matches the uppercase literals
            ' in CheckAgreement. Select Case string comparison is case-sensitive by default.
            sb.Append(String.Format("{0:X2}", b))
        Next b
        Dim result As String = sb.ToString()
        Return result
    End Function

    ''' <summary>
    ''' Looks for the agreement file under the common application data folder, in a subfolder named
    ''' after the product. If the file exists, the result depends on its MD5 digest. If it does not
    ''' exist, the user is asked to accept the license in a dialog.
    ''' </summary>
    Public Function CheckAgreement(filename As String, hash As String) As Boolean

        Dim commonProgramFiles As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Dim fileText As String = IO.Path.Combine(commonProgramFiles, My.Application.Info.ProductName, filename)

        If IO.File.Exists(fileText) Then
            Dim testOutput As String = GetMD5(fileText)

            ' Cases are tested in order, so a digest that matches the first literal returns False
            ' even when the caller's hash is equal to it.
            Select Case testOutput
                Case "7E5208C40D4FDDC9163EF5DFD8625BB7"
                    Return False
                Case "D71241D14264E549701742EDF127EB08"

                    Return True
                Case "E0BA30565F7CF2F887FD5D05A98EC062", _
                     "46671AC2C891E24E814FA90B9A18CB58"
                    Return True
                ' The caller's expected digest is checked only after the fixed literals, and it
                ' must be uppercase to match.
                Case hash
                    Return True
                Case Else

                    Return False    'version mismatch.

            End Select
        Else
            ' The dialog is kept in a field because ShowLicense may run through Invoke and needs
            ' to reach it without parameters.
            mLicenseForm = New frmLicense
            mLicenseForm.AgreementName = filename

            ' The splash form is hidden first so that the modal dialog is not covered by it.
            SplashFormHide()
            ShowLicense()

            ' Because Invoke waits for ShowDialog to return, Agree is read only after the user has
            ' closed the dialog.
            Return mLicenseForm.Agree
        End If

    End Function

    Private mLicenseForm As frmLicense

    Private Sub ShowLicense()
        If Me.InvokeRequired Then
            Me.Invoke(New ShowLicenseDelegate(AddressOf ShowLicense))
        Else
            ' The form is passed as owner so the dialog stays modal to it.
            mLicenseForm.ShowDialog(Me)
        End If

    End Sub

    Private Sub SplashFormHide()
        If Me.InvokeRequired Then
            Me.Invoke(New SplashFormHideDelegate(AddressOf SplashFormHide))
        Else
            Me.Hide()
        End If

    End Sub
    ''' <summary>
    ''' Safe to call from a worker thread: the close is marshalled onto the UI thread and the caller
    ''' waits for it.
    ''' </summary>
    Public Sub Abort()

        If Me.InvokeRequired Then
            Me.Invoke(New SplashAbortDelegate(AddressOf Abort))
        Else
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Places the version label under the title bar, right-aligned to it in the standard layout, or
    ''' under the white-label image, right-aligned to the image's drawn edge. grpLegal then follows
    ''' below it.
    ''' </summary>
    Private Sub VersionPosition()

        With Me.lblVersion
            If Not mbWhiteLabel Then
                .Top = ApplicationTitle.Bottom
                .Left = ApplicationTitle.Right - .Width
            Else
                .Top = imgWhiteLabel.Bottom
                If imgWhiteLabel.SizeMode = PictureBoxSizeMode.CenterImage Then
                    ' In CenterImage mode, the drawn right edge is the form centre plus half the
                    ' image width. For example, a client width of 600 and an image 200 wide put
                    ' the label's right edge at 400.
                    .Left = (Me.ClientRectangle.Width / 2) + (imgWhiteLabel.Image.Width / 2) - Me.lblVersion.Width
                Else
                    ' Uses the zoomed width from the smaller of the width and height ratios. For
                    ' example, a 600x200 image in a 150-high box is drawn 450 wide, so its right edge is centre + 225.
                    .Left = (Me.ClientRectangle.Width / 2) + (imgWhiteLabel.Image.Width * Math.Min(imgWhiteLabel.Width / imgWhiteLabel.Image.Width, imgWhiteLabel.Height / imgWhiteLabel.Image.Height) / 2) - Me.lblVersion.Width + 2
                End If

            End If

        End With

        grpLegal.Top = Me.lblVersion.Bottom

    End Sub

    ''' <summary>
    ''' Builds the whole layout once. Sizes and positions are set first, then TabContentsArrange
    ''' positions the groups and toolbar, and finally TabRefresh shows the first tab. Any exception
    ''' is shown in a message box, and layout stops at the failing step.
    ''' </summary>
    Private Sub DraneDex_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' The width is fixed first because most of the following centring uses
            ' ClientRectangle.Width.
            Me.Width = 600

            If My.Application.Info.Title <> "" Then
                ApplicationTitle.Text = My.Application.Info.Title
            Else
                ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
            End If
            lblCopyright1.Text = My.Application.Info.Copyright


            With Me.lblHardwareIDValue
                .Font = New Font("Segoe UI Semibold", 10)

                ' Computes and caches the hardware ID only if the host did not supply one.
                If String.IsNullOrEmpty(mHardwareID) Then
                    .Text = DisplayID()
                Else
                    .Text = mHardwareID
                End If

                .ForeColor = Color.Gray
                .Top = 2
                ' The value sits 4 pixels from the right edge, and its caption label below is
                ' placed immediately to its left.
                .Left = Me.ClientRectangle.Right - lblHardwareIDValue.Width - 4
            End With

            With Me.lblHardwareID
                .Font = New Font("Segoe UI", 10)
                .ForeColor = Me.lblHardwareIDValue.ForeColor
                ' Centres the caption vertically against the value label, which uses a different
                ' font weight.
                .Top = Me.lblHardwareIDValue.Top + (Me.lblHardwareIDValue.Height / 2) - (.Height / 2)
                .Left = Me.lblHardwareIDValue.Left - .Width

            End With

            With imgPTLogo

                .Top = 29
                .Height = 89
                .BorderStyle = BorderStyle.None
                .SizeMode = PictureBoxSizeMode.CenterImage
                .BorderStyle = BorderStyle.None
                ' The logo is centred horizontally at a fixed top and height.
                .Left = (Me.ClientRectangle.Width / 2) - (imgPTLogo.Width / 2)
                .SendToBack()
            End With

            ' The white-label picture takes the logo's position but spans the full client width,
            ' so ImageSizeWL only has to set its height.
            With imgWhiteLabel
                .Location = imgPTLogo.Location
                .Top = imgPTLogo.Top
                .Left = 0
                .Width = Me.ClientRectangle.Width
                .BorderStyle = imgPTLogo.BorderStyle
            End With


            With ApplicationTitle
                .Top = imgPTLogo.Bottom + 3
                ' A white-label title keeps its designer colour and width; only the standard
                ' layout uses the custom colour and the narrower offset title.
                If Not mbWhiteLabel Then
                    .BackColor = mApplicationTitleBackcolor
                End If

                .ForeColor = Color.White
                .TextAlign = ContentAlignment.MiddleCenter
                .Height = 20
                .Font = New Font("Times New Roman", 10, FontStyle.Bold Or FontStyle.Italic)
                If Not mbWhiteLabel Then
                    .Width = 238
                    ' Centres a 238-pixel title and shifts it 25 pixels right of centre.
                    .Left = (Me.ClientRectangle.Width / 2) - (.Width / 2) + 25
                End If
                Dim Title As String = My.Application.Info.Title
                ' The Replace is case-sensitive. For example, "LorriLia Inspector" is shown as "•
                ' • • Inspector • • •".
                Title = Title.Replace("LorriLia", "").Trim
                .Text = "• • • " & Title & " • • •"
            End With

            With lblTM
                ' The trademark mark sits just above the title's right end.
                .Left = ApplicationTitle.Right
                .Top = ApplicationTitle.Top - .Height
            End With

            ' The legal group is sized from the trademark label and centred, and later groups copy
            ' its bounds.
            grpLegal.Width = lblTrademarkLorriLia.Width + 32

            grpLegal.Left = (Me.ClientRectangle.Width / 2) - (grpLegal.Width / 2)

            ' The minimum width makes the patent intro label fill the group width less 6.
            lblPatent.MinimumSize = New Size(grpLegal.ClientRectangle.Width - 6, 0)

            With lblVersion
                .AutoSize = True
                mVersionString = "v" & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & Format(My.Application.Info.Version.Revision, "00")
                .Text = Me.mVersionString
                .TextAlign = ContentAlignment.MiddleRight
                VersionPosition()
            End With

            ' Flat, borderless buttons whose hover colour matches; TabRefresh marks the selected
            ' button with a background colour instead.
            cmdModules.FlatStyle = FlatStyle.Flat
            cmdPartners.FlatStyle = FlatStyle.Flat
            cmdLegal.FlatStyle = FlatStyle.Flat
            cmdCertifications.FlatStyle = FlatStyle.Flat
            cmdModules.FlatAppearance.MouseOverBackColor = SystemColors.ButtonFace
            cmdModules.FlatAppearance.BorderSize = 0
            cmdPartners.FlatAppearance.MouseOverBackColor = cmdModules.FlatAppearance.MouseOverBackColor
            cmdPartners.FlatAppearance.BorderSize = 0
            cmdLegal.FlatAppearance.MouseOverBackColor = cmdModules.FlatAppearance.MouseOverBackColor
            cmdLegal.FlatAppearance.BorderSize = 0
            cmdCertifications.FlatAppearance.MouseOverBackColor = cmdModules.FlatAppearance.MouseOverBackColor
            cmdCertifications.FlatAppearance.BorderSize = 0


            With Me.lblCopyright1
                .Text = "This program is protected under US and international copyright laws."
                .Font = Me.tlpPatents.Font
                .AutoSize = True
                .TextAlign = ContentAlignment.TopCenter
                .Left = (Me.ClientRectangle.Width / 2) - (.Width / 2)
                .Visible = True
            End With

            With Me.lblCopyright2
                ' The end year is the current year at run time.
                .Text = "Copyright© 1998-" & Date.Now.ToString("yyyy") & " Northwind Imaging."
                .Font = Me.tlpPatents.Font
                .AutoSize = True
                .TextAlign = ContentAlignment.TopCenter
                .Left = (Me.ClientRectangle.Width / 2) - (.Width / 2)

            End With

            With tlpPatents

                .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
                ' At exactly 96 DPI the patent font is 8 point; at any other DPI it is 7.5 point.
                ' The other small labels copy this font below.
                If dpi = 96 Then
                    .Font = New System.Drawing.Font("Segoe UI Semibold", 8)
                Else
                    .Font = New System.Drawing.Font("Segoe UI Semibold", 7.5)
                End If


                .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
                .AutoSize = True
                ' In the standard layout the table sits near the top of grpLegal. WhiteLabel
                ' positions it under the intro text instead.
                If Not mbWhiteLabel Then .Top = 16
            End With

            lblTrademarkLorriLia.Font = tlpPatents.Font
            lblEncoderInfo.Font = tlpPatents.Font
            txtEncoderInfo.Font = tlpPatents.Font

            ' Must run after grpLegal has its final size, because the other groups copy its
            ' bounds.
            TabContentsArrange()


            If DaysUntilExpiration > 0 And DaysUntilExpiration <= 100 Then
                If DaysUntilExpiration = 1 Then
                    lblDaysUntilExpiration.Text = "License will expire in 1 day."
                Else
                    lblDaysUntilExpiration.Text = "License will expire in " & DaysUntilExpiration & " days."
                End If
                lblDaysUntilExpiration.Visible = True
            Else
                lblDaysUntilExpiration.Visible = False
            End If

            With Me.lblStatus
                .Top = Me.ClientRectangle.Bottom - .Height - 2
                .Left = 4
                .Visible = Not AboutMode

            End With

            With Me.cmdClose
                .Top = Me.ClientRectangle.Bottom - .Height
                .Left = 4
                .Visible = AboutMode
            End With
            ' Starts on the legal tab.
            mTabIndex = 1    'base image or first tab
            TabRefresh()

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Gives the partner, module and certification groups the same bounds as grpLegal, so switching
    ''' tabs swaps content in place. It then lays out each group's contents and the toolbar.
    ''' </summary>
    Private Sub TabContentsArrange()


        grpPartners.Location = grpLegal.Location
        grpPartners.Size = grpLegal.Size

        If lblTrademarkLorriLia.Parent Is grpPartners Then lblTrademarkLorriLia.Height = 16


        grpModules.Location = grpLegal.Location
        grpModules.Size = grpLegal.Size

        ' The encoder info row sits along the bottom of the modules group, with the caption on the
        ' left and the text box filling the remaining width.
        txtEncoderInfo.Multiline = True
        txtEncoderInfo.Height = lblEncoderInfo.Height + 4
        txtEncoderInfo.Top = grpModules.ClientRectangle.Bottom - txtEncoderInfo.Height - 3
        txtEncoderInfo.Width = grpModules.ClientRectangle.Width - lblEncoderInfo.Width - 8
        lblEncoderInfo.Left = 2
        lblEncoderInfo.Top = txtEncoderInfo.Top + (txtEncoderInfo.Height / 2) - (lblEncoderInfo.Height / 2)
        txtEncoderInfo.Left = lblEncoderInfo.Right

        ' Places visible partner logos left to right. For example, if the first logo is 100 wide,
        ' xpos becomes 116 and the second logo starts at 132; later logos start 16 pixels after
        ' the previous right edge.
        If mdictPartners IsNot Nothing Then
            Dim xpos As Single
            picESRI.Visible = mdictPartners("ESRI")
            picNASSCO.Visible = mdictPartners("NASSCO")
            picMIRAVEL.Visible = mdictPartners("MIRAVEL")
            picAries.Visible = mdictPartners("Aries")
            If mdictPartners("ESRI") Then
                picESRI.Left = 0
                picESRI.Top = 0
                xpos = picESRI.Right + 16
            End If
            If mdictPartners("NASSCO") Then
                picNASSCO.Left = xpos + 16
                picNASSCO.Top = 0
                xpos = picNASSCO.Right
            End If
            If mdictPartners("MIRAVEL") Then
                picMIRAVEL.Left = xpos + 16
                picMIRAVEL.Top = 0
                xpos = picMIRAVEL.Right
            End If
            If mdictPartners("Aries") Then
                picAries.Left = xpos + 16
                picAries.Top = 0
                xpos = picAries.Right
            End If
            If dpi = 96 Then
                pnlPartners.Height = 128
            Else
                pnlPartners.Height = 134
            End If


            ' The panel is 16 pixels wider than the last logo's right edge. It is capped at the
            ' group width less 4 and then centred.
            pnlPartners.Width = xpos + 16
            If pnlPartners.Width > grpPartners.ClientRectangle.Width - 4 Then pnlPartners.Width = grpPartners.ClientRectangle.Width - 4
            pnlPartners.Left = (grpPartners.ClientRectangle.Width / 2) - (pnlPartners.Width / 2)
            pnlPartners.Top = 22
            pnlPartners.BorderStyle = BorderStyle.None
        End If

        ' Places the patent table's left edge 64 pixels left of the group's centre.
        tlpPatents.Left = CInt(grpLegal.Width / 2) - 64

        With lblTrademarkLorriLia
            .TextAlign = ContentAlignment.MiddleCenter
            .Top = grpLegal.Height - .Height - 2
            .Left = (grpLegal.Width / 2) - (.Width / 2)
        End With


        With lblTrademarkOther
            .TextAlign = ContentAlignment.MiddleCenter
            .Font = tlpPatents.Font
            ' The extra trademark line sits at the bottom edge of the partner group area and is
            ' shown only when text has been set.
            .Top = grpPartners.Bottom - .Height
            .Visible = Not String.IsNullOrEmpty(mTrademarkOther)
            .Left = (grpPartners.Width / 2) - (.Width / 2)
        End With

        ArrangeCertifications()

        ToolbarRefresh()



    End Sub
    ''' <summary>
    ''' Copies grpLegal's bounds and spreads the visible certification badges evenly across the
    ''' width, each with its caption centred underneath.
    ''' </summary>
    Private Sub ArrangeCertifications()

        Me.grpCertifications.Bounds = grpLegal.Bounds
        picMACP.Top = Me.grpCertifications.ClientRectangle.Height / 2 - Me.picPACP.Height / 2
        picPACP.Top = picMACP.Top
        picLACP.Top = picMACP.Top


        picMACP.Visible = mbMACP
        picLACP.Visible = mbLACP
        picPACP.Visible = mbPACP

        lblMACP.Visible = mbMACP
        lblLACP.Visible = mbLACP
        lblPACP.Visible = mbPACP

        ' For example, a client width of 400 and a badge 64 wide give halfwidth 32. The quarter
        ' positions are then 68, 168 and 268, the third positions 101 and 235, and the single
        ' centred position 168.
        Dim halfwidth As Single = picPACP.Width / 2
        Dim width1Third_1 As Integer = Me.grpCertifications.ClientRectangle.Width * 1 / 4 - halfwidth
        Dim width1Third_2 As Integer = (Me.grpCertifications.ClientRectangle.Width * 2 / 4) - halfwidth
        Dim width1Third_3 As Integer = (Me.grpCertifications.ClientRectangle.Width * 3 / 4) - halfwidth

        Dim width2ThirdsC1 As Integer = (Me.grpCertifications.ClientRectangle.Width * 1 / 3) - halfwidth
        Dim width2ThirdsC2 As Integer = (Me.grpCertifications.ClientRectangle.Width * 2 / 3) - halfwidth
        Dim width1ThirdW As Integer = (Me.grpCertifications.ClientRectangle.Width * 1 / 1) / 2 - halfwidth


        ' Select Case True runs the first case whose expression is True, so each combination of
        ' the three flags picks one arrangement.
        Select Case True
            Case mbPACP And mbLACP And mbMACP
                picLACP.Left = width1Third_2
                picPACP.Left = width1Third_1
                picMACP.Left = width1Third_3

            Case mbPACP And Not mbLACP And Not mbMACP
                picPACP.Left = width1ThirdW

            Case mbPACP And mbLACP And Not mbMACP
                picPACP.Left = width2ThirdsC1
                picLACP.Left = width2ThirdsC2

            Case mbPACP And Not mbLACP And mbMACP
                picPACP.Left = width2ThirdsC1
                picMACP.Left = width2ThirdsC2

            Case Not mbPACP And mbLACP And mbMACP
                picLACP.Left = width2ThirdsC1
                picMACP.Left = width2ThirdsC2

            Case Not mbPACP And mbLACP And Not mbMACP
                picLACP.Left = width1ThirdW

            Case Not mbPACP And Not mbLACP And mbMACP
                picMACP.Left = width1ThirdW

            Case Not mbPACP And Not mbLACP And Not mbLACP
                Me.grpCertifications.Visible = False


        End Select

        ' Captions follow their badge's left edge, so they are centred even for badges that are
        ' not placed in this call.
        lblPACP.Left = picPACP.Left + picPACP.Width / 2 - lblPACP.Width / 2
        lblLACP.Left = picLACP.Left + picLACP.Width / 2 - lblLACP.Width / 2
        lblMACP.Left = picMACP.Left + picMACP.Width / 2 - lblMACP.Width / 2

        lblPACP.Top = picPACP.Bottom + 2
        lblLACP.Top = lblPACP.Top
        lblMACP.Top = lblPACP.Top

    End Sub
    Private Sub ToolbarRefresh()


        Dim columns As Integer
        Dim showEncoders As Boolean
        Dim showPartners As Boolean

        If mbAboutMode Then

            ' Every tab button is 38 pixels tall.
            Dim newheight As Single = 38

            ' columns counts the buttons that will be shown and starts at 0, so with patent info
            ' off the legal button is still positioned as an anchor even though it is hidden.
            If mbPatentInfo Then
                columns = 1
                cmdLegal.Visible = True
            Else
                cmdLegal.Visible = False
            End If
            ' If EncoderInfo has been set to Nothing, Length throws, and the Catch falls back to a
            ' null-safe test of the text alone.
            Try
                If mdictModules Is Nothing Then
                    showEncoders = False
                Else
                    If mdictModules.Count > 0 OrElse Me.EncoderInfo.Length > 0 Then
                        columns += 1
                        showEncoders = True
                    Else
                        showEncoders = False
                    End If
                End If
            Catch
                If Not String.IsNullOrEmpty(Me.EncoderInfo) Then
                    columns += 1
                    showEncoders = True
                End If
            End Try
            cmdModules.Visible = showEncoders
            If mbPACP Or mbLACP Or mbMACP Then
                columns += 1
                cmdCertifications.Visible = True
            Else
                cmdCertifications.Visible = False
            End If

            ' The partner button appears if any partner flag is true. Without flags, it appears
            ' when a white-label partner bitmap is set.
            If mdictPartners IsNot Nothing Then

                Dim kvp As KeyValuePair(Of String, Boolean)
                For Each kvp In mdictPartners
                    If kvp.Value Then
                        showPartners = True
                        Exit For
                    End If
                Next
            Else
                showPartners = Me.picWhiteLabelPartners.Image IsNot Nothing
            End If
            If showPartners Then columns += 1

            ' Splits grpLegal's width across the buttons with 4-pixel gaps. For example, a width
            ' of 560 and 4 columns give (560 - 12) / 4 = 137.
            Dim width As Single = If(columns > 0, (grpLegal.Width - (4 * (columns - 1))) / columns, grpLegal.Width)
            ' With four buttons, each is at least 130 pixels wide at 96 DPI, or at least 140
            ' otherwise. The row is then placed from the form centre, two widths and 6 pixels to
            ' the left.
            If columns = 4 Then
                If dpi = 96 Then
                    If width < 130 Then width = 130
                Else
                    If width < 140 Then width = 140
                End If
                cmdLegal.Left = Me.ClientRectangle.Width / 2 - width * 2 - 6
            Else
                cmdLegal.Left = grpLegal.Left
            End If

            ' Hides the legal group when patent info is off, although TabRefresh sets its
            ' visibility again afterwards.
            grpLegal.Visible = mbPatentInfo

            cmdLegal.Width = width
            cmdLegal.Height = newheight
            cmdLegal.Top = grpLegal.Bottom + 2

            cmdModules.Size = cmdLegal.Size
            If mbPatentInfo Then
                ' Each following button is placed 4 pixels after the last visible one, or at the
                ' legal button's left when none comes before it.
                cmdModules.Left = cmdLegal.Right + 4
            Else
                cmdModules.Left = cmdLegal.Left
            End If
            cmdModules.Top = cmdLegal.Top


            cmdPartners.Size = cmdLegal.Size
            If showEncoders Then
                cmdPartners.Left = cmdModules.Right + 4
            Else
                If mbPatentInfo Then
                    cmdPartners.Left = cmdLegal.Right + 4
                Else
                    cmdPartners.Left = cmdLegal.Left
                End If

            End If
            cmdPartners.Top = cmdLegal.Top
            cmdPartners.Visible = showPartners

            cmdCertifications.Size = cmdLegal.Size
            cmdCertifications.Top = cmdLegal.Top
            If showPartners Then
                cmdCertifications.Left = cmdPartners.Right + 4
            Else
                If showEncoders Then
                    cmdCertifications.Left = cmdModules.Right + 4
                Else
                    If mbPatentInfo Then
                        cmdCertifications.Left = cmdLegal.Right + 4
                    Else
                        cmdCertifications.Left = cmdLegal.Left
                    End If

                End If
            End If
            ' The highlight bar underlines the selected button; TabRefresh sets its Left.
            pnlHighlight.Width = width
            pnlHighlight.Height = 2
            pnlHighlight.Top = cmdLegal.Bottom
        Else
            cmdCertifications.Visible = False
            cmdLegal.Visible = False
            cmdPartners.Visible = False
            cmdModules.Visible = False
        End If
        If columns > 1 Then
            lblCopyright1.Top = cmdLegal.Bottom + 6
        Else
            lblCopyright1.Top = grpLegal.Bottom + 6
        End If

        lblCopyright2.Top = lblCopyright1.Bottom

        Me.Height = lblCopyright2.Bottom + cmdClose.Height + 6

        ' Re-centres after every resize, on the parent or the screen according to the
        ' StartPosition that AboutMode set.
        If Me.StartPosition = Windows.Forms.FormStartPosition.CenterScreen Then
            Me.CenterToScreen()
        ElseIf Me.StartPosition = Windows.Forms.FormStartPosition.CenterParent Then
            Me.CenterToParent()
        End If

    End Sub

    ''' <summary>
    ''' Safe to call from a worker thread; the caller waits until the label has been updated.
    ''' </summary>
    Public Sub SplashStatusUpdate(ByVal strStatus As String)

        If Me.InvokeRequired Then
            Me.Invoke(New SplashStatusUpdateDelegate(AddressOf SplashStatusUpdate), New Object() {strStatus})
        Else
            lblStatus.Text = strStatus
            ' Refresh paints at once, so the message appears even while the UI thread is busy
            ' loading.
            lblStatus.Refresh()
        End If
    End Sub

    Private Sub imgPTLogo_Click(sender As Object, e As EventArgs) Handles imgPTLogo.Click
        Me.Close()
    End Sub


    Private Sub ApplicationTitle_Click(sender As Object, e As EventArgs) Handles ApplicationTitle.Click

    End Sub

    ''' <summary>
    ''' In About mode, double-clicking the title opens the application's install folder; any failure
    ''' is ignored.
    ''' </summary>
    Private Sub ApplicationTitle_DoubleClick(sender As Object, e As System.EventArgs) Handles ApplicationTitle.DoubleClick

        If AboutMode Then
            Try
                System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub TableLayoutPanel1_Paint(sender As Object, e As PaintEventArgs) Handles tlpPatents.Paint

    End Sub

    ''' <summary>
    ''' Each patent link is marked visited and then opened with the system's default handler for the
    ''' address.
    ''' </summary>
    Private Sub llPatentUS1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llPatentUS1.LinkClicked
        llPatentUS1.LinkVisited = True
        System.Diagnostics.Process.Start("http://patft1.uspto.gov/netacgi/nph-Parser?Sect1=PTO1&Sect2=HITOFF&d=PALL&p=1&u=%2Fnetahtml%2FPTO%2Fsrchnum.htm&r=1&f=G&l=50&s1=5742517.PN.&OS=PN/5742517&RS=PN/5742517")
    End Sub
    Private Sub llPatentUS2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llPatentUS2.LinkClicked
        llPatentUS2.LinkVisited = True
        System.Diagnostics.Process.Start("http://patft1.uspto.gov/netacgi/nph-Parser?Sect1=PTO1&Sect2=HITOFF&d=PALL&p=1&u=%2Fnetahtml%2FPTO%2Fsrchnum.htm&r=1&f=G&l=50&s1=6175380.PN.&OS=PN/6175380&RS=PN/6175380")
    End Sub

    Private Sub llPatentAus1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llPatentAus1.LinkClicked
        llPatentAus1.LinkVisited = True
        System.Diagnostics.Process.Start("http://pericles.ipaustralia.gov.au/ols/auspat/applicationDetails.do?applicationNo=1996069594")
    End Sub

    Private Sub llPatentEur1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llPatentEur1.LinkClicked
        llPatentEur1.LinkVisited = True
        System.Diagnostics.Process.Start("http://worldwide.espacenet.com/publicationDetails/biblio?DB=worldwide.espacenet.com&II=0&ND=3&adjacent=true&locale=en_EP&FT=D&date=19980715&CC=EP&NR=0852767A1&KC=A1")
    End Sub

    Private Sub llPatentMex1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llPatentMex1.LinkClicked
        llPatentMex1.LinkVisited = True
        System.Diagnostics.Process.Start("http://www.infopat.com.mx/search/results.php?Campos=TODAS&campo_magic=MX219572&tipo_busqueda=1&alea=57446&purg=1&pal=2&orden=TITULO&resultados_por_pagina=20&lang=eng")
    End Sub

    Private Sub llPatentCan1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llPatentCan1.LinkClicked
        llPatentCan1.LinkVisited = True
        System.Diagnostics.Process.Start("http://brevets-patents.ic.gc.ca/opic-cipo/cpd/eng/patent/2227260/summary.html?type=number_search")
    End Sub
    ''' <summary>
    ''' Marks the selected tab button with a light background, moves the highlight bar under it and
    ''' shows only the group that matches mTabIndex.
    ''' </summary>
    Private Sub TabRefresh()


        cmdLegal.FlatAppearance.BorderSize = 0
        cmdModules.FlatAppearance.BorderSize = 0
        cmdPartners.FlatAppearance.BorderSize = 0
        cmdCertifications.FlatAppearance.BorderSize = 0
        Dim highlightColor As New Color
        highlightColor = Color.WhiteSmoke
        ' The highlight bar is shown only in About mode, where the tab buttons exist.
        pnlHighlight.Visible = (mTabIndex > 0) And mbAboutMode
        Select Case mTabIndex
            Case 1
                cmdLegal.BackColor = highlightColor
                cmdModules.BackColor = SystemColors.Window
                cmdPartners.BackColor = SystemColors.Window
                cmdCertifications.BackColor = SystemColors.Window
                cmdLegal.FlatAppearance.BorderSize = 0
                pnlHighlight.Left = cmdLegal.Left
            Case 2
                cmdLegal.BackColor = SystemColors.Window
                cmdModules.BackColor = highlightColor
                cmdPartners.BackColor = SystemColors.Window
                cmdCertifications.BackColor = SystemColors.Window
                cmdModules.FlatAppearance.BorderSize = 0
                pnlHighlight.Left = cmdModules.Left
            Case 3
                cmdLegal.BackColor = SystemColors.Window
                cmdModules.BackColor = SystemColors.Window
                cmdPartners.BackColor = highlightColor
                cmdCertifications.BackColor = SystemColors.Window
                cmdPartners.FlatAppearance.BorderSize = 0
                pnlHighlight.Left = cmdPartners.Left
            Case 4
                cmdLegal.BackColor = SystemColors.Window
                cmdModules.BackColor = SystemColors.Window
                cmdPartners.BackColor = SystemColors.Window
                cmdCertifications.BackColor = highlightColor
                cmdCertifications.FlatAppearance.BorderSize = 0
                pnlHighlight.Left = cmdCertifications.Left
            Case Else
                cmdLegal.BackColor = SystemColors.Window
                cmdModules.BackColor = SystemColors.Window
                cmdPartners.BackColor = SystemColors.Window
                cmdCertifications.BackColor = SystemColors.Window
        End Select

        ' In splash mode the legal group shows regardless of PatentInfo. In About mode it needs
        ' PatentInfo as well.
        grpLegal.Visible = (mTabIndex = 1) AndAlso (mbPatentInfo OrElse Not mbAboutMode)
        grpModules.Visible = mTabIndex = 2
        grpPartners.Visible = mTabIndex = 3
        grpCertifications.Visible = mTabIndex = 4


        ' Forces the buttons to repaint with their new colours.
        cmdLegal.Invalidate()
        cmdPartners.Invalidate()
        cmdCertifications.Invalidate()
        cmdModules.Invalidate()

    End Sub


    Private Sub cmdModules_Click(sender As Object, e As EventArgs) Handles cmdModules.Click

        mTabIndex = 2
        ' The module rows are rebuilt each time the tab is opened, so changes made through Modules
        ' after Load appear.
        LoadModules()
        TabRefresh()
    End Sub

    Private Sub cmdPartners_Click(sender As Object, e As EventArgs) Handles cmdPartners.Click

        mTabIndex = 3
        TabRefresh()
    End Sub

    Private Sub cmdLegal_Click(sender As Object, e As EventArgs) Handles cmdLegal.Click

        mTabIndex = 1
        TabRefresh()
    End Sub

    ''' <summary>
    ''' Removes rows added by a previous call, identified by their "ModuleItem" tag. It then adds a
    ''' label with a green check or a close icon for each module, in columns of four, and shows the
    ''' encoder info row only when it has text.
    ''' </summary>
    Private Sub LoadModules()

        ' Iterates backwards so that removing a control does not shift the indices still to be
        ' visited.
        For ctlIndex As Integer = Me.grpModules.Controls.Count - 1 To 0 Step -1
            Dim ctl As Control = grpModules.Controls(ctlIndex)
            If ctl.Tag IsNot Nothing AndAlso ctl.Tag.ToString = "ModuleItem" Then
                Try
                    grpModules.Controls.Remove(ctl)
                    ctl.Dispose()
                Catch ex As Exception

                End Try
            End If
        Next

        Dim lbl As Label
        Dim pic As PictureBox
        Dim N As Integer
        Dim t As Integer
        Dim l As Integer

        If mdictModules IsNot Nothing Then
            ' The first column starts 22 pixels down and 32 pixels in, which leaves room for the
            ' icon to the left of each label.
            t = 22
            l = 32
            For Each kvp As KeyValuePair(Of String, Boolean) In mdictModules
                N += 1
                ' After four entries, N restarts and a second column begins at the group's
                ' horizontal centre. For example, the fifth entry goes to the top of that column.
                If N > 4 Then
                    N = 1
                    l = grpModules.ClientRectangle.Width / 2
                    t = 22
                End If

                ' Blank keys still count toward the four per column but add no row and no vertical
                ' space.
                If kvp.Key.Trim.Length > 0 Then
                    lbl = New Label
                    lbl.Font = Me.tlpPatents.Font
                    lbl.Text = kvp.Key.Trim
                    lbl.AutoSize = True
                    lbl.Enabled = True
                    lbl.Top = t
                    lbl.Left = l
                    lbl.BorderStyle = BorderStyle.None
                    lbl.TextAlign = ContentAlignment.MiddleLeft
                    lbl.Tag = "ModuleItem"
                    ' The next row starts directly below this label's auto-sized height.
                    t += lbl.Height
                    pic = New PictureBox
                    pic.SizeMode = PictureBoxSizeMode.AutoSize
                    If kvp.Value Then
                        pic.Image = iml16.Images("checkgreen16.png")
                    Else
                        pic.Image = iml16.Images("close16.png")

                    End If
                    pic.Tag = "ModuleItem"
                    pic.BorderStyle = lbl.BorderStyle
                    ' The icon sits immediately left of the label and is centred vertically
                    ' against it once the label has its size.
                    pic.Left = lbl.Left - pic.Width
                    pic.Visible = True
                    lbl.Visible = True

                    grpModules.Controls.Add(lbl)
                    pic.Top = lbl.Top + lbl.Height / 2 - pic.Height / 2

                    grpModules.Controls.Add(pic)
                End If
            Next
        End If

        Me.lblEncoderInfo.Visible = Not String.IsNullOrEmpty(EncoderInfo)

        txtEncoderInfo.Visible = Not String.IsNullOrEmpty(EncoderInfo)

    End Sub
    Private Sub grpLegal_Enter(sender As Object, e As EventArgs) Handles grpLegal.Enter

    End Sub
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' In About mode, a double-click with only Shift held opens the per-user configuration file in
    ''' Notepad. Without Shift, the change log next to the executable is opened if it exists,
    ''' otherwise the configuration file.
    ''' </summary>
    Private Sub Version_DoubleClick(sender As Object, e As EventArgs) Handles lblVersion.DoubleClick
        If AboutMode Then


            ' The test is for equality with Keys.Shift, so Shift combined with Ctrl or Alt counts
            ' as not pressed.
            Dim shiftPressed As Boolean = (Control.ModifierKeys = Keys.Shift)

            If shiftPressed Then
                ' open config with notepad
                Dim config As System.Configuration.Configuration _
                    = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)


                If IO.File.Exists(config.FilePath) Then
                    Dim info As New ProcessStartInfo
                    info.Arguments = config.FilePath
                    info.FileName = "notepad.exe"
                    Process.Start(info)
                End If
            Else
                Dim changeLogFName As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "changelog.txt")
                If IO.File.Exists(changeLogFName) Then
                    ' open change log
                    Dim info As New ProcessStartInfo
                    info.Arguments = changeLogFName
                    info.FileName = "notepad.exe"
                    Process.Start(info)
                Else
                    ' open config with notepad
                    Dim config As System.Configuration.Configuration _
                        = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)


                    If IO.File.Exists(config.FilePath) Then
                        Dim info As New ProcessStartInfo
                        info.Arguments = config.FilePath
                        info.FileName = "notepad.exe"
                        Process.Start(info)
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as double-clicking the title: opens the install folder in About mode and ignores
    ''' failures.
    ''' </summary>
    Private Sub imgWhiteLabel_DoubleClick(sender As Object, e As EventArgs) Handles imgWhiteLabel.DoubleClick
        If AboutMode Then


            Try
                System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath)
            Catch ex As Exception

            End Try

        End If
    End Sub

    Private Sub cmdCertifications_Click(sender As Object, e As EventArgs) Handles cmdCertifications.Click
        mTabIndex = 4
        TabRefresh()
    End Sub
End Class

End Namespace
