' Builds and runs a WinForms splash and About window that shows the application title, version, a
' hardware ID, and three switchable panels (legal and patent text, licensed modules, partner
' logos), and gates startup on a licence agreement file. Callers set properties and call
' WhiteLabel, Partners or CustomApplicationTitle, typically before the form loads. The Load
' handler lays everything out from those fields, then TabContentsArrange positions the panel
' contents and ToolbarRefresh decides which tab buttons exist, which tab is selected and the final
' window height. mTabIndex is shared state: 1 is legal, 2 is modules, 3 is partners, and
' TabRefresh shows only the matching group. Public methods that touch controls re-invoke
' themselves on the UI thread, so a background startup thread can call them.
Imports System.Configuration

Namespace PT.LorriLia
Public NotInheritable Class DraneDex
    ''' <summary>
    ''' Chooses between two modes: the About dialog (close button, centred on the parent) and the
    ''' startup splash (status label, centred on the screen).
    ''' </summary>
    Private mbAboutMode As Boolean
    ''' <summary>
    ''' Defaults to True, so the legal tab and its button stay visible unless a caller turns them
    ''' off before ToolbarRefresh runs.
    ''' </summary>
    Private mbPatentInfo As Boolean = True
    ''' <summary>
    ''' Selected tab: 1 is legal, 2 is modules, 3 is partners, and any other value shows no group.
    ''' Load starts it at 1.
    ''' </summary>
    Private mTabIndex As Integer

    Private mTrademarkOther As String
    ''' <summary>
    ''' Module name to enabled flag. It stays Nothing until set, or until the Modules getter creates
    ''' an empty one.
    ''' </summary>
    Private mdictModules As Dictionary(Of String, Boolean)
    Private mEncoderInfo As String = ""
    ''' <summary>
    ''' Partner key to visibility flag. It stays Nothing until Partners is called, and
    ''' ToolbarRefresh then falls back to the white-label partner picture.
    ''' </summary>
    Private mdictPartners As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' When this is empty at Load, DisplayID computes a value and also stores it back here.
    ''' </summary>
    Private mHardwareID As String = Nothing
    ''' <summary>
    ''' Set only by a successful WhiteLabel call. Load reads it, so WhiteLabel must run before the
    ''' form loads to keep the title's colour and width untouched.
    ''' </summary>
    Private mbWhiteLabel As Boolean
    ''' <summary>
    ''' Default title background. Load applies it only when white labelling is off.
    ''' </summary>
    Private mApplicationTitleBackcolor As Color = Color.FromArgb(&H80, 0, 0)
    ''' <summary>
    ''' Filled in by Load, so VersionString returns Nothing before the form has loaded.
    ''' </summary>
    Private mVersionString As String

#Region "Dim as new"

    ''' <summary>
    ''' Created by CheckAgreement only when the agreement file is missing. Its Agree value becomes
    ''' that call's result.
    ''' </summary>
    Dim mLicenseForm As PT.LorriLia.frmLicense

#End Region

#Region "Events"

    ''' <summary>
    ''' A click anywhere on the form's own surface closes it, both as a splash and as an About box.
    ''' </summary>
    Private Sub DraneDex_Click(sender As Object, e As EventArgs) Handles Me.Click
        Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Matches the signature of Partners so the call can be marshalled to the UI thread with all
    ''' five arguments.
    ''' </summary>
    Private Delegate Sub PartnersDelegate(p1 As Boolean, p2 As Boolean, p3 As Boolean, p4 As Boolean, str As String)
    ''' <summary>
    ''' Rebuilds the partner dictionary from scratch on each call, so earlier flags are discarded.
    ''' The group caption is replaced and the logo layout and tab buttons are recomputed at once.
    ''' </summary>
    Public Sub Partners(ESRI As Boolean, NASSCO As Boolean, MIRAVEL As Boolean, Aries As Boolean, Optional Label As String = "Partners")
        If Me.InvokeRequired Then
            ' Invoke blocks until the UI-thread call finishes, so the dictionary and layout are
            ' complete when this call returns.
            Me.Invoke(New PartnersDelegate(AddressOf Partners), ESRI, NASSCO, MIRAVEL, Aries, Label)
        Else
            mdictPartners = New Dictionary(Of String, Boolean)
            mdictPartners.Add("ESRI", ESRI)
            mdictPartners.Add("NASSCO", NASSCO)
            mdictPartners.Add("MIRAVEL", MIRAVEL)
            mdictPartners.Add("Aries", Aries)

            grpPartners.Text = Label
            ' Must run before ToolbarRefresh, because the logos are positioned from the new flags
            ' before the tab count is taken.
            TabContentsArrange()
            ToolbarRefresh()
        End If
    End Sub

    Public Property AboutMode As Boolean
        Get
            Return mbAboutMode
        End Get
        Set(value As Boolean)
            ' The setter updates position and button visibility at once. Load reads AboutMode
            ' again for the status label and close button, so either call order works.
            mbAboutMode = value
            If mbAboutMode Then
                Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Else
                Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            End If

            lblStatus.Visible = Not mbAboutMode
            cmdClose.Visible = mbAboutMode
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when the logo file does not exist. Any exception inside is swallowed, and
    ''' changes made before the failing statement stay applied. For example, a Partners bitmap whose
    ''' Tag is Nothing throws at the Tag check after the logo has already been swapped.
    ''' </summary>
    Public Sub WhiteLabel(LogoPath As String, Optional Partners As System.Drawing.Bitmap = Nothing)
        If System.IO.File.Exists(LogoPath) Then
            Try
                imgWhiteLabel.Image = System.Drawing.Image.FromFile(LogoPath)
                imgCyneNor.Visible = False
                lblTM.Visible = False
                imgWhiteLabel.Visible = True
                mbWhiteLabel = True

                lblTM.Visible = False

                lblCopyright2.Visible = False
                lblPatent.Visible = True ' I00747,I00748
                ' Replaces the patent label text and moves it to the top of the legal group. The
                ' patent table is placed 6 pixels under it, and Load does not move that table
                ' again when white labelling is on.
                lblPatent.Text = My.Application.Info.Title & " features patented video indexing techology" & vbCrLf & "licensed from Harborline Systems:"
                lblPatent.ForeColor = Drawing.Color.DarkSlateGray
                lblPatent.Font = New Drawing.Font("Segoe UI Semibold", 8)
                lblPatent.Top = 16
                lblPatent.Width = grpLegal.ClientRectangle.Width - 36
                lblPatent.Left = 24
                tlpPatents.Top = lblPatent.Bottom + 6
                tlpPatents.Height = 80

                ' Hides the non-US patent entries in white-label mode.
                lblPatentAustralia.Visible = False
                lblPatentEuro.Visible = False
                llPatentAus1.Visible = False
                llPatentEur1.Visible = False

                ' Without a partner bitmap, the trademark label is hidden. With one, the bitmap
                ' replaces the logo panel and fills the partners group.
                If Partners Is Nothing Then
                    lblTrademarkLorriLia.Visible = False
                Else
                    picWhiteLabelPartners.Image = Partners
                    pnlPartners.Visible = False
                    ' Reparents the picture into the partners group, so ToolbarRefresh can count
                    ' it as partner content when no partner dictionary was supplied.
                    grpPartners.Controls.Add(picWhiteLabelPartners)
                    ' If the bitmap's Tag text contains the namespace name in any case, the
                    ' trademark label moves into the partners group and docks under the picture.
                    ' TabContentsArrange then fixes its height at 16.
                    If Partners.Tag.ToString.ToLower.Contains("lorrilia") Then
                        lblTrademarkLorriLia.Parent = grpPartners
                        lblTrademarkLorriLia.Dock = DockStyle.Bottom
                        lblTrademarkLorriLia.SendToBack()
                    End If
                    picWhiteLabelPartners.Dock = DockStyle.Fill
                    picWhiteLabelPartners.SizeMode = PictureBoxSizeMode.CenterImage
                    picWhiteLabelPartners.Visible = True
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Property HardwareID As String
        Get
            Return mHardwareID
        End Get
        Set(value As String)
            mHardwareID = value
        End Set
    End Property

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
            mEncoderInfo = value
            ' The text box is filled straight away, but LoadModules decides whether it and its
            ' caption are shown, depending on whether the text is empty.
            txtEncoderInfo.Text = mEncoderInfo
        End Set
    End Property

    Public Property Modules As Dictionary(Of String, Boolean)
        Get
            ' Lazily creates an empty dictionary, so merely reading Modules makes mdictModules
            ' non-null. ToolbarRefresh then counts modules as available only if entries or encoder
            ' text exist.
            If mdictModules Is Nothing Then
                mdictModules = New Dictionary(Of String, Boolean)
            End If
            Return mdictModules
        End Get
        Set(value As Dictionary(Of String, Boolean))
            mdictModules = value
        End Set
    End Property

    Public ReadOnly Property VersionString As String
        Get
            Return mVersionString
        End Get
    End Property

    Public Property TrademarkOther As String
        Get
            Return mTrademarkOther
        End Get
        Set(value As String)
            ' Setting a value shows the label immediately. TabContentsArrange sets visibility
            ' again from whether the text is empty.
            mTrademarkOther = value
            lblTrademarkOther.Text = mTrademarkOther
            lblTrademarkOther.Visible = True
        End Set
    End Property

    Public ReadOnly Property dpi As Single
        Get
            ' Creates and disposes a Graphics object on each read. Load compares the horizontal
            ' DPI with 96 to pick an 8 or 7.5 point font.
            Using g As Graphics = Me.CreateGraphics
                Return g.DpiX
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Formats the eight-character hash as two groups of four, e.g. "0001A2B3" becomes "0001-A2B3".
    ''' It also stores the result in mHardwareID, so the HardwareID property returns this value
    ''' afterwards.
    ''' </summary>
    Private Function DisplayID() As String
        Dim strID As String = "FFFFFFFF"
        Try
            ' Every path through HardwareIDPreferredMACHash returns exactly eight characters, so
            ' both Substring calls stay in range. If an exception occurs anyway, "FFFFFFFF" or the
            ' unsplit hash is kept.
            strID = HardwareIDPreferredMACHash()
            strID = strID.Substring(0, 4) & "-" & strID.Substring(4, 4)
        Catch ex As Exception

        End Try
        mHardwareID = strID
        Return strID
    End Function

    ''' <summary>
    ''' Only stores the colour and width. Load applies the colour, and keeps this width, only when
    ''' white labelling is off or on respectively, because it sets the width to 238 in the
    ''' non-white-label case.
    ''' </summary>
    Public Sub CustomApplicationTitle(Backcolor As Drawing.Color, width As Integer)
        mApplicationTitleBackcolor = Backcolor
        ApplicationTitle.Width = width
    End Sub

#Region "ID Functions"

    ''' <summary>
    ''' Derives an eight-hex-digit ID from the hash code of a network adapter's physical address
    ''' rather than from the address bytes themselves. Int32.ToString("X") gives one to eight
    ''' digits, and negative codes always give eight.
    ''' </summary>
    Private Function HardwareIDPreferredMACHash() As String
        Dim networkInterfaces As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

        Dim strETHMACAddressHash As String = Nothing
        Dim strWIFIMACAddressHash As String = Nothing
        For Each Adapter In networkInterfaces
            Dim PA As System.Net.NetworkInformation.PhysicalAddress = Adapter.GetPhysicalAddress()
            ' An Int32 hash code, not the address bytes. ToString("X") drops leading zeros, so a
            ' code of &H1A2B3 becomes "1A2B3".
            Dim bytes As Integer = PA.GetHashCode
            Dim hash As String = bytes.ToString("X")

            Select Case Adapter.NetworkInterfaceType
                Case System.Net.NetworkInformation.NetworkInterfaceType.Ethernet, _
                        System.Net.NetworkInformation.NetworkInterfaceType.Ethernet3Megabit, _
                        System.Net.NetworkInformation.NetworkInterfaceType.FastEthernetFx, _
                        System.Net.NetworkInformation.NetworkInterfaceType.FastEthernetT, _
                        System.Net.NetworkInformation.NetworkInterfaceType.GigabitEthernet
                    ' For an Ethernet-type adapter that is up, an eight-digit hash is taken at
                    ' once and ends the scan. A shorter one is remembered, and a later one
                    ' replaces it.
                    If Adapter.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up Then
                        If hash.Length = 8 Then
                            strWIFIMACAddressHash = hash
                            Exit For
                        Else
                            strETHMACAddressHash = hash
                        End If
                    Else
                        ' An adapter that is down is used only when nothing Ethernet-like was
                        ' remembered yet.
                        If String.IsNullOrEmpty(strETHMACAddressHash) Then
                            strETHMACAddressHash = hash
                        End If
                    End If
                ' A wireless adapter counts only when its hash has all eight digits, and it
                ' overwrites whatever Ethernet candidate was stored before it.
                Case System.Net.NetworkInformation.NetworkInterfaceType.Wireless80211
                    If hash.Length = 8 Then
                        strETHMACAddressHash = hash
                    End If
            End Select
        Next

        Dim strMACAddressHash As String

        ' Priority: an immediately chosen up adapter, then the remembered candidate padded with
        ' leading zeros to eight characters, then "FFFFFFFF" when no adapter qualified.
        If String.IsNullOrEmpty(strWIFIMACAddressHash) Then
            If String.IsNullOrEmpty(strETHMACAddressHash) Then
                strMACAddressHash = "FFFFFFFF"
            Else

                If strETHMACAddressHash.Length < 8 Then
                    ' Example: "1A2B3" is padded to "0001A2B3". Wireless candidates skip this
                    ' step, since they are stored only when eight digits long.
                    Do Until strETHMACAddressHash.Length = 8
                        strETHMACAddressHash = "0" & strETHMACAddressHash
                    Loop
                End If
                strMACAddressHash = strETHMACAddressHash
            End If
        Else
            strMACAddressHash = strWIFIMACAddressHash
        End If

        Return strMACAddressHash
    End Function

    ''' <summary>
    ''' Returns the file's MD5 digest as 32 uppercase hex characters, two per byte, matching the
    ''' form of the constants in CheckAgreement. Opening the file throws if it is missing or locked.
    ''' </summary>
    Private Function GetMD5(ByVal filePath As String) As String
        Dim md5 As System.Security.Cryptography.MD5CryptoServiceProvider = _
            New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim fs As System.IO.FileStream
        fs = New System.IO.FileStream(filePath, System.IO.FileMode.Open, _
            System.IO.FileAccess.Read, System.IO.FileShare.Read, 8192)
        fs = New System.IO.FileStream(filePath, System.IO.FileMode.Open, _
            System.IO.FileAccess.Read, System.IO.FileShare.Read, 8192)
        md5.ComputeHash(fs)
        fs.Close()
        Dim hash() As Byte = md5.Hash
        Dim sb As New System.Text.StringBuilder
        Dim h As Byte
        ' The X2 format keeps leading zeros, so byte &H0A becomes "0A" and the length is always
        ' twice the digest size.
        For Each h In hash
            sb.Append(String.Format("{0:X2}", h))
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "License Agreement"

    ''' <summary>
    ''' Looks for the agreement file under the common application data folder, in a subfolder named
    ''' after the product. When it exists, the file's digest decides the result. When it is missing,
    ''' the splash is hidden and the licence dialog is shown modally, and the user's Agree answer is
    ''' returned.
    ''' </summary>
    Public Function CheckAgreement(filename As String, hash As String) As Boolean
        Dim EULAPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.ProductName, filename)

        If IO.File.Exists(EULAPath) Then
            Dim hashEULA = GetMD5(EULAPath)
            ' Cases are tested top to bottom, so the first fixed digest returns False even if the
            ' caller's hash argument equals it. Any digest matching neither a listed constant nor
            ' the argument returns False.
            Select Case hashEULA
                Case "7E5208C40D4FDDC9163EF5DFD8625BB7"
                    Return False
                Case "D71241D14264E549701742EDF127EB08"
                    Return True
                Case "E0BA30565F7CF2F887FD5D05A98EC062", "46671AC2C891E24E814FA90B9A18CB58"
                    Return True
                Case hash
                    Return True
                Case Else
                    Return False
            End Select
        Else
            mLicenseForm = New PT.LorriLia.frmLicense
            mLicenseForm.AgreementName = filename

            ' The splash hides before the modal dialog so it does not sit over it. Both calls
            ' marshal to the UI thread and block until done, so Agree is read only after the
            ' dialog has closed.
            SplashFormHide()
            ShowLicense()
            Return mLicenseForm.Agree
        End If

    End Function

    Private Delegate Sub ShowLicenseDelegate()
    ''' <summary>
    ''' ShowDialog with this form as owner blocks until the licence form closes. Invoke blocks the
    ''' calling thread for the same time.
    ''' </summary>
    Private Sub ShowLicense()
        If Me.InvokeRequired Then
            Me.Invoke(New ShowLicenseDelegate(AddressOf ShowLicense))
        Else
            mLicenseForm.ShowDialog(Me)
        End If
    End Sub

    Private Delegate Sub SplashFormHideDelegate()
    ''' <summary>
    ''' Hides rather than closes the form, so it can still own the licence dialog opened next.
    ''' </summary>
    Private Sub SplashFormHide()
        If Me.InvokeRequired Then
            Me.Invoke(New SplashFormHideDelegate(AddressOf SplashFormHide))
        Else
            Me.Hide()
        End If
    End Sub

    Private Delegate Sub SplashAbortDelegate()
    ''' <summary>
    ''' Closes the splash from any thread by marshalling the Close call onto the UI thread.
    ''' </summary>
    Public Sub Abort()
        If Me.InvokeRequired Then
            Me.Invoke(New SplashAbortDelegate(AddressOf Abort))
        Else
            Me.Close()
        End If
    End Sub

