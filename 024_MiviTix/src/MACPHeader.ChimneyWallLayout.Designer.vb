Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        '
        'cboConeMaterial
        '
        Me.cboConeMaterial.Table = Nothing
        Me.cboConeMaterial.Tag = "Cone_Material"
        '
        'cboConeType
        '
        Me.cboConeType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboConeType.DisplayMember = "Value"
        Me.cboConeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboConeType.FormattingEnabled = True
        Me.cboConeType.Items.AddRange(New Object() {"", "Flattop", "Conical centered", "Conical off centered"})
        Me.cboConeType.Location = New System.Drawing.Point(205, 47)
        Me.cboConeType.MaxDropDownItems = 25
        Me.cboConeType.Name = "cboConeType"
        Me.cboConeType.SelectedRow = Nothing
        Me.cboConeType.Size = New System.Drawing.Size(169, 21)
        Me.cboConeType.TabIndex = 1
        Me.cboConeType.Table = Nothing
        Me.cboConeType.Tag = "Cone_Type"
        '
        'lblConeMaterial
        '
        Me.lblConeMaterial.AutoSize = True
        Me.lblConeMaterial.Location = New System.Drawing.Point(122, 77)
        Me.lblConeMaterial.Name = "lblConeMaterial"
        Me.lblConeMaterial.Size = New System.Drawing.Size(77, 13)
        Me.lblConeMaterial.TabIndex = 69
        Me.lblConeMaterial.Tag = "Cone_Material"
        Me.lblConeMaterial.Text = "Cone Material:"
        '
        'lblExteriorConeCoating
        '
        Me.lblExteriorConeCoating.AutoSize = True
        Me.lblExteriorConeCoating.Location = New System.Drawing.Point(55, 131)
        Me.lblExteriorConeCoating.Name = "lblExteriorConeCoating"
        Me.lblExteriorConeCoating.Size = New System.Drawing.Size(144, 13)
        Me.lblExteriorConeCoating.TabIndex = 75
        Me.lblExteriorConeCoating.Tag = "Cone_Lining_Exterior"
        Me.lblExteriorConeCoating.Text = "Exterior Cone Coating/Liner:"
        '
        'lblConeDepth
        '
        Me.lblConeDepth.AutoSize = True
        Me.lblConeDepth.Location = New System.Drawing.Point(131, 23)
        Me.lblConeDepth.Name = "lblConeDepth"
        Me.lblConeDepth.Size = New System.Drawing.Size(68, 13)
        Me.lblConeDepth.TabIndex = 71
        Me.lblConeDepth.Tag = "Cone_Depth"
        Me.lblConeDepth.Text = "Cone Depth:"
        '
        'cboExteriorConeCoating
        '
        Me.cboExteriorConeCoating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboExteriorConeCoating.DisplayMember = "Value"
        Me.cboExteriorConeCoating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboExteriorConeCoating.FormattingEnabled = True
        Me.cboExteriorConeCoating.Items.AddRange(New Object() {"", "None - No Coating", "Cementitious", "Epoxy", "Polymer", "Plastic", "Rubber", "Cured in Place", "Fiberglass", "Bitumastic", "Other"})
        Me.cboExteriorConeCoating.Location = New System.Drawing.Point(205, 128)
        Me.cboExteriorConeCoating.MaxDropDownItems = 25
        Me.cboExteriorConeCoating.Name = "cboExteriorConeCoating"
        Me.cboExteriorConeCoating.SelectedRow = Nothing
        Me.cboExteriorConeCoating.Size = New System.Drawing.Size(169, 21)
        Me.cboExteriorConeCoating.TabIndex = 4
        Me.cboExteriorConeCoating.Table = Nothing
        Me.cboExteriorConeCoating.Tag = "Cone_Lining_Exterior"
        '
        'cboInteriorConeCoating
        '
        Me.cboInteriorConeCoating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInteriorConeCoating.DisplayMember = "Value"
        Me.cboInteriorConeCoating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInteriorConeCoating.FormattingEnabled = True
        Me.cboInteriorConeCoating.Items.AddRange(New Object() {"", "None - No Coating", "Cementitious", "Epoxy", "Polymer", "Plastic", "Rubber", "Cured in Place", "Fiberglass", "Bitumastic", "Other"})
        Me.cboInteriorConeCoating.Location = New System.Drawing.Point(205, 101)
        Me.cboInteriorConeCoating.MaxDropDownItems = 25
        Me.cboInteriorConeCoating.Name = "cboInteriorConeCoating"
        Me.cboInteriorConeCoating.SelectedRow = Nothing
        Me.cboInteriorConeCoating.Size = New System.Drawing.Size(169, 21)
        Me.cboInteriorConeCoating.TabIndex = 3
        Me.cboInteriorConeCoating.Table = Nothing
        Me.cboInteriorConeCoating.Tag = "Cone_Lining_Interior"
        '
        'lblInteriorConeCoating
        '
        Me.lblInteriorConeCoating.AutoSize = True
        Me.lblInteriorConeCoating.Location = New System.Drawing.Point(57, 104)
        Me.lblInteriorConeCoating.Name = "lblInteriorConeCoating"
        Me.lblInteriorConeCoating.Size = New System.Drawing.Size(142, 13)
        Me.lblInteriorConeCoating.TabIndex = 73
        Me.lblInteriorConeCoating.Tag = "Cone_Lining_Interior"
        Me.lblInteriorConeCoating.Text = "Interior Cone Coating/Liner:"
        '
        'fraChimney
        '
        Me.fraChimney.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraChimney.Controls.Add(Me.lblExteriorChimneyCoating)
        Me.fraChimney.Controls.Add(Me.cboExteriorChimneyCoating)
        Me.fraChimney.Controls.Add(Me.lblInteriorChimneyCoating)
        Me.fraChimney.Controls.Add(Me.cboInteriorChimneyCoating)
        Me.fraChimney.Controls.Add(Me.lblChimneyMaterial2)
        Me.fraChimney.Controls.Add(Me.cboChimneyMaterial2)
        Me.fraChimney.Controls.Add(Me.txtChimneyDepth)
        Me.fraChimney.Controls.Add(Me.lblChimneyDepth)
        Me.fraChimney.Controls.Add(Me.txtChimneyClearOpeningDiameter)
        Me.fraChimney.Controls.Add(Me.lblChimneyClearOpeningDiameter)
        Me.fraChimney.Controls.Add(Me.lblChimneyII)
        Me.fraChimney.Controls.Add(Me.cboChimneyII)
        Me.fraChimney.Controls.Add(Me.lblChimneyMaterial)
        Me.fraChimney.Controls.Add(Me.cboChimneyMaterial)
        Me.fraChimney.Location = New System.Drawing.Point(3, 3)
        Me.fraChimney.Name = "fraChimney"
        Me.fraChimney.Size = New System.Drawing.Size(380, 213)
        Me.fraChimney.TabIndex = 0
        Me.fraChimney.TabStop = False
        Me.fraChimney.Text = "Chimney"
        '
        'lblExteriorChimneyCoating
        '
        Me.lblExteriorChimneyCoating.AutoSize = True
        Me.lblExteriorChimneyCoating.Location = New System.Drawing.Point(39, 185)
        Me.lblExteriorChimneyCoating.Name = "lblExteriorChimneyCoating"
        Me.lblExteriorChimneyCoating.Size = New System.Drawing.Size(160, 13)
        Me.lblExteriorChimneyCoating.TabIndex = 71
        Me.lblExteriorChimneyCoating.Tag = "Chimney_Lining_Exterior"
        Me.lblExteriorChimneyCoating.Text = "Exterior Chimney Coating/Liner:"
        '
        'cboExteriorChimneyCoating
        '
        Me.cboExteriorChimneyCoating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboExteriorChimneyCoating.DisplayMember = "Value"
        Me.cboExteriorChimneyCoating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboExteriorChimneyCoating.FormattingEnabled = True
        Me.cboExteriorChimneyCoating.Items.AddRange(New Object() {"", "None - No Coating", "Cementitious", "Epoxy", "Polymer", "Plastic", "Rubber", "Cured in Place", "Fiberglass", "Bitumastic", "Other"})
        Me.cboExteriorChimneyCoating.Location = New System.Drawing.Point(205, 182)
        Me.cboExteriorChimneyCoating.MaxDropDownItems = 25
        Me.cboExteriorChimneyCoating.Name = "cboExteriorChimneyCoating"
        Me.cboExteriorChimneyCoating.SelectedRow = Nothing
        Me.cboExteriorChimneyCoating.Size = New System.Drawing.Size(169, 21)
        Me.cboExteriorChimneyCoating.TabIndex = 6
        Me.cboExteriorChimneyCoating.Table = Nothing
        Me.cboExteriorChimneyCoating.Tag = "Chimney_Lining_Exterior"
        '
        'lblInteriorChimneyCoating
        '
        Me.lblInteriorChimneyCoating.AutoSize = True
        Me.lblInteriorChimneyCoating.Location = New System.Drawing.Point(41, 158)
        Me.lblInteriorChimneyCoating.Name = "lblInteriorChimneyCoating"
        Me.lblInteriorChimneyCoating.Size = New System.Drawing.Size(158, 13)
        Me.lblInteriorChimneyCoating.TabIndex = 70
        Me.lblInteriorChimneyCoating.Tag = "Chimney_Lining_Interior"
        Me.lblInteriorChimneyCoating.Text = "Interior Chimney Coating/Liner:"
        '
        'cboInteriorChimneyCoating
        '
        Me.cboInteriorChimneyCoating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInteriorChimneyCoating.DisplayMember = "Value"
        Me.cboInteriorChimneyCoating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInteriorChimneyCoating.FormattingEnabled = True
        Me.cboInteriorChimneyCoating.Items.AddRange(New Object() {"", "None - No Coating", "Cementitious", "Epoxy", "Polymer", "Plastic", "Rubber", "Cured in Place", "Fiberglass", "Bitumastic", "Other"})
        Me.cboInteriorChimneyCoating.Location = New System.Drawing.Point(205, 155)
        Me.cboInteriorChimneyCoating.MaxDropDownItems = 25
        Me.cboInteriorChimneyCoating.Name = "cboInteriorChimneyCoating"
        Me.cboInteriorChimneyCoating.SelectedRow = Nothing
        Me.cboInteriorChimneyCoating.Size = New System.Drawing.Size(169, 21)
        Me.cboInteriorChimneyCoating.TabIndex = 5
        Me.cboInteriorChimneyCoating.Table = Nothing
        Me.cboInteriorChimneyCoating.Tag = "Chimney_Lining_Interior"
        '
        'lblChimneyMaterial2
        '
        Me.lblChimneyMaterial2.AutoSize = True
        Me.lblChimneyMaterial2.Location = New System.Drawing.Point(97, 131)
        Me.lblChimneyMaterial2.Name = "lblChimneyMaterial2"
        Me.lblChimneyMaterial2.Size = New System.Drawing.Size(102, 13)
        Me.lblChimneyMaterial2.TabIndex = 69
        Me.lblChimneyMaterial2.Tag = "Chimney_Material2"
        Me.lblChimneyMaterial2.Text = "Chimney Material 2:"
        '
        'cboChimneyMaterial2
        '
        Me.cboChimneyMaterial2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboChimneyMaterial2.DisplayMember = "Value"
        Me.cboChimneyMaterial2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChimneyMaterial2.FormattingEnabled = True
        Me.cboChimneyMaterial2.Items.AddRange(New Object() {"", "Asbestos Cement", "Brick", "Corrugated Metal", "Concrete (non-reinforced)", "Concrete (reinforced)", "Clay Tile", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polypropylene", "Polyvinyl Chloride", "Vitrified Clay", "Other"})
        Me.cboChimneyMaterial2.Location = New System.Drawing.Point(205, 128)
        Me.cboChimneyMaterial2.MaxDropDownItems = 25
        Me.cboChimneyMaterial2.Name = "cboChimneyMaterial2"
        Me.cboChimneyMaterial2.SelectedRow = Nothing
        Me.cboChimneyMaterial2.Size = New System.Drawing.Size(169, 21)
        Me.cboChimneyMaterial2.TabIndex = 4
        Me.cboChimneyMaterial2.Table = Nothing
        Me.cboChimneyMaterial2.Tag = "Chimney_Material2"
        '
        'txtChimneyDepth
        '
        Me.txtChimneyDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtChimneyDepth.Location = New System.Drawing.Point(205, 20)
        Me.txtChimneyDepth.MaxLength = 6
        Me.txtChimneyDepth.Name = "txtChimneyDepth"
        Me.txtChimneyDepth.Size = New System.Drawing.Size(169, 21)
        Me.txtChimneyDepth.TabIndex = 0
        Me.txtChimneyDepth.Tag = "Chimney_Depth"
        '
        'lblChimneyDepth
        '
        Me.lblChimneyDepth.AutoSize = True
        Me.lblChimneyDepth.Location = New System.Drawing.Point(115, 23)
        Me.lblChimneyDepth.Name = "lblChimneyDepth"
        Me.lblChimneyDepth.Size = New System.Drawing.Size(84, 13)
        Me.lblChimneyDepth.TabIndex = 68
        Me.lblChimneyDepth.Tag = "Chimney_Depth"
        Me.lblChimneyDepth.Text = "Chimney Depth:"
        '
        'txtChimneyClearOpeningDiameter
        '
        Me.txtChimneyClearOpeningDiameter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtChimneyClearOpeningDiameter.Location = New System.Drawing.Point(205, 47)
        Me.txtChimneyClearOpeningDiameter.MaxLength = 6
        Me.txtChimneyClearOpeningDiameter.Name = "txtChimneyClearOpeningDiameter"
        Me.txtChimneyClearOpeningDiameter.Size = New System.Drawing.Size(169, 21)
        Me.txtChimneyClearOpeningDiameter.TabIndex = 1
        Me.txtChimneyClearOpeningDiameter.Tag = "Chimney_Clear_Opening"
        '
        'lblChimneyClearOpeningDiameter
        '
        Me.lblChimneyClearOpeningDiameter.AutoSize = True
        Me.lblChimneyClearOpeningDiameter.Location = New System.Drawing.Point(30, 50)
        Me.lblChimneyClearOpeningDiameter.Name = "lblChimneyClearOpeningDiameter"
        Me.lblChimneyClearOpeningDiameter.Size = New System.Drawing.Size(169, 13)
        Me.lblChimneyClearOpeningDiameter.TabIndex = 67
        Me.lblChimneyClearOpeningDiameter.Tag = "Chimney_Clear_Opening"
        Me.lblChimneyClearOpeningDiameter.Text = "Chimney Clear Opening Diameter:"
        '
        'lblChimneyII
        '
        Me.lblChimneyII.AutoSize = True
        Me.lblChimneyII.Location = New System.Drawing.Point(132, 77)
        Me.lblChimneyII.Name = "lblChimneyII"
        Me.lblChimneyII.Size = New System.Drawing.Size(67, 13)
        Me.lblChimneyII.TabIndex = 66
        Me.lblChimneyII.Tag = "Chimney_InI"
        Me.lblChimneyII.Text = "Chimney I/I:"
        '
        'cboChimneyII
        '
        Me.cboChimneyII.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboChimneyII.DisplayMember = "Value"
        Me.cboChimneyII.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChimneyII.FormattingEnabled = True
        Me.cboChimneyII.Items.AddRange(New Object() {"", "None", "Infil Stained", "Infil Weeper", "Infil Dripper", "Infil Runner", "Infil Gusher"})
        Me.cboChimneyII.Location = New System.Drawing.Point(205, 74)
        Me.cboChimneyII.MaxDropDownItems = 25
        Me.cboChimneyII.Name = "cboChimneyII"
        Me.cboChimneyII.SelectedRow = Nothing
        Me.cboChimneyII.Size = New System.Drawing.Size(169, 21)
        Me.cboChimneyII.TabIndex = 2
        Me.cboChimneyII.Table = Nothing
        Me.cboChimneyII.Tag = "Chimney_InI"
        '
        'lblChimneyMaterial
        '
        Me.lblChimneyMaterial.AutoSize = True
        Me.lblChimneyMaterial.Location = New System.Drawing.Point(106, 104)
        Me.lblChimneyMaterial.Name = "lblChimneyMaterial"
        Me.lblChimneyMaterial.Size = New System.Drawing.Size(93, 13)
        Me.lblChimneyMaterial.TabIndex = 65
        Me.lblChimneyMaterial.Tag = "Chimney_Material1"
        Me.lblChimneyMaterial.Text = "Chimney Material:"
        '
        'cboChimneyMaterial
        '
        Me.cboChimneyMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboChimneyMaterial.DisplayMember = "Value"
        Me.cboChimneyMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChimneyMaterial.FormattingEnabled = True
        Me.cboChimneyMaterial.Items.AddRange(New Object() {"", "Asbestos Cement", "Brick", "Corrugated Metal", "Concrete (non-reinforced)", "Concrete (reinforced)", "Clay Tile", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polypropylene", "Polyvinyl Chloride", "Vitrified Clay", "Other"})
        Me.cboChimneyMaterial.Location = New System.Drawing.Point(205, 101)
        Me.cboChimneyMaterial.MaxDropDownItems = 25
        Me.cboChimneyMaterial.Name = "cboChimneyMaterial"
        Me.cboChimneyMaterial.SelectedRow = Nothing
        Me.cboChimneyMaterial.Size = New System.Drawing.Size(169, 21)
        Me.cboChimneyMaterial.TabIndex = 3
        Me.cboChimneyMaterial.Table = Nothing
        Me.cboChimneyMaterial.Tag = "Chimney_Material1"
        '
        'tbpWallBenchChannel
        '
        Me.tbpWallBenchChannel.Controls.Add(Me.fraChannel)
        Me.tbpWallBenchChannel.Controls.Add(Me.fraBench)
        Me.tbpWallBenchChannel.Controls.Add(Me.fraWall)
        Me.tbpWallBenchChannel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbpWallBenchChannel.Location = New System.Drawing.Point(4, 40)
        Me.tbpWallBenchChannel.Name = "tbpWallBenchChannel"
        Me.tbpWallBenchChannel.Size = New System.Drawing.Size(388, 571)
        Me.tbpWallBenchChannel.TabIndex = 9
        Me.tbpWallBenchChannel.Text = "Wall | Bench | Channel"
        Me.tbpWallBenchChannel.UseVisualStyleBackColor = True
        '
        'fraChannel
        '
        Me.fraChannel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraChannel.Controls.Add(Me.cboChannelInstalled)
        Me.fraChannel.Controls.Add(Me.lblChannelExposure)
        Me.fraChannel.Controls.Add(Me.cboChannelExposure)
        Me.fraChannel.Controls.Add(Me.lblChannelType)
        Me.fraChannel.Controls.Add(Me.cboChannelType)
        Me.fraChannel.Controls.Add(Me.lblChannelInstalled)
        Me.fraChannel.Controls.Add(Me.lblChannelMaterial)
        Me.fraChannel.Controls.Add(Me.cboChannelMaterial)
        Me.fraChannel.Location = New System.Drawing.Point(3, 361)
        Me.fraChannel.Name = "fraChannel"
        Me.fraChannel.Size = New System.Drawing.Size(380, 130)
        Me.fraChannel.TabIndex = 2
        Me.fraChannel.TabStop = False
        Me.fraChannel.Text = "Channel"
        '
        'cboChannelInstalled
        '
        Me.cboChannelInstalled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboChannelInstalled.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannelInstalled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboChannelInstalled.FormattingEnabled = True
        Me.cboChannelInstalled.Items.AddRange(New Object() {"", "Yes", "No", "Not Known"})
        Me.cboChannelInstalled.Location = New System.Drawing.Point(155, 13)
        Me.cboChannelInstalled.MaxDropDownItems = 25
        Me.cboChannelInstalled.Name = "cboChannelInstalled"
        Me.cboChannelInstalled.SelectedRow = Nothing
        Me.cboChannelInstalled.Size = New System.Drawing.Size(219, 21)
        Me.cboChannelInstalled.TabIndex = 103
        Me.cboChannelInstalled.Table = Nothing
        Me.cboChannelInstalled.Tag = "Channel_Installed"
        '
        'lblChannelExposure
        '
        Me.lblChannelExposure.AutoSize = True
        Me.lblChannelExposure.Location = New System.Drawing.Point(51, 97)
        Me.lblChannelExposure.Name = "lblChannelExposure"
        Me.lblChannelExposure.Size = New System.Drawing.Size(98, 13)
        Me.lblChannelExposure.TabIndex = 101
        Me.lblChannelExposure.Tag = "Channel_Exposure"
        Me.lblChannelExposure.Text = "Channel Exposure:"
        '
        'cboChannelExposure
        '
        Me.cboChannelExposure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboChannelExposure.DisplayMember = "Value"
        Me.cboChannelExposure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannelExposure.FormattingEnabled = True
        Me.cboChannelExposure.Items.AddRange(New Object() {"", "Fully Opened", "Partially Opened", "Closed"})
        Me.cboChannelExposure.Location = New System.Drawing.Point(155, 94)
        Me.cboChannelExposure.MaxDropDownItems = 25
        Me.cboChannelExposure.Name = "cboChannelExposure"
        Me.cboChannelExposure.SelectedRow = Nothing
        Me.cboChannelExposure.Size = New System.Drawing.Size(219, 21)
        Me.cboChannelExposure.TabIndex = 3
        Me.cboChannelExposure.Table = Nothing
        Me.cboChannelExposure.Tag = "Channel_Exposure"
        '
        'lblChannelType
        '
        Me.lblChannelType.AutoSize = True
        Me.lblChannelType.Location = New System.Drawing.Point(72, 70)
        Me.lblChannelType.Name = "lblChannelType"
        Me.lblChannelType.Size = New System.Drawing.Size(77, 13)
        Me.lblChannelType.TabIndex = 100
        Me.lblChannelType.Tag = "Channel_Type"
        Me.lblChannelType.Text = "Channel Type:"
        '
        'cboChannelType
        '
        Me.cboChannelType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboChannelType.DisplayMember = "Value"
        Me.cboChannelType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannelType.FormattingEnabled = True
        Me.cboChannelType.Items.AddRange(New Object() {"", "Pipe", "Formed", "Precast", "Insert"})
        Me.cboChannelType.Location = New System.Drawing.Point(155, 67)
        Me.cboChannelType.MaxDropDownItems = 25
        Me.cboChannelType.Name = "cboChannelType"
        Me.cboChannelType.SelectedRow = Nothing
        Me.cboChannelType.Size = New System.Drawing.Size(219, 21)
        Me.cboChannelType.TabIndex = 2
        Me.cboChannelType.Table = Nothing
        Me.cboChannelType.Tag = "Channel_Type"
        '
        'lblChannelInstalled
        '
        Me.lblChannelInstalled.AutoSize = True
        Me.lblChannelInstalled.Location = New System.Drawing.Point(55, 16)
        Me.lblChannelInstalled.Name = "lblChannelInstalled"
        Me.lblChannelInstalled.Size = New System.Drawing.Size(94, 13)
        Me.lblChannelInstalled.TabIndex = 99
        Me.lblChannelInstalled.Tag = "Channel_Installed"
        Me.lblChannelInstalled.Text = "Channel Installed:"
        '
        'lblChannelMaterial
        '
        Me.lblChannelMaterial.AutoSize = True
        Me.lblChannelMaterial.Location = New System.Drawing.Point(58, 43)
        Me.lblChannelMaterial.Name = "lblChannelMaterial"
        Me.lblChannelMaterial.Size = New System.Drawing.Size(91, 13)
        Me.lblChannelMaterial.TabIndex = 98
        Me.lblChannelMaterial.Tag = "Channel_Material"
        Me.lblChannelMaterial.Text = "Channel Material:"
        '
        'cboChannelMaterial
        '
        Me.cboChannelMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboChannelMaterial.DisplayMember = "Value"
        Me.cboChannelMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChannelMaterial.FormattingEnabled = True
        Me.cboChannelMaterial.Items.AddRange(New Object() {"", "Asbestos Cement", "Brick", "Corrugated Metal", "Concrete (non-reinforced)", "Concrete (reinforced)", "Clay Tile", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polypropylene", "Polyvinyl Chloride", "Vitrified Clay ", "Other"})
        Me.cboChannelMaterial.Location = New System.Drawing.Point(155, 40)
        Me.cboChannelMaterial.MaxDropDownItems = 25
        Me.cboChannelMaterial.Name = "cboChannelMaterial"
        Me.cboChannelMaterial.SelectedRow = Nothing
        Me.cboChannelMaterial.Size = New System.Drawing.Size(219, 21)
        Me.cboChannelMaterial.TabIndex = 1
        Me.cboChannelMaterial.Table = Nothing
        Me.cboChannelMaterial.Tag = "Channel_Material"
        '
        'fraBench
        '
        Me.fraBench.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraBench.Controls.Add(Me.cboBenchPresent)
        Me.fraBench.Controls.Add(Me.cboBenchMaterial)
        Me.fraBench.Controls.Add(Me.lblBenchMaterial)
        Me.fraBench.Controls.Add(Me.cboBenchCoating)
        Me.fraBench.Controls.Add(Me.lblBenchCoating)
        Me.fraBench.Controls.Add(Me.lblBenchPresent)
        Me.fraBench.Location = New System.Drawing.Point(3, 250)
        Me.fraBench.Name = "fraBench"
        Me.fraBench.Size = New System.Drawing.Size(380, 105)
        Me.fraBench.TabIndex = 1
        Me.fraBench.TabStop = False
        Me.fraBench.Text = "Bench"
        '
        'cboBenchPresent
        '
        Me.cboBenchPresent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBenchPresent.DisplayMember = "Value"
        Me.cboBenchPresent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBenchPresent.FormattingEnabled = True
        Me.cboBenchPresent.Items.AddRange(New Object() {"", "None", "Partial", "Yes"})
        Me.cboBenchPresent.Location = New System.Drawing.Point(155, 20)
        Me.cboBenchPresent.MaxDropDownItems = 25
        Me.cboBenchPresent.Name = "cboBenchPresent"
        Me.cboBenchPresent.SelectedRow = Nothing
        Me.cboBenchPresent.Size = New System.Drawing.Size(219, 21)
        Me.cboBenchPresent.TabIndex = 0
        Me.cboBenchPresent.Table = Nothing
        Me.cboBenchPresent.Tag = "Bench_Present"
        '
        'cboBenchMaterial
        '
        Me.cboBenchMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBenchMaterial.DisplayMember = "Value"
        Me.cboBenchMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBenchMaterial.FormattingEnabled = True
        Me.cboBenchMaterial.Items.AddRange(New Object() {"", "Asbestos Cement", "Brick", "Corrugated Metal", "Concrete (non-reinforced)", "Concrete (reinforced)", "Clay Tile", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polypropylene", "Polyvinyl Chloride", "Vitrified Clay ", "Other"})
        Me.cboBenchMaterial.Location = New System.Drawing.Point(155, 47)
        Me.cboBenchMaterial.MaxDropDownItems = 25
        Me.cboBenchMaterial.Name = "cboBenchMaterial"
        Me.cboBenchMaterial.SelectedRow = Nothing
        Me.cboBenchMaterial.Size = New System.Drawing.Size(219, 21)
        Me.cboBenchMaterial.TabIndex = 1
        Me.cboBenchMaterial.Table = Nothing
        Me.cboBenchMaterial.Tag = "Bench_Material"
        '
        'lblBenchMaterial
        '
        Me.lblBenchMaterial.AutoSize = True
        Me.lblBenchMaterial.Location = New System.Drawing.Point(68, 50)
        Me.lblBenchMaterial.Name = "lblBenchMaterial"
        Me.lblBenchMaterial.Size = New System.Drawing.Size(81, 13)
        Me.lblBenchMaterial.TabIndex = 73
        Me.lblBenchMaterial.Tag = "Bench_Material"
        Me.lblBenchMaterial.Text = "Bench Material:"
        '
        'cboBenchCoating
        '
        Me.cboBenchCoating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBenchCoating.DisplayMember = "Value"
        Me.cboBenchCoating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBenchCoating.FormattingEnabled = True
        Me.cboBenchCoating.Items.AddRange(New Object() {"", "None - No Coating", "Cementitious", "Epoxy", "Polymer", "Plastic", "Rubber", "Cured in Place", "Fiberglass", "Bitumastic", "Other"})
        Me.cboBenchCoating.Location = New System.Drawing.Point(155, 74)
        Me.cboBenchCoating.MaxDropDownItems = 25
        Me.cboBenchCoating.Name = "cboBenchCoating"
        Me.cboBenchCoating.SelectedRow = Nothing
        Me.cboBenchCoating.Size = New System.Drawing.Size(219, 21)
        Me.cboBenchCoating.TabIndex = 2
        Me.cboBenchCoating.Table = Nothing
        Me.cboBenchCoating.Tag = "Bench_Lining"
        '
        'lblBenchCoating
        '
        Me.lblBenchCoating.AutoSize = True
        Me.lblBenchCoating.Location = New System.Drawing.Point(42, 77)
        Me.lblBenchCoating.Name = "lblBenchCoating"
        Me.lblBenchCoating.Size = New System.Drawing.Size(107, 13)
        Me.lblBenchCoating.TabIndex = 75
        Me.lblBenchCoating.Tag = "Bench_Lining"
        Me.lblBenchCoating.Text = "Bench Coating/Liner:"
        '
        'lblBenchPresent
        '
        Me.lblBenchPresent.AutoSize = True
        Me.lblBenchPresent.Location = New System.Drawing.Point(69, 23)
        Me.lblBenchPresent.Name = "lblBenchPresent"
        Me.lblBenchPresent.Size = New System.Drawing.Size(80, 13)
        Me.lblBenchPresent.TabIndex = 77
        Me.lblBenchPresent.Tag = "Bench_Present"
        Me.lblBenchPresent.Text = "Bench Present:"
        '
        'fraWall
        '
        Me.fraWall.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraWall.Controls.Add(Me.txtStepNumber)
        Me.fraWall.Controls.Add(Me.lblStepNumber)
        Me.fraWall.Controls.Add(Me.lblStepMaterial)
        Me.fraWall.Controls.Add(Me.cboStepMaterial)
        Me.fraWall.Controls.Add(Me.txtWallWidth)
        Me.fraWall.Controls.Add(Me.lblWallWidth)
        Me.fraWall.Controls.Add(Me.txtWallDiameter)
        Me.fraWall.Controls.Add(Me.lblWallDiameter)
        Me.fraWall.Controls.Add(Me.lblExteriorWallCoating)
        Me.fraWall.Controls.Add(Me.cboExteriorWallCoating)
        Me.fraWall.Controls.Add(Me.lblInteriorWallCoating)
        Me.fraWall.Controls.Add(Me.cboInteriorWallCoating)
        Me.fraWall.Controls.Add(Me.txtWallDepth)
        Me.fraWall.Controls.Add(Me.lblWallDepth)
        Me.fraWall.Controls.Add(Me.lblWallMaterial)
        Me.fraWall.Controls.Add(Me.cboWallMaterial)
        Me.fraWall.Location = New System.Drawing.Point(3, 3)
        Me.fraWall.Name = "fraWall"
        Me.fraWall.Size = New System.Drawing.Size(380, 241)
        Me.fraWall.TabIndex = 0
        Me.fraWall.TabStop = False
        Me.fraWall.Text = "Wall"
        '
        'txtStepNumber
        '
        Me.txtStepNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStepNumber.Location = New System.Drawing.Point(155, 182)
        Me.txtStepNumber.MaxLength = 6
        Me.txtStepNumber.Name = "txtStepNumber"
        Me.txtStepNumber.Size = New System.Drawing.Size(219, 21)
        Me.txtStepNumber.TabIndex = 6
        Me.txtStepNumber.Tag = "Step_Number"
        '
        'lblStepNumber
        '
        Me.lblStepNumber.AutoSize = True
        Me.lblStepNumber.Location = New System.Drawing.Point(58, 185)
        Me.lblStepNumber.Name = "lblStepNumber"
        Me.lblStepNumber.Size = New System.Drawing.Size(91, 13)
        Me.lblStepNumber.TabIndex = 125
        Me.lblStepNumber.Tag = "Step_Number"
        Me.lblStepNumber.Text = "Number of Steps:"
        '
        'lblStepMaterial
        '
        Me.lblStepMaterial.AutoSize = True
        Me.lblStepMaterial.Location = New System.Drawing.Point(75, 212)
        Me.lblStepMaterial.Name = "lblStepMaterial"
        Me.lblStepMaterial.Size = New System.Drawing.Size(74, 13)
        Me.lblStepMaterial.TabIndex = 124
        Me.lblStepMaterial.Tag = "Step_Material"
        Me.lblStepMaterial.Text = "Step Material:"
        '
        'cboStepMaterial
        '
        Me.cboStepMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboStepMaterial.DisplayMember = "Value"
        Me.cboStepMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStepMaterial.FormattingEnabled = True
        Me.cboStepMaterial.Items.AddRange(New Object() {"", "Brick", "Metal", "Plastic", "Other"})
    End Sub

End Class
