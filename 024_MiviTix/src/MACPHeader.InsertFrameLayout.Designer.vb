Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        '
        'chkCC_Missing
        '
        Me.chkCC_Missing.Text = "Missing"
        Me.chkCC_Missing.UseVisualStyleBackColor = True
        '
        'chkCC_Corroded
        '
        Me.chkCC_Corroded.AutoSize = True
        Me.chkCC_Corroded.Location = New System.Drawing.Point(20, 43)
        Me.chkCC_Corroded.Name = "chkCC_Corroded"
        Me.chkCC_Corroded.Size = New System.Drawing.Size(133, 17)
        Me.chkCC_Corroded.TabIndex = 1
        Me.chkCC_Corroded.Tag = "Cover_Condition_Corroded"
        Me.chkCC_Corroded.Text = "Corroded/Pitted/Worn"
        Me.chkCC_Corroded.UseVisualStyleBackColor = True
        '
        'chkCC_BoltsMissing
        '
        Me.chkCC_BoltsMissing.AutoSize = True
        Me.chkCC_BoltsMissing.Location = New System.Drawing.Point(164, 43)
        Me.chkCC_BoltsMissing.Name = "chkCC_BoltsMissing"
        Me.chkCC_BoltsMissing.Size = New System.Drawing.Size(86, 17)
        Me.chkCC_BoltsMissing.TabIndex = 3
        Me.chkCC_BoltsMissing.Tag = "Cover_Condition_BoltsMissing"
        Me.chkCC_BoltsMissing.Text = "Bolts Missing"
        Me.chkCC_BoltsMissing.UseVisualStyleBackColor = True
        '
        'chkCC_Broken
        '
        Me.chkCC_Broken.AutoSize = True
        Me.chkCC_Broken.Location = New System.Drawing.Point(164, 20)
        Me.chkCC_Broken.Name = "chkCC_Broken"
        Me.chkCC_Broken.Size = New System.Drawing.Size(59, 17)
        Me.chkCC_Broken.TabIndex = 2
        Me.chkCC_Broken.Tag = "Cover_Condition_Broken"
        Me.chkCC_Broken.Text = "Broken"
        Me.chkCC_Broken.UseVisualStyleBackColor = True
        '
        'chkCC_Cracked
        '
        Me.chkCC_Cracked.AutoSize = True
        Me.chkCC_Cracked.Location = New System.Drawing.Point(275, 43)
        Me.chkCC_Cracked.Name = "chkCC_Cracked"
        Me.chkCC_Cracked.Size = New System.Drawing.Size(65, 17)
        Me.chkCC_Cracked.TabIndex = 5
        Me.chkCC_Cracked.Tag = "Cover_Condition_Cracked"
        Me.chkCC_Cracked.Text = "Cracked"
        Me.chkCC_Cracked.UseVisualStyleBackColor = True
        '
        'chkCC_Sound
        '
        Me.chkCC_Sound.AutoSize = True
        Me.chkCC_Sound.Location = New System.Drawing.Point(20, 20)
        Me.chkCC_Sound.Name = "chkCC_Sound"
        Me.chkCC_Sound.Size = New System.Drawing.Size(56, 17)
        Me.chkCC_Sound.TabIndex = 0
        Me.chkCC_Sound.Tag = "Cover_Condition_Sound"
        Me.chkCC_Sound.Text = "Sound"
        Me.chkCC_Sound.UseVisualStyleBackColor = True
        '
        'fraCoverTypes
        '
        Me.fraCoverTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_HatchDouble)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_HatchSingle)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_Lamphole)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_Locking)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_InnerCover)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_Bolted)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_Gasketed)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_Vented)
        Me.fraCoverTypes.Controls.Add(Me.chkCT_Solid)
        Me.fraCoverTypes.Location = New System.Drawing.Point(3, 99)
        Me.fraCoverTypes.Name = "fraCoverTypes"
        Me.fraCoverTypes.Size = New System.Drawing.Size(380, 92)
        Me.fraCoverTypes.TabIndex = 2
        Me.fraCoverTypes.TabStop = False
        Me.fraCoverTypes.Text = "Cover Types"
        '
        'chkCT_HatchDouble
        '
        Me.chkCT_HatchDouble.AutoSize = True
        Me.chkCT_HatchDouble.Location = New System.Drawing.Point(275, 66)
        Me.chkCT_HatchDouble.Name = "chkCT_HatchDouble"
        Me.chkCT_HatchDouble.Size = New System.Drawing.Size(90, 17)
        Me.chkCT_HatchDouble.TabIndex = 11
        Me.chkCT_HatchDouble.Tag = "Cover_Type_Hatch_Double"
        Me.chkCT_HatchDouble.Text = "Hatch Double"
        Me.chkCT_HatchDouble.UseVisualStyleBackColor = True
        '
        'chkCT_HatchSingle
        '
        Me.chkCT_HatchSingle.AutoSize = True
        Me.chkCT_HatchSingle.Location = New System.Drawing.Point(164, 66)
        Me.chkCT_HatchSingle.Name = "chkCT_HatchSingle"
        Me.chkCT_HatchSingle.Size = New System.Drawing.Size(85, 17)
        Me.chkCT_HatchSingle.TabIndex = 10
        Me.chkCT_HatchSingle.Tag = "Cover_Type_Hatch_Single"
        Me.chkCT_HatchSingle.Text = "Hatch Single"
        Me.chkCT_HatchSingle.UseVisualStyleBackColor = True
        '
        'chkCT_Lamphole
        '
        Me.chkCT_Lamphole.AutoSize = True
        Me.chkCT_Lamphole.Location = New System.Drawing.Point(20, 66)
        Me.chkCT_Lamphole.Name = "chkCT_Lamphole"
        Me.chkCT_Lamphole.Size = New System.Drawing.Size(71, 17)
        Me.chkCT_Lamphole.TabIndex = 9
        Me.chkCT_Lamphole.Tag = "Cover_Type_Lamphole"
        Me.chkCT_Lamphole.Text = "Lamphole"
        Me.chkCT_Lamphole.UseVisualStyleBackColor = True
        '
        'chkCT_Locking
        '
        Me.chkCT_Locking.AutoSize = True
        Me.chkCT_Locking.Location = New System.Drawing.Point(164, 20)
        Me.chkCT_Locking.Name = "chkCT_Locking"
        Me.chkCT_Locking.Size = New System.Drawing.Size(61, 17)
        Me.chkCT_Locking.TabIndex = 2
        Me.chkCT_Locking.Tag = "Cover_Type_Locking"
        Me.chkCT_Locking.Text = "Locking"
        Me.chkCT_Locking.UseVisualStyleBackColor = True
        '
        'chkCT_InnerCover
        '
        Me.chkCT_InnerCover.AutoSize = True
        Me.chkCT_InnerCover.Location = New System.Drawing.Point(275, 43)
        Me.chkCT_InnerCover.Name = "chkCT_InnerCover"
        Me.chkCT_InnerCover.Size = New System.Drawing.Size(84, 17)
        Me.chkCT_InnerCover.TabIndex = 5
        Me.chkCT_InnerCover.Tag = "Cover_Type_Inner_Cover"
        Me.chkCT_InnerCover.Text = "Inner Cover"
        Me.chkCT_InnerCover.UseVisualStyleBackColor = True
        '
        'chkCT_Bolted
        '
        Me.chkCT_Bolted.AutoSize = True
        Me.chkCT_Bolted.Location = New System.Drawing.Point(275, 20)
        Me.chkCT_Bolted.Name = "chkCT_Bolted"
        Me.chkCT_Bolted.Size = New System.Drawing.Size(56, 17)
        Me.chkCT_Bolted.TabIndex = 4
        Me.chkCT_Bolted.Tag = "Cover_Type_Bolted"
        Me.chkCT_Bolted.Text = "Bolted"
        Me.chkCT_Bolted.UseVisualStyleBackColor = True
        '
        'chkCT_Gasketed
        '
        Me.chkCT_Gasketed.AutoSize = True
        Me.chkCT_Gasketed.Location = New System.Drawing.Point(164, 43)
        Me.chkCT_Gasketed.Name = "chkCT_Gasketed"
        Me.chkCT_Gasketed.Size = New System.Drawing.Size(71, 17)
        Me.chkCT_Gasketed.TabIndex = 3
        Me.chkCT_Gasketed.Tag = "Cover_Type_Gasketed"
        Me.chkCT_Gasketed.Text = "Gasketed"
        Me.chkCT_Gasketed.UseVisualStyleBackColor = True
        '
        'chkCT_Vented
        '
        Me.chkCT_Vented.AutoSize = True
        Me.chkCT_Vented.Location = New System.Drawing.Point(20, 43)
        Me.chkCT_Vented.Name = "chkCT_Vented"
        Me.chkCT_Vented.Size = New System.Drawing.Size(60, 17)
        Me.chkCT_Vented.TabIndex = 1
        Me.chkCT_Vented.Tag = "Cover_Type_Vented"
        Me.chkCT_Vented.Text = "Vented"
        Me.chkCT_Vented.UseVisualStyleBackColor = True
        '
        'chkCT_Solid
        '
        Me.chkCT_Solid.AutoSize = True
        Me.chkCT_Solid.Location = New System.Drawing.Point(20, 20)
        Me.chkCT_Solid.Name = "chkCT_Solid"
        Me.chkCT_Solid.Size = New System.Drawing.Size(48, 17)
        Me.chkCT_Solid.TabIndex = 0
        Me.chkCT_Solid.Tag = "Cover_Type_Solid"
        Me.chkCT_Solid.Text = "Solid"
        Me.chkCT_Solid.UseVisualStyleBackColor = True
        '
        'cboCoverFit
        '
        Me.cboCoverFit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCoverFit.DisplayMember = "Value"
        Me.cboCoverFit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCoverFit.FormattingEnabled = True
        Me.cboCoverFit.Items.AddRange(New Object() {"", "Oversized", "Good", "Undersized", "Rocks/Wobbles"})
        Me.cboCoverFit.Location = New System.Drawing.Point(149, 456)
        Me.cboCoverFit.MaxDropDownItems = 25
        Me.cboCoverFit.Name = "cboCoverFit"
        Me.cboCoverFit.SelectedRow = Nothing
        Me.cboCoverFit.Size = New System.Drawing.Size(228, 21)
        Me.cboCoverFit.TabIndex = 7
        Me.cboCoverFit.Table = Nothing
        Me.cboCoverFit.Tag = "Cover_Frame_Fit"
        '
        'cboCoverMaterial
        '
        Me.cboCoverMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCoverMaterial.DisplayMember = "Value"
        Me.cboCoverMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCoverMaterial.FormattingEnabled = True
        Me.cboCoverMaterial.Items.AddRange(New Object() {"", "Cast Iron", "Concrete (non-reinforced)", "Concrete (reinforced)", "Ductile Iron", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polyvinyl Chloride", "Steel", "Other"})
        Me.cboCoverMaterial.Location = New System.Drawing.Point(149, 429)
        Me.cboCoverMaterial.MaxDropDownItems = 25
        Me.cboCoverMaterial.Name = "cboCoverMaterial"
        Me.cboCoverMaterial.SelectedRow = Nothing
        Me.cboCoverMaterial.Size = New System.Drawing.Size(228, 21)
        Me.cboCoverMaterial.TabIndex = 6
        Me.cboCoverMaterial.Table = Nothing
        Me.cboCoverMaterial.Tag = "Cover_Material"
        '
        'tbpInsert
        '
        Me.tbpInsert.Controls.Add(Me.lblInsertType)
        Me.tbpInsert.Controls.Add(Me.fraInsertCondition)
        Me.tbpInsert.Controls.Add(Me.cboInsertType)
        Me.tbpInsert.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbpInsert.Location = New System.Drawing.Point(4, 40)
        Me.tbpInsert.Name = "tbpInsert"
        Me.tbpInsert.Size = New System.Drawing.Size(388, 571)
        Me.tbpInsert.TabIndex = 3
        Me.tbpInsert.Text = "Insert"
        Me.tbpInsert.UseVisualStyleBackColor = True
        '
        'lblInsertType
        '
        Me.lblInsertType.AutoSize = True
        Me.lblInsertType.Location = New System.Drawing.Point(24, 80)
        Me.lblInsertType.Name = "lblInsertType"
        Me.lblInsertType.Size = New System.Drawing.Size(67, 13)
        Me.lblInsertType.TabIndex = 32
        Me.lblInsertType.Tag = "Cover_Insert_Type"
        Me.lblInsertType.Text = "Insert Type:"
        '
        'fraInsertCondition
        '
        Me.fraInsertCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraInsertCondition.Controls.Add(Me.chkInsertConditionCorroded)
        Me.fraInsertCondition.Controls.Add(Me.chkInsertConditionInsertFell)
        Me.fraInsertCondition.Controls.Add(Me.chkInsertConditionCracked)
        Me.fraInsertCondition.Controls.Add(Me.chkInsertConditionLeaking)
        Me.fraInsertCondition.Controls.Add(Me.chkInsertConditionPoor)
        Me.fraInsertCondition.Controls.Add(Me.chkInsertConditionSound)
        Me.fraInsertCondition.Location = New System.Drawing.Point(3, 3)
        Me.fraInsertCondition.Name = "fraInsertCondition"
        Me.fraInsertCondition.Size = New System.Drawing.Size(380, 68)
        Me.fraInsertCondition.TabIndex = 0
        Me.fraInsertCondition.TabStop = False
        Me.fraInsertCondition.Text = "Insert Condition"
        '
        'chkInsertConditionCorroded
        '
        Me.chkInsertConditionCorroded.AutoSize = True
        Me.chkInsertConditionCorroded.Location = New System.Drawing.Point(275, 43)
        Me.chkInsertConditionCorroded.Name = "chkInsertConditionCorroded"
        Me.chkInsertConditionCorroded.Size = New System.Drawing.Size(71, 17)
        Me.chkInsertConditionCorroded.TabIndex = 6
        Me.chkInsertConditionCorroded.Tag = "Insert_Condition_Corroded"
        Me.chkInsertConditionCorroded.Text = "Corroded"
        Me.chkInsertConditionCorroded.UseVisualStyleBackColor = True
        '
        'chkInsertConditionInsertFell
        '
        Me.chkInsertConditionInsertFell.AutoSize = True
        Me.chkInsertConditionInsertFell.Location = New System.Drawing.Point(275, 20)
        Me.chkInsertConditionInsertFell.Name = "chkInsertConditionInsertFell"
        Me.chkInsertConditionInsertFell.Size = New System.Drawing.Size(74, 17)
        Me.chkInsertConditionInsertFell.TabIndex = 4
        Me.chkInsertConditionInsertFell.Tag = "Insert_Condition_InsertFell"
        Me.chkInsertConditionInsertFell.Text = "Insert Fell"
        Me.chkInsertConditionInsertFell.UseVisualStyleBackColor = True
        '
        'chkInsertConditionCracked
        '
        Me.chkInsertConditionCracked.AutoSize = True
        Me.chkInsertConditionCracked.Location = New System.Drawing.Point(20, 43)
        Me.chkInsertConditionCracked.Name = "chkInsertConditionCracked"
        Me.chkInsertConditionCracked.Size = New System.Drawing.Size(121, 17)
        Me.chkInsertConditionCracked.TabIndex = 1
        Me.chkInsertConditionCracked.Tag = "Insert_Condition_Cracked"
        Me.chkInsertConditionCracked.Text = "Cracked/Torn/Holes"
        Me.chkInsertConditionCracked.UseVisualStyleBackColor = True
        '
        'chkInsertConditionLeaking
        '
        Me.chkInsertConditionLeaking.AutoSize = True
        Me.chkInsertConditionLeaking.Location = New System.Drawing.Point(164, 43)
        Me.chkInsertConditionLeaking.Name = "chkInsertConditionLeaking"
        Me.chkInsertConditionLeaking.Size = New System.Drawing.Size(62, 17)
        Me.chkInsertConditionLeaking.TabIndex = 3
        Me.chkInsertConditionLeaking.Tag = "Insert_Condition_Leaking"
        Me.chkInsertConditionLeaking.Text = "Leaking"
        Me.chkInsertConditionLeaking.UseVisualStyleBackColor = True
        '
        'chkInsertConditionPoor
        '
        Me.chkInsertConditionPoor.AutoSize = True
        Me.chkInsertConditionPoor.Location = New System.Drawing.Point(164, 20)
        Me.chkInsertConditionPoor.Name = "chkInsertConditionPoor"
        Me.chkInsertConditionPoor.Size = New System.Drawing.Size(81, 17)
        Me.chkInsertConditionPoor.TabIndex = 2
        Me.chkInsertConditionPoor.Tag = "Insert_Condition_PoorlyFitting"
        Me.chkInsertConditionPoor.Text = "Poor Fitting"
        Me.chkInsertConditionPoor.UseVisualStyleBackColor = True
        '
        'chkInsertConditionSound
        '
        Me.chkInsertConditionSound.AutoSize = True
        Me.chkInsertConditionSound.Location = New System.Drawing.Point(20, 20)
        Me.chkInsertConditionSound.Name = "chkInsertConditionSound"
        Me.chkInsertConditionSound.Size = New System.Drawing.Size(56, 17)
        Me.chkInsertConditionSound.TabIndex = 0
        Me.chkInsertConditionSound.Tag = "Insert_Condition_Sound"
        Me.chkInsertConditionSound.Text = "Sound"
        Me.chkInsertConditionSound.UseVisualStyleBackColor = True
        '
        'cboInsertType
        '
        Me.cboInsertType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInsertType.DisplayMember = "Value"
        Me.cboInsertType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInsertType.FormattingEnabled = True
        Me.cboInsertType.Items.AddRange(New Object() {"", "Plastic", "Metal", "Other", "None"})
        Me.cboInsertType.Location = New System.Drawing.Point(97, 77)
        Me.cboInsertType.MaxDropDownItems = 25
        Me.cboInsertType.Name = "cboInsertType"
        Me.cboInsertType.SelectedRow = Nothing
        Me.cboInsertType.Size = New System.Drawing.Size(286, 21)
        Me.cboInsertType.TabIndex = 1
        Me.cboInsertType.Table = Nothing
        Me.cboInsertType.Tag = "Cover_Insert_Type"
        '
        'tbpFrameRing
        '
        Me.tbpFrameRing.Controls.Add(Me.lblRingMaterial)
        Me.tbpFrameRing.Controls.Add(Me.cboAdjustmentRingMaterial)
        Me.tbpFrameRing.Controls.Add(Me.txtRingAdjustmentHeight)
        Me.tbpFrameRing.Controls.Add(Me.lblRingAdjustmentHeight)
        Me.tbpFrameRing.Controls.Add(Me.fraRingCondition)
        Me.tbpFrameRing.Controls.Add(Me.lblRingType)
        Me.tbpFrameRing.Controls.Add(Me.lblFrameSealInflow)
        Me.tbpFrameRing.Controls.Add(Me.txtFrameDepth)
        Me.tbpFrameRing.Controls.Add(Me.lblFrameDepth)
        Me.tbpFrameRing.Controls.Add(Me.txtFrameOffsetDistance)
        Me.tbpFrameRing.Controls.Add(Me.lblFrameOffsetDistance)
        Me.tbpFrameRing.Controls.Add(Me.txtFrameClearOpeningDiameter)
        Me.tbpFrameRing.Controls.Add(Me.lblFrameClearOpeningDiameter)
        Me.tbpFrameRing.Controls.Add(Me.fraFrameSealCondition)
        Me.tbpFrameRing.Controls.Add(Me.fraFrameCondition)
        Me.tbpFrameRing.Controls.Add(Me.fraFrameBearingSurface)
        Me.tbpFrameRing.Controls.Add(Me.lblFrameMaterial)
        Me.tbpFrameRing.Controls.Add(Me.cboRingType)
        Me.tbpFrameRing.Controls.Add(Me.cboFrameSealInflow)
        Me.tbpFrameRing.Controls.Add(Me.cboFrameMaterial)
        Me.tbpFrameRing.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbpFrameRing.Location = New System.Drawing.Point(4, 40)
        Me.tbpFrameRing.Name = "tbpFrameRing"
        Me.tbpFrameRing.Size = New System.Drawing.Size(388, 571)
        Me.tbpFrameRing.TabIndex = 5
        Me.tbpFrameRing.Text = "Frame"
        Me.tbpFrameRing.UseVisualStyleBackColor = True
        '
        'lblRingMaterial
        '
        Me.lblRingMaterial.AutoSize = True
        Me.lblRingMaterial.Location = New System.Drawing.Point(55, 484)
        Me.lblRingMaterial.Name = "lblRingMaterial"
        Me.lblRingMaterial.Size = New System.Drawing.Size(131, 13)
        Me.lblRingMaterial.TabIndex = 54
        Me.lblRingMaterial.Tag = "Adjustment_Ring_Material"
        Me.lblRingMaterial.Text = "Adjustment Ring Material:"
        '
        'cboAdjustmentRingMaterial
        '
        Me.cboAdjustmentRingMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAdjustmentRingMaterial.DisplayMember = "Value"
        Me.cboAdjustmentRingMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdjustmentRingMaterial.FormattingEnabled = True
        Me.cboAdjustmentRingMaterial.Items.AddRange(New Object() {"", "Cast Iron", "Concrete (non-reinforced)", "Concrete (reinforced)", "Ductile Iron", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polyvinyl Chloride", "Steel", "Other"})
        Me.cboAdjustmentRingMaterial.Location = New System.Drawing.Point(192, 481)
        Me.cboAdjustmentRingMaterial.MaxDropDownItems = 25
        Me.cboAdjustmentRingMaterial.Name = "cboAdjustmentRingMaterial"
        Me.cboAdjustmentRingMaterial.SelectedRow = Nothing
        Me.cboAdjustmentRingMaterial.Size = New System.Drawing.Size(185, 21)
        Me.cboAdjustmentRingMaterial.TabIndex = 53
        Me.cboAdjustmentRingMaterial.Table = Nothing
        Me.cboAdjustmentRingMaterial.Tag = "Adjustment_Ring_Material"
        '
        'txtRingAdjustmentHeight
        '
        Me.txtRingAdjustmentHeight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRingAdjustmentHeight.Location = New System.Drawing.Point(192, 427)
        Me.txtRingAdjustmentHeight.MaxLength = 6
        Me.txtRingAdjustmentHeight.Name = "txtRingAdjustmentHeight"
        Me.txtRingAdjustmentHeight.Size = New System.Drawing.Size(185, 21)
        Me.txtRingAdjustmentHeight.TabIndex = 9
        Me.txtRingAdjustmentHeight.Tag = "Adjustment_Ring_Height"
        '
        'lblRingAdjustmentHeight
        '
        Me.lblRingAdjustmentHeight.AutoSize = True
        Me.lblRingAdjustmentHeight.Location = New System.Drawing.Point(62, 430)
        Me.lblRingAdjustmentHeight.Name = "lblRingAdjustmentHeight"
        Me.lblRingAdjustmentHeight.Size = New System.Drawing.Size(124, 13)
        Me.lblRingAdjustmentHeight.TabIndex = 50
        Me.lblRingAdjustmentHeight.Tag = "Adjustment_Ring_Height"
        Me.lblRingAdjustmentHeight.Text = "Adjustment Ring Height:"
        '
        'fraRingCondition
        '
        Me.fraRingCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraRingCondition.Controls.Add(Me.chkRingConditionLeaking)
        Me.fraRingCondition.Controls.Add(Me.chkRingConditionPoorInstallation)
        Me.fraRingCondition.Controls.Add(Me.chkRingConditionCorroded)
        Me.fraRingCondition.Controls.Add(Me.chkRingConditionBroken)
        Me.fraRingCondition.Controls.Add(Me.chkRingConditionCracked)
        Me.fraRingCondition.Controls.Add(Me.chkRingConditionSound)
        Me.fraRingCondition.Location = New System.Drawing.Point(3, 347)
        Me.fraRingCondition.Name = "fraRingCondition"
        Me.fraRingCondition.Size = New System.Drawing.Size(380, 68)
        Me.fraRingCondition.TabIndex = 8
        Me.fraRingCondition.TabStop = False
        Me.fraRingCondition.Text = "Ring Condition"
        '
        'chkRingConditionLeaking
        '
        Me.chkRingConditionLeaking.AutoSize = True
        Me.chkRingConditionLeaking.Location = New System.Drawing.Point(275, 43)
        Me.chkRingConditionLeaking.Name = "chkRingConditionLeaking"
        Me.chkRingConditionLeaking.Size = New System.Drawing.Size(62, 17)
        Me.chkRingConditionLeaking.TabIndex = 5
        Me.chkRingConditionLeaking.Tag = "Ring_Condition_Leaking"
        Me.chkRingConditionLeaking.Text = "Leaking"
        Me.chkRingConditionLeaking.UseVisualStyleBackColor = True
        '
        'chkRingConditionPoorInstallation
        '
        Me.chkRingConditionPoorInstallation.AutoSize = True
        Me.chkRingConditionPoorInstallation.Location = New System.Drawing.Point(275, 20)
        Me.chkRingConditionPoorInstallation.Name = "chkRingConditionPoorInstallation"
        Me.chkRingConditionPoorInstallation.Size = New System.Drawing.Size(104, 17)
        Me.chkRingConditionPoorInstallation.TabIndex = 4
        Me.chkRingConditionPoorInstallation.Tag = "Ring_Condition_PoorInstall"
        Me.chkRingConditionPoorInstallation.Text = "Poor Installation"
        Me.chkRingConditionPoorInstallation.UseVisualStyleBackColor = True
        '
        'chkRingConditionCorroded
        '
        Me.chkRingConditionCorroded.AutoSize = True
        Me.chkRingConditionCorroded.Location = New System.Drawing.Point(20, 43)
        Me.chkRingConditionCorroded.Name = "chkRingConditionCorroded"
        Me.chkRingConditionCorroded.Size = New System.Drawing.Size(133, 17)
        Me.chkRingConditionCorroded.TabIndex = 1
        Me.chkRingConditionCorroded.Tag = "Ring_Condition_Corroded"
        Me.chkRingConditionCorroded.Text = "Corroded/Pitted/Worn"
        Me.chkRingConditionCorroded.UseVisualStyleBackColor = True
        '
        'chkRingConditionBroken
        '
        Me.chkRingConditionBroken.AutoSize = True
        Me.chkRingConditionBroken.Location = New System.Drawing.Point(164, 43)
        Me.chkRingConditionBroken.Name = "chkRingConditionBroken"
        Me.chkRingConditionBroken.Size = New System.Drawing.Size(59, 17)
        Me.chkRingConditionBroken.TabIndex = 3
        Me.chkRingConditionBroken.Tag = "Ring_Condition_Broken"
        Me.chkRingConditionBroken.Text = "Broken"
        Me.chkRingConditionBroken.UseVisualStyleBackColor = True
        '
        'chkRingConditionCracked
        '
        Me.chkRingConditionCracked.AutoSize = True
        Me.chkRingConditionCracked.Location = New System.Drawing.Point(164, 20)
        Me.chkRingConditionCracked.Name = "chkRingConditionCracked"
        Me.chkRingConditionCracked.Size = New System.Drawing.Size(65, 17)
        Me.chkRingConditionCracked.TabIndex = 2
        Me.chkRingConditionCracked.Tag = "Ring_Condition_Cracked"
        Me.chkRingConditionCracked.Text = "Cracked"
        Me.chkRingConditionCracked.UseVisualStyleBackColor = True
        '
        'chkRingConditionSound
        '
        Me.chkRingConditionSound.AutoSize = True
        Me.chkRingConditionSound.Location = New System.Drawing.Point(20, 20)
        Me.chkRingConditionSound.Name = "chkRingConditionSound"
        Me.chkRingConditionSound.Size = New System.Drawing.Size(56, 17)
        Me.chkRingConditionSound.TabIndex = 0
        Me.chkRingConditionSound.Tag = "Ring_Condition_Sound"
        Me.chkRingConditionSound.Text = "Sound"
        Me.chkRingConditionSound.UseVisualStyleBackColor = True
        '
        'lblRingType
        '
        Me.lblRingType.AutoSize = True
        Me.lblRingType.Location = New System.Drawing.Point(69, 457)
        Me.lblRingType.Name = "lblRingType"
        Me.lblRingType.Size = New System.Drawing.Size(117, 13)
        Me.lblRingType.TabIndex = 47
        Me.lblRingType.Tag = "Adjustment_Ring_Type"
        Me.lblRingType.Text = "Adjustment Ring Type:"
        '
        'lblFrameSealInflow
        '
        Me.lblFrameSealInflow.AutoSize = True
        Me.lblFrameSealInflow.Location = New System.Drawing.Point(89, 323)
        Me.lblFrameSealInflow.Name = "lblFrameSealInflow"
        Me.lblFrameSealInflow.Size = New System.Drawing.Size(97, 13)
        Me.lblFrameSealInflow.TabIndex = 45
        Me.lblFrameSealInflow.Tag = "Frame_Seal_Inflow"
        Me.lblFrameSealInflow.Text = "Frame Seal Inflow:"
        '
        'txtFrameDepth
        '
        Me.txtFrameDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFrameDepth.Location = New System.Drawing.Point(192, 266)
        Me.txtFrameDepth.MaxLength = 6
        Me.txtFrameDepth.Name = "txtFrameDepth"
        Me.txtFrameDepth.Size = New System.Drawing.Size(185, 21)
        Me.txtFrameDepth.TabIndex = 5
        Me.txtFrameDepth.Tag = "Frame_Depth"
        '
        'lblFrameDepth
        '
        Me.lblFrameDepth.AutoSize = True
        Me.lblFrameDepth.Location = New System.Drawing.Point(113, 269)
        Me.lblFrameDepth.Name = "lblFrameDepth"
        Me.lblFrameDepth.Size = New System.Drawing.Size(73, 13)
        Me.lblFrameDepth.TabIndex = 43
        Me.lblFrameDepth.Tag = "Frame_Depth"
        Me.lblFrameDepth.Text = "Frame Depth:"
        '
        'txtFrameOffsetDistance
        '
        Me.txtFrameOffsetDistance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFrameOffsetDistance.Location = New System.Drawing.Point(192, 239)
        Me.txtFrameOffsetDistance.MaxLength = 6
        Me.txtFrameOffsetDistance.Name = "txtFrameOffsetDistance"
        Me.txtFrameOffsetDistance.Size = New System.Drawing.Size(185, 21)
        Me.txtFrameOffsetDistance.TabIndex = 4
        Me.txtFrameOffsetDistance.Tag = "Frame_Offset_Distance"
        '
        'lblFrameOffsetDistance
        '
        Me.lblFrameOffsetDistance.AutoSize = True
        Me.lblFrameOffsetDistance.Location = New System.Drawing.Point(67, 242)
        Me.lblFrameOffsetDistance.Name = "lblFrameOffsetDistance"
        Me.lblFrameOffsetDistance.Size = New System.Drawing.Size(119, 13)
        Me.lblFrameOffsetDistance.TabIndex = 41
        Me.lblFrameOffsetDistance.Tag = "Frame_Offset_Distance"
        Me.lblFrameOffsetDistance.Text = "Frame Offset Distance:"
        '
        'txtFrameClearOpeningDiameter
        '
        Me.txtFrameClearOpeningDiameter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFrameClearOpeningDiameter.Location = New System.Drawing.Point(192, 212)
        Me.txtFrameClearOpeningDiameter.MaxLength = 6
        Me.txtFrameClearOpeningDiameter.Name = "txtFrameClearOpeningDiameter"
        Me.txtFrameClearOpeningDiameter.Size = New System.Drawing.Size(185, 21)
        Me.txtFrameClearOpeningDiameter.TabIndex = 3
        Me.txtFrameClearOpeningDiameter.Tag = "Frame_Clear_Open_Diam"
        '
        'lblFrameClearOpeningDiameter
        '
        Me.lblFrameClearOpeningDiameter.AutoSize = True
        Me.lblFrameClearOpeningDiameter.Location = New System.Drawing.Point(28, 215)
        Me.lblFrameClearOpeningDiameter.Name = "lblFrameClearOpeningDiameter"
        Me.lblFrameClearOpeningDiameter.Size = New System.Drawing.Size(158, 13)
        Me.lblFrameClearOpeningDiameter.TabIndex = 39
        Me.lblFrameClearOpeningDiameter.Tag = "Frame_Clear_Open_Diam"
        Me.lblFrameClearOpeningDiameter.Text = "Frame Clear Opening Diameter:"
        '
        'fraFrameSealCondition
        '
        Me.fraFrameSealCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFrameSealCondition.Controls.Add(Me.chkFrameSealConditionMissing)
        Me.fraFrameSealCondition.Controls.Add(Me.chkFrameSealConditionOffset)
        Me.fraFrameSealCondition.Controls.Add(Me.chkFrameSealConditionCracked)
        Me.fraFrameSealCondition.Controls.Add(Me.chkFrameSealConditionLoose)
        Me.fraFrameSealCondition.Controls.Add(Me.chkFrameSealConditionSound)
        Me.fraFrameSealCondition.Location = New System.Drawing.Point(3, 77)
        Me.fraFrameSealCondition.Name = "fraFrameSealCondition"
        Me.fraFrameSealCondition.Size = New System.Drawing.Size(380, 68)
        Me.fraFrameSealCondition.TabIndex = 1
        Me.fraFrameSealCondition.TabStop = False
        Me.fraFrameSealCondition.Text = "Frame Seal Condition"
        '
        'chkFrameSealConditionMissing
        '
        Me.chkFrameSealConditionMissing.AutoSize = True
        Me.chkFrameSealConditionMissing.Location = New System.Drawing.Point(164, 43)
        Me.chkFrameSealConditionMissing.Name = "chkFrameSealConditionMissing"
        Me.chkFrameSealConditionMissing.Size = New System.Drawing.Size(60, 17)
        Me.chkFrameSealConditionMissing.TabIndex = 5
        Me.chkFrameSealConditionMissing.Tag = "Seal_Condition_Missing"
        Me.chkFrameSealConditionMissing.Text = "Missing"
        Me.chkFrameSealConditionMissing.UseVisualStyleBackColor = True
        '
        'chkFrameSealConditionOffset
        '
        Me.chkFrameSealConditionOffset.AutoSize = True
        Me.chkFrameSealConditionOffset.Location = New System.Drawing.Point(164, 20)
        Me.chkFrameSealConditionOffset.Name = "chkFrameSealConditionOffset"
        Me.chkFrameSealConditionOffset.Size = New System.Drawing.Size(57, 17)
        Me.chkFrameSealConditionOffset.TabIndex = 3
        Me.chkFrameSealConditionOffset.Tag = "Seal_Condition_Offset"
        Me.chkFrameSealConditionOffset.Text = "Offset"
        Me.chkFrameSealConditionOffset.UseVisualStyleBackColor = True
        '
        'chkFrameSealConditionCracked
        '
        Me.chkFrameSealConditionCracked.AutoSize = True
        Me.chkFrameSealConditionCracked.Location = New System.Drawing.Point(275, 20)
        Me.chkFrameSealConditionCracked.Name = "chkFrameSealConditionCracked"
        Me.chkFrameSealConditionCracked.Size = New System.Drawing.Size(65, 17)
        Me.chkFrameSealConditionCracked.TabIndex = 2
        Me.chkFrameSealConditionCracked.Tag = "Seal_Condition_Cracked"
        Me.chkFrameSealConditionCracked.Text = "Cracked"
        Me.chkFrameSealConditionCracked.UseVisualStyleBackColor = True
        '
        'chkFrameSealConditionLoose
        '
        Me.chkFrameSealConditionLoose.AutoSize = True
        Me.chkFrameSealConditionLoose.Location = New System.Drawing.Point(20, 43)
        Me.chkFrameSealConditionLoose.Name = "chkFrameSealConditionLoose"
        Me.chkFrameSealConditionLoose.Size = New System.Drawing.Size(122, 17)
        Me.chkFrameSealConditionLoose.TabIndex = 1
        Me.chkFrameSealConditionLoose.Tag = "Seal_Condition_Loose"
        Me.chkFrameSealConditionLoose.Text = "Loose/Not Attached"
        Me.chkFrameSealConditionLoose.UseVisualStyleBackColor = True
        '
        'chkFrameSealConditionSound
        '
        Me.chkFrameSealConditionSound.AutoSize = True
        Me.chkFrameSealConditionSound.Location = New System.Drawing.Point(20, 20)
        Me.chkFrameSealConditionSound.Name = "chkFrameSealConditionSound"
        Me.chkFrameSealConditionSound.Size = New System.Drawing.Size(56, 17)
        Me.chkFrameSealConditionSound.TabIndex = 0
        Me.chkFrameSealConditionSound.Tag = "Seal_Condition_Sound"
        Me.chkFrameSealConditionSound.Text = "Sound"
        Me.chkFrameSealConditionSound.UseVisualStyleBackColor = True
        '
        'fraFrameCondition
        '
        Me.fraFrameCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFrameCondition.Controls.Add(Me.chkFrameConditionMissing)
        Me.fraFrameCondition.Controls.Add(Me.chkFrameConditionCoated)
        Me.fraFrameCondition.Controls.Add(Me.chkFrameConditionCorroded)
        Me.fraFrameCondition.Controls.Add(Me.chkFrameConditionBroken)
        Me.fraFrameCondition.Controls.Add(Me.chkFrameConditionCracked)
        Me.fraFrameCondition.Controls.Add(Me.chkFrameConditionSound)
        Me.fraFrameCondition.Location = New System.Drawing.Point(3, 3)
        Me.fraFrameCondition.Name = "fraFrameCondition"
        Me.fraFrameCondition.Size = New System.Drawing.Size(380, 68)
        Me.fraFrameCondition.TabIndex = 0
        Me.fraFrameCondition.TabStop = False
        Me.fraFrameCondition.Text = "Frame Condition"
        '
        'chkFrameConditionMissing
        '
        Me.chkFrameConditionMissing.AutoSize = True
        Me.chkFrameConditionMissing.Location = New System.Drawing.Point(275, 43)
        Me.chkFrameConditionMissing.Name = "chkFrameConditionMissing"
        Me.chkFrameConditionMissing.Size = New System.Drawing.Size(60, 17)
        Me.chkFrameConditionMissing.TabIndex = 5
        Me.chkFrameConditionMissing.Tag = "Frame_Condition_Missing"
        Me.chkFrameConditionMissing.Text = "Missing"
        Me.chkFrameConditionMissing.UseVisualStyleBackColor = True
        '
        'chkFrameConditionCoated
        '
        Me.chkFrameConditionCoated.AutoSize = True
        Me.chkFrameConditionCoated.Location = New System.Drawing.Point(275, 20)
        Me.chkFrameConditionCoated.Name = "chkFrameConditionCoated"
        Me.chkFrameConditionCoated.Size = New System.Drawing.Size(61, 17)
        Me.chkFrameConditionCoated.TabIndex = 4
        Me.chkFrameConditionCoated.Tag = "Frame_Condition_Coated"
        Me.chkFrameConditionCoated.Text = "Coated"
        Me.chkFrameConditionCoated.UseVisualStyleBackColor = True
        '
        'chkFrameConditionCorroded
        '
        Me.chkFrameConditionCorroded.AutoSize = True
        Me.chkFrameConditionCorroded.Location = New System.Drawing.Point(20, 43)
        Me.chkFrameConditionCorroded.Name = "chkFrameConditionCorroded"
        Me.chkFrameConditionCorroded.Size = New System.Drawing.Size(133, 17)
        Me.chkFrameConditionCorroded.TabIndex = 1
        Me.chkFrameConditionCorroded.Tag = "Frame_Condition_Corroded"
        Me.chkFrameConditionCorroded.Text = "Corroded/Pitted/Worn"
        Me.chkFrameConditionCorroded.UseVisualStyleBackColor = True
        '
        'chkFrameConditionBroken
        '
        Me.chkFrameConditionBroken.AutoSize = True
        Me.chkFrameConditionBroken.Location = New System.Drawing.Point(164, 43)
        Me.chkFrameConditionBroken.Name = "chkFrameConditionBroken"
        Me.chkFrameConditionBroken.Size = New System.Drawing.Size(59, 17)
        Me.chkFrameConditionBroken.TabIndex = 3
        Me.chkFrameConditionBroken.Tag = "Frame_Condition_Broken"
        Me.chkFrameConditionBroken.Text = "Broken"
        Me.chkFrameConditionBroken.UseVisualStyleBackColor = True
        '
        'chkFrameConditionCracked
        '
        Me.chkFrameConditionCracked.AutoSize = True
        Me.chkFrameConditionCracked.Location = New System.Drawing.Point(164, 20)
        Me.chkFrameConditionCracked.Name = "chkFrameConditionCracked"
        Me.chkFrameConditionCracked.Size = New System.Drawing.Size(65, 17)
        Me.chkFrameConditionCracked.TabIndex = 2
        Me.chkFrameConditionCracked.Tag = "Frame_Condition_Cracked"
        Me.chkFrameConditionCracked.Text = "Cracked"
        Me.chkFrameConditionCracked.UseVisualStyleBackColor = True
        '
        'chkFrameConditionSound
        '
        Me.chkFrameConditionSound.AutoSize = True
        Me.chkFrameConditionSound.Location = New System.Drawing.Point(20, 20)
        Me.chkFrameConditionSound.Name = "chkFrameConditionSound"
        Me.chkFrameConditionSound.Size = New System.Drawing.Size(56, 17)
        Me.chkFrameConditionSound.TabIndex = 0
        Me.chkFrameConditionSound.Tag = "Frame_Condition_Sound"
        Me.chkFrameConditionSound.Text = "Sound"
        Me.chkFrameConditionSound.UseVisualStyleBackColor = True
        '
        'fraFrameBearingSurface
        '
        Me.fraFrameBearingSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFrameBearingSurface.Controls.Add(Me.txtFrameBearingSurfaceDepth)
        Me.fraFrameBearingSurface.Controls.Add(Me.lblFrameBearingSurfaceDepth)
        Me.fraFrameBearingSurface.Controls.Add(Me.txtFrameBearingSurfaceWidth)
        Me.fraFrameBearingSurface.Controls.Add(Me.lblFrameBearingSurfaceWidth)
        Me.fraFrameBearingSurface.Location = New System.Drawing.Point(3, 151)
        Me.fraFrameBearingSurface.Name = "fraFrameBearingSurface"
        Me.fraFrameBearingSurface.Size = New System.Drawing.Size(380, 52)
        Me.fraFrameBearingSurface.TabIndex = 2
        Me.fraFrameBearingSurface.TabStop = False
        Me.fraFrameBearingSurface.Text = "Frame Bearing Surface"
        '
        'txtFrameBearingSurfaceDepth
        '
        Me.txtFrameBearingSurfaceDepth.Location = New System.Drawing.Point(78, 20)
        Me.txtFrameBearingSurfaceDepth.MaxLength = 6
        Me.txtFrameBearingSurfaceDepth.Name = "txtFrameBearingSurfaceDepth"
        Me.txtFrameBearingSurfaceDepth.Size = New System.Drawing.Size(114, 21)
        Me.txtFrameBearingSurfaceDepth.TabIndex = 0
        Me.txtFrameBearingSurfaceDepth.Tag = "Frame_Bearing_Surface_Depth"
        '
        'lblFrameBearingSurfaceDepth
        '
        Me.lblFrameBearingSurfaceDepth.AutoSize = True
        Me.lblFrameBearingSurfaceDepth.Location = New System.Drawing.Point(32, 23)
        Me.lblFrameBearingSurfaceDepth.Name = "lblFrameBearingSurfaceDepth"
        Me.lblFrameBearingSurfaceDepth.Size = New System.Drawing.Size(40, 13)
        Me.lblFrameBearingSurfaceDepth.TabIndex = 13
        Me.lblFrameBearingSurfaceDepth.Tag = "Frame_Bearing_Surface_Depth"
        Me.lblFrameBearingSurfaceDepth.Text = "Depth:"
        '
        'txtFrameBearingSurfaceWidth
        '
        Me.txtFrameBearingSurfaceWidth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFrameBearingSurfaceWidth.Location = New System.Drawing.Point(260, 20)
        Me.txtFrameBearingSurfaceWidth.MaxLength = 6
        Me.txtFrameBearingSurfaceWidth.Name = "txtFrameBearingSurfaceWidth"
        Me.txtFrameBearingSurfaceWidth.Size = New System.Drawing.Size(114, 21)
        Me.txtFrameBearingSurfaceWidth.TabIndex = 1
        Me.txtFrameBearingSurfaceWidth.Tag = "Frame_Bearing_Surface_Width"
        '
        'lblFrameBearingSurfaceWidth
        '
        Me.lblFrameBearingSurfaceWidth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFrameBearingSurfaceWidth.AutoSize = True
        Me.lblFrameBearingSurfaceWidth.Location = New System.Drawing.Point(215, 23)
        Me.lblFrameBearingSurfaceWidth.Name = "lblFrameBearingSurfaceWidth"
        Me.lblFrameBearingSurfaceWidth.Size = New System.Drawing.Size(39, 13)
        Me.lblFrameBearingSurfaceWidth.TabIndex = 14
        Me.lblFrameBearingSurfaceWidth.Tag = "Frame_Bearing_Surface_Width"
        Me.lblFrameBearingSurfaceWidth.Text = "Width:"
        '
        'lblFrameMaterial
        '
        Me.lblFrameMaterial.AutoSize = True
        Me.lblFrameMaterial.Location = New System.Drawing.Point(104, 296)
        Me.lblFrameMaterial.Name = "lblFrameMaterial"
        Me.lblFrameMaterial.Size = New System.Drawing.Size(82, 13)
        Me.lblFrameMaterial.TabIndex = 30
        Me.lblFrameMaterial.Tag = "Frame_Material"
        Me.lblFrameMaterial.Text = "Frame Material:"
        '
        'cboRingType
        '
        Me.cboRingType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboRingType.DisplayMember = "Value"
        Me.cboRingType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRingType.FormattingEnabled = True
        Me.cboRingType.Items.AddRange(New Object() {"", "Solid", "Adjustable", "None"})
        Me.cboRingType.Location = New System.Drawing.Point(192, 454)
        Me.cboRingType.MaxDropDownItems = 25
        Me.cboRingType.Name = "cboRingType"
        Me.cboRingType.SelectedRow = Nothing
        Me.cboRingType.Size = New System.Drawing.Size(185, 21)
        Me.cboRingType.TabIndex = 10
        Me.cboRingType.Table = Nothing
        Me.cboRingType.Tag = "Adjustment_Ring_Type"
        '
        'cboFrameSealInflow
        '
        Me.cboFrameSealInflow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFrameSealInflow.DisplayMember = "Value"
        Me.cboFrameSealInflow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFrameSealInflow.FormattingEnabled = True
        Me.cboFrameSealInflow.Items.AddRange(New Object() {"", "None", "Infil Stained", "Infil Weeper", "Infil Dripper", "Infil Runner", "Infil Gusher"})
        Me.cboFrameSealInflow.Location = New System.Drawing.Point(192, 320)
        Me.cboFrameSealInflow.MaxDropDownItems = 25
        Me.cboFrameSealInflow.Name = "cboFrameSealInflow"
        Me.cboFrameSealInflow.SelectedRow = Nothing
        Me.cboFrameSealInflow.Size = New System.Drawing.Size(185, 21)
        Me.cboFrameSealInflow.TabIndex = 7
        Me.cboFrameSealInflow.Table = Nothing
        Me.cboFrameSealInflow.Tag = "Frame_Seal_Inflow"
        '
        'cboFrameMaterial
        '
        Me.cboFrameMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFrameMaterial.DisplayMember = "Value"
        Me.cboFrameMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFrameMaterial.FormattingEnabled = True
        Me.cboFrameMaterial.Items.AddRange(New Object() {"", "Cast Iron", "Concrete (non-reinforced)", "Concrete (reinforced)", "Ductile Iron", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polyvinyl Chloride", "Steel", "Other"})
        Me.cboFrameMaterial.Location = New System.Drawing.Point(192, 293)
        Me.cboFrameMaterial.MaxDropDownItems = 25
        Me.cboFrameMaterial.Name = "cboFrameMaterial"
        Me.cboFrameMaterial.SelectedRow = Nothing
        Me.cboFrameMaterial.Size = New System.Drawing.Size(185, 21)
        Me.cboFrameMaterial.TabIndex = 6
        Me.cboFrameMaterial.Table = Nothing
        Me.cboFrameMaterial.Tag = "Frame_Material"
        '
        'tbpChimneyCone
        '
        Me.tbpChimneyCone.Controls.Add(Me.fraCone)
        Me.tbpChimneyCone.Controls.Add(Me.fraChimney)
        Me.tbpChimneyCone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbpChimneyCone.Location = New System.Drawing.Point(4, 40)
        Me.tbpChimneyCone.Name = "tbpChimneyCone"
        Me.tbpChimneyCone.Size = New System.Drawing.Size(388, 571)
        Me.tbpChimneyCone.TabIndex = 6
        Me.tbpChimneyCone.Text = "Chimney | Cone"
        Me.tbpChimneyCone.UseVisualStyleBackColor = True
        '
        'fraCone
        '
        Me.fraCone.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCone.Controls.Add(Me.txtConeDepth)
        Me.fraCone.Controls.Add(Me.lblConeType)
        Me.fraCone.Controls.Add(Me.cboConeMaterial)
        Me.fraCone.Controls.Add(Me.cboConeType)
        Me.fraCone.Controls.Add(Me.lblConeMaterial)
        Me.fraCone.Controls.Add(Me.lblExteriorConeCoating)
        Me.fraCone.Controls.Add(Me.lblConeDepth)
        Me.fraCone.Controls.Add(Me.cboExteriorConeCoating)
        Me.fraCone.Controls.Add(Me.cboInteriorConeCoating)
        Me.fraCone.Controls.Add(Me.lblInteriorConeCoating)
        Me.fraCone.Location = New System.Drawing.Point(3, 222)
        Me.fraCone.Name = "fraCone"
        Me.fraCone.Size = New System.Drawing.Size(380, 160)
        Me.fraCone.TabIndex = 1
        Me.fraCone.TabStop = False
        Me.fraCone.Text = "Cone"
        '
        'txtConeDepth
        '
        Me.txtConeDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtConeDepth.Location = New System.Drawing.Point(205, 20)
        Me.txtConeDepth.MaxLength = 6
        Me.txtConeDepth.Name = "txtConeDepth"
        Me.txtConeDepth.Size = New System.Drawing.Size(169, 21)
        Me.txtConeDepth.TabIndex = 0
        Me.txtConeDepth.Tag = "Cone_Depth"
        '
        'lblConeType
        '
        Me.lblConeType.AutoSize = True
        Me.lblConeType.Location = New System.Drawing.Point(136, 50)
        Me.lblConeType.Name = "lblConeType"
        Me.lblConeType.Size = New System.Drawing.Size(63, 13)
        Me.lblConeType.TabIndex = 77
        Me.lblConeType.Tag = "Cone_Type"
        Me.lblConeType.Text = "Cone Type:"
        '
        'cboConeMaterial
        '
        Me.cboConeMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboConeMaterial.DisplayMember = "Value"
        Me.cboConeMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboConeMaterial.FormattingEnabled = True
        Me.cboConeMaterial.Items.AddRange(New Object() {"", "Asbestos Cement", "Brick", "Corrugated Metal", "Concrete (non-reinforced)", "Concrete (reinforced)", "Clay Tile", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polypropylene", "Polyvinyl Chloride", "Vitrified Clay ", "Other"})
        Me.cboConeMaterial.Location = New System.Drawing.Point(205, 74)
        Me.cboConeMaterial.MaxDropDownItems = 25
        Me.cboConeMaterial.Name = "cboConeMaterial"
        Me.cboConeMaterial.SelectedRow = Nothing
        Me.cboConeMaterial.Size = New System.Drawing.Size(169, 21)
        Me.cboConeMaterial.TabIndex = 2
    End Sub

End Class
