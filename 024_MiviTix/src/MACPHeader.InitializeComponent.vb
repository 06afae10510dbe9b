Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tabHeader = New System.Windows.Forms.TabControl
        Me.tbpGeneralAsset = New System.Windows.Forms.TabPage
        Me.fraGPSInfo = New System.Windows.Forms.GroupBox
        Me.tspGPS = New System.Windows.Forms.ToolStrip
        Me.tspbConfigureGPS = New System.Windows.Forms.ToolStripButton
        Me.tspbGetGPS = New System.Windows.Forms.ToolStripButton
        Me.cboGPSAccuracy = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblGPSAccuracy = New MiviTix.PTLabel
        Me.txtGPSCoordinateSystem = New System.Windows.Forms.TextBox
        Me.lblGPSCoordinateSystem = New MiviTix.PTLabel
        Me.txtGPSZ = New MiviTix.TextBoxExtraInfo
        Me.lblGPSZ = New MiviTix.PTLabel
        Me.txtGPSY = New MiviTix.TextBoxExtraInfo
        Me.lblGPSY = New MiviTix.PTLabel
        Me.txtGPSX = New MiviTix.TextBoxExtraInfo
        Me.lblGPSX = New MiviTix.PTLabel
        Me.cboAccessPointType = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblAccessPointType = New MiviTix.PTLabel
        Me.cboRunoffPotential = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblRunoffPotential = New MiviTix.PTLabel
        Me.cboLocationCode = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblLocationCode = New MiviTix.PTLabel
        Me.txtCategory = New System.Windows.Forms.TextBox
        Me.lblCategory = New MiviTix.PTLabel
        Me.txtYearRehabilitated = New System.Windows.Forms.TextBox
        Me.txtYearBuilt = New System.Windows.Forms.TextBox
        Me.lblYearBuilt = New MiviTix.PTLabel
        Me.cboMHUse = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblMHUse = New MiviTix.PTLabel
        Me.txtRimToGrade = New System.Windows.Forms.TextBox
        Me.lblRimToGrade = New MiviTix.PTLabel
        Me.txtGradeToInvert = New System.Windows.Forms.TextBox
        Me.lblGradeToInvert = New MiviTix.PTLabel
        Me.txtRimToInvert = New System.Windows.Forms.TextBox
        Me.lblRimToInvert = New MiviTix.PTLabel
        Me.txtManholeNumber = New System.Windows.Forms.TextBox
        Me.lblManholeNumber = New MiviTix.PTLabel
        Me.txtCity = New System.Windows.Forms.TextBox
        Me.lblCity = New MiviTix.PTLabel
        Me.txtStreet = New System.Windows.Forms.TextBox
        Me.lblStreet = New MiviTix.PTLabel
        Me.txtDrainageArea = New System.Windows.Forms.TextBox
        Me.lblDrainageArea = New MiviTix.PTLabel
        Me.txtSystemOwner = New System.Windows.Forms.TextBox
        Me.lblSystemOwner = New MiviTix.PTLabel
        Me.lblYearRehabilitated = New MiviTix.PTLabel
        Me.tbpProjectInfo = New System.Windows.Forms.TabPage
        Me.txtAdditionalInfo = New System.Windows.Forms.TextBox
        Me.lblAdditionalInfo = New MiviTix.PTLabel
        Me.txtProject = New System.Windows.Forms.TextBox
        Me.lblProject = New MiviTix.PTLabel
        Me.txtWorkOrder = New System.Windows.Forms.TextBox
        Me.lblWorkOrder = New MiviTix.PTLabel
        Me.txtPONumber = New System.Windows.Forms.TextBox
        Me.lblPONumber = New MiviTix.PTLabel
        Me.txtSurveyCustomer = New System.Windows.Forms.TextBox
        Me.lblSurveyCustomer = New MiviTix.PTLabel
        Me.tbpGeneralInspection = New System.Windows.Forms.TabPage
        Me.txtAddtionalComponentInfo = New System.Windows.Forms.TextBox
        Me.lblAdditionalComponentInfo = New MiviTix.PTLabel
        Me.cboEvidenceSurcharge = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboInspectionLevel = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblInspectionLevel = New MiviTix.PTLabel
        Me.txtDateCleaned = New MiviTix.GaldeVio
        Me.txtPressureValue = New System.Windows.Forms.TextBox
        Me.lblPressureValue = New MiviTix.PTLabel
        Me.lblEvidenceSurcharge = New MiviTix.PTLabel
        Me.txtDate = New MiviTix.GaldeVio
        Me.fraSurfaceType = New System.Windows.Forms.GroupBox
        Me.chkST_ZZ = New System.Windows.Forms.CheckBox
        Me.chkST_GR = New System.Windows.Forms.CheckBox
        Me.chkST_GD = New System.Windows.Forms.CheckBox
        Me.chkST_CC = New System.Windows.Forms.CheckBox
        Me.chkST_CO = New System.Windows.Forms.CheckBox
        Me.chkST_AS = New System.Windows.Forms.CheckBox
        Me.lblInspectionStatus = New MiviTix.PTLabel
        Me.lblWeather = New MiviTix.PTLabel
        Me.lblDateCleaned = New MiviTix.PTLabel
        Me.lblPrecleaning = New MiviTix.PTLabel
        Me.lblPurpose = New MiviTix.PTLabel
        Me.txtMediaNumber = New System.Windows.Forms.TextBox
        Me.lblMediaNumber = New MiviTix.PTLabel
        Me.txtLocationDetails = New System.Windows.Forms.TextBox
        Me.lblLocationDetails = New MiviTix.PTLabel
        Me.txtTime = New System.Windows.Forms.TextBox
        Me.lblDate = New MiviTix.PTLabel
        Me.txtCertificateNumber = New System.Windows.Forms.TextBox
        Me.lblCertificateNumber = New MiviTix.PTLabel
        Me.txtSurveyorName = New System.Windows.Forms.TextBox
        Me.lblSurveyorName = New MiviTix.PTLabel
        Me.cboInspectionStatus = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboWeather = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboPrecleaning = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboPurpose = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblTime = New MiviTix.PTLabel
        Me.tbpCover = New System.Windows.Forms.TabPage
        Me.lblCoverFit = New MiviTix.PTLabel
        Me.fraCoverBearingSurface = New System.Windows.Forms.GroupBox
        Me.txtCoverBearingSurfaceDiameter = New System.Windows.Forms.TextBox
        Me.lblCoverBearingSurfaceDiameter = New MiviTix.PTLabel
        Me.txtCoverBearingSurfaceDiameterWidth = New System.Windows.Forms.TextBox
        Me.lblCoverBearingSurfaceDiameterWidth = New MiviTix.PTLabel
        Me.lblCoverMaterial = New MiviTix.PTLabel
        Me.fraCoverGeometry = New System.Windows.Forms.GroupBox
        Me.cboCoverShape = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblCoverShape = New MiviTix.PTLabel
        Me.txtCoverSize = New System.Windows.Forms.TextBox
        Me.lblCoverSize1 = New MiviTix.PTLabel
        Me.lblCoverSize = New MiviTix.PTLabel
        Me.txtCoverSizeWidth = New System.Windows.Forms.TextBox
        Me.lblCoverSize2 = New MiviTix.PTLabel
        Me.fraHoles = New System.Windows.Forms.GroupBox
        Me.cboHoleDiameter = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.txtHoleNumber = New System.Windows.Forms.TextBox
        Me.lblHoleDiameter = New MiviTix.PTLabel
        Me.lblHoleNumber = New MiviTix.PTLabel
        Me.fraCoverCondition = New System.Windows.Forms.GroupBox
        Me.chkCC_RestraintMissing = New System.Windows.Forms.CheckBox
        Me.chkCC_RestraintDefective = New System.Windows.Forms.CheckBox
        Me.chkCC_Missing = New System.Windows.Forms.CheckBox
        Me.chkCC_Corroded = New System.Windows.Forms.CheckBox
        Me.chkCC_BoltsMissing = New System.Windows.Forms.CheckBox
        Me.chkCC_Broken = New System.Windows.Forms.CheckBox
        Me.chkCC_Cracked = New System.Windows.Forms.CheckBox
        Me.chkCC_Sound = New System.Windows.Forms.CheckBox
        Me.fraCoverTypes = New System.Windows.Forms.GroupBox
        Me.chkCT_HatchDouble = New System.Windows.Forms.CheckBox
        Me.chkCT_HatchSingle = New System.Windows.Forms.CheckBox
        Me.chkCT_Lamphole = New System.Windows.Forms.CheckBox
        Me.chkCT_Locking = New System.Windows.Forms.CheckBox
        Me.chkCT_InnerCover = New System.Windows.Forms.CheckBox
        Me.chkCT_Bolted = New System.Windows.Forms.CheckBox
        Me.chkCT_Gasketed = New System.Windows.Forms.CheckBox
        Me.chkCT_Vented = New System.Windows.Forms.CheckBox
        Me.chkCT_Solid = New System.Windows.Forms.CheckBox
        Me.cboCoverFit = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboCoverMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.tbpInsert = New System.Windows.Forms.TabPage
        Me.lblInsertType = New MiviTix.PTLabel
        Me.fraInsertCondition = New System.Windows.Forms.GroupBox
        Me.chkInsertConditionCorroded = New System.Windows.Forms.CheckBox
        Me.chkInsertConditionInsertFell = New System.Windows.Forms.CheckBox
        Me.chkInsertConditionCracked = New System.Windows.Forms.CheckBox
        Me.chkInsertConditionLeaking = New System.Windows.Forms.CheckBox
        Me.chkInsertConditionPoor = New System.Windows.Forms.CheckBox
        Me.chkInsertConditionSound = New System.Windows.Forms.CheckBox
        Me.cboInsertType = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.tbpFrameRing = New System.Windows.Forms.TabPage
        Me.lblRingMaterial = New MiviTix.PTLabel
        Me.cboAdjustmentRingMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.txtRingAdjustmentHeight = New System.Windows.Forms.TextBox
        Me.lblRingAdjustmentHeight = New MiviTix.PTLabel
        Me.fraRingCondition = New System.Windows.Forms.GroupBox
        Me.chkRingConditionLeaking = New System.Windows.Forms.CheckBox
        Me.chkRingConditionPoorInstallation = New System.Windows.Forms.CheckBox
        Me.chkRingConditionCorroded = New System.Windows.Forms.CheckBox
        Me.chkRingConditionBroken = New System.Windows.Forms.CheckBox
        Me.chkRingConditionCracked = New System.Windows.Forms.CheckBox
        Me.chkRingConditionSound = New System.Windows.Forms.CheckBox
        Me.lblRingType = New MiviTix.PTLabel
        Me.lblFrameSealInflow = New MiviTix.PTLabel
        Me.txtFrameDepth = New System.Windows.Forms.TextBox
        Me.lblFrameDepth = New MiviTix.PTLabel
        Me.txtFrameOffsetDistance = New System.Windows.Forms.TextBox
        Me.lblFrameOffsetDistance = New MiviTix.PTLabel
        Me.txtFrameClearOpeningDiameter = New System.Windows.Forms.TextBox
        Me.lblFrameClearOpeningDiameter = New MiviTix.PTLabel
        Me.fraFrameSealCondition = New System.Windows.Forms.GroupBox
        Me.chkFrameSealConditionMissing = New System.Windows.Forms.CheckBox
        Me.chkFrameSealConditionOffset = New System.Windows.Forms.CheckBox
        Me.chkFrameSealConditionCracked = New System.Windows.Forms.CheckBox
        Me.chkFrameSealConditionLoose = New System.Windows.Forms.CheckBox
        Me.chkFrameSealConditionSound = New System.Windows.Forms.CheckBox
        Me.fraFrameCondition = New System.Windows.Forms.GroupBox
        Me.chkFrameConditionMissing = New System.Windows.Forms.CheckBox
        Me.chkFrameConditionCoated = New System.Windows.Forms.CheckBox
        Me.chkFrameConditionCorroded = New System.Windows.Forms.CheckBox
        Me.chkFrameConditionBroken = New System.Windows.Forms.CheckBox
        Me.chkFrameConditionCracked = New System.Windows.Forms.CheckBox
        Me.chkFrameConditionSound = New System.Windows.Forms.CheckBox
        Me.fraFrameBearingSurface = New System.Windows.Forms.GroupBox
        Me.txtFrameBearingSurfaceDepth = New System.Windows.Forms.TextBox
        Me.lblFrameBearingSurfaceDepth = New MiviTix.PTLabel
        Me.txtFrameBearingSurfaceWidth = New System.Windows.Forms.TextBox
        Me.lblFrameBearingSurfaceWidth = New MiviTix.PTLabel
        Me.lblFrameMaterial = New MiviTix.PTLabel
        Me.cboRingType = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboFrameSealInflow = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboFrameMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.tbpChimneyCone = New System.Windows.Forms.TabPage
        Me.fraCone = New System.Windows.Forms.GroupBox
        Me.txtConeDepth = New System.Windows.Forms.TextBox
        Me.lblConeType = New MiviTix.PTLabel
        Me.cboConeMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboConeType = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblConeMaterial = New MiviTix.PTLabel
        Me.lblExteriorConeCoating = New MiviTix.PTLabel
        Me.lblConeDepth = New MiviTix.PTLabel
        Me.cboExteriorConeCoating = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboInteriorConeCoating = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblInteriorConeCoating = New MiviTix.PTLabel
        Me.fraChimney = New System.Windows.Forms.GroupBox
        Me.lblExteriorChimneyCoating = New MiviTix.PTLabel
        Me.cboExteriorChimneyCoating = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblInteriorChimneyCoating = New MiviTix.PTLabel
        Me.cboInteriorChimneyCoating = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblChimneyMaterial2 = New MiviTix.PTLabel
        Me.cboChimneyMaterial2 = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.txtChimneyDepth = New System.Windows.Forms.TextBox
        Me.lblChimneyDepth = New MiviTix.PTLabel
        Me.txtChimneyClearOpeningDiameter = New System.Windows.Forms.TextBox
        Me.lblChimneyClearOpeningDiameter = New MiviTix.PTLabel
        Me.lblChimneyII = New MiviTix.PTLabel
        Me.cboChimneyII = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblChimneyMaterial = New MiviTix.PTLabel
        Me.cboChimneyMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.tbpWallBenchChannel = New System.Windows.Forms.TabPage
        Me.fraChannel = New System.Windows.Forms.GroupBox
        Me.cboChannelInstalled = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblChannelExposure = New MiviTix.PTLabel
        Me.cboChannelExposure = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblChannelType = New MiviTix.PTLabel
        Me.cboChannelType = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblChannelInstalled = New MiviTix.PTLabel
        Me.lblChannelMaterial = New MiviTix.PTLabel
        Me.cboChannelMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.fraBench = New System.Windows.Forms.GroupBox
        Me.cboBenchPresent = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.cboBenchMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblBenchMaterial = New MiviTix.PTLabel
        Me.cboBenchCoating = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblBenchCoating = New MiviTix.PTLabel
        Me.lblBenchPresent = New MiviTix.PTLabel
        Me.fraWall = New System.Windows.Forms.GroupBox
        Me.txtStepNumber = New System.Windows.Forms.TextBox
        Me.lblStepNumber = New MiviTix.PTLabel
        Me.lblStepMaterial = New MiviTix.PTLabel
        Me.cboStepMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.txtWallWidth = New System.Windows.Forms.TextBox
        Me.lblWallWidth = New MiviTix.PTLabel
        Me.txtWallDiameter = New System.Windows.Forms.TextBox
        Me.lblWallDiameter = New MiviTix.PTLabel
        Me.lblExteriorWallCoating = New MiviTix.PTLabel
        Me.cboExteriorWallCoating = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.lblInteriorWallCoating = New MiviTix.PTLabel
        Me.cboInteriorWallCoating = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.txtWallDepth = New System.Windows.Forms.TextBox
        Me.lblWallDepth = New MiviTix.PTLabel
        Me.lblWallMaterial = New MiviTix.PTLabel
        Me.cboWallMaterial = New PTMACPComboCtl.PTMACPCombo(Me.components)
        Me.tbpCustom = New System.Windows.Forms.TabPage
        Me.imlGPS = New System.Windows.Forms.ImageList(Me.components)
        Me.tabHeader.SuspendLayout()
        Me.tbpGeneralAsset.SuspendLayout()
        Me.fraGPSInfo.SuspendLayout()
        Me.tspGPS.SuspendLayout()
        Me.tbpProjectInfo.SuspendLayout()
        Me.tbpGeneralInspection.SuspendLayout()
        Me.fraSurfaceType.SuspendLayout()
        Me.tbpCover.SuspendLayout()
        Me.fraCoverBearingSurface.SuspendLayout()
        Me.fraCoverGeometry.SuspendLayout()
        Me.fraHoles.SuspendLayout()
        Me.fraCoverCondition.SuspendLayout()
        Me.fraCoverTypes.SuspendLayout()
        Me.tbpInsert.SuspendLayout()
        Me.fraInsertCondition.SuspendLayout()
        Me.tbpFrameRing.SuspendLayout()
        Me.fraRingCondition.SuspendLayout()
        Me.fraFrameSealCondition.SuspendLayout()
        Me.fraFrameCondition.SuspendLayout()
        Me.fraFrameBearingSurface.SuspendLayout()
        Me.tbpChimneyCone.SuspendLayout()
        Me.fraCone.SuspendLayout()
        Me.fraChimney.SuspendLayout()
        Me.tbpWallBenchChannel.SuspendLayout()
        Me.fraChannel.SuspendLayout()
        Me.fraBench.SuspendLayout()
        Me.fraWall.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabHeader
        '
        Me.tabHeader.Controls.Add(Me.tbpGeneralAsset)
        Me.tabHeader.Controls.Add(Me.tbpProjectInfo)
        Me.tabHeader.Controls.Add(Me.tbpGeneralInspection)
        Me.tabHeader.Controls.Add(Me.tbpCover)
        Me.tabHeader.Controls.Add(Me.tbpInsert)
        Me.tabHeader.Controls.Add(Me.tbpFrameRing)
        Me.tabHeader.Controls.Add(Me.tbpChimneyCone)
        Me.tabHeader.Controls.Add(Me.tbpWallBenchChannel)
        Me.tabHeader.Controls.Add(Me.tbpCustom)
        Me.tabHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabHeader.Location = New System.Drawing.Point(0, 0)
        Me.tabHeader.Multiline = True
        Me.tabHeader.Name = "tabHeader"
        Me.tabHeader.SelectedIndex = 0
        Me.tabHeader.Size = New System.Drawing.Size(396, 615)
        Me.tabHeader.TabIndex = 0
        '
        'tbpGeneralAsset
        '
        Me.tbpGeneralAsset.Controls.Add(Me.fraGPSInfo)
        Me.tbpGeneralAsset.Controls.Add(Me.cboAccessPointType)
        Me.tbpGeneralAsset.Controls.Add(Me.lblAccessPointType)
        Me.tbpGeneralAsset.Controls.Add(Me.cboRunoffPotential)
        Me.tbpGeneralAsset.Controls.Add(Me.lblRunoffPotential)
        Me.tbpGeneralAsset.Controls.Add(Me.cboLocationCode)
        Me.tbpGeneralAsset.Controls.Add(Me.lblLocationCode)
        Me.tbpGeneralAsset.Controls.Add(Me.txtCategory)
        Me.tbpGeneralAsset.Controls.Add(Me.lblCategory)
        Me.tbpGeneralAsset.Controls.Add(Me.txtYearRehabilitated)
        Me.tbpGeneralAsset.Controls.Add(Me.txtYearBuilt)
        Me.tbpGeneralAsset.Controls.Add(Me.lblYearBuilt)
        Me.tbpGeneralAsset.Controls.Add(Me.cboMHUse)
        Me.tbpGeneralAsset.Controls.Add(Me.lblMHUse)
        Me.tbpGeneralAsset.Controls.Add(Me.txtRimToGrade)
        Me.tbpGeneralAsset.Controls.Add(Me.lblRimToGrade)
        Me.tbpGeneralAsset.Controls.Add(Me.txtGradeToInvert)
        Me.tbpGeneralAsset.Controls.Add(Me.lblGradeToInvert)
        Me.tbpGeneralAsset.Controls.Add(Me.txtRimToInvert)
        Me.tbpGeneralAsset.Controls.Add(Me.lblRimToInvert)
        Me.tbpGeneralAsset.Controls.Add(Me.txtManholeNumber)
        Me.tbpGeneralAsset.Controls.Add(Me.lblManholeNumber)
        Me.tbpGeneralAsset.Controls.Add(Me.txtCity)
        Me.tbpGeneralAsset.Controls.Add(Me.lblCity)
        Me.tbpGeneralAsset.Controls.Add(Me.txtStreet)
        Me.tbpGeneralAsset.Controls.Add(Me.lblStreet)
        Me.tbpGeneralAsset.Controls.Add(Me.txtDrainageArea)
        Me.tbpGeneralAsset.Controls.Add(Me.lblDrainageArea)
        Me.tbpGeneralAsset.Controls.Add(Me.txtSystemOwner)
        Me.tbpGeneralAsset.Controls.Add(Me.lblSystemOwner)
        Me.tbpGeneralAsset.Controls.Add(Me.lblYearRehabilitated)
        Me.tbpGeneralAsset.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbpGeneralAsset.Location = New System.Drawing.Point(4, 40)
        Me.tbpGeneralAsset.Name = "tbpGeneralAsset"
        Me.tbpGeneralAsset.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpGeneralAsset.Size = New System.Drawing.Size(388, 571)
        Me.tbpGeneralAsset.TabIndex = 0
        Me.tbpGeneralAsset.Text = "General Asset"
        Me.tbpGeneralAsset.UseVisualStyleBackColor = True
        '
        'fraGPSInfo
        '
        Me.fraGPSInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraGPSInfo.Controls.Add(Me.tspGPS)
        Me.fraGPSInfo.Controls.Add(Me.cboGPSAccuracy)
        Me.fraGPSInfo.Controls.Add(Me.lblGPSAccuracy)
        Me.fraGPSInfo.Controls.Add(Me.txtGPSCoordinateSystem)
        Me.fraGPSInfo.Controls.Add(Me.lblGPSCoordinateSystem)
        Me.fraGPSInfo.Controls.Add(Me.txtGPSZ)
        Me.fraGPSInfo.Controls.Add(Me.lblGPSZ)
        Me.fraGPSInfo.Controls.Add(Me.txtGPSY)
        Me.fraGPSInfo.Controls.Add(Me.lblGPSY)
        Me.fraGPSInfo.Controls.Add(Me.txtGPSX)
        Me.fraGPSInfo.Controls.Add(Me.lblGPSX)
        Me.fraGPSInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraGPSInfo.Location = New System.Drawing.Point(6, 393)
        Me.fraGPSInfo.Name = "fraGPSInfo"
        Me.fraGPSInfo.Size = New System.Drawing.Size(376, 106)
        Me.fraGPSInfo.TabIndex = 15
        Me.fraGPSInfo.TabStop = False
        Me.fraGPSInfo.Text = "GPS Information"
        '
        'tspGPS
        '
        Me.tspGPS.AutoSize = False
        Me.tspGPS.CanOverflow = False
        Me.tspGPS.Dock = System.Windows.Forms.DockStyle.None
        Me.tspGPS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tspGPS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tspbConfigureGPS, Me.tspbGetGPS})
        Me.tspGPS.Location = New System.Drawing.Point(17, 17)
        Me.tspGPS.Name = "tspGPS"
        Me.tspGPS.Size = New System.Drawing.Size(48, 25)
        Me.tspGPS.TabIndex = 32
        '
        'tspbConfigureGPS
        '
        Me.tspbConfigureGPS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tspbConfigureGPS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tspbConfigureGPS.Name = "tspbConfigureGPS"
        Me.tspbConfigureGPS.Size = New System.Drawing.Size(23, 22)
        Me.tspbConfigureGPS.Text = "ToolStripButton1"
        Me.tspbConfigureGPS.ToolTipText = "Configure GPS…"
        '
        'tspbGetGPS
        '
        Me.tspbGetGPS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tspbGetGPS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tspbGetGPS.Name = "tspbGetGPS"
        Me.tspbGetGPS.Size = New System.Drawing.Size(23, 22)
        Me.tspbGetGPS.Text = "ToolStripButton1"
        Me.tspbGetGPS.ToolTipText = "Get GPS Coordinates"
        '
        'cboGPSAccuracy
        '
        Me.cboGPSAccuracy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboGPSAccuracy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGPSAccuracy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboGPSAccuracy.FormattingEnabled = True
        Me.cboGPSAccuracy.Items.AddRange(New Object() {"", "Sub-Meter", "Nearest Meter", "Survey Level"})
        Me.cboGPSAccuracy.Location = New System.Drawing.Point(123, 74)
        Me.cboGPSAccuracy.MaxDropDownItems = 25
        Me.cboGPSAccuracy.Name = "cboGPSAccuracy"
        Me.cboGPSAccuracy.SelectedRow = Nothing
        Me.cboGPSAccuracy.Size = New System.Drawing.Size(247, 21)
        Me.cboGPSAccuracy.TabIndex = 4
        Me.cboGPSAccuracy.Table = Nothing
        Me.cboGPSAccuracy.Tag = "GPS_Accuracy"
        '
        'lblGPSAccuracy
        '
        Me.lblGPSAccuracy.AutoSize = True
        Me.lblGPSAccuracy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSAccuracy.Location = New System.Drawing.Point(61, 77)
        Me.lblGPSAccuracy.Name = "lblGPSAccuracy"
        Me.lblGPSAccuracy.Size = New System.Drawing.Size(55, 13)
        Me.lblGPSAccuracy.TabIndex = 28
        Me.lblGPSAccuracy.Tag = "GPS_Accuracy"
        Me.lblGPSAccuracy.Text = "Accuracy:"
        Me.lblGPSAccuracy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGPSCoordinateSystem
        '
        Me.txtGPSCoordinateSystem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGPSCoordinateSystem.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGPSCoordinateSystem.Location = New System.Drawing.Point(123, 47)
        Me.txtGPSCoordinateSystem.Name = "txtGPSCoordinateSystem"
        Me.txtGPSCoordinateSystem.Size = New System.Drawing.Size(247, 21)
        Me.txtGPSCoordinateSystem.TabIndex = 3
        Me.txtGPSCoordinateSystem.Tag = "Coordinate_System"
        '
        'lblGPSCoordinateSystem
        '
        Me.lblGPSCoordinateSystem.AutoSize = True
        Me.lblGPSCoordinateSystem.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSCoordinateSystem.Location = New System.Drawing.Point(14, 50)
        Me.lblGPSCoordinateSystem.Name = "lblGPSCoordinateSystem"
        Me.lblGPSCoordinateSystem.Size = New System.Drawing.Size(102, 13)
        Me.lblGPSCoordinateSystem.TabIndex = 26
        Me.lblGPSCoordinateSystem.Tag = "Coordinate_System"
        Me.lblGPSCoordinateSystem.Text = "Coordiante System:"
        Me.lblGPSCoordinateSystem.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGPSZ
        '
        Me.txtGPSZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGPSZ.ExtraTag = ""
        Me.txtGPSZ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGPSZ.Location = New System.Drawing.Point(285, 20)
        Me.txtGPSZ.Name = "txtGPSZ"
        Me.txtGPSZ.Size = New System.Drawing.Size(85, 21)
        Me.txtGPSZ.TabIndex = 2
        Me.txtGPSZ.Tag = "Elevation"
        '
        'lblGPSZ
        '
        Me.lblGPSZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblGPSZ.AutoSize = True
        Me.lblGPSZ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSZ.Location = New System.Drawing.Point(262, 23)
        Me.lblGPSZ.Name = "lblGPSZ"
        Me.lblGPSZ.Size = New System.Drawing.Size(17, 13)
        Me.lblGPSZ.TabIndex = 24
        Me.lblGPSZ.Tag = "Elevation"
        Me.lblGPSZ.Text = "Z:"
        Me.lblGPSZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGPSY
        '
        Me.txtGPSY.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGPSY.ExtraTag = ""
        Me.txtGPSY.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGPSY.Location = New System.Drawing.Point(153, 20)
        Me.txtGPSY.Name = "txtGPSY"
        Me.txtGPSY.Size = New System.Drawing.Size(58, 21)
        Me.txtGPSY.TabIndex = 1
        Me.txtGPSY.Tag = "Northing"
        '
        'lblGPSY
        '
        Me.lblGPSY.AutoSize = True
        Me.lblGPSY.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSY.Location = New System.Drawing.Point(130, 23)
        Me.lblGPSY.Name = "lblGPSY"
        Me.lblGPSY.Size = New System.Drawing.Size(17, 13)
        Me.lblGPSY.TabIndex = 22
        Me.lblGPSY.Tag = "Northing"
        Me.lblGPSY.Text = "Y:"
        Me.lblGPSY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGPSX
        '
        Me.txtGPSX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGPSX.ExtraTag = ""
        Me.txtGPSX.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGPSX.Location = New System.Drawing.Point(28, 20)
        Me.txtGPSX.Name = "txtGPSX"
        Me.txtGPSX.Size = New System.Drawing.Size(57, 21)
        Me.txtGPSX.TabIndex = 0
        Me.txtGPSX.Tag = "Easting"
        '
        'lblGPSX
        '
        Me.lblGPSX.AutoSize = True
        Me.lblGPSX.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGPSX.Location = New System.Drawing.Point(8, 23)
        Me.lblGPSX.Name = "lblGPSX"
        Me.lblGPSX.Size = New System.Drawing.Size(17, 13)
        Me.lblGPSX.TabIndex = 20
        Me.lblGPSX.Tag = "Easting"
        Me.lblGPSX.Text = "X:"
        Me.lblGPSX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboAccessPointType
        '
        Me.cboAccessPointType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAccessPointType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccessPointType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAccessPointType.FormattingEnabled = True
        Me.cboAccessPointType.Items.AddRange(New Object() {"", "Manhole", "Wastewater Access", "Other Special Chamber", "Meter", "Wet Well", "Junction Box", "Clean Out Property", "Clean Out Mainline", "Clean Out House", "Catch Basin"})
        Me.cboAccessPointType.Location = New System.Drawing.Point(129, 366)
        Me.cboAccessPointType.MaxDropDownItems = 25
        Me.cboAccessPointType.Name = "cboAccessPointType"
        Me.cboAccessPointType.SelectedRow = Nothing
        Me.cboAccessPointType.Size = New System.Drawing.Size(251, 21)
        Me.cboAccessPointType.TabIndex = 14
        Me.cboAccessPointType.Table = Nothing
        Me.cboAccessPointType.Tag = "Access_Type"
        '
        'lblAccessPointType
        '
        Me.lblAccessPointType.AutoSize = True
        Me.lblAccessPointType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccessPointType.Location = New System.Drawing.Point(24, 369)
        Me.lblAccessPointType.Name = "lblAccessPointType"
        Me.lblAccessPointType.Size = New System.Drawing.Size(98, 13)
        Me.lblAccessPointType.TabIndex = 28
        Me.lblAccessPointType.Tag = "Access_Type"
        Me.lblAccessPointType.Text = "Access Point Type:"
        Me.lblAccessPointType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboRunoffPotential
        '
        Me.cboRunoffPotential.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboRunoffPotential.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRunoffPotential.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboRunoffPotential.FormattingEnabled = True
        Me.cboRunoffPotential.Items.AddRange(New Object() {"", "None", "Sheeting", "Ponding", "Inundated"})
        Me.cboRunoffPotential.Location = New System.Drawing.Point(129, 339)
        Me.cboRunoffPotential.MaxDropDownItems = 25
        Me.cboRunoffPotential.Name = "cboRunoffPotential"
        Me.cboRunoffPotential.SelectedRow = Nothing
        Me.cboRunoffPotential.Size = New System.Drawing.Size(251, 21)
        Me.cboRunoffPotential.TabIndex = 13
        Me.cboRunoffPotential.Table = Nothing
        Me.cboRunoffPotential.Tag = "Potential_for_Runoff"
        '
        'lblRunoffPotential
        '
        Me.lblRunoffPotential.AutoSize = True
        Me.lblRunoffPotential.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunoffPotential.Location = New System.Drawing.Point(33, 342)
        Me.lblRunoffPotential.Name = "lblRunoffPotential"
        Me.lblRunoffPotential.Size = New System.Drawing.Size(89, 13)
        Me.lblRunoffPotential.TabIndex = 26
        Me.lblRunoffPotential.Tag = "Potential_for_Runoff"
        Me.lblRunoffPotential.Text = "Runoff Potential:"
        Me.lblRunoffPotential.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboLocationCode
        '
        Me.cboLocationCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboLocationCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLocationCode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboLocationCode.FormattingEnabled = True
        Me.cboLocationCode.Items.AddRange(New Object() {"", "Main Highway - Urban", "Main Highway - Suburban/Rural", "Light Highway", "Easement/Right of Way", "Woods", "Sidewalk", "Parking Lot", "Alley", "Ditch", "Building", "Creek", "Railway", "Airport", "Yard", "Other"})
        Me.cboLocationCode.Location = New System.Drawing.Point(129, 312)
        Me.cboLocationCode.MaxDropDownItems = 25
        Me.cboLocationCode.Name = "cboLocationCode"
        Me.cboLocationCode.SelectedRow = Nothing
        Me.cboLocationCode.Size = New System.Drawing.Size(251, 21)
        Me.cboLocationCode.TabIndex = 12
        Me.cboLocationCode.Table = Nothing
        Me.cboLocationCode.Tag = "Location_Code"
        '
        'lblLocationCode
        '
        Me.lblLocationCode.AutoSize = True
        Me.lblLocationCode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocationCode.Location = New System.Drawing.Point(43, 315)
        Me.lblLocationCode.Name = "lblLocationCode"
        Me.lblLocationCode.Size = New System.Drawing.Size(79, 13)
        Me.lblLocationCode.TabIndex = 24
        Me.lblLocationCode.Tag = "Location_Code"
        Me.lblLocationCode.Text = "Location Code:"
        Me.lblLocationCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCategory
        '
        Me.txtCategory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCategory.Location = New System.Drawing.Point(129, 285)
        Me.txtCategory.MaxLength = 1
        Me.txtCategory.Name = "txtCategory"
        Me.txtCategory.Size = New System.Drawing.Size(30, 21)
        Me.txtCategory.TabIndex = 11
        Me.txtCategory.Tag = "Category"
        '
        'lblCategory
        '
        Me.lblCategory.AutoSize = True
        Me.lblCategory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCategory.Location = New System.Drawing.Point(66, 288)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(56, 13)
        Me.lblCategory.TabIndex = 22
        Me.lblCategory.Tag = "Category"
        Me.lblCategory.Text = "Category:"
        Me.lblCategory.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYearRehabilitated
        '
        Me.txtYearRehabilitated.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtYearRehabilitated.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearRehabilitated.Location = New System.Drawing.Point(246, 258)
        Me.txtYearRehabilitated.MaxLength = 4
        Me.txtYearRehabilitated.Name = "txtYearRehabilitated"
        Me.txtYearRehabilitated.Size = New System.Drawing.Size(136, 21)
        Me.txtYearRehabilitated.TabIndex = 10
        Me.txtYearRehabilitated.Tag = "Year_Renewed"
        '
        'txtYearBuilt
        '
        Me.txtYearBuilt.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYearBuilt.Location = New System.Drawing.Point(129, 258)
        Me.txtYearBuilt.MaxLength = 4
        Me.txtYearBuilt.Name = "txtYearBuilt"
        Me.txtYearBuilt.Size = New System.Drawing.Size(111, 21)
        Me.txtYearBuilt.TabIndex = 9
        Me.txtYearBuilt.Tag = "Year_Built"
        '
        'lblYearBuilt
        '
        Me.lblYearBuilt.AutoSize = True
        Me.lblYearBuilt.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYearBuilt.Location = New System.Drawing.Point(17, 261)
        Me.lblYearBuilt.Name = "lblYearBuilt"
        Me.lblYearBuilt.Size = New System.Drawing.Size(105, 13)
        Me.lblYearBuilt.TabIndex = 18
        Me.lblYearBuilt.Tag = "Year_Built"
        Me.lblYearBuilt.Text = "Year Built/Renewed:"
        Me.lblYearBuilt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboMHUse
        '
        Me.cboMHUse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMHUse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMHUse.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMHUse.FormattingEnabled = True
        Me.cboMHUse.Items.AddRange(New Object() {"", "Sanitary", "Stormwater", "Processes", "Combined", "Force Main", "Other"})
        Me.cboMHUse.Location = New System.Drawing.Point(129, 231)
        Me.cboMHUse.MaxDropDownItems = 25
        Me.cboMHUse.Name = "cboMHUse"
        Me.cboMHUse.SelectedRow = Nothing
        Me.cboMHUse.Size = New System.Drawing.Size(251, 21)
        Me.cboMHUse.TabIndex = 8
        Me.cboMHUse.Table = Nothing
        Me.cboMHUse.Tag = "MH_Use"
        '
        'lblMHUse
        '
        Me.lblMHUse.AutoSize = True
        Me.lblMHUse.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMHUse.Location = New System.Drawing.Point(75, 234)
        Me.lblMHUse.Name = "lblMHUse"
        Me.lblMHUse.Size = New System.Drawing.Size(47, 13)
        Me.lblMHUse.TabIndex = 16
        Me.lblMHUse.Tag = "MH_Use"
        Me.lblMHUse.Text = "MH Use:"
        Me.lblMHUse.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRimToGrade
        '
        Me.txtRimToGrade.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRimToGrade.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRimToGrade.Location = New System.Drawing.Point(129, 204)
        Me.txtRimToGrade.MaxLength = 6
        Me.txtRimToGrade.Name = "txtRimToGrade"
        Me.txtRimToGrade.Size = New System.Drawing.Size(251, 21)
        Me.txtRimToGrade.TabIndex = 7
        Me.txtRimToGrade.Tag = "Rim_to_Grade"
        '
        'lblRimToGrade
        '
        Me.lblRimToGrade.AutoSize = True
        Me.lblRimToGrade.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRimToGrade.Location = New System.Drawing.Point(49, 207)
        Me.lblRimToGrade.Name = "lblRimToGrade"
        Me.lblRimToGrade.Size = New System.Drawing.Size(73, 13)
        Me.lblRimToGrade.TabIndex = 14
        Me.lblRimToGrade.Tag = "Rim_to_Grade"
        Me.lblRimToGrade.Text = "Rim to Grade:"
        Me.lblRimToGrade.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGradeToInvert
        '
        Me.txtGradeToInvert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGradeToInvert.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGradeToInvert.Location = New System.Drawing.Point(129, 177)
        Me.txtGradeToInvert.MaxLength = 6
        Me.txtGradeToInvert.Name = "txtGradeToInvert"
        Me.txtGradeToInvert.Size = New System.Drawing.Size(251, 21)
        Me.txtGradeToInvert.TabIndex = 6
        Me.txtGradeToInvert.Tag = "Grade_to_Invert"
        '
        'lblGradeToInvert
        '
        Me.lblGradeToInvert.AutoSize = True
        Me.lblGradeToInvert.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGradeToInvert.Location = New System.Drawing.Point(36, 180)
        Me.lblGradeToInvert.Name = "lblGradeToInvert"
        Me.lblGradeToInvert.Size = New System.Drawing.Size(86, 13)
        Me.lblGradeToInvert.TabIndex = 12
        Me.lblGradeToInvert.Tag = "Grade_to_Invert"
        Me.lblGradeToInvert.Text = "Grade to Invert:"
        Me.lblGradeToInvert.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRimToInvert
        '
        Me.txtRimToInvert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRimToInvert.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRimToInvert.Location = New System.Drawing.Point(129, 150)
        Me.txtRimToInvert.MaxLength = 6
        Me.txtRimToInvert.Name = "txtRimToInvert"
        Me.txtRimToInvert.Size = New System.Drawing.Size(251, 21)
        Me.txtRimToInvert.TabIndex = 5
        Me.txtRimToInvert.Tag = "Rim_to_Invert"
        '
        'lblRimToInvert
        '
        Me.lblRimToInvert.AutoSize = True
        Me.lblRimToInvert.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRimToInvert.Location = New System.Drawing.Point(48, 153)
        Me.lblRimToInvert.Name = "lblRimToInvert"
        Me.lblRimToInvert.Size = New System.Drawing.Size(74, 13)
        Me.lblRimToInvert.TabIndex = 10
        Me.lblRimToInvert.Tag = "Rim_to_Invert"
        Me.lblRimToInvert.Text = "Rim to Invert:"
        Me.lblRimToInvert.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtManholeNumber
        '
        Me.txtManholeNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtManholeNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtManholeNumber.Location = New System.Drawing.Point(129, 123)
        Me.txtManholeNumber.Name = "txtManholeNumber"
        Me.txtManholeNumber.Size = New System.Drawing.Size(251, 21)
        Me.txtManholeNumber.TabIndex = 4
        Me.txtManholeNumber.Tag = "Manhole_Number"
        '
        'lblManholeNumber
        '
        Me.lblManholeNumber.AutoSize = True
        Me.lblManholeNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblManholeNumber.Location = New System.Drawing.Point(31, 126)
        Me.lblManholeNumber.Name = "lblManholeNumber"
        Me.lblManholeNumber.Size = New System.Drawing.Size(91, 13)
        Me.lblManholeNumber.TabIndex = 8
        Me.lblManholeNumber.Tag = "Manhole_Number"
        Me.lblManholeNumber.Text = "Manhole Number:"
        Me.lblManholeNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCity
        '
        Me.txtCity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCity.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCity.Location = New System.Drawing.Point(129, 96)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(251, 21)
        Me.txtCity.TabIndex = 3
        Me.txtCity.Tag = "City"
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCity.Location = New System.Drawing.Point(92, 99)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(30, 13)
        Me.lblCity.TabIndex = 6
        Me.lblCity.Tag = "City"
        Me.lblCity.Text = "City:"
        Me.lblCity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStreet
        '
        Me.txtStreet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStreet.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStreet.Location = New System.Drawing.Point(129, 69)
        Me.txtStreet.Name = "txtStreet"
        Me.txtStreet.Size = New System.Drawing.Size(251, 21)
        Me.txtStreet.TabIndex = 2
        Me.txtStreet.Tag = "Street"
        '
        'lblStreet
        '
        Me.lblStreet.AutoSize = True
        Me.lblStreet.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStreet.Location = New System.Drawing.Point(81, 72)
        Me.lblStreet.Name = "lblStreet"
        Me.lblStreet.Size = New System.Drawing.Size(41, 13)
        Me.lblStreet.TabIndex = 4
        Me.lblStreet.Tag = "Street"
        Me.lblStreet.Text = "Street:"
        Me.lblStreet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDrainageArea
        '
        Me.txtDrainageArea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDrainageArea.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDrainageArea.Location = New System.Drawing.Point(129, 42)
        Me.txtDrainageArea.Name = "txtDrainageArea"
        Me.txtDrainageArea.Size = New System.Drawing.Size(251, 21)
        Me.txtDrainageArea.TabIndex = 1
        Me.txtDrainageArea.Tag = "Drainage_Area"
        '
        'lblDrainageArea
        '
        Me.lblDrainageArea.AutoSize = True
        Me.lblDrainageArea.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDrainageArea.Location = New System.Drawing.Point(42, 45)
        Me.lblDrainageArea.Name = "lblDrainageArea"
        Me.lblDrainageArea.Size = New System.Drawing.Size(80, 13)
        Me.lblDrainageArea.TabIndex = 2
        Me.lblDrainageArea.Tag = "Drainage_Area"
        Me.lblDrainageArea.Text = "Drainage Area:"
        Me.lblDrainageArea.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSystemOwner
        '
        Me.txtSystemOwner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSystemOwner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSystemOwner.Location = New System.Drawing.Point(129, 15)
        Me.txtSystemOwner.Name = "txtSystemOwner"
        Me.txtSystemOwner.Size = New System.Drawing.Size(251, 21)
        Me.txtSystemOwner.TabIndex = 0
        Me.txtSystemOwner.Tag = "Owner"
        '
        'lblSystemOwner
        '
        Me.lblSystemOwner.AutoSize = True
        Me.lblSystemOwner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSystemOwner.Location = New System.Drawing.Point(41, 18)
        Me.lblSystemOwner.Name = "lblSystemOwner"
        Me.lblSystemOwner.Size = New System.Drawing.Size(81, 13)
        Me.lblSystemOwner.TabIndex = 0
        Me.lblSystemOwner.Tag = "Owner"
        Me.lblSystemOwner.Text = "System Owner:"
        Me.lblSystemOwner.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblYearRehabilitated
        '
        Me.lblYearRehabilitated.AutoSize = True
        Me.lblYearRehabilitated.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYearRehabilitated.Location = New System.Drawing.Point(36, 261)
        Me.lblYearRehabilitated.Name = "lblYearRehabilitated"
        Me.lblYearRehabilitated.Size = New System.Drawing.Size(81, 13)
        Me.lblYearRehabilitated.TabIndex = 20
        Me.lblYearRehabilitated.Tag = "Year_Renewed"
        Me.lblYearRehabilitated.Text = "Year Renewed:"
        Me.lblYearRehabilitated.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblYearRehabilitated.Visible = False
        '
        'tbpProjectInfo
        '
        Me.tbpProjectInfo.Controls.Add(Me.txtAdditionalInfo)
        Me.tbpProjectInfo.Controls.Add(Me.lblAdditionalInfo)
        Me.tbpProjectInfo.Controls.Add(Me.txtProject)
        Me.tbpProjectInfo.Controls.Add(Me.lblProject)
        Me.tbpProjectInfo.Controls.Add(Me.txtWorkOrder)
        Me.tbpProjectInfo.Controls.Add(Me.lblWorkOrder)
        Me.tbpProjectInfo.Controls.Add(Me.txtPONumber)
        Me.tbpProjectInfo.Controls.Add(Me.lblPONumber)
        Me.tbpProjectInfo.Controls.Add(Me.txtSurveyCustomer)
        Me.tbpProjectInfo.Controls.Add(Me.lblSurveyCustomer)
        Me.tbpProjectInfo.Location = New System.Drawing.Point(4, 40)
        Me.tbpProjectInfo.Name = "tbpProjectInfo"
        Me.tbpProjectInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpProjectInfo.Size = New System.Drawing.Size(388, 571)
        Me.tbpProjectInfo.TabIndex = 13
        Me.tbpProjectInfo.Text = "Project Info"
        Me.tbpProjectInfo.UseVisualStyleBackColor = True
        '
        'txtAdditionalInfo
        '
        Me.txtAdditionalInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAdditionalInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAdditionalInfo.Location = New System.Drawing.Point(129, 123)
        Me.txtAdditionalInfo.Multiline = True
        Me.txtAdditionalInfo.Name = "txtAdditionalInfo"
        Me.txtAdditionalInfo.Size = New System.Drawing.Size(254, 56)
        Me.txtAdditionalInfo.TabIndex = 4
        Me.txtAdditionalInfo.Tag = "Additional_Info"
        '
        'lblAdditionalInfo
        '
        Me.lblAdditionalInfo.AutoSize = True
        Me.lblAdditionalInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdditionalInfo.Location = New System.Drawing.Point(42, 126)
        Me.lblAdditionalInfo.Name = "lblAdditionalInfo"
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub
#End Region

End Class
