Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegSettings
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
        Me.lblSettingName = New System.Windows.Forms.Label()
        Me.txtSettingName = New System.Windows.Forms.TextBox()
        Me.txtSettingValue = New System.Windows.Forms.TextBox()
        Me.lblSettingValue = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblOverride = New System.Windows.Forms.Label()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblSettingName
        '
        Me.lblSettingName.AutoSize = True
        Me.lblSettingName.Location = New System.Drawing.Point(12, 20)
        Me.lblSettingName.Name = "lblSettingName"
        Me.lblSettingName.Size = New System.Drawing.Size(74, 13)
        Me.lblSettingName.TabIndex = 0
        Me.lblSettingName.Text = "Setting Name:"
        '
        'txtSettingName
        '
        Me.txtSettingName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSettingName.Font = New System.Drawing.Font("Trebuchet MS", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSettingName.Location = New System.Drawing.Point(92, 17)
        Me.txtSettingName.Name = "txtSettingName"
        Me.txtSettingName.Size = New System.Drawing.Size(336, 21)
        Me.txtSettingName.TabIndex = 1
        '
        'txtSettingValue
        '
        Me.txtSettingValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSettingValue.Font = New System.Drawing.Font("Trebuchet MS", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSettingValue.Location = New System.Drawing.Point(92, 43)
        Me.txtSettingValue.Name = "txtSettingValue"
        Me.txtSettingValue.Size = New System.Drawing.Size(336, 21)
        Me.txtSettingValue.TabIndex = 2
        '
        'lblSettingValue
        '
        Me.lblSettingValue.AutoSize = True
        Me.lblSettingValue.Location = New System.Drawing.Point(49, 46)
        Me.lblSettingValue.Name = "lblSettingValue"
        Me.lblSettingValue.Size = New System.Drawing.Size(37, 13)
        Me.lblSettingValue.TabIndex = 3
        Me.lblSettingValue.Text = "Value:"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(272, 118)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(353, 118)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblOverride
        '
        Me.lblOverride.AutoSize = True
        Me.lblOverride.Location = New System.Drawing.Point(35, 85)
        Me.lblOverride.Name = "lblOverride"
        Me.lblOverride.Size = New System.Drawing.Size(51, 13)
        Me.lblOverride.TabIndex = 7
        Me.lblOverride.Text = "Location:"
        '
        'txtLocation
        '
        Me.txtLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocation.Font = New System.Drawing.Font("Trebuchet MS", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLocation.Location = New System.Drawing.Point(92, 82)
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.Size = New System.Drawing.Size(336, 21)
        Me.txtLocation.TabIndex = 8
        '
        'frmRegSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(438, 153)
        Me.Controls.Add(Me.txtLocation)
        Me.Controls.Add(Me.lblOverride)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblSettingValue)
        Me.Controls.Add(Me.txtSettingValue)
        Me.Controls.Add(Me.txtSettingName)
        Me.Controls.Add(Me.lblSettingName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmRegSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Advanced Settings Editor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSettingName As System.Windows.Forms.Label
    Friend WithEvents txtSettingName As System.Windows.Forms.TextBox
    Friend WithEvents txtSettingValue As System.Windows.Forms.TextBox
    Friend WithEvents lblSettingValue As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblOverride As System.Windows.Forms.Label
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
End Class
End Namespace
