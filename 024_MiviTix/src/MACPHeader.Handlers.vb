' Raises the control's mouse and key events again as VB-style events with integer button and
' modifier codes, keeps measurement and count fields to numeric keystrokes, and reads a position
' from the GPS receiver. The receiver's SentenceReceived handler checks each GGA sentence and
' stores latitude, longitude and elevation in mdblGPSFix. The Get GPS button clears that array,
' then polls it for up to five seconds. Both sides reach the array only under mobjGPSLock. A new
' fix is written into the Y, X and Z fields through SearchControls.
Imports System.ComponentModel

Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    ''' <summary>Latitude, longitude (decimal degrees) and elevation (metres) of the last GGA sentence with a fix.</summary>
    Private mdblGPSFix() As Double
    ''' <summary>
    ''' Guards every read and write of mdblGPSFix, which the sentence handler writes and the Get GPS
    ''' polling loop reads.
    ''' </summary>
    Private ReadOnly mobjGPSLock As New Object

#Region "VB events of the control"

    ''' <summary>
    ''' Modifier bits: Shift 1, Ctrl 2, Alt 4, combined with Or, so Ctrl+Shift gives 3.
    ''' </summary>
    Private Shared Function VBShift() As Integer
        Dim keys As Keys = Control.ModifierKeys
        Return If((keys And Keys.Shift) = Keys.Shift, 1, 0) Or If((keys And Keys.Control) = Keys.Control, 2, 0) Or If((keys And Keys.Alt) = Keys.Alt, 4, 0)
    End Function

    ''' <summary>
    ''' Button bits: left 1, right 2, middle 4, combined the same way.
    ''' </summary>
    Private Shared Function VBButton(ByVal button As MouseButtons) As Integer
        Return If((button And MouseButtons.Left) = MouseButtons.Left, 1, 0) Or If((button And MouseButtons.Right) = MouseButtons.Right, 2, 0) Or If((button And MouseButtons.Middle) = MouseButtons.Middle, 4, 0)
    End Function

    ''' <summary>A press on the control, its tabs or its labels, with the point on the control.</summary>
    Private Sub MACPHeader_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        ' Maps the point from the sender's coordinates through the screen into this control's
        ' client area, so the reported X and Y are relative to the header whichever control raised
        ' the event.
        Dim pt As Point = PointToClient(DirectCast(sender, Control).PointToScreen(e.Location))
        RaiseEvent MouseDownVB(VBButton(e.Button), VBShift(), pt.X, pt.Y)
    End Sub

    Private Sub MACPHeader_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        Dim pt As Point = PointToClient(DirectCast(sender, Control).PointToScreen(e.Location))
        RaiseEvent MouseUpVB(VBButton(e.Button), VBShift(), pt.X, pt.Y)
    End Sub

    Private Sub MACPHeader_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' The key code carries no modifier bits; VBShift reports those separately.
        RaiseEvent KeyDownVB(CInt(e.KeyCode), VBShift())
    End Sub

    Private Sub MACPHeader_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        RaiseEvent KeyPressVB(AscW(e.KeyChar))
    End Sub

#End Region

