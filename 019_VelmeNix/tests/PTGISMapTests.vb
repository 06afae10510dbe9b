' Drives PTGISMap through its WinForms window as the host program does: each test opens a map for
' its own customer, works named controls and modal dialogs, and reads back the segment tree, the
' Info blocks and the saved settings. TownFiles is a class fixture that every test in the class
' shares. It copies Town.mxd into a new temp folder, builds Customer.mdb from the CREATE
' statements of Customer.sql, and points XDG_DATA_HOME at that folder until Dispose puts it back.
' Dialogs are driven by a polling timer that runs while the click that opened them is still
' blocked. Every PTGISMap a test creates goes into maps and is disposed after that test.
Imports ESRI.ArcGIS.Controls
Imports VelmeNix

' The example's map document and a customer data file from its schema script, in a new folder that
' also holds the user's settings while the tests run (they start empty).
Public Class TownFiles
    Implements IDisposable

    ''' <summary>
    ''' The "N" format gives 32 hex digits with no dashes, so each fixture run gets a folder of its
    ''' own and cannot collide with a folder left in the temp directory by an earlier run.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "velmenix-tests-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Db As String = Path.Combine(Folder, "Customer.mdb")
    Public ReadOnly Mxd As String = Path.Combine(Folder, "Town.mxd")
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this reads the value before the
    ''' constructor replaces it; Dispose writes it back, and a Nothing here removes the variable
    ''' again.
    ''' </summary>
    Private ReadOnly dataHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' Set before any PTGISMap exists, so every settings read and write made during the tests
        ' uses this folder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Folder)
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        File.Copy(Path.Combine(here, "Town.mxd"), Mxd)
        File.WriteAllBytes(Db, New Byte() {})
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Db)
            conn.Open()
            ' Only lines starting with CREATE run, so each table statement must sit on a single
            ' line; the script's other lines are skipped and the tables start empty. The trailing
            ' semicolon is trimmed because each command holds one statement.
            For Each line As String In File.ReadAllLines(Path.Combine(here, "Customer.sql")).Where(Function(l) l.StartsWith("CREATE"))
                Using cmd As New OleDb.OleDbCommand(line.TrimEnd(";"c), conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Only the environment variable is restored; the folder and its files stay where they are.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
    End Sub
End Class

' The GIS map through PTGISMap as the inspection program uses it, on the example's map document (Town.mxd,
' the ArcGIS stand-in) and a customer data file made from its Customer.sql (the Jet stand-in). Each
' test has its own customer, as the settings are shared.
Public Class PTGISMapTests
    Implements IClassFixture(Of TownFiles), IDisposable

    Private ReadOnly Db As String
    Private ReadOnly Mxd As String
    ''' <summary>
    ''' xUnit builds a new instance of the test class for each test, so every test gets its own
    ''' customer name: "C" followed by 32 hex digits. Its entry in the shared settings therefore
    ''' never mixes with another test's entry.
    ''' </summary>
    Private ReadOnly customer As String = "C" & Guid.NewGuid.ToString("N")
    Private ReadOnly maps As New List(Of PTGISMap)
    ''' <summary>
    ''' vbNewLine is CR LF; the expected Info blocks are built with it.
    ''' </summary>
    Private ReadOnly nl As String = vbNewLine

    Public Sub New(ByVal files As TownFiles)
        Db = files.Db
        Mxd = files.Mxd
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This covers every map the test created, including maps the test has already disposed
        ' itself.
        For Each gis As PTGISMap In maps
            gis.Dispose()
        Next
    End Sub

    ' The host's start: customer, data file and map, then show. Returns the map window.
    Private Function Open(Optional ByVal withFiles As Boolean = True) As Form
        ' The customer is set before the files and the files before ShowGISMap. With withFiles
        ' False, the map has only what it remembers for that customer.
        Dim gis As New PTGISMap()
        maps.Add(gis)
        gis.Customer = customer
        If withFiles Then
            gis.PTFile = Db
            gis.MXDFile = Mxd
        End If
        gis.ShowGISMap()
        ' Lets the load and layout messages queued by showing the form run before any control is
        ' queried.
        Pump()
        ' OpenForms lists forms in the order they opened, so Last returns the newest "GIS Map"
        ' window even when an earlier one is still listed.
        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.Text = "GIS Map")
    End Function

    Private Shared Function Find(Of T As Class)(ByVal parent As Control, ByVal name As String) As T
        ' Searches nested children too. A missing name or a control of another type gives Nothing,
        ' so the caller fails with NullReferenceException on first use.
        Return TryCast(parent.Controls.Find(name, True).FirstOrDefault(), T)
    End Function

    Private Shared Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    ' Runs act on the first modal window that opens while trigger runs (a dialog, input or message box).
    Private Shared Sub OnModal(ByVal trigger As Action, ByVal act As Action(Of Form))
        ' The timer ticks on the UI thread, whose messages keep flowing inside the modal dialog's
        ' own loop while trigger is blocked. The first tick that finds a modal form runs act on
        ' it, and it does so only once.
        Dim done As Boolean = False
        Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                                       ' done also turns away ticks that were already queued
                                       ' before Stop took effect.
                                       If frm Is Nothing OrElse done Then Return
                                       done = True
                                       timer.Stop()
                                       Try
                                           act(frm)
                                       Catch ex As Exception
                                           ' Throwing inside the tick handler would escape into
                                           ' the message loop rather than the test, so the
                                           ' exception is captured with its stack trace. Closing
                                           ' the dialog lets trigger return, and the exception is
                                           ' rethrown afterwards.
                                           failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                                           frm.Close()
                                       End Try
                                   End Sub
            timer.Start()
            trigger()
        End Using
        If failure IsNot Nothing Then failure.Throw()
        ' Fails when trigger returned without any modal form having been seen.
        Assert.True(done)
    End Sub

    ' In the field mapping dialog: links a layer field to a table column; heading checks the field.
    Private Shared Sub Link(ByVal frm As Form, ByVal layer As String, ByVal field As String, ByVal table As String, ByVal column As String, Optional ByVal heading As Boolean = False)
        ' Choosing the layer comes first. The loop then picks the field on the source side,
        ' chooses the table and picks the column on the destination side, and finally clicks
        ' cmdLink. First throws if the item is not listed.
        Find(Of ComboBox)(frm, "cboSourceTables").SelectedItem = layer
        For Each side In {New With {.List = "lvwSourceFields", .Item = field}, New With {.List = "lvwDestinationFields", .Item = column}}
            If side.List = "lvwDestinationFields" Then Find(Of ComboBox)(frm, "cboDestinationTables").SelectedItem = table
            Dim lvw As ListView = Find(Of ListView)(frm, side.List)
            ' Clears any earlier selection, so the link is made from this one item only.
            lvw.SelectedItems.Clear()
            Dim itm As ListViewItem = lvw.Items.Cast(Of ListViewItem).First(Function(i) i.Text = side.Item)
            itm.Selected = True
            ' The item is checked only in a list that shows checkboxes, so heading has no effect
            ' on a list without them.
            If heading AndAlso lvw.CheckBoxes Then itm.Checked = True
        Next
        Find(Of Button)(frm, "cmdLink").PerformClick()
    End Sub

    Private Shared Function Links(ByVal frm As Form) As String()
        ' Each mapping row as "source>destination", for example "Pipes.PIPEID>Runs.PipeID".
        Return Find(Of ListView)(frm, "lvwMappings").Items.Cast(Of ListViewItem).Select(Function(i) i.Text & ">" & i.SubItems(1).Text).ToArray()
    End Function

    Private Shared Sub MapFields(ByVal map As Form, ByVal act As Action(Of Form))
        ' tsbLink opens the field mapping dialog modally. act edits the dialog, then OK_Button
        ' closes it; the next MapFields shows what that click kept.
        OnModal(Sub() Find(Of ToolStrip)(map, "tspGIS").Items("tsbLink").PerformClick(),
                Sub(frm)
                    act(frm)
                    Find(Of Button)(frm, "OK_Button").PerformClick()
                End Sub)
    End Sub

    Private Shared Sub MapTown(ByVal map As Form)
        MapFields(map, Sub(frm)
                           ' The three links the selection tests expect: Manhole ID as the checked
                           ' heading field, and PIPEID and MATERIAL of Pipes to the Runs table.
                           Link(frm, "Sewer Manholes", "Manhole ID", "Manholes", "ManholeID", True)
                           Link(frm, "Pipes", "PIPEID", "Runs", "PipeID")
                           Link(frm, "Pipes", "MATERIAL", "Runs", "Material")
                       End Sub)
    End Sub

    ' A left click of the map's current tool (feature selection) at a map point.
    Private Shared Sub ClickAt(ByVal map As Form, ByVal x As Double, ByVal y As Double)
        Dim ctl As AxMapControl = Find(Of AxMapControl)(map, "ctlESRIMap")
        Dim extent = ctl.ActiveView.Extent
        ' Converts map units to pixels and flips y, because screen y grows downward. For example,
        ' with an extent from 900 to 1300 on a 400-pixel-wide control, x = 1100 gives (1100 − 900)
        ' × 400 / 400 = 200. CInt rounds to the nearest pixel.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, CInt((x - extent.XMin) * ctl.Width / (extent.XMax - extent.XMin)),
                                    CInt((extent.YMax - y) * ctl.Height / (extent.YMax - extent.YMin)), 0)
        For Each name As String In {"OnMouseDown", "OnMouseUp"}
            ' OnMouseDown and OnMouseUp are protected members of Control, so they are called by
            ' reflection to raise the events a real click raises.
            GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, {e})
        Next
        Pump()
    End Sub

    Private Shared Function Search(ByVal map As Form, ByVal layer As String, ByVal field As String, ByVal text As String, Optional ByVal exact As Boolean = False) As String()
        ' The layer, field, match mode and text are set in this order before cmdSearch is clicked.
        ' The tree is read right after the click, with no extra Pump.
        Find(Of ComboBox)(map, "cboSelectableLayer").SelectedItem = layer
        Find(Of ComboBox)(map, "cboFieldName").SelectedItem = field
        Find(Of CheckBox)(map, "chkExactMatch").Checked = exact
        Find(Of TextBox)(map, "txtSearch").Text = text
        Find(Of Button)(map, "cmdSearch").PerformClick()
        Return Segments(map)
    End Function

    ' The segment tree: each selected feature's node text, then "*" when it is mapped (bold).
    Private Shared Function Segments(ByVal map As Form) As String()
        ' A bold node font marks a mapped feature. For example, "MH-102*" is a mapped node named
        ' MH-102, while "Selected Item 1" is an unmapped one.
        Return Find(Of TreeView)(map, "tvwSegments").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & If(n.NodeFont IsNot Nothing AndAlso n.NodeFont.Bold, "*", "")).ToArray()
    End Function

    Private Shared Function Value(ByVal map As Form, ByVal segment As Integer, ByVal field As String) As String
        ' The child nodes of a segment read "Field = value". The first child whose text starts
        ' with the field name is returned, and First throws if there is none.
        Return Find(Of TreeView)(map, "tvwSegments").Nodes(segment).Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(field & " = ")).Text
    End Function

    <Fact>
    Public Sub ShowHide_UserCloseOnlyHides_DisposeReleasesForm()
        Dim map As Form = Open()
        Dim gis As PTGISMap = maps(0)
        Assert.True(map.Visible)
        Assert.True(map.TopMost)
        ' Hiding, showing again and then closing as a user would: the form stays loaded and keeps
        ' the map path. Only Dispose clears MXDFile to "" and leaves Info throwing
        ' NullReferenceException.
        gis.HideGISMap()
        Assert.False(map.Visible)
        gis.ShowGISMap()
        map.Close()
        Assert.False(map.Visible)
        Assert.True(gis.FormLoaded)
        Assert.Equal(Mxd, gis.MXDFile)
        gis.Dispose()
        Assert.False(gis.FormLoaded)
        Assert.Equal("", gis.MXDFile)
        Assert.Throws(Of NullReferenceException)(Function() gis.Info)
    End Sub

    <Fact>
    Public Sub Customer_RemembersDataFileMapAndChoices()
        Dim map As Form = Open()
        Assert.Equal({"<All Layers>", "Manholes", "Pipes"}, Find(Of ComboBox)(map, "cboSelectableLayer").Items.Cast(Of String))
        Assert.Equal(Mxd, Find(Of StatusStrip)(map, "stsGISMap").Items("tsplblMapPath").Text)
        Find(Of ComboBox)(map, "cboSelectableLayer").SelectedItem = "Manholes"
        Find(Of ComboBox)(map, "cboFieldName").SelectedItem = "Manholes.MHID (Manhole ID)"
        Find(Of CheckBox)(map, "chkExactMatch").Checked = True
        ' Disposing before the second Open makes the second map rebuild the data file, the map and
        ' the choices from what was stored for this customer.
        maps(0).Dispose()

        Dim again As Form = Open(withFiles:=False)
        Assert.Equal(Db, maps(1).PTFile)
        Assert.Equal(Mxd, maps(1).MXDFile)
        Assert.Equal("Manholes", Find(Of ComboBox)(again, "cboSelectableLayer").Text)
        Assert.Equal("Manholes.MHID (Manhole ID)", Find(Of ComboBox)(again, "cboFieldName").Text)
        Assert.True(Find(Of CheckBox)(again, "chkExactMatch").Checked)
        ' Kept in the user's settings file: settings read anew hold them.
        Dim stored = CType(Activator.CreateInstance(GetType(PTGISMap).Assembly.GetType("VelmeNix.My.MySettings"), True), Configuration.ApplicationSettingsBase)
        Assert.Contains(CType(stored("CustomerSettings"), List(Of CustomerSettings)), Function(c) c.CustomerName = customer AndAlso c.DefaultGISLayer = "Manholes")
    End Sub

    <Fact>
    Public Sub LicenseAvailability_NoProductInitialised()
        Open()
        Assert.Equal("Product: None: Initialize", maps(0).LicenseAvailability(0))
    End Sub

    <Fact>
    Public Sub SelectOnMap_BuildsInfoBlocksOfMappedFields()
        Dim map As Form = Open()
        MapTown(map)
        ' Point (1100, 1000) hits the manhole MH-102 and three pipes. Only the manhole layer has a
        ' heading field, so it alone is named by value; all four nodes are mapped, so each ends in
        ' "*".
        ClickAt(map, 1100, 1000)
        ' The manhole is named by its heading field; the pipes keep their default names.
        Assert.Equal({"MH-102*", "Selected Item 2*", "Selected Item 3*", "Selected Item 4*"}, Segments(map))
        Assert.Equal("MATERIAL = Vitrified clay", Value(map, 1, "MATERIAL"))
        Dim info As String() = maps(0).Info
        Assert.Equal(4, info.Length)
        ' One block per selected feature. The Fields line lists the mapped customer columns and
        ' the Data line gives their values in the same order, each followed by ";".
        Assert.Equal("[Inspection Begin]" & nl & "Customer=" & customer & nl & "Type=1" & nl & "Fields=ManholeID;" & nl &
                     "Data=MH-102;" & nl & "[Inspection End]" & nl & nl, info(0))
        Assert.Contains("Type=2" & nl & "Fields=PipeID;Material;" & nl & "Data=P-1;Vitrified clay;" & nl, info(1))
        ' P-3 has no material, so its Data line ends with an empty value: "P-3;;".
        Assert.Contains("Data=P-3;;" & nl, info(3))
        Assert.True(maps(0).HeaderReady)
        ' Clicking where no feature lies empties the tree and clears HeaderReady.
        ClickAt(map, 1500, 1500)
        Assert.Empty(Segments(map))
        Assert.False(maps(0).HeaderReady)
    End Sub

    <Fact>
    Public Sub Load_RaisesIndexAmongMappedBlocksOnly()
        Dim map As Form = Open()
        ' Only PIPEID is linked, so at (1100, 1120) the manhole node is unmapped and the pipe node
        ' is mapped.
        MapFields(map, Sub(frm) Link(frm, "Pipes", "PIPEID", "Runs", "PipeID"))
        ClickAt(map, 1100, 1120)
        Assert.Equal({"Selected Item 1", "Selected Item 2*"}, Segments(map))
        Dim loaded As New List(Of Integer)
        AddHandler maps(0).LoadInfo, Sub(i) loaded.Add(i)
        Dim tree As TreeView = Find(Of TreeView)(map, "tvwSegments")
        Dim load As ToolStripItem = Find(Of ToolStrip)(map, "tspGIS").Items("tsbLoad")
        tree.SelectedNode = tree.Nodes(0)
        load.PerformClick()
        tree.SelectedNode = tree.Nodes(1)
        load.PerformClick()
        ' Loading the unmapped node raises nothing. Loading node 1 raises 0, its position among
        ' the mapped blocks rather than in the tree, and Info(0) holds that pipe, P-3.
        Assert.Equal({0}, loaded)
        Assert.Contains("Data=P-3;", maps(0).Info(0))
    End Sub

    <Fact>
    Public Sub Search_SelectsFeaturesByAttribute()
        Dim map As Form = Open()
        MapTown(map)
        Assert.Equal({"Selected Item 1*"}, Search(map, "Pipes", "<All Fields>", "P-2"))
        Assert.Contains("Data=P-2;Polyvinyl chloride;", maps(0).Info(0))
        ' Searching every layer for MH-102 selects the same four features the click at (1100,
        ' 1000) did: the manhole and the pipes that carry that ID in a field.
        Assert.Equal({"MH-102*", "Selected Item 2*", "Selected Item 3*", "Selected Item 4*"}, Search(map, "<All Layers>", "<All Fields>", "MH-102"))
    End Sub

    <Fact>
    Public Sub Search_ClausesByFieldKindAndMatch()
        Dim map As Form = Open()
        ' Contains-match on text, equality on numbers.
        Assert.Equal(3, Search(map, "Pipes", "<All Fields>", "P-").Length)
        Assert.Equal({"Selected Item 1"}, Search(map, "Pipes", "<All Fields>", "300"))
        Assert.Equal("PIPEID = P-2", Value(map, 0, "PIPEID"))
        ' Exact match, and one field only (its alias shown beside it).
        Assert.Empty(Search(map, "Pipes", "<All Fields>", "P-", exact:=True))
        Assert.Equal({"Selected Item 1"}, Search(map, "Pipes", "Pipes.USMH", "MH-102"))
        Assert.Equal({"Selected Item 1"}, Search(map, "Manholes", "Manholes.MHID (Manhole ID)", "MH-103"))
        ' A quote stays inside the literal.
        Assert.Empty(Search(map, "Pipes", "<All Fields>", "it's", exact:=True))
        ' A date, on a map whose pipes have a date field.
        Dim dated As String = Path.Combine(Path.GetDirectoryName(Mxd), customer & ".mxd")
        ' The copy adds a Date field INSPECTED to Pipes and gives the pipe with DIAMETER="300" the
        ' value 2023-05-17. It is named after the customer, so no other test writes the same file.
        File.WriteAllText(dated, File.ReadAllText(Mxd).Replace("<Field name=""DIAMETER""", "<Field name=""INSPECTED"" type=""Date""/><Field name=""DIAMETER""").Replace("DIAMETER=""300""", "INSPECTED=""2023-05-17"" DIAMETER=""300"""))
        maps(0).MXDFile = dated
        Assert.Equal({"Selected Item 1"}, Search(map, "Pipes", "<All Fields>", "2023-05-17"))
        ' A number as a comma-decimal machine writes it.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under de-DE, "2,4" is the number 2.4, which matches MH-101. The old culture is restored
        ' in Finally so that later tests on this thread are not affected.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal({"Selected Item 1"}, Search(map, "Manholes", "<All Fields>", "2,4"))
            Assert.Equal("Manhole ID = MH-101", Value(map, 0, "Manhole ID"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' A shapefile numbers its features from 0: the first one is listed with the others.
    <Fact>
    Public Sub Search_ListsFeaturesNumberedFromZero()
        Dim shapes As String = Path.Combine(Path.GetDirectoryName(Mxd), customer & ".mxd")
        Dim text As String = File.ReadAllText(Mxd)
        For i As Integer = 1 To 4
            ' Gives MH-101 to MH-104 the OBJECTIDs 0 to 3. For example, i = 1 turns `<Feature
            ' MHID="MH-101` into `<Feature OBJECTID="0" MHID="MH-101`.
            text = text.Replace("<Feature MHID=""MH-10" & i, "<Feature OBJECTID=""" & (i - 1) & """ MHID=""MH-10" & i)
        Next
        File.WriteAllText(shapes, text)
        Dim map As Form = Open()
        maps(0).MXDFile = shapes
        Assert.Equal({"Selected Item 1", "Selected Item 2", "Selected Item 3", "Selected Item 4"}, Search(map, "Manholes", "<All Fields>", "MH-10"))
        Assert.Equal("Manhole ID = MH-101", Value(map, 0, "Manhole ID"))
    End Sub

    <Fact>
    Public Sub FieldMapping_SavesLinksAndHeading_ReloadsAndUnlinks()
        Dim map As Form = Open()
        MapFields(map, Sub(frm)
                           ' The source list shows layer names, here "Sewer Manholes" for
                           ' Manholes. The destination list holds the data file's tables, with
                           ' Runs chosen first.
                           Assert.Equal({"Sewer Manholes", "Pipes"}, Find(Of ComboBox)(frm, "cboSourceTables").Items.Cast(Of String))
                           Assert.Equal({"Connections", "Manholes", "Runs"}, Find(Of ComboBox)(frm, "cboDestinationTables").Items.Cast(Of String).OrderBy(Function(t) t))
                           Assert.Equal("Runs", Find(Of ComboBox)(frm, "cboDestinationTables").Text)
                           Link(frm, "Sewer Manholes", "Manhole ID", "Manholes", "ManholeID", True)
                           Link(frm, "Pipes", "PIPEID", "Runs", "PipeID")
                       End Sub)
        MapFields(map, Sub(frm)
                           Assert.Equal({"Sewer Manholes.Manhole ID>Manholes.ManholeID", "Pipes.PIPEID>Runs.PipeID"}, Links(frm))
                           Find(Of ComboBox)(frm, "cboSourceTables").SelectedItem = "Sewer Manholes"
                           ' Reopening shows the saved links, and the heading field is checked
                           ' again once its layer is chosen.
                           Assert.Equal({"Manhole ID"}, Find(Of ListView)(frm, "lvwSourceFields").CheckedItems.Cast(Of ListViewItem).Select(Function(i) i.Text))
                           Find(Of ListView)(frm, "lvwMappings").Items(0).Selected = True
                           Find(Of Button)(frm, "cmdUnlink").PerformClick()
                       End Sub)
        MapFields(map, Sub(frm) Assert.Equal({"Pipes.PIPEID>Runs.PipeID"}, Links(frm)))
        ' After the unlink only the pipe link remains, so only the pipe node at (1000, 1000) is
        ' bold.
        ClickAt(map, 1000, 1000)
        Assert.Equal({"Selected Item 1", "Selected Item 2*"}, Segments(map))
    End Sub

    ' A customer data file without a Runs table still shows a destination table with its columns.
    <Fact>
    Public Sub FieldMapping_WithoutRunsTableShowsAnotherTable()
        ' A copy of the data file named after the customer with Runs dropped. PTFile is set after
        ' Open, so the dialog reads this copy.
        Dim noRuns As String = Path.Combine(Path.GetDirectoryName(Db), customer & ".mdb")
        File.Copy(Db, noRuns)
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & noRuns)
            conn.Open()
            Using cmd As New OleDb.OleDbCommand("DROP TABLE Runs", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim map As Form = Open()
        maps.Last().PTFile = noRuns
        MapFields(map, Sub(frm) Assert.NotEmpty(Find(Of ListView)(frm, "lvwDestinationFields").Items))
    End Sub

    ' Answering No to "Lose Changes" on picking another customer leaves the dialog showing the
    ' customer whose links it holds and saves.
    <Fact>
    Public Sub FieldMapping_DecliningCustomerChangeKeepsCustomer()
        ' A second map given the name "D" & customer and the same data file gives cboCustomer
        ' another customer to offer.
        Dim other As New PTGISMap()
        maps.Add(other)
        other.Customer = "D" & customer
        other.PTFile = Db
        Dim map As Form = Open()
        MapFields(map, Sub(frm)
                           Link(frm, "Pipes", "PIPEID", "Runs", "PipeID")
                           Using tmr As New Timer With {.Interval = 100}
                               AddHandler tmr.Tick, Sub()
                                                        ' Answers No to every visible message box, found by
                                                        ' its form type name, while the combo change prompts
                                                        ' about the pending link.
                                                        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible).ToList()
                                                            box.DialogResult = DialogResult.No
                                                        Next
                                                    End Sub
                               tmr.Start()
                               Find(Of ComboBox)(frm, "cboCustomer").SelectedItem = "D" & customer
                           End Using
                           ' After the No, the combo shows the customer the dialog started with.
                           Assert.Equal(customer, Find(Of ComboBox)(frm, "cboCustomer").Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub ZoomLevel_DefinedFromToolbarMenu()
        Dim map As Form = Open()
        Dim toolbar As AxToolbarControl = Find(Of AxToolbarControl)(map, "ctlESRIToolbar")
        ' Finds the toolbar item captioned "Zoom To Selected Features", then scans x along row 10
        ' for the first pixel that hit-tests to that item.
        Dim item As Integer = Enumerable.Range(0, toolbar.Count).First(Function(i) toolbar.GetItem(i).Command.Caption = "Zoom To Selected Features")
        Dim x As Integer = Enumerable.Range(0, toolbar.Width).First(Function(px) toolbar.HitTest(px, 10) = item)
        ' A right mouse-down raised by reflection on that pixel opens mnuPopupMain, a non-public
        ' property of the form that is read the same way below.
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(toolbar, {New MouseEventArgs(MouseButtons.Right, 1, x, 10, 0)})
        Dim menu As ContextMenuStrip = CType(map.GetType().GetProperty("mnuPopupMain", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(map), ContextMenuStrip)
        Assert.True(menu.Visible)
        Dim shown As New List(Of String)
        For Each entry As String In {"2.5", "abc", "-1", ""}
            OnModal(Sub() menu.Items(0).PerformClick(),
                    Sub(frm)
                        Dim box As TextBox = frm.Controls.OfType(Of TextBox).First()
                        ' The box's text is recorded before each entry, so it shows what the
                        ' previous entry left: 0 at first, 2.5 after "2.5", and still 2.5 after
                        ' "abc" and "-1". The result of "" is never read.
                        shown.Add(box.Text)
                        box.Text = entry
                        frm.AcceptButton.PerformClick()
                    End Sub)
        Next
        ' Not a number and not above 0 leave the level defined first.
        Assert.Equal({"0", "2.5", "2.5", "2.5"}, shown)
    End Sub

End Class
