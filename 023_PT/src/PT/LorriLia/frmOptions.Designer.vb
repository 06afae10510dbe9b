Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.tabOptions = New System.Windows.Forms.TabControl()
        Me.tbpDuplicates = New System.Windows.Forms.TabPage()
        Me.cboInspectionType = New PT.BRAREZA.PTComboBox()
        Me.lvwFields = New System.Windows.Forms.ListView()
        Me.lblKeyFields = New System.Windows.Forms.Label()
        Me.tbpOverwrite = New System.Windows.Forms.TabPage()
        Me.lblDays = New System.Windows.Forms.Label()
        Me.chkAutoLaunchView = New System.Windows.Forms.CheckBox()
        Me.lblOverwrite = New System.Windows.Forms.Label()
        Me.optAsk = New System.Windows.Forms.RadioButton()
        Me.optLeave = New System.Windows.Forms.RadioButton()
        Me.optOverwrite = New System.Windows.Forms.RadioButton()
        Me.chkAutoDelete = New System.Windows.Forms.CheckBox()
        Me.tbpMediaPaths = New System.Windows.Forms.TabPage()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.txtUNC = New System.Windows.Forms.TextBox()
        Me.txtRelative = New System.Windows.Forms.TextBox()
        Me.optUNC = New System.Windows.Forms.RadioButton()
        Me.optRelativePaths = New System.Windows.Forms.RadioButton()
        Me.tbpInspectionSettings = New System.Windows.Forms.TabPage()
        Me.grpGrouping = New System.Windows.Forms.GroupBox()
        Me.optGroupNone = New System.Windows.Forms.RadioButton()
        Me.optGroupByData = New System.Windows.Forms.RadioButton()
        Me.optGroupChrono = New System.Windows.Forms.RadioButton()
        Me.cboGroupTime = New System.Windows.Forms.ComboBox()
        Me.picHelp = New System.Windows.Forms.PictureBox()
        Me.cboGroupField = New System.Windows.Forms.ComboBox()
        Me.optTransferOnly = New System.Windows.Forms.RadioButton()
        Me.lblNoTransfer4 = New System.Windows.Forms.Label()
        Me.lblNoTransfer3 = New System.Windows.Forms.Label()
        Me.lblNoTransfer2 = New System.Windows.Forms.Label()
        Me.lblNoTransfer1 = New System.Windows.Forms.Label()
        Me.lblTransfer3 = New System.Windows.Forms.Label()
        Me.lblTransfer2 = New System.Windows.Forms.Label()
        Me.lblTransfer1 = New System.Windows.Forms.Label()
        Me.lblAutoFind = New System.Windows.Forms.Label()
        Me.chkAutoFind = New System.Windows.Forms.CheckBox()
        Me.optNoTransfer = New System.Windows.Forms.RadioButton()
        Me.optTransfer = New System.Windows.Forms.RadioButton()
        Me.tbpLibraryType = New System.Windows.Forms.TabPage()
        Me.txtResponse = New System.Windows.Forms.TextBox()
        Me.lblResponse = New System.Windows.Forms.Label()
        Me.cmdTestConnection = New System.Windows.Forms.Button()
        Me.optOracle = New System.Windows.Forms.RadioButton()
        Me.optSQLServer = New System.Windows.Forms.RadioButton()
        Me.lblDBMS = New System.Windows.Forms.Label()
        Me.optFileSQLite = New System.Windows.Forms.RadioButton()
        Me.lblServerless = New System.Windows.Forms.Label()
        Me.optFileSDF = New System.Windows.Forms.RadioButton()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.txtDatabase = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.optMySQL = New System.Windows.Forms.RadioButton()
        Me.optFileAccess = New System.Windows.Forms.RadioButton()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.tt1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblHelp1 = New System.Windows.Forms.Label()
        Me.lblHelp2 = New System.Windows.Forms.Label()
        Me.lblHelp3 = New System.Windows.Forms.Label()
        Me.lblHelp4 = New System.Windows.Forms.Label()
        Me.txtDeleteAfter = New PT.BRAREZA.PTTextBox()
        Me.tabOptions.SuspendLayout()
        Me.tbpDuplicates.SuspendLayout()
        Me.tbpOverwrite.SuspendLayout()
        Me.tbpMediaPaths.SuspendLayout()
        Me.tbpInspectionSettings.SuspendLayout()
        Me.grpGrouping.SuspendLayout()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpLibraryType.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabOptions
        '
        Me.tabOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabOptions.Controls.Add(Me.tbpDuplicates)
        Me.tabOptions.Controls.Add(Me.tbpOverwrite)
        Me.tabOptions.Controls.Add(Me.tbpMediaPaths)
        Me.tabOptions.Controls.Add(Me.tbpInspectionSettings)
        Me.tabOptions.Controls.Add(Me.tbpLibraryType)
        Me.tabOptions.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabOptions.ItemSize = New System.Drawing.Size(172, 28)
        Me.tabOptions.Location = New System.Drawing.Point(12, 15)
        Me.tabOptions.Margin = New System.Windows.Forms.Padding(4)
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.SelectedIndex = 0
        Me.tabOptions.Size = New System.Drawing.Size(964, 418)
        Me.tabOptions.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabOptions.TabIndex = 3
        '
        'tbpDuplicates
        '
        Me.tbpDuplicates.Controls.Add(Me.cboInspectionType)
        Me.tbpDuplicates.Controls.Add(Me.lvwFields)
        Me.tbpDuplicates.Controls.Add(Me.lblKeyFields)
        Me.tbpDuplicates.Location = New System.Drawing.Point(4, 32)
        Me.tbpDuplicates.Margin = New System.Windows.Forms.Padding(4)
        Me.tbpDuplicates.Name = "tbpDuplicates"
        Me.tbpDuplicates.Padding = New System.Windows.Forms.Padding(4)
        Me.tbpDuplicates.Size = New System.Drawing.Size(956, 382)
        Me.tbpDuplicates.TabIndex = 0
        Me.tbpDuplicates.Text = "Duplicate Identification"
        Me.tbpDuplicates.UseVisualStyleBackColor = True
        '
        'cboInspectionType
        '
        Me.cboInspectionType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboInspectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInspectionType.FormattingEnabled = True
        Me.cboInspectionType.Items.AddRange(New Object() {"Mainline", "Manhole", "Lateral"})
        Me.cboInspectionType.Location = New System.Drawing.Point(545, 9)
        Me.cboInspectionType.Margin = New System.Windows.Forms.Padding(4)
        Me.cboInspectionType.Name = "cboInspectionType"
        Me.cboInspectionType.Size = New System.Drawing.Size(185, 28)
        Me.cboInspectionType.TabIndex = 6
        '
        'lvwFields
        '
        Me.lvwFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwFields.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwFields.Location = New System.Drawing.Point(12, 48)
        Me.lvwFields.Margin = New System.Windows.Forms.Padding(4)
        Me.lvwFields.MultiSelect = False
        Me.lvwFields.Name = "lvwFields"
        Me.lvwFields.Size = New System.Drawing.Size(932, 290)
        Me.lvwFields.TabIndex = 5
        Me.lvwFields.UseCompatibleStateImageBehavior = False
        Me.lvwFields.View = System.Windows.Forms.View.Details
        '
        'lblKeyFields
        '
        Me.lblKeyFields.AutoSize = True
        Me.lblKeyFields.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKeyFields.Location = New System.Drawing.Point(10, 12)
        Me.lblKeyFields.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblKeyFields.Name = "lblKeyFields"
        Me.lblKeyFields.Size = New System.Drawing.Size(528, 20)
        Me.lblKeyFields.TabIndex = 4
        Me.lblKeyFields.Text = "Place a checkmark next to the fields that uniquely identify pipeline inspections:"
        '
        'tbpOverwrite
        '
        Me.tbpOverwrite.Controls.Add(Me.txtDeleteAfter)
        Me.tbpOverwrite.Controls.Add(Me.lblDays)
        Me.tbpOverwrite.Controls.Add(Me.chkAutoLaunchView)
        Me.tbpOverwrite.Controls.Add(Me.lblOverwrite)
        Me.tbpOverwrite.Controls.Add(Me.optAsk)
        Me.tbpOverwrite.Controls.Add(Me.optLeave)
        Me.tbpOverwrite.Controls.Add(Me.optOverwrite)
        Me.tbpOverwrite.Controls.Add(Me.chkAutoDelete)
        Me.tbpOverwrite.Location = New System.Drawing.Point(4, 32)
        Me.tbpOverwrite.Margin = New System.Windows.Forms.Padding(4)
        Me.tbpOverwrite.Name = "tbpOverwrite"
        Me.tbpOverwrite.Padding = New System.Windows.Forms.Padding(4)
        Me.tbpOverwrite.Size = New System.Drawing.Size(956, 382)
        Me.tbpOverwrite.TabIndex = 1
        Me.tbpOverwrite.Text = "Transfer Behavior"
        Me.tbpOverwrite.UseVisualStyleBackColor = True
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.Location = New System.Drawing.Point(572, 238)
        Me.lblDays.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.Size = New System.Drawing.Size(42, 20)
        Me.lblDays.TabIndex = 30
        Me.lblDays.Text = "days."
        '
        'chkAutoLaunchView
        '
        Me.chkAutoLaunchView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAutoLaunchView.AutoSize = True
        Me.chkAutoLaunchView.Location = New System.Drawing.Point(36, 346)
        Me.chkAutoLaunchView.Margin = New System.Windows.Forms.Padding(4)
        Me.chkAutoLaunchView.Name = "chkAutoLaunchView"
        Me.chkAutoLaunchView.Size = New System.Drawing.Size(396, 24)
        Me.chkAutoLaunchView.TabIndex = 28
        Me.chkAutoLaunchView.Text = "Launch LorriLia View after new inspections are added."
        Me.chkAutoLaunchView.UseVisualStyleBackColor = True
        '
        'lblOverwrite
        '
        Me.lblOverwrite.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOverwrite.Location = New System.Drawing.Point(16, 19)
        Me.lblOverwrite.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOverwrite.Name = "lblOverwrite"
        Me.lblOverwrite.Size = New System.Drawing.Size(868, 41)
        Me.lblOverwrite.TabIndex = 3
        Me.lblOverwrite.Text = "When an inspection being transferred already exists in the archive location, this " & _
    "application should…"
        '
        'optAsk
        '
        Me.optAsk.AutoSize = True
        Me.optAsk.Location = New System.Drawing.Point(36, 129)
        Me.optAsk.Margin = New System.Windows.Forms.Padding(4)
        Me.optAsk.Name = "optAsk"
        Me.optAsk.Size = New System.Drawing.Size(251, 24)
        Me.optAsk.TabIndex = 2
        Me.optAsk.Text = "Ask each time this situation arises"
        Me.optAsk.UseVisualStyleBackColor = True
        '
        'optLeave
        '
        Me.optLeave.AutoSize = True
        Me.optLeave.Location = New System.Drawing.Point(36, 71)
        Me.optLeave.Margin = New System.Windows.Forms.Padding(4)
        Me.optLeave.Name = "optLeave"
        Me.optLeave.Size = New System.Drawing.Size(407, 24)
        Me.optLeave.TabIndex = 1
        Me.optLeave.Text = "Skip the transfer, leaving archived inspections unchanged"
        Me.optLeave.UseVisualStyleBackColor = True
        '
        'optOverwrite
        '
        Me.optOverwrite.AutoSize = True
        Me.optOverwrite.Location = New System.Drawing.Point(36, 100)
        Me.optOverwrite.Margin = New System.Windows.Forms.Padding(4)
        Me.optOverwrite.Name = "optOverwrite"
        Me.optOverwrite.Size = New System.Drawing.Size(264, 24)
        Me.optOverwrite.TabIndex = 0
        Me.optOverwrite.Text = "Overwrite inspections in the archive"
        Me.optOverwrite.UseVisualStyleBackColor = True
        '
        'chkAutoDelete
        '
        Me.chkAutoDelete.AutoSize = True
        Me.chkAutoDelete.Location = New System.Drawing.Point(36, 232)
        Me.chkAutoDelete.Margin = New System.Windows.Forms.Padding(4)
        Me.chkAutoDelete.Name = "chkAutoDelete"
        Me.chkAutoDelete.Size = New System.Drawing.Size(416, 24)
        Me.chkAutoDelete.TabIndex = 4
        Me.chkAutoDelete.Text = "Automatically delete inspections from Staging Paths after "
        Me.chkAutoDelete.UseVisualStyleBackColor = True
        '
        'tbpMediaPaths
        '
        Me.tbpMediaPaths.Controls.Add(Me.lblWarning)
        Me.tbpMediaPaths.Controls.Add(Me.txtUNC)
        Me.tbpMediaPaths.Controls.Add(Me.txtRelative)
        Me.tbpMediaPaths.Controls.Add(Me.optUNC)
        Me.tbpMediaPaths.Controls.Add(Me.optRelativePaths)
        Me.tbpMediaPaths.Location = New System.Drawing.Point(4, 32)
        Me.tbpMediaPaths.Margin = New System.Windows.Forms.Padding(4)
        Me.tbpMediaPaths.Name = "tbpMediaPaths"
        Me.tbpMediaPaths.Padding = New System.Windows.Forms.Padding(4)
        Me.tbpMediaPaths.Size = New System.Drawing.Size(956, 382)
        Me.tbpMediaPaths.TabIndex = 2
        Me.tbpMediaPaths.Text = "Media Paths"
        Me.tbpMediaPaths.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.DarkRed
        Me.lblWarning.Location = New System.Drawing.Point(16, 86)
        Me.lblWarning.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(71, 20)
        Me.lblWarning.TabIndex = 4
        Me.lblWarning.Text = "Warning:"
        '
        'txtUNC
        '
        Me.txtUNC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUNC.BackColor = System.Drawing.SystemColors.Control
        Me.txtUNC.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUNC.Location = New System.Drawing.Point(41, 155)
        Me.txtUNC.Margin = New System.Windows.Forms.Padding(4)
        Me.txtUNC.Multiline = True
        Me.txtUNC.Name = "txtUNC"
        Me.txtUNC.Size = New System.Drawing.Size(840, 102)
        Me.txtUNC.TabIndex = 3
        Me.txtUNC.Text = resources.GetString("txtUNC.Text")
        '
        'txtRelative
        '
        Me.txtRelative.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRelative.BackColor = System.Drawing.SystemColors.Control
        Me.txtRelative.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRelative.Location = New System.Drawing.Point(30, 106)
        Me.txtRelative.Margin = New System.Windows.Forms.Padding(4)
        Me.txtRelative.Multiline = True
        Me.txtRelative.Name = "txtRelative"
        Me.txtRelative.Size = New System.Drawing.Size(852, 102)
        Me.txtRelative.TabIndex = 2
        Me.txtRelative.Text = resources.GetString("txtRelative.Text")
        '
        'optUNC
        '
        Me.optUNC.AutoSize = True
        Me.optUNC.Location = New System.Drawing.Point(20, 52)
        Me.optUNC.Margin = New System.Windows.Forms.Padding(4)
        Me.optUNC.Name = "optUNC"
        Me.optUNC.Size = New System.Drawing.Size(642, 24)
        Me.optUNC.TabIndex = 1
        Me.optUNC.Text = "Create media file pointers using shared network UNC Paths (i.e. \\ServerName\Shared" & _
            "Folder)"
        Me.optUNC.UseVisualStyleBackColor = True
        '
        'optRelativePaths
        '
        Me.optRelativePaths.AutoSize = True
        Me.optRelativePaths.Checked = True
        Me.optRelativePaths.Location = New System.Drawing.Point(20, 24)
        Me.optRelativePaths.Margin = New System.Windows.Forms.Padding(4)
        Me.optRelativePaths.Name = "optRelativePaths"
        Me.optRelativePaths.Size = New System.Drawing.Size(337, 24)
        Me.optRelativePaths.TabIndex = 0
        Me.optRelativePaths.TabStop = True
        Me.optRelativePaths.Text = "Create media file pointers using Relative Paths"
        Me.optRelativePaths.UseVisualStyleBackColor = True
        '
        'tbpInspectionSettings
        '
        Me.tbpInspectionSettings.Controls.Add(Me.grpGrouping)
        Me.tbpInspectionSettings.Controls.Add(Me.optTransferOnly)
        Me.tbpInspectionSettings.Controls.Add(Me.lblNoTransfer4)
        Me.tbpInspectionSettings.Controls.Add(Me.lblNoTransfer3)
        Me.tbpInspectionSettings.Controls.Add(Me.lblNoTransfer2)
        Me.tbpInspectionSettings.Controls.Add(Me.lblNoTransfer1)
        Me.tbpInspectionSettings.Controls.Add(Me.lblTransfer3)
        Me.tbpInspectionSettings.Controls.Add(Me.lblTransfer2)
        Me.tbpInspectionSettings.Controls.Add(Me.lblTransfer1)
        Me.tbpInspectionSettings.Controls.Add(Me.lblAutoFind)
        Me.tbpInspectionSettings.Controls.Add(Me.chkAutoFind)
        Me.tbpInspectionSettings.Controls.Add(Me.optNoTransfer)
        Me.tbpInspectionSettings.Controls.Add(Me.optTransfer)
        Me.tbpInspectionSettings.Location = New System.Drawing.Point(4, 32)
        Me.tbpInspectionSettings.Margin = New System.Windows.Forms.Padding(4)
        Me.tbpInspectionSettings.Name = "tbpInspectionSettings"
        Me.tbpInspectionSettings.Padding = New System.Windows.Forms.Padding(4)
        Me.tbpInspectionSettings.Size = New System.Drawing.Size(956, 382)
        Me.tbpInspectionSettings.TabIndex = 4
        Me.tbpInspectionSettings.Text = "Inspection Handling"
        Me.tbpInspectionSettings.UseVisualStyleBackColor = True
        '
        'grpGrouping
        '
        Me.grpGrouping.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpGrouping.Controls.Add(Me.optGroupNone)
        Me.grpGrouping.Controls.Add(Me.optGroupByData)
        Me.grpGrouping.Controls.Add(Me.optGroupChrono)
        Me.grpGrouping.Controls.Add(Me.cboGroupTime)
        Me.grpGrouping.Controls.Add(Me.picHelp)
        Me.grpGrouping.Controls.Add(Me.cboGroupField)
        Me.grpGrouping.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpGrouping.Location = New System.Drawing.Point(18, 225)
        Me.grpGrouping.Margin = New System.Windows.Forms.Padding(4)
        Me.grpGrouping.Name = "grpGrouping"
        Me.grpGrouping.Padding = New System.Windows.Forms.Padding(4)
        Me.grpGrouping.Size = New System.Drawing.Size(929, 150)
        Me.grpGrouping.TabIndex = 14
        Me.grpGrouping.TabStop = False
        Me.grpGrouping.Text = "Grouping"
        '
        'optGroupNone
        '
        Me.optGroupNone.AutoSize = True
        Me.optGroupNone.Checked = True
        Me.optGroupNone.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGroupNone.Location = New System.Drawing.Point(19, 101)
        Me.optGroupNone.Margin = New System.Windows.Forms.Padding(4)
        Me.optGroupNone.Name = "optGroupNone"
        Me.optGroupNone.Size = New System.Drawing.Size(198, 24)
        Me.optGroupNone.TabIndex = 12
        Me.optGroupNone.TabStop = True
        Me.optGroupNone.Text = "Do not group inspections"
        Me.optGroupNone.UseVisualStyleBackColor = True
        '
        'optGroupByData
        '
        Me.optGroupByData.AutoSize = True
        Me.optGroupByData.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGroupByData.Location = New System.Drawing.Point(19, 68)
        Me.optGroupByData.Margin = New System.Windows.Forms.Padding(4)
        Me.optGroupByData.Name = "optGroupByData"
        Me.optGroupByData.Size = New System.Drawing.Size(380, 24)
        Me.optGroupByData.TabIndex = 11
        Me.optGroupByData.Text = "Group inspections using a designated grouping field:"
        Me.optGroupByData.UseVisualStyleBackColor = True
        '
        'optGroupChrono
        '
        Me.optGroupChrono.AutoSize = True
        Me.optGroupChrono.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optGroupChrono.Location = New System.Drawing.Point(19, 31)
        Me.optGroupChrono.Margin = New System.Windows.Forms.Padding(4)
        Me.optGroupChrono.Name = "optGroupChrono"
        Me.optGroupChrono.Size = New System.Drawing.Size(460, 24)
        Me.optGroupChrono.TabIndex = 10
        Me.optGroupChrono.Text = "Group inspections chronologically (using the Inspection Date) by:"
        Me.optGroupChrono.UseVisualStyleBackColor = True
        '
        'cboGroupTime
        '
        Me.cboGroupTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroupTime.FormattingEnabled = True
        Me.cboGroupTime.Items.AddRange(New Object() {"Year", "Year\Quarter", "Year\Month"})
        Me.cboGroupTime.Location = New System.Drawing.Point(484, 30)
        Me.cboGroupTime.Margin = New System.Windows.Forms.Padding(4)
        Me.cboGroupTime.Name = "cboGroupTime"
        Me.cboGroupTime.Size = New System.Drawing.Size(168, 28)
        Me.cboGroupTime.TabIndex = 9
        '
        'picHelp
        '
        Me.picHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picHelp.Image = My.Resources.Resources.Help16
        Me.picHelp.Location = New System.Drawing.Point(886, 15)
        Me.picHelp.Margin = New System.Windows.Forms.Padding(4)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.Size = New System.Drawing.Size(35, 35)
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHelp.TabIndex = 8
        Me.picHelp.TabStop = False
        '
        'cboGroupField
        '
        Me.cboGroupField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroupField.FormattingEnabled = True
        Me.cboGroupField.Location = New System.Drawing.Point(399, 66)
        Me.cboGroupField.Margin = New System.Windows.Forms.Padding(4)
        Me.cboGroupField.Name = "cboGroupField"
        Me.cboGroupField.Size = New System.Drawing.Size(253, 28)
        Me.cboGroupField.TabIndex = 6
        '
        'optTransferOnly
        '
        Me.optTransferOnly.AutoSize = True
        Me.optTransferOnly.Location = New System.Drawing.Point(18, 132)
        Me.optTransferOnly.Margin = New System.Windows.Forms.Padding(4)
        Me.optTransferOnly.Name = "optTransferOnly"
        Me.optTransferOnly.Size = New System.Drawing.Size(212, 24)
        Me.optTransferOnly.TabIndex = 13
        Me.optTransferOnly.TabStop = True
        Me.optTransferOnly.Text = "Do Not Add (Transfer Only)"
        Me.optTransferOnly.UseVisualStyleBackColor = True
        Me.optTransferOnly.Visible = False
        '
        'lblNoTransfer4
        '
        Me.lblNoTransfer4.AutoSize = True
        Me.lblNoTransfer4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoTransfer4.ForeColor = System.Drawing.Color.DarkRed
        Me.lblNoTransfer4.Location = New System.Drawing.Point(372, 110)
        Me.lblNoTransfer4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNoTransfer4.Name = "lblNoTransfer4"
        Me.lblNoTransfer4.Size = New System.Drawing.Size(150, 20)
        Me.lblNoTransfer4.TabIndex = 12
        Me.lblNoTransfer4.Text = "permanent location."
        '
        'lblNoTransfer3
        '
        Me.lblNoTransfer3.AutoSize = True
        Me.lblNoTransfer3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoTransfer3.Location = New System.Drawing.Point(285, 110)
        Me.lblNoTransfer3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNoTransfer3.Name = "lblNoTransfer3"
        Me.lblNoTransfer3.Size = New System.Drawing.Size(101, 20)
        Me.lblNoTransfer3.TabIndex = 11
        Me.lblNoTransfer3.Text = "to the desired"
        '
        'lblNoTransfer2
        '
        Me.lblNoTransfer2.AutoSize = True
        Me.lblNoTransfer2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoTransfer2.Location = New System.Drawing.Point(145, 110)
        Me.lblNoTransfer2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNoTransfer2.Name = "lblNoTransfer2"
        Me.lblNoTransfer2.Size = New System.Drawing.Size(148, 20)
        Me.lblNoTransfer2.TabIndex = 10
        Me.lblNoTransfer2.Text = "already been copied"
        '
        'lblNoTransfer1
        '
        Me.lblNoTransfer1.AutoSize = True
        Me.lblNoTransfer1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoTransfer1.Location = New System.Drawing.Point(52, 104)
        Me.lblNoTransfer1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNoTransfer1.Name = "lblNoTransfer1"
        Me.lblNoTransfer1.Size = New System.Drawing.Size(118, 20)
        Me.lblNoTransfer1.TabIndex = 9
        Me.lblNoTransfer1.Text = "Inspections have"
        '
        'lblTransfer3
        '
        Me.lblTransfer3.AutoSize = True
        Me.lblTransfer3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransfer3.Location = New System.Drawing.Point(328, 50)
        Me.lblTransfer3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTransfer3.Name = "lblTransfer3"
        Me.lblTransfer3.Size = New System.Drawing.Size(66, 20)
        Me.lblTransfer3.TabIndex = 8
        Me.lblTransfer3.Text = "location."
        '
        'lblTransfer2
        '
        Me.lblTransfer2.AutoSize = True
        Me.lblTransfer2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransfer2.ForeColor = System.Drawing.Color.DarkRed
        Me.lblTransfer2.Location = New System.Drawing.Point(205, 50)
        Me.lblTransfer2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTransfer2.Name = "lblTransfer2"
        Me.lblTransfer2.Size = New System.Drawing.Size(140, 20)
        Me.lblTransfer2.TabIndex = 7
        Me.lblTransfer2.Text = "temporary staging"
        '
        'lblTransfer1
        '
        Me.lblTransfer1.AutoSize = True
        Me.lblTransfer1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransfer1.Location = New System.Drawing.Point(52, 50)
        Me.lblTransfer1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTransfer1.Name = "lblTransfer1"
        Me.lblTransfer1.Size = New System.Drawing.Size(190, 20)
        Me.lblTransfer1.TabIndex = 6
        Me.lblTransfer1.Text = "Inspections are located in a"
        '
        'lblAutoFind
        '
        Me.lblAutoFind.AutoSize = True
        Me.lblAutoFind.Location = New System.Drawing.Point(222, 178)
        Me.lblAutoFind.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAutoFind.Name = "lblAutoFind"
        Me.lblAutoFind.Size = New System.Drawing.Size(579, 20)
        Me.lblAutoFind.TabIndex = 5
        Me.lblAutoFind.Text = "The utility will only search for inspections when the [Find Inspections] button i" & _
    "s clicked."
        '
        'chkAutoFind
        '
        Me.chkAutoFind.AutoSize = True
        Me.chkAutoFind.Location = New System.Drawing.Point(24, 178)
        Me.chkAutoFind.Margin = New System.Windows.Forms.Padding(4)
        Me.chkAutoFind.Name = "chkAutoFind"
        Me.chkAutoFind.Size = New System.Drawing.Size(91, 24)
        Me.chkAutoFind.TabIndex = 2
        Me.chkAutoFind.Text = "AutoFind"
        Me.chkAutoFind.UseVisualStyleBackColor = True
        '
        'optNoTransfer
        '
        Me.optNoTransfer.AutoSize = True
        Me.optNoTransfer.Location = New System.Drawing.Point(18, 79)
        Me.optNoTransfer.Margin = New System.Windows.Forms.Padding(4)
        Me.optNoTransfer.Name = "optNoTransfer"
        Me.optNoTransfer.Size = New System.Drawing.Size(212, 24)
        Me.optNoTransfer.TabIndex = 1
        Me.optNoTransfer.Text = "Do Not Transfer (Add Only)"
        Me.optNoTransfer.UseVisualStyleBackColor = True
        '
        'optTransfer
        '
        Me.optTransfer.AutoSize = True
        Me.optTransfer.Checked = True
        Me.optTransfer.Location = New System.Drawing.Point(18, 25)
        Me.optTransfer.Margin = New System.Windows.Forms.Padding(4)
        Me.optTransfer.Name = "optTransfer"
        Me.optTransfer.Size = New System.Drawing.Size(129, 24)
        Me.optTransfer.TabIndex = 0
        Me.optTransfer.TabStop = True
        Me.optTransfer.Text = "Transfer + Add"
        Me.optTransfer.UseVisualStyleBackColor = True
        '
        'tbpLibraryType
        '
        Me.tbpLibraryType.Controls.Add(Me.txtResponse)
        Me.tbpLibraryType.Controls.Add(Me.lblResponse)
        Me.tbpLibraryType.Controls.Add(Me.cmdTestConnection)
        Me.tbpLibraryType.Controls.Add(Me.optOracle)
        Me.tbpLibraryType.Controls.Add(Me.optSQLServer)
        Me.tbpLibraryType.Controls.Add(Me.lblDBMS)
        Me.tbpLibraryType.Controls.Add(Me.optFileSQLite)
        Me.tbpLibraryType.Controls.Add(Me.lblServerless)
        Me.tbpLibraryType.Controls.Add(Me.optFileSDF)
        Me.tbpLibraryType.Controls.Add(Me.lblDatabase)
        Me.tbpLibraryType.Controls.Add(Me.lblServer)
        Me.tbpLibraryType.Controls.Add(Me.txtDatabase)
        Me.tbpLibraryType.Controls.Add(Me.txtServer)
        Me.tbpLibraryType.Controls.Add(Me.optMySQL)
        Me.tbpLibraryType.Controls.Add(Me.optFileAccess)
        Me.tbpLibraryType.Location = New System.Drawing.Point(4, 32)
        Me.tbpLibraryType.Margin = New System.Windows.Forms.Padding(4)
        Me.tbpLibraryType.Name = "tbpLibraryType"
        Me.tbpLibraryType.Size = New System.Drawing.Size(956, 382)
        Me.tbpLibraryType.TabIndex = 5
        Me.tbpLibraryType.Text = "Library Type"
        Me.tbpLibraryType.UseVisualStyleBackColor = True
        '
        'txtResponse
        '
        Me.txtResponse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResponse.BackColor = System.Drawing.SystemColors.Control
        Me.txtResponse.Location = New System.Drawing.Point(268, 242)
        Me.txtResponse.Margin = New System.Windows.Forms.Padding(2)
        Me.txtResponse.Multiline = True
        Me.txtResponse.Name = "txtResponse"
        Me.txtResponse.Size = New System.Drawing.Size(463, 69)
        Me.txtResponse.TabIndex = 19
        '
        'lblResponse
        '
        Me.lblResponse.AutoSize = True
        Me.lblResponse.Location = New System.Drawing.Point(188, 249)
        Me.lblResponse.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblResponse.Name = "lblResponse"
        Me.lblResponse.Size = New System.Drawing.Size(75, 20)
        Me.lblResponse.TabIndex = 18
        Me.lblResponse.Text = "Response:"
        Me.lblResponse.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'cmdTestConnection
        '
        Me.cmdTestConnection.Location = New System.Drawing.Point(576, 172)
        Me.cmdTestConnection.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdTestConnection.Name = "cmdTestConnection"
        Me.cmdTestConnection.Size = New System.Drawing.Size(155, 65)
        Me.cmdTestConnection.TabIndex = 17
        Me.cmdTestConnection.Text = "Test Connection"
        Me.cmdTestConnection.UseVisualStyleBackColor = True
        '
        'optOracle
        '
        Me.optOracle.AutoSize = True
        Me.optOracle.Location = New System.Drawing.Point(31, 238)
        Me.optOracle.Margin = New System.Windows.Forms.Padding(4)
        Me.optOracle.Name = "optOracle"
        Me.optOracle.Size = New System.Drawing.Size(73, 24)
        Me.optOracle.TabIndex = 16
        Me.optOracle.Text = "Oracle"
        Me.optOracle.UseVisualStyleBackColor = True
        '
        'optSQLServer
        '
        Me.optSQLServer.AutoSize = True
        Me.optSQLServer.Location = New System.Drawing.Point(31, 206)
        Me.optSQLServer.Margin = New System.Windows.Forms.Padding(4)
        Me.optSQLServer.Name = "optSQLServer"
        Me.optSQLServer.Size = New System.Drawing.Size(101, 24)
        Me.optSQLServer.TabIndex = 15
        Me.optSQLServer.Text = "SQL Server"
        Me.optSQLServer.UseVisualStyleBackColor = True
        '
        'lblDBMS
        '
        Me.lblDBMS.AutoSize = True
        Me.lblDBMS.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBMS.Location = New System.Drawing.Point(14, 152)
        Me.lblDBMS.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDBMS.Name = "lblDBMS"
        Me.lblDBMS.Size = New System.Drawing.Size(220, 20)
        Me.lblDBMS.TabIndex = 14
        Me.lblDBMS.Text = "Enterprise\Server-based DBMS"
        '
        'optFileSQLite
        '
        Me.optFileSQLite.AutoSize = True
        Me.optFileSQLite.Location = New System.Drawing.Point(31, 105)
        Me.optFileSQLite.Margin = New System.Windows.Forms.Padding(4)
        Me.optFileSQLite.Name = "optFileSQLite"
        Me.optFileSQLite.Size = New System.Drawing.Size(132, 24)
        Me.optFileSQLite.TabIndex = 13
        Me.optFileSQLite.Text = "SQLite (*.sqlite)"
        Me.optFileSQLite.UseVisualStyleBackColor = True
        '
        'lblServerless
        '
        Me.lblServerless.AutoSize = True
        Me.lblServerless.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerless.Location = New System.Drawing.Point(14, 18)
        Me.lblServerless.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblServerless.Name = "lblServerless"
        Me.lblServerless.Size = New System.Drawing.Size(78, 20)
        Me.lblServerless.TabIndex = 12
        Me.lblServerless.Text = "Serverless"
        '
        'optFileSDF
        '
        Me.optFileSDF.AutoSize = True
        Me.optFileSDF.Location = New System.Drawing.Point(31, 74)
        Me.optFileSDF.Margin = New System.Windows.Forms.Padding(4)
        Me.optFileSDF.Name = "optFileSDF"
        Me.optFileSDF.Size = New System.Drawing.Size(275, 24)
        Me.optFileSDF.TabIndex = 11
        Me.optFileSDF.Text = "SQL Server Compact Database (*.sdf)"
        Me.optFileSDF.UseVisualStyleBackColor = True
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(190, 212)
        Me.lblDatabase.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(75, 20)
        Me.lblDatabase.TabIndex = 10
        Me.lblDatabase.Text = "Database:"
        Me.lblDatabase.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(210, 184)
        Me.lblServer.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(53, 20)
        Me.lblServer.TabIndex = 9
        Me.lblServer.Text = "Server:"
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'txtDatabase
        '
        Me.txtDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatabase.Location = New System.Drawing.Point(268, 209)
        Me.txtDatabase.Margin = New System.Windows.Forms.Padding(2)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(303, 27)
        Me.txtDatabase.TabIndex = 8
        '
        'txtServer
        '
        Me.txtServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServer.Location = New System.Drawing.Point(268, 174)
        Me.txtServer.Margin = New System.Windows.Forms.Padding(2)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(305, 27)
        Me.txtServer.TabIndex = 7
        '
        'optMySQL
        '
        Me.optMySQL.AutoSize = True
        Me.optMySQL.Location = New System.Drawing.Point(31, 175)
        Me.optMySQL.Margin = New System.Windows.Forms.Padding(4)
        Me.optMySQL.Name = "optMySQL"
        Me.optMySQL.Size = New System.Drawing.Size(76, 24)
        Me.optMySQL.TabIndex = 1
        Me.optMySQL.Text = "MySQL"
        Me.optMySQL.UseVisualStyleBackColor = True
        '
        'optFileAccess
        '
        Me.optFileAccess.AutoSize = True
        Me.optFileAccess.Checked = True
        Me.optFileAccess.Location = New System.Drawing.Point(31, 42)
        Me.optFileAccess.Margin = New System.Windows.Forms.Padding(4)
        Me.optFileAccess.Name = "optFileAccess"
        Me.optFileAccess.Size = New System.Drawing.Size(312, 24)
        Me.optFileAccess.TabIndex = 0
        Me.optFileAccess.TabStop = True
        Me.optFileAccess.Text = "Microsoft Access File Type Database (*.ptl)"
        Me.optFileAccess.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OK_Button.Location = New System.Drawing.Point(584, 440)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(125, 40)
        Me.OK_Button.TabIndex = 4
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cancel_Button.Location = New System.Drawing.Point(717, 440)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(125, 40)
        Me.Cancel_Button.TabIndex = 5
        Me.Cancel_Button.Text = "Cancel"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApply.Location = New System.Drawing.Point(850, 440)
        Me.btnApply.Margin = New System.Windows.Forms.Padding(4)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(125, 40)
        Me.btnApply.TabIndex = 6
        Me.btnApply.Text = "Apply"
        '
        'lblHelp1
        '
        Me.lblHelp1.AutoSize = True
        Me.lblHelp1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHelp1.Location = New System.Drawing.Point(15, 436)
        Me.lblHelp1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHelp1.Name = "lblHelp1"
        Me.lblHelp1.Size = New System.Drawing.Size(41, 20)
        Me.lblHelp1.TabIndex = 7
        Me.lblHelp1.Text = "Bold"
        '
        'lblHelp2
        '
        Me.lblHelp2.AutoSize = True
        Me.lblHelp2.Location = New System.Drawing.Point(62, 436)
        Me.lblHelp2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHelp2.Name = "lblHelp2"
        Me.lblHelp2.Size = New System.Drawing.Size(254, 20)
        Me.lblHelp2.TabIndex = 8
        Me.lblHelp2.Text = "fields are required for all inspections."
        '
        'lblHelp3
        '
        Me.lblHelp3.AutoSize = True
        Me.lblHelp3.ForeColor = System.Drawing.Color.Red
        Me.lblHelp3.Location = New System.Drawing.Point(9, 462)
        Me.lblHelp3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHelp3.Name = "lblHelp3"
        Me.lblHelp3.Size = New System.Drawing.Size(35, 20)
        Me.lblHelp3.TabIndex = 9
        Me.lblHelp3.Text = "Red"
        '
        'lblHelp4
        '
        Me.lblHelp4.AutoSize = True
        Me.lblHelp4.Location = New System.Drawing.Point(50, 462)
        Me.lblHelp4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHelp4.Name = "lblHelp4"
        Me.lblHelp4.Size = New System.Drawing.Size(350, 20)
        Me.lblHelp4.TabIndex = 10
        Me.lblHelp4.Text = "fields are part of the inspection naming convention."
        '
        'txtDeleteAfter
        '
        Me.txtDeleteAfter.AllCaps = False
        Me.txtDeleteAfter.BeepOnEnter = False
        Me.txtDeleteAfter.EnforceRange = True
        Me.txtDeleteAfter.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDeleteAfter.Location = New System.Drawing.Point(459, 230)
        Me.txtDeleteAfter.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDeleteAfter.Max = 1000.0!
        Me.txtDeleteAfter.MaxLength = 4
        Me.txtDeleteAfter.Min = 0.0!
        Me.txtDeleteAfter.Name = "txtDeleteAfter"
        Me.txtDeleteAfter.Numeric = True
        Me.txtDeleteAfter.Required = False
        Me.txtDeleteAfter.SelectOnFocus = False
        Me.txtDeleteAfter.Size = New System.Drawing.Size(55, 27)
        Me.txtDeleteAfter.TabIndex = 29
        Me.txtDeleteAfter.TabOnEnter = False
        Me.txtDeleteAfter.Text = "999"
        Me.txtDeleteAfter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmOptions
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(1048, 498)
        Me.Controls.Add(Me.lblHelp4)
        Me.Controls.Add(Me.lblHelp3)
        Me.Controls.Add(Me.lblHelp2)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.lblHelp1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.tabOptions)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "File Transfer Options"
        Me.tabOptions.ResumeLayout(False)
        Me.tbpDuplicates.ResumeLayout(False)
        Me.tbpDuplicates.PerformLayout()
        Me.tbpOverwrite.ResumeLayout(False)
        Me.tbpOverwrite.PerformLayout()
        Me.tbpMediaPaths.ResumeLayout(False)
        Me.tbpMediaPaths.PerformLayout()
        Me.tbpInspectionSettings.ResumeLayout(False)
        Me.tbpInspectionSettings.PerformLayout()
        Me.grpGrouping.ResumeLayout(False)
        Me.grpGrouping.PerformLayout()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpLibraryType.ResumeLayout(False)
        Me.tbpLibraryType.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tabOptions As System.Windows.Forms.TabControl
    Friend WithEvents tbpDuplicates As System.Windows.Forms.TabPage
    Friend WithEvents cboInspectionType As PT.BRAREZA.PTComboBox
    Friend WithEvents lvwFields As System.Windows.Forms.ListView
    Friend WithEvents lblKeyFields As System.Windows.Forms.Label
    Friend WithEvents tbpOverwrite As System.Windows.Forms.TabPage
    Friend WithEvents lblOverwrite As System.Windows.Forms.Label
    Friend WithEvents optAsk As System.Windows.Forms.RadioButton
    Friend WithEvents optLeave As System.Windows.Forms.RadioButton
    Friend WithEvents optOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents chkAutoDelete As System.Windows.Forms.CheckBox
    Friend WithEvents tbpMediaPaths As System.Windows.Forms.TabPage
    Friend WithEvents optRelativePaths As System.Windows.Forms.RadioButton
    Friend WithEvents optUNC As System.Windows.Forms.RadioButton
    Friend WithEvents txtUNC As System.Windows.Forms.TextBox
    Friend WithEvents txtRelative As System.Windows.Forms.TextBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents tbpInspectionSettings As System.Windows.Forms.TabPage
    Friend WithEvents optNoTransfer As System.Windows.Forms.RadioButton
    Friend WithEvents optTransfer As System.Windows.Forms.RadioButton
    Friend WithEvents chkAutoFind As System.Windows.Forms.CheckBox
    Friend WithEvents lblAutoFind As System.Windows.Forms.Label
    Friend WithEvents chkAutoLaunchView As System.Windows.Forms.CheckBox
    Friend WithEvents txtDeleteAfter As PT.BRAREZA.PTTextBox
    Friend WithEvents lblTransfer1 As System.Windows.Forms.Label
    Friend WithEvents lblTransfer2 As System.Windows.Forms.Label
    Friend WithEvents lblTransfer3 As System.Windows.Forms.Label
    Friend WithEvents lblNoTransfer4 As System.Windows.Forms.Label
    Friend WithEvents lblNoTransfer3 As System.Windows.Forms.Label
    Friend WithEvents lblNoTransfer2 As System.Windows.Forms.Label
    Friend WithEvents lblNoTransfer1 As System.Windows.Forms.Label
    Friend WithEvents optTransferOnly As System.Windows.Forms.RadioButton
    Friend WithEvents tbpLibraryType As System.Windows.Forms.TabPage
    Friend WithEvents optMySQL As System.Windows.Forms.RadioButton
    Friend WithEvents optFileAccess As System.Windows.Forms.RadioButton
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents grpGrouping As System.Windows.Forms.GroupBox
    Friend WithEvents cboGroupField As System.Windows.Forms.ComboBox
    Friend WithEvents picHelp As System.Windows.Forms.PictureBox
    Friend WithEvents tt1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblServerless As System.Windows.Forms.Label
    Friend WithEvents optFileSDF As System.Windows.Forms.RadioButton
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblDBMS As System.Windows.Forms.Label
    Friend WithEvents optFileSQLite As System.Windows.Forms.RadioButton
    Friend WithEvents optOracle As System.Windows.Forms.RadioButton
    Friend WithEvents optSQLServer As System.Windows.Forms.RadioButton
    Friend WithEvents cmdTestConnection As System.Windows.Forms.Button
    Friend WithEvents txtResponse As System.Windows.Forms.TextBox
    Friend WithEvents lblResponse As System.Windows.Forms.Label
    Friend WithEvents lblHelp1 As System.Windows.Forms.Label
    Friend WithEvents lblHelp2 As System.Windows.Forms.Label
    Friend WithEvents lblHelp3 As System.Windows.Forms.Label
    Friend WithEvents lblHelp4 As System.Windows.Forms.Label
    Friend WithEvents cboGroupTime As System.Windows.Forms.ComboBox
    Friend WithEvents optGroupNone As System.Windows.Forms.RadioButton
    Friend WithEvents optGroupByData As System.Windows.Forms.RadioButton
    Friend WithEvents optGroupChrono As System.Windows.Forms.RadioButton

End Class
End Namespace
