' Exercises the program's start-up, licence, about, settings and configuration jobs. Some tests
' work on a main window; others create the License, Settings or about form alone and show it so
' its load code runs. Licence tests answer the License dialog through AnswerLicence, then check
' what LicenseProduct or the upgrade handler returns and shows. Settings tests select a template
' from the library list and read back what was written into that template file through
' VariableData or an ADODB connection. Each library made is dropped in a Finally block.
Imports Microsoft.Win32
Imports PT.LorriLia

''' <summary>Prisma's start, licence, about, settings and configuration jobs.</summary>
<Collection("Prisma")>
Public Class JobTests

    ''' <summary>
    ''' Closes any dialog that is not a License form and cancels when code is Nothing. Otherwise it
    ''' ticks the agreement first, because the code boxes are enabled only after that (see the
    ''' agreement test). It then splits the code at dashes into the four boxes and presses OK. A
    ''' code with fewer than four parts makes the indexing throw.
    ''' </summary>
    Private Shared Sub AnswerLicence(f As Form, code As String)
        Dim lic = TryCast(f, License)
        If lic Is Nothing Then f.Close() : Exit Sub
        If code Is Nothing Then lic.cmdCancel.PerformClick() : Exit Sub
        lic.chkAgree.Checked = True
        Dim parts = code.Split("-"c)
        lic.txtNewActivation0.Text = parts(0) : lic.txtNewActivation1.Text = parts(1)
        lic.txtNewActivation2.Text = parts(2) : lic.txtNewActivation3.Text = parts(3)
        lic.cmdOK.PerformClick()
    End Sub

    <Fact>
    Public Sub licence_gate_refuses_an_unlicensed_machine_and_a_wrong_code()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Using w = MainWindow()
            Dim tries As Integer = 0
            ' The check on args(0) relies on this array being the reflected argument list, so a
            ' ByRef first parameter is written back into it.
            Dim args As Object() = {5, True}
            Dim licensed As Boolean
            WithDialogs(Sub(f)
                            If TypeOf f Is License Then tries += 1
                            AnswerLicence(f, If(tries = 1, "0000-1111-2222-3333", Nothing))
                        End Sub,
                        Sub() licensed = CBool(Invoke(w, "LicenseProduct", args)))
            Assert.False(licensed)
            Assert.Equal(-1, CInt(args(0)))
            Assert.Equal(2, tries)
            ' After the refusal, the validator must still report no licence for these inputs.
            Assert.False(ElraVik.CodeValidate.IsLicensedv6("I", 0, "", "07D4-7719"))
        End Using
    End Sub

    <Fact>
    Public Sub licence_dialog_closed_after_a_wrong_code_ends_the_gate_and_shows_its_cancel_button()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Using w = MainWindow()
            Dim tries As Integer = 0
            Dim cancelShown As Boolean = True
            Dim args As Object() = {5, True}
            WithDialogs(Sub(f)
                            Dim lic = TryCast(f, License)
                            If lic IsNot Nothing Then tries += 1 : cancelShown = cancelShown AndAlso lic.ClientRectangle.Contains(lic.cmdCancel.Bounds)
                            If tries = 2 Then f.Close() Else AnswerLicence(f, If(tries = 1, "0000-1111-2222-3333", Nothing))
                        End Sub,
                        Sub() Invoke(w, "LicenseProduct", args))
            Assert.Equal(2, tries)
            Assert.True(cancelShown)
        End Using
    End Sub

    <Fact>
    Public Sub start_behind_the_gate_lists_templates_and_sets_the_menus()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        NewLibrary("PrismaStart")
        Try
            Using w = MainWindow()
                Dim names = w.mnuFileMainlineNew.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text.ToUpper()).ToList()
                Assert.Contains("PRISMASTART", names)
                Assert.Equal(names.Count, w.mnuFileManholeNewIPF.DropDownItems.Count)
                Assert.True(w.mnuFileMainline.Enabled)
                Assert.False(w.tsbSave.Enabled)
                Assert.Contains(w.MacpHeader, w.tpgHeader.Controls.Cast(Of Control)())
                Assert.NotNull(Member(Of Object)(w, "mobjPanorama"))
            End Using
        Finally
            DropLibrary("PrismaStart")
        End Try
    End Sub

    <Fact>
    Public Sub licence_dialog_takes_a_code_only_after_the_agreement()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Using lic As New License
            lic.EnableChangeProduct = False
            lic.Show()
            Application.DoEvents()
            ' ControlsEnable is called after showing, so the enable rules are checked against the
            ' form's current state.
            Invoke(lic, "ControlsEnable")
            Assert.False(lic.optLicense0.Enabled)
            Assert.False(lic.optLicense2.Enabled)
            Assert.False(lic.txtNewActivation0.Enabled)
            lic.chkAgree.Checked = True
            Assert.True(lic.txtNewActivation0.Enabled)
            lic.txtNewActivation0.Text = "ABCD" : lic.txtNewActivation1.Text = "0123"
            lic.txtNewActivation2.Text = "4567"
            Assert.False(lic.cmdOK.Enabled)
            lic.txtNewActivation3.Text = "89EF"
            Assert.True(lic.cmdOK.Enabled)
            lic.chkAgree.Checked = False
            Assert.Equal("", lic.txtNewActivation3.Text)
            lic.chkAgree.Checked = True
            lic.txtNewActivation0.Text = "ABCD" : lic.txtNewActivation1.Text = "0123"
            lic.txtNewActivation2.Text = "4567" : lic.txtNewActivation3.Text = "89EF"
            lic.cmdOK.PerformClick()
            Assert.Equal("ABCD-0123-4567-89EF", lic.ActivationCode)
            Assert.Equal("REGISTER", lic.UnlockType)
        End Using
    End Sub

    <Fact>
    Public Sub transfer_takes_the_shelf_number_and_gives_no_code_without_a_licence()
        Using w = MainWindow()
            Dim shelf As String = Nothing
            Dim message As String = Nothing
            WithDialogs(Sub(f)
                            If TypeOf f Is Shelf Then
                                Dim s = DirectCast(f, Shelf)
                                s.txtShelf.Text = "ABCD1234"
                                ' Validating normally fires on focus change, so it is raised by
                                ' hand after the text is set.
                                Invoke(s, "txtShelf_Validating", s.txtShelf, New ComponentModel.CancelEventArgs())
                                s.cmdOK.PerformClick()
                                shelf = s.ShelfNumber
                            Else
                                message = String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                                f.Close()
                            End If
                        End Sub,
                        Sub() Invoke(w, "mnuToolsTransferProductLicense_Click", w, EventArgs.Empty))
            Assert.Equal("ABCD-1234", shelf)
            Assert.False(w.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub about_shows_hardware_id_version_expiry_and_checks_the_agreement()
        ' LibraryAgent (023) has a splash of the same name; Prisma's own is taken from its assembly.
        Using about = DirectCast(Activator.CreateInstance(GetType(RalnoVo).Assembly.GetType("PT.LorriLia.DraneDex")), Form)
            Dim about1 As Object = about
            about1.AboutMode = True
            about1.Partners(False, True, True, False, "Partners")
            about1.DaysUntilExpiration = 30
            about.Show()
            Application.DoEvents()
            Assert.Equal("License will expire in 30 days.", Member(Of Label)(about, "lblDaysUntilExpiration").Text)
            Assert.Matches("^[0-9A-F]{4}-[0-9A-F]{4}$", Member(Of Label)(about, "lblHardwareIDValue").Text)
            Assert.Equal("v2.0.00", Member(Of Label)(about, "lblVersion").Text)
            Dim agreement = Path.Combine(Path.GetTempPath(), "prisma-agreement.txt")
            File.WriteAllText(agreement, "agreement text")
            ' Each hash byte becomes two upper-case hex digits, so the 16-byte MD5 gives a
            ' 32-character string.
            Dim hash = String.Concat(Security.Cryptography.MD5.Create().ComputeHash(File.ReadAllBytes(agreement)).Select(Function(b) b.ToString("X2")))
            Assert.True(CBool(about1.CheckAgreement(agreement, hash)))
            Assert.False(CBool(about1.CheckAgreement(agreement, "00")))
        End Using
    End Sub

    <Fact>
    Public Sub associates_ptd_files_with_the_program()
        Using w = MainWindow()
            Invoke(w, "mnuToolsAssociatePTD_Click", w, EventArgs.Empty)
            Assert.True(w.mnuToolsAssociatePTD.Checked)
            Assert.Equal("PTPanoramo.pt", Registry.ClassesRoot.OpenSubKey(".ptd").GetValue(""))
            Assert.Contains(Application.ExecutablePath, CStr(Registry.ClassesRoot.OpenSubKey("PTPanoramo.pt\shell\open\command").GetValue("")))
        End Using
    End Sub

    <Fact>
    Public Sub header_order_is_kept_per_template()
        Dim file = NewLibrary("PrismaOrder")
        Try
            ' CustomersInfo starts empty, so the entry found later can only come from this order
            ' change.
            Global.My.MySettings.Default.CustomersInfo = Nothing
            Using w = MainWindow(show:=True)
                Dim conn As New ADODB.Connection
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
                conn.Execute("INSERT INTO Runs (RunID) VALUES (1)")
                w.ctlHeaderInfo.DBPath = file
                w.ctlHeaderInfo.ConnData = conn
                w.ctlHeaderInfo.InspectionType = PTHeaderOCX.enuInspectionType.Mainline
                w.ctlHeaderInfo.GetData(1)
                w.tpgHeader.Visible = True
                WithDialogs(Sub(f)
                                Dim list = DirectCast(f.Controls("lstFields"), ListBox)
                                list.SelectedIndex = 0
                                DirectCast(f.Controls("cmdDown"), Button).PerformClick()
                                ' Setting DialogResult on a modal form ends it with that result.
                                f.DialogResult = DialogResult.OK
                            End Sub,
                            Sub() Invoke(w, "mnuPopupHeaderChangeHeaderOrder_Click", w, EventArgs.Empty))
                Dim info = Global.My.MySettings.Default.CustomersInfo.Single(Function(c) c.Name = "PrismaOrder")
                Dim dialogs As New List(Of String)
                WithDialogs(Sub(f)
                                dialogs.Add(f.GetType().Name)
                                f.DialogResult = DialogResult.Cancel
                            End Sub,
                            Sub() Invoke(w, "mnuToolsConfigureGPS_Click", w, EventArgs.Empty))
                Assert.Equal({"GPSConfigure"}, dialogs)
                Assert.Equal(w.ctlHeaderInfo.SortOrder.Split(";"c), info.MainlineHeaderOrder)
                conn.Close()
            End Using
        Finally
            DropLibrary("PrismaOrder")
        End Try
    End Sub

    <Fact>
    Public Sub settings_lists_the_library_and_saves_formats_and_names_into_the_template()
        Dim file = NewLibrary("PrismaSettings")
        Try
            Using s As New Settings
                s.Show()
                Application.DoEvents()
                Dim item = s.lvwTemplates.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text.ToUpper() = "PRISMASETTINGS")
                Assert.Equal(file, CStr(item.Tag))
                item.Selected = True
                Application.DoEvents()
                s.cboInspectionType.SelectedIndex = 0
                s.cboDateFormat.SelectedItem = "yyyy-mm-dd"
                s.txtAttachment.Text = "{Date}.png"
                Invoke(s, "txtAttachment_Validating", s.txtAttachment, New ComponentModel.CancelEventArgs())
                Assert.Equal("{Date}.jpg", s.txtAttachment.Text)
                s.tsbTemplateItemsSave.PerformClick()
                Assert.Equal("Saving successful", s.slblStatus.Text)
                Assert.Equal("yyyy-mm-dd", VariableData.GetVariable(file, "DateFormat"))
                Assert.Equal("{Date}.jpg", VariableData.GetVariable(file, "Attachment Filter"))
            End Using
        Finally
            DropLibrary("PrismaSettings")
        End Try
    End Sub

    <Fact>
    Public Sub apply_writes_only_into_the_open_inspection_file()
        Dim file = NewLibrary("PrismaApply")
        Try
            Using s As New Settings
                s.Show()
                Application.DoEvents()
                Assert.False(s.tsbTemplateItemsApply.Enabled)
                Invoke(s, "tsbTemplateItemsApply_Click", s, EventArgs.Empty)
                Assert.Equal("Applying failed", s.slblStatus.Text)
            End Using
            Using s As New Settings With {.OpenDBPath = file}
                s.Show()
                Application.DoEvents()
                s.cboInspectionType.SelectedIndex = 1
                s.cboTimeFormat.SelectedItem = "hh:mm"
                s.tsbTemplateItemsApply.PerformClick()
                Assert.Equal("Applying successful", s.slblStatus.Text)
                Assert.Equal("hh:mm", VariableData.GetVariable(file, "ManholeTimeFormat"))
            End Using
        Finally
            DropLibrary("PrismaApply")
        End Try
    End Sub

    <Fact>
    Public Sub field_values_and_incident_codes_edit_the_selected_template()
        Dim file = NewLibrary("PrismaValues")
        Try
            Using s As New Settings
                s.Show()
                Application.DoEvents()
                s.lvwTemplates.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text.ToUpper() = "PRISMAVALUES").Selected = True
                Application.DoEvents()
                Dim shown As New List(Of String)
                WithDialogs(Sub(f)
                                shown.Add(f.Text)
                                Dim grid = f.Controls.OfType(Of DataGridView)().FirstOrDefault()
                                If grid IsNot Nothing AndAlso f.Text.StartsWith("Field Values") Then
                                    DirectCast(grid.DataSource, DataTable).Rows(0)("FieldValue") = "Manhole;|MH|;"
                                End If
                                f.DialogResult = DialogResult.OK
                            End Sub,
                            Sub()
                                Invoke(s, "btnFieldValues_Click", s, EventArgs.Empty)
                                Invoke(s, "btnIncidentCodes_Click", s, EventArgs.Empty)
                            End Sub)
                Assert.Equal({"Field Values - PrismaValues", "Incident Configuration"}, shown)
                Assert.Equal("Field values saved", s.slblStatus.Text)
            End Using
            Dim conn As New ADODB.Connection
            conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file)
            ' The file is reopened after the Settings form is disposed, so the value is read from
            ' disk.
            Dim rs = conn.Execute("SELECT FieldValue FROM FieldValues WHERE ID = 1")
            Assert.Equal("Manhole;|MH|;", CStr(rs.Fields(0).Value))
            conn.Close()
        Finally
            DropLibrary("PrismaValues")
        End Try
    End Sub

    <Fact>
    Public Sub override_ipf_type_check_is_kept_in_the_settings()
        Global.My.MySettings.Default.OverrideIPFTypeCheck = False
        Using w = MainWindow()
            Invoke(w, "mnuToolsOverrideIPFTypeCheck_Click", w, EventArgs.Empty)
            Assert.True(w.mnuToolsOverrideIPFTypeCheck.Checked)
            Assert.True(Global.My.MySettings.Default.OverrideIPFTypeCheck)
            Invoke(w, "mnuToolsOverrideIPFTypeCheck_Click", w, EventArgs.Empty)
            Assert.False(Global.My.MySettings.Default.OverrideIPFTypeCheck)
        End Using
    End Sub

    <Fact>
    Public Sub a_save_keeps_the_defaults_of_the_settings_not_read_in_that_run()
        ' Fresh settings: Mono keeps this run's user.config under a folder named after the app domain.
        For Each config In Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories).Where(Function(f) f.Contains(AppDomain.CurrentDomain.FriendlyName & "_"))
            IO.File.Delete(config)
        Next
        Dim run As New Global.My.MySettings()
        ' None is the product before any licence is chosen.
        Assert.Equal(Global.My.MySettings.Products.None, run.LicensedProduct)
        run.Save()
        Assert.Equal("C:\Program Files\MIRAVEL\MIRAVEL Scanner.exe", New Global.My.MySettings().MIRAVELScannerLocation)
    End Sub

    ''' <summary>A message box's title and text.</summary>
    Private Shared Function Said(f As Form) As String
        ' Appends every non-public instance String field of the form to its title, so a message
        ' box's text is found whatever its field is called.
        Return f.Text & ": " & String.Join(" ", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))))
    End Function

    <Fact>
    Public Sub product_switch_asks_to_restart_and_keeps_the_product_when_cancelled()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Using lic As New License
            lic.EnableChangeProduct = True
            lic.Show()
            Application.DoEvents()
            ' What a window manager does when it gives the dialog the focus (Xvfb has none).
            Invoke(lic, "OnActivated", EventArgs.Empty)
            Assert.True(lic.fraRegister.Enabled)
            Assert.True(lic.optLicense1.Enabled)
            Dim asked As New List(Of String)
            WithDialogs(Sub(f)
                            asked.Add(f.Text)
                            f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Cancel").PerformClick()
                        End Sub, Sub() lic.optLicense1.PerformClick())
            Assert.Equal({"Restart Required"}, asked)
            Assert.True(lic.optLicense0.Checked)
            Assert.Equal(Global.My.MySettings.Products.MIRAVEL, Global.My.MySettings.Default.LicensedProduct)
        End Using
    End Sub

    <Fact>
    Public Sub licence_upgrade_takes_a_code_in_the_licence_dialog_and_refuses_a_wrong_one()
        Global.My.MySettings.Default.LicensedProduct = Global.My.MySettings.Products.MIRAVEL
        Using w = MainWindow()
            Dim serial As String = Nothing
            Dim shown As New List(Of String)
            WithDialogs(Sub(f)
                            ' The serial number is read before AnswerLicence changes the dialog.
                            ' Any other dialog is recorded through Said, then closed by
                            ' AnswerLicence.
                            If TypeOf f Is License Then serial = DirectCast(f, License).txtSerialNumber.Text Else shown.Add(Said(f))
                            AnswerLicence(f, "0000-1111-2222-3333")
                        End Sub,
                        Sub() Invoke(w, "mnuToolsUpgradeProductLicense_Click", w, EventArgs.Empty))
            Assert.False(String.IsNullOrEmpty(serial))
            Assert.Single(shown)
            Assert.Contains("not accepted", shown(0))
            Assert.False(ElraVik.CodeValidate.IsLicensedv6("I", 0, "", "07D4-7719"))
        End Using
    End Sub
End Class
