Namespace PT.Media
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenviDexCtl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If disposing Then
            If Not (mfrmLargeUnfolded Is Nothing) Then
                mfrmLargeUnfolded.Dispose()
            End If
            mfrmLargeUnfolded = Nothing
            If Not (mobjRenviDex Is Nothing) Then
                mobjRenviDex.Dispose()
            End If
            mobjRenviDex = Nothing
            If Not (mobjPTPlayback Is Nothing) Then
                mobjPTPlayback.Dispose()
            End If
            mobjPTPlayback = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picPlayback = New System.Windows.Forms.PictureBox()
        Me.picPanomorph = New System.Windows.Forms.PictureBox()
        Me.spltViews = New System.Windows.Forms.SplitContainer()
        Me.picPanomorphContainer = New System.Windows.Forms.PictureBox()
        CType(Me.picPlayback, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPanomorph, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spltViews, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltViews.Panel1.SuspendLayout()
        Me.spltViews.SuspendLayout()
        CType(Me.picPanomorphContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.picPanomorphContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'picPlayback
        '
        Me.picPlayback.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.picPlayback.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPlayback.Location = New System.Drawing.Point(0, 0)
        Me.picPlayback.Name = "picPlayback"
        Me.picPlayback.Size = New System.Drawing.Size(485, 372)
        Me.picPlayback.TabIndex = 0
        Me.picPlayback.TabStop = False
        Me.picPlayback.Visible = False
        '
        'picPanomorph
        '
        Me.picPanomorph.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.picPanomorph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPanomorph.Location = New System.Drawing.Point(0, 0)
        Me.picPanomorph.Name = "picPanomorph"
        Me.picPanomorph.Size = New System.Drawing.Size(485, 372)
        Me.picPanomorph.TabIndex = 1
        Me.picPanomorph.TabStop = False
        '
        'spltViews
        '
        Me.spltViews.BackColor = System.Drawing.SystemColors.Control
        Me.spltViews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltViews.Location = New System.Drawing.Point(0, 0)
        Me.spltViews.Name = "spltViews"
        '
        'spltViews.Panel1
        '
        Me.spltViews.Panel1.Controls.Add(Me.picPanomorphContainer)
        Me.spltViews.Panel1.Controls.Add(Me.picPlayback)
        Me.spltViews.Panel2Collapsed = True
        Me.spltViews.Size = New System.Drawing.Size(485, 372)
        Me.spltViews.SplitterDistance = 161
        Me.spltViews.TabIndex = 3
        Me.spltViews.TabStop = False
        '
        'picPanomorphContainer
        '
        Me.picPanomorphContainer.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.picPanomorphContainer.Controls.Add(Me.picPanomorph)
        Me.picPanomorphContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPanomorphContainer.Location = New System.Drawing.Point(0, 0)
        Me.picPanomorphContainer.Name = "picPanomorphContainer"
        Me.picPanomorphContainer.Size = New System.Drawing.Size(485, 372)
        Me.picPanomorphContainer.TabIndex = 17
        Me.picPanomorphContainer.TabStop = False
        '
        'RenviDexCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.Controls.Add(Me.spltViews)
        Me.DoubleBuffered = True
        Me.Name = "RenviDexCtl"
        Me.Size = New System.Drawing.Size(485, 372)
        CType(Me.picPlayback, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPanomorph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltViews.Panel1.ResumeLayout(False)
        CType(Me.spltViews, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltViews.ResumeLayout(False)
        CType(Me.picPanomorphContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.picPanomorphContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents picPlayback As System.Windows.Forms.PictureBox
    Friend WithEvents picPanomorph As System.Windows.Forms.PictureBox
    Friend WithEvents spltViews As System.Windows.Forms.SplitContainer
    Friend WithEvents picPanomorphContainer As System.Windows.Forms.PictureBox

End Class
End Namespace
