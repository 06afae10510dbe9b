' Builds the template-driven "new" menus, seeds the shared template folder and lets the user pick
' the scanner program for the RalnoVo form. LoadMenus reads the per-template subkeys under the
' machine-wide Prefs registry key. For each template whose file exists, it adds six menu and
' toolbar items that carry the template path to the click handlers. TestandCopyTemplates copies
' bundled .src templates into the all-users "LorriLia Templates" folder as .ptm files, and only
' when they are absent. LocateMIRAVELScanner stores the chosen executable both in user settings
' and in a machine-level XML config. Outer errors are shown in message boxes instead of
' propagating.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security
Imports System.Security.Permissions
Imports System.Reflection
Imports PT.PTMACPHeader
Imports PT.PTMACPHeader.MACPLib
Imports PT.PTMACPHeader.MACPFiller
Imports PT.PriroDorModule
Imports PT.BELSALIOEDGE
Imports PT.PTPanoramoModule
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports OleDb
Imports Microsoft.Win32

Namespace PT.LorriLia
Partial Public Class RalnoVo
  Inherits System.Windows.Forms.Form

#Region "Initialization Functions & Voids"

  ''' <summary>
  ''' All six dropdowns are cleared first, so calling this again rebuilds the lists instead of
  ''' appending duplicates.
  ''' </summary>
  Public Sub LoadMenus()
    Dim SoftwareVariables As Microsoft.Win32.RegistryKey = Nothing
    Try
      mnuFileMainlineNew.DropDownItems.Clear()
      mnuFileMainlineNewIPF.DropDownItems.Clear()
      tsbNewMainline.DropDownItems.Clear()

      mnuFileManholeNew.DropDownItems.Clear()
      mnuFileManholeNewIPF.DropDownItems.Clear()
      tsbNewManhole.DropDownItems.Clear()
      Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Getting Templates " & Now.ToString & vbCrLf, False)

      SoftwareVariables = Registry.LocalMachine
      Try
        ' The key is opened read-only; OpenSubKey returns Nothing when the key is absent, which,
        ' like an exception here, skips the whole loop.
        SoftwareVariables = SoftwareVariables.OpenSubKey("SOFTWARE\Northwind Systems\LorriLia Scan\Prefs")
      Catch ex As Exception
        SoftwareVariables = Nothing
      End Try
      If SoftwareVariables IsNot Nothing Then
        Dim VNm As String
        For Each VNm In SoftwareVariables.GetSubKeyNames
          ' Subkey names are compared upper-cased, so "MPEG Software" in any casing is never
          ' offered as a template.
          Select Case VNm.ToUpper
            Case "MPEG SOFTWARE"
              Continue For
          End Select
          ' GetValue falls back to "" when TemplateLocation is missing, and File.Exists("") is
          ' False, so subkeys without a usable template file add no items.
          If File.Exists(Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString) Then
            ' Under a DigiSewer licence, a template is listed only if its PACP variable reads
            ' "true" in any casing, matched against Boolean.TrueString upper-cased.
            If My.Settings.LicensedProduct = My.Settings.Products.DigiSewer AndAlso VariableData.GetVariable(Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString, "PACP").ToUpper <> Boolean.TrueString.ToUpper Then
              Continue For
            End If
            Dim temp As PT.LorriLia.PTToolstripMenuItem
            ' Doubling "&" keeps it literal in the menu text instead of marking a mnemonic, so a
            ' subkey "A&B" displays as "A&B" rather than "AB" with an underlined B.
            temp = New PTToolstripMenuItem(VNm.Replace("&", "&&"), Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString, AddressOf MainlineCustomerMenu_Click)
            mnuFileMainlineNew.DropDownItems.Add(temp)
            temp = Nothing

            ' The IPF submenu item differs only in its handler; the template path passed is the
            ' same.
            temp = New PTToolstripMenuItem(VNm.Replace("&", "&&"), Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString, AddressOf MainlineCustomerMenufromIPF_Click)
            mnuFileMainlineNewIPF.DropDownItems.Add(temp)
            temp = Nothing

            ' The toolbar dropdown reuses the same handler as the File menu item, so both entries
            ' behave identically.
            temp = New PTToolstripMenuItem(VNm.Replace("&", "&&"), Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString, AddressOf MainlineCustomerMenu_Click)
            tsbNewMainline.DropDownItems.Add(temp)
            temp = Nothing

            '=================
            temp = New PTToolstripMenuItem(VNm.Replace("&", "&&"), Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString, AddressOf ManholeCustomerMenu_Click)
            mnuFileManholeNew.DropDownItems.Add(temp)
            temp = Nothing

            temp = New PTToolstripMenuItem(VNm.Replace("&", "&&"), Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString, AddressOf ManholeCustomerMenufromIPF_Click)
            mnuFileManholeNewIPF.DropDownItems.Add(temp)
            temp = Nothing

            temp = New PTToolstripMenuItem(VNm.Replace("&", "&&"), Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString, AddressOf ManholeCustomerMenu_Click)
            tsbNewManhole.DropDownItems.Add(temp)
            temp = Nothing
            ' Called once per template that passed the checks above, after its menu items exist.
            CreatePanoramoFrameField(Microsoft.Win32.Registry.GetValue(SoftwareVariables.Name & "\" & VNm, "TemplateLocation", "").ToString)
          End If
        Next
      End If

    Catch ex As Exception
      MessageBox.Show("Error in [" & System.Reflection.MethodBase.GetCurrentMethod().Name & "]:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
    Finally
      Log.LogEvent(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LogEvents.log"), "Getting Templates complete " & Now.ToString & vbCrLf, False)
      ' Only the opened subkey is closed; the shared LocalMachine root is left open.
      If SoftwareVariables IsNot Nothing AndAlso SoftwareVariables IsNot Registry.LocalMachine Then SoftwareVariables.Close()
      SoftwareVariables = Nothing
    End Try


  End Sub

  ''' <summary>
  ''' Each template is handled independently: a copy happens only when the destination .ptm is
  ''' missing and the .src source exists, so existing templates are never replaced. An exception in
  ''' the first copy skips the second.
  ''' </summary>
  Public Sub TestandCopyTemplates()

    Try
      If Not File.Exists(Path.Combine(Path.Combine(GetAllUsersFolder(), "LorriLia Templates"), "NASSCOv6.ptm")) AndAlso File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Northwind Systems\NASSCOv6.src")) Then
        ' File.Copy does not create folders, so the target directory must exist first.
        If Not Directory.Exists(Path.Combine(GetAllUsersFolder(), "LorriLia Templates")) Then
          'Create it
          Directory.CreateDirectory(Path.Combine(GetAllUsersFolder(), "LorriLia Templates"))
        End If
        ' Overwrite is False, so a file appearing at the destination in the meantime makes the
        ' copy throw rather than be replaced.
        File.Copy(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Northwind Systems\NASSCOv6.src"), Path.Combine(Path.Combine(GetAllUsersFolder(), "LorriLia Templates"), "NASSCOv6.ptm"), False)
        Try
          Dim TemplateFile As String = Path.Combine(Path.Combine(GetAllUsersFolder(), "LorriLia Templates"), "NASSCOv6.ptm")
          ' The copy keeps the source's attributes; the ReadOnly bit is cleared so the template
          ' can be edited, and any failure here is ignored.
          File.SetAttributes(TemplateFile, File.GetAttributes(TemplateFile) And Not FileAttributes.ReadOnly)
        Catch ex As Exception

        End Try
      End If
      If Not File.Exists(Path.Combine(Path.Combine(GetAllUsersFolder(), "LorriLia Templates"), "PT Basic.ptm")) AndAlso File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Northwind Systems\PT Basic.src")) Then
        If Not Directory.Exists(Path.Combine(GetAllUsersFolder(), "LorriLia Templates")) Then
          'Create it
          Directory.CreateDirectory(Path.Combine(GetAllUsersFolder(), "LorriLia Templates"))
        End If
        File.Copy(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Northwind Systems\PT Basic.src"), Path.Combine(Path.Combine(GetAllUsersFolder(), "LorriLia Templates"), "PT Basic.ptm"), False)
      End If
    Catch ex As Exception
      MessageBox.Show("Error in [" & System.Reflection.MethodBase.GetCurrentMethod().Name & "]:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
    End Try
  End Sub

  ''' <summary>
  ''' Lets the user browse for the scanner executable. The MouseCursor and the dialog are disposed
  ''' in Finally whatever happens.
  ''' </summary>
  Private Sub LocateMIRAVELScanner()
    Dim Cursor As New MouseCursor
    Dim opfd As OpenFileDialog = Nothing
    Try
      opfd = New OpenFileDialog
      With opfd
        .AddExtension = False
        .CheckFileExists = True
        ' The file name is suggested from the saved path when it still exists. Otherwise a product
        ' default is used, taken from the setting's own default value for MIRAVEL.
        If File.Exists(My.Settings.MIRAVELScannerLocation) Then
          .FileName = Path.GetFileName(My.Settings.MIRAVELScannerLocation)
        Else
          If My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then
            .FileName = "WinCanDigiSewer.exe"
          Else
            .FileName = Path.GetFileName(CStr(My.Settings.PropertyValues("MIRAVELScannerLocation").Property.DefaultValue))
          End If
        End If
        .Filter = "All Executables (*.exe)|*.exe"
        .FilterIndex = 0
        ' The dialog opens in the saved program's folder when it still exists, otherwise in
        ' Program Files.
        If Directory.Exists(Path.GetDirectoryName(My.Settings.MIRAVELScannerLocation)) Then
          .InitialDirectory = Path.GetDirectoryName(My.Settings.MIRAVELScannerLocation)
        Else
          .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        End If
        .Multiselect = False
        .ShowReadOnly = False
        If My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then
          .Title = "Select Digisewer Scanner Application"
        Else
          .Title = "Select MIRAVEL Scanner Application"
        End If
        ' Nothing is saved unless the user confirms with OK.
        If .ShowDialog() = Windows.Forms.DialogResult.OK Then
          My.Settings.MIRAVELScannerLocation = .FileName
          My.Settings.Save()
          'TRY TO SAVE SO DEFAULT FROM APP CONFIG IS IN CONFIG
          Using ds As New DataSet
            ' The machine-level copy lives under CommonApplicationData\PT\machine.config, next to
            ' the per-user settings saved just above.
            Dim MachineLevelConfig As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PT", "machine.config")
            If File.Exists(MachineLevelConfig) Then
              Try
                ' If reading fails, the DataSet has no Variables table, so the Select below
                ' throws, the inner catch swallows it and nothing is written.
                ds.ReadXml(MachineLevelConfig)
              Catch ex As Exception

              End Try
            Else
              ' A fresh file gets a Variables table with a non-null Name column as primary key;
              ' WriteSchema keeps that schema when the file is read back.
              ds.Tables.Add("Variables")
              ds.Tables("Variables").Columns.Add("Name", GetType(String))
              ds.Tables("Variables").Columns("Name").AllowDBNull = False
              ds.Tables("Variables").Columns.Add("Value", GetType(String))
              ds.Tables("Variables").PrimaryKey = New DataColumn() {ds.Tables("Variables").Columns("Name")}
            End If
            Try
              ' Select returns an empty array when no row matches, which leads to a new detached
              ' row being created.
              Dim row() As DataRow = ds.Tables("Variables").Select("Name = 'MIRAVELScannerLocation'")
              If row Is Nothing OrElse row.Length <= 0 Then
                row = {ds.Tables("Variables").NewRow()}
              End If
              row(0)("Name") = "MIRAVELScannerLocation"
              row(0)("Value") = .FileName
              ' A row found by Select is already attached and is only updated; only a new row is
              ' added, so the file never holds two MIRAVELScannerLocation entries.
              If row(0).RowState = DataRowState.Detached Then
                ds.Tables("Variables").Rows.Add(row(0))
              End If
              'Everything checks out
              ds.WriteXml(MachineLevelConfig, XmlWriteMode.WriteSchema)
            Catch ex As Exception

            End Try
          End Using
        End If
      End With
    Catch ex As Exception
      ' The error text names the product that is licensed, matching the dialog title.
      If My.Settings.LicensedProduct = My.Settings.Products.DigiSewer Then
        MessageBox.Show("Error in finding Digisewer Scanner program." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
      Else
        MessageBox.Show("Error in finding MIRAVEL Scanner program." & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
      End If

    Finally
      If opfd IsNot Nothing Then opfd.Dispose()
      opfd = Nothing
      Cursor.Dispose()
    End Try

  End Sub

#End Region

End Class
End Namespace
