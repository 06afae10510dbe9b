' Handles field-level events for a manhole inspection header control. Label FontChanged handlers
' make required-field labels bold, and red when the label's Tag is a key in
' mdictNamingConventionFields. Some of them apply this only when step-number or cover-checkbox
' conditions call for it. Validating handlers normalize typed time, year and numeric values; the
' numeric ones pass each value through PTADO.ValidateMinMax with the control's Tag, the
' "MH_Inspections" table and the inverse of mbolMetricUnits. Arrow-key handlers change a number
' and then call ValidateChildren so those validators clamp the new value. Combo text changes set
' mbolModified, copy the text into mdictFields, call ValidateCheckboxes and raise
' HeaderChangedEvent.
Imports ADODB
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class MACPHeader
   Inherits System.Windows.Forms.UserControl

   ''' <summary>
   ''' Styles the step material label by step count. Any step number other than "0" gets the general
   ''' required styling. A "0" only gets bold red when the label's Tag is a naming-convention key;
   ''' otherwise the font is left as it is.
   ''' </summary>
   Private Sub RequiredLabelPerStepNumber_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblStepMaterial.FontChanged
      ' The Static flag survives between calls. Assigning Font inside this handler raises
      ' FontChanged again on the same label before the assignment returns, and the flag makes that
      ' nested call exit at once instead of recursing.
      Static bolOnce As Boolean
      If bolOnce = False Then
         bolOnce = True
      Else
         Exit Sub
      End If
      Try
         ' This is a literal string test: empty text or "00" are not equal to "0", so they take
         ' the required-label path.
         If txtStepNumber.Text <> "0" Then
            RequiredLabel_FontChanged(sender, e)
         Else
            If Not (mdictNamingConventionFields Is Nothing) Then
               Try
                  ' The lookup is keyed by the label's Tag text. If the Tag is Nothing or the
                  ' lookup throws, the Catch below turns the label black instead.
                  If (mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) IsNot Nothing) Then
                     ' New Font(font, style) builds a bold copy of the current font. Assigning it
                     ' re-raises FontChanged, which the flag absorbs.
                     DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
                     DirectCast(sender, Control).ForeColor = Color.Red
                  End If
               Catch ex As Exception
                  DirectCast(sender, Control).ForeColor = Color.Black
               End Try
            End If
         End If
      Catch ex As System.Exception
         'do nothing, as it is a problem changing thb colors of all labels.
      Finally
         ' The flag is cleared in Finally so that an exception cannot leave this handler disabled
         ' for every later font change.
         bolOnce = False
      End Try
   End Sub
   ''' <summary>
   ''' Shared handler for labels that are always required. It always bolds the label and colours it
   ''' red only when its Tag is a naming-convention key. Other handlers call it directly with their
   ''' own label as sender; its Static flag is separate from theirs, so the nested call is not
   ''' blocked.
   ''' </summary>
   Private Sub RequiredLabel_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblStreet.FontChanged, lblCity.FontChanged, lblMHUse.FontChanged, lblLocationCode.FontChanged, lblAccessPointType.FontChanged, lblCertificateNumber.FontChanged, lblSurveyorName.FontChanged, lblDate.FontChanged, lblPurpose.FontChanged, lblInspectionStatus.FontChanged, lblBenchPresent.FontChanged, lblRingType.FontChanged, lblConeType.FontChanged, lblConeMaterial.FontChanged, lblInsertType.FontChanged, lblChannelInstalled.FontChanged, lblStepNumber.FontChanged, lblWallMaterial.FontChanged, lblChimneyMaterial.FontChanged, lblEvidenceSurcharge.FontChanged, lblInspectionLevel.FontChanged, lblManholeNumber.FontChanged
      Static bolOnce As Boolean
      If bolOnce = False Then
         bolOnce = True
      Else
         Exit Sub
      End If
      Try
         ' Bolding happens before the dictionary check, so the label turns bold even when
         ' mdictNamingConventionFields is Nothing.
         DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
         If Not (mdictNamingConventionFields Is Nothing) Then
            Try
               If (mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) IsNot Nothing) Then
                  DirectCast(sender, Control).ForeColor = Color.Red
               End If
            Catch ex As Exception
               DirectCast(sender, Control).ForeColor = Color.Black
            End Try
         End If
      Catch ex As System.Exception
         'do nothing, as it is a problem changing thb colors of all labels.
      Finally
         bolOnce = False
      End Try
   End Sub
   ''' <summary>
   ''' The hole number label follows the cover-condition rule unless the "solid" cover type or the
   ''' "missing" cover condition is both enabled and checked. In that case it only gets bold red
   ''' styling from the naming-convention dictionary.
   ''' </summary>
   Private Sub lblHoleNumber_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHoleNumber.FontChanged
      Static bolOnce As Boolean
      If bolOnce = False Then
         bolOnce = True
      Else
         Exit Sub
      End If
      Try
         ' On Booleans, And is evaluated without short-circuit, and both sides are always
         ' computed. Example: solid enabled and checked gives Not(True) = False, so the Else
         ' branch runs. Solid enabled but unchecked and missing unchecked gives True And True, so
         ' the label is delegated.
         If Not (chkCT_Solid.Enabled And chkCT_Solid.Checked) And Not (chkCC_Missing.Enabled And chkCC_Missing.Checked) Then
            RequiredLabelPerCoverCondition_FontChanged(sender, e)
         Else
            If Not (mdictNamingConventionFields Is Nothing) Then
               Try
                  If (mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) IsNot Nothing) Then
                     DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
                     DirectCast(sender, Control).ForeColor = Color.Red
                  End If
               Catch ex As Exception
                  DirectCast(sender, Control).ForeColor = Color.Black
               End Try
            End If
         End If
      Catch ex As System.Exception
         'do nothing, as it is a problem changing thb colors of all labels.
      Finally
         bolOnce = False
      End Try
   End Sub
   ''' <summary>
   ''' Uses the same cover-checkbox test as the hole number label, but the normal case delegates to
   ''' the Level 2 required-label handler.
   ''' </summary>
   Private Sub lblHoleDiameter_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHoleDiameter.FontChanged
      Static bolOnce As Boolean
      If bolOnce = False Then
         bolOnce = True
      Else
         Exit Sub
      End If
      Try
         If Not (chkCT_Solid.Enabled And chkCT_Solid.Checked) And Not (chkCC_Missing.Enabled And chkCC_Missing.Checked) Then
            RequiredLevel2Label_FontChanged(sender, e)
         Else
            If Not (mdictNamingConventionFields Is Nothing) Then
               Try
                  If (mdictNamingConventionFields(DirectCast(sender, Control).Tag.ToString) IsNot Nothing) Then
                     DirectCast(sender, Control).Font = New Font(DirectCast(sender, Control).Font, FontStyle.Bold)
                     DirectCast(sender, Control).ForeColor = Color.Red
                  End If
               Catch ex As Exception
                  DirectCast(sender, Control).ForeColor = Color.Black
               End Try
            End If
         End If
      Catch ex As System.Exception
         'do nothing, as it is a problem changing thb colors of all labels.
      Finally
         bolOnce = False
      End Try
   End Sub
   ''' <summary>
   ''' Clears text that is not a valid date or time. A valid value is reformatted with the pattern
   ''' stored under "ManholeTimeFormat" in the DBPath database. e.Cancel is never set, so focus can
   ''' always leave the box.
   ''' </summary>
   Private Sub txtTime_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTime.Validating
      Try
         ' IsDate also accepts time-only strings such as "14:30". Empty text matches neither
         ' branch, because it fails IsDate and has length 0, so an empty time stays empty.
         If IsDate(txtTime.Text) = False And txtTime.Text.Length > 0 Then
            txtTime.Text = ""
         ElseIf IsDate(txtTime.Text) = True Then
            Dim strFormat As String = PTADO.VariableGet(DBPath, "ManholeTimeFormat")
            ' An empty stored format leaves the valid text as typed.
            If strFormat.Length > 0 Then
               txtTime.Text = VB6.Format(txtTime.Text, strFormat)
            End If
         End If
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Checks a year by prefixing "1/1/" and testing it as a date. "1998" becomes "1/1/1998", which
   ''' is valid, so the box gets "1998". "abc" fails and is cleared. A two-digit entry is expanded
   ''' to a four-digit year by the date parser. Empty text is left alone.
   ''' </summary>
   Private Sub Year_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtYearBuilt.Validating, txtYearRehabilitated.Validating
      If IsDate("1/1/" & DirectCast(sender, TextBox).Text) = False And DirectCast(sender, TextBox).Text.Length > 0 Then
         DirectCast(sender, TextBox).Text = ""
      ElseIf IsDate("1/1/" & DirectCast(sender, TextBox).Text) = True Then
         DirectCast(sender, TextBox).Text = CDate("1/1/" & DirectCast(sender, TextBox).Text).Year.ToString
      End If
   End Sub

   ''' <summary>
   ''' Realigns labels on the selected tab only, and always lays out the GPS row and the
   ''' custom-field tab. On Error Resume Next means a failing line, such as one reached with no
   ''' selected tab, is skipped and layout carries on.
   ''' </summary>
   Private Sub MACPHeader_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
      On Error Resume Next
      Dim MaxLabelWidth As Integer = 0, TopPosition As Integer, NewTextboxWidth As Integer
      TopPosition = 0
      NewTextboxWidth = 0
      ' Select Case True runs the first Case whose expression is True, meaning the block for
      ' whichever tab page is currently selected.
      Select Case True
         Case tabHeader.SelectedTab.Equals(tbpInsert)
            ' Each tab block follows the same pattern. One anchor label is placed 6 px left of its
            ' input, and the other labels right-align to the anchor's Right edge. Example: input
            ' Left 150 and label Width 80 give Left 64, Right 144. A 50-wide label then gets Left
            ' 94.
            lblInsertType.Left = cboInsertType.Left - 6 - lblInsertType.Width
         Case tabHeader.SelectedTab.Equals(tbpGeneralAsset)
            lblSystemOwner.Left = txtSystemOwner.Left - 6 - lblSystemOwner.Width
            lblDrainageArea.Left = lblSystemOwner.Right - lblDrainageArea.Width
            lblStreet.Left = lblSystemOwner.Right - lblStreet.Width
            lblCity.Left = lblSystemOwner.Right - lblCity.Width
            lblManholeNumber.Left = lblSystemOwner.Right - lblManholeNumber.Width
            lblRimToGrade.Left = lblSystemOwner.Right - lblRimToGrade.Width
            lblGradeToInvert.Left = lblSystemOwner.Right - lblGradeToInvert.Width
            lblRimToInvert.Left = lblSystemOwner.Right - lblRimToInvert.Width
            lblMHUse.Left = lblSystemOwner.Right - lblMHUse.Width
            lblYearBuilt.Left = lblSystemOwner.Right - lblYearBuilt.Width
            lblYearRehabilitated.Left = lblSystemOwner.Right - lblYearRehabilitated.Width
            lblCategory.Left = lblSystemOwner.Right - lblCategory.Width
            lblLocationCode.Left = lblSystemOwner.Right - lblLocationCode.Width
            lblRunoffPotential.Left = lblSystemOwner.Right - lblRunoffPotential.Width
            lblAccessPointType.Left = lblSystemOwner.Right - lblAccessPointType.Width
         Case tabHeader.SelectedTab.Equals(tbpProjectInfo)
            lblSurveyCustomer.Left = txtSurveyCustomer.Left - 6 - lblSurveyCustomer.Width
            lblProject.Left = lblSurveyCustomer.Right - lblProject.Width
            lblWorkOrder.Left = lblSurveyCustomer.Right - lblWorkOrder.Width
            lblPONumber.Left = lblSurveyCustomer.Right - lblPONumber.Width
            lblAdditionalInfo.Left = lblSurveyCustomer.Right - lblAdditionalInfo.Width
         Case tabHeader.SelectedTab.Equals(tbpGeneralInspection)
            lblInspectionLevel.Left = cboInspectionLevel.Left - 6 - lblInspectionLevel.Width
            lblSurveyorName.Left = lblInspectionLevel.Right - lblSurveyorName.Width
            lblCertificateNumber.Left = lblInspectionLevel.Right - lblCertificateNumber.Width
            lblDate.Left = lblInspectionLevel.Right - lblDate.Width
            lblTime.Left = lblInspectionLevel.Right - lblTime.Width
            lblMediaNumber.Left = lblInspectionLevel.Right - lblMediaNumber.Width
            lblPurpose.Left = lblInspectionLevel.Right - lblPurpose.Width
            lblPrecleaning.Left = lblInspectionLevel.Right - lblPrecleaning.Width
            lblEvidenceSurcharge.Left = lblInspectionLevel.Right - lblEvidenceSurcharge.Width
            lblDateCleaned.Left = lblInspectionLevel.Right - lblDateCleaned.Width
            lblPressureValue.Left = lblInspectionLevel.Right - lblPressureValue.Width
            lblWeather.Left = lblInspectionLevel.Right - lblWeather.Width
            lblInspectionStatus.Left = lblInspectionLevel.Right - lblInspectionStatus.Width
            lblLocationDetails.Left = lblInspectionLevel.Right - lblLocationDetails.Width
            lblAdditionalComponentInfo.Left = lblInspectionLevel.Right - lblAdditionalComponentInfo.Width
         Case tabHeader.SelectedTab.Equals(tbpFrameRing)
            lblFrameClearOpeningDiameter.Left = txtFrameClearOpeningDiameter.Left - 6 - lblFrameClearOpeningDiameter.Width
            lblFrameOffsetDistance.Left = lblFrameClearOpeningDiameter.Right - lblFrameOffsetDistance.Width
            lblFrameDepth.Left = lblFrameClearOpeningDiameter.Right - lblFrameDepth.Width
            lblFrameMaterial.Left = lblFrameClearOpeningDiameter.Right - lblFrameMaterial.Width
            lblFrameSealInflow.Left = lblFrameClearOpeningDiameter.Right - lblFrameSealInflow.Width
            lblRingAdjustmentHeight.Left = lblFrameClearOpeningDiameter.Right - lblRingAdjustmentHeight.Width
            lblRingType.Left = lblFrameClearOpeningDiameter.Right - lblRingType.Width
            lblRingMaterial.Left = lblFrameClearOpeningDiameter.Right - lblRingMaterial.Width

         Case tabHeader.SelectedTab.Equals(tbpChimneyCone)
            lblChimneyDepth.Left = txtChimneyDepth.Left - 6 - lblChimneyDepth.Width
            lblChimneyClearOpeningDiameter.Left = lblChimneyDepth.Right - lblChimneyClearOpeningDiameter.Width
            lblChimneyII.Left = lblChimneyDepth.Right - lblChimneyII.Width
            lblChimneyMaterial.Left = lblChimneyDepth.Right - lblChimneyMaterial.Width
            lblChimneyMaterial2.Left = lblChimneyDepth.Right - lblChimneyMaterial2.Width
            lblInteriorChimneyCoating.Left = lblChimneyDepth.Right - lblInteriorChimneyCoating.Width
            lblExteriorChimneyCoating.Left = lblChimneyDepth.Right - lblExteriorChimneyCoating.Width
            lblConeDepth.Left = lblChimneyDepth.Right - lblConeDepth.Width
            lblConeType.Left = lblChimneyDepth.Right - lblConeType.Width
            lblConeMaterial.Left = lblChimneyDepth.Right - lblConeMaterial.Width
            lblInteriorConeCoating.Left = lblChimneyDepth.Right - lblInteriorConeCoating.Width
            lblExteriorConeCoating.Left = lblChimneyDepth.Right - lblExteriorConeCoating.Width

         Case tabHeader.SelectedTab.Equals(tbpWallBenchChannel)
            lblWallDepth.Left = txtWallDepth.Left - 6 - lblWallDepth.Width
            lblWallDiameter.Left = lblWallDepth.Right - lblWallDiameter.Width
            lblWallWidth.Left = lblWallDepth.Right - lblWallWidth.Width
            lblWallMaterial.Left = lblWallDepth.Right - lblWallMaterial.Width
            lblInteriorWallCoating.Left = lblWallDepth.Right - lblInteriorWallCoating.Width
            lblExteriorWallCoating.Left = lblWallDepth.Right - lblExteriorWallCoating.Width
            lblStepNumber.Left = lblWallDepth.Right - lblStepNumber.Width
            lblStepMaterial.Left = lblWallDepth.Right - lblStepMaterial.Width
            lblStepMaterial.Left = lblWallDepth.Right - lblStepMaterial.Width
            lblBenchPresent.Left = lblWallDepth.Right - lblBenchPresent.Width
            lblBenchMaterial.Left = lblWallDepth.Right - lblBenchMaterial.Width
            lblBenchCoating.Left = lblWallDepth.Right - lblBenchCoating.Width
            lblChannelInstalled.Left = lblWallDepth.Right - lblChannelInstalled.Width
            lblChannelMaterial.Left = lblWallDepth.Right - lblChannelMaterial.Width
            lblChannelType.Left = lblWallDepth.Right - lblChannelType.Width
            lblChannelExposure.Left = lblWallDepth.Right - lblChannelExposure.Width
         Case tabHeader.SelectedTab.Equals(tbpCover)
            lblCoverShape.Left = cboCoverShape.Left - 6 - lblCoverShape.Width
            lblCoverSize1.Left = lblCoverShape.Right - lblCoverSize1.Width
            lblCoverBearingSurfaceDiameter.Left = lblCoverShape.Right - lblCoverBearingSurfaceDiameter.Width
            lblHoleNumber.Left = lblCoverShape.Right - lblHoleNumber.Width
            lblCoverMaterial.Left = lblCoverShape.Right - lblCoverMaterial.Width
            lblCoverFit.Left = lblCoverShape.Right - lblCoverFit.Width
      End Select

      ' X and Y boxes split the coordinate-system box's width. From it are taken the Z group's
      ' span (lblGPSZ.Left to txtGPSZ.Right), the Y label width and 18 px of gaps, and the rest is
      ' halved. Example: (400 - 120 - 20 - 18) / 2 = 121, and CInt rounds any .5.
      NewTextboxWidth = CInt(((txtGPSCoordinateSystem.Width - (txtGPSZ.Right - lblGPSZ.Left) - lblGPSY.Width - 18) / 2))
      lblGPSX.Left = lblGPSCoordinateSystem.Right - lblGPSX.Width
      txtGPSX.Left = txtGPSCoordinateSystem.Left
      txtGPSX.Width = NewTextboxWidth
      ' The Y label goes 6 px after the X box and the Y box 6 px after the label, so the chain
      ' starts at the coordinate-system box's Left.
      lblGPSY.Left = txtGPSX.Right + 6
      txtGPSY.Left = lblGPSY.Right + 6
      txtGPSY.Width = NewTextboxWidth

      ' Two passes over the custom fields. The first finds the widest related label. The second
      ' stacks each control below the previous one, starting level with lblSystemOwner, so all
      ' inputs share one left edge.
      If Not (maobjCustomFields Is Nothing) Then
         If maobjCustomFields.Count > 0 Then
            For Each ctl As Control In maobjCustomFields
               If Not DirectCast(ctl, ILabeledControl).ReleatedLabel Is Nothing Then
                  With DirectCast(ctl, ILabeledControl).ReleatedLabel
                     If MaxLabelWidth < .Width Then
                        MaxLabelWidth = .Width
                     End If
                  End With
               End If
            Next
            TopPosition = lblSystemOwner.Top
            For Each ctl As Control In maobjCustomFields
               ' The input starts at MaxLabelWidth + 12, leaving 6 px on each side of the label
               ' column. Its width stretches to 6 px short of tbpCustom's width.
               ctl.Location = New Point(MaxLabelWidth + 12, TopPosition)
               ctl.Size = New Size(tbpCustom.Width - ctl.Left - 6, ctl.Height)
               If Not DirectCast(ctl, ILabeledControl).ReleatedLabel Is Nothing Then
                  With DirectCast(ctl, ILabeledControl).ReleatedLabel
                     ' The label's right edge is aligned at 6 + MaxLabelWidth and it is centred
                     ' vertically on its control. Example: a control 20 high and a label 13 high
                     ' give TopPosition + 10 - 6.5. That Double is rounded to an integer when the
                     ' Point is built.
                     .Location = New Point(6 + MaxLabelWidth - .Width, TopPosition + ctl.Height / 2 - .Height / 2)
                  End With
               End If
               ' Advances by the control's height plus a 6 px gap, so rows never overlap even when
               ' custom controls have different heights.
               TopPosition = TopPosition + 6 + ctl.Height
            Next
         End If
      End If
   End Sub
   ''' <summary>
   ''' Up and Down arrows step whole-number fields by 1. Val reads only the leading number, so "abc"
   ''' counts as 0 and becomes "1". ValidateChildren then runs the Validating handlers at once, so
   ''' Down from "0" gives "-1", which PositiveNumber_Validating turns back into a positive,
   ''' range-checked value.
   ''' </summary>
   Private Sub Whole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHoleNumber.KeyDown, txtStepNumber.KeyDown
      Try
         If e.KeyCode = Keys.Up Then
            DirectCast(sender, TextBox).Text = (Val(DirectCast(sender, TextBox).Text) + 1).ToString
            ValidateChildren()
         ElseIf e.KeyCode = Keys.Down Then
            DirectCast(sender, TextBox).Text = (Val(DirectCast(sender, TextBox).Text) - 1).ToString
            ValidateChildren()
         End If
      Catch ex As Exception

      End Try
   End Sub
   ''' <summary>
   ''' Steps decimal fields by 0.1, for example "2.5" to "2.6". Val always reads "." as the decimal
   ''' separator whatever the culture. ValidateChildren then makes DecimalNumber_Validating apply
   ''' the min/max limits straight away.
   ''' </summary>
   Private Sub Tenth_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRimToGrade.KeyDown, txtRimToInvert.KeyDown, txtGradeToInvert.KeyDown, _
       txtFrameBearingSurfaceWidth.KeyDown, txtFrameBearingSurfaceDepth.KeyDown, txtCoverSize.KeyDown, _
      txtCoverBearingSurfaceDiameter.KeyDown, txtCoverBearingSurfaceDiameterWidth.KeyDown, txtFrameClearOpeningDiameter.KeyDown, txtFrameOffsetDistance.KeyDown, _
        txtFrameDepth.KeyDown, txtRingAdjustmentHeight.KeyDown, txtConeDepth.KeyDown, txtWallWidth.KeyDown, txtWallDiameter.KeyDown, txtWallDepth.KeyDown, _
         txtChimneyDepth.KeyDown, txtChimneyClearOpeningDiameter.KeyDown, txtPressureValue.KeyDown, _
         txtCoverSizeWidth.KeyDown
      Try
         If e.KeyCode = Keys.Up Then
            DirectCast(sender, TextBox).Text = (Val(DirectCast(sender, TextBox).Text) + 0.1).ToString
            ValidateChildren()
         ElseIf e.KeyCode = Keys.Down Then
            DirectCast(sender, TextBox).Text = (Val(DirectCast(sender, TextBox).Text) - 0.1).ToString
            ValidateChildren()
         End If
      Catch ex As Exception

      End Try
   End Sub
   ''' <summary>
   ''' Whole-number fields: the number is read with Val, made non-negative with Math.Abs (so "-3"
   ''' becomes "3"), then range-checked against the limits found through the control's Tag. The last
   ''' argument is True when the form is not in metric units. Empty text is skipped, so a field can
   ''' be cleared.
   ''' </summary>
   Private Sub PositiveNumber_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHoleNumber.Validating, txtStepNumber.Validating
      Try
         If DirectCast(sender, TextBox).Text.Length > 0 Then
            DirectCast(sender, TextBox).Text = PTADO.ValidateMinMax(Math.Abs(Val(DirectCast(sender, TextBox).Text)).ToString, DirectCast(sender, TextBox).Tag, "MH_Inspections", Not mbolMetricUnits)
         End If
      Catch ex As System.Exception

      End Try
   End Sub
   ''' <summary>
   ''' For TextBoxExtraInfo controls with a non-empty ExtraTag, it validates the stored raw value
   ''' rather than the displayed Text. Afterwards it writes the validated value back to ExtraTag
   ''' and, for the GPS boxes, shows it formatted as a coordinate. Other controls have their Text
   ''' validated in place. Any exception is swallowed and the text stays as it was.
   ''' </summary>
   Private Sub DecimalNumber_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRimToGrade.Validating, txtRimToInvert.Validating, txtGradeToInvert.Validating, txtCoverSize.Validating, _
    txtFrameBearingSurfaceWidth.Validating, txtFrameBearingSurfaceDepth.Validating, txtCoverBearingSurfaceDiameter.Validating, txtFrameClearOpeningDiameter.Validating, _
     txtFrameOffsetDistance.Validating, txtFrameDepth.Validating, txtRingAdjustmentHeight.Validating, txtConeDepth.Validating, txtWallWidth.Validating, txtWallDiameter.Validating, txtWallDepth.Validating, _
         txtChimneyDepth.Validating, txtChimneyClearOpeningDiameter.Validating, txtPressureValue.Validating, _
         txtCoverSizeWidth.Validating, txtCoverBearingSurfaceDiameterWidth.Validating, txtGPSX.Validating, txtGPSY.Validating, txtGPSZ.Validating
      Dim strResult As String
      'a generic routine to go through checking all of the decimal numbers
      Try
         'Only evaluate objects that are not nothing
         If sender Is Nothing Then Exit Sub
         If TypeOf sender Is TextBoxExtraInfo Then
            If DirectCast(sender, TextBoxExtraInfo).ExtraTag.Length > 0 Then
               ' Because ExtraTag holds the raw number, the GPS display text (a formatted
               ' coordinate) is never re-parsed here; only the stored number is checked.
               strResult = PTADO.ValidateMinMax(Val(DirectCast(sender, TextBoxExtraInfo).ExtraTag).ToString, DirectCast(sender, TextBoxExtraInfo).Tag, "MH_Inspections", Not mbolMetricUnits)

               ' Only the three GPS boxes get their display text rewritten. Any other
               ' TextBoxExtraInfo only has ExtraTag updated.
               Select Case DirectCast(sender, TextBoxExtraInfo).Name
                  Case txtGPSX.Name
                     ' CDbl needs the validated result to be numeric. If it throws, the Catch is
                     ' taken before ExtraTag is updated, so the old stored value stays.
                     DirectCast(sender, TextBoxExtraInfo).Text = PTGPS.GPSFormat(CDbl(strResult), PTGPS.CoordType.ctLongitude, ctlPTGPS)
                  Case txtGPSY.Name
                     DirectCast(sender, TextBoxExtraInfo).Text = PTGPS.GPSFormat(CDbl(strResult), PTGPS.CoordType.ctLatitude, ctlPTGPS)
                  Case txtGPSZ.Name
                     DirectCast(sender, TextBoxExtraInfo).Text = PTGPS.GPSFormat(CDbl(strResult), PTGPS.CoordType.ctElevation, ctlPTGPS)
               End Select

               DirectCast(sender, TextBoxExtraInfo).ExtraTag = strResult
            Else
               ' With an empty ExtraTag, the control is handled like a plain TextBox, using its
               ' visible Text.
               If DirectCast(sender, TextBox).Text.Length > 0 Then
                  DirectCast(sender, TextBox).Text = PTADO.ValidateMinMax(Val(DirectCast(sender, TextBox).Text).ToString, DirectCast(sender, TextBox).Tag, "MH_Inspections", Not mbolMetricUnits)
               End If
            End If
         Else
            If DirectCast(sender, TextBox).Text.Length > 0 Then
               DirectCast(sender, TextBox).Text = PTADO.ValidateMinMax(Val(DirectCast(sender, TextBox).Text).ToString, DirectCast(sender, TextBox).Tag, "MH_Inspections", Not mbolMetricUnits)
            End If
         End If
      Catch ex As System.Exception

      End Try
   End Sub
   ''' <summary>
   ''' Pressing Delete in any of these combo boxes deselects the item by setting SelectedIndex to
   ''' -1. If that changes the text, ComboBox_TextChanged records the change for the combos it also
   ''' handles.
   ''' </summary>
   Private Sub Delete_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboMHUse.KeyDown, cboLocationCode.KeyDown,
   cboRunoffPotential.KeyDown, cboAccessPointType.KeyDown, _
   cboGPSAccuracy.KeyDown, cboPrecleaning.KeyDown, cboPurpose.KeyDown, cboWeather.KeyDown, cboInspectionStatus.KeyDown, cboCoverShape.KeyDown, cboCoverMaterial.KeyDown,
      cboHoleDiameter.KeyDown, cboCoverFit.KeyDown, cboFrameMaterial.KeyDown, cboFrameSealInflow.KeyDown, cboBenchCoating.KeyDown,
      cboBenchMaterial.KeyDown, cboBenchPresent.KeyDown, cboRingType.KeyDown, cboConeType.KeyDown, cboExteriorConeCoating.KeyDown,
      cboInteriorConeCoating.KeyDown, cboConeMaterial.KeyDown, cboInsertType.KeyDown, cboChannelExposure.KeyDown, cboChannelType.KeyDown, cboChannelMaterial.KeyDown,
      cboStepMaterial.KeyDown, cboExteriorWallCoating.KeyDown, cboInteriorWallCoating.KeyDown, cboWallMaterial.KeyDown, cboExteriorChimneyCoating.KeyDown,
      cboInteriorChimneyCoating.KeyDown, cboChimneyMaterial2.KeyDown, cboChimneyII.KeyDown, cboChimneyMaterial.KeyDown, cboEvidenceSurcharge.KeyDown, cboAdjustmentRingMaterial.KeyDown, cboChannelInstalled.KeyDown
      Try
         Select Case e.KeyCode
            Case Keys.Delete
               DirectCast(sender, ComboBox).SelectedIndex = -1
         End Select
      Catch ex As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Sets the header's inspection level from the combo text and stores it as the last level used
   ''' in My.Settings.
   ''' </summary>
   Private Sub cboInspectionLevel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboInspectionLevel.TextChanged
      Try
         ' The match is exact after upper-casing, so "level 2" matches but "Level 2 " with a
         ' trailing space or empty text falls to Level 1.
         If cboInspectionLevel.Text.ToUpper = "LEVEL 2" Then
            Me.Level = InspectionLevel.Level2
            My.Settings.LastInspectionLevel = "Level 2"
         Else
            Me.Level = InspectionLevel.Level1
            My.Settings.LastInspectionLevel = "Level 1"
         End If
      Catch ex As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Marks the header as modified and copies the combo text into the mdictFields entry keyed by
   ''' the combo's Tag. It then re-evaluates the checkboxes and notifies listeners.
   ''' cboInspectionLevel is wired here as well as to its own handler, so both run for it.
   ''' </summary>
   Private Sub ComboBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMHUse.TextChanged, cboLocationCode.TextChanged, cboRunoffPotential.TextChanged, cboAccessPointType.TextChanged, _
      cboGPSAccuracy.TextChanged, cboPrecleaning.TextChanged, cboPurpose.TextChanged, cboWeather.TextChanged, cboInspectionStatus.TextChanged, cboCoverShape.TextChanged, cboCoverMaterial.TextChanged,
      cboHoleDiameter.TextChanged, cboCoverFit.TextChanged, cboFrameMaterial.TextChanged, cboFrameSealInflow.TextChanged, cboBenchCoating.TextChanged,
      cboBenchMaterial.TextChanged, cboBenchPresent.TextChanged, cboRingType.TextChanged, cboInsertType.TextChanged,
      cboStepMaterial.TextChanged, cboInspectionLevel.TextChanged, cboEvidenceSurcharge.TextChanged, cboAdjustmentRingMaterial.TextChanged, cboChannelInstalled.TextChanged
      Try
         ' Set before any dictionary check, so the header counts as modified even when mdictFields
         ' is Nothing or empty.
         mbolModified = True
         If Not (mdictFields Is Nothing) Then
            If mdictFields.Count > 0 Then
               If (mdictFields(DirectCast(sender, Control).Tag.ToString) IsNot Nothing) Then
                  ' mbolSkipNext is True exactly while the Data assignment runs, and is cleared
                  ' immediately afterwards on normal completion.
                  mbolSkipNext = True
                  mdictFields(DirectCast(sender, Control).Tag.ToString).Data = DirectCast(sender, ComboBox).Text
                  mbolSkipNext = False
               End If
            End If
         End If
         ' Runs only after the dictionary holds the new value, so the checkbox checks and the
         ' HeaderChangedEvent listeners see the updated data. The event is raised with three empty
         ' strings.
         ValidateCheckboxes()
         RaiseEvent HeaderChangedEvent("", "", "")
      Catch ex As Exception

      End Try
   End Sub
End Class
