Namespace PT.Media
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Properties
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
        Me.cboVideoDevices = New System.Windows.Forms.ComboBox()
        Me.cboAudioDevices = New System.Windows.Forms.ComboBox()
        Me.cboAudioCodecs = New System.Windows.Forms.ComboBox()
        Me.lblInstalledDevices = New System.Windows.Forms.Label()
        Me.cboPins = New System.Windows.Forms.ComboBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tabRecording = New System.Windows.Forms.TabControl()
        Me.tpgVideo = New System.Windows.Forms.TabPage()
        Me.cboMediaTypes = New System.Windows.Forms.ComboBox()
        Me.lblVideoMediaTypes = New System.Windows.Forms.Label()
        Me.cboVideoFrameRate = New System.Windows.Forms.ComboBox()
        Me.lblVideoFrameRate = New System.Windows.Forms.Label()
        Me.lblVideoBitrate = New System.Windows.Forms.Label()
        Me.cboVideoFormats = New System.Windows.Forms.ComboBox()
        Me.trkVideoBitrate = New PT.Media.PTTrackbar()
        Me.lblVideoFormats = New System.Windows.Forms.Label()
        Me.cmdVideoShowDialog = New System.Windows.Forms.Button()
        Me.lblVideoCodec = New System.Windows.Forms.Label()
        Me.cboVideoCodecs = New System.Windows.Forms.ComboBox()
        Me.tpgAudio = New System.Windows.Forms.TabPage()
        Me.lblVolume = New System.Windows.Forms.Label()
        Me.cboAudioSubFormats = New System.Windows.Forms.ComboBox()
        Me.lblAudioSubFormats = New System.Windows.Forms.Label()
        Me.cboAudioFormats = New System.Windows.Forms.ComboBox()
        Me.lblAudioFormats = New System.Windows.Forms.Label()
        Me.cmdAudioShowDialog = New System.Windows.Forms.Button()
        Me.cboAudioMode = New System.Windows.Forms.ComboBox()
        Me.lblAudioMode = New System.Windows.Forms.Label()
        Me.cboAudioFrequency = New System.Windows.Forms.ComboBox()
        Me.lblAudioFrequency = New System.Windows.Forms.Label()
        Me.cboAudioBitrate = New System.Windows.Forms.ComboBox()
        Me.lblAudioBitrate = New System.Windows.Forms.Label()
        Me.lblAudioCodec = New System.Windows.Forms.Label()
        Me.trkVolume = New PT.Media.PTTrackbar()
        Me.lblVideo = New System.Windows.Forms.Label()
        Me.lblAudio = New System.Windows.Forms.Label()
        Me.lblPins = New System.Windows.Forms.Label()
        Me.fraConditioning = New System.Windows.Forms.GroupBox()
        Me.chkAspectRatio = New System.Windows.Forms.CheckBox()
        Me.chkNativeSize = New System.Windows.Forms.CheckBox()
        Me.cmdConditioningDefault = New System.Windows.Forms.Button()
        Me.trkHue = New PT.Media.PTTrackbar()
        Me.trkSaturation = New PT.Media.PTTrackbar()
        Me.trkContrast = New PT.Media.PTTrackbar()
        Me.trkBrightness = New PT.Media.PTTrackbar()
        Me.tabRecording.SuspendLayout()
        Me.tpgVideo.SuspendLayout()
        Me.tpgAudio.SuspendLayout()
        Me.fraConditioning.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboVideoDevices
        '
        Me.cboVideoDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVideoDevices.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboVideoDevices.FormattingEnabled = True
        Me.cboVideoDevices.Location = New System.Drawing.Point(56, 34)
        Me.cboVideoDevices.Name = "cboVideoDevices"
        Me.cboVideoDevices.Size = New System.Drawing.Size(303, 24)
        Me.cboVideoDevices.TabIndex = 0
        '
        'cboAudioDevices
        '
        Me.cboAudioDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioDevices.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAudioDevices.FormattingEnabled = True
        Me.cboAudioDevices.Location = New System.Drawing.Point(56, 61)
        Me.cboAudioDevices.Name = "cboAudioDevices"
        Me.cboAudioDevices.Size = New System.Drawing.Size(303, 24)
        Me.cboAudioDevices.TabIndex = 1
        '
        'cboAudioCodecs
        '
        Me.cboAudioCodecs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioCodecs.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAudioCodecs.FormattingEnabled = True
        Me.cboAudioCodecs.Location = New System.Drawing.Point(9, 30)
        Me.cboAudioCodecs.Name = "cboAudioCodecs"
        Me.cboAudioCodecs.Size = New System.Drawing.Size(161, 24)
        Me.cboAudioCodecs.TabIndex = 3
        '
        'lblInstalledDevices
        '
        Me.lblInstalledDevices.AutoSize = True
        Me.lblInstalledDevices.Location = New System.Drawing.Point(13, 9)
        Me.lblInstalledDevices.Name = "lblInstalledDevices"
        Me.lblInstalledDevices.Size = New System.Drawing.Size(143, 13)
        Me.lblInstalledDevices.TabIndex = 13
        Me.lblInstalledDevices.Text = "Installed Recording Devices:"
        '
        'cboPins
        '
        Me.cboPins.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPins.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPins.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPins.FormattingEnabled = True
        Me.cboPins.Location = New System.Drawing.Point(401, 34)
        Me.cboPins.Name = "cboPins"
        Me.cboPins.Size = New System.Drawing.Size(187, 24)
        Me.cboPins.TabIndex = 14
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(564, 393)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(100, 32)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(670, 393)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 32)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tabRecording
        '
        Me.tabRecording.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabRecording.Controls.Add(Me.tpgVideo)
        Me.tabRecording.Controls.Add(Me.tpgAudio)
        Me.tabRecording.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tabRecording.Location = New System.Drawing.Point(14, 107)
        Me.tabRecording.Name = "tabRecording"
        Me.tabRecording.SelectedIndex = 0
        Me.tabRecording.Size = New System.Drawing.Size(403, 274)
        Me.tabRecording.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabRecording.TabIndex = 19
        '
        'tpgVideo
        '
        Me.tpgVideo.Controls.Add(Me.cboMediaTypes)
        Me.tpgVideo.Controls.Add(Me.lblVideoMediaTypes)
        Me.tpgVideo.Controls.Add(Me.cboVideoFrameRate)
        Me.tpgVideo.Controls.Add(Me.lblVideoFrameRate)
        Me.tpgVideo.Controls.Add(Me.lblVideoBitrate)
        Me.tpgVideo.Controls.Add(Me.cboVideoFormats)
        Me.tpgVideo.Controls.Add(Me.trkVideoBitrate)
        Me.tpgVideo.Controls.Add(Me.lblVideoFormats)
        Me.tpgVideo.Controls.Add(Me.cmdVideoShowDialog)
        Me.tpgVideo.Controls.Add(Me.lblVideoCodec)
        Me.tpgVideo.Controls.Add(Me.cboVideoCodecs)
        Me.tpgVideo.Location = New System.Drawing.Point(4, 22)
        Me.tpgVideo.Name = "tpgVideo"
        Me.tpgVideo.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgVideo.Size = New System.Drawing.Size(395, 248)
        Me.tpgVideo.TabIndex = 0
        Me.tpgVideo.Text = "Video"
        '
        'cboMediaTypes
        '
        Me.cboMediaTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMediaTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMediaTypes.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMediaTypes.FormattingEnabled = True
        Me.cboMediaTypes.Location = New System.Drawing.Point(240, 78)
        Me.cboMediaTypes.Name = "cboMediaTypes"
        Me.cboMediaTypes.Size = New System.Drawing.Size(149, 24)
        Me.cboMediaTypes.TabIndex = 35
        '
        'lblVideoMediaTypes
        '
        Me.lblVideoMediaTypes.AutoSize = True
        Me.lblVideoMediaTypes.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVideoMediaTypes.Location = New System.Drawing.Point(237, 62)
        Me.lblVideoMediaTypes.Name = "lblVideoMediaTypes"
        Me.lblVideoMediaTypes.Size = New System.Drawing.Size(77, 15)
        Me.lblVideoMediaTypes.TabIndex = 34
        Me.lblVideoMediaTypes.Text = "Media Types:"
        '
        'cboVideoFrameRate
        '
        Me.cboVideoFrameRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVideoFrameRate.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboVideoFrameRate.FormattingEnabled = True
        Me.cboVideoFrameRate.Location = New System.Drawing.Point(9, 176)
        Me.cboVideoFrameRate.Name = "cboVideoFrameRate"
        Me.cboVideoFrameRate.Size = New System.Drawing.Size(161, 24)
        Me.cboVideoFrameRate.TabIndex = 33
        '
        'lblVideoFrameRate
        '
        Me.lblVideoFrameRate.AutoSize = True
        Me.lblVideoFrameRate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVideoFrameRate.Location = New System.Drawing.Point(6, 158)
        Me.lblVideoFrameRate.Name = "lblVideoFrameRate"
        Me.lblVideoFrameRate.Size = New System.Drawing.Size(69, 15)
        Me.lblVideoFrameRate.TabIndex = 32
        Me.lblVideoFrameRate.Text = "Frame Rate:"
        '
        'lblVideoBitrate
        '
        Me.lblVideoBitrate.AutoSize = True
        Me.lblVideoBitrate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVideoBitrate.Location = New System.Drawing.Point(6, 108)
        Me.lblVideoBitrate.Name = "lblVideoBitrate"
        Me.lblVideoBitrate.Size = New System.Drawing.Size(44, 15)
        Me.lblVideoBitrate.TabIndex = 21
        Me.lblVideoBitrate.Text = "Bitrate:"
        '
        'cboVideoFormats
        '
        Me.cboVideoFormats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVideoFormats.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboVideoFormats.FormattingEnabled = True
        Me.cboVideoFormats.Location = New System.Drawing.Point(9, 78)
        Me.cboVideoFormats.Name = "cboVideoFormats"
        Me.cboVideoFormats.Size = New System.Drawing.Size(225, 24)
        Me.cboVideoFormats.TabIndex = 31
        '
        'trkVideoBitrate
        '
        Me.trkVideoBitrate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkVideoBitrate.BackColor = System.Drawing.Color.Transparent
        Me.trkVideoBitrate.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trkVideoBitrate.LargeChange = 10
        Me.trkVideoBitrate.Location = New System.Drawing.Point(9, 122)
        Me.trkVideoBitrate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.trkVideoBitrate.Maximum = 100
        Me.trkVideoBitrate.Minimum = 0
        Me.trkVideoBitrate.Name = "trkVideoBitrate"
        Me.trkVideoBitrate.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.trkVideoBitrate.Size = New System.Drawing.Size(358, 33)
        Me.trkVideoBitrate.SmallChange = 1
        Me.trkVideoBitrate.TabIndex = 20
        Me.trkVideoBitrate.TickFrequency = 10
        Me.trkVideoBitrate.TickStyle = System.Windows.Forms.TickStyle.BottomRight
        Me.trkVideoBitrate.Value = 100
        '
        'lblVideoFormats
        '
        Me.lblVideoFormats.AutoSize = True
        Me.lblVideoFormats.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVideoFormats.Location = New System.Drawing.Point(6, 62)
        Me.lblVideoFormats.Name = "lblVideoFormats"
        Me.lblVideoFormats.Size = New System.Drawing.Size(53, 15)
        Me.lblVideoFormats.TabIndex = 30
        Me.lblVideoFormats.Text = "Formats:"
        '
        'cmdVideoShowDialog
        '
        Me.cmdVideoShowDialog.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdVideoShowDialog.Location = New System.Drawing.Point(176, 29)
        Me.cmdVideoShowDialog.Name = "cmdVideoShowDialog"
        Me.cmdVideoShowDialog.Size = New System.Drawing.Size(30, 26)
        Me.cmdVideoShowDialog.TabIndex = 21
        Me.cmdVideoShowDialog.Text = "..."
        Me.cmdVideoShowDialog.UseVisualStyleBackColor = True
        '
        'lblVideoCodec
        '
        Me.lblVideoCodec.AutoSize = True
        Me.lblVideoCodec.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVideoCodec.Location = New System.Drawing.Point(6, 12)
        Me.lblVideoCodec.Name = "lblVideoCodec"
        Me.lblVideoCodec.Size = New System.Drawing.Size(44, 15)
        Me.lblVideoCodec.TabIndex = 20
        Me.lblVideoCodec.Text = "Codec:"
        '
        'cboVideoCodecs
        '
        Me.cboVideoCodecs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVideoCodecs.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboVideoCodecs.FormattingEnabled = True
        Me.cboVideoCodecs.Location = New System.Drawing.Point(9, 30)
        Me.cboVideoCodecs.Name = "cboVideoCodecs"
        Me.cboVideoCodecs.Size = New System.Drawing.Size(161, 24)
        Me.cboVideoCodecs.TabIndex = 19
        '
        'tpgAudio
        '
        Me.tpgAudio.Controls.Add(Me.lblVolume)
        Me.tpgAudio.Controls.Add(Me.cboAudioSubFormats)
        Me.tpgAudio.Controls.Add(Me.lblAudioSubFormats)
        Me.tpgAudio.Controls.Add(Me.cboAudioFormats)
        Me.tpgAudio.Controls.Add(Me.lblAudioFormats)
        Me.tpgAudio.Controls.Add(Me.cmdAudioShowDialog)
        Me.tpgAudio.Controls.Add(Me.cboAudioMode)
        Me.tpgAudio.Controls.Add(Me.lblAudioMode)
        Me.tpgAudio.Controls.Add(Me.cboAudioFrequency)
        Me.tpgAudio.Controls.Add(Me.lblAudioFrequency)
        Me.tpgAudio.Controls.Add(Me.cboAudioBitrate)
        Me.tpgAudio.Controls.Add(Me.lblAudioBitrate)
        Me.tpgAudio.Controls.Add(Me.lblAudioCodec)
        Me.tpgAudio.Controls.Add(Me.cboAudioCodecs)
        Me.tpgAudio.Controls.Add(Me.trkVolume)
        Me.tpgAudio.Location = New System.Drawing.Point(4, 22)
        Me.tpgAudio.Name = "tpgAudio"
        Me.tpgAudio.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgAudio.Size = New System.Drawing.Size(395, 248)
        Me.tpgAudio.TabIndex = 1
        Me.tpgAudio.Text = "Audio"
        '
        'lblVolume
        '
        Me.lblVolume.AutoSize = True
        Me.lblVolume.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVolume.Location = New System.Drawing.Point(6, 212)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(51, 15)
        Me.lblVolume.TabIndex = 33
        Me.lblVolume.Text = "Volume:"
        '
        'cboAudioSubFormats
        '
        Me.cboAudioSubFormats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAudioSubFormats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioSubFormats.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAudioSubFormats.FormattingEnabled = True
        Me.cboAudioSubFormats.Location = New System.Drawing.Point(176, 126)
        Me.cboAudioSubFormats.Name = "cboAudioSubFormats"
        Me.cboAudioSubFormats.Size = New System.Drawing.Size(213, 24)
        Me.cboAudioSubFormats.TabIndex = 31
        '
        'lblAudioSubFormats
        '
        Me.lblAudioSubFormats.AutoSize = True
        Me.lblAudioSubFormats.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioSubFormats.Location = New System.Drawing.Point(173, 108)
        Me.lblAudioSubFormats.Name = "lblAudioSubFormats"
        Me.lblAudioSubFormats.Size = New System.Drawing.Size(71, 15)
        Me.lblAudioSubFormats.TabIndex = 30
        Me.lblAudioSubFormats.Text = "Subformats:"
        '
        'cboAudioFormats
        '
        Me.cboAudioFormats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAudioFormats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioFormats.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAudioFormats.FormattingEnabled = True
        Me.cboAudioFormats.Location = New System.Drawing.Point(176, 78)
        Me.cboAudioFormats.Name = "cboAudioFormats"
        Me.cboAudioFormats.Size = New System.Drawing.Size(213, 24)
        Me.cboAudioFormats.TabIndex = 29
        '
        'lblAudioFormats
        '
        Me.lblAudioFormats.AutoSize = True
        Me.lblAudioFormats.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioFormats.Location = New System.Drawing.Point(173, 60)
        Me.lblAudioFormats.Name = "lblAudioFormats"
        Me.lblAudioFormats.Size = New System.Drawing.Size(53, 15)
        Me.lblAudioFormats.TabIndex = 28
        Me.lblAudioFormats.Text = "Formats:"
        '
        'cmdAudioShowDialog
        '
        Me.cmdAudioShowDialog.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAudioShowDialog.Location = New System.Drawing.Point(176, 29)
        Me.cmdAudioShowDialog.Name = "cmdAudioShowDialog"
        Me.cmdAudioShowDialog.Size = New System.Drawing.Size(30, 26)
        Me.cmdAudioShowDialog.TabIndex = 20
        Me.cmdAudioShowDialog.Text = "..."
        Me.cmdAudioShowDialog.UseVisualStyleBackColor = True
        '
        'cboAudioMode
        '
        Me.cboAudioMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioMode.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAudioMode.FormattingEnabled = True
        Me.cboAudioMode.Location = New System.Drawing.Point(9, 176)
        Me.cboAudioMode.Name = "cboAudioMode"
        Me.cboAudioMode.Size = New System.Drawing.Size(161, 24)
        Me.cboAudioMode.TabIndex = 27
        '
        'lblAudioMode
        '
        Me.lblAudioMode.AutoSize = True
        Me.lblAudioMode.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioMode.Location = New System.Drawing.Point(6, 158)
        Me.lblAudioMode.Name = "lblAudioMode"
        Me.lblAudioMode.Size = New System.Drawing.Size(41, 15)
        Me.lblAudioMode.TabIndex = 26
        Me.lblAudioMode.Text = "Mode:"
        '
        'cboAudioFrequency
        '
        Me.cboAudioFrequency.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioFrequency.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAudioFrequency.FormattingEnabled = True
        Me.cboAudioFrequency.Location = New System.Drawing.Point(9, 126)
        Me.cboAudioFrequency.Name = "cboAudioFrequency"
        Me.cboAudioFrequency.Size = New System.Drawing.Size(161, 24)
        Me.cboAudioFrequency.TabIndex = 25
        '
        'lblAudioFrequency
        '
        Me.lblAudioFrequency.AutoSize = True
        Me.lblAudioFrequency.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioFrequency.Location = New System.Drawing.Point(6, 108)
        Me.lblAudioFrequency.Name = "lblAudioFrequency"
        Me.lblAudioFrequency.Size = New System.Drawing.Size(65, 15)
        Me.lblAudioFrequency.TabIndex = 24
        Me.lblAudioFrequency.Text = "Frequency:"
        '
        'cboAudioBitrate
        '
        Me.cboAudioBitrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioBitrate.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAudioBitrate.FormattingEnabled = True
        Me.cboAudioBitrate.Location = New System.Drawing.Point(9, 78)
        Me.cboAudioBitrate.Name = "cboAudioBitrate"
        Me.cboAudioBitrate.Size = New System.Drawing.Size(161, 24)
        Me.cboAudioBitrate.TabIndex = 23
        '
        'lblAudioBitrate
        '
        Me.lblAudioBitrate.AutoSize = True
        Me.lblAudioBitrate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioBitrate.Location = New System.Drawing.Point(6, 62)
        Me.lblAudioBitrate.Name = "lblAudioBitrate"
        Me.lblAudioBitrate.Size = New System.Drawing.Size(44, 15)
        Me.lblAudioBitrate.TabIndex = 22
        Me.lblAudioBitrate.Text = "Bitrate:"
        '
        'lblAudioCodec
        '
        Me.lblAudioCodec.AutoSize = True
        Me.lblAudioCodec.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioCodec.Location = New System.Drawing.Point(6, 12)
        Me.lblAudioCodec.Name = "lblAudioCodec"
        Me.lblAudioCodec.Size = New System.Drawing.Size(44, 15)
        Me.lblAudioCodec.TabIndex = 21
        Me.lblAudioCodec.Text = "Codec:"
        '
        'trkVolume
        '
        Me.trkVolume.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkVolume.BackColor = System.Drawing.Color.Transparent
        Me.trkVolume.LargeChange = 10
        Me.trkVolume.Location = New System.Drawing.Point(63, 208)
        Me.trkVolume.Margin = New System.Windows.Forms.Padding(4)
        Me.trkVolume.Maximum = 100
        Me.trkVolume.Minimum = 0
        Me.trkVolume.Name = "trkVolume"
        Me.trkVolume.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.trkVolume.Size = New System.Drawing.Size(278, 34)
        Me.trkVolume.SmallChange = 1
        Me.trkVolume.TabIndex = 32
        Me.trkVolume.TickFrequency = 10
        Me.trkVolume.TickStyle = System.Windows.Forms.TickStyle.BottomRight
        Me.trkVolume.Value = 100
        '
        'lblVideo
        '
        Me.lblVideo.AutoSize = True
        Me.lblVideo.Location = New System.Drawing.Point(13, 37)
        Me.lblVideo.Name = "lblVideo"
        Me.lblVideo.Size = New System.Drawing.Size(37, 13)
        Me.lblVideo.TabIndex = 20
        Me.lblVideo.Text = "Video:"
        '
        'lblAudio
        '
        Me.lblAudio.AutoSize = True
        Me.lblAudio.Location = New System.Drawing.Point(12, 64)
        Me.lblAudio.Name = "lblAudio"
        Me.lblAudio.Size = New System.Drawing.Size(37, 13)
        Me.lblAudio.TabIndex = 21
        Me.lblAudio.Text = "Audio:"
        '
        'lblPins
        '
        Me.lblPins.AutoSize = True
        Me.lblPins.Location = New System.Drawing.Point(370, 37)
        Me.lblPins.Name = "lblPins"
        Me.lblPins.Size = New System.Drawing.Size(25, 13)
        Me.lblPins.TabIndex = 22
        Me.lblPins.Text = "Pin:"
        '
        'fraConditioning
        '
        Me.fraConditioning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraConditioning.Controls.Add(Me.chkAspectRatio)
        Me.fraConditioning.Controls.Add(Me.chkNativeSize)
        Me.fraConditioning.Controls.Add(Me.cmdConditioningDefault)
        Me.fraConditioning.Controls.Add(Me.trkHue)
        Me.fraConditioning.Controls.Add(Me.trkSaturation)
        Me.fraConditioning.Controls.Add(Me.trkContrast)
        Me.fraConditioning.Controls.Add(Me.trkBrightness)
        Me.fraConditioning.Location = New System.Drawing.Point(423, 107)
        Me.fraConditioning.Name = "fraConditioning"
        Me.fraConditioning.Size = New System.Drawing.Size(347, 274)
        Me.fraConditioning.TabIndex = 24
        Me.fraConditioning.TabStop = False
        Me.fraConditioning.Text = "Conditioning"
        '
        'chkAspectRatio
        '
        Me.chkAspectRatio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAspectRatio.AutoSize = True
        Me.chkAspectRatio.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAspectRatio.Location = New System.Drawing.Point(249, 54)
        Me.chkAspectRatio.Name = "chkAspectRatio"
        Me.chkAspectRatio.Size = New System.Drawing.Size(92, 19)
        Me.chkAspectRatio.TabIndex = 29
        Me.chkAspectRatio.Text = "Aspect Ratio"
        Me.chkAspectRatio.UseVisualStyleBackColor = True
        '
        'chkNativeSize
        '
        Me.chkNativeSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkNativeSize.AutoSize = True
        Me.chkNativeSize.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNativeSize.Location = New System.Drawing.Point(249, 29)
        Me.chkNativeSize.Name = "chkNativeSize"
        Me.chkNativeSize.Size = New System.Drawing.Size(83, 19)
        Me.chkNativeSize.TabIndex = 28
        Me.chkNativeSize.Text = "Native Size"
        Me.chkNativeSize.UseVisualStyleBackColor = True
        '
        'cmdConditioningDefault
        '
        Me.cmdConditioningDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdConditioningDefault.Location = New System.Drawing.Point(266, 240)
        Me.cmdConditioningDefault.Name = "cmdConditioningDefault"
        Me.cmdConditioningDefault.Size = New System.Drawing.Size(75, 28)
        Me.cmdConditioningDefault.TabIndex = 26
        Me.cmdConditioningDefault.Text = "Default"
        Me.cmdConditioningDefault.UseVisualStyleBackColor = True
        '
        'trkHue
        '
        Me.trkHue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trkHue.BackColor = System.Drawing.Color.Transparent
        Me.trkHue.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trkHue.LargeChange = 5
        Me.trkHue.Location = New System.Drawing.Point(72, 19)
        Me.trkHue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.trkHue.Maximum = 10
        Me.trkHue.Minimum = 0
        Me.trkHue.Name = "trkHue"
        Me.trkHue.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkHue.Size = New System.Drawing.Size(52, 249)
        Me.trkHue.SmallChange = 1
        Me.trkHue.TabIndex = 24
        Me.trkHue.TickFrequency = 1
        Me.trkHue.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkHue.Value = 0
        '
        'trkSaturation
        '
        Me.trkSaturation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trkSaturation.BackColor = System.Drawing.Color.Transparent
        Me.trkSaturation.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trkSaturation.LargeChange = 5
        Me.trkSaturation.Location = New System.Drawing.Point(192, 19)
        Me.trkSaturation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.trkSaturation.Maximum = 10
        Me.trkSaturation.Minimum = 0
        Me.trkSaturation.Name = "trkSaturation"
        Me.trkSaturation.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkSaturation.Size = New System.Drawing.Size(52, 249)
        Me.trkSaturation.SmallChange = 1
        Me.trkSaturation.TabIndex = 23
        Me.trkSaturation.TickFrequency = 1
        Me.trkSaturation.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkSaturation.Value = 0
        '
        'trkContrast
        '
        Me.trkContrast.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trkContrast.BackColor = System.Drawing.Color.Transparent
        Me.trkContrast.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trkContrast.LargeChange = 5
        Me.trkContrast.Location = New System.Drawing.Point(134, 19)
        Me.trkContrast.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.trkContrast.Maximum = 10
        Me.trkContrast.Minimum = 0
        Me.trkContrast.Name = "trkContrast"
        Me.trkContrast.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkContrast.Size = New System.Drawing.Size(52, 249)
        Me.trkContrast.SmallChange = 1
        Me.trkContrast.TabIndex = 22
        Me.trkContrast.TickFrequency = 1
        Me.trkContrast.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkContrast.Value = 0
        '
        'trkBrightness
        '
        Me.trkBrightness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trkBrightness.BackColor = System.Drawing.Color.Transparent
        Me.trkBrightness.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trkBrightness.LargeChange = 5
        Me.trkBrightness.Location = New System.Drawing.Point(14, 19)
        Me.trkBrightness.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.trkBrightness.Maximum = 10
        Me.trkBrightness.Minimum = 0
        Me.trkBrightness.Name = "trkBrightness"
        Me.trkBrightness.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkBrightness.Size = New System.Drawing.Size(52, 249)
        Me.trkBrightness.SmallChange = 1
        Me.trkBrightness.TabIndex = 21
        Me.trkBrightness.TickFrequency = 1
        Me.trkBrightness.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkBrightness.Value = 0
        '
        'Properties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(778, 433)
        Me.ControlBox = False
        Me.Controls.Add(Me.fraConditioning)
        Me.Controls.Add(Me.lblPins)
        Me.Controls.Add(Me.lblAudio)
        Me.Controls.Add(Me.lblVideo)
        Me.Controls.Add(Me.tabRecording)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cboPins)
        Me.Controls.Add(Me.lblInstalledDevices)
        Me.Controls.Add(Me.cboAudioDevices)
        Me.Controls.Add(Me.cboVideoDevices)
        Me.Name = "Properties"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Media Properties"
        Me.tabRecording.ResumeLayout(False)
        Me.tpgVideo.ResumeLayout(False)
        Me.tpgVideo.PerformLayout()
        Me.tpgAudio.ResumeLayout(False)
        Me.tpgAudio.PerformLayout()
        Me.fraConditioning.ResumeLayout(False)
        Me.fraConditioning.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboVideoDevices As System.Windows.Forms.ComboBox
    Friend WithEvents cboAudioDevices As System.Windows.Forms.ComboBox
    Friend WithEvents cboAudioCodecs As System.Windows.Forms.ComboBox
    Friend WithEvents lblInstalledDevices As System.Windows.Forms.Label
    Friend WithEvents cboPins As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tabRecording As System.Windows.Forms.TabControl
    Friend WithEvents tpgVideo As System.Windows.Forms.TabPage
    Friend WithEvents tpgAudio As System.Windows.Forms.TabPage
    Friend WithEvents lblVideoCodec As System.Windows.Forms.Label
    Friend WithEvents cboVideoCodecs As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudioCodec As System.Windows.Forms.Label
    Friend WithEvents cboAudioBitrate As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudioBitrate As System.Windows.Forms.Label
    Friend WithEvents cboAudioFrequency As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudioFrequency As System.Windows.Forms.Label
    Friend WithEvents cboAudioMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudioMode As System.Windows.Forms.Label
    Friend WithEvents cmdVideoShowDialog As System.Windows.Forms.Button
    Friend WithEvents cmdAudioShowDialog As System.Windows.Forms.Button
    Friend WithEvents cboAudioSubFormats As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudioSubFormats As System.Windows.Forms.Label
    Friend WithEvents cboAudioFormats As System.Windows.Forms.ComboBox
    Friend WithEvents lblAudioFormats As System.Windows.Forms.Label
    Friend WithEvents cboVideoFormats As System.Windows.Forms.ComboBox
    Friend WithEvents lblVideoFormats As System.Windows.Forms.Label
    Friend WithEvents lblVideoBitrate As System.Windows.Forms.Label
    Friend WithEvents trkVideoBitrate As PT.Media.PTTrackbar
    Friend WithEvents cboVideoFrameRate As System.Windows.Forms.ComboBox
    Friend WithEvents lblVideoFrameRate As System.Windows.Forms.Label
    Friend WithEvents cboMediaTypes As System.Windows.Forms.ComboBox
    Friend WithEvents lblVideoMediaTypes As System.Windows.Forms.Label
    Friend WithEvents lblVideo As System.Windows.Forms.Label
    Friend WithEvents lblAudio As System.Windows.Forms.Label
    Friend WithEvents lblPins As System.Windows.Forms.Label
    Friend WithEvents fraConditioning As System.Windows.Forms.GroupBox
    Friend WithEvents chkAspectRatio As System.Windows.Forms.CheckBox
    Friend WithEvents chkNativeSize As System.Windows.Forms.CheckBox
    Friend WithEvents cmdConditioningDefault As System.Windows.Forms.Button
    Friend WithEvents trkHue As PT.Media.PTTrackbar
    Friend WithEvents trkSaturation As PT.Media.PTTrackbar
    Friend WithEvents trkContrast As PT.Media.PTTrackbar
    Friend WithEvents trkBrightness As PT.Media.PTTrackbar
    Friend WithEvents lblVolume As System.Windows.Forms.Label
    Friend WithEvents trkVolume As PT.Media.PTTrackbar
End Class
End Namespace
