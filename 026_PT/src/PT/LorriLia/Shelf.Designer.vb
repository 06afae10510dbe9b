Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Shelf
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents txtShelf As System.Windows.Forms.TextBox
	Public WithEvents fraShelf As System.Windows.Forms.GroupBox
	Public WithEvents lblStep3 As System.Windows.Forms.Label
	Public WithEvents lblStep2 As System.Windows.Forms.Label
	Public WithEvents lblStep1 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents fraInfo As System.Windows.Forms.GroupBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.fraShelf = New System.Windows.Forms.GroupBox
		Me.txtShelf = New System.Windows.Forms.TextBox
		Me.fraInfo = New System.Windows.Forms.GroupBox
		Me.lblStep3 = New System.Windows.Forms.Label
		Me.lblStep2 = New System.Windows.Forms.Label
		Me.lblStep1 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.fraShelf.SuspendLayout()
		Me.fraInfo.SuspendLayout()
		Me.SuspendLayout()
		'
		'fraShelf
		'
		Me.fraShelf.BackColor = System.Drawing.SystemColors.Control
		Me.fraShelf.Controls.Add(Me.txtShelf)
		Me.fraShelf.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraShelf.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraShelf.Location = New System.Drawing.Point(9, 107)
		Me.fraShelf.Name = "fraShelf"
		Me.fraShelf.Padding = New System.Windows.Forms.Padding(0)
		Me.fraShelf.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraShelf.Size = New System.Drawing.Size(533, 57)
		Me.fraShelf.TabIndex = 7
		Me.fraShelf.TabStop = False
		Me.fraShelf.Text = "Shelf #"
		'
		'txtShelf
		'
		Me.txtShelf.AcceptsReturn = True
		Me.txtShelf.BackColor = System.Drawing.SystemColors.Window
		Me.txtShelf.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtShelf.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtShelf.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtShelf.Location = New System.Drawing.Point(9, 21)
		Me.txtShelf.MaxLength = 9
		Me.txtShelf.Name = "txtShelf"
		Me.txtShelf.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtShelf.Size = New System.Drawing.Size(514, 23)
		Me.txtShelf.TabIndex = 8
		'
		'fraInfo
		'
		Me.fraInfo.BackColor = System.Drawing.SystemColors.Control
		Me.fraInfo.Controls.Add(Me.lblStep3)
		Me.fraInfo.Controls.Add(Me.lblStep2)
		Me.fraInfo.Controls.Add(Me.lblStep1)
		Me.fraInfo.Controls.Add(Me.Label1)
		Me.fraInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraInfo.Location = New System.Drawing.Point(9, 0)
		Me.fraInfo.Name = "fraInfo"
		Me.fraInfo.Padding = New System.Windows.Forms.Padding(0)
		Me.fraInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraInfo.Size = New System.Drawing.Size(533, 104)
		Me.fraInfo.TabIndex = 2
		Me.fraInfo.TabStop = False
		'
		'lblStep3
		'
		Me.lblStep3.BackColor = System.Drawing.SystemColors.Control
		Me.lblStep3.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStep3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStep3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStep3.Location = New System.Drawing.Point(9, 77)
		Me.lblStep3.Name = "lblStep3"
		Me.lblStep3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblStep3.Size = New System.Drawing.Size(496, 18)
		Me.lblStep3.TabIndex = 6
		Me.lblStep3.Text = "3)  Click OK and read the code produced."
		'
		'lblStep2
		'
		Me.lblStep2.BackColor = System.Drawing.SystemColors.Control
		Me.lblStep2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStep2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStep2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStep2.Location = New System.Drawing.Point(9, 56)
		Me.lblStep2.Name = "lblStep2"
		Me.lblStep2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblStep2.Size = New System.Drawing.Size(519, 18)
		Me.lblStep2.TabIndex = 5
		Me.lblStep2.Text = "2)  Enter the number you receive in the shelf # text box."
		'
		'lblStep1
		'
		Me.lblStep1.BackColor = System.Drawing.SystemColors.Control
		Me.lblStep1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStep1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStep1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStep1.Location = New System.Drawing.Point(9, 34)
		Me.lblStep1.Name = "lblStep1"
		Me.lblStep1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblStep1.Size = New System.Drawing.Size(514, 18)
		Me.lblStep1.TabIndex = 4
		Me.lblStep1.Text = "1)  Call the VelviRix Licensing Department."
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(9, 13)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(514, 22)
		Me.Label1.TabIndex = 3
		Me.Label1.Text = "Follow these steps to successfully shelf this product license:"
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.CausesValidation = False
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(551, 43)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(94, 27)
		Me.cmdCancel.TabIndex = 1
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(551, 9)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(94, 27)
		Me.cmdOK.TabIndex = 0
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'Shelf
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(658, 169)
		Me.ControlBox = False
		Me.Controls.Add(Me.fraShelf)
		Me.Controls.Add(Me.fraInfo)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(184, 250)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Shelf"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Dialog Caption"
		Me.fraShelf.ResumeLayout(False)
		Me.fraShelf.PerformLayout()
		Me.fraInfo.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
End Namespace
