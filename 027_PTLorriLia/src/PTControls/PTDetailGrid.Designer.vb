Namespace PTControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTDetailGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTDetailGrid))
        Me.dgvDetails = New System.Windows.Forms.DataGridView()
        Me.mnuPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEnableSorting = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSep = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupDelete = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.dgvDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuPopup.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvDetails
        '
        Me.dgvDetails.AllowUserToAddRows = False
        Me.dgvDetails.AllowUserToDeleteRows = False
        Me.dgvDetails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvDetails.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvDetails.ContextMenuStrip = Me.mnuPopup
        Me.dgvDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDetails.Location = New System.Drawing.Point(0, 0)
        Me.dgvDetails.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvDetails.Name = "dgvDetails"
        Me.dgvDetails.RowTemplate.Height = 24
        Me.dgvDetails.ShowCellToolTips = False
        Me.dgvDetails.Size = New System.Drawing.Size(463, 193)
        Me.dgvDetails.TabIndex = 0
        '
        'mnuPopup
        '
        Me.mnuPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEnableSorting, Me.mnuPopupSep, Me.mnuPopupDelete})
        Me.mnuPopup.Name = "mnuPopup"
        Me.mnuPopup.Size = New System.Drawing.Size(151, 54)
        Me.mnuPopup.Text = "Popup"
        '
        'mnuEnableSorting
        '
        Me.mnuEnableSorting.CheckOnClick = True
        Me.mnuEnableSorting.Name = "mnuEnableSorting"
        Me.mnuEnableSorting.Size = New System.Drawing.Size(150, 22)
        Me.mnuEnableSorting.Text = "Enable Sorting"
        '
        'mnuPopupSep
        '
        Me.mnuPopupSep.Name = "mnuPopupSep"
        Me.mnuPopupSep.Size = New System.Drawing.Size(147, 6)
        '
        'mnuPopupDelete
        '
        Me.mnuPopupDelete.Image = CType(resources.GetObject("mnuPopupDelete.Image"), System.Drawing.Image)
        Me.mnuPopupDelete.Name = "mnuPopupDelete"
        Me.mnuPopupDelete.Size = New System.Drawing.Size(150, 22)
        Me.mnuPopupDelete.Text = "Delete Item"
        '
        'PTDetailGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.dgvDetails)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "PTDetailGrid"
        Me.Size = New System.Drawing.Size(463, 193)
        CType(Me.dgvDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuPopup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvDetails As System.Windows.Forms.DataGridView
    Friend WithEvents mnuPopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuEnableSorting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPopupDelete As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
