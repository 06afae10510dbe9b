Namespace PT.LorriLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddField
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddField))
        Me.lblFieldName = New System.Windows.Forms.Label()
        Me.txtFieldName = New System.Windows.Forms.TextBox()
        Me.txtFieldValues = New System.Windows.Forms.TextBox()
        Me.lblFieldValues = New System.Windows.Forms.Label()
        Me.chkLimitToList = New System.Windows.Forms.CheckBox()
        Me.lblFieldType = New System.Windows.Forms.Label()
        Me.cboDataType = New System.Windows.Forms.ComboBox()
        Me.lblFieldSize = New System.Windows.Forms.Label()
        Me.txtSize = New System.Windows.Forms.TextBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.sbrFieldAdd = New System.Windows.Forms.StatusStrip()
        Me.tssStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cboSizeNumber = New System.Windows.Forms.ComboBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.sbrFieldAdd.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFieldName
        '
        Me.lblFieldName.AutoSize = True
        Me.lblFieldName.Location = New System.Drawing.Point(17, 17)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Size = New System.Drawing.Size(70, 15)
        Me.lblFieldName.TabIndex = 0
        Me.lblFieldName.Text = "Field Name:"
        Me.lblFieldName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtFieldName
        '
        Me.txtFieldName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFieldName.Location = New System.Drawing.Point(98, 14)
        Me.txtFieldName.Name = "txtFieldName"
        Me.txtFieldName.Size = New System.Drawing.Size(261, 23)
        Me.txtFieldName.TabIndex = 1
        '
        'txtFieldValues
        '
        Me.txtFieldValues.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFieldValues.Location = New System.Drawing.Point(98, 45)
        Me.txtFieldValues.MaxLength = 255
        Me.txtFieldValues.Multiline = True
        Me.txtFieldValues.Name = "txtFieldValues"
        Me.txtFieldValues.Size = New System.Drawing.Size(261, 106)
        Me.txtFieldValues.TabIndex = 2
        '
        'lblFieldValues
        '
        Me.lblFieldValues.AutoSize = True
        Me.lblFieldValues.Location = New System.Drawing.Point(13, 48)
        Me.lblFieldValues.Name = "lblFieldValues"
        Me.lblFieldValues.Size = New System.Drawing.Size(72, 15)
        Me.lblFieldValues.TabIndex = 3
        Me.lblFieldValues.Text = "Field Values:"
        '
        'chkLimitToList
        '
        Me.chkLimitToList.AutoSize = True
        Me.chkLimitToList.Location = New System.Drawing.Point(98, 158)
        Me.chkLimitToList.Name = "chkLimitToList"
        Me.chkLimitToList.Size = New System.Drawing.Size(88, 19)
        Me.chkLimitToList.TabIndex = 4
        Me.chkLimitToList.Text = "Limit to List"
        Me.chkLimitToList.UseVisualStyleBackColor = True
        '
        'lblFieldType
        '
        Me.lblFieldType.AutoSize = True
        Me.lblFieldType.Location = New System.Drawing.Point(367, 18)
        Me.lblFieldType.Name = "lblFieldType"
        Me.lblFieldType.Size = New System.Drawing.Size(63, 15)
        Me.lblFieldType.TabIndex = 5
        Me.lblFieldType.Text = "Data Type:"
        '
        'cboDataType
        '
        Me.cboDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataType.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDataType.FormattingEnabled = True
        Me.cboDataType.Items.AddRange(New Object() {"Text", "Memo", "Number", "Date/Time", "Yes/No"})
        Me.cboDataType.Location = New System.Drawing.Point(443, 14)
        Me.cboDataType.Name = "cboDataType"
        Me.cboDataType.Size = New System.Drawing.Size(121, 24)
        Me.cboDataType.TabIndex = 6
        '
        'lblFieldSize
        '
        Me.lblFieldSize.AutoSize = True
        Me.lblFieldSize.Location = New System.Drawing.Point(402, 53)
        Me.lblFieldSize.Name = "lblFieldSize"
        Me.lblFieldSize.Size = New System.Drawing.Size(30, 15)
        Me.lblFieldSize.TabIndex = 7
        Me.lblFieldSize.Text = "Size:"
        '
        'txtSize
        '
        Me.txtSize.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSize.Location = New System.Drawing.Point(443, 48)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(121, 20)
        Me.txtSize.TabIndex = 8
        Me.txtSize.Text = "64"
        '
        'cmdAdd
        '
        Me.cmdAdd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdAdd.Enabled = False
        Me.cmdAdd.Location = New System.Drawing.Point(477, 114)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(87, 27)
        Me.cmdAdd.TabIndex = 9
        Me.cmdAdd.Text = "&Add"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'sbrFieldAdd
        '
        Me.sbrFieldAdd.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssStatus})
        Me.sbrFieldAdd.Location = New System.Drawing.Point(0, 189)
        Me.sbrFieldAdd.Name = "sbrFieldAdd"
        Me.sbrFieldAdd.Padding = New System.Windows.Forms.Padding(1, 0, 16, 0)
        Me.sbrFieldAdd.Size = New System.Drawing.Size(579, 22)
        Me.sbrFieldAdd.SizingGrip = False
        Me.sbrFieldAdd.TabIndex = 10
        '
        'tssStatus
        '
        Me.tssStatus.Name = "tssStatus"
        Me.tssStatus.Size = New System.Drawing.Size(0, 17)
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "exclam")
        Me.ImageList1.Images.SetKeyName(1, "info")
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(476, 148)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(87, 27)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cboSizeNumber
        '
        Me.cboSizeNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSizeNumber.Font = New System.Drawing.Font("Trebuchet MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSizeNumber.FormattingEnabled = True
        Me.cboSizeNumber.Items.AddRange(New Object() {"Long Integer", "Integer", "Single", "Double"})
        Me.cboSizeNumber.Location = New System.Drawing.Point(444, 50)
        Me.cboSizeNumber.Name = "cboSizeNumber"
        Me.cboSizeNumber.Size = New System.Drawing.Size(121, 24)
        Me.cboSizeNumber.TabIndex = 12
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.Icon = CType(resources.GetObject("ErrorProvider1.Icon"), System.Drawing.Icon)
        '
        'frmAddField
        '
        Me.AcceptButton = Me.cmdAdd
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(579, 211)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboSizeNumber)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.sbrFieldAdd)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.txtSize)
        Me.Controls.Add(Me.lblFieldSize)
        Me.Controls.Add(Me.cboDataType)
        Me.Controls.Add(Me.lblFieldType)
        Me.Controls.Add(Me.chkLimitToList)
        Me.Controls.Add(Me.lblFieldValues)
        Me.Controls.Add(Me.txtFieldValues)
        Me.Controls.Add(Me.txtFieldName)
        Me.Controls.Add(Me.lblFieldName)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmAddField"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Custom Field Editor"
        Me.sbrFieldAdd.ResumeLayout(False)
        Me.sbrFieldAdd.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFieldName As System.Windows.Forms.Label
    Friend WithEvents txtFieldName As System.Windows.Forms.TextBox
    Friend WithEvents txtFieldValues As System.Windows.Forms.TextBox
    Friend WithEvents lblFieldValues As System.Windows.Forms.Label
    Friend WithEvents chkLimitToList As System.Windows.Forms.CheckBox
    Friend WithEvents lblFieldType As System.Windows.Forms.Label
    Friend WithEvents cboDataType As System.Windows.Forms.ComboBox
    Friend WithEvents lblFieldSize As System.Windows.Forms.Label
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents sbrFieldAdd As System.Windows.Forms.StatusStrip
    Friend WithEvents tssStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cboSizeNumber As System.Windows.Forms.ComboBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
End Namespace
