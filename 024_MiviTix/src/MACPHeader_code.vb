' Checks an inspection header's fields in a fixed order and reports whether anything still needs
' the operator's attention. The result is inverted: True means invalid and False means valid.
' ValidateFields first makes the child controls finish their own validation. It then works through
' required fields, conditional requirements and mutually exclusive checkbox choices, and it stops
' at the first rule that fails. On a failure it may bring that control's tab forward and focus it,
' which SkipFocusOnValidate governs, and it may show a message box, which bolShowMessage governs.
' Many measurements are required only when Level is InspectionLevel.Level2, and one is required
' only at Level1.
Partial Public Class MACPHeader
    Inherits UserControl


#Region "Public Interface"

    ''' <summary>
    ''' A True result means a rule failed and False means every rule passed. Only the first failure
    ''' is reported, so an operator who fixes fields one at a time may need several calls before the
    ''' result turns False. With bolShowMessage at its default of False the call shows no message
    ''' box. In that case the only visible signal is the tab switch and focus, and only when
    ''' SkipFocusOnValidate is False.
    ''' </summary>
    Public Function ValidateFields(Optional ByVal bolShowMessage As Boolean = False) As Boolean
        'the return of this function means that the data in this control 
        'is invalid and should be corrected by the operator before moving on
        Const csRequiredFieldMessage As String = "Field [FIELD_NAME] is required." & vbCrLf & "Please enter an appropriate value."
        ' The message is built by replacing only the text FIELD_NAME, so the square brackets stay
        ' in the output. For example, "Street" gives "Field [Street] is required." followed by a
        ' line break and the second sentence. This caption is shared by the required-field
        ' messages and the at-least-one-selected messages. Mutually exclusive choices use the
        ' caption "Invalid Field Combination" instead.
        Const csRequiredFieldCaption As String = "Required Field"

        ' ValidateChildren runs inside this Try, so an exception thrown by a child control's
        ' validation handler lands in the Catch and the function returns True. Every rule below
        ' has the same shape. The tab is selected before the message so the box appears over the
        ' right page, and focus is set after the box is dismissed. The function then returns True
        ' at once.
        Try
            'Required fields
            'First, we force the controls to complete the validate event
            Me.ValidateChildren()

            ' Address and identity fields are required at every inspection level. Length <= 0
            ' fails only an empty string, so a box holding only spaces counts as filled.
            If txtStreet.Text.Length <= 0 Then
                ' SkipFocusOnValidate suppresses both the tab switch and the Focus call, so
                ' validation can run without moving the operator's view. Whether a message appears
                ' depends only on bolShowMessage.
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtStreet)
                End If
                ' The message box is modal, so the Focus call on the next line runs only after the
                ' operator closes it.
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Street"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtStreet.Focus()
                ' Assigning to the function name sets the return value, and Exit Function returns
                ' it immediately. Later rules are therefore never examined once one fails.
                ValidateFields = True
                Exit Function
            End If

            ' The city field follows the same empty-text rule as the street field, at every level.
            If txtCity.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtCity)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "City"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtCity.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Manhole number is the last identity field that is always required. Any non-empty
            ' text passes, since no format is checked here.
            If txtManholeNumber.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtManholeNumber)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Manhole Number"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtManholeNumber.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Rim, grade and rim-to-grade measurements are demanded only at Level2. At any other
            ' Level this whole block is skipped, and empty measurements pass.
            If Level = InspectionLevel.Level2 Then
                If txtRimToInvert.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtRimToInvert)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Rim to Invert"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtRimToInvert.Focus()
                    ValidateFields = True
                    Exit Function
                End If

                If txtGradeToInvert.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtGradeToInvert)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Grade to Invert"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtGradeToInvert.Focus()
                    ValidateFields = True
                    Exit Function
                End If

                If txtRimToGrade.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtRimToGrade)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Rim to Grade"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtRimToGrade.Focus()
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' Combo boxes are tested on Text rather than on a selected item. Any non-empty text
            ' typed into the box satisfies this required check.
            If cboMHUse.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboMHUse)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "MH Use"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboMHUse.Focus()
                ValidateFields = True
                Exit Function
            End If

            If cboLocationCode.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboLocationCode)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Location Code"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboLocationCode.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Access point type is the last descriptive field that is always required before the
            ' GPS group is examined.
            If cboAccessPointType.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboAccessPointType)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Access Point Type"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboAccessPointType.Focus()
                ValidateFields = True
                Exit Function
            End If

            'GPS fields
            Dim bX As Boolean, bY As Boolean, bZ As Boolean, bCS As Boolean
            ' Each GPS flag only records whether its box holds any text. No number parsing or
            ' range check is done at this stage.
            bX = txtGPSX.Text.Length > 0
            bY = txtGPSY.Text.Length > 0
            bZ = txtGPSZ.Text.Length > 0
            bCS = txtGPSCoordinateSystem.Text.Length > 0

            ' Select Case True takes the first Case in which any listed expression is True. If X,
            ' Y, Z and the coordinate system are all empty, nothing matches and GPS is optional.
            ' Once any of them has text, the missing ones are reported in order: X, then Y, then
            ' coordinate system. For example, X empty and Y "5" gives bX False and bY True, so
            ' (Not bX And bY) matches and GPS X is reported. Z can trigger the rule but is never
            ' demanded itself: X, Y and coordinate system filled with Z empty matches no case.
            Select Case True
                Case (Not bX And bCS), (Not bX And bZ), (Not bX And bY)
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtGPSX)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "GPS X"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtGPSX.Focus()
                    ValidateFields = True
                    Exit Function
                ' X is always filled when this case is reached, because an empty X next to any
                ' other GPS text matched the case above. An empty Y is therefore reported here
                ' whenever X is present.
                Case (Not bY And bX), (Not bY And bCS), (Not bY And bZ)
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtGPSY)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "GPS Y"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtGPSY.Focus()
                    ValidateFields = True
                    Exit Function
                ' Both X and Y are filled by this point, so this case catches coordinates entered
                ' without a coordinate system. For example, X "1", Y "2" and an empty coordinate
                ' system match (Not bCS And bX).
                Case (Not bCS And bZ), (Not bCS And bY), (Not bCS And bX)
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtGPSCoordinateSystem)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Coordinate System"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtGPSCoordinateSystem.Focus()
                    ValidateFields = True
                    Exit Function
            End Select

            ' Surveyor name, certificate number, date and purpose are required at every level.
            If txtSurveyorName.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtSurveyorName)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Surveyor Name"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtSurveyorName.Focus()
                ValidateFields = True
                Exit Function
            End If

            If txtCertificateNumber.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtCertificateNumber)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Certificate Number"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtCertificateNumber.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' The date is tested on Value.Ticks rather than on text. It fails only when the tick
            ' count is zero or below, so any later value passes.
            If txtDate.Value.Ticks <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtDate)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Date"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtDate.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Purpose is tested on combo Text, so any typed or selected entry satisfies it.
            If cboPurpose.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboPurpose)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Purpose"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboPurpose.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Pre-cleaning is the only field in this part of the form that depends on Level2. At
            ' other levels it may stay empty.
            If Level = InspectionLevel.Level2 Then
                If cboPrecleaning.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(cboPrecleaning)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Pre-cleaning"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then cboPrecleaning.Focus()
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' Evidence of surcharge and inspection status are required at every level.
            If cboEvidenceSurcharge.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboEvidenceSurcharge)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Evidence Surcharge"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboEvidenceSurcharge.Focus()
                ValidateFields = True
                Exit Function
            End If

            If cboInspectionStatus.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboInspectionStatus)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Inspection Status"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboInspectionStatus.Focus()
                ValidateFields = True
                Exit Function
            End If

            'We want to ensure that there is at least one Structure Type selected
            If Not Me.chkST_AS.Checked And Not Me.chkST_CC.Checked And Not Me.chkST_CO.Checked And Not Me.chkST_GD.Checked And Not Me.chkST_GR.Checked And Not Me.chkST_ZZ.Checked Then
                ' One or more of the six chkST_ boxes satisfies this rule, and only none at all
                ' fails. The tab holding chkST_AS is shown, but Focus is never called for this
                ' group.
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(Me.chkST_AS)
                End If
                If bolShowMessage Then MessageBox.Show("A Surrounding Surface must be selected.", csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            'check if entries are valid based on value set
            If Not CBool(SearchControls(AddressOf CheckValidEntry, Nothing, New Object() {mdictNamingConventionFields, bolShowMessage}, True, True, Operation.And)) Then
                ' The SearchControls result is converted with CBool, and only False counts as a
                ' failure. bolShowMessage is passed on inside the argument array along with
                ' mdictNamingConventionFields. This branch shows no message and changes neither
                ' tab nor focus itself. Because it runs after the plain required checks above, an
                ' empty required field is always reported before it.
                ValidateFields = True
                Exit Function
            End If

            'Certain Choices are mutually exclusive with other choices
            If chkCC_Sound.Checked Then
                If chkCC_BoltsMissing.Checked Or _
                    chkCC_Broken.Checked Or _
                    chkCC_Corroded.Checked Or _
                    chkCC_Cracked.Checked Or _
                    chkCC_Missing.Checked Or _
                    chkCC_RestraintDefective.Checked Or _
                    chkCC_RestraintMissing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkCC_Sound)
                    End If
                    If bolShowMessage Then MessageBox.Show("Cover Condition cannot be sound and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            ElseIf chkCC_Missing.Checked Then
                ' This branch is reached only when Sound is unchecked, so the Sound test in this
                ' list cannot fire here. A Sound plus Missing pair is already caught by the branch
                ' above.
                If chkCC_BoltsMissing.Checked Or _
                    chkCC_Broken.Checked Or _
                    chkCC_Corroded.Checked Or _
                    chkCC_Cracked.Checked Or _
                    chkCC_Sound.Checked Or _
                    chkCC_RestraintDefective.Checked Or _
                    chkCC_RestraintMissing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkCC_Missing)
                    End If
                    If bolShowMessage Then MessageBox.Show("Cover Condition cannot be missing and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            ElseIf chkCC_Cracked.Checked And chkCC_Broken.Checked Then
                ' This pair is checked only when neither Sound nor Missing is set. Cracked with
                ' Broken fails, while either one alongside Corroded or BoltsMissing passes.
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkCC_Cracked)
                End If
                If bolShowMessage Then MessageBox.Show("Cover Condition cannot be cracked and broken.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            ' After the exclusion checks, at least one of the eight cover condition boxes must be
            ' set. Focus stays where it is, and only the tab holding chkCC_BoltsMissing is shown.
            If Not chkCC_BoltsMissing.Checked And _
               Not chkCC_Broken.Checked And _
               Not chkCC_Corroded.Checked And _
               Not chkCC_Cracked.Checked And _
               Not chkCC_Missing.Checked And _
               Not chkCC_RestraintDefective.Checked And _
               Not chkCC_RestraintMissing.Checked And _
               Not chkCC_Sound.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkCC_BoltsMissing)
                End If
                If bolShowMessage Then MessageBox.Show("A Cover Condition must be selected.", csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            ' Solid and Vented are the only cover types that exclude each other. For example,
            ' Solid with Bolted and Locking passes.
            If chkCT_Solid.Checked And chkCT_Vented.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkCT_Solid)
                End If
                If bolShowMessage Then MessageBox.Show("Cover Type cannot be solid and vented.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            ' At least one of the nine cover type boxes is required. A checked cover condition
            ' Missing lifts this rule, because chkCC_Missing sits in the same chain of Not terms.
            If Not chkCT_Bolted.Checked And _
               Not chkCT_Gasketed.Checked And _
               Not chkCT_HatchDouble.Checked And _
               Not chkCT_HatchSingle.Checked And _
               Not chkCT_InnerCover.Checked And _
               Not chkCT_Lamphole.Checked And _
               Not chkCT_Locking.Checked And _
               Not chkCT_Solid.Checked And _
               Not chkCT_Vented.Checked And _
               Not chkCC_Missing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkCT_Bolted)
                End If
                If bolShowMessage Then MessageBox.Show("A Cover Type must be selected.", csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            ' From here on, most cover attributes are waived when cover condition Missing is
            ' checked. Otherwise shape and size are required at every level.
            If Me.cboCoverShape.Text.Length <= 0 And Not Me.chkCC_Missing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboCoverShape)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cover Shape"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboCoverShape.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Cover size is any non-empty text; it is not parsed as a number.
            If Me.txtCoverSize.Text.Length <= 0 And Not Me.chkCC_Missing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtCoverSize)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cover Size"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtCoverSize.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' A width is demanded only for a shape that is not circular and that already has a
            ' size. ToUpper makes the comparison case-insensitive. For example, "Circular" skips
            ' the rule, while "Square" with size "24" and an empty width fails. An empty shape
            ' skips it too, but an empty shape has already failed above unless cover Missing is
            ' set.
            If Me.cboCoverShape.Text.ToUpper() <> "CIRCULAR" And Me.cboCoverShape.Text.ToUpper() <> "" And Me.txtCoverSize.Text.Length > 0 And Me.txtCoverSizeWidth.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtCoverSizeWidth)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cover Size Width"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtCoverSizeWidth.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Cover bearing surface values are Level2 only. The diameter is waived when the cover
            ' is Missing.
            If Level = InspectionLevel.Level2 Then
                If Me.txtCoverBearingSurfaceDiameter.Text.Length <= 0 And Not Me.chkCC_Missing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtCoverBearingSurfaceDiameter)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cover Bearing Surface Diameter"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtCoverBearingSurfaceDiameter.Focus()
                    ValidateFields = True
                    Exit Function
                End If

                ' This uses the same non-circular pattern as the cover width. A width is needed
                ' only when a non-circular shape and a bearing diameter are both present.
                If Me.cboCoverShape.Text.ToUpper() <> "CIRCULAR" And Me.cboCoverShape.Text.ToUpper() <> "" And Me.txtCoverBearingSurfaceDiameter.Text.Length > 0 And Me.txtCoverBearingSurfaceDiameterWidth.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtCoverBearingSurfaceDiameterWidth)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cover Bearing Surface Diameter Width"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtCoverBearingSurfaceDiameterWidth.Focus()
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' Hole number is waived for a solid cover as well as for a missing one. For example,
            ' chkCT_Solid checked with an empty hole number passes.
            If Me.txtHoleNumber.Text.Length <= 0 And Not Me.chkCT_Solid.Checked And Not Me.chkCC_Missing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtHoleNumber)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Hole Number"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtHoleNumber.Focus()
                ValidateFields = True
                Exit Function
            End If

            If Level = InspectionLevel.Level2 Then

                ' Hole diameter is Level2 only and has the same two waivers as hole number: a
                ' Solid cover type or a Missing cover condition.
                If Me.cboHoleDiameter.Text.Length <= 0 And Not Me.chkCT_Solid.Checked And Not Me.chkCC_Missing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(cboHoleDiameter)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Hole Diameter"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then cboHoleDiameter.Focus()
                    ValidateFields = True
                    Exit Function
                End If

            End If

            ' Cover material and fit are required unless the cover condition is Missing.
            If Me.cboCoverMaterial.Text.Length <= 0 And Not Me.chkCC_Missing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboCoverMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cover Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboCoverMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            If Me.cboCoverFit.Text.Length <= 0 And Not Me.chkCC_Missing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboCoverFit)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cover Fit"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboCoverFit.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Sound excludes the other five insert condition boxes. This group has no Missing
            ' branch, and any combination of the non-Sound boxes passes.
            If Me.chkInsertConditionSound.Checked Then
                If Me.chkInsertConditionCracked.Checked Or _
                    Me.chkInsertConditionInsertFell.Checked Or _
                    Me.chkInsertConditionPoor.Checked Or _
                    Me.chkInsertConditionLeaking.Checked Or _
                    Me.chkInsertConditionCorroded.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkInsertConditionSound)
                    End If
                    If bolShowMessage Then MessageBox.Show("Insert Condition cannot be sound and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' A condition is needed unless the insert type is NONE, in any letter case. This runs
            ' before the insert type check, and an empty type is not equal to NONE. So with no
            ' condition boxes checked, an empty type is reported as a missing insert condition
            ' before the type itself is reported.
            If Me.chkInsertConditionSound.Checked = False And _
                Me.chkInsertConditionCracked.Checked = False And _
                Me.chkInsertConditionInsertFell.Checked = False And _
                Me.chkInsertConditionPoor.Checked = False And _
                Me.chkInsertConditionLeaking.Checked = False And _
                Me.chkInsertConditionCorroded.Checked = False And _
                Me.cboInsertType.Text.ToUpper() <> "NONE" Then

                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkInsertConditionSound)
                End If
                If bolShowMessage Then MessageBox.Show("A Insert Condition must be selected.", csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            ' With no insert condition boxes checked, an empty insert type has already failed the
            ' check above. This check therefore catches an empty type only when some insert
            ' condition is checked.
            If Me.cboInsertType.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboInsertType)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Insert Type"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboInsertType.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' In the frame condition chain, Sound excludes Broken, Corroded, Cracked and Missing.
            ' Coated is not in that list, so Sound with Coated passes this chain.
            If Me.chkFrameConditionSound.Checked Then
                If Me.chkFrameConditionBroken.Checked Or _
                    Me.chkFrameConditionCorroded.Checked Or _
                    Me.chkFrameConditionCracked.Checked Or _
                    Me.chkFrameConditionMissing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkFrameConditionSound)
                    End If
                    If bolShowMessage Then MessageBox.Show("Frame Condition cannot be sound and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            ElseIf Me.chkFrameConditionBroken.Checked And Me.chkFrameConditionCracked.Checked Then
                ' Broken with Cracked fails before the Missing branch is examined. So Missing plus
                ' Broken plus Cracked reports the cracked-and-broken message.
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkFrameConditionBroken)
                End If
                If bolShowMessage Then MessageBox.Show("Frame Condition cannot be cracked and broken.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            ElseIf Me.chkFrameConditionMissing.Checked Then
                If Me.chkFrameConditionBroken.Checked Or _
                    Me.chkFrameConditionCoated.Checked Or _
                    Me.chkFrameConditionCorroded.Checked Or _
                    Me.chkFrameConditionCracked.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkFrameConditionMissing)
                    End If
                    If bolShowMessage Then MessageBox.Show("Frame Condition cannot be missing and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' At least one of the six frame condition boxes must be checked.
            If Not Me.chkFrameConditionMissing.Checked And _
                Not Me.chkFrameConditionBroken.Checked And _
                Not Me.chkFrameConditionCoated.Checked And _
                Not Me.chkFrameConditionCorroded.Checked And _
                Not Me.chkFrameConditionCracked.Checked And _
                Not Me.chkFrameConditionSound.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkFrameConditionSound)
                End If
                If bolShowMessage Then MessageBox.Show("A Frame Condition must be selected.", csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If


            ' Frame seal uses separate If blocks rather than ElseIf, so both exclusion tests can
            ' run in one call. Sound excludes Cracked, Loose, Offset and Missing.
            If Me.chkFrameSealConditionSound.Checked Then
                If Me.chkFrameSealConditionCracked.Checked Or _
                    Me.chkFrameSealConditionLoose.Checked Or _
                    Me.chkFrameSealConditionOffset.Checked Or _
                    Me.chkFrameSealConditionMissing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkFrameSealConditionSound)
                    End If
                    If bolShowMessage Then MessageBox.Show("Frame Seal Condition cannot be sound and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' Missing excludes the other four seal boxes. A Sound plus Missing pair never reaches
            ' this block, because the Sound block above stops at it first.
            If Me.chkFrameSealConditionMissing.Checked Then
                If Me.chkFrameSealConditionCracked.Checked Or _
                    Me.chkFrameSealConditionLoose.Checked Or _
                    Me.chkFrameSealConditionOffset.Checked Or _
                    Me.chkFrameSealConditionSound.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkFrameSealConditionMissing)
                    End If
                    If bolShowMessage Then MessageBox.Show("Frame Seal Condition cannot be missing and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' At least one of the five frame seal boxes must be checked.
            If Not Me.chkFrameSealConditionMissing.Checked And _
                Not Me.chkFrameSealConditionCracked.Checked And _
                Not Me.chkFrameSealConditionLoose.Checked And _
                Not Me.chkFrameSealConditionOffset.Checked And _
                Not Me.chkFrameSealConditionSound.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkFrameSealConditionSound)
                End If
                If bolShowMessage Then MessageBox.Show("A Frame Seal Condition must be selected.", csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If


            ' AndAlso skips the length test at any Level other than Level2. At Level2 the clear
            ' opening diameter is waived only by frame condition Missing, not by seal Missing.
            If Level = InspectionLevel.Level2 AndAlso (Me.txtFrameClearOpeningDiameter.Text.Length <= 0 And Not Me.chkFrameConditionMissing.Checked) Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtFrameClearOpeningDiameter)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Frame Clear Opening Diameter"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtFrameClearOpeningDiameter.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Frame offset distance is required at every level unless the frame condition is
            ' Missing.
            If Me.txtFrameOffsetDistance.Text.Length <= 0 And Not Me.chkFrameConditionMissing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtFrameOffsetDistance)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Frame Offset Distance"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtFrameOffsetDistance.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Frame bearing surface depth and width are Level2 only, and both are waived when the
            ' frame condition is Missing.
            If Level = InspectionLevel.Level2 Then
                If Me.txtFrameBearingSurfaceDepth.Text.Length <= 0 And Not Me.chkFrameConditionMissing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtFrameBearingSurfaceDepth)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Frame Bearing Surface Depth"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtFrameBearingSurfaceDepth.Focus()
                    ValidateFields = True
                    Exit Function
                End If

                If Me.txtFrameBearingSurfaceWidth.Text.Length <= 0 And Not Me.chkFrameConditionMissing.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(txtFrameBearingSurfaceWidth)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Frame Bearing Surface Width"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then txtFrameBearingSurfaceWidth.Focus()
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' Frame material has no Level condition. It is waived only by frame condition Missing.
            If Me.cboFrameMaterial.Text.Length <= 0 And Not Me.chkFrameConditionMissing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboFrameMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Frame Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboFrameMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Seal inflow is waived when either the frame condition or the frame seal condition is
            ' Missing.
            If Me.cboFrameSealInflow.Text.Length <= 0 And Not Me.chkFrameConditionMissing.Checked And Not Me.chkFrameSealConditionMissing.Checked Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboFrameSealInflow)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Frame Seal Inflow"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboFrameSealInflow.Focus()
                ValidateFields = True
                Exit Function
            End If


            ' Sound excludes the other five ring condition boxes. The ring group has no Missing
            ' box, so the chain only adds the Cracked-Broken pair.
            If Me.chkRingConditionSound.Checked Then
                If Me.chkRingConditionBroken.Checked Or _
                    Me.chkRingConditionCorroded.Checked Or _
                    Me.chkRingConditionCracked.Checked Or _
                    Me.chkRingConditionLeaking.Checked Or _
                    Me.chkRingConditionPoorInstallation.Checked Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(chkRingConditionSound)
                    End If
                    If bolShowMessage Then MessageBox.Show("Ring Condition cannot be sound and any other condition type.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ValidateFields = True
                    Exit Function
                End If
            ElseIf Me.chkRingConditionBroken.Checked And Me.chkRingConditionCracked.Checked Then
                ' This pair is checked only when Sound is unchecked. Broken with Cracked fails,
                ' while either one with Leaking or Corroded passes.
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkRingConditionBroken)
                End If
                If bolShowMessage Then MessageBox.Show("Ring Condition cannot be cracked and broken.", "Invalid Field Combination", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            ' This follows the same NONE rule as the insert group. An empty ring type is not NONE,
            ' so with no boxes checked the condition message comes before the ring type message.
            If Me.chkRingConditionSound.Checked = False And _
                Me.chkRingConditionBroken.Checked = False And _
                Me.chkRingConditionCorroded.Checked = False And _
                Me.chkRingConditionCracked.Checked = False And _
                Me.chkRingConditionLeaking.Checked = False And _
                Me.chkRingConditionPoorInstallation.Checked = False And _
                Me.cboRingType.Text.ToUpper() <> "NONE" Then

                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(chkRingConditionSound)
                End If
                If bolShowMessage Then MessageBox.Show("A Ring Condition must be selected.", csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidateFields = True
                Exit Function
            End If

            ' The message names this control Adjustment Ring Type.
            If Me.cboRingType.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboRingType)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Adjustment Ring Type"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboRingType.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' The ring type is non-empty by this point, so only a type other than NONE, in any
            ' case, requires a material.
            If Me.cboAdjustmentRingMaterial.Text.Length <= 0 And Me.cboRingType.Text.ToUpper() <> "NONE" Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboAdjustmentRingMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Adjustment Ring Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboAdjustmentRingMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Level2 requires the chimney depth, and Level1 requires cboChimneyII on the next
            ' check. A Level that is neither requires neither.
            If Level = InspectionLevel.Level2 AndAlso Me.txtChimneyDepth.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtChimneyDepth)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Chimney Depth"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtChimneyDepth.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' The message text "Chimney InI" is shown as written here.
            If Level = InspectionLevel.Level1 AndAlso cboChimneyII.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboChimneyII)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Chimney InI"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboChimneyII.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Chimney material is required at every level.
            If Me.cboChimneyMaterial.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboChimneyMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Chimney Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboChimneyMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Cone depth is Level2 only, while cone type and material below apply at every level.
            If Level = InspectionLevel.Level2 AndAlso Me.txtConeDepth.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtConeDepth)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cone Depth"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtConeDepth.Focus()
                ValidateFields = True
                Exit Function
            End If

            If Me.cboConeType.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboConeType)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cone Type"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboConeType.Focus()
                ValidateFields = True
                Exit Function
            End If

            If Me.cboConeMaterial.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboConeMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Cone Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboConeMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Wall depth is Level2 only, while wall material applies at every level.
            If Level = InspectionLevel.Level2 AndAlso Me.txtWallDepth.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtWallDepth)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Wall Depth"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtWallDepth.Focus()
                ValidateFields = True
                Exit Function
            End If

            If Me.cboWallMaterial.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboWallMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Wall Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboWallMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' The number of steps is checked only for non-empty text. It is not parsed, so any
            ' text passes.
            If Me.txtStepNumber.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(txtStepNumber)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Number of Steps"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then txtStepNumber.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Step material is waived only when the step count text is exactly "0". The texts "00"
            ' or " 0", or any non-numeric text, still require a material.
            If Me.cboStepMaterial.Text.Length <= 0 And Me.txtStepNumber.Text <> "0" Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboStepMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Step Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboStepMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Bench present is required at every level. Its value then controls the bench material
            ' check below.
            If Me.cboBenchPresent.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboBenchPresent)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Bench Present"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboBenchPresent.Focus()
                ValidateFields = True
                Exit Function
            End If


            ' Material is required only at Level2 and only when bench present is not NONE, in any
            ' case. Bench present is already known to be non-empty from the check above.
            If Me.cboBenchMaterial.Text.Length <= 0 AndAlso Level = InspectionLevel.Level2 AndAlso Me.cboBenchPresent.Text.ToUpper() <> "NONE" Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboBenchMaterial)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Bench Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboBenchMaterial.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Channel installed is required at every level.
            If Me.cboChannelInstalled.Text.Length <= 0 Then
                If Not SkipFocusOnValidate Then
                    Me.tabHeader.SelectedTab = GetTabPage(cboChannelInstalled)
                End If
                If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Channel Installed"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Not SkipFocusOnValidate Then cboChannelInstalled.Focus()
                ValidateFields = True
                Exit Function
            End If

            ' Channel material, type and exposure are required only at Level2 and have no waivers.
            If Level = InspectionLevel.Level2 Then
                If Me.cboChannelMaterial.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(cboChannelMaterial)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Channel Material"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then cboChannelMaterial.Focus()
                    ValidateFields = True
                    Exit Function
                End If

                If Me.cboChannelType.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(cboChannelType)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Channel Type"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then cboChannelType.Focus()
                    ValidateFields = True
                    Exit Function
                End If

                If Me.cboChannelExposure.Text.Length <= 0 Then
                    If Not SkipFocusOnValidate Then
                        Me.tabHeader.SelectedTab = GetTabPage(cboChannelExposure)
                    End If
                    If bolShowMessage Then MessageBox.Show(csRequiredFieldMessage.Replace("FIELD_NAME", "Channel Exposure"), csRequiredFieldCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not SkipFocusOnValidate Then cboChannelExposure.Focus()
                    ValidateFields = True
                    Exit Function
                End If
            End If

            ' False, meaning valid, is returned only by falling through every check above without
            ' an early exit.
            ValidateFields = False

        Catch ex As Exception
            ' Any exception during validation is treated as invalid, including one from
            ' ValidateChildren or SearchControls. The Catch shows no message and changes no focus,
            ' so the caller sees only True.
            ValidateFields = True
        End Try
    End Function

#End Region
End Class
