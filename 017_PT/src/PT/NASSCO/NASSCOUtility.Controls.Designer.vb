Namespace PT.NASSCO
Partial Class NASSCOUtility
    Inherits System.Windows.Forms.Form

    Friend WithEvents c1Tab As C1.Win.C1Command.C1DockingTab
    Friend WithEvents tpDataExchange As C1.Win.C1Command.C1DockingTabPage
    Public WithEvents fraDuplicates As System.Windows.Forms.GroupBox
    Public WithEvents optSkip As System.Windows.Forms.RadioButton
    Public WithEvents optDuplicate As System.Windows.Forms.RadioButton
    Public WithEvents optOverwrite As System.Windows.Forms.RadioButton
    Public WithEvents optAsk As System.Windows.Forms.RadioButton
    Public WithEvents lblDuplicates As System.Windows.Forms.Label
    Public WithEvents chkAutoExportMulti As System.Windows.Forms.CheckBox
    Public WithEvents fraInfrastructure As System.Windows.Forms.GroupBox
    Public WithEvents optPipeline As System.Windows.Forms.RadioButton
    Public WithEvents optMH As System.Windows.Forms.RadioButton
    Public WithEvents fraExchangeType As System.Windows.Forms.GroupBox
    Private WithEvents optExport As System.Windows.Forms.RadioButton
    Private WithEvents optImport As System.Windows.Forms.RadioButton
    Private WithEvents txtFile_NASSCOExchange As System.Windows.Forms.TextBox
    Private WithEvents cmdFileOpen_NASSCOExchange As System.Windows.Forms.Button
    Public WithEvents cmdExport As System.Windows.Forms.Button
    Public WithEvents lblNASSCOFileExchange As System.Windows.Forms.Label
    Private WithEvents lblPTFileExchange As System.Windows.Forms.Label
    Friend WithEvents tpGrading As C1.Win.C1Command.C1DockingTabPage
    Public WithEvents fraGradeOptions As System.Windows.Forms.GroupBox
    Public WithEvents chkRegrade As System.Windows.Forms.CheckBox
    Private WithEvents optGrade_PT As System.Windows.Forms.RadioButton
    Private WithEvents optGrade_NASSCO As System.Windows.Forms.RadioButton
    Private WithEvents optGrade_Both As System.Windows.Forms.RadioButton
    Public WithEvents lblGrading As System.Windows.Forms.Label
    Private WithEvents cmdFileOpen_NASSCOGrade As System.Windows.Forms.Button
    Private WithEvents txtFile_NASSCOGrade As System.Windows.Forms.TextBox
    Private WithEvents cmdFileOpen_PTGrade As System.Windows.Forms.Button
    Public WithEvents cmdGrade As System.Windows.Forms.Button
    Private WithEvents txtFile_PTGrade As System.Windows.Forms.TextBox
    Private WithEvents lblPTGrade As System.Windows.Forms.Label
    Private WithEvents lblNASSCOGrade As System.Windows.Forms.Label
    Friend WithEvents tpMedia As C1.Win.C1Command.C1DockingTabPage
    Public WithEvents lblImporting As System.Windows.Forms.Label
    Private WithEvents cmdBFF_SnapshotArchive As System.Windows.Forms.Button
    Private WithEvents cmdBFF_VideoArchive As System.Windows.Forms.Button
    Private WithEvents txtFolder_SnapshotArchive As System.Windows.Forms.TextBox
    Public WithEvents fraMediaHandling As System.Windows.Forms.GroupBox
    Public WithEvents chkRelativePaths As System.Windows.Forms.CheckBox
    Private WithEvents optMedia_Move As System.Windows.Forms.RadioButton
    Private WithEvents optMedia_Copy As System.Windows.Forms.RadioButton
    Private WithEvents optMedia_Leave As System.Windows.Forms.RadioButton
    Public WithEvents lblMediaHandling As System.Windows.Forms.Label
    Private WithEvents txtFolder_VideoArchive As System.Windows.Forms.TextBox
    Public WithEvents lblImportNote As System.Windows.Forms.Label
    Public WithEvents lblSnapshotArchive As System.Windows.Forms.Label
    Public WithEvents lblVideoArchive As System.Windows.Forms.Label
    Friend WithEvents tpCustom As C1.Win.C1Command.C1DockingTabPage
    Public WithEvents lvwPACPCustomFields As System.Windows.Forms.ListView
    Public WithEvents lblCheckmark As System.Windows.Forms.Label
    Public WithEvents lblPACPCustom As System.Windows.Forms.Label
    Friend WithEvents tpOptions As C1.Win.C1Command.C1DockingTabPage
    Public WithEvents fraAutomationOptions As System.Windows.Forms.GroupBox
    Public WithEvents chkAutoExport As System.Windows.Forms.CheckBox
    Public WithEvents chkPACPAutoLog As System.Windows.Forms.CheckBox
    Public WithEvents chkAutoClose As System.Windows.Forms.CheckBox
    Public WithEvents fraExportOptions As System.Windows.Forms.GroupBox
    Public WithEvents chkGrade4x As System.Windows.Forms.CheckBox
End Class
End Namespace
