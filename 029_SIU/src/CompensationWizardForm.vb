''' <summary>
''' Distance calibration wizard, opened by MainForm (Run Compensation Wizard) after it has chosen the
''' main or lateral counter. The operator pulls the cable a measured length, enters what the overlay
''' shows and what was measured, and Finish writes current * measured / shown to the Sentinel through
''' MainForm.SetCompensation.
''' </summary>
Public Class CompensationWizardForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The current wizard page, from 1 to 3. Only ShowStep sets it, and Back and Next move it by
    ''' one. It stays in range because ShowStep disables Back on step 1 and Next on step 3.
    ''' </summary>
    Private mintStep As Integer = 1
    ''' <summary>
    ''' Read once from the Sentinel when the form loads. Leaving step 2 is refused while this is
    ''' zero or less.
    ''' </summary>
    Private msngCurrent As Single = 0
    ''' <summary>
    ''' Worked out on each entry to step 3; Finish writes it unchanged.
    ''' </summary>
    Private msngNew As Single = 0

    ''' <summary>The form that holds the connection to the Sentinel.</summary>
    Public Property MainForm As MainForm

    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents lblShown As System.Windows.Forms.Label
    Friend WithEvents lblMeasured As System.Windows.Forms.Label
    Friend WithEvents txtShown As NumericTextBox
    Friend WithEvents txtMeasured As NumericTextBox
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnFinish As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.lblShown = New System.Windows.Forms.Label()
        Me.lblMeasured = New System.Windows.Forms.Label()
        Me.txtShown = New NumericTextBox()
        Me.txtMeasured = New NumericTextBox()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnFinish = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblStep.Location = New System.Drawing.Point(12, 9)
        Me.lblStep.Size = New System.Drawing.Size(396, 72)
        Me.lblShown.Location = New System.Drawing.Point(12, 90)
        Me.lblShown.Size = New System.Drawing.Size(220, 20)
        Me.lblShown.Text = "Distance shown on the overlay:"
        Me.txtShown.Location = New System.Drawing.Point(238, 87)
        Me.txtShown.Size = New System.Drawing.Size(100, 20)
        Me.lblMeasured.Location = New System.Drawing.Point(12, 116)
        Me.lblMeasured.Size = New System.Drawing.Size(220, 20)
        Me.lblMeasured.Text = "Distance measured on the cable:"
        Me.txtMeasured.Location = New System.Drawing.Point(238, 113)
        Me.txtMeasured.Size = New System.Drawing.Size(100, 20)
        Me.btnBack.Location = New System.Drawing.Point(90, 150)
        Me.btnBack.Size = New System.Drawing.Size(75, 23)
        Me.btnBack.Text = "< &Back"
        Me.btnNext.Location = New System.Drawing.Point(171, 150)
        Me.btnNext.Size = New System.Drawing.Size(75, 23)
        Me.btnNext.Text = "&Next >"
        Me.btnFinish.Location = New System.Drawing.Point(252, 150)
        Me.btnFinish.Size = New System.Drawing.Size(75, 23)
        Me.btnFinish.Text = "&Finish"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(333, 150)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.AcceptButton = Me.btnNext
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(420, 185)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblStep, Me.lblShown, Me.txtShown, Me.lblMeasured, Me.txtMeasured, Me.btnBack, Me.btnNext, Me.btnFinish, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub CompensationWizardForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' MainForm must be assigned before the wizard is shown, because Load reads the
        ' compensation through it.
        msngCurrent = MainForm.TestCompensation()
        ShowStep(1)
    End Sub

    Private Sub ShowStep(ByVal intStep As Integer)
        mintStep = intStep
        Select Case mintStep
            Case 1
                lblStep.Text = "Step 1 of 3" & vbCrLf & "Current compensation: " & msngCurrent.ToString("0.00000000000") & vbCrLf & _
                    "Zero the footage counter on the overlay, then pull the cable out a measured length " & _
                    "(the longer, the better)."
            Case 2
                lblStep.Text = "Step 2 of 3" & vbCrLf & "Enter the distance the overlay shows and the distance you measured."
            Case 3
                ' Computed in Double, then narrowed to Single. For example, current 1.25, measured
                ' 110 and shown 100 give 1.25 * 110 / 100 = 1.375. Next reaches step 3 only after
                ' both entries pass the numeric and greater-than-zero check, so the divisor is not
                ' zero. Going Back and then Next again recomputes it from the edited entries.
                msngNew = CSng(msngCurrent * CDbl(txtMeasured.Text) / CDbl(txtShown.Text))
                lblStep.Text = "Step 3 of 3" & vbCrLf & "New compensation: " & msngNew.ToString("0.00000000000") & vbCrLf & _
                    "Press Finish to write it to the Sentinel."
        End Select
        ' The entry boxes appear only on step 2. Their text stays when the operator moves between
        ' steps.
        lblShown.Visible = (mintStep = 2)
        txtShown.Visible = (mintStep = 2)
        lblMeasured.Visible = (mintStep = 2)
        txtMeasured.Visible = (mintStep = 2)
        btnBack.Enabled = (mintStep > 1)
        btnNext.Enabled = (mintStep < 3)
        btnFinish.Enabled = (mintStep = 3)
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ShowStep(mintStep - 1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        If mintStep = 2 Then
            ' OrElse stops at the first failed check, so CDbl is never reached for text that
            ' IsNumeric rejected.
            If Not IsNumeric(txtShown.Text) OrElse Not IsNumeric(txtMeasured.Text) OrElse CDbl(txtShown.Text) <= 0 OrElse CDbl(txtMeasured.Text) <= 0 Then
                MsgBox("Please enter both distances as numbers greater than zero.")
                Exit Sub
            End If
            ' Scaling a value of zero or less would give zero or a negative compensation whatever
            ' was measured.
            If msngCurrent <= 0 Then
                MsgBox("The Sentinel did not report its compensation. Check the connection and try again.")
                Exit Sub
            End If
        End If
        ShowStep(mintStep + 1)
    End Sub

    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        ' Finish is enabled only on step 3, so msngNew has already been worked out from the step 2
        ' entries.
        MainForm.SetCompensation(msngNew)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
