Imports System.Reflection
Imports PT.NASSCO

''' <summary>The interactive jobs of the NASSCO Utility, driven through its main form.</summary>
Public Class UtilityJobTests

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Function Invoke(f As Form, method As String, ParamArray args As Object()) As Object
        Return GetType(NASSCOUtility).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Function

    Private Shared Function Started() As NASSCOUtility
        Dim f As New NASSCOUtility
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' An interactive start lays out the tabs and leaves the modules off until /config or
    ' the admin codes switch them on.
    <Fact>
    Public Sub Start_lays_out_the_form_with_the_modules_off()
        Using f = Started()
            Assert.False(Ctl(Of RadioButton)(f, "optImport").Enabled)
            Assert.False(Ctl(Of RadioButton)(f, "optMH").Enabled)
            Assert.Equal(6, Ctl(Of TabControl)(f, "c1Tab").TabPages.Count)
            Assert.Equal(760, f.Width)
            Assert.False(Ctl(Of Panel)(f, "pnlClose").Controls.OfType(Of LinkLabel).Single().Visible)
        End Using
    End Sub

    ' A LorriLia file name that does not exist yet is made from the NASSCOv6.src template.
    <Fact>
    Public Sub New_LorriLia_file_is_made_from_the_template()
        RegisterTemplate()
        Dim ptd = Path.Combine(NewFolder("newfile"), "New.ptd")
        Using f = Started()
            Invoke(f, "NewLibrary", ptd)
        End Using
        Assert.True(File.Exists(ptd))
        Assert.Equal(0L, CLng(Scalar(ptd, "SELECT COUNT(*) FROM Runs")))
    End Sub

    ' Picking an exchange file reads its version, lists its custom fields and keeps it in
    ' the MRU setting of the current mode.
    <Fact>
    Public Sub Picking_an_exchange_file_reads_version_custom_fields_and_saves_the_MRU()
        Dim dir = NewFolder("pickexchange")
        Dim mdb = Path.Combine(dir, "Exchange.mdb")
        File.Copy(ExchangeTemplate, mdb, True)
        Exec(mdb, "UPDATE Custom_Labels SET Label = 'Pipe Owner' WHERE Field_Name = 'Custom_Field_One';" &
                  "INSERT INTO Custom_Fields (InspectionID, Custom_Field_One) VALUES (1, 'City');")
        Using f = Started()
            Ctl(Of RadioButton)(f, "optExport").Checked = True
            Ctl(Of RadioButton)(f, "optPipeline").Checked = True
            Ctl(Of TextBox)(f, "txtFile_NASSCOExchange").Text = mdb
            Assert.True(Ctl(Of RadioButton)(f, "optV6").Checked)
            Dim items = Ctl(Of ListView)(f, "lvwPACPCustomFields").Items
            Assert.Equal({"Pipe Owner"}, items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
            Assert.Equal("Custom_Field_One", items(0).SubItems("CustomID").Text)
            Assert.Equal(mdb, f.NASSCOFileExport)
        End Using
    End Sub

    ' Each option is saved as it is changed and read back by the properties the headless
    ' runs and /getsettings use.
    <Fact>
    Public Sub Options_are_saved_when_changed()
        Using f = Started()
            Ctl(Of RadioButton)(f, "optSkip").Checked = True
            Assert.Equal(0, f.DuplicateBehavior)
            Ctl(Of RadioButton)(f, "optDuplicate").Checked = True
            Assert.Equal(2, f.DuplicateBehavior)
            Ctl(Of RadioButton)(f, "optMedia_Copy").Checked = True
            Assert.Equal(2, f.MediaHandling)
            Ctl(Of RadioButton)(f, "optMedia_Move").Checked = True
            Assert.Equal(1, f.MediaHandling)
            Dim rel = Ctl(Of CheckBox)(f, "chkRelativePaths")
            rel.Checked = Not rel.Checked
            Assert.Equal(rel.Checked, f.RelativePaths)
            Dim log = Ctl(Of CheckBox)(f, "chkPACPAutoLog")
            log.Checked = Not log.Checked
            Assert.Equal(log.Checked, f.PACPAutoLog)
        End Using
        ' A new form starts from the saved options.
        Using f = Started()
            Assert.True(Ctl(Of RadioButton)(f, "optDuplicate").Checked)
            Assert.True(Ctl(Of RadioButton)(f, "optMedia_Move").Checked)
        End Using
    End Sub

    ' Admin codes typed in the activation dialog switch features, which the About
    ' tab then lists; a leading "-" switches one off again.
    <Fact>
    Public Sub Admin_codes_switch_features_listed_on_the_About_tab()
        Using f = Started()
            EnterAdminCodes(f, "XTC;M_IM2;SW")
            Assert.True(Ctl(Of RadioButton)(f, "optImport").Enabled)
            Dim tab = Ctl(Of TabControl)(f, "c1Tab")
            tab.SelectedTab = tab.TabPages("tpOptions")
            tab.SelectedTab = tab.TabPages("tpAbout")
            Dim powers = Ctl(Of Label)(f, "lblPowers").Text
            Assert.Contains("Export Time Code", powers)
            Assert.Contains("Suppress Warnings", powers)
            EnterAdminCodes(f, "-XTC;-SW")
            tab.SelectedTab = tab.TabPages("tpOptions")
            tab.SelectedTab = tab.TabPages("tpAbout")
            Assert.DoesNotContain("Export Time Code", Ctl(Of Label)(f, "lblPowers").Text)
        End Using
    End Sub

    ' Behind admin code CV6, every .ptd under the chosen folder is validated and exported
    ' to "<folder> PACPv6.mdb" beside it, one file after the other.
    <Fact>
    Public Sub Batch_convert_exports_every_project_under_a_folder()
        Dim root = NewFolder("batchconvert")
        Dim projects = {"Job A", "Job B"}.Select(Function(n) Directory.CreateDirectory(Path.Combine(root, n)).FullName).ToArray()
        For Each d In projects
            Dim ptd = LorriLiaFile(d)
            Exec(ptd, "DELETE FROM Details WHERE RunID = 2; DELETE FROM Runs WHERE RunID = 2;")
        Next
        Dim settings = GetType(NASSCOUtility).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings.GetType().GetProperty("MRUProjectParent").SetValue(settings, root)
        Using f = Started()
            Dim convert = Ctl(Of Button)(f, "cmdConvert")
            EnterAdminCodes(f, "-CV6")
            Assert.False(convert.Visible)
            EnterAdminCodes(f, "CV6")
            Assert.True(convert.Visible)
            AnswerNextDialog("OK")
            convert.PerformClick()
        End Using
        For Each d In projects
            Dim mdb = Path.Combine(d, Path.GetFileName(d) & " PACPv6.mdb")
            Assert.True(File.Exists(mdb), mdb)
            Assert.Equal("MH1", Scalar(mdb, "SELECT Upstream_MH FROM Inspections"))
            Assert.True(File.Exists(Path.Combine(d, "Project.ptd.orig")))
        Next
    End Sub

    ' A certificate logo on the About tab opens its PDF with the program associated with
    ' PDFs (stubs/ShellExecute's associations, through xdg-open).
    <Fact>
    Public Sub Certificate_logo_opens_its_PDF_in_the_associated_viewer()
        Dim log = StandIn(NewFolder("logo"), "AcroRd32")
        Dim associations = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/ShellExecute"))
        Environment.SetEnvironmentVariable("XDG_DATA_DIRS", associations & ":/usr/local/share:/usr/share")
        Using f = Started()
            Invoke(f, "LogoClick", Ctl(Of PictureBox)(f, "picMACP"), EventArgs.Empty)
        End Using
        Assert.EndsWith("LorriLia MACP 6 Cert.pdf", WaitForLog(log))
    End Sub

    ' A double-click on the version label shows the saved settings file in Notepad.
    <Fact>
    Public Sub Version_label_shows_the_settings_file_in_Notepad()
        Dim log = StandIn(NewFolder("settingsfile"), "notepad.exe")
        Dim settings = GetType(NASSCOUtility).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings.GetType().GetMethod("Save").Invoke(settings, Nothing)
        Using f = Started()
            Invoke(f, "lblVersion_DoubleClick", f, EventArgs.Empty)
        End Using
        Assert.Contains("<setting name=""ExportVersionTarget""", File.ReadAllText(WaitForLog(log)))
    End Sub

    ' After an export, a double-click on the status shows the export log in Notepad.
    <Fact>
    Public Sub Status_shows_the_last_export_log_in_Notepad()
        Dim dir = NewFolder("exportlog")
        Dim log = StandIn(dir, "notepad.exe")
        Dim mdb = Path.Combine(dir, "Out.mdb")
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Visible AndAlso Not TypeOf d Is NASSCOUtility)
                               If dlg IsNot Nothing Then dlg.DialogResult = DialogResult.OK
                           End Sub
        t.Start()
        Using f = Started()
            Ctl(Of RadioButton)(f, "optPipeline").Checked = True
            Ctl(Of TextBox)(f, "txtFile_PTExchange").Text = LorriLiaFile(dir)
            Ctl(Of TextBox)(f, "txtFile_NASSCOExchange").Text = mdb
            Ctl(Of Button)(f, "cmdExport").PerformClick()
            While Not File.Exists(mdb) OrElse CLng(Scalar(mdb, "SELECT COUNT(*) FROM Inspections")) = 0
                Application.DoEvents()
            End While
            Invoke(f, "pnlStatus_DoubleClick", f, EventArgs.Empty)
        End Using
        t.Dispose()
        Dim shown = WaitForLog(log).Replace("\", "/")
        Assert.EndsWith("PACP+LACP Export.log", shown)
        Assert.True(File.Exists(shown), shown)
    End Sub

    ' An export with the LorriLia data-file box empty shows why the file did not open and
    ' ends there; the utility keeps running.
    <Fact>
    Public Sub Export_without_a_data_file_shows_the_error_and_the_utility_keeps_running()
        Dim messages As New List(Of String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Visible AndAlso d.GetType().Name = "MessageBoxForm")
                               If box Is Nothing Then Return
                               messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                               AllButtons(box).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                           End Sub
        t.Start()
        Dim mdb = Path.Combine(NewFolder("nodatafile"), "Out.mdb")
        Using f = Started()
            Ctl(Of RadioButton)(f, "optPipeline").Checked = True
            Ctl(Of TextBox)(f, "txtFile_PTExchange").Text = ""
            Ctl(Of TextBox)(f, "txtFile_NASSCOExchange").Text = mdb
            Ctl(Of Button)(f, "cmdExport").PerformClick()
            Application.DoEvents()
            Assert.True(f.Visible)
        End Using
        t.Dispose()
        Assert.Equal({"Error opening database file : Could not find file ''."}, messages.ToArray())
        Assert.False(File.Exists(mdb))
    End Sub

    ' A first save writes each setting left at its default with that default (Mono wrote
    ' it blank, and the next start read the blank).
    <Fact>
    Public Sub A_first_save_keeps_the_defaults_of_settings_not_set()
        Dim type = GetType(NASSCOUtility).Assembly.GetType("My.MySettings")
        Dim settings = CType(type.GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        settings.Save()
        File.Delete(Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories).OrderBy(Function(f) File.GetLastWriteTime(f)).Last())
        CType(Activator.CreateInstance(type, True), Configuration.ApplicationSettingsBase).Save()
        Dim started = CType(Activator.CreateInstance(type, True), Configuration.ApplicationSettingsBase)
        For Each setting As Configuration.SettingsProperty In started.Properties
            Dim value = started(setting.Name)
            If CStr(setting.DefaultValue) <> "" Then Assert.True(CStr(started.PropertyValues(setting.Name).SerializedValue) <> "", setting.Name & " was saved blank")
        Next
    End Sub

    ''' <summary>Puts a program of that name first on PATH; it notes the file it is given.</summary>
    Private Shared Function StandIn(dir As String, name As String) As String
        Dim program = Path.Combine(dir, name)
        File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$*"" > """ & program & ".log""" & vbLf)
        Process.Start("chmod", "+x """ & program & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return program & ".log"
    End Function

    Private Shared Function WaitForLog(log As String) As String
        Dim t = Now
        While Not File.Exists(log) AndAlso (Now - t).TotalSeconds < 10
            Threading.Thread.Sleep(100)
        End While
        Return File.ReadAllText(log).Trim()
    End Function

    ''' <summary>Presses the named button of the next dialog that opens (a folder browser).</summary>
    Private Shared Sub AnswerNextDialog(button As String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Visible AndAlso Not TypeOf d Is NASSCOUtility)
                               If dlg Is Nothing Then Return
                               t.Stop()
                               AllButtons(dlg).First(Function(x) x.Text.Replace("&", "") = button).PerformClick()
                           End Sub
        t.Start()
    End Sub

    Private Shared Function AllButtons(c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button).Concat(c.Controls.Cast(Of Control).SelectMany(Function(x) AllButtons(x)))
    End Function

    ''' <summary>Double-clicks the logo and answers the activation dialog with the codes.</summary>
    Friend Shared Sub EnterAdminCodes(f As Form, codes As String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim dlg = Application.OpenForms.OfType(Of PT.BRAREZA.PTAdminCode)().FirstOrDefault(Function(d) d.Visible)
                               If dlg Is Nothing Then Return
                               t.Stop()
                               dlg.ToolCodes = codes.Split(";"c)
                               CType(dlg.Controls.Find("cmdApply", True).Single(), Button).PerformClick()
                           End Sub
        t.Start()
        Invoke(f, "imgPTLogo_DoubleClick", f, EventArgs.Empty)
        t.Dispose()
    End Sub

End Class
