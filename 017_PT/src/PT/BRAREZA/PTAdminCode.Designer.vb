Namespace PT.BRAREZA
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTAdminCode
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTAdminCode))
        Me.txtToolCode = New System.Windows.Forms.TextBox()
        Me.lblToolCode = New System.Windows.Forms.Label()
        Me.lblNoteLabel = New System.Windows.Forms.Label()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtToolCode
        '
        Me.txtToolCode.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtToolCode.Location = New System.Drawing.Point(265, 24)
        Me.txtToolCode.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtToolCode.Name = "txtToolCode"
        Me.txtToolCode.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtToolCode.Size = New System.Drawing.Size(175, 27)
        Me.txtToolCode.TabIndex = 1
        '
        'lblToolCode
        '
        Me.lblToolCode.AutoSize = True
        Me.lblToolCode.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblToolCode.Location = New System.Drawing.Point(34, 27)
        Me.lblToolCode.Name = "lblToolCode"
        Me.lblToolCode.Size = New System.Drawing.Size(180, 20)
        Me.lblToolCode.TabIndex = 2
        Me.lblToolCode.Text = "Administrator Tool Code:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblNoteLabel
        '
        Me.lblNoteLabel.AutoSize = True
        Me.lblNoteLabel.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoteLabel.ForeColor = System.Drawing.Color.DarkRed
        Me.lblNoteLabel.Location = New System.Drawing.Point(35, 75)
        Me.lblNoteLabel.Name = "lblNoteLabel"
        Me.lblNoteLabel.Size = New System.Drawing.Size(41, 17)
        Me.lblNoteLabel.TabIndex = 3
        Me.lblNoteLabel.Text = "Note:"
        '
        'lblNote
        '
        Me.lblNote.Location = New System.Drawing.Point(82, 75)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(444, 122)
        Me.lblNote.TabIndex = 4
        Me.lblNote.Text = resources.GetString("lblNote.Text")
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.Location = New System.Drawing.Point(367, 185)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(159, 43)
        Me.cmdApply.TabIndex = 5
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 140)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'PTAdminCode
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 240)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.lblNote)
        Me.Controls.Add(Me.lblNoteLabel)
        Me.Controls.Add(Me.lblToolCode)
        Me.Controls.Add(Me.txtToolCode)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTAdminCode"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tool Activation"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtToolCode As System.Windows.Forms.TextBox
    Friend WithEvents lblToolCode As System.Windows.Forms.Label
    Friend WithEvents lblNoteLabel As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
End Namespace
