Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cboFrameMaterial As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents fraFrameSealCondition As System.Windows.Forms.GroupBox
    Friend WithEvents chkFrameSealConditionOffset As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameSealConditionCracked As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameSealConditionLoose As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameSealConditionSound As System.Windows.Forms.CheckBox
    Friend WithEvents fraFrameCondition As System.Windows.Forms.GroupBox
    Friend WithEvents chkFrameConditionMissing As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameConditionCoated As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameConditionCorroded As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameConditionBroken As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameConditionCracked As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrameConditionSound As System.Windows.Forms.CheckBox
    Friend WithEvents txtFrameClearOpeningDiameter As System.Windows.Forms.TextBox
    Friend WithEvents lblFrameClearOpeningDiameter As PTLabel
    Friend WithEvents txtFrameOffsetDistance As System.Windows.Forms.TextBox
    Friend WithEvents lblFrameOffsetDistance As PTLabel
    Friend WithEvents txtFrameDepth As System.Windows.Forms.TextBox
    Friend WithEvents lblFrameDepth As PTLabel
    Friend WithEvents lblFrameSealInflow As PTLabel
    Friend WithEvents cboFrameSealInflow As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents lblBenchCoating As PTLabel
    Friend WithEvents cboBenchCoating As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents lblBenchMaterial As PTLabel
    Friend WithEvents cboBenchMaterial As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents lblBenchPresent As PTLabel
    Friend WithEvents cboBenchPresent As PTMACPComboCtl.PTMACPCombo
    Friend WithEvents tbpCustom As System.Windows.Forms.TabPage
    Friend WithEvents txtDate As GaldeVio
    Friend WithEvents txtRingAdjustmentHeight As System.Windows.Forms.TextBox
    Friend WithEvents lblRingAdjustmentHeight As PTLabel
    Friend WithEvents fraRingCondition As System.Windows.Forms.GroupBox
    Friend WithEvents chkRingConditionLeaking As System.Windows.Forms.CheckBox
    Friend WithEvents chkRingConditionPoorInstallation As System.Windows.Forms.CheckBox
End Class
