Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DraneDex
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DraneDex))
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblCopyright1 = New System.Windows.Forms.Label()
        Me.ApplicationTitle = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblTM = New System.Windows.Forms.Label()
        Me.lblTrademarkLorriLia = New System.Windows.Forms.Label()
        Me.llPatentUS2 = New System.Windows.Forms.LinkLabel()
        Me.llPatentUS1 = New System.Windows.Forms.LinkLabel()
        Me.lblPatentAustralia = New System.Windows.Forms.Label()
        Me.lblPatentsUS = New System.Windows.Forms.Label()
        Me.lblPatentMexico = New System.Windows.Forms.Label()
        Me.lblPatentEuro = New System.Windows.Forms.Label()
        Me.lblPatentCanada = New System.Windows.Forms.Label()
        Me.llPatentAus1 = New System.Windows.Forms.LinkLabel()
        Me.llPatentCan1 = New System.Windows.Forms.LinkLabel()
        Me.llPatentMex1 = New System.Windows.Forms.LinkLabel()
        Me.llPatentEur1 = New System.Windows.Forms.LinkLabel()
        Me.tlpPatents = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTrademarkOther = New System.Windows.Forms.Label()
        Me.lblEncoderInfo = New System.Windows.Forms.Label()
        Me.txtEncoderInfo = New System.Windows.Forms.TextBox()
        Me.lblCopyright2 = New System.Windows.Forms.Label()
        Me.grpLegal = New System.Windows.Forms.GroupBox()
        Me.lblPatent = New System.Windows.Forms.Label()
        Me.grpPartners = New System.Windows.Forms.GroupBox()
        Me.pnlPartners = New System.Windows.Forms.Panel()
        Me.picMIRAVEL = New System.Windows.Forms.PictureBox()
        Me.picAries = New System.Windows.Forms.PictureBox()
        Me.picNASSCO = New System.Windows.Forms.PictureBox()
        Me.picESRI = New System.Windows.Forms.PictureBox()
        Me.grpModules = New System.Windows.Forms.GroupBox()
        Me.lblHardwareID = New System.Windows.Forms.Label()
        Me.lblHardwareIDValue = New System.Windows.Forms.Label()
        Me.iml16 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblDaysUntilExpiration = New System.Windows.Forms.Label()
        Me.grpCertifications = New System.Windows.Forms.GroupBox()
        Me.lblMACP = New System.Windows.Forms.Label()
        Me.lblLACP = New System.Windows.Forms.Label()
        Me.lblPACP = New System.Windows.Forms.Label()
        Me.picLACP = New System.Windows.Forms.PictureBox()
        Me.picMACP = New System.Windows.Forms.PictureBox()
        Me.picPACP = New System.Windows.Forms.PictureBox()
        Me.pnlHighlight = New System.Windows.Forms.Panel()
        Me.cmdCertifications = New System.Windows.Forms.Button()
        Me.cmdPartners = New System.Windows.Forms.Button()
        Me.cmdModules = New System.Windows.Forms.Button()
        Me.cmdLegal = New System.Windows.Forms.Button()
        Me.imgWhiteLabel = New System.Windows.Forms.PictureBox()
        Me.picWhiteLabelPartners = New System.Windows.Forms.PictureBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.imgPTLogo = New System.Windows.Forms.PictureBox()
        Me.tlpPatents.SuspendLayout()
        Me.grpLegal.SuspendLayout()
        Me.grpPartners.SuspendLayout()
        Me.pnlPartners.SuspendLayout()
        CType(Me.picMIRAVEL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picAries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picNASSCO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picESRI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpModules.SuspendLayout()
        Me.grpCertifications.SuspendLayout()
        CType(Me.picLACP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMACP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPACP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWhiteLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWhiteLabelPartners, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgPTLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Location = New System.Drawing.Point(12, 421)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(81, 15)
        Me.lblVersion.TabIndex = 13
        Me.lblVersion.Text = "Version 1.0.00"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCopyright1
        '
        Me.lblCopyright1.AutoSize = True
        Me.lblCopyright1.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyright1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCopyright1.Location = New System.Drawing.Point(7, 522)
        Me.lblCopyright1.Name = "lblCopyright1"
        Me.lblCopyright1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyright1.Size = New System.Drawing.Size(71, 13)
        Me.lblCopyright1.TabIndex = 10
        Me.lblCopyright1.Text = "lblCopyright"
        Me.lblCopyright1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ApplicationTitle
        '
        Me.ApplicationTitle.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApplicationTitle.Location = New System.Drawing.Point(116, 129)
        Me.ApplicationTitle.Name = "ApplicationTitle"
        Me.ApplicationTitle.Size = New System.Drawing.Size(255, 18)
        Me.ApplicationTitle.TabIndex = 23
        Me.ApplicationTitle.Text = "Application Title"
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(82, 559)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(59, 15)
        Me.lblStatus.TabIndex = 24
        Me.lblStatus.Text = "Loading…"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblTM
        '
        Me.lblTM.AutoSize = True
        Me.lblTM.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTM.ForeColor = System.Drawing.Color.Gray
        Me.lblTM.Location = New System.Drawing.Point(397, 110)
        Me.lblTM.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTM.Name = "lblTM"
        Me.lblTM.Size = New System.Drawing.Size(18, 15)
        Me.lblTM.TabIndex = 26
        Me.lblTM.Text = "®"
        '
        'lblTrademarkLorriLia
        '
        Me.lblTrademarkLorriLia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrademarkLorriLia.AutoSize = True
        Me.lblTrademarkLorriLia.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrademarkLorriLia.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTrademarkLorriLia.Location = New System.Drawing.Point(34, 130)
        Me.lblTrademarkLorriLia.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTrademarkLorriLia.Name = "lblTrademarkLorriLia"
        Me.lblTrademarkLorriLia.Size = New System.Drawing.Size(346, 13)
        Me.lblTrademarkLorriLia.TabIndex = 27
        Me.lblTrademarkLorriLia.Text = "LORRILIA is a registered trademark of Northwind Imaging LLC"
        Me.lblTrademarkLorriLia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'llPatentUS2
        '
        Me.llPatentUS2.AutoSize = True
        Me.llPatentUS2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.llPatentUS2.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llPatentUS2.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.llPatentUS2.Location = New System.Drawing.Point(94, 15)
        Me.llPatentUS2.Margin = New System.Windows.Forms.Padding(0)
        Me.llPatentUS2.Name = "llPatentUS2"
        Me.llPatentUS2.Size = New System.Drawing.Size(111, 13)
        Me.llPatentUS2.TabIndex = 16
        Me.llPatentUS2.TabStop = True
        Me.llPatentUS2.Text = "6,175,380 B1"
        Me.llPatentUS2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'llPatentUS1
        '
        Me.llPatentUS1.AutoSize = True
        Me.llPatentUS1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.llPatentUS1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llPatentUS1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.llPatentUS1.Location = New System.Drawing.Point(94, 1)
        Me.llPatentUS1.Margin = New System.Windows.Forms.Padding(0)
        Me.llPatentUS1.Name = "llPatentUS1"
        Me.llPatentUS1.Size = New System.Drawing.Size(111, 13)
        Me.llPatentUS1.TabIndex = 15
        Me.llPatentUS1.TabStop = True
        Me.llPatentUS1.Text = "5,742,517"
        Me.llPatentUS1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPatentAustralia
        '
        Me.lblPatentAustralia.AutoSize = True
        Me.lblPatentAustralia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPatentAustralia.Location = New System.Drawing.Point(1, 29)
        Me.lblPatentAustralia.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPatentAustralia.Name = "lblPatentAustralia"
        Me.lblPatentAustralia.Size = New System.Drawing.Size(92, 13)
        Me.lblPatentAustralia.TabIndex = 3
        Me.lblPatentAustralia.Text = "Australian Patent"
        Me.lblPatentAustralia.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPatentsUS
        '
        Me.lblPatentsUS.AutoSize = True
        Me.lblPatentsUS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPatentsUS.Location = New System.Drawing.Point(1, 1)
        Me.lblPatentsUS.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPatentsUS.Name = "lblPatentsUS"
        Me.lblPatentsUS.Size = New System.Drawing.Size(92, 13)
        Me.lblPatentsUS.TabIndex = 2
        Me.lblPatentsUS.Text = "U.S. Patents"
        Me.lblPatentsUS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPatentMexico
        '
        Me.lblPatentMexico.AutoSize = True
        Me.lblPatentMexico.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPatentMexico.Location = New System.Drawing.Point(1, 57)
        Me.lblPatentMexico.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPatentMexico.Name = "lblPatentMexico"
        Me.lblPatentMexico.Size = New System.Drawing.Size(92, 13)
        Me.lblPatentMexico.TabIndex = 1
        Me.lblPatentMexico.Text = "Mexican Patent"
        Me.lblPatentMexico.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPatentEuro
        '
        Me.lblPatentEuro.AutoSize = True
        Me.lblPatentEuro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPatentEuro.Location = New System.Drawing.Point(1, 71)
        Me.lblPatentEuro.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPatentEuro.Name = "lblPatentEuro"
        Me.lblPatentEuro.Size = New System.Drawing.Size(92, 13)
        Me.lblPatentEuro.TabIndex = 0
        Me.lblPatentEuro.Text = "European Patent"
        Me.lblPatentEuro.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPatentCanada
        '
        Me.lblPatentCanada.AutoSize = True
        Me.lblPatentCanada.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPatentCanada.Location = New System.Drawing.Point(1, 43)
        Me.lblPatentCanada.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPatentCanada.Name = "lblPatentCanada"
        Me.lblPatentCanada.Size = New System.Drawing.Size(92, 13)
        Me.lblPatentCanada.TabIndex = 7
        Me.lblPatentCanada.Text = "Canadian Patent"
        Me.lblPatentCanada.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'llPatentAus1
        '
        Me.llPatentAus1.AutoSize = True
        Me.llPatentAus1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.llPatentAus1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llPatentAus1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.llPatentAus1.Location = New System.Drawing.Point(94, 29)
        Me.llPatentAus1.Margin = New System.Windows.Forms.Padding(0)
        Me.llPatentAus1.Name = "llPatentAus1"
        Me.llPatentAus1.Size = New System.Drawing.Size(111, 13)
        Me.llPatentAus1.TabIndex = 17
        Me.llPatentAus1.TabStop = True
        Me.llPatentAus1.Text = "706,776"
        Me.llPatentAus1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'llPatentCan1
        '
        Me.llPatentCan1.AutoSize = True
        Me.llPatentCan1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.llPatentCan1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llPatentCan1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.llPatentCan1.Location = New System.Drawing.Point(94, 43)
        Me.llPatentCan1.Margin = New System.Windows.Forms.Padding(0)
        Me.llPatentCan1.Name = "llPatentCan1"
        Me.llPatentCan1.Size = New System.Drawing.Size(111, 13)
        Me.llPatentCan1.TabIndex = 18
        Me.llPatentCan1.TabStop = True
        Me.llPatentCan1.Text = "2,227,260"
        Me.llPatentCan1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'llPatentMex1
        '
        Me.llPatentMex1.AutoSize = True
        Me.llPatentMex1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.llPatentMex1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llPatentMex1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.llPatentMex1.Location = New System.Drawing.Point(94, 57)
        Me.llPatentMex1.Margin = New System.Windows.Forms.Padding(0)
        Me.llPatentMex1.Name = "llPatentMex1"
        Me.llPatentMex1.Size = New System.Drawing.Size(111, 13)
        Me.llPatentMex1.TabIndex = 19
        Me.llPatentMex1.TabStop = True
        Me.llPatentMex1.Text = "MX219572"
        Me.llPatentMex1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'llPatentEur1
        '
        Me.llPatentEur1.AutoSize = True
        Me.llPatentEur1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.llPatentEur1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.llPatentEur1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.llPatentEur1.Location = New System.Drawing.Point(94, 71)
        Me.llPatentEur1.Margin = New System.Windows.Forms.Padding(0)
        Me.llPatentEur1.Name = "llPatentEur1"
        Me.llPatentEur1.Size = New System.Drawing.Size(111, 13)
        Me.llPatentEur1.TabIndex = 20
        Me.llPatentEur1.TabStop = True
        Me.llPatentEur1.Text = "EP0852767"
        Me.llPatentEur1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tlpPatents
        '
        Me.tlpPatents.AutoSize = True
        Me.tlpPatents.BackColor = System.Drawing.Color.White
        Me.tlpPatents.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.tlpPatents.ColumnCount = 2
        Me.tlpPatents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPatents.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPatents.Controls.Add(Me.llPatentEur1, 1, 5)
        Me.tlpPatents.Controls.Add(Me.llPatentMex1, 1, 4)
        Me.tlpPatents.Controls.Add(Me.llPatentCan1, 1, 3)
        Me.tlpPatents.Controls.Add(Me.llPatentAus1, 1, 2)
        Me.tlpPatents.Controls.Add(Me.lblPatentCanada, 0, 3)
        Me.tlpPatents.Controls.Add(Me.lblPatentEuro, 0, 5)
        Me.tlpPatents.Controls.Add(Me.lblPatentMexico, 0, 4)
        Me.tlpPatents.Controls.Add(Me.lblPatentsUS, 0, 0)
        Me.tlpPatents.Controls.Add(Me.lblPatentAustralia, 0, 2)
        Me.tlpPatents.Controls.Add(Me.llPatentUS1, 1, 0)
        Me.tlpPatents.Controls.Add(Me.llPatentUS2, 1, 1)
        Me.tlpPatents.Font = New System.Drawing.Font("Segoe UI Semibold", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tlpPatents.Location = New System.Drawing.Point(58, 20)
        Me.tlpPatents.Margin = New System.Windows.Forms.Padding(2)
        Me.tlpPatents.Name = "tlpPatents"
        Me.tlpPatents.RowCount = 7
        Me.tlpPatents.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPatents.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPatents.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPatents.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPatents.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPatents.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPatents.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3.0!))
        Me.tlpPatents.Size = New System.Drawing.Size(206, 108)
        Me.tlpPatents.TabIndex = 25
        '
        'lblTrademarkOther
        '
        Me.lblTrademarkOther.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrademarkOther.AutoSize = True
        Me.lblTrademarkOther.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrademarkOther.Location = New System.Drawing.Point(31, 102)
        Me.lblTrademarkOther.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTrademarkOther.Name = "lblTrademarkOther"
        Me.lblTrademarkOther.Size = New System.Drawing.Size(218, 13)
        Me.lblTrademarkOther.TabIndex = 30
        Me.lblTrademarkOther.Text = "OTHER is a trademark of OTHER company"
        Me.lblTrademarkOther.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEncoderInfo
        '
        Me.lblEncoderInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblEncoderInfo.AutoSize = True
        Me.lblEncoderInfo.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEncoderInfo.Location = New System.Drawing.Point(5, 45)
        Me.lblEncoderInfo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEncoderInfo.Name = "lblEncoderInfo"
        Me.lblEncoderInfo.Size = New System.Drawing.Size(76, 13)
        Me.lblEncoderInfo.TabIndex = 0
        Me.lblEncoderInfo.Text = "Encoder Info:"
        '
        'txtEncoderInfo
        '
        Me.txtEncoderInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEncoderInfo.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEncoderInfo.Location = New System.Drawing.Point(81, 42)
        Me.txtEncoderInfo.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEncoderInfo.Name = "txtEncoderInfo"
        Me.txtEncoderInfo.ReadOnly = True
        Me.txtEncoderInfo.Size = New System.Drawing.Size(227, 21)
        Me.txtEncoderInfo.TabIndex = 1
        Me.txtEncoderInfo.TabStop = False
        Me.txtEncoderInfo.Text = "Encoder Info"
        '
        'lblCopyright2
        '
        Me.lblCopyright2.AutoSize = True
        Me.lblCopyright2.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyright2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCopyright2.Location = New System.Drawing.Point(12, 538)
        Me.lblCopyright2.Name = "lblCopyright2"
        Me.lblCopyright2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyright2.Size = New System.Drawing.Size(77, 13)
        Me.lblCopyright2.TabIndex = 34
        Me.lblCopyright2.Text = "lblCopyright2"
        Me.lblCopyright2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'grpLegal
        '
        Me.grpLegal.Controls.Add(Me.lblPatent)
        Me.grpLegal.Controls.Add(Me.lblTrademarkLorriLia)
        Me.grpLegal.Controls.Add(Me.tlpPatents)
        Me.grpLegal.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpLegal.Location = New System.Drawing.Point(15, 246)
        Me.grpLegal.Margin = New System.Windows.Forms.Padding(2)
        Me.grpLegal.Name = "grpLegal"
        Me.grpLegal.Padding = New System.Windows.Forms.Padding(2)
        Me.grpLegal.Size = New System.Drawing.Size(412, 152)
        Me.grpLegal.TabIndex = 35
        Me.grpLegal.TabStop = False
        Me.grpLegal.Text = "Legal"
        '
        'lblPatent
        '
        Me.lblPatent.AutoSize = True
        Me.lblPatent.BackColor = System.Drawing.SystemColors.Window
        Me.lblPatent.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPatent.ForeColor = System.Drawing.Color.DarkGray
        Me.lblPatent.Location = New System.Drawing.Point(2, 18)
        Me.lblPatent.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblPatent.MaximumSize = New System.Drawing.Size(400, 0)
        Me.lblPatent.MinimumSize = New System.Drawing.Size(408, 0)
        Me.lblPatent.Name = "lblPatent"
        Me.lblPatent.Size = New System.Drawing.Size(408, 26)
        Me.lblPatent.TabIndex = 28
        Me.lblPatent.Text = "{ProductName} features patented video indexing techology licensed from Northwind" & _
            " Imaging:"
        Me.lblPatent.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblPatent.Visible = False
        '
        'grpPartners
        '
        Me.grpPartners.Controls.Add(Me.lblTrademarkOther)
        Me.grpPartners.Controls.Add(Me.pnlPartners)
        Me.grpPartners.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpPartners.Location = New System.Drawing.Point(513, 233)
        Me.grpPartners.Margin = New System.Windows.Forms.Padding(2)
        Me.grpPartners.Name = "grpPartners"
        Me.grpPartners.Padding = New System.Windows.Forms.Padding(2)
        Me.grpPartners.Size = New System.Drawing.Size(220, 117)
        Me.grpPartners.TabIndex = 36
        Me.grpPartners.TabStop = False
        Me.grpPartners.Text = "Partners"
        '
        'pnlPartners
        '
        Me.pnlPartners.AutoScroll = True
        Me.pnlPartners.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPartners.Controls.Add(Me.picMIRAVEL)
        Me.pnlPartners.Controls.Add(Me.picAries)
        Me.pnlPartners.Controls.Add(Me.picNASSCO)
        Me.pnlPartners.Controls.Add(Me.picESRI)
        Me.pnlPartners.Location = New System.Drawing.Point(8, 21)
        Me.pnlPartners.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlPartners.Name = "pnlPartners"
        Me.pnlPartners.Size = New System.Drawing.Size(207, 114)
        Me.pnlPartners.TabIndex = 31
        '
        'picMIRAVEL
        '
        Me.picMIRAVEL.Image = CType(resources.GetObject("picMIRAVEL.Image"), System.Drawing.Image)
        Me.picMIRAVEL.Location = New System.Drawing.Point(74, 0)
        Me.picMIRAVEL.Margin = New System.Windows.Forms.Padding(2)
        Me.picMIRAVEL.Name = "picMIRAVEL"
        Me.picMIRAVEL.Size = New System.Drawing.Size(130, 83)
        Me.picMIRAVEL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picMIRAVEL.TabIndex = 3
        Me.picMIRAVEL.TabStop = False
        '
        'picAries
        '
        Me.picAries.Image = CType(resources.GetObject("picAries.Image"), System.Drawing.Image)
        Me.picAries.Location = New System.Drawing.Point(99, -3)
        Me.picAries.Margin = New System.Windows.Forms.Padding(2)
        Me.picAries.Name = "picAries"
        Me.picAries.Size = New System.Drawing.Size(108, 80)
        Me.picAries.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picAries.TabIndex = 4
        Me.picAries.TabStop = False
        '
        'picNASSCO
        '
        Me.picNASSCO.Image = CType(resources.GetObject("picNASSCO.Image"), System.Drawing.Image)
        Me.picNASSCO.Location = New System.Drawing.Point(48, -3)
        Me.picNASSCO.Margin = New System.Windows.Forms.Padding(2)
        Me.picNASSCO.Name = "picNASSCO"
        Me.picNASSCO.Size = New System.Drawing.Size(58, 80)
        Me.picNASSCO.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picNASSCO.TabIndex = 2
        Me.picNASSCO.TabStop = False
        '
        'picESRI
        '
        Me.picESRI.Image = CType(resources.GetObject("picESRI.Image"), System.Drawing.Image)
        Me.picESRI.Location = New System.Drawing.Point(12, 2)
        Me.picESRI.Margin = New System.Windows.Forms.Padding(2)
        Me.picESRI.Name = "picESRI"
        Me.picESRI.Size = New System.Drawing.Size(58, 90)
        Me.picESRI.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picESRI.TabIndex = 1
        Me.picESRI.TabStop = False
        '
        'grpModules
        '
        Me.grpModules.Controls.Add(Me.lblEncoderInfo)
        Me.grpModules.Controls.Add(Me.txtEncoderInfo)
        Me.grpModules.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpModules.Location = New System.Drawing.Point(96, 154)
        Me.grpModules.Margin = New System.Windows.Forms.Padding(2)
        Me.grpModules.Name = "grpModules"
        Me.grpModules.Padding = New System.Windows.Forms.Padding(2)
        Me.grpModules.Size = New System.Drawing.Size(318, 66)
        Me.grpModules.TabIndex = 37
        Me.grpModules.TabStop = False
        Me.grpModules.Text = "Modules"
        '
        'lblHardwareID
        '
        Me.lblHardwareID.AutoSize = True
        Me.lblHardwareID.Location = New System.Drawing.Point(338, 24)
        Me.lblHardwareID.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblHardwareID.Name = "lblHardwareID"
        Me.lblHardwareID.Size = New System.Drawing.Size(75, 15)
        Me.lblHardwareID.TabIndex = 38
        Me.lblHardwareID.Text = "Hardware ID:"
        '
        'lblHardwareIDValue
        '
        Me.lblHardwareIDValue.AutoSize = True
        Me.lblHardwareIDValue.Location = New System.Drawing.Point(395, 22)
        Me.lblHardwareIDValue.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblHardwareIDValue.Name = "lblHardwareIDValue"
        Me.lblHardwareIDValue.Size = New System.Drawing.Size(67, 15)
        Me.lblHardwareIDValue.TabIndex = 39
        Me.lblHardwareIDValue.Text = "ABCD-1234"
        '
        'iml16
        '
        Me.iml16.ImageStream = CType(resources.GetObject("iml16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml16.TransparentColor = System.Drawing.Color.Transparent
        Me.iml16.Images.SetKeyName(0, "checkgreen16.png")
        Me.iml16.Images.SetKeyName(1, "close16.png")
        '
        'lblDaysUntilExpiration
        '
        Me.lblDaysUntilExpiration.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDaysUntilExpiration.AutoSize = True
        Me.lblDaysUntilExpiration.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaysUntilExpiration.ForeColor = System.Drawing.Color.Red
        Me.lblDaysUntilExpiration.Location = New System.Drawing.Point(665, 546)
        Me.lblDaysUntilExpiration.Name = "lblDaysUntilExpiration"
        Me.lblDaysUntilExpiration.Size = New System.Drawing.Size(201, 20)
        Me.lblDaysUntilExpiration.TabIndex = 44
        Me.lblDaysUntilExpiration.Text = "License will expire in # days."
        '
        'grpCertifications
        '
        Me.grpCertifications.Controls.Add(Me.lblMACP)
        Me.grpCertifications.Controls.Add(Me.lblLACP)
        Me.grpCertifications.Controls.Add(Me.lblPACP)
        Me.grpCertifications.Controls.Add(Me.picLACP)
        Me.grpCertifications.Controls.Add(Me.picMACP)
        Me.grpCertifications.Controls.Add(Me.picPACP)
        Me.grpCertifications.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpCertifications.Location = New System.Drawing.Point(613, 249)
        Me.grpCertifications.Name = "grpCertifications"
        Me.grpCertifications.Size = New System.Drawing.Size(211, 121)
        Me.grpCertifications.TabIndex = 46
        Me.grpCertifications.TabStop = False
        Me.grpCertifications.Text = "Certifications"
        '
        'lblMACP
        '
        Me.lblMACP.AutoSize = True
        Me.lblMACP.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMACP.Location = New System.Drawing.Point(108, 77)
        Me.lblMACP.Name = "lblMACP"
        Me.lblMACP.Size = New System.Drawing.Size(30, 13)
        Me.lblMACP.TabIndex = 5
        Me.lblMACP.Text = "v#.#"
        '
        'lblLACP
        '
        Me.lblLACP.AutoSize = True
        Me.lblLACP.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLACP.Location = New System.Drawing.Point(90, 54)
        Me.lblLACP.Name = "lblLACP"
        Me.lblLACP.Size = New System.Drawing.Size(30, 13)
        Me.lblLACP.TabIndex = 4
        Me.lblLACP.Text = "v#.#"
        '
        'lblPACP
        '
        Me.lblPACP.AutoSize = True
        Me.lblPACP.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPACP.Location = New System.Drawing.Point(6, 47)
        Me.lblPACP.Name = "lblPACP"
        Me.lblPACP.Size = New System.Drawing.Size(30, 13)
        Me.lblPACP.TabIndex = 3
        Me.lblPACP.Text = "v#.#"
        '
        'picLACP
        '
        Me.picLACP.Image = CType(resources.GetObject("picLACP.Image"), System.Drawing.Image)
        Me.picLACP.Location = New System.Drawing.Point(57, 12)
        Me.picLACP.Name = "picLACP"
        Me.picLACP.Size = New System.Drawing.Size(96, 96)
        Me.picLACP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picLACP.TabIndex = 2
        Me.picLACP.TabStop = False
        '
        'picMACP
        '
        Me.picMACP.Image = CType(resources.GetObject("picMACP.Image"), System.Drawing.Image)
        Me.picMACP.Location = New System.Drawing.Point(20, 26)
        Me.picMACP.Name = "picMACP"
        Me.picMACP.Size = New System.Drawing.Size(96, 96)
        Me.picMACP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picMACP.TabIndex = 1
        Me.picMACP.TabStop = False
        '
        'picPACP
        '
        Me.picPACP.Image = CType(resources.GetObject("picPACP.Image"), System.Drawing.Image)
        Me.picPACP.Location = New System.Drawing.Point(87, 26)
        Me.picPACP.Name = "picPACP"
        Me.picPACP.Size = New System.Drawing.Size(96, 96)
        Me.picPACP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picPACP.TabIndex = 0
        Me.picPACP.TabStop = False
        '
        'pnlHighlight
        '
        Me.pnlHighlight.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.pnlHighlight.Location = New System.Drawing.Point(554, 408)
        Me.pnlHighlight.Name = "pnlHighlight"
        Me.pnlHighlight.Size = New System.Drawing.Size(116, 13)
        Me.pnlHighlight.TabIndex = 47
        Me.pnlHighlight.Visible = False
        '
        'cmdCertifications
        '
        Me.cmdCertifications.Image = CType(resources.GetObject("cmdCertifications.Image"), System.Drawing.Image)
        Me.cmdCertifications.Location = New System.Drawing.Point(485, 495)
        Me.cmdCertifications.Name = "cmdCertifications"
        Me.cmdCertifications.Size = New System.Drawing.Size(164, 40)
        Me.cmdCertifications.TabIndex = 45
        Me.cmdCertifications.TabStop = False
        Me.cmdCertifications.Text = "Certifications"
        Me.cmdCertifications.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCertifications.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdCertifications.UseVisualStyleBackColor = True
        '
        'cmdPartners
        '
        Me.cmdPartners.Image = CType(resources.GetObject("cmdPartners.Image"), System.Drawing.Image)
        Me.cmdPartners.Location = New System.Drawing.Point(350, 450)
        Me.cmdPartners.Name = "cmdPartners"
        Me.cmdPartners.Size = New System.Drawing.Size(161, 40)
        Me.cmdPartners.TabIndex = 43
        Me.cmdPartners.TabStop = False
        Me.cmdPartners.Text = "Partners"
        Me.cmdPartners.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdPartners.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdPartners.UseVisualStyleBackColor = True
        '
        'cmdModules
        '
        Me.cmdModules.Image = CType(resources.GetObject("cmdModules.Image"), System.Drawing.Image)
        Me.cmdModules.Location = New System.Drawing.Point(225, 495)
        Me.cmdModules.Name = "cmdModules"
        Me.cmdModules.Size = New System.Drawing.Size(118, 40)
        Me.cmdModules.TabIndex = 42
        Me.cmdModules.TabStop = False
        Me.cmdModules.Text = "Modules"
        Me.cmdModules.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdModules.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdModules.UseVisualStyleBackColor = True
        '
        'cmdLegal
        '
        Me.cmdLegal.Image = CType(resources.GetObject("cmdLegal.Image"), System.Drawing.Image)
        Me.cmdLegal.Location = New System.Drawing.Point(94, 445)
        Me.cmdLegal.Name = "cmdLegal"
        Me.cmdLegal.Size = New System.Drawing.Size(132, 40)
        Me.cmdLegal.TabIndex = 41
        Me.cmdLegal.TabStop = False
        Me.cmdLegal.Text = "Legal Info"
        Me.cmdLegal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdLegal.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdLegal.UseVisualStyleBackColor = True
        '
        'imgWhiteLabel
        '
        Me.imgWhiteLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgWhiteLabel.BackColor = System.Drawing.Color.Transparent
        Me.imgWhiteLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgWhiteLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgWhiteLabel.Location = New System.Drawing.Point(2, 22)
        Me.imgWhiteLabel.Name = "imgWhiteLabel"
        Me.imgWhiteLabel.Size = New System.Drawing.Size(435, 46)
        Me.imgWhiteLabel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgWhiteLabel.TabIndex = 40
        Me.imgWhiteLabel.TabStop = False
        Me.imgWhiteLabel.Visible = False
        '
        'picWhiteLabelPartners
        '
        Me.picWhiteLabelPartners.Location = New System.Drawing.Point(449, 176)
        Me.picWhiteLabelPartners.Margin = New System.Windows.Forms.Padding(2)
        Me.picWhiteLabelPartners.Name = "picWhiteLabelPartners"
        Me.picWhiteLabelPartners.Size = New System.Drawing.Size(85, 35)
        Me.picWhiteLabelPartners.TabIndex = 5
        Me.picWhiteLabelPartners.TabStop = False
        Me.picWhiteLabelPartners.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.FlatAppearance.BorderSize = 0
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(-3, 554)
        Me.cmdClose.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(69, 22)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'imgPTLogo
        '
        Me.imgPTLogo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgPTLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgPTLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgPTLogo.Image = CType(resources.GetObject("imgPTLogo.Image"), System.Drawing.Image)
        Me.imgPTLogo.Location = New System.Drawing.Point(15, 42)
        Me.imgPTLogo.Name = "imgPTLogo"
        Me.imgPTLogo.Size = New System.Drawing.Size(854, 102)
        Me.imgPTLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.imgPTLogo.TabIndex = 11
        Me.imgPTLogo.TabStop = False
        '
        'DraneDex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(878, 575)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlHighlight)
        Me.Controls.Add(Me.grpCertifications)
        Me.Controls.Add(Me.cmdCertifications)
        Me.Controls.Add(Me.lblDaysUntilExpiration)
        Me.Controls.Add(Me.cmdPartners)
        Me.Controls.Add(Me.cmdModules)
        Me.Controls.Add(Me.cmdLegal)
        Me.Controls.Add(Me.imgWhiteLabel)
        Me.Controls.Add(Me.picWhiteLabelPartners)
        Me.Controls.Add(Me.lblHardwareIDValue)
        Me.Controls.Add(Me.lblHardwareID)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.grpModules)
        Me.Controls.Add(Me.grpPartners)
        Me.Controls.Add(Me.grpLegal)
        Me.Controls.Add(Me.lblCopyright2)
        Me.Controls.Add(Me.lblCopyright1)
        Me.Controls.Add(Me.lblTM)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.ApplicationTitle)
        Me.Controls.Add(Me.imgPTLogo)
        Me.Controls.Add(Me.lblVersion)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DraneDex"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.tlpPatents.ResumeLayout(False)
        Me.tlpPatents.PerformLayout()
        Me.grpLegal.ResumeLayout(False)
        Me.grpLegal.PerformLayout()
        Me.grpPartners.ResumeLayout(False)
        Me.grpPartners.PerformLayout()
        Me.pnlPartners.ResumeLayout(False)
        CType(Me.picMIRAVEL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picAries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picNASSCO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picESRI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpModules.ResumeLayout(False)
        Me.grpModules.PerformLayout()
        Me.grpCertifications.ResumeLayout(False)
        Me.grpCertifications.PerformLayout()
        CType(Me.picLACP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMACP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPACP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWhiteLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWhiteLabelPartners, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgPTLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblVersion As System.Windows.Forms.Label
    Public WithEvents lblCopyright1 As System.Windows.Forms.Label
    Friend WithEvents ApplicationTitle As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblTM As System.Windows.Forms.Label
    Friend WithEvents lblTrademarkLorriLia As System.Windows.Forms.Label
    Friend WithEvents llPatentUS2 As System.Windows.Forms.LinkLabel
    Friend WithEvents llPatentUS1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblPatentAustralia As System.Windows.Forms.Label
    Friend WithEvents lblPatentsUS As System.Windows.Forms.Label
    Friend WithEvents lblPatentMexico As System.Windows.Forms.Label
    Friend WithEvents lblPatentEuro As System.Windows.Forms.Label
    Friend WithEvents lblPatentCanada As System.Windows.Forms.Label
    Friend WithEvents llPatentAus1 As System.Windows.Forms.LinkLabel
    Friend WithEvents llPatentCan1 As System.Windows.Forms.LinkLabel
    Friend WithEvents llPatentMex1 As System.Windows.Forms.LinkLabel
    Friend WithEvents llPatentEur1 As System.Windows.Forms.LinkLabel
    Friend WithEvents tlpPatents As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblTrademarkOther As System.Windows.Forms.Label
    Friend WithEvents txtEncoderInfo As System.Windows.Forms.TextBox
    Friend WithEvents lblEncoderInfo As System.Windows.Forms.Label
    Public WithEvents lblCopyright2 As System.Windows.Forms.Label
    Friend WithEvents grpLegal As System.Windows.Forms.GroupBox
    Friend WithEvents grpPartners As System.Windows.Forms.GroupBox
    Friend WithEvents grpModules As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents pnlPartners As System.Windows.Forms.Panel
    Friend WithEvents picNASSCO As System.Windows.Forms.PictureBox
    Friend WithEvents picESRI As System.Windows.Forms.PictureBox
    Friend WithEvents picMIRAVEL As System.Windows.Forms.PictureBox
    Friend WithEvents picAries As System.Windows.Forms.PictureBox
    Friend WithEvents lblHardwareID As System.Windows.Forms.Label
    Friend WithEvents lblHardwareIDValue As System.Windows.Forms.Label
    Public WithEvents imgWhiteLabel As System.Windows.Forms.PictureBox
    Friend WithEvents picWhiteLabelPartners As System.Windows.Forms.PictureBox
    Friend WithEvents iml16 As System.Windows.Forms.ImageList
    Friend WithEvents cmdLegal As System.Windows.Forms.Button
    Friend WithEvents cmdModules As System.Windows.Forms.Button
    Friend WithEvents cmdPartners As System.Windows.Forms.Button
    Friend WithEvents lblPatent As System.Windows.Forms.Label
    Friend WithEvents lblDaysUntilExpiration As System.Windows.Forms.Label
    Friend WithEvents cmdCertifications As System.Windows.Forms.Button
    Friend WithEvents grpCertifications As System.Windows.Forms.GroupBox
    Friend WithEvents picLACP As System.Windows.Forms.PictureBox
    Friend WithEvents picMACP As System.Windows.Forms.PictureBox
    Friend WithEvents picPACP As System.Windows.Forms.PictureBox
    Friend WithEvents lblMACP As System.Windows.Forms.Label
    Friend WithEvents lblLACP As System.Windows.Forms.Label
    Friend WithEvents lblPACP As System.Windows.Forms.Label
    Friend WithEvents pnlHighlight As System.Windows.Forms.Panel
    Public WithEvents imgPTLogo As System.Windows.Forms.PictureBox

End Class
End Namespace
