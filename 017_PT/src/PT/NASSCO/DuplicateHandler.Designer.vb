Namespace PT.NASSCO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DuplicateHandler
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DuplicateHandler))
        Me.chkApplyAll = New System.Windows.Forms.CheckBox
        Me.lblDuplicates = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOverwrite = New System.Windows.Forms.Button
        Me.cmdDuplicate = New System.Windows.Forms.Button
        Me.lblOverwrite = New System.Windows.Forms.Label
        Me.lblDuplicate = New System.Windows.Forms.Label
        Me.lblSkip = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblInspectionID = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'chkApplyAll
        '
        Me.chkApplyAll.AutoSize = True
        Me.chkApplyAll.Location = New System.Drawing.Point(23, 249)
        Me.chkApplyAll.Name = "chkApplyAll"
        Me.chkApplyAll.Size = New System.Drawing.Size(309, 19)
        Me.chkApplyAll.TabIndex = 90
        Me.chkApplyAll.Text = "Apply to all inspections in the current exchange cycle."
        Me.chkApplyAll.UseVisualStyleBackColor = True
        '
        'lblDuplicates
        '
        Me.lblDuplicates.BackColor = System.Drawing.SystemColors.Control
        Me.lblDuplicates.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDuplicates.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDuplicates.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDuplicates.Location = New System.Drawing.Point(20, 10)
        Me.lblDuplicates.Name = "lblDuplicates"
        Me.lblDuplicates.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDuplicates.Size = New System.Drawing.Size(590, 21)
        Me.lblDuplicates.TabIndex = 89
        Me.lblDuplicates.Text = "A potential duplicate has been detected in the inspection collection:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(23, 183)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(160, 37)
        Me.cmdCancel.TabIndex = 91
        Me.cmdCancel.Text = "Skip / Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOverwrite
        '
        Me.cmdOverwrite.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOverwrite.Location = New System.Drawing.Point(23, 96)
        Me.cmdOverwrite.Name = "cmdOverwrite"
        Me.cmdOverwrite.Size = New System.Drawing.Size(160, 37)
        Me.cmdOverwrite.TabIndex = 92
        Me.cmdOverwrite.Text = "Overwrite"
        Me.cmdOverwrite.UseVisualStyleBackColor = True
        '
        'cmdDuplicate
        '
        Me.cmdDuplicate.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDuplicate.Location = New System.Drawing.Point(23, 140)
        Me.cmdDuplicate.Name = "cmdDuplicate"
        Me.cmdDuplicate.Size = New System.Drawing.Size(160, 37)
        Me.cmdDuplicate.TabIndex = 93
        Me.cmdDuplicate.Text = "Duplicate"
        Me.cmdDuplicate.UseVisualStyleBackColor = True
        '
        'lblOverwrite
        '
        Me.lblOverwrite.AutoSize = True
        Me.lblOverwrite.Location = New System.Drawing.Point(208, 107)
        Me.lblOverwrite.Name = "lblOverwrite"
        Me.lblOverwrite.Size = New System.Drawing.Size(234, 15)
        Me.lblOverwrite.TabIndex = 94
        Me.lblOverwrite.Text = "Existing inspection data will be overwritten."
        '
        'lblDuplicate
        '
        Me.lblDuplicate.AutoSize = True
        Me.lblDuplicate.Location = New System.Drawing.Point(208, 151)
        Me.lblDuplicate.Name = "lblDuplicate"
        Me.lblDuplicate.Size = New System.Drawing.Size(326, 15)
        Me.lblDuplicate.TabIndex = 95
        Me.lblDuplicate.Text = "Process the inspection. Duplicate inspection data may result."
        '
        'lblSkip
        '
        Me.lblSkip.AutoSize = True
        Me.lblSkip.Location = New System.Drawing.Point(208, 195)
        Me.lblSkip.Name = "lblSkip"
        Me.lblSkip.Size = New System.Drawing.Size(208, 15)
        Me.lblSkip.TabIndex = 96
        Me.lblSkip.Text = "Do not process the current inspection."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(171, 15)
        Me.Label4.TabIndex = 97
        Me.Label4.Text = "Select an action for processing:"
        '
        'lblInspectionID
        '
        Me.lblInspectionID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInspectionID.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInspectionID.Location = New System.Drawing.Point(5, 32)
        Me.lblInspectionID.Name = "lblInspectionID"
        Me.lblInspectionID.Size = New System.Drawing.Size(551, 29)
        Me.lblInspectionID.TabIndex = 98
        Me.lblInspectionID.Text = "Inspection ID"
        Me.lblInspectionID.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'DuplicateHandler
        '
        Me.AcceptButton = Me.cmdOverwrite
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(559, 290)
        Me.Controls.Add(Me.lblInspectionID)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblSkip)
        Me.Controls.Add(Me.lblDuplicate)
        Me.Controls.Add(Me.lblOverwrite)
        Me.Controls.Add(Me.cmdDuplicate)
        Me.Controls.Add(Me.cmdOverwrite)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.chkApplyAll)
        Me.Controls.Add(Me.lblDuplicates)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DuplicateHandler"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Duplicate Inspection Detected"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkApplyAll As System.Windows.Forms.CheckBox
    Public WithEvents lblDuplicates As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOverwrite As System.Windows.Forms.Button
    Friend WithEvents cmdDuplicate As System.Windows.Forms.Button
    Friend WithEvents lblOverwrite As System.Windows.Forms.Label
    Friend WithEvents lblDuplicate As System.Windows.Forms.Label
    Friend WithEvents lblSkip As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblInspectionID As System.Windows.Forms.Label
End Class
End Namespace
