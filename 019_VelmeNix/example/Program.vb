' The inspection program's part of the GIS map: it makes a customer's data file (Customer.sql) and takes the
' map document Town.mxd, creates PTGISMap, sets customer, data file and map, shows the map, links GIS
' fields to the data file's columns in the field mapping dialog, selects features on the map and by
' an attribute search, and loads one into its header (LoadInfo, then Info). The steps a user takes in
' the windows are done here on their controls.
Imports VelmeNix
Imports ESRI.ArcGIS.Controls

Module Program

    Private gis As PTGISMap

    Function Main(ByVal args() As String) As Integer
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "velmenix-example"))
        Dim seconds As Integer = If(args.Length > 1, CInt(args(1)), 0)
        Directory.CreateDirectory(folder)
        Dim db As String = Path.Combine(folder, "Riverton.mdb")
        Dim mxd As String = Path.Combine(folder, "Town.mxd")
        CreateDataFile(db)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Town.mxd"), mxd, True)

        gis = New PTGISMap()
        AddHandler gis.LoadInfo, Sub(index) Console.WriteLine("LoadInfo(" & index & "):" & vbNewLine & gis.Info(index))
        Console.WriteLine("Licence: " & gis.LicenseAvailability(0))
        gis.Customer = "Riverton"
        gis.PTFile = db
        gis.MXDFile = mxd
        gis.ShowGISMap()
        Dim map As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text = "GIS Map")
        Pump(500)
        Console.WriteLine("Shown: " & map.Visible & ", map " & gis.MXDFile & ", data file " & gis.PTFile)
        Console.WriteLine("Layers: " & String.Join(", ", Find(Of ComboBox)(map, "cboSelectableLayer").Items.Cast(Of Object)))

        ' Field mapping: link Manhole ID and Pipes' fields to the data file's columns, heading by Manhole ID
        ' (a later run finds the links saved in the user's settings).
        Dim dialog As New Timer With {.Interval = 300}
        AddHandler dialog.Tick, Sub()
                                    Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "FieldMapping")
                                    If frm Is Nothing Then Return
                                    dialog.Stop()
                                    Dim remembered As Boolean = Find(Of ListView)(frm, "lvwMappings").Items.Count > 0
                                    If Not remembered Then
                                        Link(frm, "Sewer Manholes", "Manhole ID", "Manholes", "ManholeID", True)
                                        Link(frm, "Pipes", "PIPEID", "Runs", "PipeID", False)
                                        Link(frm, "Pipes", "MATERIAL", "Runs", "Material", False)
                                    End If
                                    Console.WriteLine(If(remembered, "Links (remembered): ", "Links: ") & String.Join(", ", Find(Of ListView)(frm, "lvwMappings").Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " -> " & i.SubItems(1).Text)))
                                    Find(Of Button)(frm, "OK_Button").PerformClick()
                                End Sub
        dialog.Start()
        Find(Of ToolStrip)(map, "tspGIS").Items("tsbLink").PerformClick()

        ' Select a manhole and its pipes by a click on the map.
        Dim ctl As AxMapControl = Find(Of AxMapControl)(map, "ctlESRIMap")
        ClickAt(ctl, 1100, 1000)
        Pump(200)
        PrintTree(map, "Click at MH-102")

        ' Search Pipes by an attribute and load the first mapped feature into the host.
        Find(Of ComboBox)(map, "cboSelectableLayer").SelectedItem = "Pipes"
        Find(Of ComboBox)(map, "cboFieldName").SelectedIndex = 0
        Find(Of TextBox)(map, "txtSearch").Text = "P-2"
        Find(Of Button)(map, "cmdSearch").PerformClick()
        Pump(200)
        PrintTree(map, "Search Pipes for P-2")
        Dim tree As TreeView = Find(Of TreeView)(map, "tvwSegments")
        tree.SelectedNode = tree.Nodes(0)
        Console.WriteLine("HeaderReady: " & gis.HeaderReady)
        Find(Of ToolStrip)(map, "tspGIS").Items("tsbLoad").PerformClick()

        Pump(seconds * 1000)
        gis.HideGISMap()
        gis.Dispose()
        Return 0
    End Function

    ''' <summary>Runs the data file's schema script.</summary>
    Sub CreateDataFile(ByVal db As String)
        If File.Exists(db) Then File.Delete(db)
        File.WriteAllBytes(db, New Byte() {})
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db)
            conn.Open()
            Dim script As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Customer.sql"))
            For Each sql As String In script.Split(";"c).Select(Function(s) String.Join(vbLf, s.Split(ControlChars.Lf).Where(Function(l) Not l.Trim.StartsWith("--"))).Trim).Where(Function(s) s.Length > 0)
                Using cmd As New OleDb.OleDbCommand(sql, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>In the field mapping dialog: picks a layer field and a table column, links them.</summary>
    Sub Link(ByVal frm As Form, ByVal layer As String, ByVal field As String, ByVal table As String, ByVal column As String, ByVal heading As Boolean)
        Find(Of ComboBox)(frm, "cboSourceTables").SelectedItem = layer
        Find(Of ListView)(frm, "lvwSourceFields").SelectedItems.Clear()
        Dim source As ListViewItem = Find(Of ListView)(frm, "lvwSourceFields").Items.Cast(Of ListViewItem).First(Function(i) i.Text = field)
        source.Selected = True
        If heading Then source.Checked = True
        Find(Of ComboBox)(frm, "cboDestinationTables").SelectedItem = table
        Find(Of ListView)(frm, "lvwDestinationFields").SelectedItems.Clear()
        Find(Of ListView)(frm, "lvwDestinationFields").Items.Cast(Of ListViewItem).First(Function(i) i.Text = column).Selected = True
        Find(Of Button)(frm, "cmdLink").PerformClick()
    End Sub

    ''' <summary>A left click of the selection tool at a map point.</summary>
    Sub ClickAt(ByVal ctl As AxMapControl, ByVal x As Double, ByVal y As Double)
        Dim extent = ctl.ActiveView.Extent
        Dim px As Integer = CInt((x - extent.XMin) * ctl.Width / (extent.XMax - extent.XMin))
        Dim py As Integer = CInt((extent.YMax - y) * ctl.Height / (extent.YMax - extent.YMin))
        For Each name As String In New String() {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(ctl, New Object() {New MouseEventArgs(MouseButtons.Left, 1, px, py, 0)})
        Next
    End Sub

    Sub PrintTree(ByVal map As Form, ByVal title As String)
        Console.WriteLine(title & ":")
        For Each node As TreeNode In Find(Of TreeView)(map, "tvwSegments").Nodes
            Console.WriteLine("  " & node.Text & If(node.NodeFont IsNot Nothing AndAlso node.NodeFont.Bold, " (mapped)", "") & ": " &
                              String.Join("; ", node.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)))
        Next
    End Sub

    Function Find(Of T As Class)(ByVal parent As Control, ByVal name As String) As T
        Return TryCast(parent.Controls.Find(name, True).FirstOrDefault(), T)
    End Function

    Sub Pump(ByVal ms As Integer)
        Dim until As DateTime = DateTime.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop While DateTime.Now < until
    End Sub

End Module
