' Warns the user before an export and lets them confirm, cancel, or open a compliance report. The
' caller sets PartialMode, InvalidFraction and ComplianceReportPath before showing the form,
' because the Load handler reads them once to pick and build one of two messages: a partial-export
' warning or a legacy-format warning. Export and Cancel close the form with OK or Cancel as the
' dialog result, while the report button leaves the form open.
Imports C1.Win.C1List
Imports System.IO

Namespace PT.NASSCO
Public Class ExportWarning
    Public Property ComplianceReportPath As String
    Public Property PartialMode As Boolean
    ''' <summary>
    ''' Inserted verbatim between "A fraction " and "of"; with the empty default the text reads "A
    ''' fraction of the source inspections...".
    ''' </summary>
    Public Property InvalidFraction As String = ""

    Private Sub cmdExport_Click(sender As System.Object, e As System.EventArgs) Handles cmdExport.Click
        ' The caller reads OK from ShowDialog as permission to go ahead with the export.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdReport_Click(sender As System.Object, e As System.EventArgs) Handles cmdReport.Click
        ' Nothing happens when the path is unset or the file is missing; a failure to launch the
        ' file's associated program is ignored and the dialog stays open.
        If File.Exists(ComplianceReportPath) Then
            Try
                Process.Start(ComplianceReportPath)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ExportWarning_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Both branches set the body label and the title, so the form shows exactly one of the two
        ' warnings.
        If PartialMode = True Then
            Dim message As String
            message = "A fraction " & InvalidFraction & "of the source inspections are either structurally or procedurally invalid. "
            message += "The invalid inspections that cannot be exported create tension between two reasonable assertions:"
            message &= vbCrLf & "     • Invalid inspections should not interfere with the exchange of complete and valid inpsections."
            message &= vbCrLf & "     • Inspection projects that include a specific set of assets should be delivered as a complete group."
            message &= vbCrLf & vbCrLf
            message &= "We offer the option of partial exporting in the interest of flexibility, "
            message &= "and this warning about project completeness as a measure of caution."

            lblExportWarning.Text = message
            lblTitle.Text = "Partial Export Warning"
        Else
            Dim message As String
            message = "NASSCO does not support or recommend exporting to legacy formats. "
            message &= "Procedural requirements have changed substantially. "
            message &= "In many cases, inspection data will have exclusive characteristics that are necessary for compliance with the current (6.0) version but are "
            message &= "simultaneously considered invalid in previous versions. "
            message &= "Our software must adhere to the latest procedures for certification purposes, which makes exporting to legacy exchange databases challenging. "
            message &= vbCrLf & vbCrLf
            message &= "We attempt to support legacy exporting as a service to those that adopted and implemented PACP, LACP or MACP before the standard changed. "
            ' Doubled quotes inside the literal put quotation marks around downgraded in the shown
            ' text.
            message &= "Values can occasionally be " & """downgraded"" " & "from version 6.0 to legacy equivalents. "
            message &= "While we can target and produce older exchange database structures, we cannot ensure that the inspection data will fully conform to all legacy procedures. "
            message &= "The exported data is considered incomplete: it may need additional modification to become fully compliant with legacy standards."

            lblExportWarning.Text = message
            lblTitle.Text = "Legacy Export Warning"
        End If
    End Sub
End Class
End Namespace
