Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        '
        'lblAdditionalInfo
        '
        Me.lblAdditionalInfo.Size = New System.Drawing.Size(81, 13)
        Me.lblAdditionalInfo.TabIndex = 44
        Me.lblAdditionalInfo.Tag = "Additional_Info"
        Me.lblAdditionalInfo.Text = "Additional Info:"
        Me.lblAdditionalInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProject
        '
        Me.txtProject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProject.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProject.Location = New System.Drawing.Point(129, 42)
        Me.txtProject.Name = "txtProject"
        Me.txtProject.Size = New System.Drawing.Size(254, 21)
        Me.txtProject.TabIndex = 1
        Me.txtProject.Tag = "Project"
        '
        'lblProject
        '
        Me.lblProject.AutoSize = True
        Me.lblProject.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProject.Location = New System.Drawing.Point(78, 45)
        Me.lblProject.Name = "lblProject"
        Me.lblProject.Size = New System.Drawing.Size(45, 13)
        Me.lblProject.TabIndex = 42
        Me.lblProject.Tag = "Project"
        Me.lblProject.Text = "Project:"
        Me.lblProject.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtWorkOrder
        '
        Me.txtWorkOrder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWorkOrder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWorkOrder.Location = New System.Drawing.Point(129, 69)
        Me.txtWorkOrder.Name = "txtWorkOrder"
        Me.txtWorkOrder.Size = New System.Drawing.Size(254, 21)
        Me.txtWorkOrder.TabIndex = 2
        Me.txtWorkOrder.Tag = "WorkOrder"
        '
        'lblWorkOrder
        '
        Me.lblWorkOrder.AutoSize = True
        Me.lblWorkOrder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWorkOrder.Location = New System.Drawing.Point(56, 72)
        Me.lblWorkOrder.Name = "lblWorkOrder"
        Me.lblWorkOrder.Size = New System.Drawing.Size(67, 13)
        Me.lblWorkOrder.TabIndex = 40
        Me.lblWorkOrder.Tag = "WorkOrder"
        Me.lblWorkOrder.Text = "Work Order:"
        Me.lblWorkOrder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPONumber
        '
        Me.txtPONumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPONumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPONumber.Location = New System.Drawing.Point(129, 96)
        Me.txtPONumber.Name = "txtPONumber"
        Me.txtPONumber.Size = New System.Drawing.Size(254, 21)
        Me.txtPONumber.TabIndex = 3
        Me.txtPONumber.Tag = "PO_Number"
        '
        'lblPONumber
        '
        Me.lblPONumber.AutoSize = True
        Me.lblPONumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPONumber.Location = New System.Drawing.Point(58, 99)
        Me.lblPONumber.Name = "lblPONumber"
        Me.lblPONumber.Size = New System.Drawing.Size(65, 13)
        Me.lblPONumber.TabIndex = 39
        Me.lblPONumber.Tag = "PO_Number"
        Me.lblPONumber.Text = "PO Number:"
        Me.lblPONumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSurveyCustomer
        '
        Me.txtSurveyCustomer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSurveyCustomer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSurveyCustomer.Location = New System.Drawing.Point(129, 15)
        Me.txtSurveyCustomer.Name = "txtSurveyCustomer"
        Me.txtSurveyCustomer.Size = New System.Drawing.Size(254, 21)
        Me.txtSurveyCustomer.TabIndex = 0
        Me.txtSurveyCustomer.Tag = "Customer"
        '
        'lblSurveyCustomer
        '
        Me.lblSurveyCustomer.AutoSize = True
        Me.lblSurveyCustomer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSurveyCustomer.Location = New System.Drawing.Point(29, 18)
        Me.lblSurveyCustomer.Name = "lblSurveyCustomer"
        Me.lblSurveyCustomer.Size = New System.Drawing.Size(94, 13)
        Me.lblSurveyCustomer.TabIndex = 38
        Me.lblSurveyCustomer.Tag = "Customer"
        Me.lblSurveyCustomer.Text = "Survey Customer:"
        Me.lblSurveyCustomer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbpGeneralInspection
        '
        Me.tbpGeneralInspection.Controls.Add(Me.txtAddtionalComponentInfo)
        Me.tbpGeneralInspection.Controls.Add(Me.lblAdditionalComponentInfo)
        Me.tbpGeneralInspection.Controls.Add(Me.cboEvidenceSurcharge)
        Me.tbpGeneralInspection.Controls.Add(Me.cboInspectionLevel)
        Me.tbpGeneralInspection.Controls.Add(Me.lblInspectionLevel)
        Me.tbpGeneralInspection.Controls.Add(Me.txtDateCleaned)
        Me.tbpGeneralInspection.Controls.Add(Me.txtPressureValue)
        Me.tbpGeneralInspection.Controls.Add(Me.lblPressureValue)
        Me.tbpGeneralInspection.Controls.Add(Me.lblEvidenceSurcharge)
        Me.tbpGeneralInspection.Controls.Add(Me.txtDate)
        Me.tbpGeneralInspection.Controls.Add(Me.fraSurfaceType)
        Me.tbpGeneralInspection.Controls.Add(Me.lblInspectionStatus)
        Me.tbpGeneralInspection.Controls.Add(Me.lblWeather)
        Me.tbpGeneralInspection.Controls.Add(Me.lblDateCleaned)
        Me.tbpGeneralInspection.Controls.Add(Me.lblPrecleaning)
        Me.tbpGeneralInspection.Controls.Add(Me.lblPurpose)
        Me.tbpGeneralInspection.Controls.Add(Me.txtMediaNumber)
        Me.tbpGeneralInspection.Controls.Add(Me.lblMediaNumber)
        Me.tbpGeneralInspection.Controls.Add(Me.txtLocationDetails)
        Me.tbpGeneralInspection.Controls.Add(Me.lblLocationDetails)
        Me.tbpGeneralInspection.Controls.Add(Me.txtTime)
        Me.tbpGeneralInspection.Controls.Add(Me.lblDate)
        Me.tbpGeneralInspection.Controls.Add(Me.txtCertificateNumber)
        Me.tbpGeneralInspection.Controls.Add(Me.lblCertificateNumber)
        Me.tbpGeneralInspection.Controls.Add(Me.txtSurveyorName)
        Me.tbpGeneralInspection.Controls.Add(Me.lblSurveyorName)
        Me.tbpGeneralInspection.Controls.Add(Me.cboInspectionStatus)
        Me.tbpGeneralInspection.Controls.Add(Me.cboWeather)
        Me.tbpGeneralInspection.Controls.Add(Me.cboPrecleaning)
        Me.tbpGeneralInspection.Controls.Add(Me.cboPurpose)
        Me.tbpGeneralInspection.Controls.Add(Me.lblTime)
        Me.tbpGeneralInspection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbpGeneralInspection.Location = New System.Drawing.Point(4, 40)
        Me.tbpGeneralInspection.Name = "tbpGeneralInspection"
        Me.tbpGeneralInspection.Size = New System.Drawing.Size(388, 571)
        Me.tbpGeneralInspection.TabIndex = 1
        Me.tbpGeneralInspection.Text = "General Inspection"
        Me.tbpGeneralInspection.UseVisualStyleBackColor = True
        '
        'txtAddtionalComponentInfo
        '
        Me.txtAddtionalComponentInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAddtionalComponentInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAddtionalComponentInfo.Location = New System.Drawing.Point(129, 384)
        Me.txtAddtionalComponentInfo.Multiline = True
        Me.txtAddtionalComponentInfo.Name = "txtAddtionalComponentInfo"
        Me.txtAddtionalComponentInfo.Size = New System.Drawing.Size(254, 38)
        Me.txtAddtionalComponentInfo.TabIndex = 14
        Me.txtAddtionalComponentInfo.Tag = "AdditionalComponentInfo"
        '
        'lblAdditionalComponentInfo
        '
        Me.lblAdditionalComponentInfo.AutoSize = True
        Me.lblAdditionalComponentInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdditionalComponentInfo.Location = New System.Drawing.Point(8, 387)
        Me.lblAdditionalComponentInfo.Name = "lblAdditionalComponentInfo"
        Me.lblAdditionalComponentInfo.Size = New System.Drawing.Size(115, 13)
        Me.lblAdditionalComponentInfo.TabIndex = 41
        Me.lblAdditionalComponentInfo.Tag = "AdditionalComponentInfo"
        Me.lblAdditionalComponentInfo.Text = "Add'l Component Info:"
        Me.lblAdditionalComponentInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboEvidenceSurcharge
        '
        Me.cboEvidenceSurcharge.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboEvidenceSurcharge.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEvidenceSurcharge.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboEvidenceSurcharge.FormattingEnabled = True
        Me.cboEvidenceSurcharge.Items.AddRange(New Object() {"", "Yes", "No", "Not Known"})
        Me.cboEvidenceSurcharge.Location = New System.Drawing.Point(129, 204)
        Me.cboEvidenceSurcharge.MaxDropDownItems = 25
        Me.cboEvidenceSurcharge.Name = "cboEvidenceSurcharge"
        Me.cboEvidenceSurcharge.SelectedRow = Nothing
        Me.cboEvidenceSurcharge.Size = New System.Drawing.Size(254, 21)
        Me.cboEvidenceSurcharge.TabIndex = 8
        Me.cboEvidenceSurcharge.Table = Nothing
        Me.cboEvidenceSurcharge.Tag = "Evidence_Surcharge"
        '
        'cboInspectionLevel
        '
        Me.cboInspectionLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInspectionLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInspectionLevel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboInspectionLevel.FormattingEnabled = True
        Me.cboInspectionLevel.Items.AddRange(New Object() {"Level 1", "Level 2"})
        Me.cboInspectionLevel.Location = New System.Drawing.Point(129, 15)
        Me.cboInspectionLevel.MaxDropDownItems = 25
        Me.cboInspectionLevel.Name = "cboInspectionLevel"
        Me.cboInspectionLevel.SelectedRow = Nothing
        Me.cboInspectionLevel.Size = New System.Drawing.Size(254, 21)
        Me.cboInspectionLevel.TabIndex = 0
        Me.cboInspectionLevel.Table = Nothing
        Me.cboInspectionLevel.Tag = "InspectionLevel"
        '
        'lblInspectionLevel
        '
        Me.lblInspectionLevel.AutoSize = True
        Me.lblInspectionLevel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInspectionLevel.Location = New System.Drawing.Point(34, 18)
        Me.lblInspectionLevel.Name = "lblInspectionLevel"
        Me.lblInspectionLevel.Size = New System.Drawing.Size(89, 13)
        Me.lblInspectionLevel.TabIndex = 38
        Me.lblInspectionLevel.Tag = "InspectionLevel"
        Me.lblInspectionLevel.Text = "Inspection Level:"
        Me.lblInspectionLevel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDateCleaned
        '
        Me.txtDateCleaned.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDateCleaned.CustomFormat = "dd-MMM-yyyy"
        Me.txtDateCleaned.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.txtDateCleaned.Location = New System.Drawing.Point(129, 231)
        Me.txtDateCleaned.Name = "txtDateCleaned"
        Me.txtDateCleaned.Size = New System.Drawing.Size(254, 21)
        Me.txtDateCleaned.TabIndex = 9
        Me.txtDateCleaned.Tag = "Date_Cleaned"
        Me.txtDateCleaned.Value = New Date(CType(0, Long))
        '
        'txtPressureValue
        '
        Me.txtPressureValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPressureValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPressureValue.Location = New System.Drawing.Point(129, 286)
        Me.txtPressureValue.MaxLength = 6
        Me.txtPressureValue.Name = "txtPressureValue"
        Me.txtPressureValue.Size = New System.Drawing.Size(251, 21)
        Me.txtPressureValue.TabIndex = 11
        Me.txtPressureValue.Tag = "PressureValue"
        '
        'lblPressureValue
        '
        Me.lblPressureValue.AutoSize = True
        Me.lblPressureValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPressureValue.Location = New System.Drawing.Point(41, 289)
        Me.lblPressureValue.Name = "lblPressureValue"
        Me.lblPressureValue.Size = New System.Drawing.Size(82, 13)
        Me.lblPressureValue.TabIndex = 36
        Me.lblPressureValue.Tag = "PressureValue"
        Me.lblPressureValue.Text = "Pressure Value:"
        Me.lblPressureValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblEvidenceSurcharge
        '
        Me.lblEvidenceSurcharge.AutoSize = True
        Me.lblEvidenceSurcharge.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvidenceSurcharge.Location = New System.Drawing.Point(17, 207)
        Me.lblEvidenceSurcharge.Name = "lblEvidenceSurcharge"
        Me.lblEvidenceSurcharge.Size = New System.Drawing.Size(106, 13)
        Me.lblEvidenceSurcharge.TabIndex = 30
        Me.lblEvidenceSurcharge.Tag = "Evidence_Surcharge"
        Me.lblEvidenceSurcharge.Text = "Evidence Surcharge:"
        Me.lblEvidenceSurcharge.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDate
        '
        Me.txtDate.CustomFormat = "dd-MMM-yyyy"
        Me.txtDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.txtDate.Location = New System.Drawing.Point(129, 96)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(116, 21)
        Me.txtDate.TabIndex = 3
        Me.txtDate.Tag = "Date"
        Me.txtDate.Value = New Date(CType(0, Long))
        '
        'fraSurfaceType
        '
        Me.fraSurfaceType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSurfaceType.Controls.Add(Me.chkST_ZZ)
        Me.fraSurfaceType.Controls.Add(Me.chkST_GR)
        Me.fraSurfaceType.Controls.Add(Me.chkST_GD)
        Me.fraSurfaceType.Controls.Add(Me.chkST_CC)
        Me.fraSurfaceType.Controls.Add(Me.chkST_CO)
        Me.fraSurfaceType.Controls.Add(Me.chkST_AS)
        Me.fraSurfaceType.Location = New System.Drawing.Point(3, 428)
        Me.fraSurfaceType.Name = "fraSurfaceType"
        Me.fraSurfaceType.Size = New System.Drawing.Size(380, 67)
        Me.fraSurfaceType.TabIndex = 15
        Me.fraSurfaceType.TabStop = False
        Me.fraSurfaceType.Text = "Surrounding Surfaces"
        '
        'chkST_ZZ
        '
        Me.chkST_ZZ.AutoSize = True
        Me.chkST_ZZ.Location = New System.Drawing.Point(164, 20)
        Me.chkST_ZZ.Name = "chkST_ZZ"
        Me.chkST_ZZ.Size = New System.Drawing.Size(54, 17)
        Me.chkST_ZZ.TabIndex = 1
        Me.chkST_ZZ.Tag = "Surface_Type_Other"
        Me.chkST_ZZ.Text = "Other"
        Me.chkST_ZZ.UseVisualStyleBackColor = True
        '
        'chkST_GR
        '
        Me.chkST_GR.AutoSize = True
        Me.chkST_GR.Location = New System.Drawing.Point(275, 40)
        Me.chkST_GR.Name = "chkST_GR"
        Me.chkST_GR.Size = New System.Drawing.Size(57, 17)
        Me.chkST_GR.TabIndex = 5
        Me.chkST_GR.Tag = "Surface_Type_Gravel"
        Me.chkST_GR.Text = "Gravel"
        Me.chkST_GR.UseVisualStyleBackColor = True
        '
        'chkST_GD
        '
        Me.chkST_GD.AutoSize = True
        Me.chkST_GD.Location = New System.Drawing.Point(275, 20)
        Me.chkST_GD.Name = "chkST_GD"
        Me.chkST_GD.Size = New System.Drawing.Size(74, 17)
        Me.chkST_GD.TabIndex = 2
        Me.chkST_GD.Tag = "Surface_Type_GrassDirt"
        Me.chkST_GD.Text = "Grass/Dirt"
        Me.chkST_GD.UseVisualStyleBackColor = True
        '
        'chkST_CC
        '
        Me.chkST_CC.AutoSize = True
        Me.chkST_CC.Location = New System.Drawing.Point(164, 40)
        Me.chkST_CC.Name = "chkST_CC"
        Me.chkST_CC.Size = New System.Drawing.Size(100, 17)
        Me.chkST_CC.TabIndex = 4
        Me.chkST_CC.Tag = "Surface_Type_ConcreteCollar"
        Me.chkST_CC.Text = "Concrete Collar"
        Me.chkST_CC.UseVisualStyleBackColor = True
        '
        'chkST_CO
        '
        Me.chkST_CO.AutoSize = True
        Me.chkST_CO.Location = New System.Drawing.Point(20, 40)
        Me.chkST_CO.Name = "chkST_CO"
        Me.chkST_CO.Size = New System.Drawing.Size(121, 17)
        Me.chkST_CO.TabIndex = 3
        Me.chkST_CO.Tag = "Surface_Type_ConcretePavement"
        Me.chkST_CO.Text = "Concrete Pavement"
        Me.chkST_CO.UseVisualStyleBackColor = True
        '
        'chkST_AS
        '
        Me.chkST_AS.AutoSize = True
        Me.chkST_AS.Location = New System.Drawing.Point(20, 20)
        Me.chkST_AS.Name = "chkST_AS"
        Me.chkST_AS.Size = New System.Drawing.Size(62, 17)
        Me.chkST_AS.TabIndex = 0
        Me.chkST_AS.Tag = "Surface_Type_Asphalt"
        Me.chkST_AS.Text = "Asphalt"
        Me.chkST_AS.UseVisualStyleBackColor = True
        '
        'lblInspectionStatus
        '
        Me.lblInspectionStatus.AutoSize = True
        Me.lblInspectionStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInspectionStatus.Location = New System.Drawing.Point(28, 316)
        Me.lblInspectionStatus.Name = "lblInspectionStatus"
        Me.lblInspectionStatus.Size = New System.Drawing.Size(95, 13)
        Me.lblInspectionStatus.TabIndex = 28
        Me.lblInspectionStatus.Tag = "Inspection_Status"
        Me.lblInspectionStatus.Text = "Inspection Status:"
        Me.lblInspectionStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblWeather
        '
        Me.lblWeather.AutoSize = True
        Me.lblWeather.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeather.Location = New System.Drawing.Point(70, 262)
        Me.lblWeather.Name = "lblWeather"
        Me.lblWeather.Size = New System.Drawing.Size(53, 13)
        Me.lblWeather.TabIndex = 24
        Me.lblWeather.Tag = "Weather"
        Me.lblWeather.Text = "Weather:"
        Me.lblWeather.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDateCleaned
        '
        Me.lblDateCleaned.AutoSize = True
        Me.lblDateCleaned.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateCleaned.Location = New System.Drawing.Point(47, 235)
        Me.lblDateCleaned.Name = "lblDateCleaned"
        Me.lblDateCleaned.Size = New System.Drawing.Size(76, 13)
        Me.lblDateCleaned.TabIndex = 22
        Me.lblDateCleaned.Tag = "Date_Cleaned"
        Me.lblDateCleaned.Text = "Date Cleaned:"
        Me.lblDateCleaned.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPrecleaning
        '
        Me.lblPrecleaning.AutoSize = True
        Me.lblPrecleaning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrecleaning.Location = New System.Drawing.Point(51, 180)
        Me.lblPrecleaning.Name = "lblPrecleaning"
        Me.lblPrecleaning.Size = New System.Drawing.Size(72, 13)
        Me.lblPrecleaning.TabIndex = 20
        Me.lblPrecleaning.Tag = "Pre-Cleaning"
        Me.lblPrecleaning.Text = "Pre-Cleaning:"
        Me.lblPrecleaning.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPurpose
        '
        Me.lblPurpose.AutoSize = True
        Me.lblPurpose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPurpose.Location = New System.Drawing.Point(73, 153)
        Me.lblPurpose.Name = "lblPurpose"
        Me.lblPurpose.Size = New System.Drawing.Size(50, 13)
        Me.lblPurpose.TabIndex = 18
        Me.lblPurpose.Tag = "Purpose"
        Me.lblPurpose.Text = "Purpose:"
        Me.lblPurpose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMediaNumber
        '
        Me.txtMediaNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMediaNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMediaNumber.Location = New System.Drawing.Point(129, 123)
        Me.txtMediaNumber.Name = "txtMediaNumber"
        Me.txtMediaNumber.Size = New System.Drawing.Size(254, 21)
        Me.txtMediaNumber.TabIndex = 5
        Me.txtMediaNumber.Tag = "Media_Label"
        '
        'lblMediaNumber
        '
        Me.lblMediaNumber.AutoSize = True
        Me.lblMediaNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMediaNumber.Location = New System.Drawing.Point(44, 126)
        Me.lblMediaNumber.Name = "lblMediaNumber"
        Me.lblMediaNumber.Size = New System.Drawing.Size(79, 13)
        Me.lblMediaNumber.TabIndex = 16
        Me.lblMediaNumber.Tag = "Media_Label"
        Me.lblMediaNumber.Text = "Media Number:"
        Me.lblMediaNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLocationDetails
        '
        Me.txtLocationDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocationDetails.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLocationDetails.Location = New System.Drawing.Point(129, 340)
        Me.txtLocationDetails.Multiline = True
        Me.txtLocationDetails.Name = "txtLocationDetails"
        Me.txtLocationDetails.Size = New System.Drawing.Size(254, 38)
        Me.txtLocationDetails.TabIndex = 13
        Me.txtLocationDetails.Tag = "Location_Details"
        '
        'lblLocationDetails
        '
        Me.lblLocationDetails.AutoSize = True
        Me.lblLocationDetails.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocationDetails.Location = New System.Drawing.Point(37, 343)
        Me.lblLocationDetails.Name = "lblLocationDetails"
        Me.lblLocationDetails.Size = New System.Drawing.Size(86, 13)
        Me.lblLocationDetails.TabIndex = 14
        Me.lblLocationDetails.Tag = "Location_Details"
        Me.lblLocationDetails.Text = "Location Details:"
        Me.lblLocationDetails.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTime
        '
        Me.txtTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTime.Location = New System.Drawing.Point(251, 96)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.Size = New System.Drawing.Size(132, 21)
        Me.txtTime.TabIndex = 4
        Me.txtTime.Tag = "Time"
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(63, 99)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(60, 13)
        Me.lblDate.TabIndex = 10
        Me.lblDate.Tag = "Date"
        Me.lblDate.Text = "Date/Time:"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCertificateNumber
        '
        Me.txtCertificateNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCertificateNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCertificateNumber.Location = New System.Drawing.Point(129, 69)
        Me.txtCertificateNumber.Name = "txtCertificateNumber"
        Me.txtCertificateNumber.Size = New System.Drawing.Size(254, 21)
        Me.txtCertificateNumber.TabIndex = 2
        Me.txtCertificateNumber.Tag = "Certificate_Number"
        '
        'lblCertificateNumber
        '
        Me.lblCertificateNumber.AutoSize = True
        Me.lblCertificateNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCertificateNumber.Location = New System.Drawing.Point(22, 72)
        Me.lblCertificateNumber.Name = "lblCertificateNumber"
        Me.lblCertificateNumber.Size = New System.Drawing.Size(101, 13)
        Me.lblCertificateNumber.TabIndex = 4
        Me.lblCertificateNumber.Tag = "Certificate_Number"
        Me.lblCertificateNumber.Text = "Certificate Number:"
        Me.lblCertificateNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSurveyorName
        '
        Me.txtSurveyorName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSurveyorName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSurveyorName.Location = New System.Drawing.Point(129, 42)
        Me.txtSurveyorName.Name = "txtSurveyorName"
        Me.txtSurveyorName.Size = New System.Drawing.Size(254, 21)
        Me.txtSurveyorName.TabIndex = 1
        Me.txtSurveyorName.Tag = "Surveyed_By"
        '
        'lblSurveyorName
        '
        Me.lblSurveyorName.AutoSize = True
        Me.lblSurveyorName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSurveyorName.Location = New System.Drawing.Point(38, 45)
        Me.lblSurveyorName.Name = "lblSurveyorName"
        Me.lblSurveyorName.Size = New System.Drawing.Size(85, 13)
        Me.lblSurveyorName.TabIndex = 2
        Me.lblSurveyorName.Tag = "Surveyed_By"
        Me.lblSurveyorName.Text = "Surveyor Name:"
        Me.lblSurveyorName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboInspectionStatus
        '
        Me.cboInspectionStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInspectionStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInspectionStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboInspectionStatus.FormattingEnabled = True
        Me.cboInspectionStatus.Items.AddRange(New Object() {"", "Surface Inspection", "Descent Inspection", "Remote Inspection", "Not Found", "Not Opened", "Surcharged/Debris", "Traffic", "No Access", "Buried or Marked"})
        Me.cboInspectionStatus.Location = New System.Drawing.Point(129, 313)
        Me.cboInspectionStatus.MaxDropDownItems = 25
        Me.cboInspectionStatus.Name = "cboInspectionStatus"
        Me.cboInspectionStatus.SelectedRow = Nothing
        Me.cboInspectionStatus.Size = New System.Drawing.Size(254, 21)
        Me.cboInspectionStatus.TabIndex = 12
        Me.cboInspectionStatus.Table = Nothing
        Me.cboInspectionStatus.Tag = "Inspection_Status"
        '
        'cboWeather
        '
        Me.cboWeather.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboWeather.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWeather.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboWeather.FormattingEnabled = True
        Me.cboWeather.Items.AddRange(New Object() {"", "Dry", "Heavy Rain", "Light Rain", "Snow", "Saturated", "Damp", "Very Dry"})
        Me.cboWeather.Location = New System.Drawing.Point(129, 259)
        Me.cboWeather.MaxDropDownItems = 25
        Me.cboWeather.Name = "cboWeather"
        Me.cboWeather.SelectedRow = Nothing
        Me.cboWeather.Size = New System.Drawing.Size(254, 21)
        Me.cboWeather.TabIndex = 10
        Me.cboWeather.Table = Nothing
        Me.cboWeather.Tag = "Weather"
        '
        'cboPrecleaning
        '
        Me.cboPrecleaning.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPrecleaning.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrecleaning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPrecleaning.FormattingEnabled = True
        Me.cboPrecleaning.Items.AddRange(New Object() {"", "Jetting", "Heavy Cleaning", "No Pre-Cleaning", "Not Known"})
        Me.cboPrecleaning.Location = New System.Drawing.Point(129, 177)
        Me.cboPrecleaning.MaxDropDownItems = 25
        Me.cboPrecleaning.Name = "cboPrecleaning"
        Me.cboPrecleaning.SelectedRow = Nothing
        Me.cboPrecleaning.Size = New System.Drawing.Size(254, 21)
        Me.cboPrecleaning.TabIndex = 7
        Me.cboPrecleaning.Table = Nothing
        Me.cboPrecleaning.Tag = "Pre-Cleaning"
        '
        'cboPurpose
        '
        Me.cboPurpose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPurpose.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPurpose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPurpose.FormattingEnabled = True
        Me.cboPurpose.Items.AddRange(New Object() {"", "Maintenance related", "Infiltration and Inflow investigation", "Post rehabilitation survey", "Pre rehabilitation survey", "Pre acceptance - new sewers", "Routine assessment", "Capital Improvement Program Assessment", "Resurvey for any reason", "Sewer System Evaluation Survey", "Not known"})
        Me.cboPurpose.Location = New System.Drawing.Point(129, 150)
        Me.cboPurpose.MaxDropDownItems = 25
        Me.cboPurpose.Name = "cboPurpose"
        Me.cboPurpose.SelectedRow = Nothing
        Me.cboPurpose.Size = New System.Drawing.Size(254, 21)
        Me.cboPurpose.TabIndex = 6
        Me.cboPurpose.Table = Nothing
        Me.cboPurpose.Tag = "Purpose"
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTime.Location = New System.Drawing.Point(89, 102)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(33, 13)
        Me.lblTime.TabIndex = 12
        Me.lblTime.Tag = "Time"
        Me.lblTime.Text = "Time:"
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTime.Visible = False
        '
        'tbpCover
        '
        Me.tbpCover.Controls.Add(Me.lblCoverFit)
        Me.tbpCover.Controls.Add(Me.fraCoverBearingSurface)
        Me.tbpCover.Controls.Add(Me.lblCoverMaterial)
        Me.tbpCover.Controls.Add(Me.fraCoverGeometry)
        Me.tbpCover.Controls.Add(Me.fraHoles)
        Me.tbpCover.Controls.Add(Me.fraCoverCondition)
        Me.tbpCover.Controls.Add(Me.fraCoverTypes)
        Me.tbpCover.Controls.Add(Me.cboCoverFit)
        Me.tbpCover.Controls.Add(Me.cboCoverMaterial)
        Me.tbpCover.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbpCover.Location = New System.Drawing.Point(4, 40)
        Me.tbpCover.Name = "tbpCover"
        Me.tbpCover.Size = New System.Drawing.Size(388, 571)
        Me.tbpCover.TabIndex = 2
        Me.tbpCover.Text = "Cover"
        Me.tbpCover.UseVisualStyleBackColor = True
        '
        'lblCoverFit
        '
        Me.lblCoverFit.AutoSize = True
        Me.lblCoverFit.Location = New System.Drawing.Point(88, 459)
        Me.lblCoverFit.Name = "lblCoverFit"
        Me.lblCoverFit.Size = New System.Drawing.Size(55, 13)
        Me.lblCoverFit.TabIndex = 30
        Me.lblCoverFit.Tag = "Cover_Frame_Fit"
        Me.lblCoverFit.Text = "Cover Fit:"
        '
        'fraCoverBearingSurface
        '
        Me.fraCoverBearingSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCoverBearingSurface.Controls.Add(Me.txtCoverBearingSurfaceDiameter)
        Me.fraCoverBearingSurface.Controls.Add(Me.lblCoverBearingSurfaceDiameter)
        Me.fraCoverBearingSurface.Controls.Add(Me.txtCoverBearingSurfaceDiameterWidth)
        Me.fraCoverBearingSurface.Controls.Add(Me.lblCoverBearingSurfaceDiameterWidth)
        Me.fraCoverBearingSurface.Location = New System.Drawing.Point(3, 307)
        Me.fraCoverBearingSurface.Name = "fraCoverBearingSurface"
        Me.fraCoverBearingSurface.Size = New System.Drawing.Size(380, 52)
        Me.fraCoverBearingSurface.TabIndex = 4
        Me.fraCoverBearingSurface.TabStop = False
        Me.fraCoverBearingSurface.Text = "Cover Bearing Surface"
        '
        'txtCoverBearingSurfaceDiameter
        '
        Me.txtCoverBearingSurfaceDiameter.Location = New System.Drawing.Point(145, 20)
        Me.txtCoverBearingSurfaceDiameter.MaxLength = 6
        Me.txtCoverBearingSurfaceDiameter.Name = "txtCoverBearingSurfaceDiameter"
        Me.txtCoverBearingSurfaceDiameter.Size = New System.Drawing.Size(78, 21)
        Me.txtCoverBearingSurfaceDiameter.TabIndex = 0
        Me.txtCoverBearingSurfaceDiameter.Tag = "Cover_Bearing_Surface_Dia"
        '
        'lblCoverBearingSurfaceDiameter
        '
        Me.lblCoverBearingSurfaceDiameter.AutoSize = True
        Me.lblCoverBearingSurfaceDiameter.Location = New System.Drawing.Point(28, 23)
        Me.lblCoverBearingSurfaceDiameter.Name = "lblCoverBearingSurfaceDiameter"
        Me.lblCoverBearingSurfaceDiameter.Size = New System.Drawing.Size(111, 13)
        Me.lblCoverBearingSurfaceDiameter.TabIndex = 13
        Me.lblCoverBearingSurfaceDiameter.Tag = "Cover_Bearing_Surface_Dia"
        Me.lblCoverBearingSurfaceDiameter.Text = "Diameter (or Length):"
        '
        'txtCoverBearingSurfaceDiameterWidth
        '
        Me.txtCoverBearingSurfaceDiameterWidth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCoverBearingSurfaceDiameterWidth.Location = New System.Drawing.Point(296, 20)
        Me.txtCoverBearingSurfaceDiameterWidth.MaxLength = 6
        Me.txtCoverBearingSurfaceDiameterWidth.Name = "txtCoverBearingSurfaceDiameterWidth"
        Me.txtCoverBearingSurfaceDiameterWidth.Size = New System.Drawing.Size(78, 21)
        Me.txtCoverBearingSurfaceDiameterWidth.TabIndex = 1
        Me.txtCoverBearingSurfaceDiameterWidth.Tag = "Cover_Bearing_Surface_Dia_Width"
        '
        'lblCoverBearingSurfaceDiameterWidth
        '
        Me.lblCoverBearingSurfaceDiameterWidth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCoverBearingSurfaceDiameterWidth.AutoSize = True
        Me.lblCoverBearingSurfaceDiameterWidth.Location = New System.Drawing.Point(251, 23)
        Me.lblCoverBearingSurfaceDiameterWidth.Name = "lblCoverBearingSurfaceDiameterWidth"
        Me.lblCoverBearingSurfaceDiameterWidth.Size = New System.Drawing.Size(39, 13)
        Me.lblCoverBearingSurfaceDiameterWidth.TabIndex = 14
        Me.lblCoverBearingSurfaceDiameterWidth.Tag = "Cover_Bearing_Surface_Dia_Width"
        Me.lblCoverBearingSurfaceDiameterWidth.Text = "Width:"
        '
        'lblCoverMaterial
        '
        Me.lblCoverMaterial.AutoSize = True
        Me.lblCoverMaterial.Location = New System.Drawing.Point(62, 432)
        Me.lblCoverMaterial.Name = "lblCoverMaterial"
        Me.lblCoverMaterial.Size = New System.Drawing.Size(81, 13)
        Me.lblCoverMaterial.TabIndex = 28
        Me.lblCoverMaterial.Tag = "Cover_Material"
        Me.lblCoverMaterial.Text = "Cover Material:"
        '
        'fraCoverGeometry
        '
        Me.fraCoverGeometry.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCoverGeometry.Controls.Add(Me.cboCoverShape)
        Me.fraCoverGeometry.Controls.Add(Me.lblCoverShape)
        Me.fraCoverGeometry.Controls.Add(Me.txtCoverSize)
        Me.fraCoverGeometry.Controls.Add(Me.lblCoverSize1)
        Me.fraCoverGeometry.Controls.Add(Me.lblCoverSize)
        Me.fraCoverGeometry.Controls.Add(Me.txtCoverSizeWidth)
        Me.fraCoverGeometry.Controls.Add(Me.lblCoverSize2)
        Me.fraCoverGeometry.Location = New System.Drawing.Point(3, 197)
        Me.fraCoverGeometry.Name = "fraCoverGeometry"
        Me.fraCoverGeometry.Size = New System.Drawing.Size(380, 104)
        Me.fraCoverGeometry.TabIndex = 3
        Me.fraCoverGeometry.TabStop = False
        Me.fraCoverGeometry.Text = "Cover Geometry"
        '
        'cboCoverShape
        '
        Me.cboCoverShape.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCoverShape.DisplayMember = "Value"
        Me.cboCoverShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCoverShape.FormattingEnabled = True
        Me.cboCoverShape.Items.AddRange(New Object() {"", "Circular", "Oval", "Rectangular", "Square", "Other"})
        Me.cboCoverShape.Location = New System.Drawing.Point(145, 24)
        Me.cboCoverShape.MaxDropDownItems = 25
        Me.cboCoverShape.Name = "cboCoverShape"
        Me.cboCoverShape.SelectedRow = Nothing
        Me.cboCoverShape.Size = New System.Drawing.Size(229, 21)
        Me.cboCoverShape.TabIndex = 0
        Me.cboCoverShape.Table = Nothing
        Me.cboCoverShape.Tag = "Cover_Shape"
        '
        'lblCoverShape
        '
        Me.lblCoverShape.AutoSize = True
        Me.lblCoverShape.Location = New System.Drawing.Point(98, 27)
        Me.lblCoverShape.Name = "lblCoverShape"
        Me.lblCoverShape.Size = New System.Drawing.Size(41, 13)
        Me.lblCoverShape.TabIndex = 9
        Me.lblCoverShape.Tag = "Cover_Shape"
        Me.lblCoverShape.Text = "Shape:"
        '
        'txtCoverSize
        '
        Me.txtCoverSize.Location = New System.Drawing.Point(145, 67)
        Me.txtCoverSize.MaxLength = 6
        Me.txtCoverSize.Name = "txtCoverSize"
        Me.txtCoverSize.Size = New System.Drawing.Size(78, 21)
        Me.txtCoverSize.TabIndex = 1
        Me.txtCoverSize.Tag = "Cover_Size"
        '
        'lblCoverSize1
        '
        Me.lblCoverSize1.AutoSize = True
        Me.lblCoverSize1.Location = New System.Drawing.Point(28, 70)
        Me.lblCoverSize1.Name = "lblCoverSize1"
        Me.lblCoverSize1.Size = New System.Drawing.Size(111, 13)
        Me.lblCoverSize1.TabIndex = 13
        Me.lblCoverSize1.Tag = "Cover_Size"
        Me.lblCoverSize1.Text = "Diameter (or Length):"
        '
        'lblCoverSize
        '
        Me.lblCoverSize.AutoSize = True
        Me.lblCoverSize.Location = New System.Drawing.Point(13, 50)
        Me.lblCoverSize.Name = "lblCoverSize"
        Me.lblCoverSize.Size = New System.Drawing.Size(58, 13)
        Me.lblCoverSize.TabIndex = 10
        Me.lblCoverSize.Text = "Cover Size"
        '
        'txtCoverSizeWidth
        '
        Me.txtCoverSizeWidth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCoverSizeWidth.Location = New System.Drawing.Point(296, 67)
        Me.txtCoverSizeWidth.MaxLength = 6
        Me.txtCoverSizeWidth.Name = "txtCoverSizeWidth"
        Me.txtCoverSizeWidth.Size = New System.Drawing.Size(78, 21)
        Me.txtCoverSizeWidth.TabIndex = 2
        Me.txtCoverSizeWidth.Tag = "Cover_Size_Width"
        '
        'lblCoverSize2
        '
        Me.lblCoverSize2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCoverSize2.AutoSize = True
        Me.lblCoverSize2.Location = New System.Drawing.Point(251, 70)
        Me.lblCoverSize2.Name = "lblCoverSize2"
        Me.lblCoverSize2.Size = New System.Drawing.Size(39, 13)
        Me.lblCoverSize2.TabIndex = 14
        Me.lblCoverSize2.Tag = "Cover_Size_Width"
        Me.lblCoverSize2.Text = "Width:"
        '
        'fraHoles
        '
        Me.fraHoles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraHoles.Controls.Add(Me.cboHoleDiameter)
        Me.fraHoles.Controls.Add(Me.txtHoleNumber)
        Me.fraHoles.Controls.Add(Me.lblHoleDiameter)
        Me.fraHoles.Controls.Add(Me.lblHoleNumber)
        Me.fraHoles.Location = New System.Drawing.Point(3, 365)
        Me.fraHoles.Name = "fraHoles"
        Me.fraHoles.Size = New System.Drawing.Size(380, 57)
        Me.fraHoles.TabIndex = 5
        Me.fraHoles.TabStop = False
        Me.fraHoles.Text = "Cover Holes"
        '
        'cboHoleDiameter
        '
        Me.cboHoleDiameter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboHoleDiameter.DisplayMember = "Value"
        Me.cboHoleDiameter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHoleDiameter.FormattingEnabled = True
        Me.cboHoleDiameter.Items.AddRange(New Object() {"", "<= 1/2 inch (13mm)", "> 1 1/2 inch (38mm) <= 2 inch(50mm)", "> 1 inch (25mm) <= 1 1/2 inch (38mm)", "> 1/2 inch (13mm) <= 1 inch (25mm)", "> 2 inch (50mm)"})
        Me.cboHoleDiameter.Location = New System.Drawing.Point(288, 26)
        Me.cboHoleDiameter.MaxDropDownItems = 25
        Me.cboHoleDiameter.Name = "cboHoleDiameter"
        Me.cboHoleDiameter.SelectedRow = Nothing
        Me.cboHoleDiameter.Size = New System.Drawing.Size(86, 21)
        Me.cboHoleDiameter.TabIndex = 1
        Me.cboHoleDiameter.Table = Nothing
        Me.cboHoleDiameter.Tag = "Hole_Diameter"
        '
        'txtHoleNumber
        '
        Me.txtHoleNumber.Location = New System.Drawing.Point(145, 26)
        Me.txtHoleNumber.MaxLength = 6
        Me.txtHoleNumber.Name = "txtHoleNumber"
        Me.txtHoleNumber.Size = New System.Drawing.Size(44, 21)
        Me.txtHoleNumber.TabIndex = 0
        Me.txtHoleNumber.Tag = "Hole_Number"
        '
        'lblHoleDiameter
        '
        Me.lblHoleDiameter.AutoSize = True
        Me.lblHoleDiameter.Location = New System.Drawing.Point(204, 29)
        Me.lblHoleDiameter.Name = "lblHoleDiameter"
        Me.lblHoleDiameter.Size = New System.Drawing.Size(78, 13)
        Me.lblHoleDiameter.TabIndex = 1
        Me.lblHoleDiameter.Tag = "Hole_Diameter"
        Me.lblHoleDiameter.Text = "Hole Diameter:"
        '
        'lblHoleNumber
        '
        Me.lblHoleNumber.AutoSize = True
        Me.lblHoleNumber.Location = New System.Drawing.Point(49, 29)
        Me.lblHoleNumber.Name = "lblHoleNumber"
        Me.lblHoleNumber.Size = New System.Drawing.Size(90, 13)
        Me.lblHoleNumber.TabIndex = 0
        Me.lblHoleNumber.Tag = "Hole_Number"
        Me.lblHoleNumber.Text = "Number of Holes:"
        '
        'fraCoverCondition
        '
        Me.fraCoverCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_RestraintMissing)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_RestraintDefective)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_Missing)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_Corroded)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_BoltsMissing)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_Broken)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_Cracked)
        Me.fraCoverCondition.Controls.Add(Me.chkCC_Sound)
        Me.fraCoverCondition.Location = New System.Drawing.Point(3, 3)
        Me.fraCoverCondition.Name = "fraCoverCondition"
        Me.fraCoverCondition.Size = New System.Drawing.Size(380, 90)
        Me.fraCoverCondition.TabIndex = 0
        Me.fraCoverCondition.TabStop = False
        Me.fraCoverCondition.Text = "Cover Condition"
        '
        'chkCC_RestraintMissing
        '
        Me.chkCC_RestraintMissing.AutoSize = True
        Me.chkCC_RestraintMissing.Location = New System.Drawing.Point(20, 66)
        Me.chkCC_RestraintMissing.Name = "chkCC_RestraintMissing"
        Me.chkCC_RestraintMissing.Size = New System.Drawing.Size(107, 17)
        Me.chkCC_RestraintMissing.TabIndex = 8
        Me.chkCC_RestraintMissing.Tag = "Cover_Condition_Restraint_Missing"
        Me.chkCC_RestraintMissing.Text = "Restraint Missing"
        Me.chkCC_RestraintMissing.UseVisualStyleBackColor = True
        '
        'chkCC_RestraintDefective
        '
        Me.chkCC_RestraintDefective.AutoSize = True
        Me.chkCC_RestraintDefective.Location = New System.Drawing.Point(164, 66)
        Me.chkCC_RestraintDefective.Name = "chkCC_RestraintDefective"
        Me.chkCC_RestraintDefective.Size = New System.Drawing.Size(119, 17)
        Me.chkCC_RestraintDefective.TabIndex = 9
        Me.chkCC_RestraintDefective.Tag = "Cover_Condition_Restraint_Defective"
        Me.chkCC_RestraintDefective.Text = "Restraint Defective"
        Me.chkCC_RestraintDefective.UseVisualStyleBackColor = True
        '
        'chkCC_Missing
        '
        Me.chkCC_Missing.AutoSize = True
        Me.chkCC_Missing.Location = New System.Drawing.Point(275, 20)
        Me.chkCC_Missing.Name = "chkCC_Missing"
        Me.chkCC_Missing.Size = New System.Drawing.Size(60, 17)
        Me.chkCC_Missing.TabIndex = 4
        Me.chkCC_Missing.Tag = "Cover_Condition_Missing"
    End Sub

End Class
