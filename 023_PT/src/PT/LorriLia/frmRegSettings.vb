' Dialog that writes one named string value to a registry key under HKEY_LOCAL_MACHINE\SOFTWARE.
' On load it fills the location box with the company name and application title. The OK button
' stays disabled until a setting name is entered; OK then writes the value through SetRegValueM
' and closes the form. The read and write helpers build the key path the same way, and an empty
' location falls back to the default company and title path.
Imports TORVOTEC.LorriLia.General

Namespace PT.LorriLia
Public Class frmRegSettings

  Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
    Call SetRegValueM(txtSettingName.Text, txtSettingValue.Text)
    Me.Close()
  End Sub


  Private Sub frmRegSettings_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    txtLocation.Text = My.Application.Info.CompanyName & "\" & My.Application.Info.Title
    UIRefresh()
  End Sub

  ''' <summary>
  ''' Reads from the same key SetRegValueM writes and converts the value according to ReturnType. If
  ''' the conversion fails, DefaultValue is returned; for example, a stored "abc" read as Integer
  ''' makes CInt throw and gives back DefaultValue.
  ''' </summary>
  Private Function GetRegValueM(ByVal strValueName As String, Optional ByVal DefaultValue As Object = "", Optional ByVal ReturnType As ReturnTypes = General.ReturnTypes.String) As Object
    'Generic program to get a registry value
    'Retrieves a value given the a string containing the subkey and value to retrieve
    Dim strKey As String

    Try
      If txtLocation.Text = "" Then
        strKey = "SOFTWARE\" & My.Application.Info.CompanyName & "\" & My.Application.Info.Title
      Else
        strKey = "SOFTWARE\" & txtLocation.Text
      End If

      ' Open the key.
      Dim rKey As Microsoft.Win32.RegistryKey
      ' OpenSubKey returns Nothing for a missing key; the GetValue call below then throws, and its
      ' Catch returns DefaultValue.
      rKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey)

      Select Case ReturnType
        Case ReturnTypes.Boolean
          Try
            Return CBool(rKey.GetValue(strValueName, DefaultValue))
          Catch ex As Exception
            Return DefaultValue
          End Try

        Case ReturnTypes.Integer
          Try
            Return CInt(rKey.GetValue(strValueName, DefaultValue))
          Catch ex As Exception
            Return DefaultValue
          End Try

        Case ReturnTypes.Long
          Try
            Return CLng(rKey.GetValue(strValueName, DefaultValue))
          Catch ex As Exception
            Return DefaultValue
          End Try

        Case Else
          Try
            Return CStr(rKey.GetValue(strValueName, DefaultValue))
          Catch ex As Exception
            Return DefaultValue
          End Try

      End Select

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return DefaultValue

    Finally
      Call Trace.Flush()
    End Try

  End Function

  Private Sub SetRegValueM(ByVal strValueName As String, ByVal strValueData As String)
    Dim rKey As Microsoft.Win32.RegistryKey = Nothing

    Try
      Dim strKey As String

      If txtLocation.Text = "" Then
        strKey = "SOFTWARE\" & My.Application.Info.CompanyName & "\" & My.Application.Info.Title
      Else
        strKey = "SOFTWARE\" & txtLocation.Text
      End If

      ' The True argument opens the key for writing; if that is refused, for example for lack of
      ' rights under HKEY_LOCAL_MACHINE, the error is reported in the Catch.
      rKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey, True)

      ' Create registry key if it doesn't exist.
      If rKey Is Nothing Then
        rKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strKey)
      End If

      ' The value is always stored as a string; an empty name would target the key's default
      ' value, but UIRefresh keeps OK disabled in that case.
      rKey.SetValue(strValueName, strValueData)

    Catch ex As Exception
      MessageBox.Show("Error setting regisry value: " & ex.Message)
      Trace.WriteLine(ex.ToString)

    Finally
      ' Closing in Finally releases the key handle whether or not SetValue succeeded.
      If rKey IsNot Nothing Then rKey.Close()
      Call Trace.Flush()
    End Try
  End Sub

  Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
    Me.Close()
  End Sub

  Private Sub txtSettingName_TextChanged(sender As Object, e As System.EventArgs) Handles txtSettingName.TextChanged
    UIRefresh()
  End Sub

  Private Sub UIRefresh()
    ' Runs on load and on each text change of either box, so OK is enabled exactly when the name
    ' is non-empty.
    cmdOK.Enabled = txtSettingName.TextLength > 0
  End Sub

  Private Sub txtSettingValue_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSettingValue.TextChanged
    UIRefresh()
  End Sub
End Class
End Namespace
