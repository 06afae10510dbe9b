Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    'Designer procedure for editing with the Windows Forms Designer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MACPHeader))
        '
        'cboStepMaterial
        '
        Me.cboStepMaterial.Location = New System.Drawing.Point(155, 209)
        Me.cboStepMaterial.MaxDropDownItems = 25
        Me.cboStepMaterial.Name = "cboStepMaterial"
        Me.cboStepMaterial.SelectedRow = Nothing
        Me.cboStepMaterial.Size = New System.Drawing.Size(219, 21)
        Me.cboStepMaterial.TabIndex = 7
        Me.cboStepMaterial.Table = Nothing
        Me.cboStepMaterial.Tag = "Step_Material"
        '
        'txtWallWidth
        '
        Me.txtWallWidth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    , System.Windows.Forms.AnchorStyles)
        Me.txtWallWidth.Location = New System.Drawing.Point(155, 74)
        Me.txtWallWidth.MaxLength = 6
        Me.txtWallWidth.Name = "txtWallWidth"
        Me.txtWallWidth.Size = New System.Drawing.Size(219, 21)
        Me.txtWallWidth.TabIndex = 2
        Me.txtWallWidth.Tag = "Wall_BySize"
        '
        'lblWallWidth
        '
        Me.lblWallWidth.AutoSize = True
        Me.lblWallWidth.Location = New System.Drawing.Point(87, 77)
        Me.lblWallWidth.Name = "lblWallWidth"
        Me.lblWallWidth.Size = New System.Drawing.Size(62, 13)
        Me.lblWallWidth.TabIndex = 123
        Me.lblWallWidth.Tag = "Wall_BySize"
        Me.lblWallWidth.Text = "Wall Width:"
        '
        'txtWallDiameter
        '
        Me.txtWallDiameter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    , System.Windows.Forms.AnchorStyles)
        Me.txtWallDiameter.Location = New System.Drawing.Point(155, 47)
        Me.txtWallDiameter.MaxLength = 6
        Me.txtWallDiameter.Name = "txtWallDiameter"
        Me.txtWallDiameter.Size = New System.Drawing.Size(219, 21)
        Me.txtWallDiameter.TabIndex = 1
        Me.txtWallDiameter.Tag = "Wall_Diam"
        '
        'lblWallDiameter
        '
        Me.lblWallDiameter.AutoSize = True
        Me.lblWallDiameter.Location = New System.Drawing.Point(72, 50)
        Me.lblWallDiameter.Name = "lblWallDiameter"
        Me.lblWallDiameter.Size = New System.Drawing.Size(77, 13)
        Me.lblWallDiameter.TabIndex = 122
        Me.lblWallDiameter.Tag = "Wall_Diam"
        Me.lblWallDiameter.Text = "Wall Diameter:"
        '
        'lblExteriorWallCoating
        '
        Me.lblExteriorWallCoating.AutoSize = True
        Me.lblExteriorWallCoating.Location = New System.Drawing.Point(10, 158)
        Me.lblExteriorWallCoating.Name = "lblExteriorWallCoating"
        Me.lblExteriorWallCoating.Size = New System.Drawing.Size(139, 13)
        Me.lblExteriorWallCoating.TabIndex = 121
        Me.lblExteriorWallCoating.Tag = "Wall_Lining_Exterior"
        Me.lblExteriorWallCoating.Text = "Exterior Wall Coating/Liner:"
        '
        'cboExteriorWallCoating
        '
        Me.cboExteriorWallCoating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    , System.Windows.Forms.AnchorStyles)
        Me.cboExteriorWallCoating.DisplayMember = "Value"
        Me.cboExteriorWallCoating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboExteriorWallCoating.FormattingEnabled = True
        Me.cboExteriorWallCoating.Items.AddRange(New Object() {"", "None - No Coating", "Cementitious", "Epoxy", "Polymer", "Plastic", "Rubber", "Cured in Place", "Fiberglass", "Bitumastic", "Other"})
        Me.cboExteriorWallCoating.Location = New System.Drawing.Point(155, 155)
        Me.cboExteriorWallCoating.MaxDropDownItems = 25
        Me.cboExteriorWallCoating.Name = "cboExteriorWallCoating"
        Me.cboExteriorWallCoating.SelectedRow = Nothing
        Me.cboExteriorWallCoating.Size = New System.Drawing.Size(219, 21)
        Me.cboExteriorWallCoating.TabIndex = 5
        Me.cboExteriorWallCoating.Table = Nothing
        Me.cboExteriorWallCoating.Tag = "Wall_Lining_Exterior"
        '
        'lblInteriorWallCoating
        '
        Me.lblInteriorWallCoating.AutoSize = True
        Me.lblInteriorWallCoating.Location = New System.Drawing.Point(12, 131)
        Me.lblInteriorWallCoating.Name = "lblInteriorWallCoating"
        Me.lblInteriorWallCoating.Size = New System.Drawing.Size(137, 13)
        Me.lblInteriorWallCoating.TabIndex = 120
        Me.lblInteriorWallCoating.Tag = "Wall_Lining_Interior"
        Me.lblInteriorWallCoating.Text = "Interior Wall Coating/Liner:"
        '
        'cboInteriorWallCoating
        '
        Me.cboInteriorWallCoating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    , System.Windows.Forms.AnchorStyles)
        Me.cboInteriorWallCoating.DisplayMember = "Value"
        Me.cboInteriorWallCoating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInteriorWallCoating.FormattingEnabled = True
        Me.cboInteriorWallCoating.Items.AddRange(New Object() {"", "None - No Coating", "Cementitious", "Epoxy", "Polymer", "Plastic", "Rubber", "Cured in Place", "Fiberglass", "Bitumastic", "Other"})
        Me.cboInteriorWallCoating.Location = New System.Drawing.Point(155, 128)
        Me.cboInteriorWallCoating.MaxDropDownItems = 25
        Me.cboInteriorWallCoating.Name = "cboInteriorWallCoating"
        Me.cboInteriorWallCoating.SelectedRow = Nothing
        Me.cboInteriorWallCoating.Size = New System.Drawing.Size(219, 21)
        Me.cboInteriorWallCoating.TabIndex = 4
        Me.cboInteriorWallCoating.Table = Nothing
        Me.cboInteriorWallCoating.Tag = "Wall_Lining_Interior"
        '
        'txtWallDepth
        '
        Me.txtWallDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    , System.Windows.Forms.AnchorStyles)
        Me.txtWallDepth.Location = New System.Drawing.Point(155, 20)
        Me.txtWallDepth.MaxLength = 6
        Me.txtWallDepth.Name = "txtWallDepth"
        Me.txtWallDepth.Size = New System.Drawing.Size(219, 21)
        Me.txtWallDepth.TabIndex = 0
        Me.txtWallDepth.Tag = "Wall_Depth"
        '
        'lblWallDepth
        '
        Me.lblWallDepth.AutoSize = True
        Me.lblWallDepth.Location = New System.Drawing.Point(86, 23)
        Me.lblWallDepth.Name = "lblWallDepth"
        Me.lblWallDepth.Size = New System.Drawing.Size(63, 13)
        Me.lblWallDepth.TabIndex = 119
        Me.lblWallDepth.Tag = "Wall_Depth"
        Me.lblWallDepth.Text = "Wall Depth:"
        '
        'lblWallMaterial
        '
        Me.lblWallMaterial.AutoSize = True
        Me.lblWallMaterial.Location = New System.Drawing.Point(77, 104)
        Me.lblWallMaterial.Name = "lblWallMaterial"
        Me.lblWallMaterial.Size = New System.Drawing.Size(72, 13)
        Me.lblWallMaterial.TabIndex = 118
        Me.lblWallMaterial.Tag = "Wall_Material"
        Me.lblWallMaterial.Text = "Wall Material:"
        '
        'cboWallMaterial
        '
        Me.cboWallMaterial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    , System.Windows.Forms.AnchorStyles)
        Me.cboWallMaterial.DisplayMember = "Value"
        Me.cboWallMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWallMaterial.FormattingEnabled = True
        Me.cboWallMaterial.Items.AddRange(New Object() {"", "Asbestos Cement", "Brick", "Corrugated Metal", "Concrete (non-reinforced)", "Concrete (reinforced)", "Clay Tile", "Fiberglass Reinforced", "Not Known", "Plastic/Steel Composite", "Polyethylene", "Polypropylene", "Polyvinyl Chloride", "Vitrified Clay ", "Other"})
        Me.cboWallMaterial.Location = New System.Drawing.Point(155, 101)
        Me.cboWallMaterial.MaxDropDownItems = 25
        Me.cboWallMaterial.Name = "cboWallMaterial"
        Me.cboWallMaterial.SelectedRow = Nothing
        Me.cboWallMaterial.Size = New System.Drawing.Size(219, 21)
        Me.cboWallMaterial.TabIndex = 3
        Me.cboWallMaterial.Table = Nothing
        Me.cboWallMaterial.Tag = "Wall_Material"
        '
        'tbpCustom
        '
        Me.tbpCustom.Location = New System.Drawing.Point(4, 40)
        Me.tbpCustom.Name = "tbpCustom"
        Me.tbpCustom.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpCustom.Size = New System.Drawing.Size(388, 571)
        Me.tbpCustom.TabIndex = 12
        Me.tbpCustom.Text = "Custom"
        Me.tbpCustom.UseVisualStyleBackColor = True
        '
        'imlGPS
        '
        Me.imlGPS.ImageStream = CType(resources.GetObject("imlGPS.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlGPS.TransparentColor = System.Drawing.Color.Transparent
        Me.imlGPS.Images.SetKeyName(0, "GPS.ico")
        Me.imlGPS.Images.SetKeyName(1, "gear16_a.ico")
        '
        'MACPHeader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(396, 2)
        Me.Name = "MACPHeader"
        Me.Size = New System.Drawing.Size(396, 615)
        Me.tabHeader.ResumeLayout(False)
        Me.tbpGeneralAsset.ResumeLayout(False)
        Me.tbpGeneralAsset.PerformLayout()
        Me.fraGPSInfo.ResumeLayout(False)
        Me.fraGPSInfo.PerformLayout()
        Me.tspGPS.ResumeLayout(False)
        Me.tspGPS.PerformLayout()
        Me.tbpProjectInfo.ResumeLayout(False)
        Me.tbpProjectInfo.PerformLayout()
        Me.tbpGeneralInspection.ResumeLayout(False)
        Me.tbpGeneralInspection.PerformLayout()
        Me.fraSurfaceType.ResumeLayout(False)
        Me.fraSurfaceType.PerformLayout()
        Me.tbpCover.ResumeLayout(False)
        Me.tbpCover.PerformLayout()
        Me.fraCoverBearingSurface.ResumeLayout(False)
        Me.fraCoverBearingSurface.PerformLayout()
        Me.fraCoverGeometry.ResumeLayout(False)
        Me.fraCoverGeometry.PerformLayout()
        Me.fraHoles.ResumeLayout(False)
        Me.fraHoles.PerformLayout()
        Me.fraCoverCondition.ResumeLayout(False)
        Me.fraCoverCondition.PerformLayout()
        Me.fraCoverTypes.ResumeLayout(False)
        Me.fraCoverTypes.PerformLayout()
        Me.tbpInsert.ResumeLayout(False)
        Me.tbpInsert.PerformLayout()
        Me.fraInsertCondition.ResumeLayout(False)
        Me.fraInsertCondition.PerformLayout()
        Me.tbpFrameRing.ResumeLayout(False)
        Me.tbpFrameRing.PerformLayout()
        Me.fraRingCondition.ResumeLayout(False)
        Me.fraRingCondition.PerformLayout()
        Me.fraFrameSealCondition.ResumeLayout(False)
        Me.fraFrameSealCondition.PerformLayout()
        Me.fraFrameCondition.ResumeLayout(False)
        Me.fraFrameCondition.PerformLayout()
        Me.fraFrameBearingSurface.ResumeLayout(False)
        Me.fraFrameBearingSurface.PerformLayout()
        Me.tbpChimneyCone.ResumeLayout(False)
        Me.fraCone.ResumeLayout(False)
        Me.fraCone.PerformLayout()
        Me.fraChimney.ResumeLayout(False)
        Me.fraChimney.PerformLayout()
        Me.tbpWallBenchChannel.ResumeLayout(False)
        Me.fraChannel.ResumeLayout(False)
        Me.fraChannel.PerformLayout()
        Me.fraBench.ResumeLayout(False)
        Me.fraBench.PerformLayout()
        Me.fraWall.ResumeLayout(False)
        Me.fraWall.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
