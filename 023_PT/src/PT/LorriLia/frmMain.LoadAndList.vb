' Sets up the main form from saved settings, registry values and a per-user staging path list,
' then finds inspection (.ptd) files and lists them. The two LibraryConnectionOpenADO overloads
' open the library, one from a connection string and one from an Access file path. Both replace
' the shared gconLibraryADO connection and set mstrTemplateName. PTDFind drives PTDLoadList, which
' searches a folder tree for files matching the template filter and passes each one to
' PTDListItemAdd. StatusRefresh then runs ItemStatusRefresh over the listed rows and closes the
' library connection when done. The columns from CreateStatusColumns and the subitems from
' PTDListItemAdd must match, and both depend on mbTransferDisabled.
Imports System.IO
Imports System.Management
Imports PT.ADOx
Imports PT.ADOdb
Imports Microsoft.Win32
Imports OleDb
Imports PT.Security
Imports System.Collections.ObjectModel
Imports PT.CustomTypes
Imports ADODB

Namespace PT.LorriLia
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	Public gstrPTViewPath As String
	Private mstrStagingPathList As String
	Private mstrDefaultArchiveDir As String
	Private mstrTemplateName As String
	Private mbolLoaded As Boolean
	Private mstrDisplayVersion As String
	''' <summary>
	''' Read once from settings on load. When True, the transfer panel is collapsed and the Age,
	''' ArchiveStatus and TransferStatus columns and subitems are left out.
	''' </summary>
	Private mbTransferDisabled As Boolean
	''' <summary>
	''' Checked before each item in StatusRefresh and after the search in PTDFind; when set, the
	''' loop stops early and the status shows Aborted.
	''' </summary>
	Private mbAbort As Boolean
	Private mstrArchiveDir As String

	''' <summary>
	''' Reset to zero at the start of each StatusRefresh and shown in the status panel only when
	''' mbLibraryStatusCheck is on.
	''' </summary>
	Private mlngInspectionsInLibrary As Long
	Private mlngNewInspections As Long
	''' <summary>
	''' Maps a template file name without extension to how many .ptd files with that name
	''' TemplateLoadList found, e.g. two Pump.ptd files in different folders give Pump → 2.
	''' </summary>
	Private mdictFoundTemplates As Dictionary(Of String, Long)

	''' <summary>
	''' Order matters here: settings are restored and the list views are built before the form is
	''' shown, and library and staging data are loaded after it.
	''' </summary>
	Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
		Dim sarrStagingPath() As String
		Dim lvwItem As ListViewItem
		Dim srStagingPath As StreamReader = Nothing
		Dim strStagingPath As String = ""
		lvwItem = Nothing
		Dim strFeatureSet As String
		strFeatureSet = ""

		Me.Refresh()
		Call TraceInit()

		Try
			'Is this a new install requiring an app.config upgrade?
			If My.Settings.CallUpgrade Then
				' Carries earlier user settings into the current settings store; clearing the flag
				' keeps this from running again on later launches.
				My.Settings.Upgrade()
				My.Settings.CallUpgrade = False
			End If

			mbTransferDisabled = My.Settings.TransferDisabled
			Me.SplitContainer1.Panel1Collapsed = mbTransferDisabled

			mstrDisplayVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & Format(My.Application.Info.Version.Revision, "00")

			NETLog.LogFlow("Launch LorriLia Library Agent v" & mstrDisplayVersion, NETLog.enuCommonEvent.ceNA, 0)
			NETLog.LogUIEvent("Launch LorriLia Library Agent v" & mstrDisplayVersion)
			If GetRegValue("SuppressVersionInfo", False, General.ReturnTypes.Boolean) Then
				Me.Text = "LorriLia Library Agent"
			Else
				Me.Text = "LorriLia Library Agent v" & mstrDisplayVersion
			End If

			Application.DoEvents()
			Me.Refresh()
			Me.tsbDebug.Visible = GetRegValue("ShowDebugMenu", False, General.ReturnTypes.Boolean)
			Me.AHKStatus.Visible = GetRegValue("ShowAHK", False, General.ReturnTypes.Boolean)
			Me.tsMain.ImageList = Me.imlToolbar

			Me.pgbMerge.Visible = False
			Me.pgbTransfer.Visible = False
			Me.pgbStatus.Visible = False
			Me.pnlAbort.Visible = False

			Me.tsbOptions.ImageKey = "options24.ico"

			Me.Size = My.Settings.Size
			' A saved location of (0,0) is treated as never saved, so the form is centred instead.
			If My.Settings.Location.X = 0 And My.Settings.Location.Y = 0 Then
				Me.StartPosition = FormStartPosition.CenterScreen
			Else
				Me.StartPosition = FormStartPosition.Manual ' Mono centres a CenterScreen form after Load
				Me.Location = My.Settings.Location
			End If

			mbLibraryStatusCheck = My.Settings.LibraryStatusCheck
			' A location saved on a larger or extra screen that lies past the current screen's
			' bounds is reset to the top-left corner.
			If Me.Location.X > My.Computer.Screen.Bounds.Right Then Me.Location = New Point(0, 0)
			If Me.Location.Y > My.Computer.Screen.Bounds.Bottom Then Me.Location = New Point(0, 0)

			With SplitContainer1
				.Top = Me.tsMain.Bottom + 4
			End With

			' Set up the inspections listview
			With lvwInspections
				.View = View.Details
				.LabelEdit = False
				.AllowColumnReorder = False
				.FullRowSelect = True
				.Font = New Font("Segoe UI", 8)
				.GridLines = False
				.HideSelection = False
				.SmallImageList = imlInspections
				Call CreateStatusColumns()
			End With

			' Each checkbox marks whether that staging path is active; the single header-less
			' column is sized to its content.
			With Me.lvwStagingPaths
				.CheckBoxes = True
				.View = View.Details
				.Columns.Add("Path", "Path", -1)
				.HeaderStyle = ColumnHeaderStyle.None
				.FullRowSelect = True
				.HideSelection = False
				.LabelEdit = False
				.MultiSelect = False
				.Scrollable = False
			End With

			With Me.pnlStatus
				.Text = ""
			End With

			Me.Show()

			If My.Settings.LibraryType = Globals.DatabaseType.SQLServerType Then
				Me.txtLibrary.Text = My.Settings.MRUServerConnectionString
			Else
				Me.txtLibrary.Text = My.Settings.MRULibrary
			End If

			Dim rk As RegistryKey
			' If the key is absent, rk is Nothing and GetValue throws; the inner Catch logs it,
			' and both registry values are skipped.
			rk = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\VelviRix\LorriLia View")
			Try
				' The Access path is only filled from the registry when the box is still empty and
				' the NoLibrary setting is off.
				If My.Settings.LibraryType = Globals.DatabaseType.AccessFileType AndAlso (Me.txtLibrary.Text = "" And Not My.Settings.NoLibrary) Then Me.txtLibrary.Text = CType(rk.GetValue("MRULibraryPath"), String)
				gstrPTViewPath = CType(rk.GetValue("InstallPath"), String)
			Catch ex As Exception
				NETLog.LogFlow("Error Reading LorriLia View Registry Values", NETLog.enuCommonEvent.ceNA, 0)
			End Try
			If rk IsNot Nothing Then rk.Close()
			Me.cboTemplateFilter.DropDownStyle = ComboBoxStyle.DropDownList

			mstrStagingPathList = IO.Path.Combine(My.Application.Info.DirectoryPath, "StagingPaths.txt")

			mstrStagingPathList = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.Title & "\StagingPaths.txt")

			mdictFoundTemplates = New Dictionary(Of String, Long)

			' Each line is "path|flag", e.g. "D:\Staging|True" adds a checked row keyed by that
			' path. Lines without a "|" are skipped. A flag that cannot convert to Boolean throws
			' and ends the load in the outer Catch.
			If IO.File.Exists(mstrStagingPathList) Then
				srStagingPath = New StreamReader(mstrStagingPathList)
				Do Until srStagingPath.EndOfStream
					sarrStagingPath = Split(srStagingPath.ReadLine, "|")
					If sarrStagingPath.Length > 0 Then
						strStagingPath = sarrStagingPath(0)
						If sarrStagingPath.Length > 1 Then
							lvwItem = lvwStagingPaths.Items.Add(strStagingPath, strStagingPath)
							If CType(sarrStagingPath(1), Boolean) Then lvwItem.Checked = True
						End If

					End If
				Loop
				srStagingPath.Close()
			End If
			' A width of -1 sizes the column to its longest item.
			lvwStagingPaths.Columns("Path").Width = -1

			Me.txtArchiveDir.Text = My.Settings.MRUArchiveDir
			Call NETLog.LogFlow("LorriLia Archive Set to [ " & Me.txtArchiveDir.Text & "]; Application Loading", NETLog.enuCommonEvent.ceNA, 0)
			Call NETLog.LogUIEvent("LorriLia Archive Set to [ " & Me.txtArchiveDir.Text & "]; loaded from previous instance.")

			' With AutoSearch the last filter is searched at once; otherwise only the filter text
			' is restored in the box.
			If My.Settings.AutoSearch Then
				Call TemplateSearch(My.Settings.MRUTemplateFilter)
			Else
				Me.cboTemplateFilter.Items.Add(My.Settings.MRUTemplateFilter)
				Me.cboTemplateFilter.Text = My.Settings.MRUTemplateFilter
			End If

			Dim StrEnc As New StringEncrypt

			Dim strCustomer As String
			Dim strFeatures As String
			strCustomer = CType(GetRegValue("CustomerName", "", General.ReturnTypes.String), String)
			strFeatures = CType(GetRegValue("FeatureSet", "", General.ReturnTypes.String), String)

			' The feature set is only decrypted when both the customer name and the encrypted
			' value are present; null characters are removed from the result.
			If strCustomer.Length > 0 And strFeatures.Length > 0 Then
				strFeatureSet = StrEnc.DecryptText(strFeatures, strCustomer).Replace(Chr(0), "")
			End If

			Me.txtLibrary.Enabled = True
			If txtLibrary.Enabled = False Then
				mbLibraryStatusCheck = False
				mnuLibraryStatusCheck.Enabled = False
			End If
			Me.cmdLibraryPath.Enabled = True

			UIRefresh()

			UITransferButtons()
			Exit Sub

		Catch ex As Exception
			MessageBox.Show(ex.Message & vbCrLf & "Stack: " & ex.StackTrace, "Error", MessageBoxButtons.OK)
		Finally
			Trace.Flush()
			If srStagingPath IsNot Nothing Then srStagingPath.Close()
			mbolLoaded = True
		End Try
	End Sub

	''' <summary>
	''' Clear removes both columns and items, so any listed inspections must be added again. Column
	''' keys match the subitem names in PTDListItemAdd, giving four columns with transfer disabled
	''' and seven otherwise.
	''' </summary>
	Private Sub CreateStatusColumns()
		lvwInspections.Clear()
		With lvwInspections
			.Columns.Add("Inspection Name", "Inspection Name", 2880)
			If Not mbTransferDisabled Then
				.Columns.Add("Age", "Age", 340, HorizontalAlignment.Center, "")
				.Columns.Add("ArchiveStatus", "Archive Status")
			End If
			.Columns.Add("LibraryStatus", "Library Status")
			If Not mbTransferDisabled Then
				.Columns.Add("TransferStatus", "Transfer Status")
			End If
			.Columns.Add("DestinationDBPath", "Archive Location")
			.Columns.Add("Warnings", "Warnings")
		End With
	End Sub

	Private Sub HandleChangedCreatedDeleted(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
		Dim strInfo As String = "Inspection [" & My.Computer.FileSystem.GetParentPath(e.Name) & "]"


		Select Case e.ChangeType
			Case IO.WatcherChangeTypes.Created

			Case Else

		End Select
	End Sub

	''' <summary>
	''' Overload for a server library given by connection string; there is no file folder to take as
	''' a default archive directory, so it is blanked.
	''' </summary>
	Private Function LibraryConnectionOpenADO(ByVal ConnectionString As String, ByVal Type As Globals.DatabaseType) As Boolean
		Dim lngTemplateNamePosition As Integer
		Dim lngTemplateNameEndPosition As Integer

		Try

			If Not String.IsNullOrEmpty(ConnectionString) Then
				mstrDefaultArchiveDir = ""
				' Any open previous connection is closed before the shared reference is replaced.
				If Not gconLibraryADO Is Nothing Then
					If gconLibraryADO.State = ADODB.ObjectStateEnum.adStateOpen Then
						gconLibraryADO.Close()
					End If
				End If
				gconLibraryADO = Nothing
				gconLibraryADO = New ADODB.Connection
				With gconLibraryADO
					.ConnectionString = ConnectionString
					.Mode = ADODB.ConnectModeEnum.adModeReadWrite
					.Open()
					NETLog.LogFlow("Opened ADO connection to LorriLia Library via ConnectionString", NETLog.enuCommonEvent.ceNA, 0)
				End With
				' Stored only after Open succeeds; a failed Open throws to the Catch and returns
				' False.
				My.Settings.MRUServerConnectionString = ConnectionString
				' The database name is taken as the text between the "=" after the key and the
				' next ";", with quotes removed. For example, "Provider=SQLOLEDB;Initial
				' Catalog=Lib1;..." gives Lib1. With no later ";", the rest of the string is used.
				' Initial Catalog is checked before DATABASE, and matching ignores case.
				If ConnectionString.ToUpper.Contains("Initial Catalog".ToUpper) Then
					lngTemplateNamePosition = ConnectionString.IndexOf("=", ConnectionString.ToUpper.IndexOf("Initial Catalog".ToUpper))
					lngTemplateNameEndPosition = ConnectionString.IndexOf(";", lngTemplateNamePosition)

					If lngTemplateNameEndPosition > 0 Then
						mstrTemplateName = ConnectionString.Substring(lngTemplateNamePosition + 1, lngTemplateNameEndPosition - lngTemplateNamePosition - 1).Trim.Replace("""", "")
					Else
						mstrTemplateName = ConnectionString.Substring(lngTemplateNamePosition + 1).Trim.Replace("""", "")
					End If
				ElseIf ConnectionString.ToUpper.Contains("DATABASE") Then
					lngTemplateNamePosition = ConnectionString.IndexOf("=", ConnectionString.ToUpper.IndexOf("DATABASE"))
					lngTemplateNameEndPosition = ConnectionString.IndexOf(";", lngTemplateNamePosition)

					If lngTemplateNameEndPosition > 0 Then
						mstrTemplateName = ConnectionString.Substring(lngTemplateNamePosition + 1, lngTemplateNameEndPosition - lngTemplateNamePosition - 1).Trim.Replace("""", "")
					Else
						mstrTemplateName = ConnectionString.Substring(lngTemplateNamePosition + 1).Trim.Replace("""", "")
					End If
				Else
					mstrTemplateName = ""
				End If
				' The method may run off the UI thread, so the menu is toggled through Invoke in
				' that case.
				If Me.InvokeRequired Then
					Me.Invoke(New Action(Sub() tsddDev.Enabled = True))
				Else
					tsddDev.Enabled = True
				End If
				Return True
			Else
				If Me.InvokeRequired Then
					Me.Invoke(New Action(Sub() tsddDev.Enabled = False))
				Else
					tsddDev.Enabled = False
				End If
				Return False
			End If
		Catch ex As Exception
			NETLog.LogFlow(ex.ToString, NETLog.enuCommonEvent.ceNA, 0)
			If Me.InvokeRequired Then
				Me.Invoke(New Action(Sub() tsddDev.Enabled = False))
			Else
				tsddDev.Enabled = False
			End If
			Return False
		Finally
			Trace.Flush()
		End Try

	End Function

	''' <summary>
	''' Establishes an ADO connection to the PT Library Database
	''' </summary>
	''' <returns>Returns TRUE on successful connection, FALSE on faulure.</returns>
	''' <remarks>Uses the Path known to the Application as a parameter; if not path is found, 
	'''          the Application will be unable to determine the Archive Path.
	'''          </remarks>
	Private Function LibraryConnectionOpenADO(ByVal strLibraryPath As String) As Boolean

		Try

			' A missing file returns False and leaves any existing connection untouched.
			If File.Exists(strLibraryPath) Then
				' For a file library, the folder holding the library file becomes the default
				' archive directory.
				mstrDefaultArchiveDir = My.Computer.FileSystem.GetFileInfo(strLibraryPath).DirectoryName
				If Not gconLibraryADO Is Nothing Then
					If gconLibraryADO.State = ADODB.ObjectStateEnum.adStateOpen Then
						gconLibraryADO.Close()
					End If
				End If
				gconLibraryADO = Nothing

				gconLibraryADO = New ADODB.Connection
				With gconLibraryADO
					.Provider = "Microsoft.Jet.OLEDB.4.0"
					.ConnectionString = "Data Source=" & strLibraryPath
					.Mode = ADODB.ConnectModeEnum.adModeReadWrite
					.Properties("Jet OLEDB:Database Password").Value = "<DATABASE_PASSWORD>"
					.Open()
					NETLog.LogFlow("Opened ADO connection to LorriLia Library [" & strLibraryPath & "]", NETLog.enuCommonEvent.ceNA, 0)
				End With
				My.Settings.MRULibrary = strLibraryPath
				' The template name is the library file name without extension, e.g.
				' C:\Lib\Pumps.mdb gives Pumps.
				mstrTemplateName = System.IO.Path.GetFileNameWithoutExtension(strLibraryPath)
				If Me.InvokeRequired Then
					Me.Invoke(New Action(Sub() tsddDev.Enabled = True))
				Else
					tsddDev.Enabled = True
				End If
				Return True
			Else
				If Me.InvokeRequired Then
					Me.Invoke(New Action(Sub() tsddDev.Enabled = False))
				Else
					tsddDev.Enabled = False
				End If
				Return False
			End If
		Catch ex As Exception
			NETLog.LogFlow(ex.ToString, NETLog.enuCommonEvent.ceNA, 0)
			If Me.InvokeRequired Then
				Me.Invoke(New Action(Sub() tsddDev.Enabled = False))
			Else
				tsddDev.Enabled = False
			End If
			Return False
		Finally
			Trace.Flush()
		End Try

	End Function

	''' <summary>
	''' The search pattern comes from the template filter box; the status text is cleared afterwards
	''' unless the search was aborted.
	''' </summary>
	Private Sub PTDFind(ByVal strPath As String)

		Dim i As Long = 0

		Try
			pnlStatus.Text = "Searching for [" & Me.cboTemplateFilter.Text & "] Inspection files in [" & strPath & "]…"
			NETLog.LogFlow(pnlStatus.Text, NETLog.enuCommonEvent.ceNA, 0)
			pnlStatus.Image = imlInspections.Images("Find")
			Application.DoEvents()
			PTDLoadList(strPath, Me.cboTemplateFilter.Text)
			Trace.Unindent()
			If mbAbort Then
				pnlStatus.Text = "Aborted"
			Else
				pnlStatus.Text = ""
				pnlInspCount.Text = Me.lvwInspections.Items.Count & " inspections found"
			End If
			pnlStatus.Image = Nothing
		Catch ex As Exception
			MessageBox.Show(ex.Message & vbCrLf & "Stack: " & ex.StackTrace, "Error", MessageBoxButtons.OK)
			Exit Sub
		End Try

	End Sub
	''' <summary>
	''' Names are counted, not paths, so identical names in different folders add up. A folder that
	''' cannot be searched yields an empty list and counts nothing.
	''' </summary>
	Private Sub TemplateLoadList(ByVal SubDir As String)

		Dim arrFiles As ReadOnlyCollection(Of String)
		Dim UserFileName As String
		Dim strFileName As String

		If My.Computer.FileSystem.DirectoryExists(SubDir) Then
			NETLog.LogFlow("Generating Inspection Template inventory of [" & SubDir & "].", NETLog.enuCommonEvent.ceNA, 0)
			Try
				arrFiles = My.Computer.FileSystem.GetFiles(SubDir, FileIO.SearchOption.SearchAllSubDirectories, "*.ptd")
			Catch ex As Exception
				arrFiles = New ReadOnlyCollection(Of String)(New List(Of String))
			End Try

			For Each strFileName In arrFiles
				UserFileName = System.IO.Path.GetFileNameWithoutExtension(strFileName)

				If Not mdictFoundTemplates.ContainsKey(UserFileName) Then
					mdictFoundTemplates.Add(UserFileName, 1)

				Else
					mdictFoundTemplates.Item(UserFileName) = mdictFoundTemplates.Item(UserFileName) + 1
				End If

			Next

		End If

	End Sub


	''' <summary>
	''' Searches the whole tree under SubDir for the filter file and lists each match as an
	''' inspection named after its folder.
	''' </summary>
	Private Sub PTDLoadList(ByVal SubDir As String, ByVal Template As String)

		Dim fi As FileInfo
		Dim strPath As String
		Dim arrFiles As ReadOnlyCollection(Of String)
		Dim UserFileName As String
		Dim strInspectionDirectory As String
		Dim strInspectionName As String
		Dim strInspectionPath As String
		Dim strFileName As String = ""

		Cursor.Current = Cursors.AppStarting
		Application.DoEvents()
		If My.Computer.FileSystem.DirectoryExists(SubDir) Then
			' The check ignores case, so "Pump" becomes Pump.ptd and "Pump.PTD" is kept as typed.
			' If SubDir does not exist, the pattern stays empty, GetFiles throws, and the Catch
			' gives an empty list.
			If Me.cboTemplateFilter.Text.ToUpper.EndsWith("PTD") Then
				strFileName = Me.cboTemplateFilter.Text
			Else
				strFileName = Me.cboTemplateFilter.Text & ".ptd"
			End If
		End If
		Try
			arrFiles = My.Computer.FileSystem.GetFiles(SubDir, FileIO.SearchOption.SearchAllSubDirectories, strFileName)
		Catch ex As Exception
			arrFiles = New ReadOnlyCollection(Of String)(New List(Of String))
		End Try

		pgbStatus.Maximum = arrFiles.Count * 2
		pgbStatus.Value = 0
		pgbStatus.Visible = True
		pgbStatus.Style = ProgressBarStyle.Continuous
		strPath = ""
		If mbTransferDisabled Then
			pnlStatus.Text = "Loading Inspections found in Archive…"
		Else
			pnlStatus.Text = "Loading Inspections found in Staging Path…"
		End If

		For Each UserFileName In arrFiles
			Dim blnSubDir As Boolean

			blnSubDir = False
			fi = My.Computer.FileSystem.GetFileInfo(UserFileName)
			strInspectionDirectory = fi.Directory.FullName
			strInspectionName = fi.Directory.Name
			strInspectionPath = UserFileName

			' A file whose folder has the same name as the search root, including files directly
			' in the root, is not listed, and neither is any FORMATS.PTD.
			If strInspectionName = My.Computer.FileSystem.GetDirectoryInfo(SubDir).Name Then blnSubDir = True
			If fi.Name.ToUpper = "FORMATS.PTD" Then blnSubDir = True

			If Not blnSubDir Then
				PTDListItemAdd(strInspectionName, strInspectionPath, Template)
			End If
			pgbStatus.Increment(1)
			ssMain.Refresh()
		Next

	End Sub
	''' <summary>
	''' Adds the template to the filter list only when no existing entry matches exactly; the
	''' comparison is case-sensitive.
	''' </summary>
	Private Sub TemplateFilterAdd(ByVal strTemplate As String)
		Dim strItem As Object
		Dim blnAdd As Boolean

		blnAdd = True
		For Each strItem In Me.cboTemplateFilter.Items
			If strItem.ToString = strTemplate Then
				blnAdd = False
				Exit For
			End If
		Next
		If blnAdd Then
			Me.cboTemplateFilter.Items.Add(strTemplate)
		End If
	End Sub