#End Region

    Private Sub DraneDex_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The fixed width is the basis for all centring below, which uses the client rectangle
        ' derived from it.
        Me.Width = 640

        If My.Application.Info.Title = "" Then
            ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        Else
            ApplicationTitle.Text = My.Application.Info.Title
        End If
        lblCopyright1.Text = My.Application.Info.Copyright


        'Hardware ID Label
        With lblHardwareIDValue
            .Font = New Drawing.Font("Segoe UI Semibold", 10)
            ' Uses a hardware ID supplied by the caller when one is given. Otherwise it computes
            ' one from the network adapters.
            If String.IsNullOrEmpty(mHardwareID) Then
                .Text = DisplayID() ' required if HardwareID is not to be used, e.g. Simulator
            Else
                .Text = mHardwareID
            End If
            .ForeColor = Drawing.Color.Gray
            .Top = 2
            ' Right-aligns the value 4 pixels inside the client area, and the caption label is
            ' placed directly to its left.
            .Left = Me.ClientRectangle.Right - lblHardwareIDValue.Width - 4
        End With

        'Hardware ID Static Text Label
        With lblHardwareID
            .Font = New Drawing.Font("Segoe UI", 10)
            .ForeColor = lblHardwareIDValue.ForeColor
            ' Vertically centres the caption on the value: top plus half the value's height minus
            ' half its own height.
            .Top = lblHardwareIDValue.Top + lblHardwareIDValue.Height / 2 - .Height / 2
            .Left = lblHardwareIDValue.Left - .Width
        End With

        'PT Logo
        With imgCyneNor
            .Top = 29
            .Height = 89
            .BorderStyle = BorderStyle.None
            .SizeMode = PictureBoxSizeMode.CenterImage
            .BorderStyle = BorderStyle.None
            .Left = Me.ClientRectangle.Width / 2 - imgCyneNor.Width / 2
            .SendToBack()
        End With

        'White Labeling Logo
        With imgWhiteLabel
            ' The white-label logo takes the logo's vertical position but spans the full client
            ' width, so a wide logo is not clipped.
            .Location = imgCyneNor.Location
            .Top = imgCyneNor.Top
            .Left = 0
            .Width = Me.ClientRectangle.Width
            .BorderStyle = imgCyneNor.BorderStyle
        End With

        'Application Title
        With ApplicationTitle
            .Top = imgCyneNor.Bottom + 3
            ' In white-label mode the designer colour and width are kept. Otherwise the custom or
            ' default colour is applied, and the title is 238 wide, centred and shifted 25 pixels
            ' right.
            If Not mbWhiteLabel Then
                .BackColor = mApplicationTitleBackcolor
            End If
            .ForeColor = Drawing.Color.White
            .TextAlign = ContentAlignment.MiddleCenter
            .Height = 20
            .Font = New Drawing.Font("Times New Roman", 10, Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic)
            If Not mbWhiteLabel Then
                .Width = 238
                .Left = Me.ClientRectangle.Width / 2 - .Width / 2 + 25
            End If

            ' Replaces the earlier title text with the assembly title stripped of the namespace
            ' name and framed by bullets.
            Dim strApplicationTitle As String = My.Application.Info.Title.Replace("LorriLia", "").Trim
            .Text = "• • • " & strApplicationTitle & " • • •"
        End With

        'TM symbol Label
        With lblTM
            ' The trademark mark sits just right of the title and just above it.
            .Left = ApplicationTitle.Right
            .Top = ApplicationTitle.Top - .Height
        End With

        'Version Number
        With lblVersion
            .AutoSize = True
            mVersionString = "v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & Format(My.Application.Info.Version.Revision, "00")
            .Text = mVersionString
            ' Right-aligns the version under the title when the title is visible. Otherwise it
            ' goes under the white-label logo.
            If ApplicationTitle.Visible Then
                .Left = ApplicationTitle.Right - .Width
            End If
            If ApplicationTitle.Visible Then
                .Top = ApplicationTitle.Bottom
            Else
                .Top = imgWhiteLabel.Bottom
            End If
            .TextAlign = ContentAlignment.MiddleRight
        End With

        'Legal Group
        grpLegal.Height = 152
        ' The legal group hangs under the version label, is 32 pixels wider than the trademark
        ' label and is centred. The modules and partners groups later copy its bounds.
        grpLegal.Top = lblVersion.Bottom
        grpLegal.Width = lblTrademarkLorriLia.Width + 32
        grpLegal.Left = Me.ClientRectangle.Width / 2 - grpLegal.Width / 2

        'Toolbar Buttons
        Dim btnWidth As Single = (grpLegal.Width - 6) / 3
        Dim btnHeight As Single = 38
        cmdLegal.Width = btnWidth
        cmdLegal.Height = btnHeight
        cmdLegal.Top = grpLegal.Bottom + 2
        cmdLegal.Left = grpLegal.Left
        cmdModules.Size = cmdLegal.Size
        cmdModules.Left = cmdLegal.Right + 3
        cmdModules.Top = cmdLegal.Top
        cmdPartners.Size = cmdLegal.Size
        cmdPartners.Left = cmdModules.Right + 3
        cmdPartners.Top = cmdLegal.Top

        cmdModules.FlatStyle = FlatStyle.Flat
        cmdPartners.FlatStyle = FlatStyle.Flat
        cmdLegal.FlatStyle = FlatStyle.Flat
        cmdModules.FlatAppearance.MouseOverBackColor = SystemColors.ButtonFace
        cmdModules.FlatAppearance.BorderSize = 0
        cmdPartners.FlatAppearance.MouseOverBackColor = cmdModules.FlatAppearance.MouseOverBackColor
        cmdPartners.FlatAppearance.BorderSize = 0
        cmdLegal.FlatAppearance.MouseOverBackColor = cmdModules.FlatAppearance.MouseOverBackColor
        cmdLegal.FlatAppearance.BorderSize = 0

        ' Needs the final legal group bounds set above, since the other two groups copy its
        ' location and size.
        TabContentsArrange()

        'Trademark Other
        With tlpPatents
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            ' At exactly 96 DPI the table uses 8 point, and at any other DPI 7.5 point. The other
            ' legal labels below reuse this font.
            If dpi = 96 Then
                .Font = New Drawing.Font("Segoe UI Semibold", 8)
            Else
                .Font = New Drawing.Font("Segoe UI Semibold", 7.5)
            End If
            If Not mbWhiteLabel Then
                ' Vertically centres the patent table in the legal group, offset 8 pixels down. It
                ' is skipped in white-label mode to keep the placement made by WhiteLabel.
                .Top = 8 + (grpLegal.ClientRectangle.Height / 2 - .Height / 2)
            End If
        End With

        'Trademark
        lblTrademarkLorriLia.Font = tlpPatents.Font
        lblEncoderInfo.Font = tlpPatents.Font
        txtEncoderInfo.Font = tlpPatents.Font

        With lblCopyright1
            Dim strCopyright As String = "This program is protected under US and international copyright laws."
            .Text = strCopyright
            .Font = tlpPatents.Font
            .AutoSize = True
            .TextAlign = ContentAlignment.TopCenter
            .Top = Me.ClientRectangle.Bottom - 60
            .Left = Me.ClientRectangle.Width / 2 - .Width / 2
        End With

        With lblCopyright2
            ' The year range ends at the current year from the system clock.
            .Text = "Copyright© 1998-" & DateTime.Now.ToString("yyyy") & " Harborline Systems."
            .Font = tlpPatents.Font
            .AutoSize = True
            .TextAlign = ContentAlignment.TopCenter
            .Top = lblCopyright1.Bottom + 2
            .Left = Me.ClientRectangle.Width / 2 - .Width / 2
        End With

        'Status Label
        With lblStatus
            .Top = Me.ClientRectangle.Bottom - .Height - 2
            .Left = 4
            .Visible = Not AboutMode
        End With

        'Close button
        With cmdClose
            .Top = Me.ClientRectangle.Bottom - .Height
            .Left = 4
            .Visible = AboutMode
        End With

        ' Starts on the legal tab. ToolbarRefresh may still switch tabs when the legal tab is
        ' hidden or the only tab.
        mTabIndex = 1
        TabRefresh()
        ToolbarRefresh()

    End Sub

    Private Delegate Sub TabContentsArrangeDelegate()
    ''' <summary>
    ''' Places each group's contents. It is called from Load and from Partners, so it must only read
    ''' the legal group's bounds and not change them.
    ''' </summary>
    Private Sub TabContentsArrange()
        'Partners Group
        grpPartners.Location = grpLegal.Location
        grpPartners.Size = grpLegal.Size
        ' When WhiteLabel has moved the trademark label into the partners group, it is fixed at 16
        ' pixels tall under the picture.
        If lblTrademarkLorriLia.Parent Is grpPartners Then
            lblTrademarkLorriLia.AutoSize = False
            lblTrademarkLorriLia.Height = 16 ' Picture Boxes height
        End If

        'Modules Group
        grpModules.Location = grpLegal.Location
        grpModules.Size = grpLegal.Size

        txtEncoderInfo.Multiline = True
        txtEncoderInfo.Height = lblEncoderInfo.Height + 4
        ' The encoder text box sits 3 pixels above the modules group's bottom edge, with its
        ' caption to the left, vertically centred on it.
        txtEncoderInfo.Top = grpModules.ClientRectangle.Bottom - txtEncoderInfo.Height - 3
        txtEncoderInfo.Width = grpModules.ClientRectangle.Width - lblEncoderInfo.Width - 8
        lblEncoderInfo.Left = 2
        lblEncoderInfo.Top = txtEncoderInfo.Top + txtEncoderInfo.Height / 2 - lblEncoderInfo.Height / 2
        txtEncoderInfo.Left = lblEncoderInfo.Right

        'Partners Group
        If mdictPartners IsNot Nothing Then
            ' Running x position. Each shown logo is placed 16 pixels after the previous right
            ' edge.
            Dim Left As Single
            picESRI.Visible = mdictPartners("ESRI")
            picNASSCO.Visible = mdictPartners("NASSCO")
            picMIRAVEL.Visible = mdictPartners("MIRAVEL")
            picAries.Visible = mdictPartners("Aries")

            ' The first logo adds its 16-pixel gap to Left and the next adds another, so the first
            ' gap is 32. For example, with 100-pixel logos: the first spans 0 to 100, the second
            ' 132 to 232, the third 248 to 348, and the panel becomes 364 wide.
            If mdictPartners("ESRI") Then
                picESRI.Left = 0
                picESRI.Top = 0
                Left = picESRI.Right + 16
            End If

            If mdictPartners("NASSCO") Then
                picNASSCO.Left = Left + 16
                picNASSCO.Top = 0
                Left = picNASSCO.Right
            End If

            If mdictPartners("MIRAVEL") Then
                picMIRAVEL.Left = Left + 16
                picMIRAVEL.Top = 0
                Left = picMIRAVEL.Right
            End If

            If mdictPartners("Aries") Then
                picAries.Left = Left + 16
                picAries.Top = 0
                Left = picAries.Right
            End If

            pnlPartners.Height = 128
            pnlPartners.Width = Left + 16
            ' The panel is clipped to the group's client width minus 4 and then centred. Logos
            ' beyond that width are cut off.
            If pnlPartners.Width > grpPartners.ClientRectangle.Width - 4 Then
                pnlPartners.Width = grpPartners.ClientRectangle.Width - 4
            End If

            pnlPartners.Left = grpPartners.ClientRectangle.Width / 2 - pnlPartners.Width / 2
            pnlPartners.Top = 22
            pnlPartners.BorderStyle = BorderStyle.None
        End If

        'Legal Group
        tlpPatents.Left = grpLegal.Width / 2 - 64 'Setting this number any bigger causes the tlp rows to be resized (to minimum sizes, reducing tlp height); this in turn shoves the tlp further to the left (not what is requested) causing danger that the links could get cut off.
        With lblTrademarkLorriLia
            .TextAlign = ContentAlignment.MiddleCenter
            .Top = grpLegal.Height - .Height - 2
            .Left = grpLegal.Width / 2 - .Width / 2
        End With

        'Partners Label
        With lblTrademarkOther
            .TextAlign = ContentAlignment.MiddleCenter
            .Font = tlpPatents.Font
            .Top = grpPartners.Bottom - .Height
            ' Hidden whenever the text is empty or Nothing, even after the TrademarkOther setter
            ' has shown it.
            .Visible = Not String.IsNullOrEmpty(mTrademarkOther)
            .Left = grpPartners.Width / 2 - .Width / 2
        End With
    End Sub

    ''' <summary>
    ''' Counts the available tabs (legal if patent info is on, modules if any exist, partners if any
    ''' are flagged), shows a button for each, picks a valid tab and sizes and re-centres the
    ''' window.
    ''' </summary>
    Private Sub ToolbarRefresh()
        grpLegal.Visible = mbPatentInfo
        Dim iVisibleTabs As Integer
        If mbPatentInfo = True Then iVisibleTabs = 1
        cmdLegal.Visible = mbPatentInfo

        Dim bModulesAvailable As Boolean
        Try
            If mdictModules Is Nothing Then
                bModulesAvailable = False
            Else
                ' Modules count when the dictionary has entries or there is encoder text. A
                ' Nothing dictionary means no modules, even if encoder text is set.
                If mdictModules.Count > 0 OrElse EncoderInfo.Length > 0 Then
                    iVisibleTabs += 1
                    bModulesAvailable = True
                Else
                    bModulesAvailable = False
                End If
            End If
        Catch ex As Exception
            ' Reached when the check above throws, for example when EncoderInfo was set to
            ' Nothing. The count is then redone with a check that tolerates Nothing.
            If Not String.IsNullOrEmpty(EncoderInfo) Then
                iVisibleTabs += 1
                bModulesAvailable = True
            End If
        End Try

        cmdModules.Visible = bModulesAvailable

        Dim bPartners As Boolean
        If mdictPartners IsNot Nothing Then
            For Each v In mdictPartners
                If v.Value Then
                    bPartners = True
                    Exit For
                End If
            Next
        Else
            ' Without a partner dictionary, partner content exists only if WhiteLabel set a
            ' partner picture.
            bPartners = picWhiteLabelPartners.Image IsNot Nothing
        End If
        If bPartners Then iVisibleTabs += 1

        cmdPartners.Visible = bPartners

        Dim iCurrentTabIndex = mTabIndex
        Select Case iVisibleTabs
            ' With one tab, it switches to modules or partners when that is the only one. With
            ' only the legal tab, the current index is left as it is.
            Case 1
                If bModulesAvailable Then
                    mTabIndex = 2
                    LoadModules()

                ElseIf bPartners Then
                    mTabIndex = 3
                End If

            Case 2
                ' Select Case False matches the first flag that is False. With two tabs exactly
                ' one flag is off: no patent info selects modules, and a missing modules or
                ' partners tab selects legal.
                Select Case False
                    Case mbPatentInfo
                        mTabIndex = 2
                        LoadModules()

                    Case bModulesAvailable
                        mTabIndex = 1

                    Case bPartners
                        mTabIndex = 1

                End Select

        End Select

        ' Repaints the tab buttons and groups only when the selection changed. Load calls
        ' TabRefresh itself beforehand.
        If mTabIndex <> iCurrentTabIndex Then
            TabRefresh()
        End If

        ' With one tab, the toolbar row is dropped: every button is hidden and the window shrinks
        ' by a button height plus 4, from 430 to 388 with 38-pixel buttons.
        If iVisibleTabs > 1 Then
            Me.Height = 430
        Else
            Me.Height = 430 - (cmdLegal.Height + 4)
            cmdModules.Visible = False
            cmdLegal.Visible = False
            cmdPartners.Visible = False
        End If

        ' Re-centres after the height change using the mode chosen by AboutMode.
        If Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen Then
            Me.CenterToScreen()
        ElseIf Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent Then
            Me.CenterToParent()
        End If
    End Sub

    Private Delegate Sub SplashStatusUpdateDelegate(msg As String)
    ''' <summary>
    ''' Can be called from any thread. Refresh repaints the label at once, so the text appears even
    ''' while the UI thread keeps working.
    ''' </summary>
    Public Sub SplashStatusUpdate(strStatus As String)
        If Me.InvokeRequired Then
            Me.Invoke(New SplashStatusUpdateDelegate(AddressOf SplashStatusUpdate), strStatus)
        Else
            lblStatus.Text = strStatus
            lblStatus.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Clicking the product logo closes the form, like clicking the form itself.
    ''' </summary>
    Private Sub imgCyneNor_Click(sender As Object, e As EventArgs) Handles imgCyneNor.Click
        Me.Close()
    End Sub

    Private Sub ApplicationTitle_Click(sender As Object, e As EventArgs) Handles ApplicationTitle.Click

    End Sub

    Private Sub ApplicationTitle_DoubleClick(sender As Object, e As EventArgs) Handles ApplicationTitle.DoubleClick
        ' Only in About mode, a double-click on the title opens the application's install folder.
        ' Failures to start the shell are ignored.
        If AboutMode Then
            Try
                System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath)
            Catch ex As Exception

            End Try
        End If

    End Sub

    Private Sub tlpPatents_Paint(sender As Object, e As PaintEventArgs) Handles tlpPatents.Paint

    End Sub

    Private Sub llPatentUS1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llPatentUS1.LinkClicked
        ' Each patent link marks itself visited and opens its page in the default browser through
        ' the shell.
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

    Private Delegate Sub TabRefreshDelegate()
    ''' <summary>
    ''' Highlights the selected tab button in WhiteSmoke and shows only the matching group. An index
    ''' outside 1 to 3 leaves all buttons plain and every group hidden.
    ''' </summary>
    Private Sub TabRefresh()
        Select Case mTabIndex
            Case 1
                cmdLegal.BackColor = Color.WhiteSmoke
                cmdModules.BackColor = SystemColors.Window
                cmdPartners.BackColor = SystemColors.Window
            Case 2
                cmdLegal.BackColor = SystemColors.Window
                cmdModules.BackColor = Color.WhiteSmoke
                cmdPartners.BackColor = SystemColors.Window
            Case 3
                cmdLegal.BackColor = SystemColors.Window
                cmdModules.BackColor = SystemColors.Window
                cmdPartners.BackColor = Color.WhiteSmoke
            Case Else
                cmdLegal.BackColor = SystemColors.Window
                cmdModules.BackColor = SystemColors.Window
                cmdPartners.BackColor = SystemColors.Window
        End Select

        grpLegal.Visible = mTabIndex = 1
        grpModules.Visible = mTabIndex = 2
        grpPartners.Visible = mTabIndex = 3

    End Sub

    ''' <summary>
    ''' Module labels are rebuilt on every visit, so changes to Modules since the last visit are
    ''' shown.
    ''' </summary>
    Private Sub cmdModules_Click(sender As Object, e As EventArgs) Handles cmdModules.Click
        mTabIndex = 2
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

    Private Sub LoadModules()
        ' Walks backwards so removing a control does not shift the indexes still to be visited. It
        ' removes check boxes and everything this method tagged on an earlier run.
        For i As Integer = grpModules.Controls.Count - 1 To 0 Step -1
            Dim ctrl As Control = grpModules.Controls(i)
            If TypeName(ctrl).ToUpper = "CHECKBOX" OrElse "LoadModules".Equals(ctrl.Tag) Then
                Try
                    grpModules.Controls.Remove(ctrl)
                    ctrl.Dispose()
                Catch ex As Exception

                End Try

            End If
        Next

        If mdictModules IsNot Nothing Then
            Dim Top As Integer = 22
            ' The first column starts 32 pixels in, leaving room for the status icon placed left
            ' of each label.
            Dim Left As Integer = 32
            Dim i As Integer = 0
            For Each kvp In mdictModules
                i += 1
                ' After every fourth entry, the position restarts at the top at half the group's
                ' width. Entries with blank keys still advance the counter but take no space.
                If i > 4 Then
                    i = 1
                    Left = grpModules.ClientRectangle.Width / 2
                    Top = 22
                End If
                If kvp.Key.Trim.Length > 0 Then
                    Dim lbl As Label = New Label
                    lbl.Font = tlpPatents.Font
                    lbl.Text = kvp.Key.Trim
                    lbl.AutoSize = True
                    lbl.Enabled = True
                    lbl.Top = Top
                    lbl.Left = Left
                    lbl.BorderStyle = BorderStyle.None
                    lbl.Tag = "LoadModules"
                    lbl.TextAlign = ContentAlignment.MiddleLeft
                    Top += lbl.Height

                    Dim pic As PictureBox = New PictureBox
                    pic.SizeMode = PictureBoxSizeMode.AutoSize

                    ' The image list holds the enabled icon at index 0 and the disabled icon at
                    ' index 1.
                    If kvp.Value Then
                        pic.Image = iml16.Images(0)
                    Else
                        pic.Image = iml16.Images(1)
                    End If
                    pic.BorderStyle = lbl.BorderStyle
                    pic.Tag = "LoadModules"

                    pic.Left = lbl.Left - pic.Width
                    pic.Visible = True
                    lbl.Visible = True
                    grpModules.Controls.Add(lbl)
                    ' Centres the icon vertically on the label. This runs after the label is
                    ' added, so its auto-sized height is used.
                    pic.Top = lbl.Top + lbl.Height / 2 - pic.Height / 2
                    grpModules.Controls.Add(pic)

                End If

            Next

        End If
        ' The encoder caption and box are shown only when there is encoder text, whether or not
        ' any modules were listed.
        lblEncoderInfo.Visible = Not String.IsNullOrEmpty(EncoderInfo)
        txtEncoderInfo.Visible = Not String.IsNullOrEmpty(EncoderInfo)

    End Sub

    Private Sub grpLegal_Enter(sender As Object, e As EventArgs) Handles grpLegal.Enter

    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only in About mode: Shift plus double-click opens the per-user config file in Notepad. A
    ''' plain double-click opens changelog.txt from the application folder, or that config file when
    ''' the changelog is missing.
    ''' </summary>
    Private Sub Version_DoubleClick(sender As Object, e As EventArgs) Handles lblVersion.DoubleClick
        If AboutMode Then
            Dim bShift As Boolean = (Control.ModifierKeys = Keys.Shift)
            If bShift Then
                ' PerUserRoamingAndLocal resolves to the local user config path, which exists only
                ' once the application has saved user settings. Hence the check that the file
                ' exists.
                Dim exeConfig As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)
                If IO.File.Exists(exeConfig.FilePath) Then
                    Dim info As ProcessStartInfo = New ProcessStartInfo
                    info.Arguments = exeConfig.FilePath
                    info.FileName = "notepad.exe"
                    Process.Start(info)
                End If
            Else
                Dim ls As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "changelog.txt")
                If IO.File.Exists(ls) Then

                    Dim info As ProcessStartInfo = New ProcessStartInfo
                    info.Arguments = ls
                    info.FileName = "notepad.exe"
                    Process.Start(info)
                Else
                    Dim exeConfig As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)
                    If IO.File.Exists(exeConfig.FilePath) Then
                        Dim info As ProcessStartInfo = New ProcessStartInfo
                        info.Arguments = exeConfig.FilePath
                        info.FileName = "notepad.exe"
                        Process.Start(info)
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub Version_Click(sender As Object, e As EventArgs) Handles lblVersion.Click

    End Sub

    Private Sub lblPatent_Click(sender As Object, e As EventArgs) Handles lblPatent.Click

    End Sub

    Private Sub lblTrademarkLorriLia_Click(sender As Object, e As EventArgs) Handles lblTrademarkLorriLia.Click

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
End Namespace
