Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PanomorphToolbox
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
        Me.lblPanTiltSpeed = New System.Windows.Forms.Label()
        Me.trkPanTiltSpeed = New System.Windows.Forms.TrackBar()
        Me.trkCameraSpeed = New System.Windows.Forms.TrackBar()
        Me.lblCameraSpeed = New System.Windows.Forms.Label()
        Me.trkPlaySpeed = New System.Windows.Forms.TrackBar()
        Me.lblPlaySpeed = New System.Windows.Forms.Label()
        Me.chkShowTickMarks = New System.Windows.Forms.CheckBox()
        CType(Me.trkPanTiltSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkCameraSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkPlaySpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPanTiltSpeed
        '
        Me.lblPanTiltSpeed.AutoSize = True
        Me.lblPanTiltSpeed.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanTiltSpeed.Location = New System.Drawing.Point(9, 9)
        Me.lblPanTiltSpeed.Name = "lblPanTiltSpeed"
        Me.lblPanTiltSpeed.Size = New System.Drawing.Size(87, 15)
        Me.lblPanTiltSpeed.TabIndex = 0
        Me.lblPanTiltSpeed.Text = "Pan/Tilt Speed:"
        '
        'trkPanTiltSpeed
        '
        Me.trkPanTiltSpeed.AutoSize = False
        Me.trkPanTiltSpeed.Location = New System.Drawing.Point(12, 27)
        Me.trkPanTiltSpeed.Maximum = 250
        Me.trkPanTiltSpeed.Minimum = 1
        Me.trkPanTiltSpeed.Name = "trkPanTiltSpeed"
        Me.trkPanTiltSpeed.Size = New System.Drawing.Size(318, 25)
        Me.trkPanTiltSpeed.TabIndex = 1
        Me.trkPanTiltSpeed.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkPanTiltSpeed.Value = 10
        '
        'trkCameraSpeed
        '
        Me.trkCameraSpeed.AutoSize = False
        Me.trkCameraSpeed.Location = New System.Drawing.Point(12, 73)
        Me.trkCameraSpeed.Maximum = 500
        Me.trkCameraSpeed.Minimum = 1
        Me.trkCameraSpeed.Name = "trkCameraSpeed"
        Me.trkCameraSpeed.Size = New System.Drawing.Size(318, 25)
        Me.trkCameraSpeed.TabIndex = 3
        Me.trkCameraSpeed.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkCameraSpeed.Value = 200
        '
        'lblCameraSpeed
        '
        Me.lblCameraSpeed.AutoSize = True
        Me.lblCameraSpeed.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCameraSpeed.Location = New System.Drawing.Point(9, 55)
        Me.lblCameraSpeed.Name = "lblCameraSpeed"
        Me.lblCameraSpeed.Size = New System.Drawing.Size(86, 15)
        Me.lblCameraSpeed.TabIndex = 2
        Me.lblCameraSpeed.Text = "Camera Speed:"
        '
        'trkPlaySpeed
        '
        Me.trkPlaySpeed.AutoSize = False
        Me.trkPlaySpeed.Location = New System.Drawing.Point(12, 119)
        Me.trkPlaySpeed.Maximum = 200
        Me.trkPlaySpeed.Minimum = 1
        Me.trkPlaySpeed.Name = "trkPlaySpeed"
        Me.trkPlaySpeed.Size = New System.Drawing.Size(318, 25)
        Me.trkPlaySpeed.TabIndex = 5
        Me.trkPlaySpeed.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkPlaySpeed.Value = 50
        '
        'lblPlaySpeed
        '
        Me.lblPlaySpeed.AutoSize = True
        Me.lblPlaySpeed.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPlaySpeed.Location = New System.Drawing.Point(9, 101)
        Me.lblPlaySpeed.Name = "lblPlaySpeed"
        Me.lblPlaySpeed.Size = New System.Drawing.Size(67, 15)
        Me.lblPlaySpeed.TabIndex = 4
        Me.lblPlaySpeed.Text = "Play Speed:"
        '
        'chkShowTickMarks
        '
        Me.chkShowTickMarks.AutoSize = True
        Me.chkShowTickMarks.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowTickMarks.Location = New System.Drawing.Point(12, 150)
        Me.chkShowTickMarks.Name = "chkShowTickMarks"
        Me.chkShowTickMarks.Size = New System.Drawing.Size(115, 19)
        Me.chkShowTickMarks.TabIndex = 6
        Me.chkShowTickMarks.Text = "Show Tick Marks"
        Me.chkShowTickMarks.UseVisualStyleBackColor = True
        '
        'PanomorphToolbox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 182)
        Me.Controls.Add(Me.chkShowTickMarks)
        Me.Controls.Add(Me.trkPlaySpeed)
        Me.Controls.Add(Me.lblPlaySpeed)
        Me.Controls.Add(Me.trkCameraSpeed)
        Me.Controls.Add(Me.lblCameraSpeed)
        Me.Controls.Add(Me.trkPanTiltSpeed)
        Me.Controls.Add(Me.lblPanTiltSpeed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "PanomorphToolbox"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Panomorph Settings"
        Me.TopMost = True
        CType(Me.trkPanTiltSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkCameraSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkPlaySpeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPanTiltSpeed As System.Windows.Forms.Label
    Friend WithEvents trkPanTiltSpeed As System.Windows.Forms.TrackBar
    Friend WithEvents trkCameraSpeed As System.Windows.Forms.TrackBar
    Friend WithEvents lblCameraSpeed As System.Windows.Forms.Label
    Friend WithEvents trkPlaySpeed As System.Windows.Forms.TrackBar
    Friend WithEvents lblPlaySpeed As System.Windows.Forms.Label
    Friend WithEvents chkShowTickMarks As System.Windows.Forms.CheckBox
End Class
End Namespace
