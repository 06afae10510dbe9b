Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents chkRingConditionCorroded As System.Windows.Forms.CheckBox
    Friend WithEvents chkRingConditionBroken As System.Windows.Forms.CheckBox
    Friend WithEvents chkRingConditionCracked As System.Windows.Forms.CheckBox
    Friend WithEvents chkRingConditionSound As System.Windows.Forms.CheckBox

    Friend WithEvents lblRingType As PTLabel
    Friend WithEvents cboRingType As PTMACPComboCtl.PTMACPCombo

    Friend WithEvents lblConeType As PTLabel
    Friend WithEvents cboConeType As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents lblExteriorConeCoating As PTLabel
    Friend WithEvents cboExteriorConeCoating As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents lblInteriorConeCoating As PTLabel
    Friend WithEvents cboInteriorConeCoating As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents txtConeDepth As System.Windows.Forms.TextBox
    Friend WithEvents lblConeDepth As PTLabel
    Friend WithEvents lblConeMaterial As PTLabel
    Friend WithEvents cboConeMaterial As PTMACPComboCtl.PTMACPCombo

    Friend WithEvents lblInsertType As PTLabel
    Friend WithEvents cboInsertType As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents fraInsertCondition As System.Windows.Forms.GroupBox
    Friend WithEvents chkInsertConditionInsertFell As System.Windows.Forms.CheckBox
    Friend WithEvents chkInsertConditionCracked As System.Windows.Forms.CheckBox
    Friend WithEvents chkInsertConditionLeaking As System.Windows.Forms.CheckBox
    Friend WithEvents chkInsertConditionPoor As System.Windows.Forms.CheckBox
    Friend WithEvents chkInsertConditionSound As System.Windows.Forms.CheckBox

    Friend WithEvents fraWall As System.Windows.Forms.GroupBox
    Friend WithEvents fraChannel As System.Windows.Forms.GroupBox
    Friend WithEvents lblChannelExposure As PTLabel
    Friend WithEvents cboChannelExposure As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents lblChannelType As PTLabel
    Friend WithEvents cboChannelType As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents lblChannelInstalled As PTLabel
    Friend WithEvents lblChannelMaterial As PTLabel
    Friend WithEvents cboChannelMaterial As PTMACPComboCtl.PTMACPCombo

    Friend WithEvents fraBench As System.Windows.Forms.GroupBox
    Friend WithEvents txtStepNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblStepNumber As PTLabel
    Friend WithEvents lblStepMaterial As PTLabel
    Friend WithEvents cboStepMaterial As PTMACPComboCtl.PTMACPCombo

End Class
