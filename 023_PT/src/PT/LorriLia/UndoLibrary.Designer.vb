Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UndoLibrary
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
        Me.lvwBackup = New System.Windows.Forms.ListView()
        Me.chdrFilename = New System.Windows.Forms.ColumnHeader()
        Me.chdrDate = New System.Windows.Forms.ColumnHeader()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.cmdRestoreLibrary = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvwBackup
        '
        Me.lvwBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvwBackup.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chdrFilename, Me.chdrDate})
        Me.lvwBackup.FullRowSelect = True
        Me.lvwBackup.GridLines = True
        Me.lvwBackup.Location = New System.Drawing.Point(14, 70)
        Me.lvwBackup.MultiSelect = False
        Me.lvwBackup.Name = "lvwBackup"
        Me.lvwBackup.Size = New System.Drawing.Size(530, 186)
        Me.lvwBackup.TabIndex = 0
        Me.lvwBackup.UseCompatibleStateImageBehavior = False
        Me.lvwBackup.View = System.Windows.Forms.View.Details
        '
        'chdrFilename
        '
        Me.chdrFilename.Text = "Filename"
        Me.chdrFilename.Width = 196
        '
        'chdrDate
        '
        Me.chdrDate.Text = "Date Made"
        Me.chdrDate.Width = 221
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(14, 10)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(186, 15)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "Backups Available at this location:"
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(14, 38)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(39, 15)
        Me.lblPath.TabIndex = 2
        Me.lblPath.Text = "[Path]"
        '
        'cmdRestoreLibrary
        '
        Me.cmdRestoreLibrary.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRestoreLibrary.Location = New System.Drawing.Point(347, 264)
        Me.cmdRestoreLibrary.Name = "cmdRestoreLibrary"
        Me.cmdRestoreLibrary.Size = New System.Drawing.Size(103, 27)
        Me.cmdRestoreLibrary.TabIndex = 3
        Me.cmdRestoreLibrary.Text = "&Restore Library"
        Me.cmdRestoreLibrary.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(457, 264)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(87, 27)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'UndoLibrary
        '
        Me.AcceptButton = Me.cmdRestoreLibrary
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(559, 305)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdRestoreLibrary)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lvwBackup)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UndoLibrary"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Undo Library"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwBackup As System.Windows.Forms.ListView
    Friend WithEvents chdrFilename As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdrDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents cmdRestoreLibrary As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
