Namespace PT.NASSCO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportInspectionSelect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportInspectionSelect))
        Me.lvwInspections = New C1.Win.C1List.C1List()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.optMainline = New System.Windows.Forms.RadioButton()
        Me.optLateral = New System.Windows.Forms.RadioButton()
        CType(Me.lvwInspections,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'lvwInspections
        '
        Me.lvwInspections.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.lvwInspections.AlternatingRows = true
        Me.lvwInspections.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top  _
            Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lvwInspections.Caption = ""
        Me.lvwInspections.CaptionHeight = 24
        Me.lvwInspections.ColumnCaptionHeight = 17
        Me.lvwInspections.ColumnFooterHeight = 17
        Me.lvwInspections.DeadAreaBackColor = System.Drawing.SystemColors.ControlDark
        Me.lvwInspections.ExtendRightColumn = true
        Me.lvwInspections.Images.Add(CType(resources.GetObject("lvwInspections.Images"),System.Drawing.Image))
        Me.lvwInspections.ItemHeight = 15
        Me.lvwInspections.Location = New System.Drawing.Point(8, 14)
        Me.lvwInspections.MatchEntryTimeout = CType(2000, Long)
        Me.lvwInspections.Name = "lvwInspections"
        Me.lvwInspections.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.lvwInspections.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.lvwInspections.Size = New System.Drawing.Size(627, 253)
        Me.lvwInspections.TabIndex = 0
        Me.lvwInspections.Text = "C1List1"
        Me.lvwInspections.PropBag = resources.GetString("lvwInspections.PropBag")
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(454, 275)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(87, 27)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = true
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(548, 275)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(87, 27)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = true
        '
        'optMainline
        '
        Me.optMainline.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.optMainline.AutoSize = true
        Me.optMainline.Location = New System.Drawing.Point(12, 279)
        Me.optMainline.Name = "optMainline"
        Me.optMainline.Size = New System.Drawing.Size(71, 19)
        Me.optMainline.TabIndex = 3
        Me.optMainline.TabStop = true
        Me.optMainline.Text = "Mainline"
        Me.optMainline.UseVisualStyleBackColor = true
        '
        'optLateral
        '
        Me.optLateral.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.optLateral.AutoSize = true
        Me.optLateral.Location = New System.Drawing.Point(115, 279)
        Me.optLateral.Name = "optLateral"
        Me.optLateral.Size = New System.Drawing.Size(60, 19)
        Me.optLateral.TabIndex = 4
        Me.optLateral.TabStop = true
        Me.optLateral.Text = "Lateral"
        Me.optLateral.UseVisualStyleBackColor = true
        '
        'ImportInspectionSelect
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(650, 315)
        Me.Controls.Add(Me.optLateral)
        Me.Controls.Add(Me.optMainline)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lvwInspections)
        Me.Font = New System.Drawing.Font("Segoe UI", 9!)
        Me.MinimizeBox = false
        Me.Name = "ImportInspectionSelect"
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Inspection to Import"
        CType(Me.lvwInspections,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents lvwInspections As C1.Win.C1List.C1List
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents optMainline As System.Windows.Forms.RadioButton
    Friend WithEvents optLateral As System.Windows.Forms.RadioButton
End Class
End Namespace