#Region "Number fields"

    ''' <summary>Measurements take digits, a sign and a decimal point; Enter moves on, as in the other fields.</summary>
    Private Sub Decimal_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtRimToGrade.KeyPress, txtRimToInvert.KeyPress, txtGradeToInvert.KeyPress,
        txtFrameBearingSurfaceWidth.KeyPress, txtFrameBearingSurfaceDepth.KeyPress, txtCoverSize.KeyPress, txtCoverSizeWidth.KeyPress,
        txtCoverBearingSurfaceDiameter.KeyPress, txtCoverBearingSurfaceDiameterWidth.KeyPress, txtFrameClearOpeningDiameter.KeyPress, txtFrameOffsetDistance.KeyPress,
        txtFrameDepth.KeyPress, txtRingAdjustmentHeight.KeyPress, txtConeDepth.KeyPress, txtWallWidth.KeyPress, txtWallDiameter.KeyPress, txtWallDepth.KeyPress,
        txtChimneyDepth.KeyPress, txtChimneyClearOpeningDiameter.KeyPress, txtPressureValue.KeyPress
        ' The minus sign and decimal point pass at any position and any number of times; their
        ' placement is not checked here.
        NumberKeyPress(sender, e, "-.")
    End Sub

    ''' <summary>Counts and years take digits only.</summary>
    Private Sub Whole_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtHoleNumber.KeyPress, txtStepNumber.KeyPress, txtYearBuilt.KeyPress, txtYearRehabilitated.KeyPress
        NumberKeyPress(sender, e, "")
    End Sub

    Private Sub NumberKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs, ByVal strAlsoAllowed As String)
        Try
            Select Case e.KeyChar
                ' An empty case leaves Handled False, so digits, backspace and Ctrl+V reach the
                ' box; text pasted this way is not filtered.
                Case "0"c To "9"c, ChrW(8), ChrW(22) '0-9, backspace, ctrl-v
                Case ChrW(13) 'enter key
                    ' Moves forward through tab stops, including nested controls and wrapping at
                    ' the end; Handled then stops the Enter character reaching the box.
                    DirectCast(sender, Control).Parent.SelectNextControl(Me.ActiveControl, True, True, True, True)
                    e.Handled = True
                Case Else
                    ' Blocks any other character not in strAlsoAllowed; with "" IndexOf is always
                    ' -1, so everything else is refused.
                    e.Handled = strAlsoAllowed.IndexOf(e.KeyChar) < 0
            End Select
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "GPS buttons"

    ''' <summary>Opens 022's GPSConfigure on this control's receiver; the coordinates shown then follow the units chosen.</summary>
    Private Sub tspbConfigureGPS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tspbConfigureGPS.Click
        Try
            If ctlPTGPS Is Nothing Then Exit Sub
            Using dlg As New GPSConfigure()
                dlg.gobjPTGPS = ctlPTGPS
                dlg.ShowDialog(Me)
                ' Detaches the receiver from the dialog before Using disposes it.
                dlg.gobjPTGPS = Nothing
            End Using
            For Each txt As TextBoxExtraInfo In New TextBoxExtraInfo() {txtGPSX, txtGPSY, txtGPSZ}
                ' Runs each coordinate field through DecimalNumber_Validating as if it had lost
                ' focus; the CancelEventArgs result is ignored.
                DecimalNumber_Validating(txt, New CancelEventArgs)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the receiver's next fix (opening its port for the time of the reading when it is closed)
    ''' and puts it into the GPS X (longitude), Y (latitude) and Z (elevation) fields.
    ''' </summary>
    Private Sub tspbGetGPS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tspbGetGPS.Click
        Dim bolOpened As Boolean = False
        Try
            If ctlPTGPS Is Nothing Then Exit Sub
            SyncLock mobjGPSLock
                ' Cleared first so a fix left from an earlier reading is not taken as the new one.
                mdblGPSFix = Nothing
            End SyncLock
            If Not ctlPTGPS.IsOpen Then
                If Not ctlPTGPS.COMPortOpen(ctlPTGPS.COMPortName) Then
                    MessageBox.Show("The GPS port " & ctlPTGPS.COMPortName & " could not be opened.", "Get GPS", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Records that this method opened the port, so only then is it closed, after the
                ' loop or in Finally on an exception.
                bolOpened = True
            End If
            Dim dblFix() As Double = Nothing
            ' Gives the receiver up to five seconds to deliver a GGA sentence with a fix.
            Dim dtEnd As Date = Now.AddSeconds(5)
            Do
                SyncLock mobjGPSLock
                    dblFix = mdblGPSFix
                End SyncLock
                If dblFix IsNot Nothing OrElse Now > dtEnd Then Exit Do
                ' DoEvents keeps the window responsive while waiting; with 50 ms sleeps the loop
                ' polls roughly 100 times before giving up.
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            If bolOpened Then
                ctlPTGPS.COMPortClose()
                ' Reset so the Finally block does not close the port a second time.
                bolOpened = False
            End If
            If dblFix Is Nothing Then
                MessageBox.Show("No position came from the GPS receiver.", "Get GPS", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Index 0 is latitude and goes to the Y field, index 1 is longitude for X, and index 2
            ' is elevation for Z; numbers are formatted in the current culture.
            SearchControls(New SearchControlDelegate(AddressOf SetNewData), , {txtGPSY.Tag, dblFix(0).ToString()})
            SearchControls(New SearchControlDelegate(AddressOf SetNewData), , {txtGPSX.Tag, dblFix(1).ToString()})
            SearchControls(New SearchControlDelegate(AddressOf SetNewData), , {txtGPSZ.Tag, dblFix(2).ToString()})
        Catch ex As Exception
        Finally
            If bolOpened Then ctlPTGPS.COMPortClose()
        End Try
    End Sub

    ''' <summary>Keeps the position of each GGA sentence that has a good checksum and a fix.</summary>
    Private Sub ctlPTGPS_SentenceReceived(ByVal strCommData As String) Handles ctlPTGPS.SentenceReceived
        Try
            ' The checksum covers the characters between "$" and "*"; their XOR is compared to the
            ' two hex digits after the star. For example, a body "AB" gives &H41 Xor &H42 = 3,
            ' which must match "03". Sentences without a star skip the check.
            Dim strBody As String = strCommData.Trim().TrimStart("$"c)
            Dim intStar As Integer = strBody.LastIndexOf("*"c)
            If intStar >= 0 Then
                Dim intSum As Integer = 0
                For Each c As Char In strBody.Substring(0, intStar)
                    intSum = intSum Xor AscW(c)
                Next
                If Not String.Equals(intSum.ToString("X2"), strBody.Substring(intStar + 1), StringComparison.OrdinalIgnoreCase) Then Exit Sub
                strBody = strBody.Substring(0, intStar)
            End If
            ' xxGGA,time,lat,N/S,lon,E/W,quality,satellites,hdop,altitude,M,...
            Dim strFields() As String = strBody.Split(","c)
            ' Ten fields are needed because altitude is index 9. EndsWith accepts any talker
            ' prefix. The quality in field 6 must be above 0; a blank quality gives Val 0 and is
            ' rejected.
            If strFields.Length < 10 OrElse Not strFields(0).EndsWith("GGA") OrElse Val(strFields(6)) <= 0 Then Exit Sub
            ' Hemisphere "S" makes latitude negative and "W" makes longitude negative.
            Dim dblFix() As Double = {NmeaDegrees(strFields(2), strFields(3) = "S"), NmeaDegrees(strFields(4), strFields(5) = "W"), Val(strFields(9))}
            SyncLock mobjGPSLock
                mdblGPSFix = dblFix
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>"ddmm.mmmm" (or "dddmm.mmmm") as signed decimal degrees.</summary>
    Private Shared Function NmeaDegrees(ByVal strValue As String, ByVal bolNegative As Boolean) As Double
        ' Splits ddmm.mmmm into degrees and minutes: "4807.038" gives 48 + 7.038/60 ≈ 48.1173. An
        ' empty or non-numeric string gives 0.
        Dim dblValue As Double = Val(strValue)
        Dim dblDegrees As Double = Math.Floor(dblValue / 100)
        dblDegrees += (dblValue - dblDegrees * 100) / 60
        Return If(bolNegative, -dblDegrees, dblDegrees)
    End Function

#End Region

End Class
