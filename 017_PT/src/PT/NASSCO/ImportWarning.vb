' A dialog form whose report button opens the file at ComplianceReportPath, which the caller sets
' beforehand, and whose other two buttons close it with DialogResult OK or Cancel. StandardFontSet
' walks a control tree and assigns fonts by control type.
Imports System.IO

Namespace PT.NASSCO
Public Class ImportWarning
    Private _ComplianceReportPath As String
    Private Sub ImportWarning_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Public Property ComplianceReportPath As String
        Get
            Return _ComplianceReportPath
        End Get
        Set(ByVal value As String)
            _ComplianceReportPath = value
        End Set
    End Property

    ''' <summary>
    ''' Works recursively. A control with no children gets a font by its exact type name. A control
    ''' with children gets the semibold title font only if it is a GroupBox or C1DockingTab, and
    ''' then its children are handled the same way. Matching uses GetType.Name, so a class derived
    ''' from TextBox gets the default font.
    ''' </summary>
    Private Sub StandardFontSet(ByVal objContainer As Control)
        Dim objOptimalFont As New Font("Segoe UI", 11)
        Dim objComments As New Font("Trebuchet MS", 11)
        Dim objSemibold As New Font("Segoe UI Semibold", 11)
        Dim objCurrentControl As Control
        Dim sType As String
        For Each objCurrentControl In objContainer.Controls
            Try
                'font is not applied to LinkLabels
                If objCurrentControl.Controls.Count = 0 Then
                    sType = objCurrentControl.GetType.Name

                    Select Case sType
                        Case "LinkLabel"
                            Continue For
                        Case "TextBox"
                            objCurrentControl.Font = objComments
                        Case Else
                            objCurrentControl.Font = objOptimalFont
                    End Select

                    Continue For
                End If

                'Group Titles on GroupBox 
                Select Case objCurrentControl.GetType.Name
                    Case "GroupBox"
                        objCurrentControl.Font = objSemibold
                        StandardFontSet(objCurrentControl)
                        'TabbedControl Titles
                    Case "C1DockingTab"
                        objCurrentControl.Font = objSemibold
                        StandardFontSet(objCurrentControl)
                    Case Else
                        StandardFontSet(objCurrentControl)
                End Select
            Catch ex As Exception

            End Try
        Next
    End Sub

    Private Sub cmdReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReport.Click
        ' Nothing happens when the path is unset or the file does not exist. Process.Start opens
        ' the file with its associated application.
        If System.IO.File.Exists(ComplianceReportPath) Then
            Try
                Process.Start(ComplianceReportPath)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' DialogResult tells a ShowDialog caller which button closed the form.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdCorrect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCorrect.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