#Region "Transfer Progress Bar Management"

	''' <summary>
	''' Value is reset before the bar is shown, so a previous run's position does not carry over.
	''' </summary>
	Private Sub TransferPGBSetMax(ByVal MaxValue As Long)

		pgbTransfer.Maximum = MaxValue
		pgbTransfer.Value = 0
		pgbTransfer.Visible = True

	End Sub

	Private Sub TransferPGBIncrement()

		pgbTransfer.Increment(1)
		' With a maximum of 10, the third call shows "Processing File 3 of 10.".
		pnlStatus.Text = "Processing File " & pgbTransfer.Value & " of " & pgbTransfer.Maximum & "."
		If DraneDex.Visible Then

		End If
		ssMain.Refresh()

	End Sub

#End Region

	''' <summary>
	''' Rows are keyed by full file path, so repeated searches do not duplicate a file, while
	''' inspections with the same folder name in different places each get their own row.
	''' </summary>
	Private Sub PTDListItemAdd(ByVal InspectionName As String, ByVal InspectionPath As String, ByVal Template As String)

		Dim lvwItem As ListViewItem
		Dim strEmpty As String
		lvwItem = Nothing

		strEmpty = ""

		If Not Me.lvwInspections.Items.ContainsKey(InspectionPath) Then
			lvwItem = Me.lvwInspections.Items.Add(InspectionName)
			' Turning this off lets each subitem be coloured on its own rather than inheriting the
			' row style.
			lvwItem.UseItemStyleForSubItems = False
			lvwItem.Name = InspectionPath

			If Not mbTransferDisabled Then
				' Empty placeholders are named so later code can address cells by name rather than
				' by position, which shifts when the transfer columns are absent.
				lvwItem.SubItems.Add(strEmpty).Name = "Age"

				lvwItem.SubItems.Add(strEmpty).Name = "ArchiveStatus"
			End If
			lvwItem.SubItems.Add(strEmpty).Name = "LibraryStatus"
			If Not mbTransferDisabled Then
				lvwItem.SubItems.Add(strEmpty).Name = "TransferStatus"
			End If
			lvwItem.SubItems.Add(strEmpty).Name = "DestinationDBPath"
			lvwItem.SubItems.Add(strEmpty).Name = "Warnings"
		End If

	End Sub
	Private Sub StatusRefresh(ByVal bSelectedOnly As Boolean)

		Dim lvwItem As ListViewItem
		lvwItem = Nothing

		Try
			AHKStatus.Text = ""
			' The archive directory is only taken from the box when that folder exists; otherwise
			' it is blank for this refresh.
			If Directory.Exists(Me.txtArchiveDir.Text) Then
				mstrArchiveDir = Me.txtArchiveDir.Text
			Else
				mstrArchiveDir = ""
			End If

			' If PTDLoadList left the bar visible, its maximum and value are kept rather than
			' reset here.
			If Not pgbStatus.Visible Then
				pgbStatus.Maximum = lvwInspections.Items.Count
				pgbStatus.Visible = True
				pgbStatus.Value = 0
			End If

			mlngNewInspections = 0
			mlngInspectionsInLibrary = 0

			If bSelectedOnly Then

				NETLog.LogFlow("In Process: StatusRefresh for " & lvwInspections.SelectedItems.Count & " selected inspection(s)", NETLog.enuCommonEvent.ceNA, 0)
				For Each lvwItem In Me.lvwInspections.SelectedItems
					If mbAbort Then Exit For
					Call ItemStatusRefresh(lvwItem)
				Next
			Else
				NETLog.LogFlow("In Process: StatusRefresh for " & lvwInspections.Items.Count & " inspection(s)", NETLog.enuCommonEvent.ceNA, 0)
				For Each lvwItem In Me.lvwInspections.Items
					If mbAbort Then Exit For
					Call ItemStatusRefresh(lvwItem)
				Next
			End If
			' The library connection is closed once, after all items have been processed.
			If Not gconLibraryADO Is Nothing Then
				If gconLibraryADO.State = ADODB.ObjectStateEnum.adStateOpen Then
					gconLibraryADO.Close()
					NETLog.LogFlow("Closed ADO Connection to LorriLia Library [" & Me.txtLibrary.Text & "]", NETLog.enuCommonEvent.ceNA, 0)
				End If
			End If

			lvwInspections.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
			' Example: with 3 new inspections and 12 already in the library, the status reads
			' "New: 3 | In Library: 12".
			If mbLibraryStatusCheck Then pnlStatus.Text = "New: " & mlngNewInspections & " | In Library: " & mlngInspectionsInLibrary
			pnlStatus.Image = Nothing
			pnlInspCount.Text = Me.lvwInspections.Items.Count & " inspections found"
			Application.DoEvents()
			pgbStatus.Value = 0
			pgbStatus.Visible = False
			' The AHKStatus label is only visible when the ShowAHK registry value is set.
			AHKStatus.Text = "AHKStatus: Inspection Status Refresh Complete"

		Catch ex As Exception
			NETLog.LogFlow(ex.ToString, NETLog.enuCommonEvent.ceNA, 0)
			MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK)
		Finally
			' The wait cursor is cleared even when an error was shown.
			Application.UseWaitCursor = False
			Application.DoEvents()
		End Try
	End Sub


End Class
End Namespace
