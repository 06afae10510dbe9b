' Hosts an ArcGIS Engine map window in which a user loads a customer's map document, selects
' features by clicking or by text search, and reviews their attributes in a tree. A customer name
' is the key to a shared list of per-customer settings in My.Settings. These settings supply the
' database path, default map, default layer and field, exact-match flag, zoom level, headings and
' field mappings. Most control handlers write their current value back into that customer's entry
' and save it at once, adding an entry when none matches. When the selection changes, every
' selected feature is read through FieldMap. For each feature with mapped fields, an inspection
' text block is added to Info, and the Load button raises LoadInfo with that block's position in
' Info. Setting Customer assigns PTFile and MXDFile, and loading the map then drives
' OnMapReplaced, LoadGISLayers, FieldsPopulate and OnSelectionChanged in turn.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports System.IO
Imports System.Configuration

''' <summary>
''' Form whose state lives partly in the private fields below and partly in the customer's entry in
''' My.Settings.CustomerSettings, matched by a case-insensitive comparison of CustomerName.
''' </summary>
Friend Class GISMap
    ''' <summary>
    ''' Stays False until GISMap_Load has restored the remembered position and size, so those
    ''' restoring assignments are not written straight back to the settings by GISMap_ResizeMove.
    ''' </summary>
    Private mbolSaveSize As Boolean = False
    Private mstrMXDFile As String = ""
    Private mstrPTFile As String = ""
    ''' <summary>
    ''' True while cmdSearch_Click is changing the selection, so the OnSelectionChanged events
    ''' raised by each SelectFeatures call do not rebuild the tree; the search rebuilds it once at
    ''' the end.
    ''' </summary>
    Private mbolSearching As Boolean = False

    ''' <summary>
    ''' Customer name used as the lookup key into My.Settings.CustomerSettings; an empty value makes
    ''' most handlers exit without touching the settings.
    ''' </summary>
    Private mstrCustomer As String = ""
    ''' <summary>
    ''' Index is the zero-based position in Info of the chosen feature's inspection block, as
    ''' counted by tsbLoad_Click over bold segment nodes only.
    ''' </summary>
    Public Event LoadInfo(ByVal Index As Integer)

    ''' <summary>
    ''' Info is created first so it is never Nothing, even if a later step fails. The ESRI runtime
    ''' is then bound and a license product initialized before InitializeComponent, so the map, TOC
    ''' and toolbar controls are created after licensing.
    ''' </summary>
    Public Sub New()
        Me.Info = New List(Of String)
        'initialize AoInitialize and manage the ESRI licensing
        'NEED REFERENCE and using clauses for the following
        'ESRI.ArcGIS.esriSystem
        'ESRI.ArcGIS
        ESRI.ArcGIS.RuntimeManager.Bind(ESRI.ArcGIS.ProductCode.Engine)
        ' Bind must run before the AoInitialize object is created, since it selects which
        ' installed ArcGIS runtime the COM objects come from.
        Dim oLicense As ESRI.ArcGIS.esriSystem.IAoInitialize = New ESRI.ArcGIS.esriSystem.AoInitialize
        Dim oStatus As ESRI.ArcGIS.esriSystem.esriLicenseStatus = Nothing
        ' Products are tried in the fixed order Engine, Basic, Standard, Advanced, and only the
        ' first available one is initialized. If none is available, no product is initialized and
        ' the constructor still goes on to build the form.
        If oLicense.IsProductCodeAvailable( _
          ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeEngine) = _
          ESRI.ArcGIS.esriSystem.esriLicenseStatus.esriLicenseAvailable Then
            'set the status to CheckedOut
            oStatus = oLicense.Initialize(ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeEngine)
        ElseIf oLicense.IsProductCodeAvailable( _
          ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeBasic) = _
          ESRI.ArcGIS.esriSystem.esriLicenseStatus.esriLicenseAvailable Then
            'if the Engine wasn't available check the Arcview license
            oStatus = oLicense.Initialize(ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeBasic)
        ElseIf oLicense.IsProductCodeAvailable( _
          ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeStandard) = _
          ESRI.ArcGIS.esriSystem.esriLicenseStatus.esriLicenseAvailable Then
            'if the Arcview wasn't available check the ArcEditor license
            oStatus = oLicense.Initialize(ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeStandard)
        ElseIf oLicense.IsProductCodeAvailable( _
          ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeAdvanced) = _
          ESRI.ArcGIS.esriSystem.esriLicenseStatus.esriLicenseAvailable Then
            'if the ArcEditor wasn't available check the ArcInfo license
            oStatus = oLicense.Initialize(ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeAdvanced)
        End If

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills cboFieldName with the fields of the layer chosen in cboSelectableLayer, or of every
    ''' selectable visible layer when "&lt;All Layers&gt;" is chosen. The customer's DefaultGISField
    ''' is preselected when one of the entries matches it. It runs after LoadGISLayers and whenever
    ''' the layer choice changes.
    ''' </summary>
    Private Sub FieldsPopulate()
        'this function will compile a list of fields based on the selected layer into the combobox cboFieldName
        Dim cs As CustomerSettings = Nothing
        Try
            cboFieldName.Items.Clear()
            ' With no layer text there is nothing to list, so the field combo is left empty and
            ' disabled.
            If cboSelectableLayer.Text.Length <= 0 Then
                cboFieldName.Enabled = False
                Exit Sub
            End If
            ' A fresh CustomerSettings is the fallback when no stored entry matches Customer, so
            ' the default-field comparison below still has an object to read.
            cs = New CustomerSettings
            For Each CustomerSetting As CustomerSettings In My.Settings.CustomerSettings
                If CustomerSetting.CustomerName.ToUpper = Me.Customer.ToUpper Then
                    cs = CustomerSetting
                    Exit For
                End If
            Next
            If cboSelectableLayer.SelectedIndex >= 0 Then
                'populate field names based on selected layer.
                cboFieldName.Items.Add("<All Fields>")
                Dim lyrUID As UID = New UID()
                ' Layers() filters by interface ID, so the IFeatureLayer GUID is wrapped in braces
                ' to form the registry-style string a UID expects.
                lyrUID.Value = "{" & GetType(IFeatureLayer).GUID.ToString & "}"
                ' The True argument makes the enumeration recursive, so feature layers nested
                ' inside group layers are included.
                Dim lyrEnum As IEnumLayer = ctlESRIMap.Map.Layers(lyrUID, True)
                lyrEnum.Reset()
                Dim lyr As ILayer = lyrEnum.Next
                While Not lyr Is Nothing
                    If TypeOf lyr Is IFeatureLayer Then
                        Dim flyr As IFeatureLayer = lyr
                        ' Only layers that are selectable, visible and backed by a feature class
                        ' contribute fields. The name test is case-insensitive, and "<All Layers>"
                        ' lets every qualifying layer through, so the same field name can appear
                        ' several times under different dataset prefixes.
                        If flyr.Selectable And _
                           flyr.Visible And _
                           Not flyr.FeatureClass Is Nothing And _
                           (flyr.Name.ToUpper = cboSelectableLayer.Text.ToUpper Or _
                            cboSelectableLayer.Text = "<All Layers>") Then
                            For idx As Integer = 0 To flyr.FeatureClass.Fields.FieldCount - 1
                                ' Each entry is prefixed with the feature class's dataset name and
                                ' a dot, giving a qualified name that cmdSearch_Click rebuilds in
                                ' the same way to find the field again.
                                Dim strFieldName As String _
 = CType(flyr.FeatureClass, IDataset).Name
                                If Not String.IsNullOrEmpty(strFieldName) Then
                                    strFieldName += "."
                                Else
                                    strFieldName = ""
                                End If
                                strFieldName += flyr.FeatureClass.Fields.Field(idx).Name
                                ' The alias is appended in parentheses whenever it differs from
                                ' the upper-cased field name. For example, dataset Lines, field
                                ' PIPE_ID and alias Pipe ID give "Lines.PIPE_ID (Pipe ID)", while
                                ' an alias of exactly PIPE_ID gives "Lines.PIPE_ID".
                                If flyr.FeatureClass.Fields.Field(idx).Name.ToUpper <> flyr.FeatureClass.Fields.Field(idx).AliasName Then
                                    cboFieldName.Items.Add(strFieldName & " (" & flyr.FeatureClass.Fields.Field(idx).AliasName & ")")
                                Else
                                    cboFieldName.Items.Add(strFieldName)
                                End If
                                ' Setting SelectedIndex here raises
                                ' cboFieldName_SelectedIndexChanged, which saves the selected text
                                ' back as the customer's DefaultGISField.
                                If CStr(cboFieldName.Items(cboFieldName.Items.Count - 1)).ToUpper = cs.DefaultGISField.ToUpper Then cboFieldName.SelectedIndex = cboFieldName.Items.Count - 1
                            Next
                        End If
                    End If
                    lyr = lyrEnum.Next
                End While
            End If
            ' When no entry matched the saved default, the first entry is chosen; with a layer
            ' selected this is "<All Fields>".
            If cboFieldName.Items.Count > 0 And cboFieldName.SelectedIndex < 0 Then cboFieldName.SelectedIndex = 0
            cboFieldName.Enabled = cboFieldName.Items.Count > 0
        Catch ex As Exception
            cboFieldName.Items.Clear()
            cboFieldName.Enabled = False
            MessageBox.Show("Error while populating fields." & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Walks every feature layer, recursing into groups, and turns each object ID in the layer's
    ''' selection set into an IFeature by querying the selection's target table. Each feature is
    ''' paired with its layer's name. Results come in layer order and then in selection-set ID
    ''' order, and OnSelectionChanged numbers its tree nodes in exactly this order.
    ''' </summary>
    Private Function GetCurrentSelectedFeatures() As List(Of SelectedFeature)
        'Gets the currently selected features from all selectable layers
        Dim lstSelectedFeatures As List(Of SelectedFeature) = Nothing
        Dim lyrUID As UID = Nothing
        Dim lyrEnum As IEnumLayer = Nothing
        Dim flyr As IFeatureLayer = Nothing
        Try
            lstSelectedFeatures = New List(Of SelectedFeature)
            lyrUID = New UID()
            lyrUID.Value = "{" & GetType(IFeatureLayer).GUID.ToString & "}"
            lyrEnum = ctlESRIMap.Map.Layers(lyrUID, True)
            If Not lyrEnum Is Nothing Then
                lyrEnum.Reset()
                flyr = lyrEnum.Next
            End If
            While Not flyr Is Nothing
                Dim flyrSelect As ESRI.ArcGIS.Carto.IFeatureSelection _
 = TryCast(flyr, ESRI.ArcGIS.Carto.IFeatureSelection)
                If Not flyrSelect Is Nothing Then
                    If Not flyrSelect.SelectionSet Is Nothing Then
                        Dim idIds As IEnumIDs = flyrSelect.SelectionSet.IDs
                        idIds.Reset()
                        Dim id As Integer = idIds.Next
                        ' IEnumIDs.Next returns -1 once the IDs are exhausted, which ends the
                        ' loop.
                        While id <> -1
                            Dim qf As IQueryFilter = New QueryFilter
                            qf.SubFields = "*"
                            ' One query per selected ID, for example "OBJECTID = 17", so each pass
                            ' of the cursor loop normally yields the single feature with that
                            ' object ID.
                            qf.WhereClause = flyrSelect.SelectionSet.Target.OIDFieldName & " = " & id
                            Dim fc As IFeatureCursor = flyrSelect.SelectionSet.Target.Search(qf, False)
                            Dim feat As IFeature = fc.NextFeature
                            While Not feat Is Nothing
                                lstSelectedFeatures.Add(New SelectedFeature(feat, flyr.Name))
                                feat = Nothing
                                feat = fc.NextFeature
                            End While
                            fc = Nothing
                            id = idIds.Next
                        End While
                        idIds = Nothing
                    End If
                End If
                flyr = lyrEnum.Next
            End While
            lyrEnum = Nothing
            GetCurrentSelectedFeatures = lstSelectedFeatures
        Catch ex As Exception
            ' Any failure discards the features gathered so far and returns an empty list, so
            ' callers treat it as "nothing selected" rather than handling an error.
            GetCurrentSelectedFeatures = New List(Of SelectedFeature)
        End Try
    End Function

    ''' <summary>
    ''' Lists the selectable, visible feature layers of the focus map in cboSelectableLayer,
    ''' preceded by "&lt;All Layers&gt;", and preselects the customer's DefaultGISLayer. It returns
    ''' True only when at least one layer was listed; OnMapReplaced uses that result to decide
    ''' whether searching is enabled.
    ''' </summary>
    Private Function LoadGISLayers() As Boolean
        'load the GIS layers from the customer settings.
        Dim cs As CustomerSettings = Nothing
        Try
            cboFieldName.Items.Clear()
            cboSelectableLayer.Items.Clear()
            cs = New CustomerSettings
            For Each CustomerSetting As CustomerSettings In My.Settings.CustomerSettings
                If CustomerSetting.CustomerName.ToUpper = Me.Customer.ToUpper Then
                    cs = CustomerSetting
                    Exit For
                End If
            Next
            ' If this assignment changes the check box state, chkExactMatch_CheckedChanged fires
            ' and saves the same value back into the settings.
            chkExactMatch.Checked = cs.DefaultGISExactMatch
            If ctlESRIMap.ActiveView.FocusMap.LayerCount > 0 Then
                Dim lyrUID As UID = New UID()
                lyrUID.Value = "{" & GetType(IFeatureLayer).GUID.ToString & "}"
                Dim lyrEnum As IEnumLayer = ctlESRIMap.ActiveView.FocusMap.Layers(lyrUID, True)
                lyrEnum.Reset()
                Dim lyr As ILayer = lyrEnum.Next
                While Not lyr Is Nothing
                    If TypeOf lyr Is IFeatureLayer Then
                        Dim flyr As IFeatureLayer = lyr
                        If flyr.Selectable And flyr.Visible Then
                            ' "<All Layers>" is inserted only before the first real layer, so it
                            ' always sits at index 0. cmdSearch_Click relies on index 0 meaning
                            ' "all layers".
                            If cboSelectableLayer.Items.Count = 0 Then cboSelectableLayer.Items.Add("<All Layers>")
                            cboSelectableLayer.Items.Add(flyr.Name)
                            ' A case-insensitive match with the saved default selects that layer.
                            ' Each such assignment fires cboSelectableLayer_SelectedIndexChanged,
                            ' which saves the setting and repopulates the fields.
                            If flyr.Name.ToUpper = cs.DefaultGISLayer.ToUpper Then cboSelectableLayer.SelectedIndex = cboSelectableLayer.Items.Count - 1
                        End If
                    End If
                    lyr = lyrEnum.Next
                End While
            End If
            ' Without a saved default, index 0 ("<All Layers>") becomes the selection.
            If cboSelectableLayer.Items.Count > 0 And cboSelectableLayer.SelectedIndex < 0 Then cboSelectableLayer.SelectedIndex = 0
            cboSelectableLayer.Enabled = cboSelectableLayer.Items.Count > 0
            LoadGISLayers = cboSelectableLayer.Items.Count > 0
        Catch ex As Exception
            LoadGISLayers = False
        End Try
    End Function

    ''' <summary>
    ''' Looks up a GIS field in the customer's mapping whose MapName equals MapName, ignoring case;
    ''' callers pass the map document's file name without extension. On a match, InspectionType and
    ''' FieldName receive the customer-side target. Both out values are reset first, so a caller can
    ''' read an empty FieldName as "not mapped".
    ''' </summary>
    Private Function FieldMap(ByVal LayerName As String, ByVal LayerAliasName As String, _
                          ByVal GISField As String, ByVal MapName As String, _
                          ByRef InspectionType As Integer, ByRef FieldName As String) As Boolean
        'Find the appropriate field setting in the customer settings under the indicated MapName
        'to create inspection type and fieldname.
        Dim m As Mapping = Nothing
        Try
            ' The out values are cleared before any early return, so every False or unmatched
            ' result leaves InspectionType 0 and FieldName "".
            InspectionType = 0
            FieldName = ""
            If String.IsNullOrEmpty(LayerName) Then Return False
            If String.IsNullOrEmpty(GISField) Then Return False
            If String.IsNullOrEmpty(Customer) Then Return False
            If String.IsNullOrEmpty(MapName) Then Return False
            For Each c As CustomerSettings In My.Settings.CustomerSettings
                If c.CustomerName.ToUpper = Customer.ToUpper Then
                    For Each m In c.Mappings
                        If m.MapName.ToUpper = MapName.ToUpper Then
                            For Each pMatch As Pair In m.Fields
                                Dim blMatched As Boolean = False
                                Dim strMapGISField As String = ""
                                ' MapValue is expected as "<layer>.<field>". A prefix test with
                                ' IndexOf = 0 on upper-cased text, followed by skipping the layer
                                ' name plus one separator character, leaves the field part. For
                                ' example, MapValue "Sewer Lines.PIPE_ID" with alias "Sewer Lines"
                                ' gives "PIPE_ID", which matches GISField "pipe_id".
                                If pMatch.MapValue.ToUpper.IndexOf(LayerAliasName.ToUpper) = 0 Then
                                    strMapGISField = pMatch.MapValue.Substring(LayerAliasName.Length + 1)
                                    If strMapGISField.ToUpper = GISField.ToUpper Then blMatched = True
                                End If
                                If Not blMatched Then
                                    ' The layer's display name is tried only when the feature
                                    ' class alias did not produce a match.
                                    If pMatch.MapValue.ToUpper.IndexOf(LayerName.ToUpper) = 0 Then
                                        strMapGISField = pMatch.MapValue.Substring(LayerName.Length + 1)
                                        If strMapGISField.ToUpper = GISField.ToUpper Then blMatched = True
                                    End If
                                End If
                                If blMatched Then
                                    ' CustomerValue is "<table>.<field>", and the table part
                                    ' chooses the type: RUNS gives 2, MANHOLES gives 1 and
                                    ' CONNECTIONS gives 4. Any other table leaves 0. For example,
                                    ' "Runs.Length" yields type 2 and FieldName "Length".
                                    Select Case pMatch.CustomerValue.Substring( _
                                                  0, pMatch.CustomerValue.IndexOf(".")).ToUpper
                                        Case "RUNS"
                                            InspectionType = 2
                                        Case "MANHOLES"
                                            InspectionType = 1
                                        Case "CONNECTIONS"
                                            InspectionType = 4
                                    End Select
                                    FieldName = pMatch.CustomerValue.Substring( _
                                      pMatch.CustomerValue.IndexOf(".") + 1)
                                    Exit For
                                End If
                            Next
                            ' Only the first mapping with a matching MapName is searched, and
                            ' within it only the first matching pair is used.
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
            ' True means the lookup ran without an exception, not that a field was found; check
            ' FieldName to tell the two apart.
            FieldMap = True
        Catch ex As Exception
            FieldMap = False
        End Try
    End Function

    ''' <summary>
    ''' Opens the per-user configuration file with its registered shell program, and does so only
    ''' when the file exists. Any exception is swallowed.
    ''' </summary>
    Friend Sub OpenConfigFile()
        Try
            If File.Exists(ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal).FilePath) Then
                Process.Start(ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal).FilePath)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private _Info As List(Of String)
    ''' <summary>
    ''' Holds one inspection text block per selected feature that had mapped fields.
    ''' OnSelectionChanged replaces the whole list each time, and LoadInfo indices point into it.
    ''' </summary>
    Friend Property Info() As List(Of String)
        Get
            Info = _Info
        End Get
        Set(ByVal value As List(Of String))
            _Info = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a name that matches a stored customer assigns PTFile and then MXDFile from that
    ''' entry. Assigning MXDFile loads the map document, so setting Customer is what brings up the
    ''' customer's map. An empty name is stored but loads nothing.
    ''' </summary>
    Friend Property Customer() As String
        Get
            Customer = mstrCustomer
        End Get
        Set(ByVal value As String)
            'load the default mxd and database
            mstrCustomer = value
            Try
                If String.IsNullOrEmpty(mstrCustomer) Then Exit Property
                For Each c As CustomerSettings In My.Settings.CustomerSettings
                    If c.CustomerName.ToUpper = mstrCustomer.ToUpper Then
                        ' PTFile is assigned before MXDFile because the PTFile setter writes the
                        ' entry back and saves. Loading the map then raises OnMapReplaced, which
                        ' reads the settings again.
                        PTFile = c.DBPath
                        MXDFile = c.DefaultGISMap
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the path, it writes DBPath into the current customer's settings entry and
    ''' saves. If no entry matches a non-empty Customer, it adds a new entry that also carries the
    ''' current MXDFile.
    ''' </summary>
    Friend Property PTFile() As String
        Get
            PTFile = mstrPTFile
        End Get
        Set(ByVal value As String)
            Dim blMatched As Boolean = False
            Try
                mstrPTFile = value
                If Not String.IsNullOrEmpty(Customer) Then
                    For Each c As CustomerSettings In My.Settings.CustomerSettings
                        If c.CustomerName.ToUpper = Customer.ToUpper Then
                            blMatched = True
                            c.DBPath = mstrPTFile
                            My.Settings.Save()
                            Exit For
                        End If
                    Next
                End If
                ' The entry is added only when a customer name exists and no stored entry matched,
                ' so a blank Customer never creates a nameless entry.
                If blMatched = False And Not String.IsNullOrEmpty(Customer) Then
                    Dim cs As New CustomerSettings
                    cs.CustomerName = Customer
                    cs.DBPath = mstrPTFile
                    cs.DefaultGISMap = mstrMXDFile
                    My.Settings.CustomerSettings.Add(cs)
                    My.Settings.Save()
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Shows the path in the status strip and, when the file exists, loads it into the map control.
    ''' A missing or empty path clears the map and deactivates the TOC view instead.
    ''' </summary>
    Friend Property MXDFile() As String
        Get
            MXDFile = mstrMXDFile
        End Get
        Set(ByVal value As String)
            'This loads a customer esri mxd file and updates the database.
            Try
                mstrMXDFile = value
                tsplblMapPath.Text = mstrMXDFile
                If File.Exists(mstrMXDFile) Then
                    ctlESRIMap.BackColor = Color.White
                    ' The document is reloaded only when the control holds no document or holds a
                    ' different one, compared without case, so setting the same path again leaves
                    ' the current map and selection alone.
                    If String.IsNullOrEmpty(ctlESRIMap.DocumentFilename) OrElse _
                      ctlESRIMap.DocumentFilename.ToUpper <> mstrMXDFile.ToUpper Then
                        ctlESRIMap.LoadMxFile(mstrMXDFile)
                        ' Loading replaces the map, so the selection tree is rebuilt immediately
                        ' to match the new document.
                        ctlESRIMap_OnSelectionChanged(Me, New EventArgs)
                    End If
                Else
                    ctlESRIMap.BackColor = SystemColors.Control
                    ctlESRIMap.ClearLayers()
                    ctlESRIMap.ActiveView.Clear()
                    ctlESRITOC.ActiveView.Deactivate()
                    ctlESRITOC.Update()
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Mirrors the Load button's enabled state. OnSelectionChanged sets it True only when at least
    ''' one inspection block was produced.
    ''' </summary>
    Friend Property HeaderReady() As Boolean
        Get
            HeaderReady = tsbLoad.Enabled
        End Get
        Set(ByVal value As Boolean)
            tsbLoad.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Runs whenever the map control's map is replaced, for example after LoadMxFile. It records
    ''' the new document as the customer's DefaultGISMap, adding the customer if needed, and
    ''' restores the last search text. It then either fills the layer and field combos or disables
    ''' every search control.
    ''' </summary>
    Private Sub ctlESRIMap_OnMapReplaced(ByVal sender As Object, ByVal e As ESRI.ArcGIS.Controls.IMapControlEvents2_OnMapReplacedEvent) Handles ctlESRIMap.OnMapReplaced
        'will pop the loaded layers into cboSelectedLayer and populate cboFieldName if indicated
        'by the StatusStrip1.Text value.
        'update my.settings.
        Dim blMatched As Boolean = False
        Dim cs As CustomerSettings = Nothing
        Try
            ' The field is set directly rather than through MXDFile, because the setter would try
            ' to reload the document that has just been loaded.
            mstrMXDFile = ctlESRIMap.DocumentFilename
            cs = New CustomerSettings
            If Not String.IsNullOrEmpty(Customer) Then
                For Each c As CustomerSettings In My.Settings.CustomerSettings
                    If c.CustomerName.ToUpper = Customer.ToUpper Then
                        blMatched = True
                        c.DefaultGISMap = mstrMXDFile
                        My.Settings.Save()
                        cs = c
                        Exit For
                    End If
                Next
                ' A customer name with no stored entry gets a new entry carrying the map path and
                ' the current PTFile.
                If blMatched = False Then
                    'add customer
                    cs = New CustomerSettings
                    cs.CustomerName = Customer
                    cs.DefaultGISMap = mstrMXDFile
                    cs.DBPath = PTFile
                    My.Settings.CustomerSettings.Add(cs)
                    My.Settings.Save()
                End If
            End If
            ' cs is still an empty CustomerSettings when Customer is blank, so the search box then
            ' shows that object's LastSearch value.
            txtSearch.Text = cs.LastSearch
            ' FieldsPopulate is also reached through the SelectedIndexChanged that LoadGISLayers
            ' raises; calling it here covers the case where the layer selection did not change.
            If LoadGISLayers() = True Then
                txtSearch.Enabled = True
                cmdSearch.Enabled = True
                FieldsPopulate()
            Else
                cboSelectableLayer.Enabled = False
                cboFieldName.Enabled = False
                txtSearch.Text = ""
                txtSearch.Enabled = False
                cmdSearch.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Right-clicking the toolbar item whose caption is "Zoom To Selected Features" opens
    ''' mnuPopupMain, which holds the zoom-level and license entries. The menu opens only when a
    ''' customer is set.
    ''' </summary>
    Private Sub ctlESRIToolbar_OnMouseDown(ByVal sender As Object, ByVal e As ESRI.ArcGIS.Controls.IToolbarControlEvents_OnMouseDownEvent) Handles ctlESRIToolbar.OnMouseDown
        'take action to display customer map selection (if rightclick)
        Try
            ' The ESRI toolbar event reports the mouse button as a bit value, and 2 is the right
            ' button.
            Select Case e.button
                Case 2
                    ' HitTest returns the index of the item under the point, or a negative value
                    ' when no item is there; the range check keeps GetItem within bounds.
                    If String.IsNullOrEmpty(Customer) = False AndAlso _
                    (ctlESRIToolbar.HitTest(e.x, e.y) < ctlESRIToolbar.CommandPool.Count And _
                    ctlESRIToolbar.HitTest(e.x, e.y) >= 0) Then
                        If ctlESRIToolbar.GetItem(ctlESRIToolbar.HitTest(e.x, e.y)).Command.Caption.ToUpper = "ZOOM TO SELECTED FEATURES" Then
                            ' The toolbar-relative click point is shifted by the toolbar's
                            ' location so the menu opens next to the clicked item.
                            mnuPopupMain.Show(e.x + ctlESRIToolbar.Location.X, e.y + ctlESRIToolbar.Location.Y)
                        End If
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the selection tree and Info from the map's current selection. Each selected feature
    ''' becomes node S&lt;n&gt; with one child per field showing "&lt;alias or name&gt; =
    ''' &lt;value&gt;". Fields that FieldMap maps are shown in bold and collected into an inspection
    ''' block. The handler is also called directly after a map load, after a search and on form
    ''' load.
    ''' </summary>
    Private Sub ctlESRIMap_OnSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlESRIMap.OnSelectionChanged
        'event to be triggered of any selectable layers when a selection event occurs.
        'will populate the treeview with the selected points to pick from.
        Dim cs As CustomerSettings = Nothing
        Try
            ' While a search is adding to the selection, each intermediate event is ignored;
            ' cmdSearch_Click calls this method once when it is done.
            If mbolSearching Then Exit Sub
            tvwSegments.Nodes.Clear()
            ' A new list replaces the old one, so the indices from a previous selection never
            ' point into the new blocks.
            Info = New List(Of String)
            cs = New CustomerSettings
            For Each CustomerSetting As CustomerSettings In My.Settings.CustomerSettings
                If CustomerSetting.CustomerName.ToUpper = Customer.ToUpper Then
                    cs = CustomerSetting
                    Exit For
                End If
            Next
            ' With nothing selected, the tree stays empty and the Load button is disabled.
            If ctlESRIMap.ActiveView.FocusMap.SelectionCount > 0 Then
                tabInfo.SelectedIndex = 0
                Dim feats As List(Of SelectedFeature) = GetCurrentSelectedFeatures()
                Dim Index As Integer = 0
                For Each Feat As SelectedFeature In feats
                    ' Top-level keys are S1, S2 and so on, following the order of
                    ' GetCurrentSelectedFeatures; the Tag holds the same key so child keys can be
                    ' rebuilt from it later.
                    Dim SegmentNode As TreeNode = tvwSegments.Nodes.Add("S" & (Index + 1).ToString, "Selected Item " & (Index + 1).ToString)
                    SegmentNode.Tag = "S" & (Index + 1).ToString
                    Dim strFields As String = ""
                    Dim strValues As String = ""
                    Dim inspectionType As Integer = 0
                    For idx As Integer = 0 To Feat.Feature.Fields.FieldCount - 1
                        Dim strFieldName As String = Feat.Feature.Fields.Field(idx).Name
                        Dim strFieldAliasName As String = Feat.Feature.Fields.Field(idx).AliasName
                        Dim FeatureNode As TreeNode = Nothing
                        If String.IsNullOrEmpty(strFieldAliasName) Then
                            ' A child is keyed "S<n>:<alias>" when an alias exists and
                            ' "S<n>:<name>" otherwise. Its Tag always uses the real field name.
                            FeatureNode = SegmentNode.Nodes.Add("S" & (Index + 1).ToString & ":" & strFieldName, strFieldName)
                        Else
                            FeatureNode = SegmentNode.Nodes.Add("S" & (Index + 1).ToString & ":" & strFieldAliasName, strFieldAliasName)
                        End If
                        FeatureNode.Tag = "S" & (Index + 1).ToString & ":" & strFieldName
                        Dim MappedFieldName As String = ""
                        Dim FieldValue As String = ""
                        Dim InspectType As Integer = 0
                        ' The alias, when present, is the name passed to FieldMap, so mapping
                        ' entries must spell fields the way their aliases read.
                        If String.IsNullOrEmpty(strFieldAliasName) Then
                            FieldMap(Feat.LayerName, _
                                 Feat.Feature.Class.AliasName, _
                                 strFieldName, _
                                 IO.Path.GetFileNameWithoutExtension( _
                                    ctlESRIMap.DocumentFilename), _
                                 InspectType, _
                                 MappedFieldName)
                        Else
                            FieldMap(Feat.LayerName, _
                                 Feat.Feature.Class.AliasName, _
                                 strFieldAliasName, _
                                 IO.Path.GetFileNameWithoutExtension( _
                                    ctlESRIMap.DocumentFilename), _
                                 InspectType, _
                                 MappedFieldName)
                        End If
                        ' Assigning a field's domain to ICodedValueDomain fails for other domain
                        ' kinds, and that failure is caught here so such fields fall through to
                        ' plain value display.
                        Dim cvd As ICodedValueDomain = Nothing
                        Try
                            cvd = Feat.Feature.Fields.Field(idx).Domain
                        Catch ex As Exception
                            cvd = Nothing
                        End Try
                        ' For a coded-value domain, the stored code is shown as its description.
                        ' For example, code 3 with entry (3, "Concrete") shows "Concrete". A code
                        ' missing from the domain leaves the value blank.
                        If Not cvd Is Nothing And _
                          Not IsDBNull(Feat.Feature.Value(idx)) Then
                            For cvi As Integer = 0 To cvd.CodeCount - 1
                                If cvd.Value(cvi) = Feat.Feature.Value(idx) Then
                                    Try
                                        FieldValue = cvd.Name(cvi)
                                    Catch ex As Exception

                                    End Try
                                    Exit For
                                End If
                            Next
                        Else
                            ' Null values show as empty text, and values that cannot convert to a
                            ' string also stay blank.
                            If Not IsDBNull(Feat.Feature.Value(idx)) Then
                                Try
                                    FieldValue = CStr(Feat.Feature.Value(idx))
                                Catch ex As Exception

                                End Try
                            Else
                                FieldValue = ""
                            End If
                        End If
                        FeatureNode.Text &= " = " & FieldValue
                        ' Mapped fields add their target name and value to parallel
                        ' semicolon-terminated lists. The inspection type is taken from the last
                        ' mapped field. The field node and its segment node are both made bold,
                        ' and that bold parent is what tsbLoad_Click later counts.
                        If Not String.IsNullOrEmpty(MappedFieldName) Then
                            strFields &= MappedFieldName & ";"
                            strValues &= FieldValue & ";"
                            inspectionType = InspectType
                            Dim myFont As Font = Nothing
                            If Not FeatureNode.NodeFont Is Nothing Then
                                myFont = New Font(FeatureNode.NodeFont, FontStyle.Bold)
                            Else
                                myFont = New Font(Me.tvwSegments.Font, FontStyle.Bold)
                            End If
                            ' Each node gets its own clone, so disposing the temporary font
                            ' afterwards does not affect either node.
                            FeatureNode.NodeFont = DirectCast(myFont.Clone, Font)
                            SegmentNode.NodeFont = DirectCast(myFont.Clone, Font)
                            myFont.Dispose()
                            myFont = Nothing
                        End If
                    Next
                    ' A heading is applied only to features with at least one mapped field,
                    ' matching the heading's LayerName against either the class alias or the layer
                    ' name.
                    If Not SegmentNode.NodeFont Is Nothing AndAlso SegmentNode.NodeFont.Bold = True Then
                        'Change Header here for each type...
                        If Not cs.DefaultGISFeatureHeadings Is Nothing Then
                            For Each Heading As GISFeatureHeading In cs.DefaultGISFeatureHeadings
                                If Heading.LayerName.ToUpper = Feat.Feature.Class.AliasName.ToUpper Or _
                                  Heading.LayerName.ToUpper = Feat.LayerName.ToUpper Then
                                    ' The segment text becomes the text after "=" in the child
                                    ' keyed by the heading's field. For example, a child "Asset ID
                                    ' = MH-12" renames "Selected Item 1" to "MH-12".
                                    SegmentNode.Text = SegmentNode.Nodes(SegmentNode.Tag & ":" & Heading.FieldName).Text.Substring(SegmentNode.Nodes(SegmentNode.Tag & ":" & Heading.FieldName).Text.IndexOf("=") + 1).Trim
                                End If
                            Next
                        End If
                    End If
                    ' The block is added only when a field was mapped, which is also the only case
                    ' in which the segment node turned bold. This keeps the order of Info in step
                    ' with the bold nodes. A block reads, for example, "[Inspection Begin]
                    ' Customer=Acme Type=2 Fields=Length;Material; Data=120;PVC; [Inspection
                    ' End]", one entry per line, followed by a blank line.
                    If Not String.IsNullOrEmpty(strFields) Then
                        'prepare the info...
                        Dim strInfo As String = ""
                        strInfo = "[Inspection Begin]" & vbNewLine
                        strInfo &= "Customer=" & Customer & vbNewLine
                        strInfo &= "Type=" & CStr(inspectionType) & vbNewLine
                        strInfo &= "Fields=" & strFields & vbNewLine
                        strInfo &= "Data=" & strValues & vbNewLine
                        strInfo &= "[Inspection End]" & vbNewLine & vbNewLine
                        Info.Add(strInfo)
                    End If
                    Index += 1
                Next
                HeaderReady = Info.Count > 0
            Else
                HeaderReady = False
            End If
            ' The first node is selected and scrolled into view; with a single feature it is also
            ' expanded so its fields show straight away.
            If Me.tvwSegments.Nodes.Count > 0 Then
                tvwSegments.SelectedNode = tvwSegments.Nodes(0)
                If tvwSegments.Nodes.Count = 1 Then
                    tvwSegments.SelectedNode.Expand()
                End If
                tvwSegments.SelectedNode.EnsureVisible()
            End If
        Catch ex As Exception
            MessageBox.Show("Error occurred during OnSelectionChanged: " & vbNewLine & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reports which ArcGIS product the process initialized, labelling the current product codes
    ''' with their older product names. Any unrecognized code is shown as None.
    ''' </summary>
    Private Sub mnuPopupLicenseESRIStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupLicenseESRIStatus.Click
        Try
            ' A new AoInitialize object is used only to query the initialized product; no
            ' licensing call is made here.
            Dim oAoInit As ESRI.ArcGIS.esriSystem.IAoInitialize = New ESRI.ArcGIS.esriSystem.AoInitialize
            Dim curProdCode As ESRI.ArcGIS.esriSystem.esriLicenseProductCode _
 = oAoInit.InitializedProduct()
            Select Case curProdCode
                Case ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeBasic
                    MessageBox.Show("Current Initialized Product: ArcView", "Initialized Product", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeEngine
                    MessageBox.Show("Current Initialized Product: Engine", "Initialized Product", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeStandard
                    MessageBox.Show("Current Initialized Product: ArcEditor", "Initialized Product", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeAdvanced
                    MessageBox.Show("Current Initialized Product: ArcInfo", "Initialized Product", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeArcServer
                    MessageBox.Show("Current Initialized Product: ArcServer", "Initialized Product", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case ESRI.ArcGIS.esriSystem.esriLicenseProductCode.esriLicenseProductCodeEngineGeoDB
                    MessageBox.Show("Current Initialized Product: EngineGeoDB", "Initialized Product", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case Else
                    MessageBox.Show("Current Initialized Product: None", "Initialized Product", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
            oAoInit = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Edits the stored DefaultZoomLevel of the current customer only. Cancel or empty input,
    ''' non-numeric text and values of zero or less all leave the setting unchanged. For example,
    ''' "2.5" is stored as 2.5 and "0" is ignored.
    ''' </summary>
    Private Sub mnuPopupMainDefineZoomLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupMainDefineZoomLevel.Click
        'prompt user to define the default zoom level.  if valid, update default zoom level in my.settings.
        Dim strZoomlevel As String
        Try
            If String.IsNullOrEmpty(Customer) Then Exit Sub
            For Each c As CustomerSettings In My.Settings.CustomerSettings
                If c.CustomerName.ToUpper = Customer.ToUpper Then
                    strZoomlevel = InputBox("Define Zoom Level", "Define Zoom Level", CStr(c.DefaultZoomLevel))
                    If String.IsNullOrEmpty(strZoomlevel) Then
                        Exit Sub
                    ElseIf Not IsNumeric(strZoomlevel) Then
                        Exit Sub
                    Else
                        If Val(strZoomlevel) > 0 Then
                            c.DefaultZoomLevel = CSng(Val(strZoomlevel))
                            My.Settings.Save()
                        End If
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The status-strip label opens the same license report as the popup menu entry.
    ''' </summary>
    Private Sub tsplblLicenseStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsplblLicenseStatus.Click
        mnuPopupLicenseESRIStatus_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Saves the chosen layer as the customer's DefaultGISLayer, adding the customer if needed, and
    ''' then refills the field list for that layer. FieldsPopulate runs even when Customer is blank.
    ''' </summary>
    Private Sub cboSelectableLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSelectableLayer.SelectedIndexChanged
        'update the mysetting with the default selectable layer value (CustomerSettings)
        Dim blMatched As Boolean = False
        Try
            If Not String.IsNullOrEmpty(Customer) Then
                For Each c As CustomerSettings In My.Settings.CustomerSettings
                    If c.CustomerName.ToUpper = Customer.ToUpper Then
                        blMatched = True
                        c.DefaultGISLayer = cboSelectableLayer.Text
                        My.Settings.Save()
                        Exit For
                    End If
                Next
                If blMatched = False Then
                    'add customer
                    Dim cs As New CustomerSettings
                    cs.CustomerName = Customer
                    cs.DefaultGISLayer = cboSelectableLayer.Text
                    cs.DBPath = PTFile
                    My.Settings.CustomerSettings.Add(cs)
                    My.Settings.Save()
                End If
            End If
            FieldsPopulate()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the chosen field text, alias suffix included, as DefaultGISField, so FieldsPopulate
    ''' can match it verbatim next time. It exits when Customer is blank.
    ''' </summary>
    Private Sub cboFieldName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFieldName.SelectedIndexChanged
        'update the mysetting with the default field name value (CustomerSettings)
        Dim blMatched As Boolean = False
        Try
            If String.IsNullOrEmpty(Customer) Then Exit Sub
            For Each c As CustomerSettings In My.Settings.CustomerSettings
                If c.CustomerName.ToUpper = Customer.ToUpper Then
                    blMatched = True
                    c.DefaultGISField = cboFieldName.Text
                    My.Settings.Save()
                    Exit For
                End If
            Next
            If blMatched = False Then
                'add customer
                Dim cs As New CustomerSettings
                cs.CustomerName = Customer
                cs.DefaultGISField = cboFieldName.Text
                cs.DBPath = PTFile
                My.Settings.CustomerSettings.Add(cs)
                My.Settings.Save()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves whether text searches use equality instead of LIKE. The value is restored by
    ''' LoadGISLayers.
    ''' </summary>
    Private Sub chkExactMatch_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExactMatch.CheckedChanged
        'update the mysetting with the default exact match behavior (CustomerSettings)
        Dim blMatched As Boolean = False
        Try
            If String.IsNullOrEmpty(Customer) Then Exit Sub
            For Each c As CustomerSettings In My.Settings.CustomerSettings
                If c.CustomerName.ToUpper = Customer.ToUpper Then
                    blMatched = True
                    c.DefaultGISExactMatch = chkExactMatch.Checked
                    My.Settings.Save()
                    Exit For
                End If
            Next
            If blMatched = False Then
                'add customer
                Dim cs As New CustomerSettings
                cs.CustomerName = Customer
                cs.DefaultGISExactMatch = chkExactMatch.Checked
                cs.DBPath = PTFile
                My.Settings.CustomerSettings.Add(cs)
                My.Settings.Save()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Hiding rather than closing keeps the loaded map and selection for the next time the form is
    ''' shown.
    ''' </summary>
    Private Sub tsbHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbHide.Click
        Try
            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the FieldMapping dialog modally for a customer that already has a stored entry. The
    ''' dialog receives this form through its MapControl property.
    ''' </summary>
    Private Sub tsbLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLink.Click
        'load LinkFields form with code to map the headers based on the customer setting.
        Dim frm As FieldMapping = Nothing
        Try
            If String.IsNullOrEmpty(Customer) Then Exit Sub
            For Each c As CustomerSettings In My.Settings.CustomerSettings
                If c.CustomerName.ToUpper = Customer.ToUpper Then
                    frm = New FieldMapping
                    frm.MapControl = Me
                    frm.CustomerName = c.CustomerName
                    frm.ShowDialog(Me)
                    Exit For
                End If
            Next
        Catch ex As Exception

        Finally
            ' The dialog is disposed in Finally, so it is released even when ShowDialog or setup
            ' throws.
            If Not frm Is Nothing Then frm.Dispose()
            frm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Raises LoadInfo for the selected segment node, and only when that node is bold, meaning it
    ''' has an inspection block. The index counts only the bold segments before it. For example,
    ''' with S1 bold, S2 plain and S3 bold, selecting S3 raises LoadInfo(1).
    ''' </summary>
    Private Sub tsbLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLoad.Click
        'update to user
        'will load the LorriLia entry form with the indicated selection.
        Try
            If tvwSegments.SelectedNode Is Nothing Then Exit Sub
            ' A plain node has no entry in Info, so nothing is raised; a selected child field node
            ' matches no top-level node and likewise raises nothing.
            If tvwSegments.SelectedNode.NodeFont Is Nothing OrElse _
              tvwSegments.SelectedNode.NodeFont.Bold = False Then Exit Sub
            Dim selectionIndex As Integer = 0
            For Each segNode In tvwSegments.Nodes
                If tvwSegments.SelectedNode.Equals(segNode) Then
                    RaiseEvent LoadInfo(selectionIndex)
                    Exit For
                ElseIf Not segNode.NodeFont Is Nothing AndAlso segNode.NodeFont.Bold Then
                    selectionIndex += 1
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears the selection, then selects features in every qualifying layer where any qualifying
    ''' field matches txtSearch. The where clause depends on the field type. Afterwards it zooms to
    ''' the result and rebuilds the tree once.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Dim flyr As IFeatureLayer = Nothing
        Dim lyrUID As UID = Nothing
        Dim lyrEnum As IEnumLayer = Nothing
        Try
            ' A layer, a field and search text are all required, as is a customer.
            If cboSelectableLayer.SelectedIndex < 0 Then Exit Sub
            If cboFieldName.SelectedIndex < 0 Then Exit Sub
            If String.IsNullOrEmpty(txtSearch.Text) Then Exit Sub
            If String.IsNullOrEmpty(Customer) Then Exit Sub
            ' The flag is set before ClearSelection so that the clearing itself does not trigger a
            ' tree rebuild.
            mbolSearching = True
            ctlESRIMap.Map.ClearSelection()
            ctlESRIMap.ActiveView.Refresh()
            lyrUID = New UID()
            lyrUID.Value = "{" & GetType(ESRI.ArcGIS.Carto.IFeatureLayer).GUID.ToString & "}"
            lyrEnum = ctlESRIMap.Map.Layers(lyrUID, True)
            lyrEnum.Reset()
            flyr = lyrEnum.Next
            While Not flyr Is Nothing
                ' SelectedIndex 0 is the "<All Layers>" entry, so every selectable, visible layer
                ' with a feature class is searched.
                If flyr.Selectable And _
                  flyr.Visible And _
                  Not flyr.FeatureClass Is Nothing And _
                  (cboSelectableLayer.SelectedIndex = 0 OrElse _
                  flyr.Name.ToUpper = cboSelectableLayer.Text.ToUpper) Then
                    Dim sel As ESRI.ArcGIS.Carto.IFeatureSelection = Nothing
                    sel = flyr
                    Dim ds As IDataset = Nothing
                    Dim st As ISQLSyntax
                    Dim sc As String

                    ds = flyr.FeatureClass
                    st = ds.Workspace
                    ' The wildcard character is requested from each layer's workspace, because the
                    ' LIKE syntax differs between data sources.
                    sc = st.GetSpecialCharacter(esriSQLSpecialCharacters.esriSQL_WildcardManyMatch)

                    'loop through all the fields in the selected layer
                    'set up the where statement
                    For idx As Integer = 0 To flyr.FeatureClass.Fields.FieldCount - 1

                        Dim strFieldName As String = ""
                        ' The name is qualified with the dataset name exactly as FieldsPopulate
                        ' built it, so the comparison with the combo text below can succeed.
                        If Not String.IsNullOrEmpty(ds.Name) Then strFieldName = ds.Name & "."
                        strFieldName += flyr.FeatureClass.Fields.Field(idx).Name
                        ' Index 0 is "<All Fields>", which FieldsPopulate adds first. Any other
                        ' entry limits the search to the field whose dataset-qualified name, with its
                        ' alias as FieldsPopulate shows it, equals the combo text.
                        If cboFieldName.SelectedIndex = 0 OrElse _
                          strFieldName.ToUpper = cboFieldName.Text.ToUpper OrElse _
                          (strFieldName & " (" & flyr.FeatureClass.Fields.Field(idx).AliasName & ")").ToUpper = cboFieldName.Text.ToUpper Then
                            Dim qf As IQueryFilter = New QueryFilter
                            qf.WhereClause = ""
                            'only certain fields look for likes.
                            Select Case flyr.FeatureClass.Fields.Field(idx).Type
                                Case ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, _
                                     ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGUID, _
                                     ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGlobalID
                                    ' Single quotes are doubled for the SQL literal. With exact
                                    ' match on, O'Brien gives NAME = 'O''Brien'; with it off, the
                                    ' text is wrapped in the workspace wildcard on both sides for
                                    ' a contains-style LIKE.
                                    If chkExactMatch.Checked Then
                                        qf.WhereClause = strFieldName & " = '" & txtSearch.Text.Replace("'", "''") & "'"
                                    Else
                                        qf.WhereClause = strFieldName & " LIKE '" & _
                                          sc & _
                                          txtSearch.Text.Replace("'", "''") & _
                                          sc & "'"
                                    End If
                                Case ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDate
                                    ' Dates are written with a fixed invariant format between #
                                    ' delimiters, and text that is not a date adds no clause for
                                    ' this field.
                                    If IsDate(txtSearch.Text) Then qf.WhereClause = strFieldName & " = #" & CDate(txtSearch.Text).ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#"
                                Case ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeRaster
                                    'do nothing
                                Case Else
                                    ' Other types, numeric ones included, are searched only when
                                    ' the text is numeric. The number is written in invariant
                                    ' culture, so "12,5" typed under a comma locale is written as
                                    ' 12.5.
                                    If IsNumeric(txtSearch.Text) Then qf.WhereClause = strFieldName & " = " & CDbl(txtSearch.Text).ToString(Globalization.CultureInfo.InvariantCulture)
                            End Select
                            If Not String.IsNullOrEmpty(qf.WhereClause) Then
                                ' The first matching clause in a layer starts a new selection and
                                ' later clauses add to it, so the per-field results within a layer
                                ' are OR-ed together.
                                If sel.SelectionSet.Count <= 0 Then
                                    sel.SelectFeatures(qf, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew, False)
                                Else
                                    sel.SelectFeatures(qf, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultAdd, False)
                                End If
                            End If
                        End If
                    Next
                End If
                flyr = lyrEnum.Next
            End While

            'then zoom to selected featureds
            For cmd As Integer = 0 To ctlESRIToolbar.CommandPool.Count - 1
                ' The zoom is carried out by finding the toolbar's zoom-to-selected command by
                ' name and invoking it.
                If ctlESRIToolbar.CommandPool.Command(cmd).Name.ToUpper = "CONTROLTOOLSFEATURESELECTION_ZOOMTOSELECTED" Then
                    ctlESRIToolbar.CommandPool.Command(cmd).OnClick()
                    Exit For
                End If
            Next
            ' The flag is cleared before the direct call below, because OnSelectionChanged exits
            ' at once while it is set.
            mbolSearching = False

            ctlESRIMap_OnSelectionChanged(Me, New EventArgs)
        Catch ex As Exception

        Finally
            ' The flag is cleared again in Finally, so an exception part way through cannot leave
            ' selection events suppressed.
            mbolSearching = False
        End Try
    End Sub

    ''' <summary>
    ''' A user's close request is cancelled and the form hidden, keeping the instance and its loaded
    ''' map alive. Closes for any other reason, such as application shutdown, go ahead.
    ''' </summary>
    Private Sub GISMap_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Select Case e.CloseReason
                Case CloseReason.UserClosing
                    e.Cancel = True
                    Me.Hide()
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GISMap_ResizeMove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Move
        'save the size and location
        If Me.WindowState = FormWindowState.Normal And mbolSaveSize Then
            My.Settings.GISMapLastPosition = Me.Location
            My.Settings.GISMapLastSize = Me.Size
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Ensures the settings list exists and restores the saved position and size. It then makes
    ''' feature selection the active map tool and builds the initial selection tree.
    ''' </summary>
    Private Sub GISMap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' Every customer lookup iterates this list, so it is created and saved before anything
            ' reads it.
            If My.Settings.CustomerSettings Is Nothing Then
                My.Settings.CustomerSettings = New List(Of CustomerSettings)
                My.Settings.Save()
            End If

            'set location
            If Not My.Settings.GISMapLastPosition.Equals(New Drawing.Point(0, 0)) Then
                Dim rctWindow As Drawing.Rectangle = New Drawing.Rectangle( _
                     My.Settings.GISMapLastPosition, Me.Size)
                Dim blDone As Boolean = False
                For Each scr As Screen In Screen.AllScreens
                    ' The saved position is used only if the window at its current size fits
                    ' entirely within some screen's working area; otherwise the window is centred
                    ' on the primary screen. For example, an 800x600 window on a 1920x1080 screen
                    ' is placed at (560, 240).
                    If scr.WorkingArea.Contains(rctWindow) Then
                        Me.Location = My.Settings.GISMapLastPosition
                        blDone = True
                        Exit For
                    End If
                Next
                If blDone = False Then Me.Location = New Drawing.Point( _
                  CInt((My.Computer.Screen.Bounds.Width - Me.Size.Width) / 2), _
                  CInt((My.Computer.Screen.Bounds.Height - Me.Size.Height) / 2))
            Else
                Me.Location = New Drawing.Point( _
                 CInt((My.Computer.Screen.Bounds.Width - Me.Size.Width) / 2), _
                 CInt((My.Computer.Screen.Bounds.Height - Me.Size.Height) / 2))
            End If

            'set the remembered size of the map.
            Me.Size = My.Settings.GISMapLastSize
            ' Saving is enabled only after position and size are restored, so later moves and
            ' resizes are remembered.
            mbolSaveSize = True
            Me.Icon = My.Resources.Resources.earth

            'select the feature selection command
            For tlbItem As Integer = 0 To Me.ctlESRIToolbar.Count - 1
                ' Making the select-features command the current tool means clicks on the map
                ' select features, which is what feeds OnSelectionChanged.
                If Me.ctlESRIToolbar.GetItem(tlbItem).Command.Name.ToUpper = "CONTROLTOOLSFEATURESELECTION_SELECTFEATURES" Then
                    Me.ctlESRIMap.CurrentTool = Me.ctlESRIToolbar.GetItem( _
                       tlbItem).Command
                    Exit For
                End If
            Next

            ' The tree is built for whatever selection the map already holds when the form first
            ' loads.
            ctlESRIMap_OnSelectionChanged(Me, New EventArgs)
        Catch ex As Exception

        End Try
    End Sub

End Class
