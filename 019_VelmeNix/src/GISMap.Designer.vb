<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GISMap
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GISMap))
        Me.tspGIS = New System.Windows.Forms.ToolStrip
        Me.tsbLoad = New System.Windows.Forms.ToolStripButton
        Me.tsbLink = New System.Windows.Forms.ToolStripButton
        Me.tsbHide = New System.Windows.Forms.ToolStripButton
        Me.ctlESRIToolbar = New ESRI.ArcGIS.Controls.AxToolbarControl
        Me.lblSelectableLayer = New System.Windows.Forms.Label
        Me.cboSelectableLayer = New System.Windows.Forms.ComboBox
        Me.spltGISMap = New System.Windows.Forms.SplitContainer
        Me.tabInfo = New System.Windows.Forms.TabControl
        Me.tpgSegments = New System.Windows.Forms.TabPage
        Me.tvwSegments = New System.Windows.Forms.TreeView
        Me.tpgLayers = New System.Windows.Forms.TabPage
        Me.ctlESRITOC = New ESRI.ArcGIS.Controls.AxTOCControl
        Me.chkExactMatch = New System.Windows.Forms.CheckBox
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.lblFieldName = New System.Windows.Forms.Label
        Me.cboFieldName = New System.Windows.Forms.ComboBox
        Me.ctlESRIMap = New ESRI.ArcGIS.Controls.AxMapControl
        Me.stsGISMap = New System.Windows.Forms.StatusStrip
        Me.tsplblMapPath = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsplblLicenseStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.mnuPopupMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupMainDefineZoomLevel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPopupLicense = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupLicenseESRIStatus = New System.Windows.Forms.ToolStripMenuItem
        Me.tspGIS.SuspendLayout()
        CType(Me.ctlESRIToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltGISMap.Panel1.SuspendLayout()
        Me.spltGISMap.Panel2.SuspendLayout()
        Me.spltGISMap.SuspendLayout()
        Me.tabInfo.SuspendLayout()
        Me.tpgSegments.SuspendLayout()
        Me.tpgLayers.SuspendLayout()
        CType(Me.ctlESRITOC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctlESRIMap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stsGISMap.SuspendLayout()
        Me.mnuPopupMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspGIS
        '
        Me.tspGIS.Dock = System.Windows.Forms.DockStyle.None
        Me.tspGIS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tspGIS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbLoad, Me.tsbLink, Me.tsbHide})
        Me.tspGIS.Location = New System.Drawing.Point(0, 0)
        Me.tspGIS.Name = "tspGIS"
        Me.tspGIS.Padding = New System.Windows.Forms.Padding(0, 3, 1, 0)
        Me.tspGIS.Size = New System.Drawing.Size(72, 26)
        Me.tspGIS.TabIndex = 1
        '
        'tsbLoad
        '
        Me.tsbLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLoad.Image = My.Resources.Resources.Load
        Me.tsbLoad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLoad.Name = "tsbLoad"
        Me.tsbLoad.Size = New System.Drawing.Size(23, 20)
        Me.tsbLoad.ToolTipText = "Load LorriLia Header"
        '
        'tsbLink
        '
        Me.tsbLink.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLink.Image = My.Resources.Resources.Link
        Me.tsbLink.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLink.Name = "tsbLink"
        Me.tsbLink.Size = New System.Drawing.Size(23, 20)
        Me.tsbLink.ToolTipText = "Link GIS Attributes to LorriLia Template"
        '
        'tsbHide
        '
        Me.tsbHide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHide.Image = My.Resources.Resources.Hide
        Me.tsbHide.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHide.Name = "tsbHide"
        Me.tsbHide.Size = New System.Drawing.Size(23, 20)
        Me.tsbHide.ToolTipText = "Hide Map"
        '
        'ctlESRIToolbar
        '
        Me.ctlESRIToolbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlESRIToolbar.Location = New System.Drawing.Point(75, 0)
        Me.ctlESRIToolbar.Name = "ctlESRIToolbar"
        Me.ctlESRIToolbar.OcxState = CType(resources.GetObject("ctlESRIToolbar.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ctlESRIToolbar.Size = New System.Drawing.Size(709, 28)
        Me.ctlESRIToolbar.TabIndex = 2
        '
        'lblSelectableLayer
        '
        Me.lblSelectableLayer.AutoSize = True
        Me.lblSelectableLayer.Location = New System.Drawing.Point(18, 6)
        Me.lblSelectableLayer.Name = "lblSelectableLayer"
        Me.lblSelectableLayer.Size = New System.Drawing.Size(90, 13)
        Me.lblSelectableLayer.TabIndex = 3
        Me.lblSelectableLayer.Text = "Selectable Layer:"
        '
        'cboSelectableLayer
        '
        Me.cboSelectableLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSelectableLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSelectableLayer.FormattingEnabled = True
        Me.cboSelectableLayer.Location = New System.Drawing.Point(114, 3)
        Me.cboSelectableLayer.Name = "cboSelectableLayer"
        Me.cboSelectableLayer.Size = New System.Drawing.Size(215, 21)
        Me.cboSelectableLayer.TabIndex = 4
        '
        'spltGISMap
        '
        Me.spltGISMap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spltGISMap.Location = New System.Drawing.Point(0, 34)
        Me.spltGISMap.Name = "spltGISMap"
        '
        'spltGISMap.Panel1
        '
        Me.spltGISMap.Panel1.Controls.Add(Me.tabInfo)
        Me.spltGISMap.Panel1.Controls.Add(Me.chkExactMatch)
        Me.spltGISMap.Panel1.Controls.Add(Me.cmdSearch)
        Me.spltGISMap.Panel1.Controls.Add(Me.txtSearch)
        Me.spltGISMap.Panel1.Controls.Add(Me.lblFieldName)
        Me.spltGISMap.Panel1.Controls.Add(Me.cboFieldName)
        Me.spltGISMap.Panel1.Controls.Add(Me.cboSelectableLayer)
        Me.spltGISMap.Panel1.Controls.Add(Me.lblSelectableLayer)
        '
        'spltGISMap.Panel2
        '
        Me.spltGISMap.Panel2.Controls.Add(Me.ctlESRIMap)
        Me.spltGISMap.Size = New System.Drawing.Size(784, 476)
        Me.spltGISMap.SplitterDistance = 332
        Me.spltGISMap.TabIndex = 5
        '
        'tabInfo
        '
        Me.tabInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabInfo.Controls.Add(Me.tpgSegments)
        Me.tabInfo.Controls.Add(Me.tpgLayers)
        Me.tabInfo.Location = New System.Drawing.Point(12, 107)
        Me.tabInfo.Name = "tabInfo"
        Me.tabInfo.SelectedIndex = 0
        Me.tabInfo.Size = New System.Drawing.Size(317, 366)
        Me.tabInfo.TabIndex = 10
        '
        'tpgSegments
        '
        Me.tpgSegments.Controls.Add(Me.tvwSegments)
        Me.tpgSegments.Location = New System.Drawing.Point(4, 22)
        Me.tpgSegments.Name = "tpgSegments"
        Me.tpgSegments.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgSegments.Size = New System.Drawing.Size(309, 340)
        Me.tpgSegments.TabIndex = 0
        Me.tpgSegments.Text = "Segments"
        Me.tpgSegments.UseVisualStyleBackColor = True
        '
        'tvwSegments
        '
        Me.tvwSegments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwSegments.Location = New System.Drawing.Point(3, 3)
        Me.tvwSegments.Name = "tvwSegments"
        Me.tvwSegments.Size = New System.Drawing.Size(303, 334)
        Me.tvwSegments.TabIndex = 0
        '
        'tpgLayers
        '
        Me.tpgLayers.Controls.Add(Me.ctlESRITOC)
        Me.tpgLayers.Location = New System.Drawing.Point(4, 22)
        Me.tpgLayers.Name = "tpgLayers"
        Me.tpgLayers.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgLayers.Size = New System.Drawing.Size(309, 340)
        Me.tpgLayers.TabIndex = 1
        Me.tpgLayers.Text = "Layers"
        Me.tpgLayers.UseVisualStyleBackColor = True
        '
        'ctlESRITOC
        '
        Me.ctlESRITOC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlESRITOC.Location = New System.Drawing.Point(3, 3)
        Me.ctlESRITOC.Name = "ctlESRITOC"
        Me.ctlESRITOC.OcxState = CType(resources.GetObject("ctlESRITOC.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ctlESRITOC.Size = New System.Drawing.Size(303, 334)
        Me.ctlESRITOC.TabIndex = 0
        '
        'chkExactMatch
        '
        Me.chkExactMatch.AutoSize = True
        Me.chkExactMatch.Location = New System.Drawing.Point(15, 84)
        Me.chkExactMatch.Name = "chkExactMatch"
        Me.chkExactMatch.Size = New System.Drawing.Size(185, 17)
        Me.chkExactMatch.TabIndex = 9
        Me.chkExactMatch.Text = "Exact Match (Alphanumeric Text)"
        Me.chkExactMatch.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.Location = New System.Drawing.Point(15, 57)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(93, 21)
        Me.cmdSearch.TabIndex = 8
        Me.cmdSearch.Text = "Search"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.Location = New System.Drawing.Point(114, 57)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(215, 21)
        Me.txtSearch.TabIndex = 7
        '
        'lblFieldName
        '
        Me.lblFieldName.AutoSize = True
        Me.lblFieldName.Location = New System.Drawing.Point(12, 33)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Size = New System.Drawing.Size(96, 13)
        Me.lblFieldName.TabIndex = 6
        Me.lblFieldName.Text = "Field Name (Alias):"
        '
        'cboFieldName
        '
        Me.cboFieldName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFieldName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFieldName.FormattingEnabled = True
        Me.cboFieldName.Location = New System.Drawing.Point(114, 30)
        Me.cboFieldName.Name = "cboFieldName"
        Me.cboFieldName.Size = New System.Drawing.Size(215, 21)
        Me.cboFieldName.TabIndex = 5
        '
        'ctlESRIMap
        '
        Me.ctlESRIMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlESRIMap.Location = New System.Drawing.Point(0, 0)
        Me.ctlESRIMap.Name = "ctlESRIMap"
        Me.ctlESRIMap.OcxState = CType(resources.GetObject("ctlESRIMap.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ctlESRIMap.Size = New System.Drawing.Size(448, 476)
        Me.ctlESRIMap.TabIndex = 0
        '
        'stsGISMap
        '
        Me.stsGISMap.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsplblMapPath, Me.tsplblLicenseStatus})
        Me.stsGISMap.Location = New System.Drawing.Point(0, 513)
        Me.stsGISMap.Name = "stsGISMap"
        Me.stsGISMap.Size = New System.Drawing.Size(784, 22)
        Me.stsGISMap.TabIndex = 6
        '
        'tsplblMapPath
        '
        Me.tsplblMapPath.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsplblMapPath.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsplblMapPath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsplblMapPath.Name = "tsplblMapPath"
        Me.tsplblMapPath.Size = New System.Drawing.Size(619, 17)
        Me.tsplblMapPath.Spring = True
        '
        'tsplblLicenseStatus
        '
        Me.tsplblLicenseStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsplblLicenseStatus.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.tsplblLicenseStatus.Name = "tsplblLicenseStatus"
        Me.tsplblLicenseStatus.Size = New System.Drawing.Size(119, 17)
        Me.tsplblLicenseStatus.Text = "ESRI ArcEngine Status"
        '
        'mnuPopupMain
        '
        Me.mnuPopupMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupMainDefineZoomLevel})
        Me.mnuPopupMain.Name = "mnuPopupMain"
        Me.mnuPopupMain.Size = New System.Drawing.Size(163, 26)
        '
        'mnuPopupMainDefineZoomLevel
        '
        Me.mnuPopupMainDefineZoomLevel.Name = "mnuPopupMainDefineZoomLevel"
        Me.mnuPopupMainDefineZoomLevel.Size = New System.Drawing.Size(162, 22)
        Me.mnuPopupMainDefineZoomLevel.Text = "Define Zoom Level"
        '
        'mnuPopupLicense
        '
        Me.mnuPopupLicense.Name = "mnuPopupLicense"
        Me.mnuPopupLicense.Size = New System.Drawing.Size(61, 4)
        '
        'mnuPopupLicenseESRIStatus
        '
        Me.mnuPopupLicenseESRIStatus.Name = "mnuPopupLicenseESRIStatus"
        Me.mnuPopupLicenseESRIStatus.Size = New System.Drawing.Size(181, 22)
        Me.mnuPopupLicenseESRIStatus.Text = "ESRI License Status..."
        '
        'GISMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 535)
        Me.Controls.Add(Me.stsGISMap)
        Me.Controls.Add(Me.spltGISMap)
        Me.Controls.Add(Me.ctlESRIToolbar)
        Me.Controls.Add(Me.tspGIS)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.MaximizeBox = False
        Me.Name = "GISMap"
        Me.Text = "GIS Map"
        Me.tspGIS.ResumeLayout(False)
        Me.tspGIS.PerformLayout()
        CType(Me.ctlESRIToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltGISMap.Panel1.ResumeLayout(False)
        Me.spltGISMap.Panel1.PerformLayout()
        Me.spltGISMap.Panel2.ResumeLayout(False)
        Me.spltGISMap.ResumeLayout(False)
        Me.tabInfo.ResumeLayout(False)
        Me.tpgSegments.ResumeLayout(False)
        Me.tpgLayers.ResumeLayout(False)
        CType(Me.ctlESRITOC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctlESRIMap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stsGISMap.ResumeLayout(False)
        Me.stsGISMap.PerformLayout()
        Me.mnuPopupMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tspGIS As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbLink As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbHide As System.Windows.Forms.ToolStripButton
    Friend WithEvents ctlESRIToolbar As ESRI.ArcGIS.Controls.AxToolbarControl
    Friend WithEvents lblSelectableLayer As System.Windows.Forms.Label
    Friend WithEvents cboSelectableLayer As System.Windows.Forms.ComboBox
    Friend WithEvents spltGISMap As System.Windows.Forms.SplitContainer
    Friend WithEvents tabInfo As System.Windows.Forms.TabControl
    Friend WithEvents tpgSegments As System.Windows.Forms.TabPage
    Friend WithEvents tvwSegments As System.Windows.Forms.TreeView
    Friend WithEvents tpgLayers As System.Windows.Forms.TabPage
    Friend WithEvents ctlESRITOC As ESRI.ArcGIS.Controls.AxTOCControl
    Friend WithEvents chkExactMatch As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblFieldName As System.Windows.Forms.Label
    Friend WithEvents cboFieldName As System.Windows.Forms.ComboBox
    Friend WithEvents ctlESRIMap As ESRI.ArcGIS.Controls.AxMapControl
    Friend WithEvents stsGISMap As System.Windows.Forms.StatusStrip
    Friend WithEvents tsplblMapPath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsplblLicenseStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuPopupMain As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuPopupMainDefineZoomLevel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupLicense As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuPopupLicenseESRIStatus As System.Windows.Forms.ToolStripMenuItem
End Class
