Namespace PT.NASSCO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportWarning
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportWarning))
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cmdCorrect = New System.Windows.Forms.Button()
        Me.lblAccept = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdReport = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(16, 14)
        Me.lblWarning.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(834, 42)
        Me.lblWarning.TabIndex = 0
        Me.lblWarning.Text = "The NASSCO Exchange file contains procedural or technical errors that are inconsi" & _
    "stent with NASSCO coding practices."
        '
        'cmdCorrect
        '
        Me.cmdCorrect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCorrect.Location = New System.Drawing.Point(13, 248)
        Me.cmdCorrect.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdCorrect.Name = "cmdCorrect"
        Me.cmdCorrect.Size = New System.Drawing.Size(123, 45)
        Me.cmdCorrect.TabIndex = 1
        Me.cmdCorrect.Text = "&Accept"
        Me.cmdCorrect.UseVisualStyleBackColor = True
        '
        'lblAccept
        '
        Me.lblAccept.AutoSize = True
        Me.lblAccept.Location = New System.Drawing.Point(44, 147)
        Me.lblAccept.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAccept.Name = "lblAccept"
        Me.lblAccept.Size = New System.Drawing.Size(744, 20)
        Me.lblAccept.TabIndex = 2
        Me.lblAccept.Text = "● Clicking [Accept] will provide an opportunity to correct the problems and bring " & _
    "the data into full compliance."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(44, 73)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(539, 20)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "● Click [Compliance Report] to see a detailed description of the errors detected." & _
    ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(44, 102)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(318, 20)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "● Click [Cancel] to abort the exchange process."
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(733, 248)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(123, 45)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdReport
        '
        Me.cmdReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReport.Location = New System.Drawing.Point(553, 248)
        Me.cmdReport.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdReport.Name = "cmdReport"
        Me.cmdReport.Size = New System.Drawing.Size(172, 45)
        Me.cmdReport.TabIndex = 6
        Me.cmdReport.Text = "&Compliance Report"
        Me.cmdReport.UseVisualStyleBackColor = True
        '
        'ImportWarning
        '
        Me.AcceptButton = Me.cmdCorrect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(869, 307)
        Me.Controls.Add(Me.cmdReport)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblAccept)
        Me.Controls.Add(Me.cmdCorrect)
        Me.Controls.Add(Me.lblWarning)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImportWarning"
        Me.Text = "Procedural Error Warning"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cmdCorrect As System.Windows.Forms.Button
    Friend WithEvents lblAccept As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdReport As System.Windows.Forms.Button
End Class
End Namespace
