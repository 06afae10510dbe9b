' Loads stored speed, play rate, tick-mark and window-position settings into the form's controls.
' It then writes each user change back to My.Settings, saves at once and raises
' PanomorphSettingsChanged; moving the window only saves. The loading flag keeps every change
' handler quiet while Load fills the controls. The two speed track bars are inverted: the stored
' value is Maximum + Minimum - Value in both directions, so sliding right lowers the setting.
Option Strict Off
Option Explicit On

Namespace PT.LorriLia
Public Class PanomorphToolbox

    Friend Event PanomorphSettingsChanged()

    ''' <summary>
    ''' Stays True until Load finishes; if Load throws before its last step, it never clears and no
    ''' handler saves.
    ''' </summary>
    Private mbolLoading As Boolean = True

    Private Sub PanomorphToolbox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            'Set up data before we set location...currently it doesn't help much though since
            'controls aren't visible.  This is fixable, but not important now
            Try
                ' With Minimum 1 and Maximum 10, a stored step of 3 gives Value 8. A stored value
                ' outside the bar's range throws when assigned, so the catch uses the setting's
                ' default instead.
                trkCameraSpeed.Value = trkCameraSpeed.Maximum + trkCameraSpeed.Minimum - My.Settings.CameraSpeedStep
            Catch ex As System.Exception
                trkCameraSpeed.Value = trkCameraSpeed.Maximum + trkCameraSpeed.Minimum - My.Settings.Properties("CameraSpeedStep").DefaultValue
            End Try

            Try
                trkPanTiltSpeed.Value = trkPanTiltSpeed.Maximum + trkPanTiltSpeed.Minimum - My.Settings.AccelDivisor
            Catch ex As System.Exception
                trkPanTiltSpeed.Value = trkPanTiltSpeed.Maximum + trkPanTiltSpeed.Minimum - My.Settings.Properties("AccelDivisor").DefaultValue
            End Try

            Try
                ' Play rate is not inverted: the bar value is the stored rate.
                trkPlaySpeed.Value = My.Settings.PlayRate
            Catch ex As System.Exception
                trkPlaySpeed.Value = My.Settings.Properties("PlayRate").DefaultValue
            End Try

            chkShowTickMarks.Checked = My.Settings.ShowTickMarks
            'Set the form position
            If My.Settings.LastPanomorphLocation.IsEmpty Then
                ' Point.IsEmpty is true at (0, 0), which is treated as never saved. The window's
                ' top-left then goes to the middle of the primary working area, e.g. (960, 540)
                ' for 1920 by 1080, with the Double halves converted to Integer.
                Me.Location = New Point(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 2, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2)
            Else
                Me.Location = My.Settings.LastPanomorphLocation
            End If
            mbolLoading = False
        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub trkCameraSpeed_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkCameraSpeed.ValueChanged
        Try
            If mbolLoading Then Return
            ' Same inversion as Load, so a value read in and written back is unchanged.
            My.Settings.CameraSpeedStep = trkCameraSpeed.Maximum + trkCameraSpeed.Minimum - trkCameraSpeed.Value
            My.Settings.Save()
            ' Saved before raising, so listeners that read My.Settings see the new value.
            RaiseEvent PanomorphSettingsChanged()
        Catch ex As System.Exception

        End Try

    End Sub

    Private Sub trkPanTiltSpeed_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkPanTiltSpeed.ValueChanged
        Try
            If mbolLoading Then Return
            My.Settings.AccelDivisor = trkPanTiltSpeed.Maximum + trkPanTiltSpeed.Minimum - trkPanTiltSpeed.Value
            My.Settings.Save()
            RaiseEvent PanomorphSettingsChanged()
        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub trkPlaySpeed_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkPlaySpeed.ValueChanged
        Try
            If mbolLoading Then Return
            ' Stored as the bar value directly, matching how Load reads it.
            My.Settings.PlayRate = trkPlaySpeed.Value
            My.Settings.Save()
            RaiseEvent PanomorphSettingsChanged()
        Catch ex As System.Exception

        End Try

    End Sub


    Private Sub chkShowTickMarks_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowTickMarks.CheckedChanged
        Try
            If mbolLoading Then Return
            My.Settings.ShowTickMarks = chkShowTickMarks.Checked
            My.Settings.Save()
            ' Raised after each change, so listeners re-read all settings rather than just the one
            ' changed.
            RaiseEvent PanomorphSettingsChanged()
        Catch ex As System.Exception

        End Try

    End Sub

    Private Sub PanomorphToolbox_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        Try
            If mbolLoading Then Return
            ' Saved on every move once loading is done, but no settings event is raised.
            My.Settings.LastPanomorphLocation = Me.Location
            My.Settings.Save()
        Catch ex As System.Exception

        End Try
    End Sub

End Class
End Namespace
