' Keeps the manhole header's inspection controls consistent with each other and copies each user
' edit into the field dictionary mdictFields. The check box, text box and date handlers each do
' three things: they write the control's value to the mdictFields entry whose key is the control's
' Tag, set mbolModified and raise HeaderChangedEvent. The check box handler also runs
' ValidateCheckboxes. That method works out the Enabled and Checked states of the cover, cover
' type, insert, ring, frame and frame seal groups, and empties inputs that no longer apply.
' Validation is skipped while [ReadOnly] or mbolFillingData is True. Key handlers move focus on
' Enter, clear dates on backspace and limit which characters the GPS boxes accept.
Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

#Region " Methods - Private "

    ''' <summary>
    ''' Works out each condition check box's Enabled state from the current Checked states, then
    ''' unchecks boxes that conflict, one group after another. Setting Checked to False on a box
    ''' that was checked raises its CheckedChanged event, so CheckBox_CheckedChanged runs this
    ''' method again before the current pass finishes. The rules are therefore applied again after
    ''' every change they make. An exception anywhere is discarded, and any groups that come after
    ''' it keep their old state.
    ''' </summary>
    Private Sub ValidateCheckboxes()
        Try
            ' Both flags must be False. If either is set, no Enabled or Checked state is changed,
            ' so states set during filling or in read-only mode stay as they are.
            If Not [ReadOnly] And Not mbolFillingData Then
                ' Cover condition rules: Sound rules out every defect, Missing rules out every
                ' other box, and Broken and Cracked rule out each other. Enabled is worked out
                ' from the Checked states as they stand before any unchecking below.
                Me.chkCC_BoltsMissing.Enabled = Not Me.chkCC_Sound.Checked And Not Me.chkCC_Missing.Checked
                Me.chkCC_Broken.Enabled = Not Me.chkCC_Sound.Checked And Not Me.chkCC_Cracked.Checked And Not Me.chkCC_Missing.Checked
                Me.chkCC_Corroded.Enabled = Not Me.chkCC_Sound.Checked And Not Me.chkCC_Missing.Checked
                Me.chkCC_Cracked.Enabled = Not Me.chkCC_Sound.Checked And Not Me.chkCC_Broken.Checked And Not Me.chkCC_Missing.Checked
                ' Missing is enabled only when no other cover box, Sound included, is checked. For
                ' example, with Corroded checked, Missing stays greyed out until Corroded is
                ' cleared.
                Me.chkCC_Missing.Enabled = Not Me.chkCC_Sound.Checked And Not Me.chkCC_BoltsMissing.Checked And Not Me.chkCC_Broken.Checked And Not Me.chkCC_Corroded.Checked And Not Me.chkCC_Cracked.Checked And Not Me.chkCC_RestraintDefective.Checked And Not Me.chkCC_RestraintMissing.Checked
                Me.chkCC_RestraintDefective.Enabled = Not Me.chkCC_Sound.Checked And Not Me.chkCC_Missing.Checked
                Me.chkCC_RestraintMissing.Enabled = Not Me.chkCC_Sound.Checked And Not Me.chkCC_Missing.Checked
                ' Sound is enabled only when all seven other cover boxes, Missing included, are
                ' unchecked.
                Me.chkCC_Sound.Enabled = Not Me.chkCC_BoltsMissing.Checked And Not Me.chkCC_Broken.Checked And Not Me.chkCC_Corroded.Checked And Not Me.chkCC_Cracked.Checked And Not Me.chkCC_Missing.Checked And Not Me.chkCC_RestraintDefective.Checked And Not Me.chkCC_RestraintMissing.Checked

                ' Broken takes precedence over Cracked. If both arrive checked, Cracked is cleared
                ' and locked, and Broken stays available to be unchecked.
                If Me.chkCC_Broken.Checked Then
                    Me.chkCC_Broken.Enabled = True
                    Me.chkCC_Cracked.Enabled = False
                    Me.chkCC_Cracked.Checked = False
                End If

                ' Missing clears every other cover condition, Sound included. Each of these
                ' assignments re-enters validation through CheckedChanged and stores "False" for
                ' that field.
                If Me.chkCC_Missing.Checked Then
                    Me.chkCC_BoltsMissing.Checked = False
                    Me.chkCC_Broken.Checked = False
                    Me.chkCC_Corroded.Checked = False
                    Me.chkCC_Cracked.Checked = False
                    Me.chkCC_RestraintDefective.Checked = False
                    Me.chkCC_RestraintMissing.Checked = False
                    Me.chkCC_Sound.Checked = False
                End If

                ' Clears Sound when any defect or Missing is checked. Example: Sound and Corroded
                ' both checked leaves Corroded checked and Sound False.
                If Not (Not Me.chkCC_BoltsMissing.Checked And Not Me.chkCC_Broken.Checked And Not Me.chkCC_Corroded.Checked And Not Me.chkCC_Cracked.Checked And Not Me.chkCC_Missing.Checked And Not Me.chkCC_RestraintDefective.Checked And Not Me.chkCC_RestraintMissing.Checked) Then
                    Me.chkCC_Sound.Checked = False
                End If
                If Not (Not Me.chkCC_BoltsMissing.Checked And Not Me.chkCC_Broken.Checked And Not Me.chkCC_Corroded.Checked And Not Me.chkCC_Cracked.Checked And Not Me.chkCC_Sound.Checked And Not Me.chkCC_RestraintDefective.Checked And Not Me.chkCC_RestraintMissing.Checked) Then
                    Me.chkCC_Missing.Checked = False
                End If
                ' Fallback: if the rules above left every cover box disabled, Sound is enabled
                ' again so the group never becomes fully locked.
                If (Not (Me.chkCC_Sound.Enabled Or Me.chkCC_Missing.Enabled Or Me.chkCC_Cracked.Enabled Or Me.chkCC_Corroded.Enabled Or Me.chkCC_Broken.Enabled Or Me.chkCC_BoltsMissing.Enabled Or Me.chkCC_RestraintDefective.Enabled Or Me.chkCC_RestraintMissing.Enabled)) Then Me.chkCC_Sound.Enabled = True

                ' Label font refresh. If the label already has this control's font, assigning it
                ' again would not count as a change, so FireEvent is called with the label and the
                ' name OnFontChanged. Otherwise the assignment itself is the change. Either way
                ' the label goes through a font change after the Enabled states above are set. The
                ' same pattern repeats for every label below.
                If Me.Font.Equals(Me.lblCoverShape.Font) Then
                    Me.FireEvent(Me.lblCoverShape, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverShape.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblCoverSize1.Font) Then
                    Me.FireEvent(Me.lblCoverSize1, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverSize1.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblCoverSize2.Font) Then
                    Me.FireEvent(Me.lblCoverSize2, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverSize2.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblCoverMaterial.Font) Then
                    Me.FireEvent(Me.lblCoverMaterial, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverMaterial.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblCoverBearingSurfaceDiameter.Font) Then
                    Me.FireEvent(Me.lblCoverBearingSurfaceDiameter, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverBearingSurfaceDiameter.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblCoverBearingSurfaceDiameterWidth.Font) Then
                    Me.FireEvent(Me.lblCoverBearingSurfaceDiameterWidth, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverBearingSurfaceDiameterWidth.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblCoverFit.Font) Then
                    Me.FireEvent(Me.lblCoverFit, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverFit.Font = Me.Font
                End If

                ' Solid and Vented rule out each other, and Vented takes precedence: if both are
                ' checked, Solid is locked and cleared.
                Me.chkCT_Solid.Enabled = Not Me.chkCT_Vented.Checked
                Me.chkCT_Vented.Enabled = Not Me.chkCT_Solid.Checked

                If Me.chkCT_Vented.Checked Then
                    Me.chkCT_Vented.Enabled = True
                    Me.chkCT_Solid.Enabled = False
                    Me.chkCT_Solid.Checked = False
                End If

                ' Fallback so that Solid stays selectable if both cover type boxes ended up
                ' disabled.
                If Not (Me.chkCT_Solid.Enabled Or Me.chkCT_Vented.Enabled) Then Me.chkCT_Solid.Enabled = True

                ' Hole inputs apply only when the cover is neither solid nor missing. Each test
                ' needs the box to be both Enabled and Checked, so a checked box that the rules
                ' have just disabled does not count. Example: with Solid checked and enabled, the
                ' hole diameter combo is disabled and its selection dropped.
                Me.cboHoleDiameter.Enabled = Not (Me.chkCT_Solid.Enabled And Me.chkCT_Solid.Checked) And Not (Me.chkCC_Missing.Enabled And Me.chkCC_Missing.Checked)
                If Not Me.cboHoleDiameter.Enabled Then Me.cboHoleDiameter.SelectedRow = Nothing
                If Me.Font.Equals(Me.lblHoleDiameter.Font) Then
                    Me.FireEvent(Me.lblHoleDiameter, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblHoleDiameter.Font = Me.Font
                End If

                ' Same rule as hole diameter. Emptying the hole count raises TextChanged, so
                ' TextBox_TextChanged stores an empty string for that field.
                Me.txtHoleNumber.Enabled = Not (Me.chkCT_Solid.Enabled And Me.chkCT_Solid.Checked) And Not (Me.chkCC_Missing.Enabled And Me.chkCC_Missing.Checked)
                If Not Me.txtHoleNumber.Enabled Then Me.txtHoleNumber.Text = ""
                If Me.Font.Equals(Me.lblHoleNumber.Font) Then
                    Me.FireEvent(Me.lblHoleNumber, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblHoleNumber.Font = Me.Font
                End If

                ' The insert type counts as NONE in any letter case, for example "None" or "none",
                ' because the combo text is compared after ToUpper.
                Dim bolNone As Boolean = (Me.cboInsertType.Text.ToUpper = "NONE")
                ' Each insert defect is enabled only when Sound is unchecked and the type is not
                ' NONE. Unlike the cover and frame groups, insert defects do not rule out each
                ' other.
                Me.chkInsertConditionCracked.Enabled = Not Me.chkInsertConditionSound.Checked And Not bolNone
                Me.chkInsertConditionInsertFell.Enabled = Not Me.chkInsertConditionSound.Checked And Not bolNone
                Me.chkInsertConditionLeaking.Enabled = Not Me.chkInsertConditionSound.Checked And Not bolNone
                Me.chkInsertConditionPoor.Enabled = Not Me.chkInsertConditionSound.Checked And Not bolNone
                Me.chkInsertConditionCorroded.Enabled = Not Me.chkInsertConditionSound.Checked And Not bolNone
                ' Sound needs all five defects unchecked and a type other than NONE.
                Me.chkInsertConditionSound.Enabled = Not Me.chkInsertConditionPoor.Checked And Not Me.chkInsertConditionLeaking.Checked And Not Me.chkInsertConditionInsertFell.Checked And Not Me.chkInsertConditionCracked.Checked And Not Me.chkInsertConditionCorroded.Checked And Not bolNone
                ' Sound is cleared when any defect is checked or when the type is NONE.
                If Not (Not Me.chkInsertConditionPoor.Checked And Not Me.chkInsertConditionLeaking.Checked And Not Me.chkInsertConditionInsertFell.Checked And Not Me.chkInsertConditionCracked.Checked And Not Me.chkInsertConditionCorroded.Checked And Not bolNone) Then Me.chkInsertConditionSound.Checked = False
                ' Fallback that enables Sound only when the type is not NONE. With NONE, the whole
                ' insert group stays disabled.
                If Not (Me.chkInsertConditionCracked.Enabled Or Me.chkInsertConditionInsertFell.Enabled Or Me.chkInsertConditionLeaking.Enabled Or Me.chkInsertConditionPoor.Enabled Or Me.chkInsertConditionSound.Enabled Or Me.chkInsertConditionCorroded.Enabled) Then Me.chkInsertConditionSound.Enabled = Not bolNone

                ' Same NONE test for the ring type. With NONE, the ring material combo, the height
                ' box and every ring condition are disabled.
                Dim bolNoneRing As Boolean = (Me.cboRingType.Text.ToUpper = "NONE")
                Me.cboAdjustmentRingMaterial.Enabled = Not bolNoneRing
                Me.txtRingAdjustmentHeight.Enabled = Not bolNoneRing
                ' Ring conditions follow the cover pattern but have no Missing box: Sound rules
                ' out all defects, and Broken and Cracked rule out each other.
                Me.chkRingConditionBroken.Enabled = Not Me.chkRingConditionSound.Checked And Not Me.chkRingConditionCracked.Checked And Not bolNoneRing
                Me.chkRingConditionCorroded.Enabled = Not Me.chkRingConditionSound.Checked And Not bolNoneRing
                Me.chkRingConditionCracked.Enabled = Not Me.chkRingConditionSound.Checked And Not Me.chkRingConditionBroken.Checked And Not bolNoneRing
                Me.chkRingConditionLeaking.Enabled = Not Me.chkRingConditionSound.Checked And Not bolNoneRing
                Me.chkRingConditionPoorInstallation.Enabled = Not Me.chkRingConditionSound.Checked And Not bolNoneRing
                Me.chkRingConditionSound.Enabled = Not Me.chkRingConditionBroken.Checked And Not Me.chkRingConditionCorroded.Checked And Not Me.chkRingConditionCracked.Checked And Not Me.chkRingConditionLeaking.Checked And Not Me.chkRingConditionPoorInstallation.Checked And Not bolNoneRing
                ' Broken takes precedence over Cracked. Broken stays enabled only when the ring
                ' type is not NONE.
                If Me.chkRingConditionBroken.Checked Then
                    Me.chkRingConditionBroken.Enabled = Not bolNoneRing
                    Me.chkRingConditionCracked.Enabled = False
                    Me.chkRingConditionCracked.Checked = False
                End If
                ' Sound is cleared when any ring defect is checked or the ring type is NONE.
                If Not (Not Me.chkRingConditionBroken.Checked And Not Me.chkRingConditionCorroded.Checked And Not Me.chkRingConditionCracked.Checked And Not Me.chkRingConditionLeaking.Checked And Not Me.chkRingConditionPoorInstallation.Checked And Not bolNoneRing) Then Me.chkRingConditionSound.Checked = False
                ' Fallback that enables Sound unless the ring type is NONE.
                If Not (Me.chkRingConditionBroken.Enabled Or Me.chkRingConditionCorroded.Enabled Or Me.chkRingConditionCracked.Enabled Or Me.chkRingConditionLeaking.Enabled Or Me.chkRingConditionPoorInstallation.Enabled Or Me.chkRingConditionSound.Enabled) Then Me.chkRingConditionSound.Enabled = Not bolNoneRing

                ' Unchecks each defect that Sound or NONE rules out, and also Broken when Cracked
                ' is checked, Cracked when Broken is. Broken had already cleared Cracked above, so
                ' when both were checked, Broken survives. Example: a pass with ring type NONE and
                ' Leaking and Corroded checked clears both.
                If Not (Not Me.chkRingConditionSound.Checked And Not Me.chkRingConditionCracked.Checked And Not bolNoneRing) Then Me.chkRingConditionBroken.Checked = False
                If Not (Not Me.chkRingConditionSound.Checked And Not bolNoneRing) Then Me.chkRingConditionCorroded.Checked = False
                If Not (Not Me.chkRingConditionSound.Checked And Not Me.chkRingConditionBroken.Checked And Not bolNoneRing) Then Me.chkRingConditionCracked.Checked = False
                If Not (Not Me.chkRingConditionSound.Checked And Not bolNoneRing) Then Me.chkRingConditionLeaking.Checked = False
                If Not (Not Me.chkRingConditionSound.Checked And Not bolNoneRing) Then Me.chkRingConditionPoorInstallation.Checked = False
                ' NONE also resets the ring material combo to no selection (index -1) and empties
                ' the adjustment height.
                If bolNoneRing Then
                    Me.cboAdjustmentRingMaterial.SelectedIndex = -1
                    Me.txtRingAdjustmentHeight.Text = ""
                End If
                If Me.Font.Equals(Me.lblRingAdjustmentHeight.Font) Then
                    Me.FireEvent(Me.lblRingAdjustmentHeight, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblRingAdjustmentHeight.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblRingMaterial.Font) Then
                    Me.FireEvent(Me.lblRingMaterial, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblRingMaterial.Font = Me.Font
                End If

                ' Frame rules: Sound and Missing each rule out every other box, and Broken and
                ' Cracked rule out each other. Example: with Coated checked, Sound and Missing are
                ' disabled, but Corroded stays available.
                Me.chkFrameConditionBroken.Enabled = Not Me.chkFrameConditionSound.Checked And Not Me.chkFrameConditionMissing.Checked And Not Me.chkFrameConditionCracked.Checked
                Me.chkFrameConditionCoated.Enabled = Not Me.chkFrameConditionSound.Checked And Not Me.chkFrameConditionMissing.Checked
                Me.chkFrameConditionCorroded.Enabled = Not Me.chkFrameConditionSound.Checked And Not Me.chkFrameConditionMissing.Checked
                Me.chkFrameConditionCracked.Enabled = Not Me.chkFrameConditionSound.Checked And Not Me.chkFrameConditionMissing.Checked And Not Me.chkFrameConditionBroken.Checked
                Me.chkFrameConditionMissing.Enabled = Not Me.chkFrameConditionBroken.Checked And Not Me.chkFrameConditionCoated.Checked And Not Me.chkFrameConditionCorroded.Checked And Not Me.chkFrameConditionCracked.Checked And Not Me.chkFrameConditionSound.Checked
                Me.chkFrameConditionSound.Enabled = Not Me.chkFrameConditionBroken.Checked And Not Me.chkFrameConditionCoated.Checked And Not Me.chkFrameConditionCorroded.Checked And Not Me.chkFrameConditionCracked.Checked And Not Me.chkFrameConditionMissing.Checked
                ' Missing takes precedence. It stays enabled while the four defects are locked and
                ' cleared. Sound is already disabled by the rule above and is unchecked a few
                ' steps below.
                If Me.chkFrameConditionMissing.Checked Then
                    Me.chkFrameConditionMissing.Enabled = True
                    Me.chkFrameConditionBroken.Enabled = False
                    Me.chkFrameConditionBroken.Checked = False
                    Me.chkFrameConditionCoated.Enabled = False
                    Me.chkFrameConditionCoated.Checked = False
                    Me.chkFrameConditionCorroded.Enabled = False
                    Me.chkFrameConditionCorroded.Checked = False
                    Me.chkFrameConditionCracked.Enabled = False
                    Me.chkFrameConditionCracked.Checked = False
                End If
                ' Broken takes precedence over Cracked, as in the cover and ring groups.
                If Me.chkFrameConditionBroken.Checked Then
                    Me.chkFrameConditionBroken.Enabled = True
                    Me.chkFrameConditionCracked.Enabled = False
                    Me.chkFrameConditionCracked.Checked = False
                End If
                ' Sound is cleared when any other frame box, Missing included, is checked.
                If Not (Not Me.chkFrameConditionBroken.Checked And Not Me.chkFrameConditionCoated.Checked And Not Me.chkFrameConditionCorroded.Checked And Not Me.chkFrameConditionCracked.Checked And Not Me.chkFrameConditionMissing.Checked) Then Me.chkFrameConditionSound.Checked = False
                If Not (Me.chkFrameConditionBroken.Enabled Or Me.chkFrameConditionCoated.Enabled Or Me.chkFrameConditionCorroded.Enabled Or Me.chkFrameConditionCracked.Enabled Or Me.chkFrameConditionMissing.Enabled Or Me.chkFrameConditionSound.Enabled) Then Me.chkFrameConditionSound.Enabled = True

                If Me.Font.Equals(Me.lblFrameMaterial.Font) Then
                    Me.FireEvent(Me.lblFrameMaterial, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblFrameMaterial.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblFrameBearingSurfaceDepth.Font) Then
                    Me.FireEvent(Me.lblFrameBearingSurfaceDepth, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblFrameBearingSurfaceDepth.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblFrameBearingSurfaceWidth.Font) Then
                    Me.FireEvent(Me.lblFrameBearingSurfaceWidth, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblFrameBearingSurfaceWidth.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblFrameClearOpeningDiameter.Font) Then
                    Me.FireEvent(Me.lblFrameClearOpeningDiameter, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblFrameClearOpeningDiameter.Font = Me.Font
                End If
                If Me.Font.Equals(Me.lblFrameOffsetDistance.Font) Then
                    Me.FireEvent(Me.lblFrameOffsetDistance, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblFrameOffsetDistance.Font = Me.Font
                End If
                ' Frame seal rules: Sound or Missing disables Cracked, Loose and Offset. Only
                ' Sound disables Missing, so Missing stays selectable while defects are checked,
                ' and checking it clears them.
                Me.chkFrameSealConditionCracked.Enabled = Not Me.chkFrameSealConditionSound.Checked And Not Me.chkFrameSealConditionMissing.Checked
                Me.chkFrameSealConditionLoose.Enabled = Not Me.chkFrameSealConditionSound.Checked And Not Me.chkFrameSealConditionMissing.Checked
                Me.chkFrameSealConditionOffset.Enabled = Not Me.chkFrameSealConditionSound.Checked And Not Me.chkFrameSealConditionMissing.Checked
                Me.chkFrameSealConditionMissing.Enabled = Not Me.chkFrameSealConditionSound.Checked
                Me.chkFrameSealConditionSound.Enabled = Not Me.chkFrameSealConditionCracked.Checked And Not Me.chkFrameSealConditionLoose.Checked And Not Me.chkFrameSealConditionOffset.Checked And Not Me.chkFrameSealConditionMissing.Checked
                ' Missing clears the three seal defects and Sound. Each of these assignments
                ' re-enters validation through CheckedChanged.
                If Me.chkFrameSealConditionMissing.Checked Then
                    Me.chkFrameSealConditionCracked.Checked = False
                    Me.chkFrameSealConditionLoose.Checked = False
                    Me.chkFrameSealConditionOffset.Checked = False
                    Me.chkFrameSealConditionSound.Checked = False
                End If
                ' Sound is cleared when any seal defect or Missing is checked.
                If Not (Not Me.chkFrameSealConditionCracked.Checked And Not Me.chkFrameSealConditionLoose.Checked And Not Me.chkFrameSealConditionOffset.Checked And Not Me.chkFrameSealConditionMissing.Checked) Then Me.chkFrameSealConditionSound.Checked = False
                If Not (Me.chkFrameSealConditionCracked.Enabled Or Me.chkFrameSealConditionLoose.Enabled Or Me.chkFrameSealConditionOffset.Enabled Or Me.chkFrameSealConditionMissing.Enabled Or Me.chkFrameSealConditionSound.Enabled) Then Me.chkFrameSealConditionSound.Enabled = True
                If Me.Font.Equals(Me.lblFrameSealInflow.Font) Then
                    Me.FireEvent(Me.lblFrameSealInflow, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblFrameSealInflow.Font = Me.Font
                End If

                'Bench
                Me.cboBenchPresent.Enabled = True
                If Not (Me.cboBenchPresent.Enabled Or Me.cboBenchMaterial.Enabled Or Me.cboBenchCoating.Enabled) Then Me.cboBenchPresent.Enabled = True
                If Me.Font.Equals(Me.lblBenchMaterial.Font) Then
                    Me.FireEvent(Me.lblBenchMaterial, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblBenchMaterial.Font = Me.Font
                End If

                ' The channel combos have no dependency rules and are enabled on every pass.
                Me.cboChannelInstalled.Enabled = True
                Me.cboChannelExposure.Enabled = True
                Me.cboChannelMaterial.Enabled = True
                Me.cboChannelType.Enabled = True
                If Not (Me.cboChannelInstalled.Enabled Or Me.cboChannelExposure.Enabled Or Me.cboChannelMaterial.Enabled Or Me.cboChannelType.Enabled) Then Me.cboChannelInstalled.Enabled = True

            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Events - Private "

    ''' <summary>
    ''' Shared handler for the check boxes. The list includes boxes that ValidateCheckboxes does not
    ''' govern, such as the ST_ boxes and Locking, Bolted or Gasketed. Those boxes still mark the
    ''' header modified, store their value and trigger a validation pass.
    ''' </summary>
    Private Sub CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCT_Locking.CheckedChanged, chkCT_InnerCover.CheckedChanged, chkCT_Bolted.CheckedChanged, chkCT_Gasketed.CheckedChanged, chkCT_Vented.CheckedChanged, chkCT_Solid.CheckedChanged, chkST_ZZ.CheckedChanged, chkST_GR.CheckedChanged, chkST_GD.CheckedChanged, chkST_CC.CheckedChanged, chkST_CO.CheckedChanged, chkST_AS.CheckedChanged, chkCC_Missing.CheckedChanged, chkCC_Corroded.CheckedChanged, chkCC_BoltsMissing.CheckedChanged, chkCC_Broken.CheckedChanged, chkCC_Cracked.CheckedChanged, chkCC_Sound.CheckedChanged, chkFrameSealConditionOffset.CheckedChanged, chkFrameSealConditionCracked.CheckedChanged, chkFrameSealConditionLoose.CheckedChanged, chkFrameSealConditionSound.CheckedChanged, chkFrameConditionMissing.CheckedChanged, chkFrameConditionCoated.CheckedChanged, chkFrameConditionCorroded.CheckedChanged, chkFrameConditionBroken.CheckedChanged, chkFrameConditionCracked.CheckedChanged, chkFrameConditionSound.CheckedChanged, chkRingConditionLeaking.CheckedChanged, chkRingConditionPoorInstallation.CheckedChanged, chkRingConditionCorroded.CheckedChanged, chkRingConditionBroken.CheckedChanged, chkRingConditionCracked.CheckedChanged, chkRingConditionSound.CheckedChanged, chkInsertConditionInsertFell.CheckedChanged, chkInsertConditionCracked.CheckedChanged, chkInsertConditionLeaking.CheckedChanged, chkInsertConditionPoor.CheckedChanged, chkInsertConditionSound.CheckedChanged, chkCC_RestraintMissing.CheckedChanged, chkCC_RestraintDefective.CheckedChanged, chkCT_HatchDouble.CheckedChanged, chkCT_HatchSingle.CheckedChanged, chkCT_Lamphole.CheckedChanged, chkInsertConditionCorroded.CheckedChanged, chkFrameSealConditionMissing.CheckedChanged
        Try
            ' Set on every CheckedChanged, whether the user or code changed the box. This includes
            ' boxes cleared by ValidateCheckboxes.
            Me.mbolModified = True
            If Not Me.mdictFields Is Nothing AndAlso Me.mdictFields.Count > 0 Then
                Try
                    ' The value is stored as CStr of the Boolean, "True" or "False". The inner Try
                    ' means a failed Tag lookup or cast still lets validation and the event run.
                    If Not Me.mdictFields(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString) Is Nothing Then Me.mdictFields(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString).Data = CStr(DirectCast(sender, System.Windows.Forms.CheckBox).Checked)
                Catch ex As Exception
                End Try
            End If
            ' Validation runs after the value is stored. If it then clears this box, its own
            ' CheckedChanged stores "False" over it.
            Me.ValidateCheckboxes()
            ' HeaderChangedEvent carries three empty strings here and in every other edit handler
            ' in this file.
            RaiseEvent HeaderChangedEvent("", "", "")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Textbox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrainageArea.GotFocus, txtSystemOwner.GotFocus, txtStreet.GotFocus, txtRimToInvert.GotFocus, txtManholeNumber.GotFocus, txtCity.GotFocus, txtGradeToInvert.GotFocus, txtRimToGrade.GotFocus, txtYearBuilt.GotFocus, txtYearRehabilitated.GotFocus, txtCategory.GotFocus, txtGPSCoordinateSystem.GotFocus, txtGPSZ.GotFocus, txtGPSY.GotFocus, txtGPSX.GotFocus, txtCertificateNumber.GotFocus, txtSurveyorName.GotFocus, txtTime.GotFocus, txtMediaNumber.GotFocus, txtCoverSize.GotFocus, txtCoverSizeWidth.GotFocus, txtHoleNumber.GotFocus, txtCoverBearingSurfaceDiameter.GotFocus, txtCoverBearingSurfaceDiameterWidth.GotFocus, txtFrameBearingSurfaceDepth.GotFocus, txtFrameBearingSurfaceWidth.GotFocus, txtFrameClearOpeningDiameter.GotFocus, txtFrameOffsetDistance.GotFocus, txtFrameDepth.GotFocus, txtRingAdjustmentHeight.GotFocus, txtConeDepth.GotFocus, txtStepNumber.GotFocus, txtWallWidth.GotFocus, txtWallDiameter.GotFocus, txtWallDepth.GotFocus, txtChimneyDepth.GotFocus, txtChimneyClearOpeningDiameter.GotFocus, txtPressureValue.GotFocus
        Try
            ' Selecting the whole text on focus lets typing replace the old value. The type test
            ' needs an exact match, so a TextBox subclass not named here gets no selection.
            If sender.GetType.Equals(GetType(System.Windows.Forms.TextBox)) Or sender.GetType.Equals(GetType(LabeledTextBox)) Or sender.GetType.Equals(GetType(TextBoxExtraInfo)) Then DirectCast(sender, System.Windows.Forms.TextBox).SelectAll()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Date_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.ValueChanged, txtDateCleaned.ValueChanged
        Try
            Me.mbolModified = True
            ' Ticks of 0 is Date.MinValue, the value the backspace handler sets, and it is stored
            ' as an empty string. Any other date is stored through Date.ToString, so its format
            ' follows the current culture. There is no inner Try here, so a failed lookup also
            ' skips HeaderChangedEvent.
            If Not Me.mdictFields Is Nothing AndAlso Me.mdictFields.Count > 0 AndAlso Not Me.mdictFields(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString) Is Nothing Then Me.mdictFields(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString).Data = If(DirectCast(sender, GaldeVio).Value.Ticks = 0, "", DirectCast(sender, GaldeVio).Value.ToString)
            RaiseEvent HeaderChangedEvent("", "", "")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only for controls attached to it with AddHandler. It
    ''' reports the Tag of the control that took focus.
    ''' </summary>
    Private Sub Field_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If sender Is Nothing Then Exit Sub
            ' Controls whose Tag is Nothing or empty raise nothing.
            If Not DirectCast(sender, System.Windows.Forms.Control).Tag Is Nothing AndAlso Not String.IsNullOrEmpty(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString) Then RaiseEvent FieldFocusChanged(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrainageArea.TextChanged, txtSystemOwner.TextChanged, txtStreet.TextChanged, txtRimToInvert.TextChanged, txtManholeNumber.TextChanged, txtCity.TextChanged, txtGradeToInvert.TextChanged, txtRimToGrade.TextChanged, txtYearBuilt.TextChanged, txtYearRehabilitated.TextChanged, txtCategory.TextChanged, txtGPSCoordinateSystem.TextChanged, txtGPSZ.TextChanged, txtGPSY.TextChanged, txtGPSX.TextChanged, txtCertificateNumber.TextChanged, txtSurveyorName.TextChanged, txtTime.TextChanged, txtLocationDetails.TextChanged, txtMediaNumber.TextChanged, txtCoverSize.TextChanged, txtCoverSizeWidth.TextChanged, txtHoleNumber.TextChanged, txtCoverBearingSurfaceDiameter.TextChanged, txtCoverBearingSurfaceDiameterWidth.TextChanged, txtFrameBearingSurfaceDepth.TextChanged, txtFrameBearingSurfaceWidth.TextChanged, txtFrameClearOpeningDiameter.TextChanged, txtFrameOffsetDistance.TextChanged, txtFrameDepth.TextChanged, txtStepNumber.TextChanged, txtPressureValue.TextChanged
        Try
            If sender Is Nothing Then Exit Sub
            ' TextBox.Modified is set by typing and reset when code assigns Text, so text filled
            ' in by code does not mark the header modified. The Or keeps an earlier True.
            Me.mbolModified = Me.mbolModified Or DirectCast(sender, System.Windows.Forms.TextBox).Modified
            ' Editing certain boxes refreshes the font of a related label: cover size goes with
            ' lblCoverSize2, bearing surface diameter with its width label, and step number with
            ' the step material label. It uses the same refresh pattern as ValidateCheckboxes.
            If sender.Equals(Me.txtCoverSize) Then
                If Me.Font.Equals(Me.lblCoverSize2.Font) Then
                    Me.FireEvent(Me.lblCoverSize2, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverSize2.Font = Me.Font
                End If
            End If
            If sender.Equals(Me.txtCoverBearingSurfaceDiameter) Then
                If Me.Font.Equals(Me.lblCoverBearingSurfaceDiameterWidth.Font) Then
                    Me.FireEvent(Me.lblCoverBearingSurfaceDiameterWidth, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblCoverBearingSurfaceDiameterWidth.Font = Me.Font
                End If
            End If
            If sender.Equals(Me.txtStepNumber) Then
                If Me.Font.Equals(Me.lblStepMaterial.Font) Then
                    Me.FireEvent(Me.lblStepMaterial, "OnFontChanged", New System.EventArgs)
                Else
                    Me.lblStepMaterial.Font = Me.Font
                End If
            End If
            ' The text is stored only when a dictionary entry exists for the box's Tag. Otherwise
            ' the box only marks the header modified, refreshes its label and raises the event.
            If Not Me.mdictFields Is Nothing AndAlso Me.mdictFields.Count > 0 AndAlso Not Me.mdictFields(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString) Is Nothing Then
                ' mbolSkipNext is True only while the Data assignment runs, so only code that
                ' reacts to this write sees it set.
                Me.mbolSkipNext = True
                Me.mdictFields(DirectCast(sender, System.Windows.Forms.Control).Tag.ToString).Data = DirectCast(sender, System.Windows.Forms.TextBox).Text
                Me.mbolSkipNext = False
                ' For a TextBoxExtraInfo box, ExtraTag is emptied after each stored text change,
                ' whether typed or set by code.
                If TypeOf sender Is TextBoxExtraInfo Then DirectCast(sender, TextBoxExtraInfo).ExtraTag = ""
            End If
            RaiseEvent HeaderChangedEvent("", "", "")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the layout again through OnResize when one of the nine listed tab pages is selected.
    ''' Any other page gets no resize.
    ''' </summary>
    Private Sub tabHeader_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabHeader.SelectedIndexChanged
        Dim ctlResizeControl As System.Windows.Forms.Control = Nothing
        Try
            ' If SelectedTab is Nothing, Equals throws, the exception is discarded and nothing
            ' happens.
            If Me.tabHeader.SelectedTab.Equals(Me.tbpGeneralAsset) Or Me.tabHeader.SelectedTab.Equals(Me.tbpCustom) Or _
               Me.tabHeader.SelectedTab.Equals(Me.tbpGeneralInspection) Or Me.tabHeader.SelectedTab.Equals(Me.tbpWallBenchChannel) Or _
               Me.tabHeader.SelectedTab.Equals(Me.tbpFrameRing) Or Me.tabHeader.SelectedTab.Equals(Me.tbpChimneyCone) Or _
               Me.tabHeader.SelectedTab.Equals(Me.tbpProjectInfo) Or Me.tabHeader.SelectedTab.Equals(Me.tbpCover) Or _
               Me.tabHeader.SelectedTab.Equals(Me.tbpInsert) Then
                Me.OnResize(New System.EventArgs)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Backspace clears the whole date by setting Date.MinValue, which Date_ValueChanged stores as
    ''' an empty string. Setting Handled stops the key from also reaching the date control.
    ''' </summary>
    Private Sub KeyDeleteDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDate.KeyPress, txtDateCleaned.KeyPress
        Try
            Select Case e.KeyChar
                Case ChrW(8) 'backspace key
                    DirectCast(sender, GaldeVio).Value = Date.MinValue
                    e.Handled = True
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enter acts like Tab across every listed input. The date controls also run
    ''' KeyDeleteDate_KeyPress for the same keystroke.
    ''' </summary>
    Private Sub CarriageReturn_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDrainageArea.KeyPress, txtSystemOwner.KeyPress, txtStreet.KeyPress, txtManholeNumber.KeyPress, txtCity.KeyPress, cboMHUse.KeyPress, txtCategory.KeyPress, cboLocationCode.KeyPress, cboRunoffPotential.KeyPress, cboAccessPointType.KeyPress, cboGPSAccuracy.KeyPress, txtGPSCoordinateSystem.KeyPress, txtCertificateNumber.KeyPress, txtSurveyorName.KeyPress, txtTime.KeyPress, txtLocationDetails.KeyPress, cboPrecleaning.KeyPress, cboPurpose.KeyPress, txtMediaNumber.KeyPress, cboWeather.KeyPress, cboInspectionStatus.KeyPress, chkCT_Locking.KeyPress, chkCT_InnerCover.KeyPress, chkCT_Bolted.KeyPress, chkCT_Gasketed.KeyPress, chkCT_Vented.KeyPress, chkCT_Solid.KeyPress, chkST_ZZ.KeyPress, chkST_GR.KeyPress, chkST_GD.KeyPress, chkST_CC.KeyPress, chkST_CO.KeyPress, chkST_AS.KeyPress, chkCC_Missing.KeyPress, chkCC_Corroded.KeyPress, chkCC_BoltsMissing.KeyPress, chkCC_Broken.KeyPress, chkCC_Cracked.KeyPress, chkCC_Sound.KeyPress, cboCoverShape.KeyPress, cboCoverMaterial.KeyPress, cboHoleDiameter.KeyPress, cboCoverFit.KeyPress, cboFrameMaterial.KeyPress, chkFrameSealConditionOffset.KeyPress, chkFrameSealConditionCracked.KeyPress, chkFrameSealConditionLoose.KeyPress, chkFrameSealConditionSound.KeyPress, chkFrameConditionMissing.KeyPress, chkFrameConditionCoated.KeyPress, chkFrameConditionCorroded.KeyPress, chkFrameConditionBroken.KeyPress, chkFrameConditionCracked.KeyPress, chkFrameConditionSound.KeyPress, cboFrameSealInflow.KeyPress, cboBenchCoating.KeyPress, cboBenchMaterial.KeyPress, cboBenchPresent.KeyPress, txtDate.KeyPress, chkRingConditionLeaking.KeyPress, chkRingConditionPoorInstallation.KeyPress, chkRingConditionCorroded.KeyPress, chkRingConditionBroken.KeyPress, chkRingConditionCracked.KeyPress, chkRingConditionSound.KeyPress, cboRingType.KeyPress, cboConeType.KeyPress, cboExteriorConeCoating.KeyPress, cboInteriorConeCoating.KeyPress, cboConeMaterial.KeyPress, cboInsertType.KeyPress, chkInsertConditionInsertFell.KeyPress, chkInsertConditionCracked.KeyPress, chkInsertConditionLeaking.KeyPress, chkInsertConditionPoor.KeyPress, chkInsertConditionSound.KeyPress, cboChannelExposure.KeyPress, cboChannelType.KeyPress, cboChannelMaterial.KeyPress, cboStepMaterial.KeyPress, cboExteriorWallCoating.KeyPress, cboInteriorWallCoating.KeyPress, cboWallMaterial.KeyPress, cboExteriorChimneyCoating.KeyPress, cboInteriorChimneyCoating.KeyPress, cboChimneyMaterial2.KeyPress, cboChimneyII.KeyPress, cboChimneyMaterial.KeyPress, txtDateCleaned.KeyPress, txtProject.KeyPress, txtWorkOrder.KeyPress, txtPONumber.KeyPress, txtSurveyCustomer.KeyPress, txtAdditionalInfo.KeyPress, cboInspectionLevel.KeyPress, cboEvidenceSurcharge.KeyPress, chkCC_RestraintMissing.KeyPress, chkCC_RestraintDefective.KeyPress, chkCT_HatchDouble.KeyPress, chkCT_HatchSingle.KeyPress, chkCT_Lamphole.KeyPress, chkInsertConditionCorroded.KeyPress, cboAdjustmentRingMaterial.KeyPress, chkFrameSealConditionMissing.KeyPress, cboChannelInstalled.KeyPress
        Try
            Select Case e.KeyChar
                Case ChrW(13) 'enter key
                    ' Moves focus forward from this header's ActiveControl, among tab-stop
                    ' controls only, going into nested containers and wrapping at the end, within
                    ' the sender's parent.
                    Dim bolSuccess As Boolean = DirectCast(sender, System.Windows.Forms.Control).Parent.SelectNextControl(Me.ActiveControl, True, True, True, True)
                    ' Handled keeps the Enter key from reaching the control itself.
                    e.Handled = True
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' txtGPSZ is not in the Enter list above, so this handler moves focus on Enter itself.
    ''' </summary>
    Private Sub Elevation_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtGPSZ.KeyPress
        Try
            Select Case e.KeyChar
                ' Allows digits, backspace, Ctrl+V, plus, minus and period, and drops every other
                ' key. Example: typing "-12.5" goes through, while "12a" loses the "a". Text
                ' pasted with Ctrl+V is not checked by this handler.
                Case Chr(48) To Chr(57), ChrW(8), ChrW(22), ChrW(43), ChrW(45), ChrW(46) '0,1,2,3,4,5,6,7,8,9,backspace,ctrl(v/vx),+,-dot
                Case ChrW(13) 'enter key
                    Dim bolSuccess As Boolean = DirectCast(sender, System.Windows.Forms.Control).Parent.SelectNextControl(Me.ActiveControl, True, True, True, True)
                    e.Handled = True
                Case Else
                    e.Handled = True
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' GPS X and Y also take Enter here, because they are not in the shared Enter list.
    ''' </summary>
    Private Sub GPSCoord_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtGPSY.KeyPress, txtGPSX.KeyPress
        Try
            Select Case e.KeyChar
                ' Besides the elevation characters, allows apostrophe, double quote and the
                ' hemisphere letters in either case. Example: "45'30"N" is accepted, while "45°"
                ' loses the degree sign.
                Case Chr(48) To Chr(57), ChrW(8), ChrW(22), ChrW(45), ChrW(46), ChrW(43), ChrW(39), ChrW(34), ChrW(69), ChrW(78), ChrW(83), ChrW(87), ChrW(101), ChrW(110), ChrW(115), ChrW(119) '0,1,2,3,4,5,6,7,8,9,backspace,ctrl(v/vx),-,.,+,',",E,N,S,W
                Case ChrW(13) 'enter key
                    Dim bolSuccess As Boolean = DirectCast(sender, System.Windows.Forms.Control).Parent.SelectNextControl(Me.ActiveControl, True, True, True, True)
                    e.Handled = True
                Case Else
                    e.Handled = True
            End Select
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
