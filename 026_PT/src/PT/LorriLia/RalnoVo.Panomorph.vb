' Manages the panomorph part of the RalnoVo form. It switches among the panomorph picture, the
' video and the zoom view in response to the toggle bar. A BackgroundWorker builds the panomorph
' bitmap in DoWork, and RunWorkerCompleted hands it to mobjPanomorph, which keeps it or rejects
' it. The settings window is created on demand and its field is cleared when it closes, and
' settings changes are copied onto the live panomorph object. Each handler with a Try block
' swallows exceptions, so a failure simply ends that handler.
Imports OleDb
Imports System.Xml.Serialization
Imports System.Drawing.Printing
Imports PT.Media
Imports PT.MailAndSms
Imports Microsoft.VisualBasic.Compatibility


Namespace PT.LorriLia
Partial Public Class RalnoVo
    Inherits System.Windows.Forms.Form

    Private Delegate Sub LoadingImageToggleDelegate(ByVal show As Boolean)
    Private Delegate Sub Measurement3DDelegate(ByVal Value As Double)
    Private Delegate Sub WindowsSquashedDelegate(ByVal Title As String)
    Private Delegate Sub UpdateLocationDelegate()

    Private Enum InspectionType As Integer
        None = 0
        Manhole = 1
        Mainline = 2
    End Enum

