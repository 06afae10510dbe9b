' Public members of the manhole header control: demo data filling, record loading driven by the
' MHID property, and settings passed on to the tab control, date pickers and fonts. Loading hinges
' on shared flags. Assigning a new MHID calls GetData only while mbolChangeOnID is True, and each
' load clears mbolLoadFirst and mbolModified. AddNew and LoadFirst force that flag on for one
' assignment and then restore the caller's value. Setters that must reach every child control
' (read-only state, fonts, clearing, demo filling) hand a callback to SearchControls instead of
' touching controls one by one.
Imports PT.ADODB
Imports System.Runtime.InteropServices
Imports PT.PTMACPCombo
Imports PT.Reporting
Imports PT.PTGps
Imports Microsoft.InteropFormTools
Imports PT.MACPHelperLib 'GPS stuff
Imports MiviTix.MACPHeader.LanguageKeys

Partial Public Class MACPHeader
    Inherits UserControl

#Region "Interop"

    ''' <summary>
    ''' Fills the form with sample data. It works in stages: empty required text boxes get fixed
    ''' values, empty combos get a random row, the condition check boxes are ticked, and
    ''' level-specific fields are filled. When FillAllFields is True, many fields are then
    ''' overwritten whether or not they hold data. Last, DemoFillSearch runs over the controls. Any
    ''' exception ends the fill silently, and the fields set before it keep their values.
    ''' </summary>
    Public Sub DemoFill(Optional ByVal FillAllFields As Boolean = False)

        ' Each text test uses Length <= 0, so only a truly empty box is filled. A box holding only
        ' spaces keeps its content.
        Try
            'Required Fields
            If txtStreet.Text.Length <= 0 Then txtStreet.Text = "Any Street"
            If txtCity.Text.Length <= 0 Then txtCity.Text = "Any City"
            If txtManholeNumber.Text.Length <= 0 Then txtManholeNumber.Text = "MH 101-Test"
            If txtSurveyorName.Text.Length <= 0 Then txtSurveyorName.Text = "Miles Davis"
            If txtCertificateNumber.Text.Length <= 0 Then txtCertificateNumber.Text = "ABDC-1234"

            'Required by most reports
            If txtCoverSize.Text.Length <= 0 Then txtCoverSize.Text = "36"
            If txtCoverSizeWidth.Text.Length <= 0 Then txtCoverSizeWidth.Text = "36"

            If txtHoleNumber.Text.Length <= 0 Then txtHoleNumber.Text = "12"
            If txtFrameOffsetDistance.Text.Length <= 0 Then txtFrameOffsetDistance.Text = "12"

            If txtStepNumber.Text.Length <= 0 Then txtStepNumber.Text = "10"

            ' Unlike the text boxes, the date is always replaced with the current moment, even if
            ' one was already entered.
            txtDate.Value = Now
            ' Random.Next excludes its upper bound, so this picks an index from 1 to Count - 1 and
            ' never the first row. A table with fewer than two rows throws, which the Catch
            ' swallows, and every step after it is skipped.
            If cboMHUse.Text.Length <= 0 Then cboMHUse.SelectedRow = cboMHUse.Table.Rows(New Random().Next(1, cboMHUse.Table.Rows.Count)) 'MH use is only used in the stamp report
            If cboPurpose.Text.Length <= 0 Then cboPurpose.SelectedRow = cboPurpose.Table.Rows(New Random().Next(1, cboPurpose.Table.Rows.Count))
            If cboLocationCode.Text.Length <= 0 Then cboLocationCode.SelectedRow = cboLocationCode.Table.Rows(New Random().Next(1, cboLocationCode.Table.Rows.Count))
            If cboAccessPointType.Text.Length <= 0 Then cboAccessPointType.SelectedRow = cboAccessPointType.Table.Rows(New Random().Next(1, cboAccessPointType.Table.Rows.Count))
            If cboInspectionStatus.Text.Length <= 0 Then cboInspectionStatus.SelectedRow = cboInspectionStatus.Table.Rows(New Random().Next(1, cboInspectionStatus.Table.Rows.Count))
            If cboEvidenceSurcharge.Text.Length <= 0 Then cboEvidenceSurcharge.SelectedRow = cboEvidenceSurcharge.Table.Rows(New Random().Next(1, cboEvidenceSurcharge.Table.Rows.Count))

            'COVER
            If cboCoverShape.Text.Length <= 0 Then cboCoverShape.SelectedRow = cboCoverShape.Table.Rows(New Random().Next(1, cboCoverShape.Table.Rows.Count))
            If cboCoverMaterial.Text.Length <= 0 Then cboCoverMaterial.SelectedRow = cboCoverMaterial.Table.Rows(New Random().Next(1, cboCoverMaterial.Table.Rows.Count))
            If cboCoverFit.Text.Length <= 0 Then cboCoverFit.SelectedRow = cboCoverFit.Table.Rows(New Random().Next(1, cboCoverFit.Table.Rows.Count))
            If cboInsertType.Text.Length <= 0 Then cboInsertType.SelectedRow = cboInsertType.Table.Rows(New Random().Next(1, cboInsertType.Table.Rows.Count))

            'FRAME
            If cboRingType.Text.Length <= 0 Then cboRingType.SelectedRow = cboRingType.Table.Rows(New Random().Next(1, cboRingType.Table.Rows.Count))
            If cboAdjustmentRingMaterial.Text.Length <= 0 Then cboAdjustmentRingMaterial.SelectedRow = cboAdjustmentRingMaterial.Table.Rows(New Random().Next(1, cboAdjustmentRingMaterial.Table.Rows.Count))
            If cboFrameMaterial.Text.Length <= 0 Then cboFrameMaterial.SelectedRow = cboFrameMaterial.Table.Rows(New Random().Next(1, cboFrameMaterial.Table.Rows.Count))
            If cboFrameSealInflow.Text.Length <= 0 Then cboFrameSealInflow.SelectedRow = cboFrameSealInflow.Table.Rows(New Random().Next(1, cboFrameSealInflow.Table.Rows.Count))

            'CHIMNEY
            If cboChimneyMaterial.Text.Length <= 0 Then cboChimneyMaterial.SelectedRow = cboChimneyMaterial.Table.Rows(New Random().Next(1, cboChimneyMaterial.Table.Rows.Count))
            If cboChannelInstalled.Text.Length <= 0 Then cboChannelInstalled.SelectedRow = cboChannelInstalled.Table.Rows(New Random().Next(1, cboChannelInstalled.Table.Rows.Count))

            If cboConeType.Text.Length <= 0 Then cboConeType.SelectedRow = cboConeType.Table.Rows(New Random().Next(1, cboConeType.Table.Rows.Count))
            If cboConeMaterial.Text.Length <= 0 Then cboConeMaterial.SelectedRow = cboConeMaterial.Table.Rows(New Random().Next(1, cboConeMaterial.Table.Rows.Count))

            If cboWallMaterial.Text.Length <= 0 Then cboWallMaterial.SelectedRow = cboWallMaterial.Table.Rows(New Random().Next(1, cboWallMaterial.Table.Rows.Count))

            If cboStepMaterial.Text.Length <= 0 Then cboStepMaterial.SelectedRow = cboStepMaterial.Table.Rows(New Random().Next(1, cboStepMaterial.Table.Rows.Count))

            ' The lower bound of 2 skips the first two rows. This combo therefore needs at least
            ' three rows, or Next throws and the Catch ends the fill here.
            If cboBenchPresent.Text.Length <= 0 Then cboBenchPresent.SelectedRow = cboBenchPresent.Table.Rows(New Random().Next(2, cboBenchPresent.Table.Rows.Count))

            'DEFAULT CHECKBOXES
            chkCC_Broken.Checked = True
            ' This block of check boxes is set to True whatever its current state, unlike the
            ' empty-only tests above, so rerunning the fill re-ticks boxes the user cleared.
            chkCC_Corroded.Checked = True
            chkCC_BoltsMissing.Checked = True

            chkST_AS.Checked = True
            chkST_CC.Checked = True
            chkST_CO.Checked = True
            chkST_GD.Checked = True
            chkST_GR.Checked = True
            chkST_ZZ.Checked = True

            chkCT_Bolted.Checked = True
            chkCT_Gasketed.Checked = True
            chkCT_InnerCover.Checked = True
            chkCT_Locking.Checked = True
            chkCT_Vented.Checked = True

            chkInsertConditionCracked.Checked = True
            chkInsertConditionInsertFell.Checked = True
            chkInsertConditionLeaking.Checked = True
            chkInsertConditionPoor.Checked = True

            chkFrameConditionBroken.Checked = True
            chkFrameConditionCoated.Checked = True
            chkFrameConditionCorroded.Checked = True

            chkFrameSealConditionCracked.Checked = True
            chkFrameSealConditionLoose.Checked = True
            chkFrameSealConditionOffset.Checked = True

            chkRingConditionBroken.Checked = True
            chkRingConditionCorroded.Checked = True
            chkRingConditionLeaking.Checked = True
            chkRingConditionPoorInstallation.Checked = True


            'LEVEL 2
            If Me.Level = InspectionLevel.Level2 Then

                'LEVEL2 ONLY
                If txtRimToInvert.Text.Length <= 0 Then txtRimToInvert.Text = "12"
                ' Here and in the Level 2 lines around it, only empty boxes are filled. If
                ' FillAllFields is also set, some of these values are replaced below, e.g. grade
                ' to invert ends as "14", not "12".
                If txtGradeToInvert.Text.Length <= 0 Then txtGradeToInvert.Text = "12"
                If txtRimToGrade.Text.Length <= 0 Then txtRimToGrade.Text = "12"

                If txtCoverBearingSurfaceDiameter.Text.Length <= 0 Then txtCoverBearingSurfaceDiameter.Text = "36"
                If txtCoverBearingSurfaceDiameterWidth.Text.Length <= 0 Then txtCoverBearingSurfaceDiameterWidth.Text = "36"

                If txtFrameBearingSurfaceWidth.Text.Length <= 0 Then txtFrameBearingSurfaceWidth.Text = "36"
                If txtFrameBearingSurfaceDepth.Text.Length <= 0 Then txtFrameBearingSurfaceDepth.Text = "36"
                If txtFrameClearOpeningDiameter.Text.Length <= 0 Then txtFrameClearOpeningDiameter.Text = "36"

                If txtChimneyDepth.Text.Length <= 0 Then txtChimneyDepth.Text = "36"
                If txtConeDepth.Text.Length <= 0 Then txtConeDepth.Text = "36"
                If txtWallDepth.Text.Length <= 0 Then txtWallDepth.Text = "36"

                ' Level 2 combos start at index 0, so the first row can be picked here.
                If cboPrecleaning.Text.Length <= 0 Then cboPrecleaning.SelectedRow = cboPrecleaning.Table.Rows(New Random().Next(0, cboPrecleaning.Table.Rows.Count))

                If cboHoleDiameter.Text.Length <= 0 Then cboHoleDiameter.SelectedRow = cboHoleDiameter.Table.Rows(New Random().Next(0, cboHoleDiameter.Table.Rows.Count))

                If cboChannelMaterial.Text.Length <= 0 Then cboChannelMaterial.SelectedRow = cboChannelMaterial.Table.Rows(New Random().Next(0, cboChannelMaterial.Table.Rows.Count))
                If cboChannelType.Text.Length <= 0 Then cboChannelType.SelectedRow = cboChannelType.Table.Rows(New Random().Next(0, cboChannelType.Table.Rows.Count))
                If cboChannelExposure.Text.Length <= 0 Then cboChannelExposure.SelectedRow = cboChannelExposure.Table.Rows(New Random().Next(0, cboChannelExposure.Table.Rows.Count))

            Else 'LEVEL1 ONLY

                ' Level 1 fills just this one extra combo. The Level 2 measurements above stay
                ' empty unless FillAllFields sets them below.
                If cboChimneyII.Text.Length <= 0 Then cboChimneyII.SelectedRow = cboChimneyII.Table.Rows(New Random().Next(1, cboChimneyII.Table.Rows.Count))

            End If

            ' Nothing in this block checks for existing content. Every field named here is
            ' overwritten, and combos already chosen above get a fresh random row.
            If FillAllFields Then
                'EVERYTHING ELSE

                'GENERAL INFO
                txtSystemOwner.Text = "My Owner"
                txtDrainageArea.Text = "My Drainage"

                ' These two are set at every level, so Level 1 forms also receive rim and grade
                ' depths when everything is filled.
                txtRimToInvert.Text = "12"
                txtGradeToInvert.Text = "14"

                cboMHUse.SelectedRow = cboMHUse.Table.Rows(New Random().Next(1, cboMHUse.Table.Rows.Count))

                txtYearBuilt.Text = "1977"
                txtYearRehabilitated.Text = "1999"

                txtCategory.Text = "A"

                'INSPECTION
                cboLocationCode.SelectedRow = cboLocationCode.Table.Rows(New Random().Next(1, cboLocationCode.Table.Rows.Count))
                cboRunoffPotential.SelectedRow = cboRunoffPotential.Table.Rows(New Random().Next(1, cboRunoffPotential.Table.Rows.Count))
                cboAccessPointType.SelectedRow = cboAccessPointType.Table.Rows(New Random().Next(1, cboAccessPointType.Table.Rows.Count))

                'GPS
                txtGPSX.Text = "0"
                ' The GPS coordinates are fixed zeros rather than a real reading.
                txtGPSY.Text = "0"
                txtGPSZ.Text = "0"
                txtGPSCoordinateSystem.Text = "Decimal Degrees"
                cboGPSAccuracy.SelectedRow = cboGPSAccuracy.Table.Rows(New Random().Next(1, cboGPSAccuracy.Table.Rows.Count))

                'SURVEY 
                txtSurveyCustomer.Text = "My Survey Customer"
                txtProject.Text = "My Project"
                txtWorkOrder.Text = "My Work order"
                txtPONumber.Text = "My PO number"
                txtAdditionalInfo.Text = "Addition info goes here"

                txtDate.Value = Now
                ' Hour and minute are joined without padding, so 9:05 becomes "9:5".
                txtTime.Text = Now.Hour & ":" & Now.Minute
                txtMediaNumber.Text = "My Media Number"
                cboPurpose.SelectedRow = cboPurpose.Table.Rows(New Random().Next(1, cboPurpose.Table.Rows.Count))
                ' The cleaning date is set to the same current moment as the inspection date.
                txtDateCleaned.Value = Now
                cboWeather.SelectedRow = cboWeather.Table.Rows(New Random().Next(1, cboWeather.Table.Rows.Count))
                txtPressureValue.Text = "12"
                txtLocationDetails.Text = "Location information"

                'COVER
                txtCoverSize.Text = "36"
                txtCoverSizeWidth.Text = "36"
                txtCoverBearingSurfaceDiameter.Text = "48"
                txtCoverBearingSurfaceDiameterWidth.Text = "48"
                txtHoleNumber.Text = "12"
                ' These use a lower bound of 1. In the Level 2 block the same combos used 0, so
                ' with FillAllFields their first row is never picked.
                cboHoleDiameter.SelectedRow = cboHoleDiameter.Table.Rows(New Random().Next(1, cboHoleDiameter.Table.Rows.Count))
                cboCoverMaterial.SelectedRow = cboCoverMaterial.Table.Rows(New Random().Next(1, cboCoverMaterial.Table.Rows.Count))
                cboCoverFit.SelectedRow = cboCoverFit.Table.Rows(New Random().Next(1, cboCoverFit.Table.Rows.Count))
                cboInsertType.SelectedRow = cboInsertType.Table.Rows(New Random().Next(1, cboInsertType.Table.Rows.Count))

                'FRAME
                txtFrameBearingSurfaceDepth.Text = "12"
                txtFrameBearingSurfaceWidth.Text = "12"
                txtFrameClearOpeningDiameter.Text = "28"
                ' This replaces the "12" set earlier for an empty offset, leaving "0" whenever
                ' everything is filled.
                txtFrameOffsetDistance.Text = "0"
                txtFrameDepth.Text = "12"
                cboFrameMaterial.SelectedRow = cboFrameMaterial.Table.Rows(New Random().Next(1, cboFrameMaterial.Table.Rows.Count))
                cboFrameSealInflow.SelectedRow = cboFrameSealInflow.Table.Rows(New Random().Next(1, cboFrameSealInflow.Table.Rows.Count))

                'ADJUSTMENT RING
                txtRingAdjustmentHeight.Text = "12"
                cboRingType.SelectedRow = cboRingType.Table.Rows(New Random().Next(1, cboRingType.Table.Rows.Count))

                'CHIMNEY
                txtChimneyDepth.Text = "12"
                txtChimneyClearOpeningDiameter.Text = "24"
                cboChimneyII.SelectedRow = cboChimneyII.Table.Rows(New Random().Next(1, cboChimneyII.Table.Rows.Count))
                cboChimneyMaterial.SelectedRow = cboChimneyMaterial.Table.Rows(New Random().Next(1, cboChimneyMaterial.Table.Rows.Count))
                cboChimneyMaterial2.SelectedRow = cboChimneyMaterial2.Table.Rows(New Random().Next(1, cboChimneyMaterial2.Table.Rows.Count))
                cboInteriorChimneyCoating.SelectedRow = cboInteriorChimneyCoating.Table.Rows(New Random().Next(1, cboInteriorChimneyCoating.Table.Rows.Count))
                cboExteriorChimneyCoating.SelectedRow = cboExteriorChimneyCoating.Table.Rows(New Random().Next(1, cboExteriorChimneyCoating.Table.Rows.Count))

                'CONE
                txtConeDepth.Text = "13"
                cboConeType.SelectedRow = cboConeType.Table.Rows(New Random().Next(1, cboConeType.Table.Rows.Count))
                cboConeMaterial.SelectedRow = cboConeMaterial.Table.Rows(New Random().Next(1, cboConeMaterial.Table.Rows.Count))
                cboExteriorConeCoating.SelectedRow = cboExteriorConeCoating.Table.Rows(New Random().Next(1, cboExteriorConeCoating.Table.Rows.Count))
                cboInteriorConeCoating.SelectedRow = cboInteriorConeCoating.Table.Rows(New Random().Next(1, cboInteriorConeCoating.Table.Rows.Count))

                'WALL
                txtWallDepth.Text = "12"
                txtWallDiameter.Text = "15"
                txtWallWidth.Text = "15"
                cboWallMaterial.SelectedRow = cboWallMaterial.Table.Rows(New Random().Next(1, cboWallMaterial.Table.Rows.Count))
                cboInteriorWallCoating.SelectedRow = cboInteriorWallCoating.Table.Rows(New Random().Next(1, cboInteriorWallCoating.Table.Rows.Count))
                cboExteriorWallCoating.SelectedRow = cboExteriorWallCoating.Table.Rows(New Random().Next(1, cboExteriorWallCoating.Table.Rows.Count))

                'STEP
                txtStepNumber.Text = "12"
                ' The step count "12" set just above replaces the "10" used when only required
                ' fields are filled.
                cboStepMaterial.SelectedRow = cboStepMaterial.Table.Rows(New Random().Next(1, cboStepMaterial.Table.Rows.Count))

                'BENCH
                cboBenchMaterial.SelectedRow = cboBenchMaterial.Table.Rows(New Random().Next(1, cboBenchMaterial.Table.Rows.Count))
                cboBenchCoating.SelectedRow = cboBenchCoating.Table.Rows(New Random().Next(1, cboBenchCoating.Table.Rows.Count))

                'CHANNEL
                cboChannelInstalled.SelectedRow = cboChannelInstalled.Table.Rows(New Random().Next(1, cboChannelInstalled.Table.Rows.Count))
                cboChannelMaterial.SelectedRow = cboChannelMaterial.Table.Rows(New Random().Next(1, cboChannelMaterial.Table.Rows.Count))
                cboChannelType.SelectedRow = cboChannelType.Table.Rows(New Random().Next(1, cboChannelType.Table.Rows.Count))
                cboChannelExposure.SelectedRow = cboChannelExposure.Table.Rows(New Random().Next(1, cboChannelExposure.Table.Rows.Count))

            End If

            ' Runs on both paths once the direct fills are done. The naming-convention field
            ' dictionary is wrapped in an object array and passed as the callback's argument.
            Call SearchControls(AddressOf DemoFillSearch, Nothing, New Object() {mdictNamingConventionFields}, False, Nothing, Operation.And)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Moves the control to a new, unsaved record by setting MHID to Integer.MinValue with loading
    ''' forced on, so the setter calls GetData. If MHID is already Integer.MinValue, the setter sees
    ''' no change and nothing reloads.
    ''' </summary>
    Public Sub AddNew()
        ' The caller's flag is saved so that one temporary override does not change later MHID
        ' assignments.
        Dim bolOldChangeOnID As Boolean = mbolChangeOnID
        mbolChangeOnID = True
        Me.MHID = Integer.MinValue
        mbolChangeOnID = bolOldChangeOnID
    End Sub

    Public Sub LoadFirst()
        Dim bolOldChangeOnID As Boolean = mbolChangeOnID
        mbolChangeOnID = True
        ' The flag must be set before MHID changes so GetData sees it. If MHID is already
        ' Integer.MinValue, the setter skips the reload, so it is done here instead.
        mbolLoadFirst = True
        Me.MHID = Integer.MinValue
        ' The setter clears mbolLoadFirst whenever it reloads. For example, from MHID 42 it loads
        ' and clears the flag, so this block is skipped. From Integer.MinValue it does nothing,
        ' the flag is still True, and the load happens here.
        If mbolLoadFirst Then
            Call GetData()
            mbolLoadFirst = False
            mbolModified = False
        End If
        ' Restored even when the load ran here, so later assignments follow the caller's setting
        ' again.
        mbolChangeOnID = bolOldChangeOnID
    End Sub

    Public Sub ClearData()
        ' Clearing is delegated entirely to the Clear callback, applied to each control
        ' SearchControls visits.
        Call SearchControls(AddressOf Clear, Nothing, Nothing, False, Nothing, Operation.And)
    End Sub

    Public Property SkipFocusOnValidate As Boolean

    ''' <summary>
    ''' The getter reads only txtDate. The setter writes both pickers, so they share a format only
    ''' when it is set through this property.
    ''' </summary>
    Public Property DateFormat() As String
        Get
            Return txtDate.CustomFormat
        End Get
        Set(ByVal Value As String)
            txtDate.CustomFormat = Value
            txtDateCleaned.CustomFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Unit labels are rebuilt only when the value actually changes. Setting the same value again
    ''' does no work.
    ''' </summary>
    Public Property MetricUnits() As Boolean
        Get
            Return mbolMetricUnits
        End Get
        Set(ByVal Value As Boolean)
            If mbolMetricUnits <> Value Then
                mbolMetricUnits = Value
                SetUnitLabels()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same tab index as DisplayTabIndex, but lets an invalid index raise its
    ''' exception to the caller.
    ''' </summary>
    Public Property SelectedTabIndex() As Integer
        Get
            Return tabHeader.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            tabHeader.SelectedIndex = Value
        End Set
    End Property


    ''' <summary>
    ''' True after edits since the last load. Each load through MHID, LoadFirst or RetrieveData
    ''' resets it to False.
    ''' </summary>
    Public ReadOnly Property HeaderChanged() As Boolean
        Get
            Return mbolModified
        End Get
    End Property

    ''' <summary>
    ''' Stores the path as given, with no check that it exists.
    ''' </summary>
    Public Property VideoPath() As String
        Get
            Return mstrMPEGPath
        End Get
        Set(ByVal Value As String)
            mstrMPEGPath = Value
        End Set
    End Property


#Region "Outside Access to UI components"

    ''' <summary>
    ''' Gates whether a new MHID triggers GetData. Changing it here has no effect until the next
    ''' MHID assignment.
    ''' </summary>
    Public Property ChangeOnID() As Boolean
        Get
            Return mbolChangeOnID
        End Get
        Set(ByVal Value As Boolean)
            mbolChangeOnID = Value
        End Set
    End Property

    ''' <summary>
    ''' Any exception from an invalid index, such as one past the last tab, is swallowed, and the
    ''' current tab stays selected.
    ''' </summary>
    Public Property DisplayTabIndex() As Integer
        Get
            Return tabHeader.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            Try
                tabHeader.SelectedIndex = Value
            Catch ex As Exception

            End Try
        End Set
    End Property


    ''' <summary>
    ''' The setter ignores a value equal to the current one. When loading is enabled, it calls
    ''' GetData and then marks the header as freshly loaded and unmodified.
    ''' </summary>
    Public Property MHID() As Integer
        Get
            Return CInt(mlngMHID)
        End Get
        Set(ByVal Value As Integer)
            If mlngMHID <> Value Then
                mlngMHID = Value
                If mbolChangeOnID Then
                    Call GetData()
                    mbolLoadFirst = False
                    mbolModified = False
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a new array of the field names. With three fields, strKeys(2) gives slots 0 to 2.
    ''' When mdictFields is Nothing, the result is an empty array rather than Nothing.
    ''' </summary>
    Public ReadOnly Property FieldKeys As String()
        Get
            If mdictFields IsNot Nothing Then
                Dim strKeys(mdictFields.Count - 1) As String
                mdictFields.Keys.CopyTo(strKeys, 0)
                Return strKeys
            Else
                Return New String() {}
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns mdictFields as held, which may be Nothing. FieldKeys guards that case; this property
    ''' does not.
    ''' </summary>
    Public ReadOnly Property Fields() As MiviTix.Fields
        Get
            Return mdictFields
        End Get
    End Property

    ''' <summary>
    ''' Each assignment reads MACPMajorVersion from the database at DBPath. A numeric value below 5
    ''' forces read-only regardless of the request: "4.2" gives 4.2 &lt; 5, so False becomes True,
    ''' while "5" or a non-numeric value leaves the request as is. Controls and check boxes are
    ''' updated only when the state really changes.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return mbolReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Dim varVersion As String = PTADO.VariableGet(DBPath, "MACPMajorVersion")
            If Not String.IsNullOrEmpty(varVersion) AndAlso varVersion.Length >= 1 AndAlso IsNumeric(varVersion) AndAlso Val(varVersion) < 5 Then
                Value = True
            End If
            If mbolReadOnly <> Value Then
                mbolReadOnly = Value
                Call SearchControls(AddressOf SetReadOnly, Nothing, Nothing, False, Nothing, Operation.And)
                'FOR IF MACP GBLPROCESSTYPE IS CHANGED IN SETTINGS
                Call ValidateCheckboxes()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The comparison ignores case. Assigning "c:\data\a.mdb" over "C:\Data\a.mdb" keeps the old
    ''' casing and stored value.
    ''' </summary>
    Public Property DBPath() As String
        Get
            Return mstrDBPath
        End Get
        Set(ByVal Value As String)
            If String.Compare(DBPath, Value, True) <> 0 Then
                mstrDBPath = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Shadows the base Font and hides it from COM. Setting it also pushes the font to every child
    ''' control through UpdateFont.
    ''' </summary>
    <ComVisible(False)> _
   Public Shadows Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Font)
            MyBase.Font = value
            Call SearchControls(AddressOf UpdateFont, Nothing, Nothing, False, Nothing, Operation.And)
        End Set
    End Property

    Public ReadOnly Property Version() As String
        Get
            ' Application.ProductVersion reports the hosting application's version, not a value
            ' kept by this control.
            Return Application.ProductVersion
        End Get
    End Property


    ''' <summary>
    ''' Need the ability to set different tabs to different positions
    ''' </summary>
    Public Property TabAligment As TabAlignment
        Get
            Return tabHeader.Alignment
        End Get
        Set(ByVal value As TabAlignment)
            tabHeader.Alignment = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new font with the current family and the given size, then re-applies fonts to the
    ''' children. A size the Font constructor rejects, such as 0, is swallowed and the old font
    ''' stays.
    ''' </summary>
    Public Property FontSize As Single
        Get
            Return MyBase.Font.Size
        End Get
        Set(value As Single)
            Try
                MyBase.Font = New System.Drawing.Font(MyBase.Font.Name, value)
                Call SearchControls(AddressOf UpdateFont, Nothing, Nothing, False, Nothing, Operation.And)
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Keeps the current size and changes only the family. Any failure while creating or applying
    ''' the font is swallowed, leaving the previous font in place.
    ''' </summary>
    Public Property FontName As String
        Get
            Return MyBase.Font.Name
        End Get
        Set(value As String)
            Try
                MyBase.Font = New System.Drawing.Font(value, MyBase.Font.Size)
                Call SearchControls(AddressOf UpdateFont, Nothing, Nothing, False, Nothing, Operation.And)
            Catch ex As Exception

            End Try
        End Set
    End Property

    'Adding a public function to allow retrieve data to be called typically 
    'for forms that look through a contract form and index the Data Grid Index ID
    Public Function RetrieveData() As Boolean
        ' Calls GetData directly, regardless of ChangeOnID, and judges success by MHID >= 1. A new
        ' record at Integer.MinValue, or an ID of 0, returns False.
        Call GetData()
        mbolLoadFirst = False
        mbolModified = False
        Return MHID >= 1
    End Function

    ''' <summary>
    ''' Builds a file name from the "MH MPEG FILTER" setting. A timestamp name ending in ".ptv" is
    ''' used when ValidateFields(False) returns True, when the filter contains no "{", or on any
    ''' exception. Otherwise ResolveName replaces the filter's placeholders from the controls.
    ''' </summary>
    Public Function ResolveNamingConvention() As String
        Dim strFilterResolved = ""
        Try
            'Verify that all required fields are completed
            If ValidateFields(False) Then
                Return Me.RemoveInvalidCharacters(Now.ToString) & ".ptv"
            End If
            strFilterResolved = PTADO.VariableGet(mstrDBPath, "MH MPEG FILTER")
            ' If VariableGet returns Nothing, IndexOf throws, and the Catch falls back to the
            ' timestamp name.
            If strFilterResolved.IndexOf("{") < 0 Then
                'no naming convention
                Return Me.RemoveInvalidCharacters(Now.ToString) & ".ptv"
            End If
            ' The filter text is passed both as the callback argument and as the starting value
            ' that the Replace operation transforms.
            strFilterResolved = SearchControls(AddressOf ResolveName, Nothing, New Object() {strFilterResolved}, True, strFilterResolved, Operation.Replace)

            ' On this path no ".ptv" is added; the name is whatever the resolved filter produces,
            ' minus invalid characters.
            Return RemoveInvalidCharacters(strFilterResolved)

        Catch ex As Exception
            Return Me.RemoveInvalidCharacters(Now.ToString) & ".ptv"
        End Try
    End Function


#End Region ' Existing external members.

#End Region ' Interop.

End Class
