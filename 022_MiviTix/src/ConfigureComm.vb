' Lets the user view, change and save serial-port settings (baud rate, data bits, flow control,
' parity and stop bits) kept in My.Settings. On load, the flow-control, parity and stop-bit lists
' are filled with raw SerialPort enum values, and the saved values are then selected. The Format
' handlers change only the displayed text, so SelectedItem still returns the enum itself and OK
' can cast it straight back. OK writes the selections to the settings and persists them, Default
' only resets the selections, and Cancel closes the dialog without writing anything.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Reflection
Imports System.IO.Ports

Public Class ConfigureComm

    Private Sub ConfigureComm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' The lists must be filled before the saved values are selected below, or those
            ' selections would find no matching item.
            For Each h As Handshake In [Enum].GetValues(GetType(Handshake))
                cboFlowControl.Items.Add(h)
            Next
            For Each p As Parity In [Enum].GetValues(GetType(Parity))
                cboParity.Items.Add(p)
            Next
            For Each s As StopBits In [Enum].GetValues(GetType(StopBits))
                cboStopBits.Items.Add(s)
            Next

            ' Baud rate and data bits are selected by their string form, so they match string
            ' items rather than integers.
            cboBaudRate.SelectedItem = My.Settings.COMPortBaud.ToString
            cboDataBits.SelectedItem = My.Settings.COMPortDataBits.ToString
            cboFlowControl.SelectedItem = My.Settings.COMPortHandshake
            cboParity.SelectedItem = My.Settings.COMPortParity
            cboStopBits.SelectedItem = My.Settings.COMPortStopBits
        Catch ex As Exception
            MessageBox.Show("Loading current settings failed." + ControlChars.NewLine + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub cboFlowControl_Format(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListControlConvertEventArgs) Handles cboFlowControl.Format
        Try
            ' A value with no case here leaves e.Value unchanged, so the list shows the default
            ' text for that item.
            Select Case CType(e.ListItem, Handshake)
                Case Handshake.None
                    e.Value = "None"
                Case Handshake.RequestToSend
                    e.Value = "Hardware"
                Case Handshake.RequestToSendXOnXOff
                    e.Value = "Hardware/Software"
                Case Handshake.XOnXOff
                    e.Value = "Software"
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cboParity_Format(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListControlConvertEventArgs) Handles cboParity.Format
        Try
            ' Parity values are labelled through their DescriptionAttribute, or through their enum
            ' name when none is present.
            e.Value = GetEnumDescription(CType(e.ListItem, Parity))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cboStopBits_Format(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListControlConvertEventArgs) Handles cboStopBits.Format
        Try
            Select Case CType(e.ListItem, StopBits)
                Case StopBits.None
                    e.Value = "None"
                Case StopBits.One
                    e.Value = "1"
                Case StopBits.OnePointFive
                    e.Value = "1.5"
                Case StopBits.Two
                    e.Value = "2"
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' If no item is selected, Parse fails; the error is shown and DialogResult stays
            ' unset, so the dialog remains open.
            My.Settings.COMPortBaud = Int32.Parse(cboBaudRate.SelectedItem)
            My.Settings.COMPortDataBits = Int32.Parse(cboDataBits.SelectedItem)
            My.Settings.COMPortHandshake = CType(cboFlowControl.SelectedItem, Handshake)
            My.Settings.COMPortParity = CType(cboParity.SelectedItem, Parity)
            My.Settings.COMPortStopBits = CType(cboStopBits.SelectedItem, StopBits)
            ' Save runs only after all five assignments have succeeded, and DialogResult is set
            ' last so that any failure keeps the dialog open.
            My.Settings.Save()
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageBox.Show("Saving settings failed." + ControlChars.NewLine + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Private Function GetEnumDescription(ByVal en As [Enum]) As String

        Dim enumType As Type = en.GetType()
        ' The enum name, such as "Even", is looked up as a member so that attributes declared on
        ' that field can be read.
        Dim memInfo() As MemberInfo = enumType.GetMember(en.ToString())

        If ((memInfo IsNot Nothing) AndAlso (memInfo.Length > 0)) Then
            Dim attrs() As Object = memInfo(0).GetCustomAttributes(GetType(DescriptionAttribute), False)
            If ((attrs IsNot Nothing) AndAlso (attrs.Length > 0)) Then
                Return CType(attrs(0), DescriptionAttribute).Description
            End If
        End If

        ' Falls back to the enum's name when the member is not found or carries no
        ' DescriptionAttribute.
        Return en.ToString()

    End Function

    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        Try
            ' Only the on-screen selections change; the new values are saved only when OK is
            ' pressed afterwards.
            cboBaudRate.SelectedItem = "4800"
            cboDataBits.SelectedItem = "8"
            cboFlowControl.SelectedItem = Handshake.None
            cboParity.SelectedItem = Parity.None
            cboStopBits.SelectedItem = StopBits.One
        Catch ex As Exception
            MessageBox.Show("Loading default settings failed." + ControlChars.NewLine + ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