#Region "Toggle Bar"

    ''' <summary>
    ''' Each case records which view was on screen before hiding the others, so position is synced
    ''' only when coming from the other mode. Leaving the video navigates to the current location,
    ''' and leaving a panomorph view moves the video to the matching frame.
    ''' </summary>
    Private Sub tsbPanomorph_Click(ByVal choice As Integer) Handles toggPanomorph.OptionSelected
        Try
            Select Case choice
                'Panomorph option
                Case 1
                    Dim ShowingVideo As Boolean = Me.picPanomorphVideo.Visible
                    'Set the correct controls in display
                    Me.picPanomorphZoom.Visible = False
                    Me.picPanomorphVideo.Visible = False
                    Me.picPanomorph.Visible = True

                    ' The loading picture returns, on top, only while a load is flagged as in
                    ' progress.
                    If Me.mbolLoadingShow = True Then
                        Me.picPanomorphLoading.Visible = True
                        Me.picPanomorphLoading.BringToFront()
                    Else
                        Me.picPanomorphLoading.Visible = False
                    End If

                    If Not mobjPlayback Is Nothing Then
                        'Pause the playback, but no other action since
                        'the play buttons not unfolded panomorph
                        mobjPlayback.Pause()
                    End If

                    Me.ResizeLockedPanomorph()

                    If ShowingVideo Then
                        Me.NavigateToLocation()
                    End If

                    'Video option
                Case 2
                    Dim ShowingPanomorph As Boolean = Me.picPanomorph.Visible Or Me.picPanomorphZoom.Visible
                    'Set the correct controls in display
                    Me.picPanomorphZoom.Visible = False
                    Me.picPanomorphLoading.Visible = False
                    Me.picPanomorph.Visible = False
                    Me.picPanomorphVideo.Visible = True

                    ' Any panomorph play is cancelled before the video takes over.
                    If Not mobjPanomorph Is Nothing Then
                        mobjPanomorph.CancelPlay()
                    End If
                    If ShowingPanomorph Then
                        Me.NavigateToFrame()
                    End If

                Case 3
                    Dim ShowingVideo As Boolean = Me.picPanomorphVideo.Visible

                    'Set the correct controls in display
                    Me.picPanomorphVideo.Visible = False
                    Me.picPanomorphLoading.Visible = False
                    Me.picPanomorph.Visible = False
                    Me.picPanomorphZoom.Visible = True

                    If Not mobjPlayback Is Nothing Then
                        'Pause the playback, but no other action since
                        'the play buttons not unfolded panomorph
                        mobjPlayback.Pause()
                    End If

                    If Not mobjPanomorph Is Nothing Then
                        mobjPanomorph.CancelPlay()
                    End If

                    ' The zoom view gets the same resize and location sync as case 1, but only
                    ' when arriving from the video.
                    If ShowingVideo Then
                        Me.ResizeLockedPanomorph()
                        Me.NavigateToLocation()
                    End If

                    ' Choosing the zoom view also selects option 3 on tabData, when tabData is
                    ' enabled.
                    If tabData.Enabled Then tabData.SelectOption(3)
            End Select

        Catch ex As Exception

        End Try

    End Sub

#End Region

    Private Sub wrkLoadPanomorphImage_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles wrkLoadPanomorphImage.DoWork
        Try
            e.Result = Nothing
            ' Result stays Nothing when the argument is missing or not a string, or when the
            ' bitmap constructor throws. The completion handler treats that as a failed load.
            If e.Argument Is Nothing Then Exit Sub
            If Not TypeOf e.Argument Is String Then Exit Sub

            e.Result = New Media.PanomorphBitmap(e.Argument.ToString(), System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub wrkLoadPanomorphImage_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles wrkLoadPanomorphImage.RunWorkerCompleted
        Try
            ' A failed or unexpected result unloads the current pipe, so no earlier image stays in
            ' use.
            If e.Result Is Nothing Then
                If Not mobjPanomorph Is Nothing Then mobjPanomorph.UnloadPipe()
                Exit Sub
            End If

            If Not TypeOf e.Result Is Media.PanomorphBitmap Then
                If Not mobjPanomorph Is Nothing Then mobjPanomorph.UnloadPipe()
                Exit Sub
            End If

            ' With no panomorph object to take the new bitmap, nothing would own it, so it is
            ' disposed here.
            If mobjPanomorph Is Nothing Then
                DirectCast(e.Result, Media.PanomorphBitmap).Dispose()
                Exit Sub
            End If

            ' From here mobjPanomorph holds the bitmap. If LoadPipe rejects it, the label shows an
            ' invalid-APF message with the header's MPEG path, the second tabData option is hidden
            ' and the incident page is disabled.
            mobjPanomorph.PipeImage = DirectCast(e.Result, Media.PanomorphBitmap)
            If Not mobjPanomorph.LoadPipe() Then
                Me.lblPanoramo1.Text = "Invalid APF" & vbNewLine & Me.ctlHeaderInfo.MPEGPath
                Me.tabData.Option2Visible = False
                Me.tpgIncident.Enabled = False
            End If


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Applies the saved tick-mark setting to the large unfolded view when the unfolded-view window
    ''' reports a change; either object may be absent.
    ''' </summary>
    Private Sub mfrmUnfoldedView_TicksMarksChanged() Handles mfrmUnfoldedView.TicksMarksChanged
        Try
            If Not mobjPanomorph Is Nothing Then
                If Not mobjPanomorph.LargeUnfoldedView Is Nothing Then
                    mobjPanomorph.LargeUnfoldedView.ShowTickMarks = My.Settings.ShowTickMarks
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuToolsPanomorphSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsPanomorphSettings.Click
        Try
            ' One settings window is reused while it stays open. The FormClosing handler below
            ' clears this field, so the next click creates a fresh window.
            If mfrmPanomorphSettings Is Nothing Then
                mfrmPanomorphSettings = New PanomorphToolbox()
            End If

            If Not mfrmPanomorphSettings Is Nothing Then
                mfrmPanomorphSettings.Show()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub mfrmPanomorphSettings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mfrmPanomorphSettings.FormClosing
        mfrmPanomorphSettings = Nothing
    End Sub

    ''' <summary>
    ''' Copies each saved panomorph setting onto the live object so the changes take effect at once.
    ''' </summary>
    Private Sub mfrmPanomorphSettings_PanomorphSettingsChanged() Handles mfrmPanomorphSettings.PanomorphSettingsChanged
        Try
            If Not mobjPanomorph Is Nothing Then
                mobjPanomorph.CameraSpeedStep = My.Settings.CameraSpeedStep
                mobjPanomorph.AccelDivisor = My.Settings.AccelDivisor
                mobjPanomorph.PlayRate = My.Settings.PlayRate
                If Not mobjPanomorph.LargeUnfoldedView Is Nothing Then
                    mobjPanomorph.LargeUnfoldedView.ShowTickMarks = My.Settings.ShowTickMarks
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
